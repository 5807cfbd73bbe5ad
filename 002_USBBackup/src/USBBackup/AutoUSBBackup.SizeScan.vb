' This partial form class turns clicks on buttons and grid cells into help text, clears its
' registry entries after two confirmations, resets the backup grid and measures folder sizes on a
' BackgroundWorker. ShowStatusMessage is the one place text is written: a target key picks one of
' three rich text boxes, and one key also restarts tmrStatusRevert so that OnStatusRevertTick
' blanks the status box later. The size scan needs AttachWorkerEvents to run before StartSizeScan.
' RunSizeScan then reads grid rows 0 to 19 on the UI thread through Invoke, sizes folders with
' DirectorySizeBackground on the worker thread, and writes the per-row megabytes and their sums
' into row 20. StartUsbWatcher separately starts a WMI event watcher from a WQL query.
Imports System.IO
Imports System.Management
Imports System.ComponentModel

Namespace USBBackup
Partial Public Class AutoUSBBackup
    Inherits Form

#Region "Fields"

#Region "Background Worker"
    ''' <summary>
    ''' AttachWorkerEvents, StartSizeScan, CancelSizeScan and RunSizeScan all use this field, so it
    ''' must hold an instance before any of them is called.
    ''' </summary>
    Private _backgroundWorker As BackgroundWorker
#End Region

#End Region

#Region "Navigation"

    ''' <summary>
    ''' The Select Case matches the clicked button's Name against eleven table strings, and each
    ''' match writes one message to the folder-name box; a name that matches no case writes nothing.
    ''' </summary>
    Private Sub OnNavButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnItemAdd.Click, btnItemRemove.Click, btnMinimize.Click, btnUninstall.Click
        ' The cast expects every control in the Handles list to be a Button; any other sender type
        ' throws InvalidCastException.
        Dim btn As Button = CType(sender, Button)
        Dim btnName As String = btn.Name
        Select Case btnName

            Case StringTable.bz(769366340)
                ShowStatusMessage(StringTable.bz(769363698), StringTable.bz(769363682))

            Case StringTable.bz(769366378)
                ShowStatusMessage(StringTable.bz(769363525), StringTable.bz(769363682))

            Case StringTable.bz(769366280)
                ShowStatusMessage(StringTable.bz(769363519), StringTable.bz(769363682))

            Case StringTable.bz(769366326)
                ShowStatusMessage(StringTable.bz(769360270), StringTable.bz(769363682))

            Case StringTable.bz(769366234)
                ShowStatusMessage(StringTable.bz(769360200), StringTable.bz(769363682))

            Case StringTable.bz(769366269)
                ShowStatusMessage(StringTable.bz(769360147), StringTable.bz(769363682))

            Case StringTable.bz(769366191)
                ShowStatusMessage(StringTable.bz(769360111), StringTable.bz(769363682))

            Case StringTable.bz(769366099)
                ShowStatusMessage(StringTable.bz(769359948), StringTable.bz(769363682))

            Case StringTable.bz(769366967)
                ShowStatusMessage(StringTable.bz(769359931), StringTable.bz(769363682))

            Case StringTable.bz(769367017)
                ShowStatusMessage(StringTable.bz(769360705), StringTable.bz(769363682))

            Case StringTable.bz(769366927)
                ShowStatusMessage(StringTable.bz(769360678), StringTable.bz(769363682))

        End Select
    End Sub

#End Region

#Region "Status Messages"
    ''' <summary>
    ''' Both parameters are Object, so the comparisons and the SelectedText assignment are
    ''' late-bound. A target matching none of the four keys does nothing. Calling Clear first leaves
    ''' the caret at the start, so setting SelectedText inserts the message with the alignment just
    ''' chosen.
    ''' </summary>
    Private Sub ShowStatusMessage(ByVal message As Object, ByVal target As Object)

        If target = StringTable.bz(769366627) Then
            rtxFileStatus.Clear()
            rtxFileStatus.SelectionAlignment = HorizontalAlignment.Center
            rtxFileStatus.SelectedText = message
        ElseIf target = StringTable.bz(769363682) Then
            rtxFolderName.Clear()
            rtxFolderName.SelectionAlignment = HorizontalAlignment.Center
            rtxFolderName.SelectedText = message
        ElseIf target = StringTable.bz(769364102) Then
            ' Stop then Start restarts the interval, so a new message gets the full display time
            ' even if an earlier one was still counting down.
            tmrStatusRevert.Stop()
            tmrStatusRevert.Start()
            rtxStatus.Show()
            rtxStatus.Clear()
            rtxStatus.SelectionAlignment = HorizontalAlignment.Left
            rtxStatus.SelectedText = message
        ElseIf target = StringTable.bz(769363690) Then
            ' Stopping the timer keeps a pending tick from blanking this message, so it stays
            ' until something replaces it.
            tmrStatusRevert.Stop()
            rtxStatus.Clear()
            rtxStatus.SelectionAlignment = HorizontalAlignment.Left
            rtxStatus.SelectedText = message
        End If
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Picks a help message from the column and row under the mouse. Row 20 is the totals row that
    ''' RunSizeScan fills, so most columns show a separate message there. In columns 2 and 9, rows
    ''' below 8 get their own text as well. In column 3, rows 6 and 7 share a message, and a row
    ''' such as 12 falls to Case Else. Column 0 shows nothing.
    ''' </summary>
    Private Sub OnGridMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles dgvFileDirectory.MouseDown
        Dim hti As DataGridView.HitTestInfo
        hti = dgvFileDirectory.HitTest(e.X, e.Y)
        ' Clicks on headers or on the empty grid area report a type other than Cell, so they
        ' produce no message.
        If hti.Type = DataGridViewHitTestType.Cell Then
            Select Case hti.ColumnIndex
                Case 0
                Case 1
                    If hti.RowIndex = 20 Then _
                        ShowStatusMessage(StringTable.bz(769360606), StringTable.bz(769363682)) Else _
                        ShowStatusMessage(StringTable.bz(769360530), StringTable.bz(769363682))
                Case 2
                    If hti.RowIndex = 20 Then _
                        ShowStatusMessage(StringTable.bz(769360564), StringTable.bz(769363682)) Else _
                        If hti.RowIndex < 8 Then _
                        ShowStatusMessage(StringTable.bz(769361350), StringTable.bz(769363682)) Else _
                        ShowStatusMessage(StringTable.bz(769361216), StringTable.bz(769363682))
                Case 3
                    Select Case hti.RowIndex
                        Case 0
                            ShowStatusMessage(StringTable.bz(769361178), StringTable.bz(769363682))
                        Case 1
                            ShowStatusMessage(StringTable.bz(769361118), StringTable.bz(769363682))
                        Case 2
                            ShowStatusMessage(StringTable.bz(769361052), StringTable.bz(769363682))
                        Case 3
                            ShowStatusMessage(StringTable.bz(769361001), StringTable.bz(769363682))
                        Case 4
                            ShowStatusMessage(StringTable.bz(769361912), StringTable.bz(769363682))
                        Case 5
                            ShowStatusMessage(StringTable.bz(769361838), StringTable.bz(769363682))
                        Case 6
                            ShowStatusMessage(StringTable.bz(769361670), StringTable.bz(769363682))
                        Case 7
                            ShowStatusMessage(StringTable.bz(769361670), StringTable.bz(769363682))
                        Case 20
                            ShowStatusMessage(StringTable.bz(769361661), StringTable.bz(769363682))
                        Case Else
                            ShowStatusMessage(StringTable.bz(769361518), StringTable.bz(769363682))
                    End Select
                Case 4
                    If hti.RowIndex = 20 Then _
                        ShowStatusMessage(StringTable.bz(769374668), StringTable.bz(769363682)) Else _
                        ShowStatusMessage(StringTable.bz(769374651), StringTable.bz(769363682))
                Case 5
                    If hti.RowIndex = 20 Then _
                        ShowStatusMessage(StringTable.bz(769374518), StringTable.bz(769363682)) Else _
                        ShowStatusMessage(StringTable.bz(769374524), StringTable.bz(769363682))
                Case 6
                    If hti.RowIndex = 20 Then _
                        ShowStatusMessage(StringTable.bz(769374348), StringTable.bz(769363682)) Else _
                        ShowStatusMessage(StringTable.bz(769374277), StringTable.bz(769363682))
                Case 7
                    If hti.RowIndex = 20 Then _
                        ShowStatusMessage(StringTable.bz(769374518), StringTable.bz(769363682)) Else _
                        ShowStatusMessage(StringTable.bz(769375192), StringTable.bz(769363682))
                Case 8
                    If hti.RowIndex = 20 Then _
                        ShowStatusMessage(StringTable.bz(769375084), StringTable.bz(769363682)) Else _
                        ShowStatusMessage(StringTable.bz(769374937), StringTable.bz(769363682))
                Case 9
                    If hti.RowIndex = 20 Then _
                        ShowStatusMessage(StringTable.bz(769374518), StringTable.bz(769363682)) Else _
                        If hti.RowIndex < 8 Then _
                        ShowStatusMessage(StringTable.bz(769374518), StringTable.bz(769363682)) Else _
                        ShowStatusMessage(StringTable.bz(769374832), StringTable.bz(769363682))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Header clicks report an index of -1, so the folder-name box is cleared only for real data
    ''' cells.
    ''' </summary>
    Private Sub OnGridCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvFileDirectory.CellClick
        dgvFileDirectory.SelectionMode = DataGridViewSelectionMode.CellSelect
        If e.ColumnIndex > -1 AndAlso e.RowIndex > -1 Then rtxFolderName.Clear()
    End Sub

    ''' <summary>
    ''' Cancelling either of the two OK/Cancel prompts writes a timed status message and returns. If
    ''' the application key is absent, the user is told so and the application keeps running.
    ''' Otherwise the key tree and the value named after Application.ProductName are deleted, and
    ''' the application exits.
    ''' </summary>
    Private Sub OnClearRegistryClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuClearRegistry.Click
        If MessageBox.Show(StringTable.bz(769374752), StringTable.bz(769375620), MessageBoxButtons.OKCancel) = DialogResult.Cancel Then
            ShowStatusMessage(StringTable.bz(769362111), StringTable.bz(769364102)) : Return
        End If
        If MessageBox.Show(StringTable.bz(769375644), StringTable.bz(769375489), MessageBoxButtons.OKCancel) = DialogResult.Cancel Then
            ShowStatusMessage(StringTable.bz(769362111), StringTable.bz(769364102)) : Return
        End If

        ' OpenSubKey returns Nothing when the key does not exist, which separates "nothing to
        ' clear" from a real deletion.
        If My.Computer.Registry.CurrentUser.OpenSubKey(StringTable.bz(769375509)) Is Nothing Then
            MsgBox(StringTable.bz(769375525))
            Return
        End If

        ' Any exception from either deletion is caught here, including a Nothing return from the
        ' second OpenSubKey, so the message and exit below follow either way.
        Try
            My.Computer.Registry.CurrentUser.DeleteSubKeyTree(StringTable.bz(769375509))
            My.Computer.Registry.CurrentUser.OpenSubKey(StringTable.bz(769363452), True).DeleteValue(Application.ProductName)
        Catch
        End Try

        MessageBox.Show(StringTable.bz(769375454))
        _exitConfirmed = True
        ExitApplication()
    End Sub

    ''' <summary>
    ''' Rebuilds and shows the folder list and checks the paths before touching the grid, so the
    ''' loops below see the refreshed rows. The grid needs at least 21 rows, or Rows(20) throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub ResetGridValues()
        BuildFolderList()
        ShowFolders()
        ValidateBackupPaths()
        For n As Integer = 0 To 9
            ' Under late binding, a True cell value compares equal to -1, so a checked first
            ' column gives -1 (checked) in the second column and anything else gives 0.
            If dgvFileDirectory.Rows(n).Cells(StringTable.bz(769364611)).Value = -1 Then
                dgvFileDirectory.Rows(n).Cells(StringTable.bz(769364865)).Value = -1
            Else
                dgvFileDirectory.Rows(n).Cells(StringTable.bz(769364865)).Value = 0
            End If
        Next

        For i As Integer = 0 To 20
            dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364630)).Value = StringTable.bz(769364910)
            ' This is the column that RunSizeScan reads as DaysToBackup, so each row starts with a
            ' 30-day window for its "new" size.
            dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364877)).Value = 30
        Next
        ' Row 20 holds totals, so its day cell gets the same table string as the size cells rather
        ' than a number.
        dgvFileDirectory.Rows(20).Cells(StringTable.bz(769364877)).Value = StringTable.bz(769364910)
        dgvFileDirectory.ClearSelection()
        RefreshBackupList()
        ShowStatusMessage(StringTable.bz(769375408), StringTable.bz(769364102))
    End Sub

    Private Sub OnStatusRevertTick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrStatusRevert.Tick
        ' Stopping first makes the timer fire once per message, and ShowStatusMessage restarts it
        ' for the next one.
        tmrStatusRevert.Stop()
        rtxStatus.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Returns a byte total, recursing into subfolders and skipping hidden and system files and
    ''' folders. With DaysToBackup 0 or less every file counts. With DaysToBackup 30, a file last
    ''' written 45 days ago but created 10 days ago still counts, because either date is enough.
    ''' DateDiff counts day boundaries crossed, so a file written at 23:59 is one day old at 00:01.
    ''' </summary>
    Public Function DirectorySizeBackground(ByVal sPath As String, Optional ByVal DaysToBackup As Integer = 0) As Long
        Dim dirInfo As New DirectoryInfo(sPath)
        Dim lngDirSize As Long
        Try
            For Each File As System.IO.FileInfo In dirInfo.GetFiles
                ' The mask is non-zero if either flag is set, so a file that is only hidden or
                ' only system is skipped too.
                If (File.Attributes And (FileAttributes.Hidden Or FileAttributes.System)) = 0 Then
                    If DaysToBackup > 0 Then
                        ' Or in VB does not short-circuit, so both DateDiff calls always run.
                        If DateDiff(DateInterval.Day, File.LastWriteTime, Now) <= DaysToBackup Or
                            DateDiff(DateInterval.Day, File.CreationTime, Now) <= DaysToBackup Then
                            lngDirSize += File.Length
                        End If
                    Else
                        lngDirSize += File.Length
                    End If
                End If
            Next
        Catch
        End Try
        ' Subfolders are listed in their own Try, so a failure while listing files still leaves
        ' the partial file total in lngDirSize and lets subfolder sizes be added.
        Try
            For Each dirSubInfo As System.IO.DirectoryInfo In dirInfo.GetDirectories
                If (dirSubInfo.Attributes And (FileAttributes.Hidden Or FileAttributes.System)) = 0 Then
                    ' The subfolder's total is already filtered file by file, so it is added
                    ' whatever the subfolder's own dates are.
                    lngDirSize += DirectorySizeBackground(dirSubInfo.FullName, DaysToBackup)
                End If
            Next
        Catch
        End Try
        Return lngDirSize
    End Function

#End Region

#Region "Background Worker Events"

    ''' <summary>
    ''' Call this once: each AddHandler adds another delegate, and a second call would make each
    ''' started scan run RunSizeScan twice.
    ''' </summary>
    Private Sub AttachWorkerEvents()
        ' RunSizeScan hands its grid and text access to the UI thread with Invoke.
        Control.CheckForIllegalCrossThreadCalls = False
        _backgroundWorker.WorkerReportsProgress = True
        _backgroundWorker.WorkerSupportsCancellation = True
        AddHandler _backgroundWorker.DoWork, AddressOf RunSizeScan
        AddHandler _backgroundWorker.ProgressChanged, AddressOf OnSizeScanProgress
        AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf OnSizeScanCompleted
    End Sub

    Private Sub StartSizeScan()
        ' RunWorkerAsync throws InvalidOperationException while the worker is busy, so a start
        ' request during a scan is ignored instead. The message uses the untimed status target, so
        ' it stays until the completion handler replaces it.
        If Not _backgroundWorker.IsBusy Then
            ShowStatusMessage(StringTable.bz(769375338), StringTable.bz(769363690))
            _backgroundWorker.RunWorkerAsync()
        End If
    End Sub

    Private Sub CancelSizeScan()
        ' CancelAsync only sets CancellationPending. RunSizeScan checks it at the start of each
        ' row, so a folder being sized finishes before the loop stops.
        If _backgroundWorker.WorkerSupportsCancellation Then _backgroundWorker.CancelAsync()
    End Sub

    ''' <summary>
    ''' The scan has three steps. It first marks every qualifying row and the totals row with a
    ''' placeholder in both size columns. It then sizes each row in turn. Finally it writes the two
    ''' sums into row 20.
    ''' </summary>
    Private Sub RunSizeScan(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        ' Runs on the worker thread; only the folder scans run here, and every grid and text
        ' access is handed to the UI thread with Invoke.
        Dim newSizeSumMB, totalSizeSumMB As Long
        Invoke(Sub()
                   rtxStatus.Refresh()
                   For n As Integer = 0 To 19
                       ' A row qualifies only when its checkbox cell is True and its path text is
                       ' longer than two characters.
                       If dgvFileDirectory.Rows(n).Cells(StringTable.bz(769364611)).Value = True And _
                             dgvFileDirectory.Rows(n).Cells(StringTable.bz(769364918)).Value.ToString.Length > 2 Then
                           dgvFileDirectory.Rows(n).Cells(StringTable.bz(769364630)).Value = StringTable.bz(769375256)
                           dgvFileDirectory.Rows(n).Cells(StringTable.bz(769364655)).Value = StringTable.bz(769375256)
                           ' A DBNull day count is replaced with the table string used for blank
                           ' cells, and Val later reads that cell for the day window.
                           If IsDBNull(dgvFileDirectory.Rows(n).Cells(StringTable.bz(769364877)).Value) Then _
                               dgvFileDirectory.Rows(n).Cells(StringTable.bz(769364877)).Value = StringTable.bz(769364910)
                       End If
                   Next
                   dgvFileDirectory.Rows(20).Cells(StringTable.bz(769364630)).Value = StringTable.bz(769375256)
                   dgvFileDirectory.Rows(20).Cells(StringTable.bz(769364655)).Value = StringTable.bz(769375256)
               End Sub)

        ' Invoke blocks until the UI thread has run the delegate, so lambdas that capture i always
        ' read the current row before the loop moves on.
        For i As Integer = 0 To 19
            ' Test for cancellation
            If _backgroundWorker.CancellationPending Then
                e.Cancel = True
                Exit For
            Else
                _backgroundWorker.ReportProgress(i)
                If Invoke(Function() dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364611)).Value = True And _
                    dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364918)).Value.ToString.Length > 2) Then
                    Dim fullpath As Object = Invoke(Function() dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364918)).Value)
                    ' Val returns 0 for text with no leading number, and 0 makes
                    ' DirectorySizeBackground count every file, so that row's new size equals its
                    ' total size.
                    Dim DaysToBackup As Integer = Val(Invoke(Function() dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364877)).Value))
                    ' Rows 0, 1, 2 and 4 ignore the path cell and use the current user's special
                    ' folders. Row 3 and rows 5 to 19 keep the path read from the cell.
                    Select Case i
                        Case 0 : fullpath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                        Case 1 : fullpath = My.Computer.FileSystem.SpecialDirectories.MyPictures
                        Case 2 : fullpath = My.Computer.FileSystem.SpecialDirectories.MyMusic
                        Case 3
                        Case 4 : fullpath = My.Computer.FileSystem.SpecialDirectories.Desktop
                    End Select
                    Dim newSizeMB, totalSizeMB As Long
                    ' Only rows with this second column set are sized. The -1 given to other rows
                    ' is turned into the blank-cell string on write-back and is never added to the
                    ' sums.
                    If Invoke(Function() dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364865)).Value = True) Then
                        ' Dividing with / gives a Double, and the implicit conversion to Long
                        ' rounds half to even: 1,572,864 bytes is 1.5 MB and becomes 2, while
                        ' 524,288 bytes is 0.5 MB and becomes 0.
                        newSizeMB = _
                        (DirectorySizeBackground(fullpath, DaysToBackup) / 1024) / 1024
                        totalSizeMB = _
                        (DirectorySizeBackground(fullpath) / 1024) / 1024
                    Else
                        newSizeMB = -1
                        totalSizeMB = -1
                    End If
                    ' A size that rounds to 0 MB shows a separate table string instead of a number
                    ' and is left out of the row-20 sums.
                    Const sizeLimit As Integer = 1
                    ' The sums are updated inside this UI-thread delegate. Because Invoke blocks
                    ' the worker thread, the two threads never update them at the same time.
                    Invoke(Sub()
                               If newSizeMB < 0 Then
                                   dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364655)).Value = StringTable.bz(769364910)
                               ElseIf newSizeMB < sizeLimit Then
                                   dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364655)).Value = StringTable.bz(769362900)
                               Else
                                   dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364655)).Value = newSizeMB
                                   newSizeSumMB += newSizeMB
                               End If
                               If totalSizeMB < 0 Then
                                   dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364630)).Value = StringTable.bz(769364910)
                               ElseIf totalSizeMB < sizeLimit Then
                                   dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364630)).Value = StringTable.bz(769362900)
                               Else
                                   dgvFileDirectory.Rows(i).Cells(StringTable.bz(769364630)).Value = totalSizeMB
                                   totalSizeSumMB += totalSizeMB
                               End If
                           End Sub)
                End If
            End If
        Next
        ' This also runs after cancellation, so row 20 then shows sums for only the rows finished
        ' before the loop stopped.
        Invoke(Sub()
                   dgvFileDirectory.Rows(20).Cells(StringTable.bz(769364630)).Value = totalSizeSumMB
                   dgvFileDirectory.Rows(20).Cells(StringTable.bz(769364655)).Value = newSizeSumMB
               End Sub)
    End Sub

    ''' <summary>
    ''' This runs on the UI thread after DoWork returns. A cancelled scan writes no message, so the
    ''' scan-start text stays. An error sends its message to the file-status box, and a normal
    ''' finish uses the timed status box. The panel turns light green in all three cases.
    ''' </summary>
    Private Sub OnSizeScanCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        If e.Cancelled Then
        ElseIf Not (e.Error Is Nothing) Then
            ShowStatusMessage(StringTable.bz(769375275) &
                                  e.Error.Message, StringTable.bz(769366627))
        Else
            ShowStatusMessage(StringTable.bz(769376221), StringTable.bz(769364102))
        End If
        pnlTotal.BackColor = Color.LightGreen
    End Sub

    Private Sub OnSizeScanProgress(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)

    End Sub

#End Region

#Region "Core MenuStrip Programming"

    ''' <summary>
    ''' Acts on a panel key. The first case lays cmsCoreController over the grid at the grid's
    ''' location and width, 10 pixels taller, and empties its items before showing the controls. The
    ''' other cases hide everything, show help, move the selection, write a message or set a row-20
    ''' cell.
    ''' </summary>
    Private Sub ShowPanel(ByVal panelName As String)
        Select Case panelName
            Case StringTable.bz(769376163)
                cmsCoreController.BringToFront()
                cmsCoreController.Width = dgvFileDirectory.Width
                cmsCoreController.Height = dgvFileDirectory.Height + 10
                cmsCoreController.Location = dgvFileDirectory.Location
                cmsCoreController.Items.Clear()
                cmsCoreController.Show()
                PositionButtons()
                grpControl.Show()
                grpControl.BringToFront()
                rtxHELP.Show()
                rtxHELP.BringToFront()
                rtxHELP.Hide()
            Case StringTable.bz(769364102)
                ' The index counts from the end of the list filled by AddListItem, so this selects
                ' the most recently added item.
                cmsCoreController.SelectedIndex = cmsCoreController.Items.Count - 1
            Case StringTable.bz(769376171)
                cmsCoreController.Hide()
                cmsAutoHide.Hide()
                grpControl.Hide()
                rtxHELP.Hide()
            Case StringTable.bz(769376179)
                rtxHELP.Show()
            Case StringTable.bz(769376187)
                ' This selects the seventh item from the end of the list.
                cmsCoreController.SelectedIndex = cmsCoreController.Items.Count - 7
            Case StringTable.bz(769376067)
                ShowStatusMessage(StringTable.bz(769366701), StringTable.bz(769366627))
            Case StringTable.bz(769376075)
                dgvFileDirectory.Rows(20).Cells(StringTable.bz(769364807)).Value = StringTable.bz(769376083)
        End Select
    End Sub

    ''' <summary>
    ''' The entry must contain the separator and at least two characters after its first occurrence,
    ''' or s(1) or Substring(0, 2) throws.
    ''' </summary>
    Private Sub ValidateEntry(ByVal entry As String)
        Dim s() As String = Split(entry, StringTable.bz(769376089))
        If s(1).Substring(0, 2).Trim = String.Empty Then
        Else
        End If
    End Sub

    Private Sub LogInfo(ByVal message As String)
        ' The message is wrapped in a table prefix and suffix and sent to the timed status box, so
        ' it clears itself when tmrStatusRevert fires.
        ShowStatusMessage(StringTable.bz(769376097) & message & _
                    StringTable.bz(769376114), StringTable.bz(769364102))

    End Sub

    Private Sub AddListItem(ByVal item As String)
        ' Items are appended at the end, which is the order the Count-based selections in
        ' ShowPanel rely on.
        cmsCoreController.Items.Add(item)
    End Sub

#End Region

#Region "USB Detection"

    Private Sub StartUsbWatcher()
        Dim watchQuery As New WqlEventQuery(StringTable.bz(769376127))
        ' The watcher is stored in the watch field rather than a local, so it stays referenced
        ' after this method returns. Start begins listening for events that match the query.
        watch = New ManagementEventWatcher
        watch.Query = watchQuery
        watch.Start()
    End Sub
#End Region

End Class
End Namespace
