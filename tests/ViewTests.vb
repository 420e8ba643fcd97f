Imports System.Diagnostics
Imports System.Drawing
Imports System.IO

''' <summary>The slideshow view on a page, its stylesheet and image handlers, and the slider running in chromium.</summary>
Public Class ViewTests
    ''' <summary>
    ''' Module 3, which these tests view on tab 2.
    ''' </summary>
    Private Const M As Integer = 3
    Private ReadOnly c As New SlideController

    Public Sub New()
        ' Module 1 is reset too, because the nested-module tests add slides to it.
        Site.ResetModule(1) : Site.ResetModule(M)
    End Sub

    ''' <summary>Settings XML as Configuration writes it, only elements View reads.</summary>
    Private Sub Save(ByVal moduleId As Integer, ParamArray pairs As String())
        ' Defaults for every element the view reads. The pairs then override or add entries, so
        ' Save(M, "Width", "640") keeps everything else and sets Width to 640.
        Dim d As New Dictionary(Of String, String) From {{"Template", "CS-Borna"}, {"Width", "500"}, {"Height", "308"}, {"BorderWidth", "1"}, {"BorderColor", "CCCCCC"},
            {"BackgroundColor", "FFFFFF"}, {"Effect", "linear"}, {"TransitionEffect", "move"}, {"Orientation", "horizontal"}, {"TransitionDelay", "100"},
            {"IntroTransitionDelay", "100"}, {"PreloadDuration", "0"}, {"ShowTooltip", "False"}}
        For i As Integer = 0 To pairs.Length - 1 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        ' DisableFormatting writes the settings on one line, matching what AddSettings receives
        ' elsewhere.
        c.AddSettings(moduleId, New XElement("Settings", d.Select(Function(p) New XElement(p.Key, p.Value))).ToString(SaveOptions.DisableFormatting))
    End Sub

    ''' <summary>
    ''' The image cycles with sortOrder Mod 3 + 1, so order 0 uses slide1.png and order 2 uses
    ''' slide3.png. A tip of Nothing turns the tooltip off.
    ''' </summary>
    Private Function Add(ByVal title As String, Optional ByVal moduleId As Integer = M, Optional ByVal sortOrder As Integer = 0, Optional ByVal locale As String = "all", Optional ByVal enabled As Boolean = True,
                         Optional ByVal permissions As String = "", Optional ByVal startDate As Date = Nothing, Optional ByVal mode As Integer = 0, Optional ByVal modules As String = "", Optional ByVal tip As String = Nothing) As Integer
        Return c.AddSlide(New SlideInfo With {.ModuleId = moduleId, .Title = title, .SortOrder = sortOrder, .Locale = locale, .IsEnabled = enabled, .Permissions = permissions, .StartDate = startDate,
                          .Mode = mode, .Modules = modules, .ShowTooltip = tip IsNot Nothing, .Tooltip = tip, .ImagePath = "Images/slide" & (sortOrder Mod 3 + 1) & ".png", .Content = "", .MediaPlayer = ""})
    End Function

    Private Shared Function Titles(ByVal page As String) As String
        ' Only word-character titles are matched, which is why the tests use single-word titles.
        Return String.Join(",", Regex.Matches(page, "<h3>(\w+)</h3>").Cast(Of Match).Select(Function(x) x.Groups(1).Value))
    End Function

    <Fact>
    Public Sub PageShowsTheSlidesLocaleStateDatesAndRolesAllowInOrder()
        Save(M)
        Dim cId As Integer = Add("C", sortOrder:=3)
        Add("A", sortOrder:=1)
        Add("B", sortOrder:=2, permissions:="0")
        Add("German", locale:="de-DE")
        Add("Off", enabled:=False)
        Add("Later", startDate:=Date.Now.AddDays(1))
        ' The anonymous view must leave out B, which needs role 0, as well as German, the disabled
        ' slide and the slide dated tomorrow.
        Dim anonymous As String = New Site().Get("Default.aspx?tabid=2")
        Assert.Equal("A,C", Titles(anonymous))
        Assert.Equal(2, Regex.Matches(anonymous, "class=""DS-slide[ ""]").Count)
        ' With no SlideID the first slide is active. Asking for C selects the second of the
        ' anonymous view's A,C.
        Assert.Contains("active: 1,", anonymous)
        Assert.Equal("A,B,C", Titles(New Site("admin").Get("Default.aspx?tabid=2")))
        Assert.Contains("active: 2,", New Site().Get("Default.aspx?tabid=2&SlideID=" & cId))
    End Sub

    <Fact>
    Public Sub ScriptObjectCarriesTheSettings()
        ' repeat 3 is expected to appear as loop: 4, and StartItem 2 as active: 2.
        Save(M, "Effect", "easeOutBounce", "Interval", "1234", "repeat", "3", "AutoPlay", "false", "StartItem", "2")
        Add("A")
        Dim page As String = New Site().Get("Default.aspx?tabid=2")
        Assert.Contains("var $slideShowData = {id: 'DreamSlider-3', w: 500, h: 308, effect: 'easeOutBounce', transitionType: 'move', orientation: 'horizontal'", page)
        Assert.Contains("interval: 1234, transitionTime: 100, loop: 4, active: 2,", page)
        Assert.Contains("autoStart: false,", page)
        Assert.Matches("<script src=""/WebResource.axd[^""]+"" type=""text/javascript""></script>", page)
    End Sub

    <Fact>
    Public Sub StyleHandlerFillsTheTemplateAndWritesTheCacheTheNextPageLinks()
        ' The per-module stylesheet cache, removed so the handler must write it afresh.
        Dim cache As String = Path.Combine(Site.MapPath, "Portals", "0", "DreamSlider", M.ToString, "Cache", "style.css")
        If File.Exists(cache) Then File.Delete(cache)
        Save(M, "Width", "640", "ShowTooltip", "True")
        Add("A")
        Add("B", tip:="tip")
        Dim s As New Site()
        ' The page links two Style.ashx stylesheets. links(1) is the template's and links(0) the
        ' tooltip's.
        Dim links = Regex.Matches(s.Get("Default.aspx?tabid=2"), "href=""([^""]*Style\.ashx[^""]*)""").Cast(Of Match).Select(Function(x) WebUtility.HtmlDecode(x.Groups(1).Value)).ToList()
        Assert.Equal(2, links.Count)
        Dim css As String = s.Get(links(1))
        Assert.Contains("#DreamSlider-3{position:relative;width:calc(640px + 200px);height:308px;border:1px solid #CCCCCC", css)
        ' Serving the template stylesheet writes the same text to the cache.
        Assert.Equal(css, File.ReadAllText(cache))
        Assert.Contains(".tip-3{", s.Get(links(0)))
        ' Fetching the tooltip stylesheet must leave the cached template stylesheet unchanged.
        Assert.Equal(css, File.ReadAllText(cache))
        ' Once the cache exists, the next page links the cached file directly.
        Assert.Contains("href=""/Portals/0/DreamSlider/3/Cache/style.css""", s.Get("Default.aspx?tabid=2"))
    End Sub

    <Fact>
    Public Sub ImageHandlerResizesAndServesTheStoredCopy()
        Dim store As String = Path.Combine(Site.MapPath, "Portals", "0", "DreamSlider", "Cache")
        ' The image store is cleared so the test can see whether a request writes to it.
        If Directory.Exists(store) Then Directory.Delete(store, True)
        Dim s As New Site()
        Dim fetch = Function(q As String) s.Client.GetByteArrayAsync("DesktopModules/DreamSlider/Handlers/Image.ashx?Path=Images/slide1.png&" & q).Result
        ' With ServerCache=false the image is resized to 120×40 and nothing is stored.
        Using fit As Image = Image.FromStream(New MemoryStream(fetch("Width=120&Height=40&ResizeMode=Fit&ServerCache=false")))
            Assert.Equal(New Size(120, 40), fit.Size)
        End Using
        Assert.False(Directory.Exists(store))
        Dim r As HttpResponseMessage = s.Client.GetAsync("DesktopModules/DreamSlider/Handlers/Image.ashx?Path=Images/slide1.png&Width=30&Height=60&ResizeMode=Crop&ClientCache=true&ClientCacheExpiration=2").Result
        Using crop As Image = Image.FromStream(r.Content.ReadAsStreamAsync().Result)
            Assert.Equal(New Size(30, 60), crop.Size)
        End Using
        Assert.True(r.Headers.CacheControl.Public)
        ' ClientCacheExpiration=2 is expected to set Expires about two hours ahead.
        Assert.InRange(r.Content.Headers.Expires.Value, DateTimeOffset.Now.AddHours(1.9), DateTimeOffset.Now.AddHours(2.1))
        Dim stored As String = Directory.GetFiles(store).Single()
        ' Overwrites the only stored copy. Getting those three bytes back for the same size and
        ' mode proves the handler serves the stored file, even though the ClientCache parameters
        ' are left out.
        File.WriteAllBytes(stored, {1, 2, 3})
        Assert.Equal({CByte(1), CByte(2), CByte(3)}, fetch("Width=30&Height=60&ResizeMode=Crop"))
    End Sub

    <Fact>
    Public Sub ModuleSlideShowsTheOtherModuleInsideIt()
        Save(M) : Add("Inner")
        ' Module 1's slide uses mode 1 and names module 3 on tab 2 as its content.
        Save(1) : Add("Outer", 1, mode:=1, modules:="<iModules><iModule><ModuleId>3</ModuleId><TabId>2</TabId></iModule></iModules>")
        Dim page As String = New Site().Get("Default.aspx?tabid=1")
        ' The inner module's pane must hold module 3's own slider with its slide.
        Assert.Matches("(?s)id=""[^""]*DreamSlideriMod3""[^>]*><div id=""[^""]*ContentPane""><div id=""DreamSlider-3"".*?<h3>Inner</h3>", page)
    End Sub

    <Fact>
    Public Sub EachModulesStylesheetScopesItsRulesToItsOwnContainer()
        Save(1, "Template", "Simple") : Add("A", 1)
        Save(M) : Add("B")
        Dim s As New Site(), seen As New List(Of String)
        For Each tab As String In {"1", "2"}
            For Each link As Match In Regex.Matches(s.Get("Default.aspx?tabid=" & tab), "href=""([^""]*(?:ModuleID=|DreamSlider/)(\d+)[^""]*)""")
                Dim css As String = s.Get(WebUtility.HtmlDecode(link.Groups(1).Value))
                ' Each rule body is replaced by a comma and the text is split on commas. For
                ' example "a{x}b,c{y}" becomes "a,b,c," and yields a, b and c.
                Dim selectors = Regex.Matches(Regex.Replace(css, "\{[^}]*\}", ","), "[^,\s][^,]*").Cast(Of Match)
                ' The module id comes from the link, taken from either a ModuleID= query value or
                ' a DreamSlider/N path.
                Assert.All(selectors, Sub(x) Assert.StartsWith("#DreamSlider-" & link.Groups(2).Value, x.Value))
                seen.Add(link.Groups(2).Value)
            Next
        Next
        Assert.Contains("1", seen) : Assert.Contains("3", seen)
    End Sub

    ''' <summary>The page's DOM after chromium ran its scripts for 1.8 s of virtual time.</summary>
    Private Shared Function Dom(ByVal url As String) As String
        ' A fresh profile folder for each run, deleted afterwards.
        Dim profile As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' Chromium runs headless and prints the DOM once 1800 ms of virtual time have passed for
        ' the page's timers.
        Dim p As Process = Process.Start(New ProcessStartInfo("/usr/bin/chromium", "--headless --no-sandbox --disable-gpu --disable-background-networking --no-first-run --user-data-dir=" & profile &
            " --virtual-time-budget=1800 --dump-dom " & Site.BaseUrl & url) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        ' Drains stderr in the background so chromium cannot stall on a full pipe while stdout is
        ' read.
        p.StandardError.ReadToEndAsync()
        ' Stdout is read to the end before WaitForExit so that a large DOM cannot block the
        ' process.
        Dim text As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Directory.Delete(profile, True)
        Return text
    End Function

    ''' <summary>Titles of the active slides, in page order.</summary>
    Private Shared Function Active(ByVal dom As String) As String
        ' Matches slide elements whose class lists DS-active after DS-slide, and takes the first
        ' h3 that follows each one.
        Return String.Join(",", Regex.Matches(dom, "(?s)class=""DS-slide[^""]*DS-active""[^>]*>.*?<h3>(\w+)</h3>").Cast(Of Match).Select(Function(x) x.Groups(1).Value))
    End Function

    <Fact>
    Public Sub SliderMovesToTheNextSlideInChromium()
        Save(M, "Interval", "1000")
        Add("A", sortOrder:=1) : Add("B", sortOrder:=2) : Add("C", sortOrder:=3)
        ' A 1000 ms interval within 1800 ms of virtual time allows one step, moving from A to B.
        Assert.Equal("B", Active(Dom("Default.aspx?tabid=2")))
    End Sub

    <Fact>
    Public Sub SliderInsideASlideAndTheSliderAroundItEachStepThroughTheirOwnSlides()
        Save(M, "Interval", "1000")
        Add("InnerA", sortOrder:=1) : Add("InnerB", sortOrder:=2)
        Save(1, "Interval", "1000")
        Add("Outer", 1, sortOrder:=1, mode:=1, modules:="<iModules><iModule><ModuleId>3</ModuleId><TabId>2</TabId></iModule></iModules>")
        Add("A", 1, sortOrder:=2)
        ' Each slider stepped once on its own: the inner one to InnerB and the outer one to A.
        Assert.Equal("InnerB,A", Active(Dom("Default.aspx?tabid=1")))
    End Sub
End Class
