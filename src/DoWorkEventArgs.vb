' Carries an input value to a work handler and a result back from it; the Cancel flag inherited
' from CancelEventArgs lets the handler report that it stopped early.
Imports System.ComponentModel
Public Class DoWorkEventArgs
    Inherits CancelEventArgs

    ''' <summary>
    ''' Fixed at construction; only Result can change afterwards.
    ''' </summary>
    Private ReadOnly mArgument As Object
    Private mResult As Object

    Public Sub New(aArgument As Object)
        mArgument = aArgument
    End Sub

    Public ReadOnly Property Argument As Object
        Get
            Return mArgument
        End Get
    End Property

    Public Property Result As Object
        Get
            Return mResult
        End Get
        Set(ByVal value As Object)
            mResult = value
        End Set
    End Property

End Class
