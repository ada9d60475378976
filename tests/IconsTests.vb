''' <summary>
''' Starts App.exe under mono with DESKTOP_ICONS giving the icon count and LD_LIBRARY_PATH pointing
''' at stubs/user32, then reads the "icon i x y" lines it prints for each icon on each tick.
''' WaitForLines polls until enough of those lines arrive, LastTick picks out the newest complete
''' tick, and Click presses the left button with xdotool. The tests check three things: the first
''' tick puts the icons on an ellipse, the second press spreads them along a sine, and seven presses
''' bring back the ellipse. The expected positions come from the primary screen's working area.
''' </summary>
Public Class IconsTests
    Private Const PI As Double = 3.14159
    Private ReadOnly W As Integer = Screen.PrimaryScreen.WorkingArea.Width
    Private ReadOnly H As Integer = Screen.PrimaryScreen.WorkingArea.Height

    Private Function StartIcons(icons As String, lines As List(Of String)) As Process
        Return Start("src/bin/Debug/net48/App.exe", Root, New Dictionary(Of String, String) From {
            {"DESKTOP_ICONS", icons}, {"LD_LIBRARY_PATH", Path.Combine(Root, "stubs/user32")}}, lines)
    End Function

    ' The position lines printed so far; Mono and GTK may print warnings among them.
    Private Shared Function Snapshot(lines As List(Of String)) As String()
        SyncLock lines
            Return lines.Where(Function(l) l.StartsWith("icon ")).ToArray()
        End SyncLock
    End Function

    ' The positions of the last tick that moved all n icons, as (x, y).
    Private Shared Function LastTick(lines As List(Of String), n As Integer) As Point()
        ' Gives the ticks after the last click time to be printed before the snapshot is taken.
        Thread.Sleep(300)
        Dim seen = Snapshot(lines)
        ' Searches backwards from n lines before the end, so the tick found has all n lines after
        ' it. With 10 lines and n = 4 the search starts at index 6, which skips a tick still being
        ' printed at indices 8 and 9.
        Dim first = Array.FindLastIndex(seen, seen.Length - n, Function(l) l.StartsWith("icon 0 "))
        ' Splits each line into "icon", the index, x and y, so fields 2 and 3 are the position.
        Return seen.Skip(first).Take(n).Select(Function(l) l.Split(" "c)).Select(Function(p) New Point(CInt(p(2)), CInt(p(3)))).ToArray()
    End Function

    Private Shared Sub Click()
        For Each action In {"mousedown 1", "mouseup 1"}
            Process.Start("xdotool", action).WaitForExit()
            Thread.Sleep(200)
        Next
    End Sub

    Private Shared Sub WaitForLines(lines As List(Of String), count As Integer)
        For tries = 1 To 600
            If Snapshot(lines).Length >= count Then Return
            Thread.Sleep(100)
        Next
        ' Gives up after 600 tries of 100 ms, about a minute, and puts everything printed into the
        ' message.
        Throw New TimeoutException(String.Join(vbLf, lines.ToArray()))
    End Sub

    <Fact>
    Public Sub FirstTickPlacesTheIconsOnTheCircle()
        Dim lines As New List(Of String)
        Using proc = StartIcons("4", lines)
            WaitForLines(lines, 4)
            proc.Kill()
        End Using
        Dim seen = Snapshot(lines)
        For i = 0 To 3
            Dim phase = i * 2 * PI / 4
            ' Assigning to Integer rounds the Double. For i = 1 the phase is PI/2, so x is about
            ' W/2 - 30 and y is 3H/8 + H/2 - 50.
            Dim x As Integer = Math.Cos(phase) * W * 3 / 8 + W / 2 - 30
            Dim y As Integer = Math.Sin(phase) * H * 3 / 8 + H / 2 - 50
            Assert.Equal($"icon {i} {x} {y}", seen(i))
        Next
    End Sub

    <Fact>
    Public Sub EachLeftButtonPressMovesOnOnePatternAndTheSeventhBringsBackTheCircle()
        Dim lines As New List(Of String)
        Using proc = StartIcons("4", lines)
            WaitForLines(lines, 4)
            Click()
            Click()
            Dim spread = LastTick(lines, 4)
            For i = 0 To 3
                ' i / 4 is a Double division, so icon 2 expects W/2 + 20.
                Assert.Equal(CInt(i / 4 * W + 20), spread(i).X)
            Next
            ' Neighbours are a quarter turn apart on the sine y = sin(phase) * H / 3 + H / 2 - 40.
            For i = 0 To 2
                ' Turns each y back into its sine value. Values a quarter turn apart are a sine
                ' and a cosine, so their squares add to about 1, and the range allows for integer
                ' rounding.
                Dim a = (spread(i).Y - H / 2 + 40) / (H / 3), b = (spread(i + 1).Y - H / 2 + 40) / (H / 3)
                Assert.InRange(a * a + b * b, 0.98, 1.02)
            Next
            ' Five more presses make seven in all.
            For presses = 1 To 5
                Click()
            Next
            For Each icon In LastTick(lines, 4)
                ' Scales each position onto the unit circle using the ellipse centre and radii
                ' from the first test.
                Dim a = (icon.X - W / 2 + 30) / (W * 3 / 8), b = (icon.Y - H / 2 + 50) / (H * 3 / 8)
                Assert.InRange(a * a + b * b, 0.98, 1.02)
            Next
            proc.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub WithNoIconsNothingMovesAndNothingFails()
        Dim lines As New List(Of String)
        ' Passing Nothing makes Start remove DESKTOP_ICONS from the inherited environment.
        Using proc = StartIcons(Nothing, lines)
            Thread.Sleep(3000)
            Assert.False(proc.HasExited)
            proc.Kill()
        End Using
        Assert.DoesNotContain(lines, Function(l) l.StartsWith("icon") OrElse l.Contains("Exception"))
    End Sub
End Class
