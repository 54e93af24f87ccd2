Public Class SmokeTests
    <Fact>
    Public Sub Resources()
        Harness.Init()
        Assert.Equal("Search term:", QuickFind.GetLngStringByName("String_SearchWord"))
        Dim f = QuickFind.frmMain.DefInstance
        f.Show()
        f.t.Join()
        Application.DoEvents()
        Assert.Equal(0, f.LV.Items.Count)
    End Sub
End Class
