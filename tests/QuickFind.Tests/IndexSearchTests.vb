Imports System.IO
Imports QuickFind

''' <summary>
''' The index of the current view, its cache, and the search box.
''' </summary>
Public Class IndexSearchTests
    Inherits ProgramTest

    <Fact>
    Public Sub IndexListsTheViewsLinksSortedWithIconAndColourByTargetType()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Tool.lnk=exe", "Manual.lnk=pdf", "Page.lnk=htm", "Help.lnk=chm", "Folder.lnk=dir", "Example.url=http://www.example.com/")
        OnUI(Sub()
                 Assert.Equal("Example, Folder, Help, Manual, Notes, Page, Tool", ItemNames(F))
                 Assert.Equal("2 0 4 5 3 2 1", String.Join(" ", F.LV.Items.Cast(Of ListViewItem).Select(Function(I) I.ImageIndex)))
                 Assert.Equal(GetItemColor(_ItemColor.EXE), F.LV.Items(6).BackColor)
                 Assert.Equal("7 items", F.stsLabel.Text)
             End Sub)
        Assert.True(File.Exists(GetCacheFile()))
    End Sub

    <Fact>
    Public Sub CacheIsWrittenAndReadBackOnTheNextStart()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Tool.lnk=exe")
        ' A link whose path is longer than a 128-byte record is kept as well.
        Dim LongName As String = "A shortcut whose name is long enough to fill more than a short record"
        MakeLink(Path.Combine(Desktop, LongName & ".lnk=txt"))
        Assert.True(Eventually(Function() ItemNames(F).StartsWith(LongName)))
        WaitWatchers(F)
        Assert.Empty(Dialogs(Sub() F.SaveCache(), "OK"))
        Dim Records As New List(Of StructureItem)
        Dim Rec As StructureItem
        FileOpen(1, GetCacheFile(), OpenMode.Random, , , CacheRecordLength)
        Do Until EOF(1)
            FileGet(1, Rec)
            Records.Add(Rec)
        Loop
        ' The first record gets another colour; a file unchanged since then keeps its record's colour.
        Rec = Records(0)
        Rec.ColorIndex = 5
        FilePut(1, Rec, 1)
        FileClose(1)
        Assert.Equal(Desktop & "/" & LongName & ".lnk 3 " & Desktop & "/Notes.lnk 3 " & Desktop & "/Tool.lnk 1", String.Join(" ", Records.OrderBy(Function(R) R.Tag).Select(Function(R) R.Tag & " " & R.ColorIndex)))

        OnUI(Sub()
                 FirstUpdate = True
                 F.ThreadLoadcache()
             End Sub)
        WaitLoaded(F)
        OnUI(Sub() Assert.Equal(5, F.LV.Items.Cast(Of ListViewItem).Single(Function(I) CStr(I.Tag) = Rec.Tag).ImageIndex))
    End Sub

    <Fact>
    Public Sub UpdateF5AddsNewLinksAndDropsDeletedOnes()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Tool.lnk=exe")
        ' Unwatched, as the live update would make these changes itself.
        StopWatchers(F)
        File.Delete(Path.Combine(Desktop, "Tool.lnk"))
        MakeLink(Path.Combine(Desktop, "Manual.lnk=pdf"))
        ' Mono's watchers may still report a change: F5 is refused while a live update runs.
        WaitWatchers(F)
        ' Once the update shows its status, the list it rebuilds is empty and stays so while a search
        ' is typed; the update makes that search when it ends.
        Dim EmptyWhileTyping As Boolean
        Dim Typing As EventHandler = Sub()
                                         If F.stsLabel.Text <> GetLngStringByName("String_Updating") Then Exit Sub
                                         F.Tb1.Text = "l"
                                         EmptyWhileTyping = F.LV.Items.Count = 0
                                     End Sub
        AddHandler F.stsLabel.TextChanged, Typing
        OnUI(Sub() CType(F.Menu.MenuItems(1).MenuItems(6), MenuItem).PerformClick())
        WaitLoaded(F)
        RemoveHandler F.stsLabel.TextChanged, Typing
        Assert.True(EmptyWhileTyping)
        OnUI(Sub() Assert.Equal("Manual", ItemNames(F)))
    End Sub

    <Fact>
    Public Sub TypingFiltersByNameIgnoringCase()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Tool.lnk=exe", "Manual.lnk=pdf")
        OnUI(Sub()
                 F.Tb1.Text = "O"
                 Assert.Equal("Notes, Tool", ItemNames(F))
                 Assert.Equal("2 items", F.stsLabel.Text)
                 ' An unclosed [ is no pattern yet: nothing matches, and typing goes on.
                 F.Tb1.Text = "["
                 Assert.Equal("", ItemNames(F))
             End Sub)
    End Sub

    <Fact>
    Public Sub SmartSortPutsTheSingleWordFirstAndUninstallersLast()
        Dim F As frmMain = Fresh("Uninstall Tool.lnk=exe", "Tool deinstallieren.lnk=exe", "Tool Pro.lnk=exe", "Tool.lnk=exe")
        OnUI(Sub()
                 F.Tb1.Text = "tool"
                 ' Only the single word and the uninstaller are placed: the rest follows the string order.
                 Assert.Matches("^Tool, .*, Uninstall Tool$", ItemNames(F))
             End Sub)
    End Sub

    <Fact>
    Public Sub ArrowAndPageKeysMoveTheSelectionWithinTheList()
        Dim F As frmMain = Fresh("A.lnk=txt", "B.lnk=txt", "C.lnk=txt")
        Dim Selected = Function() F.LV.SelectedItems(0).Text
        OnUI(Sub()
                 F.LV.SelectedItems.Clear()
                 Raise(F.Tb1, "OnKeyDown", New KeyEventArgs(Keys.Down))
                 Assert.Equal("A", Selected())
                 Raise(F.Tb1, "OnKeyDown", New KeyEventArgs(Keys.PageDown))
                 Assert.Equal("C", Selected())
                 Raise(F.Tb1, "OnKeyDown", New KeyEventArgs(Keys.Up))
                 Assert.Equal("B", Selected())
                 Raise(F.Tb1, "OnKeyDown", New KeyEventArgs(Keys.Home))
                 Assert.Equal("A", Selected())
                 Raise(F.Tb1, "OnKeyDown", New KeyEventArgs(Keys.End))
                 Assert.Equal("C", Selected())
                 ' Up in a list that a search left empty does nothing.
                 F.Tb1.Text = "zzz"
                 Raise(F.LV, "OnKeyDown", New KeyEventArgs(Keys.Up))
                 Assert.Equal(0, F.LV.Items.Count)
             End Sub)
    End Sub

    <Fact>
    Public Sub F3StartsANewSearch()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Tool.lnk=exe")
        OnUI(Sub()
                 F.Tb1.Text = "not"
                 Press(F, Keys.F3)
                 Assert.Equal("", F.Tb1.Text)
                 Assert.Equal(2, F.LV.Items.Count)
             End Sub)
    End Sub

    <Fact>
    Public Sub SearchBoxMenuOffersPasteOnlyForTextOnTheClipboard()
        Fresh()
        OnUI(Sub()
                 ' Mono's clipboard gives no data object at all when it is empty.
                 Clipboard.Clear()
                 Raise(CM3, "OnPopup", EventArgs.Empty)
                 Assert.False(CM3.MenuItems(0).Enabled)
                 Clipboard.SetText("Notes")
                 Raise(CM3, "OnPopup", EventArgs.Empty)
                 Assert.True(CM3.MenuItems(0).Enabled)
             End Sub)
    End Sub

    <Fact>
    Public Sub EnterOnAWebAddressOpensIt()
        Dim F As frmMain = Fresh()
        ' Mono never hands a URL on to a browser, so the program's own message about it shows.
        Assert.Equal({"No web browser could be started."}, Dialogs(Sub()
                                                                        F.Tb1.Text = "www.example.com"
                                                                        Press(F, Keys.Enter)
                                                                    End Sub, "OK"))
    End Sub

End Class
