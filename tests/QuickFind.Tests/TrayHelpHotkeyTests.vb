Imports System.IO
Imports QuickFind

''' <summary>
''' The tray icon and its menu, Help, the global hotkey, the live update of the list
''' and the tooltips.
''' </summary>
Public Class TrayHelpHotkeyTests
    Inherits ProgramTest

    ''' <summary>
    ''' Joins the texts of visible items only, so items the popup handler hides drop out; clicks
    ''' elsewhere index all items, hidden ones included, so those indices need not match positions
    ''' in this text.
    ''' </summary>
    Private Function Texts(ByVal Menu As Menu) As String
        Return String.Join(", ", Menu.MenuItems.Cast(Of MenuItem).Where(Function(M) M.Visible).Select(Function(M) M.Text))
    End Function

    <Fact>
    Public Sub TrayMenuListsTheRecentLinksBeforeExitAndLaunchesThem()
        Dim F As frmMain = Fresh("Notes.lnk=txt")
        OnUI(Sub()
                 ' With no recent link recorded, the separator is hidden as well.
                 Raise(CM1, "OnPopup", EventArgs.Empty)
                 Assert.Equal("Search, Options, About, Exit", Texts(CM1))
             End Sub)
        ' Recording a recent link makes the next popup show it, after a separator and just above
        ' Exit.
        XML_SaveRecentFile(Path.Combine(Desktop, "Notes.lnk"))
        OnUI(Sub()
                 Raise(CM1, "OnPopup", EventArgs.Empty)
                 Assert.Equal("Search, Options, About, -, Notes, Exit", Texts(CM1))
             End Sub)
        ' Mono cannot open the document, which the program reports.
        Assert.Equal(1, Dialogs(Sub() CM1.MenuItems(5).PerformClick(), "OK").Count)
        ' About opens a window whose returned text is "About", closed by its Close button.
        Assert.Equal({"About"}, Dialogs(Sub() CM1.MenuItems(2).PerformClick(), "Close"))
    End Sub

    <Fact>
    Public Sub TrayDoubleClickAndEscapeHideAndShowTheWindow()
        Dim F As frmMain = Fresh()
        ' Hiding and restoring need a window manager, so the steps run inside one; ShowNormal puts
        ' the window in its normal state first.
        WithWindowManager(Sub()
                              ShowNormal(F)
                              ' A double-click on the tray icon hides the shown window; Eventually
                              ' polls until that state is reached.
                              OnUI(Sub() Raise(F.NotifyIcon1, "OnDoubleClick", EventArgs.Empty))
                              Assert.True(Eventually(Function() Not F.Visible))
                              Threading.Thread.Sleep(500)
                              OnUI(Sub() Raise(F.NotifyIcon1, "OnDoubleClick", EventArgs.Empty))
                              Assert.True(Eventually(Function() F.Visible AndAlso F.WindowState = FormWindowState.Normal))
                              ' Escape hides the window just as the tray double-click does.
                              OnUI(Sub() Press(F, Keys.Escape))
                              Assert.True(Eventually(Function() Not F.Visible))
                              Threading.Thread.Sleep(500)
                              OnUI(Sub() Raise(F.NotifyIcon1, "OnDoubleClick", EventArgs.Empty))
                              Assert.True(Eventually(Function() F.Visible AndAlso F.WindowState = FormWindowState.Normal))
                          End Sub)
    End Sub

    <Fact>
    Public Sub HelpOpensTheReadmeHomepageFeedbackAndAbout()
        Dim F As frmMain = Fresh()
        Dim Help As Menu = OnUI(Function() F.Menu.MenuItems(3))
        Assert.True(File.Exists(Path.Combine(Application.StartupPath, "ReadMe.txt")))
        ' The German readme in the de subfolder is moved aside for the checks below, while the
        ' English one stays next to the program.
        Dim German As String = Path.Combine(Application.StartupPath, "de", "ReadMe.txt")
        ' Without the German readme only English opens: the program tries to open it, and Mono's shell
        ' cannot, which it reports.
        File.Move(German, German & ".away")
        ' The Finally puts back language 1 and the German file whatever an assertion does, so
        ' later tests find both.
        Try
            SaveXMLVal("Settings", "Language", "1")
            ' With the setting at 1 the program tries the readme and Mono's shell reports one
            ' failure; with 2 and the German file gone, nothing is opened and no dialog appears.
            Assert.Equal(1, Dialogs(Sub() Help.MenuItems(0).PerformClick(), "OK").Count)
            SaveXMLVal("Settings", "Language", "2")
            Assert.Empty(Dialogs(Sub() Help.MenuItems(0).PerformClick(), "OK"))
        Finally
            SaveXMLVal("Settings", "Language", "1")
            File.Move(German & ".away", German)
        End Try
        ' The homepage and feedback entries each report in one box that no browser or mail program
        ' could be started.
        Assert.Equal({"No web browser could be started."}, Dialogs(Sub() Help.MenuItems(1).PerformClick(), "OK"))
        Assert.Equal({"No e-mail program could be started."}, Dialogs(Sub() Help.MenuItems(2).PerformClick(), "OK"))
        Dim About As String = ""
        ' This form of Dialogs hands the open dialog to a handler, which gathers every control's
        ' text before closing it.
        Dialogs(Sub() Help.MenuItems(4).PerformClick(),
                Sub(Dlg, Count)
                    About = String.Join(" ", Controls(Dlg).Select(Function(C) C.Text))
                    Reply(Dlg, "Close")
                End Sub)
        ' The About text is the program name, a line break, the version in digits and dots, then
        ' the Close button's text.
        Assert.Matches("^QuickFind" & vbNewLine & "Version [\d.]+ Close$", About)
    End Sub

    <Fact>
    Public Sub GlobalHotkeyBringsTheMinimisedWindowBack()
        Dim F As frmMain = Fresh()
        WithWindowManager(Sub()
                              ShowNormal(F)
                              OnUI(Sub()
                                       ' The hotkey is given as key codes joined by "+"; enabling
                                       ' the timer starts the checks for those keys, and Escape
                                       ' hides the window.
                                       HotKeyCodes = "17+81"
                                       F.HookTimer.Enabled = True
                                       Press(F, Keys.Escape)
                                   End Sub)
                              Assert.True(Eventually(Function() Not F.Visible))
                              ' Half a second later the window is still hidden, so the timer alone
                              ' does not bring it back.
                              Threading.Thread.Sleep(500)
                              Assert.False(OnUI(Function() F.Visible))
                              ' Writing the same codes, space-separated, to KeysFile makes them
                              ' count as pressed, which restores the window in its normal state.
                              File.WriteAllText(KeysFile, "17 81")
                              Try
                                  Assert.True(Eventually(Function() F.Visible AndAlso F.WindowState = FormWindowState.Normal))
                                  ' Held on, the keys activate the window that is already shown.
                                  Assert.True(Eventually(Function() F.Visible AndAlso F.Tb1.Focused))
                              Finally
                                  ' The file is deleted and the timer stopped even on failure, so
                                  ' the keys no longer count as held.
                                  File.Delete(KeysFile)
                                  OnUI(Sub() F.HookTimer.Enabled = False)
                              End Try
                          End Sub)
    End Sub

    <Fact>
    Public Sub NewDeletedAndRenamedLinksAndFoldersUpdateTheList()
        Dim F As frmMain = Fresh("Notes.lnk=txt")
        MakeLink(Path.Combine(Desktop, "Tool.lnk=exe"))
        ' Eventually polls, giving the watchers time to pick up the new link; the message shows
        ' the list if they never do.
        Assert.True(Eventually(Function() ItemNames(F) = "Notes, Tool"), "created: " & ItemNames(F))
        ' Each change waits for the watchers to settle first, so events from one step do not mix
        ' with those of the next.
        WaitWatchers(F)
        File.Delete(Path.Combine(Desktop, "Notes.lnk"))
        Assert.True(Eventually(Function() ItemNames(F) = "Tool"), "deleted: " & ItemNames(F))
        WaitWatchers(F)
        Directory.CreateDirectory(Path.Combine(Desktop, "Old"))
        File.Move(Path.Combine(Desktop, "Tool.lnk"), Path.Combine(Desktop, "Old", "Tool.lnk"))
        ' Moved into a subfolder, the link is still listed once, and its Tag is updated to a path
        ' that exists.
        Assert.True(Eventually(Function() ItemNames(F) = "Tool" AndAlso File.Exists(CStr(F.LV.Items(0).Tag))), "moved: " & ItemNames(F))
        WaitWatchers(F)
        Directory.Move(Path.Combine(Desktop, "Old"), Path.Combine(Desktop, "New"))
        Dim Renamed = Function() F.LV.Items.Count = 1 AndAlso CStr(F.LV.Items(0).Tag) = Path.Combine(Desktop, "New", "Tool.lnk")
        ' Renaming the folder must rewrite the stored path to the new folder rather than drop or
        ' duplicate the item.
        Assert.True(Eventually(Renamed), "folder renamed: " & String.Join(", ", F.LV.Items.Cast(Of ListViewItem).Select(Function(I) I.Tag)))
        ' The next scan finds the same path, so the link is not listed twice.
        WaitWatchers(F)
        Assert.True(OnUI(Renamed), "after the scan: " & ItemNames(F))
    End Sub

    <Fact>
    Public Sub TooltipShowsTheLinksDetails()
        Dim F As frmMain = Fresh("Notes.lnk=txt")
        Dim Link As String = Path.Combine(Desktop, "Notes.lnk")
        Dim Tip = Function() As String
                      ' Over empty space first, so the item counts as newly hovered.
                      Dim Item As Rectangle = F.LV.Items(0).Bounds
                      ' The first move goes 5 pixels in from the left and bottom edges, the second
                      ' 5 pixels inside the item's top-left corner.
                      Raise(F.LV, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 5, F.LV.ClientSize.Height - 5, 0))
                      Raise(F.LV, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, Item.X + 5, Item.Y + 5, 0))
                      Return F.ToolTip1.GetToolTip(F.LV)
                  End Function
        OnUI(Sub()
                 Dim Text As String = Tip()
                 ' The location is the link's folder below the user's profile folder; a link without a
                 ' comment shows no comment line.
                 Assert.StartsWith("Name: Notes" & vbNewLine & "Location: " & Path.GetFileName(Root).ToUpper & "/DESKTOP" & vbNewLine, Text)
                 ' Size is the link file's own length in bytes, not the target's.
                 Assert.Contains("Path: " & Link & vbNewLine & "Target: " & Path.Combine(Targets, "Notes.txt") & vbNewLine & "Size: " & New FileInfo(Link).Length & " Bytes" & vbNewLine & "Created: ", Text)
                 ' A link whose file is gone says so.
                 File.Delete(Link)
                 Assert.Equal("The shortcut file does not exist.", Tip())
             End Sub)
    End Sub

End Class
