Imports System.IO
Imports System.Xml
Imports QuickFind

''' <summary>
''' Launching links, and the recent list every launch goes into.
''' </summary>
Public Class LaunchTests
    Inherits ProgramTest

    ''' <summary>
    ''' Reads the settings file from disk on each call and joins the Name attribute of every File
    ''' element under Recently_Opened_Links in document order, so tests see the stored order; with
    ''' no such elements the result is "".
    ''' </summary>
    Private Function Recent() As String
        Dim Doc As New XmlDocument
        Doc.Load(XML.XML_File)
        Return String.Join(", ", Doc.SelectNodes("//Recently_Opened_Links/File").Cast(Of XmlElement).Select(Function(E) E.GetAttribute("Name")))
    End Function

    <Fact>
    Public Sub EnterLaunchesTheSelectedLinkRemembersItAndMinimises()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Tool.lnk=exe")
        WithWindowManager(Sub()
                              ShowNormal(F)
                              ' Mono's shell cannot open documents, so ExecuteLink reports that, and the launch is still kept.
                              Dim Shown As List(Of String) = Dialogs(Sub()
                                                                         SelectItems(F, "Notes")
                                                                         Press(F, Keys.Enter)
                                                                     End Sub, "OK")
                              ' Exactly one dialog appears, the shell's failure message, yet the
                              ' next line shows the launch was still recorded.
                              Assert.Equal(1, Shown.Count)
                              Assert.Equal("Notes", Recent())
                              ' Minimising may lag behind the launch, so the state is polled
                              ' rather than read once.
                              Assert.True(Eventually(Function() F.WindowState = FormWindowState.Minimized))
                          End Sub)
    End Sub

    <Fact>
    Public Sub RecentListMovesARepeatedNameToTheEndAndKeepsFourteen()
        Fresh()
        XML_SaveRecentFile("/a/One.lnk")
        XML_SaveRecentFile("/a/Two.lnk")
        XML_SaveRecentFile("/b/One.lnk")
        ' After One, Two and /b/One, the list is "Two, One": a name seen again from another folder
        ' moves the existing entry to the end instead of adding a second "One".
        Assert.Equal("Two, One", Recent())
        For i As Integer = 1 To 14
            XML_SaveRecentFile("/a/L" & i & ".lnk")
        Next
        ' Fourteen more names push out Two and One from the front, leaving exactly L1 to L14: the
        ' oldest entries go first once the cap of fourteen is reached.
        Assert.Equal(String.Join(", ", Enumerable.Range(1, 14).Select(Function(i) "L" & i)), Recent())
    End Sub

    <Fact>
    Public Sub ALinkWhoseFileIsGoneIsOfferedForRemoval()
        Dim F As frmMain = Fresh("Notes.lnk=txt", "Tool.lnk=exe")
        ' Watchers are stopped so the live update does not drop the deleted link first; the stale
        ' item must still be in the list to be launched.
        StopWatchers(F)
        File.Delete(Path.Combine(Desktop, "Notes.lnk"))
        Dim Shown As List(Of String) = Dialogs(Sub()
                                                   SelectItems(F, "Notes")
                                                   F.LV.Focus()
                                                   Raise(F.LV, "OnDoubleClick", EventArgs.Empty)
                                                   ' Clearing the search rebuilds the visible list, and
                                                   ' the check below shows Notes stays removed after
                                                   ' the Yes answer.
                                                   F.Tb1.Text = ""
                                               End Sub, "Yes")
        Assert.Equal({"The shortcut file does not exist." & vbNewLine & "Remove it from the list?"}, Shown)
        OnUI(Sub() Assert.Equal("Tool", ItemNames(F)))
    End Sub

    <Fact>
    Public Sub ALinkWhoseTargetIsGoneOffersANewTarget()
        Dim F As frmMain = Fresh("Gone.lnk=gone")
        Dim Shown As List(Of String) = Dialogs(Sub()
                                                   SelectItems(F, "Gone")
                                                   Press(F, Keys.Enter)
                                               End Sub, "No")
        Assert.Equal({"The target of the shortcut does not exist." & vbNewLine & "Choose a new target?"}, Shown)
        ' Declining a new target leaves the recent list empty, unlike the shell failure above,
        ' which is still recorded.
        Assert.Equal("", Recent())
    End Sub

End Class
