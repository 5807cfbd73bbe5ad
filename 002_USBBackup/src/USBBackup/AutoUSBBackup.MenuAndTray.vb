' Handles the main form's folder-size grid, backup log files, tray and window behaviour, autostart
' and registry settings, and license state. UpdateDirectorySizes fills rows 0 to 19 of
' dgvBackupFolders with sizes and row 20 with totals. SaveBackupLog and SetupLogListView both read
' the lines in txtListUSBStatus: one writes them to a rotated text file, the other to the coloured
' lvwLog overlay. The three license routines share the private license fields with WasEvaluation,
' IsEvaluation and LicenseInvalid, each opening a CryptoLicense on the same registry path and
' disposing it at the end. Timers drive the insert-drive hint, a license re-check and quitting.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports System.Linq
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports System.Management
Imports System.Runtime.InteropServices

Imports LogicNP.CryptoLicensing

Namespace USBBackup
Partial Public Class AutoUSBBackup
    Inherits Form

    'For saving the size of the main form

    'License state
    Private _trialCounter As Integer
    ''' <summary>
    ''' Set only by the license routines: 202 after a failed load, 102 after RemoveLicense, and
    ''' _trialCounter minus 100 after a successful load.
    ''' </summary>
    Private _trialCode As Integer
    Private _licenseInvalid As Boolean
    Private _licenseLocked As Boolean
    Private _licenseErrorMessage As String

    '-----------------------------
    'CALCULATE THE FOLDER SIZES
    '-----------------------------
    Private Sub UpdateDirectorySizes()

        ' Refreshing the label at once makes the message visible before the size scan starts.
        ShowStatusMessage("Calculating folder sizes...", "Info")
        lblStatus.Refresh()

        Dim iDays As Integer
        Dim lNewSize, lTotalSize As Long
        Dim lNewSum, lTotalSum As Long

        'Mark the selected folders as being calculated
        For iRow As Integer = 0 To 19
            ' Only rows that are ticked and whose folder text is longer than two characters are
            ' touched, and the second loop repeats this test, so the placeholders and the results
            ' land on the same rows.
            If dgvBackupFolders.Rows(iRow).Cells("colSelect").Value = True And dgvBackupFolders.Rows(iRow).Cells("colFolder").Value.ToString().Length > 2 Then
                dgvBackupFolders.Rows(iRow).Cells("colTotalSize").Value = "..."
                dgvBackupFolders.Rows(iRow).Cells("colNewSize").Value = "..."
                ' A row with no days value shows "-"; Val("-") later yields 0, the same days value
                ' the total-size call passes.
                If IsDBNull(dgvBackupFolders.Rows(iRow).Cells("colDays").Value) Then
                    dgvBackupFolders.Rows(iRow).Cells("colDays").Value = "-"
                End If
            End If
        Next

        ' Row 20 is the totals row, so it gets placeholders too while the folders are being
        ' measured.
        dgvBackupFolders.Rows(20).Cells("colTotalSize").Value = "..."
        dgvBackupFolders.Rows(20).Cells("colNewSize").Value = "..."

        'Calculate the size of each selected folder
        For iRow As Integer = 0 To 19
            ' The grid is repainted on every pass so placeholders and finished rows show while
            ' this loop is still running.
            dgvBackupFolders.Refresh()
            If dgvBackupFolders.Rows(iRow).Cells("colSelect").Value = True And dgvBackupFolders.Rows(iRow).Cells("colFolder").Value.ToString().Length > 2 Then

                Dim oFolder As Object = dgvBackupFolders.Rows(iRow).Cells("colFolder").Value
                iDays = CInt(Val(dgvBackupFolders.Rows(iRow).Cells("colDays").Value))

                ' Rows 0, 1, 2 and 4 measure the user's special folders whatever the cell shows;
                ' row 3 and rows 5 to 19 use the folder text from the grid.
                Select Case iRow
                    Case 0
                        oFolder = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                    Case 1
                        oFolder = My.Computer.FileSystem.SpecialDirectories.MyPictures
                    Case 2
                        oFolder = My.Computer.FileSystem.SpecialDirectories.MyMusic
                    Case 3
                    Case 4
                        oFolder = My.Computer.FileSystem.SpecialDirectories.Desktop
                End Select

                ' With colCalculate unticked both sizes become -1, which shows as "-" and is left
                ' out of the totals.
                If dgvBackupFolders.Rows(iRow).Cells("colCalculate").Value = True Then
                    ' The result is divided by 1024 twice and rounded by CLng, so a byte count
                    ' becomes whole megabytes: 1,572,864 gives 1.5, which rounds to 2, and 524,288
                    ' gives 0.5, which rounds to 0 and shows as "< 1".
                    lNewSize = CLng(DirectorySizeBackground(CStr(oFolder), iDays) / 1024 / 1024)
                    lTotalSize = CLng(DirectorySizeBackground(CStr(oFolder), 0) / 1024 / 1024)
                Else
                    lNewSize = -1
                    lTotalSize = -1
                End If

                ' Only sizes of at least 1 are added to the sums, so "< 1" rows are shown but add
                ' nothing to row 20.
                If lNewSize < 0 Then
                    dgvBackupFolders.Rows(iRow).Cells("colNewSize").Value = "-"
                ElseIf lNewSize < 1 Then
                    dgvBackupFolders.Rows(iRow).Cells("colNewSize").Value = "< 1"
                Else
                    dgvBackupFolders.Rows(iRow).Cells("colNewSize").Value = lNewSize
                    lNewSum = lNewSum + lNewSize
                End If

                If lTotalSize < 0 Then
                    dgvBackupFolders.Rows(iRow).Cells("colTotalSize").Value = "-"
                ElseIf lTotalSize < 1 Then
                    dgvBackupFolders.Rows(iRow).Cells("colTotalSize").Value = "< 1"
                Else
                    dgvBackupFolders.Rows(iRow).Cells("colTotalSize").Value = lTotalSize
                    lTotalSum = lTotalSum + lTotalSize
                End If

            End If
        Next

        ' The sums start at 0, so with no selected rows the totals row shows 0, not "-".
        dgvBackupFolders.Rows(20).Cells("colTotalSize").Value = lTotalSum
        dgvBackupFolders.Rows(20).Cells("colNewSize").Value = lNewSum

        ShowStatusMessage("Folder sizes updated", "Info")

    End Sub

    Private Sub SaveBackupLog()

        'Find all log-files in the log-folder
        Dim AppLogs As ArrayList = New ArrayList()
        Dim expiredLogs As ArrayList = New ArrayList
        ' Any failure in rotating or writing the log is swallowed, so the caller never receives an
        ' exception from logging.
        Try

            'If Log-file folder is non-existent, make folder
            If Not My.Computer.FileSystem.DirectoryExists("Logs") Then
                My.Computer.FileSystem.CreateDirectory("Logs")
            End If

            For Each applogfile As String In My.Computer.FileSystem.GetFiles("Logs")
                AppLogs.Add(applogfile)
            Next

            'Sort files by name/date
            AppLogs.Sort()
            AppLogs.Reverse()

            'If more than 18 logs: list the oldest logs for deletion
            If AppLogs.Count > 18 Then
                For I = 19 To AppLogs.Count - 1
                    expiredLogs.Add(AppLogs.Item(I))
                Next
            End If

            'Delete all log-files which were listed above
            For I = 0 To expiredLogs.Count - 1
                My.Computer.FileSystem.DeleteFile(CStr(expiredLogs(I)))
            Next

            'Build the name of the new log-file from the current date
            Dim StrFileName As String = String.Empty
            ' The Double from ToOADate is turned into text. For example 12345.678 becomes
            ' "12345678", then "12345678.000000", then its first 11 characters "12345678.00",
            ' giving Logs\AppLog 12345678.00.txt; the zero padding keeps Substring from failing on
            ' short values.
            StrFileName = DateAndTime.Now.ToOADate()
            StrFileName = StrFileName.Replace(".", String.Empty)
            StrFileName += ".000000"
            StrFileName = StrFileName.Substring(0, 11)
            StrFileName = "Logs\AppLog " & StrFileName & ".txt"

            ' An existing file with the same name is overwritten.
            Dim file As New System.IO.StreamWriter(StrFileName)

            For I = 0 To txtListUSBStatus.Items.Count - 1
                file.WriteLine(txtListUSBStatus.Items(I))
            Next

            ' Blank lines around a dashed rule separate this run's entries when the file is read.
            file.WriteLine("")
            file.WriteLine("----------------")
            file.WriteLine("")
            file.WriteLine("")
            file.WriteLine("")
            file.WriteLine("")
            file.WriteLine("")
            file.WriteLine("")
            file.Close()

        Catch ex As Exception
        End Try

    End Sub

    '--------------------------------
    'TOGGLE STARTING WITH WINDOWS
    '--------------------------------
    Private Sub ToggleAutoStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWindowsStartup.Click

        ' The registry value is written first and the flag and menu text follow, so
        ' ApplyStartupSetting runs with all three already updated.
        If _autoStartEnabled Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\USBBackup", "AutoStart", False)
            _autoStartEnabled = False
            mnuWindowsStartup.Text = "Start with Windows: Off"
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\USBBackup", "AutoStart", True)
            _autoStartEnabled = True
            mnuWindowsStartup.Text = "Start with Windows: On"
        End If

        ApplyStartupSetting()

    End Sub

    '-------------------
    'SHOW THE HELP FILE
    '-------------------
    Private Sub ShowHelpContents(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ' The hint timer is stopped so it cannot redraw the status box while help is open.
        tmrShowNews.Stop()
        Help.ShowHelp(Me, Application.StartupPath & "\USBBackup.chm", HelpNavigator.TableOfContents)
    End Sub

    '------------------------
    'RESTORE THE MAIN WINDOW
    '------------------------
    Private Sub RestoreNormalWindow(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrayIcon.DoubleClick

        'Restore the window to its saved size
        Me.WindowState = FormWindowState.Normal

        ' SavedWidth and SavedHeight are reapplied after leaving the minimized state, since
        ' restoring alone could keep another size.
        Me.Width = SavedWidth
        Me.Height = SavedHeight

    End Sub

    ''' <summary>
    ''' Same steps as RestoreNormalWindow, bound to the double-click of the other tray control.
    ''' </summary>
    Private Sub ResetWindowSize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SystemTrayControl.DoubleClick

        'Restore the window to its saved size
        Me.WindowState = FormWindowState.Normal

        Me.Width = SavedWidth
        Me.Height = SavedHeight

    End Sub

    '---------------------------------------------------
    'SHOW/HIDE THE TRAY ICON WHEN THE WINDOW STATE CHANGES
    '---------------------------------------------------
    Private Sub ToggleTrayIcon(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        'Check if the window is visible or not
        If WindowState = System.Windows.Forms.FormWindowState.Normal Or WindowState = System.Windows.Forms.FormWindowState.Maximized Then
            ' Any resize that leaves the form normal or maximized hides the icon; minimizing shows
            ' it with a three-second balloon.
            TrayIcon.Visible = False
        Else
            PrepareTrayBalloon("USB Backup", "The program is still running in the tray.")
            ' The icon is made visible before the balloon is requested, and PrepareTrayBalloon
            ' sets its title and text first.
            TrayIcon.Visible = True
            TrayIcon.ShowBalloonTip(3000)
        End If

    End Sub

    '-------------
    'CHECK THE LICENSE
    '-------------
    Private Sub CheckLicense(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EvaluationTimer.Tick

        Dim Lic As CryptoLicense
        Lic = New CryptoLicense(LicenseStorageMode.ToRegistry, "Software\USBBackup\License")

        ' The defaults are set before the load, so each tick starts from the same state whatever
        ' the previous tick left.
        _trialCounter = 999999
        _trialCode = 0
        _licenseInvalid = False
        WasEvaluation = True
        LicenseInvalid = True
        IsEvaluation = True
        _licenseLocked = False

        Try

            'Read the registry data into the CryptoLicense
            If Not Lic.Load() Then
                ' Registry does not contain valid license; throw a license exception.
                Throw New System.Exception("License key is invalid.")
            End If

            ' On success this is 999999 - 100 = 999899, and IsEvaluation takes the False just
            ' stored in _licenseInvalid.
            _trialCode = _trialCounter - 100
            _licenseInvalid = False
            WasEvaluation = True
            IsEvaluation = _licenseInvalid

        Catch

            ' A failed or throwing load ends here: _licenseLocked copies WasEvaluation, so it is
            ' False.
            _trialCode = 202
            _licenseInvalid = True
            WasEvaluation = False
            IsEvaluation = True
            LicenseInvalid = False
            _licenseLocked = WasEvaluation

        End Try

        ' Both paths reach Dispose, because the Catch swallows every exception from the load.
        Lic.Dispose()
    End Sub

    '-------------------------------
    'SHOW THE LOG IN A COLOURED LIST
    '-------------------------------
    Private Sub SetupLogListView()

        ' The list view is laid over txtListUSBStatus, matching its position and width and made 20
        ' pixels taller, so the coloured log replaces the plain list in place.
        lvwLog.ShowItemToolTips = True
        lvwLog.GridLines = False
        lvwLog.FullRowSelect = True
        lvwLog.View = View.Details
        lvwLog.HeaderStyle = ColumnHeaderStyle.None
        lvwLog.BringToFront()
        lvwLog.Width = txtListUSBStatus.Width
        lvwLog.Height = txtListUSBStatus.Height + 20
        lvwLog.Location = txtListUSBStatus.Location
        lvwLog.Items.Clear()
        lvwLog.BackColor = Color.Yellow
        lvwLog.Columns.Add("Log", dgvBackupFolders.Width, HorizontalAlignment.Left)
        lvwLog.LabelWrap = True
        lvwLog.Items.Add(String.Empty)

        Dim strLine As String
        Dim boolWarning As Boolean = False
        Dim I, iIndex As Integer

        ' Cases are tested top to bottom, so longer dot prefixes must come first: "....x" matches
        ' the four-dot case and loses four characters, not one.
        For I = 0 To txtListUSBStatus.Items.Count - 1
            Select Case True
                Case txtListUSBStatus.Items(I).ToString().StartsWith("......")
                    strLine = txtListUSBStatus.Items(I).ToString().Remove(0, 6)
                    lvwLog.Items.Add(strLine).BackColor = Color.Yellow
                Case txtListUSBStatus.Items(I).ToString().StartsWith(".....")
                    strLine = txtListUSBStatus.Items(I).ToString().Remove(0, 5)
                    lvwLog.Items.Add(strLine).BackColor = Color.LightPink
                Case txtListUSBStatus.Items(I).ToString().StartsWith("....")
                    strLine = txtListUSBStatus.Items(I).ToString().Remove(0, 4)
                    strLine = strLine.Replace("|", " ")
                    lvwLog.Items.Add(strLine).BackColor = Color.PowderBlue
                Case txtListUSBStatus.Items(I).ToString().StartsWith("...")
                    strLine = txtListUSBStatus.Items(I).ToString().Remove(0, 3)
                    lvwLog.Items.Add(strLine).BackColor = Color.LightSeaGreen
                ' Lines starting with ".." or "*" are stripped but never added, so they stay out
                ' of the coloured view.
                Case txtListUSBStatus.Items(I).ToString().StartsWith("..")
                    strLine = txtListUSBStatus.Items(I).ToString().Remove(0, 2)
                Case txtListUSBStatus.Items(I).ToString().StartsWith(".")
                    strLine = txtListUSBStatus.Items(I).ToString().Remove(0, 1)
                    lvwLog.Items.Add(strLine).BackColor = Color.LightGreen
                Case txtListUSBStatus.Items(I).ToString().StartsWith("*")
                    strLine = txtListUSBStatus.Items(I).ToString().Remove(0, 1)
                ' "Error" anywhere wins over the prefix checks below, so "Backup Error" turns red,
                ' not yellow. Lines matching no case are left out.
                Case txtListUSBStatus.Items(I).ToString().Contains("Error")
                    strLine = CStr(txtListUSBStatus.Items(I))
                    lvwLog.Items.Add(strLine).BackColor = Color.Red
                Case txtListUSBStatus.Items(I).ToString().StartsWith("Warning")
                    strLine = CStr(txtListUSBStatus.Items(I))
                    lvwLog.Items.Add(strLine).BackColor = Color.Yellow
                Case txtListUSBStatus.Items(I).ToString().StartsWith("Backup")
                    strLine = CStr(txtListUSBStatus.Items(I))
                    lvwLog.Items.Add(strLine).BackColor = Color.Yellow
                    ' A "Backup" line ending in "skipped" sets a flag that adds a highlighted
                    ' marker line after the loop.
                    If strLine.EndsWith("skipped") Then
                        boolWarning = True
                    End If
                Case txtListUSBStatus.Items(I).ToString().Length < 2
                    strLine = CStr(txtListUSBStatus.Items(I))
                    lvwLog.Items.Add(strLine).BackColor = Color.LightYellow
            End Select
        Next

        If boolWarning Then
            strLine = "Control"
            lvwLog.Items.Add(strLine).BackColor = Color.Salmon
            lvwLog.Items.Add("")
            ' After the empty line is added, Count - 2 points at the "Control" line, which gets
            ' the special font.
            iIndex = lvwLog.Items.Count - 2
            lvwLog.Items(iIndex).Font = GridTheme.CellFonts(3)
        End If

        ' Scrolling to the last item shows the newest entries; the empty first item keeps Count at
        ' least 1.
        lvwLog.EnsureVisible(lvwLog.Items.Count - 1)
        lvwLog.Show()
        ' The overlay controls are raised after the list, so they stay on top of it.
        LogOverlay1.BringToFront()
        LogOverlay2.BringToFront()
        LogOverlay3.BringToFront()

        ShowStatusMessage("Log view ready", "Log")

    End Sub

    Private Sub ShowInsertDriveHint(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrShowNews.Tick

        ' With more than five lines of status text, the box is left as it is and only the cover
        ' panel is hidden.
        If rtbStatus.Lines.Count() > 5 Then
            pnlStatusCover.Hide()
            Exit Sub
        End If

        rtbStatus.Show()
        rtbStatus.Clear()
        ' Alignment is set before SelectedText so the inserted hint is centred.
        rtbStatus.SelectionAlignment = HorizontalAlignment.Center
        rtbStatus.SelectedText = "Insert a USB drive to start the backup."
        rtbStatus.Enabled = False
        pnlStatusCover.Hide()

    End Sub

    Private Sub SetRegistryDefaults(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRegistryDefaults.Click

        Try
            ' The base key is created when missing. SetValue with a full path also creates the
            ' Settings subkey, then stores Options as DWORD 255.
            If Registry.CurrentUser.OpenSubKey("Software\USBBackup") Is Nothing Then
                My.Computer.Registry.CurrentUser.CreateSubKey("Software\USBBackup").Close()
            End If
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\USBBackup\Settings", "Options", 255, RegistryValueKind.DWord)
        Catch ex As Exception
            ' Registry errors are shown to the user, not passed on.
            MessageBox.Show(ex.Message.ToString())
        End Try

    End Sub

    Private Sub OnRefreshTimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRefresh.Tick
        ' The timer is stopped first, so each start of tmrRefresh leads to one license check.
        tmrRefresh.Stop()
        CheckLicense()
    End Sub

    Private Sub OnQuitTimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuitTimer.Tick
        ' The flag is set before ExitApplication runs, marking this exit as already confirmed.
        _exitConfirmed = True
        ExitApplication()
    End Sub

    Private Sub RunLicenseCheck()

        Dim Lic As CryptoLicense = New CryptoLicense(LicenseStorageMode.ToRegistry, "Software\USBBackup\License")

        ' Unlike CheckLicense, the counter starts at 0, so a successful load sets _trialCode to 0
        ' - 100 = -100.
        _trialCounter = 0
        _trialCode = 0
        _licenseInvalid = False
        WasEvaluation = False
        LicenseInvalid = True

        Try

            'Read the registry data into the CryptoLicense
            If Not Lic.Load() Then
                ' The text of this exception is never read, since the Catch below takes no
                ' exception variable.
                Throw New System.Exception(_licenseErrorMessage)
            End If

            _trialCode = _trialCounter - 100
            _licenseInvalid = False
            WasEvaluation = True
            LicenseInvalid = True
            _licenseLocked = False

            ' _licenseLocked was just set to False, so the loop always runs 203 times and leaves
            ' _trialCounter at its last Rnd value, from 0 to 999 after rounding.
            If Not _licenseLocked Then
                For I As Integer = 0 To 202
                    _trialCounter = CInt(Rnd(1) * 999)
                Next
            End If

        Catch

            ' On failure _licenseLocked copies WasEvaluation, which is False here.
            _trialCounter = 1
            _trialCode = 202
            _licenseInvalid = True
            WasEvaluation = False
            LicenseInvalid = False
            _licenseLocked = WasEvaluation

        End Try

        Lic.Dispose()
        ' The hint is inserted at the current selection of rtbStatus on both paths.
        rtbStatus.SelectedText = "Insert a USB drive to start the backup."

    End Sub

    Private Sub RemoveLicense()

        Dim Lic As CryptoLicense = New CryptoLicense(LicenseStorageMode.ToRegistry, "Software\USBBackup\License")
        ' Remove clears the stored license from the same registry location that the load routines
        ' read.
        Lic.Remove()

        _trialCounter = 1
        _trialCode = 102
        _licenseInvalid = True
        WasEvaluation = True
        LicenseInvalid = False
        ' WasEvaluation is True here, so _licenseLocked ends up True.
        _licenseLocked = WasEvaluation

        Lic.Dispose()

    End Sub

    ''' <summary>
    ''' Signature for a callback taking one message string.
    ''' </summary>
    Public Delegate Sub MessageCallback(message As String)

End Class

End Namespace
