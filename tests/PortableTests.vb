Imports DotNetNuke.Entities.Modules

''' <summary>Export/import, search and upgrade: SlideController and the host's Export.aspx, Search.aspx and install step.</summary>
Public Class PortableTests
    Private ReadOnly c As New SlideController

    ''' <summary>
    ''' SortOrder is fixed at 1 and IsEnabled left at its default; the result is the new slide's id.
    ''' </summary>
    Private Function Add(ByVal m As Integer, ByVal title As String, Optional ByVal locale As String = "all", Optional ByVal searchable As Boolean = True, Optional ByVal content As String = "") As Integer
        Return c.AddSlide(New SlideInfo With {.ModuleId = m, .Title = title, .Locale = locale, .IsSearchable = searchable, .SortOrder = 1, .Content = content, .Permissions = "", .Modules = "", .MediaPlayer = ""})
    End Function

    ''' <summary>
    ''' Joins the settings and the carried fields of every slide, including how many iModules the
    ''' Modules XML yields, so equal dumps of two modules mean nothing was lost; ids are not part of
    ''' it.
    ''' </summary>
    Private Function Dump(ByVal m As Integer) As String
        Dim s As SliderSettingsInfo = c.GetSettings(m)
        Return s.Template & s.Settings & String.Join("|", c.ListSlides(m, "", 0, 100, False, True).Cast(Of SlideInfo).Select(Function(x) String.Join(",", x.Title, x.Locale, x.IsEnabled, x.Content, x.BreakLine, x.Modules, x.iModules.Count, x.StartDate, x.EndDate, x.SortOrder, x.IsSearchable, x.SearchSummary)))
    End Function

    <Fact>
    Public Sub AdministratorExportsModuleOneAndImportsItIntoEmptyModuleThree()
        Site.ResetModule(1) : Site.ResetModule(3)
        ' Markup, an entity, a disabled slide, both dates, a de-DE locale and one iModule must all
        ' survive the export XML.
        c.AddSlide(New SlideInfo With {.ModuleId = 1, .Title = "Dated", .Locale = "de-DE", .IsEnabled = False, .SortOrder = 2, .StartDate = New Date(2020, 1, 2, 3, 4, 0), .EndDate = New Date(2031, 5, 6, 7, 8, 0), .BreakLine = "<br class=""x"" />", .Content = "<p>A &amp; <b>B</b></p>", .Permissions = "", .MediaPlayer = "", .SearchSummary = "sum", .Modules = "<iModules><iModule><TagName>t</TagName><ModuleTitle>M</ModuleTitle><ModuleId>2</ModuleId><TabId>1</TabId></iModule></iModules>"})
        Add(1, "Plain")
        c.AddSettings(1, "<Settings><Template>CS-Borna</Template><Width>640</Width></Settings>")
        Dim user As New Site("user")
        ' A plain user sees no Export link, and asking for the page directly lands on Login.aspx.
        Assert.DoesNotContain("Export.aspx", user.Get("Default.aspx?tabid=1"))
        user.Get("Export.aspx?mid=1")
        Assert.Contains("Login.aspx", user.LastUrl)
        Dim admin As New Site("admin")
        Assert.Contains("Export.aspx?mid=1", admin.Get("Default.aspx?tabid=1"))
        Dim page As String = admin.Get("Export.aspx?mid=1")
        ' The export is shown HTML-encoded, opening with a content element that names the module
        ' and its version.
        Assert.Contains("&lt;content type=&quot;DreamSlider&quot; version=&quot;01.00.00&quot;&gt;&lt;Content&gt;", page)
        ' Posting the page back with module 3 chosen and the Import button must confirm the import
        ' into Slideshow on Page Two.
        Assert.Contains("Imported into Slideshow on Page Two", admin.Post(page, New Dictionary(Of String, String) From {{"ddlModule", "3"}, {"cmdImport", "Import"}}))
        Assert.Equal(Dump(1), Dump(3))
    End Sub

    <Fact>
    Public Sub ImportIntoModuleWithSettingsUpdatesThem()
        Site.ResetModule(9100) : Site.ResetModule(9101)
        c.AddSettings(9100, "<Settings><Template>New</Template></Settings>")
        c.AddSettings(9101, "<Settings><Template>Old</Template></Settings>")
        c.AddSlide(New SlideInfo With {.ModuleId = 9100, .Title = "D", .Locale = "all", .StartDate = New Date(2020, 1, 2, 3, 4, 0), .Content = "", .Permissions = "", .Modules = "", .MediaPlayer = ""})
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture, exported As String
        ' Under th-TH the default calendar is the Thai Buddhist one, so 2020 prints as year 2563;
        ' the import must still read back 2 January 2020 03:04 whatever culture wrote the export.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("th-TH")
        Try
            exported = c.ExportModule(9100)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        c.ImportModule(9101, exported, "01.00.00", 1)
        Assert.Equal(New Date(2020, 1, 2, 3, 4, 0), c.ListSlides(9101, "", 0, 10, False, True).Cast(Of SlideInfo).Single().StartDate)
        Assert.Equal("New", c.GetSettings(9101).Template)
        ' Module 9101 already had settings, so the import must replace them with the source's
        ' exact XML text, not only its Template.
        Assert.Equal("<Settings><Template>New</Template></Settings>", c.GetSettings(9101).Settings)
    End Sub

    <Fact>
    Public Sub SearchItemsAreSearchableSlidesWithLanguageOnlyForSlidesTiedToOne()
        Site.ResetModule(9100)
        Dim all As Integer = Add(9100, "All"), german As Integer = Add(9100, "German", "de-DE")
        Add(9100, "Hidden", searchable:=False)
        ' The all-locale slide's GUID is just SlideID and its id, the de-DE slide's puts
        ' language=de-DE first, and the unsearchable Hidden slide yields no item.
        Assert.Equal({"SlideID=" & all, "language=de-DE&SlideID=" & german}, c.GetSearchItems(New ModuleInfo With {.ModuleID = 9100}).Select(Function(i) i.GUID))
    End Sub

    <Fact>
    Public Sub UpgradeReturnsEmptyForVersionAndMessageForMalformedOneAndInstallLogsIt()
        ' A valid version gives an empty string, while a malformed one gives a message containing
        ' its bad part.
        Assert.Equal("", c.UpgradeModule("01.00.00"))
        Assert.Contains("abc", c.UpgradeModule("01.abc"))
        ' The log must hold the upgrade line with nothing after the colon before the line break,
        ' whether CRLF or LF.
        Assert.Matches("DreamSlider UpgradeModule\(01\.00\.00\): \r?\n", IO.File.ReadAllText(IO.Path.Combine(Site.MapPath, "App_Data", "Install.log")))
    End Sub

    <Fact>
    Public Sub SearchResultForSlideOpensSlideshowAtIt()
        Site.ResetModule(3)
        c.AddSettings(3, "<Settings><Template>CS-Borna</Template></Settings>")
        Add(3, "First", content:="nothing")
        ' Only this slide's content holds both words; the query differs in case and the words sit
        ' in separate HTML elements.
        Dim id As Integer = Add(3, "Second", "de-DE", content:="<p>a zebra<b>crossing</b></p>")
        Dim visitor As New Site()
        Assert.Contains("href=""Search.aspx""", visitor.Get("Default.aspx?tabid=1"))
        Dim results As String = visitor.Post(visitor.Get("Search.aspx"), New Dictionary(Of String, String) From {{"txtSearch", "ZEBRA crossing"}, {"cmdSearch", "Search"}})
        Dim links = Regex.Matches(results, "<a href=""([^""]*SlideID[^""]*)""")
        Assert.Equal(1, links.Count)
        ' The one link opens page 2 with the slide's language and id; its ampersands are
        ' HTML-encoded, hence the decode before following it.
        Assert.Equal("/Default.aspx?tabid=2&amp;language=de-DE&amp;SlideID=" & id, links(0).Groups(1).Value)
        ' Following the link, the slideshow script starts with active set to 2.
        Assert.Contains("active: 2,", visitor.Get(WebUtility.HtmlDecode(links(0).Groups(1).Value)))
    End Sub
End Class
