' Stand-in for the Windows Script Host shell object (COM IWshRuntimeLibrary.WshShell / WshShellClass),
' which does not exist under Mono: only CreateShortcut, which the programs call, is provided.
Imports System.IO

Public Class WshShell

    ''' <summary>
    ''' Opens the shortcut at PathLink: a .url path gives an internet shortcut, any other path a
    ''' shell link. The file is read when it exists and written only by Save.
    ''' </summary>
    Public Function CreateShortcut(ByVal PathLink As String) As Object
        If Path.GetExtension(PathLink).Equals(".url", StringComparison.OrdinalIgnoreCase) Then
            Return New WshURLShortcut(PathLink)
        End If
        Return New WshShortcut(PathLink)
    End Function

End Class

Public Class WshShellClass
    Inherits WshShell
End Class
