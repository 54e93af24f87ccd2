' Looks up a shortcut file's target through the Windows Script Host shortcut object and passes it
' to QuickFind_DLL's ShowLinkTargets; .url files are skipped, and any exception ends the program.
Imports IWshRuntimeLibrary
Module Module1

    Sub ShowLinkTargets(ByVal path As String)
        Try
            If GetFileExt(path) = ".url" Then Exit Sub
            Dim trg As String = GetTarget(path)
            QuickFind_DLL.modMain.ShowLinkTargets(trg)
        Catch eX As Exception
            End
        End Try
    End Sub

    Function GetTarget(ByVal Path As String) As Object
        Dim shell As WshShell = New WshShellClass
        Dim link As WshShortcut = shell.CreateShortcut(Path)
        Return link.TargetPath
    End Function

    Function GetFileExt(ByVal File As String) As String
        ' Lower-casing makes the .url check ignore case, so ".URL" is skipped too.
        Return System.IO.Path.GetExtension(File).ToLower
    End Function

End Module
