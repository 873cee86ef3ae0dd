' Runs on the device stand-in (stubs/device): each test reads the lines that stubs/coredll.c
' writes to COREDLL_LOG. The tests share that and the registry, so they stay in one class,
' which xunit runs one test at a time.
Public Class Form1Tests

    ''' <summary>
    ''' Each test gets a new instance and so a new, empty temp file, so the log holds only the
    ''' device calls made during that test.
    ''' </summary>
    Private ReadOnly coredllLog As String = Path.GetTempFileName()

    Public Sub New()
        ' This is set before any form or driver call so that every call this test makes is written
        ' to its own file.
        Environment.SetEnvironmentVariable("COREDLL_LOG", coredllLog)
    End Sub

    Private Function DeviceCalls() As String()
        ' Returns one line per logged call in call order, or an empty array when nothing was
        ' called.
        Return File.ReadAllLines(coredllLog)
    End Function

    <Fact>
    Public Sub ShownFormHoldsItsButtonAndStatusLabel()
        Using form As New Form1()
            form.Show()
            Assert.Equal("USB_driver_uninstall_VB", form.Text)
            Assert.Equal("uninstall all usb driver", form.Controls("button2").Text)
            Assert.IsType(Of Label)(form.Controls("label1"))
        End Using
    End Sub

    <Fact>
    Public Sub ButtonDeactivatesTheOhciDriverThenReloadsIt()
        ' The handle is read before the click because the first logged call must name this exact
        ' value.
        Dim ohciHnd = Registry.LocalMachine.OpenSubKey("Drivers\Active\02").GetValue("Hnd")
        Using form As New Form1()
            form.Show()
            CType(form.Controls("button2"), Button).PerformClick()
            Dim calls = DeviceCalls()
            ' The order matters: the driver is deactivated first, then reloaded from its registry
            ' path.
            Assert.Equal(2, calls.Length)
            Assert.Equal("DeactivateDevice(" & ohciHnd & ") = 1", calls(0))
            ' Only the prefix is checked, since the returned handle is not fixed.
            Assert.StartsWith("ActivateDevice(\Drivers\BuiltOut\OHCI\, 0) = ", calls(1))
            Assert.Equal("Reinstall the USB driver.", form.Controls("label1").Text)
            Assert.Equal(Color.Blue, form.Controls("label1").ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub UninstallDriverDeactivatesOnlyTheLastMatchingEntry()
        Dim added = {"test1", "test2", "test3"}
        Try
            ' test1 has a Hnd value but no Key, so the search must pass over it without failing.
            Registry.LocalMachine.CreateSubKey("Drivers\Active\test1").SetValue("Hnd", 7001, RegistryValueKind.DWord)
            For i = 2 To 3
                Dim entry = Registry.LocalMachine.CreateSubKey("Drivers\Active\test" & i)
                entry.SetValue("Key", "Drivers\Test\USBTEST" & i)
                entry.SetValue("Hnd", 7000 + i, RegistryValueKind.DWord)
            Next

            ' None contains the path: every entry is read, the one without Key passed over.
            Assert.Equal(1, Form1.UninstallDriver("NOSUCHDRIVER"))
            Assert.Empty(DeviceCalls())

            Dim names = Registry.LocalMachine.OpenSubKey("Drivers\Active").GetSubKeyNames()
            ' GetSubKeyNames decides which entry counts as last, so the expected match is computed
            ' here rather than assumed to be test3.
            Dim lastMatch = names.Last(Function(name) name = "test2" OrElse name = "test3")
            Dim lastHnd = Registry.LocalMachine.OpenSubKey("Drivers\Active\" & lastMatch).GetValue("Hnd")
            Form1.UninstallDriver("USBTEST")
            ' Both test2 and test3 contain USBTEST, yet only one deactivation is expected.
            Assert.Equal({"DeactivateDevice(" & lastHnd & ") = 1"}, DeviceCalls())
        Finally
            ' Runs even when an assertion fails, so the shared registry is left as the other tests
            ' expect.
            For Each name In added
                Registry.LocalMachine.DeleteSubKeyTree("Drivers\Active\" & name)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub LoadDriverReturnsTheHandleThatActivateDeviceHandsBack()
        Dim handle = Form1.LoadDriver("\Drivers\BuiltOut\OHCI\")
        Assert.NotEqual(0, handle)
        Assert.Equal({"ActivateDevice(\Drivers\BuiltOut\OHCI\, 0) = " & handle}, DeviceCalls())
    End Sub

End Class
