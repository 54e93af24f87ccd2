' Stand-in for System.Threading.Mutex, compiled into QuickFind.exe, where it takes the place of the
' framework's type: Mono keeps a named mutex inside one process, so a second QuickFind would not
' see the first. A named mutex here is a file in the temp folder holding its owner's process id; an
' unnamed one is a Monitor lock, which like a mutex belongs to the thread that took it and may be
' taken again by that thread.
Namespace Global.System.Threading

    Public NotInheritable Class Mutex

        Private ReadOnly LockFile As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' createdNew is False while a running process holds the name.
        ''' </summary>
        Public Sub New(ByVal initiallyOwned As Boolean, ByVal name As String, ByRef createdNew As Boolean)
            LockFile = IO.Path.Combine(IO.Path.GetTempPath(), name & ".pid")
            createdNew = Not (IO.File.Exists(LockFile) AndAlso IsRunning(IO.File.ReadAllText(LockFile)))
            If createdNew AndAlso initiallyOwned Then IO.File.WriteAllText(LockFile, CStr(Process.GetCurrentProcess().Id))
        End Sub

        Private Shared Function IsRunning(ByVal Id As String) As Boolean
            Try
                Return Not Process.GetProcessById(CInt(Id)).HasExited
            Catch
                Return False
            End Try
        End Function

        Public Function WaitOne() As Boolean
            Monitor.Enter(Me)
            Return True
        End Function

        Public Sub ReleaseMutex()
            If LockFile Is Nothing Then Monitor.Exit(Me) Else IO.File.Delete(LockFile)
        End Sub

    End Class

End Namespace
