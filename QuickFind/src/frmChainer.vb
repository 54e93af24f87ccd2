''' <summary>
''' Defines the views listed under "> view". View i is the settings group "CustomView" &amp; i with
''' Description, Folders (Search_In numbers joined by ";"), Reverse, SortBy and IconFile; the list
''' ends at the first view without a Description. The last entry of the box starts a new view.
''' </summary>
Public Class frmChainer
    Inherits System.Windows.Forms.Form

    Private WithEvents cboViews As New ComboBox
    Private WithEvents btnSave As New Button
    Private WithEvents btnDelete As New Button
    Private txtDesc As New TextBox, lstFolders As New CheckedListBox, cboSort As New ComboBox
    Private chReverse As New CheckBox, btnClose As New Button

    Public Sub New()
        MyBase.New()
        Dim rs As Resources.ResourceSet = GetResourceSet()
        Dim lblDesc As New Label, lblFolders As New Label, lblSort As New Label
        Me.Text = rs.GetString("String_Custom2")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(300, 332)
        cboViews.SetBounds(12, 12, 276, 21) : cboViews.DropDownStyle = ComboBoxStyle.DropDownList
        lblDesc.SetBounds(12, 45, 276, 16) : lblDesc.Text = rs.GetString("Chainer_Desc")
        txtDesc.SetBounds(12, 63, 276, 20)
        lblFolders.SetBounds(12, 93, 276, 16) : lblFolders.Text = rs.GetString("String_SearchIn")
        lstFolders.SetBounds(12, 111, 276, 124) : lstFolders.CheckOnClick = True
        For i As Integer = 0 To 7
            lstFolders.Items.Add(rs.GetString("Folder_" & i))
        Next
        lblSort.SetBounds(12, 245, 80, 16) : lblSort.Text = rs.GetString("String_Sort")
        cboSort.SetBounds(95, 242, 193, 21) : cboSort.DropDownStyle = ComboBoxStyle.DropDownList
        cboSort.Items.AddRange(New Object() {rs.GetString("String_ByName"), rs.GetString("String_ByPath"), rs.GetString("String_ByDate")})
        chReverse.SetBounds(95, 268, 193, 20) : chReverse.Text = rs.GetString("String_Sort2")
        btnSave.SetBounds(12, 298, 85, 23) : btnSave.Text = rs.GetString("Chainer_Save")
        btnDelete.SetBounds(107, 298, 85, 23) : btnDelete.Text = rs.GetString("String_Delete")
        btnClose.SetBounds(203, 298, 85, 23) : btnClose.Text = rs.GetString("String_Close")
        btnClose.DialogResult = DialogResult.Cancel
        Me.CancelButton = btnClose
        Me.Controls.AddRange(New Control() {cboViews, lblDesc, txtDesc, lblFolders, lstFolders, lblSort, cboSort, chReverse, btnSave, btnDelete, btnClose})
        rs.Dispose()
        LoadViews(0)
    End Sub

    ''' <summary>
    ''' Lists the saved views and the entry for a new one, and selects the entry at Index.
    ''' </summary>
    Private Sub LoadViews(ByVal Index As Integer)
        cboViews.Items.Clear()
        Do
            Dim Desc As String = GetXMLVal("CustomView" & cboViews.Items.Count, "Description", "")
            If Desc = "" Then Exit Do
            cboViews.Items.Add(Desc)
        Loop
        cboViews.Items.Add(GetLngStringByName("Chainer_New"))
        cboViews.SelectedIndex = Math.Min(Index, cboViews.Items.Count - 1)
    End Sub

    ''' <summary>
    ''' Shows the selected view; the new view's group does not exist yet and shows the defaults.
    ''' </summary>
    Private Sub cboViews_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboViews.SelectedIndexChanged
        Dim Key As String = "CustomView" & cboViews.SelectedIndex
        txtDesc.Text = GetXMLVal(Key, "Description", "")
        Dim Folders() As String = GetXMLVal(Key, "Folders", "").Split(";"c)
        For i As Integer = 0 To 7
            lstFolders.SetItemChecked(i, Array.IndexOf(Folders, CStr(i)) >= 0)
        Next
        cboSort.SelectedIndex = CInt(GetXMLVal(Key, "SortBy", CStr(Sort_By.FileName)))
        chReverse.Checked = CBool(GetXMLVal(Key, "Reverse", CStr(False)))
    End Sub

    ''' <summary>
    ''' A view without a description would end the list of views, so it is not saved.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        If txtDesc.Text = "" Then txtDesc.Focus() : Exit Sub
        Dim Index As Integer = cboViews.SelectedIndex
        Dim Folders As New List(Of String)
        For Each i As Integer In lstFolders.CheckedIndices
            Folders.Add(CStr(i))
        Next
        SaveView(Index, txtDesc.Text, String.Join(";", Folders), chReverse.Checked, CType(cboSort.SelectedIndex, Sort_By), GetXMLVal("CustomView" & Index, "IconFile", ""))
        LoadViews(Index)
    End Sub

    ''' <summary>
    ''' Removes the selected view and moves every later view down by one, so no gap is left. LastIndex
    ''' follows the current view down, or stays on a view that still exists when the current one went.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        Dim Index As Integer = cboViews.SelectedIndex
        Dim Last As Integer = cboViews.Items.Count - 2
        If Index > Last Then Exit Sub
        RemoveXML_Element("CustomView" & Index)
        For i As Integer = Index + 1 To Last
            Dim Key As String = "CustomView" & i
            SaveView(i - 1, GetXMLVal(Key, "Description", ""), GetXMLVal(Key, "Folders", ""), CBool(GetXMLVal(Key, "Reverse", CStr(False))), CType(CInt(GetXMLVal(Key, "SortBy", "0")), Sort_By), GetXMLVal(Key, "IconFile", ""))
            RemoveXML_Element(Key)
        Next
        Dim Current As Integer = CInt(GetXMLVal("Settings", "LastIndex", CStr(2)))
        If Current > Index OrElse Current = Last Then SaveXMLVal("Settings", "LastIndex", CStr(Math.Max(Current - 1, 0)))
        LoadViews(Index)
    End Sub

End Class
