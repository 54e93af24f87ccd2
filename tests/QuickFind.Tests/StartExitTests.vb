Imports System.IO
Imports System.Threading

''' <summary>
''' QuickFind.exe started as its user starts it, in a process of its own (it ends
''' with End), driven through its window with xdotool.
''' </summary>
Public Class StartExitTests
    Inherits ProgramTest

    Private ReadOnly Home As String = Path.Combine(Root, "start-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Config As String = Path.Combine(Home, "config", "QuickFind")

    ''' <summary>
    ''' The visible windows titled QuickFind that were not there before: the tests' own main window
    ''' shares the display.
    ''' </summary>
    Private Function NewWindows(ByVal Before As String) As String
        Return String.Join(vbLf, Xdotool("search --onlyvisible --name ^QuickFind$").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Except(Before.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)))
    End Function

    Private Function Start(Optional ByVal Args As String = "") As Process
        Directory.CreateDirectory(Path.Combine(Home, "Desktop"))
        Dim Info As New ProcessStartInfo("mono", """" & Application.ExecutablePath & """ " & Args)
        Info.UseShellExecute = False
        Info.RedirectStandardError = True
        Info.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(Home, "config")
        Info.EnvironmentVariables("XDG_DESKTOP_DIR") = Path.Combine(Home, "Desktop")
        Info.EnvironmentVariables("TMPDIR") = Home
        Return Process.Start(Info)
    End Function

    Private Function Xdotool(ByVal Args As String) As String
        Dim Info As New ProcessStartInfo("xdotool", Args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using P As Process = Process.Start(Info)
            Dim Output As String = P.StandardOutput.ReadToEnd()
            P.WaitForExit()
            Return Output.Trim()
        End Using
    End Function

    Private Sub WaitFor(ByVal Done As Func(Of Boolean))
        For i As Integer = 1 To 300
            If Done() Then Exit Sub
            Thread.Sleep(100)
        Next
        Assert.True(Done())
    End Sub

    <Fact>
    Public Sub StartIndexesTheDesktopAndFileExitSavesBoundsAndCache()
        Directory.CreateDirectory(Path.Combine(Home, "Desktop"))
        MakeLink(Path.Combine(Home, "Desktop", "Notes.lnk=txt"))
        Dim Before As String = Xdotool("search --onlyvisible --name ^QuickFind$")
        Using App As Process = Start()
            WaitFor(Function() File.Exists(Path.Combine(Config, "Cache.qch")))
            ' The program may be writing Settings.xml while it is read.
            WaitFor(Function() Enumerable.Range(0, 5).All(Function(View) File.ReadAllText(Path.Combine(Config, "Settings.xml")).Contains("<CustomView" & View & ">")))
            ' A message box closed before the exit ("No dead links found.") must not throw after End.
            Xdotool("windowfocus --sync " & NewWindows(Before) & " key F4")
            WaitFor(Function() NewWindows(Before).Contains(vbLf))
            Xdotool("key Return")
            WaitFor(Function() Not NewWindows(Before).Contains(vbLf))
            FileExit(Before)
            Assert.True(App.WaitForExit(20000))
            Assert.DoesNotContain("Unhandled Exception", App.StandardError.ReadToEnd())
        End Using
        AssertBoundsAndCacheSaved()
    End Sub

    <Fact>
    Public Sub ExitDuringAnUpdateWaitsForItThenSavesBoundsAndCache()
        ' A pipe named like a link holds the index until something is written to it; the link in the
        ' subfolder comes after it, where the update sees that it is to stop.
        Directory.CreateDirectory(Path.Combine(Home, "Desktop", "Sub"))
        MakeLink(Path.Combine(Home, "Desktop", "Sub", "Notes.lnk=txt"))
        Dim Slow As String = Path.Combine(Home, "Desktop", "Slow.lnk")
        Process.Start("mkfifo", """" & Slow & """").WaitForExit()
        Dim Before As String = Xdotool("search --onlyvisible --name ^QuickFind$")
        Using App As Process = Start()
            FileExit(Before)
            Assert.False(App.WaitForExit(2000))
            ' Opened and closed for writing, the pipe gives the update an empty file.
            File.OpenWrite(Slow).Dispose()
            Assert.True(App.WaitForExit(20000))
        End Using
        AssertBoundsAndCacheSaved()
    End Sub

    ''' <summary>
    ''' File > Exit, clicked where the menu bar and the File menu show it.
    ''' </summary>
    Private Sub FileExit(ByVal Before As String)
        Dim Window As String = ""
        WaitFor(Function()
                    Window = NewWindows(Before)
                    Return Window <> ""
                End Function)
        Dim Geometry() As String = Xdotool("getwindowgeometry --shell " & Window).Split({vbLf}, StringSplitOptions.None)
        Dim X As Integer = CInt(Geometry(1).Substring(2)), Y As Integer = CInt(Geometry(2).Substring(2))
        Xdotool("mousemove " & (X + 15) & " " & (Y + 10) & " click 1")
        Thread.Sleep(1000)
        Xdotool("mousemove " & (X + 38) & " " & (Y + 74) & " click 1")
    End Sub

    Private Sub AssertBoundsAndCacheSaved()
        Dim Saved As String = File.ReadAllText(Path.Combine(Config, "Settings.xml"))
        Assert.Contains("Name=""frmMainLeft""", Saved)
        Assert.Contains("Name=""frmMainHeight""", Saved)
        Assert.True(File.Exists(Path.Combine(Config, "Cache.qch")))
    End Sub

    <Fact>
    Public Sub AHiddenStartLeavesOnlyTheTrayIconAndASecondStartJustEnds()
        WithWindowManager(Sub()
                              Dim Before As String = Xdotool("search --onlyvisible --name ^QuickFind$")
                              Using App As Process = Start("/s")
                                  ' A slow window manager (openbox paused) still leaves the window hidden.
                                  Process.Start("pkill", "-STOP -x openbox").WaitForExit()
                                  Thread.Sleep(4000)
                                  Process.Start("pkill", "-CONT -x openbox").WaitForExit()
                                  WaitFor(Function() File.Exists(Path.Combine(Config, "Cache.qch")))
                                  Thread.Sleep(1000)
                                  Assert.Equal("", NewWindows(Before))
                                  Using Second As Process = Start()
                                      Assert.True(Second.WaitForExit(20000))
                                  End Using
                                  Assert.False(App.HasExited)
                                  App.Kill()
                              End Using
                          End Sub)
    End Sub

End Class
