Imports System.IO
Imports QuickFind

''' <summary>
''' The list's context menu and keys. Explorer and the properties sheet are the stand-ins
''' from stubs/, which log the folder or file they were asked to show.
''' </summary>
Public Class ContextMenuTests
    Inherits ProgramTest

    ''' <summary>
    ''' Opens the list's context menu for the selection, as a right click does, and clicks an entry.
    ''' </summary>
    Private Sub ClickMenu(ByVal F As frmMain, ParamArray Path() As Integer)
        Raise(CM2, "OnPopup", EventArgs.Empty)
        Dim Item As Menu = CM2
        For Each Index As Integer In Path
            Item = Item.MenuItems(Index)
        Next
        CType(Item, MenuItem).PerformClick()
    End Sub

    <Fact>
    Public Sub F8OpensTheLinksFolderAndF7TheFolderOfItsTarget()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Sub.lnk=dir", "Example.url=http://www.example.com/")
        File.Delete(ExplorerLog)
        OnUI(Sub()
                 SelectItems(F, "Notes")
                 Press(F, Keys.F8)
                 Press(F, Keys.F7)
             End Sub)
        ' Each Explorer runs on its own, so their lines come in any order.
        Assert.Equal(Desktop & "|" & Targets, String.Join("|", LogLines(ExplorerLog, 2).OrderBy(Function(L) L, StringComparer.Ordinal)))
        OnUI(Sub()
                 SelectItems(F, "Sub")
                 Press(F, Keys.F7)
                 ' A .url has no target folder to find.
                 SelectItems(F, "Example")
                 Press(F, Keys.F7)
             End Sub)
        Threading.Thread.Sleep(1000)
        Assert.Equal({Path.Combine(Targets, "Sub.dir")}, LogLines(ExplorerLog, 1))
    End Sub

    <Fact>
    Public Sub CopyTargetPutsTheTargetOrTheAddressOnTheClipboard()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Example.url=http://www.example.com/")
        OnUI(Sub()
                 SelectItems(F, "Notes")
                 ClickMenu(F, 5)
                 Assert.Equal(Path.Combine(Targets, "Notes.txt"), Clipboard.GetText())
                 SelectItems(F, "Example")
                 ClickMenu(F, 5)
                 Assert.Equal("http://www.example.com/", Clipboard.GetText())
             End Sub)
    End Sub

    <Fact>
    Public Sub F10ChangesTheTargetOfALinkByFileDialogAndOfAUrlByInputBox()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Example.url=http://www.example.com/")
        Dim NewTarget As String = Path.Combine(Targets, "Other.exe")
        File.WriteAllText(NewTarget, "x")
        Dialogs(Sub()
                    SelectItems(F, "Notes")
                    Press(F, Keys.F10)
                End Sub, "=" & NewTarget)
        Assert.Equal(NewTarget, GetTarget(Path.Combine(Desktop, "Notes.lnk")))
        OnUI(Sub() Assert.Equal(1, F.LV.SelectedItems(0).ImageIndex))

        Dim Url As String = Path.Combine(Desktop, "Example.url")
        Assert.Equal({"[Example]"}, Dialogs(Sub()
                                                SelectItems(F, "Example")
                                                Press(F, Keys.F10)
                                            End Sub, "=http://new.example/"))
        Assert.Equal("http://new.example/", GetURL(Url))
        ' An unchanged address leaves the file as it is.
        File.SetLastWriteTime(Url, New Date(2020, 1, 1))
        Dialogs(Sub() Press(F, Keys.F10), "OK")
        Assert.Equal(New Date(2020, 1, 1), File.GetLastWriteTime(Url))
    End Sub

    <Fact>
    Public Sub CtrlCCopiesTheLinkFilesToTheClipboard()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Tool.lnk=exe")
        OnUI(Sub()
                 SelectItems(F, "o")
                 Raise(F.LV, "OnKeyDown", New KeyEventArgs(Keys.C Or Keys.Control))
                 Dim Files() As String = CType(Clipboard.GetDataObject().GetData(DataFormats.FileDrop), String())
                 ' The program joins folder and name with a Windows backslash.
                 Assert.Equal(Desktop & "\Notes.lnk " & Desktop & "\Tool.lnk", String.Join(" ", Files.OrderBy(Function(N) N)))
             End Sub)
    End Sub

    <Fact>
    Public Sub RenameRenamesTheFileAndTheWatcherUpdatesTheItem()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Tool.lnk=exe")
        Assert.Empty(Dialogs(Sub()
                                 SelectItems(F, "Notes")
                                 Raise(F.LV, "OnBeforeLabelEdit", New LabelEditEventArgs(0))
                                 ' Enter reaches the window first (KeyPreview): it belongs to the edit and
                                 ' launches nothing. The edit ends with nothing selected, as after a click
                                 ' on empty space, and names its item.
                                 Press(F, Keys.Enter)
                                 F.LV.SelectedItems.Clear()
                                 Raise(F.LV, "OnAfterLabelEdit", New LabelEditEventArgs(0, "Memo"))
                             End Sub, "OK"))
        Assert.True(File.Exists(Path.Combine(Desktop, "Memo.lnk")))
        WaitWatchers(F)
        OnUI(Sub()
                 F.Tb1.Text = ""
                 Assert.Equal("Memo, Tool", ItemNames(F))
             End Sub)
        ' A name that another link has is refused.
        Assert.Equal({"A file with this name already exists."}, Dialogs(Sub()
                                                                          SelectItems(F, "Memo")
                                                                          Raise(F.LV, "OnAfterLabelEdit", New LabelEditEventArgs(0, "Tool"))
                                                                      End Sub, "OK"))
        Assert.True(File.Exists(Path.Combine(Desktop, "Memo.lnk")))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheFilesAfterConfirming()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Tool.lnk=exe")
        Dialogs(Sub()
                    SelectItems(F, "Notes")
                    Raise(F.LV, "OnKeyDown", New KeyEventArgs(Keys.Delete))
                End Sub, "No")
        Assert.True(File.Exists(Path.Combine(Desktop, "Notes.lnk")))
        Assert.Equal({"1 shortcut(s) will be deleted. Continue?"}, Dialogs(Sub() Raise(F.LV, "OnKeyDown", New KeyEventArgs(Keys.Delete)), "Yes"))
        Assert.False(File.Exists(Path.Combine(Desktop, "Notes.lnk")))
        WaitWatchers(F)
        OnUI(Sub()
                 F.Tb1.Text = ""
                 Assert.Equal("Tool", ItemNames(F))
             End Sub)
    End Sub

    <Fact>
    Public Sub PropertiesShowTheShortcutOrItsTargetAndTheProgramGoesOn()
        Dim F As frmMain = Fresh("Notes.lnk=txt")
        File.Delete(Shell32Log)
        OnUI(Sub()
                 SelectItems(F, "Notes")
                 ClickMenu(F, 11, 0)
             End Sub)
        Assert.Equal({Desktop & "\Notes.lnk"}, LogLines(Shell32Log, 1))
        OnUI(Sub() ClickMenu(F, 11, 1))
        Assert.Equal({Path.Combine(Targets, "Notes.txt")}, LogLines(Shell32Log, 1))
    End Sub

End Class
