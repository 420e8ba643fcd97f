Imports System.Collections
Imports System.Collections.Generic
Imports System
Imports System.Data
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Xml.XPath
Imports DotNetNuke.Framework
Imports DotNetNuke.Services.Exceptions

Partial Class TemplateEditor
    Inherits Entities.Modules.PortalModuleBase

    ''' <summary>
    ''' Set from the "Template" query string in Page_Load on every request, before any postback
    ''' event handler runs. Every path this control builds (template.html, style.css, Properties.xml
    ''' and the file grid) is rooted in the folder of this name, so the handlers depend on Page_Load
    ''' having checked it first.
    ''' </summary>
    Private TemplateName As String

    ''' <summary>
    ''' Runs on every request. The HttpContext.Items flags make sure jQuery, the tooltip plugin and
    ''' the tooltip helper script are each emitted only once per request, even when several module
    ''' instances share one page.
    ''' </summary>
    Private Sub RegisterJavaScript()
        Try
            If HttpContext.Current.Items("DotNetNuke-JQuery") Is Nothing Then
                ' For jQuery 1.6 or later, the framework's own registration is requested. Older
                ' versions fall back to the jQuery.js web resource embedded with this control's
                ' type.
                If New Version(jQuery.Version) >= New Version(1, 6) Then
                    jQuery.RequestRegistration()
                Else
                    Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-JQuery", Page.ClientScript.GetWebResourceUrl(GetType(TemplateEditor), "jQuery.js"))
                End If
                HttpContext.Current.Items.Add("DotNetNuke-JQuery", "true")
            End If
            If Not Page.ClientScript.IsClientScriptBlockRegistered("clientScriptBlock") Then
                ' Defines the two confirm prompts used by the delete buttons. Each localized
                ' message is placed between double quotes inside a JavaScript string literal, and
                ' each function returns the user's choice as true or false.
                Dim clientScriptBlock As String = "<script language=""Javascript"" type=""text/javascript""> " & "function OnDeleteFileClick() { " & "var a = window.confirm(""" + Me.LocalizeString("ConfirmDeleteFile.Text") + """);" & "if(a) {return true;}else {return false;}};  " & "function OnDeleteFilesClick() { " & "var a = window.confirm(""" + Me.LocalizeString("ConfirmDeleteFiles.Text") + """);" & "if(a) {return true;}else {return false;}};</script>"
                Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "clientScriptBlock", clientScriptBlock)
            End If


            ''Tooltip Script
            If HttpContext.Current.Items("DotNetNuke-Tooltip") Is Nothing Then
                ' The plugin path is resolved relative to this control, so it works wherever the
                ' module is installed.
                Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-Tooltip", ResolveUrl("Resources/Tooltip/js/jquery.poshytip.min.js"))
                HttpContext.Current.Items.Add("DotNetNuke-Tooltip", "true")
            End If

            If HttpContext.Current.Items("DotNetNuke-Tooltip-FileManager-Script") Is Nothing Then
                ' CallFileManagerTip attaches poshytip tooltips to each element with class
                ' HasTooltip that has a title attribute; ItemDataBound puts an img tag in that
                ' title for image files. The startup script registered next calls it from
                ' pageLoad, which ASP.NET AJAX runs after every full or partial load, so tooltips
                ' and both dialogs are bound again after an UpdatePanel refresh. That script's key
                ' includes ModuleId, so each module instance registers its own copy.
                Dim scriptLiteral As String = "<script language=""javascript"" type=""text/javascript"">" & "function CallFileManagerTip() {$('.HasTooltip[title]').poshytip({className: 'tip-admin', showTimeout: 1, alignX: 'center', alignY: 'top', offsetY: 5,showTimeout :100}); };" & "</script>"
                Page.ClientScript.RegisterClientScriptBlock([GetType](), "DotNetNuke-Tooltip-FileManager-Script", scriptLiteral)
                HttpContext.Current.Items.Add("DotNetNuke-Tooltip-FileManager-Script", "true")
            End If

            ''Dialog script
            Page.ClientScript.RegisterStartupScript(Me.GetType, "DotNetNuke-pageLoad-" + Me.ModuleId.ToString, "function pageLoad() {" & _
                                                    "CallDotNetNukeLabel(); " & _
                                                    "  CallFileManagerTip(); " & _
                                                    "  $('.dialog').dialog({ autoOpen: false, width: 800, height: 530, minWidth: 500, minHeight: 400 });  " & _
                                                    " $('#template-dialog-link').click(function () { $('#template-dialog').dialog('open'); return false;});  " & _
                                                    " $('#style-dialog-link').click(function () { $('#style-dialog').dialog('open'); return false;}); " & _
                                                    " };", True)
            ' These stylesheets serve the tooltip theme and the dialog boxes opened by the
            ' pageLoad script, resolved from this control's folder.
            DotNetNuke.Framework.PageBase.RegisterStyleSheet(Page, Me.ControlPath + "Resources/Tooltip/Styles/Admin/Default-Admin/style.css")
            DotNetNuke.Framework.PageBase.RegisterStyleSheet(Page, Me.ControlPath + "Resources/Dialog/style.css")

        Catch exc As Exception
            ' Failures during setup go to the platform's module load exception handling, not to
            ' lblError as the file operations do.
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the editor fields from the selected template folder. Each of the three files is
    ''' optional, and a missing file leaves its field untouched.
    ''' </summary>
    Private Sub BindSettings()
        Try
            ' The default preview is the placeholder image served through Image.ashx at 200x200.
            ' It is replaced below only when Properties.xml names a screenshot file that exists.
            Me.imgTemplate.ImageUrl = ResolveUrl("Handlers/Image.ashx?Path=" & Server.UrlEncode(ResolveUrl("Resources/Images/place-holder.gif")) & "&PortalId=" & PortalId.ToString & "&ModuleId=" & ModuleId.ToString & "&Width=200&Height=200")
            'Template.html
            Dim templatePath As String = Server.MapPath(ResolveUrl("Templates/" & TemplateName & "/template.html"))
            ' The whole file is read into the text box; StreamReader detects the encoding from a
            ' byte order mark and otherwise reads UTF-8.
            If File.Exists(templatePath) Then
                Using txtReader As New StreamReader(templatePath)
                    txtTemplate.Text = txtReader.ReadToEnd
                End Using
            End If

            'Style.css
            Dim stylePath As String = Server.MapPath(ResolveUrl("Templates/" & TemplateName & "/style.css"))
            If File.Exists(stylePath) Then
                Using txtReader As New StreamReader(stylePath)
                    txtStyle.Text = txtReader.ReadToEnd
                End Using
            End If

            'Properties.xml
            Dim propertiesPath As String = Server.MapPath(ResolveUrl("Templates/" & TemplateName & "/Properties.xml"))
            If File.Exists(propertiesPath) Then
                Dim propDoc As New XmlDocument
                propDoc.Load(propertiesPath)
                ' Values are stored HtmlEncoded by SaveSettings and decoded here, so they
                ' round-trip. For example, "A & B" is saved with InnerText "A &amp; B" and read
                ' back as "A & B".
                If propDoc.OuterXml.Contains("Properties") Then
                    ' The root element must be named Properties. Each child element is read only
                    ' when present, so a partial file fills only the matching fields.
                    Dim propDocRoot As XmlNode = propDoc.SelectSingleNode("Properties")
                    If Not propDocRoot.SelectSingleNode("ReleaseDate") Is Nothing Then
                        txtReleaseDate.Text = Server.HtmlDecode(propDocRoot.SelectSingleNode("ReleaseDate").InnerText)
                    End If
                    If Not propDocRoot.SelectSingleNode("Description") Is Nothing Then
                        txtDescription.Text = Server.HtmlDecode(propDocRoot.SelectSingleNode("Description").InnerText)
                    End If
                    If Not propDocRoot.SelectSingleNode("Author") Is Nothing Then
                        txtAuthor.Text = Server.HtmlDecode(propDocRoot.SelectSingleNode("Author").InnerText)
                    End If
                    If Not propDocRoot.SelectSingleNode("Category") Is Nothing Then
                        txtCategory.Text = Server.HtmlDecode(propDocRoot.SelectSingleNode("Category").InnerText)
                    End If
                    If Not propDocRoot.SelectSingleNode("Email") Is Nothing Then
                        txtEmail.Text = Server.HtmlDecode(propDocRoot.SelectSingleNode("Email").InnerText)
                    End If
                    If Not propDocRoot.SelectSingleNode("Screenshot") Is Nothing Then
                        ' The Screenshot value is relative to the template folder. With template
                        ' "Blue" and Screenshot "shot.png", the path checked is ControlPath +
                        ' "Templates/Blue/shot.png". When that file exists, the same path is
                        ' URL-encoded into Image.ashx at 250x250.
                        If File.Exists(Server.MapPath(GetTemplateVirtualPath(TemplateName) & "/" & propDocRoot.SelectSingleNode("Screenshot").InnerText)) Then
                            Me.imgTemplate.ImageUrl = ResolveUrl("Handlers/Image.ashx?Path=" & Server.UrlEncode(GetTemplateVirtualPath(TemplateName) & "/" & propDocRoot.SelectSingleNode("Screenshot").InnerText) & "&PortalId=" & PortalId.ToString & "&ModuleId=" & ModuleId.ToString & "&Width=250&Height=250")
                        End If
                    End If
                End If
            End If

        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the editor fields back to disk. There is no Try here; cmdUpdate_Click catches any
    ''' failure. An empty text box leaves its file as it is rather than emptying it, while a
    ''' non-empty one replaces the file's whole content.
    ''' </summary>
    Private Sub SaveSettings()
        'Template.html
        If Not String.IsNullOrEmpty(txtTemplate.Text) Then
            Using objStream As New StreamWriter(Server.MapPath(ResolveUrl("Templates/" & TemplateName & "/template.html")))
                objStream.Write(txtTemplate.Text)
            End Using
        End If

        'Style.css
        If Not String.IsNullOrEmpty(txtStyle.Text) Then
            Using objStream As New StreamWriter(Server.MapPath(ResolveUrl("Templates/" & TemplateName & "/style.css")))
                objStream.Write(txtStyle.Text)
            End Using
        End If

        'Properties.xml
        Dim propertiesPath As String = Server.MapPath(ResolveUrl("Templates/" & TemplateName & "/Properties.xml"))
        ' Properties.xml is updated only if it already exists. Only elements that are already
        ' present are overwritten, missing ones are not created, and Screenshot is never changed
        ' here.
        If File.Exists(propertiesPath) Then
            Dim propDoc As New XmlDocument
            propDoc.Load(propertiesPath)

            Dim docRoot As XmlNode = propDoc.SelectSingleNode("Properties")

            ' Values are trimmed, then HtmlEncoded to pair with the HtmlDecode in BindSettings.
            If Not docRoot.SelectSingleNode("ReleaseDate") Is Nothing Then docRoot.SelectSingleNode("ReleaseDate").InnerText = Server.HtmlEncode(txtReleaseDate.Text.Trim)
            If Not docRoot.SelectSingleNode("Author") Is Nothing Then docRoot.SelectSingleNode("Author").InnerText = Server.HtmlEncode(txtAuthor.Text.Trim)
            If Not docRoot.SelectSingleNode("Category") Is Nothing Then docRoot.SelectSingleNode("Category").InnerText = Server.HtmlEncode(txtCategory.Text.Trim)
            If Not docRoot.SelectSingleNode("Description") Is Nothing Then docRoot.SelectSingleNode("Description").InnerText = Server.HtmlEncode(txtDescription.Text.Trim)
            If Not docRoot.SelectSingleNode("Email") Is Nothing Then docRoot.SelectSingleNode("Email").InnerText = Server.HtmlEncode(txtEmail.Text.Trim)

            ' The document is saved over the same file it was loaded from.
            propDoc.Save(propertiesPath)
        End If

    End Sub


#Region " File Manager"

    ''' <summary>
    ''' Copy and Cut only fill the session clipboard; nothing on disk changes until Paste.
    ''' </summary>
    Protected Sub cmdCopyFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCopyFiles.Click
        CopyFiles(False)
    End Sub

    Protected Sub cmdCutFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCutFiles.Click
        CopyFiles(True)
    End Sub

    Protected Sub cmdDeleteFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteFiles.Click
        ' DeleteFiles catches its own errors and resets the grid to its first page; BindGrid then
        ' reloads the listing from disk and clears lblError.
        Try
            DeleteFiles()
            BindGrid()
        Catch exc As Exception
            lblError.Text = exc.Message
        End Try
    End Sub

    Private Sub cmdNavFirst_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNavFirst.Click
        ' The first-page and previous-page handlers act only when the grid is not already on page
        ' 0, so a click at the start does not rebind. BindGrid also hides these buttons there.
        If gridFileManager.CurrentPageIndex <> 0 Then
            gridFileManager.CurrentPageIndex = 0
            BindGrid()
        End If
    End Sub

    Private Sub cmdNavLast_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNavLast.Click
        ' For example, with PageCount 3 and CurrentPageIndex 1, the test is 2 <> 3, so the grid
        ' jumps to index 2. On the last page, nothing happens.
        If gridFileManager.CurrentPageIndex + 1 <> gridFileManager.PageCount Then
            gridFileManager.CurrentPageIndex = gridFileManager.PageCount - 1
            BindGrid()
        End If
    End Sub

    Private Sub cmdNavNext_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNavNext.Click
        ' Moves forward one page unless the grid is already on the last one. For example, index 2
        ' of 3 pages gives 3 = 3, so there is no change.
        If gridFileManager.CurrentPageIndex + 1 <> gridFileManager.PageCount Then
            gridFileManager.CurrentPageIndex += 1
            BindGrid()
        End If
    End Sub

    Private Sub cmdNavPrevious_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNavPrevious.Click
        If gridFileManager.CurrentPageIndex <> 0 Then
            gridFileManager.CurrentPageIndex -= 1
            BindGrid()
        End If
    End Sub

    ''' <summary>
    ''' PasteFiles reads the clipboard that CopyFiles stored in Session, and the grid is rebound
    ''' afterwards so new files appear.
    ''' </summary>
    Protected Sub cmdPasteFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPasteFiles.Click
        PasteFiles()
        BindGrid()
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        ' Leaving edit mode before rebinding discards any rename in progress.
        Me.gridFileManager.EditItemIndex = -1
        Me.BindGrid()
    End Sub


    ''' <summary>
    ''' Collects the checked rows into a Hashtable keyed by each file's full physical path. The
    ''' value "1" marks an entry as a file, and PasteFiles treats "0" as a directory.
    ''' Session("copied") stores the negation of fCut, so it is True after Copy and False after Cut.
    ''' Each call replaces the whole clipboard.
    ''' </summary>
    Private Sub CopyFiles(ByVal fCut As Boolean)
        Try
            Dim chkbox As CheckBox
            Dim lblFileName As Label
            Dim objGrid As DataGridItem
            Dim objHashtable As New Hashtable
            Dim objValue As String
            For Each objGrid In gridFileManager.Items
                ' Rows without the checkbox control are skipped, not treated as errors.
                chkbox = TryCast(objGrid.FindControl("chkChecked"), CheckBox)
                If Not chkbox Is Nothing Then
                    If chkbox.Checked = True Then
                        lblFileName = TryCast(objGrid.FindControl("lblFileName"), Label)
                        objValue = "1"
                        ' Grid labels hold paths relative to the template folder, such as
                        ' "img\a.png", so combining them with the folder gives the full path used
                        ' as the key.
                        objHashtable.Add(Path.Combine(GetTemplatePhysicalPath(TemplateName), lblFileName.Text), objValue)
                    End If
                End If
            Next

            Session("copiedFiles") = objHashtable
            Session("copied") = Not fCut
            ShowBufferStatus()
        Catch exc As Exception
            lblError.Text = exc.Message
        End Try
    End Sub

    ''' <summary>
    ''' Shows how many entries the clipboard holds. Both session keys must be set; otherwise the
    ''' count stays "0" and the no-selection message appears. For example, three copied files give
    ''' "3 " followed by the ObjectsInMemory text.
    ''' </summary>
    Private Sub ShowBufferStatus()
        Dim ClipboardCount As String = "0"
        If Not Session("copiedFiles") Is Nothing AndAlso Not Session("copied") Is Nothing Then
            ClipboardCount = CType(Session("copiedFiles"), Hashtable).Count.ToString
        End If
        If ClipboardCount.Trim.Equals("0") Then
            lblError.Text = Me.LocalizeString("NoFilesSelectedForCopy.Text")
        Else
            lblError.Text = ClipboardCount + " " + Me.LocalizeString("ObjectsInMemory.Text")
        End If

    End Sub

    Private Sub ClearGrid()
        ' A fresh table with the grid's columns is bound, so the grid renders with no rows.
        Dim dtb As DataTable = Me.CreateDataSource
        dtb.Clear()
        gridFileManager.DataSource = dtb
        gridFileManager.DataBind()
    End Sub

    ''' <summary>
    ''' Deletes the file of each checked row. The first failure stops the loop and its message goes
    ''' to lblError, while files already deleted stay deleted. The grid returns to page 0 because
    ''' the listing may now have fewer pages.
    ''' </summary>
    Private Sub DeleteFiles()
        Try
            Dim objGrid As DataGridItem
            Dim chkbox As CheckBox
            Dim lblFileName As Label
            For Each objGrid In gridFileManager.Items
                chkbox = TryCast(objGrid.FindControl("chkChecked"), CheckBox)
                If Not chkbox Is Nothing Then
                    If chkbox.Checked = True Then
                        lblFileName = CType(objGrid.FindControl("lblFileName"), Label)
                        System.IO.File.Delete(Path.Combine(GetTemplatePhysicalPath(TemplateName), lblFileName.Text))
                    End If
                End If
            Next

            gridFileManager.EditItemIndex = -1
            gridFileManager.SelectedIndex = -1
            gridFileManager.CurrentPageIndex = 0
        Catch exc As Exception
            lblError.Text = exc.Message
        End Try
    End Sub

    Private Sub PasteFiles()
        Try
            Dim objCopiedItems As Hashtable
            Dim objDictionary As DictionaryEntry
            Dim fCut As Boolean
            ' Nothing happens unless both clipboard keys are present in Session.
            If Not Session("copiedFiles") Is Nothing AndAlso Not Session("copied") Is Nothing Then
                objCopiedItems = CType(Session("copiedFiles"), Hashtable)
                ' This holds Session("copied"), which CopyFiles sets to True for Copy and False
                ' for Cut.
                fCut = CBool(Session("copied"))
                For Each objDictionary In objCopiedItems
                    ' The value "0" marks a directory entry; any other integer marks a file. A
                    ' non-numeric value makes Integer.Parse throw, and the Catch below shows the
                    ' message.
                    If Integer.Parse(objDictionary.Value.ToString()) = 0 Then
                        System.IO.Directory.CreateDirectory(objDictionary.Key.ToString)
                        Utils.CopyDirectory(objDictionary.Key.ToString, objDictionary.Key.ToString, True)
                        If Not fCut Then
                            System.IO.Directory.Delete(objDictionary.Key.ToString, True)
                        End If
                    Else
                        Dim sSourceFile As String = objDictionary.Key.ToString()
                        ' The key serves as both source and destination, so the two paths start
                        ' out equal.
                        Dim sDestFile As String = objDictionary.Key.ToString()
                        If fCut Then
                            If sSourceFile = sDestFile Then
                                ' Picks the first free numbered name beside the original. For
                                ' example, "a.css" becomes "a_Copy_1.css", or "a_Copy_2.css" if
                                ' the first already exists. The loop runs until File.Exists is
                                ' false, so an existing file is never chosen.
                                Dim iCounter As Integer = 0
                                Dim strFilePath As String = String.Empty
                                Do
                                    iCounter = iCounter + 1
                                    strFilePath = Path.Combine(Path.GetDirectoryName(sDestFile), (Path.GetFileNameWithoutExtension(sDestFile) + ("_Copy_" + (Convert.ToString(iCounter) + Path.GetExtension(sDestFile)))))
                                Loop While File.Exists(strFilePath)
                                sDestFile = strFilePath
                            End If
                            File.Copy(sSourceFile, sDestFile, True)
                        Else
                            ' Equal source and destination paths leave nothing to move, so the
                            ' entry is skipped.
                            If sSourceFile = sDestFile Then
                                Continue For
                            End If
                            File.Move(sSourceFile, sDestFile)
                        End If
                    End If
                Next
            End If
        Catch exc As Exception
            ' Any failure stops the paste at that entry; files already handled stay as they are.
            lblError.Text = exc.Message
        End Try
    End Sub

    ''' <summary>
    ''' Returns a virtual path under this control's folder. An empty name gives the Templates root,
    ''' and "Blue" gives ControlPath + "Templates/Blue". BindSettings uses it to build the
    ''' screenshot URL.
    ''' </summary>
    Private Function GetTemplateVirtualPath(ByVal FolderName As String) As String
        If FolderName = "" Then
            Return ControlPath + "Templates"
        End If
        Return ControlPath + "Templates/" & FolderName
    End Function


    Private Function GetResPath(ByVal sFile As String) As String
        ' Builds the URL of a FileManager icon inside this control's images folder, for example
        ' "copy.png" or "extension/css.png".
        Return Me.ControlPath & "Resources/Images/FileManager/" & sFile
    End Function
    ''' <summary>
    ''' Reads the whole file at the given physical path into one string, then closes the reader.
    ''' </summary>
    Private Function EditorGetFileStream(ByVal sFilePath As String) As String
        Dim objStreamReader As StreamReader
        objStreamReader = New StreamReader(sFilePath)
        Dim strContents As String = objStreamReader.ReadToEnd()
        objStreamReader.Close()
        Return strContents
    End Function

    ''' <summary>
    ''' Returns the physical folder for a template, joined with a backslash. For example, "Blue"
    ''' gives MapPath(ControlPath) &amp; "Templates\Blue". An empty name gives the Templates folder
    ''' itself, which Page_Load uses as the containment base.
    ''' </summary>
    Private Function GetTemplatePhysicalPath(ByVal FolderName As String) As String
        Return Server.MapPath(ControlPath) & "Templates\" & FolderName
    End Function

    ''' <summary>
    ''' Reports whether targetPath lies strictly inside basePath after GetFullPath resolves any ".."
    ''' segments. Appending a separator to the base stops sibling prefixes from matching. With base
    ''' "C:\s\Templates": "C:\s\Templates\Blue" is true, "C:\s\Templates" itself is false because it
    ''' is not longer, "C:\s\TemplatesX" is false, and "C:\s\Templates\..\Web.config" resolves
    ''' outside and is false. The comparison ignores case, and any exception from path parsing gives
    ''' False.
    ''' </summary>
    Private Function IsPathInside(ByVal basePath As String, ByVal targetPath As String) As Boolean
        Try
            Dim fullBase As String = Path.GetFullPath(basePath).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim fullTarget As String = Path.GetFullPath(targetPath)
            Return fullTarget.Length > fullBase.Length AndAlso fullTarget.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The link path is appended as the File query value after DownloadProvider.aspx in this
    ''' control's folder.
    ''' </summary>
    Public Function GetDownloadPath(ByVal sLinkPath As String) As String
        Return Path.Combine(Me.ControlPath, "DownloadProvider.aspx") + "?File=" + sLinkPath
    End Function


    ''' <summary>
    ''' Turns a physical path into a site-relative URL by removing the application's physical root
    ''' and flipping backslashes. For example, with root "C:\site\" and file
    ''' "C:\site\Modules\T\a.png", the result is "/Modules/T/a.png". Under an application path
    ''' "/app", the result becomes "/app/Modules/T/a.png". Replace is case-sensitive and removes
    ''' every occurrence of the root.
    ''' </summary>
    Private Function TranslatePhysicalPath(ByVal sPhysicalPath As String) As String
        Dim strVirtualRoot As String = HttpContext.Current.Request.PhysicalApplicationPath.TrimEnd(New Char() {"\"c, "/"c})
        Dim strLinkUrl As String = sPhysicalPath.Replace(strVirtualRoot, String.Empty).Replace("\"c, "/"c)
        If Not (Me.Page.Request.ApplicationPath = "/") Then
            Return Me.Page.Request.ApplicationPath + strLinkUrl
        End If
        Return strLinkUrl
    End Function

    ''' <summary>
    ''' Maps a file extension to a syntax name. The extension is lowercased before matching, and any
    ''' extension not listed returns an empty string, which ItemCommand treats as not editable.
    ''' </summary>
    Private Function MapFileTypeToSyntax(ByVal sFileExtension As String) As String
        Select Case sFileExtension.ToLower
            Case ".aspx", ".ascx"
                Return "asp"
            Case ".bf", ".b"
                Return "brainfuck"
            Case ".c"
                Return "c"
            Case ".cs"
                Return "cs"
            Case ".cfc"
                Return "coldfusion"
            Case ".cpp", ".h", ".cc"
                Return "cpp"
            Case ".css"
                Return "css"
            Case ".html", ".htm"
                Return "html"
            Case ".js"
                Return "js"
            Case ".pas"
                Return "pas"
            Case ".pl", ".pm"
                Return "perl"
            Case ".php", ".php2", ".php3", ".php4", ".php5", ".mod"
                Return "php"
            Case ".py"
                Return "python"
            Case ".ruby"
                Return "ruby"
            Case ".sql", ".tsql", ".SqlDataProvider"
                Return "tsql"
            Case ".txt", ".csi"
                Return "txt"
            Case ".vb"
                Return "vb"
            Case ".xml", ".xsd", ".resx", ".config", ".dnn", ".vstemplate"
                Return "xml"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Defines the grid's row shape: filename (path relative to the template folder), linkpath (a
    ''' site URL), size in KB, type (1 for files), and Date as an MM/dd/yyyy string.
    ''' </summary>
    Private Function CreateDataSource() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("filename", GetType(System.String))
        dt.Columns.Add("linkpath", GetType(System.String))
        dt.Columns.Add("size", GetType(System.Decimal))
        dt.Columns.Add("type", GetType(System.Int32))
        dt.Columns.Add("Date", GetType(System.String))
        Return dt
    End Function

    ''' <summary>
    ''' Walks the folder recursively and adds one row per file, then descends into each subfolder
    ''' whose path does not end in ".svn". SpaceUsed is passed ByRef, so every level adds to the
    ''' same running total.
    ''' </summary>
    Private Sub ListFiles(ByVal Path As System.String, ByRef table As System.Data.DataTable, ByRef SpaceUsed As Integer)
        Dim objDirInfo As DirectoryInfo
        Dim objSubs As String()
        Dim objSub As String
        Dim objFile As FileInfo
        Dim objFiles As FileInfo()
        Dim objRow As DataRow
        Dim FileName As String
        Dim size As String
        objDirInfo = New DirectoryInfo(Path)
        objFiles = objDirInfo.GetFiles()
        objSubs = Directory.GetDirectories(Path)
        If objFiles.Length <> 0 OrElse objSubs.Length <> 0 Then
            For Each objFile In objFiles
                objRow = table.NewRow
                ' Strips the template root to leave a relative name with a leading separator,
                ' which Remove then drops. For example, "C:\T\Blue\img\a.png" under root
                ' "C:\T\Blue" becomes "\img\a.png" and then "img\a.png".
                FileName = objFile.FullName.Replace(IO.Path.GetFullPath(GetTemplatePhysicalPath(TemplateName)), "")
                FileName = FileName.Remove(0, 1)

                objRow("filename") = FileName
                objRow("linkpath") = TranslatePhysicalPath(objFile.FullName)
                ' The size is in KB and cut to at least four characters, keeping the whole integer
                ' part. For example, 1500 bytes gives "1.46484375", stored as "1.46". 123456 bytes
                ' gives "120.5625", stored as "120.". 2048 bytes gives "2", which is short enough
                ' to keep as is.
                size = Decimal.Divide(objFile.Length, 1024).ToString
                If size.Length < 5 Then
                    objRow("size") = size
                Else
                    objRow("size") = size.Substring(0, Math.Max(4, size.Split("."c)(0).Length))
                End If
                ' Each file's KB share is added as a Double, and CInt rounds the running total to
                ' a whole number at every step. For example, a total of 10 plus a 1500-byte file
                ' gives CInt(11.46) = 11.
                SpaceUsed = CInt(SpaceUsed + CInt(objFile.Length) / 1024)
                objRow("type") = "1"
                ' In a custom format, "/" is replaced by the current culture's date separator.
                objRow("Date") = objFile.LastWriteTime.ToString("MM/dd/yyyy")
                table.Rows.Add(objRow)
            Next
            For Each objSub In objSubs
                If Not objSub.EndsWith(".svn") Then
                    Me.ListFiles(objSub, table, SpaceUsed)
                End If
            Next
        Else
            ' For an empty folder, the labels are cleared, but BindGrid sets both labels again
            ' after ListFiles returns.
            lblCounter.Text = String.Empty
            lblSpaceUsed.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the listing from disk on each call. It clears edit and selection state, rebinds the
    ''' grid, shows only the paging buttons that can move, and refreshes the page counter and
    ''' space-used labels. Callers that want edit mode must set EditItemIndex again after calling
    ''' it.
    ''' </summary>
    Private Sub BindGrid()
        Me.gridFileManager.EditItemIndex = -1
        Me.gridFileManager.SelectedIndex = -1
        Dim SpaceUsed As Integer = 0
        Dim dt As DataTable = Me.CreateDataSource
        Me.ListFiles(Me.GetTemplatePhysicalPath(TemplateName), dt, SpaceUsed)
        Me.gridFileManager.DataSource = dt
        gridFileManager.DataBind()
        Me.cmdNavNext.Visible = True
        Me.cmdNavLast.Visible = True
        Me.cmdNavPrevious.Visible = True
        Me.cmdNavFirst.Visible = True
        ' On the last page, Next and Last are hidden, and on a single page all four buttons are
        ' hidden. For example, with 3 pages, index 1 shows all four buttons, index 2 hides Next
        ' and Last, and index 0 hides First and Previous.
        If (Me.gridFileManager.CurrentPageIndex + 1) = Me.gridFileManager.PageCount Then
            Me.cmdNavNext.Visible = False
            Me.cmdNavLast.Visible = False
            If (Me.gridFileManager.CurrentPageIndex = 0) Then
                Me.cmdNavPrevious.Visible = False
                Me.cmdNavFirst.Visible = False

            End If

        Else
            If (Me.gridFileManager.CurrentPageIndex = 0) Then
                Me.cmdNavPrevious.Visible = False
                Me.cmdNavFirst.Visible = False
            End If
        End If
        ' Clearing lblError here means a message set earlier in the same postback is lost if
        ' BindGrid runs after it.
        lblError.Text = String.Empty
        Dim format As String = Me.LocalizeString("lblCounter.Text")
        If format IsNot Nothing Then
            ' The format receives the 1-based page as {0} and the page count as {1}. For example,
            ' index 1 of 3 pages passes 2 and "3".
            lblCounter.Text = String.Format(format, Me.gridFileManager.CurrentPageIndex + 1, Me.gridFileManager.PageCount.ToString)
        Else
            lblCounter.Text = ""
        End If
        ' SpaceUsed is the rounded KB total from ListFiles, shown with a " Kb" suffix.
        lblSpaceUsed.Text = Me.LocalizeString("lblSpaceUsed.Text") + SpaceUsed.ToString + " Kb"

    End Sub



    Protected Sub gridFileManager_CancelCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridFileManager.CancelCommand
        gridFileManager.EditItemIndex = -1
        BindGrid()
    End Sub

    ''' <summary>
    ''' Deletes the file named on the clicked row and returns to page 0. BindGrid runs even after a
    ''' failure, so the grid always reflects what is on disk.
    ''' </summary>
    Private Sub gridFileManager_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridFileManager.DeleteCommand
        Try
            Dim lblFileName As Label = TryCast(e.Item.FindControl("lblFileName"), Label)
            System.IO.File.Delete(Path.Combine(Me.GetTemplatePhysicalPath(TemplateName), lblFileName.Text))
            gridFileManager.CurrentPageIndex = 0
        Catch exc As Exception
            lblError.Text = exc.Message
        End Try
        BindGrid()
    End Sub

    ''' <summary>
    ''' An empty name leaves edit mode off. Otherwise the row is selected and put into edit mode,
    ''' and its name is saved in ViewState for UpdateCommand. BindGrid clears EditItemIndex, so it
    ''' is set again and DataBind reruns on the data source BindGrid just attached.
    ''' </summary>
    Protected Sub gridFileManager_EditCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridFileManager.EditCommand
        Dim lblFileName As Label = TryCast(e.Item.FindControl("lblFileName"), Label)
        If lblFileName.Text.Trim.Length = 0 Then
            gridFileManager.EditItemIndex = -1
        Else
            gridFileManager.SelectedIndex = e.Item.ItemIndex
            gridFileManager.EditItemIndex = e.Item.ItemIndex
            ViewState("Slider_LastEditFileName") = lblFileName.Text

            BindGrid()
            gridFileManager.EditItemIndex = e.Item.ItemIndex
            gridFileManager.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' DataGrid raises ItemCommand for every command button, including Edit, Update, Delete and
    ''' Cancel, before the matching specific event. The previous Slider_CurrentFileName is read
    ''' before being replaced, so fEditFile is true only for an Edit whose new path differs from
    ''' that stored value.
    ''' </summary>
    Protected Sub gridFileManager_ItemCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridFileManager.ItemCommand
        Me.gridFileManager.SelectedIndex = e.Item.ItemIndex
        Dim strCurrentFile As String = String.Empty
        If Not Me.ViewState("Slider_CurrentFileName") Is Nothing Then
            strCurrentFile = Me.ViewState("Slider_CurrentFileName").ToString
        End If
        Me.ViewState.Remove("Slider_CurrentFileName")
        Me.ViewState.Remove("Slider_CurrentFilePath")
        Dim strCurrentName As String = String.Empty
        Dim strCurrentFilePath As String = String.Empty
        ' The name comes from the label on a selected row or from the text box on a row in edit
        ' mode. Other item types leave it empty, so the path falls back to the template folder.
        If (e.Item.ItemType = ListItemType.SelectedItem) Then
            Dim lblFileName As Label = TryCast(e.Item.FindControl("lblFileName"), Label)
            strCurrentName = lblFileName.Text
        ElseIf (e.Item.ItemType = ListItemType.EditItem) Then
            Dim txtEditFileName As TextBox = TryCast(e.Item.FindControl("txtEditName"), TextBox)
            strCurrentName = txtEditFileName.Text
        End If
        strCurrentFilePath = Path.Combine(Me.GetTemplatePhysicalPath(TemplateName), strCurrentName)
        Me.ViewState("Slider_CurrentFileName") = strCurrentName
        Me.ViewState("Slider_CurrentFilePath") = strCurrentFilePath
        Dim fEditFile As Boolean = False
        If (e.CommandName = "Edit") AndAlso (strCurrentFile <> strCurrentFilePath) Then
            fEditFile = True
        End If
        Dim strExtension As String = System.IO.Path.GetExtension(strCurrentName).ToLower
        Dim sMappedFileType As String = Me.MapFileTypeToSyntax(strExtension)
        ' The state is "editable" when MapFileTypeToSyntax knows the extension and "noteditable"
        ' otherwise. The common image extensions override either to "image".
        Dim strCurrentState As String = CStr(IIf(sMappedFileType <> String.Empty, "editable", "noteditable"))
        If strExtension <> "" AndAlso (strExtension = ".png" OrElse strExtension = ".jpg" OrElse strExtension = ".jpeg" OrElse strExtension = ".gif" OrElse strExtension = ".tif" OrElse strExtension = ".bmp") Then
            strCurrentState = "image"
        End If
        If ((e.CommandName = "Select") OrElse fEditFile) Then
            ' Leaves edit mode before acting on a Select, so the grid shows plain rows again.
            If (gridFileManager.EditItemIndex <> -1) Then
                gridFileManager.EditItemIndex = -1
                BindGrid()
            End If
            Select Case strCurrentState
                Case "image"
                    Return
                Case "noteditable"
                    lblError.Text = Me.LocalizeString("NotSupportedFileFormat.Text")
                Case "editable"
                    Dim strStream As String = EditorGetFileStream(strCurrentFilePath)
            End Select
        ElseIf (e.CommandName = "Edit") Then
            If (strCurrentState = "editable") Then
            End If
        ElseIf (e.CommandName = "Update") Then
            If (strCurrentState = "editable") Then
            End If
        ElseIf (e.CommandName = "Unzip") Then
            ' Extracts the clicked zip file into the template folder itself, passing a
            ' comma-separated extension list, then rebinds so the extracted files appear.
            Utils.UnZipFiles((System.IO.Path.Combine(GetTemplatePhysicalPath(TemplateName), strCurrentName)), Me.GetTemplatePhysicalPath(TemplateName), "jpg,jpeg,gif,png,css,xml,xsl,html,htm", String.Empty, False)
            BindGrid()
        End If
    End Sub

    ''' <summary>
    ''' Runs once per bound row and sets its icon, image tooltip, button tooltips and images. The
    ''' Unzip button is shown only for .zip files.
    ''' </summary>
    Protected Sub gridFileManager_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridFileManager.ItemDataBound
        If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem OrElse e.Item.ItemType = ListItemType.EditItem OrElse e.Item.ItemType = ListItemType.SelectedItem Then
            ' The lowercased name is used for the extension and the physical path, while the label
            ' below keeps the original case.
            Dim strFileName As String = DataBinder.Eval(e.Item.DataItem, "filename", "{0}").Trim.ToLower
            Dim strCurrentState As String = String.Empty
            Dim strExtension As String = System.IO.Path.GetExtension(strFileName)
            strCurrentState = ""
            Dim strPhysicalPath As String = Path.Combine(Me.GetTemplatePhysicalPath(TemplateName), strFileName)
            If strExtension <> "" AndAlso (strExtension = ".png" OrElse strExtension = ".jpg" OrElse strExtension = ".jpeg" OrElse strExtension = ".gif" OrElse strExtension = ".tif" OrElse strExtension = ".bmp") Then
                strCurrentState = "image"
            End If
            Dim imgFileName As Image = TryCast(e.Item.FindControl("imgFileName"), Image)
            If Not imgFileName Is Nothing AndAlso strExtension <> "" Then
                ' The icon comes from the extension without its dot. For example, ".css" uses
                ' "extension/css.png" in the FileManager images folder. Files without an extension
                ' keep the icon set in the markup.
                imgFileName.ImageUrl = Me.GetResPath("extension/" & strExtension.Remove(0, 1) + ".png")
            End If
            Dim lblFileName As Label = TryCast(e.Item.FindControl("lblFileName"), Label)
            If Not lblFileName Is Nothing Then
                lblFileName.Text = DataBinder.Eval(e.Item.DataItem, "filename").ToString
                If (strCurrentState = "image") Then
                    ' The Title holds an img tag pointing at the file's URL, which the poshytip
                    ' script shows as an image preview on hover.
                    lblFileName.Attributes.Add("Title", ("<img src='" + (Me.TranslatePhysicalPath(strPhysicalPath) + "' />")))
                End If
            End If
            Dim rename As LinkButton = TryCast(e.Item.FindControl("cmdRenameFile"), LinkButton)
            If Not rename Is Nothing Then
                rename.ToolTip = Me.LocalizeString("cmdRenameFile.Text")
            End If
            Dim update As LinkButton = TryCast(e.Item.FindControl("cmdUpdateFile"), LinkButton)
            If Not update Is Nothing Then
                update.ToolTip = Me.LocalizeString("cmdUpdateFile.Text")
            End If
            Dim delete As LinkButton = TryCast(e.Item.FindControl("cmdDeleteFile"), LinkButton)
            If Not delete Is Nothing Then
                delete.ToolTip = Me.LocalizeString("cmdDeleteFile.Text")
            End If
            Dim cmdUnzipFile As LinkButton = TryCast(e.Item.FindControl("cmdUnzipFile"), LinkButton)
            If Not cmdUnzipFile Is Nothing Then
                cmdUnzipFile.ToolTip = Me.LocalizeString("cmdUnzipFile.Text")
            End If
            Dim imgUnzipFile As Image = TryCast(e.Item.FindControl("imgUnzipFile"), Image)
            If Not imgUnzipFile Is Nothing Then
                imgUnzipFile.ImageUrl = Me.GetResPath("unzipfile.gif")
            End If
            Dim imgRenameFile As Image = TryCast(e.Item.FindControl("imgRenameFile"), Image)
            If Not imgRenameFile Is Nothing Then
                imgRenameFile.ImageUrl = Me.GetResPath("renamefile.gif")
            End If
            Dim imgUpdateFile As Image = TryCast(e.Item.FindControl("imgUpdateFile"), Image)
            If Not imgUpdateFile Is Nothing Then
                imgUpdateFile.ImageUrl = Me.GetResPath("ok.gif")
            End If
            Dim imgCancelFile As Image = TryCast(e.Item.FindControl("imgCancelFile"), Image)
            If Not imgCancelFile Is Nothing Then
                imgCancelFile.ImageUrl = Me.GetResPath("cancelfile.gif")
            End If
            Dim imgDownloadFile As Image = TryCast(e.Item.FindControl("imgDownloadFile"), Image)
            If Not imgDownloadFile Is Nothing Then
                imgDownloadFile.ImageUrl = GetResPath("downloadFile.png")
                imgDownloadFile.AlternateText = LocalizeString("imgDownloadFile.Text")
            End If
            Dim imgDeleteFile As Image = TryCast(e.Item.FindControl("imgDeleteFile"), Image)
            If Not imgDeleteFile Is Nothing Then
                imgDeleteFile.ImageUrl = Me.GetResPath("deletefile.png")
            End If
            cmdUnzipFile.Visible = False
            ' Matching ".zip" makes the Unzip button visible.
            Select Case strExtension.ToLower
                Case ".zip"
                    cmdUnzipFile.Visible = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Leaves edit mode and moves to the requested page, then rebinds, since DataGrid does not
    ''' change pages on its own.
    ''' </summary>
    Private Sub gridFileManager_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridFileManager.PageIndexChanged
        gridFileManager.EditItemIndex = -1
        gridFileManager.CurrentPageIndex = 0
        gridFileManager.CurrentPageIndex = e.NewPageIndex
        BindGrid()
    End Sub

    ''' <summary>
    ''' Renames the file being edited, inside the template folder. An empty new name, an unchanged
    ''' name, or a target outside the folder just leaves edit mode. Any IO error, for example an
    ''' existing target, appears in lblError.
    ''' </summary>
    Protected Sub gridFileManager_UpdateCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridFileManager.UpdateCommand
        Try
            Dim txtEditFileName As TextBox = TryCast(e.Item.FindControl("txtEditName"), TextBox)
            ' GetFileName keeps only the last path segment of the name saved by EditCommand. For
            ' example, "img\a.png" gives "a.png".
            Dim strOldFileName As String = Path.GetFileName(Me.ViewState("Slider_LastEditFileName").ToString)
            Dim strNewFileName As String = txtEditFileName.Text.Trim
            If (strNewFileName.Length = 0) Then
                If (strOldFileName.Length > 0) Then
                    txtEditFileName.Text = strOldFileName
                End If
                gridFileManager.EditItemIndex = -1
                BindGrid()
                Return
            End If
            ' IsPathInside rejects names that resolve outside the template folder. For example,
            ' "..\x.css" resolves to the parent folder and is refused.
            If (strOldFileName = strNewFileName) OrElse Not IsPathInside(Me.GetTemplatePhysicalPath(TemplateName), Path.Combine(Me.GetTemplatePhysicalPath(TemplateName), strNewFileName)) Then
                gridFileManager.EditItemIndex = -1
                BindGrid()
                Return
            End If
            System.IO.File.Move(Path.Combine(Me.GetTemplatePhysicalPath(TemplateName), strOldFileName), Path.Combine(Me.GetTemplatePhysicalPath(TemplateName), strNewFileName))
            ' Deleting the old path after a successful Move finds no file there, and File.Delete
            ' does not throw for a missing file.
            System.IO.File.Delete(Path.Combine(Me.GetTemplatePhysicalPath(TemplateName), strOldFileName))
            gridFileManager.EditItemIndex = -1
            BindGrid()
        Catch exc As Exception
            lblError.Text = exc.Message

        End Try
    End Sub

#End Region


    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            ' Injects a style rule that highlights this section's tab in the control panel, using
            ' an icon path resolved from this control.
            Me.ActiveTab.Text = "<style type=""text/css"">div.DreamSlider-cotrolpanel ul.Tabs #li3 a {background: url(" & ResolveUrl("Resources/Images/ControlPanel/icon_templates32_hover.png") & ") no-repeat 50% 23%;}</style>"

            ' The upload button is registered as a full-postback control because file inputs are
            ' not sent during ASP.NET AJAX partial postbacks.
            If Framework.AJAX.IsInstalled Then
                Framework.AJAX.RegisterScriptManager()
                Framework.AJAX.RegisterPostBackControl(cmdUploadFile)
            End If
            ' Icons and captions are set only on the first request.
            If Not Page.IsPostBack Then
                ''File Manager

                imgRefresh.ImageUrl = Me.GetResPath("refresh.png")
                imgCopyFiles.ImageUrl = Me.GetResPath("copy.png")
                imgPasteFiles.ImageUrl = Me.GetResPath("paste.png")
                imgCutFiles.ImageUrl = Me.GetResPath("cut.png")
                imgDeleteFiles.ImageUrl = Me.GetResPath("delete.png")
                cmdUploadFile.ImageUrl = Me.GetResPath("uploadfile.gif")
                Me.cmdNavFirst.ImageUrl = Me.GetResPath("navigatefirst.png")
                Me.cmdNavPrevious.ImageUrl = Me.GetResPath("navigateprev.png")
                Me.cmdNavNext.ImageUrl = Me.GetResPath("navigatenext.png")
                Me.cmdNavLast.ImageUrl = Me.GetResPath("navigatelast.png")
                imgRefresh.AlternateText = Me.LocalizeString("imgRefresh.Text")
                imgCopyFiles.AlternateText = Me.LocalizeString("imgCopyFiles.Text")
                imgPasteFiles.AlternateText = Me.LocalizeString("imgPasteFiles.Text")
                imgCutFiles.AlternateText = Me.LocalizeString("imgCutFiles.Text")
                imgDeleteFiles.AlternateText = Me.LocalizeString("imgDeleteFiles.Text")

                cmdUploadFile.AlternateText = Me.LocalizeString("cmdUploadFile.Text")
                lblUploadFile.Text = Me.LocalizeString("lblUploadFile.Text")
                lblRefresh.Text = Me.LocalizeString("imgRefresh.Text")
                lblCopyFiles.Text = Me.LocalizeString("imgCopyFiles.Text")
                lblPasteFiles.Text = Me.LocalizeString("imgPasteFiles.Text")
                lblCutFiles.Text = Me.LocalizeString("imgCutFiles.Text")
                lblDeleteFiles.Text = Me.LocalizeString("imgDeleteFiles.Text")

            End If
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The template name is accepted only if its folder resolves strictly inside the
            ' Templates folder. For example, "Blue" passes, while "..\..\x" and an empty value
            ' fail. Any other request, including one without the parameter, is redirected back to
            ' the template list.
            If Not Request.QueryString("Template") Is Nothing AndAlso IsPathInside(GetTemplatePhysicalPath(""), GetTemplatePhysicalPath(Request.QueryString("Template"))) Then
                TemplateName = Request.QueryString("Template")
            Else
                ' Passing True ends the current response after the redirect is sent.
                Response.Redirect(EditUrl("adminctl", "Templates", "ControlPanel"), True)

            End If
            ' These run on every request, including postbacks.
            Me.txtName.Text = TemplateName
            Me.imgReleaseDate.ImageUrl = ResolveUrl("Resources/Images/calendar.gif")
            cmdReleaseDate.NavigateUrl = DotNetNuke.Common.Utilities.Calendar.InvokePopupCal(txtReleaseDate)

            RegisterJavaScript()

            ' Files are read and bound only on the first request. Later postbacks keep the text
            ' boxes and grid from ViewState, so unsaved edits survive, and handlers rebind
            ' explicitly when needed.
            If Not Page.IsPostBack Then
                BindSettings()
                BindGrid()
            End If
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Protected Sub cmdReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReturn.Click
        Try
            Response.Redirect(Me.EditUrl("adminctl", "Templates", "ControlPanel"), True)
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Any error from SaveSettings reaches the platform's module exception handling.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        Try
            SaveSettings()
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Handles every posted file input and skips empty ones. Only the listed extensions are saved,
    ''' compared in lowercase. Each file goes into the template folder and overwrites any file of
    ''' the same name.
    ''' </summary>
    Protected Sub cmdUploadFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUploadFile.Click
        Dim objUploadFile As HttpPostedFile
        Dim strExtension As String
        For i As Integer = 0 To Request.Files.Count - 1
            If Request.Files(i).FileName.Trim.Length > 0 Then
                objUploadFile = Request.Files(i)
                strExtension = Path.GetExtension(objUploadFile.FileName).ToLower
                If ((Not objUploadFile Is Nothing) AndAlso (objUploadFile.FileName.Length > 0) AndAlso ((strExtension = ".jpg") Or (strExtension = ".jpeg") Or (strExtension = ".png") Or (strExtension = ".gif") Or (strExtension = ".zip") Or (strExtension = ".css") Or (strExtension = ".xml") Or (strExtension = ".htm") Or (strExtension = ".html") Or (strExtension = ".js"))) Then
                    ' GetFileName strips any client-side directory from the posted name. For
                    ' example, "C:\pics\a.png" becomes "a.png".
                    objUploadFile.SaveAs(Path.Combine(Me.GetTemplatePhysicalPath(TemplateName), Path.GetFileName(objUploadFile.FileName)))
                End If
            End If
        Next

        ' Reloads all editor fields from disk, so text-box edits not yet saved are replaced by the
        ' files' current contents.
        BindSettings()
        BindGrid()
    End Sub

End Class
