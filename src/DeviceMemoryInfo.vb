' Reads disk space figures for a path once, when the object is built, through the native
' GetDiskFreeSpaceEx call in coredll. It caches the three byte counts in fields that the read-only
' properties return. A missing or empty path measures "\Windows" instead. A failed native call
' throws Win32Exception out of the constructor, so no instance exists without a successful query.
' HasStorageCard works on its own, scanning the root folder's attributes rather than the cached
' sizes.
Option Explicit On


Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices


Public Class DeviceMemoryInfo


    '   ******************************************************************
    '   Declare the Windows API functions
    '   ******************************************************************

    <StructLayout(LayoutKind.Sequential)>
    Private Structure DiskFreeSpace
        Public FreeBytesAvailable As Long

        Public TotalBytes As Long

        Public TotalFreeBytes As Long
    End Structure

    ''' <summary>
    ''' coredll is the Windows CE system library; SetLastError lets Marshal.GetLastWin32Error read
    ''' the failure code after a False return.
    ''' </summary>
    <DllImport("coredll", SetLastError:=True)>
    Private Shared Function GetDiskFreeSpaceEx(directoryName As String, ByRef freeBytesAvailable As Long,
                                               ByRef totalBytes As Long, ByRef totalFreeBytes As Long) As Boolean
    End Function

    ''' <summary>
    ''' Set only by GetStorageSize during construction and never refreshed, so the values can go
    ''' stale as the disk fills.
    ''' </summary>
    Private mintFreeBytesAvailable As Long = 0
    Private mintTotalBytes As Long = 0
    Private mintTotalFreeBytes As Long = 0


    ''' <summary>
    ''' Per the Win32 API, this is the space free to the calling user, which can be less than
    ''' TotalFreeBytes when quotas apply.
    ''' </summary>
    Public ReadOnly Property FreeBytesAvailable() As Long
        Get
            Return (mintFreeBytesAvailable)
        End Get
    End Property

    Public ReadOnly Property TotalBytes() As Long
        Get
            Return (mintTotalBytes)
        End Get
    End Property

    Public ReadOnly Property TotalFreeBytes() As Long
        Get
            Return (mintTotalFreeBytes)
        End Get
    End Property

    ''' <summary>
    ''' Nothing and "" both fall back to "\Windows" inside GetStorageSize.
    ''' </summary>
    Public Sub New(Optional vstrPath As String = Nothing)
        GetStorageSize(vstrPath)
    End Sub


    Public Function HasStorageCard() As Boolean

        Dim blnRetVal As Boolean = False
        ' "\" is the root of the device file system, which has no drive letters.
        Dim objParentFolder As New System.IO.DirectoryInfo("\")
        Dim objSubFolder As DirectoryInfo

        '   ******************************************************************
        '   Look through all the sub folders in the root directory
        '   to find the first one with Directory and Temp file attributes.
        '   These attributes indicate that this sub folder points to the
        '   storage card.
        '   ******************************************************************

        For Each objSubFolder In objParentFolder.GetDirectories
            ' This is an exact equality test, not a bit test: Directory (16) plus Temporary (256)
            ' gives 272, so a folder that also carries another flag, such as Hidden, does not
            ' match.
            If objSubFolder.Attributes = (FileAttributes.Directory + FileAttributes.Temporary) Then
                blnRetVal = True
                Exit For
            End If
        Next

        ' Stays False when the root has no subfolders.
        Return (blnRetVal)

    End Function

    Private Sub GetStorageSize(vstrPath As String)

        Dim objDiskFreeSpace As New DiskFreeSpace

        If String.IsNullOrEmpty(vstrPath) Then
            vstrPath = "\Windows"
        End If

        ' A False return means failure; the structure's fields are ignored in that case.
        If (Not GetDiskFreeSpaceEx(vstrPath, objDiskFreeSpace.FreeBytesAvailable, objDiskFreeSpace.TotalBytes, objDiskFreeSpace.TotalFreeBytes)) Then
            Throw New Win32Exception(Marshal.GetLastWin32Error, "Error retrieving free disk space")
        End If

        ' Copied only after a successful call, so the fields never hold partial results.
        mintFreeBytesAvailable = objDiskFreeSpace.FreeBytesAvailable
        mintTotalBytes = objDiskFreeSpace.TotalBytes
        mintTotalFreeBytes = objDiskFreeSpace.TotalFreeBytes

    End Sub

End Class
