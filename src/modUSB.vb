''' <summary>
''' The USB missile launcher, a HID device. Its device node (strLauncherDevice, hidraw on Linux)
''' takes each output report as a plain write: a zero report-ID byte, then eight data bytes.
''' </summary>
Public Module modUSB

    Public MyDeviceManagement As New DeviceManagement
    Public deviceNotificationHandle As IO.FileSystemWatcher

    Private fsLauncher As IO.FileStream

    ''' <summary>Opens the launcher if it is plugged in and watches for it to come or go.</summary>
    Public Sub USB_Startup()
        subOpenLauncher()
        MyDeviceManagement.StopReceivingDeviceNotifications(deviceNotificationHandle)
        deviceNotificationHandle = MyDeviceManagement.RegisterForDeviceNotifications(strLauncherDevice, frmGotAMissile)
    End Sub

    Private Sub subOpenLauncher()
        CloseCommunications()
        ' The node is only ever opened, never created: a missing node is an unplugged launcher.
        If IO.File.Exists(strLauncherDevice) Then fsLauncher = New IO.FileStream(strLauncherDevice, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.Read)
        frmGotAMissile.ToolStripStatusLabel1.Text = If(fsLauncher Is Nothing, "No Launcher", "Launcher")
    End Sub

    ''' <summary>
    ''' Sends one report. The command byte: 1 down, 2 up, 4 left, 8 right, 16 fire, 0 stop.
    ''' </summary>
    Public Sub ReadAndWriteToDevice(ByVal byte1 As Byte, ByVal byte2 As Byte)
        Dim byteReport(8) As Byte

        byteReport(1) = byte1
        byteReport(2) = byte2
        fsLauncher.Write(byteReport, 0, byteReport.Length)
        fsLauncher.Flush()
    End Sub

    Public Sub CloseCommunications()
        fsLauncher?.Close()
        fsLauncher = Nothing
    End Sub

    ''' <summary>WM_DEVICECHANGE: arrival reopens the launcher, removal closes it.</summary>
    Public Sub OnDeviceChange(ByVal m As Message)
        If m.WParam.ToInt32() = DeviceManagement.DBT_DEVICEARRIVAL Then
            subOpenLauncher()
        ElseIf m.WParam.ToInt32() = DeviceManagement.DBT_DEVICEREMOVECOMPLETE Then
            CloseCommunications()
            frmGotAMissile.ToolStripStatusLabel1.Text = "No Launcher"
        End If
    End Sub

    Public Sub DisplayException(ByVal strName As String, ByVal ex As Exception)
        MsgBox(ex.Message, MsgBoxStyle.Critical, strName)
    End Sub

End Module
