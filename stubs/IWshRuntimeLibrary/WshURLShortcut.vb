' Stand-in for the Windows Script Host internet shortcut object (COM IWshRuntimeLibrary.IWshURLShortcut).
' A .url file is the INI text "[InternetShortcut]" with a line "URL=<address>".
Imports System.IO

Public Interface IWshURLShortcut
    Property TargetPath As String
    Sub Save()
End Interface

Public Class WshURLShortcut
    Implements IWshURLShortcut

    Private ReadOnly FullName As String

    Public Property TargetPath As String = "" Implements IWshURLShortcut.TargetPath

    Friend Sub New(ByVal PathLink As String)
        FullName = PathLink
        If Not File.Exists(PathLink) Then Exit Sub
        For Each Line As String In File.ReadAllLines(PathLink)
            If Line.StartsWith("URL=", StringComparison.OrdinalIgnoreCase) Then
                TargetPath = Line.Substring(4)
                Exit For
            End If
        Next
    End Sub

    Public Sub Save() Implements IWshURLShortcut.Save
        File.WriteAllText(FullName, "[InternetShortcut]" & vbCrLf & "URL=" & TargetPath & vbCrLf)
    End Sub

End Class
