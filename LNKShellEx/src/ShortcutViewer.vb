Imports QuickFind_DLL.modMain
Imports System.IO
Public Class ShortcutViewer

    ' The shell passes the path in quotes ("%1"); a path cannot hold a quote itself.
    Private Shared command As String = Microsoft.VisualBasic.Command.Replace("""", "")

    <System.STAThread()> _
    Public Shared Sub Main()
        ' Entire argument string, without its quotes, is taken as one path; a missing file does nothing.
        If IO.File.Exists(command) Then ShowLinkTargets(command)
    End Sub
End Class
