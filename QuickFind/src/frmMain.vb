Imports QuickFind_DLL
Imports QuickFind_DLL.clsAPI
Imports System.IO
Imports System.Threading
Imports System.Drawing.Drawing2D
Imports System.Reflection

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared default instance returned by DefInstance. New stores itself here when it is built
    ''' through DefInstance or when this class declares the program's entry point.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As frmMain
    ''' <summary>
    ''' True only while the DefInstance getter is constructing a new form, so that New knows to
    ''' register itself as the default instance.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Only the process that creates the named mutex (CreatedNew True) builds and shows the form;
    ''' a second start ends without touching the running one.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Dim CreatedNew As Boolean
        ' Asks for initial ownership; CreatedNew reports whether this call created the mutex, which
        ' is the single-instance test.
        Dim m As New System.Threading.Mutex(True, "QuickFind_{DA1CA58F-E4E5-4c87-9F7A-C7DAF7407800}", CreatedNew)
        ' Only the process that created the mutex sets up the form; everything up to
        ' Application.Run belongs to the first instance.
        If CreatedNew = True Then
            ' Without a settings file, the default views are written before anything else, so the
            ' CustomView entries read later (for example by LinkLabel1_LinkClicked) exist.
            If FileExists(XML_File) = False Then
                SetDefaultViews()
            End If
            Dim p As String
            ' Command returns the whole argument string. Only the exact text "/s" is recognised
            ' below; any other or additional argument starts the window visible.
            p = Command()
            Dim i As Integer
            ' Index of the view to load, taken from the stored LastIndex and defaulting to 2; it
            ' is applied by GetCurrentViewByIndex once placement is done.
            i = CInt(GetXMLVal("Settings", "LastIndex", CStr(2)))
            Dim frmMain As New frmMain
            frmMain.NotifyIcon1.Visible = True
            ' The form starts fully transparent. The hidden-start branches set the final opacity
            ' at once, while the visible branch leaves Timer1 to raise it.
            frmMain.Opacity = 0
            frmMain.AllowOpacity = CBool(GetXMLVal("Settings", "AllowOpacity", CStr(False)))
            ' There are two hidden starts, the StartMinimized setting and the "/s" argument. Both
            ' set ShowInTaskbar to False, which frmMain_Shown reads as the signal to move the
            ' window to the tray.
            If CBool(GetXMLVal("Settings", "StartMinimized", CStr(False))) = True Then
                If frmMain.AllowOpacity = True Then
                    frmMain.Opacity = CDbl(GetXMLVal("Settings", "Opacity", CStr(0.5)))
                Else
                    frmMain.Opacity = 1
                End If
                frmMain.Visible = False
                frmMain.ShowInTaskbar = False
            Else
                If p = "/s" Then
                    If frmMain.AllowOpacity = True Then
                        frmMain.Opacity = CDbl(GetXMLVal("Settings", "Opacity", CStr(0.5)))
                    Else
                        frmMain.Opacity = 1
                    End If
                    frmMain.Visible = False
                    frmMain.ShowInTaskbar = False
                Else
                    ' Visible start: FadeIn tells Timer1_Tick to raise Opacity step by step from 0
                    ' until it reaches the target.
                    frmMain.FadeIn = True
                    frmMain.Timer1.Start()
                End If
            End If
            'Start
            Dim navw As Integer = CInt(GetXMLVal("Settings", "frmMainWidth", CStr(250)))
            Dim navh As Integer = CInt(GetXMLVal("Settings", "frmMainHeight", CStr(330)))
            ' The default position puts the client area in the bottom-right corner of the primary
            ' working area. For example, a working area whose right edge is at 1920 and a width of
            ' 250 give a left of 1670. Stored frmMainLeft and frmMainTop values replace these
            ' defaults.
            Dim navl As Integer = Screen.PrimaryScreen.WorkingArea.Right - navw
            Dim navt As Integer = Screen.PrimaryScreen.WorkingArea.Bottom - navh
            'laden
            navl = CInt(XML.GetXMLVal("Settings", "frmMainLeft", CStr(navl)))
            navt = CInt(XML.GetXMLVal("Settings", "frmMainTop", CStr(navt)))

            Dim borderheight, borderwidth As Integer
            ' The stored width and height are client sizes, but the screen check needs outer
            ' edges, so the frame and border thickness is measured from the freshly built form.
            borderheight = frmMain.Height - frmMain.ClientSize.Height
            borderwidth = frmMain.Width - frmMain.ClientSize.Width
            Dim newt, newl, new_r, new_b As Integer
            newt = navt : newl = navl
            ' new_r and new_b are the outer right and bottom edges the window would have at the
            ' stored position.
            new_r = navl + navw + borderwidth
            new_b = navt + navh + borderheight
            ' Clamping example: stored left 1800, width 250, border width 16 and working-area
            ' right 1920 give a right edge of 2066, so left becomes 1920-250-16=1654. Right and
            ' bottom are corrected first and top and left last, so a window larger than the screen
            ' ends up pinned to the top-left corner.
            Dim monitor As Rectangle = Screen.PrimaryScreen.WorkingArea

            'if its off to the right or bottom of the screen
            If new_r > monitor.Right Then newl = monitor.Right - navw - borderwidth
            If new_b > monitor.Bottom Then newt = monitor.Bottom - navh - borderheight
            'if its off to the left or top of the screen
            If newt < monitor.Top Then newt = monitor.Top
            If newl < monitor.Left Then newl = monitor.Left

            ' The position is set first and then the client size, matching SetfrmMainBounds, which
            ' records Location and the client rectangle's size. The saved values therefore
            ' round-trip unchanged.
            frmMain.SetDesktopLocation(newl, newt)
            frmMain.SetClientSizeCore(navw, navh)
            ' Records the placement just applied, so SavefrmMainBounds writes valid values even if
            ' the user never moves or resizes the window.
            frmMain.SetfrmMainBounds()

            ' TopMost defaults to True when the setting is absent.
            frmMain.TopMost = CBool(XML.GetXMLVal("Settings", "TopMost", CStr(True)))
            ' Loads view i into ModLinks.CurrentView before the form loads. Loadcache later reads
            ' that view's Folders, SortBy, Reverse, Desc and Index.
            ModLinks.GetCurrentViewByIndex(i)
            frmMain.BackColor = Color.FromArgb(83, 115, 191)
            frmMain.ButtonReset.BackColor = SystemColors.Control
            Dim col As Color = System.Drawing.Color.FromArgb(70, 70, 70)
            frmMain.Lbl_HideLV.TabStop = False
            frmMain.Label1.ForeColor = col
            frmMain.Label2.ForeColor = col
            frmMain.stsLabel.ForeColor = col
            ' The control layout must be computed here, because frmMain_Resize ignores resizes
            ' until frmMain_Load has set frmMainReady.
            frmMain.ResizeProc()
            GC.KeepAlive(m)  ' das garantiert, dass Mutex weiter existiert, bis es geschlossen wird
            ' Blocks until the form closes. Closing passes through OnEXIT, which stops the process
            ' with End.
            Application.Run(frmMain)
            m.ReleaseMutex()
        Else
            ' A second instance reaches this point with no message loop running. Main then returns
            ' and the process ends without touching the first instance.
            Application.Exit()
        End If
    End Sub
    ''' <summary>
    ''' Lazily creates a new form when none is stored or the stored one has been disposed. The flag
    ''' set around the constructor makes New register the new form as the default instance.
    ''' </summary>
    Public Shared Property DefInstance() As frmMain
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmMain()
                m_InitializingDefInstance = False
            End If
            ' Assigning to the property's own name sets the getter's return value.
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmMain)
            m_vb6FormDefInstance = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
        ' Double buffering combined with UserPaint and ResizeRedraw makes frmMain_Paint redraw the
        ' rounded header frame on every resize without flicker.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.CacheText Or ControlStyles.DoubleBuffer, True)
        ' New registers itself only when no default instance exists yet. It does so when
        ' DefInstance is constructing it, or when this class declares the program's entry point.
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    'Das Startformular ist die Standardinstanz
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' The eight watchers share three handlers. Created and Deleted events go through InvokeTR,
        ' and renames go through FSW_OnRenamed. Loadcache switches their events off, and
        ' Thread_WaitUntilREADY switches on the watcher that last fired.
        AddHandler FSW_Desktop.Created, AddressOf FSW_OnCreated
        AddHandler FSW_Desktop.Renamed, AddressOf FSW_OnRenamed
        AddHandler FSW_Desktop.Deleted, AddressOf FSW_OnDeleted
        AddHandler FSW_Desktop_A.Created, AddressOf FSW_OnCreated
        AddHandler FSW_Desktop_A.Renamed, AddressOf FSW_OnRenamed
        AddHandler FSW_Desktop_A.Deleted, AddressOf FSW_OnDeleted
        AddHandler FSW_Startmenu.Created, AddressOf FSW_OnCreated
        AddHandler FSW_Startmenu.Renamed, AddressOf FSW_OnRenamed
        AddHandler FSW_Startmenu.Deleted, AddressOf FSW_OnDeleted
        AddHandler FSW_Startmenu_A.Created, AddressOf FSW_OnCreated
        AddHandler FSW_Startmenu_A.Renamed, AddressOf FSW_OnRenamed
        AddHandler FSW_Startmenu_A.Deleted, AddressOf FSW_OnDeleted
        AddHandler FSW_QuickLaunch.Created, AddressOf FSW_OnCreated
        AddHandler FSW_QuickLaunch.Renamed, AddressOf FSW_OnRenamed
        AddHandler FSW_QuickLaunch.Deleted, AddressOf FSW_OnDeleted
        AddHandler FSW_Favorites.Created, AddressOf FSW_OnCreated
        AddHandler FSW_Favorites.Renamed, AddressOf FSW_OnRenamed
        AddHandler FSW_Favorites.Deleted, AddressOf FSW_OnDeleted
        AddHandler FSW_Recent.Created, AddressOf FSW_OnCreated
        AddHandler FSW_Recent.Renamed, AddressOf FSW_OnRenamed
        AddHandler FSW_Recent.Deleted, AddressOf FSW_OnDeleted
        AddHandler FSW_QuickFind_Favorites.Created, AddressOf FSW_OnCreated
        AddHandler FSW_QuickFind_Favorites.Renamed, AddressOf FSW_OnRenamed
        AddHandler FSW_QuickFind_Favorites.Deleted, AddressOf FSW_OnDeleted
        ' CM1 belongs to the tray icon and CM3 to the search box. CM2 is attached to LV on demand
        ' by LV_SelectedIndexChanged and LV_MouseUp.
        NotifyIcon1.ContextMenu = CM1
        Tb1.ContextMenu = CM3
        AddHandler CM1.Popup, AddressOf CM1_OnPopup
        AddHandler CM2.Popup, AddressOf CM2_OnPopup
        AddHandler CM3.Popup, AddressOf C3OnPopUpMenu
        ' Builds the main menu. It runs after InitializeComponent because the menu items take
        ' their images from ImageList1.
        GetLngCaptions()
    End Sub

    ''' <summary>
    ''' Handles the "open favorites folder" entry, which GetLngCaptions and
    ''' mnu_Eventhandler_Favs_OnPopup both place at position 0; no other index is acted on.
    ''' </summary>
    Public Sub C4OnClickEvent(ByVal sender As Object, ByVal e As EventArgs)
        Dim M As MenuItemEx = CType(sender, MenuItemEx)
        Select Case M.Index
            Case 0
                OpenFavFolderInExplorer()
        End Select
    End Sub
    ''' <summary>
    ''' The item's Tag holds the parent folder. The user is asked for a subfolder name, and an empty
    ''' answer cancels. The folder is created if it is missing, and then the selected list files are
    ''' copied into it by AddFavorite.
    ''' </summary>
    Public Sub C4_Add_FavoriteToDir(ByVal sender As Object, ByVal e As EventArgs)
        Dim M As MenuItemEx = CType(sender, MenuItemEx)
        Dim NewDir As String
        NewDir = Path.GetFileName(CStr(M.Tag))
        NewDir = ShowInputBox(GetLngStringByName("Fav_04") & " " & NewDir, Me, NewDir, GetLngStringByName("String_NewFolder"), 0, 0, 0)
        If NewDir = "" Then Exit Sub
        Dim FullPath As String
        ' A typed name that already exists is not an error: the existing folder is reused.
        FullPath = M.Tag & "\" & NewDir
        Try
            If Directory.Exists(FullPath) = True Then
                AddFavorite(FullPath)
            Else
                Directory.CreateDirectory(FullPath)
                AddFavorite(FullPath)
            End If
        Catch ex As Exception
            ShowErrMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the selected list files into the folder stored in the item's Tag by AddFavsToMenu.
    ''' </summary>
    Public Sub C4_Add_Favorite(ByVal sender As Object, ByVal e As EventArgs)
        'C4 for context menu favorites
        Dim M As MenuItemEx = CType(sender, MenuItemEx)
        AddFavorite(CStr(M.Tag))
    End Sub
    'Create ContextMenu for NotifyIcon
    Public Sub CM1_OnPopup(ByVal sender As Object, ByVal e As EventArgs)
        ' The resource set supplies the localized captions. It is disposed at the end, because the
        ' menu is rebuilt on every popup.
        Dim rs As Resources.ResourceSet
        rs = GetResourceSet()
        ' Rebuilt on every popup so language changes show. Positions 0 to 2 are dispatched by
        ' Index in CM1_OnClick, and Exit must stay last for CM1_Exit_OnClick.
        CM1.MenuItems.Clear()
        With CM1.MenuItems
            .Add(rs.GetString("String_Search"), AddressOf CM1_OnClick)
            .Add(rs.GetString("String_Options"), AddressOf CM1_OnClick)
            .Add(rs.GetString("String_About"), AddressOf CM1_OnClick)
            .Add("-") '3
            .Add("-") '4, wird nur angezeigt, wenn Recentfiles vorhanden
            .Add(rs.GetString("String_Exit"), AddressOf CM1_Exit_OnClick)
        End With

        CM1.MenuItems(0).DefaultItem = True

        ' The first separator is hidden; XML_LoadRecentFiles runs after the fixed items are in
        ' place.
        CM1.MenuItems(3).Visible = False
        XML_LoadRecentFiles()
        rs.Dispose()
    End Sub
    ''' <summary>
    ''' The clicked item's position in the Send To submenu is cast directly to Module1.SendTo. The
    ''' submenu order in CM2_OnPopup, separators included, must therefore follow the enum values.
    ''' </summary>
    Public Sub MenuSendTo_OnClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim m As MenuItemEx = CType(sender, MenuItemEx)
        SendLinksTo(CType(m.Index, Module1.SendTo))
    End Sub
    Public Sub C3OnPopUpMenu(ByVal sender As Object, ByVal e As EventArgs)
        ' The clipboard is read at popup time, so Paste is enabled only while string data is
        ' actually present.
        Dim iData As IDataObject = Clipboard.GetDataObject()

        Dim rs As Resources.ResourceSet
        rs = GetResourceSet()
        CM3.MenuItems.Clear()
        With CM3.MenuItems
            .Add(New MenuItemEx(rs.GetString("String_Paste"), AddressOf C3OnClickEvent, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_Copy"), AddressOf C3OnClickEvent, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_Undo"), AddressOf C3OnClickEvent, Nothing, Nothing, Nothing, True, Nothing, Nothing))
        End With

        CM3.MenuItems(0).Enabled = iData IsNot Nothing AndAlso iData.GetDataPresent(GetType(String))

        CM3.MenuItems(1).Enabled = Tb1.SelectionLength > 0
        CM3.MenuItems(2).Enabled = Tb1.CanUndo
        rs.Dispose()
    End Sub
    ''' <summary>
    ''' Dispatches on the Tag numbers set by BuildSortContextmenu: 0–2 choose the sort field, 4 and
    ''' 5 the direction, and 7 toggles Smart Sort. The sort cases store the view, re-sort the source
    ''' list, refresh ListViewItemsCACHE and refilter.
    ''' </summary>
    Public Sub C5OnClickEvent(ByVal sender As Object, ByVal e As EventArgs)
        Dim CM As MenuItemEx = CType(sender, MenuItemEx)
        ' Tag is an Object, so each Case compares it late-bound against the integer constants.
        Select Case CM.Tag
            Case 0 'Sort by Filename
                ModLinks.CurrentView.SortBy = Sort_By.FileName
            Case 1 'Sort by Targetname
                ModLinks.CurrentView.SortBy = Sort_By.FilePath
            Case 2 'Sort by Date File Created
                ModLinks.CurrentView.SortBy = Sort_By.DateCreated
            Case 4 'Sort Forward (A-Z)
                ModLinks.CurrentView.Reverse = False
            Case 5 'Sort Reverse (Z-A)
                ModLinks.CurrentView.Reverse = True
            Case 7
                ' The Smart Sort toggle changes only the setting and the filter result. The source
                ' order is untouched and the view is not saved.
                CM.Checked = Not CM.Checked
                SaveXMLVal("Settings", "UseSmartSort", CStr(CM.Checked))
                If Tb1.Text = "" Then Exit Sub
                FindLinks(Tb1.Text, CM.Checked)
                Exit Sub
        End Select
        SaveCurrentView()
        ' This is the same re-sort step used by UpdateList and Loadcache. ListViewItemsCACHE is
        ' refreshed right after every change to ListViewItems.
        ModLinks.ListViewItems.AddRange(SortListViewItemsArray(ModLinks.CurrentView.SortBy, ModLinks.CurrentView.Reverse))
        ModLinks.ListViewItemsCACHE = CType(ModLinks.ListViewItems.Clone, ArrayList)
        ' SmartSort is False here, so the relevance ordering is skipped and the newly chosen sort
        ' order shows as it is.
        FindLinks(Tb1.Text, False)
    End Sub
    ''' <summary>
    ''' The positions match the build order in C3OnPopUpMenu: 0 pastes, 1 copies and 2 undoes.
    ''' </summary>
    Public Sub C3OnClickEvent(ByVal sender As Object, ByVal e As EventArgs)
        Dim CM As MenuItemEx = CType(sender, MenuItemEx)
        Select Case CM.Index
            Case 0
                Tb1.Paste()
            Case 1
                Tb1.Copy()
            Case 2
                Tb1.Undo()
        End Select
    End Sub
    ''' <summary>
    ''' Positions 0 to 2 are Search, Options and About. Search brings the window back from the tray
    ''' and puts the caret in the search box.
    ''' </summary>
    Public Sub CM1_OnClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim DefaultmenuItem As MenuItem = CType(sender, MenuItem)
        Select Case DefaultmenuItem.Index
            Case 0 'Search
                Visible = True
                Me.WindowState = FormWindowState.Normal
                Tb1.Focus()
            Case 1 'Options
                ShowPropertiesDialog()
            Case 2
                Dim frm As New frmInfo
                ' Centres the About dialog on the primary working area. For example, width 1920
                ' and a dialog 400 wide give x = 960-200 = 760.
                frm.SetBounds(CInt((Screen.PrimaryScreen.WorkingArea.Width / 2) - (frm.Width / 2)), CInt((Screen.PrimaryScreen.WorkingArea.Height / 2) - (frm.Height / 2)), frm.Width, frm.Height)
                frm.ShowDialog(Me)
        End Select
    End Sub
    'End
    Public Sub CM1_Exit_OnClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Only the last item of CM1 closes the form. Close raises frmMain_Closing, which may delay
        ' the exit until the update thread ends.
        Dim ClickedOnMenuItem As MenuItem = CType(sender, MenuItem)
        Select Case ClickedOnMenuItem.Index
            Case CM1.MenuItems.Count - 1
                Close()
        End Select
    End Sub
    ''' <summary>
    ''' Position 0 of the Properties submenu shows the shortcut file itself, and position 1 shows
    ''' its target. For a .lnk whose target is gone, relinking is offered instead and no dialog
    ''' appears. The dialog runs on its own thread, and Prop_File carries the path to it.
    ''' </summary>
    Public Sub CM2_OnClick_ShowProp(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim M As MenuItem = CType(sender, MenuItem)
        Dim Path As String
        Dim ex As Exception
        Try
            ' Only the first selected item is used; CM2_OnPopup disables the Properties submenu
            ' when several items are selected.
            Path = CStr(LV.SelectedItems(0).Tag)
            ' Rebuilt from the folder plus the name Dir finds on disk. Any error leaves the dialog
            ' unshown.
            Path = IO.Path.GetDirectoryName(Path) & "\" & Dir(Path, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.Archive)
            Select Case M.Index
                Case 0
                    Prop_File = Path
                Case 1
                    Prop_File = CStr(GetTarget(Path))
                    Select Case IO.Path.GetExtension(Path).ToLower
                        Case ".lnk"
                            If TargetExists(Path) = False Then
                                UpdateLinkTarget(Path, True)
                                Exit Sub
                            End If
                    End Select
            End Select
            ' Prop_File is written just before the thread starts; ShowProp reads it on that
            ' thread.
            Thread_Start_ShowProperties()
        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' With nothing selected the menu stays empty. Top-level positions are fixed and CM2_OnClick
    ''' dispatches on them: 2 Send To, 4 find target, 5 copy target, 6 change target, 9 rename, 11
    ''' properties.
    ''' </summary>
    Public Sub CM2_OnPopup(ByVal sender As Object, ByVal e As EventArgs)
        Dim rs As Resources.ResourceSet
        rs = GetResourceSet()
        CM2.MenuItems.Clear()
        If LV.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        With CM2.MenuItems
            .Add(New MenuItemEx(rs.GetString("String_Run"), AddressOf CM2_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_Explorer"), AddressOf CM2_OnClick, Nothing, Nothing, ImageList1.Images.Item(2), True, Nothing, Nothing))
            ' Send To and Properties have no click handler of their own: they open submenus whose
            ' items carry the handlers.
            .Add(New MenuItemEx(rs.GetString("String_SendTo"), Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_FindTarget"), AddressOf CM2_OnClick, Nothing, Nothing, ImageList1.Images.Item(6), True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_CopyTarget"), AddressOf CM2_OnClick, Nothing, Nothing, ImageList1.Images.Item(7), True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_ChangeTarget"), AddressOf CM2_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_Copy"), AddressOf CM2_OnClick, Nothing, Nothing, ImageList1.Images.Item(14), True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_Rename"), AddressOf CM2_OnClick, Nothing, Nothing, ImageList1.Images.Item(3), True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_Delete"), AddressOf CM2_OnClick, Nothing, Nothing, ImageList1.Images.Item(4), True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_Prop"), Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
        End With


        'Submenu: Properties
        CM2.MenuItems(11).MenuItems.Add(New MenuItemEx(rs.GetString("String_Shortcut"), AddressOf CM2_OnClick_ShowProp, Nothing, Nothing, Nothing, True, Nothing, Nothing))
        CM2.MenuItems(11).MenuItems.Add(New MenuItemEx(rs.GetString("String_Target"), AddressOf CM2_OnClick_ShowProp, Nothing, Nothing, Nothing, True, Nothing, Nothing))

        CM2.MenuItems(0).DefaultItem = True

        Dim CMSendToItem As Menu.MenuItemCollection

        ' The submenu order is the Module1.SendTo order, because MenuSendTo_OnClick casts the
        ' clicked position to that enum. Separators sit at positions 5 and 9.
        CMSendToItem = CM2.MenuItems(2).MenuItems
        With CMSendToItem
            .Add(New MenuItemEx(rs.GetString("String_AutoRun") & " (" & Environment.UserName & ")", AddressOf MenuSendTo_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_AutoRun") & " (" & rs.GetString("String_AllUsers") & ")", AddressOf MenuSendTo_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx("Desktop (" & Environment.UserName & ")", AddressOf MenuSendTo_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx("Desktop (" & rs.GetString("String_AllUsers") & ")", AddressOf MenuSendTo_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_QuickLaunch"), AddressOf MenuSendTo_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_AutoRunReg"), AddressOf MenuSendTo_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_RunOnce"), AddressOf MenuSendTo_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(rs.GetString("String_SendToMenu"), AddressOf MenuSendTo_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx("Google...", AddressOf MenuSendTo_OnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
        End With

        Dim SelectedCount As Integer = LV.SelectedItems.Count
        Dim Solo As Boolean = SelectedCount <= 1

        CM2.MenuItems(2).MenuItems(7).Enabled = True
        ' For a .url item, Find Target, Send To position 8 and the target Properties entry are
        ' disabled. The extension test is a lowercase Like on the first selected Tag.
        If LCase(LV.SelectedItems(0).Tag) Like "*.url" Then
            CM2.MenuItems(4).Enabled = False
            CM2.MenuItems(2).MenuItems(8).Enabled = False
            CM2.MenuItems(11).MenuItems(1).Enabled = False 'Prop (Target)
        End If

        ' Copying or changing the target, renaming and Properties act on a single item, so they
        ' are enabled only when at most one item is selected.
        CM2.MenuItems(5).Enabled = Solo
        CM2.MenuItems(6).Enabled = Solo
        CM2.MenuItems(9).Enabled = Solo
        CM2.MenuItems(11).Enabled = Solo
        rs.Dispose()
    End Sub

    ''' <summary>
    ''' Dispatches on the clicked item's position in CM2 as built by CM2_OnPopup. Positions 2, 3 and
    ''' 7 are the Send To parent and separators, so nothing happens for them.
    ''' </summary>
    Public Sub CM2_OnClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim SelectedCount As Integer
        Dim Item As ListViewItemEx
        Dim SelectedItemIndex As Integer
        Dim MENU As MenuItem
        MENU = CType(sender, MenuItem)
        SelectedCount = LV.SelectedItems.Count
        If SelectedCount = 0 Then
            MsgBox("No Items selected")
            Exit Sub
        End If
        Item = CType(LV.SelectedItems(0), ListViewItemEx)

        SelectedItemIndex = Item.Index

        Dim SelectedPath As String
        SelectedPath = CStr(Item.Tag)
        Select Case MENU.Index
            ' Actions at positions 0 to 6 first check that the first selected file still exists. A
            ' missing one is offered for removal through DeleteOldLink and the action stops.
            Case Is < 7
                If FileExists(SelectedPath) = False Then
                    DeleteOldLink(SelectedItemIndex, Item)
                    Exit Sub
                End If
        End Select
        Select Case MENU.Index
            Case 0
                ExecuteSelectedLinks()
            Case 1
                ShowSelectedLinkTargets(ShowLink.PATH_InExplorer)
            Case 2
                'MENU Senden an...
            Case 3
                '-
            Case 4
                'SUCHE Explorer im PFAD
                ShowSelectedLinkTargets(ShowLink.TARGET_InExplorer)
            Case 5
                'COPY TARGET TO CLIPBOARD
                CopySelectedLinkTargetToClipboard()
            Case 6
                'UPDATE TARGET
                UpdateLinkTarget(SelectedPath, False)
            Case 7
                '-
            Case 8
                'COPY to Clipboard
                CopySelectedFilesToClipboard()
            Case 9
                ' Starts an in-place edit. LV_BeforeLabelEdit and LV_AfterLabelEdit then pass the
                ' new name to RenameLink.
                Item.BeginEdit()
            Case 10
                DeleteSelectedLinks()
        End Select
    End Sub
    ''' <summary>
    ''' Runs the file whose path is stored in the item's Tag, such as the file entries built by
    ''' AddFavsToMenu. A .lnk with a missing target is refused with a message. A successful run is
    ''' recorded through XML_SaveRecentFile.
    ''' </summary>
    Public Sub RecentMenuEvents(ByVal sender As Object, ByVal e As EventArgs)
        'For Recent Files
        Dim M As MenuItemEx = CType(sender, MenuItemEx)
        Dim path As String = CStr(M.Tag)
        If FileExists(path) Then

            If IO.Path.GetExtension(CStr(M.Tag)).ToLower = ".lnk" Then
                If TargetExists(path) = False Then
                    MsgBox(GetLngStringByName("Msg_03"), CType(MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, MsgBoxStyle))
                    Exit Sub
                End If
            End If
            ExecuteLink(path)
            XML_SaveRecentFile(path)
        Else
            MsgBox(GetLngStringByName("Msg_02"), CType(MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, MsgBoxStyle))
        End If
    End Sub
    ''' <summary>
    ''' Path handed from the UI thread to ShowProp; it is written before each
    ''' Thread_Start_ShowProperties call.
    ''' </summary>
    Public Prop_File As String
    Public Thread_ShowProperties As System.Threading.Thread
    ''' <summary>
    ''' Every call replaces Thread_ShowProperties with a new thread, because a Thread object can be
    ''' started only once.
    ''' </summary>
    Public Sub Thread_Start_ShowProperties()
        Thread_ShowProperties = New Thread(AddressOf ShowProp)
        Thread_ShowProperties.Start()
    End Sub
    ''' <summary>
    ''' Runs on the properties thread, so the system property sheet does not block the window's
    ''' message loop.
    ''' </summary>
    Public Sub ShowProp()
        clsAPI.ShowFileProperties(0, Prop_File)
        Thread_ShowProperties.Abort()
    End Sub
    ''' <summary>
    ''' Runs every selected item in order. A missing file offers removal and stops the loop. A .lnk
    ''' with a missing target opens the relink dialog and stops. Other errors are shown per item and
    ''' the loop goes on. If the loop completes and at least one item was selected, AutoMin (default
    ''' True) minimizes the window, which frmMain_Resize turns into hiding.
    ''' </summary>
    Public Sub ExecuteSelectedLinks()
        Dim SelectedCount As Integer
        SelectedCount = LV.SelectedItems.Count
        Dim Item As ListViewItemEx
        Dim SelectedPath As String
        Dim ext As String
        For SelectedIndex As Integer = 0 To SelectedCount - 1
            Try
                Item = CType(LV.SelectedItems(SelectedIndex), ListViewItemEx)
                SelectedPath = CStr(Item.Tag)
                ' Exit Sub here also skips the AutoMin step below, so the window stays open while
                ' the user answers.
                If FileExists(SelectedPath) = False Then
                    DeleteOldLink(Item.Index, Item)
                    Exit Sub
                End If
                ext = IO.Path.GetExtension(SelectedPath).ToLower
                If ext = ".lnk" Then
                    If TargetExists(SelectedPath) = False Then
                        UpdateLinkTarget(SelectedPath, True)
                        Exit Sub
                    End If
                End If

                ExecuteLink(SelectedPath)
                XML_SaveRecentFile(SelectedPath)
            Catch ex As Exception
                ShowErrMsg(ex)
            End Try
        Next
        If SelectedCount > 0 Then
            If CBool(GetXMLVal("Settings", "AutoMin", CStr(True))) = True Then
                Me.WindowState = FormWindowState.Minimized
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies a text for the first selected item: the target path for a .lnk, the URL for a .url,
    ''' and the item's own path otherwise. Any error is swallowed and leaves the clipboard as it
    ''' was.
    ''' </summary>
    Sub CopySelectedLinkTargetToClipboard()
        Dim SelectedItemPath As String
        Dim SelectedItem As ListViewItemEx
        Dim ext As String
        Try
            SelectedItem = CType(LV.SelectedItems(0), ListViewItemEx)
            SelectedItemPath = CStr(SelectedItem.Tag)
            ext = IO.Path.GetExtension(SelectedItemPath).ToLower
            If ext = ".lnk" Then
                SelectedItemPath = CStr(GetTarget(SelectedItemPath))
            ElseIf ext = ".url" Then
                SelectedItemPath = CStr(GetURL(SelectedItemPath))
            End If

            Clipboard.SetDataObject(SelectedItemPath)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Puts the selected files on the clipboard as a file-drop list, so they can be pasted in a
    ''' file manager.
    ''' </summary>
    Public Sub CopySelectedFilesToClipboard()
        Dim SelectedCount As Integer
        SelectedCount = LV.SelectedItems.Count
        Dim oDataObject As New DataObject()
        Dim Files As Array
        Files = Array.CreateInstance(GetType(String), SelectedCount)
        Dim SelectedItemPath As String
        Try
            For SelectedItemIndex As Integer = 0 To SelectedCount - 1
                SelectedItemPath = CStr(LV.SelectedItems(SelectedItemIndex).Tag)
                ' Each path is rebuilt from its folder plus the name Dir finds on disk. The
                ' ReadOnly, Hidden and Archive flags let Dir find such files as well as normal
                ' ones.
                Files(SelectedItemIndex) = Path.GetDirectoryName(SelectedItemPath) & "\" & Dir(SelectedItemPath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.Archive)
            Next
            oDataObject.SetData(DataFormats.FileDrop, Files)
            ' The second argument True keeps the data on the clipboard after the program exits.
            Clipboard.SetDataObject(oDataObject, True)
        Catch ex As Exception
        End Try
    End Sub
    Sub ShowSelectedLinkTargets(ByVal WhichTarget As ShowLink)
        Dim SelectedCount As Integer
        SelectedCount = LV.SelectedItems.Count

        For SelectedItem As Integer = 0 To SelectedCount - 1
            ShowLinkTargets(CStr(LV.SelectedItems(SelectedItem).Tag), WhichTarget)
        Next
    End Sub
    ''' <summary>
    ''' TARGET_InExplorer shows the shortcut's target and skips .url files. PATH_InExplorer opens a
    ''' folder view of the shortcut's own folder. Errors are reported and swallowed.
    ''' </summary>
    Sub ShowLinkTargets(ByVal Path As String, ByVal WhichTarget As ShowLink)
        Try
            Select Case WhichTarget
                Case ShowLink.TARGET_InExplorer
                    If GetFileExt(Path) <> ".url" Then
                        Dim LinkTarget As String
                        LinkTarget = CStr(GetTarget(Path))
                        QuickFind_DLL.modMain.ShowLinkTargets(LinkTarget)
                    End If
                Case ShowLink.PATH_InExplorer
                    Dim Pfad As String
                    ' The /e switch opens the folder in the explorer view with the folder tree.
                    Pfad = Directory.GetParent(Path).FullName
                    Shell("explorer.exe /e,""" & Pfad & """", AppWinStyle.NormalFocus)
            End Select
        Catch ex As Exception
            ShowErrMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first entry of ProgrammFolders whose file name without extension occurs inside
    ''' SearchName, compared with Like. It returns Nothing when no entry matches.
    ''' </summary>
    Function FindProgrammNameFolderPath(ByVal SearchName As String, ByVal ProgrammFolders() As String) As String
        Dim CompareName As String
        Dim TempPath As String
        For Each TempPath In ProgrammFolders
            CompareName = Path.GetFileNameWithoutExtension(TempPath)
            If SearchName Like "*" & CompareName & "*" Then
                FindProgrammNameFolderPath = TempPath
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Writes one value per selected item under Key in the local-machine hive. The value name is
    ''' the display text. The data is the target path for a .lnk (only when that target exists) or
    ''' the .url file's own path. Other extensions are skipped, and a failure, for example missing
    ''' write access, is shown per item and the loop continues.
    ''' </summary>
    Public Sub SendToRegistry(ByVal Key As String)
        '"SOFTWARE\Microsoft\Windows\CurrentVersion\RunOnce"
        Dim SelectedItemCount As Integer
        Dim ext As String
        SelectedItemCount = LV.SelectedItems.Count
        Dim Item As ListViewItemEx
        Dim SelectedItemPath As String
        Dim SelectedItemText As String
        For SelectedItemIndex As Integer = 0 To SelectedItemCount - 1
            Try
                Item = CType(LV.SelectedItems(SelectedItemIndex), ListViewItemEx)
                SelectedItemPath = CStr(Item.Tag)
                SelectedItemText = Item.Text
                ext = Path.GetExtension(SelectedItemPath).ToLower
                Select Case ext
                    Case ".lnk"
                        SelectedItemPath = CStr(GetTarget(CType(Item.Tag, String)))
                        If FileExists(SelectedItemPath) = False Then Exit Select
                        ' CreateSubKey opens the key when it already exists and creates it
                        ' otherwise. A value with the same name is overwritten.
                        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Key).SetValue(SelectedItemText, SelectedItemPath)
                    Case ".url"
                        SelectedItemPath = CStr(Item.Tag)
                        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Key).SetValue(SelectedItemText, SelectedItemPath)
                End Select
            Catch ex As Exception
                MsgBox(ex.Message, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle))
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Copies the selected files into the chosen folder. The two registry targets are delegated to
    ''' SendToRegistry, and the web-search target opens a search for the first item's text.
    ''' </summary>
    Public Sub SendLinksTo(ByVal SendTo As Module1.SendTo)
        Dim SelectedItemCount As Integer
        Dim TargetPath As String
        SelectedItemCount = LV.SelectedItems.Count
        Dim StartupFolderName As String = Path.GetFileNameWithoutExtension(GetPath(Environment.SpecialFolder.Startup))
        Dim ProgramsFolderName As String = Path.GetFileNameWithoutExtension(GetPath(Environment.SpecialFolder.Programs))
        Dim ext As String
        Dim FilePath_A As String
        Dim SelectedItem As ListViewItemEx
        Dim SelectedItemPath As String
        Dim SelectedItemText As String
        Dim AllOverwrite As MsgBoxResult
        Dim Files As Array
        Files = Array.CreateInstance(GetType(ListViewItemEx), SelectedItemCount)
        ' The selection is copied into an array first, so later changes to LV's selection during
        ' the loop do not change which items are copied.
        LV.SelectedItems.CopyTo(Files, 0)
        Select Case SendTo
            Case Module1.SendTo.Autostart
                TargetPath = GetPath(Environment.SpecialFolder.Startup)
            Case Module1.SendTo.AutostartAllUsers
                ' Builds the all-users Startup path from the all-users start menu folder plus the
                ' names of the current user's Programs and Startup folders.
                TargetPath = GetAllUsersPath(AllUsersPath.Startmenu) & "\" & ProgramsFolderName & "\" & StartupFolderName
            Case Module1.SendTo.Desktop
                TargetPath = GetPath(Environment.SpecialFolder.DesktopDirectory)
            Case Module1.SendTo.DesktopAllUsers
                TargetPath = GetAllUsersPath(AllUsersPath.Desktop)
                ' Only this case checks for an empty path. The other destinations rely on the
                ' DirectoryExists test below.
                If TargetPath = "" Then Exit Sub
            Case Module1.SendTo.RunOnce
                SendToRegistry("SOFTWARE\Microsoft\Windows\CurrentVersion\RunOnce")
                Exit Sub
            Case Module1.SendTo.SendTo
                TargetPath = GetPath(Environment.SpecialFolder.SendTo)
            Case Module1.SendTo.AutoRunRegistry
                SendToRegistry("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
                Exit Sub
            Case Module1.SendTo.QuickLaunch
                TargetPath = GetAllUsersPath(AllUsersPath.QuickLaunch)
            Case Module1.SendTo.Google
                ' Uri.EscapeDataString encodes spaces, ampersands and similar characters, so the
                ' whole item text travels as one query value.
                GotoURL("http://www.google.com/search?q=" & Uri.EscapeDataString(LV.SelectedItems(0).Text))
        End Select

        ' A destination folder that does not exist ends the method silently.
        If DirectoryExists(TargetPath) = False Then Exit Sub
        Dim LastFolderName As String
        LastFolderName = Path.GetFileNameWithoutExtension(TargetPath)

        For SelectedItemIndex As Integer = 0 To SelectedItemCount - 1
            Try
                SelectedItem = CType(Files(SelectedItemIndex), ListViewItemEx)
                SelectedItemPath = CStr(SelectedItem.Tag)
                SelectedItemText = SelectedItem.Text
                ext = Path.GetExtension(SelectedItemPath).ToLower
                ' The destination name is the display text plus the source extension, for example
                ' "Editor" + ".lnk", joined with the system's separator so the same-file check holds.
                FilePath_A = Path.Combine(TargetPath, SelectedItemText & ext)

                'Wenn Quelldatei und zieldatei gleich ist (z.B Make shortcut here)
                If FilePath_A.ToLower = SelectedItemPath.ToLower Then
                    MsgBox("'" & SelectedItemText & "' " & GetLngStringByName("Msg_06") & vbNewLine & GetLngStringByName("Msg_07"), CType(MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, MsgBoxStyle), SelectedItemText)
                    Continue For
                End If

                If FileExists(FilePath_A) = True Then
                    ' The dialog shows both targets and offers Yes, No and Cancel, with No as the
                    ' default button. Yes replaces the existing file, No skips this item and
                    ' Cancel stops the remaining items.
                    AllOverwrite = MsgBox(GetLngStringByName("Msg_08") & " '" & SelectedItemText & "' " & GetLngStringByName("Msg_09") & " '" & LastFolderName & "'" & vbNewLine & vbNewLine & GetLngStringByName("Msg_10") & vbNewLine & vbTab & "Ziel: " & GetTarget(FilePath_A) & vbNewLine & vbNewLine & GetLngStringByName("Msg_11") & vbNewLine & vbTab & "Ziel: " & GetTarget(SelectedItemPath), _
                                    CType(MsgBoxStyle.Information + MsgBoxStyle.YesNoCancel + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "[" & SelectedItemText & "]")

                    If AllOverwrite = MsgBoxResult.Yes Then
                        File.Delete(FilePath_A)
                        File.Copy(SelectedItemPath, FilePath_A)

                    End If
                    If AllOverwrite = MsgBoxResult.Cancel Then
                        Exit For
                    End If
                Else
                    File.Copy(SelectedItemPath, FilePath_A)
                End If
            Catch ex As Exception
                ShowErrMsg(ex)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' For a .lnk, the method optionally asks first, then lets the user pick a new target file and
    ''' writes it into the shortcut through the WSH COM shell. For a .url, it asks for a new
    ''' address. The dialog's start folder and the recoloured item come from the first selected
    ''' item, while the file rewritten is path.
    ''' </summary>
    Public Sub UpdateLinkTarget(ByVal path As String, Optional ByVal ShowMsgTargetNotExists As Boolean = True)
        Dim fd As New OpenFileDialog()
        Dim SelectedItem As ListViewItemEx = CType(LV.SelectedItems(0), ListViewItemEx)
        Dim Shell As New IWshRuntimeLibrary.WshShell()
        Dim ext As String
        Dim Linkname As String
        ' AllowColors is refreshed from the settings before SetItemColor recolours the item.
        AllowColors = CBool(GetXMLVal("Settings", "AllowColors", CStr(True)))

        Dim m As MsgBoxResult

        Try
            ext = IO.Path.GetExtension(path)
            ' The extension is compared as returned, so only the lowercase forms ".lnk" and ".url"
            ' reach either branch.
            If ext = ".lnk" Then
                If ShowMsgTargetNotExists = True Then
                    m = MsgBox(GetLngStringByName("Msg_03") & vbNewLine & GetLngStringByName("MsgQ_02"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo)
                    If m = MsgBoxResult.No Then Exit Sub
                End If
                ' The dialog starts in the old target's folder. FilterIndex counts from 1, so 2
                ' selects the all-files filter.
                Dim OldTarget As String = CType(GetTarget(CStr(SelectedItem.Tag)), String)
                If OldTarget <> "" Then fd.InitialDirectory = IO.Path.GetDirectoryName(OldTarget)
                fd.Title = GetLngStringByName("DlgTitle_01")
                fd.Filter = GetLngStringByName("String_App") & " (*.exe)|*.exe|" & GetLngStringByName("String_AllFiles") & " (*.*)|*.*"
                fd.FilterIndex = 2
                If fd.ShowDialog = DialogResult.Cancel Then Exit Sub
                Linkname = fd.FileName
                ' CreateShortcut on an existing file opens that shortcut for editing, and Save
                ' writes it back. The old description is cleared together with the target change.
                sCut = CType(Shell.CreateShortcut(path), IWshRuntimeLibrary.IWshShortcut)
                sCut.TargetPath = Linkname
                sCut.Description = ""
                sCut.Save()
                SetItemColor(SelectedItem, Linkname)
                fd.Dispose()
            ElseIf ext = ".url" Then
                ' The input box is prefilled with the current URL. An unchanged or empty answer
                ' leaves the file untouched.
                iURL = CType(Shell.CreateShortcut(path), IWshRuntimeLibrary.IWshURLShortcut)
                Linkname = ShowInputBox(GetLngStringByName("InputBox_1"), Me, "[" & IO.Path.GetFileNameWithoutExtension(path) & "]", iURL.TargetPath, 0, 0, 0)
                If Linkname = iURL.TargetPath Then Exit Sub
                If Linkname = "" Then Exit Sub
                iURL.TargetPath = Linkname
                iURL.Save()
            End If
        Catch ex As Exception
            ShowErrMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Every path shown returns False, so LV_AfterLabelEdit cancels the label edit and the item
    ''' text changes through FSW_EditRenamedFile when the file is renamed. The file is taken from
    ''' the edited item.
    ''' </summary>
    Function RenameLink(ByVal NewName As String, ByVal Item As ListViewItemEx) As Boolean
        Dim LinkPath As String
        Dim SelectedItemIndex As Integer
        Dim ext As String
        Dim NewFilePath As String
        Dim NewFile As String
        Dim FiName As String
        Try
            RenameLink = False
            LinkPath = CStr(Item.Tag)
            FiName = Item.Text
            SelectedItemIndex = Item.Index
            ext = Path.GetExtension(LinkPath)
            If FileExists(LinkPath) = False Then
                DeleteOldLink(SelectedItemIndex, Item)
                Exit Function
            End If
            ' LV passes Nothing as the label when the user changes nothing; in VB, Nothing equals
            ' "" here, so that case also ends without renaming.
            If NewName = "" Then Exit Function
            If NewName = FiName Then Exit Function

            NewFilePath = Directory.GetParent(LinkPath).FullName
            ' The new path keeps the folder and the old extension. For example,
            ' "C:\Links\Editor.lnk" renamed to "Notepad" becomes "C:\Links\Notepad.lnk".
            NewFile = NewFilePath & "\" & NewName & ext

            ' A change of case only, such as "editor" to "Editor", gives the same path when case
            ' is ignored. The existence check is then skipped and the rename goes ahead.
            If NewFile.ToLower <> LinkPath.ToLower Then
                If FileExists(NewFile) Then
                    ' Err.Raise lands in the Catch block below, which shows the localized message
                    ' and returns False.
                    Err.Raise(53, , GetLngStringByName("Msg_12"))
                End If
            End If
            ' Rename is VB's file rename. The Renamed event of the watcher covering that folder
            ' then updates the item through FSW_EditRenamedFile.
            Rename(LinkPath, NewFile)
        Catch ex As Exception
            RenameLink = False
            ShowErrMsg(ex)
        End Try
    End Function
    ''' <summary>
    ''' Asks once for the whole selection, then passes each file to FileDelete, working from a
    ''' snapshot of the selection. This method removes no list item itself.
    ''' </summary>
    Public Sub DeleteSelectedLinks()
        Dim ImportanceOfCommand As MsgBoxResult
        Dim SelectedItemCount As Integer
        Dim SelectedItem As ListViewItemEx
        Dim SelectedItemPath As String
        SelectedItemCount = LV.SelectedItems.Count
        Dim Files As Array
        Files = Array.CreateInstance(GetType(ListViewItemEx), SelectedItemCount)
        LV.SelectedItems.CopyTo(Files, 0)
        ' The prompt is the selected count followed by the Msg_19 text.
        ImportanceOfCommand = MsgBox(SelectedItemCount & GetLngStringByName("Msg_19"), CType(MsgBoxStyle.Critical + MsgBoxStyle.YesNo, MsgBoxStyle))
        If ImportanceOfCommand = MsgBoxResult.No Then Exit Sub
        For SelectedItemIndex As Integer = SelectedItemCount - 1 To 0 Step -1
            Try
                SelectedItem = CType(Files(SelectedItemIndex), ListViewItemEx)
                SelectedItemPath = CStr(SelectedItem.Tag)
                FileDelete(SelectedItemPath)
            Catch ex As Exception
                ShowErrMsg(ex)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Load prepares the first update. DateOfLastUpdate comes from the cache file's write time, and
    ''' Loadcache rereads only files written after it. FirstUpdate True makes Loadcache read the
    ''' cache file. frmMainReady is set last, so resize handling starts only after this point.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cachepath As String
        cachepath = GetCacheFile()
        If FileExists(cachepath) = True Then
            DateOfLastUpdate = File.GetLastWriteTime(cachepath)
        End If
        ' The global hotkey is stored as key codes joined by "+"; HookTimer_Tick splits and polls
        ' them.
        HotKeyCodes = GetXMLVal("Settings", "GlobalHotkey", "17+81")
        HookTimer.Enabled = CBool(GetXMLVal("Settings", "AllowGlobalHotkey", CStr(False)))

        FirstUpdate = True
        ThreadLoadcache()
        GC.Collect()

        frmMainReady = True
    End Sub
    ''' <summary>
    ''' A hidden start (/s or "start minimized", which Main marks by ShowInTaskbar = False) goes to
    ''' the tray once the window is shown, the way Escape does. Mono raises Shown before it counts
    ''' the form as shown, so the hiding runs after Shown returns.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If ShowInTaskbar = False Then
            BeginInvoke(New MethodInvoker(Sub()
                                              Me.WindowState = FormWindowState.Minimized
                                              Me.Visible = False
                                          End Sub))
        End If
    End Sub
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If frmMainReady = True Then
            If Me.WindowState = FormWindowState.Minimized Then
                Visible = False
            Else
                Dim navw As Integer = Me.ClientRectangle.Width
                Dim navh As Integer = Me.ClientRectangle.Height

                SetfrmMainBounds()
                ' Restoring also brings back the taskbar button, which a hidden start switched
                ' off.
                Me.Visible = True : ShowInTaskbar = True
                Dim borderheight, borderwidth As Integer

                ' Minimum-size rule: once the client area shrinks to 205 wide or 147 high, the
                ' minimum becomes that client size plus the frame. For example, a border of 16 by
                ' 39 gives 221 by 186. Above both limits the minimum is cleared again, because
                ' Nothing for a Size means 0 by 0.
                Dim NewMinimumSize As New Size(200, 0)
                If navw <= 205 Or navh <= 147 Then
                    borderwidth = Me.Width - navw
                    borderheight = Me.Height - navh
                    NewMinimumSize = New Size(205 + borderwidth, 147 + borderheight)
                Else
                    NewMinimumSize = Nothing
                End If

                Me.MinimumSize = NewMinimumSize
            End If

            ResizeProc()
        End If
    End Sub
    ''' <summary>
    ''' A minimized window reports a parking position rather than its real place, so bounds are
    ''' recorded only in other states.
    ''' </summary>
    Private Sub frmMain_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        If Me.WindowState <> FormWindowState.Minimized Then
            SetfrmMainBounds()
        End If
    End Sub
    ''' <summary>
    ''' Toggles between the tray and the normal window. A maximized window matches neither case and
    ''' is left as it is.
    ''' </summary>
    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        Select Case Me.WindowState
            Case FormWindowState.Minimized
                Me.Visible = True
                Me.WindowState = FormWindowState.Normal
                Tb1.Focus()
            Case FormWindowState.Normal
                Me.Visible = False
                Me.WindowState = FormWindowState.Minimized
        End Select
    End Sub
    ''' <summary>
    ''' Keeps the outer Location and the client size in frmMainBounds. Main restores them with
    ''' SetDesktopLocation and SetClientSizeCore, which take the same kinds of values.
    ''' </summary>
    Public Sub SetfrmMainBounds()
        'Sichere aktuelle bounds
        frmMainBounds.Location = Me.Location
        frmMainBounds.Size = Me.ClientRectangle.Size
    End Sub
    ''' <summary>
    ''' Called from OnEXIT. These are the keys Main reads at the next start.
    ''' </summary>
    Public Sub SavefrmMainBounds()
        SaveXMLVal("Settings", "frmMainLeft", CStr(frmMainBounds.Left))
        SaveXMLVal("Settings", "frmMainTop", CStr(frmMainBounds.Top))
        SaveXMLVal("Settings", "frmMainWidth", CStr(frmMainBounds.Width))
        SaveXMLVal("Settings", "frmMainHeight", CStr(frmMainBounds.Height))
    End Sub
    ''' <summary>
    ''' Lays out the controls with fixed margins from the client size. For example, a client 250 by
    ''' 330 gives Tb1 at x 25, 180 wide, the reset button at x 205 right after it, and LV from y
    ''' 105, 200 wide and 200 high (330-105-25).
    ''' </summary>
    Public Sub ResizeProc()
        Dim LVTop As Integer
        Dim LVWidth As Integer
        Dim LVHeight As Integer
        Dim LVLeft As Integer
        Dim ClientHeight, ClientWidth As Integer
        'adding icon
        Dim StartHeight As Integer = 25

        ClientWidth = Me.ClientRectangle.Width : ClientHeight = Me.ClientRectangle.Height

        Dim PicX, PicY As Integer
        ' The magnifier icon sits at a fixed spot. The view link is placed just to its right, and
        ' Label1 is aligned above the link, so only their visibility depends on the width.
        PicX = StartHeight + 5 : PicY = 29
        picLupe.Location = New Point(PicX, PicY)

        Dim LinkX, LinkY As Integer
        LinkX = picLupe.Right + 2 : LinkY = PicY + 15
        LinkLabel1.Location = New Point(LinkX, LinkY)
        Dim LabelX, LabelY As Integer
        LabelX = LinkLabel1.Left : LabelY = PicY + 17 - Label1.Height + 2
        Label1.Location = New Point(LabelX, LabelY)
        Dim lblsearchtop As Integer
        lblsearchtop = 68

        'setting control search word
        Label2.Location = New Point(StartHeight, lblsearchtop)

        ' The status label runs from just after Label2 to 25 pixels short of the right edge.
        stsLabel.SetBounds(Label2.Left + 5, lblsearchtop, ClientRectangle.Right - 25 - (Label2.Left + 5), 16)
        'Create LV
        LVTop = 85
        LVWidth = ClientWidth - 50 - 20
        Tb1.SetBounds(StartHeight, LVTop, LVWidth, Tb1.Height)
        LVLeft = ClientRectangle.Right - 25 - 20
        ButtonReset.SetBounds(LVLeft, LVTop, 20, 20)
        LVTop = 105
        LVWidth = ClientWidth - 50
        LVHeight = ClientHeight - LVTop - 25
        LV.SetBounds(StartHeight, LVTop, LVWidth, LVHeight)
        ' The single column is stretched to LV's client width, so item text fills the row without
        ' a horizontal scroll bar.
        LV.Columns(0).Width = LV.ClientSize.Width
        ' Lbl_HideLV covers the list's interior one pixel inside its border. It is brought to the
        ' front while the list is rebuilt and sent back when the rebuild is done.
        Lbl_HideLV.SetBounds(LV.Left + 1, LV.Top + 1, LV.Width - (2), LV.Height - (2))
        ' Labels that would reach past the right margin are hidden rather than clipped.
        If LinkLabel1.Right > ClientRectangle.Right - 10 Then
            LinkLabel1.Visible = False
        Else
            LinkLabel1.Visible = True
        End If
        If Label1.Right > ClientRectangle.Right - 20 Then
            Label1.Visible = False
        Else
            Label1.Visible = True
        End If
    End Sub
    'Semi-Hide Mainscreen for Quitting application
    Sub WaitThenEnd()
        ' Sets the flag that asks the update code to stop, hides the window and tray icon, and
        ' starts Timer. Timer_Tick then waits for t to end before OnEXIT runs.
        ThreadABORT_UpdateLinks()
        Me.Visible = False
        NotifyIcon1.Visible = False
        Timer.Enabled = True
    End Sub
    'Previewcheck on application close
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' While the update thread t is running, the close is cancelled and handed to WaitThenEnd;
        ' otherwise the exit steps run immediately.
        If t.ThreadState = ThreadState.Running Then
            e.Cancel = True
            WaitThenEnd()
        Else
            OnEXIT()
        End If
    End Sub
    ''' <summary>
    ''' Saves placement and cache, hides the window and tray icon, and stops the process with End.
    ''' </summary>
    Sub OnEXIT()
        Dim datum As Date
        Dim cachepath As String
        cachepath = GetCacheFile()
        SavefrmMainBounds()
        ' The cache file's previous write time is put back after saving. frmMain_Load uses that
        ' time as DateOfLastUpdate at the next start, so files changed since the last real update
        ' still count as newer.
        If FileExists(cachepath) = True Then
            datum = System.IO.File.GetLastWriteTime(cachepath)
            SaveCache()
            System.IO.File.SetLastWriteTime(cachepath, datum)
        Else
            SaveCache()
        End If
        Me.Visible = False
        ' The tray icon is hidden before End, so no stale icon stays in the notification area.
        NotifyIcon1.Visible = False
        ' Message boxes the window still owns would otherwise be finalized after End.
        For Each Owned As Form In Me.OwnedForms
            Owned.Dispose()
        Next
        End
    End Sub
    'Wait for the update thread before closing
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' Polled by Timer after WaitThenEnd. Once t has ended, the normal exit runs.
        If Not t.IsAlive Then
            Timer.Stop()
            OnEXIT()
            NotifyIcon1.Visible = False
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Copies each selected list file into the folder Path, keeping the file's name on disk. An
    ''' existing file raises the same Yes, No or Cancel question as in SendLinksTo.
    ''' </summary>
    Sub AddFavorite(ByVal Path As String)
        Dim AllOverwrite As MsgBoxResult
        Dim SelectedItemCount As Integer
        Dim SelectedItem As ListViewItemEx
        Dim SelectedItemPath, SelectedItemText As String
        SelectedItemCount = LV.SelectedItems.Count
        Dim PathOfNewFile As String
        Dim NewFilePath, NewFileName As String
        NewFilePath = Path
        NewFileName = IO.Path.GetFileName(NewFilePath)
        For SelectedItemIndex As Integer = 0 To SelectedItemCount - 1
            Try
                SelectedItem = CType(LV.SelectedItems(SelectedItemIndex), ListViewItemEx)
                ' The source path is rebuilt with the name Dir finds on disk, so the copy keeps
                ' the real casing.
                SelectedItemPath = Directory.GetParent(CStr(SelectedItem.Tag)).FullName & "\" & Dir(CStr(SelectedItem.Tag), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.Archive)
                SelectedItemText = SelectedItem.Text
                ' For example, Path "C:\Fav\Tools" and a source "C:\Links\Editor.lnk" give
                ' "C:\Fav\Tools\Editor.lnk".
                PathOfNewFile = NewFilePath & "\" & IO.Path.GetFileName(SelectedItemPath)

                If FileExists(PathOfNewFile) = True Then
                    AllOverwrite = CType(MsgBox(GetLngStringByName("Msg_08") & " '" & SelectedItemText & "' " & GetLngStringByName("Msg_09") & " '" & NewFileName & "'" & vbNewLine & vbNewLine & GetLngStringByName("Msg_10") & vbNewLine & vbTab & "Ziel: " & GetTarget(PathOfNewFile) & vbNewLine & vbNewLine & GetLngStringByName("Msg_11") & vbNewLine & vbTab & "Ziel: " & GetTarget(SelectedItemPath), _
                    CType(MsgBoxStyle.Information + MsgBoxStyle.YesNoCancel + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "[" & SelectedItemText & "]"), MsgBoxResult)
                    If AllOverwrite = MsgBoxResult.Yes Then
                        File.Delete(PathOfNewFile)
                        File.Copy(SelectedItemPath, PathOfNewFile)
                    End If
                    If AllOverwrite = MsgBoxResult.Cancel Then
                        Exit For
                    End If
                Else
                    File.Copy(SelectedItemPath, PathOfNewFile)
                End If
            Catch ex As Exception
                ShowErrMsg(ex)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Only sets the shared flag ThreadABORTNow; the update thread is not stopped here.
    ''' </summary>
    Sub ThreadABORT_UpdateLinks()
        ThreadABORTNow = True
    End Sub
    ''' <summary>
    ''' Starts Loadcache on a new thread t, because a finished Thread object cannot be restarted. It
    ''' refuses while the watcher thread TR is busy (silently) and while t or the dead-link scan t2
    ''' is running (with a message).
    ''' </summary>
    Public Sub ThreadLoadcache()
        ThreadABORTNow = False
        ' While TR is inside its wait cycle, the watcher rescan is already rebuilding the list, so
        ' no second update is started.
        If TR_Running = True Then Exit Sub
        If t.ThreadState = ThreadState.Running Then
            MsgBox(GetLngStringByName("Msg_01"), MsgBoxStyle.Information)
            Exit Sub
        End If
        If t2.ThreadState = ThreadState.Running Then
            MsgBox(GetLngStringByName("Msg_01"), MsgBoxStyle.Information)
            Exit Sub
        End If
        t = New Thread(AddressOf Loadcache)
        t.Name = "Update Shortcut List"
        t.Start()

    End Sub
    ''' <summary>
    ''' Up on the first item returns focus to the search box with its text selected. Delete removes
    ''' the selection and Ctrl+C copies the files.
    ''' </summary>
    Private Sub LV_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LV.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                If LV.Items.Count > 0 AndAlso LV.Items.Item(0).Selected = True Then
                    Tb1.Focus() : Tb1.SelectAll()
                End If
            Case Keys.Delete
                DeleteSelectedLinks()
            Case Keys.C
                If e.Control = True Then
                    CopySelectedFilesToClipboard()
                End If
        End Select
    End Sub

    Private Sub LV_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LV.DoubleClick
        ExecuteSelectedLinks()
    End Sub
    'Thread for checking old links
    Dim Thread_FindOLD_ABORT As Boolean = False
    ''' <summary>
    ''' Dead-link mode. While it is True, FindLinks starts the scan instead of filtering, and
    ''' Tb1_TextChanged and the watcher handlers ignore their events.
    ''' </summary>
    Dim FindOld As Boolean
    ''' <summary>
    ''' Created unstarted, so the ThreadState checks work before the first update. Unstarted never
    ''' equals Running.
    ''' </summary>
    Public t As New Thread(AddressOf Loadcache)
    ''' <summary>
    ''' Each scan gets a new Thread object, because a thread can be started only once.
    ''' </summary>
    Sub ThreadFindOldLinks()
        t2 = New Thread(AddressOf FindOldLinks)
        t2.Start()
    End Sub
    ''' <summary>
    ''' Like t, t2 exists unstarted from construction, so ThreadLoadcache and ShowDeadLinks can read
    ''' its state at any time.
    ''' </summary>
    Dim t2 As New Thread(AddressOf FindOldLinks)
    'Thread proc
    Sub FindOldLinks()
        ' Dead-link scan on thread t2. A .lnk counts as dead when its target's root volume is
        ' missing or Dir finds nothing at the target path. .url items and links with an empty
        ' target are never listed. The dead items replace LV's contents; when none are found, the
        ' full list returns with a message.
        Dim tmpItems As New ArrayList
        ' Controls change on the window's own thread, as in Loadcache.
        Invoke(New MethodInvoker(Sub()
                                     Tb1.ReadOnly = True
                                     Tb1.Text = "<" & GetLngStringByName("String_FindOldAbort") & ">"
                                     Lbl_HideLV.BringToFront()
                                 End Sub))
        For i As Integer = 0 To ModLinks.ListViewItems.Count - 1
            ' The abort flag is checked between items. It is reset and the full list is restored
            ' before the thread ends.
            If Thread_FindOLD_ABORT = True Then
                Thread_FindOLD_ABORT = False
                Invoke(New MethodInvoker(Sub()
                                             FindLinks("")
                                             Lbl_HideLV.SendToBack()
                                         End Sub))
                t2.Abort() : Exit Sub
            End If
            Dim Item As ListViewItemEx
            Item = CType(ModLinks.ListViewItems.Item(i), ListViewItemEx)
            Dim ChkPath As String
            ChkPath = CStr(Item.Tag)
            Dim RootPath As String
            Dim TargetPath As String
            Dim NotExists As Boolean
            If Item.Extension.ToLower = ".lnk" Then
                TargetPath = CStr(GetTarget(ChkPath))
                If TargetPath <> "" Then
                    ' For example, a target "E:\Tools\x.exe" with no E: drive has root "E:\". That
                    ' root is missing, so the link is listed without a file lookup.
                    RootPath = Path.GetPathRoot(TargetPath)
                    NotExists = Not Directory.Exists(RootPath)
                    'Kein Volume
                    If NotExists = True Then tmpItems.Add(Item) : Continue For
                    ' The Dir mask includes Directory, System and Volume, so links to folders and
                    ' to system files count as alive.
                    If Dir(TargetPath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Volume Or FileAttribute.Directory Or FileAttribute.Archive) = "" Then tmpItems.Add(Item) : Continue For
                End If
            End If
        Next
        ' The results go to LV on the UI thread. The first dead item is selected so the keyboard
        ' and context menu act on it at once.
        Invoke(New MethodInvoker(Sub()
                                     If tmpItems.Count > 0 Then
                                         LV.BeginUpdate()
                                         LV.Items.Clear()
                                         LV.Items.AddRange(CType(tmpItems.ToArray(GetType(ListViewItemEx)), ListViewItem()))
                                         LV.EndUpdate()
                                         tmpItems.Clear()
                                         SetItemsCount(-1)
                                         LV.SelectedItems.Clear()
                                         Lbl_HideLV.SendToBack()
                                         LV.Items(0).Selected = True
                                     Else
                                         NewSearch()
                                         Lbl_HideLV.SendToBack()
                                         MsgBox(GetLngStringByName("String_NoDead"), CType(MsgBoxStyle.Information + MsgBoxStyle.OkOnly, MsgBoxStyle))
                                     End If
                                 End Sub))
    End Sub

    ''' <summary>
    ''' Filters by display name, ignoring case, through Like, so *, ?, # and [ typed into the search
    ''' box act as pattern characters; an unclosed [ matches nothing. Empty text shows the whole
    ''' list. In dead-link mode the search is replaced by the dead-link scan.
    ''' </summary>
    Public Sub FindLinks(ByVal text As String, Optional ByVal SmartSort As Boolean = True)
        Dim tmpItems As New ArrayList
        'Skip search and show old links
        If FindOld = True Then Thread_FindOLD_ABORT = False : ThreadFindOldLinks() : Exit Sub
        Dim CurrentItem As Integer
        'Beizubehalten
        If LV.SelectedItems.Count > 0 Then
            CurrentItem = LV.SelectedItems.Item(0).Index
        End If


        Dim Item As ListViewItemEx
        Dim ItemText As String
        Dim SearchWord As String


        ' True from the caller is only a request; the UseSmartSort setting can still turn it off.
        ' False from the caller always skips the relevance order.
        If SmartSort = True Then
            SmartSort = CBool(GetXMLVal("Settings", "UseSmartSort", CStr(True)))
        End If

        SearchWord = text.ToLower()
        If text <> "" Then
            ' The search text is wrapped for a contains match. For example, "note" becomes
            ' "*note*", which matches the lowercased name "notepad".
            SearchWord = "*" & SearchWord & "*"
            Try
                For i As Integer = 0 To ModLinks.ListViewItems.Count - 1
                    Item = CType(ModLinks.ListViewItems(i), ListViewItemEx)
                    ItemText = Item.Text.ToLower
                    If (ItemText Like SearchWord) Then
                        tmpItems.Add(Item)
                    End If
                Next
            Catch ex As ArgumentException
            End Try
            ' Smart Sort builds a sort key for each match and sorts the matches by those keys with
            ' Array.Sort(keys, items). The keys only decide the order; item texts stay unchanged.
            If SmartSort = True Then
                Dim MatchCount As Integer
                Dim DisplayedItemsArray As Array
                Dim SortKeys As Array
                Dim BezeichnungA As String
                MatchCount = tmpItems.Count
                SortKeys = Array.CreateInstance(GetType(String), MatchCount)
                DisplayedItemsArray = Array.CreateInstance(GetType(ListViewItemEx), MatchCount)
                BezeichnungA = ""
                tmpItems.CopyTo(DisplayedItemsArray)
                For i As Integer = 0 To MatchCount - 1 Step 1
                    Dim L As ListViewItemEx = CType(tmpItems.Item(i), ListViewItemEx)
                    BezeichnungA = L.Text
                    ' Every " deinstallieren" in the name is replaced by Chr(255) followed by
                    ' "deinstallieren", giving the key a Chr(255) where the space was.
                    BezeichnungA = Strings.Replace(BezeichnungA, " deinstallieren", Chr(255) & "deinstallieren", , , CompareMethod.Text)
                    If Strings.InStr(BezeichnungA, " spielen", CompareMethod.Text) > 0 Then
                        ' Names containing " spielen" get that phrase replaced by three spaces,
                        ' "spielen" and the whole name again. For example, "Chess spielen" becomes
                        ' "Chess   spielenChess spielen".
                        BezeichnungA = Strings.Replace(BezeichnungA, " spielen", "   spielen" & BezeichnungA, , , CompareMethod.Text)
                    End If
                    If Strings.InStr(BezeichnungA, "uninstall ", CompareMethod.Text) > 0 Then
                        ' "uninstall " is cut out and then appended after the rest with Chr(255).
                        ' For example, "Uninstall Foo" becomes "Foo" + Chr(255) + "uninstall Foo".
                        BezeichnungA = Strings.Replace(BezeichnungA, "uninstall ", "", , , CompareMethod.Text)
                        BezeichnungA = BezeichnungA & Chr(255) & "uninstall " & BezeichnungA
                    End If
                    If Strings.InStr(BezeichnungA, " ", CompareMethod.Text) = 0 Then
                        ' Single-word keys get Chr(0) and the search pattern in front. For
                        ' example, "Notepad" with the pattern "*note*" becomes Chr(0) +
                        ' "*note*Notepad".
                        BezeichnungA = Chr(0) & SearchWord & BezeichnungA
                    End If
                    SortKeys.SetValue(BezeichnungA, i)
                Next
                ' Sorts both arrays together: each key moves with the item at the same position.
                Array.Sort(SortKeys, DisplayedItemsArray)
                tmpItems.Clear()
                tmpItems.AddRange(DisplayedItemsArray)
            End If
        Else
            ' Empty text shows the whole source list in its stored order, without Smart Sort.
            tmpItems = CType(ModLinks.ListViewItems.Clone, ArrayList)
        End If
        LV.BeginUpdate()
        LV.Items.Clear()
        LV.Items.AddRange(CType(tmpItems.ToArray(GetType(ListViewItemEx)), ListViewItem()))
        LV.EndUpdate()
        tmpItems.Clear()
        SetItemsCount(-1)
        LV.SelectedItems.Clear()
        ' If the remembered position lies beyond the new, shorter list, the exception leaves
        ' nothing selected and also skips the column resize.
        Try
            'Otherwise Items will be disabled
            LV.Items(CurrentItem).Selected = True
            LV.Items(CurrentItem).EnsureVisible()
            LV.Columns(0).Width = LV.ClientRectangle.Width
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Tb1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tb1.TextChanged
        ' While Lbl_HideLV covers the list, an update rebuilds it: its last step searches for the
        ' text typed meanwhile.
        If FindOld = True Then
        ElseIf Controls.GetChildIndex(Lbl_HideLV) > Controls.GetChildIndex(LV) Then
            FindLinks(Tb1.Text)
        End If
    End Sub
    ''' <summary>
    ''' With Shift held nothing is handled. Ctrl or Alt pressed alone is marked handled, and any
    ''' Ctrl or Alt combination stops here. Navigation keys then move LV's selection while the focus
    ''' stays in the box.
    ''' </summary>
    Private Sub Tb1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Tb1.KeyDown
        If e.Shift = True Then Exit Sub
        Select Case e.KeyCode
            Case Keys.ControlKey
                e.Handled = True
            Case Keys.Menu
                e.Handled = True
        End Select
        If e.Alt = True Or e.Control = True Then Exit Sub
        Select Case e.KeyCode
            Case Keys.Down
                e.Handled = True
                SelectListviewItem(1)
            Case Keys.Up
                e.Handled = True
                SelectListviewItem(-1)
            Case Keys.PageDown
                e.Handled = True
                SelectListviewItem(9)
            Case Keys.PageUp
                e.Handled = True
                SelectListviewItem(-9)
            ' End and Home move by the item count minus one, which SelectListviewItem clamps. For
            ' example, with 50 items and item 10 selected, End gives 10+49=59, clamped to 49.
            Case Keys.End
                e.Handled = True
                SelectListviewItem(LV.Items.Count - 1)
            Case Keys.Home
                e.Handled = True
                SelectListviewItem(-(LV.Items.Count - 1))
            Case Keys.Escape
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Moves the selection by index relative to the current one. With nothing selected the start is
    ''' -1, so +1 selects item 0. On an empty list the lookup errors, and On Error Resume Next skips
    ''' past it.
    ''' </summary>
    Private Sub SelectListviewItem(ByVal index As Integer)
        On Error Resume Next
        Dim actSel As Integer
        If LV.SelectedItems.Count = 0 Then actSel = -1 Else _
        actSel = LV.SelectedItems.Item(0).Index
        LV.SelectedItems.Clear()
        actSel += index
        If actSel < 0 Then actSel = 0
        If actSel > LV.Items.Count - 1 Then actSel = LV.Items.Count - 1
        LV.Items(actSel).Selected = True
        LV.Items(actSel).EnsureVisible()
    End Sub
    ''' <summary>
    ''' Item currently under the mouse. The tooltip is rebuilt only when the mouse reaches a
    ''' different item.
    ''' </summary>
    Dim ToolTipItem As ListViewItemEx
    ''' <summary>
    ''' Builds a multi-line tooltip with name, location, path, target, optional comment, size and
    ''' creation time. A Nothing item clears every tooltip, and a missing file shows only the
    ''' not-found message.
    ''' </summary>
    Public Sub ShowLVToolTip()
        If ToolTipItem Is Nothing Then
            ToolTip1.RemoveAll()
            Exit Sub
        End If
        Dim TargetPath As String
        Dim TargetDescription, TargetLocationString As String
        Dim TargetSize As Integer
        Dim CreationTime As Date
        Dim Itempath As String
        Dim ItemText As String
        Dim ShortCutName As String
        Itempath = CStr(ToolTipItem.Tag)
        ItemText = ToolTipItem.Text
        If Not FileExists(Itempath) Then
            ToolTip1.SetToolTip(LV, GetLngStringByName("Msg_02")) : Exit Sub
        End If
        Dim Shell As New IWshRuntimeLibrary.WshShell()
        TargetPath = Itempath
        TargetSize = CInt(FileLen(Itempath))
        CreationTime = System.IO.File.GetCreationTime(Itempath)

        Try
            ' The location is the item's folder shown relative to two levels above the desktop
            ' folder, in upper case. For example, desktop "C:\Profiles\U1\Desktop" gives the base
            ' "C:\Profiles", and folder "C:\Profiles\U1\Start Menu" becomes "U1\START MENU". Any
            ' failure shows "???".
            TargetLocationString = Directory.GetParent(GetPath(System.Environment.SpecialFolder.DesktopDirectory)).FullName
            TargetLocationString = Directory.GetParent(TargetLocationString).FullName
            TargetLocationString = Mid(Replace(Path.GetDirectoryName(Itempath), TargetLocationString, "", 1, , CompareMethod.Text).ToUpper, 2)
        Catch ex As Exception
            TargetLocationString = "???"
        End Try
        Select Case ToolTipItem.Extension
            Case ".lnk"
                sCut = CType(Shell.CreateShortcut(Itempath), IWshRuntimeLibrary.IWshShortcut)
                ShortCutName = sCut.TargetPath
                TargetDescription = sCut.Description
                If TargetDescription <> "" Then
                    TargetDescription = GetLngStringByName("String_Comment") & ": " & TargetDescription
                End If
                ' The comment line is kept only when the text, including its localized prefix, is
                ' longer than 14 characters; otherwise it is dropped.
                If Len(TargetDescription) > 14 Then
                    TargetDescription = vbNewLine & TargetDescription
                Else : TargetDescription = ""
                End If
            Case ".url"
                iURL = CType(Shell.CreateShortcut(Itempath), IWshRuntimeLibrary.IWshURLShortcut)
                ShortCutName = iURL.TargetPath
                TargetDescription = ""
        End Select
        If ShortCutName = "" Then ShortCutName = GetLngStringByName("String_Unknown")
        ToolTip1.SetToolTip(LV, GetLngStringByName("String_Name") & ": " & ItemText & vbNewLine _
                            & GetLngStringByName("String_Location") & ": " & TargetLocationString & vbNewLine _
                        & GetLngStringByName("String_Path") & ": " & TargetPath & vbNewLine _
                        & GetLngStringByName("String_Target") & ": " & ShortCutName _
                        & TargetDescription & vbNewLine _
                        & GetLngStringByName("String_Size") & ": " & CStr(TargetSize) & " Bytes" & vbNewLine _
                        & GetLngStringByName("String_DateCreated") & ": " & CreationTime)
        GC.Collect()
    End Sub
    ''' <summary>
    ''' The form-level key handler does nothing while a label is being edited. The first Select acts
    ''' without needing a selection; the second handles the function keys that act on the first
    ''' selected item.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim ItemPath As String
        Dim ItemIndex As Integer
        Dim Item As ListViewItemEx
        If LabelEditing Then Exit Sub
        Try
            Select Case e.KeyCode
                Case Keys.Enter 'Enter
                    If Tb1.Text Like "www.*.*" Then GotoURL(Tb1.Text) : Exit Sub
                    ' Alt+Enter opens the property sheet of the first selected file, using its
                    ' name on disk, just as CM2_OnClick_ShowProp does.
                    If e.Alt Then
                        If LV.SelectedItems.Count = 0 Then Exit Sub
                        Prop_File = IO.Path.GetDirectoryName(CStr(LV.SelectedItems(0).Tag)) & "\" & Dir(CStr(LV.SelectedItems(0).Tag), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.Archive)
                        Thread_Start_ShowProperties()
                    Else
                        ExecuteSelectedLinks()
                    End If
                ' Escape asks a running update to stop; otherwise it sends the window to the tray.
                Case Keys.Escape 'Escape
                    If t.ThreadState = ThreadState.Running Then
                        ThreadABORT_UpdateLinks()
                    Else
                        Me.WindowState = FormWindowState.Minimized
                        Me.Visible = False
                    End If
                Case Keys.Apps 'ContextMenuKey
                    CM1.Show(Me, New Point(0, 0))
                Case Keys.F3 'Suchen
                    NewSearch()
            End Select

            If LV.SelectedItems.Count = 0 Then Exit Sub

            Item = CType(LV.SelectedItems(0), ListViewItemEx)
            ItemPath = CStr(Item.Tag)
            ItemIndex = Item.Index
            Select Case e.KeyCode
                ' F2, F6, F7 and F8 first check that the file exists and offer removal if it does
                ' not. F10 relinks without that check.
                Case Keys.F2, Keys.F6, Keys.F7, Keys.F8
                    If FileExists(ItemPath) = False Then
                        DeleteOldLink(ItemIndex, Item)
                        Exit Sub
                    End If
            End Select
            Select Case e.KeyCode
                Case Keys.F2
                    LV.SelectedItems(0).BeginEdit()
                Case Keys.F6
                    SendLinksTo(Module1.SendTo.Desktop)
                Case Keys.F7
                    ShowSelectedLinkTargets(ShowLink.TARGET_InExplorer)
                Case Keys.F8
                    ShowSelectedLinkTargets(ShowLink.PATH_InExplorer)
                Case Keys.F10
                    UpdateLinkTarget(ItemPath, False)
                Case Else
            End Select
        Catch ex As Exception
            ShowErrMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' LabelEditing is cleared first, so the form's keys work again whatever RenameLink does. A
    ''' False result cancels the edit and leaves the label as it was.
    ''' </summary>
    Private Sub LV_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles LV.AfterLabelEdit
        Dim newName As String
        newName = e.Label
        LabelEditing = False
        e.CancelEdit = Not RenameLink(newName, CType(LV.Items(e.Item), ListViewItemEx))
    End Sub
    ''' <summary>
    ''' The ShowToolTip setting is read on every mouse move, so a change takes effect at once.
    ''' GetItemAt returns Nothing over empty space, which ShowLVToolTip treats as "clear".
    ''' </summary>
    Private Sub LV_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LV.MouseMove
        If LV.Items.Count = 0 Then Exit Sub
        If CBool(GetXMLVal("Settings", "ShowToolTip", CStr(True))) = False Then
            ToolTip1.RemoveAll()
        Else
            Dim Item As ListViewItemEx
            Item = CType(LV.GetItemAt(e.X, e.Y), ListViewItemEx)
            If ToolTipItem Is Item Then
            Else
                ToolTipItem = Item
                ShowLVToolTip()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the link lists on thread t. On the first update it reads the record cache file into
    ''' AllItems and puts the current view's items into ListViewItems. On later updates it rechecks
    ''' AllItems in memory and drops missing files. Changed files get a fresh date key and colour.
    ''' Afterwards it runs Proc_GetAllLinks, sorts, and finishes on the UI thread by filtering,
    ''' saving the cache and updating the count.
    ''' </summary>
    Public Sub Loadcache()
        Dim CacheFilePath As String
        CacheFilePath = GetCacheFile()
        Dim s As StructureItem
        Dim FileExistsCacheFile As Boolean
        FileExistsCacheFile = FileExists(CacheFilePath)

        ' A local copy of the current view, so a view switch during the update does not mix
        ' settings.
        Dim CFG As _SortOrder = ModLinks.CurrentView
        Dim Folders As String = CFG.Folders
        ' An empty list scans Search_In 0, as Proc_GetAllLinks does.
        If Folders = "" Then Folders = "0"
        Dim EnableByDefault As Boolean = True

        ' Watcher events stay off during the rebuild, so file activity cannot start TR meanwhile.
        ' Thread_WaitUntilREADY switches a watcher back on when it next runs.
        FSW_Desktop.EnableRaisingEvents = False
        FSW_Desktop_A.EnableRaisingEvents = False
        FSW_Startmenu.EnableRaisingEvents = False
        FSW_Startmenu_A.EnableRaisingEvents = False
        FSW_QuickLaunch.EnableRaisingEvents = False
        FSW_Favorites.EnableRaisingEvents = False
        FSW_Recent.EnableRaisingEvents = False
        FSW_QuickFind_Favorites.EnableRaisingEvents = False

        Dim EnColor_exe, EnColor_url, EnColor_txt, EnColor_hlp, EnColor_pdf As Boolean

        'Color from config
        Dim clrexe As Color = GetItemColor(_ItemColor.EXE)
        Dim clrurl As Color = GetItemColor(_ItemColor.URL)
        Dim clrtxt As Color = GetItemColor(_ItemColor.TXT)
        Dim clrhlp As Color = GetItemColor(_ItemColor.HLP)
        Dim clrpdf As Color = GetItemColor(_ItemColor.PDF)

        ' One setting per highlight type; the key is "EnableHighlightColor" followed by the
        ' _ItemColor value. Each defaults to enabled.
        EnColor_exe = CBool(GetXMLVal("Settings", "EnableHighlightColor" & _ItemColor.EXE, CStr(EnableByDefault)))
        EnColor_url = CBool(GetXMLVal("Settings", "EnableHighlightColor" & _ItemColor.URL, CStr(EnableByDefault)))
        EnColor_txt = CBool(GetXMLVal("Settings", "EnableHighlightColor" & _ItemColor.TXT, CStr(EnableByDefault)))
        EnColor_hlp = CBool(GetXMLVal("Settings", "EnableHighlightColor" & _ItemColor.HLP, CStr(EnableByDefault)))
        EnColor_pdf = CBool(GetXMLVal("Settings", "EnableHighlightColor" & _ItemColor.PDF, CStr(EnableByDefault)))

        'Change SearchIn (on the window's own thread: Mono's LinkLabel breaks when another thread paints it)
        Invoke(New MethodInvoker(Sub()
                                     LinkLabel1.Text = "> " & CFG.Desc
                                     LinkLabel1.Refresh()
                                 End Sub))

        AllowColors = CBool(GetXMLVal("Settings", "AllowColors", CStr(True)))

        ' The enable flags are also published to ModLinks for the code there.
        ModLinks.EnColorEXE = EnColor_exe
        ModLinks.EnColorURL = EnColor_url
        ModLinks.EnColorTXT = EnColor_txt
        ModLinks.EnColorHLP = EnColor_hlp
        ModLinks.EnColorPDF = EnColor_pdf
        ' The list is emptied while it is rebuilt, so this thread changes no item on screen.
        Invoke(New MethodInvoker(Sub()
                                     Lbl_HideLV.BringToFront()
                                     LV.Items.Clear()
                                 End Sub))

        ' First update after start: the list is built from the cache file. Otherwise it is rebuilt
        ' from the items already in memory.
        If FirstUpdate = True Then
            Invoke(New MethodInvoker(Sub() SetStatus(Status.statusLoadingCache)))
            AllItems.Clear()
            ' ListViewItemsCACHE keeps a copy of the previous list while ListViewItems is emptied
            ' and refilled.
            ModLinks.ListViewItemsCACHE = CType(ModLinks.ListViewItems.Clone, ArrayList)
            ModLinks.ListViewItems.Clear()
            If FileExistsCacheFile = True Then
                ' Opens the cache as fixed-length records of CacheRecordLength holding
                ' StructureItem values, the layout SaveCache writes. File number 1 is closed again
                ' before SaveCache uses the same number at the end.
                FileOpen(1, CacheFilePath, OpenMode.Random, OpenAccess.Default, OpenShare.Default, CacheRecordLength)
                While Not EOF(1) ' Schleife bis zum Dateiende
                    Try
                        ' A record that cannot be read ends reading; the records read so far are
                        ' kept.
                        FileGet(1, s)
                    Catch ex As Exception
                        Exit While
                    End Try
                    Dim Itempath As String : Itempath = s.Tag
                    Dim Itemext As String : Itemext = s.Extension
                    ' Records for files that no longer exist are dropped here, so they also vanish
                    ' from the next saved cache.
                    If FileExists(Itempath) = True Then
                        Dim Itemcolorindex As Integer
                        Itemcolorindex = s.ColorIndex
                        Dim ItemCreationtimeString As String
                        Dim ItemText As String
                        ' Dir returns the name as stored on disk, including hidden and read-only
                        ' files, so the display text follows the current casing.
                        ItemText = Dir(Itempath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.Archive)
                        ItemText = Path.GetFileNameWithoutExtension(ItemText)
                        'Create item
                        Dim Item As New ListViewItemEx(ItemText, Itempath, Itemcolorindex, Itemext)
                        'Create sortarray
                        Item.Sort_ARRAY(0) = ItemText & "_" & Itempath
                        Item.Sort_ARRAY(1) = Path.GetDirectoryName(Itempath) & "a_" & ItemText & " "
                        Item.Sort_ARRAY(2) = s.Sort_DateCreated
                        Item.Location = CType(s.Location, Search_In)


                        Dim Lastwrite As Date : Lastwrite = System.IO.File.GetLastWriteTime(Itempath)
                        ' Only files written since the last cache save are re-examined. The date
                        ' key is reread and the colour index is recomputed from the target's
                        ' extension: .exe is 1, web types 2, .txt 3, help files 4, .pdf 5 and
                        ' anything else 0.
                        If Lastwrite > DateOfLastUpdate Then

                            Dim targetPath As String

                            Try
                                Dim tmpFileTime As Date = System.IO.File.GetCreationTime(Itempath)
                                ' Year, month and day are zero-padded and go first, so comparing
                                ' the key as a string follows date order.
                                ItemCreationtimeString = Format(tmpFileTime, "yyyy.MM.dd ") & tmpFileTime.ToLongTimeString
                                Item.Sort_ARRAY(2) = ItemCreationtimeString
                                Select Case Itemext
                                    Case ".lnk"
                                        targetPath = CStr(GetTarget(Itempath))
                                        Dim ext As String : ext = Path.GetExtension(targetPath).ToLower
                                        Select Case ext
                                            Case ".exe"
                                                Itemcolorindex = 1
                                            Case ".htm", ".html", ".url"
                                                Itemcolorindex = 2
                                            Case ".txt"
                                                Itemcolorindex = 3
                                            Case ".chm", ".hlp"
                                                Itemcolorindex = 4
                                            Case ".pdf"
                                                Itemcolorindex = 5
                                            Case Else
                                                Itemcolorindex = 0
                                        End Select
                                    Case ".url"
                                        Itemcolorindex = 2
                                End Select
                            Catch ex As Exception
                                Itemcolorindex = 0
                            End Try
                        End If
                        Item.ColorIndex = Itemcolorindex

                        ' A background colour is set only when colours are allowed globally and
                        ' the item's type is enabled. Otherwise the item keeps its default colour.
                        If AllowColors = True Then
                            Select Case Itemcolorindex
                                Case 1
                                    If EnColor_exe = True Then Item.BackColor = clrexe
                                Case 2
                                    If EnColor_url = True Then Item.BackColor = clrurl
                                Case 3
                                    If EnColor_txt = True Then Item.BackColor = clrtxt
                                Case 4
                                    If EnColor_hlp = True Then Item.BackColor = clrhlp
                                Case 5
                                    If EnColor_pdf = True Then Item.BackColor = clrpdf
                            End Select
                        End If
                        Dim InString As Integer
                        ' Folders is the view's list of location numbers, such as "0;1;2;3". An
                        ' item joins the displayed list when its location number occurs in that
                        ' string.
                        InString = Strings.InStr(Folders, s.Location.ToString, CompareMethod.Binary)

                        ' The icon uses the same number as the colour type.
                        Item.ImageIndex = Itemcolorindex
                        If InString > 0 Then
                            ModLinks.ListViewItems.Add(Item)
                        End If
                        ' AllItems keeps every cached item whatever the view, so later updates and
                        ' SaveCache work from the full set; ListViewItems gets only the current
                        ' view's items.
                        ModLinks.AllItems.Add(Item)
                    End If
                End While
                FileClose(1) ' Dateizugriff beenden.
            Else
                ' Without a cache file both lists start empty.
                ModLinks.ListViewItems.Clear() : AllItems.Clear()
            End If
        Else
            ' Later update: the lists are rebuilt from AllItems in memory instead of the file.
            Invoke(New MethodInvoker(Sub() SetStatus(Status.statusUpdating)))

            ModLinks.ListViewItemsCACHE = CType(ModLinks.ListViewItems.Clone, ArrayList)

            ModLinks.ListViewItems.Clear()
            ' If the cache file has disappeared, AllItems is emptied as well, so nothing is taken
            ' over from memory.
            If FileExistsCacheFile = False Then
                ModLinks.ListViewItems.Clear() : AllItems.Clear()
            End If
            ' The loop runs backwards because RemoveAt(i) shifts the items after i.
            For i As Integer = AllItems.Count - 1 To 0 Step -1
                Dim Item As ListViewItemEx = CType(AllItems(i), ListViewItemEx)
                Dim tmpLocationString As String : tmpLocationString = CStr(Item.Location)
                Dim Itempath As String : Itempath = CStr(Item.Tag)
                Dim InString As Integer : InString = Strings.InStr(Folders, tmpLocationString, CompareMethod.Binary)
                If InString > 0 Then
                    If FileExists(Itempath) = True Then
                        Dim Itemcolorindex As Integer : Itemcolorindex = Item.ColorIndex
                        ' The name is reread from disk only when the file's last access time is
                        ' after the last update; otherwise the stored text is kept.
                        Dim tmpLastAccess As Date : tmpLastAccess = IO.File.GetLastAccessTime(Itempath)
                        Dim ItemText As String
                        'Modification by LastAccessTime (for performance)
                        If tmpLastAccess > DateOfLastUpdate Then
                            ItemText = Dir(Itempath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.Archive)
                            ItemText = IO.Path.GetFileNameWithoutExtension(ItemText)
                        Else
                            ItemText = Item.Text
                        End If
                        Dim LastWriteTime As Date : LastWriteTime = System.IO.File.GetLastWriteTime(Itempath)
                        Dim targetPath As String
                        Dim Itemext As String
                        If LastWriteTime > DateOfLastUpdate Then
                            Dim ItemCreationtimeString As String
                            Try
                                Dim tmpFileTime As Date = System.IO.File.GetCreationTime(Itempath)
                                ItemCreationtimeString = Format(tmpFileTime, "yyyy.MM.dd ") & tmpFileTime.ToLongTimeString
                                Item.Sort_ARRAY(2) = ItemCreationtimeString
                                Itemext = Item.Extension
                                Select Case Itemext
                                    Case ".lnk"
                                        targetPath = CStr(GetTarget(Itempath))
                                        Dim ext As String : ext = Path.GetExtension(targetPath).ToLower
                                        Select Case ext
                                            Case ".exe"
                                                Itemcolorindex = 1
                                            Case ".htm", ".html", ".url"
                                                Itemcolorindex = 2
                                            Case ".txt"
                                                Itemcolorindex = 3
                                            Case ".chm", ".hlp"
                                                Itemcolorindex = 4
                                            Case ".pdf"
                                                Itemcolorindex = 5
                                            Case Else
                                                Itemcolorindex = 0
                                        End Select
                                    Case ".url"
                                        Itemcolorindex = 2
                                End Select
                            Catch ex As Exception
                                Itemcolorindex = 0
                            End Try
                        End If
                        Item.ColorIndex = Itemcolorindex

                        If AllowColors = True Then
                            Select Case Itemcolorindex
                                Case 1
                                    If EnColor_exe = True Then Item.BackColor = clrexe
                                Case 2
                                    If EnColor_url = True Then Item.BackColor = clrurl
                                Case 3
                                    If EnColor_txt = True Then Item.BackColor = clrtxt
                                Case 4
                                    If EnColor_hlp = True Then Item.BackColor = clrhlp
                                Case 5
                                    If EnColor_pdf = True Then Item.BackColor = clrpdf
                            End Select
                        End If
                        Item.ImageIndex = Itemcolorindex
                        ModLinks.ListViewItems.Add(Item)
                    Else
                        ' Only items of the current view are checked here. Missing files are
                        ' removed from AllItems for good, while items of other views are kept
                        ' unchecked.
                        ModLinks.AllItems.RemoveAt(i) 'Remove item permanently
                    End If
                End If
            Next
        End If
        Proc_GetAllLinks(Folders, FileExistsCacheFile)

        ModLinks.ListViewItems.AddRange(SortListViewItemsArray(CFG.SortBy, CFG.Reverse))
        ModLinks.ListViewItemsCACHE = CType(ModLinks.ListViewItems.Clone, ArrayList)
        ' The final steps run on the UI thread. They filter with the text typed meanwhile, uncover
        ' the list, remember the view index, write the cache and refresh the count.
        Invoke(New MethodInvoker(Sub()
                                     FindLinks(Tb1.Text, True)
                                     Lbl_HideLV.SendToBack()
                                     C1LastSelectedIndex = CFG.Index
                                     SaveCache()
                                     SetItemsCount(-1)
                                 End Sub))
    End Sub
    ''' <summary>
    ''' Rewrites the cache file from AllItems as fixed-length records, hides the file, and stamps
    ''' DateOfLastUpdate with the current time. On failure the file is closed and the error shown.
    ''' </summary>
    Public Sub SaveCache()
        Dim CacheFilePath As String
        CacheFilePath = GetCacheFile()
        Try
            SetStatus(Status.statusSavingCache)
            ' The Hidden attribute set at the end is cleared first, so the file can be opened for
            ' writing.
            If FileExists(CacheFilePath) Then
                SetAttr(CacheFilePath, FileAttribute.Normal)
            End If
            ' Opening for output and printing an empty string truncates the old file before the
            ' records are written, so no records remain from a longer earlier list.
            FileOpen(1, CacheFilePath, OpenMode.Output, OpenAccess.Write)
            Print(1, "")
            FileClose(1) ' Dateizugriff beenden.
            FileOpen(1, CacheFilePath, OpenMode.Random, , , CacheRecordLength)
            For Index As Integer = 0 To AllItems.Count - 1
                Dim Item As ListViewItemEx
                Dim s As StructureItem
                Item = CType(AllItems(Index), ListViewItemEx)
                s.ColorIndex = Item.ColorIndex
                s.Extension = Item.Extension
                s.Sort_DateCreated = CStr(Item.Sort_ARRAY(2))
                s.Tag = CStr(Item.Tag)
                s.Location = CInt(Item.Location)

                FilePut(1, s)
            Next

            FileClose(1) ' Dateizugriff beenden.
            SetAttr(CacheFilePath, FileAttribute.Hidden)
            ' Later updates compare file times against this moment. OnEXIT puts the file's own
            ' time back, but this in-memory value stays.
            DateOfLastUpdate = Date.Now
        Catch ex As Exception
            FileClose(1)
            ShowErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' CM2 is attached only while something is selected, so right-clicking empty space on an empty
    ''' selection shows no menu.
    ''' </summary>
    Private Sub LV_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LV.SelectedIndexChanged
        If LV.SelectedItems.Count = 0 Then
            LV.ContextMenu = Nothing
        Else
            LV.ContextMenu = CM2
        End If
    End Sub

    ''' <summary>
    ''' Asks whether to remove an item whose file is missing. On Yes it is removed from LV at
    ''' position ind and from ListViewItems, and the cache copy is refreshed. The file system and
    ''' AllItems are untouched, and ind must be the item's position in LV.
    ''' </summary>
    Public Sub DeleteOldLink(ByVal ind As Integer, ByVal Item As ListViewItemEx)
        Dim Sel As MsgBoxResult
        Sel = MsgBox(GetLngStringByName("Msg_02") & vbNewLine & GetLngStringByName("MsgQ_01"), CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo, MsgBoxStyle))
        If Sel = MsgBoxResult.Yes Then
            LV.Items.RemoveAt(ind)
            ModLinks.ListViewItems.Remove(Item)
            ModLinks.ListViewItemsCACHE = CType(ModLinks.ListViewItems.Clone, ArrayList)
        End If
    End Sub
    ''' <summary>
    ''' Reattaches CM2 after a click; CM2_OnPopup still leaves the menu empty when nothing is
    ''' selected.
    ''' </summary>
    Private Sub LV_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LV.MouseUp
        If LV.Items.Count > 0 Then
            LV.ContextMenu = CM2
        End If
    End Sub
    ''' <summary>
    ''' Starts a copy drag of the selected files as a file-drop list.
    ''' </summary>
    Private Sub LV_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles LV.ItemDrag
        Dim SelectedItemCount As Integer
        Dim Item As ListViewItemEx
        Dim SelectedItemPath As String
        SelectedItemCount = LV.SelectedItems.Count

        Dim oDataObject As New DataObject()
        Dim Files As Array
        Files = Array.CreateInstance(GetType(String), SelectedItemCount)
        If SelectedItemCount = 0 Then Exit Sub
        Dim SelectedItemText As String

        For SelectedItemIndex As Integer = 0 To SelectedItemCount - 1
            Item = CType(LV.SelectedItems(SelectedItemIndex), ListViewItemEx)
            SelectedItemPath = CStr(Item.Tag)
            ' The dragged path is built from the folder plus the display text and extension, so it
            ' names the file only while the display text matches the file name.
            SelectedItemText = Path.GetDirectoryName(SelectedItemPath) & "\" & Item.Text & Item.Extension
            Files.SetValue(SelectedItemText, SelectedItemIndex)
        Next SelectedItemIndex
        oDataObject.SetData(DataFormats.FileDrop, True, Files)
        LV.DoDragDrop(oDataObject, DragDropEffects.Copy)
    End Sub
    ''' <summary>
    ''' An edit is refused when the first selected file no longer exists. Otherwise LabelEditing
    ''' tells frmMain_KeyDown to leave the keys to the edit box.
    ''' </summary>
    Private Sub LV_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles LV.BeforeLabelEdit
        Dim item As ListViewItemEx
        item = CType(LV.SelectedItems(0), ListViewItemEx)
        If FileExists(CStr(item.Tag)) = False Then
            e.CancelEdit = True : Exit Sub
        End If
        LabelEditing = True
    End Sub
    ''' <summary>
    ''' True while an item's label is edited: the keys then belong to the edit box, not to the list.
    ''' </summary>
    Dim LabelEditing As Boolean
    ''' <summary>
    ''' Refused while an update runs. It clears the box, leaves dead-link mode, asks a running scan
    ''' to stop, and shows the full list.
    ''' </summary>
    Private Sub NewSearch()
        If t.ThreadState = ThreadState.Running Then MsgBox(GetLngStringByName("Msg_01"), MsgBoxStyle.Information) : Exit Sub
        ' Clearing the box raises TextChanged while FindOld may still be True, so that event can
        ' be ignored; the explicit FindLinks("") below does the filtering.
        Tb1.Clear() : Tb1.Focus()
        FindOld = False
        Tb1.ReadOnly = False
        Thread_FindOLD_ABORT = True
        FindLinks("")

    End Sub

    ''' <summary>
    ''' Swallows carriage return, escape and two other control characters, so they do not reach the
    ''' text box; the key handlers act on those keys instead.
    ''' </summary>
    Private Sub Tb1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tb1.KeyPress
        Select Case e.KeyChar
            Case ControlChars.Cr
                e.Handled = True
            Case ChrW(18)
                e.Handled = True
            Case ChrW(17)
                e.Handled = True
            Case ChrW(27)
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Index 0 selects all items, 1 none and 2 inverts the selection, matching the order of the
    ''' Select submenu that mnu_Eventhandler_Select passes through.
    ''' </summary>
    Private Sub SelectItems(ByVal Index As Integer)
        If LV.Items.Count = 0 Then Exit Sub
        Dim NewState As Boolean
        For i As Integer = 0 To LV.Items.Count - 1
            Select Case (Index)
                Case 0
                    NewState = True
                Case 1
                    NewState = False
                Case 2
                    NewState = Not LV.Items(i).Selected
            End Select
            LV.Items(i).Selected = NewState
        Next i
    End Sub

    ''' <summary>
    ''' Builds the localized main menu from the resource set and sets the label texts. It is called
    ''' from the constructor and after a language change. The popup and click handlers address its
    ''' items by position, so the order below is relied on elsewhere.
    ''' </summary>
    Private Sub GetLngCaptions()
        Dim rs As Resources.ResourceSet
        rs = GetResourceSet()
        Dim MainMenuItems As Array
        Dim MCM_File As MenuItemEx2
        Dim MCM_Favorites As MenuItemEx2
        Dim MCM_View As MenuItemEx2
        Dim MCM_Help As MenuItemEx2
        Me.Lbl_HideLV.Text = rs.GetString("String_Updating")
        Label1.Text = GetLngStringByName("String_SearchIn")
        Label2.Text = rs.GetString("String_SearchWord")
        Try
            ' The FindTarget verb for shortcuts gets a localized caption only when its key already
            ' exists. It is never created here, and any registry error is ignored.
            If Not (Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("lnkfile\shell\FindTarget") Is Nothing) Then
                Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("lnkfile\shell\FindTarget").SetValue("", rs.GetString("String_FindTarget"))
            End If
        Catch ex As Exception
        End Try

        'Menu File
        MCM_File = New MenuItemEx2(rs.GetString("String_File"), "", Nothing, True)
        ' File menu: 0 Options, 1 Language with its two language items, 2 separator, 3 Exit.
        ' mnu_Eventhandler_File acts on 0 and 3, and the language handler stores position + 1.
        With MCM_File
            .MenuItems.Add(New MenuItemEx(rs.GetString("String_Options") & "...", AddressOf mnu_Eventhandler_File, Nothing, Nothing, ImageList1.Images.Item(0), True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx(rs.GetString("String_Language"), Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Item(1).MenuItems.Add(New MenuItemEx("English", AddressOf mnu_EventHandler_FileOnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Item(1).MenuItems.Add(New MenuItemEx("Deutsch", AddressOf mnu_EventHandler_FileOnClick, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx(rs.GetString("String_Exit"), AddressOf mnu_Eventhandler_File, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Item(0).Shortcut = Shortcut.F12
        End With
        'Menu View
        MCM_View = New MenuItemEx2(rs.GetString("String_View"), "", Nothing, True)
        ' View menu: 0 custom views, 1 sort submenu, 2 colours, 3 separator, 4 selection submenu,
        ' 5 dead links, 6 update. mnu_Eventhandler_View uses these positions, and the shortcuts
        ' are F11, F4 and F5 plus Ctrl+A, Ctrl+N and Ctrl+I.
        With MCM_View
            .MenuItems.Add(New MenuItemEx(rs.GetString("String_Custom2") & "...", AddressOf mnu_Eventhandler_View, Nothing, Nothing, ImageList1.Images(13), True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx(rs.GetString("String_Sort"), Nothing, Nothing, Nothing, ImageList1.Images(12), True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx(rs.GetString("String_SelectColor") & "...", AddressOf mnu_Eventhandler_View, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx(rs.GetString("String_Select"), Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Item(4).MenuItems.Add(New MenuItemEx(rs.GetString("String_All"), AddressOf mnu_Eventhandler_Select, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Item(4).MenuItems.Add(New MenuItemEx(rs.GetString("String_None"), AddressOf mnu_Eventhandler_Select, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Item(4).MenuItems.Add(New MenuItemEx(rs.GetString("String_Inv"), AddressOf mnu_Eventhandler_Select, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx(rs.GetString("String_FindOld"), AddressOf mnu_Eventhandler_View, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx(rs.GetString("String_Update"), AddressOf mnu_Eventhandler_View, Nothing, Nothing, ImageList1.Images(5), True, Nothing, Nothing))
            .MenuItems.Item(6).Shortcut = Shortcut.F5
            .MenuItems.Item(4).MenuItems.Item(0).Shortcut = Shortcut.CtrlA
            .MenuItems.Item(4).MenuItems.Item(1).Shortcut = Shortcut.CtrlN
            .MenuItems.Item(4).MenuItems.Item(2).Shortcut = Shortcut.CtrlI
            .MenuItems.Item(0).Shortcut = Shortcut.F11
            .MenuItems.Item(5).Shortcut = Shortcut.F4
        End With
        ' The sort submenu is the same list BuildSortContextmenu builds;
        ' mnu_Eventhandler_View_OnPopup sets its check marks.
        MCM_View.MenuItems(1).MenuItems.AddRange(CType(BuildSortContextmenu(), MenuItem()))
        'Menu Favorites
        MCM_Favorites = New MenuItemEx2(rs.GetString("String_Favorites"), "", Nothing, True)

        ' Favorites starts with only the open-folder item; mnu_Eventhandler_Favs_OnPopup refills
        ' it on each popup.
        MCM_Favorites.MenuItems.Add(New MenuItemEx(GetLngStringByName("Fav_02"), AddressOf C4OnClickEvent, Nothing, Nothing, Nothing, True, Nothing, Nothing))
        'Menu Help
        MCM_Help = New MenuItemEx2(rs.GetString("String_Help"), "", Nothing, True)
        With MCM_Help
            .MenuItems.Add(New MenuItemEx("Readme", AddressOf mnu_Eventhandler_Help, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx("Homepage", AddressOf mnu_Eventhandler_Help, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx("Feedback", AddressOf mnu_Eventhandler_Help, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .MenuItems.Add(New MenuItemEx(rs.GetString("String_About"), AddressOf mnu_Eventhandler_Help, Nothing, Nothing, ImageList1.Images(1), True, Nothing, Nothing))
            .MenuItems.Item(4).Shortcut = Shortcut.F1
        End With
        'Merge All Menu
        MainMenuItems = Array.CreateInstance(GetType(MenuItemEx2), 4)
        MainMenuItems.SetValue(MCM_File, 0)
        MainMenuItems.SetValue(MCM_View, 1)
        MainMenuItems.SetValue(MCM_Favorites, 2)
        MainMenuItems.SetValue(MCM_Help, 3)
        Dim MenuEx1 As New MainMenu()
        MenuEx1.MenuItems.Clear()
        MenuEx1.MenuItems.AddRange(CType(MainMenuItems, MenuItem()))
        ' Replaces the form's whole menu, so a language change rebuilds every caption at once.
        Me.Menu = MenuEx1
        AddHandler MCM_File.Popup, AddressOf mnu_Eventhandler_File_OnPopup
        AddHandler MCM_View.Popup, AddressOf mnu_Eventhandler_View_OnPopup
        AddHandler MCM_Favorites.Popup, AddressOf mnu_Eventhandler_Favs_OnPopup
        rs.Dispose()
    End Sub
    ''' <summary>
    ''' Eight items whose Tag numbers equal their positions; C5OnClickEvent switches on Tag. The
    ''' View popup checks position CInt(SortBy), so the check mark is right only while FileName,
    ''' FilePath and DateCreated are 0, 1 and 2.
    ''' </summary>
    Public Function BuildSortContextmenu() As Array
        Dim rs As Resources.ResourceSet
        rs = GetResourceSet()
        Dim SortMenuItems As Array
        SortMenuItems = Array.CreateInstance(GetType(MenuItemEx), 8)
        SortMenuItems.SetValue(New MenuItemEx(rs.GetString("String_ByName"), AddressOf C5OnClickEvent, Nothing, 0, Nothing, True, Nothing, Nothing), 0)
        SortMenuItems.SetValue(New MenuItemEx(rs.GetString("String_ByPath"), AddressOf C5OnClickEvent, Nothing, 1, Nothing, True, Nothing, Nothing), 1)
        SortMenuItems.SetValue(New MenuItemEx(rs.GetString("String_ByDate"), AddressOf C5OnClickEvent, Nothing, 2, Nothing, True, Nothing, Nothing), 2)
        SortMenuItems.SetValue(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing), 3)
        SortMenuItems.SetValue(New MenuItemEx(rs.GetString("String_Sort1"), AddressOf C5OnClickEvent, Nothing, 4, Nothing, True, Nothing, Nothing), 4)
        SortMenuItems.SetValue(New MenuItemEx(rs.GetString("String_Sort2"), AddressOf C5OnClickEvent, Nothing, 5, Nothing, True, Nothing, Nothing), 5)
        SortMenuItems.SetValue(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing), 6)
        SortMenuItems.SetValue(New MenuItemEx("Smart Sort", AddressOf C5OnClickEvent, Nothing, 7, Nothing, True, Nothing, Nothing), 7)
        rs.Dispose()
        Return SortMenuItems
    End Function
    ''' <summary>
    ''' Sets the check mark on the language submenu. A stored 1 is the first item and 2 the second;
    ''' 0 or any other value follows the system culture through GetSysCulture_Index.
    ''' </summary>
    Public Sub mnu_Eventhandler_File_OnPopup(ByVal sender As Object, ByVal e As EventArgs)
        Dim language As String
        language = GetXMLVal("Settings", "Language", CStr(0))
        Dim SysIndex As Integer
        Select Case language
            Case CStr(0)
                SysIndex = GetSysCulture_Index()
            Case CStr(1)
                SysIndex = 0
            Case CStr(2)
                SysIndex = 1
            Case Else
                SysIndex = GetSysCulture_Index()
        End Select
        Me.Menu.MenuItems(0).MenuItems(1).MenuItems(0).Checked = (SysIndex = 0)
        Me.Menu.MenuItems(0).MenuItems(1).MenuItems(1).Checked = (SysIndex = 1)
    End Sub
    ''' <summary>
    ''' Clears every check in the sort submenu, then checks the current sort field, the direction
    ''' (position 4 forward, 5 reverse) and Smart Sort.
    ''' </summary>
    Public Sub mnu_Eventhandler_View_OnPopup(ByVal sender As Object, ByVal e As EventArgs)
        With Me.Menu.MenuItems(1).MenuItems(1)

            For i As Integer = 0 To .MenuItems.Count - 1
                .MenuItems(i).Checked = False
            Next i

            ' Uses the SortBy value as the position, which is why the first three sort items must
            ' stay in enum order.
            .MenuItems.Item(CInt(CurrentView.SortBy)).Checked = True
            If CurrentView.Reverse = True Then
                .MenuItems(5).Checked = True
            Else
                .MenuItems(4).Checked = True
            End If
            .MenuItems(7).Checked = CBool(GetXMLVal("Settings", "UseSmartSort", CStr(True)))
        End With
    End Sub
    ''' <summary>
    ''' Fills menu m with the contents of folder path. It first makes sure the new-file, new-folder
    ''' and separator entries exist. While the menu holds no more than those three, it adds one
    ''' submenu per subfolder (filled the same way when opened) and one entry per file whose System
    ''' attribute is not set.
    ''' </summary>
    Public Sub AddFavsToMenu(ByVal path As String, ByVal m As MenuItem)
        Dim Subdirectories() As String
        Subdirectories = Directory.GetDirectories(path)
        Dim Attributes As FileAttribute
        Dim FilePath As String
        Dim Files() As String
        Dim FileTitle As String
        Dim FolderName As String
        FolderName = IO.Path.GetFileName(path)
        Dim NewMenuItemEx As MenuItemEx
        'Add 1. New File
        If m.MenuItems.Count < 3 Then
            ' A menu with fewer than three items has not been prepared yet. New-file goes to
            ' position 0, and new-folder and the separator follow it. Subfolder menus built below
            ' already hold these three, so they skip this step.
            NewMenuItemEx = New MenuItemEx(GetLngStringByName("Fav_01"), AddressOf C4_Add_Favorite, Nothing, path, ImageList1.Images.Item(8), True, Nothing, Nothing)
            m.MenuItems.Add(0, NewMenuItemEx)
            'Add 2. New Folder
            NewMenuItemEx = New MenuItemEx(GetLngStringByName("Fav_03"), AddressOf C4_Add_FavoriteToDir, Nothing, path, ImageList1.Images.Item(11), True, Nothing, Nothing)
            m.MenuItems.Add(NewMenuItemEx)
            'Add Seperator 1.
            NewMenuItemEx = New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing)
            m.MenuItems.Add(NewMenuItemEx)
        End If

        'C4 Add Folders to Contextmenu
        If m.MenuItems.Count <= 3 Then
            ' A count of three or less means no folders or files have been listed yet, so
            ' reopening a filled submenu does not list its contents twice.
            For Each FolderPath As String In Subdirectories
                FolderName = IO.Path.GetFileName(FolderPath)
                NewMenuItemEx = New MenuItemEx(FolderName, Nothing, Nothing, FolderPath, ImageList1.Images.Item(9), True, ImageList1.Images.Item(10), Nothing)
                NewMenuItemEx.MenuItems.Add(New MenuItemEx(GetLngStringByName("Fav_01"), AddressOf C4_Add_Favorite, Nothing, FolderPath, ImageList1.Images.Item(8), True, Nothing, Nothing))
                NewMenuItemEx.MenuItems.Add(New MenuItemEx(GetLngStringByName("Fav_03"), AddressOf C4_Add_FavoriteToDir, Nothing, FolderPath, ImageList1.Images.Item(11), True, Nothing, Nothing))
                NewMenuItemEx.MenuItems.Add(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
                AddHandler NewMenuItemEx.Popup, AddressOf mnu_Eventhandler_Favs_OnPopup2
                m.MenuItems.Add(NewMenuItemEx)
            Next

            'Add Filenames
            Files = Directory.GetFiles(path)
            For Each FilePath In Files
                Attributes = FileSystem.GetAttr(FilePath)
                ' Files with the System attribute, such as folder settings files, are not listed.
                If (Attributes And FileAttribute.System) = FileAttribute.System Then
                Else
                    FileTitle = IO.Path.GetFileNameWithoutExtension(FilePath)
                    ' The "&" prefix makes the first character of the name the entry's access key.
                    NewMenuItemEx = New MenuItemEx("&" & FileTitle, AddressOf RecentMenuEvents, Nothing, FilePath, Nothing, True, Nothing, clsAPI.GetDefaultIcon(FilePath, clsAPI.IconSize.Small))
                    m.MenuItems.Add(NewMenuItemEx)
                End If
            Next
            GC.Collect()
        End If
    End Sub
    ''' <summary>
    ''' Fills a favorites subfolder when it opens, using the folder path stored in its Tag.
    ''' </summary>
    Public Sub mnu_Eventhandler_Favs_OnPopup2(ByVal sender As Object, ByVal e As EventArgs)
        Dim M As MenuItemEx = CType(sender, MenuItemEx)

        AddFavsToMenu(CType(M.Tag, String), M)
    End Sub

    ''' <summary>
    ''' m is the Favorites menu itself, at position 2 of the main menu. After Clear, AddFavsToMenu
    ''' adds the new-file, new-folder and separator entries, then the folders and files. The
    ''' open-folder entry is inserted last at position 0, where C4OnClickEvent expects it.
    ''' </summary>
    Public Sub mnu_Eventhandler_Favs_OnPopup(ByVal sender As Object, ByVal e As EventArgs)
        Dim m As MenuItem = CType(sender, MenuItem)
        m.Parent.MenuItems(2).MenuItems.Clear()
        AddFavsToMenu(GetFavDirPath, m)
        m.Parent.MenuItems(2).MenuItems.Add(0, New MenuItemEx(GetLngStringByName("Fav_02"), AddressOf C4OnClickEvent, Nothing, Nothing, Nothing, True, Nothing, Nothing))
    End Sub
    Public Sub mnu_Eventhandler_Select(ByVal sender As Object, ByVal e As EventArgs)
        Dim M As MenuItemEx = CType(sender, MenuItemEx)
        SelectItems(M.Index)
    End Sub
    ''' <summary>
    ''' Positions follow the View menu built in GetLngCaptions. Position 2 opens the options dialog
    ''' on tab 2, and position 6 sets FirstUpdate False so the update rebuilds from memory instead
    ''' of the cache file.
    ''' </summary>
    Public Sub mnu_Eventhandler_View(ByVal sender As Object, ByVal e As EventArgs)
        Dim M As MenuItemEx = CType(sender, MenuItemEx)
        Select Case M.Index
            Case 0
                ShowCustomDialog()
            Case 2
                ShowPropertiesDialog(2)
            Case 5
                ShowDeadLinks()
            Case 6
                FirstUpdate = False
                ThreadLoadcache()
        End Select
    End Sub
    ''' <summary>
    ''' Positions follow the File menu: 0 opens the options and 3 closes the form through the normal
    ''' close path.
    ''' </summary>
    Public Sub mnu_Eventhandler_File(ByVal sender As Object, ByVal e As EventArgs)
        Dim M As MenuItemEx = CType(sender, MenuItemEx)
        Select Case M.Index
            Case 0
                ShowPropertiesDialog()
            Case 3
                Me.Close()
        End Select
    End Sub
    ''' <summary>
    ''' Positions follow the Help menu; position 3 is the separator.
    ''' </summary>
    Public Sub mnu_Eventhandler_Help(ByVal sender As Object, ByVal e As EventArgs)
        Dim M As MenuItemEx = CType(sender, MenuItemEx)
        Select Case M.Index
            Case 0
                ShowReadme()
            Case 1
                GotoURL("www.homepage.example")
            Case 2
                Help_WriteFeedback()
            Case 4
                Dim Ifd As New frmInfo
                Ifd.StartPosition = FormStartPosition.CenterParent
                Ifd.ShowDialog(Me)

        End Select
    End Sub
    ''' <summary>
    ''' Stores position + 1, so the first language item is saved as 1 and the second as 2, the
    ''' values mnu_Eventhandler_File_OnPopup reads back.
    ''' </summary>
    Public Sub mnu_EventHandler_FileOnClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim M As MenuItemEx = CType(sender, MenuItemEx)
        SaveXMLVal("Settings", "Language", CStr(M.Index + 1))
        GetLngALLCaptions()
    End Sub
    'Change all captions
    Public Sub GetLngALLCaptions()
        ' Rebuilds the menu and label texts in the new language and refreshes the item count text.
        GetLngCaptions()
        SetItemsCount(-1)

        GC.Collect()
    End Sub

    ''' <summary>
    ''' The reset button behaves exactly like F3: it clears the search and leaves dead-link mode.
    ''' </summary>
    Private Sub ButtonReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonReset.Click
        NewSearch()
    End Sub
    ''' <summary>
    ''' Polls the global hotkey while HookTimer is enabled. GetAsyncKeyState is nonzero when a key
    ''' is down or was pressed since the last call, and CBool turns that into True. With one, two or
    ''' three codes all pressed, the window is brought forward and the search box gets focus with
    ''' its text selected.
    ''' </summary>
    Private Sub HookTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HookTimer.Tick
        Dim validate As String
        Dim KeyCodes As String()
        Dim CtrlAltDown As Boolean
        Dim Key1Down, Key2Down, Key3Down As Boolean
        validate = HotKeyCodes
        CtrlAltDown = False
        If validate = "" Then Exit Sub
        ' The stored text is split on "+", so "a+b" means two key codes pressed together.
        KeyCodes = validate.Split("+"c)
        Key1Down = CBool(GetAsyncKeyState(Keys.ControlKey)) : Key2Down = CBool(GetAsyncKeyState(Keys.Menu))
        ' CtrlAltDown is True when Ctrl and Alt are both held.
        If Key1Down And Key2Down = True Then CtrlAltDown = True
        Select Case KeyCodes.Length
            Case 1
                validate = CStr(GetAsyncKeyState(CInt(KeyCodes(0))))
                Key1Down = CBool(GetAsyncKeyState(CInt(KeyCodes(0))))
                Key2Down = True
                Key3Down = True
            Case 2
                Key1Down = CBool(GetAsyncKeyState(CInt(KeyCodes(0))))
                ' A two-key hotkey counts only while Ctrl and Alt are not both held.
                Key1Down = Key1Down And Not CtrlAltDown
                Key2Down = CBool(GetAsyncKeyState(CInt(KeyCodes(1))))
                Key3Down = True
            Case 3
                Key1Down = CBool(GetAsyncKeyState(CInt(KeyCodes(0))))
                Key2Down = CBool(GetAsyncKeyState(CInt(KeyCodes(1))))
                Key3Down = CBool(GetAsyncKeyState(CInt(KeyCodes(2))))
        End Select
        If Key1Down And Key2Down And Key3Down = True Then
            ' A normal window is activated by its title and focused. A minimized one is shown and
            ' restored first. A maximized window is left as it is.
            If Me.WindowState = FormWindowState.Normal Then
                AppActivate("QuickFind")
                Me.Focus()
                Tb1.Focus()
                Tb1.SelectAll()
            ElseIf Me.WindowState = FormWindowState.Minimized Then
                Me.Visible = True
                Me.WindowState = FormWindowState.Normal
                Me.Activate()
                Me.Focus()
                Tb1.Focus()
                Tb1.SelectAll()
            End If
        End If
    End Sub
    Private Sub OpenFavFolderInExplorer()
        Shell("explorer.exe /e,""" & GetFavDirPath() & """", AppWinStyle.NormalFocus)

    End Sub
    ''' <summary>
    ''' The eight file watchers whose events keep the list current without a full update.
    ''' </summary>
    Public FSW_Desktop As New FileSystemWatcherEx
    Public FSW_Desktop_A As New FileSystemWatcherEx
    Public FSW_Startmenu As New FileSystemWatcherEx
    Public FSW_Startmenu_A As New FileSystemWatcherEx
    Public FSW_QuickLaunch As New FileSystemWatcherEx
    Public FSW_Favorites As New FileSystemWatcherEx
    Public FSW_Recent As New FileSystemWatcherEx
    Public FSW_QuickFind_Favorites As New FileSystemWatcherEx
    ''' <summary>
    ''' True while TR is inside its wait cycle. Rename events and ThreadLoadcache are skipped during
    ''' that time.
    ''' </summary>
    Dim TR_Running As Boolean = False
    ''' <summary>
    ''' Serializes TR's wait cycle with the rescan in FSW_AddCreatedDirectory. A Mutex belongs to
    ''' the thread that holds it and can be taken again by that thread, so the nested WaitOne on TR
    ''' does not block.
    ''' </summary>
    Dim mut As New Mutex
    ''' <summary>
    ''' Serializes InvokeTR, because watcher events arrive on thread-pool threads and can overlap.
    ''' </summary>
    Dim mut2 As New Mutex
    ''' <summary>
    ''' Ignored in dead-link mode and while TR runs. A renamed folder rewrites the Tags of the items
    ''' under it, and a renamed .lnk or .url updates the matching item.
    ''' </summary>
    Public Sub FSW_OnRenamed(ByVal sender As Object, ByVal e As System.IO.RenamedEventArgs)
        If FindOld = True Then Exit Sub
        If TR_Running = True Then Exit Sub
        ' GetAttr reads the new path, which already exists after the rename.
        If (GetAttr(e.FullPath) And FileAttribute.Directory) = FileAttribute.Directory Then
            FSW_UpdateRenamedDirectory(e.OldFullPath, e.FullPath)
        End If
        If LCase(e.FullPath) Like "*.lnk" Or LCase(e.FullPath) Like "*.url" Then
            FSW_EditRenamedFile(e.OldFullPath, e.FullPath)
        End If
    End Sub
    ''' <summary>
    ''' Created and Deleted events both go through InvokeTR, which starts or resumes the TR rescan
    ''' thread.
    ''' </summary>
    Public Sub FSW_OnCreated(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        If FindOld = True Then Exit Sub
        ListBox1.Items.Add("Event_OnCREATED ausgelöst " & TR.ThreadState.ToString)
        InvokeTR(sender, e)
    End Sub
    Public Sub FSW_OnDeleted(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        If FindOld = True Then Exit Sub
        ListBox1.Items.Add("Event_OnDELETED ausgelöst" & TR.ThreadState.ToString)
        InvokeTR(sender, e)
    End Sub
    ''' <summary>
    ''' The watcher that raised the last event; TR waits for further changes on it.
    ''' </summary>
    Dim AFSW As FileSystemWatcherEx
    ''' <summary>
    ''' Created unstarted. InvokeTR starts it on the first event and resumes it on later ones.
    ''' </summary>
    Dim TR As New Thread(AddressOf Thread_WaitUntilREADY)
    ''' <summary>
    ''' Names that contain a dot but are not .lnk or .url are dropped; names without a dot pass
    ''' through. For example, "notes.txt" is dropped, while "Editor.lnk" and "Tools" go on to TR.
    ''' </summary>
    Public Sub InvokeTR(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)

        mut2.WaitOne()

        Dim fsw As FileSystemWatcherEx
        Dim ChangedItem As String
        fsw = CType(sender, FileSystemWatcherEx)
        ChangedItem = Path.GetFileName(e.FullPath)
        AFSW = fsw

        'Only allow Directories, *.lnk and *.url (judged by the name alone, not its folders)
        If ChangedItem Like "*.*" AndAlso Not (ChangedItem Like "*.lnk" Or ChangedItem Like "*.url") Then
            mut2.ReleaseMutex()
            Exit Sub
        End If
        Try
            ListBox1.Items.Add(Date.Now.Second & ":" & Date.Now.Millisecond & ": Prüfe ob TR ausgelöst werden kann " & TR.ThreadState.ToString)
            ' An unstarted TR is started and a suspended one resumed. In any other state nothing
            ' happens here.
            If TR.ThreadState = ThreadState.Unstarted Then

                TR.Start()
                ListBox1.Items.Add(Date.Now.Second & ":" & Date.Now.Millisecond & ": TR erfolgreich GESTARTET! " & TR.ThreadState.ToString)
            End If
            If TR.ThreadState = ThreadState.Suspended Then
                TR.Resume()
                ListBox1.Items.Add(Date.Now.Second & ":" & Date.Now.Millisecond & ": TR erfolgreich RESUMED! " & TR.ThreadState.ToString)
            End If
        Catch ex As Exception : ListBox1.Items.Add(Date.Now.Second & ":" & Date.Now.Millisecond & ": FEHLER! " & TR.ThreadState.ToString)
        End Try
        mut2.ReleaseMutex()
    End Sub
    ''' <summary>
    ''' Waits up to 1000 ms for a Changed event on the last watcher. On a timeout the result's
    ''' ChangeType is not Changed, so the view folders are scanned again and the thread suspends
    ''' itself. After each resume the loop starts the next wait.
    ''' </summary>
    Public Sub Thread_WaitUntilREADY()
        Do
            mut.WaitOne()
            ' Watcher events are switched on again here, after Loadcache switched them off.
            AFSW.EnableRaisingEvents = True
            TR_Running = True
            ' WaitForChanged blocks for up to 1000 ms. The rescan only happens after a wait ends
            ' without a Changed event; a change starts another wait through the loop.
            If AFSW.WaitForChanged(WatcherChangeTypes.Changed, 1000).ChangeType <> WatcherChangeTypes.Changed Then
                FSW_AddCreatedDirectory(AFSW.Path)
                ListBox1.Items.Add(Date.Now.Second & ":" & Date.Now.Millisecond & ": ABGEBROCHEN! " & TR.ThreadState.ToString)
                TR_Running = False
                mut.ReleaseMutex()
                TR.Suspend()
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Runs on TR. It drops items whose files are gone, scans the current view's folders through
    ''' Proc_GetAllLinks, then re-sorts and refilters. The folder path it receives is not used.
    ''' </summary>
    Public Sub FSW_AddCreatedDirectory(ByVal NewDirPath As String)
        mut.WaitOne()
        FSW_RemoveDeletedFiles()
        ModLinks.Proc_GetAllLinks(ModLinks.CurrentView.Folders, True)
        UpdateList(True)
        mut.ReleaseMutex()
    End Sub
    ''' <summary>
    ''' Rewrites the Tag of every item under the old folder. The new folder name is read from disk
    ''' with Dir so its casing matches. Tags keep the casing on disk and sort keys 0 and 1 are
    ''' rebuilt the same way Loadcache builds them.
    ''' </summary>
    Public Sub FSW_UpdateRenamedDirectory(ByVal OldDirPath As String, ByVal NewDirPath As String)
        ' Items are matched by path prefix. The list is only refreshed when at least one Tag
        ' changed.
        Dim LVc As Integer
        LVc = ModLinks.ListViewItems.Count
        If LVc = 0 Then Exit Sub
        Dim DirC As Integer = 0
        Dim ChkPath As String
        Dim Item As ListViewItemEx

        For i As Integer = LVc - 1 To 0 Step -1
            Try
                Item = CType(ModLinks.ListViewItems.Item(i), ListViewItemEx)
                ChkPath = CStr(Item.Tag)
                ' Like treats [, ], # and ? in folder names as pattern characters. The separator is
                ' the system's own, as in the watcher's paths.
                If LCase(ChkPath) Like LCase(OldDirPath) & Path.DirectorySeparatorChar & "*" Then
                    DirC += 1
                    NewDirPath = Directory.GetParent(NewDirPath).FullName & Path.DirectorySeparatorChar & Dir(NewDirPath, FileAttribute.Directory)
                    ' Only the first match is replaced, ignoring case. For example
                    ' "c:\a\tools\x.lnk" with old "C:\A\Tools" and new "C:\A\Tools2" becomes
                    ' "C:\A\Tools2\x.lnk".
                    Dim NewTag As String : NewTag = Replace(ChkPath, OldDirPath, NewDirPath, 1, 1, CompareMethod.Text)
                    Item.Tag = NewTag
                    'Set new Namesort ARRAY
                    Item.Sort_ARRAY(0) = Item.Text & "_" & NewTag
                    'Set new Pathsort ARRAY
                    Item.Sort_ARRAY(1) = Path.GetDirectoryName(NewTag) & "a_" & Item.Text & " "
                    ModLinks.ListViewItems(i) = Item
                End If
            Catch ex As Exception : ShowErrMsg(ex)
            End Try
        Next
        If DirC = 0 Then Exit Sub
        UpdateList(True)
    End Sub
    ''' <summary>
    ''' The new display name comes from Dir on the new path, so it matches the casing on disk. The
    ''' Tag keeps the casing of the new path, as in FSW_UpdateRenamedDirectory.
    ''' </summary>
    Public Sub FSW_EditRenamedFile(ByVal OldFilePath As String, ByVal NewFilePath As String)
        ' Finds the item whose Tag equals the old path, ignoring case, and gives it the new name,
        ' Tag and sort keys 0 and 1. The refresh at the end runs even when nothing matched.
        Dim LVc As Integer
        LVc = ModLinks.ListViewItems.Count
        If LVc = 0 Then Exit Sub
        Dim ChkPath As String
        Dim Item As ListViewItemEx
        Dim NewName As String
        Dim LastName As String
        LastName = Path.GetFileNameWithoutExtension(OldFilePath)
        NewName = Path.GetFileNameWithoutExtension(Dir(NewFilePath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.Archive))
        For i As Integer = LVc - 1 To 0 Step -1

            Try
                Item = CType(ModLinks.ListViewItems.Item(i), ListViewItemEx)
                ChkPath = CStr(Item.Tag)
                If LCase(OldFilePath) = LCase(ChkPath) Then
                    With Item
                        'Set new name
                        .Text = NewName
                        Dim NewTag As String : NewTag = NewFilePath
                        'Set new pathname
                        .Tag = NewTag
                        'Set new Namesort ARRAY
                        .Sort_ARRAY(0) = NewName & "_" & NewTag
                        'Set new Pathsort ARRAY
                        .Sort_ARRAY(1) = Path.GetDirectoryName(NewTag) & "a_" & NewName & " "
                        ModLinks.ListViewItems(i) = Item
                    End With
                End If
            Catch ex As Exception : ShowErrMsg(ex)
            End Try
        Next
        UpdateList(True)
    End Sub
    ''' <summary>
    ''' Optionally re-sorts the source list, refreshes ListViewItemsCACHE and refilters with the
    ''' current search text.
    ''' </summary>
    Public Sub UpdateList(ByVal SortList As Boolean)

        If SortList = True Then
            ModLinks.ListViewItems.AddRange(SortListViewItemsArray(ModLinks.CurrentView.SortBy, ModLinks.CurrentView.Reverse))
        End If
        ModLinks.ListViewItemsCACHE = CType(ModLinks.ListViewItems.Clone, ArrayList)
        FindLinks(Tb1.Text)
    End Sub
    ''' <summary>
    ''' Removes items whose files are gone, first from the view list and then from AllItems. Both
    ''' loops run backwards because removal shifts later items.
    ''' </summary>
    Public Sub FSW_RemoveDeletedFiles()
        Dim LVc As Integer
        Dim ChkPath As String
        Dim Item As ListViewItemEx
        LVc = ModLinks.ListViewItems.Count
        If LVc = 0 Then Exit Sub
        For i As Integer = LVc - 1 To 0 Step -1
            Item = CType(ModLinks.ListViewItems.Item(i), ListViewItemEx)
            ChkPath = CStr(Item.Tag)
            If FileExists(ChkPath) = False Then
                ModLinks.ListViewItems.Remove(Item)
            End If
        Next
        For i As Integer = ModLinks.AllItems.Count - 1 To 0 Step -1
            Item = CType(ModLinks.AllItems.Item(i), ListViewItemEx)
            ChkPath = CStr(Item.Tag)
            If FileExists(ChkPath) = False Then
                ModLinks.AllItems.Remove(Item)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Draws the rounded header panel behind the icon and labels: a grey rounded shape, then a
    ''' white one offset by one pixel, which leaves a one-pixel grey rim. For example, with a client
    ''' width of 250, RecW is 215, and the panel spans y 25 to 63 from x 25 to 225.
    ''' </summary>
    Private Sub frmMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        DrawVisualFrame(Me, e.Graphics, False)
        Dim g As Graphics = e.Graphics
        Dim RecPosX, RecPosY, RecW, RecH As Integer
        RecPosY = 25
        RecPosX = 25
        RecW = ClientRectangle.Width - 35
        RecH = 53
        Dim rect As New Rectangle(35 + RecPosX, RecPosY, RecW, RecH)

        Dim br1 As New SolidBrush(Color.FromArgb(170, 170, 170))

        Dim gph1 As New GraphicsPath
        gph1.AddArc(RecPosX, RecPosY, 10, 10, 185, 80)
        gph1.AddArc(RecW, RecPosY, 10, 10, 270, 90)
        gph1.AddArc(RecW, RecH, 10, 10, 0, 90)
        gph1.AddArc(RecPosX, RecH, 10, 10, 95, 90)
        g.FillPath(br1, gph1)

        Dim br2 As New SolidBrush(Color.White)
        Dim gph2 As New GraphicsPath
        gph2.AddArc(RecPosX + 1, RecPosY + 1, 10, 10, 185, 80)
        gph2.AddArc(RecW - 1, RecPosY + 1, 10, 10, 270, 90)
        gph2.AddArc(RecW - 1, RecH - 1, 10, 10, 0, 90)
        gph2.AddArc(RecPosX + 1, RecH - 1, 8, 10, 95, 90)
        g.FillPath(br2, gph2)
        gph2.Dispose()
        gph1.Dispose()
        br1.Dispose() : br2.Dispose()


    End Sub
    ''' <summary>
    ''' Opens the options dialog modally on the given tab; 0 is the first tab.
    ''' </summary>
    Public Sub ShowPropertiesDialog(Optional ByVal TabIndex As Integer = 0)
        Dim FrmProp As New frmProp
        FrmProp.cTab2.SelectedIndex = TabIndex
        FrmProp.ShowDialog(Me)

    End Sub

    ''' <summary>
    ''' Not available while an update runs. After the dialog closes, the view named by LastIndex is
    ''' loaded and a rebuild from memory is started.
    ''' </summary>
    Public Sub ShowCustomDialog()
        If t.ThreadState = ThreadState.Running Then Exit Sub
        Dim chn As New frmChainer
        chn.ShowDialog(Me)
        ' The dialog may have changed or deleted the current view: load the one LastIndex names.
        GetCurrentViewByIndex(CInt(GetXMLVal("Settings", "LastIndex", CStr(2))))
        ModLinks.FirstUpdate = False
        Call ThreadLoadcache()
    End Sub
    Public Sub ShowInfoDialog()
        Dim Ifd As New frmInfo
        Ifd.ShowDialog(Me)
    End Sub
    ''' <summary>
    ''' Lists the stored views CustomView0, CustomView1, and so on, in a popup under the link. Each
    ''' entry's Tag holds its _SortOrder. If no view is stored, the defaults are written and the
    ''' method calls itself again.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim contextMenuEx As New ContextMenu
        Dim x As String = ""
        Dim i As Integer = 0, j As Integer = 0
        Dim F As _SortOrder
        Dim tmpIcon As Icon
        Dim ViewMenuItem As MenuItemEx
        Do
            ' The loop ends at the first view with an empty Description, so views must be numbered
            ' without gaps. A gap hides every view after it.
            x = GetXMLVal("CustomView" & i, "Description", "")
            If x <> "" Then
                j = j + 1
                F = New _SortOrder
                F.Index = i
                F.Desc = GetXMLVal("CustomView" & i, "Description", "Desktop & Startmenu")
                F.Folders = GetXMLVal("CustomView" & i, "Folders", "0;1;2;3")
                F.Reverse = CBool(GetXMLVal("CustomView" & i, "Reverse", CStr(False)))
                F.SortBy = CType(CInt(GetXMLVal("CustomView" & i, "SortBy", CStr(1))), Sort_By)
                F.IconFile = GetXMLVal("CustomView" & i, "IconFile", "")

                If FileExists(F.IconFile) Then
                    tmpIcon = clsAPI.GetDefaultIcon(F.IconFile, clsAPI.IconSize.Small)
                Else : tmpIcon = Nothing
                End If

                ViewMenuItem = New MenuItemEx(F.Desc, AddressOf CM_Custom_OnClick, Nothing, F, Nothing, True, Nothing, tmpIcon)
                contextMenuEx.MenuItems.Add(ViewMenuItem)
            End If
            i = i + 1
        Loop While x <> ""
        ' j counts the views found. Zero means the settings hold no view at all.
        If j = 0 Then
            SetDefaultViews()
            LinkLabel1_LinkClicked(sender, e)
            Exit Sub
        End If


        ' The custom-views entry is always last; CM_Custom_OnClick recognises it by that position.
        With contextMenuEx.MenuItems
            .Add(New MenuItemEx("-", Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing))
            .Add(New MenuItemEx(GetLngStringByName("String_Custom2") & "...", AddressOf CM_Custom_OnClick, Nothing, Nothing, ImageList1.Images(13), True, Nothing, Nothing))
            .Item(.Count - 1).Shortcut = Shortcut.F11
        End With


        Dim lastindex As Integer
        lastindex = CInt(GetXMLVal("Settings", "LastIndex", CStr(2)))
        ' LastIndex is used as a menu position. This equals the view number because the loop stops
        ' at the first gap.
        If lastindex <= contextMenuEx.MenuItems.Count - 1 Then
            contextMenuEx.MenuItems.Item(lastindex).DefaultItem = True
        End If

        contextMenuEx.Show(Me.LinkLabel1, New Point(0, 16))

    End Sub
    ''' <summary>
    ''' Not available while an update runs. The current view is stored first through
    ''' SaveCurrentView. The last entry opens the views dialog; any other entry loads the view
    ''' numbered by its position, stores it as LastIndex and starts a rebuild from memory.
    ''' </summary>
    Public Sub CM_Custom_OnClick(ByVal sender As Object, ByVal e As EventArgs)
        If t.ThreadState = ThreadState.Running Then Exit Sub
        Dim M As MenuItemEx = CType(sender, MenuItemEx)
        SaveCurrentView()

        Select Case M.Index
            Case M.Parent.MenuItems.Count - 1
                ShowCustomDialog()
            Case Else
                GetCurrentViewByIndex(M.Index)
                SaveXMLVal("Settings", "LastIndex", CStr(M.Index))
                Tb1.Focus()
                ModLinks.FirstUpdate = False
                Call ThreadLoadcache()
        End Select

    End Sub
    ''' <summary>
    ''' FadeAngle and FadeOpacity hold Timer1_Tick's progress between ticks.
    ''' </summary>
    Dim FadeOpacity, FadeAngle As Double
    Dim FadeIn As Boolean
    Dim AllowOpacity As Boolean
    ''' <summary>
    ''' Fade-in: FadeAngle grows by π/90 per tick and opacity is 3·sin(FadeAngle). The timer stops
    ''' once it reaches the target. For example a target of 0.5 needs 5 ticks (3·sin(5π/90) ≈ 0.52),
    ''' and 1 needs 10 ticks (≈ 1.03, which Form.Opacity caps at 1).
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim TargetOpacity As Double
        If FadeIn = True Then
            FadeAngle = FadeAngle + (Math.PI / 90)
            FadeOpacity = Math.Sin(FadeAngle) * 3
            If AllowOpacity = True Then
                TargetOpacity = CDbl(GetXMLVal("Settings", "Opacity", CStr(0.5)))
            Else
                TargetOpacity = 1
            End If
            Me.Opacity = FadeOpacity
            If FadeOpacity >= TargetOpacity Then Timer1.Stop()
        End If
    End Sub
    ''' <summary>
    ''' Refused while an update or a scan is running. Setting FindOld makes FindLinks start the
    ''' dead-link scan instead of filtering.
    ''' </summary>
    Public Sub ShowDeadLinks()
        If t.ThreadState = ThreadState.Running Then
            MsgBox(GetLngStringByName("Msg_01"), MsgBoxStyle.Information) : Exit Sub
        End If
        If t2.ThreadState = ThreadState.Running Then
            MsgBox(GetLngStringByName("Msg_01"), MsgBoxStyle.Information) : Exit Sub
        End If
        FindOld = True : FindLinks("")
    End Sub
End Class
