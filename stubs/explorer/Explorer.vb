' Stand-in for Windows Explorer. QuickFind starts it as
'   explorer.exe /e,"<folder>"   and   explorer.exe <folder>, /e
' It shows nothing: it prints the folder it was asked to show and appends it as one line to the
' log file named by the environment variable EXPLORER_LOG (default: explorer.log in the temp folder).
Imports System.IO

Module Explorer

    Function Main(ByVal args As String()) As Integer
        Dim Folder As String = String.Join(" ", args)
        If Folder.StartsWith("/e,") Then Folder = Folder.Substring(3)
        If Folder.EndsWith(", /e") Then Folder = Folder.Substring(0, Folder.Length - 4)
        Folder = Folder.Trim(""""c)
        Dim Log As String = Environment.GetEnvironmentVariable("EXPLORER_LOG")
        If String.IsNullOrEmpty(Log) Then Log = Path.Combine(Path.GetTempPath(), "explorer.log")
        Console.WriteLine("explorer: " & Folder)
        ' Several Explorers may log at once: a lock file that only one can create keeps each line whole.
        Dim Lock As FileStream = Nothing
        Do While Lock Is Nothing
            Try
                Lock = New FileStream(Log & ".lock", FileMode.CreateNew)
            Catch ex As IOException
                Threading.Thread.Sleep(10)
            End Try
        Loop
        File.AppendAllText(Log, Folder & vbLf)
        Lock.Close()
        File.Delete(Log & ".lock")
        Return 0
    End Function

End Module
