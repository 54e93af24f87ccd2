Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Runtime.InteropServices
Imports System.Threading
Imports IWshRuntimeLibrary

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the tests as QuickFind.exe runs: Application.ExecutablePath (the first command-line
''' argument under Mono) names QuickFind.exe, so its language resources load; settings, cache,
''' ~/Desktop and the stand-ins' logs live in a fresh folder. Windows Forms work runs on one UI
''' thread with its own message loop, as in the program.
''' </summary>
Public Module Harness

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "qf-tests-" & Process.GetCurrentProcess().Id)
    Public ReadOnly Desktop As String = Path.Combine(Root, "Desktop")
    Public ReadOnly Targets As String = Path.Combine(Root, "targets")
    Public ReadOnly ConfigHome As String = Path.Combine(Root, "config")
    Public ReadOnly ExplorerLog As String = Path.Combine(Root, "explorer.log")
    Public ReadOnly Shell32Log As String = Path.Combine(Root, "shell32.log")
    Public ReadOnly KeysFile As String = Path.Combine(Root, "keys.txt")
    Private UI As Control
    ''' <summary>
    ''' What the program threw on the UI thread (Application.ThreadException); the running test fails
    ''' with it.
    ''' </summary>
    Public UIFailure As Exception

    <DllImport("__Internal")>
    Private Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv As String()) As Integer
    End Function

    Sub New()
        Directory.CreateDirectory(Desktop)
        Directory.CreateDirectory(Targets)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ConfigHome)
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Desktop)
        Environment.SetEnvironmentVariable("EXPLORER_LOG", ExplorerLog)
        Environment.SetEnvironmentVariable("SHELL32_LOG", Shell32Log)
        Environment.SetEnvironmentVariable("USER32_KEYS", KeysFile)
        ' The test folder, not xunit's shadow copy: ReadMe.txt, de\ and LNKShellEx.exe lie beside it.
        mono_runtime_set_main_args(1, New String() {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuickFind.exe")})
        ' The UI thread must not touch this module before its constructor has ended.
        Dim Ready As New ManualResetEvent(False), Ctl As Control = Nothing
        Dim T As New Thread(Sub()
                                ' Kept for the test that runs, instead of Mono's exception dialog.
                                AddHandler Application.ThreadException, Sub(Sender, E) If UIFailure Is Nothing Then UIFailure = E.Exception
                                Ctl = New Control()
                                Dim Handle As IntPtr = Ctl.Handle
                                Ready.Set()
                                Application.Run()
                            End Sub)
        T.IsBackground = True
        T.Start()
        Ready.WaitOne()
        UI = Ctl
    End Sub

    ''' <summary>
    ''' Runs Work on the UI thread and rethrows what it throws.
    ''' </summary>
    Public Sub OnUI(ByVal Work As Action)
        Dim Failure As ExceptionDispatchInfo = Nothing
        UI.Invoke(New MethodInvoker(Sub()
                                        Try
                                            Work()
                                        Catch ex As Exception
                                            Failure = ExceptionDispatchInfo.Capture(ex)
                                        End Try
                                    End Sub))
        If Failure IsNot Nothing Then Failure.Throw()
    End Sub

    Public Function OnUI(Of T)(ByVal Work As Func(Of T)) As T
        Dim Result As T
        OnUI(Sub() Result = Work())
        Return Result
    End Function

    ''' <summary>
    ''' The main window as the program's modules reach it, shown, with the index of the current
    ''' view loaded.
    ''' </summary>
    Public Function Main() As QuickFind.frmMain
        ' As frmMain.Main does, the view is read before the window first loads.
        If QuickFind.CurrentView.Desc Is Nothing Then QuickFind.GetCurrentViewByIndex(2)
        Dim F As QuickFind.frmMain = OnUI(Function() QuickFind.frmMain.DefInstance)
        OnUI(Sub()
                 F.Show()
                 F.WindowState = FormWindowState.Normal
             End Sub)
        WaitLoaded(F)
        Return F
    End Function

    Public Sub WaitLoaded(ByVal F As QuickFind.frmMain)
        F.t.Join()
        OnUI(Sub() Application.DoEvents())
    End Sub

    ''' <summary>
    ''' Starts from no settings, no cache and a desktop holding only the given links, and indexes
    ''' the default view again.
    ''' </summary>
    Public Function Fresh(ParamArray Links() As String) As QuickFind.frmMain
        Dim F As QuickFind.frmMain = Main()
        StopWatchers(F)
        OnUI(Sub()
                 F.Tb1.Text = ""
                 File.Delete(QuickFind.XML.XML_File)
                 File.Delete(QuickFind.GetCacheFile())
                 For Each Old As String In Directory.GetFileSystemEntries(Desktop)
                     If Directory.Exists(Old) Then Directory.Delete(Old, True) Else File.Delete(Old)
                 Next
                 For Each Link As String In Links
                     MakeLink(Path.Combine(Desktop, Link))
                 Next
                 QuickFind.GetCurrentViewByIndex(2)
                 QuickFind.FirstUpdate = True
                 F.ThreadLoadcache()
             End Sub)
        WaitLoaded(F)
        WaitWatchers(F)
        Return F
    End Function

    ''' <summary>
    ''' Lets a running live update end and switches the watchers off, as a new index does.
    ''' </summary>
    Public Sub StopWatchers(ByVal F As QuickFind.frmMain)
        WaitWatchers(F)
        OnUI(Sub()
                 For Each W As QuickFind.FileSystemWatcherEx In {F.FSW_Desktop, F.FSW_Desktop_A, F.FSW_Startmenu, F.FSW_Startmenu_A, F.FSW_QuickLaunch, F.FSW_Favorites, F.FSW_Recent, F.FSW_QuickFind_Favorites}
                     W.EnableRaisingEvents = False
                 Next
             End Sub)
    End Sub

    ''' <summary>
    ''' Waits until the live update, which the watchers start, has ended (it refuses a new index).
    ''' </summary>
    Public Sub WaitWatchers(ByVal F As QuickFind.frmMain)
        ' An update waits a second for more changes, so the watchers count as quiet after 1.2 s idle.
        Dim Running As FieldInfo = F.GetType().GetField("TR_Running", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim Quiet As Integer = 0
        Do While Quiet < 12
            Quiet = If(CBool(Running.GetValue(F)), 0, Quiet + 1)
            Thread.Sleep(100)
        Loop
        OnUI(Sub() Application.DoEvents())
    End Sub

    ''' <summary>
    ''' Writes a link with the shell link stand-in: "Name.lnk" points at targets/Name.&lt;Ext&gt;
    ''' (the part after "=" in "Name.lnk=Ext", which is made as a file; "dir" makes a folder, "gone"
    ''' nothing); "Name.url=address" is an internet shortcut.
    ''' </summary>
    Public Function MakeLink(ByVal Spec As String) As String
        Dim Parts() As String = Spec.Split("="c)
        Dim Link As Object = New WshShell().CreateShortcut(Parts(0))
        If Parts(0).EndsWith(".url") Then
            Link.TargetPath = Parts(1)
        Else
            Dim Target As String = Path.Combine(Targets, Path.GetFileNameWithoutExtension(Parts(0)) & "." & Parts(1))
            If Parts(1) = "dir" Then
                Directory.CreateDirectory(Target)
            ElseIf Parts(1) <> "gone" Then
                File.WriteAllText(Target, "x")
            End If
            Link.TargetPath = Target
        End If
        Link.Save()
        Return Parts(0)
    End Function

    ''' <summary>
    ''' Runs Work on the UI thread and answers every dialog it opens, in turn, with Replies: a
    ''' button's caption presses it; "=text" puts the text into the dialog's text box (a file
    ''' dialog's file name) and accepts. Returns each dialog's message (a message box) or title.
    ''' </summary>
    Public Function Dialogs(ByVal Work As Action, ParamArray Replies() As String) As List(Of String)
        Return Dialogs(Work, Sub(Dlg, Count) Reply(Dlg, Replies(Math.Min(Count, Replies.Length) - 1)))
    End Function

    ''' <summary>
    ''' Runs Work on the UI thread and hands every dialog it opens to Handle with its number (from 1).
    ''' </summary>
    Public Function Dialogs(ByVal Work As Action, ByVal Handle As Action(Of Form, Integer)) As List(Of String)
        Dim Seen As New List(Of String)
        Dim Known As List(Of Form) = OnUI(Function() New List(Of Form)(Application.OpenForms.Cast(Of Form)))
        WhileTicking(Work, Sub()
                               For Each Dlg As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If Known.Contains(Dlg) OrElse Not Dlg.Visible Then Continue For
                                   Known.Add(Dlg)
                                   Dim Msg As FieldInfo = Dlg.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                   Seen.Add(If(Msg Is Nothing, Dlg.Text, CStr(Msg?.GetValue(Dlg))))
                                   Handle(Dlg, Seen.Count)
                               Next
                           End Sub)
        Return Seen
    End Function

    ''' <summary>
    ''' Runs Work on the UI thread while OnTick runs every 50 ms, also inside the message loops of
    ''' the dialogs and menus Work opens.
    ''' </summary>
    Private Sub WhileTicking(ByVal Work As Action, ByVal OnTick As Action)
        OnUI(Sub()
                 Dim Tick As New System.Windows.Forms.Timer With {.Interval = 50}
                 AddHandler Tick.Tick, Sub() OnTick()
                 Tick.Start()
                 Try
                     Work()
                 Finally
                     Tick.Dispose()
                 End Try
             End Sub)
    End Sub

    Public Sub Reply(ByVal Dlg As Form, ByVal Answer As String)
        If Answer.StartsWith("=") Then
            ' An input box has a text box; Mono's file dialog takes the file name in its editable combo box.
            Dim Box As Control = Controls(Dlg).OfType(Of TextBox).FirstOrDefault()
            If Box Is Nothing Then Box = Controls(Dlg).OfType(Of ComboBox).First(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown)
            Box.Text = Answer.Substring(1)
            CType(Dlg.AcceptButton, Button).PerformClick()
        Else
            Controls(Dlg).OfType(Of Button).First(Function(B) B.Text.Replace("&", "") = Answer).PerformClick()
        End If
    End Sub

    Public Function Controls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(C) {C}.Concat(Controls(C)))
    End Function

    Public Function Control(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
        Return Controls(Parent).OfType(Of T).First(Function(C) C.Name = Name)
    End Function

    ''' <summary>
    ''' Clicks a check box as the user does: OnClick changes it, then raises Click.
    ''' </summary>
    Public Sub Toggle(ByVal Box As CheckBox)
        Raise(Box, "OnClick", EventArgs.Empty)
    End Sub

    Public Function Setting(ByVal Name As String) As String
        Return QuickFind.XML.GetXMLVal("Settings", Name, "")
    End Function

    ''' <summary>
    ''' Waits, pumping the UI thread's messages, until Done holds or 15 seconds have passed.
    ''' </summary>
    Public Function Eventually(ByVal Done As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 150
            If OnUI(Function() Done()) Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>
    ''' Runs Work on a desktop with a window manager (openbox), as the program's user has one: only
    ''' a window manager minimises a window under X.
    ''' </summary>
    Public Sub WithWindowManager(ByVal Work As Action)
        Using WM As Process = Process.Start(New ProcessStartInfo("sh", "-c 'exec openbox >/dev/null 2>&1'") With {.UseShellExecute = False})
            ' xdotool reads the number of desktops only from a running window manager.
            For i As Integer = 1 To 100
                Using Probe As Process = Process.Start(New ProcessStartInfo("xdotool", "get_num_desktops") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
                    Probe.WaitForExit()
                    If Probe.ExitCode = 0 Then Exit For
                End Using
                Thread.Sleep(100)
            Next
            Thread.Sleep(300)
            Try
                Work()
            Finally
                WM.Kill()
                WM.WaitForExit()
                Thread.Sleep(500)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Shows the main window, Normal, under the window manager that runs now: an earlier test's may
    ''' have left it minimised and hidden, and a window that was shown before this one started is
    ''' taken in only when it is shown anew.
    ''' </summary>
    Public Sub ShowNormal(ByVal F As QuickFind.frmMain)
        OnUI(Sub()
                 F.Visible = False
                 F.Visible = True
                 F.WindowState = FormWindowState.Normal
             End Sub)
        Assert.True(Eventually(Function() F.Visible AndAlso F.WindowState = FormWindowState.Normal))
    End Sub

    ''' <summary>
    ''' Runs Work, which opens a popup menu of Owner's window and tracks it until it closes; the menu
    ''' is closed at once and handed to Pick afterwards.
    ''' </summary>
    Public Sub Popup(ByVal Owner As Control, ByVal Work As Action, ByVal Pick As Action(Of Menu))
        Dim Shown As Menu = Nothing
        WhileTicking(Work, Sub()
                               Dim Tracker As Object = GetType(Control).GetProperty("ActiveTracker", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Owner.FindForm())
                               If Tracker Is Nothing OrElse Shown IsNot Nothing Then Exit Sub
                               Shown = CType(Tracker.GetType().GetField("TopMenu", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).GetValue(Tracker), Menu)
                               Tracker.GetType().GetMethod("Deactivate", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).Invoke(Tracker, Nothing)
                           End Sub)
        OnUI(Sub() Pick(Shown))
    End Sub

    ''' <summary>
    ''' Raises an event the way Windows Forms does, through the control's protected On... method.
    ''' </summary>
    Public Sub Raise(ByVal Target As Object, ByVal Method As String, ByVal Args As EventArgs)
        Target.GetType().GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance, Nothing, {Args.GetType()}, Nothing).Invoke(Target, {Args})
    End Sub

    ''' <summary>
    ''' A key pressed in the main window (KeyPreview passes every key to the form first).
    ''' </summary>
    Public Sub Press(ByVal F As QuickFind.frmMain, ByVal Key As Keys)
        Raise(F, "OnKeyDown", New KeyEventArgs(Key))
    End Sub

    ''' <summary>
    ''' Shows only the items whose name contains Text and selects them.
    ''' </summary>
    Public Sub SelectItems(ByVal F As QuickFind.frmMain, ByVal Text As String)
        F.Tb1.Text = Text
        For Each Item As ListViewItem In F.LV.Items
            Item.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' The listed names joined by ", " (Mono turns arrays compared by Assert.Equal into empty spans).
    ''' </summary>
    Public Function ItemNames(ByVal F As QuickFind.frmMain) As String
        Return String.Join(", ", F.LV.Items.Cast(Of ListViewItem).Select(Function(I) I.Text))
    End Function

    ''' <summary>
    ''' The lines a stand-in logged since the log was last read; waits a moment for a program that
    ''' was started to write them.
    ''' </summary>
    Public Function LogLines(ByVal Log As String, ByVal Expected As Integer) As String()
        Dim Lines() As String = {}
        For i As Integer = 1 To 100
            If File.Exists(Log) Then Lines = File.ReadAllLines(Log)
            If Lines.Length >= Expected Then Exit For
            Thread.Sleep(50)
        Next
        ' A line still on its way belongs to this read, not to the next.
        Thread.Sleep(300)
        If File.Exists(Log) Then Lines = File.ReadAllLines(Log)
        File.Delete(Log)
        Return Lines
    End Function

End Module

''' <summary>
''' Every test class inherits this, so the harness is ready before a test method is compiled (Mono
''' runs the program's module initialisers then, and they read the folders and the exe path).
''' </summary>
Public MustInherit Class ProgramTest
    Implements IDisposable

    Protected Sub New()
        Directory.CreateDirectory(Harness.Root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim Failure As Exception = Harness.UIFailure
        Harness.UIFailure = Nothing
        If Failure IsNot Nothing Then Throw New Exception("The program threw on its UI thread", Failure)
    End Sub
End Class
