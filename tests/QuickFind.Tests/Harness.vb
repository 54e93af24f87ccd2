Imports System.IO
Imports System.Runtime.InteropServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the tests as QuickFind.exe runs: Application.ExecutablePath (the first command-line
''' argument under Mono) names QuickFind.exe, so its language resources load; settings, cache and
''' ~/Desktop live in a fresh folder.
''' </summary>
Public Module Harness

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "qf-tests-" & Process.GetCurrentProcess().Id)
    Public ReadOnly Desktop As String = Path.Combine(Root, "Desktop")
    Public ReadOnly Targets As String = Path.Combine(Root, "targets")
    Public ReadOnly ExplorerLog As String = Path.Combine(Root, "explorer.log")
    Public ReadOnly Shell32Log As String = Path.Combine(Root, "shell32.log")
    Public ReadOnly KeysFile As String = Path.Combine(Root, "keys.txt")
    Private Ready As Boolean

    <DllImport("__Internal")>
    Private Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv As String()) As Integer
    End Function

    Public Sub Init()
        If Ready Then Exit Sub
        Ready = True
        Directory.CreateDirectory(Desktop)
        Directory.CreateDirectory(Targets)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Desktop)
        Environment.SetEnvironmentVariable("EXPLORER_LOG", ExplorerLog)
        Environment.SetEnvironmentVariable("SHELL32_LOG", Shell32Log)
        Environment.SetEnvironmentVariable("USER32_KEYS", KeysFile)
        mono_runtime_set_main_args(1, New String() {GetType(QuickFind.frmMain).Assembly.Location})
    End Sub

End Module
