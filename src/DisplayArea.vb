' Plain data for a rectangle inside a parent Panel: a panel reference plus left, top, width and
' height in integers. Nothing here draws, resizes or validates; the values are stored as given.
Option Explicit On

Imports System.Windows.Forms

Public Class DisplayArea

    ''' <summary>
    ''' Holds a reference to the panel without creating or disposing it.
    ''' </summary>
    Private mpnlParent As Panel
    Private mintLeft As Integer
    Private mintTop As Integer
    Private mintWidth As Integer
    Private mintHeight As Integer

#Region " Public Props "

    Public Property Parent As Panel
        Get
            Return (mpnlParent)
        End Get
        Set(value As Panel)
            mpnlParent = value
        End Set
    End Property


    Public Property Left As Integer
        Get
            Return (mintLeft)
        End Get
        Set(value As Integer)
            mintLeft = value
        End Set
    End Property


    Public Property Top As Integer
        Get
            Return (mintTop)
        End Get
        Set(value As Integer)
            mintTop = value
        End Set
    End Property


    Public Property Width As Integer
        Get
            Return (mintWidth)
        End Get
        Set(value As Integer)
            mintWidth = value
        End Set
    End Property


    Public Property Height As Integer
        Get
            Return (mintHeight)
        End Get
        Set(value As Integer)
            mintHeight = value
        End Set
    End Property
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Leaves left, top, width and height at their default of zero until the properties are set.
    ''' </summary>
    Public Sub New(vpnlParent As Panel)
        mpnlParent = vpnlParent
    End Sub


    ''' <summary>
    ''' No check is made that the width and height are positive or that the rectangle fits inside
    ''' the parent.
    ''' </summary>
    Public Sub New(vpnlParent As Panel, vintLeft As Integer, vintTop As Integer, vintWidth As Integer,
                   vintHeight As Integer)
        mpnlParent = vpnlParent
        mintLeft = vintLeft
        mintTop = vintTop
        mintWidth = vintWidth
        mintHeight = vintHeight
    End Sub
#End Region

End Class
