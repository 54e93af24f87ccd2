Imports System.Runtime.InteropServices

''' <summary>
''' Windows shell calls: the properties sheet of a file and the icon Windows shows for a file.
''' </summary>
Public Class clsAPI

    ''' <summary>
    ''' The value is the icon's width and height in pixels.
    ''' </summary>
    Public Enum IconSize
        Small = 16
    End Enum

    Private Const SHOP_FILEPATH As Integer = 2

    <DllImport("shell32", CharSet:=CharSet.Unicode)>
    Private Shared Function SHObjectProperties(ByVal hwnd As IntPtr, ByVal shopObjectType As Integer, ByVal pszObjectName As String, ByVal pszPropertyPage As String) As Boolean
    End Function

    ''' <summary>
    ''' Opens the shell's properties sheet of the file or folder at Path.
    ''' </summary>
    Public Shared Sub ShowFileProperties(ByVal hwnd As IntPtr, ByVal Path As String)
        SHObjectProperties(hwnd, SHOP_FILEPATH, Path, Nothing)
    End Sub

    Public Shared Function GetDefaultIcon(ByVal Path As String, ByVal Size As IconSize) As Icon
        Return Icon.FromHandle(New Bitmap(Icon.ExtractAssociatedIcon(Path).ToBitmap(), Size, Size).GetHicon())
    End Function

End Class
