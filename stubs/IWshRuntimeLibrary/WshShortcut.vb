' Stand-in for the Windows Script Host shell link object (COM IWshRuntimeLibrary.IWshShortcut /
' WshShortcut). It reads and writes .lnk files in the Shell Link binary format: the header, the link
' info with the local target path, and the description string.
Imports System.IO
Imports System.Text

Public Interface IWshShortcut
    Property TargetPath As String
    Property Description As String
    Sub Save()
End Interface

Public Class WshShortcut
    Implements IWshShortcut

    Private Const HasLinkTargetIDList As Integer = &H1
    Private Const HasLinkInfo As Integer = &H2
    Private Const HasName As Integer = &H4
    Private Const IsUnicode As Integer = &H80
    Private Const VolumeIDAndLocalBasePath As Integer = &H1
    Private Shared ReadOnly LinkCLSID As New Guid("00021401-0000-0000-C000-000000000046")

    Private ReadOnly FullName As String

    Public Property TargetPath As String = "" Implements IWshShortcut.TargetPath
    Public Property Description As String = "" Implements IWshShortcut.Description

    Friend Sub New(ByVal PathLink As String)
        FullName = PathLink
        If File.Exists(PathLink) Then Read(File.ReadAllBytes(PathLink))
    End Sub

    Private Sub Read(ByVal Data As Byte())
        Dim Flags As Integer = BitConverter.ToInt32(Data, &H14)
        Dim Pos As Integer = &H4C
        If (Flags And HasLinkTargetIDList) <> 0 Then Pos += 2 + BitConverter.ToUInt16(Data, Pos)
        If (Flags And HasLinkInfo) <> 0 Then
            ' LinkInfo offsets count from its start; a header of 0x24 bytes or more also holds the
            ' offsets of the Unicode copies of the local base path and the common path suffix.
            If (BitConverter.ToInt32(Data, Pos + 8) And VolumeIDAndLocalBasePath) <> 0 Then
                If BitConverter.ToInt32(Data, Pos + 4) >= &H24 Then
                    TargetPath = ReadString(Data, Pos + BitConverter.ToInt32(Data, Pos + &H1C), Encoding.Unicode) & _
                        ReadString(Data, Pos + BitConverter.ToInt32(Data, Pos + &H20), Encoding.Unicode)
                Else
                    TargetPath = ReadString(Data, Pos + BitConverter.ToInt32(Data, Pos + &H10), Encoding.Default) & _
                        ReadString(Data, Pos + BitConverter.ToInt32(Data, Pos + &H18), Encoding.Default)
                End If
            End If
            Pos += BitConverter.ToInt32(Data, Pos)
        End If
        If (Flags And HasName) <> 0 Then
            Dim Count As Integer = BitConverter.ToUInt16(Data, Pos)
            If (Flags And IsUnicode) <> 0 Then
                Description = Encoding.Unicode.GetString(Data, Pos + 2, Count * 2)
            Else
                Description = Encoding.Default.GetString(Data, Pos + 2, Count)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads a zero-terminated string; a Unicode one ends at a zero character, not a zero byte.
    ''' </summary>
    Private Shared Function ReadString(ByVal Data As Byte(), ByVal Start As Integer, ByVal Enc As Encoding) As String
        Dim Size As Integer = If(Enc Is Encoding.Unicode, 2, 1)
        Dim Ende As Integer = Start
        Do While Ende + Size <= Data.Length AndAlso (Data(Ende) <> 0 OrElse (Size = 2 AndAlso Data(Ende + 1) <> 0))
            Ende += Size
        Loop
        Return Enc.GetString(Data, Start, Ende - Start)
    End Function

    ''' <summary>
    ''' Writes the link anew: header, link info for a fixed local volume with the target as local
    ''' base path (ANSI and Unicode), the description when there is one, and the terminal block.
    ''' </summary>
    Public Sub Save() Implements IWshShortcut.Save
        Dim Base As Byte() = Encoding.Default.GetBytes(TargetPath & vbNullChar)
        Dim BaseW As Byte() = Encoding.Unicode.GetBytes(TargetPath & vbNullChar)
        Dim Flags As Integer = HasLinkInfo Or IsUnicode Or If(Description <> "", HasName, 0)
        Using Out As New BinaryWriter(File.Create(FullName))
            Out.Write(&H4C)
            Out.Write(LinkCLSID.ToByteArray())
            Out.Write(Flags)
            Out.Write(0)                ' file attributes
            Out.Write(New Byte(23) {})  ' creation, access and write times
            Out.Write(0)                ' file size
            Out.Write(0)                ' icon index
            Out.Write(1)                ' show command: normal window
            Out.Write(New Byte(11) {})  ' hot key and reserved fields

            ' LinkInfo: header of 0x24 bytes, VolumeID of 17 bytes, then the paths.
            Dim BaseOffset As Integer = &H24 + 17
            Dim SuffixOffset As Integer = BaseOffset + Base.Length
            Dim BaseWOffset As Integer = SuffixOffset + 1
            Dim SuffixWOffset As Integer = BaseWOffset + BaseW.Length
            Out.Write(SuffixWOffset + 2)
            Out.Write(&H24)
            Out.Write(VolumeIDAndLocalBasePath)
            Out.Write(&H24)             ' VolumeID offset
            Out.Write(BaseOffset)
            Out.Write(0)                ' no network link
            Out.Write(SuffixOffset)
            Out.Write(BaseWOffset)
            Out.Write(SuffixWOffset)
            Out.Write(17)               ' VolumeID: size, fixed drive, serial, label offset, empty label
            Out.Write(3)
            Out.Write(0)
            Out.Write(&H10)
            Out.Write(CByte(0))
            Out.Write(Base)
            Out.Write(CByte(0))
            Out.Write(BaseW)
            Out.Write(CShort(0))

            If Description <> "" Then
                Out.Write(CShort(Description.Length))
                Out.Write(Encoding.Unicode.GetBytes(Description))
            End If
            Out.Write(0)                ' terminal block
        End Using
    End Sub

End Class
