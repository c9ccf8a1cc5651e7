''' <summary>
''' Runs the README's start command, the host with the scripts, on the given typed lines, and returns
''' what it printed. Each run is a fresh game.
''' </summary>
Friend Module StartCommand
    Function Play(ParamArray lines As String()) As String
        Dim start As New ProcessStartInfo("mono", "ScriptHook.exe GaltaLia.dll") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False,
            .RedirectStandardInput = True, .RedirectStandardOutput = True}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using host As Process = Process.Start(start)
            host.StandardInput.WriteLine(String.Join(vbLf, lines))
            host.StandardInput.Close()
            Dim output As String = host.StandardOutput.ReadToEnd()
            host.WaitForExit()
            Return output
        End Using
    End Function

    Function Repeat(ByVal line As String, ByVal times As Integer) As String
        Return String.Join(vbLf, Enumerable.Repeat(line, times))
    End Function

    ''' <summary>What the n-th typed command (counted from 1) printed.</summary>
    Function After(ByVal output As String, ByVal command As String, Optional ByVal n As Integer = 1) As String
        Dim parts As String() = output.Split(New String() {"> " & command & vbLf}, StringSplitOptions.None)
        Return parts(n).Split(New String() {vbLf & "> "}, StringSplitOptions.None)(0)
    End Function

    ''' <summary>The status line of a thing, in the in-process world.</summary>
    Function Line(ByVal thing As Object) As String
        Return Host.Status().Split(New Char() {ChrW(10), ChrW(13)}, StringSplitOptions.RemoveEmptyEntries).
            FirstOrDefault(Function(l) l.StartsWith("STATUS: " & thing.ToString() & " ") OrElse l.StartsWith("STATUS: player " & thing.ToString() & " "))
    End Function
End Module
