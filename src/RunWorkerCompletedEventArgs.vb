' Reports how a run of work ended: its result, any exception raised and whether it was cancelled,
' all fixed at construction.
Option Explicit On

Imports System

Public Class RunWorkerCompletedEventArgs
    Inherits EventArgs

    Private ReadOnly mResult As Object
    Private ReadOnly mCancelled As Boolean
    Private ReadOnly mError As Exception

    ''' <summary>
    ''' The arguments are taken in the order result, error, then cancelled, which differs from the
    ''' order of the properties below.
    ''' </summary>
    Public Sub New(aResult As Object, aError As Exception, aCancelled As Boolean)
        mResult = aResult
        mError = aError
        mCancelled = aCancelled
    End Sub

    Public ReadOnly Property Result As Object
        Get
            Return mResult
        End Get
    End Property


    Public ReadOnly Property Cancelled As Boolean
        Get
            Return mCancelled
        End Get
    End Property

    ''' <summary>
    ''' The brackets are needed because Error is a Visual Basic keyword.
    ''' </summary>
    Public ReadOnly Property [Error] As Exception
        Get
            Return mError
        End Get
    End Property

End Class
