' An options dialog that loads the user's current settings into check boxes, saves each change as
' the user makes it, and applies some changes to the main form at once. On load it translates
' captions from a resource set and attaches one Click handler and one CheckedChanged handler to
' every check box. It then reads the current state from a desktop shortcut, the registry and the
' XML settings. The Click handler saves settings to XML, the registry Run value, a shell verb for
' .lnk files or the desktop shortcut, while the CheckedChanged handler updates the main form and
' enables or disables related controls. The shared DisableCheckChanged flag stops that live work
' while GetOptions and GetColors set boxes from code. Key presses in HookBox build a "+"-joined
' key-code string that HookButton saves, and the Colors tab edits five highlight colours applied
' to ListViewItems.
Option Explicit On

Imports QuickFind.ModLinks
Imports Microsoft.Win32
Imports System.ComponentModel
Imports IWshRuntimeLibrary

Public Class frmProp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' While True, CheckBox_OnCHECK and SaveAllowedColors return at once, so check boxes set from
    ''' code are neither applied to the main form nor written back to the settings.
    ''' </summary>
    Dim DisableCheckChanged As Boolean = False

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Centres a 384x344 window in the primary screen's working area; for example, a 1920x1040
        ' area gives left 960-192 = 768 and top 520-172 = 348.
        Me.SetBounds((Screen.PrimaryScreen.WorkingArea.Width / 2) - 192, Screen.PrimaryScreen.WorkingArea.Height / 2 - 172, 384, 344)
        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region


    Private Sub frmProp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' The resource set supplies the translated captions and is disposed once the last
        ' GetString call has run.
        Dim Res As System.Resources.ResourceSet = GetResourceSet()

        Me.Text = Res.GetString("String_Options")
        Me.Button3.Text = Res.GetString("String_Close")

        Me.chStartMin.Text = Res.GetString("Option_10")
        Me.chAlwaysMin.Text = Res.GetString("Option_5")
        Me.chAutoRun.Text = Res.GetString("Option_2")
        Me.chColor.Text = Res.GetString("Option_8")
        ' The percentage shown here is the track bar's value at this moment;
        ' TrackBar1_ValueChanged rewrites the caption when GetOptions loads the stored opacity.
        Me.chOpacity.Text = Res.GetString("Option_7") & ": " & CStr(TrackBar1.Value) & "%"

        Me.chScut.Text = Res.GetString("Option_1")
        Me.chShell.Text = Res.GetString("Option_3")
        Me.chToolTip.Text = Res.GetString("Option_6")
        Me.chTopMost.Text = Res.GetString("Option_4")
        Me.chHotKey.Text = Res.GetString("Option_9")
        Me.HookButton.Text = Res.GetString("String_Set")
        Me.Button2.Text = Res.GetString("String_DeleteCache")

        Me.cTab2.TabPages(0).Text = Res.GetString("String_General")
        Me.cTab2.TabPages(1).Text = Res.GetString("String_Adv")
        Me.cTab2.TabPages(2).Text = Res.GetString("String_Colors")

        With Me.ToolTip1
            .SetToolTip(Me.chAlwaysMin, Res.GetString("Tip_06"))
            .SetToolTip(Me.chColor, Res.GetString("Tip_04"))
            .SetToolTip(Me.chHotKey, Res.GetString("Tip_05"))
            .SetToolTip(Me.chScut, Res.GetString("Tip_01"))
            .SetToolTip(Me.chToolTip, Res.GetString("Tip_03"))
            .SetToolTip(Me.chTopMost, Res.GetString("Tip_02"))
        End With

        ' Runs before GetOptions so that every box, including those nested in tab pages and group
        ' boxes, already has its handlers when values are loaded.
        Call SetControlEvents(Me)
        Res.Dispose()

        ' Runs after the handlers are attached, on the dialog's own thread, as it sets the boxes;
        ' GetOptions sets the flag so the CheckedChanged handler skips the loaded values.
        GetOptions()

    End Sub

    ''' <summary>
    ''' Walks the control tree depth first and attaches both handlers to each CheckBox it finds.
    ''' Calling it twice on the same controls would attach the handlers again, so each would run
    ''' twice per event.
    ''' </summary>
    Public Sub SetControlEvents(ByVal con As Control)

        Dim ctl As Control, chk As CheckBox

        For Each ctl In con.Controls
            If TypeOf ctl Is CheckBox Then
                chk = CType(ctl, CheckBox)
                AddHandler chk.Click, AddressOf CheckBox_OnCLICK
                AddHandler chk.CheckedChanged, AddressOf CheckBox_OnCHECK
            End If
            SetControlEvents(ctl)
        Next ctl

    End Sub

    ''' <summary>
    ''' The shortcut, autorun and shell boxes are only ever set to True here, so a missing file, key
    ''' or value leaves them unchanged. The remaining boxes come from XML with the defaults shown.
    ''' </summary>
    Public Sub GetOptions()

        DisableCheckChanged = True

        If FileExists(QuickFindShortCut) Then chScut.Checked = True

        ' Any registry error, such as denied access, is swallowed, so the XML-based options below
        ' still load.
        Try
            Using RunKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
                If Not RunKey Is Nothing Then
                    ' Autorun only counts as on when the value equals exactly the string written when
                    ' it is turned on: the quoted executable path plus " /s".
                    If RunKey.GetValue(Application.ProductName, "") = """" & Application.ExecutablePath & """ /s" Then chAutoRun.Checked = True
                End If
            End Using
            Using CommandKey As RegistryKey = Registry.ClassesRoot.OpenSubKey("lnkfile\shell\FindTarget\command")
                If Not CommandKey Is Nothing Then
                    ' The shell option counts as on whenever the verb's command key has any
                    ' non-empty default value.
                    If CommandKey.GetValue("", "") <> "" Then chShell.Checked = True
                End If
            End Using
        Catch ex As Exception
        End Try

        ' Values are stored as "True"/"False" text and turned back into booleans with CBool;
        ' TopMost and AutoMin default to on, StartMinimized to off.
        chTopMost.Checked = CBool(XML.GetXMLVal("Settings", "TopMost", CStr(True)))
        chAlwaysMin.Checked = CBool(XML.GetXMLVal("Settings", "AutoMin", CStr(True)))
        chStartMin.Checked = CBool(XML.GetXMLVal("Settings", "StartMinimized", CStr(False)))
        chToolTip.Checked = CBool(XML.GetXMLVal("Settings", "ShowToolTip", CStr(True)))
        ' The shell option can only be changed when the helper program exists at LNKShellExPath.
        chShell.Enabled = FileExists(LNKShellExPath)

        chOpacity.Checked = CBool(XML.GetXMLVal("Settings", "AllowOpacity", CStr(False)))
        ' Opacity is stored as a fraction and shown as a percentage: a stored "0.85" sets the bar
        ' to 85, and the default 1 sets it to 100.
        TrackBar1.Value = CDbl(XML.GetXMLVal("Settings", "Opacity", CStr(1))) * 100
        TrackBar1.Enabled = chOpacity.Checked

        chColor.Checked = CBool(XML.GetXMLVal("Settings", "AllowColors", CStr(True)))
        For I As Integer = 0 To GroupBox1.Controls.Count - 1
            GroupBox1.Controls(I).Enabled = chColor.Checked
        Next
        chHotKey.Checked = CBool(XML.GetXMLVal("Settings", "AllowGlobalHotkey", CStr(False)))

        ' The hotkey is stored as decimal key codes joined by "+"; GetHotKeyNames turns the
        ' default "17+81" into "CTRL+Q".
        Dim KeyCodes As String = XML.GetXMLVal("Settings", "GlobalHotkey", "17+81")

        HookBox.Text = GetHotKeyNames(KeyCodes)

        HookBox.Enabled = chHotKey.Checked
        HookButton.Enabled = chHotKey.Checked

        ' The flag is cleared before GetColors, which sets and clears it again itself.
        DisableCheckChanged = False

        Call GetColors()

    End Sub

    ''' <summary>
    ''' Click is raised only by user action, not by assigning Checked in code, so settings are saved
    ''' only when the user toggles a box. By the time Click fires, Checked already holds the new
    ''' state.
    ''' </summary>
    Public Sub CheckBox_OnCLICK(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim cb As CheckBox = CType(sender, CheckBox)

        ' Dispatch is by control Name, so a renamed box silently falls through every case.
        Select Case cb.Name

            Case "chAlwaysMin"
                XML.SaveXMLVal("Settings", "AutoMin", CStr(chAlwaysMin.Checked))

            Case "chAutoRun"
                Try
                    If chAutoRun.Checked = True Then
                        ' Writes the exact quoted-path-plus-" /s" string that GetOptions compares
                        ' against. This needs write access to HKLM, and if the write fails the box
                        ' keeps its new state and only a message is shown.
                        Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run").SetValue(Application.ProductName, """" & Application.ExecutablePath & """ /s")
                    Else
                        ' Passing False means a value that is already absent raises no error.
                        Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True).DeleteValue("QuickFind", False)
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                End Try


            Case "chColor"
                ' Recolours the list at once, then saves the choice.
                Call ColorListViewItems(chColor.Checked)
                XML.SaveXMLVal("Settings", "AllowColors", CStr(chColor.Checked))

            Case "chHotKey"
                XML.SaveXMLVal("Settings", "AllowGlobalHotkey", CStr(chHotKey.Checked))
                ' The main form's HookTimer follows the box directly, so the change takes effect
                ' without a restart.
                frmMain.DefInstance.HookTimer.Enabled = chHotKey.Checked

            Case "chOpacity"
                XML.SaveXMLVal("Settings", "AllowOpacity", CStr(chOpacity.Checked))

            Case "chScut"
                ' The .lnk path is built from the desktop directory and the product name; the
                ' shortcut is made through WSH and points at the running executable.
                Dim Shortcut As String = GetPath(Environment.SpecialFolder.DesktopDirectory) & "\" & Application.ProductName & ".lnk"
                Dim WS As WshShell = New WshShellClass
                If chScut.Checked Then
                    sCut = WS.CreateShortcut(Shortcut)
                    sCut.Description = Application.ProductName
                    sCut.TargetPath = Application.ExecutablePath
                    sCut.Save()
                Else
                    If FileExists(Shortcut) = True Then Call FileDelete(Shortcut)
                End If


            Case "chShell"
                Try
                    If chShell.Checked = True Then
                        ' The FindTarget key's default value is the translated menu caption shown
                        ' for .lnk files.
                        Registry.ClassesRoot.CreateSubKey("lnkfile\shell\FindTarget").SetValue("", GetLngStringByName("String_FindTarget"))
                        ' "%1" passes the clicked .lnk path to LNKShellEx.exe; both are quoted, as either may hold a blank.
                        Registry.ClassesRoot.CreateSubKey("lnkfile\shell\FindTarget\command").SetValue("", """" & Application.StartupPath & "\LNKShellEx.exe"" ""%1""")
                    Else
                        ' Removes both the verb and its command subkey. If the key is missing this
                        ' throws, and the message box reports it.
                        Registry.ClassesRoot.DeleteSubKeyTree("lnkfile\shell\FindTarget")
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                End Try

            Case "chStartMin"
                XML.SaveXMLVal("Settings", "StartMinimized", CStr(chStartMin.Checked))

            Case "chTopMost"
                XML.SaveXMLVal("Settings", "TopMost", CStr(chTopMost.Checked))

            Case "chToolTip"
                XML.SaveXMLVal("Settings", "ShowToolTip", CStr(chToolTip.Checked))

        End Select


    End Sub


    ''' <summary>
    ''' CheckedChanged fires for changes made in code as well as by the user, which is why it
    ''' honours DisableCheckChanged. It applies live effects only; saving is left to
    ''' CheckBox_OnCLICK, apart from the colour boxes.
    ''' </summary>
    Public Sub CheckBox_OnCHECK(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If DisableCheckChanged Then Exit Sub

        Dim cb As CheckBox = CType(sender, CheckBox), I As Integer

        Select Case cb.Name

            Case "chColor"
                For I = 0 To Me.GroupBox1.Controls.Count - 1
                    Me.GroupBox1.Controls(I).Enabled = chColor.Checked
                Next

            Case "chHotKey"
                HookBox.Enabled = chHotKey.Checked
                HookButton.Enabled = chHotKey.Checked
                ' Moving focus to HookBox lets the next key press be captured straight away.
                HookBox.Focus()

            Case "chOpacity"
                If chOpacity.Checked Then
                    ' Turning opacity back on restores the stored fraction, which TrackBar1_Scroll
                    ' keeps in step with the bar.
                    frmMain.DefInstance.Opacity = CDbl(XML.GetXMLVal("Settings", "Opacity", CStr(1)))
                Else
                    frmMain.DefInstance.Opacity = 1
                End If
                TrackBar1.Enabled = chOpacity.Checked
                TrackBar1.Focus()

            Case "chTopMost"
                frmMain.DefInstance.TopMost = chTopMost.Checked

            Case "Ccol1"
                Call SaveAllowedColors(1, Ccol1.Checked)
            Case "Ccol2"
                Call SaveAllowedColors(2, Ccol2.Checked)
            Case "Ccol3"
                Call SaveAllowedColors(3, Ccol3.Checked)
            Case "Ccol4"
                Call SaveAllowedColors(4, Ccol4.Checked)
            Case "Ccol5"
                Call SaveAllowedColors(5, Ccol5.Checked)

        End Select

    End Sub

    ''' <summary>
    ''' Setting Handled here and in KeyPress and KeyUp stops the text box from inserting typed
    ''' characters, so its text comes only from GetHotKeyNames. Each modifier block replaces
    ''' KeysCode rather than adding to it, and only Ctrl with Alt combines two modifiers. For
    ''' example, Ctrl+Alt+K gives "18+75", then "17+75", then "17+18+75"; pressing Ctrl alone blanks
    ''' KeyName and gives "17".
    ''' </summary>
    Private Sub HookBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles HookBox.KeyDown
        e.Handled = True

        ' Backspace and Enter clear the box; the Tag keeps the last combination.
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Enter Then
            Call HookBox.Clear()
            Exit Sub
        End If

        Dim KeyName As String = "+" + CStr(e.KeyCode)
        Dim KeysCode As String = CStr(e.KeyCode)

        If e.Alt Then
            If e.KeyCode = Keys.Menu Then KeyName = ""
            KeysCode = CStr(18) & KeyName
        End If

        If e.Shift Then
            If e.KeyCode = Keys.ShiftKey Then KeyName = ""
            KeysCode = CStr(16) & KeyName
        End If

        If e.Control Then
            If e.KeyCode = Keys.ControlKey Then KeyName = ""
            KeysCode = CStr(17) & KeyName
            If e.KeyCode = Keys.Menu Then KeyName = ""
            If e.Alt Then
                KeysCode = CStr(17) & "+" & CStr(18) & KeyName
            End If
        End If

        ' Tag keeps the raw code string for HookButton to save; the text box only shows the
        ' readable form.
        Me.HookBox.Tag = KeysCode

        HookBox.Text = GetHotKeyNames(KeysCode)

    End Sub

    Private Sub HookBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles HookBox.KeyPress
        e.Handled = True
    End Sub

    Private Sub HookBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles HookBox.KeyUp
        e.Handled = True
    End Sub

    Private Sub HookButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HookButton.Click

        ' Saves and publishes the captured combination through HotKeyCodes. If nothing has been
        ' captured, the box is reset to the saved hotkey instead.
        If HookBox.Tag <> "" Then
            HotKeyCodes = CStr(HookBox.Tag)
            XML.SaveXMLVal("Settings", "GlobalHotkey", HotKeyCodes)
            Exit Sub
        End If

        HookBox.Text = GetHotKeyNames(XML.GetXMLVal("Settings", "GlobalHotkey", "17+81"))

    End Sub

    ''' <summary>
    ''' Converts each "+"-separated code to a key name and joins the names with "+"; TrimStart
    ''' removes the leading "+" added before the first name. An empty string gives an empty result,
    ''' and a part that is not numeric makes CInt throw.
    ''' </summary>
    Private Function GetHotKeyNames(ByVal KeyCodes As String) As String

        Dim Text As String = "", I As Integer, KeyCode As Keys

        If Not KeyCodes = "" Then
            Dim Codes As String() = KeyCodes.Split("+"c)
            For I = 0 To Codes.Length - 1
                KeyCode = CInt(Codes(I))
                Text = Text & "+" & Me.GetHotKeyName(KeyCode)
                Text = Text.TrimStart("+"c)
            Next
        End If

        Return Text

    End Function

    ''' <summary>
    ''' The left-hand key codes are mapped to modifier flags so the converter shows "Ctrl", "Shift"
    ''' and "Alt". Digit keys are named like "D5", so the "D" is stripped to leave "5".
    ''' </summary>
    Private Function GetHotKeyName(ByVal Key As Keys) As String

        Select Case Key
            Case Keys.ControlKey : Key = Keys.Control
            Case Keys.ShiftKey : Key = Keys.Shift
            Case Keys.Menu : Key = Keys.Alt
        End Select

        If Key >= Keys.D0 And Key <= Keys.D9 Then
            Dim Text As String = Key.ToString.ToUpper
            Text = Text.Replace("D", "")
            Return Text
        End If

        Dim OutPut As String = TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(Key).ToUpper
        ' Removes the "+NONE" the converter may add when the key is only a modifier flag.
        OutPut = OutPut.Replace("+NONE", "")

        Return OutPut

    End Function

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Close()
    End Sub

    ''' <summary>
    ''' Deletes the cache file, sets FirstUpdate, then has the main form reload it, in that order;
    ''' File.Delete raises no error when the file is already gone.
    ''' </summary>
    Private Sub DeleteCache()

        System.IO.File.Delete(GetCacheFile)
        FirstUpdate = True
        frmMain.DefInstance.ThreadLoadcache()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Call DeleteCache()
    End Sub

    ''' <summary>
    ''' Each scroll step is saved as a fraction (85 becomes 0.85), but it reaches the main form only
    ''' while opacity is enabled.
    ''' </summary>
    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll

        If chOpacity.Checked Then
            frmMain.DefInstance.Opacity = TrackBar1.Value / 100
        End If

        XML.SaveXMLVal("Settings", "Opacity", CStr(TrackBar1.Value / 100))

    End Sub

    ''' <summary>
    ''' Covers both user scrolling and the value GetOptions assigns, so the percentage in the
    ''' caption stays current.
    ''' </summary>
    Private Sub TrackBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        chOpacity.Text = GetLngStringByName("Option_7") & ": " & CStr(TrackBar1.Value) & "%"
    End Sub


    ''' <summary>
    ''' Swatches come from GetItemColor, and the enable flags come from "EnableHighlightColor" plus
    ''' each enum value, defaulting to on. SaveAllowedColors writes the same key using a plain index
    ''' from 1 to 5.
    ''' </summary>
    Public Sub GetColors()

        Dim Res As System.Resources.ResourceSet = GetResourceSet()

        Dim Col1 As Boolean, Col2 As Boolean, Col3 As Boolean, Col4 As Boolean, Col5 As Boolean
        Dim EnableColor As Boolean = True

        Me.Bcol1.BackColor = GetItemColor(Module1._ItemColor.EXE)
        Me.Bcol2.BackColor = GetItemColor(Module1._ItemColor.URL)
        Me.Bcol3.BackColor = GetItemColor(Module1._ItemColor.TXT)
        Me.Bcol4.BackColor = GetItemColor(Module1._ItemColor.HLP)
        Me.Bcol5.BackColor = GetItemColor(Module1._ItemColor.PDF)

        Col1 = CBool(XML.GetXMLVal("Settings", "EnableHighlightColor" & Module1._ItemColor.EXE, CStr(EnableColor)))
        Col2 = CBool(XML.GetXMLVal("Settings", "EnableHighlightColor" & Module1._ItemColor.URL, CStr(EnableColor)))
        Col3 = CBool(XML.GetXMLVal("Settings", "EnableHighlightColor" & Module1._ItemColor.TXT, CStr(EnableColor)))
        Col4 = CBool(XML.GetXMLVal("Settings", "EnableHighlightColor" & Module1._ItemColor.HLP, CStr(EnableColor)))
        Col5 = CBool(XML.GetXMLVal("Settings", "EnableHighlightColor" & Module1._ItemColor.PDF, CStr(EnableColor)))

        DisableCheckChanged = True

        Me.Ccol1.Checked = Col1
        Me.Ccol2.Checked = Col2
        Me.Ccol3.Checked = Col3
        Me.Ccol4.Checked = Col4
        Me.Ccol5.Checked = Col5

        DisableCheckChanged = False

        Ccol1.Text = Res.GetString("String_EXE") & " (*.exe)"
        Ccol2.Text = Res.GetString("String_URL") & " (*.url, *.htm, *.html)"
        Ccol3.Text = Res.GetString("String_TXT") & " (*.txt)"
        Ccol4.Text = Res.GetString("String_HLP") & " (*.hlp, *.chm)"
        Ccol5.Text = Res.GetString("String_PDF") & " (*.pdf)"

        Res.Dispose()

    End Sub

    Private Sub cTab2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cTab2.SelectedIndexChanged
        ' Repaints the header so Label1_Paint draws the newly selected tab's caption.
        Me.Label1.Refresh()
    End Sub

    Public Sub SelectItemColor(ByVal Index As Integer)

        Dim cd As New ColorDialog, I As Integer, Item As ListViewItemEx
        ' The starting colour is the saved ARGB value for this index, or the built-in default when
        ' none is stored.
        cd.Color = Color.FromArgb(CInt(XML.GetXMLVal("Settings", "HighlightColor" & CStr(Index), CStr(-2235393))))
        cd.CustomColors = New Integer() {16770013, 13296895, 14876614, 13303807, 13421823}
        ' The dialog result is not checked; on Cancel, cd.Color still holds the starting colour,
        ' so that colour is saved and applied unchanged.
        cd.ShowDialog()

        Dim NewColor As Color = cd.Color

        Select Case Index
            Case 1 : Me.Bcol1.BackColor = NewColor
            Case 2 : Me.Bcol2.BackColor = NewColor
            Case 3 : Me.Bcol3.BackColor = NewColor
            Case 4 : Me.Bcol4.BackColor = NewColor
            Case 5 : Me.Bcol5.BackColor = NewColor
        End Select

        XML.SaveXMLVal("Settings", "HighlightColor" & CStr(Index), CStr(NewColor.ToArgb))

        ' Only list items whose ColorIndex matches the edited index are recoloured, which is done
        ' at once without a full refresh.
        For I = 0 To ListViewItems.Count - 1
            Item = CType(ListViewItems(I), ListViewItemEx)
            If Item.ColorIndex = Index Then Item.BackColor = NewColor
        Next I

        cd.Dispose()
    End Sub

    ''' <summary>
    ''' Repeats the flag check, so a call made while boxes are being loaded from code does nothing.
    ''' Otherwise it saves the flag and recolours every list item.
    ''' </summary>
    Public Sub SaveAllowedColors(ByVal Index As Integer, ByVal Enabled As Boolean)

        If DisableCheckChanged Then Exit Sub
        XML.SaveXMLVal("Settings", "EnableHighlightColor" & CStr(Index), CStr(Enabled))
        Call ColorListViewItems(True)

    End Sub

    Private Sub Bcol1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bcol1.Click
        Call SelectItemColor(1)
    End Sub

    Private Sub Bcol2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bcol2.Click
        Call SelectItemColor(2)
    End Sub

    Private Sub Bcol3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bcol3.Click
        Call SelectItemColor(3)
    End Sub

    Private Sub Bcol4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bcol4.Click
        Call SelectItemColor(4)
    End Sub

    Private Sub Bcol5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bcol5.Click
        Call SelectItemColor(5)
    End Sub


    ''' <summary>
    ''' Draws a header of a horizontal gradient, a grey line along the bottom edge, the main form's
    ''' first image and the selected tab's caption. Every brush, pen and font created here is
    ''' disposed at the end.
    ''' </summary>
    Private Sub Label1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Label1.Paint

        Dim Rect As New Rectangle(0, 0, Label1.ClientRectangle.Width, Label1.ClientRectangle.Height)
        Dim StartColor As Color = Color.FromArgb(185, 205, 255), EndColor As Color = Color.FromArgb(250, 250, 250)

        Dim GradientBrush As New Drawing2D.LinearGradientBrush(Rect, StartColor, EndColor, Drawing2D.LinearGradientMode.Horizontal)
        ' Makes the gradient peak at 30% of the width and fade back toward the end colour.
        GradientBrush.SetSigmaBellShape(0.3, 1)
        e.Graphics.FillRectangle(GradientBrush, Rect)

        Dim TextColor As New SolidBrush(Color.FromArgb(85, 85, 85))

        Dim TextFont As New Font("Tahoma", 12, FontStyle.Bold, GraphicsUnit.Pixel)
        ' Subtracting 8 centres content about 16 pixels tall; for example, a 40-pixel label gives
        ' a TextY of 12.
        Dim TextY As Integer = CInt(Label1.ClientRectangle.Height / 2 - 8)

        Dim RulePen As New Pen(Color.FromArgb(150, 150, 150))
        e.Graphics.DrawLine(RulePen, 0, Label1.ClientRectangle.Height - 1, Label1.ClientRectangle.Width, Label1.ClientRectangle.Height - 1)

        e.Graphics.DrawImage(frmMain.DefInstance.ImageList1.Images(0), 12, TextY)
        e.Graphics.DrawString(Me.cTab2.SelectedTab.Text, TextFont, TextColor, 35, TextY)

        RulePen.Dispose()
        TextFont.Dispose()
        TextColor.Dispose()
        GradientBrush.Dispose()

    End Sub
End Class
