' Stand-in for Microsoft.VisualBasic.Interaction.AppActivate(Title), which Mono's Visual Basic runtime
' cannot do (it looks for a process, not a window, and throws). Compiled into QuickFind.exe, in its
' root namespace, so the program's own call AppActivate("QuickFind") binds to it unchanged.
Module AppActivateStandIn

    ''' <summary>
    ''' Activates the open form whose title is Title; with none, the runtime's own AppActivate
    ''' reports it.
    ''' </summary>
    Public Sub AppActivate(ByVal Title As String)
        For Each frm As Form In Application.OpenForms
            If frm.Text = Title Then
                frm.Activate()
                Exit Sub
            End If
        Next
        Interaction.AppActivate(Title)
    End Sub

End Module
