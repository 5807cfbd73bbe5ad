' Tests the backup form by showing it and then calling its private handlers and fields through
' reflection, as its event wiring would. Each setup clears the program's two settings trees,
' creates an empty Run key and makes a fresh temp folder. It also points USBBACKUP_DRIVES at that
' folder's "drives" subfolder, so the drive watcher only sees folders a test creates there. Modal
' dialogs opened by a handler are answered by a timer, so AnswerDialogs has to be called before
' the handler that shows the dialog. TearDown stops that timer, disposes the form and deletes the
' temp folder.
Imports System.Reflection

''' <summary>
''' Opens the main form as the program does (its Load runs the setup and the licence check, which
''' refuses here), then runs each job through the form's own handlers.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class AutoUSBBackupTests
    Private Const SettingsKey As String = "SOFTWARE\TalviDex"
    Private Const RunKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
    Private Form As USBBackup.AutoUSBBackup
    Private Folder As String
    ''' <summary>
    ''' WithEvents lets the Handles clause on OnAnswererTick bind to whichever Timer is assigned
    ''' here later.
    ''' </summary>
    Private WithEvents Answerer As Timer
    Private Answer As DialogResult

    <SetUp>
    Public Sub OpenForm()
        Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\USBBackup", False)
        ' The Run key must exist because the startup test opens it and reads from it without a
        ' null check.
        Registry.CurrentUser.CreateSubKey(RunKey).Close()
        ' A GUID-named folder keeps one run's files apart from another's.
        Folder = Path.Combine(Path.GetTempPath(), "usbbackup-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        ' Set before Show, because the form's Load starts the USB watcher, which reads this
        ' variable when it starts.
        Environment.SetEnvironmentVariable("USBBACKUP_DRIVES", Path.Combine(Folder, "drives"))
        Form = New USBBackup.AutoUSBBackup()
        Form.Show()
    End Sub

    <TearDown>
    Public Sub CloseForm()
        ' The answering timer is disposed first, so it cannot answer a dialog after the test has
        ' ended.
        If Answerer IsNot Nothing Then Answerer.Dispose() : Answerer = Nothing
        Form.Dispose()
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Calls one of the form's private members, as its event wiring would.</summary>
    Private Function Run(name As String, ParamArray args() As Object) As Object
        Try
            Return GetType(USBBackup.AutoUSBBackup).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Form, args)
        Catch ex As TargetInvocationException
            ' Rethrows the handler's own exception with its stack, so a test sees the real failure
            ' instead of a TargetInvocationException.
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function

    Private Function Field(name As String) As Object
        ' Only non-public instance fields are searched; a wrong name makes GetField return Nothing
        ' and this line throw.
        Return GetType(USBBackup.AutoUSBBackup).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Form)
    End Function

    Private Sub SetField(name As String, value As Object)
        GetType(USBBackup.AutoUSBBackup).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Form, value)
    End Sub

    ''' <summary>Answers every dialog that opens from now on with the given result.</summary>
    Private Sub AnswerDialogs(result As DialogResult)
        Answer = result
        ' A WinForms timer ticks on the UI thread while a modal dialog's message loop runs, so
        ' each dialog is answered about 100 ms after it opens.
        Answerer = New Timer With {.Interval = 100}
        Answerer.Start()
    End Sub

    Private Sub OnAnswererTick(sender As Object, e As EventArgs) Handles Answerer.Tick
        ' The list is copied first, because giving a modal form a DialogResult closes it and
        ' changes OpenForms during the loop.
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' Only modal forms are answered, so the main form is never closed this way.
            If open.Modal Then open.DialogResult = Answer
        Next
    End Sub

    Private Function Cell(row As Integer, column As String) As DataGridViewCell
        Return Form.USBBackupLocations.Rows(row).Cells(column)
    End Function

    Private Function Saved(key As String, name As String) As Object
        ' The key is appended to the settings path: "\Backup8" reads ...\USBBackup\Backup8.
        ' Registry.GetValue gives Nothing when the key is absent.
        Return Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup" & key, name, Nothing)
    End Function

    Private Function NewFolder(name As String, ParamArray files() As String) As String
        Dim dir = Path.Combine(Folder, name)
        Directory.CreateDirectory(dir)
        For Each f In files
            ' New Byte(999) holds 1000 bytes, so every file made here is 1000 bytes and the size
            ' checks count in thousands.
            File.WriteAllBytes(Path.Combine(dir, f), New Byte(999) {})
        Next
        Return dir
    End Function

    <Test>
    Public Sub StartBuildsTheSlotsAndTheRefusedLicenceDisablesTheForm()
        ' 21 rows: the slots 0 to 19 plus the target row 20.
        Assert.AreEqual(21, Form.USBBackupLocations.Rows.Count)
        Assert.AreEqual("Set Custom Backup Path", Cell(8, "BackupLocation").Value)
        Assert.IsFalse(Form.Enabled)
        ' The refused licence both disables the form and starts its quit timer.
        Assert.IsTrue(Form.QuitTimer.Enabled)
    End Sub

    <Test>
    Public Sub ThePickedDriveBecomesTheTargetAndAHeaderPickFallsBackToTheSavedOne()
        Run("DetectUsbDrives", Form, EventArgs.Empty)
        ' The only mount here is the program's own root, which is never offered.
        Assert.IsNull(Form.USBDriveLetter)
        ' Two removable drives, listed as DetectUsbDrives lists them.
        CType(Field("_driveRoots"), ArrayList).AddRange({"E:", "F:"})
        CType(Field("_driveVolumeNames"), ArrayList).AddRange({"STICK", "CARD"})
        ' Item 0 is the header and item 1 is blank; picking item 3 is expected to give the second
        ' listed root, "F:", and its volume name.
        Form.SelectTool.Items.AddRange({"Click Here To Select Proper Backup Device", "", "E: (STICK (Removable)", "F: (CARD (Removable)"})
        ' The flag is set before each pick here, for the selection handler to act on it.
        SetField("AwaitingDriveChoice", True)
        Form.SelectTool.SelectedIndex = 3
        Assert.AreEqual("F:", Form.USBDriveLetter)
        Assert.AreEqual("CARD", Form.USBDriveName)
        Assert.AreEqual("F:", Cell(20, "BackupLocation").Value)
        Assert.AreEqual("USB Detected: F:", Form.USBSystem_Info.Text)
        ' The header pick at index 0 is expected to fall back to this saved BackupEventPath, "G:",
        ' and to report the drive as not detected.
        Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup", "BackupEventPath", "G:")
        SetField("AwaitingDriveChoice", True)
        Form.SelectTool.SelectedIndex = 0
        Assert.AreEqual("G:", Cell(20, "BackupLocation").Value)
        Assert.AreEqual("USB Not Detected Properly", Form.USBSystem_Info.Text)
    End Sub

    <Test>
    Public Sub TheSaveAndStartButtonsLieUncoveredInTheWindow()
        For Each target As Control In {Form.ApplyChangesButton, Form.StartBackupAfterTrigger, Form.StartWithWindows, Form.btnMinimize, Form.btnUninstall, Form.cbStartWindows}
            Assert.IsTrue(target.Visible, target.Name)
            Assert.IsTrue(Form.ClientRectangle.Contains(target.Bounds), target.Name)
            ' WinForms keeps the front-most control at child index 0, so every control before the
            ' target lies above it and must not overlap it while visible.
            For index As Integer = 0 To Form.Controls.GetChildIndex(target) - 1
                Dim above = Form.Controls(index)
                Assert.IsFalse(above.Visible AndAlso above.Bounds.IntersectsWith(target.Bounds), target.Name & " under " & above.Name)
            Next
        Next
    End Sub

    <Test>
    Public Sub BrowseSetsTheSlotPathAndCancelLeavesIt()
        Dim source = NewFolder("docs")
        Cell(8, "BackupLocation").Value = source
        Cell(8, "BackupLocationExists").Value = "True"
        AnswerDialogs(DialogResult.Cancel)
        ' Column 3 holds the row's "Browse" cell; a cancelled browse leaves the path and its
        ' exists flag as they were.
        Run("HandleCellClick", Form.USBBackupLocations, New DataGridViewCellEventArgs(3, 8))
        Assert.AreEqual("True", Cell(8, "BackupLocationExists").Value)
        ' Even after the cancel, the apply button is expected to turn LightSalmon.
        Assert.AreEqual(Color.LightSalmon, Form.ApplyChangesButton.BackColor)
        ' The timer keeps running; changing Answer is enough for the next dialog to get OK.
        Answer = DialogResult.OK
        Run("HandleCellClick", Form.USBBackupLocations, New DataGridViewCellEventArgs(3, 8))
        Assert.AreEqual(source, Cell(8, "BackupLocation").Value)
        ' The accepted browse keeps the preset folder as the path and resets its exists flag to
        ' "Unknown".
        Assert.AreEqual("Unknown", Cell(8, "BackupLocationExists").Value)
    End Sub

    <Test>
    Public Sub RemoveClearsTheSlotOnlyWhenConfirmed()
        Cell(8, "BackupLocation").Value = Folder
        AnswerDialogs(DialogResult.Cancel)
        ' Column 9 holds the "Remove" cell; only a confirmed removal resets the slot.
        Run("HandleCellClick", Form.USBBackupLocations, New DataGridViewCellEventArgs(9, 8))
        Assert.AreEqual(Folder, Cell(8, "BackupLocation").Value)
        Answer = DialogResult.OK
        Run("HandleCellClick", Form.USBBackupLocations, New DataGridViewCellEventArgs(9, 8))
        Assert.AreEqual("Set Custom Backup Path", Cell(8, "BackupLocation").Value)
        ' A confirmed removal also writes "Unknown" as the slot's saved directory.
        Assert.AreEqual("Unknown", Saved("\Backup8", "BackupDirectory"))
    End Sub

    <Test>
    Public Sub SaveStoresValidSlotsAndResetsMissingOrShortOnes()
        ' Only drive-letter paths pass the save's rule, and none of them exists here.
        Cell(8, "BackupLocation").Value = "Z:\docs\"
        Cell(8, "Enabled").Value = True
        Cell(8, "Progress").Value = "7"
        Cell(9, "BackupLocation").Value = Folder
        Cell(9, "Enabled").Value = True
        Cell(10, "BackupLocation").Value = "D:"
        AnswerDialogs(DialogResult.OK)
        ' Traced: row 8's "Z:\docs\" is saved without its trailing backslash, with BackupPercent
        ' "True", days "7" and exists "False". Row 9's temp path and row 10's "D:" are saved as
        ' "Set Custom Backup Path".
        Run("ApplyChanges", Form.ApplyChangesButton, EventArgs.Empty)
        Assert.AreEqual(Color.LightGreen, Form.ApplyChangesButton.BackColor)
        Assert.AreEqual("Z:\docs", Saved("\Backup8", "BackupDirectory"))
        Assert.AreEqual("True", Saved("\Backup8", "BackupPercent"))
        Assert.AreEqual("7", Saved("\Backup8", "Progress"))
        Assert.AreEqual("False", Saved("\Backup8", "BackupLocationExists"))
        ' After the save the slot's Enabled cell reads 0, although True was set before it.
        Assert.AreEqual(0, Cell(8, "Enabled").Value)
        Assert.AreEqual("Set Custom Backup Path", Saved("\Backup9", "BackupDirectory"))
        Assert.AreEqual("False", Saved("\Backup9", "BackupPercent"))
        Assert.AreEqual("Set Custom Backup Path", Saved("\Backup10", "BackupDirectory"))
    End Sub

    <Test>
    Public Sub SaveStopsOnANonNumericDaysValue()
        Cell(8, "BackupLocation").Value = Folder
        ' A days value that is not a number stops the save before anything is written, so Backup8
        ' stays absent.
        Cell(8, "Progress").Value = "week"
        AnswerDialogs(DialogResult.OK)
        Run("ApplyChanges", Form.ApplyChangesButton, EventArgs.Empty)
        Assert.IsNull(Saved("\Backup8", "BackupDirectory"))
    End Sub

    <Test>
    Public Sub FolderSizesSkipHiddenFilesAndFilterByDays()
        Dim root = NewFolder("sizes", "new.txt", "old.txt", ".hidden")
        File.SetLastWriteTime(Path.Combine(root, "old.txt"), Now.AddDays(-30))
        File.SetCreationTime(Path.Combine(root, "old.txt"), Now.AddDays(-30))
        ' Tree traced: new.txt, old.txt and .hidden in the root, plus stale\inner.txt, 1000 bytes
        ' each.
        Dim stale = NewFolder("sizes/stale", "inner.txt")
        Directory.SetLastWriteTime(stale, Now.AddDays(-30))
        ' With 0 days nothing is filtered: new, old and inner give 3000, and .hidden is not
        ' counted.
        Assert.AreEqual(3000, Run("DirectorySize", root, 0))
        ' The stale folder's own date is old, but its file is new and counts.
        Assert.AreEqual(2000, Run("DirectorySize", root, 7))
        Assert.AreEqual(2000, Run("DirectorySizeBackground", root, 7))
        ' A missing folder gives 0 rather than an exception.
        Assert.AreEqual(0, Run("DirectorySize", Path.Combine(Folder, "missing"), 0))
        Assert.AreEqual(3000, Run("DirectorySizeBackground", root, 0))
    End Sub

    <Test>
    Public Sub BackupCopiesRecentFilesAndSkipsUnchangedOnes()
        Dim source = NewFolder("docs", "a.txt", "old.txt")
        File.SetLastWriteTime(Path.Combine(source, "old.txt"), Now.AddDays(-30))
        File.SetCreationTime(Path.Combine(source, "old.txt"), Now.AddDays(-30))
        NewFolder("docs/sub", "b.txt")
        Dim target = Path.Combine(Folder, "drive", "docs")
        ' With 7 days a.txt and sub\b.txt are copied into the target tree, and old.txt is not.
        Run("BackupDirectory", source, target, 7)
        Assert.IsTrue(File.Exists(Path.Combine(target, "a.txt")))
        Assert.IsTrue(File.Exists(Path.Combine(target, "sub", "b.txt")))
        Assert.IsFalse(File.Exists(Path.Combine(target, "old.txt")))
        ' Clearing the log leaves only the second run's lines to check.
        Form.metroItemsList.Items.Clear()
        ' A file where a subfolder must go stops that folder's copy, which counts as an error.
        NewFolder("docs/blocked", "c.txt")
        ' An empty file named "blocked" sits where the blocked subfolder must be created.
        File.WriteAllBytes(Path.Combine(target, "blocked"), {})
        Run("BackupDirectory", source, target, 7)
        ' No copy line is logged: the unchanged a.txt and b.txt are not copied again, and c.txt
        ' cannot be written.
        Assert.IsFalse(Form.metroItemsList.Items.Cast(Of String).Any(Function(s) s.StartsWith("Fichero copiado")))
        Assert.AreEqual(1, Field("ErrorCount"))
    End Sub

    <Test>
    Public Sub AnArrivingDriveRunsThePendingBackupOfEnabledSlots()
        Dim source = NewFolder("docs", "a.txt")
        Cell(8, "BackupLocation").Value = source
        Cell(8, "Enabled").Value = True
        Cell(8, "BackupPercent").Value = True
        ' Turns on the backup that runs when a drive arrives, for the enabled slot 8.
        Run("ToggleAutoBackup", Form.StartBackupAfterTrigger, EventArgs.Empty)
        ' The watcher announces the drive on its own thread; any control it touches there throws.
        ' The refused licence's quit timer is stopped so the form outlives the wait.
        Form.QuitTimer.Stop()
        ' With this on, any control the watcher's thread touches throws, so the copy can only
        ' succeed through the form's own thread; it is turned off again after the wait.
        Control.CheckForIllegalCrossThreadCalls = True
        ' Creating a folder under the watched drives folder announces it as an arriving removable
        ' drive, with the folder's path as its DeviceID.
        Dim drive = NewFolder("drives/USB1")
        Dim copied = Path.Combine(drive, "docs", "a.txt")
        Dim limit = Now.AddSeconds(20)
        Do Until File.Exists(copied) OrElse Now > limit
            ' DoEvents pumps the messages that run the invoked timer start and, a second later,
            ' its tick; the wait gives up after 20 seconds.
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Control.CheckForIllegalCrossThreadCalls = False
        Assert.IsTrue(File.Exists(copied))
        ' The target is the folder's full path, because FindDrive only trims a trailing backslash
        ' from the DeviceID.
        Assert.AreEqual(drive, Form.USBDriveLetter)
        Assert.AreEqual(drive, Cell(20, "LetraUnidad").Value)
        ' The pending flag is cleared once the backup has run.
        Assert.IsFalse(Field("BackupPending"))
    End Sub

    <Test>
    Public Sub LogListColoursLinesByPrefix()
        Form.txtListUSBStatus.Items.AddRange({".done", "...copied", "....a|b", "Error x", "Backup docs skipped", "..quiet"})
        Run("SetupLogListView")
        Dim lines = Form.lvwLog.Items.Cast(Of ListViewItem)().ToList()
        ' Six log items give eight lines: a blank line first and an added "Control" line. Traced:
        ' ".done" becomes "done", "...copied" becomes "copied", "....a|b" becomes "a b", and
        ' "..quiet" becomes blank.
        Assert.AreEqual({"", "done", "copied", "a b", "Error x", "Backup docs skipped", "Control", ""}, lines.Select(Function(i) i.Text).ToArray())
        ' Expected colours: the "." line LightGreen, the "..." line LightSeaGreen, the "Error"
        ' line Red and the "Control" line Salmon.
        Assert.AreEqual(Color.LightGreen, lines(1).BackColor)
        Assert.AreEqual(Color.LightSeaGreen, lines(2).BackColor)
        Assert.AreEqual(Color.Red, lines(4).BackColor)
        Assert.AreEqual(Color.Salmon, lines(6).BackColor)
    End Sub

    <Test>
    Public Sub StartWithWindowsAddsAndRemovesTheRunEntry()
        AnswerDialogs(DialogResult.OK)
        Run("ToggleStartup", Form.StartWithWindows, EventArgs.Empty)
        ' The Run value "AutoUSBBackup" is expected to hold the program's own executable path.
        Assert.AreEqual(Application.ExecutablePath, Registry.CurrentUser.OpenSubKey(RunKey).GetValue("AutoUSBBackup"))
        Assert.AreEqual("Start with windows (Enabled)", Form.StartWithWindows.Text)
        ' A second toggle removes the Run value again.
        Run("ToggleStartup", Form.StartWithWindows, EventArgs.Empty)
        Assert.IsNull(Registry.CurrentUser.OpenSubKey(RunKey).GetValue("AutoUSBBackup"))
        ' The auto-start toggle saves AutoStart as "True" under Software\USBBackup and adds the
        ' Run entry again.
        Run("ToggleAutoStart", Form, EventArgs.Empty)
        Assert.AreEqual("True", Registry.GetValue("HKEY_CURRENT_USER\Software\USBBackup", "AutoStart", Nothing))
        Assert.AreEqual("Start with Windows: On", Form.mnuWindowsStartup.Text)
        Assert.IsNotNull(Registry.CurrentUser.OpenSubKey(RunKey).GetValue("AutoUSBBackup"))
    End Sub

    <Test>
    Public Sub MinimisingShowsTheTrayIconAndDoubleClickRestores()
        ' Without a window manager Mono keeps no shown window minimised, so this form stays unshown.
        Using Hidden As New USBBackup.AutoUSBBackup()
            ' Calls a private handler with the form and empty event arguments; unlike Run, it does
            ' not unwrap a TargetInvocationException.
            Dim Handler = Sub(name As String) GetType(USBBackup.AutoUSBBackup).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Hidden, {Hidden, EventArgs.Empty})
            Hidden.WindowState = FormWindowState.Minimized
            Handler("ToggleTrayIcon")
            Assert.IsTrue(Hidden.TrayIcon.Visible)
            Assert.AreEqual("USB Backup", Hidden.SystemTrayControl.BalloonTipText)
            Handler("RestoreNormalWindow")
            Assert.AreEqual(FormWindowState.Normal, Hidden.WindowState)
            Assert.IsFalse(Hidden.TrayIcon.Visible)
        End Using
    End Sub

    <Test>
    Public Sub RegistryDefaultsAreSetAndClearingNeedsConfirmation()
        Run("SetRegistryDefaults", Form, EventArgs.Empty)
        Assert.AreEqual(255, Registry.GetValue("HKEY_CURRENT_USER\Software\USBBackup\Settings", "Options", Nothing))
        AnswerDialogs(DialogResult.Cancel)
        ' A cancelled clear leaves the form open and the Options value of 255 in place.
        Run("OnClearRegistryClick", Form, EventArgs.Empty)
        Assert.IsFalse(Form.IsDisposed)
        Assert.AreEqual(255, Registry.GetValue("HKEY_CURRENT_USER\Software\USBBackup\Settings", "Options", Nothing))
    End Sub

    <Test>
    Public Sub ExitAsksFirst()
        AnswerDialogs(DialogResult.Cancel)
        ' A refused exit leaves _exitConfirmed False and the form shown.
        Run("ConfirmExit", Form, EventArgs.Empty)
        Assert.IsFalse(Field("_exitConfirmed"))
        Assert.IsTrue(Form.Visible)
        ' The window's close button asks too; a refused close is cancelled and stops nothing.
        Dim closing As New FormClosingEventArgs(CloseReason.UserClosing, False)
        Run("HandleFormClosing", Form, closing)
        Assert.IsTrue(closing.Cancel)
        Assert.IsTrue(Form.Visible)
        Answer = DialogResult.OK
        ' A confirmed exit sets _exitConfirmed and hides the form.
        Run("ConfirmExit", Form, EventArgs.Empty)
        Assert.IsTrue(Field("_exitConfirmed"))
        Assert.IsFalse(Form.Visible)
    End Sub

    <Test>
    Public Sub TheSplashShowsTheMainWindowOnce()
        Using Splash As New USBBackup.SplashScreen()
            Splash.Show()
            ' One tick is expected to hide the splash and stop its timer.
            GetType(USBBackup.SplashScreen).GetMethod("SplashTimer_Tick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Splash, {Splash, EventArgs.Empty})
            Assert.IsFalse(Splash.Visible)
            Assert.IsFalse(Splash.SplashTimer.Enabled)
        End Using
        ' Every main form other than the fixture's, including any the tick opened, is disposed, so
        ' it cannot outlive the test.
        For Each Main In Application.OpenForms.OfType(Of USBBackup.AutoUSBBackup)().Where(Function(f) f IsNot Form).ToList()
            Main.Dispose()
        Next
    End Sub

    <Test>
    Public Sub TheHelpFileLiesBesideTheProgram()
        Dim programFolder = Path.GetDirectoryName(GetType(USBBackup.AutoUSBBackup).Assembly.Location)
        ' The help file is expected beside the program's assembly.
        Assert.IsTrue(File.Exists(Path.Combine(programFolder, "USBBackup.chm")))
    End Sub

    <Test>
    Public Sub FormatDateAndRemoveDuplicates()
        ' Traced: today's date at midnight gives a long time string, another date gives a short
        ' date, and text that is not a date comes back unchanged.
        Assert.AreEqual(Now.Date.AddHours(0).ToLongTimeString(), Run("FormatDate", Now.Date.ToString()))
        Assert.AreEqual(#1/2/2020#.ToShortDateString(), Run("FormatDate", #1/2/2020#.ToString()))
        Assert.AreEqual("never", Run("FormatDate", "never"))
        ' Traced: b, a, b, A gives b, a, A, so the first occurrence keeps its place and the
        ' comparison is case-sensitive.
        Assert.AreEqual({"b", "a", "A"}, CType(Run("RemoveDuplicates", New ArrayList({"b", "a", "b", "A"})), ArrayList).ToArray())
    End Sub
End Class
