''' <summary>Control panel, settings screen and About, through the served pages as the administrator (module 3 on page 2).</summary>
Public Class SettingsTests
    Implements IDisposable
    ''' <summary>
    ''' Control panel for module 3 on page 2; the screen name is appended after adminctl=.
    ''' </summary>
    Private Const Url As String = "Default.aspx?tabid=2&ctl=ControlPanel&mid=3&adminctl="
    ''' <summary>
    ''' Name prefix of the Configuration screen's fields as posted, in the dollar-separated form
    ''' WebForms gives nested controls.
    ''' </summary>
    Private Const C As String = "DreamSlider_ControlPanel$Configuration$"
    Private Shared ReadOnly Dir As String = IO.Path.Combine(Site.MapPath, "DesktopModules", "DreamSlider", "Templates")
    Private ReadOnly s As New Site("admin")

    Public Sub New()
        Site.ResetModule(3)
        ' Width is the name's length times 40 and height the length, so Test-Plain gets 400 and 10
        ' and Test-Second 440 and 11, making their defaults differ.
        For Each t In {"Test-Plain", "Test-Second"}
            IO.Directory.CreateDirectory(IO.Path.Combine(Dir, t))
            IO.File.WriteAllText(IO.Path.Combine(Dir, t, "Properties.xml"), "<Properties><Category>Test</Category><width>" & t.Length * 40 & "</width><height>" & t.Length & "</height></Properties>")
            IO.File.WriteAllText(IO.Path.Combine(Dir, t, "template.html"), "<div></div>")
        Next
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose after each test, removing the two templates the constructor wrote.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(IO.Path.Combine(Dir, "Test-Plain"), True)
        IO.Directory.Delete(IO.Path.Combine(Dir, "Test-Second"), True)
    End Sub

    Private Shared Function Prop(ByVal template As String, ByVal name As String) As String
        Return XElement.Load(IO.Path.Combine(Dir, template, "Properties.xml")).Element(name).Value
    End Function

    ''' <summary>
    ''' Reads a field's shown value: an input's value attribute, else a textarea's decoded, trimmed
    ''' text, else the option marked selected inside that select only; if none matches, the result
    ''' is an empty string.
    ''' </summary>
    Private Shared Function Value(ByVal page As String, ByVal id As String) As String
        Dim n As String = Regex.Escape("name=""" & C & id & """")
        Dim m As Match = Regex.Match(page, "<input[^>]*" & n & "[^>]*>")
        If m.Success Then Return Site.Attr(m.Value, "value")
        m = Regex.Match(page, "<textarea[^>]*" & n & "[^>]*>([^<]*)<")
        If m.Success Then Return WebUtility.HtmlDecode(m.Groups(1).Value).Trim()
        Return Regex.Match(page, "<select[^>]*" & n & "[^>]*>(?:(?!</select>).)*?selected=""selected"" value=""([^""]*)""", RegexOptions.Singleline).Groups(1).Value
    End Function

    ''' <summary>
    ''' Keys come without the prefix; __EVENTTARGET names the update button, so the post raises its
    ''' click as a WebForms postback does.
    ''' </summary>
    Private Function Update(ByVal page As String, ByVal fields As Dictionary(Of String, String)) As String
        Dim f As New Dictionary(Of String, String) From {{"__EVENTTARGET", C & "cmdUpdate"}}
        For Each kv In fields
            f(C & kv.Key) = kv.Value
        Next
        Return s.Post(page, f)
    End Function

    <Fact>
    Public Sub PanelButtonsOpenTheirScreens()
        Dim page As String = s.Get(Url & "About")
        ' Each pair is button:screen, so Settings must open Configuration and Slides
        ' ManageContent; every post starts from the same About page.
        For Each b In {"Settings:Configuration", "Slides:ManageContent", "Templates:Templates", "About:About"}
            Dim ctl As String = b.Split(":"c)(1)
            Dim shown As String = s.Post(page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "DreamSlider_ControlPanel$cmd" & b.Split(":"c)(0)}})
            Assert.EndsWith("adminctl=" & ctl, s.LastUrl)
            Assert.Contains("id=""DreamSlider_ControlPanel_" & ctl & "_", shown)
        Next
        ' The template editor is opened by URL with a template name rather than by a panel button.
        Assert.Contains("id=""DreamSlider_ControlPanel_TemplateEditor_", s.Get(Url & "TemplateEditor&Template=CS-Borna"))
        s.Post(page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "DreamSlider_ControlPanel$cmdReturn"}})
        Assert.EndsWith("/Default.aspx?tabid=2", s.LastUrl)
    End Sub

    <Fact>
    Public Sub FirstVisitShowsTemplateDefaultsAndPickingAnotherLoadsIt()
        Dim page As String = s.Get(Url & "Configuration")
        Dim shown As String = Regex.Match(page, "lblTemplateName"">([^<]*)<").Groups(1).Value
        Assert.Equal(Prop(shown, "width"), Value(page, "txtWidth"))
        Assert.Equal(Prop(shown, "height"), Value(page, "txtHeight"))
        ' Whatever template shows first, other is a test template different from it, so its
        ' defaults must replace the shown ones.
        Dim other As String = If(shown = "Test-Plain", "Test-Second", "Test-Plain")
        page = s.Post(page, New Dictionary(Of String, String) From {{C & "rblTemplates", other}})
        Assert.Equal(Prop(other, "width"), Value(page, "txtWidth"))
        Assert.Equal(Prop(other, "height"), Value(page, "txtHeight"))
        ' Picking a template only reloads the form; nothing is stored until Update.
        Assert.Null(Site.Sql("SELECT Settings FROM DreamSlider_Settings WHERE ModuleID = 3"))
    End Sub

    <Fact>
    Public Sub UpdateStoresEverySettingForNextVisitAndView()
        ' A slide is added so page 2 renders the slider script checked at the end.
        Call New SlideController().AddSlide(New SlideInfo With {.ModuleId = 3, .Title = "One", .Locale = "all", .IsEnabled = True, .Content = "", .Permissions = "", .Modules = "", .MediaPlayer = ""})
        Dim page As String = s.Post(s.Get(Url & "Configuration"), New Dictionary(Of String, String) From {{C & "rblTemplates", "Test-Plain"}})
        Dim changes As New Dictionary(Of String, String) From {
            {"txtWidth", "640"}, {"txtHeight", "280"}, {"ddlEffect", "easeInQuad"}, {"ddlTransitionEffect", "fade"}, {"ddlOrientation", "vertical"},
            {"txtInterval", "4000"}, {"ddlAutoPlay", "false"}, {"ddlIntroBackgroundOpacity", "30"}, {"txtIntroBackgroundColor", "123456"},
            {"ddlResizeMode", "Fit"}, {"txtEndCallback", "void 0;"}, {"ddlTimeZone", "UTC"}}
        Update(page, changes)
        Dim stored As XElement = XElement.Parse(CStr(Site.Sql("SELECT Settings FROM DreamSlider_Settings WHERE ModuleID = 3")))
        Assert.Equal("Test-Plain", stored.Element("Template").Value)
        ' The stored XML must hold exactly 67 elements, so adding or dropping a setting fails
        ' here.
        Assert.Equal(67, stored.Elements().Count())
        page = s.Get(Url & "Configuration")
        For Each kv In changes
            Assert.Equal(kv.Value, Value(page, kv.Key))
        Next
        Dim view As String = s.Get("Default.aspx?tabid=2")
        ' Each field must reach the script: autoplay false becomes autoStart: false, the callback
        ' is wrapped in braces, and colour 123456 gets a leading # beside opacity 30.
        For Each part In {"w: 640, h: 280, effect: 'easeInQuad', transitionType: 'fade', orientation: 'vertical'", "interval: 4000,", "autoStart: false,", "{void 0;}", "backColor: '#123456', backColorOpacity: 30"}
            Assert.Contains(part, view)
        Next
    End Sub

    <Fact>
    Public Sub RightToLeftChangeRedirectsToRtlStylesheet()
        ' Saving with no changes must not add the RTL stylesheet.
        Dim page As String = Update(s.Get(Url & "Configuration&x=1"), New Dictionary(Of String, String))
        Assert.DoesNotContain("ControlPanel.RTL.css", page)
        page = Update(page, New Dictionary(Of String, String) From {{"ddlRightToLeft", "true"}})
        ' Switching to right-to-left must redirect, which drops x=1 from the URL, and the new page
        ' loads the RTL stylesheet.
        Assert.DoesNotContain("x=1", s.LastUrl)
        Assert.Contains("ControlPanel.RTL.css", page)
        Assert.Contains("var $righttoleft = 'left';", page)
    End Sub

    <Fact>
    Public Sub InvalidWidthIsRefusedAndNothingStored()
        Dim page As String = Update(s.Get(Url & "Configuration"), New Dictionary(Of String, String) From {{"txtWidth", "wide"}})
        ' The width's whole-number validator rejects wide, and no settings row is written for
        ' module 3.
        Assert.Matches("valtxtWidth""[^>]*>Whole number<", page)
        Assert.Null(Site.Sql("SELECT Settings FROM DreamSlider_Settings WHERE ModuleID = 3"))
    End Sub

    <Fact>
    Public Sub AboutShowsAssemblyVersion()
        ' Version.ToString gives all four parts of the assembly version, which the About label
        ' must show.
        Assert.Contains("About_lblProductVersion"">" & GetType(SlideController).Assembly.GetName().Version.ToString() & "<", s.Get(Url & "About"))
    End Sub
End Class
