''' <summary>The example host: install on an empty database, page rendering and action links.</summary>
Public Class HostTests
    <Fact>
    Public Sub PageShowsEachModuleAndAdministratorSeesControlPanelLink()
        Site.ResetModule(1) : Site.ResetModule(2)
        Dim anonymous As String = New Site().Get("Default.aspx?tabid=1")
        ' Each container's id is ctr plus the module id, so these two ids show both modules were
        ' rendered in containers.
        Assert.Contains("id=""ctr1""", anonymous)
        Assert.Contains("id=""ctr2""", anonymous)
        Assert.DoesNotContain("ctl=ControlPanel", anonymous)
        Dim admin As String = New Site("admin").Get("Default.aspx?tabid=1")
        ' Only the administrator gets a ControlPanel link per module, its ampersand HTML-encoded.
        Assert.Contains("ctl=ControlPanel&amp;mid=1", admin)
        Assert.Contains("ctl=ControlPanel&amp;mid=2", admin)
        Assert.Contains("DreamSlider 01.00.00 installed", IO.File.ReadAllText(IO.Path.Combine(Site.MapPath, "App_Data", "Install.log")))
    End Sub
End Class
