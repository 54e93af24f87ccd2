' Keeps the program's settings in Settings.xml, under the root element QuickFind_Settings, in the
' per-user roaming folder named after the product. Each read or write loads a fresh XmlDocument
' through LoadSettingsXML, which first creates the file when it is absent, and saves the document
' again at once, so no document is held between calls. Single values are Element nodes with Name
' and Value attributes inside a group element named by Key. Recent links are File nodes under
' Recently_Opened_Links, which XML_LoadRecentFiles lists in CM1.
Option Explicit On

Imports IWshRuntimeLibrary
Imports Microsoft.Win32
Imports System.Resources
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml

Module XML
    Public XMLPath As String = GetPath(Environment.SpecialFolder.ApplicationData) & "\" & Application.ProductName
    Public XML_File As String = XMLPath & "\Settings.xml"

    ''' <summary>
    ''' False tells the caller to give up: GetXMLVal then returns its default and SaveXMLVal drops
    ''' the write.
    ''' </summary>
    Public Function LoadSettingsXML(ByVal XMLDoc As XmlDocument) As Boolean
        CreateNewXMLIfEmpty()
        Try
            XMLDoc.Load(XML_File)
            Return True
        Catch ex As Exception
            Select Case Err.Number
                Case 57 'file is already opened from this program instance
                ' Any other load error deletes and rebuilds the file with default views, losing
                ' stored settings; this call still returns False.
                Case Else : CreateNewXMLIfEmpty(True)
            End Select
            Return False
        End Try
    End Function

    Public Sub CreateNewXMLIfEmpty(Optional ByVal DeleteSettingsXML As Boolean = False)
        If DeleteSettingsXML = True Then File.Delete(XML_File)
        If FileExists(XML_File) = False Then
            Directory.CreateDirectory(Path.GetDirectoryName(XML_File))
            With New XmlTextWriter(XML_File, System.Text.Encoding.UTF8)
                .WriteStartDocument(True)
                .WriteComment("QuickFind configuration file: Do NOT modify!")
                .WriteStartElement("QuickFind_Settings")
                .WriteEndElement()
                .WriteEndDocument()
                .Close()
            End With
            ' The file is closed by now, which SetDefaultViews needs. Its SaveXMLVal calls reload
            ' the file through LoadSettingsXML, and because the file now exists, the nested
            ' CreateNewXMLIfEmpty does nothing.
            SetDefaultViews()
        End If
    End Sub

    ''' <summary>
    ''' Entries are matched by file name without folder or extension, so "C:\A\Notepad.lnk" replaces
    ''' an earlier "D:\B\Notepad.lnk". The match is removed and the new entry appended, which moves
    ''' it to the end as the newest.
    ''' </summary>
    Public Sub XML_SaveRecentFile(ByVal NewLink As String)
        Dim xmlDoc As New XmlDocument
        Dim xElemNode As XmlElement = xmlDoc.CreateElement("File")
        Dim Key As String = "Recently_Opened_Links"
        If LoadSettingsXML(xmlDoc) = False Then Exit Sub

        Dim nodRecentLinks As XmlNode = xmlDoc.DocumentElement.Item(Key)
        If nodRecentLinks Is Nothing Then
            nodRecentLinks = xmlDoc.DocumentElement.AppendChild(xmlDoc.CreateElement(Key))
        End If

        Dim iLastItemNumber As Integer = nodRecentLinks.ChildNodes.Count
        If iLastItemNumber > 0 Then
            For Each nodEntry As XmlNode In nodRecentLinks.ChildNodes
                Dim CurrentRecentEntry As String = nodEntry.Attributes("Name").Value
                If CurrentRecentEntry = Path.GetFileNameWithoutExtension(NewLink) Then
                    nodRecentLinks.RemoveChild(nodEntry)
                    iLastItemNumber -= 1
                    Exit For
                End If
            Next
        End If

        ' With 14 entries and no match, the first and oldest one is dropped before appending, so
        ' the list stays at 14 at most. Only one entry is dropped per call.
        If iLastItemNumber > 13 Then nodRecentLinks.RemoveChild(nodRecentLinks.FirstChild)
        xElemNode.SetAttribute("Name", Path.GetFileNameWithoutExtension(NewLink))
        xElemNode.SetAttribute("Value", NewLink)
        nodRecentLinks.AppendChild(xElemNode)
        xmlDoc.Save(XML_File)
    End Sub

    ''' <summary>
    ''' Lists the links that XML_SaveRecentFile keeps in the tray menu CM1, before its last entry
    ''' (Exit). Separator 4 shows only when there is a recent link.
    ''' </summary>
    Public Sub XML_LoadRecentFiles()
        Dim xmlDoc As New XmlDocument
        If LoadSettingsXML(xmlDoc) = False Then Exit Sub
        Dim nodRecentLinks As XmlNode = xmlDoc.DocumentElement.Item("Recently_Opened_Links")
        CM1.MenuItems(4).Visible = nodRecentLinks IsNot Nothing AndAlso nodRecentLinks.HasChildNodes
        If nodRecentLinks Is Nothing Then Exit Sub
        For Each nodEntry As XmlNode In nodRecentLinks.ChildNodes
            ' Inserting each entry at Count - 1 keeps the last item (Exit) at the bottom. Entries
            ' are listed in file order, oldest at the top and newest just above Exit.
            CM1.MenuItems.Add(CM1.MenuItems.Count - 1, New MenuItemEx(nodEntry.Attributes("Name").Value, AddressOf frmMain.DefInstance.RecentMenuEvents, Nothing, nodEntry.Attributes("Value").Value))
        Next
    End Sub

    ''' <summary>
    ''' Removes the whole Key element and returns it detached. Returns
    ''' Nothing when the file or the element is missing.
    ''' </summary>
    Public Function RemoveXML_Element(ByVal Key As String) As XmlNode
        Dim xmlDoc As New XmlDocument
        If FileExists(XML_File) Then
            If LoadSettingsXML(xmlDoc) = True Then
                Dim nodKey As XmlNode = xmlDoc.DocumentElement.Item(Key)
                RemoveXML_Element = nodKey
                If Not nodKey Is Nothing Then
                    xmlDoc.DocumentElement.RemoveChild(nodKey)
                    xmlDoc.Save(XML_File)
                End If
            End If
        End If
    End Function

    Public Function GetXMLVal(ByVal Key As String, ByVal Name As String, ByVal DefaultValue As String) As String
        Dim xmlDoc As New XmlDocument
        Dim nodReadKey As XmlNode
        If LoadSettingsXML(xmlDoc) = False Then Return DefaultValue
        nodReadKey = xmlDoc.SelectSingleNode("QuickFind_Settings/" & Key & "/Element[@Name='" & Name & "']")
        If nodReadKey Is Nothing Then Return DefaultValue
        Return nodReadKey.Attributes("Value").Value
    End Function

    Public Sub SaveXMLVal(ByVal Key As String, ByVal Name As String, ByVal Value As String)
        Dim xmlDoc As New XmlDocument
        Dim nodReadKey As XmlNode
        Dim nodMatchKey As XmlNode
        Dim xElemNode As XmlElement
        If LoadSettingsXML(xmlDoc) = False Then Exit Sub
        nodMatchKey = xmlDoc.SelectSingleNode("QuickFind_Settings/" & Key)
        ' The group element is created on first use so the entry below can be added to it.
        If nodMatchKey Is Nothing Then xmlDoc.DocumentElement.AppendChild(xmlDoc.CreateElement(Key))

        nodReadKey = xmlDoc.SelectSingleNode("QuickFind_Settings/" & Key & "/Element[@Name='" & Name & "']")
        If nodReadKey Is Nothing Then
            xElemNode = xmlDoc.CreateElement("Element")
            xElemNode.SetAttribute("Name", Name)
            xElemNode.SetAttribute("Value", Value)
            ' Item(Key) fetches the group found or just created above.
            nodReadKey = xmlDoc.DocumentElement.Item(Key)
            nodReadKey.AppendChild(xElemNode)
        Else
            nodReadKey.Attributes("Name").Value = Name
            nodReadKey.Attributes("Value").Value = Value
        End If
        xmlDoc.Save(XML_File)
    End Sub

End Module
