Option Explicit On

''' <summary>
''' These tests drive the form as the program does: showing it starts the scan on Load.
''' </summary>
Public Class MainFormTests

    ''' <summary>
    ''' Shows the form, which scans on load, and pumps its messages until the scan ends.
    ''' </summary>
    Private Function Scan(vstrFolder As String) As MainForm
        Dim objForm As New MainForm(vstrFolder)
        objForm.Show()
        ' Up to 1000 tries of 10 ms each gives about 10 seconds. DoEvents pumps the messages
        ' through which the worker's progress and completion posts reach this thread.
        For intTry As Integer = 1 To 1000
            If Not objForm.mmnuStop.Enabled Then Exit For
            Application.DoEvents()
            Thread.Sleep(10)
        Next
        ' This fails if Stop is still enabled, meaning the scan never finished.
        Assert.False(objForm.mmnuStop.Enabled)
        Return (objForm)
    End Function

    <Fact>
    Public Sub ScanCountsNestedBytesLargestFirstWithFreeSpace()

        ' A fresh GUID-named temp folder keeps each run apart from others.
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(Path.Combine(strRoot, "big", "nested"))
        Directory.CreateDirectory(Path.Combine(strRoot, "small"))
        ' The files are 3000, 1000 and 500 bytes, so "big" totals 4000 with its nested folder and
        ' "small" totals 500.
        File.WriteAllBytes(Path.Combine(strRoot, "big", "a.bin"), New Byte(2999) {})
        File.WriteAllBytes(Path.Combine(strRoot, "big", "nested", "b.bin"), New Byte(999) {})
        File.WriteAllBytes(Path.Combine(strRoot, "small", "c.bin"), New Byte(499) {})

        Dim objForm As MainForm = Scan(strRoot)
        Dim colItems As List(Of DirectoryItem) = objForm.mcolItems
        ' The items are already held in colItems, so the folder can go before the asserts.
        Directory.Delete(strRoot, True)

        ' Expects two top-level folders plus the single free-space item.
        Assert.Equal(3, colItems.Count)
        Assert.Single(colItems, Function(objItem) objItem.IsFreeSpace)
        ' Checks that the list is already in descending order of Size.
        Assert.Equal(colItems.OrderByDescending(Function(objItem) objItem.Size), colItems)
        Dim objBig As DirectoryItem = colItems.Single(Function(objItem) objItem.Description = "big")
        Assert.Equal(4000, objBig.Size)
        Assert.Equal("nested", objBig.Children.Single().Description)
        Assert.Equal(1000, objBig.Children.Single().Size)
        Assert.Equal(500, colItems.Single(Function(objItem) objItem.Description = "small").Size)
        Assert.StartsWith("Total ", objForm.mlblStatus.Text)

    End Sub

    <Fact>
    Public Sub MissingFolderEndsWithItsErrorInTheStatus()
        Dim objForm As MainForm = Scan(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()))
        ' The status shows e.Error.Message unchanged, here from the first failing call on the
        ' missing folder.
        Assert.Equal("Error retrieving free disk space", objForm.mlblStatus.Text)
    End Sub

    <Fact>
    Public Sub DrawListGivesEachItemItsShare()

        ' "dir" takes 3/4 of the width; its child fills the top half of the area inside it,
        ' which is taller than wide, so it is split down.
        Dim colItems As New List(Of DirectoryItem) From {
            New DirectoryItem("dir", 300, New List(Of DirectoryItem) From {New DirectoryItem("sub", 150)}),
            New DirectoryItem("Free space", 100) With {.IsFreeSpace = True}}
        Dim objBitmap As New Bitmap(400, 400)

        Using objGraphics As Graphics = Graphics.FromImage(objBitmap)
            ' DrawList is Friend and is called on a form that is never shown. A 400 total over 400
            ' pixels makes one pixel per unit.
            Call New MainForm("\").DrawList(objGraphics, colItems, 400, New DisplayArea(Nothing, 0, 0, 400, 400), 0)
        End Using

        ' "dir" spans x 0–300. Its inner area, below the label band, is taller than wide, so "sub"
        ' (150 of 300) takes its upper half in depth-1 Khaki.
        Assert.Equal(Color.Khaki.ToArgb(), objBitmap.GetPixel(150, 100).ToArgb())
        ' The lower half of dir's inner area has no child, so it keeps dir's depth-0 colour.
        Assert.Equal(Color.LightSteelBlue.ToArgb(), objBitmap.GetPixel(150, 350).ToArgb())
        Assert.Equal(Color.PaleGreen.ToArgb(), objBitmap.GetPixel(350, 200).ToArgb())
        ' x 300 is the edge that dir and free space share, and the outline is drawn there.
        Assert.Equal(Color.Black.ToArgb(), objBitmap.GetPixel(300, 200).ToArgb())

    End Sub

End Class
