Module modAPICommands
    'REM Module NAME: modAPICommands
    'REM
    'REM PROJECT: Got A Missile
    'REM
    'REM PURPOSE: Entry point for APICommand
    'REM
    'REM DESCRIPTION: Main header and entry point for processing API command
    'REM              Checks for proper syntax and performs function
    'REM              get face
    'REM              search
    'REM              stop
    'REM              turn
    'REM              tilt
    'REM              fire
    'REM              help
    'REM
    'REM FUNCTIONS:
    'REM    ftnAPICommands
    'REM
    'REM MODIFICATION HISTORY:
    'REM
    'REM DATE:     REV LETTER:    DESCRIPTION:
    'REM 1/11/13     original

    Function ftnAPICommands(ByVal strAPIMessage As String) As String
        On Error Resume Next

        Dim i As Integer
        Dim strMessage() As String

        ' Parse out message so that only 1st word (command) is checked

        strMessage = strAPIMessage.Split(vbNewLine)
        strAPIMessage = strMessage(0)       ' Just keep the 1st line
        frmGotAMissile.ToolStripApiStatus.Text = "API: " & strAPIMessage

        strAPIMessage = strAPIMessage & vbNewLine & "* " & vbNewLine & "* " & vbNewLine & "* " & _
            vbNewLine & "* " & vbNewLine & "* " & vbNewLine & "* " & vbNewLine & "* "

        strMessage = strAPIMessage.Split(vbNewLine)   ' break off new line
        strMessage = strMessage(0).Split(" ")       ' break off spaces

        ' IF we timed-out, we are done -- Failsafe Mode
        If strMessage(0) = "API_Timeout" Then

            strAPIMessage = "API Timeout" & vbNewLine & "PLEASE LOGIN"

        ElseIf strMessage(0) = "" Then

            strAPIMessage = "OK"

        ElseIf strMessage(0) = "get" AndAlso strMessage(1) = "face" Then

            'Video_Tracking
            strAPIMessage = ""                                  ' Return face track coordinate (or not)
            For i = 0 To UBound(tfcFaceCoordinate)
                strAPIMessage = strAPIMessage & tfcFaceCoordinate(i).X.ToString & " " & tfcFaceCoordinate(i).Y.ToString & vbNewLine
            Next i
            strAPIMessage = strAPIMessage & "OK"

        ElseIf strMessage(0) = "search" Then

            boolSearch = True
            strAPIMessage = "OK"

        ElseIf strMessage(0) = "stop" Then

            boolSearch = False
            strAPIMessage = "OK"

        ElseIf strMessage(0) = "turn" Then

            frmGotAMissile.subTurn(Val(strMessage(1)) * 60)
            strAPIMessage = "OK"

        ElseIf strMessage(0) = "tilt" Then

            frmGotAMissile.subTilt(-Val(strMessage(1)) * 200)
            strAPIMessage = "OK"

        ElseIf strMessage(0) = "fire" Then

            ReadAndWriteToDevice(2, 16)
            strAPIMessage = "OK"

        ElseIf strMessage(0) = "help" Or strMessage(0) = "?" Then

            strAPIMessage = "VALID COMMANDS :" & vbNewLine
            strAPIMessage = strAPIMessage & "  " & vbNewLine
            strAPIMessage = strAPIMessage & "    get face" & vbNewLine
            strAPIMessage = strAPIMessage & "    search" & vbNewLine
            strAPIMessage = strAPIMessage & "    stop" & vbNewLine
            strAPIMessage = strAPIMessage & "    turn xx" & vbNewLine        ' deg/sec
            strAPIMessage = strAPIMessage & "    tilt xx" & vbNewLine        ' /sec
            strAPIMessage = strAPIMessage & "    fire" & vbNewLine
            strAPIMessage = strAPIMessage & "OK"

        Else

            strAPIMessage = "ERROR  UNRECOGNIZED COMMAND"

        End If

        strAPIMessage = strAPIMessage & " >"

        Return (strAPIMessage)

    End Function

End Module
