' Lets the user maintain a 21-row grid of backup locations. Rows 0–19 hold source folders, each
' with an enabled flag, an existence flag and a day-count cycle, and row 20 holds the target
' drive. Cell clicks pick or clear folders and mark the table unsaved. ApplyChanges checks the day
' counts, then RefreshBackupList normalises the rows, checks each folder exists, writes each row
' to the current user's registry and reloads settings. CalculateBackupSizes sums each existing
' folder recursively through DirectorySize, and DetectUsbDrives either takes a single drive at
' once or opens a list whose pick DriveSelected handles through the AwaitingDriveChoice flag.
Imports System.IO

Namespace USBBackup
Partial Public Class AutoUSBBackup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True once RefreshBackupList has saved, and False when CalculateSizes starts a size scan.
    ''' </summary>
    Dim _configChanged As Boolean
    Public USBDriveName As String
    ''' <summary>
    ''' A two-character drive root such as "E:", with no trailing backslash; written by
    ''' DetectUsbDrives or DriveSelected and copied into row 20's BackupLocation cell.
    ''' </summary>
    Public USBDriveLetter As String
    ''' <summary>
    ''' True only while the drive list is open for a choice; DriveSelected clears it before acting,
    ''' so later index changes on the list are ignored.
    ''' </summary>
    Dim AwaitingDriveChoice As Boolean
    ''' <summary>
    ''' The four drive lists are parallel: the same index describes the same drive, because
    ''' DetectUsbDrives adds to all four together or to none.
    ''' </summary>
    Dim _driveRoots As ArrayList
    Dim _driveLabels As ArrayList
    Dim _driveVolumeNames As ArrayList
    Dim _driveTypes As ArrayList
    ''' <summary>
    ''' When set, RefreshBackupList restarts EvaluationTimer after every save.
    ''' </summary>
    Dim IsEvaluation As Boolean
    ''' <summary>
    ''' Read by HandleFormClosing to tell a confirmed exit from a plain window close.
    ''' </summary>
    Dim _exitConfirmed As Boolean

    ''' <summary>
    ''' Classifies the clicked cell. Edits in columns 1 and 7 (rows 0–19), column 2 (rows above 7)
    ''' and columns 3 and 9 (custom rows 8–19) mark the table unsaved. Column 3 then acts as a
    ''' folder-picker button and column 9 as a clear button for those custom rows.
    ''' </summary>
    Private Sub HandleCellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles USBBackupLocations.CellClick

        Dim CurrentSelection_Column As Integer
        Dim CurrentSelection_Row As Integer
        Dim unsavedEdit As Boolean
        CurrentSelection_Column = e.ColumnIndex
        CurrentSelection_Row = e.RowIndex

        unsavedEdit = False

        If (CurrentSelection_Column = 1 Or CurrentSelection_Column = 7) And CurrentSelection_Row < 20 Then
            unsavedEdit = True
        End If

        If CurrentSelection_Column = 2 And CurrentSelection_Row > 7 Then
            unsavedEdit = True
        End If

        If (CurrentSelection_Column = 3 Or CurrentSelection_Column = 9) And (CurrentSelection_Row > 7 And CurrentSelection_Row < 20) Then
            unsavedEdit = True
        End If

        If CurrentSelection_Column = 7 And CurrentSelection_Row = 20 Then
            unsavedEdit = False
        End If

        ' Salmon marks unsaved edits; ApplyChanges turns the button green after a successful save.
        If unsavedEdit = True Then
            ApplyChangesButton.BackColor = Color.LightSalmon
            'Message: you have changed a value field on this table.
            ShowStatusMessage("Changes have been made but not yet saved!", "AutoUSBBackup")
        End If

        ' Rows 8–19 of column 3 pick a custom folder; rows 5–7 of the same column open the folder
        ' list instead.
        If CurrentSelection_Column = 3 And CurrentSelection_Row > 7 And CurrentSelection_Row < 20 Then
            'Select backup source button
            Dim pickedPath As Object
            pickedPath = USBBackupLocations.Rows(CurrentSelection_Row).Cells("BackupLocation").Value
            pickedPath = PickFolder(pickedPath)
            ' PickFolder returns the literal "Canceled" when the dialog is dismissed, so the cell
            ' keeps its old path.
            If pickedPath = "Canceled" Then
                Exit Sub
            End If
            ' A picked path under two characters after trimming is stored empty; RefreshBackupList
            ' later turns any path under four characters into the placeholder text.
            If pickedPath.Trim.Length < 2 And CurrentSelection_Row > -1 Then
                pickedPath = String.Empty
            End If
            USBBackupLocations.Rows(CurrentSelection_Row).Cells("BackupLocation").Value = pickedPath
            ' Existence is unknown until ValidateBackupPaths runs during the next save.
            USBBackupLocations.Rows(CurrentSelection_Row).Cells("BackupLocationExists").Value = "Unknown"

        ElseIf CurrentSelection_Column = 3 And CurrentSelection_Row > 4 And CurrentSelection_Row < 8 Then
            BuildFolderList()
            ShowFolders()
        End If

        ' Full-row selection highlights the row being removed while the confirmation box is open.
        If CurrentSelection_Column = 9 And CurrentSelection_Row > -1 And CurrentSelection_Row < 20 AndAlso CurrentSelection_Row > 7 Then
            'Clear Value
            USBBackupLocations.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            USBBackupLocations.Rows(CurrentSelection_Row).Selected = True
            If MessageBox.Show("Are you sure you want to remove this backup location?", "Are you sure?", MessageBoxButtons.OKCancel) = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            ' The placeholder text is what RefreshBackupList treats as "no location set".
            USBBackupLocations.Rows(CurrentSelection_Row).Cells("BackupLocation").Value = "Set Custom Backup Path"
            USBBackupLocations.Rows(CurrentSelection_Row).Cells("BackupLocationExists").Value = "Unknown"
            USBBackupLocations.Rows(CurrentSelection_Row).Cells("Enabled").Value = False
            USBBackupLocations.Rows(CurrentSelection_Row).Cells("BackupPercent").Value = False
            USBBackupLocations.Rows(CurrentSelection_Row).Cells("Progress").Value = "0"

            ' Only the directory is written at once, under the key named "Backup" plus the row
            ' index (row 9 gives Backup9); the other cleared cells reach the registry on the next
            ' RefreshBackupList.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup\Backup" + CStr(CurrentSelection_Row), "BackupDirectory", "Unknown")

        End If

    End Sub

    ''' <summary>
    ''' Opens the folder dialog at the cell's current path and returns the chosen path on OK, or the
    ''' marker "Canceled" otherwise; the Object return makes the caller's Trim and comparison
    ''' late-bound.
    ''' </summary>
    Private Function PickFolder(ByVal DefaultSourcePath As String) As Object
        FolderBrowserDialog1.SelectedPath = DefaultSourcePath
        FolderBrowserDialog1.ShowNewFolderButton = False

        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Return FolderBrowserDialog1.SelectedPath
        Else
            Return "Canceled"
        End If

    End Function

    Private Sub RefreshBackupList()
        ' When row 2 is enabled (-1, the VB value of True), row 3 is switched off, so the two are
        ' never saved enabled together.
        If USBBackupLocations.Rows(2).Cells("Enabled").Value = -1 Then
            USBBackupLocations.Rows(3).Cells("Enabled").Value = 0
        End If

        _enabledValues.Clear()
        _rowPaths.Clear()
        _lastRunDates.Clear()
        _rowSizes.Clear()

        Dim b As Integer
        For b = 0 To 19
            _enabledValues.Add(USBBackupLocations.Rows(b).Cells("Enabled").Value)
            ' Trailing backslashes are trimmed: "D:\Data\" becomes "D:\Data", while a bare root
            ' "D:\" becomes "D:" and, being under four characters, is replaced by the placeholder
            ' below.
            _rowPaths.Add(USBBackupLocations.Rows(b).Cells("BackupLocation").Value.ToString().TrimEnd("\"))
            _lastRunDates.Add(USBBackupLocations.Rows(b).Cells("BackupLocationExists").Value)
            _rowSizes.Add(USBBackupLocations.Rows(b).Cells("Progress").Value)
        Next

        Dim SORTENABLED As New ArrayList()
        Dim SORTFOLDERS As New ArrayList()
        Dim SORTEXISTS As New ArrayList()
        Dim SORTCYCLES As New ArrayList()
        For b = 0 To 19
            SORTENABLED.Add(_enabledValues(b))
            SORTFOLDERS.Add(_rowPaths(b).ToString())
            SORTEXISTS.Add(_lastRunDates(b))
            SORTCYCLES.Add(_rowSizes(b))
        Next

        _enabledValues.Clear()
        _rowPaths.Clear()
        _lastRunDates.Clear()
        _rowSizes.Clear()
        ' Rebuilds the class lists in the same row order from the local copies; defaults are used
        ' only for indexes past the copied count.
        For b = 0 To 19
            If b < SORTEXISTS.Count Then
                'Copy Values
                _enabledValues.Add(SORTENABLED.Item(b))
                _rowPaths.Add(SORTFOLDERS.Item(b))
                _lastRunDates.Add(SORTEXISTS.Item(b))
                _rowSizes.Add(SORTCYCLES.Item(b))
            Else
                'Add Values
                _enabledValues.Add(False)
                _rowPaths.Add(String.Empty)
                _lastRunDates.Add("Unknown")
                _rowSizes.Add(0)
            End If
        Next

        'CHECK IF THEY ARE LESS THAN 4 CHARACTERS
        For b = 0 To 19
            ' Besides rejecting short paths, this guarantees at least four characters, so
            ' Substring(1, 2) below cannot run past the end.
            If _rowPaths(b).ToString().Trim().Length < 4 Then
                _rowPaths(b) = ("Set Custom Backup Path")
            End If
        Next

        'IF PATH DOES NOT START WITH X:\ THEN MAKE INVALID
        For b = 0 To 19
            ' Only drive-letter paths survive: "E:\Work" passes, while "\\srv\share" yields "\s"
            ' and the placeholder itself yields "et", so both stay as the placeholder.
            If _rowPaths(b).ToString().Substring(1, 2) <> ":\" Then
                _rowPaths(b) = ("Set Custom Backup Path")
            End If
        Next

        'RESET BACKUP LOCATION IF NOT SELECTED
        For b = 0 To 19
            ' Unset rows are saved disabled, with existence "Unknown" and a zero-day cycle.
            If _rowPaths(b) = "Set Custom Backup Path" Then
                _enabledValues(b) = (False)
                _lastRunDates(b) = ("Unknown")
                _rowSizes(b) = ("0")
            End If
        Next

        'CHECK IF BACKUP DIRECTORY EXISTS
        ValidateBackupPaths()
        _configChanged = True

        ShowStatusMessage("Changes have been saved", "AutoUSBBackup")
        For b = 0 To 19
            ' Each row's enabled flag is stored under the BackupPercent value name, its path under
            ' BackupDirectory and its day cycle under Progress, in key Backup0 to Backup19.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup\Backup" + CStr(b), "BackupPercent", _enabledValues(b))
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup\Backup" + CStr(b), "BackupDirectory", _rowPaths(b))
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup\Backup" + CStr(b), "Progress", _rowSizes(b))
            ' Sizes shown earlier may no longer match the saved paths, so both size columns go
            ' back to "Unknown" until the next scan.
            USBBackupLocations.Rows(b).Cells("BackupSize").Value = ("Unknown")
            USBBackupLocations.Rows(b).Cells("Total_Size_for_Direcotry").Value = ("Unknown")
        Next

        ' When row 20 holds the upper-case placeholder text, RemoveLicense runs; otherwise row
        ' 20's value is saved as BackupEventPath.
        If Trim(CStr(USBBackupLocations.Rows(20).Cells("BackupLocation").Value)) = "SET CUSTOM BACKUP PATH" Then
            RemoveLicense()
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup", "BackupEventPath", USBBackupLocations.Rows(20).Cells("BackupLocation").Value)
        End If
        Try
            ' Reloads the grid and flags from the registry values just written; an
            ' ArgumentException is swallowed so the save still finishes.
            LoadSettings()
        Catch ex As ArgumentException
            ' As in OnFormLoad: its registry names are hidden strings (StringTable), not text here.
        End Try

        If IsEvaluation Then
            EvaluationTimer.Start()
        End If

    End Sub

    ''' <summary>
    ''' For rows 0–19, a path longer than two characters is checked with DirectoryExists. The result
    ''' goes into the BackupPercent cell, which CalculateBackupSizes uses as the "exists" flag, and
    ''' into the BackupLocationExists registry value. Missing or too-short paths also get Enabled 0
    ''' and a "0" cycle. "D:\" (three characters) is checked, but "D:" is not.
    ''' </summary>
    Private Sub ValidateBackupPaths()

        Dim counter As Integer = 0
        Do While counter <= 19
            If USBBackupLocations.Rows(counter).Cells("BackupLocation").Value.ToString.Length > 2 Then
                If My.Computer.FileSystem.DirectoryExists(USBBackupLocations.Rows(counter).Cells("BackupLocation").Value) = True Then
                    USBBackupLocations.Rows(counter).Cells("BackupPercent").Value = True
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup\Backup" + CStr(counter), "BackupLocationExists", True)
                Else
                    USBBackupLocations.Rows(counter).Cells("BackupPercent").Value = False
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup\Backup" + CStr(counter), "BackupLocationExists", False)
                    USBBackupLocations.Rows(counter).Cells("Enabled").Value = 0
                    USBBackupLocations.Rows(counter).Cells("Progress").Value = ("0")
                End If
            Else
                USBBackupLocations.Rows(counter).Cells("BackupPercent").Value = False
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup\Backup" + CStr(counter), "BackupLocationExists", False)
                USBBackupLocations.Rows(counter).Cells("Enabled").Value = 0
                USBBackupLocations.Rows(counter).Cells("Progress").Value = ("0")
            End If
            counter = counter + 1
        Loop

    End Sub

    ''' <summary>
    ''' On OK, starts the size scan through StartSizeScan and clears _configChanged; Cancel only
    ''' reports that nothing was saved.
    ''' </summary>
    Private Sub CalculateSizes(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCalculateSizes.Click

        If MessageBox.Show("We suggest using select files to add existing filtered selection to help free up space." + vbNewLine + vbNewLine + "Would you like to add this path to the selected files as well?", "AutoUSBBackup", MessageBoxButtons.OKCancel) = System.Windows.Forms.DialogResult.Cancel Then
            ShowStatusMessage("Changes have not been saved", "AutoUSBBackup")
        Else
            FreeSpacePanel.BackColor = Color.LightPink
            StartSizeScan()
            _configChanged = False
        End If

    End Sub

    Private Sub CalculateBackupSizes()

        ShowStatusMessage("Reading...", "AutoUSBBackup")
        ' Repaints the status box now, since the scan below blocks the UI thread until it
        ' finishes.
        StatusTextBox.Refresh()

        Dim counter As Integer
        Dim sizeText As String
        Dim filteredSizeMB As Long
        Dim PartialSpaceNeeded As Long
        Dim fullSizeMB As Long
        Dim TotalSpaceNeeded As Long
        Dim Daysback As Integer

        For counter = 0 To 19
            ' Only rows whose folder was found to exist and whose path is longer than two
            ' characters are scanned; the rest get "Unknown" in both size columns.
            If USBBackupLocations.Rows(counter).Cells("BackupPercent").Value = True And USBBackupLocations.Rows(counter).Cells("BackupLocation").Value.ToString.Length > 2 Then

                Dim BackupDirectoryPath As Object = USBBackupLocations.Rows(counter).Cells("BackupLocation").Value

                ' Val turns the cycle text into a day count; non-numeric text gives 0, which
                ' DirectorySize treats as no date filter.
                Daysback = Val(USBBackupLocations.Rows(counter).Cells("Progress").Value)

                'These are default backup paths to folders, common.
                Select Case (counter)
                    ' Rows 0, 1, 2 and 4 always measure the user's Documents, Pictures, Music and
                    ' Desktop folders, whatever path the cell shows; row 3 and rows 5–19 use the
                    ' cell's path.
                    Case 0
                        BackupDirectoryPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                    Case 1
                        BackupDirectoryPath = My.Computer.FileSystem.SpecialDirectories.MyPictures
                    Case 2
                        BackupDirectoryPath = My.Computer.FileSystem.SpecialDirectories.MyMusic
                    Case 3
                    'Do nothing
                    Case 4
                        BackupDirectoryPath = My.Computer.FileSystem.SpecialDirectories.Desktop
                End Select

                'Just count filtered
                filteredSizeMB = CLng(DirectorySize(BackupDirectoryPath, Daysback) / 1024 / 1024)
                'Full not filtered.
                fullSizeMB = CLng(DirectorySize(BackupDirectoryPath) / 1024 / 1024)
                ' Bytes become whole megabytes through CLng, which rounds half to even: 1,572,864
                ' bytes (1.5 MB) shows 2, while 524,288 bytes (0.5 MB) rounds to 0 and shows "<1MB
                ' ".
                sizeText = filteredSizeMB

                If filteredSizeMB < 0 Or USBBackupLocations.Rows(counter).Cells("BackupPercent").Value = False Then
                    sizeText = "Unknown"
                ElseIf filteredSizeMB < 1 Then
                    'We got bytes if we don't get rid of in MB then output <1MB
                    sizeText = "<1MB "
                End If

                USBBackupLocations.Rows(counter).Cells("BackupSize").Value = sizeText

                ' Every scanned row adds to TotalSpaceNeeded, but only rows whose Enabled cell is
                ' true add to PartialSpaceNeeded, and only the partial total reaches the grid.
                If filteredSizeMB > 0 Then
                    'Add to full size
                    TotalSpaceNeeded = TotalSpaceNeeded + filteredSizeMB
                End If
                'Only if enabled, then add to needed space if we enable it.
                If USBBackupLocations.Rows(counter).Cells("Enabled").Value And filteredSizeMB > 0 Then
                    PartialSpaceNeeded = PartialSpaceNeeded + filteredSizeMB
                End If

                ' The unfiltered size gets the same formatting in the Total_Size_for_Direcotry
                ' column.
                sizeText = fullSizeMB

                If fullSizeMB < 0 Or USBBackupLocations.Rows(counter).Cells("BackupPercent").Value = False Then
                    sizeText = "Unknown"
                ElseIf fullSizeMB < 1 Then
                    'We got bytes if we don't get rid of in MB then output <1MB
                    sizeText = "<1MB "
                End If

                USBBackupLocations.Rows(counter).Cells("Total_Size_for_Direcotry").Value = sizeText

            Else
                USBBackupLocations.Rows(counter).Cells("BackupSize").Value = "Unknown"
                USBBackupLocations.Rows(counter).Cells("Total_Size_for_Direcotry").Value = "Unknown"
            End If
        Next

        ' Row 20 shows the MB needed for enabled rows: enabled rows of 120 MB and 30 MB give 150.
        USBBackupLocations.Rows(20).Cells("BackupSize").Value = PartialSpaceNeeded

        ShowStatusMessage("Reading Completed", "AutoUSBBackup")
    End Sub

    ''' <summary>
    ''' Recursively sums the bytes of files that are neither hidden nor system. When DaysToBackup is
    ''' above 0, only files whose last write is at most that many calendar days old count. DateDiff
    ''' by day counts midnight crossings, so a file written at 23:00 is one day old at 01:00.
    ''' </summary>
    Function DirectorySize(ByVal sPath As String, Optional ByVal DaysToBackup As Integer = 0) As Long
        Dim di As DirectoryInfo = New DirectoryInfo(sPath)
        Dim d As Long
        Dim fi As FileInfo
        Dim diSub As DirectoryInfo

        ' A failure listing files, such as denied access, is swallowed; bytes added before the
        ' failure are kept, and the subfolder pass still runs.
        Try
            For Each fi In di.GetFiles()
                If ((fi.Attributes) And (FileAttributes.Hidden Or FileAttributes.System)) = 0 Then
                    If DaysToBackup > 0 Then
                        If DateDiff(DateInterval.Day, fi.LastWriteTime, Now) <= DaysToBackup Then
                            d = d + fi.Length
                        End If
                    Else
                        d = d + fi.Length
                    End If
                End If
            Next
        Catch
        End Try

        Try
            For Each diSub In di.GetDirectories()
                ' A hidden or system subfolder is skipped together with everything beneath it.
                If ((diSub.Attributes) And (FileAttributes.Hidden Or FileAttributes.System)) = 0 Then
                    ' The subfolder's total is already filtered file by file, so it is added
                    ' whatever the subfolder's own LastWriteTime is.
                    d = d + DirectorySize(diSub.FullName, DaysToBackup)
                End If
            Next
        Catch
        End Try

        Return d

    End Function

    ''' <summary>
    ''' Cancel leaves _exitConfirmed False. OK sets it True before ExitApplication, so the
    ''' FormClosing raised by Application.Exit lets the form close.
    ''' </summary>
    Private Sub ConfirmExit(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        If MessageBox.Show("Are you sure you want to terminate the engine this will no longer perform backup events.", "Are you sure?", MessageBoxButtons.OKCancel) = System.Windows.Forms.DialogResult.Cancel Then
            _exitConfirmed = False
        Else
            _exitConfirmed = True
            ExitApplication()
        End If
    End Sub

    ''' <summary>
    ''' Stops the size scan and the watchdog timer before asking the application to exit, so neither
    ''' keeps running during shutdown.
    ''' </summary>
    Private Sub ExitApplication()

        'Stop everything
        CancelSizeScan()
        WatchDogTimer.Stop()
        Application.Exit()

    End Sub

    Private Sub HandleFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' An unconfirmed close asks first, as File > Exit does, and the close event itself is
        ' cancelled; only a confirmed exit stops the program.
        If _exitConfirmed = False Then
            ConfirmExit(sender, e)
            e.Cancel = True
        Else
            e.Cancel = False
        End If
    End Sub

    'Enable start after trigger
    Private Sub ToggleAutoBackup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartBackupAfterTrigger.Click

        StatusTextBox.Clear()
        If _backupEnabled = False Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup", "EnableAutoStart", True)
            _backupEnabled = True
            USBBackupLocations.Rows(20).Cells("Enabled").Value = -1
            StartBackupAfterTrigger.Text = "Auto Start Enabled"

            ShowStatusMessage("Auto Start has been enabled", "AutoUSBBackup")
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup", "EnableAutoStart", False)
            _backupEnabled = False
            USBBackupLocations.Rows(20).Cells("Enabled").Value = 0
            StartBackupAfterTrigger.Text = "Auto Start Disabled"

            ShowStatusMessage("Auto Start has been disabled", "AutoUSBBackup")
        End If
        ' Refreshes the target free-space display after the change.
        ShowTargetFreeSpace()

    End Sub

    'Enable start with Windows
    Private Sub ToggleStartup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartWithWindows.Click

        StatusTextBox.Clear()
        If _runOnStartup = False Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup", "EnableAutoStart_byUser", True)
            _runOnStartup = True
            AddToStartup()
            StartWithWindows.Text = "Start with windows (Enabled)"
            ShowStatusMessage("Start with windows has been enabled", "AutoUSBBackup")
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup", "EnableAutoStart_byUser", False)
            _runOnStartup = False
            RemoveFromStartup()
            StartWithWindows.Text = "Start with windows (Disabled)"
            ShowStatusMessage("Start with windows has been disabled", "AutoUSBBackup")
        End If
        ShowTargetFreeSpace()

    End Sub

    ''' <summary>
    ''' A value under the current user's Run key, named after the product and holding the executable
    ''' path, makes Windows launch the program at that user's logon. Any exception, including a
    ''' missing key returning Nothing, is caught and reported.
    ''' </summary>
    Private Sub AddToStartup()

        Try
            My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True).SetValue(Application.ProductName, Application.ExecutablePath)
            MsgBox("Successfully added autostart to windows, it will now start with windows in background mode hidden from user.")

        Catch ex As Exception
            MsgBox("Sorry we had an error adding to start with windows.")
        End Try

    End Sub

    ''' <summary>
    ''' DeleteValue throws when no such value exists; that exception is caught and reported through
    ''' the same message box.
    ''' </summary>
    Private Sub RemoveFromStartup()

        Try
            My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True).DeleteValue(Application.ProductName)
            MsgBox("Removed autostart option, you will need to manually start the program if you choose to do future backups. This requires manually saving all items so windows tasks are properly put to sleep.")

        Catch ex As Exception
            MsgBox("Sorry we had an error adding to start with windows.")
        End Try

    End Sub

    ''' <summary>
    ''' Nothing is saved unless the user confirms and every checked row's cycle cell is numeric. "7"
    ''' passes, while "seven" or an empty cell stops the save.
    ''' </summary>
    Private Sub ApplyChanges(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyChangesButton.Click

        If MessageBox.Show("Are you sure you want to save the path field and skip the manual selector for backup paths?", "Confirm change", MessageBoxButtons.OKCancel) = System.Windows.Forms.DialogResult.Cancel Then
            ShowStatusMessage("Changes have not been saved", "AutoUSBBackup")
        Else
            ' The loop stops one short of RowCount, leaving the grid's last row out of the numeric
            ' check.
            For row As Integer = 0 To USBBackupLocations.RowCount() - 2
                If IsNumeric(USBBackupLocations.Rows(row).Cells("Progress").Value) = False Then
                    MsgBox("At least one backup date (in backup cycle) was not a numeric value. Please check it and re-select or re-type (number of days).")
                    Exit Sub
                End If
            Next
            RefreshBackupList()
            ShowStatusMessage("Changes have been saved", "AutoUSBBackup")
            ApplyChangesButton.BackColor = Color.LightGreen
        End If

    End Sub

    ''' <summary>
    ''' Sets the tray icon, balloon title, text and info icon and makes the tray icon visible; no
    ''' ShowBalloonTip call is made here.
    ''' </summary>
    Private Sub PrepareTrayBalloon(ByVal MessageLine1 As String, ByVal Title As String)

        SystemTrayControl.Icon = Resources.AppIcon

        SystemTrayControl.BalloonTipTitle = Title
        SystemTrayControl.BalloonTipText = MessageLine1
        SystemTrayControl.BalloonTipIcon = ToolTipIcon.Info

        SystemTrayControl.Visible = True
        SystemTrayControl.Text = "AutoUSBBackup Changes Saved"

    End Sub

    Private Sub DetectUsbDrives(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDetectDrives.Click

        _driveRoots.Clear()
        _driveLabels.Clear()
        _driveVolumeNames.Clear()
        _driveTypes.Clear()

        Dim programRoot As String
        ' GetPathRoot gives a root such as "C:\", the same form as DriveInfo.Name, so the
        ' comparison below leaves out the drive the program runs from.
        programRoot = System.IO.Path.GetPathRoot(My.Application.Info.DirectoryPath)

        Dim d As DriveInfo

        Try
            For Each d In DriveInfo.GetDrives()

                If (d.DriveType = DriveType.Removable Or d.DriveType = DriveType.Fixed) And Not (d.Name.ToString = programRoot) Then
                    ' IsReady is checked first because reading VolumeLabel on a drive that is not
                    ' ready throws.
                    If d.IsReady = True Then
                        ' Ok drive is there
                        If d.VolumeLabel.ToString.Length < 1 Then
                            'If we did not find a name then set the name of the disk as removable
                            _driveLabels.Add("Removable Disk")
                        Else
                            _driveLabels.Add(d.VolumeLabel)
                        End If
                        If d.VolumeLabel.Length > 0 Then
                            _driveVolumeNames.Add(d.VolumeLabel)
                        Else
                            _driveVolumeNames.Add("Removable Disk")
                        End If
                        _driveTypes.Add(d.DriveType.ToString())
                        ' Roots are stored without the backslash, "E:\" becoming "E:", to match
                        ' USBDriveLetter.
                        _driveRoots.Add(d.Name.TrimEnd("\"))
                        Continue For
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception during enumeration shows the error and leaves the lists with whatever
            ' was added before it.
            USBSystem_Info.Text = "Error: No USB Detected, are you sure you installed this application?"
            Exit Sub
        End Try

        ' With no drives found, nothing else changes and the free-space display is not refreshed.
        If _driveRoots.Count = 0 Then
            Exit Sub
        End If

        ' A single drive other than A: or C: is taken without asking; otherwise the choice list
        ' opens, even when the only drive found is A: or C:.
        If _driveRoots.Count = 1 And _driveRoots(0) <> "A:" And _driveRoots(0) <> "C:" Then
            Me.USBDriveLetter = _driveRoots(0)
            Me.USBDriveName = _driveVolumeNames(0)
            USBSystem_Info.Text = "USB Detected: " + USBDriveLetter
            USBBackupLocations.Rows(20).Cells("BackupLocation").Value = USBDriveLetter
        Else

            'More than 1 drive found, pop open option select first drive letter
            SelectTool.BringToFront()
            ' The list covers half the grid's width and about a third of its height, placed at the
            ' grid's corner.
            SelectTool.Width = CInt(USBBackupLocations.Width / 2)
            SelectTool.Height = CInt((USBBackupLocations.Height + 10) / 3)
            SelectTool.Location = USBBackupLocations.Location
            SelectTool.Items.Clear()
            SelectTool.BackColor = Color.LightPink
            SelectTool.Show()
            ' The two header items are why DriveSelected takes only indexes above 1.
            SelectTool.Items.Add("Click Here To Select Proper Backup Device")
            SelectTool.Items.Add(String.Empty)

            Dim a As Integer

            For a = 0 To _driveRoots.Count - 1

                If _driveRoots(a) <> "A:" And _driveRoots(a) <> "C:" Then
                    ' Items read like "E: (BACKUP (Removable)"; DriveSelected relies on the first
                    ' two characters being the drive root.
                    SelectTool.Items.Add(_driveRoots(a) & " (" & _driveLabels(a) & " (" & _driveTypes(a) & ")")

                End If
            Next
            ' Arms DriveSelected; until this is set, selection changes on the list do nothing.
            AwaitingDriveChoice = True
        End If

        ShowTargetFreeSpace()

    End Sub

    Private Sub DriveSelected(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectTool.SelectedIndexChanged

        If AwaitingDriveChoice = True Then
            ' The flag is cleared first, so selection events raised while the list is hidden or
            ' reused do not run this block again.
            AwaitingDriveChoice = False
            Dim choice As Integer
            choice = SelectTool.SelectedIndex
            ' Indexes 0 and 1 are the header and blank line, so picking either falls back to
            ' SetCurrentPath.
            If choice > 1 Then
                Me.USBDriveLetter = SelectTool.Items.Item(choice).ToString.Substring(0, 2)
                ' IndexOf finds the picked root in _driveRoots, whose matching entry in the
                ' parallel _driveVolumeNames list supplies the name.
                Me.USBDriveName = _driveVolumeNames(_driveRoots.IndexOf(USBDriveLetter))
                USBSystem_Info.Text = "USB Detected: " + USBDriveLetter
                USBBackupLocations.Rows(20).Cells("BackupLocation").Value = USBDriveLetter
            Else
                USBSystem_Info.Text = "USB Not Detected Properly"
                SetCurrentPath()
                ' Row 20 receives whatever USBDriveLetter holds after SetCurrentPath.
                USBBackupLocations.Rows(20).Cells("BackupLocation").Value = USBDriveLetter
            End If
            SelectTool.Hide()
            LocationList.Hide()
            ShowTargetFreeSpace()
        End If

    End Sub

End Class
End Namespace
