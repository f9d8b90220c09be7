' Stand-in for the USB missile launcher, which these machines do not have.
' "mono Launcher.exe PATH" plugs it in: it creates PATH, the launcher's device node, and prints each
' report written to it (a report-ID byte, then eight data bytes; the command is the third byte) as
' the move it commands. Ctrl+C (or kill) unplugs it: PATH is deleted.
Module Launcher

    Private ReadOnly moves As String() = {"DOWN", "UP", "LEFT", "RIGHT", "FIRE"}

    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.Error.WriteLine("usage: mono Launcher.exe PATH")
            Return 2
        End If
        Dim unplug As Mono.Unix.UnixSignal() = {New Mono.Unix.UnixSignal(Mono.Unix.Native.Signum.SIGINT), New Mono.Unix.UnixSignal(Mono.Unix.Native.Signum.SIGTERM)}
        Using node As New FileStream(args(0), FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite Or FileShare.Delete)
            Console.WriteLine("Launcher plugged in at " & args(0))
            Dim report(8) As Byte
            Dim filled As Integer = 0
            Do Until unplug.Any(Function(signal) signal.IsSet)
                Dim count As Integer = node.Read(report, filled, report.Length - filled)
                filled += count
                If filled = report.Length Then
                    Console.WriteLine(ftnMove(report(2)))
                    filled = 0
                ElseIf count = 0 Then
                    Threading.Thread.Sleep(10)
                End If
            Loop
        End Using
        File.Delete(args(0))
        Console.WriteLine("Launcher unplugged")
        Return 0
    End Function

    Function ftnMove(command As Byte) As String
        Dim names As New List(Of String)
        For bit As Integer = 0 To moves.Length - 1
            If (command And (1 << bit)) <> 0 Then names.Add(moves(bit))
        Next
        Return If(names.Count = 0, "STOP", String.Join("+", names))
    End Function

End Module
