' Defines custom WinForms pieces: a file system watcher with preset settings, a list item that
' carries sort keys, and two owner-drawn menu items. The list item class holds three sort strings,
' a color/image category index, the file extension and the source location. ModLinks fills these
' items and sorts them by one of the three strings. Each menu class works in two steps:
' OnMeasureItem reports the row size, then OnDrawItem paints inside that size. Every pen, brush,
' font and string format these classes create is disposed before the draw method returns.
#Region " Imports "

Imports QuickFind.Module1
Imports System.ComponentModel

#End Region

#Region " FileSystemWatcherEx "

Public Class FileSystemWatcherEx
    Inherits System.IO.FileSystemWatcher

    ''' <summary>
    ''' Watches file and folder names, writes, size, access and creation changes across the whole
    ''' subtree, with no filter on file names. It starts with events off, so nothing is raised until
    ''' a caller sets Path and enables raising events.
    ''' </summary>
    Sub New()

        MyBase.New()

        Me.NotifyFilter = IO.NotifyFilters.DirectoryName Or _
        IO.NotifyFilters.FileName Or IO.NotifyFilters.LastWrite Or _
        IO.NotifyFilters.Size Or IO.NotifyFilters.LastAccess Or IO.NotifyFilters.CreationTime
        Me.Filter = "*"
        Me.IncludeSubdirectories = True
        Me.EnableRaisingEvents = False

    End Sub


End Class

#End Region

#Region " ListViewItemEx "

Public Class ListViewItemEx
    Inherits System.Windows.Forms.ListViewItem

    ''' <summary>
    ''' Always has exactly three string slots after construction. ModLinks.SortListViewItemsArray
    ''' uses a Sort_By value as an index into it, so a Sort_By value outside 0 to 2 would throw.
    ''' </summary>
    Private Sort_ARRAY_Val As ArrayList
    ''' <summary>
    ''' Category number shared with ImageIndex by ModLinks.SetItemColor: 0 other, 1 exe, 2 web, 3
    ''' text, 4 help, 5 pdf.
    ''' </summary>
    Private ColorIndexVal As Integer
    Private ExtensionVal As String
    Private LocVal As Module1.Search_In

    ''' <summary>
    ''' Tag holds the link's full path as GetAllLinks found it, so it matches the DupList
    ''' entries.
    ''' </summary>
    Sub New(ByVal Text As String, Optional ByVal Tag As String = "", Optional ByVal ColorIndex As Integer = 0, Optional ByVal Extension As String = ".lnk")
        MyBase.New(Text)
        ' The three empty slots must exist before ModLinks.GetAllLinks assigns Item(0) to Item(2),
        ' because ArrayList.Item cannot add new slots.
        Me.Sort_ARRAY = New ArrayList
        Me.Sort_ARRAY.Add("")
        Me.Sort_ARRAY.Add("")
        Me.Sort_ARRAY.Add("")

        Me.ColorIndex = ColorIndex
        Me.Tag = Tag
        Me.Extension = Extension
    End Sub

    Property Location() As Module1.Search_In
        Get
            Return LocVal
        End Get
        Set(ByVal Value As Module1.Search_In)
            LocVal = Value
        End Set
    End Property

    Property ColorIndex() As Integer
        Get
            Return ColorIndexVal
        End Get
        Set(ByVal Value As Integer)
            ColorIndexVal = Value
        End Set
    End Property

    Property Extension() As String
        Get
            Return ExtensionVal
        End Get
        Set(ByVal Value As String)
            ExtensionVal = Value
        End Set
    End Property

    Property Sort_ARRAY() As ArrayList
        Get
            Return Sort_ARRAY_Val
        End Get
        Set(ByVal Value As ArrayList)
            Sort_ARRAY_Val = Value
        End Set
    End Property

End Class

#End Region

#Region " MenuItemEx "

Public Class MenuItemEx
    Inherits System.Windows.Forms.MenuItem

    ''' <summary>
    ''' Shadows the base Tag so handlers can read back any object that was passed to the
    ''' constructor.
    ''' </summary>
    Private TagVal As Object

    Sub New(ByVal Text As String, Optional ByVal OnClickHandler As EventHandler = Nothing, Optional ByVal OnSelectHandler As EventHandler = Nothing, Optional ByVal Tag As Object = Nothing, Optional ByVal MenuImage As Image = Nothing, Optional ByVal AllowVisualStyle As Boolean = True, Optional ByVal ImageOpen As Image = Nothing, Optional ByVal Icon As Icon = Nothing)

        MyBase.New(Text, OnClickHandler)

        ' AddHandler with a Nothing delegate adds nothing, so leaving out OnSelectHandler is
        ' allowed.
        AddHandler Me.Select, OnSelectHandler
        ' Owner drawing is what makes WinForms call the OnMeasureItem and OnDrawItem overrides
        ' below; with AllowVisualStyle False the menu is drawn the standard way.
        Me.OwnerDraw = AllowVisualStyle
        ' This private Font shadows nothing on MenuItem; the measure and draw methods below derive
        ' their bold and regular fonts from it.
        Me.Font = System.Windows.Forms.SystemInformation.MenuFont
        Me.Tag = Tag
        Me.Icon = Icon
        Me.Image = MenuImage
        Me.ImageOpen = ImageOpen

    End Sub

    Property Tag() As Object
        Get
            Return TagVal
        End Get
        Set(ByVal Value As Object)
            TagVal = Value
        End Set
    End Property

    Public Icon As System.Drawing.Icon
    Public Image As Image

    ''' <summary>
    ''' Shown instead of Image only while the item is selected.
    ''' </summary>
    Private ImageOpen As Image

    Private Font As Font

    Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)

        MyBase.OnMeasureItem(e)

        ' A caption of "-" marks a separator: 3 px tall, while normal rows are 20 px.
        If Text = "-" Then
            e.ItemHeight = 3
        Else
            e.ItemHeight = 20
        End If

        'Change width of the menu item
        Dim newFont As New Font(Font, FontStyle.Bold)
        ' Width is measured in bold even though most rows are drawn regular, so the default (bold)
        ' item still fits. The extra 14 px is padding. For example, "Open" with a Ctrl+O shortcut
        ' measures the string "OpenCtrl+O".
        e.ItemWidth = CInt(e.Graphics.MeasureString(AppendShortcut, newFont).Width) + 14
        newFont.Dispose()
    End Sub 'MeasureItem

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        MyBase.OnDrawItem(e)
        Dim g As Graphics = e.Graphics
        Dim brusHighlight As Brush
        Dim shortcutBrush As Brush
        Dim shortcutFormat As New StringFormat(StringFormatFlags.DirectionRightToLeft)
        Dim brusGradient As Brush
        ' Dark blue border is the starting pen; the selected branch swaps it out, disposing the
        ' old one first so none is lost.
        Dim penBorder As Pen = New Pen(System.Drawing.Color.DarkBlue)
        Dim sfText As New StringFormat
        sfText.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Hide

        'Set default font
        Dim newFont As New Font(Font, FontStyle.Regular)

        Dim shortKeys As Keys = Me.Shortcut
        ' Same text conversion of Keys that AppendShortcut uses, so the measured width and the
        ' drawn shortcut match.
        Dim strShortcut As String = TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(shortKeys)

        Dim colorLight As System.Drawing.Color

        Dim nLeft, nTop, nWidth, nHeight As Integer

        With e.Bounds
            nLeft = .Left
            nTop = .Top
            nWidth = .Width
            nHeight = .Height
        End With

        g = e.Graphics
        brusHighlight = New SolidBrush(Color.White)
        shortcutBrush = New SolidBrush(SystemColors.MenuText)

        ' Configure back color
        colorLight = ControlPaint.LightLight(SystemColors.ActiveCaption)

        Dim rct As New Rectangle(nLeft, nTop, 22, nHeight)

        ' Gradient from white to a very light form of the active caption color. It fills only the
        ' 20 px icon strip of unselected rows.
        brusGradient = New Drawing2D.LinearGradientBrush(rct, Color.White, colorLight, _
                         Drawing2D.LinearGradientMode.Horizontal)

        ' Selected rows get a plain Control-colored icon strip, a highlight fill and a one-pixel
        ' border. Disabled rows get the grey pair and enabled rows the pale yellow / dark blue
        ' pair.
        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            'Disabled states also include selected = 1, so check for disabled first
            brusHighlight.Dispose()
            penBorder.Dispose()
            If (e.State And DrawItemState.Disabled) = DrawItemState.Disabled Then
                brusHighlight = New SolidBrush(Color.FromArgb(240, 240, 240))
                penBorder = New Pen(Color.FromArgb(199, 199, 199))

            Else
                brusHighlight = New SolidBrush(Color.FromArgb(255, 238, 194))
                penBorder = New Pen(Color.FromArgb(0, 50, 150))

            End If
            g.FillRectangle(SystemBrushes.Control, nLeft, nTop, 20, nHeight)
            g.FillRectangle(brusHighlight, e.Bounds)
            'Draw the outline of the menu item
            g.DrawRectangle(penBorder, nLeft, nTop, nWidth - 1, nHeight - 1)
        Else
            'Draw bg
            g.FillRectangle(brusHighlight, e.Bounds)
            g.FillRectangle(brusGradient, nLeft, nTop, 20, nHeight)
        End If

        If (e.State And DrawItemState.Checked) = DrawItemState.Checked Then
            ' The check box is placed at x = 2 in a 16×16 box, 2 px below the row top.
            System.Windows.Forms.ControlPaint.DrawCheckBox(g, 2, nTop + 2, 16, 16, _
                Windows.Forms.ButtonState.Flat Or Windows.Forms.ButtonState.Checked)
        End If

        If (e.State And DrawItemState.Disabled) = DrawItemState.Disabled Then
            shortcutBrush.Dispose()
            shortcutBrush = New SolidBrush(SystemColors.GrayText)
        End If

        ' Bold marks the menu's default item. The regular font is disposed before it is replaced.
        If (e.State And DrawItemState.Default) = DrawItemState.Default Then
            newFont.Dispose()
            newFont = New Font(Font, FontStyle.Bold)
        End If

        ' An Icon takes priority over Image; when both are set, only the icon is drawn.
        If Me.Icon IsNot Nothing Then
            g.DrawIcon(Me.Icon, nLeft + 2, nTop + 2)
        ElseIf (Not Me.Image Is Nothing) Then


            ' Disabled rows draw Image greyed out and never show ImageOpen.
            If (e.State And DrawItemState.Disabled) = DrawItemState.Disabled Then
                System.Windows.Forms.ControlPaint.DrawImageDisabled(g, _
                 Me.Image, nLeft + 2, nTop + 2, Color.White)
            Else
                Dim imageToDraw As Image = Nothing

                If Me.ImageOpen Is Nothing Then
                    imageToDraw = Me.Image
                ElseIf (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                    imageToDraw = Me.ImageOpen
                Else
                    imageToDraw = Me.Image
                End If

                g.DrawImage(imageToDraw, nLeft + 2, nTop + 2)
            End If
        End If


        If Text = "-" Then
            ' Separator line starts at x + 27 so it leaves the icon strip clear, and it runs to
            ' the row width.
            g.DrawLine(SystemPens.ControlDark, _
                        nLeft + 27, nTop + 1, nWidth, _
                        nTop + 1)
        Else


            ' Text starts at x + 24, just right of the 20 px icon strip. HotkeyPrefix.Hide removes
            ' the "&" markers without underlining.
            g.DrawString(Text, newFont, shortcutBrush, nLeft + 24, nTop + 3, sfText)

            If Shortcut <> 0 Then
                ' The right-to-left format anchors the shortcut text so it ends near the right
                ' edge, 3 px in from the row width.
                g.DrawString(strShortcut, newFont, shortcutBrush, nWidth - 3, nTop + 3, shortcutFormat)
            End If
        End If

        ' Releases every GDI object created above, including the replacements made in the
        ' selected, disabled and default branches.
        brusGradient.Dispose()
        penBorder.Dispose()
        shortcutBrush.Dispose()
        brusHighlight.Dispose()
        newFont.Dispose()

        sfText.Dispose()
        shortcutFormat.Dispose()

    End Sub 'DrawItem


    ''' <summary>
    ''' Returns the caption, followed directly by the shortcut text when ShowShortcut is on and a
    ''' shortcut is set. The two are joined with no separator between them.
    ''' </summary>
    Private Function AppendShortcut() As String

        Dim text As String = Me.Text

        If Me.ShowShortcut And Not Me.Shortcut = 0 Then

            Dim shortKeys As Keys = Me.Shortcut
            text += "" + TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(shortKeys)
        End If

        Return text
    End Function 'AppendShortcut
End Class

#End Region

#Region " MenuItemEx2 "

Public Class MenuItemEx2
    Inherits System.Windows.Forms.MenuItem

    Private TagVal As String

    ''' <summary>
    ''' Unlike MenuItemEx, this class takes no select handler and no images, and its Tag is typed as
    ''' String.
    ''' </summary>
    Sub New(ByVal Text As String, Optional ByVal Tag As String = "", Optional ByVal OnClickHandler As EventHandler = Nothing, Optional ByVal AllowVisualStyle As Boolean = True)
        MyBase.New(Text, OnClickHandler)

        Me.OwnerDraw = AllowVisualStyle
        Me.Font = System.Windows.Forms.SystemInformation.MenuFont
        Me.Tag = Tag

    End Sub
    Private Font As Font

    Property Tag() As String
        Get
            Return TagVal
        End Get
        Set(ByVal Value As String)
            TagVal = Value
        End Set
    End Property

    Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)

        MyBase.OnMeasureItem(e)

        If Text = "-" Then
            e.ItemHeight = 3
        Else
            e.ItemHeight = 20
        End If

        'Change width of the menu item
        ' The text is drawn 7 px in, so the width makes room for that offset.
        e.ItemWidth = CType(e.Graphics.MeasureString(Text, Font).Width, Int32) + 7
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        MyBase.OnDrawItem(e)

        Dim sfText As New StringFormat
        sfText.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Hide
        Dim newFont As Font = New Font(Font, FontStyle.Regular)
        Dim background As Brush
        Dim foreground As Brush
        Dim penBorder As Pen
        Dim colorFrom As Color
        Dim g As Graphics
        Dim nTop, nWidth, nHeight, nLeft As Integer
        Dim rect As Rectangle

        colorFrom = ControlPaint.LightLight(SystemColors.Highlight)

        g = e.Graphics
        rect = e.Bounds

        With e.Bounds
            nLeft = .Left
            nTop = .Top
            nWidth = .Width
            nHeight = .Height
        End With

        'Configure back color
        If (e.State And DrawItemState.HotLight) = DrawItemState.HotLight Then

            'Fill with gradient brush
            Dim gradientRect As New Rectangle(nLeft, nTop, 22, nHeight)
            background = New Drawing2D.LinearGradientBrush(gradientRect, _
             Color.FromArgb(255, 213, 140), Color.FromArgb(255, 175, 88), _
             Drawing2D.LinearGradientMode.Vertical)
            penBorder = New Pen(Color.FromArgb(0, 50, 150))

            g.FillRectangle(background, rect)
            g.DrawRectangle(penBorder, nLeft, nTop, nWidth - 1, nHeight - 1)
            background.Dispose()

        ElseIf (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            ' The pen created here is disposed at the end of the method. The visible selected look
            ' comes from the white fill, the ControlDark border and the white bottom line drawn
            ' below.
            If (e.State And DrawItemState.Disabled) <> DrawItemState.Disabled Then
                penBorder = New Pen(Color.FromArgb(150, 170, 255))
                Dim backcolor As Color = Color.FromArgb(210, 220, 255)
                background = New SolidBrush(backcolor)
            Else
                background = New SolidBrush(Color.FromArgb(240, 240, 240))
                penBorder = New Pen(Color.FromArgb(199, 199, 199))
            End If

            background.Dispose()
            'Fill with hilight
            g.FillRectangle(Brushes.White, rect)
            g.DrawRectangle(SystemPens.ControlDark, nLeft, nTop, nWidth - 1, nHeight - 1)
            ' White line over the bottom border edge, from x + 1 to the right edge minus 2.
            g.DrawLine(Pens.White, nLeft + 1, nTop + nHeight - 1, rect.Right - 2, nTop + nHeight - 1)

        Else
            ' System brush: disposing it throws, which is why only the other branches dispose
            ' background.
            background = SystemBrushes.Control

            g.FillRectangle(background, rect)
        End If


        'Configure foreground color
        If (e.State And DrawItemState.Disabled) = DrawItemState.Disabled Then
            foreground = New SolidBrush(SystemColors.GrayText)
        Else
            foreground = New SolidBrush(SystemColors.MenuText)
        End If

        'Draw item
        g.DrawString(Text, newFont, foreground, nLeft + 7, nTop + (nHeight / 2) - (Font.Height / 2), sfText)

        ' penBorder stays Nothing in the plain-background branch, so it is disposed only when one
        ' of the other branches created it.
        If Not penBorder Is Nothing Then penBorder.Dispose()
        foreground.Dispose()
        newFont.Dispose()
        sfText.Dispose()

    End Sub


End Class

#End Region
