Public Module modInputBox

    ''' <summary>
    ''' Modal input box with Title, Prompt and DefaultResponse, centred over Owner unless XPos or
    ''' YPos place it on the screen; MaxLength 0 leaves the length free. Returns the text entered,
    ''' or "" when cancelled.
    ''' </summary>
    Public Function ShowInputBox(ByVal Prompt As String, ByVal Owner As IWin32Window, ByVal Title As String, ByVal DefaultResponse As String, ByVal XPos As Integer, ByVal YPos As Integer, ByVal MaxLength As Integer) As String
        Using Dlg As New Form, Lbl As New Label, Txt As New TextBox, BtnOK As New Button, BtnCancel As New Button
            Dlg.Text = Title
            Dlg.FormBorderStyle = FormBorderStyle.FixedDialog
            Dlg.MinimizeBox = False : Dlg.MaximizeBox = False : Dlg.ShowInTaskbar = False
            Dlg.ClientSize = New Size(320, 110)
            Lbl.SetBounds(10, 10, 300, 36) : Lbl.Text = Prompt
            Txt.SetBounds(10, 50, 300, 20) : Txt.Text = DefaultResponse
            If MaxLength > 0 Then Txt.MaxLength = MaxLength
            BtnOK.SetBounds(150, 80, 75, 23) : BtnOK.Text = "OK" : BtnOK.DialogResult = DialogResult.OK
            BtnCancel.SetBounds(235, 80, 75, 23) : BtnCancel.Text = "Cancel" : BtnCancel.DialogResult = DialogResult.Cancel
            Dlg.AcceptButton = BtnOK : Dlg.CancelButton = BtnCancel
            Dlg.Controls.AddRange(New Control() {Lbl, Txt, BtnOK, BtnCancel})
            If XPos = 0 AndAlso YPos = 0 Then
                Dlg.StartPosition = FormStartPosition.CenterParent
            Else
                Dlg.StartPosition = FormStartPosition.Manual
                Dlg.Location = New Point(XPos, YPos)
            End If
            If Dlg.ShowDialog(Owner) = DialogResult.OK Then Return Txt.Text
            Return ""
        End Using
    End Function

End Module
