Imports System.Drawing
Imports System.IO

''' <summary>The Slides screens as the administrator uses them: list, slide editor, image picker, cropper and upload handler.</summary>
Public Class SlidesTests
    ''' <summary>
    ''' Prefix of the edit control's field names. Save prepends it, so "txtTitle" is posted as
    ''' DreamSlider_ControlPanel$EditContent$txtTitle.
    ''' </summary>
    Private Const P As String = "DreamSlider_ControlPanel$EditContent$"
    ''' <summary>
    ''' The admin screen's name is appended, for example "EditContent".
    ''' </summary>
    Private Const Panel As String = "Default.aspx?tabid=1&ctl=ControlPanel&mid=1&adminctl="
    ''' <summary>
    ''' "image" or "media" is appended to pick what the picker lists.
    ''' </summary>
    Private Const Picker As String = "DesktopModules/DreamSlider/ImagePicker.aspx?PortalID=0&TabID=1&ModuleID=1&opener=x&FileType="
    Private ReadOnly c As New SlideController
    ''' <summary>
    ''' Portal 0's folder on disk. The picker, cropper and upload tests read and write files there.
    ''' </summary>
    Private ReadOnly Home As String = Path.Combine(Site.MapPath, "Portals", "0")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with module 1 holding no
    ''' slides or settings, and with the portal folder present.
    ''' </summary>
    Public Sub New()
        Site.ResetModule(1)
        Directory.CreateDirectory(Home)
    End Sub

    ''' <summary>
    ''' Loads the editor, then posts its form back with cmdUpdate as the event target and each given
    ''' key prefixed with P. A Nothing value drops that field. The response is returned, which after
    ''' a successful save is the page the editor leads to.
    ''' </summary>
    Private Function Save(ByVal s As Site, ByVal url As String, ByVal fields As Dictionary(Of String, String)) As String
        Dim f As New Dictionary(Of String, String) From {{"__EVENTTARGET", P & "cmdUpdate"}}
        For Each kv In fields
            f(P & kv.Key) = kv.Value
        Next
        Return s.Post(s.Get(url), f)
    End Function

    <Fact>
    Public Sub AddingSlideStoresEveryFieldAndTheSlideshowShowsIt()
        ' Module 1 gets a template before the save so the page view at the end can render the
        ' slideshow.
        c.AddSettings(1, "<Settings><Template>CS-Borna</Template></Settings>")
        Save(New Site("admin"), Panel & "EditContent", New Dictionary(Of String, String) From {
            {"ddlLocale", "en-US"}, {"txtSortOrder", "7"}, {"rblMode", "2"}, {"txtImagePath", "Images/a.png"}, {"txtImageAlt", "A"},
            {"txtThumbnailPath", "Images/t.png"}, {"txtThumbnailAlt", "T"}, {"txtLink", "http://example.com/x"}, {"chkTarget", "on"},
            {"chkShowIntrotext", Nothing}, {"txtTitle", "Slide one"}, {"txtSubTitle", "Sub"}, {"txtDescription", "Desc"}, {"chkShowContent", "on"},
            {"txtContent", "<b>C</b>"}, {"txtBreakLine", "<br />"}, {"chkShowTooltip", "on"}, {"txtTooltip", "Tip"}, {"cblRoles$0", "-2"},
            {"cblRoles$1", "-1"}, {"cblModules$1", "3,2"}, {"chkWrapModules", "on"}, {"MediaURL", "http://example.com/v.mp4"},
            {"MediaPreviewImageURL", "Images/p.png"}, {"MediaAutostart", "true"}, {"MediaVolume", "50"}, {"MediaWidth", "320"},
            {"txtStartDate", "1/2/2020 3:04 PM"}, {"txtEndDate", "1/2/2099"}, {"chkIsSearchable", "on"}, {"txtSearchSummary", "Sum"}})
        ' Single fails the test unless the save stored exactly one slide. GetSlide then reloads it
        ' so every stored field can be checked.
        Dim x As SlideInfo = c.ListSlides(1, "", 0, 10, False, True).Cast(Of SlideInfo).Single()
        x = c.GetSlide(1, x.ItemId)
        ' chkEnabled is not posted, so the form's own state is sent and must come back True.
        ' chkShowIntrotext is removed, so it comes back False. The two role checkboxes combine to
        ' "-2,-1".
        Assert.Equal("True|en-US|7|2|Images/a.png|A|Images/t.png|T|http://example.com/x|True|False|Slide one|Sub|Desc|True|<b>C</b>|<br />|True|Tip|-2,-1|True|True|Sum",
                     String.Join("|", x.IsEnabled, x.Locale, x.SortOrder, x.Mode, x.ImagePath, x.ImageAlt, x.ThumbnailPath, x.ThumbnailAlt, x.Link, x.Target, x.ShowIntrotext, x.Title, x.SubTitle, x.Description, x.ShowContent, x.Content, x.BreakLine, x.ShowTooltip, x.Tooltip, x.Permissions, x.WrapModules, x.IsSearchable, x.SearchSummary))
        ' The posted value "3,2" of cblModules$1 must come back as module 3 on tab 2, with that
        ' module's title filled in.
        Assert.Equal("3 2 Slideshow on Page Two", String.Join(" ", x.iModules.Select(Function(m) m.ModuleId & " " & m.TabId & " " & m.ModuleTitle)))
        ' Reads each element of the stored MediaPlayer XML in the listed order. MediaSource,
        ' MediaPreviewImageSource and MediaControlbar are not posted, so their values come from
        ' the form's own state.
        Assert.Equal("3 http://example.com/v.mp4 1 Images/p.png true 50 320 bottom", String.Join(" ", From n In {"MediaSource", "MediaURL", "MediaPreviewImageSource", "MediaPreviewImageURL", "MediaAutostart", "MediaVolume", "MediaWidth", "MediaControlbar"} Select XElement.Parse(x.MediaPlayer).Element(n).Value))
        ' "1/2/2020 3:04 PM" is read month first, giving 2 January 2020 at 15:04.
        Assert.Equal(New Date(2020, 1, 2, 15, 4, 0), x.StartDate)
        Assert.Equal(New Date(2099, 1, 2), x.EndDate)
        ' An anonymous session must see the new slide rendered on tab 1.
        Dim page As String = New Site().Get("Default.aspx?tabid=1")
        Assert.Contains("DS-slide", page)
        Assert.Contains("Slide one", page)
    End Sub

    <Fact>
    Public Sub EditingChangesTheSlideAndDeletingRemovesIt()
        ' Text fields are set to empty strings, and AddSlide's return value is the new slide's id.
        Dim id As Integer = c.AddSlide(New SlideInfo With {.ModuleId = 1, .Title = "Old", .Permissions = "-1", .Modules = "", .MediaPlayer = "", .Content = ""})
        Dim s As New Site("admin")
        ' Renames the slide, unchecks Enabled, and checks the third role box, whose value "0" is
        ' joined after the existing "-1".
        Dim list As String = Save(s, Panel & "EditContent&ItemId=" & id, New Dictionary(Of String, String) From {{"txtTitle", "New"}, {"chkEnabled", Nothing}, {"cblRoles$2", "0"}})
        Dim x As SlideInfo = c.GetSlide(1, id)
        Assert.Equal("New False -1,0", x.Title & " " & x.IsEnabled & " " & x.Permissions)
        Assert.Contains(">New<", list)
        ' Fires the first grdSlides postback link on the list. With a single slide listed, the
        ' test relies on that link deleting it.
        s.Post(list, New Dictionary(Of String, String) From {{"__EVENTTARGET", Regex.Match(list, "__doPostBack\(&#39;([^&]+grdSlides[^&]+)&#39;").Groups(1).Value}})
        Assert.Null(c.GetSlide(1, id))
    End Sub

    <Fact>
    Public Sub OrderThatIsNoWholeNumberIsRefusedWithAMessage()
        ' Each pair holds the posted order text and the start of the message expected.
        ' "99999999999" lies beyond the Int32 range.
        For Each entry As String() In {({"abc", "Enter a whole number."}), ({"", "Enter the order."}), ({"99999999999", "Enter a whole number from"})}
            Dim page As String = Save(New Site("admin"), Panel & "EditContent", New Dictionary(Of String, String) From {{"txtTitle", "X"}, {"txtSortOrder", entry(0)}})
            ' The negative lookahead refuses a validator span hidden with display:none, so the
            ' message must actually be shown.
            Assert.Matches("<span id=""[^""]*valSortOrder\w*""(?![^>]*display:none)[^>]*>" & Regex.Escape(entry(1)), page)
            ' The \1 back-reference ties onSelect's suffix to the LoadUploadVariables function,
            ' which must be defined and then called, so a refused save still renders the upload
            ' script wiring intact.
            Assert.Matches("function onSelect(\w+)[\s\S]*function LoadUploadVariables_\1\(\)[\s\S]*LoadUploadVariables_\1\(\);", page)
        Next
        ' None of the three refused saves may store a slide.
        Assert.Empty(c.ListSlides(1, "", 0, 10, False, True))
    End Sub

    <Fact>
    Public Sub PickerListsThePortalsImagesOrMediaToEditorsOnly()
        For Each f As String In {"pick.png", "pick.mp4", "pick.txt"}
            ' One-byte files are enough, because the picker is only checked for listing them by
            ' extension.
            File.WriteAllBytes(Path.Combine(Home, f), {0})
        Next
        Dim s As New Site("admin")
        Dim images As String = s.Get(Picker & "image"), media As String = s.Get(Picker & "media")
        Assert.Contains("data-path='pick.png'", images)
        Assert.DoesNotContain("pick.mp4", images)
        Assert.DoesNotContain("pick.txt", images)
        Assert.Contains("data-path='pick.mp4'", media)
        Assert.DoesNotContain("pick.png", media)
        ' An anonymous session gets no listing of portal files.
        Assert.DoesNotContain("pick.png", New Site().Get(Picker & "image"))
    End Sub

    <Fact>
    Public Sub PickerUploadsImagesAndRefusesOtherFiles()
        Dim s As New Site("admin")
        Dim page As String = s.Get(Picker & "image")
        ' Of these three, .png and the percent-encoded name are expected to be stored, the latter
        ' decoded to up.jpg. The .aspx name must be refused.
        For Each f As String In {"up.png", "up.aspx", "up%2Ejpg"}
            s.Post(page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "upload"}}, "fuUploadFile", f, {1})
        Next
        ' The plain user must fetch the picker first so that LastUrl points at it. It then posts
        ' the admin's page, and that upload must not land.
        Dim u As New Site("user")
        u.Get(Picker & "image")
        u.Post(page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "upload"}}, "fuUploadFile", "user.png", {1})
        Assert.True(File.Exists(Path.Combine(Home, "up.png")))
        Assert.True(File.Exists(Path.Combine(Home, "up.jpg")))
        Assert.False(File.Exists(Path.Combine(Home, "user.png")))
        Assert.False(File.Exists(Path.Combine(Home, "up.aspx")))
    End Sub

    <Fact>
    Public Sub CropperCropsPortalImageToSelectionButNothingOutsideThePortal()
        ' The same image is written inside the portal and at the site root, outside any portal.
        Dim inside As String = Path.Combine(Home, "crop.png"), outside As String = Path.Combine(Site.MapPath, "crop.png")
        For Each f As String In {inside, outside}
            ' A 200×100 image with a red 50×40 rectangle at (10,20). A correct crop therefore
            ' leaves a 50×40 image that is entirely red.
            Using b As New Bitmap(200, 100), g As Graphics = Graphics.FromImage(b)
                g.FillRectangle(Brushes.Red, 10, 20, 50, 40)
                b.Save(f, Imaging.ImageFormat.Png)
            End Using
        Next
        Dim s As New Site("admin")
        For Each p As String In {"/Portals/0/crop.png", "/crop.png"}
            Dim page As String = s.Get("DesktopModules/DreamSlider/ImageCropper.aspx?PortalID=0&TabID=1&ModuleID=1&Path=" & p)
            ' The posted selection exactly matches the red rectangle.
            s.Post(page, New Dictionary(Of String, String) From {{"X", "10"}, {"Y", "20"}, {"W", "50"}, {"H", "40"}, {"__EVENTTARGET", "cmdCrop"}})
        Next
        Dim u As New Site("user")
        ' The plain user's 20×20 crop must be ignored, otherwise the inside image would not end up
        ' 50×40.
        u.Post(u.Get("DesktopModules/DreamSlider/ImageCropper.aspx?PortalID=0&TabID=1&ModuleID=1&Path=/Portals/0/crop.png"), New Dictionary(Of String, String) From {{"X", "0"}, {"Y", "0"}, {"W", "20"}, {"H", "20"}, {"__EVENTTARGET", "cmdCrop"}})
        Using a As New Bitmap(inside), b As New Bitmap(outside)
            Assert.Equal(New Size(50, 40), a.Size)
            Assert.Equal(Color.Red.ToArgb, a.GetPixel(25, 20).ToArgb)
            ' The root-level copy keeps its original size, so the cropper refused a path outside
            ' the portal.
            Assert.Equal(New Size(200, 100), b.Size)
        End Using
        ' Only the outside copy is removed, because Home is reused by later tests.
        File.Delete(outside)
    End Sub

    <Fact>
    Public Sub UploadHandlerStoresPostedFileInThePortalFolderForEditors()
        Dim folder As String = Path.Combine(Home, "Uploads")
        ' The folder is removed first so the anonymous attempt can be shown not to create it.
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        ' Posts the multipart body directly, without scraping a form, the way an uploader script
        ' would call the handler.
        Dim post = Function(s As Site) s.Send(New HttpRequestMessage(HttpMethod.Post, "DesktopModules/DreamSlider/Handlers/Upload.ashx") With {.Content = New MultipartFormDataContent From {
            {New StringContent("/Portals/0/Uploads/"), "folder"}, {New StringContent("1"), "TabId"}, {New StringContent("1"), "ModuleId"}, {New ByteArrayContent({1, 2}), "Filedata", "u.png"}}})
        Assert.Equal(HttpStatusCode.Forbidden, post(New Site()).StatusCode)
        Assert.False(Directory.Exists(folder))
        ' An editor's upload answers with the stored file's path relative to the portal folder.
        Assert.Equal("Uploads/u.png", post(New Site("admin")).Content.ReadAsStringAsync().Result)
        Assert.Equal(2, New FileInfo(Path.Combine(folder, "u.png")).Length)
    End Sub
End Class
