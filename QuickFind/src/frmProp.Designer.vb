<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmProp
#Region "Vom Windows Form Designer generierter Code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cTab2 = New System.Windows.Forms.TabControl
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chAutoRun = New System.Windows.Forms.CheckBox
        Me.chScut = New System.Windows.Forms.CheckBox
        Me.chStartMin = New System.Windows.Forms.CheckBox
        Me.chTopMost = New System.Windows.Forms.CheckBox
        Me.chAlwaysMin = New System.Windows.Forms.CheckBox
        Me.chToolTip = New System.Windows.Forms.CheckBox
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.chShell = New System.Windows.Forms.CheckBox
        Me.TrackBar1 = New System.Windows.Forms.TrackBar
        Me.chOpacity = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.HookButton = New System.Windows.Forms.Button
        Me.chHotKey = New System.Windows.Forms.CheckBox
        Me.HookBox = New System.Windows.Forms.TextBox
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.chColor = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Ccol5 = New System.Windows.Forms.CheckBox
        Me.Bcol5 = New System.Windows.Forms.Button
        Me.Bcol4 = New System.Windows.Forms.Button
        Me.Bcol3 = New System.Windows.Forms.Button
        Me.Ccol1 = New System.Windows.Forms.CheckBox
        Me.Ccol2 = New System.Windows.Forms.CheckBox
        Me.Ccol3 = New System.Windows.Forms.CheckBox
        Me.Ccol4 = New System.Windows.Forms.CheckBox
        Me.Bcol2 = New System.Windows.Forms.Button
        Me.Bcol1 = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button3 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cTab2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cTab2
        '
        Me.cTab2.Controls.Add(Me.TabPage5)
        Me.cTab2.Controls.Add(Me.TabPage4)
        Me.cTab2.Controls.Add(Me.TabPage1)
        Me.cTab2.Location = New System.Drawing.Point(9, 42)
        Me.cTab2.Name = "cTab2"
        Me.cTab2.SelectedIndex = 0
        Me.cTab2.Size = New System.Drawing.Size(360, 230)
        Me.cTab2.TabIndex = 15
        Me.cTab2.TabStop = False
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.SystemColors.Menu
        Me.TabPage5.Controls.Add(Me.GroupBox2)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(352, 204)
        Me.TabPage5.TabIndex = 1
        Me.TabPage5.Text = "Allgemein"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chAutoRun)
        Me.GroupBox2.Controls.Add(Me.chScut)
        Me.GroupBox2.Controls.Add(Me.chStartMin)
        Me.GroupBox2.Controls.Add(Me.chTopMost)
        Me.GroupBox2.Controls.Add(Me.chAlwaysMin)
        Me.GroupBox2.Controls.Add(Me.chToolTip)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(16, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(256, 176)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        '
        'chAutoRun
        '
        Me.chAutoRun.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chAutoRun.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chAutoRun.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chAutoRun.Location = New System.Drawing.Point(16, 48)
        Me.chAutoRun.Name = "chAutoRun"
        Me.chAutoRun.Size = New System.Drawing.Size(232, 16)
        Me.chAutoRun.TabIndex = 1
        Me.chAutoRun.Tag = "Option_2"
        Me.chAutoRun.Text = "Mit Windows starten"
        '
        'chScut
        '
        Me.chScut.BackColor = System.Drawing.SystemColors.Menu
        Me.chScut.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chScut.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chScut.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chScut.Location = New System.Drawing.Point(16, 24)
        Me.chScut.Name = "chScut"
        Me.chScut.Size = New System.Drawing.Size(232, 16)
        Me.chScut.TabIndex = 0
        Me.chScut.Tag = "Option_1"
        Me.chScut.Text = "Verknüpfung mit QuickFind"
        '
        'chStartMin
        '
        Me.chStartMin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chStartMin.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chStartMin.Location = New System.Drawing.Point(16, 72)
        Me.chStartMin.Name = "chStartMin"
        Me.chStartMin.Size = New System.Drawing.Size(232, 16)
        Me.chStartMin.TabIndex = 2
        Me.chStartMin.Text = "Immer minimiert starten"
        '
        'chTopMost
        '
        Me.chTopMost.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chTopMost.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chTopMost.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chTopMost.Location = New System.Drawing.Point(16, 96)
        Me.chTopMost.Name = "chTopMost"
        Me.chTopMost.Size = New System.Drawing.Size(232, 16)
        Me.chTopMost.TabIndex = 3
        Me.chTopMost.Tag = "Option_4"
        Me.chTopMost.Text = "Immer im Vordergrund"
        '
        'chAlwaysMin
        '
        Me.chAlwaysMin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chAlwaysMin.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chAlwaysMin.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chAlwaysMin.Location = New System.Drawing.Point(16, 120)
        Me.chAlwaysMin.Name = "chAlwaysMin"
        Me.chAlwaysMin.Size = New System.Drawing.Size(232, 16)
        Me.chAlwaysMin.TabIndex = 4
        Me.chAlwaysMin.Tag = "Option_5"
        Me.chAlwaysMin.Text = "Nach Eingabe minimieren"
        '
        'chToolTip
        '
        Me.chToolTip.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chToolTip.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chToolTip.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chToolTip.Location = New System.Drawing.Point(16, 144)
        Me.chToolTip.Name = "chToolTip"
        Me.chToolTip.Size = New System.Drawing.Size(232, 16)
        Me.chToolTip.TabIndex = 5
        Me.chToolTip.Tag = "Option_6"
        Me.chToolTip.Text = "ToolTips zum Eintrag einblenden"
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.SystemColors.Menu
        Me.TabPage4.Controls.Add(Me.GroupBox5)
        Me.TabPage4.Controls.Add(Me.GroupBox3)
        Me.TabPage4.Controls.Add(Me.GroupBox4)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(352, 204)
        Me.TabPage4.TabIndex = 0
        Me.TabPage4.Text = "Erweitert"
        Me.TabPage4.Visible = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chShell)
        Me.GroupBox5.Controls.Add(Me.TrackBar1)
        Me.GroupBox5.Controls.Add(Me.chOpacity)
        Me.GroupBox5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox5.Location = New System.Drawing.Point(16, 8)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(200, 104)
        Me.GroupBox5.TabIndex = 0
        Me.GroupBox5.TabStop = False
        '
        'chShell
        '
        Me.chShell.BackColor = System.Drawing.SystemColors.Menu
        Me.chShell.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chShell.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chShell.Location = New System.Drawing.Point(16, 64)
        Me.chShell.Name = "chShell"
        Me.chShell.Size = New System.Drawing.Size(176, 32)
        Me.chShell.TabIndex = 3
        Me.chShell.Tag = "Option_3"
        Me.chShell.Text = "'Ziel suchen' ins Kontextmenü des Windows Explorers einfügen"
        Me.chShell.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'TrackBar1
        '
        Me.TrackBar1.Enabled = False
        Me.TrackBar1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.TrackBar1.Location = New System.Drawing.Point(32, 32)
        Me.TrackBar1.Maximum = 100
        Me.TrackBar1.Minimum = 15
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(120, 45)
        Me.TrackBar1.TabIndex = 2
        Me.TrackBar1.TickFrequency = 5
        Me.TrackBar1.Value = 15
        '
        'chOpacity
        '
        Me.chOpacity.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chOpacity.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chOpacity.Location = New System.Drawing.Point(16, 16)
        Me.chOpacity.Name = "chOpacity"
        Me.chOpacity.Size = New System.Drawing.Size(176, 16)
        Me.chOpacity.TabIndex = 1
        Me.chOpacity.Tag = "Option_7"
        Me.chOpacity.Text = "Undurchsichtigkeit:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Button2)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(224, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(112, 48)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Cache"
        '
        'Button2
        '
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button2.Location = New System.Drawing.Point(8, 16)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(96, 22)
        Me.Button2.TabIndex = 4
        Me.Button2.Tag = "String_DeleteCache"
        Me.Button2.Text = "Cache löschen"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.HookButton)
        Me.GroupBox4.Controls.Add(Me.chHotKey)
        Me.GroupBox4.Controls.Add(Me.HookBox)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox4.Location = New System.Drawing.Point(16, 120)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(320, 72)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        '
        'HookButton
        '
        Me.HookButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.HookButton.Location = New System.Drawing.Point(256, 40)
        Me.HookButton.Name = "HookButton"
        Me.HookButton.Size = New System.Drawing.Size(51, 21)
        Me.HookButton.TabIndex = 7
        Me.HookButton.Text = "Update"
        '
        'chHotKey
        '
        Me.chHotKey.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chHotKey.Location = New System.Drawing.Point(16, 16)
        Me.chHotKey.Name = "chHotKey"
        Me.chHotKey.Size = New System.Drawing.Size(288, 16)
        Me.chHotKey.TabIndex = 5
        Me.chHotKey.Text = "Globaler Hotkey (minimieren/wiederherstellen)"
        Me.chHotKey.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'HookBox
        '
        Me.HookBox.Location = New System.Drawing.Point(16, 40)
        Me.HookBox.Name = "HookBox"
        Me.HookBox.Size = New System.Drawing.Size(232, 21)
        Me.HookBox.TabIndex = 6
        Me.HookBox.Text = ""
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Menu
        Me.TabPage1.Controls.Add(Me.chColor)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(352, 204)
        Me.TabPage1.TabIndex = 2
        Me.TabPage1.Text = "Farben"
        '
        'chColor
        '
        Me.chColor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chColor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chColor.Location = New System.Drawing.Point(24, 16)
        Me.chColor.Name = "chColor"
        Me.chColor.Size = New System.Drawing.Size(240, 16)
        Me.chColor.TabIndex = 0
        Me.chColor.Tag = "Option_8"
        Me.chColor.Text = "Anwendungen farbig hervorheben"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Ccol5)
        Me.GroupBox1.Controls.Add(Me.Bcol5)
        Me.GroupBox1.Controls.Add(Me.Bcol4)
        Me.GroupBox1.Controls.Add(Me.Bcol3)
        Me.GroupBox1.Controls.Add(Me.Ccol1)
        Me.GroupBox1.Controls.Add(Me.Ccol2)
        Me.GroupBox1.Controls.Add(Me.Ccol3)
        Me.GroupBox1.Controls.Add(Me.Ccol4)
        Me.GroupBox1.Controls.Add(Me.Bcol2)
        Me.GroupBox1.Controls.Add(Me.Bcol1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(40, 40)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(264, 152)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'Ccol5
        '
        Me.Ccol5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Ccol5.Location = New System.Drawing.Point(48, 121)
        Me.Ccol5.Name = "Ccol5"
        Me.Ccol5.Size = New System.Drawing.Size(208, 16)
        Me.Ccol5.TabIndex = 10
        Me.Ccol5.Text = "Handbücher (*.pdf)"
        '
        'Bcol5
        '
        Me.Bcol5.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Bcol5.Location = New System.Drawing.Point(16, 120)
        Me.Bcol5.Name = "Bcol5"
        Me.Bcol5.Size = New System.Drawing.Size(20, 17)
        Me.Bcol5.TabIndex = 9
        '
        'Bcol4
        '
        Me.Bcol4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Bcol4.Location = New System.Drawing.Point(16, 96)
        Me.Bcol4.Name = "Bcol4"
        Me.Bcol4.Size = New System.Drawing.Size(20, 17)
        Me.Bcol4.TabIndex = 7
        '
        'Bcol3
        '
        Me.Bcol3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Bcol3.Location = New System.Drawing.Point(16, 72)
        Me.Bcol3.Name = "Bcol3"
        Me.Bcol3.Size = New System.Drawing.Size(20, 17)
        Me.Bcol3.TabIndex = 5
        '
        'Ccol1
        '
        Me.Ccol1.BackColor = System.Drawing.SystemColors.Menu
        Me.Ccol1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Ccol1.Location = New System.Drawing.Point(48, 25)
        Me.Ccol1.Name = "Ccol1"
        Me.Ccol1.Size = New System.Drawing.Size(208, 17)
        Me.Ccol1.TabIndex = 2
        Me.Ccol1.Text = "Anwendungen (*.exe)"
        '
        'Ccol2
        '
        Me.Ccol2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Ccol2.Location = New System.Drawing.Point(48, 49)
        Me.Ccol2.Name = "Ccol2"
        Me.Ccol2.Size = New System.Drawing.Size(208, 17)
        Me.Ccol2.TabIndex = 4
        Me.Ccol2.Text = "Internetdateien (*.url, *.htm)"
        '
        'Ccol3
        '
        Me.Ccol3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Ccol3.Location = New System.Drawing.Point(48, 73)
        Me.Ccol3.Name = "Ccol3"
        Me.Ccol3.Size = New System.Drawing.Size(208, 17)
        Me.Ccol3.TabIndex = 6
        Me.Ccol3.Text = "Textdateien (*.txt)"
        '
        'Ccol4
        '
        Me.Ccol4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Ccol4.Location = New System.Drawing.Point(48, 97)
        Me.Ccol4.Name = "Ccol4"
        Me.Ccol4.Size = New System.Drawing.Size(208, 16)
        Me.Ccol4.TabIndex = 8
        Me.Ccol4.Text = "Hilfedateien (*.hlp, *.chm)"
        '
        'Bcol2
        '
        Me.Bcol2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Bcol2.Location = New System.Drawing.Point(16, 48)
        Me.Bcol2.Name = "Bcol2"
        Me.Bcol2.Size = New System.Drawing.Size(20, 17)
        Me.Bcol2.TabIndex = 3
        '
        'Bcol1
        '
        Me.Bcol1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Bcol1.Location = New System.Drawing.Point(16, 24)
        Me.Bcol1.Name = "Bcol1"
        Me.Bcol1.Size = New System.Drawing.Size(20, 17)
        Me.Bcol1.TabIndex = 1
        '
        'Button3
        '
        Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button3.Location = New System.Drawing.Point(297, 280)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(72, 24)
        Me.Button3.TabIndex = 16
        Me.Button3.Text = "Schließen"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(384, 32)
        Me.Label1.TabIndex = 17
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmProp
        '
        Me.AcceptButton = Me.Button3
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.Button3
        Me.ClientSize = New System.Drawing.Size(378, 312)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.cTab2)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProp"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Optionen"
        Me.cTab2.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cTab2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents chScut As System.Windows.Forms.CheckBox
    Friend WithEvents chAutoRun As System.Windows.Forms.CheckBox
    Friend WithEvents chTopMost As System.Windows.Forms.CheckBox
    Friend WithEvents chAlwaysMin As System.Windows.Forms.CheckBox
    Friend WithEvents chToolTip As System.Windows.Forms.CheckBox
    Friend WithEvents chStartMin As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents HookButton As System.Windows.Forms.Button
    Friend WithEvents chHotKey As System.Windows.Forms.CheckBox
    Friend WithEvents HookBox As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents chOpacity As System.Windows.Forms.CheckBox
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chColor As System.Windows.Forms.CheckBox
    Friend WithEvents Ccol5 As System.Windows.Forms.CheckBox
    Friend WithEvents Bcol5 As System.Windows.Forms.Button
    Friend WithEvents Bcol4 As System.Windows.Forms.Button
    Friend WithEvents Bcol3 As System.Windows.Forms.Button
    Friend WithEvents Ccol1 As System.Windows.Forms.CheckBox
    Friend WithEvents Ccol2 As System.Windows.Forms.CheckBox
    Friend WithEvents Ccol3 As System.Windows.Forms.CheckBox
    Friend WithEvents Ccol4 As System.Windows.Forms.CheckBox
    Friend WithEvents Bcol2 As System.Windows.Forms.Button
    Friend WithEvents Bcol1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chShell As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
#End Region
End Class
