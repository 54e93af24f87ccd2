Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' LNKShellEx.exe, which Explorer runs on a .lnk, and QuickFind_DLL.modMain.ShowLinkTargets, which
''' picks the folder Explorer opens.
''' </summary>
Public Class LnkShellExTests
    Inherits ProgramTest

    Private Sub RunLnkShellEx(ByVal Link As String)
        Dim Info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LNKShellEx.exe") & """ " & Link) With {.UseShellExecute = False}
        Using P As Process = Process.Start(Info)
            Assert.True(P.WaitForExit(20000))
        End Using
    End Sub

    <Fact>
    Public Sub LnkShellExOpensTheFolderOfTheLinksTargetAndIgnoresUrlsAndMissingFiles()
        File.Delete(ExplorerLog)
        RunLnkShellEx(MakeLink(Path.Combine(Root, "Shell.lnk=txt")))
        Assert.Equal({Targets}, LogLines(ExplorerLog, 1))
        ' The path comes in quotes, as the registered command's "%1" passes it.
        RunLnkShellEx("""" & MakeLink(Path.Combine(Root, "My Shell.lnk=txt")) & """")
        Assert.Equal({Targets}, LogLines(ExplorerLog, 1))
        RunLnkShellEx(MakeLink(Path.Combine(Root, "Shell.url=http://www.example.com/")))
        RunLnkShellEx(Path.Combine(Root, "Missing.lnk"))
        Threading.Thread.Sleep(1000)
        Assert.Empty(LogLines(ExplorerLog, 0))
    End Sub

    <Fact>
    Public Sub ShowLinkTargetsOpensAFolderItselfAFilesFolderOrAnInstallersLocation()
        File.Delete(ExplorerLog)
        Dim Folder As String = Path.Combine(Root, "Folder")
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "app.exe"), "x")
        QuickFind_DLL.modMain.ShowLinkTargets(Folder)
        QuickFind_DLL.modMain.ShowLinkTargets(Path.Combine(Folder, "app.exe"))
        QuickFind_DLL.modMain.ShowLinkTargets("/")
        QuickFind_DLL.modMain.ShowLinkTargets(Path.Combine(Folder, "gone.exe"))
        ' Each Explorer runs on its own, so their lines come in any order.
        Assert.Equal(String.Join("|", {"", "/", Folder, Folder}), String.Join("|", LogLines(ExplorerLog, 4).OrderBy(Function(L) L, StringComparer.Ordinal)))

        ' An installer folder "X:\...\{GUID}" (here below a folder named "C:"), or a file in it, opens
        ' the InstallLocation of its uninstall entry, or the folder itself without one.
        Dim Guid As String = "{" & System.Guid.NewGuid().ToString().ToUpper() & "}"
        Dim Installer As String = Root & "/C:\Setup\" & Guid
        Directory.CreateDirectory(Installer)
        File.WriteAllText(Installer & "\setup.exe", "x")
        Dim Uninstall As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & Guid
        QuickFind_DLL.modMain.ShowLinkTargets(Installer)
        Registry.LocalMachine.CreateSubKey(Uninstall).SetValue("InstallLocation", "C:\Programs\App")
        QuickFind_DLL.modMain.ShowLinkTargets(Installer)
        QuickFind_DLL.modMain.ShowLinkTargets(Installer & "\setup.exe")
        Registry.LocalMachine.DeleteSubKeyTree(Uninstall)
        Assert.Equal(String.Join("|", {Installer, "C:\Programs\App", "C:\Programs\App"}), String.Join("|", LogLines(ExplorerLog, 3).OrderBy(Function(L) L, StringComparer.Ordinal)))
    End Sub

End Class
