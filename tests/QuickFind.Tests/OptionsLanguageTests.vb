Imports System.IO
Imports System.Resources
Imports Microsoft.Win32
Imports QuickFind

''' <summary>
''' The options dialog and the language of every caption and message.
''' </summary>
Public Class OptionsLanguageTests
    Inherits ProgramTest

    ''' <summary>
    ''' Opens File > Options (F12) and runs Work on the dialog, whose options are loaded as it shows.
    ''' </summary>
    Private Sub Options(ByVal F As frmMain, ByVal Work As Action(Of Form))
        ' Dialogs calls back for each dialog with a running count; only the first, the options
        ' form, runs Work and is closed with Close, so dialogs opened from inside Work must be
        ' answered by Work itself.
        Dialogs(Sub() F.Menu.MenuItems(0).MenuItems(0).PerformClick(),
                Sub(Dlg, Count)
                    If Count > 1 Then Exit Sub
                    Work(Dlg)
                    Reply(Dlg, "Close")
                End Sub)
    End Sub

    <Fact>
    Public Sub GeneralOptionsAreSavedAndApplied()
        Dim F As frmMain = Fresh()
        Dim Shortcut As String = Path.Combine(Desktop, "QuickFind.lnk")
        ' HKLM is shared by every process on the machine: start with QuickFind not in Run.
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run").DeleteValue("QuickFind", False)
        ' chTopMost starts checked; F.TopMost is forced on first so that the False asserted after
        ' the toggles proves the box applies at once, not only on saving.
        Options(F, Sub(Dlg)
                       Assert.True(Control(Of CheckBox)(Dlg, "chTopMost").Checked)
                       F.TopMost = True
                       For Each Name As String In {"chScut", "chAutoRun", "chStartMin", "chTopMost", "chAlwaysMin", "chToolTip"}
                           Toggle(Control(Of CheckBox)(Dlg, Name))
                       Next
                       Assert.False(F.TopMost)
                   End Sub)
        ' Every box was toggled once from its default, so StartMinimized reads True and TopMost,
        ' AutoMin and ShowToolTip read False.
        Assert.Equal("True False False False", String.Join(" ", {"StartMinimized", "TopMost", "AutoMin", "ShowToolTip"}.Select(AddressOf Setting)))
        ' Ticking chScut made a desktop shortcut that points at the running executable.
        Assert.Equal(Application.ExecutablePath, GetTarget(Shortcut))
        Using Run As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            ' Quoted, so that a blank in the folder does not split the command.
            Assert.Equal("""" & Application.ExecutablePath & """ /s", Run.GetValue("QuickFind"))
        End Using
        ' Turned off again, the shortcut and the Run value go.
        Options(F, Sub(Dlg)
                       Assert.True(Control(Of CheckBox)(Dlg, "chAutoRun").Checked)
                       Assert.True(Control(Of CheckBox)(Dlg, "chScut").Checked)
                       ' Both boxes were ticked by the first pass, so one toggle each turns them
                       ' off and must remove the shortcut and the Run value.
                       Toggle(Control(Of CheckBox)(Dlg, "chScut"))
                       Toggle(Control(Of CheckBox)(Dlg, "chAutoRun"))
                   End Sub)
        Assert.False(File.Exists(Shortcut))
        Using Run As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
            Assert.Null(Run.GetValue("QuickFind"))
        End Using
        ' Restores the TopMost state that the first pass cleared.
        OnUI(Sub() F.TopMost = True)
    End Sub

    <Fact>
    Public Sub AdvancedOptionsSetTheExplorerEntryOpacityHotkeyAndDeleteTheCache()
        Dim F As frmMain = Fresh("Notes.lnk=txt")
        ' HKCR is shared by every process on the machine: the entry starts off.
        Registry.ClassesRoot.DeleteSubKeyTree("lnkfile\shell\FindTarget", False)
        Options(F, Sub(Dlg)
                       ' A button on a tab that is not shown cannot be clicked.
                       Control(Of TabControl)(Dlg, "cTab2").SelectedIndex = 1
                       Toggle(Control(Of CheckBox)(Dlg, "chShell"))
                       Toggle(Control(Of CheckBox)(Dlg, "chOpacity"))
                       Dim Bar As TrackBar = Control(Of TrackBar)(Dlg, "TrackBar1")
                       ' Setting Value alone raises no event, so Scroll is raised by hand; 60
                       ' becomes the caption "Opacity: 60%" and the stored Opacity 0.6.
                       Bar.Value = 60
                       Raise(Bar, "OnScroll", EventArgs.Empty)
                       Assert.Equal("Opacity: 60%", Control(Of CheckBox)(Dlg, "chOpacity").Text)
                       Toggle(Control(Of CheckBox)(Dlg, "chHotKey"))
                       ' Ticking the hotkey box starts the hook timer straight away.
                       Assert.True(F.HookTimer.Enabled)
                       Dim Box As TextBox = Control(Of TextBox)(Dlg, "HookBox")
                       Assert.Equal("CTRL+Q", Box.Text)
                       ' Set without a captured combination shows the stored one again.
                       Box.Text = ""
                       Control(Of Button)(Dlg, "HookButton").PerformClick()
                       Assert.Equal("CTRL+Q", Box.Text)
                       ' Ctrl, Alt and K show as CTRL+ALT+K and are stored as the key codes
                       ' 17+18+75 (ControlKey, Menu, K).
                       Raise(Box, "OnKeyDown", New KeyEventArgs(Keys.K Or Keys.Control Or Keys.Alt))
                       Assert.Equal("CTRL+ALT+K", Box.Text)
                       Control(Of Button)(Dlg, "HookButton").PerformClick()
                       ' Button2 is clicked last; once the dialog closes, the list is awaited
                       ' below and still shows Notes.
                       Control(Of Button)(Dlg, "Button2").PerformClick()
                   End Sub)
        Using Command As RegistryKey = Registry.ClassesRoot.OpenSubKey("lnkfile\shell\FindTarget\command")
            ' The executable path and %1 are each quoted, so blanks in either survive as single
            ' arguments.
            Assert.Equal("""" & Application.StartupPath & "\LNKShellEx.exe"" ""%1""", Command.GetValue(""))
        End Using
        ' Removes the machine-wide entry again so later tests start without it.
        Registry.ClassesRoot.DeleteSubKeyTree("lnkfile\shell\FindTarget")
        Assert.Equal("True 0.6 True 17+18+75", String.Join(" ", {"AllowOpacity", "Opacity", "AllowGlobalHotkey", "GlobalHotkey"}.Select(AddressOf Setting)))
        Assert.Equal("17+18+75", HotKeyCodes)
        WaitLoaded(F)
        OnUI(Sub()
                 Assert.Equal("Notes", ItemNames(F))
                 ' Undoes the hook timer and opacity on the form, and HotKeyCodes returns to
                 ' 17+81, the CTRL+Q seen before.
                 F.HookTimer.Enabled = False
                 F.Opacity = 1
             End Sub)
        HotKeyCodes = "17+81"
    End Sub

    <Fact>
    Public Sub ColourOptionsSwitchAndPickTheColourOfEachType()
        Dim F As frmMain = Fresh("Tool.lnk=exe")
        Dim Exe As Color = GetItemColor(_ItemColor.EXE)
        Options(F, Sub(Dlg)
                       Control(Of TabControl)(Dlg, "cTab2").SelectedIndex = 2
                       ' Ccol1 switches the EXE colour live: off gives the item another back
                       ' colour, on again restores it.
                       Toggle(Control(Of CheckBox)(Dlg, "Ccol1"))
                       Assert.NotEqual(Exe, F.LV.Items(0).BackColor)
                       Toggle(Control(Of CheckBox)(Dlg, "Ccol1"))
                       Assert.Equal(Exe, F.LV.Items(0).BackColor)
                       ' The colour dialog starts on the stored colour, and OK stores what it shows.
                       Assert.Equal({"Color"}, Dialogs(Sub() Control(Of Button)(Dlg, "Bcol1").PerformClick(), "OK"))
                       ' Turning chColor off drops the type colours from the list as well.
                       Toggle(Control(Of CheckBox)(Dlg, "chColor"))
                       Assert.NotEqual(Exe, F.LV.Items(0).BackColor)
                   End Sub)
        ' AllowColors is False from chColor, EnableHighlightColor1 is True after its double
        ' toggle, and HighlightColor1 is unchanged because the colour dialog's OK kept the stored
        ' EXE colour.
        Assert.Equal("False True " & Exe.ToArgb(), Setting("AllowColors") & " " & Setting("EnableHighlightColor1") & " " & Setting("HighlightColor1"))
    End Sub

    <Fact>
    Public Sub SettingsKeepTheirValuesFallBackToDefaultsAndABrokenFileIsRebuilt()
        Fresh()
        ' A key absent from the section returns the default the caller passes.
        Assert.Equal("default", XML.GetXMLVal("Settings", "Missing", "default"))
        SaveXMLVal("Settings", "Opacity", "0.8")
        Assert.Equal("0.8", Setting("Opacity"))
        ' A file that is not XML is replaced by a new one with the default views, and the value
        ' asked for falls back to its default.
        File.WriteAllText(XML.XML_File, "not xml")
        Assert.Equal("default", XML.GetXMLVal("Settings", "Opacity", "default"))
        Assert.Equal("Desktop & Start menu", XML.GetXMLVal("CustomView2", "Description", ""))
        ' The rebuilt file has no Opacity value, so the earlier 0.8 is lost rather than recovered.
        Assert.Equal("", Setting("Opacity"))
    End Sub

    <Fact>
    Public Sub LanguageMenuSwitchesEveryCaptionAndBothLanguagesHoldTheSameKeys()
        Dim F As frmMain = Fresh()
        ' Lists the sorted keys of the current language's resource strings whose value is not
        ' empty.
        Dim Keys = Function() As String()
                       Using Set1 As ResourceSet = GetResourceSet()
                           Return Set1.Cast(Of DictionaryEntry).Where(Function(E) CStr(E.Value) <> "").Select(Function(E) CStr(E.Key)).OrderBy(Function(K) K).ToArray()
                       End Using
                   End Function
        OnUI(Sub()
                 ' The second entry of the language submenu switches to German, renaming the menu,
                 ' labels and the item count in the status bar at once.
                 F.Menu.MenuItems(0).MenuItems(1).MenuItems(1).PerformClick()
                 Assert.Equal("Suchbegriff:", F.Label2.Text)
                 Assert.Equal("Datei", F.Menu.MenuItems(0).Text)
                 Assert.Equal("0 Einträge", F.stsLabel.Text)
             End Sub)
        Dim German As String() = Keys()
        OnUI(Sub()
                 F.Menu.MenuItems(0).MenuItems(1).MenuItems(0).PerformClick()
                 Assert.Equal("Search term:", F.Label2.Text)
             End Sub)
        ' Both languages must give the same set of non-empty keys, so a string missing from one
        ' shows up here.
        Assert.Equal(String.Join(" ", Keys()), String.Join(" ", German))
    End Sub

End Class
