Option Explicit On

''' <summary>
''' The program's window: sizes the subfolders of one folder in the background, then shows the
''' store's figures and draws the size list as nested rectangles.
''' </summary>
Public Class MainForm
    Inherits Form

#Region " Private Members "

    ''' <summary>
    ''' The fill colour for a folder rectangle is picked by nesting depth modulo the array length,
    ''' so top-level folders are LightSteelBlue, their children Khaki, and depth 4 starts over at
    ''' LightSteelBlue. The free-space item is always PaleGreen, whatever its depth.
    ''' </summary>
    Private Shared ReadOnly mcolFolderColours() As Color = {Color.LightSteelBlue, Color.Khaki, Color.LightSalmon, Color.Plum}

    Private mstrFolder As String
    ''' <summary>
    ''' Both this field and mblnHasStorageCard are written by DoWork on the worker thread. They are
    ''' read only in RunWorkerCompleted, which the worker posts after DoWork has returned.
    ''' </summary>
    Private mobjMemoryInfo As DeviceMemoryInfo
    Private mblnHasStorageCard As Boolean
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach to the worker, the chart panel and
    ''' the Stop item.
    ''' </summary>
    Private WithEvents mobjWorker As New BackgroundWorker
    Private WithEvents mpnlChart As New Panel
    Friend WithEvents mmnuStop As New MenuItem("Stop")
    Friend mlblStatus As New Label
    ''' <summary>
    ''' Stays Nothing until a scan completes without error or cancellation, and Paint draws nothing
    ''' while it is Nothing. It is Friend so the tests can read the result.
    ''' </summary>
    Friend mcolItems As List(Of DirectoryItem)

#End Region

#Region " Start "

    <STAThread>
    Public Shared Sub Main(vstrArgs() As String)
        ' Device paths have no drive letters. The root folder is "\".
        Application.Run(New MainForm(If(vstrArgs.Length > 0, vstrArgs(0), "\")))
    End Sub

    ''' <summary>
    ''' The constructor only builds the window; the scan starts in Load. A form that is never shown,
    ''' as in the DrawList test, never scans.
    ''' </summary>
    Public Sub New(vstrFolder As String)
        mstrFolder = vstrFolder
        Me.Text = vstrFolder
        Me.ClientSize = New Size(480, 320)
        Me.Menu = New MainMenu(New MenuItem() {mmnuStop})
        mpnlChart.Dock = DockStyle.Fill
        mlblStatus.Dock = DockStyle.Bottom
        ' Docking runs from the last control added, so the label takes the bottom first.
        Me.Controls.Add(mpnlChart)
        Me.Controls.Add(mlblStatus)
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Stop stays enabled only while a scan runs. RunWorkerCompleted disables it, and the tests
        ' poll this flag to know the scan is over.
        mmnuStop.Enabled = True
        mlblStatus.Text = "Scanning " & mstrFolder
        ' Starting here, on the UI thread, is what makes the worker post progress and completion
        ' back to this window's thread.
        mobjWorker.RunWorkerAsync(mstrFolder)
    End Sub

    Private Sub mmnuStop_Click(sender As Object, e As EventArgs) Handles mmnuStop.Click
        ' This only raises the flag. DoWork checks it between top-level folders, so the folder
        ' being sized is finished first.
        mobjWorker.CancelAsync()
    End Sub

#End Region

#Region " Scan "

    ''' <summary>
    ''' Runs on the worker thread, so it touches no controls; status text goes through
    ''' ReportProgress. Any exception thrown here reaches RunWorkerCompleted as e.Error.
    ''' </summary>
    Private Sub mobjWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles mobjWorker.DoWork

        Dim strFolder As String = CStr(e.Argument)
        Dim objFolders() As DirectoryInfo
        Dim colItems As New List(Of DirectoryItem)
        Dim objFreeSpace As DirectoryItem

        mobjMemoryInfo = New DeviceMemoryInfo(strFolder)
        mblnHasStorageCard = mobjMemoryInfo.HasStorageCard()
        objFolders = SubFolders(New DirectoryInfo(strFolder))

        For intIndex As Integer = 0 To objFolders.Length - 1
            ' Cancelling returns before e.Result is set. The completion handler checks Cancelled
            ' before it reads Result.
            If mobjWorker.CancellationPending Then
                e.Cancel = True
                Return
            End If
            colItems.Add(SizeFolder(objFolders(intIndex)))
            ' The integer percentage counts finished top-level folders. With 3 folders it reports
            ' 33, 66 and then 100. With no folders the loop never runs, so there is no division by
            ' zero.
            mobjWorker.ReportProgress((intIndex + 1) * 100 \ objFolders.Length, objFolders(intIndex).Name)
        Next

        ' Free space becomes a sibling of the top-level folders, so the chart splits the panel
        ' between used folders and free bytes.
        objFreeSpace = New DirectoryItem("Free space", mobjMemoryInfo.TotalFreeBytes)
        objFreeSpace.IsFreeSpace = True
        colItems.Add(objFreeSpace)
        ' DirectoryItem's own comparison sorts the list largest first, and equal sizes compare as
        ' equal.
        colItems.Sort()
        e.Result = colItems

    End Sub

    ''' <summary>
    ''' The folder's Size counts the files of all its subfolders too.
    ''' </summary>
    Private Function SizeFolder(vobjFolder As DirectoryInfo) As DirectoryItem

        Dim colChildren As New List(Of DirectoryItem)
        Dim intSize As Long = 0

        ' Size sums this folder's own file lengths plus each child's Size, computed recursively.
        For Each objFile As FileInfo In vobjFolder.GetFiles()
            intSize += objFile.Length
        Next
        For Each objSubFolder As DirectoryInfo In SubFolders(vobjFolder)
            colChildren.Add(SizeFolder(objSubFolder))
            ' This adds the Size of the child that was just added. For example, a folder holding a
            ' 3000-byte file and a subfolder with 1000 bytes gets 4000.
            intSize += colChildren(colChildren.Count - 1).Size
        Next

        ' A folder without subfolders still gets an empty, non-Nothing child list, and DrawList
        ' handles that by drawing nothing inside it.
        colChildren.Sort()
        Return (New DirectoryItem(vobjFolder.Name, intSize, colChildren))

    End Function

    ''' <summary>
    ''' Links to folders are left out: they count bytes twice, and a link back up never ends.
    ''' </summary>
    Private Shared Function SubFolders(vobjFolder As DirectoryInfo) As DirectoryInfo()
        ' A folder is kept only when the ReparsePoint bit is clear in its attributes.
        Return (Array.FindAll(vobjFolder.GetDirectories(), Function(objFolder) (objFolder.Attributes And FileAttributes.ReparsePoint) = 0))
    End Function

    Private Sub mobjWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles mobjWorker.ProgressChanged
        ' This runs on the UI thread and shows the last folder sized with its percentage, e.g.
        ' "big  50%".
        mlblStatus.Text = String.Format("{0}  {1}%", e.UserState, e.ProgressPercentage)
    End Sub

    Private Sub mobjWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles mobjWorker.RunWorkerCompleted

        ' Stop is disabled on every outcome: error, cancellation or success.
        mmnuStop.Enabled = False

        ' The error is checked before the cancel flag, so a throw always shows its message.
        If e.Error IsNot Nothing Then
            mlblStatus.Text = e.Error.Message
        ElseIf e.Cancelled Then
            mlblStatus.Text = "The scan was stopped"
        Else
            ' mcolItems changes only on success, so a failed or stopped scan leaves the chart as
            ' it was.
            mcolItems = CType(e.Result, List(Of DirectoryItem))
            mlblStatus.Text = String.Format("Total {0}, free {1}, available {2}, {3}",
                                            FormatBytes(mobjMemoryInfo.TotalBytes),
                                            FormatBytes(mobjMemoryInfo.TotalFreeBytes),
                                            FormatBytes(mobjMemoryInfo.FreeBytesAvailable),
                                            If(mblnHasStorageCard, "storage card present", "no storage card"))
            ' Invalidate queues a Paint, which draws the new list.
            mpnlChart.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' The value is divided by 1024 until it is below 1024 or the unit is TB. For example, 1536
    ''' gives "1.5 KB" and 1000 stays "1000 bytes"; negative values stay in bytes.
    ''' </summary>
    Private Shared Function FormatBytes(vintBytes As Long) As String

        Dim strUnits() As String = {"bytes", "KB", "MB", "GB", "TB"}
        Dim dblSize As Double = vintBytes
        Dim intUnit As Integer = 0

        Do While dblSize >= 1024 AndAlso intUnit < strUnits.Length - 1
            dblSize /= 1024
            intUnit += 1
        Loop

        Return (String.Format("{0:0.#} {1}", dblSize, strUnits(intUnit)))

    End Function

#End Region

#Region " Chart "

    Private Sub mpnlChart_Paint(sender As Object, e As PaintEventArgs) Handles mpnlChart.Paint

        ' The total includes the free-space item, so the top-level rectangles fill the whole
        ' panel.
        Dim intTotal As Long = 0

        If mcolItems Is Nothing Then
            Return
        End If
        For Each objItem As DirectoryItem In mcolItems
            intTotal += objItem.Size
        Next
        DrawList(e.Graphics, mcolItems, intTotal,
                 New DisplayArea(mpnlChart, 0, 0, mpnlChart.ClientSize.Width, mpnlChart.ClientSize.Height), 0)

    End Sub

    ''' <summary>
    ''' The layout depends on the panel's size, so each resize repaints.
    ''' </summary>
    Private Sub mpnlChart_Resize(sender As Object, e As EventArgs) Handles mpnlChart.Resize
        mpnlChart.Invalidate()
    End Sub

    ''' <summary>
    ''' Lays the items side by side along the area's longer side, each taking its share of
    ''' vintTotal. Edges come from running sums so that rounding leaves no gaps.
    ''' </summary>
    Friend Sub DrawList(vobjGraphics As Graphics, vcolItems As List(Of DirectoryItem), vintTotal As Long,
                        vobjArea As DisplayArea, vintDepth As Integer)

        ' A square area is split across its width.
        Dim blnAcross As Boolean = (vobjArea.Width >= vobjArea.Height)
        Dim intLength As Integer = If(blnAcross, vobjArea.Width, vobjArea.Height)
        Dim intDone As Long = 0
        Dim intStart As Integer
        Dim intEnd As Integer
        Dim objRect As DisplayArea
        Dim objColour As Color

        ' Nested areas shrink by the label band and margins and can reach zero or below. An item
        ' list whose total is 0 has nothing to share out.
        If vintTotal <= 0 OrElse vobjArea.Width <= 0 OrElse vobjArea.Height <= 0 Then
            Return
        End If

        For Each objItem As DirectoryItem In vcolItems
            ' Example: over 400 pixels with total 400 and sizes 300 then 100, the first item spans
            ' 0–300 and the second 300–400, each starting where the previous one ended.
            intStart = CInt(intLength * intDone / vintTotal)
            intDone += objItem.Size
            intEnd = CInt(intLength * intDone / vintTotal)
            If blnAcross Then
                objRect = New DisplayArea(vobjArea.Parent, vobjArea.Left + intStart, vobjArea.Top, intEnd - intStart, vobjArea.Height)
            Else
                objRect = New DisplayArea(vobjArea.Parent, vobjArea.Left, vobjArea.Top + intStart, vobjArea.Width, intEnd - intStart)
            End If

            objColour = If(objItem.IsFreeSpace, Color.PaleGreen, mcolFolderColours(vintDepth Mod mcolFolderColours.Length))
            Using objBrush As New SolidBrush(objColour)
                vobjGraphics.FillRectangle(objBrush, objRect.Left, objRect.Top, objRect.Width, objRect.Height)
            End Using
            vobjGraphics.DrawRectangle(Pens.Black, objRect.Left, objRect.Top, objRect.Width, objRect.Height)
            ' A label is drawn only when it fits inside the rectangle in both width and height.
            If vobjGraphics.MeasureString(objItem.Description, Me.Font).Width < objRect.Width AndAlso Me.Font.Height < objRect.Height Then
                vobjGraphics.DrawString(objItem.Description, Me.Font, Brushes.Black, objRect.Left + 1, objRect.Top + 1)
            End If

            ' Children go below the label band, in proportion to this item's own Size.
            If objItem.Children IsNot Nothing Then
                ' The children share this item's Size, not their own sum. Bytes in the folder's
                ' own files therefore leave part of the inner area in the parent's colour.
                DrawList(vobjGraphics, objItem.Children, objItem.Size,
                         New DisplayArea(objRect.Parent, objRect.Left + 2, objRect.Top + Me.Font.Height + 2,
                                         objRect.Width - 4, objRect.Height - Me.Font.Height - 4), vintDepth + 1)
            End If
        Next

    End Sub

#End Region

End Class
