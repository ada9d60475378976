' Runs the repository's programs with mono, as the README does, and collects what they print.
Friend Module Programs
    ''' <summary>
    ''' Goes four folders up from the test output folder, such as bin/Debug/&lt;framework&gt;/, to
    ''' reach the repository root.
    ''' </summary>
    Friend ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))

    Friend Function Start(program As String, folder As String, env As Dictionary(Of String, String), lines As List(Of String)) As Process
        Dim info As New ProcessStartInfo("mono", Path.Combine(Root, program)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = folder}
        For Each pair In env
            ' A Nothing value deletes the variable instead of setting it, so the child does not
            ' inherit it.
            If pair.Value Is Nothing Then info.EnvironmentVariables.Remove(pair.Key) Else info.EnvironmentVariables(pair.Key) = pair.Value
        Next
        Dim proc = Process.Start(info)
        ' Both streams share this handler. The lock is needed because the events arrive on other
        ' threads while tests read the list. Nothing data marks the end of a stream.
        Dim collect As DataReceivedEventHandler = Sub(sender, e)
                                                      If e.Data Is Nothing Then Return
                                                      SyncLock lines
                                                          lines.Add(e.Data)
                                                      End SyncLock
                                                  End Sub
        AddHandler proc.OutputDataReceived, collect
        AddHandler proc.ErrorDataReceived, collect
        ' Reading starts only after the handlers are attached, so no early line is lost.
        proc.BeginOutputReadLine()
        proc.BeginErrorReadLine()
        Return proc
    End Function
End Module
