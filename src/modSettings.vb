''' <summary>
''' Copies the program's global launcher settings to and from an XML file through the nested
''' LauncherSettings class. SaveSettings fills a LauncherSettings from the globals and has it
''' serialize itself. LoadSettings deserializes one and writes its values back to the globals and to
''' the main form's menu check marks. Both routines use On Error Resume Next, so a failing step is
''' skipped and the remaining steps still run. Each global maps to the same property in both
''' routines, so a saved value comes back into the global it came from.
''' </summary>
Public Module modSettings
    Public Sub SaveSettings(ByVal strFileName As String)
        On Error Resume Next

        Dim ourInstance As New LauncherSettings()

        ourInstance.xml_sngTrackingSpeedFactor = sngTrackingSpeedFactor
        ourInstance.xml_intVideoSource = intVideoSource
        ourInstance.xml_boolAutoFire = boolAutoFire
        ourInstance.xml_boolMute = boolMute
        ' The address is kept as text because the XML holds it as a string; LoadSettings turns it
        ' back into an address with IPAddress.Parse.
        ourInstance.xml_Slave_IPAddress = Convert.ToString(Slave_IPAddress)
        ourInstance.xml_strPassword = strPassword
        ourInstance.xml_boolMaster = boolMaster
        ourInstance.xml_intHorizontalResolution = intHorizontalResolution
        ourInstance.xml_intVerticalResolution = intVerticalResolution
        ourInstance.xml_intCameraFOV = intCameraFOV
        ourInstance.xml_strLauncherDevice = strLauncherDevice
        ourInstance.SaveSettingsXml(strFileName)


    End Sub

    Public Sub LoadSettings(ByVal strFileName As String)
        On Error Resume Next
        Dim i As LauncherSettings
        ' If the load gives Nothing, each read of i below raises an error that is skipped, so
        ' every global keeps its previous value.
        i = LauncherSettings.LoadSettingsXml(strFileName)
        sngTrackingSpeedFactor = i.xml_sngTrackingSpeedFactor
        intVideoSource = i.xml_intVideoSource
        boolAutoFire = i.xml_boolAutoFire
        boolMute = i.xml_boolMute
        ' Text that does not parse as an IP address raises an error here, which is skipped,
        ' leaving Slave_IPAddress unchanged.
        Slave_IPAddress = Net.IPAddress.Parse(i.xml_Slave_IPAddress)
        strPassword = i.xml_strPassword
        boolMaster = i.xml_boolMaster
        ' The menu check marks are set from the loaded flags so the form shows the same state as
        ' the globals.
        frmGotAMissile.mnuMaster.Checked = boolMaster
        frmGotAMissile.mnuAutoFireEnable.Checked = boolAutoFire
        frmGotAMissile.mnuMute.Checked = boolMute
        intHorizontalResolution = i.xml_intHorizontalResolution
        intVerticalResolution = i.xml_intVerticalResolution
        intCameraFOV = i.xml_intCameraFOV
        strLauncherDevice = i.xml_strLauncherDevice
    End Sub
    ''' <summary>
    ''' Mirrors the settings globals as public read-write properties, the shape XmlSerializer needs
    ''' to write and read them.
    ''' </summary>
    Public Class LauncherSettings

        Public Property xml_sngTrackingSpeedFactor() As Single
        Public Property xml_intVideoSource() As Integer
        Public Property xml_boolAutoFire() As Boolean
        Public Property xml_boolMute() As Boolean
        Public Property xml_Slave_IPAddress() As String
        Public Property xml_strPassword() As String
        Public Property xml_boolMaster() As Boolean
        Public Property xml_intHorizontalResolution() As Integer
        Public Property xml_intVerticalResolution() As Integer
        Public Property xml_intCameraFOV() As Integer
        Public Property xml_strLauncherDevice() As String

        ''' <summary>
        ''' XmlSerializer creates the instance through this parameterless constructor when it
        ''' deserializes.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets every property except xml_strLauncherDevice, which stays Nothing when this
        ''' constructor is used.
        ''' </summary>
        Public Sub New(ByVal _xml_sngTrackingSpeedFactor As Single,
                       ByVal _xml_intVideoSource As Integer,
                       ByVal _xml_boolAutoFire As Boolean,
                       ByVal _xml_boolMute As Boolean,
                       ByVal _xml_Slave_IPAddress As String,
                       ByVal _xml_strPassword As String,
                       ByVal _xml_boolMaster As Boolean,
                       ByVal _xml_intHorizontalResolution As Integer,
                       ByVal _xml_intVerticalResolution As Integer,
                       ByVal _xml_intCameraFOV As Integer)
            On Error Resume Next

            xml_sngTrackingSpeedFactor = _xml_sngTrackingSpeedFactor
            xml_intVideoSource = _xml_intVideoSource
            xml_boolAutoFire = _xml_boolAutoFire
            xml_boolMute = _xml_boolMute
            xml_Slave_IPAddress = _xml_Slave_IPAddress
            xml_strPassword = _xml_strPassword
            xml_boolMaster = _xml_boolMaster
            xml_intHorizontalResolution = _xml_intHorizontalResolution
            xml_intVerticalResolution = _xml_intVerticalResolution
            xml_intCameraFOV = _xml_intCameraFOV

        End Sub
        Public Sub SaveSettingsXml(ByVal path As String)
            On Error Resume Next
            Dim writer As New Xml.Serialization.XmlSerializer(Me.GetType())
            ' FileMode.Create replaces any existing file, so each save writes the whole settings
            ' set afresh.
            Using file As New IO.FileStream(path, IO.FileMode.Create)
                writer.Serialize(file, Me)
            End Using
        End Sub
        Public Shared Function LoadSettingsXml(ByVal path As String) As LauncherSettings
            On Error Resume Next
            Dim reader As New Xml.Serialization.XmlSerializer(GetType(LauncherSettings))
            ' FileMode.Open needs the file to exist already.
            Using file As New IO.FileStream(path, IO.FileMode.Open)
                Return CType(reader.Deserialize(file), LauncherSettings)
            End Using
        End Function

    End Class

End Module
