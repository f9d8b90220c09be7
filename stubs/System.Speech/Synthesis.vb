' Stand-in for the Windows speech synthesizer: each phrase is written as a line to standard output
' and handed to Debian's espeak-ng, where it is installed, without waiting for it.
Namespace System.Speech.Synthesis

    Public Class SpeechSynthesizer
        Public Sub SpeakAsync(textToSpeak As String)
            Console.WriteLine(textToSpeak)
            Try
                Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("espeak-ng", """" & textToSpeak.Replace("""", "") & """") With {.UseShellExecute = False})
            Catch ex As ComponentModel.Win32Exception
                ' no espeak-ng: the line above is all there is
            End Try
        End Sub
    End Class

End Namespace
