' Reports progress as a percentage together with an opaque user state object, both set once in the
' constructor and exposed read-only.
Option Explicit On

Imports System

Public Class ProgressChangedEventArgs
    Inherits EventArgs

    Private ReadOnly mProgressPercent As Integer
    Private ReadOnly mUserState As Object

    Public Sub New(aProgressPercent As Integer, aUserState As Object)
        mProgressPercent = aProgressPercent
        mUserState = aUserState
    End Sub

    ''' <summary>
    ''' Returned exactly as passed in; nothing keeps it within 0 to 100.
    ''' </summary>
    Public ReadOnly Property ProgressPercentage As Integer
        Get
            Return mProgressPercent
        End Get
    End Property
    Public ReadOnly Property UserState As Object
        Get
            Return mUserState
        End Get
    End Property

End Class
