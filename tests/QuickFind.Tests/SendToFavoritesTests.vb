Imports System.IO
Imports Microsoft.Win32
Imports QuickFind

''' <summary>
''' The Send To submenu and the QuickFind favorites menu.
''' </summary>
Public Class SendToFavoritesTests
    Inherits ProgramTest

    ''' <summary>
    ''' Raises the popup event before clicking, as opening the menu would, so whatever its handler
    ''' prepares is in place; item 2 holds the Send To entries, and Entry, an enum value, serves
    ''' directly as the index within them.
    ''' </summary>
    Private Sub SendTo(ByVal F As frmMain, ByVal Entry As Module1.SendTo)
        Raise(CM2, "OnPopup", EventArgs.Empty)
        CM2.MenuItems(2).MenuItems(Entry).PerformClick()
    End Sub

    <Fact>
    Public Sub SendToQuickLaunchCopiesTheLinkAndF6RefusesTheDesktopItCameFrom()
        ' A spec such as "Notes.lnk=txt" makes a desktop link named Notes; the target asserted
        ' below shows that it points at Notes.txt in Targets.
        Dim F As frmMain = Fresh("Notes.lnk=txt")
        Dim QuickLaunch As String = GetAllUsersPath(AllUsersPath.QuickLaunch)
        Directory.CreateDirectory(QuickLaunch)
        OnUI(Sub()
                 SelectItems(F, "Notes")
                 SendTo(F, Module1.SendTo.QuickLaunch)
             End Sub)
        ' The link that lands in Quick Launch still resolves to the original target, not to the
        ' desktop link it was sent from.
        Assert.Equal(Path.Combine(Targets, "Notes.txt"), GetTarget(Path.Combine(QuickLaunch, "Notes.lnk")))
        ' Dialogs runs the action, answers each message box with OK and returns their texts; F6
        ' with the desktop link still selected must give exactly one box, refusing to put the link
        ' into the folder it is already in.
        Assert.Equal({"'Notes' is already in this folder." & vbNewLine & "Source and destination are the same."}, Dialogs(Sub() Press(F, Keys.F6), "OK"))
    End Sub

    <Fact>
    Public Sub SendToRunAndRunOnceWriteTheTargetIntoTheRegistryAndGoogleSearchesTheName()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Example.url=http://www.example.com/")
        Const Run As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
        OnUI(Sub()
                 ' Selecting by "e" takes both links, since both names contain it, so one send
                 ' writes two Run values.
                 SelectItems(F, "e")
                 SendTo(F, Module1.SendTo.AutoRunRegistry)
                 SelectItems(F, "Notes")
                 SendTo(F, Module1.SendTo.RunOnce)
             End Sub)
        ' Values are named after the link without its extension; a .lnk stores its resolved target
        ' and a .url the shortcut file itself. They are deleted here so the machine-wide key is
        ' left as it was found.
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey(Run, True)
            Assert.Equal(Path.Combine(Targets, "Notes.txt"), Key.GetValue("Notes"))
            Assert.Equal(Path.Combine(Desktop, "Example.url"), Key.GetValue("Example"))
            Key.DeleteValue("Notes") : Key.DeleteValue("Example")
        End Using
        Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey(Run & "Once", True)
            Assert.Equal(Path.Combine(Targets, "Notes.txt"), Key.GetValue("Notes"))
            Key.DeleteValue("Notes")
        End Using
        Assert.Equal({"No web browser could be started."}, Dialogs(Sub() SendTo(F, Module1.SendTo.Google), "OK"))
    End Sub

    <Fact>
    Public Sub FavoritesMenuOpensAddsToAndMakesFoldersAndLaunchesFavorites()
        Dim F As frmMain = Fresh("Notes.lnk=txt")
        Dim Favs As String = GetFavDirPath()
        Directory.CreateDirectory(Path.Combine(Favs, "Tools"))
        MakeLink(Path.Combine(Favs, "Editor.lnk=exe"))
        Dim Menu As MenuItem = OnUI(Function() F.Menu.MenuItems(2))
        Dim Texts = Function() String.Join(", ", Menu.MenuItems.Cast(Of MenuItem).Select(Function(M) M.Text))
        OnUI(Sub()
                 Raise(Menu, "OnPopup", EventArgs.Empty)
                 ' The folder Tools follows the three commands and the separator, and a link's
                 ' text carries an & before its name.
                 Assert.StartsWith("Open favorites folder, Add selected links here, New folder..., -, Tools, ", Texts())
                 Assert.Contains("&Editor", Texts())
                 Menu.MenuItems(0).PerformClick()
                 SelectItems(F, "Notes")
                 Menu.MenuItems(1).PerformClick()
             End Sub)
        Assert.Equal({Favs}, LogLines(ExplorerLog, 1))
        Assert.True(File.Exists(Path.Combine(Favs, "Notes.lnk")))

        ' A new folder takes its name from an input box; no name makes none.
        Assert.Equal({"Favorites"}, Dialogs(Sub() Menu.MenuItems(2).PerformClick(), "Cancel"))
        Assert.Equal(1, Directory.GetDirectories(Favs).Length)
        ' Answering "=New" names the folder New, and the selected link is copied into the new
        ' folder as well.
        Dialogs(Sub() Menu.MenuItems(2).PerformClick(), "=New")
        Assert.True(File.Exists(Path.Combine(Favs, "New", "Notes.lnk")))

        ' A favorite launches from the menu and joins the recent links.
        Dialogs(Sub()
                    Raise(Menu, "OnPopup", EventArgs.Empty)
                    Menu.MenuItems.Cast(Of MenuItem).First(Function(M) M.Text = "&Editor").PerformClick()
                End Sub, "OK")
        ' Launching a favorite adds it to the recent links kept in the XML file.
        Assert.Contains("Name=""Editor""", File.ReadAllText(XML.XML_File))
    End Sub

End Class
