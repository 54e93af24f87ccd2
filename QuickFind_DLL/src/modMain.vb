' Opens Explorer on the folder that a link target points to. ShowLinkTargets picks a folder from
' the target: the folder itself, a file's parent, or a drive root. If the last part of that folder
' is a braced name, it uses that name as a key under the machine's Uninstall registry entries to
' find the program's folder. It first tries InstallLocation, then matches DisplayName, then
' Publisher, against the top-level Program Files folders. Any registry failure falls back to the
' first folder found, and the outer Catch ignores all other errors.
Imports System.IO
Imports Microsoft.Win32

Public Module modMain

    Public Sub ShowLinkTargets(ByVal LinkTarget As String)
        Dim zFolder As String = ""
        Try
            If DirectoryExists(LinkTarget) = True Then
                zFolder = LinkTarget
            End If
            If FileExists(LinkTarget) = True Then
                zFolder = Directory.GetParent(LinkTarget).FullName
            End If
            ' Matches only exact drive roots as GetLogicalDrives lists them, such as "C:\".
            Dim Result As Integer = Array.IndexOf(Directory.GetLogicalDrives, LinkTarget)
            If Result <> -1 Then
                zFolder = LinkTarget
            End If

            'Programm Path Suche über Registry
            ' Compared with "\" separators, as the pattern has them, whichever the system uses.
            If zFolder.Replace(Path.DirectorySeparatorChar, "\"c) Like "*:\*\{*}" Then
                Dim DisplayName As String
                Dim ProgrammFolders() As String
                Dim FolderName As String = System.IO.Path.GetFileNameWithoutExtension(zFolder)
                Dim ProgrammFolder, Publisher As String
                Dim keyPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & FolderName
                Dim LinkTargetAlt As String = zFolder
                ' Cleared so that a folder found through the registry replaces the original one.
                ' If the lookup throws, the Catch restores the original.
                zFolder = ""
                Try
                    ' OpenSubKey returns Nothing for a missing key, so the GetValue call below
                    ' throws, and the Catch falls back to LinkTargetAlt.
                    Using UninstallKey As RegistryKey = Registry.LocalMachine.OpenSubKey(keyPath)
                        ProgrammFolder = CType(UninstallKey.GetValue("InstallLocation"), String)
                        ' VB string equality treats Nothing as "", so a missing value also starts
                        ' the name search.
                        If ProgrammFolder = "" Then
                            DisplayName = CType(UninstallKey.GetValue("DisplayName"), String)
                            ProgrammFolders = System.IO.Directory.GetDirectories(GetPath(Environment.SpecialFolder.ProgramFiles))
                            zFolder = FindProgrammNameFolderPath(DisplayName, ProgrammFolders)
                            If zFolder = "" Then
                                Publisher = CType(UninstallKey.GetValue("Publisher"), String)
                                zFolder = FindProgrammNameFolderPath(Publisher, ProgrammFolders)
                            End If
                        End If
                    End Using

                    ' A dot after a backslash, in a path that is no existing folder, is taken as a
                    ' file path and cut to its folder, e.g. "C:\App\app.exe" becomes "C:\App".
                    If ProgrammFolder Like "*\*.*" AndAlso Not DirectoryExists(ProgrammFolder) Then
                        ProgrammFolder = System.IO.Path.GetDirectoryName(ProgrammFolder)
                    End If

                    If ProgrammFolder <> "" Then
                        zFolder = ProgrammFolder
                    End If
                Catch ex As System.Exception
                    zFolder = LinkTargetAlt
                End Try
            End If

        Catch ex As Exception

        End Try
        ' The outer Catch swallows errors, so Explorer is still started with whatever zFolder
        ' holds, even an empty string.
        Shell("explorer.exe " & zFolder & ", /e", AppWinStyle.NormalFocus, False, -1)
    End Sub

    ''' <summary>
    ''' Returns the first folder whose name, minus any extension, occurs in SearchName. For example,
    ''' "Editor Suite 2" matches "C:\Program Files\Editor". If none matches it returns Nothing.
    ''' Folder names containing Like pattern characters such as "[" or "#" act as patterns.
    ''' </summary>
    Private Function FindProgrammNameFolderPath(ByVal SearchName As String, ByVal ProgrammFolders() As String) As String

        For Each ProgrammFolder As String In ProgrammFolders

            Dim FolderName As String = System.IO.Path.GetFileNameWithoutExtension(ProgrammFolder)

            If SearchName Like "*" & FolderName & "*" Then
                FindProgrammNameFolderPath = ProgrammFolder
                Exit For
            End If

        Next

    End Function

    Private Function GetFileExt(ByVal File As String) As String
        Return System.IO.Path.GetExtension(File).ToLower
    End Function
    Private Function DirectoryExists(ByVal Path As String) As Boolean
        Return Directory.Exists(Path)
    End Function
    Private Function FileExists(ByVal Path As String) As Boolean
        Return System.IO.File.Exists(Path)
    End Function

    Private Function GetPath(ByVal SpecialFolder As Environment.SpecialFolder) As String

        GetPath = System.Environment.GetFolderPath(SpecialFolder)

    End Function

End Module
