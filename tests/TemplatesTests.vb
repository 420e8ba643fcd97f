Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>The Templates screen and the template editor, through the served pages as the administrator.</summary>
Public Class TemplatesTests
    Implements IDisposable
    Private Const List As String = "Default.aspx?tabid=1&ctl=ControlPanel&mid=1&adminctl=Templates"
    ''' <summary>
    ''' Template folders live under the module's own directory on disk.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.Combine(Site.MapPath, "DesktopModules", "DreamSlider", "Templates")
    ''' <summary>
    ''' "ZTest" plus six hex digits, unique per test instance. Dispose removes every folder starting
    ''' with ZTest, which also covers suffixed names such as T &amp; "b" and T &amp; "-Clone 1".
    ''' </summary>
    Private ReadOnly T As String = "ZTest" & Guid.NewGuid().ToString("N").Substring(0, 6)
    ''' <summary>
    ''' Created with the instance, so each test logs in as admin once and reuses that session.
    ''' </summary>
    Private ReadOnly S As New Site("admin")
    Private ReadOnly c As New SlideController

    Public Sub New()
        ' Every test starts with template T in category TestCat.
        MakeTemplate(T, "TestCat")
    End Sub

    ''' <summary>
    ''' xUnit calls this after each test. It clears the test templates and the settings of modules 1
    ''' and 3 that some tests write.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each d As String In Directory.GetDirectories(Root, "ZTest*")
            Directory.Delete(d, True)
        Next
        c.DeleteSettings(1) : c.DeleteSettings(3)
    End Sub

    Private Shared Sub MakeTemplate(ByVal name As String, ByVal category As String)
        ' CreateDirectory also succeeds when the folder exists, and FullName gives the absolute
        ' path the files are written into.
        Dim d As String = Directory.CreateDirectory(Path.Combine(Root, name)).FullName
        File.WriteAllText(Path.Combine(d, "style.css"), "p{}")
        File.WriteAllText(Path.Combine(d, "template.html"), "<p>[Width]</p>")
        ' Width and height are written lower-case here. The apply test expects them to map onto
        ' the settings' Width and Height.
        File.WriteAllText(Path.Combine(d, "Properties.xml"), "<Properties><Category>" & category & "</Category><Description>Test template</Description><Author>Tester</Author><Email>t@example.com</Email><ReleaseDate>01/02/2024</ReleaseDate><width>640</width><height>300</height></Properties>")
    End Sub

    ''' <summary>
    ''' Every entry holds the same small Properties XML whatever its name, since the tests only
    ''' check which names the import finds. ToArray still reads a MemoryStream after it is closed,
    ''' and the archive is complete only once the Using has finished it.
    ''' </summary>
    Private Shared Function Zip(ParamArray names As String()) As Byte()
        Dim ms As New MemoryStream
        Using z As New ZipOutputStream(ms)
            For Each n As String In names
                z.PutNextEntry(New ZipEntry(n))
                Dim b As Byte() = Text.Encoding.UTF8.GetBytes("<Properties><Category>Imported</Category></Properties>")
                z.Write(b, 0, b.Length)
            Next
        End Using
        Return ms.ToArray()
    End Function

    ''' <summary>The ctlNN naming container of the list or grid row showing the text.</summary>
    Private Shared Function Row(ByVal page As String, ByVal label As String, ByVal text As String) As String
        ' Example: a span with id "dnn_ctr_ctl04_TemplateName_2" whose text is ">ZTestab12cd<"
        ' yields "ctl04". The assert fails the test when no row shows the text.
        Dim r As String = Regex.Match(page, "_(ctl\d+)_" & label & "_\d+""[^>]*>" & Regex.Escape(text) & "<").Groups(1).Value
        Assert.NotEqual("", r)
        Return r
    End Function

    Private Shared Function Name(ByVal page As String, ByVal suffix As String) As String
        ' Returns the full name attribute ending in "$" & suffix, or "" when none matches.
        Return Regex.Match(page, "name=""([^""]*\$" & Regex.Escape(suffix) & ")""").Groups(1).Value
    End Function

    Private Shared Function Target(ByVal page As String, ByVal suffix As String) As String
        ' The same search over __doPostBack calls, whose quotes arrive encoded as &#39;.
        Return Regex.Match(page, "__doPostBack\(&#39;([^&]*\$" & Regex.Escape(suffix) & ")&#39;").Groups(1).Value
    End Function

    ''' <summary>
    ''' An image button counts as clicked when its name.x and name.y coordinates are posted. An
    ''' attached file goes under the uploadUploadFile field found on the same page.
    ''' </summary>
    Private Function Click(ByVal page As String, ByVal suffix As String, Optional ByVal file As String = Nothing, Optional ByVal data As Byte() = Nothing) As String
        Dim n As String = Name(page, suffix)
        Return S.Post(page, New Dictionary(Of String, String) From {{n & ".x", "1"}, {n & ".y", "1"}}, If(file Is Nothing, Nothing, Name(page, "uploadUploadFile")), file, data)
    End Function

    Private Function Act(ByVal page As String, ByVal template As String, ByVal button As String) As String
        ' Builds a suffix such as "ctl04$btnClone" from the row showing the template's name.
        Return Click(page, Row(page, "TemplateName", template) & "$" & button)
    End Function

    Private Function PostBack(ByVal page As String, ByVal suffix As String, ParamArray fields As String()) As String
        Dim f As New Dictionary(Of String, String) From {{"__EVENTTARGET", Target(page, suffix)}}
        ' fields holds suffix and value pairs, so the count must be even. Each suffix is turned
        ' into the full field name found on the page.
        For i As Integer = 0 To fields.Length - 1 Step 2
            f(Name(page, fields(i))) = fields(i + 1)
        Next
        Return S.Post(page, f)
    End Function

    Private Function Grid(ByVal page As String, ByVal file As String, ByVal command As String) As String
        ' Fires a command in the row of the file grid that shows the given file name.
        Return PostBack(page, Row(page, "lblFileName", file) & "$" & command)
    End Function

    <Fact>
    Public Sub ListShowsPropertiesFiltersByCategoryAndClones()
        MakeTemplate(T & "b", "OtherCat")
        ' Template "c" ends up with a Properties.xml that holds only an Email, so the list must
        ' cope with missing properties.
        MakeTemplate(T & "c", "")
        File.WriteAllText(Path.Combine(Root, T & "c", "Properties.xml"), "<Properties><Email>c@example.com</Email></Properties>")
        Dim page As String = S.Get(List)
        Assert.Contains(">" & T & "b<", page)
        Assert.Contains(">c@example.com<", page)
        ' The properties must appear in this order within T's row.
        Assert.Matches("(?s)TemplateName_\d+"">" & T & "<.*?>Test template<.*?>TestCat<.*?>Tester<.*?>t@example.com<.*?>01/02/2024<", page)
        Dim ddl As String = Name(page, "ddlCategory")
        ' The category dropdown posts back under its own name, with the chosen category as its
        ' value.
        page = S.Post(page, New Dictionary(Of String, String) From {{"__EVENTTARGET", ddl}, {ddl, "TestCat"}})
        Assert.Contains(">" & T & "<", page)
        Assert.DoesNotContain(">" & T & "b<", page)
        page = Act(page, T, "btnClone")
        ' The clone gets the name T & "-Clone 1", and its files are copied along with it.
        Assert.Contains(">" & T & "-Clone 1<", page)
        Assert.True(File.Exists(Path.Combine(Root, T & "-Clone 1", "style.css")))
    End Sub

    <Fact>
    Public Sub DeleteIsRefusedWhileAModuleUsesTheTemplateAndRemovesAnUnusedOne()
        c.DeleteSettings(3)
        ' The upper-cased name must still count as use of T.
        c.AddSettings(3, "<Settings><Template>" & T.ToUpper() & "</Template></Settings>")
        Dim page As String = S.Get(List)
        ' The refusal names the page and the module that use the template.
        Assert.Matches("alert\('[^']*Page Two[^']*Slideshow on Page Two", Act(page, T, "btnDelete"))
        Dim data As String = Path.Combine(Site.MapPath, "App_Data", "Portal.xml"), xml As String = File.ReadAllText(data)
        File.WriteAllText(data, xml.Replace("title=""Slideshow on Page Two""", "title=""Bob's Slideshow"""))
        Try
            Assert.Contains("alert('This template is in use on page Page Two by module Bob\u0027s Slideshow and", Act(page, T, "btnDelete"))
        Finally
            File.WriteAllText(data, xml)
        End Try
        ' The two refused deletes left the folder in place.
        Assert.True(Directory.Exists(Path.Combine(Root, T)))
        c.DeleteSettings(3)
        ' Once no module uses T, the delete goes through and the list no longer shows it.
        Assert.DoesNotContain(">" & T & "<", Act(page, T, "btnDelete"))
        Assert.False(Directory.Exists(Path.Combine(Root, T)))
    End Sub

    <Fact>
    Public Sub ExportAnswersWithAZipOfTheTemplateFiles()
        ' The export answers with a script that opens the zip's url.
        Dim url As String = Regex.Match(Act(S.Get(List), T, "btnExport"), "window.open\(""([^""]+)""").Groups(1).Value
        Dim names As New List(Of String)
        Using z As New ZipInputStream(New MemoryStream(S.Client.GetByteArrayAsync(url).Result))
            Dim e As ZipEntry = z.GetNextEntry()
            While e IsNot Nothing
                names.Add(e.Name) : e = z.GetNextEntry()
            End While
        End Using
        ' The url is relative to the site root, and the folder holding the exported zip is
        ' removed.
        Directory.Delete(Path.GetDirectoryName(Path.Combine(Site.MapPath, url)), True)
        ' An ordinal sort puts upper-case letters before lower-case, so Properties.xml comes
        ' first.
        names.Sort(StringComparer.Ordinal)
        Assert.Equal("Properties.xml,style.css,template.html", String.Join(",", names))
    End Sub

    <Fact>
    Public Sub ApplyCopiesTheTemplatePropertiesIntoTheModuleSettings()
        c.DeleteSettings(1)
        ' The old values, including LastWriteTime 0, must all be replaced by the apply.
        c.AddSettings(1, "<Settings><Template>x</Template><Width>1</Width><Height>1</Height><LastWriteTime>0</LastWriteTime><TransitionEffect>x</TransitionEffect></Settings>")
        File.WriteAllText(Path.Combine(Root, T, "Properties.xml"), "<Properties><width>640</width><height>300</height><TransitionEffect>fade</TransitionEffect></Properties>")
        Act(S.Get(List), T, "btnApply")
        ' Element order is kept. Template becomes T, Width and Height take 640 and 300 from the
        ' lower-case properties, LastWriteTime becomes positive, and TransitionEffect becomes
        ' fade.
        Assert.Matches("^<Settings><Template>" & T & "</Template><Width>640</Width><Height>300</Height><LastWriteTime>[1-9]\d*</LastWriteTime><TransitionEffect>fade<", c.GetSettings(1).Settings)
    End Sub

    <Fact>
    Public Sub ImportRefusesAZipWithoutStyleOrPropertiesAndAddsAGoodOne()
        Dim page As String = S.Get(List)
        ' The same page and import dictionary are reused for every post. The template's name comes
        ' from the zip file's name.
        Dim import As New Dictionary(Of String, String) From {{"__EVENTTARGET", Target(page, "lbImportTemplate")}}
        Dim upload As String = Name(page, "fuImportTemplate")
        Assert.Contains("alert('The zip holds no style.css", S.Post(page, import, upload, T & "n.zip", Zip("Properties.xml")))
        Assert.Contains("alert('The zip holds no Properties.xml", S.Post(page, import, upload, T & "n.zip", Zip("style.css")))
        ' A refused import must not leave a folder behind.
        Assert.False(Directory.Exists(Path.Combine(Root, T & "n")))
        Assert.Contains(">" & T & "i<", S.Post(page, import, upload, T & "i.zip", Zip("style.css", "Properties.xml")))
        Assert.True(File.Exists(Path.Combine(Root, T & "i", "Properties.xml")))
        ' Upper-case entry names are accepted, so the check for required files ignores case.
        Assert.Contains(">" & T & "u<", S.Post(page, import, upload, T & "u.zip", Zip("STYLE.CSS", "Properties.XML")))
        File.Delete(Path.Combine(Root, T, "Properties.xml"))
        ' Importing a bad zip under an existing template's name is refused, and the existing
        ' template's files are kept.
        Assert.Contains("alert('The zip holds no Properties.xml", S.Post(page, import, upload, T & ".zip", Zip("style.css")))
        Assert.True(File.Exists(Path.Combine(Root, T, "template.html")))
    End Sub

    <Fact>
    Public Sub EditorSavesHtmlCssAndProperties()
        Dim page As String = Act(S.Get(List), T, "btnEdit")
        ' Arguments after the suffix are field suffix and value pairs.
        PostBack(page, "cmdUpdate", "txtTemplate", "<b>[Width]</b>", "txtStyle", "b{color:red}", "txtAuthor", "Someone")
        Dim d As String = Path.Combine(Root, T)
        Assert.Equal("<b>[Width]</b>", File.ReadAllText(Path.Combine(d, "template.html")))
        Assert.Equal("b{color:red}", File.ReadAllText(Path.Combine(d, "style.css")))
        Assert.Contains("<Author>Someone</Author>", File.ReadAllText(Path.Combine(d, "Properties.xml")))
    End Sub

    <Fact>
    Public Sub EditorShowsPropertiesAsTypedAndAnUnchangedSaveStoresTheSame()
        ' The apostrophe and ampersand must survive storing and HTML encoding.
        PostBack(Act(S.Get(List), T, "btnEdit"), "cmdUpdate", "txtAuthor", "O'Neil & Co")
        Dim props As String = Path.Combine(Root, T, "Properties.xml"), stored As String = File.ReadAllText(props)
        Dim page As String = Act(S.Get(List), T, "btnEdit")
        ' Attr decodes the input's value, so the editor must show exactly what was typed.
        Assert.Equal("O'Neil & Co", Site.Attr(Regex.Match(page, "<input[^>]*txtAuthor[^>]*>").Value, "value"))
        PostBack(page, "cmdUpdate")
        ' A save without changes must write the file back byte for byte.
        Assert.Equal(stored, File.ReadAllText(props))
    End Sub

    <Fact>
    Public Sub EditorListsAFileWithoutExtensionAmongTheOthersAndPassesAnEmptyFolder()
        File.WriteAllText(Path.Combine(Root, T, "notes"), "n")
        Directory.CreateDirectory(Path.Combine(Root, T, "empty"))
        Dim page As String = Act(S.Get(List), T, "btnEdit")
        ' Row asserts that each file is listed. Reaching these lines also shows the empty folder
        ' did not break the editor.
        Row(page, "lblFileName", "notes")
        Row(page, "lblFileName", "style.css")
    End Sub

    <Fact>
    Public Sub FileManagerUploadsUnzipsRenamesCopiesPastesDeletesAndDownloads()
        Dim d As String = Path.Combine(Root, T)
        ' The upload goes through Click with the file attached, and pack.zip holds a single entry,
        ' extra.css.
        Dim page As String = Click(Act(S.Get(List), T, "btnEdit"), "cmdUploadFile", "pack.zip", Zip("extra.css"))
        Assert.True(File.Exists(Path.Combine(d, "pack.zip")))
        page = Grid(page, "pack.zip", "cmdUnzipFile")
        Assert.True(File.Exists(Path.Combine(d, "extra.css")))
        ' Rename first switches the row into edit mode, and cmdUpdateFile then commits the new
        ' name.
        page = Grid(page, "extra.css", "cmdRenameFile")
        page = PostBack(page, "cmdUpdateFile", "txtEditName", "renamed.css")
        Assert.True(File.Exists(Path.Combine(d, "renamed.css")))
        Assert.False(File.Exists(Path.Combine(d, "extra.css")))
        ' Checks the row's box while posting Copy. Paste then adds a copy named with the _Copy_1
        ' suffix beside the original.
        page = PostBack(page, "cmdCopyFiles", Row(page, "lblFileName", "renamed.css") & "$chkChecked", "on")
        page = PostBack(page, "cmdPasteFiles")
        Assert.True(File.Exists(Path.Combine(d, "renamed_Copy_1.css")))
        page = Grid(page, "renamed_Copy_1.css", "cmdDeleteFile")
        ' Both remaining extra files are deleted in one post through their checkboxes.
        page = PostBack(page, "cmdDeleteFiles", Row(page, "lblFileName", "renamed.css") & "$chkChecked", "on", Row(page, "lblFileName", "pack.zip") & "$chkChecked", "on")
        Assert.Equal("Properties.xml,style.css,template.html", String.Join(",", Directory.GetFiles(d).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal)))
        ' The link is HTML-decoded because its query string arrives with &amp;.
        Dim link As String = WebUtility.HtmlDecode(Regex.Match(page, "href=""([^""]*DownloadProvider.aspx[^""]*style.css)""").Groups(1).Value)
        Assert.Equal("p{}", S.Client.GetStringAsync(link).Result)
        ' The same link, pointed at a path outside the template, must not return the site's
        ' configuration.
        Assert.DoesNotContain("<configuration", S.Client.GetAsync(Regex.Replace(link, "File=.*", "File=/web.config")).Result.Content.ReadAsStringAsync().Result)
    End Sub
End Class
