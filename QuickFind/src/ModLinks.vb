' Scans link folders for .lnk and .url files and turns each into a ListViewItemEx with three sort
' keys and a color/image category. Proc_GetAllLinks reads a semicolon list of Search_In numbers.
' For each one it calls the recursive GetAllLinks on the matching folder, then points the main
' form's watcher for that folder at it. Found items go into ListViewItems and AllItems. On an
' update, DupList holds the existing paths so they are skipped. SortListViewItemsArray hands back
' the items in sorted order and empties ListViewItems. View settings are read from and written to
' XML under "CustomView<n>" sections.
#Region " Imports "

Imports QuickFind.Module1
Imports System.IO
Imports IWshRuntimeLibrary
Imports System.Threading
Imports System.Security.Permissions
Imports System.Configuration.ConfigurationSettings

#End Region

''' <summary>
''' Shared scan state. ListViewItems is the list being shown, AllItems gathers every item found,
''' DupList holds the paths to skip on an update and ListViewItemsCACHE is restored on
''' abort.
''' </summary>
Public Module ModLinks

    ''' <summary>
    ''' Checked once per file in GetAllLinks; setting it stops the scan through ThreadABORT_Now.
    ''' </summary>
    Public ThreadABORTNow As Boolean = False
    ''' <summary>
    ''' Master switch for background colors: when it is False, items still get their category index,
    ''' but BackColor is left alone.
    ''' </summary>
    Public AllowColors As Boolean = False

    Public ListViewItems As New ArrayList
    ''' <summary>
    ''' Restored into ListViewItems by ThreadABORT_Now when a scan is aborted.
    ''' </summary>
    Public ListViewItemsCACHE As New ArrayList
    Public AllItems As New ArrayList
    Public DupList As New ArrayList

    Public sCut As IWshShortcut
    Public iURL As IWshURLShortcut

    Public DateOfLastUpdate As Date

    Public CurrentView As _SortOrder
    Public EnColorPDF As Boolean
    Public EnColorHLP As Boolean
    Public EnColorTXT As Boolean
    Public EnColorURL As Boolean
    Public EnColorEXE As Boolean
    Public FirstUpdate As Boolean

#Region " ColorListviewItem "

    ''' <summary>
    ''' Internet shortcuts (.url) are sorted into category 2 by their own extension, without
    ''' resolving a target. Their color depends only on AllowColors. Any other link is resolved with
    ''' GetTarget and classified by the target's extension. If anything throws, the item gets the
    ''' plain window background.
    ''' </summary>
    Public Sub ColorListviewItem(ByVal Item As ListViewItemEx)

        Dim sPath As String = Item.Tag
        Dim sTargetPath As String = ""

        Try

            If Path.GetExtension(sPath).ToLower = ".url" Then


                If AllowColors Then Item.BackColor = GetItemColor(_ItemColor.URL)
                Item.ColorIndex = 2
                Item.ImageIndex = 2
                Exit Sub
            End If

            sTargetPath = GetTarget(sPath)

            SetItemColor(Item, sTargetPath)

        Catch ex As Exception
            Item.BackColor = SystemColors.Window
        End Try

    End Sub

#End Region

#Region " GetAllLinks "

    Public Sub Proc_GetAllLinks(ByVal FolderString As String, ByVal UpdateOnly As Boolean)

        ' On a full load DupList stays empty, so every link found is added. On an update it holds
        ' the Tag (full path) of every item already listed, so GetAllLinks skips those paths.
        DupList.Clear()

        If UpdateOnly Then
            For y As Integer = 0 To ListViewItems.Count - 1
                Dim itm As ListViewItemEx = ListViewItems.Item(y)
                DupList.Add(itm.Tag)
            Next
        End If


        Select Case FolderString
            Case ""
                ' An empty list becomes the single location "0"; the Integer is converted to the
                ' string "0" by assignment.
                FolderString = 0
        End Select


        ' For example, "0;1;3" scans three locations in that order. Each entry must convert to an
        ' Integer value of Search_In.
        Dim FolderArr() As String = FolderString.Split(";")

        For x As Integer = 0 To FolderArr.Length - 1

            Dim FPath As String
            Dim Location = CType(CType(FolderArr(x), Integer), Module1.Search_In)

            ' The If blocks are independent, and only the one that matches this entry's Location
            ' runs.
            With frmMain.DefInstance
                Try

                ' Each folder is scanned first; only after that is its watcher pointed at the
                ' folder and enabled. A folder that does not exist gets no watcher.
                If Location = Search_In.Desktop Then
                    FPath = Module1.GetPath(System.Environment.SpecialFolder.DesktopDirectory)
                    ModLinks.GetAllLinks(FPath, Location)
                    .FSW_Desktop.Path = FPath
                    .FSW_Desktop.EnableRaisingEvents = True
                End If


                If Location = Search_In.Desktop_AU Then
                    FPath = Module1.GetAllUsersPath(AllUsersPath.Desktop)
                    ModLinks.GetAllLinks(FPath, Location)
                    .FSW_Desktop_A.Path = FPath
                    .FSW_Desktop_A.EnableRaisingEvents = True
                End If

                If Location = Search_In.Startmenu Then
                    FPath = Module1.GetPath(System.Environment.SpecialFolder.StartMenu)
                    ModLinks.GetAllLinks(FPath, Location)
                    .FSW_Startmenu.Path = FPath
                    .FSW_Startmenu.EnableRaisingEvents = True
                End If

                If Location = Search_In.Startmenu_AU Then
                    FPath = Module1.GetAllUsersPath(AllUsersPath.Startmenu)
                    ModLinks.GetAllLinks(FPath, Location)
                    .FSW_Startmenu_A.Path = FPath
                    .FSW_Startmenu_A.EnableRaisingEvents = True
                End If


                If Location = Search_In.QuickLaunch Then
                    FPath = Module1.GetAllUsersPath(AllUsersPath.QuickLaunch)
                    ModLinks.GetAllLinks(FPath, Location)
                    .FSW_QuickLaunch.Path = FPath
                    .FSW_QuickLaunch.EnableRaisingEvents = True
                End If

                If Location = Search_In.Favorites Then
                    FPath = Module1.GetPath(System.Environment.SpecialFolder.Favorites)
                    ModLinks.GetAllLinks(FPath, Location)
                    .FSW_Favorites.Path = FPath
                    .FSW_Favorites.EnableRaisingEvents = True
                End If


                If Location = Search_In.Recent Then
                    FPath = Module1.GetPath(System.Environment.SpecialFolder.Recent)
                    ModLinks.GetAllLinks(FPath, Location)
                    .FSW_Recent.Path = FPath
                    .FSW_Recent.EnableRaisingEvents = True

                End If

                If Location = Search_In.QuickFind_Favorites Then
                    FPath = Module1.GetAllUsersPath(AllUsersPath.QuickFind_Favorites)
                    ModLinks.GetAllLinks(FPath, Location)
                    .FSW_QuickFind_Favorites.Path = FPath
                    .FSW_QuickFind_Favorites.EnableRaisingEvents = True
                End If

                Catch ex As ArgumentException
                End Try
            End With

        Next

        If AllItems.Count = 0 Then
            ' The first scan seeds AllItems with a shallow copy of the list, so both lists share
            ' the same item objects. When AllItems already holds items, it is left as GetAllLinks
            ' extended it.
            AllItems = ListViewItems.Clone
        End If

        GC.Collect()

    End Sub

    ''' <summary>
    ''' Walks files first, then recurses into each subfolder with the same Location. A folder that
    ''' cannot be listed (missing, or access denied) is skipped without an error. An error on a
    ''' single file is reported through ErrMod and the scan moves on.
    ''' </summary>
    Public Sub GetAllLinks(ByVal Path As String, ByVal Location As Module1.Search_In, Optional ByVal Update As Boolean = False)

        Dim Folders() As String
        Dim Files() As String

        Try
            Folders = Directory.GetDirectories(Path)
            Files = Directory.GetFiles(Path)
        Catch ex As Exception
            Exit Sub
        End Try

        For Each FileF As String In Files


            If ThreadABORTNow Then

                ThreadABORT_Now()

            End If
            Try


                Dim Extension As String = IO.Path.GetExtension(FileF).ToLower
                ' The lowercase comparison makes ".LNK" and ".Url" count as links too.
                If Extension = ".lnk" Or Extension = ".url" Then

                    ' The path is kept as found on disk: it matches DupList and is stored that
                    ' way as the item Tag, and it still opens on a case-sensitive file system.
                    If DupList.IndexOf(FileF) <> -1 Then Continue For
                    Dim FileName As String = IO.Path.GetFileNameWithoutExtension(FileF)

                    '/ prepare item for insert
                    Dim FDate As Date = System.IO.File.GetCreationTime(FileF)
                    ' The date is written year first with zero padding, so key 2 sorts by creation
                    ' date when compared as plain text. The long time string that follows is
                    ' culture-formatted.
                    Dim DateString As String = Format(FDate, "yyyy.MM.dd ") & FDate.ToLongTimeString

                    Dim LViewItem As New ListViewItemEx(FileName, FileF, 0, Extension)
                    LViewItem.Location = Location
                    ' Key 0 sorts by name, and the path after it breaks ties between links that
                    ' share a name. Key 1 groups links by folder: for C:\D\Word.lnk it is
                    ' "C:\Da_Word ". Key 2 sorts by the date string, then by name.
                    LViewItem.Sort_ARRAY.Item(0) = FileName & "_" & FileF
                    LViewItem.Sort_ARRAY.Item(1) = IO.Path.GetDirectoryName(FileF) & "a_" & FileName & " "
                    LViewItem.Sort_ARRAY.Item(2) = DateString & FileName

                    ColorListviewItem(LViewItem)

                    ListViewItems.Add(LViewItem)
                    AllItems.Add(LViewItem)
                End If
            Catch ex As Exception
                ErrMod.ShowErrMsg(ex)
            End Try

        Next

        ' The loop variable reuses the Path parameter name; each subfolder is scanned with the
        ' same Location.
        For Each Path In Folders
            GetAllLinks(Path, Location)
        Next

    End Sub

#End Region

#Region "Sort_Array"
    ''' <summary>
    ''' Builds a key array parallel to the items, taking each item's Sort_ARRAY entry at SortIndex.
    ''' Array.Sort(keys, items) then reorders the items to match. The result is reversed when
    ''' SortReverse is set. ListViewItems is emptied before returning, so the caller owns the only
    ''' ordered copy and must add items back. An empty list yields an empty array.
    ''' </summary>
    Public Function SortListViewItemsArray(ByVal SortIndex As Sort_By, ByVal SortReverse As Boolean) As Array

        Dim itemsCount As Integer = ListViewItems.Count
        Dim LviItemArray As Array = Array.CreateInstance(GetType(ListViewItemEx), itemsCount)
        ListViewItems.CopyTo(LviItemArray)
        Dim SortArrCol As Array = Array.CreateInstance(GetType(String), itemsCount)
        For x As Integer = 0 To itemsCount - 1
            Dim item As ListViewItemEx = ListViewItems.Item(x)
            SortArrCol(x) = item.Sort_ARRAY.Item(SortIndex)
        Next
        Array.Sort(SortArrCol, LviItemArray)
        If SortReverse Then
            Array.Reverse(LviItemArray)
        End If
        ListViewItems.Clear()
        Return LviItemArray
    End Function

#End Region

#Region " ThreadABORT_Now  "

    Public Sub ThreadABORT_Now()

        With frmMain.DefInstance

            If .Timer.Enabled Then .t.Abort()

            ' This copies a reference, not the items: both variables then name the same cached
            ' list.
            ListViewItems = ListViewItemsCACHE
            ' The list and labels change on the window's own thread, not on this loader thread.
            .Invoke(New MethodInvoker(Sub()
                                          ErrMod.SetStatus(ErrMod.Status.statusLoadingCache)
                                          .FindLinks(.Tb1.Text, True)

                                          ' The -1 is passed through to ErrMod.SetItemsCount as
                                          ' given.
                                          ErrMod.SetItemsCount(-1)
                                          .Lbl_HideLV.SendToBack()
                                      End Sub))

            .t.Abort()
        End With

    End Sub

#End Region

#Region " SetItemColor "

    ''' <summary>
    ''' Maps the target's extension to a category that is used as both ColorIndex and ImageIndex. A
    ''' .exe target gets 1, web pages and .url get 2, .txt gets 3, .chm/.hlp get 4 and .pdf gets 5.
    ''' For example, "app.EXE" lowercases to ".exe" and becomes 1. Each color also needs AllowColors
    ''' and its own EnColor flag. Anything else gets 0 and an empty BackColor.
    ''' </summary>
    Public Sub SetItemColor(ByVal Item As ListViewItemEx, ByVal TargetFile As String)

        Dim Extension As String = Path.GetExtension(TargetFile).ToLower
        If Extension = ".exe" Then

            If AllowColors AndAlso EnColorEXE Then
                Item.BackColor = GetItemColor(_ItemColor.EXE)
            End If
            Item.ColorIndex = 1
            Item.ImageIndex = 1

        ElseIf Extension = ".htm" OrElse Extension = ".html" OrElse Extension = ".url" Then

            If AllowColors AndAlso EnColorURL Then
                Item.BackColor = GetItemColor(_ItemColor.URL)
            End If
            Item.ColorIndex = 2
            Item.ImageIndex = 2

        ElseIf Extension = ".txt" Then

            If AllowColors AndAlso EnColorTXT Then
                Item.BackColor = GetItemColor(_ItemColor.TXT)
            End If
            Item.ColorIndex = 3
            Item.ImageIndex = 3

        ElseIf Extension = ".chm" OrElse Extension = ".hlp" Then

            If AllowColors AndAlso EnColorHLP Then
                Item.BackColor = GetItemColor(_ItemColor.HLP)
            End If
            Item.ColorIndex = 4
            Item.ImageIndex = 4

        ElseIf Extension = ".pdf" Then

            If AllowColors AndAlso EnColorPDF Then
                Item.BackColor = GetItemColor(_ItemColor.PDF)
            End If
            Item.ColorIndex = 5
            Item.ImageIndex = 5
        Else
            Item.ColorIndex = 0
            Item.ImageIndex = 0
            Item.BackColor = Nothing
        End If

    End Sub

#End Region

#Region " SaveToXMl/ReadFromXML "

    Public Sub SaveCurrentView()

        ' The active view number comes from Settings/LastIndex, with "2" as the default. Only
        ' Reverse and SortBy are written back; the other view fields stay as they are in the XML.
        Dim LastIndex As Integer = CType(XML.GetXMLVal("Settings", "LastIndex", CType(2, String)), Integer)
        XML.SaveXMLVal("CustomView" & LastIndex, _
        "Reverse", CType(CurrentView.Reverse, String))
        XML.SaveXMLVal("CustomView" & LastIndex, _
        "SortBy", CType(CurrentView.SortBy, String))

    End Sub


    ''' <summary>
    ''' Loads view number Index into CurrentView. Each missing value falls back to a default: view
    ''' index 2, the folder list "0;1;2;3", ascending order and sort key 1.
    ''' </summary>
    Public Sub GetCurrentViewByIndex(ByVal Index As Integer)

        CurrentView.Index = CType(XML.GetXMLVal("CustomView" & Index, _
        "Index", CType(2, String)), Integer)

        CurrentView.Desc = XML.GetXMLVal("CustomView" & Index, _
        "Description", "Desktop & Startmenu")

        CurrentView.Folders = XML.GetXMLVal("CustomView" & Index, _
        "Folders", "0;1;2;3")

        CurrentView.Reverse = CType( _
        XML.GetXMLVal("CustomView" & Index, _
        "Reverse", CType(False, String)), Boolean)

        CurrentView.SortBy = CType(XML.GetXMLVal("CustomView" & Index, _
        "SortBy", CType(1, String)), Integer)

    End Sub


#End Region

End Module
