' Shared helpers and state for the program's forms. Paths come from Environment special folders,
' with all-users folders built from the parent of the common application-data folder. Shortcut
' targets are read through a Windows Script Host shell object. Views, highlight colours and the
' language choice live in the settings file and are reached through GetXMLVal and SaveXMLVal, and
' every localized string reloads the resource set that the language setting selects.
' ColorListViewItems tints the shared ListViewItems by each item's ColorIndex using those colour
' settings, and DrawVisualFrame paints a gradient background with a rounded inner panel on a form.
Option Explicit On
Imports IWshRuntimeLibrary
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Resources
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing.Text

Public Module Module1
#Region "Enums"
    ''' <summary>
    ''' Values after an explicit number count up from it, so QuickLaunch is 4, RunOnce 7 and SendTo
    ''' 8, while 5 and 9 are left unused.
    ''' </summary>
    Public Enum SendTo
        Autostart = 0
        AutostartAllUsers
        Desktop
        DesktopAllUsers
        QuickLaunch
        AutoRunRegistry = 6
        RunOnce
        SendTo
        Google = 10
    End Enum

    ''' <summary>
    ''' SaveView stores this as its number, so FileName is saved as "0", FilePath as "1" and
    ''' DateCreated as "2".
    ''' </summary>
    Public Enum Sort_By
        FileName
        FilePath
        DateCreated
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, and the number is the suffix of the HighlightColor and
    ''' EnableHighlightColor setting names; for example, PDF reads "HighlightColor5". An index of 0
    ''' matches no case, so such items get no colour.
    ''' </summary>
    Public Enum _ItemColor
        EXE = 1
        URL
        TXT
        HLP
        PDF
    End Enum

    Public Enum Search_In
        Desktop
        Desktop_AU
        Startmenu
        Startmenu_AU
        QuickLaunch
        Favorites
        Recent
        QuickFind_Favorites
    End Enum

    ''' <summary>
    ''' Selects which folder GetAllUsersPath builds.
    ''' </summary>
    Public Enum AllUsersPath
        Desktop
        Startmenu
        QuickLaunch
        QuickFind_Favorites
    End Enum

    Public Enum ShowLink
        PATH_InExplorer = 1
        TARGET_InExplorer
    End Enum
#End Region

    ''' <summary>
    ''' Shared context menus; XML_LoadRecentFiles inserts recent links into CM1 and toggles its item
    ''' 4.
    ''' </summary>
    Public CM1 As New ContextMenu, CM2 As New ContextMenu, CM3 As New ContextMenu

    Public Structure StructureItem
        Dim Tag As String
        Dim Sort_DateCreated As String
        Dim ColorIndex As Integer
        Dim Extension As String
        Dim Location As Integer
    End Structure

    ''' <summary>
    ''' Bytes of one StructureItem record in the cache file, room for a Tag of a full-length path.
    ''' </summary>
    Public Const CacheRecordLength As Integer = 1024

    ''' <summary>
    ''' Holds one view as SaveView writes it. Folders is a semicolon-separated list of numbers such
    ''' as "0;1;2;3", and Index is the N of the CustomViewN settings group.
    ''' </summary>
    Public Structure _SortOrder
        Dim Index As Integer
        Dim SortBy As Sort_By
        Dim Reverse As Boolean
        Dim Folders As String
        Dim Desc As String
        Dim IconFile As String
    End Structure

    ''' <summary>
    ''' Default view icons are looked up here, beside the executable.
    ''' </summary>
    Public IconFolder As String = Application.StartupPath & "\Icons"
    Public frmMainReady As Boolean = False

    ''' <summary>
    ''' Win32 key-state call; the most significant bit of the result is set while the given virtual
    ''' key is down.
    ''' </summary>
    Public Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Integer

    ''' <summary>
    ''' The shortcut that the "desktop shortcut" option makes sits on the current user's desktop and
    ''' is named after the product, as "&lt;ProductName&gt;.lnk".
    ''' </summary>
    Public QuickFindShortCut As String = GetPath(Environment.SpecialFolder.DesktopDirectory) & "\" & Application.ProductName & ".lnk"
    Public LNKShellExPath As String = Application.StartupPath & "\LNKShellEx.exe"
    Public frmMainBounds As Rectangle
    Public C1LastSelectedIndex As Integer
    Public HotKeyCodes As String = ""

    ''' <summary>
    ''' Environment.GetFolderPath gives an empty string for a folder the system does not define, and
    ''' GetAllUsersPath tests for that.
    ''' </summary>
    Public Function GetPath(ByVal SpecialFolder As Environment.SpecialFolder) As String
        Return Environment.GetFolderPath(SpecialFolder)
    End Function

    Public Function FileExists(ByVal Path As String) As Boolean
        Return File.Exists(Path)
    End Function

    Public Function DirectoryExists(ByVal Path As String) As Boolean
        Return Directory.Exists(Path)
    End Function

    Public Sub FileDelete(ByVal Path As String)
        File.Delete(Path)
    End Sub

    ''' <summary>
    ''' Lower-cases the extension including its dot, so "Setup.EXE" gives ".exe"; a name without an
    ''' extension gives an empty string.
    ''' </summary>
    Public Function GetFileExt(ByVal File As String) As String
        Return Path.GetExtension(File).ToLower
    End Function

    ''' <summary>
    ''' CreateShortcut opens the existing shortcut at Path and only reads it; nothing is written
    ''' unless Save is called. For a .url file the result is the stored address.
    ''' </summary>
    Public Function GetURL(ByVal Path As String)
        Dim shellObject As New WshShell
        iURL = shellObject.CreateShortcut(Path)
        Return iURL.TargetPath
    End Function

    ''' <summary>
    ''' Reads a .lnk shortcut's stored target in the same way; TargetExists builds on this.
    ''' </summary>
    Public Function GetTarget(ByVal Path As String)
        Dim shellObject As New WshShell
        sCut = shellObject.CreateShortcut(Path)
        Return sCut.TargetPath
    End Function

    ''' <summary>
    ''' CreateDirectory does nothing when the folder already exists, so callers can open the cache
    ''' file at once. The cache shares the per-user product folder with Settings.xml.
    ''' </summary>
    Public Function GetCacheFile() As String
        Dim Path As String = GetPath(Environment.SpecialFolder.ApplicationData) & "\" & Application.ProductName
        Directory.CreateDirectory(Path)
        Return Path & "\Cache.qch"
    End Function

    ''' <summary>
    ''' Writes views 0 to 4 with localized names. CreateNewXMLIfEmpty calls this right after making
    ''' a new settings file, so fresh settings start with these five. Only the Recent view (4) is
    ''' reversed and sorted by creation date.
    ''' </summary>
    Public Sub SetDefaultViews()
        SaveView(0, GetLngStringByName("ComboBoxItem_1"), "0;1", False, Sort_By.FilePath, IconFolder & "\Desktop.ico")
        SaveView(1, GetLngStringByName("ComboBoxItem_2"), "2;3", False, Sort_By.FilePath, IconFolder & "\Startmenu.ico")
        SaveView(2, GetLngStringByName("ComboBoxItem_3"), "0;1;2;3", False, Sort_By.FilePath, IconFolder & "\Folder.ico")
        SaveView(3, GetLngStringByName("ComboBoxItem_4"), "5", False, Sort_By.FileName, IconFolder & "\Favorite.ico")
        SaveView(4, GetLngStringByName("ComboBoxItem_5"), "6", True, Sort_By.DateCreated, IconFolder & "\Recent.ico")
    End Sub

    ''' <summary>
    ''' Each value goes to an Element under the group "CustomView" &amp; Index; for example, Index 2
    ''' writes CustomView2. Reverse is stored as "True" or "False". Each SaveXMLVal call loads and
    ''' saves the file on its own.
    ''' </summary>
    Public Sub SaveView(ByVal Index As Integer, ByVal Description As String, ByVal Folders As String, ByVal Reverse As Boolean, ByVal SortBy As Sort_By, ByVal IconFile As String)
        Call SaveXMLVal("CustomView" & Index, "Description", Description)
        Call SaveXMLVal("CustomView" & Index, "Folders", Folders)
        Call SaveXMLVal("CustomView" & Index, "Reverse", CStr(Reverse))
        Call SaveXMLVal("CustomView" & Index, "SortBy", CStr(SortBy))
        Call SaveXMLVal("CustomView" & Index, "IconFile", IconFile)
    End Sub

    ''' <summary>
    ''' Makes sure the favorites folder and its Desktop.ini exist, then returns the folder. The ini
    ''' sets the folder's tooltip and icon for Explorer and is marked hidden and system. A failure
    ''' writing it is ignored, so the path is returned either way.
    ''' </summary>
    Public Function GetFavDirPath() As String
        Dim Path As String = GetAllUsersPath(AllUsersPath.QuickFind_Favorites)
        Dim ini As String = Path & "\Desktop.ini"
        If Not Directory.Exists(Path) Then
            Directory.CreateDirectory(Path)
        End If
        If FileExists(ini) = False Then
            Try
                FileOpen(1, ini, OpenMode.Output)
                Print(1, "[.ShellClassInfo]" & vbNewLine & _
                    "InfoTip=Organize your QuickFind Favorites" & vbNewLine & _
                    "IconFile=%SystemRoot%\system32\SHELL32.dll" & vbNewLine & _
                    "IconIndex=86")
                FileClose(1)
                SetAttr(ini, vbHidden Or vbSystem)
            Catch ex As Exception
            End Try
        End If
        Return Path
    End Function

    ''' <summary>
    ''' Each colour is kept as a signed ARGB integer under Settings as HighlightColor1 to
    ''' HighlightColor5, and the built-in value is used until one is saved. A number outside 1 to 5
    ''' returns the empty default Color.
    ''' </summary>
    Public Function GetItemColor(ByVal FileExtensionIndex As _ItemColor) As Color
        Dim Clr As Color
        Select Case FileExtensionIndex
            Case _ItemColor.EXE
                Clr = Color.FromArgb(CInt(GetXMLVal("Settings", "HighlightColor" & _ItemColor.EXE, -2235393)))
            Case _ItemColor.URL
                Clr = Color.FromArgb(CInt(GetXMLVal("Settings", "HighlightColor" & _ItemColor.URL, -6966)))
            Case _ItemColor.TXT
                Clr = Color.FromArgb(CInt(GetXMLVal("Settings", "HighlightColor" & _ItemColor.TXT, -4063264)))
            Case _ItemColor.HLP
                Clr = Color.FromArgb(CInt(GetXMLVal("Settings", "HighlightColor" & _ItemColor.HLP, -52)))
            Case _ItemColor.PDF
                Clr = Color.FromArgb(CInt(GetXMLVal("Settings", "HighlightColor" & _ItemColor.PDF, -13108)))
        End Select
        Return Clr
    End Function

    ''' <summary>
    ''' For Desktop and Startmenu, the result is the parent of the common application-data folder
    ''' plus the leaf name of the current user's folder. For example, "C:\Documents and Settings\All
    ''' Users\Application Data" gives "C:\Documents and Settings\All Users\Desktop". QuickLaunch and
    ''' QuickFind_Favorites come from the current user's roaming folder instead. Without a start
    ''' menu folder of its own (as under Mono) Startmenu gives Nothing, not the all-users root.
    ''' </summary>
    Public Function GetAllUsersPath(ByVal Path As AllUsersPath) As String
        Dim RootPath As String = GetPath(Environment.SpecialFolder.CommonApplicationData)
        RootPath = Directory.GetParent(RootPath).FullName
        Dim Pth As String
        Select Case Path
            Case AllUsersPath.Desktop
                Pth = RootPath & "\" & System.IO.Path.GetFileName(GetPath(Environment.SpecialFolder.DesktopDirectory))
            Case AllUsersPath.Startmenu
                If GetPath(Environment.SpecialFolder.StartMenu) <> "" Then Pth = RootPath & "\" & System.IO.Path.GetFileName(GetPath(Environment.SpecialFolder.StartMenu))
            Case AllUsersPath.QuickLaunch
                Pth = GetPath(Environment.SpecialFolder.ApplicationData) & "\Microsoft\Internet Explorer\Quick Launch"
            Case AllUsersPath.QuickFind_Favorites
                RootPath = GetPath(Environment.SpecialFolder.ApplicationData) & "\" & Application.ProductName & "\Favorites"
                ' Dir returns an empty string when nothing at that path matches the attribute
                ' mask; the folder is then created so callers can use it at once.
                If Dir(RootPath, 55) = "" Then Directory.CreateDirectory(RootPath)
                Pth = RootPath
        End Select
        Return Pth
    End Function

    ''' <summary>
    ''' Returns true when the shortcut target is an existing folder or file, exactly matches a drive
    ''' root from GetLogicalDrives such as "D:\", or is empty, so shortcuts without a stored target
    ''' path count as valid. Or evaluates all four tests.
    ''' </summary>
    Public Function TargetExists(ByVal Path As String) As Boolean
        Dim FileDirectory As String = CStr(GetTarget(Path))
        Dim SearchIndex As Integer = Array.IndexOf(Directory.GetLogicalDrives, FileDirectory)
        Return DirectoryExists(FileDirectory) Or FileExists(FileDirectory) Or SearchIndex <> -1 Or FileDirectory = ""
    End Function

    ''' <summary>
    ''' Language setting 1 means English, 2 means German, and 0 or any other value follows
    ''' GetSysCulture_Index. English comes from the "QuickFind.en.resources" stream of the running
    ''' executable; German comes from the first resource of the "de" satellite assembly.
    ''' </summary>
    Public Function GetResourceSet() As ResourceSet
        Dim lng As String = GetXMLVal("Settings", "Language", 0)
        Dim CultureName As String
        Dim ResAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(Application.ExecutablePath)
        Select Case lng
            Case 0
                Select Case GetSysCulture_Index()
                    Case 0
                        CultureName = "en"
                    Case 1
                        CultureName = "de"
                End Select
            Case 1
                CultureName = "en"
            Case 2
                CultureName = "de"
            Case Else
                Select Case GetSysCulture_Index()
                    Case 0
                        CultureName = "en"
                    Case 1
                        CultureName = "de"
                End Select
        End Select

        Dim uICulture As New System.Globalization.CultureInfo(CultureName)
        Dim rName As String
        Dim arr() As String = ResAssembly.GetManifestResourceNames
        Select Case CultureName
            Case "en"
                Dim idx As Integer = Array.IndexOf(arr, "QuickFind.en.resources")
                rName = arr(idx)
            Case "de"
                ResAssembly = ResAssembly.GetSatelliteAssembly(uICulture)
                rName = ResAssembly.GetManifestResourceNames(0)
        End Select
        ' Falls back to the first resource of whichever assembly ResAssembly holds at this point.
        If rName = "" Then rName = ResAssembly.GetManifestResourceNames(0)

        Dim resStream As Stream = ResAssembly.GetManifestResourceStream(rName)
        Dim resReader As New Resources.ResourceReader(resStream)
        Dim rSet As New ResourceSet(resReader)
        Return rSet
    End Function

    ''' <summary>
    ''' Builds and disposes a whole ResourceSet for each lookup, so each string also rereads the
    ''' Language setting. A missing key gives Nothing.
    ''' </summary>
    Public Function GetLngStringByName(ByVal Key As String) As String
        Dim rSet As ResourceSet = GetResourceSet()
        GetLngStringByName = rSet.GetString(Key)
        rSet.Dispose()
    End Function

    ''' <summary>
    ''' CreateSpecificCulture turns a neutral name into a specific one ("de" into "de-DE"), and the
    ''' first two letters decide: "de" gives 1, everything else 0.
    ''' </summary>
    Public Function GetSysCulture_Index() As Integer
        Dim ReturnValue As String = Microsoft.VisualBasic.Left(System.Globalization.CultureInfo.CreateSpecificCulture(System.Globalization.CultureInfo.InstalledUICulture.Name).Name, 2)
        Select Case ReturnValue
            Case "en"
                Return 0
            Case "de"
                Return 1
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Reads the five enable flags and colours once, then walks the shared ListViewItems. Each item
    ''' is reset to the empty colour first, so a category that was switched off, or EnableColors
    ''' False, clears earlier highlighting. An item whose ColorIndex is outside 1 to 5 stays
    ''' uncoloured.
    ''' </summary>
    Public Sub ColorListViewItems(ByVal EnableColors As Boolean)
        Dim i As Integer = 0
        Dim EnableByDefault As Boolean = True
        ' The stored text "True" or "False" is converted to Boolean, and a missing setting counts
        ' as enabled.
        Dim EXE_Clr As Boolean = GetXMLVal("Settings", "EnableHighlightColor" & _ItemColor.EXE, EnableByDefault)
        Dim URL_Clr As Boolean = GetXMLVal("Settings", "EnableHighlightColor" & _ItemColor.URL, EnableByDefault)
        Dim TXT_Clr As Boolean = GetXMLVal("Settings", "EnableHighlightColor" & _ItemColor.TXT, EnableByDefault)
        Dim HLP_Clr As Boolean = GetXMLVal("Settings", "EnableHighlightColor" & _ItemColor.HLP, EnableByDefault)
        Dim PDF_Clr As Boolean = GetXMLVal("Settings", "EnableHighlightColor" & _ItemColor.PDF, EnableByDefault)

        Dim EXE As Color = GetItemColor(_ItemColor.EXE)
        Dim URL As Color = GetItemColor(_ItemColor.URL)
        Dim TXT As Color = GetItemColor(_ItemColor.TXT)
        Dim HLP As Color = GetItemColor(_ItemColor.HLP)
        Dim PDF As Color = GetItemColor(_ItemColor.PDF)

        For i = 0 To ListViewItems.Count - 1
            Dim lvItmx As ListViewItemEx = CType(ListViewItems(i), ListViewItemEx)
            lvItmx.BackColor = New Color
            If EnableColors = True Then
                Select Case lvItmx.ColorIndex
                    Case _ItemColor.EXE
                        If EXE_Clr Then lvItmx.BackColor = EXE
                    Case _ItemColor.URL
                        If URL_Clr Then lvItmx.BackColor = URL
                    Case _ItemColor.TXT
                        If TXT_Clr Then lvItmx.BackColor = TXT
                    Case _ItemColor.HLP
                        If HLP_Clr Then lvItmx.BackColor = HLP
                    Case _ItemColor.PDF
                        If PDF_Clr Then lvItmx.BackColor = PDF
                End Select
            Else
                lvItmx.BackColor = New Color
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Opens the default mail program through a mailto link with the product name in the subject.
    ''' If no program takes it, a localized notice is shown instead of an error.
    ''' </summary>
    Public Sub Help_WriteFeedback()
        Dim MailAddress As String = "feedback@mail.example"
        Dim Subject As String = "Feedback " & Application.ProductName
        Try
            Process.Start("mailto:" & MailAddress & "?Subject=" & Subject)
        Catch
            Dim ErrMsg = GetLngStringByName("Msg_NoMailApp")
            MsgBox(ErrMsg, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the address to the shell; a failure shows the localized browser notice.
    ''' </summary>
    Public Sub GotoURL(ByVal URL As String)
        Try
            Process.Start(URL)
        Catch
            Dim ErrMsg = GetLngStringByName("Msg_Browser")
            MsgBox(ErrMsg, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the link through the shell, so that its target runs. A failure is shown here.
    ''' </summary>
    Public Sub ExecuteLink(ByVal Path As String)
        Try
            Process.Start(Path)
        Catch ex As Exception
            ShowErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A Language value other than 1 or 2, such as the 0 that GetResourceSet treats as the system
    ''' culture, leaves p as the startup folder itself. FileExists rejects a folder, so nothing
    ''' opens.
    ''' </summary>
    Public Sub ShowReadme()
        Dim p As String = Application.StartupPath
        Try
            ' Language 1 is English and 2 German, as the Language menu saves it; without one the
            ' system's culture (0 English, 1 German) decides.
            Dim Language As String = GetXMLVal("Settings", "Language", GetSysCulture_Index() + 1)
            Select Case Language
                ' The German readme sits in the "de" subfolder.
                Case 2 : p = p & "\de\ReadMe.txt"
                Case 1 : p = p & "\ReadMe.txt"
            End Select
            If FileExists(p) = True Then
                Process.Start(p)
            End If
        Catch ex As Exception
            ShowErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Paints in three layers: a vertical blue gradient over the whole client area, a white rounded
    ''' panel inset by 10 pixels, and on top of that a rounded panel one pixel smaller with a
    ''' horizontal light gradient. The brushes and paths are made on each call and disposed at the
    ''' end.
    ''' </summary>
    Public Sub DrawVisualFrame(ByVal frm As Form, ByVal g As Graphics, Optional ByVal StatusbarExists As Boolean = False)
        Dim iStatusbar As Integer = 0
        Const WRad As Integer = 21
        Dim Clr1 As Color
        Dim Clr2 As Color
        Dim x As Integer = frm.ClientRectangle.Width
        Dim y As Integer = frm.ClientRectangle.Height
        Dim rect1 As New Rectangle(0, 0, frm.ClientRectangle.Width, frm.ClientRectangle.Height)

        Clr1 = Color.FromArgb(98, 160, 232)
        Clr2 = Color.FromArgb(83, 115, 191)
        Dim LinGrBr1 As New LinearGradientBrush(rect1, Clr1, Clr2, LinearGradientMode.Vertical)

        g.FillRectangle(LinGrBr1, frm.ClientRectangle)

        Dim WhiteBrush As New SolidBrush(Color.White)
        Dim gp As New GraphicsPath
        ' The four 10 by 10 corner arcs, joined by the path's straight lines, outline a panel from
        ' (10,10) to (x-11, y-10). For a 300 by 200 client area that spans 10..289 by 10..190.
        gp.AddArc(10, 10, 10, 10, 185, 80)
        gp.AddArc(x - WRad, 10, 10, 10, 270, 90)
        gp.AddArc(x - WRad, y - (WRad - 1) - iStatusbar, 10, 10, 0, 90)
        gp.AddArc(10, y - (WRad - 1) - iStatusbar, 10, 10, 95, 90)
        g.FillPath(WhiteBrush, gp)

        Clr1 = Color.FromArgb(205, 215, 255)
        Clr2 = Color.FromArgb(247, 247, 255)
        Dim rect As New Rectangle(0, 0, frm.ClientRectangle.Width - (WRad - 1), frm.ClientRectangle.Height - (WRad - 1))
        Dim myBrushGrBr As New LinearGradientBrush(rect, Clr1, Clr2, LinearGradientMode.Horizontal)
        ' The gradient's end colour peaks at 30 % of the width and falls back toward the start
        ' colour on both sides.
        myBrushGrBr.SetSigmaBellShape(0.3F, 1.0F)
        Dim gpix As New GraphicsPath
        ' Each corner moves one pixel inward (11, x-22, y-21), so a one-pixel white edge of the
        ' first panel stays visible around the gradient.
        gpix.AddArc(11, 11, 10, 10, 185, 80)
        gpix.AddArc(x - WRad - 1, 11, 10, 10, 270, 90)
        gpix.AddArc(x - WRad - 1, y - WRad - iStatusbar, 10, 10, 0, 90)
        gpix.AddArc(11, y - WRad - iStatusbar, 8, 10, 95, 90)
        g.FillPath(myBrushGrBr, gpix)

        gpix.Dispose()
        gp.Dispose()
        WhiteBrush.Dispose()
        myBrushGrBr.Dispose()
        LinGrBr1.Dispose()
    End Sub
End Module
