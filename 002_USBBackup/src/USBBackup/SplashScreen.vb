' Shows a splash form that opens the main window and hides itself. SplashTimer drives this: the
' Load handler starts it with a ten-second interval, and either its tick or a click on the form
' stops it, shows the default AutoUSBBackup instance and hides the splash.
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Management

Namespace USBBackup
Public Class SplashScreen
    Dim ToolTipBoolean As Boolean
    Dim ToolTipString As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Timer1_Tick()
        ' Acts only when ToolTipBoolean is True; the timer is restarted with a 100000 ms interval
        ' and ToolTipString ends as the text "False".
        If ToolTipBoolean = True Then
            ToolTipString = "Control"
            SplashTimer.Stop()
            SplashTimer.Start()
            SplashTimer.Interval = 100000
            ToolTipString = CStr(False)
            Me.Hide()
        End If
    End Sub

    Private Sub Timer1_Tick_1()
        If ToolTipBoolean = True Then
            ToolTipString = "Control"
            SplashTimer.Stop()
            SplashTimer.Start()
            SplashTimer.Interval = 100000
            ToolTipString = CStr(False)
            Me.Hide()
        End If
    End Sub

    Private Sub SplashTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplashTimer.Tick
        ' Stopped first, as a click does, so the main form is shown only once.
        SplashTimer.Stop()
        AutoUSBBackup.Show()
        Me.Hide()
    End Sub

    Private Sub SplashScreen_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The interval is set before the restart, so the first tick comes ten seconds after
        ' loading.
        SplashTimer.Interval = 10000
        SplashTimer.Stop()
        SplashTimer.Start()
    End Sub

    Private Sub SplashScreen_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Stops the timer first, like the tick handler, so the main form is not shown a second
        ' time.
        SplashTimer.Stop()
        AutoUSBBackup.Show()
        Me.Hide()
    End Sub

End Class
End Namespace
