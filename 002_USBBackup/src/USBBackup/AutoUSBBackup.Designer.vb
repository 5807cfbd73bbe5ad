Namespace USBBackup
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoUSBBackup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.mnuMain = New System.Windows.Forms.MenuStrip
        Me.rTips = New System.Windows.Forms.DataGridView
        Me.USBBackupLocations = New System.Windows.Forms.DataGridView
        Me.dgvBackupFolders = New System.Windows.Forms.DataGridView
        Me.metroItemsList = New System.Windows.Forms.ListBox
        Me.SelectTool = New System.Windows.Forms.ListBox
        Me.cmsCoreController = New System.Windows.Forms.ListBox
        Me.txtListUSBStatus = New System.Windows.Forms.ListBox
        Me.LocationList = New System.Windows.Forms.ListBox
        Me.lvwLog = New System.Windows.Forms.ListView
        Me.driveListView = New System.Windows.Forms.ListView
        Me.rtxStatus = New System.Windows.Forms.RichTextBox
        Me.rtxFileStatus = New System.Windows.Forms.RichTextBox
        Me.rtxFolderName = New System.Windows.Forms.RichTextBox
        Me.rtbStatus = New System.Windows.Forms.RichTextBox
        Me.rtxHELP = New System.Windows.Forms.RichTextBox
        Me.StatusTextBox = New System.Windows.Forms.TextBox
        Me.lblReport = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.USBSystem_Info = New System.Windows.Forms.Label
        Me.metroPanelEntry = New System.Windows.Forms.Label
        Me.pnlReport = New System.Windows.Forms.Panel
        Me.pnlRight = New System.Windows.Forms.Panel
        Me.pnlCtrlNavList = New System.Windows.Forms.Panel
        Me.pnlTotal = New System.Windows.Forms.Panel
        Me.FreeSpacePanel = New System.Windows.Forms.Panel
        Me.pnlStatusCover = New System.Windows.Forms.Panel
        Me.metroJoyHubFooter = New System.Windows.Forms.Panel
        Me.metroWarningPanel = New System.Windows.Forms.Panel
        Me.metroPicturesPanel = New System.Windows.Forms.Panel
        Me.LogOverlay1 = New System.Windows.Forms.Panel
        Me.LogOverlay2 = New System.Windows.Forms.Panel
        Me.LogOverlay3 = New System.Windows.Forms.Panel
        Me.cmsAutoHide = New System.Windows.Forms.Panel
        Me.grpControl = New System.Windows.Forms.GroupBox
        Me.cbStartWindows = New System.Windows.Forms.CheckBox
        Me.btnItemAdd = New System.Windows.Forms.Button
        Me.btnItemRemove = New System.Windows.Forms.Button
        Me.btnMinimize = New System.Windows.Forms.Button
        Me.btnUninstall = New System.Windows.Forms.Button
        Me.ApplyChangesButton = New System.Windows.Forms.Button
        Me.StartBackupAfterTrigger = New System.Windows.Forms.Button
        Me.StartWithWindows = New System.Windows.Forms.Button
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDetectDrives = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCalculateSizes = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRegistryDefaults = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuClearRegistry = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuWindowsStartup = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.TrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        ' PrepareTrayBalloon sets up the same tray icon that ToggleTrayIcon then shows.
        Me.SystemTrayControl = Me.TrayIcon
        Me.MetroBalloonTip1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.QuitTimer = New System.Windows.Forms.Timer(Me.components)
        Me.tmrRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.tmrStatusRevert = New System.Windows.Forms.Timer(Me.components)
        Me.WatchDogTimer = New System.Windows.Forms.Timer(Me.components)
        Me.EvaluationTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TimerDriveNotInserted = New System.Windows.Forms.Timer(Me.components)
        Me.TimerForWarningBegin = New System.Windows.Forms.Timer(Me.components)
        Me.TimerDisplayWarningText = New System.Windows.Forms.Timer(Me.components)
        Me.tmrShowNews = New System.Windows.Forms.Timer(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        ' One grid stands under the names the job code uses for it.
        Me.dgvAutoBackup = Me.rTips
        Me.dgvFileDirectory = Me.rTips
        Me.metroDataGridView1 = Me.USBBackupLocations
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuWindowsStartup, Me.mnuHelp})
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDetectDrives, Me.mnuCalculateSizes, Me.mnuRegistryDefaults, Me.mnuClearRegistry, Me.mnuExit})
        Me.mnuMain.Name = "mnuMain"
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Text = "File"
        Me.mnuDetectDrives.Name = "mnuDetectDrives"
        Me.mnuDetectDrives.Text = "Detect USB drives"
        Me.mnuCalculateSizes.Name = "mnuCalculateSizes"
        Me.mnuCalculateSizes.Text = "Calculate folder sizes"
        Me.mnuRegistryDefaults.Name = "mnuRegistryDefaults"
        Me.mnuRegistryDefaults.Text = "Registry defaults"
        Me.mnuClearRegistry.Name = "mnuClearRegistry"
        Me.mnuClearRegistry.Text = "Clear registry settings"
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Text = "Exit"
        Me.mnuWindowsStartup.Name = "mnuWindowsStartup"
        Me.mnuWindowsStartup.Text = "Start with Windows: Off"
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Text = "Help"
        '
        'rTips
        '
        Me.rTips.Location = New System.Drawing.Point(12, 40)
        Me.rTips.Name = "rTips"
        Me.rTips.Size = New System.Drawing.Size(960, 300)
        Me.rTips.Visible = False
        '
        'USBBackupLocations
        '
        Me.USBBackupLocations.Location = New System.Drawing.Point(12, 40)
        Me.USBBackupLocations.Name = "USBBackupLocations"
        Me.USBBackupLocations.Size = New System.Drawing.Size(960, 428)
        '
        'dgvBackupFolders
        '
        Me.dgvBackupFolders.Location = New System.Drawing.Point(12, 40)
        Me.dgvBackupFolders.Name = "dgvBackupFolders"
        Me.dgvBackupFolders.Size = New System.Drawing.Size(960, 120)
        Me.dgvBackupFolders.Visible = False
        '
        'metroItemsList
        '
        Me.metroItemsList.Location = New System.Drawing.Point(12, 40)
        Me.metroItemsList.Name = "metroItemsList"
        Me.metroItemsList.Size = New System.Drawing.Size(960, 300)
        Me.metroItemsList.Visible = False
        '
        'SelectTool
        '
        Me.SelectTool.Location = New System.Drawing.Point(12, 40)
        Me.SelectTool.Name = "SelectTool"
        Me.SelectTool.Size = New System.Drawing.Size(480, 160)
        Me.SelectTool.Visible = False
        '
        'cmsCoreController
        '
        Me.cmsCoreController.Location = New System.Drawing.Point(12, 40)
        Me.cmsCoreController.Name = "cmsCoreController"
        Me.cmsCoreController.Size = New System.Drawing.Size(480, 160)
        Me.cmsCoreController.Visible = False
        '
        'txtListUSBStatus
        '
        Me.txtListUSBStatus.Location = New System.Drawing.Point(12, 510)
        Me.txtListUSBStatus.Name = "txtListUSBStatus"
        Me.txtListUSBStatus.Size = New System.Drawing.Size(480, 120)
        '
        'LocationList
        '
        Me.LocationList.Location = New System.Drawing.Point(500, 510)
        Me.LocationList.Name = "LocationList"
        Me.LocationList.Size = New System.Drawing.Size(200, 60)
        Me.LocationList.Visible = False
        '
        'lvwLog
        '
        Me.lvwLog.Location = New System.Drawing.Point(12, 510)
        Me.lvwLog.Name = "lvwLog"
        Me.lvwLog.Size = New System.Drawing.Size(480, 140)
        Me.lvwLog.Visible = False
        '
        'driveListView
        '
        Me.driveListView.Location = New System.Drawing.Point(500, 580)
        Me.driveListView.Name = "driveListView"
        Me.driveListView.Size = New System.Drawing.Size(200, 60)
        Me.driveListView.Visible = False
        '
        'rtxStatus
        '
        Me.rtxStatus.Location = New System.Drawing.Point(12, 660)
        Me.rtxStatus.Name = "rtxStatus"
        Me.rtxStatus.Size = New System.Drawing.Size(640, 24)
        '
        'rtxFileStatus
        '
        Me.rtxFileStatus.Location = New System.Drawing.Point(660, 660)
        Me.rtxFileStatus.Name = "rtxFileStatus"
        Me.rtxFileStatus.Size = New System.Drawing.Size(312, 24)
        '
        'rtxFolderName
        '
        Me.rtxFolderName.Location = New System.Drawing.Point(12, 690)
        Me.rtxFolderName.Name = "rtxFolderName"
        Me.rtxFolderName.Size = New System.Drawing.Size(960, 24)
        '
        'rtbStatus
        '
        Me.rtbStatus.Location = New System.Drawing.Point(710, 510)
        Me.rtbStatus.Name = "rtbStatus"
        Me.rtbStatus.Size = New System.Drawing.Size(262, 90)
        '
        'rtxHELP
        '
        Me.rtxHELP.Location = New System.Drawing.Point(500, 40)
        Me.rtxHELP.Name = "rtxHELP"
        Me.rtxHELP.Size = New System.Drawing.Size(472, 300)
        Me.rtxHELP.Visible = False
        '
        'StatusTextBox
        '
        Me.StatusTextBox.Location = New System.Drawing.Point(710, 606)
        Me.StatusTextBox.Name = "StatusTextBox"
        Me.StatusTextBox.Size = New System.Drawing.Size(262, 20)
        '
        'lblReport
        '
        Me.lblReport.Location = New System.Drawing.Point(12, 510)
        Me.lblReport.Name = "lblReport"
        Me.lblReport.Size = New System.Drawing.Size(100, 20)
        Me.lblReport.Text = "Report"
        Me.lblReport.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(500, 510)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(100, 20)
        Me.lblStatus.Text = "Status"
        '
        'USBSystem_Info
        '
        Me.USBSystem_Info.Location = New System.Drawing.Point(710, 632)
        Me.USBSystem_Info.Name = "USBSystem_Info"
        Me.USBSystem_Info.Size = New System.Drawing.Size(262, 20)
        Me.USBSystem_Info.Text = "USB Not Detected"
        '
        'metroPanelEntry
        '
        Me.metroPanelEntry.Location = New System.Drawing.Point(500, 640)
        Me.metroPanelEntry.Name = "metroPanelEntry"
        Me.metroPanelEntry.Size = New System.Drawing.Size(200, 20)
        Me.metroPanelEntry.Text = ""
        '
        'pnlReport
        '
        Me.pnlReport.Location = New System.Drawing.Point(12, 510)
        Me.pnlReport.Name = "pnlReport"
        Me.pnlReport.Size = New System.Drawing.Size(480, 60)
        Me.pnlReport.Visible = False
        '
        'pnlRight
        '
        Me.pnlRight.Location = New System.Drawing.Point(500, 510)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(200, 120)
        '
        'pnlCtrlNavList
        '
        Me.pnlCtrlNavList.Location = New System.Drawing.Point(12, 40)
        Me.pnlCtrlNavList.Name = "pnlCtrlNavList"
        Me.pnlCtrlNavList.Size = New System.Drawing.Size(480, 160)
        Me.pnlCtrlNavList.Visible = False
        '
        'pnlTotal
        '
        Me.pnlTotal.Location = New System.Drawing.Point(12, 500)
        Me.pnlTotal.Name = "pnlTotal"
        Me.pnlTotal.Size = New System.Drawing.Size(960, 6)
        '
        'FreeSpacePanel
        '
        Me.FreeSpacePanel.Location = New System.Drawing.Point(980, 40)
        Me.FreeSpacePanel.Name = "FreeSpacePanel"
        Me.FreeSpacePanel.Size = New System.Drawing.Size(10, 460)
        '
        'pnlStatusCover
        '
        Me.pnlStatusCover.Location = New System.Drawing.Point(710, 510)
        Me.pnlStatusCover.Name = "pnlStatusCover"
        Me.pnlStatusCover.Size = New System.Drawing.Size(262, 90)
        Me.pnlStatusCover.Visible = False
        '
        'metroJoyHubFooter
        '
        Me.metroJoyHubFooter.Location = New System.Drawing.Point(12, 720)
        Me.metroJoyHubFooter.Name = "metroJoyHubFooter"
        Me.metroJoyHubFooter.Size = New System.Drawing.Size(960, 6)
        Me.metroJoyHubFooter.Visible = False
        '
        'metroWarningPanel
        '
        Me.metroWarningPanel.Location = New System.Drawing.Point(500, 200)
        Me.metroWarningPanel.Name = "metroWarningPanel"
        Me.metroWarningPanel.Size = New System.Drawing.Size(200, 60)
        Me.metroWarningPanel.Visible = False
        '
        'metroPicturesPanel
        '
        Me.metroPicturesPanel.Location = New System.Drawing.Point(500, 270)
        Me.metroPicturesPanel.Name = "metroPicturesPanel"
        Me.metroPicturesPanel.Size = New System.Drawing.Size(200, 60)
        Me.metroPicturesPanel.Visible = False
        '
        'LogOverlay1
        '
        Me.LogOverlay1.Location = New System.Drawing.Point(12, 650)
        Me.LogOverlay1.Name = "LogOverlay1"
        Me.LogOverlay1.Size = New System.Drawing.Size(160, 6)
        Me.LogOverlay1.Visible = False
        '
        'LogOverlay2
        '
        Me.LogOverlay2.Location = New System.Drawing.Point(172, 650)
        Me.LogOverlay2.Name = "LogOverlay2"
        Me.LogOverlay2.Size = New System.Drawing.Size(160, 6)
        Me.LogOverlay2.Visible = False
        '
        'LogOverlay3
        '
        Me.LogOverlay3.Location = New System.Drawing.Point(332, 650)
        Me.LogOverlay3.Name = "LogOverlay3"
        Me.LogOverlay3.Size = New System.Drawing.Size(160, 6)
        Me.LogOverlay3.Visible = False
        '
        'cmsAutoHide
        '
        Me.cmsAutoHide.Location = New System.Drawing.Point(500, 340)
        Me.cmsAutoHide.Name = "cmsAutoHide"
        Me.cmsAutoHide.Size = New System.Drawing.Size(200, 20)
        Me.cmsAutoHide.Visible = False
        '
        'grpControl
        '
        Me.grpControl.Location = New System.Drawing.Point(500, 340)
        Me.grpControl.Name = "grpControl"
        Me.grpControl.Size = New System.Drawing.Size(200, 40)
        Me.grpControl.Visible = False
        '
        'cbStartWindows
        '
        Me.cbStartWindows.Location = New System.Drawing.Point(500, 580)
        Me.cbStartWindows.Name = "cbStartWindows"
        Me.cbStartWindows.Size = New System.Drawing.Size(200, 24)
        Me.cbStartWindows.Text = "Auto Start Disabled"
        '
        'btnItemAdd
        '
        Me.btnItemAdd.Location = New System.Drawing.Point(400, 200)
        Me.btnItemAdd.Name = "btnItemAdd"
        Me.btnItemAdd.Size = New System.Drawing.Size(90, 24)
        Me.btnItemAdd.Text = "Add"
        Me.btnItemAdd.Visible = False
        '
        'btnItemRemove
        '
        Me.btnItemRemove.Location = New System.Drawing.Point(310, 200)
        Me.btnItemRemove.Name = "btnItemRemove"
        Me.btnItemRemove.Size = New System.Drawing.Size(90, 24)
        Me.btnItemRemove.Text = "Remove"
        Me.btnItemRemove.Visible = False
        '
        'btnMinimize
        '
        Me.btnMinimize.Location = New System.Drawing.Point(500, 606)
        Me.btnMinimize.Name = "btnMinimize"
        Me.btnMinimize.Size = New System.Drawing.Size(100, 24)
        Me.btnMinimize.Text = "Minimize"
        '
        'btnUninstall
        '
        Me.btnUninstall.Location = New System.Drawing.Point(600, 606)
        Me.btnUninstall.Name = "btnUninstall"
        Me.btnUninstall.Size = New System.Drawing.Size(100, 24)
        Me.btnUninstall.Text = "Startup"
        '
        'ApplyChangesButton
        '
        Me.ApplyChangesButton.Location = New System.Drawing.Point(446, 470)
        Me.ApplyChangesButton.Name = "ApplyChangesButton"
        Me.ApplyChangesButton.Size = New System.Drawing.Size(262, 28)
        Me.ApplyChangesButton.Text = "Apply Changes"
        '
        'StartBackupAfterTrigger
        '
        Me.StartBackupAfterTrigger.Location = New System.Drawing.Point(710, 470)
        Me.StartBackupAfterTrigger.Name = "StartBackupAfterTrigger"
        Me.StartBackupAfterTrigger.Size = New System.Drawing.Size(130, 28)
        Me.StartBackupAfterTrigger.Text = "Auto Start Disabled"
        '
        'StartWithWindows
        '
        Me.StartWithWindows.Location = New System.Drawing.Point(842, 470)
        Me.StartWithWindows.Name = "StartWithWindows"
        Me.StartWithWindows.Size = New System.Drawing.Size(130, 28)
        Me.StartWithWindows.Text = "Start with windows (Disabled)"
        '
        'USBBackupLocations columns
        '
        Dim SlotColumn As New System.Windows.Forms.DataGridViewTextBoxColumn
        SlotColumn.Name = "Slot"
        SlotColumn.HeaderText = "#"
        SlotColumn.Width = 40
        Me.USBBackupLocations.Columns.Add(SlotColumn)
        Dim EnabledColumn As New System.Windows.Forms.DataGridViewCheckBoxColumn
        EnabledColumn.Name = "Enabled"
        EnabledColumn.HeaderText = "Enabled"
        EnabledColumn.Width = 60
        Me.USBBackupLocations.Columns.Add(EnabledColumn)
        Dim BackupLocationColumn As New System.Windows.Forms.DataGridViewTextBoxColumn
        BackupLocationColumn.Name = "BackupLocation"
        BackupLocationColumn.HeaderText = "Backup location"
        BackupLocationColumn.Width = 330
        Me.USBBackupLocations.Columns.Add(BackupLocationColumn)
        Dim BrowseColumn As New System.Windows.Forms.DataGridViewButtonColumn
        BrowseColumn.Name = "Browse"
        BrowseColumn.HeaderText = "Browse"
        BrowseColumn.Width = 60
        Me.USBBackupLocations.Columns.Add(BrowseColumn)
        Dim BackupLocationExistsColumn As New System.Windows.Forms.DataGridViewTextBoxColumn
        BackupLocationExistsColumn.Name = "BackupLocationExists"
        BackupLocationExistsColumn.HeaderText = "Exists"
        BackupLocationExistsColumn.Width = 70
        Me.USBBackupLocations.Columns.Add(BackupLocationExistsColumn)
        Dim BackupSizeColumn As New System.Windows.Forms.DataGridViewTextBoxColumn
        BackupSizeColumn.Name = "BackupSize"
        BackupSizeColumn.HeaderText = "New size (MB)"
        BackupSizeColumn.Width = 80
        Me.USBBackupLocations.Columns.Add(BackupSizeColumn)
        Dim Total_Size_for_DirecotryColumn As New System.Windows.Forms.DataGridViewTextBoxColumn
        Total_Size_for_DirecotryColumn.Name = "Total_Size_for_Direcotry"
        Total_Size_for_DirecotryColumn.HeaderText = "Total size (MB)"
        Total_Size_for_DirecotryColumn.Width = 80
        Me.USBBackupLocations.Columns.Add(Total_Size_for_DirecotryColumn)
        Dim ProgressColumn As New System.Windows.Forms.DataGridViewTextBoxColumn
        ProgressColumn.Name = "Progress"
        ProgressColumn.HeaderText = "Days"
        ProgressColumn.Width = 60
        Me.USBBackupLocations.Columns.Add(ProgressColumn)
        Dim BackupPercentColumn As New System.Windows.Forms.DataGridViewCheckBoxColumn
        BackupPercentColumn.Name = "BackupPercent"
        BackupPercentColumn.HeaderText = "Found"
        BackupPercentColumn.Width = 60
        Me.USBBackupLocations.Columns.Add(BackupPercentColumn)
        Dim RemoveColumn As New System.Windows.Forms.DataGridViewButtonColumn
        RemoveColumn.Name = "Remove"
        RemoveColumn.HeaderText = "Remove"
        RemoveColumn.Width = 60
        Me.USBBackupLocations.Columns.Add(RemoveColumn)
        Dim LetraUnidadColumn As New System.Windows.Forms.DataGridViewTextBoxColumn
        LetraUnidadColumn.Name = "LetraUnidad"
        LetraUnidadColumn.HeaderText = "Drive"
        LetraUnidadColumn.Width = 57
        Me.USBBackupLocations.Columns.Add(LetraUnidadColumn)
        Me.USBBackupLocations.AllowUserToAddRows = False
        Me.USBBackupLocations.RowHeadersVisible = False
        Me.USBBackupLocations.RowTemplate.Height = 20
        Me.dgvBackupFolders.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn With {.Name = "colSelect"})
        Me.dgvBackupFolders.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "colFolder"})
        Me.dgvBackupFolders.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "colTotalSize"})
        Me.dgvBackupFolders.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "colNewSize"})
        Me.dgvBackupFolders.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "colDays"})
        Me.dgvBackupFolders.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn With {.Name = "colCalculate"})
        Me.dgvBackupFolders.AllowUserToAddRows = False
        Me.QuitTimer.Interval = 5000
        Me.EvaluationTimer.Interval = 5000
        Me.tmrStatusRevert.Interval = 5000
        Me.tmrRefresh.Interval = 60000
        Me.tmrShowNews.Interval = 1000
        Me.tmrShowNews.Enabled = True
        Me.TrayIcon.Text = "AutoUSBBackup"
        Me.MetroBalloonTip1.Text = "AutoUSBBackup"
        '
        'AutoUSBBackup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 730)
        Me.Controls.Add(Me.rTips)
        Me.Controls.Add(Me.USBBackupLocations)
        Me.Controls.Add(Me.dgvBackupFolders)
        Me.Controls.Add(Me.metroItemsList)
        Me.Controls.Add(Me.SelectTool)
        Me.Controls.Add(Me.cmsCoreController)
        Me.Controls.Add(Me.txtListUSBStatus)
        Me.Controls.Add(Me.LocationList)
        Me.Controls.Add(Me.lvwLog)
        Me.Controls.Add(Me.driveListView)
        Me.Controls.Add(Me.rtxStatus)
        Me.Controls.Add(Me.rtxFileStatus)
        Me.Controls.Add(Me.rtxFolderName)
        Me.Controls.Add(Me.rtbStatus)
        Me.Controls.Add(Me.rtxHELP)
        Me.Controls.Add(Me.StatusTextBox)
        Me.Controls.Add(Me.lblReport)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.USBSystem_Info)
        Me.Controls.Add(Me.metroPanelEntry)
        Me.Controls.Add(Me.pnlReport)
        Me.Controls.Add(Me.pnlCtrlNavList)
        Me.Controls.Add(Me.pnlTotal)
        Me.Controls.Add(Me.FreeSpacePanel)
        Me.Controls.Add(Me.pnlStatusCover)
        Me.Controls.Add(Me.metroJoyHubFooter)
        Me.Controls.Add(Me.metroWarningPanel)
        Me.Controls.Add(Me.metroPicturesPanel)
        Me.Controls.Add(Me.LogOverlay1)
        Me.Controls.Add(Me.LogOverlay2)
        Me.Controls.Add(Me.LogOverlay3)
        Me.Controls.Add(Me.cmsAutoHide)
        Me.Controls.Add(Me.grpControl)
        Me.Controls.Add(Me.cbStartWindows)
        Me.Controls.Add(Me.btnItemAdd)
        Me.Controls.Add(Me.btnItemRemove)
        Me.Controls.Add(Me.btnMinimize)
        Me.Controls.Add(Me.btnUninstall)
        Me.Controls.Add(Me.ApplyChangesButton)
        Me.Controls.Add(Me.StartBackupAfterTrigger)
        Me.Controls.Add(Me.StartWithWindows)
        Me.Controls.Add(Me.pnlRight)
        Me.Controls.Add(Me.mnuMain)
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "AutoUSBBackup"
        Me.Text = "AutoUSBBackup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents rTips As System.Windows.Forms.DataGridView
    Friend WithEvents USBBackupLocations As System.Windows.Forms.DataGridView
    Friend WithEvents dgvBackupFolders As System.Windows.Forms.DataGridView
    Friend WithEvents metroItemsList As System.Windows.Forms.ListBox
    Friend WithEvents SelectTool As System.Windows.Forms.ListBox
    Friend WithEvents cmsCoreController As System.Windows.Forms.ListBox
    Friend WithEvents txtListUSBStatus As System.Windows.Forms.ListBox
    Friend WithEvents LocationList As System.Windows.Forms.ListBox
    Friend WithEvents lvwLog As System.Windows.Forms.ListView
    Friend WithEvents driveListView As System.Windows.Forms.ListView
    Friend WithEvents rtxStatus As System.Windows.Forms.RichTextBox
    Friend WithEvents rtxFileStatus As System.Windows.Forms.RichTextBox
    Friend WithEvents rtxFolderName As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbStatus As System.Windows.Forms.RichTextBox
    Friend WithEvents rtxHELP As System.Windows.Forms.RichTextBox
    Friend WithEvents StatusTextBox As System.Windows.Forms.TextBox
    Friend WithEvents lblReport As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents USBSystem_Info As System.Windows.Forms.Label
    Friend WithEvents metroPanelEntry As System.Windows.Forms.Label
    Friend WithEvents pnlReport As System.Windows.Forms.Panel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents pnlCtrlNavList As System.Windows.Forms.Panel
    Friend WithEvents pnlTotal As System.Windows.Forms.Panel
    Friend WithEvents FreeSpacePanel As System.Windows.Forms.Panel
    Friend WithEvents pnlStatusCover As System.Windows.Forms.Panel
    Friend WithEvents metroJoyHubFooter As System.Windows.Forms.Panel
    Friend WithEvents metroWarningPanel As System.Windows.Forms.Panel
    Friend WithEvents metroPicturesPanel As System.Windows.Forms.Panel
    Friend WithEvents LogOverlay1 As System.Windows.Forms.Panel
    Friend WithEvents LogOverlay2 As System.Windows.Forms.Panel
    Friend WithEvents LogOverlay3 As System.Windows.Forms.Panel
    Friend WithEvents cmsAutoHide As System.Windows.Forms.Panel
    Friend WithEvents grpControl As System.Windows.Forms.GroupBox
    Friend WithEvents cbStartWindows As System.Windows.Forms.CheckBox
    Friend WithEvents btnItemAdd As System.Windows.Forms.Button
    Friend WithEvents btnItemRemove As System.Windows.Forms.Button
    Friend WithEvents btnMinimize As System.Windows.Forms.Button
    Friend WithEvents btnUninstall As System.Windows.Forms.Button
    Friend WithEvents ApplyChangesButton As System.Windows.Forms.Button
    Friend WithEvents StartBackupAfterTrigger As System.Windows.Forms.Button
    Friend WithEvents StartWithWindows As System.Windows.Forms.Button
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDetectDrives As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCalculateSizes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRegistryDefaults As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClearRegistry As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWindowsStartup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SystemTrayControl As System.Windows.Forms.NotifyIcon
    Friend WithEvents TrayIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents MetroBalloonTip1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents QuitTimer As System.Windows.Forms.Timer
    Friend WithEvents tmrRefresh As System.Windows.Forms.Timer
    Friend WithEvents tmrStatusRevert As System.Windows.Forms.Timer
    Friend WithEvents WatchDogTimer As System.Windows.Forms.Timer
    Friend WithEvents EvaluationTimer As System.Windows.Forms.Timer
    Friend WithEvents TimerDriveNotInserted As System.Windows.Forms.Timer
    Friend WithEvents TimerForWarningBegin As System.Windows.Forms.Timer
    Friend WithEvents TimerDisplayWarningText As System.Windows.Forms.Timer
    Friend WithEvents tmrShowNews As System.Windows.Forms.Timer
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents dgvAutoBackup As System.Windows.Forms.DataGridView
    Friend WithEvents dgvFileDirectory As System.Windows.Forms.DataGridView
    Friend WithEvents metroDataGridView1 As System.Windows.Forms.DataGridView
    Private WithEvents watch As System.Management.ManagementEventWatcher
End Class
End Namespace
