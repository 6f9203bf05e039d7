' A node in a tree of sized entries, with a description, a byte size, an optional child list and a
' flag for entries that stand for free space. Sorting a List(Of DirectoryItem) uses CompareTo and
' orders entries from largest to smallest.
Option Explicit On


Public Class DirectoryItem
    Implements IComparable(Of DirectoryItem)

#Region " Private Members "

    Private mstrDescription As String
    Private mintSize As Long
    ''' <summary>
    ''' Stays Nothing when the two-argument constructor is used, so callers must check it before
    ''' iterating.
    ''' </summary>
    Private mcolChildren As List(Of DirectoryItem)
    Private mblnIsFreeSpace As Boolean = False

#End Region

#Region " Constructors "

    Public Sub New(vstrDescription As String, vintSize As Long)
        mstrDescription = vstrDescription
        mintSize = vintSize
    End Sub

    Public Sub New(vstrDescription As String, vintSize As Long, vcolChildren As List(Of DirectoryItem))
        Me.New(vstrDescription, vintSize)
        ' Stores the caller's list reference, so later changes to that list show up in Children.
        mcolChildren = vcolChildren
    End Sub
#End Region

#Region " Public Properties "

    Public Property Size As Long
        Get
            Return (mintSize)
        End Get
        Set(value As Long)
            mintSize = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return (mstrDescription)
        End Get
        Set(value As String)
            mstrDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Only the reference is read-only; items can still be added to or removed from the returned
    ''' list.
    ''' </summary>
    Public ReadOnly Property Children As List(Of DirectoryItem)
        Get
            Return (mcolChildren)
        End Get
    End Property

    Public Property IsFreeSpace As Boolean
        Get
            Return (mblnIsFreeSpace)
        End Get
        Set(value As Boolean)
            mblnIsFreeSpace = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Subtracts this size from the other's size. For example, with this 100 and other 300, the
    ''' difference is 200, which is positive, so the method returns 1 and this item sorts after the
    ''' larger one, giving descending order.
    ''' </summary>
    Public Function CompareTo(other As DirectoryItem) As Integer _
        Implements IComparable(Of DirectoryItem).CompareTo

        Dim lngDiff As Long = other.Size - mintSize

        If (lngDiff = 0) Then
            Return (0)
        ElseIf (lngDiff > 0) Then
            Return (1)
        End If

        Return (-1)

    End Function

End Class
