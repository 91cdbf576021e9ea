' Each test runs the built program under Mono as a user does, from a copy of its folder, on the X
' display and window manager that the test command starts, and reads the result off the screen,
' the settings files and the processes.
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Xunit

Public Class ProgramTests
    Implements IDisposable

    Const ExeName = "ODpattern-OD auto tool - final - V3.exe"
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder, and ProgramIds
    ''' can tell this test's processes by that path.
    ''' </summary>
    ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "pattern-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' With the trailing slash trimmed, tests/bin/Debug/net48 has Parent Debug, and four
        ' Parents up is the repository root, so the program is copied from src/bin/Debug/net48.
        Dim built = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)) ' tests/bin/<configuration>/net48
        Dim program = Path.Combine(built.Parent.Parent.Parent.Parent.FullName, "src", "bin", built.Parent.Name, "net48")
        Directory.CreateDirectory(dir)
        For Each f In Directory.GetFiles(program)
            File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        ' Each test starts from these known settings, with the window saved at Saved (100, 80) and
        ' 526 by 448.
        WriteIni("Settinglo.ini", "X=" & Saved.X, "Y=" & Saved.Y, "Xsize=526", "Ysize=448", "Judge=7")
        WriteIni("Setting.ini", "Start=40", "OD=255", "Target=200", "ODL=30", "Color=0", "Time=500")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Any process still running from the folder is killed, including one the program
        ' restarted, which the test holds no handle to; ArgumentException means it ended after
        ' pgrep listed it.
        For Each id In ProgramIds()
            Try
                Using p = Process.GetProcessById(id)
                    p.Kill()
                    p.WaitForExit(60000)
                End Using
            Catch ended As ArgumentException
            End Try
        Next
        ' This runs only after the kills, so no running program is left using the folder's files.
        Directory.Delete(dir, True)
    End Sub

    Sub WriteIni(name As String, ParamArray lines As String())
        ' Lines are joined with LF under a [Condition] section, with a final LF.
        File.WriteAllText(Path.Combine(dir, name), "[Condition]" & vbLf & String.Join(vbLf, lines) & vbLf)
    End Sub

    ' A new Setting.ini whose write time is the given seconds on from the last, so the program sees a change.
    Sub Reload(later As Integer, ParamArray lines As String())
        Dim setting = Path.Combine(dir, "Setting.ini")
        ' The time is read before the new write replaces it, so it is the previous write time plus
        ' later seconds, however quickly the write happens.
        Dim written = File.GetLastWriteTime(setting).AddSeconds(later)
        WriteIni("Setting.ini", lines)
        File.SetLastWriteTime(setting, written)
    End Sub

    Function Start() As Process
        ' The path is quoted because the file name has spaces; running in the folder makes the
        ' program find its ini files there, and the environment has Mono take assemblies and
        ' native libraries from the copy.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(dir, ExeName) & """") With {.UseShellExecute = False, .WorkingDirectory = dir}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("MONO_PATH") = dir
        info.EnvironmentVariables("LD_LIBRARY_PATH") = dir
        Return Process.Start(info)
    End Function

    Shared Function Run(file As String, args As String) As String
        Dim info As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("LC_ALL") = "C.UTF-8"
        Using p = Process.Start(info)
            ' Output is read to its end before WaitForExit, so a child that fills the pipe cannot
            ' block both sides.
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return out
        End Using
    End Function

    ' Every process running the program from this test's folder, the one a restart starts too.
    Function ProgramIds() As Integer()
        ' pgrep -f matches the whole command line, which holds the unique folder path; no output
        ' gives an empty array.
        Return Run("pgrep", "-f " & dir).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(AddressOf Integer.Parse).ToArray()
    End Function

    Shared Function WaitFor(Of T)(read As Func(Of T), ok As Func(Of T, Boolean), what As String) As T
        ' It reads at least once and then polls every 50 ms for up to 60 s, failing with the last
        ' value seen; the value it returns is the one that passed.
        Dim clock = Stopwatch.StartNew()
        Dim value = read()
        While Not ok(value) AndAlso clock.Elapsed.TotalSeconds < 60
            Thread.Sleep(50)
            value = read()
        End While
        Assert.True(ok(value), what & "; last seen: " & value.ToString())
        Return value
    End Function

    ' The screen rectangle of a window named name (its client area) and the origin of its frame.
    Shared Function Place(name As String) As Tuple(Of Rectangle, Point)
        ' A tree line such as "Pattern": (...) 380x260+5+25 +155+145 gives the rectangle (155,
        ' 145, 380, 260) and frame origin (155 − 5, 145 − 25) = (150, 120); only the first
        ' matching window is used.
        Dim m = Regex.Match(Run("xwininfo", "-root -tree"), """" & name & """: \(.*\)\s+(\d+)x(\d+)\+(-?\d+)\+(-?\d+)\s+\+(-?\d+)\+(-?\d+)")
        If Not m.Success Then Return Nothing
        Dim n = Enumerable.Range(1, 6).Select(Function(i) CInt(m.Groups(i).Value)).ToArray()
        Return Tuple.Create(New Rectangle(n(4), n(5), n(0), n(1)), New Point(n(4) - n(2), n(5) - n(3)))
    End Function

    ' The place in the Settinglo.ini that each test starts with.
    Shared ReadOnly Saved As New Point(100, 80)

    Shared Function WaitForWindow(frame As Point) As Rectangle
        ' It waits until the window exists and its frame origin equals frame, then returns the
        ' client rectangle.
        Return WaitFor(Function() Place("Pattern"), Function(w) w IsNot Nothing AndAlso w.Item2 = frame, "the Pattern window at " & frame.ToString()).Item1
    End Function

    Shared Function Pixel(at As Point) As Color
        Using shot As New Bitmap(1, 1), g = Graphics.FromImage(shot)
            g.CopyFromScreen(at, Point.Empty, New Size(1, 1))
            Return Color.FromArgb(shot.GetPixel(0, 0).ToArgb())
        End Using
    End Function

    Shared Sub WaitForColour(at As Point, r As Integer, g As Integer, b As Integer)
        Dim want = Color.FromArgb(r, g, b)
        WaitFor(Function() Pixel(at), Function(c) c = want, "colour " & want.ToString())
    End Sub

    Shared Function Inside(window As Rectangle) As Point
        ' It samples 40 pixels right of and below the client area's top-left corner.
        Return window.Location + New Size(40, 40)
    End Function

    <Fact>
    Public Sub StartOpensTheWindowAtTheSavedPlaceAndSize()
        WriteIni("Settinglo.ini", "X=150", "Y=120", "Xsize=400", "Ysize=300", "Judge=0")
        Start()
        Dim window = WaitForWindow(New Point(150, 120))
        ' For a saved size of 400 by 300, the width must be 380 to 400 and the height 260 to 300.
        Assert.InRange(window.Width, 400 - 20, 400)
        Assert.InRange(window.Height, 300 - 40, 300)
    End Sub

    <Fact>
    Public Sub PatternShowsStartThenTargetInGreyOverAndOver()
        Start()
        Dim at = Inside(WaitForWindow(Saved))
        ' Each wait starts only after the one before has matched, so the levels must show in this
        ' order: 40, 200, then 40 and 200 again.
        For Each level In {40, 200, 40, 200}
            WaitForColour(at, level, level, level)
        Next
    End Sub

    <Fact>
    Public Sub ChangedSettingIsTakenUpWithoutRestart()
        Start()
        Dim at = Inside(WaitForWindow(Saved))
        WaitForColour(at, 40, 40, 40)
        Reload(1, "Start=90", "OD=255", "Target=150", "ODL=30", "Color=0", "Time=500")
        WaitForColour(at, 90, 90, 90)
        WaitForColour(at, 150, 150, 150)
        ' A save ten seconds on is a change too, though its time ends in the same digit.
        Reload(10, "Start=60", "OD=255", "Target=150", "ODL=30", "Color=0", "Time=500")
        WaitForColour(at, 60, 60, 60)
    End Sub

    <Fact>
    Public Sub RecordSavesThePlaceAndRestartsThere()
        Dim first = Start()
        WaitForWindow(Saved)
        ' wmctrl's -e takes gravity,x,y,width,height; the two -1s keep the size and only move the
        ' frame to (250, 160).
        Run("wmctrl", "-r Pattern -e 0,250,160,-1,-1")
        WaitForWindow(New Point(250, 160))
        ' The button has its own X window, found by its name in the tree.
        Dim button = WaitFor(Function() Place("記錄"), Function(b) b IsNot Nothing, "the 記錄 button").Item1
        ' It clicks the button's centre, found with integer halves of its size.
        Run("xdotool", String.Format("mousemove {0} {1} click 1", button.X + button.Width \ 2, button.Y + button.Height \ 2))
        Assert.True(first.WaitForExit(60000), "the first process ends")
        ' Joining the lines with | makes the file match only with exactly these six lines: the
        ' moved place, with every other value as written at the start.
        Assert.Equal("[Condition]|X=250|Y=160|Xsize=526|Ysize=448|Judge=7", String.Join("|", File.ReadAllLines(Path.Combine(dir, "Settinglo.ini"))))
        ' After the first process ends, exactly one process from the folder must be left, the
        ' restarted one.
        WaitFor(Function() ProgramIds(), Function(ids) ids.Length = 1, "the restarted process")
        WaitForWindow(New Point(250, 160))
    End Sub

    <Fact>
    Public Sub ClosingTheWindowEndsTheProcess()
        Dim program = Start()
        WaitForWindow(Saved)
        ' wmctrl -c asks the window manager to close the window as a user would.
        Run("wmctrl", "-c Pattern")
        Assert.True(program.WaitForExit(60000), "the process ends")
    End Sub

    <Fact>
    Public Sub ColourPicksTheChannelsAndAnyOtherKeepsThePreviousLevels()
        WriteIni("Setting.ini", "Start=40", "OD=255", "Target=200", "ODL=30", "Color=7", "Time=300")
        Start()
        Dim at = Inside(WaitForWindow(Saved))
        ' The test command's X server has a white root, so black is the program's own first drawing.
        WaitForColour(at, 0, 0, 0)
        Reload(1, "Start=40", "OD=255", "Target=200", "ODL=30", "Color=1", "Time=300")
        WaitForColour(at, 40, 0, 0)
        Reload(1, "Start=40", "OD=255", "Target=200", "ODL=30", "Color=2", "Time=300")
        WaitForColour(at, 0, 40, 0)
        Reload(1, "Start=40", "OD=255", "Target=200", "ODL=30", "Color=3", "Time=300")
        WaitForColour(at, 0, 0, 40)
        ' Time is still read, so a Start level held for 2 s shows that this load was taken up.
        Reload(1, "Start=90", "OD=255", "Target=150", "ODL=30", "Color=9", "Time=3000")
        Dim held = Stopwatch.StartNew()
        ' The timer restarts each time the pixel is not (0, 0, 40), so the wait passes only after
        ' that colour has held for 2 s without a break.
        WaitFor(Function() Pixel(at), Function(c)
                                          If c <> Color.FromArgb(0, 0, 40) Then held.Restart()
                                          Return held.Elapsed.TotalSeconds >= 2
                                      End Function, "the previous Start level held")
    End Sub
End Class
