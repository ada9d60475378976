Imports System.Runtime.InteropServices
Namespace Icons
Public Class Form1

    Private Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" _
    (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As VariantType) As Integer

    Private Declare Auto Function FindWindow Lib "user32" _
    (<MarshalAs(UnmanagedType.LPTStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPTStr)> ByVal lpWindowName As String) As Integer

    Private Declare Auto Function FindWindowEx Lib "user32" _
    (ByVal hwndParent As Integer, ByVal hwndChildAfter As Integer, _
    <MarshalAs(UnmanagedType.LPTStr)> ByVal lpszClass As String, <MarshalAs(UnmanagedType.LPTStr)> ByVal lpszWindow As String) As Integer

    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Integer

    Private m_lCount As Integer

    Private Const LVM_GETITEMCOUNT As Long = &H1004
    Private Const LVM_SETITEMPOSITION As Long = &H100F
    Private Const LVM_ARRANGE As Int32 = &H1016
    Private Const LVM_GETITEMPOSITION As Long = &H1010
    Private Const PI As Double = 3.14159

    ''' <summary>
    ''' Walks the shell window chain from Progman to its SHELLDLL_DefView child and then to that
    ''' view's SysListView32 child, which holds the desktop icons. A zero handle from any step is
    ''' passed on to the next lookup.
    ''' </summary>
    Private Function GetSysLV() As Integer
        Dim hwnd As Integer
        hwnd = FindWindow("Progman", vbNullString)
        hwnd = FindWindowEx(hwnd, 0, "SHELLDLL_defVIEW", vbNullString)
        Return FindWindowEx(hwnd, 0, "SysListView32", vbNullString)
    End Function

    Private speed
    Private myRand(1000) As Double
    Private clickable As Boolean
    Private pattern
    Private phase

    Private angle
    Private iconX, iconY As Integer

    Private m_udtPoint() As POINTAPI

    Dim hwndListView As Integer

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Places the form 1000 pixels left of the primary screen's origin, so it stays out of view
        ' while its timer runs.
        Me.Location = New Point(-1000, 0)
        hwndListView = GetSysLV()
        ' The item count is read once here. The tick loop uses this stored value, so icons added
        ' later are not moved.
        m_lCount = SendMessage(hwndListView, LVM_GETITEMCOUNT, 0, vbEmpty)

        Randomize()
        speed = 0.06667

        For i = 0 To SendMessage(GetSysLV(), LVM_GETITEMCOUNT, 0, vbEmpty) Step 1
            ' Gives each icon a factor from 1.5 up to 4.5, which pattern 4 uses as that icon's own
            ' bounce rate.
            myRand(i) = Rnd() * 3 + 1.5
        Next

        phase = 0
        ' Starting with clickable True lets the very first press of the button switch the pattern.
        clickable = True
        pattern = 0

        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim i As Integer

        For i = 0 To m_lCount - 1 Step 1

            ' Spreads the icons evenly around a full turn and shifts them all by phase. With 8
            ' icons and phase 0, icon 2 gets 2 * 2 * PI / 8, a quarter turn. An empty desktop
            ' skips the loop, so the division by a zero count never runs.
            angle = (i + phase) * 2 * PI / m_lCount

            If pattern = 0 Then

                ' Circle Layout
                iconX = Math.Cos(angle) * Screen.PrimaryScreen.WorkingArea.Width * 3 / 8 + Screen.PrimaryScreen.WorkingArea.Width / 2 - 30
                iconY = Math.Sin(angle) * Screen.PrimaryScreen.WorkingArea.Height * 3 / 8 + Screen.PrimaryScreen.WorkingArea.Height / 2 - 50

            ElseIf pattern = 1 Then

                ' swirl
                Dim radius = Math.Sin(2 * angle) * 400
                iconX = radius * Math.Cos(angle) + Screen.PrimaryScreen.WorkingArea.Width / 2 - 30
                iconY = radius * Math.Sin(angle) + Screen.PrimaryScreen.WorkingArea.Height / 2 - 50

            ElseIf pattern = 2 Then

                ' Lays the icons out left to right in index order, while y follows a sine wave
                ' that travels as phase grows.
                iconX = i / m_lCount * Screen.PrimaryScreen.WorkingArea.Width + 20
                iconY = Math.Sin(angle) * Screen.PrimaryScreen.WorkingArea.Height / 3 + Screen.PrimaryScreen.WorkingArea.Height / 2 - 40

            ElseIf pattern = 3 Then

                Dim radius = Math.Sin(3 * angle / 2) * Screen.PrimaryScreen.WorkingArea.Height / 2
                Dim rot = angle / 2
                iconX = radius * Math.Cos(rot) + Screen.PrimaryScreen.WorkingArea.Width / 2 - 30
                iconY = radius * Math.Sin(rot) + Screen.PrimaryScreen.WorkingArea.Height / 2 + 20

            ElseIf pattern = 4 Then

                iconX = i / m_lCount * Screen.PrimaryScreen.WorkingArea.Width + 20
                ' Each icon bounces above a baseline at three quarters of the height, at its own
                ' rate taken from myRand.
                iconY = -1 * Math.Abs(Math.Sin(angle * m_lCount / myRand(i))) * Screen.PrimaryScreen.WorkingArea.Height / 2 + Screen.PrimaryScreen.WorkingArea.Height / 1.33 - 40

            ElseIf pattern = 5 Then

                ' A sine in x and a double-frequency sine in y trace a figure-eight.
                iconX = Math.Sin(angle) * Screen.PrimaryScreen.WorkingArea.Width / 3 + Screen.PrimaryScreen.WorkingArea.Width / 2
                iconY = Math.Sin(2 * angle) * Screen.PrimaryScreen.WorkingArea.Height / 3 + Screen.PrimaryScreen.WorkingArea.Height / 2 - 50

            ElseIf pattern = 6 Then

                iconX = Math.Cos(angle / 3) * Screen.PrimaryScreen.WorkingArea.Width / 3 + Screen.PrimaryScreen.WorkingArea.Width / 2 + 20
                iconY = Math.Sin(angle) * Screen.PrimaryScreen.WorkingArea.Height / 3 + Screen.PrimaryScreen.WorkingArea.Height / 2 - 50

            End If

            ' I need to set the position on each loop, otherwise it only moves a few big lumps

            SendMessage(hwndListView, LVM_SETITEMPOSITION, i, iconX + iconY * 65536)

        Next

        ' Each tick advances every icon by speed, which is a fraction of the spacing between
        ' neighbouring icons.
        phase += speed

        ' Key code 1 is the left mouse button, and a zero result means it is up, which re-arms
        ' clickable. Phase wraps back to 0 only while the button is up.
        If GetAsyncKeyState(&H1) = 0 Then
            clickable = True
            If phase > 1000000 Then
                phase = 0
            End If
        Else
            ' clickable makes the pattern change once per press rather than on every tick the
            ' button is held. The pattern cycles through 0 to 6 and then back to 0.
            If clickable Then
                pattern += 1

                If pattern = 7 Then
                    pattern = 0
                End If
            End If
            clickable = False
        End If

    End Sub
End Class
End Namespace
