' Stand-in for Form.WindowState in QuickFind's main window, compiled into QuickFind.exe: Mono asks X
' for the state of a hidden (unmapped) window and answers Normal, where Windows keeps the state the
' window had, such as Minimized after it went to the tray. While the window is hidden, this answers
' the state it had last.
Partial Public Class frmMain

    Private LastWindowState As FormWindowState

    Public Shadows Property WindowState As FormWindowState
        Get
            If Visible Then LastWindowState = MyBase.WindowState
            Return LastWindowState
        End Get
        Set(ByVal Value As FormWindowState)
            LastWindowState = Value
            MyBase.WindowState = Value
        End Set
    End Property

End Class
