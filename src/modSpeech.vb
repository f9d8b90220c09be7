' Speaks status phrases and acts on three spoken commands. subTextToSpeech speaks text locally or,
' when boolMaster is set, sends it on as a command; the Mute menu silences both.
' subStartSpeechRecognition loads a grammar of the words friend, zombie and autofire into the
' shared recognizer. reco_SpeechRecognized acts on whichever of those words is heard, updating
' globals and the main form.
Imports System.Speech.Synthesis
Imports System.Speech.Recognition
Imports System.Speech.Recognition.SrgsGrammar

Module modSpeech
    Public Sub subTextToSpeech(ByVal strText As String)
        On Error Resume Next
        ' One synthesizer, made on the first phrase, speaks them all.
        Static synthesizer As New SpeechSynthesizer()
        If Not frmGotAMissile.mnuMute.Checked Then ' disable voice if MUTE selected 
            If boolMaster Then
                ftnGotABotSendCommands("transmit play phrase '" & strText & "'", 3000)
            Else
                synthesizer.SpeakAsync(strText)
            End If
        End If

    End Sub

    ''' <summary>
    ''' WithEvents lets reco_SpeechRecognized handle this recognizer's events.
    ''' </summary>
    Private WithEvents reco As New SpeechRecognizer

    Public Sub subStartSpeechRecognition()
        On Error Resume Next

        Dim srgs As New SrgsDocument()
        Dim missilenames As New SrgsRule("missile")
        Dim options As New SrgsOneOf("friend", "zombie", "autofire")
        missilenames.Add(options)
        srgs.Rules.Add(missilenames)
        ' The root rule matches exactly one of the three words, so a recognized result's text is
        ' one of the Case values below.
        srgs.Root = missilenames
        reco.LoadGrammar(New Grammar(srgs))

    End Sub

    Private Sub reco_SpeechRecognized(ByVal sender As Object, ByVal e As RecognitionEventArgs) Handles reco.SpeechRecognized
        On Error Resume Next

        Select Case e.Result.Text
            Case ("friend")
                boolFriend = True
                frmGotAMissile.ToolStripStatusLabel2.Text = "Friend"
            Case ("zombie")
                boolFriend = False
                frmGotAMissile.ToolStripStatusLabel2.Text = "Intruder"
            Case ("autofire")
                ' Each "autofire" flips the flag, so saying it twice restores the first state.
                boolAutoFire = Not boolAutoFire
                frmGotAMissile.mnuAutoFireEnable.Checked = boolAutoFire

                frmGotAMissile.subWait(500)
                If boolAutoFire Then
                    subTextToSpeech("Auto fire is enabled")
                Else
                    If Not frmGotAMissile.mnuMute.Checked Then subTextToSpeech("Auto fire is disabled")
                End If
        End Select

    End Sub

End Module
