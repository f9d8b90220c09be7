Imports Xunit.Priority

''' <summary>
''' Each job of the program, used as its user uses it, and the rules the jobs rest on. The tests
''' share one start of the program: they run in order of priority, then name, and File > Exit,
''' which ends it, comes last. Cameras: 0 blank, 1 faces, 2 offcentre.
''' </summary>
<TestCaseOrderer(PriorityOrderer.Name, PriorityOrderer.Assembly), DefaultPriority(0)>
Public Class ProgramTests
    Implements IClassFixture(Of ProgramFixture)

    ''' <summary>
    ''' Command bytes of the launcher's report, one bit each as modUSB lists them, with Halt as 0,
    ''' the stop command; Moves returns these bytes, so expected sequences are written with them.
    ''' </summary>
    Const Down As Byte = 1, Up As Byte = 2, Left As Byte = 4, Right As Byte = 8, Fire As Byte = 16, Halt As Byte = 0

    ''' <summary>
    ''' The one fixture shared by every test in the class: state left by one test is seen by the
    ''' next, which is why tests end by reselecting camera 0 or restoring what they changed.
    ''' </summary>
    Private ReadOnly P As ProgramFixture

    Public Sub New(fixture As ProgramFixture)
        P = fixture
    End Sub

    ''' <summary>
    ''' Setting SelectedIndex raises SelectedIndexChanged, so the program switches capture as it
    ''' would for a user's choice; this must run on the window thread.
    ''' </summary>
    Private Sub SelectCamera(index As Integer)
        P.Form.mnuVidSelectComboBox.SelectedIndex = index
    End Sub

    ''' <summary>
    ''' Priority -1 puts this, with Job16, ahead of every default-priority test, so it sees the
    ''' program as it started.
    ''' </summary>
    <Fact, Priority(-1)>
    Public Sub Job01_StartShowsTheWindowListsTheCamerasAndSpeaks()
        P.OnWindowThread(
            Sub()
                Assert.True(P.Form.Visible)
                ' One device per picture the fixture put in cameras/.
                Assert.Equal(3, P.Form.mnuVidSelectComboBox.Items.Count)
                ' Source 0 comes from the settings file, and picture 0 in name order is blank.
                Assert.Equal("[0, blank]", P.Form.ToolStripCamera.Text)
                Assert.Equal("Launcher", P.Form.ToolStripStatusLabel1.Text)
                Assert.Contains("Got A Missile is Active", P.Spoken)
                ' Api sends on a pool task while WaitUntil pumps this thread's messages, so the
                ' window thread keeps running while the answer comes.
                Assert.EndsWith("OK >", P.Api(""))
            End Sub)
    End Sub

    <Fact, Priority(-1)>
    Public Sub Job16_SettingsAreLoadedAtStart()
        P.OnWindowThread(
            Sub()
                Assert.True(P.Form.mnuAutoFireEnable.Checked)
                Assert.False(P.Form.mnuMute.Checked Or P.Form.mnuMaster.Checked)
                ' 1.5! is a Single literal, so it compares exactly with the Single field; every
                ' value here is the one the fixture wrote to the settings file.
                Assert.Equal(1.5!, sngTrackingSpeedFactor)
                Assert.Equal(60, intCameraFOV)
                Assert.Equal(IPAddress.Loopback, Slave_IPAddress)
                Assert.Equal("letmein", strPassword)
                Assert.Equal(P.Node, strLauncherDevice)
            End Sub)
    End Sub

    <Fact>
    Public Sub Job02_VideoDeviceMenuSwitchesCameras()
        P.OnWindowThread(
            Sub()
                SelectCamera(1)
                Assert.Equal("[1, faces]", P.Form.ToolStripCamera.Text)
                ' The faces picture is 600 by 346, and the camera reports its picture's own size.
                Assert.Equal("Video Resolution : 600 x 346", P.Form.mnuVidResolutionComboBox.Text)
                SelectCamera(2)
                ' The offcentre picture is the faces picture cut to its left 400 columns.
                Assert.Equal(400, intHorizontalResolution)
                Dim cameras As String = Path.Combine(P.Folder, "cameras")
                ' With the folder gone the device list is empty, so index 0 finds no camera.
                Directory.Move(cameras, cameras & ".away")    ' no pictures
                SelectCamera(0)
                Directory.Move(cameras & ".away", cameras)
                Assert.Equal("None", P.Form.ToolStripCamera.Text)
                Assert.Equal("Select Video Source", P.Form.ToolStripStatusLabel2.Text)
                ' No selection is made after the folder returns, so the program must pick camera 0
                ' again by itself; WaitUntil pumps messages so its timers can run.
                Assert.True(ProgramFixture.WaitUntil(Function() P.Form.ToolStripCamera.Text = "[0, blank]"))
                P.Form.mnuVidResolutionComboBox.SelectedIndex = 0
                ' Index 0 asks for 320 by 240; the camera scales its picture, and the globals take
                ' the size it then reports.
                Assert.Equal({320, 240}, {intHorizontalResolution, intVerticalResolution})   ' what the device now reports
                P.Form.mnuVidResolutionComboBox.SelectedIndex = -1    ' the device's own size again
                ' 600 is the picture's size on disk, not the 320 it was scaled to, so the device
                ' is opened afresh here; blank was made the same size as faces.
                Assert.Equal(600, intHorizontalResolution)
            End Sub)
    End Sub

    <Fact>
    Public Sub Job03_FacesAreFoundAndBoxed()
        P.OnWindowThread(
            Sub()
                SelectCamera(1)
                ' Held so no frame replaces the faces or the picture while detection runs.
                P.Form.timerNextFrame.Enabled = False
                Dim count As Integer = 0
                ' count comes back as the number of faces found.
                P.Form.subDetectFace(count)
                SelectCamera(0)
                P.Form.timerNextFrame.Enabled = True

                Assert.Equal(3, count)
                ' Only the first three slots hold faces; sorting by X orders them left to right.
                Dim faces = tfcFaceCoordinate.Take(3).OrderBy(Function(f) f.X).ToArray()
                Assert.InRange(faces(0).X, 60, 130)      ' left, middle and right of the picture
                Assert.InRange(faces(1).X, 250, 300)
                Assert.InRange(faces(2).X, 470, 540)
                Dim frame As Bitmap = P.Form.pictureBox1.Image
                Assert.Equal(New Size(600, 346), frame.Size)
                ' Counts pure red pixels down the column through the middle face's centre; a drawn
                ' box crosses that column at its top and bottom edges, hence at least 2.
                Dim red As Integer = Enumerable.Range(0, 346).Count(Function(y) frame.GetPixel(faces(1).X, y).ToArgb() = Color.Red.ToArgb())
                Assert.True(red >= 2, "the middle face is not boxed")
            End Sub)
    End Sub

    <Fact>
    Public Sub Job04_TrackingTurnsTowardTheFaceNearestTheCentre()
        P.OnWindowThread(
            Sub()
                Dim mark As Long = P.Mark()
                SelectCamera(2)   ' the middle face is nearest the centre, 76 px to its right
                ' WaitUntil pumps messages, so frames arrive and the program tracks while this
                ' waits; two reports are the move and its stop.
                Dim turned As Boolean = ProgramFixture.WaitUntil(Function() P.Moves(mark).Length >= 2)
                SelectCamera(0)
                Assert.True(turned, "the launcher never moved")
                ' A face right of centre gives Right first, then Halt.
                Assert.Equal({Right, Halt}, P.Moves(mark).Take(2))
            End Sub)
    End Sub

    <Fact>
    Public Sub Job05_AutoFireChallengesThenFiresAtTheCentredFace()
        P.OnWindowThread(
            Sub()
                ' Set directly, since Job07 may have left it either way.
                boolAutoFire = True
                Dim mark As Long = P.Mark()
                SelectCamera(1)   ' the middle face is centred
                ' A longer wait than the default, since the challenge comes before the missile.
                Dim fired As Boolean = ProgramFixture.WaitUntil(Function() P.Moves(mark).Contains(Fire), 20000)
                SelectCamera(0)
                Assert.True(fired, "no missile fired")
                Assert.Contains("Halt!  Friend or Zombie?", P.Spoken)
            End Sub)
    End Sub

    <Fact>
    Public Sub Job06_TrackingSpeedAdjustmentOkKeepsCancelRestores()
        P.OnWindowThread(
            Sub()
                ' Opens the dialog from the menu and acts as a user dragging the bar: setting
                ' Value raises no Scroll event, so OnScroll is invoked by reflection with
                ' EndScroll.
                Dim slide = Sub(value As Integer)
                                P.Form.mnuTrackingSpeedAdjustment.PerformClick()
                                Dim bar As HScrollBar = frmTrackingAdjustment.HScrollTrackingSpeed
                                bar.Value = value
                                GetType(ScrollBar).GetMethod("OnScroll", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                                    Invoke(bar, {New ScrollEventArgs(ScrollEventType.EndScroll, value)})
                            End Sub
                Dim start As Single = sngTrackingSpeedFactor
                slide(80)
                ' The factor is the bar's value over 100: 80 gives 0.8, and 120 gives 1.2.
                Assert.Equal(0.8!, sngTrackingSpeedFactor)
                Assert.Equal("0.8", frmTrackingAdjustment.txtTrackingSpeedFactor.Text)
                ' Cancel puts back the factor held before the dialog opened, and hides the dialog.
                frmTrackingAdjustment.butCancel.PerformClick()
                Assert.Equal(start, sngTrackingSpeedFactor)
                Assert.False(frmTrackingAdjustment.Visible)
                slide(120)
                frmTrackingAdjustment.butOK.PerformClick()
                ' OK keeps the new value, so later tests see 1.2 unless they set it.
                Assert.Equal(1.2!, sngTrackingSpeedFactor)
            End Sub)
    End Sub

    ''' <summary>
    ''' The default instance, the same form the menu opens.
    ''' </summary>
    Private Shared ReadOnly Property frmTrackingAdjustment As frmTrackingAdjustment
        Get
            Return GotAMissile.My.MyProject.Forms.frmTrackingAdjustment
        End Get
    End Property

    <Fact>
    Public Sub Job07_AutoFireEnableTogglesAutoFire()
        P.OnWindowThread(
            Sub()
                ' Checked against the state found, since earlier tests leave it either way.
                Dim before As Boolean = P.Form.mnuAutoFireEnable.Checked
                P.Form.mnuAutoFireEnable.PerformClick()
                Assert.Equal(Not before, boolAutoFire)
                Assert.Equal(Not before, P.Form.mnuAutoFireEnable.Checked)
            End Sub)
    End Sub

    <Fact>
    Public Sub Job08_MuteSilencesThePhrases()
        P.OnWindowThread(
            Sub()
                ' Each spoken phrase is written to standard output, which the fixture keeps as
                ' Spoken, so a phrase absent there was never spoken.
                P.Form.mnuMute.PerformClick()
                Assert.True(boolMute)
                subTextToSpeech("Muted phrase")
                ' The second click unmutes, leaving mute off for later tests.
                P.Form.mnuMute.PerformClick()
                subTextToSpeech("Spoken phrase")
                Assert.DoesNotContain("Muted phrase", P.Spoken)
                Assert.Contains("Spoken phrase", P.Spoken)
            End Sub)
    End Sub

    <Fact>
    Public Sub Job09_MasterOffStartsTheLauncherAgain()
        P.OnWindowThread(
            Sub()
                P.Form.mnuMaster.PerformClick()
                Assert.True(boolMaster)
                ' Blanked so the assertion below shows that turning master off set it again.
                P.Form.ToolStripStatusLabel1.Text = ""
                ' Only speech after this point counts, since start already said the same phrase.
                Dim spoken As Integer = P.Spoken.Length
                P.Form.mnuMaster.PerformClick()
                Assert.False(boolMaster)
                Assert.Equal("Launcher", P.Form.ToolStripStatusLabel1.Text)
                Assert.Contains("Got A Missile is Active", P.Spoken.Substring(spoken))
            End Sub)
    End Sub

    <Fact>
    Public Sub Job10_SlaveIPAddressTakesAValidAddressAndRefusesAnInvalidOne()
        P.OnWindowThread(
            Sub()
                ' Answers are queued before the click because PerformClick does not return while
                ' the dialog is open; the fixture's timer answers it from this thread's message
                ' loop.
                ProgramFixture.AnswerDialogs("127.0.0.2")
                P.Form.mnuSlaveIPAddress.PerformClick()
                Assert.Equal(IPAddress.Parse("127.0.0.2"), Slave_IPAddress)
                ' Each is refused: one that parses, one with a part over 255, and one with three
                ' parts.
                For Each invalid In {"0.1.2.3", "127.0.0.256", "127.0.0"}
                    ' A refused address brings one more dialog, closed with OK and no text.
                    ProgramFixture.AnswerDialogs(invalid, Nothing)
                    P.Form.mnuSlaveIPAddress.PerformClick()
                    Assert.Equal(IPAddress.Parse("127.0.0.2"), Slave_IPAddress)
                Next
                ' Back to loopback, so later tests that reach the slave reach this program's own
                ' API.
                Slave_IPAddress = IPAddress.Loopback
            End Sub)
    End Sub

    <Fact>
    Public Sub Job11_GotABotPasswordIsWhatLogsIn()
        P.OnWindowThread(
            Sub()
                ' Starts the GotABot program with the password sesame, if it is not already
                ' running.
                P.GotABotPrinted()
                ProgramFixture.AnswerDialogs("wrong")
                P.Form.mnuGotABotPassword.PerformClick()
                ' A new connection sends the login line before the command; the GotABot refuses
                ' it, answers PLEASE LOGIN > and closes the connection.
                Assert.Equal("PLEASE LOGIN >", ftnGotABotSendCommands("transmit refused", 3000))
                ProgramFixture.AnswerDialogs("sesame")
                P.Form.mnuGotABotPassword.PerformClick()
                ' The refused connection was closed by the peer, so ftnSendCommand drops it,
                ' connects again and logs in with the new password.
                Assert.Equal("OK >", ftnGotABotSendCommands("transmit accepted", 3000))
                Assert.True(ProgramFixture.WaitUntil(Function() P.GotABotPrinted().Contains("transmit accepted")))
                ' After a wrong login the GotABot closes without reading the next line, so the
                ' command is never printed.
                Assert.DoesNotContain("transmit refused", P.GotABotPrinted())
            End Sub)
    End Sub

    <Fact>
    Public Sub Job12_CameraFOVOutsideOneTo360FallsBackTo30()
        P.OnWindowThread(
            Sub()
                ProgramFixture.AnswerDialogs("90")
                P.Form.mnuCameraFOV.PerformClick()
                Assert.Equal(90, intCameraFOV)
                ' 90 is kept; 0, 361 and a word each end at 30, after one more dialog closed with
                ' OK.
                For Each invalid In {"0", "361", "wide"}
                    ProgramFixture.AnswerDialogs(invalid, Nothing)
                    P.Form.mnuCameraFOV.PerformClick()
                    Assert.Equal(30, intCameraFOV)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub Job13_HelpContentsOpensTheManual()
        ' a viewer of the test's own that notes what it was asked to open
        Dim bin As String = Directory.CreateDirectory(Path.Combine(P.Folder, "bin")).FullName
        Dim opened As String = Path.Combine(P.Folder, "opened.txt")
        ' The script writes its argument behind the working folder's path, so the file it names
        ' exists only if the program passes a path relative to its working folder.
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$(pwd)/$1"" > """ & opened & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(bin, "xdg-open") & """").WaitForExit()
        ' First on PATH, so a viewer started by the name xdg-open finds this script; child
        ' processes inherit this environment.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        P.OnWindowThread(
            Sub()
                P.Form.mnuContents.PerformClick()
                ' The viewer runs apart from the program, so its file is waited for.
                Assert.True(ProgramFixture.WaitUntil(Function() File.Exists(opened)), "no viewer was started")
                Assert.True(File.Exists(File.ReadAllText(opened).Trim()))
                Assert.EndsWith("GotAMissile User Manual.pdf", File.ReadAllText(opened).Trim())
            End Sub)
    End Sub

    <Fact>
    Public Sub Job14_HelpAboutShowsTheTitleAndVersion()
        P.OnWindowThread(
            Sub()
                P.Form.mnuAbout.PerformClick()
                Dim about As AboutBox1 = GotAMissile.My.MyProject.Forms.AboutBox1
                Assert.True(about.Visible)
                Assert.Equal(My.Application.Info.Title, about.LabelProductName.Text)     ' the title of the program that runs
                Assert.Equal("Version " & My.Application.Info.Version.ToString, about.LabelVersion.Text)
                ' OK only hides the box, so the same instance is still there to read.
                about.OKButton.PerformClick()
                Assert.False(about.Visible)
            End Sub)
    End Sub

    ''' <summary>
    ''' Priority 1 runs this after every other test, since exiting ends the shared program.
    ''' </summary>
    <Fact, Priority(1)>
    Public Sub Job15_FileExitSavesTheSettingsAndClosesTheLauncher()
        P.OnWindowThread(
            Sub()
                Dim window As frmGotAMissile = P.Form
                ' Differs from the settings file's 60, so the saved file shows it was written at
                ' exit.
                intCameraFOV = 45
                window.mnuExit.PerformClick()
                ' WaitUntil pumps messages so the close can finish.
                Assert.True(ProgramFixture.WaitUntil(Function() window.IsDisposed))
                Dim saved = modSettings.LauncherSettings.LoadSettingsXml("GotAMissile_Settings.xml")
                Assert.Equal(45, saved.xml_intCameraFOV)
                Assert.Equal(P.Node, saved.xml_strLauncherDevice)
                Dim mark As Long = P.Mark()
                ' After exit the launcher's stream is closed and set to Nothing, so this write
                ' throws; all that is checked is that the node did not grow.
                Try
                    ReadAndWriteToDevice(2, Fire)
                Catch ex As Exception
                End Try
                Assert.Equal(mark, P.Mark())
            End Sub)
    End Sub

    <Fact>
    Public Sub Job17_ArrowKeysAndSpaceDriveTheLauncher()
        P.OnWindowThread(
            Sub()
                Dim mark As Long = P.Mark()
                ' Press sends key down then key up, so each key gives its move and then Halt;
                ' Space gives Fire.
                For Each key In {Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Space}
                    P.Press(key)
                Next
                Assert.Equal({Up, Halt, Down, Halt, Left, Halt, Right, Halt, Fire, Halt}, P.Moves(mark))
            End Sub)
    End Sub

    <Fact>
    Public Sub Job18_ApiAnswersEachCommand()
        P.OnWindowThread(
            Sub()
                Assert.StartsWith("VALID COMMANDS :", P.Api("help"))
                Assert.Equal("ERROR  UNRECOGNIZED COMMAND >", P.Api("bogus"))
                ' search and stop set and clear the search flag.
                Assert.Equal("OK >", P.Api("search"))
                Assert.True(boolSearch)
                Assert.Equal("OK >", P.Api("stop"))
                Assert.False(boolSearch)
                Assert.Equal("OK >", P.Api(""))
                ' The line count stays fixed whatever faces the current frame has.
                Assert.Equal(11, P.Api("get face").Split(CChar(vbLf)).Length)
                Dim mark As Long = P.Mark()
                For Each line In {"fire", "turn 1", "turn -1", "tilt 1", "tilt -1"}
                    Assert.Equal("OK >", P.Api(line))
                Next
                ' fire writes Fire alone, while turn and tilt each write the move and then Halt:
                ' turn 1 right, turn -1 left, tilt 1 up, tilt -1 down.
                Assert.Equal({Fire, Right, Halt, Left, Halt, Up, Halt, Down, Halt}, P.Moves(mark))
                Assert.True(P.Form.timerNextFrame.Enabled, "turn and tilt stopped the frames")
            End Sub)
    End Sub

    <Fact>
    Public Sub Job19_VoiceWordsFriendZombieAutofire()
        P.OnWindowThread(
            Sub()
                Dim status = P.Form.ToolStripStatusLabel2
                Dim autoFire As Boolean = boolAutoFire
                ' Not a grammar word, so the recognizer ignores the line.
                P.Microphone.Say("hello")
                P.Microphone.Say("friend")
                ' Recognized words are posted to the window thread, so WaitUntil must pump for
                ' them to be handled.
                Assert.True(ProgramFixture.WaitUntil(Function() boolFriend AndAlso status.Text = "Friend"))
                P.Microphone.Say("zombie")
                Assert.True(ProgramFixture.WaitUntil(Function() Not boolFriend AndAlso status.Text = "Intruder"))
                ' Friend and zombie leave auto fire as it was.
                Assert.Equal(autoFire, boolAutoFire)
                P.Microphone.Say("autofire")
                Assert.True(ProgramFixture.WaitUntil(Function() boolAutoFire <> autoFire AndAlso P.Form.mnuAutoFireEnable.Checked <> autoFire))
                ' The phrase names the new state, the opposite of the one found.
                Assert.True(ProgramFixture.WaitUntil(Function() P.Spoken.Contains("Auto fire is " & If(autoFire, "disabled", "enabled"))))
            End Sub)
    End Sub

    <Fact>
    Public Sub Job21_MasterModeDrivesTheGotABotAndFiresThroughTheSlave()
        P.OnWindowThread(
            Sub()
                ' sesame is the GotABot's password, and 60 is the field of view the turn below is
                ' scaled by.
                strPassword = "sesame"
                intCameraFOV = 60
                Slave_IPAddress = IPAddress.Loopback      ' this program's own API stands in for the slave
                P.GotABotPrinted()
                ' Master on: keys, speech and turns below go to the GotABot as commands, and fire
                ' goes through the slave.
                P.Form.mnuMaster.PerformClick()
                Dim mark As Long = P.Mark()
                Try
                    P.Press(Keys.Right)
                    P.Press(Keys.Space)
                    subTextToSpeech("Hello robot")
                    intHorizontalResolution = 640
                    ' 320 of the 640 pixels is half the frame's width, so the turn is half the
                    ' field of view: 30 degrees.
                    P.Form.subTurn(320)
                Finally
                    ' Master is turned off even if a step fails, so later tests drive the launcher
                    ' directly.
                    P.Form.mnuMaster.PerformClick()
                End Try
                Assert.True(ProgramFixture.WaitUntil(Function() P.GotABotPrinted().Contains("transmit move -30 degrees")))   ' half the 60 degree FOV, sent last
                Dim printed As String = P.GotABotPrinted()
                Assert.Contains("transmit move -360 degrees", printed)
                Assert.Contains("transmit stop", printed)
                Assert.Contains("transmit play phrase 'Hello robot'", printed)
                Assert.Equal("OK >", ftnGotAMissileSlaveSendCommands("fire", 3000))
                ' The launcher gets only the two fires: Space relayed through the slave, which is
                ' this program's API, and the fire sent directly; the Right key went only to the
                ' GotABot.
                Assert.Equal({Fire, Fire}, P.Moves(mark))
            End Sub)
    End Sub

    <Fact>
    Public Sub Job22_LauncherUnpluggedAndPluggedInWhileRunning()
        P.OnWindowThread(
            Sub()
                ' Deleting the node is unplugging it: the folder watcher reports the removal on
                ' the window thread, and the program closes the launcher.
                File.Delete(P.Node)
                Assert.True(ProgramFixture.WaitUntil(Function() P.Form.ToolStripStatusLabel1.Text = "No Launcher"))
                ' A new node is the launcher plugged back in, which reopens it.
                File.WriteAllBytes(P.Node, {})
                Assert.True(ProgramFixture.WaitUntil(Function() P.Form.ToolStripStatusLabel1.Text = "Launcher"))
                Assert.Equal("OK >", P.Api("fire"))
                ' The node was created empty, so from position 0 the only report is this fire.
                Assert.Equal({Fire}, P.Moves(0))
            End Sub)
    End Sub

    ' ---- the rules the jobs rest on; the frame timer is held so that no frame moves the faces ----

    Private Sub WithoutFrames(body As Action)
        ' Every rule test runs here: frames held, a 640 by 480 frame centred at (320,240), and all
        ' ten slots cleared to (0,0), the empty value; the Finally puts camera 0 and the timer
        ' back even when an assertion fails.
        P.OnWindowThread(
            Sub()
                P.Form.timerNextFrame.Enabled = False
                intHorizontalResolution = 640
                intVerticalResolution = 480
                Array.Clear(tfcFaceCoordinate, 0, tfcFaceCoordinate.Length)
                Try
                    body()
                Finally
                    SelectCamera(0)
                    P.Form.timerNextFrame.Enabled = True
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' Writes one slot's centre; slots not written stay (0,0).
    ''' </summary>
    Private Shared Sub Face(slot As Integer, x As Integer, y As Integer)
        tfcFaceCoordinate(slot).X = x
        tfcFaceCoordinate(slot).Y = y
    End Sub

    <Fact>
    Public Sub SortFacesPutsTheFaceNearestTheCentreFirstAndEmptySlotsLast()
        WithoutFrames(
            Sub()
                ' Distances from (320,240): (330,250) about 14, (100,100) about 261, (600,400)
                ' about 322, an empty (0,0) 400, which gives the order asserted below.
                Face(0, 600, 400)
                Face(2, 100, 100)
                Face(5, 330, 250)
                P.Form.subSortFaces()
                Assert.Equal({330, 100, 600, 0}, tfcFaceCoordinate.Take(4).Select(Function(f) f.X))
                Assert.Equal({250, 100, 400, 0}, tfcFaceCoordinate.Take(4).Select(Function(f) f.Y))
            End Sub)
    End Sub

    <Fact>
    Public Sub CentredWindowsAreSixSixtyFourthsWideAndSixFortyEighthsHigh()
        WithoutFrames(
            Sub()
                Dim centred = Function(x As Integer, y As Integer)
                                  Face(0, x, y)
                                  Return {P.Form.ftnCenteredX(), P.Form.ftnCenteredY()}
                              End Function
                ' 6/64 of 640 is 60 and 6/48 of 480 is 60, so a face is centred from 290 to 350
                ' across and 210 to 270 down, ends included; one pixel further is out.
                Assert.Equal({True, True}, centred(290, 210))
                Assert.Equal({True, True}, centred(350, 270))
                Assert.Equal({False, False}, centred(289, 209))
                Assert.Equal({False, False}, centred(351, 271))
                boolMaster = True     ' the GotABot is never tilted
                ' With master on, Y counts as centred whatever the face's height.
                Assert.Equal({False, True}, centred(351, 271))
                boolMaster = False
            End Sub)
    End Sub

    <Fact>
    Public Sub MoveTimesFollowTheirBandsAndTheSpeedFactor()
        WithoutFrames(
            Sub()
                sngTrackingSpeedFactor = 1
                ' At factor 1: under 40 pixels either way gives 30, 40 to 99 gives 120 (the sign
                ' of -40 does not count), 160 gives 176; vertically -59 gives 30 and 60 gives 64.
                Assert.Equal({30, 120, 120, 176}, {39, -40, 99, 160}.Select(Function(px) P.Form.ftnMoveTimeH(px)))
                Assert.Equal({30, 64}, {-59, 60}.Select(Function(px) P.Form.ftnMoveTimeV(px)))
                sngTrackingSpeedFactor = 0.5
                ' Halving the factor halves the time: 176 becomes 88, and 30 becomes 15.
                Assert.Equal(88, P.Form.ftnMoveTimeH(160))
                Assert.Equal(15, P.Form.ftnMoveTimeV(10))
            End Sub)
    End Sub

    <Fact>
    Public Sub LaunchSequenceChallengesFiresAtStep12AndSparesAFriend()
        WithoutFrames(
            Sub()
                Dim steps = Sub(count As Integer)
                                For i As Integer = 1 To count
                                    P.Form.subLaunchMissileStateMachine()
                                Next
                            End Sub
                boolAutoFire = True
                boolFriend = False
                ' Starts the sequence from its first step, with a non-friend face at the centre.
                intLaunchMissileStateMachineCounter = 0
                Face(0, 320, 240)
                Dim spoken As Integer = P.Spoken.Length
                Dim mark As Long = P.Mark()
                ' The challenge is spoken within the first two steps.
                steps(2)
                Assert.Contains("Halt!  Friend or Zombie?", P.Spoken.Substring(spoken))
                steps(10)
                Assert.Empty(P.Moves(mark))
                ' Twelve steps brought no move; the thirteenth writes a single Fire and marks the
                ' target an intruder.
                steps(1)
                Assert.Equal({Fire}, P.Moves(mark))
                Assert.Equal("Intruder", P.Form.ToolStripStatusLabel2.Text)
                spoken = P.Spoken.Length
                steps(27)     ' on through 16 to 38, where the intruder is challenged again
                Assert.Contains("Halt!  Friend or Zombie?", P.Spoken.Substring(spoken))

                intLaunchMissileStateMachineCounter = 0
                mark = P.Mark()
                steps(2)
                ' Declared a friend after the challenge, so the sequence runs on without firing.
                boolFriend = True
                steps(148)
                Assert.Equal(150, intLaunchMissileStateMachineCounter)
                ' At 150 the next step returns the counter to 0 and writes only a Halt.
                steps(1)
                Assert.Equal(0, intLaunchMissileStateMachineCounter)
                Assert.Equal({Halt}, P.Moves(mark))

                boolAutoFire = False
                ' With auto fire off, one step reports searching.
                steps(1)
                Assert.Equal("Searching", P.Form.ToolStripStatusLabel2.Text)
            End Sub)
    End Sub

End Class
