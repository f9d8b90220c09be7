' Stand-in for the GotABot robot program, which drives a robot these machines do not have.
' "mono GotABot.exe PASSWORD" listens on this computer's loopback port 9151. A connection's first
' line must be PASSWORD, else it gets "PLEASE LOGIN >" and is closed; after it, each line is
' printed (the command the robot would carry out) and answered "OK >".
Module GotABot

    Sub Main(args As String())
        If args.Length <> 1 Then
            Console.Error.WriteLine("usage: mono GotABot.exe PASSWORD")
            Environment.Exit(2)
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, 9151)
        listener.Start()
        Console.WriteLine("GotABot listening on port 9151")
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim serve As New Threading.Thread(Sub() subServe(client, args(0))) With {.IsBackground = True}
            serve.Start()
        Loop
    End Sub

    Private Sub subServe(client As TcpClient, password As String)
        Using client
            Dim reader As New StreamReader(client.GetStream())
            Dim writer As New StreamWriter(client.GetStream()) With {.AutoFlush = True}
            If reader.ReadLine() <> password Then
                Console.WriteLine("login refused")
                writer.Write("PLEASE LOGIN >")
                Return
            End If
            Dim command As String = reader.ReadLine()
            Do While command IsNot Nothing
                Console.WriteLine(command)
                writer.Write("OK >")
                command = reader.ReadLine()
            Loop
        End Using
    End Sub

End Module
