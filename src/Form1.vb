' Unloads and reloads a stream driver on Windows CE through coredll's DeactivateDevice and
' ActivateDevice. UninstallDriver finds the driver's handle in the active-driver registry entries,
' and LoadDriver activates it again from its registry key. The button handler unloads, shows
' status for about eleven seconds, then reloads.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Public Class Form1

    <DllImport("Coredll.Dll", EntryPoint:="DeactivateDevice")> _
    Public Shared Function DeactivateDevice(ByVal hDevice As System.IntPtr) As Boolean
    End Function

    <DllImport("coredll.dll", EntryPoint:="ActivateDevice", SetLastError:=True)> _
    Private Shared Function ActivateDevice(ByVal lpszDevKey As String, ByVal dwClientInfo As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' Returns the handle from ActivateDevice as an Int32, or 0 if the call throws.
    ''' </summary>
    Public Shared Function LoadDriver(ByVal strKeyPath As String) As Integer
        Try
            Return ActivateDevice(strKeyPath, 0).ToInt32
        Catch ex As Exception
        End Try
        Return 0
    End Function 'LoadDriver

    ''' <summary>
    ''' Scans Drivers\Active subkeys from last to first; the first whose Key value contains
    ''' strKeyPath has its Hnd passed to DeactivateDevice, ending the loop. Returns 1 whenever
    ''' nothing throws.
    ''' </summary>
    Public Shared Function UninstallDriver(ByVal strKeyPath As String) As Integer

        Dim registry_HKLM As RegistryKey
        Dim registry_Drivers As RegistryKey
        Dim registry_temp As RegistryKey
        Dim strSubKeyList() As String
        Dim strkeys As String
        Dim hndValue As Int32
        Dim ip As New IntPtr


        registry_HKLM = Registry.LocalMachine
        registry_Drivers = registry_HKLM.OpenSubKey("Drivers\Active", True)
        strSubKeyList = registry_Drivers.GetSubKeyNames()
        registry_Drivers.Close()
        Dim i As Integer = strSubKeyList.Length
        ' ip stays IntPtr.Zero until a match, so the check below fires only after a matching Hnd
        ' is read.
        ip = Nothing
        While i > 0
            registry_temp = registry_HKLM.OpenSubKey("Drivers\Active\" + strSubKeyList(i - 1))
            strkeys = CType(registry_temp.GetValue("Key"), String)
            If Not strkeys Is Nothing Then
                If strkeys.IndexOf(strKeyPath) <> -1 Then
                    hndValue = Fix(registry_temp.GetValue("Hnd"))
                    ip = New System.IntPtr(hndValue)
                End If
            End If
            registry_temp.Close()

            If ip <> Nothing Then
                DeactivateDevice(ip)
                Exit While
            End If
            i = i - 1
        End While
        Return 1
    End Function 'UninstallDriver


    Private Sub button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles button2.Click

        UninstallDriver("OHCI")
        label1.Text = "Uninstall the USB driver."
        label1.ForeColor = Color.Red
        ' DoEvents repaints the label before Sleep blocks the UI thread.
        Application.DoEvents()
        Threading.Thread.Sleep(1000)

        label1.Text = "The driver will be reinstall after 10 seconds."
        label1.ForeColor = Color.Black
        Application.DoEvents()
        Threading.Thread.Sleep(10000)

        ' "OHCI" above matches this key path by substring.
        LoadDriver("\Drivers\BuiltOut\OHCI\")
        label1.Text = "Reinstall the USB driver."
        label1.ForeColor = Color.Blue
        Application.DoEvents()
    End Sub

End Class
