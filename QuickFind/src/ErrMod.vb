''' <summary>
''' Error messages and the status line of the main window (frmMain.stsLabel).
''' </summary>
Public Module ErrMod

    Public Enum Status
        statusLoadingCache
        statusUpdating
        statusSavingCache
    End Enum

    Public Sub ShowErrMsg(ByVal ex As Exception)
        MsgBox(ex.Message, MsgBoxStyle.Exclamation)
    End Sub

    Public Sub SetStatus(ByVal State As Status)
        Dim Key As String
        Select Case State
            Case Status.statusLoadingCache : Key = "Status_LoadingCache"
            Case Status.statusUpdating : Key = "String_Updating"
            Case Else : Key = "Status_SavingCache"
        End Select
        frmMain.DefInstance.stsLabel.Text = GetLngStringByName(Key)
    End Sub

    ''' <summary>
    ''' Shows Count listed items; -1 stands for the number of items in the list now.
    ''' </summary>
    Public Sub SetItemsCount(ByVal Count As Integer)
        With frmMain.DefInstance
            If Count = -1 Then Count = .LV.Items.Count
            .stsLabel.Text = Count & " " & GetLngStringByName("String_Items")
        End With
    End Sub

End Module
