Imports System.ComponentModel
Imports System.IO

Namespace USBBackup
Partial Public Class AutoUSBBackup

    ''' <summary>
    ''' Joins the form's own setup: lists, grids, saved settings, drives, worker, log, USB watcher
    ''' and the licence check, in that order.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        SavedWidth = Width
        SavedHeight = Height
        _enabledValues = New ArrayList : _rowPaths = New ArrayList : _lastRunDates = New ArrayList : _rowSizes = New ArrayList
        _folderPaths = New ArrayList : _deviceIds = New ArrayList
        _driveRoots = New ArrayList : _driveLabels = New ArrayList : _driveVolumeNames = New ArrayList : _driveTypes = New ArrayList
        _gridBuilder = New UsbGridBuilder()
        ' Slots 0 to 19 and the target row 20 start with the values RefreshBackupList gives an unset slot.
        For i As Integer = 0 To 20
            USBBackupLocations.Rows.Add(i + 1, False, "Set Custom Backup Path", "Browse", "Unknown", "Unknown", "Unknown", "0", False, "Remove", String.Empty)
        Next
        Try
            ResetGrid()
            LoadSettings()
        Catch ex As ArgumentException
            ' Their registry keys and column names are hidden strings (StringTable), not text here.
        End Try
        DetectUsbDrives(Me, EventArgs.Empty)
        _backgroundWorker = New BackgroundWorker()
        AttachWorkerEvents()
        SetupLogListView()
        StartUsbWatcher()
        CheckLicense()
    End Sub

    ''' <summary>Row 20 shows the free space, in MB, of the chosen backup drive.</summary>
    Private Sub ShowTargetFreeSpace()
        Try
            USBBackupLocations.Rows(20).Cells("Total_Size_for_Direcotry").Value = My.Computer.FileSystem.GetDriveInfo(USBDriveLetter & "\").AvailableFreeSpace \ 1024 \ 1024
        Catch
            USBBackupLocations.Rows(20).Cells("Total_Size_for_Direcotry").Value = "Unknown"
        End Try
    End Sub

    ''' <summary>Lists the drives again after one arrives or is removed.</summary>
    Private Sub UpdateDriveList()
        DetectUsbDrives(Me, EventArgs.Empty)
    End Sub

    ''' <summary>WMI's DeviceID of a logical disk, such as "E:", is the drive's root.</summary>
    Private Function FindDrive(ByVal deviceId As String) As String
        Return deviceId.TrimEnd("\"c)
    End Function

    ''' <summary>Falls back to the backup target that RefreshBackupList saved.</summary>
    Private Sub SetCurrentPath()
        Dim savedPath As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\TalviDex\USBBackup", "BackupEventPath", Nothing)
        If savedPath IsNot Nothing Then USBDriveLetter = CStr(savedPath)
    End Sub

    ''' <summary>Adds or removes the Run entry to match the start-with-Windows flag.</summary>
    Private Sub ApplyStartupSetting()
        If _autoStartEnabled Then
            AddToStartup()
        Else
            RemoveFromStartup()
        End If
    End Sub

    ''' <summary>Marks the removed drive as not connected (HandleStatusMessage code 5).</summary>
    Private Sub UpdateDataGridViewMsg()
        HandleStatusMessage("5")
    End Sub

    ''' <summary>
    ''' Starts the pending backup a second after the drive's space is shown. ShowDriveInfo runs on
    ''' the watcher's thread, so the timer is made on the form's own.
    ''' </summary>
    Private Sub StartBackupTimer()
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf StartBackupTimer))
            Return
        End If
        Dim modeTimer As New Timer With {.Interval = 1000}
        AddHandler modeTimer.Tick, Sub()
                                       modeTimer.Dispose()
                                       RunPendingBackup()
                                   End Sub
        modeTimer.Start()
    End Sub

    ''' <summary>Copies each enabled slot whose folder exists into a folder of the same name on the drive.</summary>
    Private Sub RunPendingBackup()
        If Not BackupPending Then Return
        BackupPending = False
        HandleUiCommand("2")
        ErrorCount = 0
        For i As Integer = 0 To 19
            If USBBackupLocations.Rows(i).Cells("Enabled").Value = True And USBBackupLocations.Rows(i).Cells("BackupPercent").Value = True Then
                Dim source As String = USBBackupLocations.Rows(i).Cells("BackupLocation").Value
                BackupDirectory(source, USBDriveLetter & "\" & Path.GetFileName(source), Val(USBBackupLocations.Rows(i).Cells("Progress").Value))
            End If
        Next
        HandleStatusMessage("4")
    End Sub

End Class
End Namespace
