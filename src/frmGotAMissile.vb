' Runs a face-tracking loop that aims a launcher at the face nearest the frame centre and, after a
' spoken challenge, fires unless boolFriend is set. A timer tick grabs a webcam frame through Emgu
' CV and fills the shared tfcFaceCoordinate slots. It then sorts those slots by distance from the
' centre, turns and tilts toward slot 0, and advances a counter-driven launch state machine. With
' boolMaster set, motion and firing go out as text commands through ftnGotABotSendCommands and
' ftnGotAMissileSlaveSendCommands; otherwise bit codes go straight to the device through
' ReadAndWriteToDevice. Every wait pumps window messages, so menu, key and API handlers can run
' mid-move, which is why each movement step switches the frame timer off until the tick ends.
Option Explicit On

Imports System.Collections.Generic
Imports System.Math
Imports System.Runtime.InteropServices
Imports Emgu.CV
Imports Microsoft.Win32.SafeHandles
Imports Timer = System.Windows.Forms.Timer

Public Class frmGotAMissile
 
    ' to access a web cam
    Dim cap As Capture

    'Detection for faces 
    Dim haar As HaarCascade

    ''' <summary>
    ''' Set True only after subNewCaptureVideo opened a device that reports a nonzero frame width
    ''' and loaded the cascade; while it is False, each tick retries the capture instead of
    ''' detecting.
    ''' </summary>
    Dim boolGoodCapture As Boolean
    ''' <summary>
    ''' True from the tick on which slot 0 is centred until ftnTargetCentered has seen ten
    ''' off-centre calls; the launch state machine treats it as still on target.
    ''' </summary>
    Dim boolRecentlyCentered As Boolean = False
    ''' <summary>
    ''' Set to 1 on a centred frame and counted up on later off-centre frames; while nonzero it
    ''' keeps the tick on the tracking path even when no face is found.
    ''' </summary>
    Public intCenteredCounter As Integer = 0

    Dim API1MainThread As Threading.Thread
    ''' <summary>
    ''' Declared WithEvents, so assigning it in Start_Threads wires evntAPI_evntAPICommandReceived
    ''' before the server thread starts; its events arrive on that thread, not the UI thread.
    ''' </summary>
    Dim WithEvents evntAPI1 As API1ServerClass
    ''' <summary>
    ''' Latched by the first KeyDown and cleared by KeyUp; while it is set, repeated key-downs send
    ''' nothing and the tick skips automatic tracking.
    ''' </summary>
    Dim boolManualControl As Boolean = False

    Private Sub GotAMissile_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A failing step is skipped and the next one runs, so a missing device, settings file or
        ' USB link does not stop the form from loading.
        On Error Resume Next

        Dim intCount As Integer

        ' The timer stays off until the end, so no tick runs before the capture, the API thread
        ' and speech are set up.
        timerNextFrame.Enabled = False

        ' Populate the Video Devices Menu
        Dim AllDevices As DirectShowLib.DsDevice() = DirectShowLib.DsDevice.GetDevicesOfCat(DirectShowLib.FilterCategory.VideoInputDevice)

        intCount = 0
        For Each d As DirectShowLib.DsDevice In AllDevices
            ' The key is the device's position in the DirectShow enumeration, the same index later
            ' passed to Capture in subNewCaptureVideo.
            mnuVidSelectComboBox.Items.Add(New KeyValuePair(Of Integer, String)(intCount, d.Name))
            intCount += 1
        Next d

        ToolStripStatusLabel2.Text = "Searching"
        ToolStripStatusLabel3.Text = ""

        
        'Populate the Video Resolution Selection Combo Box
        mnuVidResolutionComboBox.Items.Add("320 x 240")
        ' The order of these entries is the order that mnuVidResolutionComboBox_TextChanged maps
        ' by SelectedIndex, from 0 for 320 x 240 to 6 for 1600 x 1200.
        mnuVidResolutionComboBox.Items.Add("640 x 480")
        mnuVidResolutionComboBox.Items.Add("800 x 600")
        mnuVidResolutionComboBox.Items.Add("1024 x 768")
        mnuVidResolutionComboBox.Items.Add("1280 x 960")
        mnuVidResolutionComboBox.Items.Add("1280 x 1024")
        mnuVidResolutionComboBox.Items.Add("1600 x 1200")


        ' Settings are read only when the file exists in the working directory, and before the
        ' video source index is range-checked below.
        If Dir$("GotAMissile_Settings.xml") <> "" Then LoadSettings("GotAMissile_Settings.xml")

        ' A default capture exists so subNewCaptureVideo always has an object to dispose.
        cap = New Capture

        ' set up the video source
        If intVideoSource = -1 Or intVideoSource >= intCount Then intVideoSource = 0  ' select video 1 if not previously set

        ' Setting SelectedIndex raises TextChanged, but with the timer still off that handler only
        ' hides the menu, so the capture is opened once, by the call below.
        mnuVidSelectComboBox.SelectedIndex = intVideoSource

        subNewCaptureVideo()

        Start_Threads()

        subStartSpeechRecognition()

        If boolMaster Then
            ' GotABot Master

            ftnGotABotSendCommands("transmit stop", 1000)
            ftnGotABotSendCommands("transmit stop", 1000)

            ftnGotABotSendCommands("transmit play phrase 'Got A Missile Remote is Active'", 3500)
        Else
            ' GotAMissile Master

            ' start up the USB
            USB_Startup()

            subTextToSpeech("Got A Missile is Active")

        End If

        ' From here on ticks run detection; each tick turns the timer off on entry and back on at
        ' its end.
        timerNextFrame.Enabled = True

    End Sub

    ''' <summary>
    ''' Reopens the capture on the device chosen in the menu, asks for any chosen resolution and
    ''' reads back the size actually in use, falling back to a default capture when the device
    ''' reports width 0 or throws.
    ''' </summary>
    Private Sub subNewCaptureVideo()
        Dim boolPrevState As Boolean
        Dim intSelectedCaptureIndex As Integer

        ' The timer state is saved and restored at the end, so a caller that runs with the timer
        ' off keeps it off.
        boolPrevState = timerNextFrame.Enabled
        timerNextFrame.Enabled = False
        boolGoodCapture = False

        Try
            intSelectedCaptureIndex = mnuVidSelectComboBox.SelectedIndex
            cap.Dispose()
            cap = New Capture(intSelectedCaptureIndex)

            ' A size picked in the resolution menu is asked of the device before its size is read.
            If mnuVidResolutionComboBox.SelectedIndex >= 0 Then
                cap.SetCaptureProperty(CvEnum.CAP_PROP.CV_CAP_PROP_FRAME_WIDTH, intHorizontalResolution)
                cap.SetCaptureProperty(CvEnum.CAP_PROP.CV_CAP_PROP_FRAME_HEIGHT, intVerticalResolution)
            End If

            ' A reported width of 0 is taken as no working device and sends control to the
            ' fallback branch.
            If cap.GetCaptureProperty(CvEnum.CAP_PROP.CV_CAP_PROP_FRAME_WIDTH) <> 0.0# Then
                ' The read-back size replaces the requested one, so centring windows and move
                ' scaling use the real frame size; if 1600 x 1200 was asked and the device reports
                ' 640 x 480, 640 x 480 is stored.
                intHorizontalResolution = cap.GetCaptureProperty(CvEnum.CAP_PROP.CV_CAP_PROP_FRAME_WIDTH)
                intVerticalResolution = cap.GetCaptureProperty(CvEnum.CAP_PROP.CV_CAP_PROP_FRAME_HEIGHT)

                If intVideoSource < 0 Then intVideoSource = 0

                intVideoSource = intSelectedCaptureIndex

                ' Items are KeyValuePair values, so ToString shows them as "[index, name]".
                mnuVidSelectComboBox.Text = "Video Device : " + mnuVidSelectComboBox.Items(intVideoSource).ToString()
                mnuVidResolutionComboBox.Text = "Video Resolution : " + intHorizontalResolution.ToString + " x " + intVerticalResolution.ToString
                ToolStripCamera.Text = mnuVidSelectComboBox.Items(intVideoSource).ToString

                ' The cascade is reloaded from the working directory on each good capture, and any
                ' previous one is disposed first.
                haar?.Dispose()
                haar = New HaarCascade("haarcascade_frontalface_alt2.xml")

                boolGoodCapture = True
            Else
                boolGoodCapture = False
                cap.Dispose()
                ' A default Capture replaces the failed one, so later Dispose and QueryFrame calls
                ' still have an object.
                cap = New Capture

                mnuVidSelectComboBox.Text = "Video Device : None"
                mnuVidResolutionComboBox.Text = "Video Resolution : " + intHorizontalResolution.ToString + " x " + intVerticalResolution.ToString
                ToolStripCamera.Text = "None"

                ToolStripStatusLabel3.Text = intLaunchMissileStateMachineCounter.ToString
                ToolStripStatusLabel2.Text = "Select Video Source"
            End If

        Catch ex As Exception
            boolGoodCapture = False
            cap.Dispose()
            cap = New Capture

            mnuVidSelectComboBox.Text = "Video Device : None"
            mnuVidResolutionComboBox.Text = "Video Resolution : " + intHorizontalResolution.ToString + " x " + intVerticalResolution.ToString
            ToolStripCamera.Text = "None"

            ToolStripStatusLabel3.Text = intLaunchMissileStateMachineCounter.ToString
            ToolStripStatusLabel2.Text = "Select Video Source"

        End Try

        ' Messages are pumped for 100 ms before the timer state is restored.
        subWait(100)

        timerNextFrame.Enabled = boolPrevState
    End Sub

    ' Make the screen size elastic
    Private Sub Zoom(sender As Object, e As EventArgs) Handles Me.Resize
        On Error Resume Next

        ' The picture box follows the form, keeping a fixed margin of 90 pixels across and 100
        ' down.
        pictureBox1.Width = Me.Width - 90
        pictureBox1.Height = Me.Height - 100

    End Sub

    Private Sub timerNextFrame_Tick(sender As Object, e As EventArgs) Handles timerNextFrame.Tick
        On Error Resume Next

        Dim intActiveCounter As Integer
        Dim intFaceCount As Integer

        ' The timer stays off for the whole tick, because the moves and waits below pump messages
        ' and a second tick must not start inside them.
        timerNextFrame.Enabled = False

        If boolGoodCapture Then

            ' init face detection coorindates
            For intActiveCounter = 0 To UBound(tfcFaceCoordinate)
                tfcFaceCoordinate(intActiveCounter).X = 0
                tfcFaceCoordinate(intActiveCounter).Y = 0
            Next intActiveCounter

            intFaceCount = 0
            subDetectFace(intFaceCount)

            ToolStripStatusLabel3.Text = intLaunchMissileStateMachineCounter.ToString

            ' Shows Searching only when there is no face and no centring or launch sequence in
            ' progress; otherwise tracking goes on even on a faceless frame, such as those just
            ' after a centred face is lost.
            If intFaceCount = 0 And intCenteredCounter = 0 And intLaunchMissileStateMachineCounter = 0 Then

                timerNextFrame.Interval = 5

                ToolStripStatusLabel2.Text = "Searching"
            Else
                ' While a key is held, automatic tracking and the launch sequence are paused, but
                ' detection and display continue.
                If Not boolManualControl Then
                    timerNextFrame.Interval = 5

                    subSortFaces()

                    subTrackFace()

                    subLaunchMissileStateMachine()
                End If
            End If
        Else
            ' Without a good capture, each tick tries to open the device again.
            subNewCaptureVideo()
        End If

        timerNextFrame.Enabled = True

    End Sub

    ''' <summary>
    ''' Orders tfcFaceCoordinate by distance from the frame centre, nearest first, so slot 0 holds
    ''' the face to track.
    ''' </summary>
    Sub subSortFaces()
        On Error Resume Next

        Dim tfcTempFaceCoordinate As typeFaceCoordinate
        Dim IntFaceDistance() As Integer
        Dim intCenterX As Integer
        Dim intCenterY As Integer
        Dim intActiveCounter1 As Integer
        Dim intActiveCounter2 As Integer

        timerNextFrame.Enabled = False

        ' The distances array runs parallel to tfcFaceCoordinate, one entry per slot.
        ReDim IntFaceDistance(UBound(tfcFaceCoordinate))

        intCenterX = intHorizontalResolution / 2
        intCenterY = intVerticalResolution / 2

        ' calculate how far each face is from the center of the screen
        For intActiveCounter1 = 0 To UBound(tfcFaceCoordinate)
            ' Distances are rounded to Integer. An empty slot at (0,0) lies at the corner
            ' distance, 400 at 640 x 480, which no face centre inside the frame exceeds, so
            ' detected faces come ahead of empty slots.
            IntFaceDistance(intActiveCounter1) = Math.Sqrt(((intCenterX - tfcFaceCoordinate(intActiveCounter1).X) ^ 2) + ((intCenterY - tfcFaceCoordinate(intActiveCounter1).Y) ^ 2))
        Next intActiveCounter1

        ' sort those faces based on their distance from the center, smaller first
        For intActiveCounter1 = 0 To UBound(tfcFaceCoordinate) - 1
            For intActiveCounter2 = intActiveCounter1 + 1 To UBound(tfcFaceCoordinate)
                If IntFaceDistance(intActiveCounter1) > IntFaceDistance(intActiveCounter2) Then
                    ' swap

                    Dim temp As Integer
                    temp = IntFaceDistance(intActiveCounter2)
                    IntFaceDistance(intActiveCounter2) = IntFaceDistance(intActiveCounter1)
                    IntFaceDistance(intActiveCounter1) = temp

                    tfcTempFaceCoordinate = tfcFaceCoordinate(intActiveCounter2)
                    tfcFaceCoordinate(intActiveCounter2) = tfcFaceCoordinate(intActiveCounter1)
                    tfcFaceCoordinate(intActiveCounter1) = tfcTempFaceCoordinate

                End If
            Next intActiveCounter2
        Next intActiveCounter1

    End Sub

    ''' <summary>
    ''' Moves toward slot 0 one axis at a time, horizontal first, each time by a signed pixel offset
    ''' from the frame centre.
    ''' </summary>
    Sub subTrackFace()
        On Error Resume Next

        Dim intTemp As Integer

        timerNextFrame.Enabled = False

        If Not ftnCenteredX() Then
            ' adjust the horizontal position
            If tfcFaceCoordinate(0).X > 0 Then
                ' At 640 wide, a face at X = 500 gives 500 - 320 = 180, a positive offset, so
                ' subTurn turns toward larger X.
                intTemp = tfcFaceCoordinate(0).X - intHorizontalResolution / 2
                subTurn(intTemp)
            End If
        End If

        If Not ftnCenteredY() Then
            ' adjust the vertical position
            If tfcFaceCoordinate(0).Y > 0 Then
                ' Y grows downward in the image, so a positive offset means the face is below the
                ' centre.
                intTemp = tfcFaceCoordinate(0).Y - intVerticalResolution / 2
                subTilt(intTemp)
            End If
        End If

    End Sub

    ' Is the target centered in X dimension
    Function ftnCenteredX() As Boolean
        On Error Resume Next

        timerNextFrame.Enabled = False

        ' The centred band is 6/64 of the width; at 640 it runs from 290 to 350.
        If tfcFaceCoordinate(0).X >= intHorizontalResolution * 29 / 64.0# And tfcFaceCoordinate(0).X <= intHorizontalResolution * 35 / 64.0# Then
            Return True
        Else
            Return False
        End If

    End Function

    ' Is the target centered in Y dimension
    Function ftnCenteredY() As Boolean
        On Error Resume Next

        timerNextFrame.Enabled = False

        ' In master mode vertical is always reported centred, so subTilt is never reached there
        ' and only X decides centring.
        If boolMaster Then
            ' Got A Bot has a mechanical delay
            Return True
        Else
            ' The band is 6/48 of the height; at 480 it runs from 210 to 270.
            If tfcFaceCoordinate(0).Y >= intVerticalResolution * 21 / 48.0# And tfcFaceCoordinate(0).Y <= intVerticalResolution * 27 / 48.0# Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    Function ftnTargetCentered() As Boolean
        On Error Resume Next

        timerNextFrame.Enabled = False

        ' A centred frame restarts the count at 1. Each later off-centre call adds one while
        ' boolRecentlyCentered holds, so nine off-centre frames still count as recently centred,
        ' and the tenth resets both to idle.
        If ftnCenteredX() And ftnCenteredY() Then
            ftnTargetCentered = True
            boolRecentlyCentered = True
            intCenteredCounter = 1
        ElseIf intCenteredCounter >= 10 Then
            ftnTargetCentered = False
            boolRecentlyCentered = False
            intCenteredCounter = 0
        ElseIf boolRecentlyCentered Then
            ftnTargetCentered = False
            intCenteredCounter = intCenteredCounter + 1
        Else
            ftnTargetCentered = False
            boolRecentlyCentered = False
            intCenteredCounter = 0
        End If

    End Function

    ''' <summary>
    ''' Turns by an amount derived from the pixel offset: in master mode as text degrees, otherwise
    ''' by holding the turn bit for the time from ftnMoveTimeH and then stopping.
    ''' </summary>
    Sub subTurn(intPixels As Integer)
        On Error Resume Next

        Dim intMoveTime As Integer
        Dim intTemp As Integer

        timerNextFrame.Enabled = False

        If boolMaster Then
            ' GotABot Master

            intTemp = (-intCameraFOV * intPixels) / intHorizontalResolution

            ' Degrees are the offset's share of the field of view, negated: FOV 30, offset 160 and
            ' width 640 give -4800 / 640 = -7.5, stored as -8. The wait then lasts 8 * 1000 / 15 +
            ' 1500, about 2033 ms.
            ftnGotABotSendCommands("transmit move " & intTemp & " degrees" & vbCrLf, (Abs(intTemp) + 1.5) * 1000 / 3.0# + 1500)
            subWait(Abs(intTemp) * 1000 / 15.0# + 1500)

        Else
            ' GotAMissile Master

            intMoveTime = ftnMoveTimeH(intPixels)

            ' Bit 8 is sent for a positive offset and bit 4 for a negative one, the same codes the
            ' Right and Left keys send; OR-ing byteLaunchControl keeps the launch bit set during
            ' the move.
            If intPixels > 0 Then
                ReadAndWriteToDevice(2, CByte(8 Or byteLaunchControl))
            Else
                ReadAndWriteToDevice(2, CByte(4 Or byteLaunchControl))
            End If

            subWait(intMoveTime)

            ' After the move time, only the launch bits are written, which clears the turn bit.
            ReadAndWriteToDevice(2, CByte(0 Or byteLaunchControl))

            ' The settle wait grows with the move: after a 221 ms turn it is 100 + 221 * 6 = 1426
            ' ms.
            subWait(100 + intMoveTime * 6)
        End If

        ' One frame is read and dropped here, so the next tick's detection works on a later frame.
        cap.QueryFrame()
    End Sub

    ''' <summary>
    ''' Does the vertical move in the same way as the device branch of subTurn. It has no master
    ''' branch, since ftnCenteredY returns True in master mode.
    ''' </summary>
    Sub subTilt(intPixels As Integer)
        On Error Resume Next

        Dim intMoveTime As Integer

        timerNextFrame.Enabled = False

        intMoveTime = ftnMoveTimeV(intPixels)

        If intPixels > 0 Then
            ' Bit 1 is sent for a face below the centre and bit 2 for one above it, matching the
            ' Down and Up keys.
            ReadAndWriteToDevice(2, CByte(1 Or byteLaunchControl))
        Else
            ReadAndWriteToDevice(2, CByte(2 Or byteLaunchControl))
        End If

        subWait(intMoveTime)

        ReadAndWriteToDevice(2, CByte(0 Or byteLaunchControl))

        ' Tilts settle for three times the move time plus 100 ms, against six times for turns.
        subWait(100 + intMoveTime * 3)

        cap.QueryFrame()

    End Sub

    ''' <summary>
    ''' Maps a horizontal offset to a motor-on time in ms: 30 below 40 pixels, 120 from 40 to 99,
    ''' then (|p| - 30) * 9 / 8 + 30. For example 200 gives 221.25, stored as 221, while 100 gives
    ''' 109.
    ''' </summary>
    Function ftnMoveTimeH(intPixels As Integer) As Integer
        On Error Resume Next

        Dim intTemp As Integer

        timerNextFrame.Enabled = False

        If Abs(intPixels) < 40 Then
            intTemp = 30
        ElseIf Abs(intPixels) < 100 Then
            intTemp = 120
        Else
            intTemp = (((Abs(intPixels) - 30) * 9) / 8.0#) + 30
        End If

        ' The speed factor scales the time and the result is rounded back to Integer; a factor of
        ' 0 gives 0 ms.
        intTemp = sngTrackingSpeedFactor * intTemp

        Return intTemp

    End Function

    ''' <summary>
    ''' Gives 30 ms below 60 pixels, then the same linear formula as ftnMoveTimeH; 60 gives 63.75,
    ''' stored as 64.
    ''' </summary>
    Function ftnMoveTimeV(intPixels As Integer) As Integer
        On Error Resume Next

        Dim intTemp As Integer

        timerNextFrame.Enabled = False

        If Abs(intPixels) < 60 Then
            intTemp = 30
        Else
            intTemp = (((Abs(intPixels) - 30) * 9) / 8.0#) + 30
        End If

        intTemp = sngTrackingSpeedFactor * intTemp

        Return intTemp

    End Function

    ''' <summary>
    ''' Advances intLaunchMissileStateMachineCounter once per tracking tick while the target is
    ''' centred or recently centred and auto-fire is on; any other tick resets it to 0.
    ''' </summary>
    Sub subLaunchMissileStateMachine()
        On Error Resume Next

        Dim boolTargetCentered As Boolean

        boolTargetCentered = ftnTargetCentered()

        ' Inside this block boolRecentlyCentered is always True, because a centred result from
        ' ftnTargetCentered sets it.
        If (boolTargetCentered Or boolRecentlyCentered) And boolAutoFire Then

            ' Count 0 clears the launch bit and the friend flag, and count 1 speaks the challenge;
            ' counts 2 to 11 only count.
            If intLaunchMissileStateMachineCounter = 0 Then
                byteLaunchControl = 0
                boolFriend = False
                ToolStripStatusLabel2.Text = "UnKnown"
                intLaunchMissileStateMachineCounter = intLaunchMissileStateMachineCounter + 1

            ElseIf intLaunchMissileStateMachineCounter = 1 Then
                byteLaunchControl = 0
                boolFriend = False
                ToolStripStatusLabel2.Text = "UnKnown"

                subTextToSpeech("Halt!  Friend or Zombie?")

                intLaunchMissileStateMachineCounter = intLaunchMissileStateMachineCounter + 1

            ElseIf Not boolFriend And intLaunchMissileStateMachineCounter = 12 And boolTargetCentered Then
                byteLaunchControl = 16
                ToolStripStatusLabel2.Text = "Intruder"

                If boolMaster Then
                    ' In master mode the fire goes to the slave as text, while byteLaunchControl
                    ' stays 16 for the counts that follow.
                    ftnGotAMissileSlaveSendCommands("fire", 1000)
                Else
                    ReadAndWriteToDevice(2, byteLaunchControl)
                End If

                intLaunchMissileStateMachineCounter = intLaunchMissileStateMachineCounter + 1

            ElseIf Not boolFriend And intLaunchMissileStateMachineCounter = 16 And boolRecentlyCentered Then

                byteLaunchControl = 0

                ToolStripStatusLabel2.Text = "Intruder"

                intLaunchMissileStateMachineCounter = intLaunchMissileStateMachineCounter + 1

            ElseIf intLaunchMissileStateMachineCounter >= 150 Then
                ReadAndWriteToDevice(2, 0)
                byteLaunchControl = 0
                intLaunchMissileStateMachineCounter = 0

            ElseIf intLaunchMissileStateMachineCounter >= 38 Then
                byteLaunchControl = 0

                If Not boolFriend Then
                    intLaunchMissileStateMachineCounter = 1
                Else
                    intLaunchMissileStateMachineCounter = intLaunchMissileStateMachineCounter + 1
                End If
            Else
                intLaunchMissileStateMachineCounter = intLaunchMissileStateMachineCounter + 1
            End If
        Else
            ' A lost target or auto-fire turned off drops the whole sequence and the friend flag.
            ToolStripStatusLabel2.Text = "Searching"

            boolFriend = False
            byteLaunchControl = 0
            intLaunchMissileStateMachineCounter = 0
        End If

        ' A set friend flag overrides every branch above and keeps the launch bit clear for the
        ' next move.
        If boolFriend Then
            byteLaunchControl = 0
        End If

    End Sub

    Public Sub evntAPI_evntAPICommandReceived(boolAPICommandReceived As Boolean) Handles evntAPI1.evntAPICommandReceived
        On Error Resume Next

        If boolAPICommandReceived Then APICommandReceived()

    End Sub

    Delegate Sub DelegateevntAPI()

    ''' <summary>
    ''' Moves the call onto the UI thread: from another thread it re-invokes itself through the
    ''' delegate and waits for it to finish, but during shutdown it runs on the calling thread.
    ''' </summary>
    Sub APICommandReceived()
        On Error Resume Next
        If Me.InvokeRequired And boolShutDown = False Then
            Dim d As New DelegateevntAPI(AddressOf APICommandReceived)
            Me.Invoke(d)
        Else


            ' A command leaves the frame timer as it found it: turn and tilt switch it off, and
            ' only a tick turns it on again.
            Dim boolPrevState As Boolean = timerNextFrame.Enabled
            ApiParseAndRespond()
            timerNextFrame.Enabled = boolPrevState
        End If

    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As EventArgs) Handles mnuAbout.Click
        AboutBox1.Visible = True
    End Sub

    Private Sub mnuContents_Click(sender As Object, e As EventArgs) Handles mnuContents.Click

        Process.Start("xdg-open", """GotAMissile User Manual.pdf""")

    End Sub

    Sub subMeClose(sender As Object, e As EventArgs) Handles MyBase.FormClosed
        On Error Resume Next

        timerNextFrame.Enabled = False

        ' The same two disconnects run when exiting from the menu, because Close there raises
        ' FormClosed.
        GotABotDisconnect()
        GotAMissileSlaveDisconnect()

    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        On Error Resume Next

        timerNextFrame.Enabled = False

        GotABotDisconnect()
        GotAMissileSlaveDisconnect()

        ' Settings are saved before the USB link is closed and before the form closes.
        SaveSettings("GotAMissile_Settings.xml")

        If Not boolMaster Then
            MyDeviceManagement.StopReceivingDeviceNotifications(deviceNotificationHandle)
            CloseCommunications()
        End If

        ' Close raises FormClosed, so subMeClose runs both disconnects a second time.
        Close()

    End Sub

    Private Sub mnuVidSelectComboBox_TextChanged(sender As Object, e As EventArgs) Handles mnuVidSelectComboBox.TextChanged
        On Error Resume Next

        ' Acts only while the timer runs, so setting the index during load, with the timer still
        ' off, does not open the capture twice.
        If timerNextFrame.Enabled Then
            timerNextFrame.Enabled = False
            subNewCaptureVideo()
            timerNextFrame.Enabled = True
        End If

        LauncherToolStripMenuItem.HideDropDown()

    End Sub

    Private Sub mnuVidResolutionComboBox_TextChanged(sender As Object, e As EventArgs) Handles mnuVidResolutionComboBox.TextChanged
        On Error Resume Next

        If timerNextFrame.Enabled Then
            timerNextFrame.Enabled = False

            ' An index outside 0 to 6, such as -1 with nothing selected, falls back to 640 x 480.
            Select Case mnuVidResolutionComboBox.SelectedIndex
                Case Is = 0
                    intHorizontalResolution = 320
                    intVerticalResolution = 240
                Case Is = 1
                    intHorizontalResolution = 640
                    intVerticalResolution = 480
                Case Is = 2
                    intHorizontalResolution = 800
                    intVerticalResolution = 600
                Case Is = 3
                    intHorizontalResolution = 1024
                    intVerticalResolution = 768
                Case Is = 4
                    intHorizontalResolution = 1280
                    intVerticalResolution = 960
                Case Is = 5
                    intHorizontalResolution = 1280
                    intVerticalResolution = 1024
                Case Is = 6
                    intHorizontalResolution = 1600
                    intVerticalResolution = 1200
                Case Else
                    intHorizontalResolution = 640
                    intVerticalResolution = 480
            End Select

            ' subNewCaptureVideo asks the device for this size and then stores what the device
            ' reports.
            subNewCaptureVideo()
            timerNextFrame.Enabled = True

        End If

        LauncherToolStripMenuItem.HideDropDown()

    End Sub

    Private Sub mnuTrackingSpeedAdjustment_Click(sender As Object, e As EventArgs) Handles mnuTrackingSpeedAdjustment.Click

        LauncherToolStripMenuItem.HideDropDown()
        frmTrackingAdjustment.Visible = True

    End Sub

    Private Sub mnuAutoFireEnable_Click(sender As Object, e As EventArgs) Handles mnuAutoFireEnable.Click
        mnuAutoFireEnable.Checked = Not mnuAutoFireEnable.Checked
        boolAutoFire = mnuAutoFireEnable.Checked
    End Sub

    Private Sub mnuMute_Click(sender As Object, e As EventArgs) Handles mnuMute.Click
        mnuMute.Checked = Not mnuMute.Checked
        boolMute = mnuMute.Checked
    End Sub

    Private Sub mnuMaster_Click(sender As Object, e As EventArgs) Handles mnuMaster.Click
        On Error Resume Next

        mnuMaster.Checked = Not mnuMaster.Checked
        boolMaster = mnuMaster.Checked

        ' Only the switch to non-master mode does any work here, starting the USB link while the
        ' timer is paused.
        If Not boolMaster Then
            timerNextFrame.Enabled = False

            USB_Startup()
            subTextToSpeech("Got A Missile is Active")

            timerNextFrame.Enabled = True

        End If

        LauncherToolStripMenuItem.HideDropDown()

    End Sub

    Private Sub mnuSlaveIPAddress_Click(sender As Object, e As EventArgs) Handles mnuSlaveIPAddress.Click
        On Error Resume Next

        Dim strIPAddress As String

        ' The prompt is prefilled with the current address, and Trim drops surrounding spaces.
        strIPAddress = InputBox("Enter GotAMissile Slave IP Address in form 111.222.333.444", "IP Address", Convert.ToString(Slave_IPAddress)).Trim

        If strIPAddress <> "" Then
            ' An address that fails the check is reported and the previous address is kept.
            If ftnIsValidIP(strIPAddress) Then Slave_IPAddress = Net.IPAddress.Parse(strIPAddress)
        End If

        LauncherToolStripMenuItem.HideDropDown()

    End Sub

    Function ftnIsValidIP(addr As String) As Boolean
        ' Validate IP Address and return Boolean value 

        ' Create a regular expression object.
        Dim ip As String = "^([1-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])(\.([0-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])){3}$"
        Dim check As New System.Text.RegularExpressions.Regex(ip)
        Dim valid As Boolean

        If addr = "" Then
            valid = False
        Else
            ' check the supplied IP address in the string
            valid = check.IsMatch(addr, 0)
            If Not (valid) Then MsgBox("invalid IP address")

        End If

        Return valid

    End Function

    Private Sub mnuGotABotPassword_Click(sender As Object, e As EventArgs) Handles mnuGotABotPassword.Click

        strPassword = InputBox("Enter GotABot password ", "Password", "XXXXXXXX")

        LauncherToolStripMenuItem.HideDropDown()

    End Sub

    Private Sub mnuCameraFOV_Click(sender As Object, e As EventArgs) Handles mnuCameraFOV.Click
        On Error Resume Next

        Dim strTempFOV As String

        strTempFOV = InputBox("Enter the Camera's Field Of View", "Camera FOV", intCameraFOV)

        ' Val returns 0 for text that is not numeric, which the range check then replaces with 30;
        ' a decimal such as 45.7 is rounded to 46.
        intCameraFOV = Val(strTempFOV)

        If intCameraFOV < 1 Or intCameraFOV > 360 Then
            intCameraFOV = 30
            MsgBox("invalid FOV")
        End If

        LauncherToolStripMenuItem.HideDropDown()

    End Sub
    ''' <summary>
    ''' Busy-waits until the deadline while pumping messages, so any handler, including API commands
    ''' and key presses, can run inside the wait; a wait of 0 or less still does one pass.
    ''' </summary>
    Sub subWait(intMillseconds As Integer)
        On Error Resume Next

        Dim Toc As DateTime = Now.AddMilliseconds(intMillseconds)

        Do
            Application.DoEvents()
        Loop While (Now <= Toc)

    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        On Error Resume Next

        ' The first key down latches manual control, so auto-repeat and a second key send nothing
        ' until KeyUp.
        If boolManualControl = False Then

            boolManualControl = True

            If boolMaster Then
                ' GotABot Master

                Select Case e.KeyCode
                    Case Keys.Right
                        ' Right sends a negative angle, the same sign subTurn gives for a face
                        ' right of the centre.
                        ftnGotABotSendCommands("transmit move " & -360 & " degrees" & vbCrLf, 1500)
                    Case Keys.Left
                        ftnGotABotSendCommands("transmit move " & 360 & " degrees" & vbCrLf, 1500)
                    ' Asc(" ") is 32, the value of Keys.Space.
                    Case Asc(" ")
                        ftnGotAMissileSlaveSendCommands("fire", 1000)
                End Select
            Else
                ' Got A Missile Master
                Select Case e.KeyCode
                    Case Keys.Up
                        ' Manual codes are written without byteLaunchControl, so they clear any
                        ' launch bit.
                        ReadAndWriteToDevice(2, 2)
                    Case Keys.Down
                        ReadAndWriteToDevice(2, 1)
                    Case Keys.Left
                        ReadAndWriteToDevice(2, 4)
                    Case Keys.Right
                        ReadAndWriteToDevice(2, 8)
                    Case Asc(" ")
                        ReadAndWriteToDevice(2, 16)
                End Select
            End If
        End If
    End Sub

    Private Sub Form_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next

        ' Releasing any key stops all motion.
        If boolManualControl And boolMaster Then
            ftnGotABotSendCommands("transmit stop" & vbCrLf, 1500)
        End If

        If boolManualControl And Not boolMaster Then
            ReadAndWriteToDevice(2, 0)
        End If

        ' Manual control stays latched through this 200 ms wait, so a key pressed during the stop
        ' is ignored.
        subWait(200)

        boolManualControl = False

    End Sub

    Public Sub WndProc1(ByRef m As Message)
        Try
            ' device change notification
            If m.Msg = DeviceManagement.WM_DEVICECHANGE Then OnDeviceChange(m)
            WndProc(m)
        Catch ex As Exception
            DisplayException("GotAMissile", ex)
            ' The exception is shown and then rethrown to the caller.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Starts the TCP API server (port 9150) on a background thread, so it ends with the window.
    ''' </summary>
    Sub Start_Threads()
        evntAPI1 = New API1ServerClass
        ' The server's Main runs on this thread, and its events reach APICommandReceived, which
        ' moves them onto the UI thread.
        API1MainThread = New Threading.Thread(AddressOf evntAPI1.Main)
        API1MainThread.IsBackground = True
        API1MainThread.Start()
    End Sub

    ''' <summary>
    ''' Finds the faces in the next frame, keeps the centre of each (as many as tfcFaceCoordinate holds)
    ''' and counts them, and shows the frame with every face boxed.
    ''' </summary>
    Sub subDetectFace(ByRef intFaceCount As Integer)
        ' Each call reads a fresh frame, and the boxes drawn on it are shown through the picture
        ' box.
        Dim frame As Mat = cap.QueryFrame()

        For Each rectFace As Rectangle In frame.DetectHaarCascade(haar)
            ' Faces past the last slot are still boxed but not counted or stored.
            If intFaceCount <= UBound(tfcFaceCoordinate) Then
                ' The centre uses integer division: a box at X = 100 with width 81 gives 100 + 40
                ' = 140.
                tfcFaceCoordinate(intFaceCount).X = rectFace.X + rectFace.Width \ 2
                tfcFaceCoordinate(intFaceCount).Y = rectFace.Y + rectFace.Height \ 2
                intFaceCount += 1
            End If
            frame.Draw(rectFace, Color.Red, 2)
        Next rectFace

        pictureBox1.Image = frame.Bitmap
    End Sub
End Class
