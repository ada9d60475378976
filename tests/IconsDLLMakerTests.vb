''' <summary>
''' Runs IconsDLLMaker under mono in a fresh temp folder that holds a copy of icons.cobra plus files
''' whose text is their own name, and checks its exit code and output. With stubs/cobra first on
''' PATH it must succeed, and the icons.dll it writes must carry only a.png and b.png as resources,
''' so c.PNG and d.txt are skipped. With only system folders on PATH it must fail and print a line
''' mentioning tips.
''' </summary>
Public Class IconsDLLMakerTests
    Private Shared Function RunIn(folder As String, path As String, lines As List(Of String)) As Integer
        Using proc = Start("src/IconsDLLMaker/bin/Debug/net48/IconsDLLMaker.exe", folder, New Dictionary(Of String, String) From {{"PATH", path}}, lines)
            proc.WaitForExit()
            Return proc.ExitCode
        End Using
    End Function

    Private Shared Function NewFolder(ParamArray names As String()) As String
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        File.Copy(Path.Combine(Root, "icons/icons.cobra"), Path.Combine(folder, "icons.cobra"))
        For Each name In names
            File.WriteAllText(Path.Combine(folder, name), name)
        Next
        Return folder
    End Function

    <Fact>
    Public Sub EmbedsEachDotPngFileOfTheFolderInIconsDll()
        Dim folder = NewFolder("a.png", "b.png", "c.PNG", "d.txt")
        Dim lines As New List(Of String)
        Assert.Equal(0, RunIn(folder, Path.Combine(Root, "stubs/cobra") & ":" & Environment.GetEnvironmentVariable("PATH"), lines))
        Dim names = Assembly.Load(File.ReadAllBytes(Path.Combine(folder, "icons.dll"))).GetManifestResourceNames()
        Array.Sort(names)
        Assert.Equal({"a.png", "b.png"}, names)
    End Sub

    <Fact>
    Public Sub WithoutTheCompilerItPrintsTipsAndFails()
        Dim lines As New List(Of String)
        Assert.NotEqual(0, RunIn(NewFolder("a.png"), "/usr/bin:/bin", lines))
        Assert.Contains(lines, Function(l) l.Contains("tips"))
    End Sub
End Class
