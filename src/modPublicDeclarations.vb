''' <summary>
''' The program's shared state: the faces found in the last frame, the camera and tracking settings,
''' the launch sequence and the mode flags.
''' </summary>
Public Module modPublicDeclarations

    Public Structure typeFaceCoordinate
        Public X As Integer
        Public Y As Integer
    End Structure

    ' centre of each face found in the last frame; (0,0) is an empty slot
    Public tfcFaceCoordinate(9) As typeFaceCoordinate

    Public intHorizontalResolution As Integer = 640
    Public intVerticalResolution As Integer = 480
    Public intVideoSource As Integer = -1              ' -1 until a device has been chosen
    Public sngTrackingSpeedFactor As Single = 1
    Public intCameraFOV As Integer = 30                ' degrees

    Public intLaunchMissileStateMachineCounter As Integer = 0
    Public byteLaunchControl As Byte = 0               ' fire bit ORed into each movement byte

    Public boolAutoFire As Boolean = False
    Public boolMute As Boolean = False
    Public boolMaster As Boolean = False
    Public boolFriend As Boolean = False
    Public boolSearch As Boolean = False
    Public boolShutDown As Boolean = False

    Public Slave_IPAddress As Net.IPAddress            ' the slave GotAMissile, Nothing until set
    Public strPassword As String                       ' GotABot login
    Public strLauncherDevice As String = "/dev/hidraw0" ' the launcher's HID device node

End Module
