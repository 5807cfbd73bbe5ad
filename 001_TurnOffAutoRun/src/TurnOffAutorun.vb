' Writes the NoDriveTypeAutoRun DWORD under the Explorer policies key, first for the current user
' and then for the local machine, and reports the outcome in TextBox1. The two "off" handlers
' create the key when it is missing and write the value in both branches, while the "on" handler
' only overwrites a value that already exists. Each hive has its own Try block, so an error in the
' first is shown in a message box and the second is still attempted. The remaining handlers set
' the window title, quit the application and open a web page.
Imports Microsoft.Win32

Public Class TurnOffAutorun

    ''' <summary>
    ''' Writes 255 to both hives, and the status text is set even when a Catch has reported an
    ''' error.
    ''' </summary>
    Private Sub Button_TurnOffAutorun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_TurnOffAutorun.Click
        Dim SubKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer"
        Dim RegPath As String = "HKEY_CURRENT_USER\" & SubKey
        Try

            ' OpenSubKey opens the key read-only and returns Nothing when it is absent, so here it
            ' serves only as an existence test before CreateSubKey.
            If Registry.CurrentUser.OpenSubKey(SubKey) Is Nothing Then
                My.Computer.Registry.CurrentUser.CreateSubKey(SubKey)
                My.Computer.Registry.SetValue(RegPath, "NoDriveTypeAutoRun", 255, RegistryValueKind.DWord)
            Else
                My.Computer.Registry.SetValue(RegPath, "NoDriveTypeAutoRun", 255, RegistryValueKind.DWord)
            End If
        Catch ex As Exception
            MessageBox.Show("Произошла ошибка: " & ex.ToString())
        End Try
        Dim SubKey_local_machine As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer"
        Dim RegPath_local_machine As String = "HKEY_LOCAL_MACHINE\" & SubKey_local_machine
        Try

            ' Writing under HKEY_LOCAL_MACHINE needs sufficient rights, and without them the
            ' exception lands in the Catch below and is shown to the user.
            If Registry.LocalMachine.OpenSubKey(SubKey_local_machine) Is Nothing Then
                My.Computer.Registry.LocalMachine.CreateSubKey(SubKey_local_machine)
                My.Computer.Registry.SetValue(RegPath_local_machine, "NoDriveTypeAutoRun", 255, RegistryValueKind.DWord)
            Else
                My.Computer.Registry.SetValue(RegPath_local_machine, "NoDriveTypeAutoRun", 255, RegistryValueKind.DWord)
            End If
        Catch ex As Exception
            MessageBox.Show("Произошла ошибка: " & ex.ToString())
        End Try
        TextBox1.Text = "Автозапуск выключен"

    End Sub

    ''' <summary>
    ''' Follows the same flow as the full turn-off handler but writes 223, which differs from 255
    ''' only in the bit with value 32.
    ''' </summary>
    Private Sub Button_TurnOffAutorunExceptCD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_TurnOffAutorunExceptCD.Click
        Dim SubKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer"
        Dim RegPath As String = "HKEY_CURRENT_USER\" & SubKey
        Try

            If Registry.CurrentUser.OpenSubKey(SubKey) Is Nothing Then
                My.Computer.Registry.CurrentUser.CreateSubKey(SubKey)
                My.Computer.Registry.SetValue(RegPath, "NoDriveTypeAutoRun", 223, RegistryValueKind.DWord)
            Else
                My.Computer.Registry.SetValue(RegPath, "NoDriveTypeAutoRun", 223, RegistryValueKind.DWord)
            End If
        Catch ex As Exception
            MessageBox.Show("Произошла ошибка: " & ex.ToString())
        End Try
        Dim SubKey_local_machine As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer"
        Dim RegPath_local_machine As String = "HKEY_LOCAL_MACHINE\" & SubKey_local_machine
        Try

            If Registry.LocalMachine.OpenSubKey(SubKey_local_machine) Is Nothing Then
                My.Computer.Registry.LocalMachine.CreateSubKey(SubKey_local_machine)
                My.Computer.Registry.SetValue(RegPath_local_machine, "NoDriveTypeAutoRun", 223, RegistryValueKind.DWord)
            Else
                My.Computer.Registry.SetValue(RegPath_local_machine, "NoDriveTypeAutoRun", 223, RegistryValueKind.DWord)
            End If
        Catch ex As Exception
            MessageBox.Show("Произошла ошибка: " & ex.ToString())
        End Try
        TextBox1.Text = "Автозапуск отключен (кроме CD привода)"

    End Sub

    ''' <summary>
    ''' A Return inside the Try leaves the whole Sub, so a missing key or value in the current-user
    ''' hive skips the local-machine hive and the status update entirely.
    ''' </summary>
    Private Sub Button_TurnOnAutorun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_TurnOnAutorun.Click
        Dim SubKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer"
        Dim RegPath As String = "HKEY_CURRENT_USER\" & SubKey
        Try

            If Registry.CurrentUser.OpenSubKey(SubKey) Is Nothing Then
                Return
            End If
            ' GetValue yields the supplied default Nothing when the value is absent, so 145 is
            ' only written over an existing setting and this handler never creates one.
            If My.Computer.Registry.GetValue(RegPath, "NoDriveTypeAutoRun", Nothing) Is Nothing Then Return
            My.Computer.Registry.SetValue(RegPath, "NoDriveTypeAutoRun", 145, RegistryValueKind.DWord)
        Catch ex As Exception
            MessageBox.Show("Произошла ошибка: " & ex.ToString())
        End Try
        Dim SubKey_local_machine As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer"
        Dim RegPath_local_machine As String = "HKEY_LOCAL_MACHINE\" & SubKey_local_machine
        Try

            If Registry.LocalMachine.OpenSubKey(SubKey_local_machine) Is Nothing Then
                Return
            End If
            ' The same rule applies to the local machine, and when it returns here the status text
            ' keeps its previous content.
            If My.Computer.Registry.GetValue(RegPath_local_machine, "NoDriveTypeAutoRun", Nothing) Is Nothing Then Return
            My.Computer.Registry.SetValue(RegPath_local_machine, "NoDriveTypeAutoRun", 145, RegistryValueKind.DWord)
        Catch ex As Exception
            MessageBox.Show("Произошла ошибка: " & ex.ToString())
        End Try
        TextBox1.Text = "Автозапуск включен"

    End Sub

    Private Sub TurnOffAutorun_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Replaces the form caption with a fixed string when the form loads.
        Me.Text = "Петров Иван 9-А(М)"

    End Sub

    Private Sub Button_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Exit.Click
        Application.Exit()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Hands the address to the shell, which normally opens it in the default browser.
        Process.Start("http://reg.ru/")
    End Sub
End Class
