''' <summary>
''' Tells the main window when the launcher's device node appears or goes, as the WM_DEVICECHANGE
''' message that WndProc1 takes, on the window's own thread.
''' </summary>
Public Class DeviceManagement

    Public Const WM_DEVICECHANGE As Integer = &H219
    Public Const DBT_DEVICEARRIVAL As Integer = &H8000
    Public Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004

    Public Function RegisterForDeviceNotifications(ByVal strDevicePath As String, ByVal frmReceiver As frmGotAMissile) As IO.FileSystemWatcher
        ' The node's folder is watched for a file of exactly the node's name; GetFullPath resolves
        ' a relative node against the current folder, and the watcher cannot be made if that
        ' folder does not exist.
        Dim watcher As New IO.FileSystemWatcher(IO.Path.GetDirectoryName(IO.Path.GetFullPath(strDevicePath)), IO.Path.GetFileName(strDevicePath))

        ' Creating the file counts as arrival and deleting it as removal; the caller owns the
        ' returned watcher and ends it through StopReceivingDeviceNotifications.
        AddHandler watcher.Created, Sub() subNotify(frmReceiver, DBT_DEVICEARRIVAL)
        AddHandler watcher.Deleted, Sub() subNotify(frmReceiver, DBT_DEVICEREMOVECOMPLETE)
        watcher.EnableRaisingEvents = True
        Return watcher
    End Function

    Public Sub StopReceivingDeviceNotifications(ByVal deviceNotificationHandle As IO.FileSystemWatcher)
        deviceNotificationHandle?.Dispose()
    End Sub

    Private Sub subNotify(ByVal frmReceiver As frmGotAMissile, ByVal intEvent As Integer)
        ' Watcher events come on a pool thread, so BeginInvoke queues the call onto the form's
        ' thread without waiting.
        frmReceiver.BeginInvoke(Sub()
                                    Dim m As Message = Message.Create(frmReceiver.Handle, WM_DEVICECHANGE, New IntPtr(intEvent), IntPtr.Zero)
                                    frmReceiver.WndProc1(m)
                                End Sub)
    End Sub

End Class
