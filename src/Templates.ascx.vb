' Manages a folder of slider templates under the control's Templates directory: it lists them with
' metadata read from each folder's Properties.xml, filters them by category, and runs delete,
' edit, clone, export, apply and import actions on them. On the first request, and after every
' list command, import or category change, BindTemplatesDataList rebuilds both the category
' drop-down and the template list by rescanning the file system. Each bound row carries an
' "index|name" command argument. dlTemplates_OnItemCommand splits that argument, uses
' IsTemplateFolder to check that the name resolves to a direct child of the templates directory,
' runs the matching action and rebinds. Apply copies values from a template's Properties.xml into
' the current module's stored Settings XML through SlideController. Delete first scans every
' stored module setting for a module that still names the template.
#Region " Namespaces "
#Region " Imports "

Imports System.Web
Imports System.IO
Imports System.Collections.Generic

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities
Imports DotNetNuke.Security
Imports DotNetNuke.UI
Imports DotNetNuke.Web.UI
Imports DotNetNuke.Entities.Portals

#End Region
#End Region

Partial Public Class Templates
    Inherits Entities.Modules.PortalModuleBase

#Region " Private Members "

    ''' <summary>
    ''' Builds one TemplateInfo per subdirectory of the templates folder and collects the distinct
    ''' non-empty categories in the order first seen. It refills ddlCategory and binds dlTemplates
    ''' to either every template or only those whose Category equals FilterCategory. An empty
    ''' FilterCategory means no filter. If the templates folder does not exist, neither control is
    ''' touched.
    ''' </summary>
    Private Sub BindTemplatesDataList(ByVal FilterCategory As String)
        ' Passing an empty folder name yields the Templates folder itself, so each subdirectory
        ' found here is one template.
        Dim Dir As New DirectoryInfo(GetTemplatePhysicalPath(""))
        If Dir.Exists Then
            Dim SubDirectories() As DirectoryInfo = Dir.GetDirectories()
            Dim TemplatesInfo As New List(Of TemplateInfo)
            Dim CategoryList As New List(Of String)
            For Each subdir As DirectoryInfo In SubDirectories

                Dim templateInformation As New TemplateInfo
                templateInformation.TemplateName = subdir.Name
                ' This placeholder stays when there is no Properties.xml, no Screenshot node, or
                ' the named screenshot file does not exist.
                templateInformation.Screenshot = ResolveUrl("Resources/Images/place-holder.gif")

                Dim filepath As String = GetTemplatePhysicalPath(subdir.Name) & "\Properties.xml"
                If IO.File.Exists(filepath) Then
                    Dim objDoc As XmlDocument
                    Dim nodeProperties As XmlNode
                    Dim category As String

                    Try
                        objDoc = New XmlDocument
                        ' With no resolver, loading does not fetch external resources such as DTDs
                        ' referenced by the template's XML.
                        objDoc.XmlResolver = Nothing
                        objDoc.Load(filepath)

                        ' This is a plain text search over the whole document. If the root element
                        ' is not named Properties, nodeProperties is Nothing, and the next line
                        ' throws into the Catch below. The template is still listed with whatever
                        ' fields were already set.
                        If objDoc.OuterXml.Contains("Properties") Then
                            nodeProperties = objDoc.SelectSingleNode("Properties")
                            If Not nodeProperties.SelectSingleNode("ReleaseDate") Is Nothing Then templateInformation.ReleaseDate = nodeProperties.SelectSingleNode("ReleaseDate").InnerText
                            If Not nodeProperties.SelectSingleNode("Description") Is Nothing Then templateInformation.Description = nodeProperties.SelectSingleNode("Description").InnerText
                            If Not nodeProperties.SelectSingleNode("Author") Is Nothing Then templateInformation.Author = nodeProperties.SelectSingleNode("Author").InnerText
                            ' A missing Category node gives an empty category, which is kept out
                            ' of the drop-down list by the next line.
                            If Not nodeProperties.SelectSingleNode("Category") Is Nothing Then category = nodeProperties.SelectSingleNode("Category").InnerText Else category = String.Empty
                            ' List.Contains compares strings exactly, so "Dark" and "dark" become
                            ' two separate drop-down entries.
                            If category.Length > 0 AndAlso Not CategoryList.Contains(category) Then CategoryList.Add(category)
                            If Not nodeProperties.SelectSingleNode("Category") Is Nothing Then templateInformation.Category = nodeProperties.SelectSingleNode("Category").InnerText
                            If Not nodeProperties.SelectSingleNode("Email") Is Nothing Then templateInformation.Email = nodeProperties.SelectSingleNode("Email").InnerText
                            If Not nodeProperties.SelectSingleNode("Screenshot") Is Nothing Then
                                ' The Screenshot value is a file name relative to the template
                                ' folder. It is mapped to a physical path only to test that the
                                ' file exists, and it is stored as a virtual path.
                                If IO.File.Exists(Server.MapPath(GetTemplateVirtualPath(subdir.Name) & "/" & nodeProperties.SelectSingleNode("Screenshot").InnerText)) Then
                                    templateInformation.Screenshot = GetTemplateVirtualPath(subdir.Name) & "/" & nodeProperties.SelectSingleNode("Screenshot").InnerText
                                End If
                            End If
                        End If

                    Catch exc As Exception
                        ' A Properties.xml that fails to load or parse is reported here, and the
                        ' loop goes on. The template is still added below with the folder name and
                        ' the placeholder image.
                        Exceptions.ProcessModuleLoadException(Me, exc)
                    End Try

                End If
                TemplatesInfo.Add(templateInformation)
            Next

            'Create list of available categories
            ddlCategory.Items.Clear()
            ' The all-categories entry has an empty value, which matches the empty FilterCategory
            ' that means no filter.
            ddlCategory.Items.Add(New ListItem(LocalizeString("AllCategories.Text"), ""))

            'Adding each Category as SelectListItem 
            For Each CatInfo As String In CategoryList
                ddlCategory.Items.Add(New ListItem(CatInfo, CatInfo))
            Next
            ddlCategory.DataBind()

            ' A category that no template has any more shows every template.
            If ddlCategory.Items.FindByValue(FilterCategory) Is Nothing Then FilterCategory = String.Empty
            ' For example, with filter "Dark" and templates A (Dark), B (Light) and C (no
            ' category), only A is shown. Templates without a category never match a non-empty
            ' filter.
            If FilterCategory.Length > 0 Then
                Dim x As Integer
                Dim CategoryFilteredList As New List(Of TemplateInfo)
                For x = 0 To TemplatesInfo.Count - 1
                    If Not String.IsNullOrEmpty(TemplatesInfo.Item(x).Category) Then
                        If TemplatesInfo.Item(x).Category = FilterCategory Then
                            CategoryFilteredList.Add(TemplatesInfo.Item(x))
                        End If
                    End If
                Next
                ' The items were cleared and rebuilt above, so the filter value has to be selected
                ' again or the drop-down would fall back to its first entry.
                ddlCategory.SelectedValue = FilterCategory
                dlTemplates.DataSource = Nothing
                dlTemplates.DataSource = CategoryFilteredList
                dlTemplates.DataBind()
            Else
                dlTemplates.DataSource = Nothing
                dlTemplates.DataSource = TemplatesInfo
                dlTemplates.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes a template folder unless a stored module setting still names it and that module's
    ''' page is found in this portal. In that case it shows an alert naming the page and module and
    ''' stops at the first such match. An empty name does nothing.
    ''' </summary>
    Private Sub DeleteTemplate(ByVal TemplateName As String)
        If TemplateName.Length = 0 Then Exit Sub
        Try
            Dim objSlideController As New SlideController
            Dim listSliderSettingsInfo As IList = objSlideController.ListSettings
            If listSliderSettingsInfo.Count > 0 Then
                For i As Integer = 0 To listSliderSettingsInfo.Count - 1
                    Dim objSliderSettings As SliderSettingsInfo = CType(listSliderSettingsInfo(i), SliderSettingsInfo)
                    ' Setting records whose module can no longer be found are skipped.
                    Dim objModule As Entities.Modules.ModuleInfo = New Entities.Modules.ModuleController().GetModule(objSliderSettings.ModuleId, Null.NullInteger)
                    If Not objModule Is Nothing AndAlso Not objSliderSettings Is Nothing Then
                        Dim settings As String = objSliderSettings.Settings
                        If settings.Contains("Settings") Then
                            ' The stored settings are a string of XML, and only the Settings node
                            ' is inspected.
                            Dim nodeSettings As XmlNode = Globals.GetContent(settings, "Settings")
                            Dim cTemplate As String = ""
                            ' With no Template node, cTemplate stays empty, which never equals the
                            ' name because empty names were rejected on entry.
                            If nodeSettings.OuterXml.Contains("Template") Then cTemplate = nodeSettings.SelectSingleNode("Template").InnerText

                            ' Both names are lower-cased, so "Dark" in use blocks deleting "dark".
                            If TemplateName.ToLower = cTemplate.ToLower Then
                                Dim mInfo As Entities.Modules.ModuleInfo = New Entities.Modules.ModuleController().GetModule(objSliderSettings.ModuleId, Null.NullInteger)
                                ' If this lookup returns Nothing, the match is ignored and the
                                ' scan continues, so the folder can still be deleted.
                                Dim pInfo As Entities.Tabs.TabInfo = New Entities.Tabs.TabController().GetTab(mInfo.TabID, PortalId, True)
                                If Not pInfo Is Nothing Then
                                    Dim sTemp As String = LocalizeString("AlertTemplateInUse")
                                    sTemp = String.Format(sTemp, pInfo.TabName, mInfo.ModuleTitle)
                                    ResponseHelper.Alert(Page, sTemp)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' This is reached only when no blocking match was found, or when there were no
            ' settings records at all.
            Utils.DeleteDirectory(Me.GetTemplatePhysicalPath(TemplateName))
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Zips the template folder into a new, uniquely named temporary location under the portal home
    ''' directory and opens that zip through a redirect with "_blank" as its target. A name whose
    ''' folder does not exist does nothing.
    ''' </summary>
    Private Sub ExportTemplate(ByVal TemplateName As String)
        Try
            Dim Dir As New DirectoryInfo(GetTemplatePhysicalPath(TemplateName))
            If Dir.Exists Then
                ' For example, folder is "...\<guid>" and saveFolder is "...\<guid>\Dark", so the
                ' zip is written to "...\<guid>\Dark.zip". Creating saveFolder also creates the
                ' guid folder that the zip is written into.
                Dim folder As String = GetTemporaryDirectory()
                Dim saveFolder As String = IO.Path.Combine(folder, TemplateName)
                If Not Directory.Exists(saveFolder) Then
                    Directory.CreateDirectory(saveFolder)
                End If
                Dim savefile As String = saveFolder + ".zip"
                Utils.ZipFiles(Dir.FullName, savefile, String.Empty)
                ' The zip can be reached by this URL only while the portal home directory lies
                ' under the application's physical root.
                ResponseHelper.Redirect(Page, PhysicalToVirtualPath(savefile), "_blank", "")
            End If
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Copies a template folder to the first free name of the form "&lt;name&gt;-Clone N". For
    ''' example, if "Dark-Clone 1" exists, the copy goes to "Dark-Clone 2".
    ''' </summary>
    Private Sub CloneTemplate(ByVal TemplateName As String)
        Dim Dir As New DirectoryInfo(GetTemplatePhysicalPath(""))
        If Dir.Exists Then
            ' The name is used as a search pattern, and the clone goes ahead only when the pattern
            ' matches exactly one directory.
            Dim Dirs() As DirectoryInfo = Dir.GetDirectories(TemplateName)
            If Dirs.Length = 1 Then
                Dim directoryToCopy As String = Dirs(0).FullName
                Dim directoryCloned As String = String.Empty
                Dim index As Integer = 0
                ' Each attempt appends the counter to the original path, not to the previous
                ' attempt, so names never grow into "-Clone 1-Clone 2".
                Do
                    index = index + 1
                    directoryCloned = directoryToCopy & "-Clone " & Convert.ToString(index)
                Loop While Directory.Exists(directoryCloned)
                Utils.CopyDirectory(directoryToCopy, directoryCloned, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies layout values from a template's Properties.xml into the current module's Settings XML
    ''' and saves it. Only Properties nodes that exist and are non-empty overwrite a setting. Each
    ''' targeted Settings node must already exist, because a missing one throws, and nothing here
    ''' catches it. When called from the item command handler, that handler's Catch reports the
    ''' exception.
    ''' </summary>
    Private Sub ApplyTemplate(ByVal TemplateName As String)
        ' The path is built from a URL relative to this control, which maps to the same Templates
        ' folder used by GetTemplatePhysicalPath.
        Dim propertiesPath = Server.MapPath(ResolveUrl("Templates/" & TemplateName & "/Properties.xml"))
        If IO.File.Exists(propertiesPath) Then
            Dim objDoc As New XmlDocument
            objDoc.XmlResolver = Nothing
            objDoc.Load(propertiesPath)
            If objDoc.OuterXml.Contains("Properties") Then
                Dim nodeProperties As XmlNode
                nodeProperties = objDoc.SelectSingleNode("Properties")
                Dim objSlideController As New SlideController
                ' If the module has no stored settings record, applying a template changes
                ' nothing.
                Dim objSliderSettings As SliderSettingsInfo = objSlideController.GetSettings(ModuleId)
                If Not objSliderSettings Is Nothing Then
                    Dim settings As String = objSliderSettings.Settings
                    If settings.Contains("Settings") Then
                        Dim objSettingsDoc As New XmlDocument
                        Dim nodeSettings As XmlNode
                        objSettingsDoc.LoadXml(settings)
                        nodeSettings = objSettingsDoc.SelectSingleNode("Settings")

                        ' Storing the name here is what DeleteTemplate later reads to find
                        ' templates that are in use.
                        nodeSettings.SelectSingleNode("Template").InnerText = TemplateName
                        ' LastWriteTime is refreshed only when the settings already have that
                        ' node. It is set from the current local time through
                        ' Utils.ConvertToUnixTimestamp.
                        If Not nodeSettings.SelectSingleNode("LastWriteTime") Is Nothing Then nodeSettings.SelectSingleNode("LastWriteTime").InnerText = CStr(Utils.ConvertToUnixTimestamp(DateTime.Now))
                        ' Each line is a nested single-line If, so the inner emptiness test runs
                        ' only when the node exists. XPath names are case-sensitive, so Properties
                        ' must spell "width" and "height" in lower case, while Settings uses
                        ' "Width" and "Height".
                        If Not nodeProperties.SelectSingleNode("width") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("width").InnerText) Then nodeSettings.SelectSingleNode("Width").InnerText = nodeProperties.SelectSingleNode("width").InnerText
                        If Not nodeProperties.SelectSingleNode("height") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("height").InnerText) Then nodeSettings.SelectSingleNode("Height").InnerText = nodeProperties.SelectSingleNode("height").InnerText
                        If Not nodeProperties.SelectSingleNode("SidebarWidth") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("SidebarWidth").InnerText) Then nodeSettings.SelectSingleNode("SidebarWidth").InnerText = nodeProperties.SelectSingleNode("SidebarWidth").InnerText
                        If Not nodeProperties.SelectSingleNode("BorderWidth") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("BorderWidth").InnerText) Then nodeSettings.SelectSingleNode("BorderWidth").InnerText = nodeProperties.SelectSingleNode("BorderWidth").InnerText
                        If Not nodeProperties.SelectSingleNode("BorderColor") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("BorderColor").InnerText) Then nodeSettings.SelectSingleNode("BorderColor").InnerText = nodeProperties.SelectSingleNode("BorderColor").InnerText
                        If Not nodeProperties.SelectSingleNode("BackgroundColor") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("BackgroundColor").InnerText) Then nodeSettings.SelectSingleNode("BackgroundColor").InnerText = nodeProperties.SelectSingleNode("BackgroundColor").InnerText
                        If Not nodeProperties.SelectSingleNode("Effect") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("Effect").InnerText) Then nodeSettings.SelectSingleNode("Effect").InnerText = nodeProperties.SelectSingleNode("Effect").InnerText
                        If Not nodeProperties.SelectSingleNode("TransitionEffect") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("TransitionEffect").InnerText) Then nodeSettings.SelectSingleNode("TransitionEffect").InnerText = nodeProperties.SelectSingleNode("TransitionEffect").InnerText
                        If Not nodeProperties.SelectSingleNode("Orientation") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("Orientation").InnerText) Then nodeSettings.SelectSingleNode("Orientation").InnerText = nodeProperties.SelectSingleNode("Orientation").InnerText
                        If Not nodeProperties.SelectSingleNode("SlideLayout") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("SlideLayout").InnerText) Then nodeSettings.SelectSingleNode("SlideLayout").InnerText = nodeProperties.SelectSingleNode("SlideLayout").InnerText
                        If Not nodeProperties.SelectSingleNode("ShowController") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("ShowController").InnerText) Then nodeSettings.SelectSingleNode("ShowController").InnerText = nodeProperties.SelectSingleNode("ShowController").InnerText
                        If Not nodeProperties.SelectSingleNode("ShowMainNavigator") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("ShowMainNavigator").InnerText) Then nodeSettings.SelectSingleNode("ShowMainNavigator").InnerText = nodeProperties.SelectSingleNode("ShowMainNavigator").InnerText
                        If Not nodeProperties.SelectSingleNode("ShowIntrotext") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("ShowIntrotext").InnerText) Then nodeSettings.SelectSingleNode("ShowIntrotext").InnerText = nodeProperties.SelectSingleNode("ShowIntrotext").InnerText
                        If Not nodeProperties.SelectSingleNode("IntroEffect") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("IntroEffect").InnerText) Then nodeSettings.SelectSingleNode("IntroEffect").InnerText = nodeProperties.SelectSingleNode("IntroEffect").InnerText
                        If Not nodeProperties.SelectSingleNode("IntroOrientation") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("IntroOrientation").InnerText) Then nodeSettings.SelectSingleNode("IntroOrientation").InnerText = nodeProperties.SelectSingleNode("IntroOrientation").InnerText
                        If Not nodeProperties.SelectSingleNode("ExitBehavior") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("ExitBehavior").InnerText) Then nodeSettings.SelectSingleNode("ExitBehavior").InnerText = nodeProperties.SelectSingleNode("ExitBehavior").InnerText
                        If Not nodeProperties.SelectSingleNode("IntroBorderWidth") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("IntroBorderWidth").InnerText) Then nodeSettings.SelectSingleNode("IntroBorderWidth").InnerText = nodeProperties.SelectSingleNode("IntroBorderWidth").InnerText
                        If Not nodeProperties.SelectSingleNode("IntroBorderColor") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("IntroBorderColor").InnerText) Then nodeSettings.SelectSingleNode("IntroBorderColor").InnerText = nodeProperties.SelectSingleNode("IntroBorderColor").InnerText
                        If Not nodeProperties.SelectSingleNode("IntroBackgroundOpacity") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("IntroBackgroundOpacity").InnerText) Then nodeSettings.SelectSingleNode("IntroBackgroundOpacity").InnerText = nodeProperties.SelectSingleNode("IntroBackgroundOpacity").InnerText
                        If Not nodeProperties.SelectSingleNode("IntroBackgroundColor") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("IntroBackgroundColor").InnerText) Then nodeSettings.SelectSingleNode("IntroBackgroundColor").InnerText = nodeProperties.SelectSingleNode("IntroBackgroundColor").InnerText
                        If Not nodeProperties.SelectSingleNode("IntroWidth") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("IntroWidth").InnerText) Then nodeSettings.SelectSingleNode("IntroWidth").InnerText = nodeProperties.SelectSingleNode("IntroWidth").InnerText
                        If Not nodeProperties.SelectSingleNode("IntroHeight") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("IntroHeight").InnerText) Then nodeSettings.SelectSingleNode("IntroHeight").InnerText = nodeProperties.SelectSingleNode("IntroHeight").InnerText
                        If Not nodeProperties.SelectSingleNode("ShowProgressBar") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("ShowProgressBar").InnerText) Then nodeSettings.SelectSingleNode("ShowProgressBar").InnerText = nodeProperties.SelectSingleNode("ShowProgressBar").InnerText
                        If Not nodeProperties.SelectSingleNode("ProgressBarColor") Is Nothing Then If Not String.IsNullOrEmpty(nodeProperties.SelectSingleNode("ProgressBarColor").InnerText) Then nodeSettings.SelectSingleNode("ProgressBarColor").InnerText = nodeProperties.SelectSingleNode("ProgressBarColor").InnerText

                        ' The whole edited document is written back in one piece, replacing the
                        ' stored settings string.
                        objSlideController.UpdateSettings(ModuleId, objSettingsDoc.InnerXml)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redirects to the "ControlPanel" control with adminctl=TemplateEditor and
    ''' Template=&lt;name&gt; added to the URL. Passing True ends the current response, so no code
    ''' after the redirect runs.
    ''' </summary>
    Private Sub EditTemplate(ByVal TemplateName As String)
        Try
            Dim urls As New List(Of String)
            urls.Add("Template=" & TemplateName)
            Response.Redirect(EditUrl("adminctl", "TemplateEditor", "ControlPanel", urls.ToArray), True)
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts an uploaded .zip file. It unpacks it into a template folder named after the zip,
    ''' keeping only the listed file types, and keeps the result only when style.css and
    ''' properties.xml are among the folder's top-level files. On success the list is rebound with
    ''' no category filter.
    ''' </summary>
    Private Sub ImportTemplate()
        Try
            ' Submitting without choosing a file does nothing.
            If fuImportTemplate.PostedFile.FileName = "" Then Exit Sub
            ' GetFileName drops any client-side directory part, so only the bare file name is used
            ' for the folder and the saved copy.
            Dim fileName As String = IO.Path.GetFileName(fuImportTemplate.PostedFile.FileName)
            Dim extension As String = IO.Path.GetExtension(fileName)
            Dim fileNoExt As String = Path.GetFileNameWithoutExtension(fileName)

            If extension = ".zip" Then
                ' The folder takes the zip's name without its extension. An existing template
                ' folder of that name is reused, not emptied first, and kept if the zip is refused.
                Dim folder As String = GetTemplatePhysicalPath(fileNoExt)
                Dim blnFolderExisted As Boolean = Directory.Exists(folder)
                If Not blnFolderExisted Then
                    Directory.CreateDirectory(folder)
                End If
                Dim savefile As String = IO.Path.Combine(folder, IO.Path.GetFileName(fileName))
                fuImportTemplate.SaveAs(savefile)
                ' The comma-separated list names the extensions that are extracted from the
                ' archive.
                Utils.UnZipFiles(savefile, folder, "jpg,jpeg,gif,png,css,xml,xsl,html,htm", String.Empty, True)

                'check at least style.css in the zipfile
                Dim cssExist As Boolean
                Dim xmlExist As Boolean
                Dim Dir As New DirectoryInfo(folder)
                ' GetFiles lists only the top level of the folder, so a style.css inside a
                ' subfolder of the archive does not count.
                Dim Files() As FileInfo = Dir.GetFiles()
                Dim File As FileInfo
                For Each File In Files
                    If File.Name.ToLower = "properties.xml" Then xmlExist = True
                    If File.Name.ToLower = "style.css" Then cssExist = True
                Next
                ' The CSS check comes first, so an archive missing both files shows only the CSS
                ' alert.
                If Not cssExist Then
                    ResponseHelper.Alert(Page, LocalizeString("AlertImportTemplateCSS"))
                    ' Deletes the folder only when this import created it.
                    If Not blnFolderExisted Then Utils.DeleteDirectory(GetTemplatePhysicalPath(fileNoExt))
                    Exit Sub
                End If
                If Not xmlExist Then
                    ResponseHelper.Alert(Page, LocalizeString("AlertImportTemplateXML"))
                    If Not blnFolderExisted Then Utils.DeleteDirectory(GetTemplatePhysicalPath(fileNoExt))
                    Exit Sub
                End If
            Else
                ResponseHelper.Alert(Page, LocalizeString("AlertImportTemplateZip"))
                Exit Sub
            End If
            BindTemplatesDataList("")
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Fills each template row's labels and screenshot from its bound TemplateInfo and sets up the
    ''' five action buttons with one shared command argument. Header, footer and separator rows are
    ''' skipped. Each control is set only when it is found in the item template, and each label only
    ''' when its value is not Nothing. Any exception is rethrown as a new Exception that carries
    ''' only the message.
    ''' </summary>
    Private Sub dlTemplates_OnItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles dlTemplates.ItemDataBound
        Try
            If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
                Dim lblTemplateName As Label = CType(e.Item.FindControl("TemplateName"), Label)
                Dim lblDescription As Label = CType(e.Item.FindControl("Description"), Label)
                Dim lblCategory As Label = CType(e.Item.FindControl("Category"), Label)
                Dim lblAuthor As Label = CType(e.Item.FindControl("Author"), Label)
                Dim lblEmail As Label = CType(e.Item.FindControl("Email"), Label)
                Dim lblReleaseDate As Label = CType(e.Item.FindControl("ReleaseDate"), Label)
                Dim imgScreenShot As Image = CType(e.Item.FindControl("Image"), Image)

                Dim btnEdit As ImageButton = CType(e.Item.FindControl("btnEdit"), ImageButton)
                Dim btnDelete As ImageButton = CType(e.Item.FindControl("btnDelete"), ImageButton)
                Dim btnClone As ImageButton = CType(e.Item.FindControl("btnClone"), ImageButton)
                Dim btnExport As ImageButton = CType(e.Item.FindControl("btnExport"), ImageButton)
                Dim btnApply As ImageButton = CType(e.Item.FindControl("btnApply"), ImageButton)

                ' The argument has the form "index|name", such as "3|Dark". The Split in
                ' dlTemplates_OnItemCommand keeps only the text up to a second "|".
                Dim argument As String = e.Item.ItemIndex.ToString & "|" & DataBinder.Eval(e.Item.DataItem, "TemplateName")

                If Not imgScreenShot Is Nothing Then
                    If Not DataBinder.Eval(e.Item.DataItem, "ScreenShot") Is Nothing Then
                        ' The screenshot path is URL-encoded because it contains slashes. The
                        ' handler is asked for a 194 by 110 cropped image.
                        imgScreenShot.ImageUrl = ResolveUrl("Handlers/Image.ashx?Path=" & Server.UrlEncode(CStr(DataBinder.Eval(e.Item.DataItem, "ScreenShot"))) & "&PortalId=" & Me.PortalId.ToString & "&ModuleId=" & Me.ModuleId.ToString & "&Width=194&Height=110&ResizeMode=Crop")
                        imgScreenShot.AlternateText = CStr(DataBinder.Eval(e.Item.DataItem, "TemplateName"))
                    End If
                End If

                If Not lblTemplateName Is Nothing Then
                    If Not DataBinder.Eval(e.Item.DataItem, "TemplateName") Is Nothing Then
                        lblTemplateName.Text = CStr(DataBinder.Eval(e.Item.DataItem, "TemplateName"))
                    End If
                End If
                If Not lblDescription Is Nothing Then
                    If Not DataBinder.Eval(e.Item.DataItem, "Description") Is Nothing Then
                        lblDescription.Text = CStr(DataBinder.Eval(e.Item.DataItem, "Description"))
                    End If
                End If
                If Not lblCategory Is Nothing Then
                    If Not DataBinder.Eval(e.Item.DataItem, "Category") Is Nothing Then
                        lblCategory.Text = CStr(DataBinder.Eval(e.Item.DataItem, "Category"))
                    End If
                End If
                If Not lblAuthor Is Nothing Then
                    If Not DataBinder.Eval(e.Item.DataItem, "Author") Is Nothing Then
                        lblAuthor.Text = CStr(DataBinder.Eval(e.Item.DataItem, "Author"))
                    End If
                End If
                If Not lblEmail Is Nothing Then
                    If Not DataBinder.Eval(e.Item.DataItem, "Email") Is Nothing Then
                        lblEmail.Text = CStr(DataBinder.Eval(e.Item.DataItem, "Email"))
                    End If
                End If
                If Not lblReleaseDate Is Nothing Then
                    If Not DataBinder.Eval(e.Item.DataItem, "ReleaseDate") Is Nothing Then
                        lblReleaseDate.Text = CStr(DataBinder.Eval(e.Item.DataItem, "ReleaseDate"))
                    End If
                End If

                If Not btnDelete Is Nothing Then
                    btnDelete.ImageUrl = ResolveUrl("Resources/Images/DataList/LeftToRight/delete.png")
                    btnDelete.CommandArgument = argument
                    btnDelete.CommandName = "Delete"
                    btnDelete.CausesValidation = False
                    ' If the user cancels the confirm dialog, it returns false and the Delete
                    ' postback never happens.
                    btnDelete.Attributes.Add("onClick", "javascript:return confirm('" & LocalizeString("DeleteTemplate") & "');")
                End If
                If Not btnEdit Is Nothing Then
                    btnEdit.ImageUrl = ResolveUrl("Resources/Images/DataList/LeftToRight/Edit.png")
                    btnEdit.CommandArgument = argument
                    btnEdit.CommandName = "Edit"
                    btnEdit.CausesValidation = False
                End If
                If Not btnClone Is Nothing Then
                    btnClone.ImageUrl = ResolveUrl("Resources/Images/DataList/LeftToRight/Clone.png")
                    btnClone.CommandArgument = argument
                    btnClone.CommandName = "Clone"
                    btnClone.CausesValidation = False
                End If
                If Not btnExport Is Nothing Then
                    btnExport.ImageUrl = ResolveUrl("Resources/Images/DataList/LeftToRight/Export.png")
                    btnExport.CommandArgument = argument
                    btnExport.CommandName = "Export"
                    btnExport.CausesValidation = False
                End If
                If Not btnApply Is Nothing Then
                    btnApply.ImageUrl = ResolveUrl("Resources/Images/DataList/LeftToRight/Apply.png")
                    btnApply.CommandArgument = argument
                    btnApply.CommandName = "Apply"
                    btnApply.CausesValidation = False
                End If
            End If
        Catch exc As Exception
            Throw New Exception(exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the action named by the clicked button on the template named after the "|" in its
    ''' argument, then rebinds with the current category so the list shows the new state of the
    ''' folder. An argument without "|" throws when args(1) is read, and the Catch reports it.
    ''' </summary>
    Private Sub dlTemplates_OnItemCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles dlTemplates.ItemCommand
        Try
            Dim str As String = CStr(e.CommandArgument)
            Dim args() As String = str.Split("|"c)
            Dim ItemIndex As Integer = CInt(args(0))
            Dim TemplateName As String = args(1)
            ' Names that do not resolve to a direct child of the templates folder, such as
            ' "..\Resources" or "Dark\sub", run no action. The list is only refreshed.
            If Not IsTemplateFolder(TemplateName) Then
                BindTemplatesDataList(ddlCategory.SelectedValue)
                Exit Sub
            End If
            If e.CommandName = "Delete" Then
                Me.DeleteTemplate(TemplateName)
            End If
            If e.CommandName = "Edit" Then
                Me.EditTemplate(TemplateName)
            End If
            If e.CommandName = "Clone" Then
                Me.CloneTemplate(TemplateName)
            End If
            If e.CommandName = "Export" Then
                Me.ExportTemplate(TemplateName)
            End If
            If e.CommandName = "Apply" Then
                Me.ApplyTemplate(TemplateName)
            End If
            ' The list is rebound after every command, including commands that match none of the
            ' names above.
            BindTemplatesDataList(ddlCategory.SelectedValue)
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

#Region " Public Members "

    ''' <summary>
    ''' Builds a URL under the control's Resources/Images folder. For example, "Edit.png" becomes
    ''' ControlPath &amp; "Resources/Images/Edit.png".
    ''' </summary>
    Public Function GetResPath(ByVal sFile As String) As String
        Return ControlPath & "Resources/Images/" & sFile
    End Function

    ''' <summary>
    ''' Maps the control's folder to disk and appends "Templates\" and the folder name. An empty
    ''' name therefore gives the Templates folder itself.
    ''' </summary>
    Public Function GetTemplatePhysicalPath(ByVal FolderName As String) As String
        Return Server.MapPath(ControlPath) & "Templates\" & FolderName
    End Function

    ''' <summary>
    ''' Returns True only when the name resolves to a direct child of the Templates folder.
    ''' GetFullPath collapses "." and ".." segments, trailing separators are trimmed on both sides,
    ''' and the parent is compared with the base path ignoring case. For example, "Dark" gives the
    ''' parent Templates, so the result is True. "." resolves to Templates itself, whose parent is
    ''' the control folder, so the result is False. An empty name is False.
    ''' </summary>
    Private Function IsTemplateFolder(ByVal TemplateName As String) As Boolean
        If String.IsNullOrEmpty(TemplateName) Then Return False
        Dim basePath As String = Path.GetFullPath(GetTemplatePhysicalPath("")).TrimEnd("\"c, "/"c)
        Dim fullPath As String = Path.GetFullPath(GetTemplatePhysicalPath(TemplateName)).TrimEnd("\"c, "/"c)
        Dim parentPath As String = Path.GetDirectoryName(fullPath)
        If parentPath Is Nothing Then Return False
        Return String.Equals(parentPath.TrimEnd("\"c, "/"c), basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' An empty name returns the Templates path with no trailing slash, and any other name returns
    ''' "Templates/&lt;name&gt;".
    ''' </summary>
    Public Function GetTemplateVirtualPath(ByVal FolderName As String) As String
        If FolderName = "" Then Return ControlPath & "Templates"
        Return ControlPath & "Templates/" & FolderName
    End Function

    ''' <summary>
    ''' Each call gives a fresh path whose last segment is a new GUID written as 32 hex digits, so
    ''' concurrent exports do not share a folder. The folder is not created here.
    ''' </summary>
    Public Function GetTemporaryDirectory() As String
        Dim TempDirectory As String = Path.Combine(PortalSettings.HomeDirectoryMapPath, "DreamSlider_TempDirectory")
        Return Path.Combine(TempDirectory, Guid.NewGuid().ToString("N"))
    End Function

    ''' <summary>
    ''' Turns a file path under the application's physical root into a site URL by removing the root
    ''' and flipping backslashes. For example, "&lt;root&gt;\Portals\0\x.zip" becomes
    ''' "/Portals/0/x.zip", or "/app/Portals/0/x.zip" when the application path is "/app".
    ''' </summary>
    Private Function PhysicalToVirtualPath(ByVal PhysicalPath As String) As String
        Dim basePhysicalPath As String = HttpContext.Current.Request.PhysicalApplicationPath.TrimEnd("\"c)
        Dim virtualPath As String = PhysicalPath.Replace(basePhysicalPath, String.Empty).Replace("\"c, "/"c)
        If Page.Request.ApplicationPath <> "/" Then
            Return Page.Request.ApplicationPath & virtualPath
        End If
        Return virtualPath
    End Function

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Prepares the page before loading. The import button is registered as a full postback control
    ''' when AJAX is installed, because an uploaded file is not sent by a partial postback. The
    ''' handler also adds the import confirmation, a per-module pageLoad startup script, and an
    ''' inline style that highlights the templates tab icon.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        Try
            If DotNetNuke.Framework.AJAX.IsInstalled Then
                '--- ajax register ---
                DotNetNuke.Framework.AJAX.RegisterScriptManager()
                DotNetNuke.Framework.AJAX.RegisterPostBackControl(lbImportTemplate)
            End If

            lbImportTemplate.Attributes.Add("onClick", "javascript:return confirm('" & LocalizeString("AlertImportTemplate.Text") & "');")
            ' Including ModuleId in the key gives each module instance its own registration of
            ' this startup script.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "DotNetNuke-pageLoad-" & ModuleId.ToString(), "function pageLoad() {CallDotNetNukeLabel();}", True)
            ActiveTab.Text = "<style type=""text/css"">div.DreamSlider-cotrolpanel ul.Tabs #li3 a {background: url(" & ResolveUrl("Resources/Images/ControlPanel/icon_templates32_hover.png") & ") no-repeat 50% 23%;}</style>"
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' The list is bound only on the first request. On postbacks, the event handlers rebind it
    ''' after they act, using the current category.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Try
            If Not Page.IsPostBack Then
                BindTemplatesDataList("")
            End If
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds using the newly selected category, where an empty value shows every template.
    ''' </summary>
    Protected Sub ddlCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlCategory.SelectedIndexChanged
        Try
            BindTemplatesDataList(ddlCategory.SelectedValue)
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the import when the button is clicked, and reports anything that escapes
    ''' ImportTemplate's own handling.
    ''' </summary>
    Protected Sub lbImportTemplate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lbImportTemplate.Click
        Try
            ImportTemplate()
        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

End Class
