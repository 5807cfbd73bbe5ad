''' <summary>Runs each button of the form as a user clicks it and reads what it left in Mono's registry.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class TurnOffAutorunTests
    ''' <summary>
    ''' The Explorer policies key; every test reads the NoDriveTypeAutoRun value from it, in both
    ''' the current-user and the local-machine hive.
    ''' </summary>
    Private Const PolicyKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\Explorer"
    Private Form As TurnOffAutorun

    <SetUp>
    Public Sub OpenForm()
        ' Each test starts with no policy key in either hive, so no value left by an earlier test
        ' can decide its result. Passing False keeps DeleteSubKeyTree from throwing when a key is
        ' already absent.
        For Each Hive In {Registry.CurrentUser, Registry.LocalMachine}
            Hive.DeleteSubKeyTree(PolicyKey, False)
            Hive.DeleteSubKeyTree("Explorer", False)
        Next
        Form = New TurnOffAutorun()
        ' Showing the form makes its buttons visible, and WinForms' PerformClick does nothing on a
        ' button that cannot be selected.
        Form.Show()
    End Sub

    <TearDown>
    Public Sub CloseForm()
        Form.Dispose()
    End Sub

    ''' <summary>
    ''' Gives Nothing both when the key is absent and when only the value is absent, so a test can
    ''' assert IsNull for either case.
    ''' </summary>
    Private Function Value(Hive As RegistryKey) As Object
        Using Key = Hive.OpenSubKey(PolicyKey)
            Return If(Key Is Nothing, Nothing, Key.GetValue("NoDriveTypeAutoRun"))
        End Using
    End Function

    <Test>
    Public Sub TurnOffWrites255InBothHives()
        Form.Button_TurnOffAutorun.PerformClick()
        Assert.AreEqual(255, Value(Registry.CurrentUser))
        Assert.AreEqual(255, Value(Registry.LocalMachine))
        Assert.AreEqual("Автозапуск выключен", Form.TextBox1.Text)
    End Sub

    <Test>
    Public Sub TurnOffExceptCDWrites223()
        Form.Button_TurnOffAutorunExceptCD.PerformClick()
        Assert.AreEqual(223, Value(Registry.CurrentUser))
        Assert.AreEqual(223, Value(Registry.LocalMachine))
        Assert.AreEqual("Автозапуск отключен (кроме CD привода)", Form.TextBox1.Text)
    End Sub

    <Test>
    Public Sub TurnOnAfterTurnOffWrites145()
        ' Turning off first writes 255, so the following turn-on has to change an existing value
        ' to 145.
        Form.Button_TurnOffAutorun.PerformClick()
        Form.Button_TurnOnAutorun.PerformClick()
        Assert.AreEqual(145, Value(Registry.CurrentUser))
        Assert.AreEqual(145, Value(Registry.LocalMachine))
        Assert.AreEqual("Автозапуск включен", Form.TextBox1.Text)
    End Sub

    <Test>
    Public Sub TurnOnResetsAValueSetByAnotherTool()
        ' The 255 is written straight to the registry, not through the form, so turning on must
        ' reset whatever value it finds rather than undo only its own change.
        For Each Hive In {Registry.CurrentUser, Registry.LocalMachine}
            Using Key = Hive.CreateSubKey(PolicyKey)
                Key.SetValue("NoDriveTypeAutoRun", 255, RegistryValueKind.DWord)
            End Using
        Next
        Form.Button_TurnOnAutorun.PerformClick()
        Assert.AreEqual(145, Value(Registry.CurrentUser))
        Assert.AreEqual(145, Value(Registry.LocalMachine))
    End Sub

    <Test>
    Public Sub TurnOnLeavesAnAbsentValueAbsent()
        ' Only the current-user key is created, without the value; turning on must then create no
        ' value in either hive and report a status line.
        Registry.CurrentUser.CreateSubKey(PolicyKey).Close()
        Form.Button_TurnOnAutorun.PerformClick()
        Assert.IsNull(Value(Registry.CurrentUser))
        Assert.IsNull(Value(Registry.LocalMachine))
        StringAssert.StartsWith("Статус:", Form.TextBox1.Text)
    End Sub

    <Test>
    Public Sub ExitClosesTheOpenForms()
        Form.Button_Exit.PerformClick()
        ' Exit closes every open form, leaving Application.OpenForms with a count of 0.
        Assert.AreEqual(0, Application.OpenForms.Count)
    End Sub
End Class
