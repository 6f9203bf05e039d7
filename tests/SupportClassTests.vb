Option Explicit On

Public Class SupportClassTests

    <Fact>
    Public Sub DirectoryItemsSortLargestFirst()

        Dim colItems As New List(Of DirectoryItem) From {
            New DirectoryItem("small", 10), New DirectoryItem("large", 30), New DirectoryItem("middle", 20)}

        colItems.Sort()

        Assert.Equal({"large", "middle", "small"}, colItems.Select(Function(objItem) objItem.Description))
        ' Equal sizes compare as 0, so descriptions never break ties.
        Assert.Equal(0, New DirectoryItem("a", 5).CompareTo(New DirectoryItem("b", 5)))

    End Sub

    <Fact>
    Public Sub DeviceMemoryInfoReadsARealFolder()

        ' The system temp folder is an existing folder, so the memory figures can be read from it.
        Dim objInfo As New DeviceMemoryInfo(Path.GetTempPath())

        Assert.True(objInfo.TotalBytes > 0)
        ' The expected order is available ≤ free ≤ total.
        Assert.True(objInfo.FreeBytesAvailable <= objInfo.TotalFreeBytes)
        Assert.True(objInfo.TotalFreeBytes <= objInfo.TotalBytes)

    End Sub

End Class
