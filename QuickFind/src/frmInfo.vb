''' <summary>
''' About dialog: product name and version, and a button that closes it.
''' </summary>
Public Class frmInfo
    Inherits System.Windows.Forms.Form

    Private lblProduct As New Label
    Private btnClose As New Button

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.ClientSize = New Size(260, 100)
        Me.Text = GetLngStringByName("String_About")
        lblProduct.SetBounds(12, 15, 236, 40)
        ' Application.ProductName and ProductVersion come from the running assembly's attributes;
        ' vbNewLine puts the version on a second line of the label.
        lblProduct.Text = Application.ProductName & vbNewLine & "Version " & Application.ProductVersion
        btnClose.SetBounds(173, 65, 75, 23)
        btnClose.Text = GetLngStringByName("String_Close")
        ' Shown with ShowDialog, the form closes when this button is clicked and returns OK.
        btnClose.DialogResult = DialogResult.OK
        ' Enter and Esc both press the one button, so either key closes the dialog.
        Me.AcceptButton = btnClose : Me.CancelButton = btnClose
        Me.Controls.AddRange(New Control() {lblProduct, btnClose})
    End Sub

End Class
