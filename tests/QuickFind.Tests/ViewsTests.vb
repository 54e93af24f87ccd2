Imports System.IO
Imports System.Threading
Imports QuickFind

''' <summary>
''' Views, sorting, selecting and the dead-link search.
''' </summary>
Public Class ViewsTests
    Inherits ProgramTest

    ''' <summary>
    ''' Walks from the View menu, item 1 of the main menu, down the given indices; ViewMenu(F, 1, 0)
    ''' is the first entry of its second submenu, and with no indices the View menu itself is
    ''' returned.
    ''' </summary>
    Private Function ViewMenu(ByVal F As frmMain, ParamArray Path() As Integer) As MenuItem
        Dim Item As Menu = F.Menu.MenuItems(1)
        For Each Index As Integer In Path
            Item = Item.MenuItems(Index)
        Next
        Return CType(Item, MenuItem)
    End Function

    <Fact>
    Public Sub TheViewLinkListsTheSavedViewsUntilTheFirstGapAndSwitchesToOne()
        Dim F As frmMain = Fresh("Notes.lnk=txt")
        ' View 6 stays empty, so the menu lists saved views only up to Mine, and the view saved at
        ' 7 is not offered.
        SaveView(5, "Mine", "", False, Sort_By.FileName, "")
        SaveView(7, "After a gap", "0", False, Sort_By.FileName, "")
        Dim Texts As String = ""
        Popup(F, Sub() Raise(F.LinkLabel1, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(F.LinkLabel1.Links(0))),
              Sub(Menu)
                  Texts = String.Join(", ", Menu.MenuItems.Cast(Of MenuItem).Select(Function(M) M.Text))
                  ' Item 3 is Favorites among the five built-in views, and choosing it stores 3 as
                  ' the last index.
                  Menu.MenuItems(3).PerformClick()
              End Sub)
        Assert.Equal("Desktop, Start menu, Desktop & Start menu, Favorites, Recent documents, Mine, -, Custom view...", Texts)
        WaitLoaded(F)
        Assert.Equal("3", Setting("LastIndex"))
        ' Favorites, which only Windows has, list nothing here.
        OnUI(Sub()
                 Assert.Equal("> Favorites", F.LinkLabel1.Text)
                 Assert.Equal("", ItemNames(F))
             End Sub)
        ' A view with no folder ticked lists the Desktop, and opening it adds no link a second time.
        For Each View As Integer In {5, 5, 0}
            Popup(F, Sub() Raise(F.LinkLabel1, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(F.LinkLabel1.Links(0))), Sub(Menu) Menu.MenuItems(View).PerformClick())
            WaitLoaded(F)
            OnUI(Sub() Assert.Equal("Notes", ItemNames(F)))
        Next
        OnUI(Sub()
                 ' View 2 and a last index of 2 are put back as the current view.
                 GetCurrentViewByIndex(2)
                 SaveXMLVal("Settings", "LastIndex", "2")
             End Sub)
    End Sub

    <Fact>
    Public Sub CustomViewDialogSavesANewViewAndDeletingMovesTheLaterOnesDown()
        Dim F As frmMain = Fresh()
        Dialogs(Sub() ViewMenu(F, 0).PerformClick(),
                Sub(Dlg, Count)
                    Dim Views As ComboBox = Controls(Dlg).OfType(Of ComboBox).First()
                    ' The last entry is <New view>; with the five views and it, the list holds
                    ' six.
                    Views.SelectedIndex = Views.Items.Count - 1
                    ' Without a description nothing is saved.
                    Reply(Dlg, "Save")
                    Assert.Equal(6, Views.Items.Count)
                    Controls(Dlg).OfType(Of TextBox).First().Text = "Mine"
                    Dim Folders As CheckedListBox = Controls(Dlg).OfType(Of CheckedListBox).First()
                    Folders.SetItemChecked(0, True)
                    ' Folder items 0 and 7 are ticked, and they are saved as "0;7".
                    Folders.SetItemChecked(7, True)
                    Controls(Dlg).OfType(Of ComboBox).Last().SelectedIndex = Sort_By.DateCreated
                    Controls(Dlg).OfType(Of CheckBox).First().Checked = True
                    ' Saved as the sixth view, Mine sits at index 5 until the delete below.
                    Reply(Dlg, "Save")
                    Views.SelectedIndex = 1
                    ' Deleting view 1 shifts every later view down by one: Mine moves from
                    ' CustomView5 to CustomView4, the now unused CustomView5 is emptied, and the
                    ' current view 2 becomes 1.
                    Reply(Dlg, "Delete")
                    Assert.Equal("Desktop, Desktop & Start menu, Favorites, Recent documents, Mine, <New view>", String.Join(", ", Views.Items.Cast(Of String)))
                    ' The current view, changed here, is what the window shows once the dialog closes.
                    Views.SelectedIndex = 1
                    Controls(Dlg).OfType(Of TextBox).First().Text = "Both"
                    Controls(Dlg).OfType(Of ComboBox).Last().SelectedIndex = Sort_By.DateCreated
                    Reply(Dlg, "Save")
                    Reply(Dlg, "Close")
                End Sub)
        ' Sort_By.DateCreated is stored as 2 and the ticked reverse box as True.
        Assert.Equal("Mine 0;7 2 True", String.Join(" ", {"Description", "Folders", "SortBy", "Reverse"}.Select(Function(N) XML.GetXMLVal("CustomView4", N, ""))))
        Assert.Equal("", XML.GetXMLVal("CustomView5", "Description", ""))
        ' The current view (2, "Desktop & Start menu") moved down with the others.
        Assert.Equal("1", Setting("LastIndex"))
        WaitLoaded(F)
        OnUI(Sub() Assert.Equal("> Both 2", F.LinkLabel1.Text & " " & CInt(CurrentView.SortBy)))
    End Sub

    <Fact>
    Public Sub SortMenuSortsByNamePathOrDateAndReverses()
        Dim F As frmMain = Fresh()
        Directory.CreateDirectory(Path.Combine(Desktop, "sub"))
        For Each Link As String In {"Gamma.lnk=txt", "Alpha.lnk=txt", "sub/Beta.lnk=txt"}
            MakeLink(Path.Combine(Desktop, Link))
            ' Links are made over a second apart so their creation times differ; by date they come
            ' in the order made: Gamma, Alpha, Beta.
            Thread.Sleep(1100)
        Next
        ' View menu item 6 is clicked and the load awaited, so the three new links are listed
        ' before any sorting.
        OnUI(Sub() ViewMenu(F, 6).PerformClick())
        WaitLoaded(F)
        OnUI(Sub()
                 ' Sort submenu item 0 sorts by name and item 5 reverses the order.
                 ViewMenu(F, 1, 0).PerformClick()
                 Assert.Equal("Alpha, Beta, Gamma", ItemNames(F))
                 ViewMenu(F, 1, 5).PerformClick()
                 Assert.Equal("Gamma, Beta, Alpha", ItemNames(F))
                 ViewMenu(F, 1, 4).PerformClick()
                 ViewMenu(F, 1, 2).PerformClick()
                 Assert.Equal("Gamma, Alpha, Beta", ItemNames(F))
                 ' By path the folder comes first, then the name within it.
                 ViewMenu(F, 1, 1).PerformClick()
                 Assert.Equal("Beta, Alpha, Gamma", ItemNames(F))
                 ' Each sort is written to CustomView2, the view in use: SortBy 1 for the path
                 ' sort, and Reverse False.
                 Assert.Equal("1 False", XML.GetXMLVal("CustomView2", "SortBy", "") & " " & XML.GetXMLVal("CustomView2", "Reverse", ""))
                 ' Opening the View menu marks the current sort and Smart Sort, which the click turns off.
                 Raise(F.Menu.MenuItems(1), "OnPopup", EventArgs.Empty)
                 Assert.True(ViewMenu(F, 1, 1).Checked)
                 ' Item 7 is Smart Sort, and clicking it saves False.
                 ViewMenu(F, 1, 7).PerformClick()
                 Assert.Equal("False", Setting("UseSmartSort"))
             End Sub)
    End Sub

    <Fact>
    Public Sub SelectAllNoneAndInvert()
        Dim F As frmMain = Fresh("A.lnk=txt", "B.lnk=txt", "C.lnk=txt")
        OnUI(Sub()
                 ViewMenu(F, 4, 0).PerformClick()
                 Assert.Equal(3, F.LV.SelectedItems.Count)
                 ViewMenu(F, 4, 1).PerformClick()
                 Assert.Equal(0, F.LV.SelectedItems.Count)
                 F.LV.Items(0).Selected = True
                 ' Invert flips each item's selection, so with A alone selected, B and C remain.
                 ViewMenu(F, 4, 2).PerformClick()
                 Assert.Equal("B C", String.Join(" ", F.LV.SelectedItems.Cast(Of ListViewItem).Select(Function(I) I.Text)))
             End Sub)
    End Sub

    <Fact>
    Public Sub FindDeadLinksListsOnlyLinksWhoseTargetIsGoneUntilANewSearch()
        ' A "=gone" spec makes a link whose target does not exist, while Notes points at a real
        ' file.
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Gone.lnk=gone", "Lost.lnk=gone")
        OnUI(Sub() ViewMenu(F, 5).PerformClick())
        Assert.True(Eventually(Function() ItemNames(F) = "Gone, Lost"))
        OnUI(Sub()
                 ' While dead links are listed the search box is read-only; F3 starts a new
                 ' search, making it editable and listing every link again.
                 Assert.True(F.Tb1.ReadOnly)
                 Press(F, Keys.F3)
                 Assert.False(F.Tb1.ReadOnly)
                 Assert.Equal("Gone, Lost, Notes", ItemNames(F))
             End Sub)
    End Sub

    <Fact>
    Public Sub SelectColourOpensTheOptionsOnTheColoursTab()
        Dim F As frmMain = Fresh()
        Dim Tab As String = ""
        Dialogs(Sub() ViewMenu(F, 2).PerformClick(),
                Sub(Dlg, Count)
                    ' View item 2 opens the Options dialog; cTab2 is its tab control, read before
                    ' the dialog is closed.
                    Tab = Control(Of TabControl)(Dlg, "cTab2").SelectedTab.Text
                    Reply(Dlg, "Close")
                End Sub)
        Assert.Equal("Colours", Tab)
    End Sub

End Class
