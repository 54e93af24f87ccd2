Imports QuickFind_DLL.modMain
Imports System.IO
Public Class ShortcutViewer

    Private Shared command As String = Microsoft.VisualBasic.Command

    <System.STAThread()> _
    Public Shared Sub Main()
        ' Entire argument string is taken as one path; a missing file does nothing.
        If IO.File.Exists(command) Then ShowLinkTargets(command)
    End Sub
End Class
