''' <summary>
''' The program, started once for all the tests as its user starts it: its main window on a window
''' thread of its own, in a working folder with the face cascade, the manual, a settings file, the
''' launcher's device node and three pictures in cameras/ (blank, faces, offcentre). Standard output
''' and input stand for the speaker and the microphone, as the speech stand-in has them.
''' </summary>
Public Class ProgramFixture
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "GotAMissile.Tests." & Guid.NewGuid().ToString("N"))
    Public ReadOnly Node As String = Path.Combine(Folder, "hidraw0")
    Public ReadOnly Microphone As New Microphone
    Private ReadOnly speaker As New Speaker
    Private ReadOnly robot As New StringBuilder
    Private gotABot As Process
    Private window As Control

    Public Sub New()
        Dim output As String = Path.GetDirectoryName(GetType(ProgramFixture).Assembly.Location)
        Dim cameras As String = Directory.CreateDirectory(Path.Combine(Folder, "cameras")).FullName
        For Each f In {"haarcascade_frontalface_alt2.xml", "GotAMissile User Manual.pdf"}
            File.Copy(Path.Combine(output, f), Path.Combine(Folder, f))
        Next
        Using faces As New Bitmap(Path.Combine(output, "faces.jpg")), blank As New Bitmap(faces.Width, faces.Height)
            faces.Save(Path.Combine(cameras, "faces.png"))
            faces.Clone(New Rectangle(0, 0, 400, faces.Height), faces.PixelFormat).Save(Path.Combine(cameras, "offcentre.png"))
            blank.Save(Path.Combine(cameras, "blank.png"))
        End Using
        File.WriteAllBytes(Node, {})
        File.WriteAllText(Path.Combine(Folder, "GotAMissile_Settings.xml"),
            <LauncherSettings>
                <xml_sngTrackingSpeedFactor>1.5</xml_sngTrackingSpeedFactor>
                <xml_intVideoSource>0</xml_intVideoSource>
                <xml_boolAutoFire>true</xml_boolAutoFire>
                <xml_boolMute>false</xml_boolMute>
                <xml_Slave_IPAddress>127.0.0.1</xml_Slave_IPAddress>
                <xml_strPassword>letmein</xml_strPassword>
                <xml_boolMaster>false</xml_boolMaster>
                <xml_intCameraFOV>60</xml_intCameraFOV>
                <xml_strLauncherDevice><%= Node %></xml_strLauncherDevice>
            </LauncherSettings>.ToString())

        Environment.CurrentDirectory = Folder
        Console.SetOut(speaker)
        Console.SetIn(Microphone)

        Dim ready As New Threading.ManualResetEventSlim
        Dim thread As New Threading.Thread(Sub()
                                               window = New Control()
                                               window.CreateControl()
                                               ready.Set()
                                               Application.Run()
                                           End Sub) With {.IsBackground = True}
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        ready.Wait()
        OnWindowThread(Sub() Form.Show())
    End Sub

    ''' <summary>The main window: the program's default instance, read on the window thread.</summary>
    Public ReadOnly Property Form As frmGotAMissile
        Get
            Return GotAMissile.My.MyProject.Forms.frmGotAMissile
        End Get
    End Property

    ''' <summary>What the program has said so far.</summary>
    Public ReadOnly Property Spoken As String
        Get
            Return speaker.ToString()
        End Get
    End Property

    ''' <summary>Runs a test's body on the window thread, where the program's own handlers run.</summary>
    Public Sub OnWindowThread(body As Action)
        Dim failure As Exception = Nothing
        window.Invoke(Sub()
                          Try
                              body()
                          Catch ex As Exception
                              failure = ex
                          End Try
                      End Sub)
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Pumps the window's messages until the condition holds; False if the time runs out.</summary>
    Public Shared Function WaitUntil(condition As Func(Of Boolean), Optional milliseconds As Integer = 10000) As Boolean
        Dim toc As Date = Now.AddMilliseconds(milliseconds)
        Do Until condition()
            If Now > toc Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
        Return True
    End Function

    ''' <summary>How much the launcher has been sent so far, for Moves.</summary>
    Public Function Mark() As Long
        Return New FileInfo(Node).Length
    End Function

    ''' <summary>The command byte of each report written to the launcher since the mark.</summary>
    Public Function Moves(since As Long) As Byte()
        Dim reports As Byte()
        Using node As New FileStream(Me.Node, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            node.Position = since
            reports = New BinaryReader(node).ReadBytes(CInt(node.Length - since))
        End Using
        Return Enumerable.Range(0, reports.Length \ 9).Select(Function(i) reports(i * 9 + 2)).ToArray()
    End Function

    ''' <summary>Sends one command line to the API on port 9150 and returns the answer.</summary>
    Public Function Api(command As String) As String
        Dim answer = Task.Run(Function()
                                  Using client As New TcpClient("localhost", 9150), stream = client.GetStream()
                                      Dim line As Byte() = Encoding.ASCII.GetBytes(command & vbCrLf)
                                      stream.Write(line, 0, line.Length)
                                      Dim text As String = "", buffer(4095) As Byte
                                      Do Until text.EndsWith(">")
                                          text &= Encoding.ASCII.GetString(buffer, 0, stream.Read(buffer, 0, buffer.Length))
                                      Loop
                                      Return text
                                  End Using
                              End Function)
        Assert.True(WaitUntil(Function() answer.IsCompleted), "no answer to " & command)
        Return answer.Result
    End Function

    ''' <summary>Answers the dialogs about to open, in turn: types the text (Nothing: none) and presses OK.</summary>
    Public Shared Sub AnswerDialogs(ParamArray answers As String())
        Dim pending As New Queue(Of String)(answers)
        Dim answered As Form = Nothing
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso f IsNot answered)
                                   If dialog Is Nothing Then Return
                                   answered = dialog
                                   Dim text As String = pending.Dequeue()
                                   If pending.Count = 0 Then timer.Stop()
                                   If text IsNot Nothing Then dialog.Controls.OfType(Of TextBox).First().Text = text
                                   dialog.DialogResult = DialogResult.OK
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Presses and releases a key in the main window.</summary>
    Public Sub Press(key As Keys)
        For Each handler In {"OnKeyDown", "OnKeyUp"}
            GetType(Control).GetMethod(handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Form, {New KeyEventArgs(key)})
        Next
    End Sub

    ''' <summary>
    ''' The GotABot stand-in, started on first use with the password "sesame"; returns what it has
    ''' printed so far.
    ''' </summary>
    Public Function GotABotPrinted() As String
        If gotABot Is Nothing Then
            gotABot = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(GetType(ProgramFixture).Assembly.Location), "GotABot.exe") & """ sesame") With {
                                    .UseShellExecute = False, .RedirectStandardOutput = True})
            AddHandler gotABot.OutputDataReceived, Sub(sender, e)
                                                       SyncLock robot
                                                           robot.AppendLine(e.Data)
                                                       End SyncLock
                                                   End Sub
            gotABot.BeginOutputReadLine()
            WaitUntil(Function() GotABotPrinted().Contains("listening"))
        End If
        SyncLock robot
            Return robot.ToString()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        gotABot?.Kill()
    End Sub

End Class

''' <summary>Standard input for the speech recognizer: each word said is a line it reads.</summary>
Public Class Microphone
    Inherits TextReader

    Private ReadOnly words As New Concurrent.BlockingCollection(Of String)

    Public Sub Say(word As String)
        words.Add(word)
    End Sub

    Public Overrides Function ReadLine() As String
        Return words.Take()
    End Function
End Class

''' <summary>Standard output, kept as the speaker heard it and passed on to the test runner's.</summary>
Public Class Speaker
    Inherits TextWriter

    Private ReadOnly echo As TextWriter = Console.Out
    Private ReadOnly heard As New StringBuilder

    Public Overrides ReadOnly Property Encoding As Encoding = Encoding.UTF8

    Public Overrides Sub Write(value As Char)
        SyncLock heard
            heard.Append(value)
        End SyncLock
        echo.Write(value)
    End Sub

    Public Overrides Function ToString() As String
        SyncLock heard
            Return heard.ToString()
        End SyncLock
    End Function
End Class
