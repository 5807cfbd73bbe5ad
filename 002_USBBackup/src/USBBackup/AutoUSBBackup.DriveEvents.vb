' Runs USB backup sessions on the main form. OnDriveChanged runs on a WMI worker thread when a
' drive is inserted or removed. It uses Invoke to pass strings to message handlers on the UI
' thread. Each handler reads the string's last character as a command code and uses the rest as
' text. When backup is enabled on insertion, it sets BackupPending and calls ShowDriveInfo, which
' reports drive space and starts the backup timer. BackupDirectory copies recent files from a
' folder tree, tallies each outcome in the shared counters, and HandleStatusMessage code 4 reads
' ErrorCount to choose how the session ends.
Imports System.IO
Imports System.Management
Namespace USBBackup
Partial Public Class AutoUSBBackup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Per-run tallies that BackupDirectory raises, one per outcome. FilesScanned counts only files
    ''' young enough to qualify, not every file visited.
    ''' </summary>
    Private FilesScanned As Integer
    Private InvalidDateCount As Integer
    Private OlderCount As Integer
    Private UnchangedCount As Integer
    Private NewerCount As Integer
    ''' <summary>
    ''' Raised for failed copies and failed subfolder recursions. Code 4 of HandleStatusMessage
    ''' reads it to choose between the hidden-log finish and the salmon error view.
    ''' </summary>
    Private ErrorCount As Integer
    ''' <summary>
    ''' Set on a worker thread in OnDriveChanged when backup is enabled for a newly inserted drive.
    ''' </summary>
    Private BackupPending As Boolean
    Private WasEvaluation As Boolean
    ''' <summary>
    ''' CheckLicense starts this at True and clears it only after a license loads or an evaluation
    ''' license is confirmed.
    ''' </summary>
    Private LicenseInvalid As Boolean
    Private LicenseStatus As String

    ''' <summary>
    ''' Mirrors sDir into targetDir, copying files whose newer date is within daysBack days and
    ''' recursing into subfolders. It adds to metroItemsList directly, so it must run on the UI
    ''' thread.
    ''' </summary>
    Private Sub BackupDirectory(ByVal sDir As String, ByVal targetDir As String, ByVal daysBack As Integer)

        Dim sourceAccessDate As Decimal
        Dim sourceAccessDateLower As Decimal
        Dim sourceAccessDateUpper As Decimal
        Dim destinationAccessDate As Decimal
        Dim destinationAccessDateLower As Decimal
        Dim destinationAccessDateUpper As Decimal
        Dim daysCreated As Integer
        Dim sourceCreationDate As Decimal
        Dim sourceCreationDateLower As Decimal
        Dim sourceCreationDateUpper As Decimal
        Dim destinationCreationDate As Decimal
        Dim destinationCreationDateLower As Decimal
        Dim destinationCreationDateUpper As Decimal
        Dim daysModified As Integer
        Dim sourceWriteDate As Decimal
        Dim sourceWriteDateLower As Decimal
        Dim sourceWriteDateUpper As Decimal
        Dim destinationWriteDate As Decimal
        Dim destinationWriteDateLower As Decimal
        Dim destinationWriteDateUpper As Decimal
        Dim fileAgeDays As Integer

        ' The directory-attribute test below only creates or reports targetDir. Files and
        ' subfolders are enumerated either way.
        Dim sourceDirectory As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(sDir)

        If (sourceDirectory.Attributes And FileAttributes.Directory) = FileAttributes.Directory Then
            If Not (My.Computer.FileSystem.DirectoryExists(targetDir) = True) Then 'some directories might exist and others don't
                My.Computer.FileSystem.CreateDirectory(targetDir)
                metroItemsList.Items.Add(String.Empty)
                metroItemsList.Items.Add("Copiado directorio vacío: " & targetDir)
            Else
                metroItemsList.Items.Add(String.Empty)
                metroItemsList.Items.Add("Directorio existente: " & targetDir)
            End If
        End If

        ' Each entry's target path is built from the same name under targetDir, so the destination
        ' tree mirrors the source names level by level.
        Dim fileSystemInfos As FileSystemInfo() = sourceDirectory.GetFileSystemInfos
        For index As Integer = 0 To fileSystemInfos.Count - 1

            Dim targetFile As String = My.Computer.FileSystem.CombinePath(targetDir, fileSystemInfos(index).Name) 'Destination
            Dim keepDestination As Boolean = True

            ' Entries that pass this mask are treated as files, which is what makes the FileInfo
            ' cast below valid.
            If (fileSystemInfos(index).Attributes And 30) = 0 Then 'not hidden, system or a directory

                Dim backupFile As FileInfo = CType(fileSystemInfos(index), FileInfo) 'Source
                Dim destinationFile As New IO.FileInfo(targetFile)

                ' DateDiff with DateInterval.Day counts calendar-day boundaries, not whole 24-hour
                ' spans. A file written at 23:59 and checked at 00:01 is already one day old.
                daysCreated = CInt(DateDiff(DateInterval.Day, backupFile.CreationTime, Now))
                daysModified = CInt(DateDiff(DateInterval.Day, backupFile.LastWriteTime, Now))
                ' The smaller age wins. A file created 40 days ago and modified 2 days ago gives
                ' 2, so a file qualifies if either date is within daysBack.
                fileAgeDays = Math.Min(daysCreated, daysModified)

                ' With daysBack 0 only files touched today qualify. A future-dated file gives a
                ' negative age and always qualifies.
                If fileAgeDays <= daysBack Then
                    FilesScanned += 1
                    ' Branches that set it to True leave the destination untouched.
                    keepDestination = False

                    ' Times are converted to OLE dates, where 1.0 is one day. The ±0.001 bands are
                    ' therefore about ±86 seconds. For example, a source write of 100.500 gives a
                    ' band from 100.499 to 100.501.
                    sourceWriteDate = CDec(backupFile.LastWriteTime.ToOADate)
                    sourceAccessDate = CDec(backupFile.LastAccessTime.ToOADate)
                    sourceCreationDate = CDec(backupFile.CreationTime.ToOADate)
                    sourceWriteDateUpper = CDec(sourceWriteDate + 0.001)
                    sourceAccessDateUpper = CDec(sourceAccessDate + 0.001)
                    sourceCreationDateUpper = CDec(sourceCreationDate + 0.001)
                    sourceWriteDateLower = CDec(sourceWriteDate - 0.001)
                    sourceAccessDateLower = CDec(sourceAccessDate - 0.001)
                    sourceCreationDateLower = CDec(sourceCreationDate - 0.001)

                    ' FileInfo reports a 1601 timestamp for a file that does not exist. That
                    ' date's OLE value is negative, so a destination not yet copied falls into the
                    ' first branch below.
                    destinationWriteDate = CDec(destinationFile.LastWriteTime.ToOADate)
                    destinationAccessDate = CDec(destinationFile.LastAccessTime.ToOADate)
                    destinationCreationDate = CDec(destinationFile.CreationTime.ToOADate)
                    destinationWriteDateUpper = CDec(destinationWriteDate + 0.001)
                    destinationAccessDateUpper = CDec(destinationAccessDate + 0.001)
                    destinationCreationDateUpper = CDec(destinationCreationDate + 0.001)
                    destinationWriteDateLower = CDec(destinationWriteDate - 0.001)
                    destinationAccessDateLower = CDec(destinationAccessDate - 0.001)
                    destinationCreationDateLower = CDec(destinationCreationDate - 0.001)

                    ' The branches are tested in order and the first match wins. Only the first
                    ' two leave keepDestination False and lead to a copy. The others log and count
                    ' the file but leave the destination as it is.
                    If destinationWriteDate < 0 Then
                        metroItemsList.Items.Add(String.Concat("Sin fecha de creación, error de metadata (file.creationtime): ", destinationFile.FullName))
                        metroItemsList.SelectedIndex = metroItemsList.Items.Count - 1
                        keepDestination = False
                        InvalidDateCount += 1
                    ElseIf destinationWriteDate < sourceWriteDateLower Then
                        metroItemsList.Items.Add(String.Concat("Fecha de creación menor, sobrescrito: ", destinationFile.FullName))
                        metroItemsList.SelectedIndex = metroItemsList.Items.Count - 1
                        keepDestination = False
                        OlderCount += 1
                    ElseIf (destinationWriteDate < sourceWriteDateUpper And destinationWriteDate > sourceAccessDateLower) Then
                        metroItemsList.Items.Add(String.Concat("Fecha de creación correcta existente, fichero OK: ", destinationFile.FullName))
                        metroItemsList.SelectedIndex = metroItemsList.Items.Count - 1
                        keepDestination = True
                        UnchangedCount += 1
                    ElseIf (destinationWriteDate > sourceWriteDateUpper) Then
                        metroItemsList.Items.Add(String.Concat("Fecha de creación mayor, sobrescrito: ", destinationFile.FullName))
                        metroItemsList.SelectedIndex = metroItemsList.Items.Count - 1
                        keepDestination = True
                        NewerCount += 1
                    Else
                        metroItemsList.Items.Add(String.Concat("Fecha de creación correcta existente, fichero OK: ", destinationFile.FullName))
                        metroItemsList.SelectedIndex = metroItemsList.Items.Count - 1
                        keepDestination = True
                        UnchangedCount += 1
                    End If

                    If keepDestination = False Then
                        Try
                            ' CopyFile is called with overwrite set to True, so an existing
                            ' destination is replaced.
                            My.Computer.FileSystem.CopyFile(fileSystemInfos(index).FullName, targetFile, True)
                            ' The source creation and write times are stamped onto the copy. On
                            ' the next run the destination then lands inside the tolerance band
                            ' instead of looking older.
                            destinationFile.CreationTime = Date.FromOADate(sourceCreationDate)
                            destinationFile.LastWriteTime = Date.FromOADate(sourceWriteDate)
                            metroItemsList.Items.Add(String.Concat("Fichero copiado: ", destinationFile.FullName))
                            metroItemsList.SelectedIndex = metroItemsList.Items.Count - 1
                        Catch ex As Exception
                            metroItemsList.Items.Add(String.Concat("No se ha copiado el fichero, probablemente debido a un error de permiso: ", destinationFile.FullName))
                            metroItemsList.SelectedIndex = metroItemsList.Items.Count - 1
                            ErrorCount += 1
                        End Try
                    End If
                End If

            ElseIf ((fileSystemInfos(index).Attributes And FileAttributes.Hidden) <> FileAttributes.Hidden) Then 'we reach the folder and Add the Folder
                ' Recursion adds one stack frame per folder level. An exception from a subtree is
                ' caught at this level, logged with the folder path and counted, and siblings are
                ' still processed.
                Try
                    BackupDirectory(fileSystemInfos(index).FullName, targetFile, daysBack) 'Creates the next folder to Copy
                Catch ex As Exception
                    metroItemsList.Items.Add(fileSystemInfos(index).FullName)
                    ErrorCount += 1
                End Try
            End If
        Next index
    End Sub

    Private Sub CheckLicense()
        ' License state is kept in the registry under the product key.
        Dim license As New LogicNP.CryptoLicensing.CryptoLicense(LogicNP.CryptoLicensing.LicenseStorageMode.ToRegistry, "Software\USBBackup")
        ' The flags start pessimistic. Every success path below must clear them explicitly.
        LicenseInvalid = True
        WasEvaluation = True
        IsEvaluation = True
        Try
            ' A failed load is turned into an exception so it takes the same evaluation-dialog
            ' path as any other load error in the Catch block.
            If license.Load() = False Then
                Throw New Exception("Error loading license.")
            End If
            LicenseInvalid = False

            If license.IsEvaluationLicense() = True Then
                IsEvaluation = WasEvaluation
                license.LicenseCode = "<EVALUATION-LICENSE-CODE>"
                Dim evalDialog As New LogicNP.CryptoLicensing.EvaluationInfoDialog(license)
                evalDialog.ProductName = "USB Backup"
                evalDialog.PurchaseURL = "https://store.example"
                license.LicenseServiceURL = "https://licensing.example/myaccount/cryptolicense.php"

                ' If the dialog returns False, the form is disabled and QuitTimer is started, so
                ' shutdown is left to that timer rather than happening here.
                If license.ShowEvaluationInfoDialog(evalDialog) = False Then
                    Me.Enabled = False
                    QuitTimer.Start()
                End If

                If license.IsEvaluationLicense() = True Then
                    LicenseInvalid = False
                    LicenseStatus = "Anonymous"
                End If
            Else
                IsEvaluation = False
                WasEvaluation = LicenseInvalid
            End If

        Catch ex As Exception
            license.LicenseCode = "<EVALUATION-LICENSE-CODE>"
            Dim evalDialog As New LogicNP.CryptoLicensing.EvaluationInfoDialog(license)
            evalDialog.ProductName = "USB Backup"
            evalDialog.PurchaseURL = "https://store.example"
            license.LicenseServiceURL = "https://licensing.example/myaccount/cryptolicense.php"

            If license.ShowEvaluationInfoDialog(evalDialog) = False Then
                Me.Enabled = False
                QuitTimer.Start()
            End If

            If license.IsEvaluationLicense() = True Then
                LicenseInvalid = False
                LicenseStatus = "Anonymous"
            End If
        End Try
        ' Dispose is reached after both the Try and Catch paths complete normally.
        license.Dispose()
    End Sub

    Private Sub HandleStatusMessage(ByVal message As String)
        ' The protocol puts the last character of the message as the command code and everything
        ' before it as the payload. "Texto3" shows "Texto" with the doubt icon.
        Dim code As String = Microsoft.VisualBasic.Right(message, 1)
        If code = "1" Then
            metroPanelEntry.Text = Microsoft.VisualBasic.Left(message, message.Length - 1)
            ' Row index 20 requires the grid to hold at least 21 rows.
            metroDataGridView1.Rows(20).Cells("LetraUnidad").Value = USBDriveLetter
        ElseIf code = "2" Then
            ShowStatusMessage(Microsoft.VisualBasic.Left(message, message.Length - 1), "PeopleOK")
        ElseIf code = "3" Then
            ShowStatusMessage(Microsoft.VisualBasic.Left(message, message.Length - 1), "PeopleDoubt")
        ElseIf code = "4" Then

            ' Code 4 ends a backup run. With no errors, the log overlay is hidden and the Metro
            ' buttons are re-enabled. Otherwise the window is restored at its saved size and the
            ' log stays visible on a salmon background.
            If ErrorCount < 1 Then
                metroItemsList.Hide()
                metroJoyHubFooter.Hide()
                metroWarningPanel.Hide()
                metroPicturesPanel.Hide()
                For Each ctrl As Control In Me.Controls
                    If TypeOf ctrl Is Button AndAlso ctrl.Name.Contains("Metro") = True Then
                        CType(ctrl, Button).Enabled = True
                    End If
                Next

            Else

                Me.WindowState = FormWindowState.Normal
                Me.Width = SavedWidth
                Me.Height = SavedHeight
                metroItemsList.BackColor = Color.Salmon
            End If
            ' Both outcomes re-arm the timer that watches for the drive being absent.
            TimerDriveNotInserted.Enabled = True
        ElseIf code = "5" Then
            metroDataGridView1.Rows(20).Cells("LetraUnidad").Value = "Unidad no conectada"
        End If
    End Sub


    ''' <summary>
    ''' Raised by WMI on a worker thread. Invoke marshals each message and each change to the
    ''' form's controls to the UI thread and waits for it to be handled.
    ''' </summary>
    Private Sub OnDriveChanged(ByVal sender As Object, ByVal e As EventArrivedEventArgs) Handles watch.EventArrived

        'USB Plugged Event
        Dim postMessage As New MessageCallback(AddressOf HandleStatusMessage)
        Dim targetInstance As ManagementBaseObject = e.NewEvent
        Dim mboProperty As ManagementBaseObject = CType(targetInstance("TargetInstance"), ManagementBaseObject)

        ' Event class names come from the WMI intrinsic events. Creation means a volume appeared
        ' and deletion means it went away.
        If targetInstance.ClassPath.ClassName = "__InstanceCreationEvent" Then ' When a device is inserted
            ' The letter is known before the messages below, so code 1 shows the new drive.
            If mboProperty("DriveType") = "2" Then USBDriveLetter = FindDrive(mboProperty("DeviceID"))
            ' Eleven rounds of 500 ms block this worker thread for about 5.5 seconds. Each
            ' "DruxStatus" string is dispatched on its last digit: idx 5 to 1 trigger codes 5, 4,
            ' 3, 2 and 1 in turn, while 10, 9 to 6, and 0 end in digits HandleStatusMessage
            ' ignores.
            Dim idx As Integer = 10
            Do
                System.Threading.Thread.Sleep(500)
                Invoke(postMessage, "DruxStatus" & CStr(idx))
                idx -= 1
            Loop Until idx < 0
            Invoke(postMessage, "$ Has retirado el dispositivo")
            If mboProperty("DriveType") = "2" Then
                ' Control changes are wrapped in Invoke because this handler runs off the UI
                ' thread. Invoke waits for the delegate to finish before the drive is queried.
                Invoke(Sub()
                           driveListView.Clear()
                           LayoutTextBoxes()
                           For Each ctrl As Control In Me.Controls
                               ctrl.Enabled = True
                           Next
                       End Sub)

                ' The volume label is read here on the worker thread. ShowDriveInfo depends on
                ' USBDriveName being set before it runs.
                Dim letterDrive As DriveInfo = My.Computer.FileSystem.GetDriveInfo(USBDriveLetter)
                USBDriveName = letterDrive.VolumeLabel

                Invoke(postMessage, "CopyFrom" & USBDriveLetter & " is not busy")
                Invoke(New MethodInvoker(AddressOf UpdateDriveList))

                If _backupEnabled = True Then
                    BackupPending = True
                    ' ShowDriveInfo runs on this worker thread and reaches the UI only through its
                    ' own Invoke call.
                    ShowDriveInfo()
                Else
                    Invoke(postMessage, "CopyFrom" & USBDriveLetter & ": " & USBDriveName & " is waiting in the background in case you want to quickly copy new Files2")
                End If
            End If
        End If

        'USB Unplugged Event
        If targetInstance.ClassPath.ClassName = "__InstanceDeletionEvent" Then
            If mboProperty("DriveType") = "2" Then
                Invoke(postMessage, "$ Has retirado el dispositivo")
                Invoke(postMessage, "$ Por favor, no extraiga el dispositivo sin realizar antes la copia de seguridad de sus ficheros")
                ' Invoke called from within this lambda is already on the UI thread, so the nested
                ' postMessage call runs synchronously in place.
                Invoke(Sub()
                           If Me.WindowState <> FormWindowState.Minimized Then
                               MetroBalloonTip1.Visible = False
                           Else
                               MetroBalloonTip1.Visible = False
                               ' The balloon tip is shown only when the form is minimized.
                               ' Otherwise it is just hidden.
                               ShowStatusMessage("\PeopleBackup", "Photos")
                               MetroBalloonTip1.Visible = True
                               MetroBalloonTip1.ShowBalloonTip(3000)
                           End If
                           Invoke(postMessage, "DriveStatus")

                           UpdateDataGridViewMsg()
                           driveListView.Clear()
                           LayoutTextBoxes()
                           For Each ctrl As Control In Me.Controls
                               ctrl.Enabled = True
                           Next
                       End Sub)
                Invoke(postMessage, "DriveNotConnected")
            End If
            ' The drive list is refreshed for every removal event, whatever its drive type.
            Invoke(New MethodInvoker(AddressOf UpdateDriveList))
        End If
    End Sub

    ''' <summary>
    ''' Uses the same last-character protocol as HandleStatusMessage, but with its own code table: 1
    ''' shows the text, 2 shows it in a message box, and 3 re-enables the Metro buttons.
    ''' </summary>
    Private Sub HandleMessage(ByVal message As String)
        Dim code As String = Microsoft.VisualBasic.Right(message, 1)
        If code = "1" Then
            ShowStatusMessage(Microsoft.VisualBasic.Left(message, message.Length - 1), "PeopleOK")
        ElseIf code = "2" Then
            MsgBox(Microsoft.VisualBasic.Left(message, message.Length - 1))
        ElseIf code = "3" Then
            For Each ctrl As Control In Me.Controls
                If TypeOf ctrl Is Button AndAlso ctrl.Name.Contains("Metro") = True Then
                    CType(ctrl, Button).Enabled = True
                End If
            Next
        End If
    End Sub

    Private Sub ShowDriveInfo()
        Dim DriveLetterFreeSpaceGB As String
        Dim DriveLetterFreeSpaceMB As String
        Dim postMessage As New MessageCallback(AddressOf HandleMessage)
        Dim DriveLetterTotalSpaceGB As String
        Dim DriveLetterTotalSpaceMB As String
        Dim USBName As String = USBDriveName

        ' Long volume labels are cut to 20 characters so the status line stays short. USBDriveName
        ' must be set beforehand, or reading Length fails.
        If USBDriveName.Length > 20 Then
            USBName = Microsoft.VisualBasic.Left(USBDriveName, 20)
        End If

        'Calculates Drive Space
        Dim letterDrive As DriveInfo = My.Computer.FileSystem.GetDriveInfo(USBDriveLetter)
        ' Sizes are divided by 1024 per unit. For example, 16,000,000,000 bytes gives "14.9" GB
        ' and "15259" MB.
        DriveLetterTotalSpaceGB = Format(letterDrive.TotalSize / 1024 / 1024 / 1024, "0.0")
        DriveLetterFreeSpaceGB = Format(letterDrive.TotalFreeSpace / 1024 / 1024 / 1024, "0.0")
        DriveLetterTotalSpaceMB = Format(letterDrive.TotalSize / 1024 / 1024, "0")
        DriveLetterFreeSpaceMB = Format(letterDrive.TotalFreeSpace / 1024 / 1024, "0")

        ' The trailing "1" after "GB" is the command code, so HandleMessage strips it and shows
        ' the rest with the OK icon.
        Invoke(postMessage, "$ Unidad " & USBDriveLetter & " " & USBName & " - Espacio total: " & DriveLetterTotalSpaceMB & " MB / " & DriveLetterTotalSpaceGB & " GB, espacio libre: " & DriveLetterFreeSpaceMB & " MB / " & DriveLetterFreeSpaceGB & " GB1")
        ' The backup timer starts only after the space report has been handed to the UI thread and
        ' handled.
        StartBackupTimer()
    End Sub

    ''' <summary>
    ''' Third dispatcher with the same last-character format. Code 0 ignores the payload and adds a
    ''' blank line, and code 1 appends the payload and scrolls to it.
    ''' </summary>
    Private Sub HandleUiCommand(ByVal message As String)
        Dim code As String = Microsoft.VisualBasic.Right(message, 1)

        If code = "0" Then
            metroItemsList.Items.Add(String.Empty)
        ElseIf code = "1" Then
            metroItemsList.Items.Add(Microsoft.VisualBasic.Left(message, message.Length - 1))
            metroItemsList.SelectedIndex = metroItemsList.Items.Count - 1

        ElseIf code = "2" Then
            ' Code 2 sets up a backup view. The log list is laid over the grid's area and cleared,
            ' the Metro buttons are disabled, and the warning timer replaces the drive-absent
            ' timer.
            AwaitingDriveChoice = False
            metroItemsList.BringToFront()
            metroItemsList.Width = metroDataGridView1.Width
            metroItemsList.Height = metroDataGridView1.Height + 10
            metroItemsList.Location = metroDataGridView1.Location
            metroItemsList.Items.Clear()
            metroItemsList.BackColor = Color.Yellow
            metroItemsList.Show()

            PositionButtons()
            metroWarningPanel.Show()
            metroWarningPanel.BringToFront()
            metroWarningPanel.Enabled = False

            metroPicturesPanel.Show()
            metroPicturesPanel.BringToFront()
            metroPicturesPanel.Show()
            metroPicturesPanel.Enabled = True

            For Each ctrl As Control In Me.Controls
                If TypeOf ctrl Is Button AndAlso ctrl.Name.Contains("Metro") = True Then
                    CType(ctrl, Button).Enabled = False
                End If
            Next

            TimerForWarningBegin.Enabled = True
            TimerDriveNotInserted.Enabled = False

        ElseIf code = "3" Then
            ShowStatusMessage(Microsoft.VisualBasic.Left(message, message.Length - 1), "PeopleOK")

        ElseIf code = "4" Then
            ' This selects the ninth item from the end. It needs at least 8 items: with 8 the
            ' index is -1, which clears the selection, and fewer gives an index below -1.
            metroItemsList.SelectedIndex = metroItemsList.Items.Count - 9

        ElseIf code = "5" Then
            metroWarningPanel.Enabled = True
            metroPicturesPanel.Enabled = False

        ElseIf code = "6" Then

            ' Code 6 marks success with a green log and reloads the saved settings.
            metroItemsList.BackColor = Color.LightGreen
            LoadSettings()
        ElseIf code = "7" Then
            ' Code 7 shows two status messages in order and stops the warning-text timer.
            ShowStatusMessage(Microsoft.VisualBasic.Left(message, message.Length - 1), "PeopleDeletedOk")
            ShowStatusMessage("PeopleNotDeleted", "PeopleDoubt")
            TimerDisplayWarningText.Stop()
        ElseIf code = "8" Then
            ShowStatusMessage(Microsoft.VisualBasic.Left(message, message.Length - 1), "PeopleDoubt")
        ElseIf code = "9" Then
            ' Code 9 does the button and timer half of code 2 without rebuilding the overlay, then
            ' sets up the log list view.
            For Each ctrl As Control In Me.Controls
                If TypeOf ctrl Is Button AndAlso ctrl.Name.Contains("Metro") = True Then
                    CType(ctrl, Button).Enabled = False
                End If
            Next
            TimerForWarningBegin.Enabled = True
            TimerDriveNotInserted.Enabled = False
            SetupLogListView()

        End If
    End Sub

End Class
End Namespace
