Partial Public Class frmMain

    'Form überschreibt den Löschvorgang zur Bereinigung der Komponentenliste.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows-Formular-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents LV As System.Windows.Forms.ListView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents Tb1 As System.Windows.Forms.TextBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents ButtonReset As System.Windows.Forms.Button
    Friend WithEvents Lbl_HideLV As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents HookTimer As System.Windows.Forms.Timer
    Friend WithEvents stsLabel As System.Windows.Forms.Label
    Friend WithEvents picLupe As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

    'Hinweis: Die folgende Prozedur ist für den Windows-Formular-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows-Formular-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.Tb1 = New System.Windows.Forms.TextBox
        Me.ButtonReset = New System.Windows.Forms.Button
        Me.Lbl_HideLV = New System.Windows.Forms.Label
        Me.LV = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.Label2 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.HookTimer = New System.Windows.Forms.Timer(Me.components)
        Me.stsLabel = New System.Windows.Forms.Label
        Me.picLupe = New System.Windows.Forms.PictureBox
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "QuickFind"
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ListBox1
        '
        Me.ListBox1.Location = New System.Drawing.Point(64, 112)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.ScrollAlwaysVisible = True
        Me.ListBox1.Size = New System.Drawing.Size(224, 277)
        Me.ListBox1.TabIndex = 7
        Me.ListBox1.Visible = False
        '
        'Tb1
        '
        Me.Tb1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Tb1.Location = New System.Drawing.Point(8, 88)
        Me.Tb1.Name = "Tb1"
        Me.Tb1.Size = New System.Drawing.Size(221, 21)
        Me.Tb1.TabIndex = 0
        Me.Tb1.Text = ""
        '
        'ButtonReset
        '
        Me.ButtonReset.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButtonReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ButtonReset.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.ButtonReset.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ButtonReset.Location = New System.Drawing.Point(229, 88)
        Me.ButtonReset.Name = "ButtonReset"
        Me.ButtonReset.Size = New System.Drawing.Size(20, 20)
        Me.ButtonReset.TabIndex = 1
        Me.ButtonReset.Text = "<"
        '
        'Lbl_HideLV
        '
        Me.Lbl_HideLV.BackColor = System.Drawing.SystemColors.Window
        Me.Lbl_HideLV.Location = New System.Drawing.Point(64, 176)
        Me.Lbl_HideLV.Name = "Lbl_HideLV"
        Me.Lbl_HideLV.Size = New System.Drawing.Size(120, 40)
        Me.Lbl_HideLV.TabIndex = 6
        Me.Lbl_HideLV.Text = "Aktualisiere..."
        Me.Lbl_HideLV.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LV
        '
        Me.LV.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.LV.FullRowSelect = True
        Me.LV.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.LV.HideSelection = False
        Me.LV.LabelEdit = True
        Me.LV.Location = New System.Drawing.Point(8, 104)
        Me.LV.Name = "LV"
        Me.LV.Size = New System.Drawing.Size(240, 200)
        Me.LV.TabIndex = 2
        Me.LV.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "ColumnHeader"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label2.ForeColor = System.Drawing.Color.DimGray
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(8, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Tag = "String_SearchWord"
        Me.Label2.Text = "Suchbegriff:"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 20000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        Me.ToolTip1.ShowAlways = True
        '
        'Timer
        '
        Me.Timer.Interval = 10
        '
        'HookTimer
        '
        Me.HookTimer.Enabled = True
        Me.HookTimer.Interval = 25
        '
        'stsLabel
        '
        Me.stsLabel.BackColor = System.Drawing.Color.Transparent
        Me.stsLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stsLabel.Location = New System.Drawing.Point(120, 56)
        Me.stsLabel.Name = "stsLabel"
        Me.stsLabel.Size = New System.Drawing.Size(120, 16)
        Me.stsLabel.TabIndex = 8
        Me.stsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picLupe
        '
        Me.picLupe.BackColor = System.Drawing.Color.Transparent
        Me.picLupe.Image = CType(resources.GetObject("picLupe.Image"), System.Drawing.Image)
        Me.picLupe.Location = New System.Drawing.Point(24, 16)
        Me.picLupe.Name = "picLupe"
        Me.picLupe.Size = New System.Drawing.Size(32, 32)
        Me.picLupe.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picLupe.TabIndex = 9
        Me.picLupe.TabStop = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.ActiveLinkColor = System.Drawing.Color.Blue
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LinkLabel1.LinkArea = New System.Windows.Forms.LinkArea(2, 32)
        Me.LinkLabel1.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel1.Location = New System.Drawing.Point(64, 26)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(0, 17)
        Me.LinkLabel1.TabIndex = 10
        Me.LinkLabel1.UseMnemonic = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(64, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 17)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Suchen in:"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(252, 334)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.picLupe)
        Me.Controls.Add(Me.Tb1)
        Me.Controls.Add(Me.ButtonReset)
        Me.Controls.Add(Me.Lbl_HideLV)
        Me.Controls.Add(Me.LV)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.stsLabel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "QuickFind"
        Me.ResumeLayout(False)

    End Sub

End Class
