Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module modApiIF1

    'REM*****************************************************************************************
    'REM
    'REM Module NAME: modApiIF1
    'REM
    'REM PURPOSE: Socket communications for inputing commands from external source
    'REM
    'REM DESCRIPTION:
    'REM
    'REM FUNCTIONS:
    'REM         ApiParseAndRespond
    'REM
    'REM MODIFICATION HISTORY:
    'REM
    'REM DATE:     REV LETTER:    DESCRIPTION:
    'REM 1/fift/17      original
    'REM
    'REM*****************************************************************************************

    'REM *** MODULE VARIABLES
    Dim strAPIMessage As String     ' strAPIMessage is only used in this module*******

    ' REM declare API Delay Event

    Dim evntCommandDone As New ManualResetEvent(False)

    ' REM *************************************************************************
    ' REM
    ' REM  boolTimeOut
    ' REM
    ' REM PURPOSE:
    ' REM
    ' REM    creates flag telling system that a timeout is coming up
    ' REM ********************************************************************
    Dim boolTimeOut As Boolean = False
    'REM ***

    Sub ApiParseAndRespond()
        'REM *************************************************************************
        'REM
        'REM  ApiParseAndRespond
        'REM
        'REM PURPOSE:
        'REM    Parses API command and passed command to
        'REM    executing routine for processing
        'REM
        'REM VARIABLES:
        'REM     strAPIMessage  found in (modApiIF1.vb)
        'REM ********************************************************************

        strAPIMessage = ftnAPICommands(strAPIMessage)

        ' REM if the command was context sensative, this sets the system so
        ' REM more processing can be done

        evntCommandDone.Set()

    End Sub

    Public Class API1SocketClass
        REM *************************************************************************
        REM
        REM CLASS:  API1SocketClass
        REM
        REM PURPOSE: socket properties
        REM
        REM ********************************************************************
        Public workSocket As Socket = Nothing             ' Client socket
        Public Const BufferSize As Integer = 1024         ' Size of receive buffer
        Public byteReceiveBuffer(BufferSize) As Byte      ' Receive buffer
        Public sbReceivedData As New StringBuilder()      ' Received data string

    End Class ' end API1SocketClass

    Public Class API1ServerClass

        REM *************************************************************************
        REM
        REM CLASS:  API1ServerClass
        REM
        REM PURPOSE: socket properties
        REM
        REM ********************************************************************
        Public Shared Connected As Boolean = False
        Public evntAPIAllDone As New ManualResetEvent(False)
        Public Event evntAPICommandReceived(ByVal boolAPICommandReceived As Boolean)

        Public Sub Main()

            Dim socketAPI1 As Socket
            Dim ipAddr As IPAddress
            Dim ipHostInfo As IPHostEntry = Dns.GetHostEntry(Dns.GetHostName())

            ipAddr = IPAddress.Loopback

            strAPIMessage = "Listening"

            ' Create listener starts here
            Dim ipLocalEndPoint As IPEndPoint = New IPEndPoint(ipAddr, 9150)
            socketAPI1 = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

            If Socket.OSSupportsIPv6 Then
                'Set the Protocol IPAddress to IPv6
                ipAddr = IPAddress.IPv6Loopback
                ipLocalEndPoint = New IPEndPoint(IPAddress.IPv6Any, 9150)
                socketAPI1 = New Socket(AddressFamily.InterNetworkV6, SocketType.Stream, ProtocolType.Tcp)
                socketAPI1.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.IPv6Only, 0)        ' Both IP4 and IP6 
            Else
                ipAddr = IPAddress.Loopback
                ipLocalEndPoint = New IPEndPoint(IPAddress.Any, 9150)
                socketAPI1 = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            End If

            socketAPI1.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
            socketAPI1.Bind(ipLocalEndPoint)

            While True

                If (boolShutDown = False) Then

                    Try
                        socketAPI1.Listen(100)

                        While (boolShutDown = False)
                            evntAPIAllDone.Reset()
                            evntCommandDone.Reset()
                            If (boolShutDown = False) Then
                                socketAPI1.BeginAccept(New AsyncCallback(AddressOf AcceptCallback), socketAPI1)
                            End If
                            evntAPIAllDone.WaitOne()
                        End While

                        If (boolShutDown = True) Then
                            'close all POtential connections
                            If (Connected = True) Then
                                Connected = False
                                socketAPI1.Disconnect(Not boolShutDown)
                            End If
                            socketAPI1.Close()
                        End If

                    Catch ex As Exception
                        'if connected then disconnect
                        If (socketAPI1.Connected = True) Then
                            Connected = False
                            socketAPI1.Disconnect(Not boolShutDown)
                        End If
                    End Try

                End If

            End While

        End Sub

        Public Sub AcceptCallback(ByVal ar As IAsyncResult)

            Try

                Dim socketAPI1Listener As Socket = CType(ar.AsyncState, Socket)
                Dim socketAPI1Worker As Socket = socketAPI1Listener.EndAccept(ar)
                Dim state As API1SocketClass = New API1SocketClass()

                ' Get the socket that handles the onnection to the client
                state.workSocket = socketAPI1Worker
                socketAPI1Worker.BeginReceive(state.byteReceiveBuffer, 0, API1SocketClass.BufferSize, 0, New AsyncCallback(AddressOf ReadCallback), state)

            Catch ex As Exception
            End Try

        End Sub     ' end accept callback

        Public Sub ReadCallback(ByVal ar As IAsyncResult)

            Dim content As String = String.Empty
            Dim socketAPI1Worker As Socket = Nothing
            Dim state As API1SocketClass
            Dim iBytesRead As Integer = 0


            Try

                ' Retrieve the state object and the handler socket
                ' from the asynchronous state object.
                state = CType(ar.AsyncState, API1SocketClass)         ' responding to.

                socketAPI1Worker = state.workSocket
                iBytesRead = socketAPI1Worker.EndReceive(ar)

                If (iBytesRead > 0) Then

                    ' There  might be more data, so store the data received so far.

                    state.sbReceivedData.Append(Encoding.ASCII.GetString(state.byteReceiveBuffer, 0, iBytesRead))

                    ' Check for end-of-line tag. If it is not there, read 
                    ' more data.

                    content = state.sbReceivedData.ToString()

                    If (content.IndexOf(vbNewLine) > -1) Then

                        ' All the data has been read from the client.
                        'Send API command for processing
                        Connected = True

                        ' One client's command and answer at a time pass through strAPIMessage.
                        SyncLock evntCommandDone
                            APIToMainIF(content)

                            Send(socketAPI1Worker, strAPIMessage)

                            evntCommandDone.WaitOne()

                            evntAPIAllDone.Set()

                            evntCommandDone.Reset()
                        End SyncLock

                        state.sbReceivedData = New StringBuilder("")
                        socketAPI1Worker.BeginReceive(state.byteReceiveBuffer, 0, API1SocketClass.BufferSize, 0, New AsyncCallback(AddressOf ReadCallback), state)

                    Else

                        ' Not all data received. Get more.
                        socketAPI1Worker.BeginReceive(state.byteReceiveBuffer, 0, API1SocketClass.BufferSize, 0, New AsyncCallback(AddressOf ReadCallback), state)

                    End If

                Else
                    ' The client has closed the connection.
                    socketAPI1Worker.Close()
                End If

            Catch ex As Exception
                Connected = False
                socketAPI1Worker?.Close()
                Exit Sub
            End Try

        End Sub

        Private Sub Send(ByVal API1Socket As Socket, ByVal strMessage As String)
            'REM *************************************************************************
            'REM
            'REM  Send
            'REM
            'REM PURPOSE:send future messages to API1
            'REM ********************************************************************
            Dim byteData As Byte() = Encoding.ASCII.GetBytes(strMessage)

            Try
                ' Begin sending the data to the remote device.
                API1Socket.BeginSend(byteData, 0, byteData.Length, 0, New AsyncCallback(AddressOf SendCallback), API1Socket)
            Catch ex As Exception
            End Try


        End Sub

        Private Sub SendCallback(ByVal ar As IAsyncResult)
            'REM *************************************************************************
            'REM
            'REM  SendCallback
            'REM
            'REM PURPOSE:callback for posting of data to API1
            'REM ********************************************************************
            Try
                Dim API1Socket As Socket = CType(ar.AsyncState, Socket)
            Catch ex As Exception
            End Try

        End Sub
        Private Sub APIToMainIF(ByVal strMessage As String)

            If boolTimeOut = True Then
                strAPIMessage = "API_Timeout" & vbCr
                boolTimeOut = False
            Else
                strAPIMessage = strMessage
            End If

            RaiseEvent evntAPICommandReceived(True)

        End Sub
    End Class
End Module
