''' <summary>
''' Master mode: commands to the GotABot program on this computer and to a slave GotAMissile, in
''' the line protocol of the program's own API (a command is a line, the answer ends with "&gt;").
''' </summary>
Module modMasterIF

    Const GotABotPort As Integer = 9151
    Const GotAMissileSlavePort As Integer = 9150

    Private tcpGotABot As TcpClient
    Private tcpGotAMissileSlave As TcpClient

    Public Function ftnGotABotSendCommands(ByVal strCommand As String, ByVal intTimeout As Integer) As String
        Return ftnSendCommand(tcpGotABot, IPAddress.Loopback, GotABotPort, strPassword, strCommand, intTimeout)
    End Function

    Public Function ftnGotAMissileSlaveSendCommands(ByVal strCommand As String, ByVal intTimeout As Integer) As String
        Return ftnSendCommand(tcpGotAMissileSlave, Slave_IPAddress, GotAMissileSlavePort, Nothing, strCommand, intTimeout)
    End Function

    Public Sub GotABotDisconnect()
        tcpGotABot?.Close()
        tcpGotABot = Nothing
    End Sub

    Public Sub GotAMissileSlaveDisconnect()
        tcpGotAMissileSlave?.Close()
        tcpGotAMissileSlave = Nothing
    End Sub

    ''' <summary>
    ''' Sends one command, connecting first where needed (a login line, if any, leads each new
    ''' connection), and returns the answer, or what came of it within the timeout. Messages are
    ''' pumped while it waits, so the window stays live.
    ''' </summary>
    Private Function ftnSendCommand(ByRef tcpPeer As TcpClient, ByVal ipPeer As IPAddress, ByVal intPort As Integer,
                                    ByVal strLogin As String, ByVal strCommand As String, ByVal intTimeout As Integer) As String
        Dim strAnswer As String = ""
        Dim Toc As DateTime = Now.AddMilliseconds(intTimeout)

        Try
            If Not strCommand.EndsWith(vbNewLine) Then strCommand &= vbNewLine

            ' A kept connection that the peer has closed reads as ready with nothing to read: drop
            ' it, so this command connects (and logs in) again.
            If tcpPeer IsNot Nothing AndAlso tcpPeer.Client.Poll(0, SelectMode.SelectRead) AndAlso tcpPeer.Available = 0 Then
                tcpPeer.Close()
                tcpPeer = Nothing
            End If

            If tcpPeer Is Nothing Then
                tcpPeer = New TcpClient(ipPeer.AddressFamily)
                Dim tskConnect As Threading.Tasks.Task = tcpPeer.ConnectAsync(ipPeer, intPort)
                Do Until tskConnect.IsCompleted Or Now > Toc
                    Application.DoEvents()
                Loop
                If Not tcpPeer.Connected Then Throw New SocketException(SocketError.TimedOut)
                If strLogin IsNot Nothing Then strCommand = strLogin & vbNewLine & strCommand
            End If

            Dim byteData As Byte() = Encoding.ASCII.GetBytes(strCommand)
            tcpPeer.GetStream().Write(byteData, 0, byteData.Length)

            Do Until strAnswer.EndsWith(">") Or Now > Toc
                If tcpPeer.Available > 0 Then
                    Dim byteAnswer(tcpPeer.Available - 1) As Byte
                    strAnswer &= Encoding.ASCII.GetString(byteAnswer, 0, tcpPeer.GetStream().Read(byteAnswer, 0, byteAnswer.Length))
                Else
                    Application.DoEvents()
                End If
            Loop
        Catch ex As Exception
            tcpPeer?.Close()
            tcpPeer = Nothing
        End Try

        Return strAnswer
    End Function

End Module
