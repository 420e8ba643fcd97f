' Drives a module settings screen for a slider. On first load it fills the form from the module's
' stored XML settings, or from a template folder's Properties.xml when nothing is stored. On every
' request it rebuilds a list of template radio buttons from the Templates folder, grouped by
' category. Picking a template posts back and loads that template's defaults into the form, and
' the Update button, once validation passes, serializes every field into one Settings XML string
' that SlideController adds or updates. The label lblTemplateName carries the chosen template
' between these steps, and Page_Load's call order keeps drop-down values and the checked radio
' consistent.
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common.Utilities.XmlUtils
Imports DotNetNuke.Entities
Imports DotNetNuke.Framework
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Exceptions.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Web
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports DotNetNuke.Entities.Modules

Imports DotNetNuke.Security
Imports DotNetNuke.Entities.Portals


Partial Public Class Configuration
    Inherits PortalModuleBase

#Region " Methods "

    ''' <summary>
    ''' Registers the page's client scripts and styles on every request, full loads and postbacks
    ''' alike. Flags in HttpContext.Current.Items last only for the current request and are shared
    ''' by every control on the page. When several module instances render together, the shared
    ''' jQuery, tooltip plugin and tooltip init function are therefore emitted once. Any failure,
    ''' including a version string Version cannot parse, goes to the module's load-exception
    ''' display.
    ''' </summary>
    Private Sub RegisterClientScript()
        Try
           
            ' The check is per request, so the first control on the page to reach this point
            ' decides how jQuery is included and later ones skip the whole block.
            If HttpContext.Current.Items("DotNetNuke-JQuery") Is Nothing Then
                ' The version is compared part by part. For example, "1.6.2" and "1.10.2" use the
                ' framework registration, while "1.4.4" falls back to the jQuery.js embedded in
                ' this assembly. A version with fewer than two parts makes Version throw, which
                ' the Catch below reports.
                If New Version(jQuery.Version) >= New Version(1, 6) Then
                    ' For 1.6 and later, the DNN jQuery helper is asked to emit the framework's
                    ' own copy, so the page keeps a single shared reference.
                    jQuery.RequestRegistration()
                Else
                    ' Older framework versions get the jQuery.js compiled into this assembly as a
                    ' web resource instead, served through the URL that GetWebResourceUrl builds
                    ' for this control type.
                    Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-JQuery", Page.ClientScript.GetWebResourceUrl(GetType(Configuration), "jQuery.js"))
                End If
                ' Marks jQuery as handled for the rest of this request, so another instance of
                ' this control, or any control checking the same key, skips both branches above.
                HttpContext.Current.Items.Add("DotNetNuke-JQuery", "true")
            End If

            ' No Items flag is used here because the ClientScriptManager keeps one include per
            ' type and key, so repeated calls with this key still produce a single script tag.
            Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-jscolor", ResolveUrl("Resources/ColorPicker/jscolor.js"))

            ' The tooltip plugin is shared with any other control using the same key, and the flag
            ' stops a second registration within the request.
            If HttpContext.Current.Items("DotNetNuke-Tooltip") Is Nothing Then
                ' ResolveUrl makes the path relative to this control's folder, so the plugin file
                ' must sit under Resources/Tooltip/js beside the control.
                Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-Tooltip", ResolveUrl("Resources/Tooltip/js/jquery.poshytip.min.js"))
                HttpContext.Current.Items.Add("DotNetNuke-Tooltip", "true")
            End If

            ' Guards the CallTemplateTip definition so the function is written once per page
            ' however many instances load.
            If HttpContext.Current.Items("DotNetNuke-Tooltip-Template-Script") Is Nothing Then
                Dim ScriptTooltip As String

                ' CallTemplateTip attaches tooltips to every element with class HasTooltip that
                ' also has a title attribute, including the template rows built in BindTemplates.
                ' Its alignX option reads the script variable $righttoleft, so that variable must
                ' be defined on the page by the time the function is called.
                ScriptTooltip = "function CallTemplateTip() {$('.HasTooltip[title]').poshytip({className: 'tip-admin', followCursor: true, showTimeout: 10, hideTimeout :10, alignX: $righttoleft, alignY: 'bottom', offsetX: 30, offsetY: 10}); };"

                ' The last argument True wraps the text in script tags. As a startup script it
                ' lands at the end of the form, so the function exists before pageLoad calls it.
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "DotNetNuke-Tooltip-Template-Script", ScriptTooltip, True)
                HttpContext.Current.Items.Add("DotNetNuke-Tooltip-Template-Script", "true")
            End If

            ' When ASP.NET AJAX is on the page, it calls a global pageLoad after the initial load
            ' and after every partial postback. Labels, tooltips, colour pickers and the
            ' Template-head slide toggle are therefore bound again after each asynchronous update.
            ' The key includes ModuleId, so each module instance registers its own copy.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "DotNetNuke-pageLoad-" & ModuleId.ToString, "function pageLoad() {CallDotNetNukeLabel();   CallTemplateTip();  jscolor.bind();   $('div.Template-head').click(function () {$('div.Template-body').slideToggle('medium');});  };", True)
            ' Adds the stylesheet for the admin template tooltips, located through ControlPath
            ' under this control's folder.
            PageBase.RegisterStyleSheet(Page, ControlPath & "Resources/Tooltip/Styles/Admin/Template-Tip/style.css")
        Catch ex As Exception
            ' Errors go through DNN's module load-exception handling, which shows the error in the
            ' module's place instead of failing the whole page.
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets each validator's message from the control's resource file, using the key "&lt;validator
    ''' ID&gt;.ErrorMessage". It runs on every request, postbacks included, so the messages are in
    ''' place whenever cmdUpdate_Click checks Page.IsValid.
    ''' </summary>
    Private Sub BindValidatorsText()
        Try
            valtxtWidth.ErrorMessage = LocalizeString("valtxtWidth.ErrorMessage")
            valtxtHeight.ErrorMessage = LocalizeString("valtxtHeight.ErrorMessage")
            valtxtSidebarWidth.ErrorMessage = LocalizeString("valtxtSidebarWidth.ErrorMessage")
            valtxtBorderWidth.ErrorMessage = LocalizeString("valtxtBorderWidth.ErrorMessage")
            valtxtTransitionDelay.ErrorMessage = LocalizeString("valtxtTransitionDelay.ErrorMessage")
            valtxtInterval.ErrorMessage = LocalizeString("valtxtInterval.ErrorMessage")
            valPreloadDuration.ErrorMessage = LocalizeString("valPreloadDuration.ErrorMessage")
            valtxtNumberOfSlides.ErrorMessage = LocalizeString("valtxtNumberOfSlides.ErrorMessage")
            valtxtStartItem.ErrorMessage = LocalizeString("valtxtStartItem.ErrorMessage")
            valtxtrepeat.ErrorMessage = LocalizeString("valtxtrepeat.ErrorMessage")
            valtxtIntroTransitionDelay.ErrorMessage = LocalizeString("valtxtIntroTransitionDelay.ErrorMessage")
            valtxtIntroBorderWidth.ErrorMessage = LocalizeString("valtxtIntroBorderWidth.ErrorMessage")
            valtxtOffsetX.ErrorMessage = LocalizeString("valtxtOffsetX.ErrorMessage")
            valtxtOffsetY.ErrorMessage = LocalizeString("valtxtOffsetY.ErrorMessage")
            valtxtShowTimeout.ErrorMessage = LocalizeString("valtxtShowTimeout.ErrorMessage")
            valtxtHideTimeout.ErrorMessage = LocalizeString("valtxtHideTimeout.ErrorMessage")
            valtxtCornerSize.ErrorMessage = LocalizeString("valtxtCornerSize.ErrorMessage")
            valtxtClientCacheExpiration.ErrorMessage = LocalizeString("valtxtClientCacheExpiration.ErrorMessage")
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the tooltip-style drop-down with the names of the subfolders of
    ''' Resources/Tooltip/Styles. It runs only on first load, because the items then persist in view
    ''' state. It must run before BindSettings, which selects a stored style from this list. If the
    ''' folder is missing, DirectoryList throws, the list stays empty and the error is reported
    ''' below.
    ''' </summary>
    Private Sub BindTooltips()
        Try
            Dim Counter As Integer
            Dim TooltipFolder As String
            Dim TooltipNameList As New ArrayList
            ' ResolveUrl turns the relative path into an application URL under this control's
            ' folder, and MapPath turns that URL into the physical folder on the server.
            TooltipFolder = Server.MapPath(ResolveUrl("Resources/Tooltip/Styles"))
            TooltipNameList = DirectoryList(TooltipFolder)
            ' Folders are added in the order DirectoryList returns them, which becomes the order
            ' of the drop-down items.
            For Counter = 0 To TooltipNameList.Count - 1
                ' The comparison is case-insensitive. These folder names are never offered as
                ' slider tooltip styles.
                If Not TooltipNameList(Counter).ToString.ToLower = "default-admin" And Not TooltipNameList(Counter).ToString.ToLower = "template-tip" And Not TooltipNameList(Counter).ToString.ToLower = "admin" Then
                    ' Adding a plain string sets both the text and the value of the item, so the
                    ' TooltipStyle that SaveSettings stores is the folder name itself.
                    ddlTooltipStyle.Items.Add(TooltipNameList(Counter).ToString)
                End If
            Next
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the names, not full paths, of the immediate subfolders of the given physical folder,
    ''' in the order GetDirectories yields them. Nested folders are not searched. A missing folder
    ''' makes GetDirectories throw, and the caller's Catch handles it.
    ''' </summary>
    Private Function DirectoryList(ByVal TemplateFolders As String) As ArrayList
        Dim TemplateList As New ArrayList
        Dim path As New DirectoryInfo(TemplateFolders)
        Dim dirs() As DirectoryInfo = path.GetDirectories
        For Each dir As DirectoryInfo In dirs
            TemplateList.Add(dir.Name)
        Next
        Return TemplateList
    End Function

    ''' <summary>
    ''' Builds the template picker out of raw table-row literals and radio buttons in phTemplates.
    ''' It runs on every request, postbacks included, because dynamically created controls must be
    ''' recreated each time for their posted state to load and for CheckedChanged to reach
    ''' rblTemplates_SelectedIndexChanged. It runs after BindSettings, so on first load
    ''' lblTemplateName already holds the stored template and the matching radio starts checked.
    ''' With no Templates folder nothing is rendered.
    ''' </summary>
    Private Sub BindTemplates()
        Dim dir As New DirectoryInfo(Server.MapPath(ResolveUrl("Templates/")))
        If (dir.Exists) Then
            Dim directories() As DirectoryInfo = dir.GetDirectories()
            Dim templates As New List(Of TemplateInfo)()
            Dim Categories As New List(Of String)

            ' Each subfolder becomes one TemplateInfo, whether or not it has a Properties.xml, and
            ' the folder name serves as the template name.
            For Each di In directories

                Dim template As New TemplateInfo
                template.TemplateName = di.Name
                ' Every template starts with the shared placeholder image. It is replaced below
                ' only when Properties.xml names a screenshot file that actually exists.
                template.Screenshot = ResolveUrl("Resources/Images/place-holder.gif")
                Dim propertiesFile = Server.MapPath(ResolveUrl("Templates/" & di.Name & "/Properties.xml"))
                If (IO.File.Exists(propertiesFile)) Then
                    Try
                        Dim propDoc As New XmlDocument
                        ' With no resolver, loading does not fetch any external DTDs or entities
                        ' the file refers to.
                        propDoc.XmlResolver = Nothing
                        propDoc.Load(propertiesFile)
                        ' The substring test only guards the lookup.
                        ' SelectSingleNode("Properties") finds the root only when the document
                        ' element is named exactly Properties.
                        If propDoc.OuterXml.Contains("Properties") Then
                            Dim CurrentNode As XmlNode = propDoc.SelectSingleNode("Properties")
                            Dim CurrentCategory As String = String.Empty
                            ' A missing Category element leaves the empty string, which is neither
                            ' recorded as a category nor assigned to the template.
                            If Not CurrentNode.SelectSingleNode("Category") Is Nothing Then CurrentCategory = CurrentNode.SelectSingleNode("Category").InnerText
                            ' Categories keep the order in which they first appear across folders.
                            ' A repeated name is added once, so it becomes a single heading.
                            If CurrentCategory.Length > 0 AndAlso Not Categories.Contains(CurrentCategory) Then
                                Categories.Add(CurrentCategory)
                            End If
                            If Not CurrentNode.SelectSingleNode("Category") Is Nothing Then
                                template.Category = CurrentNode.SelectSingleNode("Category").InnerText
                            End If
                            If Not CurrentNode.SelectSingleNode("Screenshot") Is Nothing Then
                                ' The screenshot path is relative to the template folder. For
                                ' folder Dark and Screenshot "shot.png", the file checked is
                                ' Templates/Dark/shot.png, and the resolved URL of that same path
                                ' is stored.
                                If IO.File.Exists(Server.MapPath(ResolveUrl("Templates/" & di.Name & "/" & CurrentNode.SelectSingleNode("Screenshot").InnerText))) Then
                                    template.Screenshot = ResolveUrl("Templates/" & di.Name & "/" & CurrentNode.SelectSingleNode("Screenshot").InnerText)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' A malformed Properties.xml is reported but does not stop the loop. The
                        ' template is still added, with its placeholder screenshot and any fields
                        ' set before the error.
                        ProcessModuleLoadException(Me, ex)
                    End Try
                End If
                ' Templates are collected first and rendered afterwards, because the category
                ' headings are only known once every folder has been read.
                templates.Add(template)
            Next

            ' Output is grouped per category: a heading row, then every template whose Category
            ' equals that name under a case-sensitive comparison. For folders A (Basic), B (Pro)
            ' and C (Basic) the rows are Basic, A, C, Pro, B.
            For Each Cat In Categories

                Dim categoryline As New Literal
                categoryline.Text = String.Format("<tr class=""Category""><td>{0}</td></tr>", Cat)
                phTemplates.Controls.Add(categoryline)

                ' The index runs over the whole template list, so the even/odd class comes from a
                ' template's position in that list, not within its category. In the example above,
                ' A (0) and C (2) are both even and B (1) is odd.
                For i = 0 To templates.Count - 1

                    ' Templates without a category fail this check under every heading, so they
                    ' get no row and no radio button.
                    If Not String.IsNullOrEmpty(templates.Item(i).Category) Then

                        If templates.Item(i).Category = Cat Then

                            ' The screenshot URL is URL-encoded into the Path value so its slashes
                            ' and other characters survive the query string. The handler is asked
                            ' for a 400 by 400 image for this portal and module.
                            Dim imgurl As String = ResolveUrl("Handlers/Image.ashx?Path=" & Server.UrlEncode(templates.Item(i).Screenshot) & "&PortalId=" & PortalId.ToString & "&ModuleId=" & ModuleId.ToString & "&Width=400&Height=400")

                            Dim RowLiteral As New Literal
                            ' The title attribute carries an img tag pointing at the handler URL.
                            ' CallTemplateTip's poshytip call targets elements with class
                            ' HasTooltip and a title, and uses that title as the tooltip content,
                            ' so hovering shows the preview.
                            RowLiteral.Text = String.Format("<tr class=""{0}""><td class=""HasTooltip"" title=""<img src='{1}' />"">", IIf(i Mod 2 = 0, "even", "odd"), imgurl)
                            Me.phTemplates.Controls.Add(RowLiteral)
                            Dim rbTemplate As New RadioButton
                            ' The ID is the template folder name, and the change handler reads it
                            ' back as the template name, so the two must stay identical.
                            rbTemplate.ID = templates.Item(i).TemplateName
                            rbTemplate.Text = templates.Item(i).TemplateName
                            ' The shared group name makes the browser treat all these buttons as
                            ' one choice, so checking one unchecks the others.
                            rbTemplate.GroupName = "rblTemplates"
                            ' AutoPostBack submits the form as soon as a template is picked, so
                            ' its defaults load without pressing Update.
                            rbTemplate.AutoPostBack = True
                            ' On postbacks the label keeps its text through view state. The radio
                            ' for the previously chosen template is therefore checked here, before
                            ' the posted data and the change event are applied.
                            Dim CurrentTemplateName As String = lblTemplateName.Text
                            If templates.Item(i).TemplateName = CurrentTemplateName Then
                                rbTemplate.Checked = True
                            End If

                            ' The handler is attached on every rebuild. Without it, a postback
                            ' from a recreated button would raise no event and the template's
                            ' defaults would not load.
                            AddHandler rbTemplate.CheckedChanged, AddressOf rblTemplates_SelectedIndexChanged

                            Me.phTemplates.Controls.Add(rbTemplate)

                            Dim EndRowLiteral As New Literal
                            EndRowLiteral.Text = "</td></tr>"
                            Me.phTemplates.Controls.Add(EndRowLiteral)

                        End If
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the remote-control snippets with anchors whose hrefs call the client-side DS object on
    ''' the element id "DreamSlider-" plus this ModuleId, with localized captions. For ModuleId 412
    ''' the Play link is javascript:DS.play('DreamSlider-412'). The GoTo link always targets slide 2
    ''' and has " 2" appended to its caption. It is called only on first load, so later requests
    ''' keep the values carried over from the previous render.
    ''' </summary>
    Private Sub BindRemoteControls()
        Try
            txtStart.Text = "<a href=""javascript:DS.start('DreamSlider-" & ModuleId.ToString & "');"">" + LocalizeString("Start") + "</a>"
            txtPlay.Text = "<a href=""javascript:DS.play('DreamSlider-" & ModuleId.ToString & "');"">" + LocalizeString("Play") + "</a>"
            txtPause.Text = "<a href=""javascript:DS.pause('DreamSlider-" & ModuleId.ToString & "');"">" + LocalizeString("Pause") + "</a>"
            txtNext.Text = "<a href=""javascript:DS.next('DreamSlider-" & ModuleId.ToString & "');"">" + LocalizeString("Next") + "</a>"
            txtPrevious.Text = "<a href=""javascript:DS.Previous('DreamSlider-" & ModuleId.ToString & "');"">" + LocalizeString("Previous") + "</a>"
            txtForward.Text = "<a href=""javascript:DS.forward('DreamSlider-" & ModuleId.ToString & "');"">" + LocalizeString("Forward") + "</a>"
            txtBackward.Text = "<a href=""javascript:DS.backward('DreamSlider-" & ModuleId.ToString & "');"">" + LocalizeString("Backward") + "</a>"
            txtGoTo.Text = "<a href=""javascript:DS.application.slideShow.goto('DreamSlider-" & ModuleId.ToString & "',2);"">" + LocalizeString("GoTo") + " 2</a>"
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' On first load, copies the module's stored settings into the form, fetched by ModuleId
    ''' through SlideController. The stored value is one XML string with a Settings root, as
    ''' SaveSettings writes it. If there is no record, or the string lacks "Settings", BindFromXML
    ''' fills the form from the template's Properties.xml instead. Each field is copied only when
    ''' its name occurs in the serialized node, so a field absent from an older record keeps its
    ''' markup default.
    ''' </summary>
    Private Sub BindSettings()
        Try

            Dim controller As New SlideController
            Dim settings As SliderSettingsInfo = controller.GetSettings(ModuleId)

            If settings IsNot Nothing Then
                Dim settingsContent As String = settings.Settings

                ' A plain substring test on the raw string decides between the stored record and
                ' the template defaults.
                If settingsContent.Contains("Settings") Then

                    ' GetContent parses the string and returns its Settings node, and every lookup
                    ' below is relative to that node.
                    Dim moduleSettings As XmlNode = Common.Globals.GetContent(settingsContent, "Settings")

                    ' The presence checks test the serialized node as text, so a name also counts
                    ' when it occurs inside a longer one, as Width does in SidebarWidth. Records
                    ' written by SaveSettings contain every element, so the exact lookup that
                    ' follows finds its node.
                    If moduleSettings.OuterXml.Contains("Template") Then
                        ' Template is read first because BindTemplates, which runs after this
                        ' method in Page_Load, checks the radio whose name matches
                        ' lblTemplateName.
                        lblTemplateName.Text = moduleSettings.SelectSingleNode("Template").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("Width") Then
                        txtWidth.Text = moduleSettings.SelectSingleNode("Width").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("Height") Then
                        txtHeight.Text = moduleSettings.SelectSingleNode("Height").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("SidebarWidth") Then
                        txtSidebarWidth.Text = moduleSettings.SelectSingleNode("SidebarWidth").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("BorderWidth") Then
                        txtBorderWidth.Text = moduleSettings.SelectSingleNode("BorderWidth").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("BorderColor") Then
                        txtBorderColor.Text = moduleSettings.SelectSingleNode("BorderColor").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("BackgroundColor") Then
                        txtBackgroundColor.Text = moduleSettings.SelectSingleNode("BackgroundColor").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("PreloadColor") Then
                        txtPreloadColor.Text = moduleSettings.SelectSingleNode("PreloadColor").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("Effect") Then
                        ' A drop-down value must match one of its items exactly. Assigning
                        ' SelectedValue a value missing from the list throws, the Catch reports
                        ' it, and no later field in this method is bound.
                        ddlEffect.SelectedValue = moduleSettings.SelectSingleNode("Effect").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("TransitionEffect") Then
                        ddlTransitionEffect.SelectedValue = moduleSettings.SelectSingleNode("TransitionEffect").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("Orientation") Then
                        ddlOrientation.SelectedValue = moduleSettings.SelectSingleNode("Orientation").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("SlideLayout") Then
                        ddlSlideLayout.SelectedValue = moduleSettings.SelectSingleNode("SlideLayout").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("Direction") Then
                        ddlDirection.SelectedValue = moduleSettings.SelectSingleNode("Direction").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("SwitchEvent") Then
                        ddlSwitchEvent.SelectedValue = moduleSettings.SelectSingleNode("SwitchEvent").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("TransitionDelay") Then
                        txtTransitionDelay.Text = moduleSettings.SelectSingleNode("TransitionDelay").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("Interval") Then
                        txtInterval.Text = moduleSettings.SelectSingleNode("Interval").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("PreloadDuration") Then
                        txtPreloadDuration.Text = moduleSettings.SelectSingleNode("PreloadDuration").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("RandomShow") Then
                        ddlRandomShow.SelectedValue = moduleSettings.SelectSingleNode("RandomShow").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("NumberOfSlides") Then
                        txtNumberOfSlides.Text = moduleSettings.SelectSingleNode("NumberOfSlides").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("StartItem") Then
                        txtStartItem.Text = moduleSettings.SelectSingleNode("StartItem").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("repeat") Then
                        txtrepeat.Text = moduleSettings.SelectSingleNode("repeat").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ImageQuality") Then
                        ddlImageQuality.SelectedValue = moduleSettings.SelectSingleNode("ImageQuality").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ResizeMode") Then
                        ddlResizeMode.SelectedValue = moduleSettings.SelectSingleNode("ResizeMode").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ServerCache") Then
                        ddlServerCache.SelectedValue = moduleSettings.SelectSingleNode("ServerCache").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ClientCache") Then
                        ddlClientCache.SelectedValue = moduleSettings.SelectSingleNode("ClientCache").InnerText
                    End If


                    If moduleSettings.OuterXml.Contains("ClientCacheExpiration") Then
                        txtClientCacheExpiration.Text = moduleSettings.SelectSingleNode("ClientCacheExpiration").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ShowController") Then
                        ddlShowController.SelectedValue = moduleSettings.SelectSingleNode("ShowController").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("AutoPlay") Then
                        ddlAutoPlay.SelectedValue = moduleSettings.SelectSingleNode("AutoPlay").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("MouseWheel") Then
                        ddlMouseWheel.SelectedValue = moduleSettings.SelectSingleNode("MouseWheel").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("PauseOnMouseover") Then
                        ddlPauseOnMouseover.SelectedValue = moduleSettings.SelectSingleNode("PauseOnMouseover").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ShowMainNavigator") Then
                        ddlShowMainNavigator.SelectedValue = moduleSettings.SelectSingleNode("ShowMainNavigator").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("RightToLeft") Then
                        ddlRightToLeft.SelectedValue = moduleSettings.SelectSingleNode("RightToLeft").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ShowIntrotext") Then
                        ddlIntrotext.SelectedValue = moduleSettings.SelectSingleNode("ShowIntrotext").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroTransitionEffect") Then
                        ddlIntroTransitionEffect.SelectedValue = moduleSettings.SelectSingleNode("IntroTransitionEffect").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroEffect") Then
                        ddlIntroEffect.SelectedValue = moduleSettings.SelectSingleNode("IntroEffect").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroOrientation") Then
                        ddlIntroOrientation.SelectedValue = moduleSettings.SelectSingleNode("IntroOrientation").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroLayout") Then
                        ddlIntroLayout.SelectedValue = moduleSettings.SelectSingleNode("IntroLayout").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ExitBehavior") Then
                        ddlExitBehavior.SelectedValue = moduleSettings.SelectSingleNode("ExitBehavior").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroTransitionDelay") Then
                        txtIntroTransitionDelay.Text = moduleSettings.SelectSingleNode("IntroTransitionDelay").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroBorderWidth") Then
                        txtIntroBorderWidth.Text = moduleSettings.SelectSingleNode("IntroBorderWidth").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroBorderColor") Then
                        txtIntroBorderColor.Text = moduleSettings.SelectSingleNode("IntroBorderColor").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroBackgroundOpacity") Then
                        ddlIntroBackgroundOpacity.SelectedValue = moduleSettings.SelectSingleNode("IntroBackgroundOpacity").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroBackgroundColor") Then
                        txtIntroBackgroundColor.Text = moduleSettings.SelectSingleNode("IntroBackgroundColor").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroWidth") Then
                        txtIntroWidth.Text = moduleSettings.SelectSingleNode("IntroWidth").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("IntroHeight") Then
                        txtIntroHeight.Text = moduleSettings.SelectSingleNode("IntroHeight").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("RoundCorners") Then
                        ddlRoundCorners.SelectedValue = moduleSettings.SelectSingleNode("RoundCorners").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("TopLeft") Then
                        ddlTopLeft.SelectedValue = moduleSettings.SelectSingleNode("TopLeft").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("TopRight") Then
                        ddlTopRight.SelectedValue = moduleSettings.SelectSingleNode("TopRight").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("BottomLeft") Then
                        ddlBottomLeft.SelectedValue = moduleSettings.SelectSingleNode("BottomLeft").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("BottomRight") Then
                        ddlBottomRight.SelectedValue = moduleSettings.SelectSingleNode("BottomRight").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("CornerPattern") Then
                        ddlCornerPattern.SelectedValue = moduleSettings.SelectSingleNode("CornerPattern").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("CornerSize") Then
                        txtCornerSize.Text = moduleSettings.SelectSingleNode("CornerSize").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ShowTooltip") Then
                        ddlShowTooltip.SelectedValue = moduleSettings.SelectSingleNode("ShowTooltip").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("TooltipStyle") Then
                        ' Stored values naming the admin-only styles, which BindTooltips leaves
                        ' out of the list, are shown as Default-Yellow. This keeps the selection
                        ' among listed items. The comparison ignores case.
                        If moduleSettings.SelectSingleNode("TooltipStyle").InnerText.ToLower = "default-admin" Or moduleSettings.SelectSingleNode("TooltipStyle").InnerText.ToLower = "template-tip" Then
                            ddlTooltipStyle.SelectedValue = "Default-Yellow"
                        Else
                            ' Any other stored style is selected as-is, so it must still exist as
                            ' a folder under Resources/Tooltip/Styles.
                            ddlTooltipStyle.SelectedValue = moduleSettings.SelectSingleNode("TooltipStyle").InnerText
                        End If
                    End If

                    If moduleSettings.OuterXml.Contains("AlignX") Then
                        ddlAlignX.SelectedValue = moduleSettings.SelectSingleNode("AlignX").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("AlignY") Then
                        ddlAlignY.SelectedValue = moduleSettings.SelectSingleNode("AlignY").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("FollowCursor") Then
                        ddlFollowCursor.SelectedValue = moduleSettings.SelectSingleNode("FollowCursor").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("OffsetX") Then
                        txtOffsetX.Text = moduleSettings.SelectSingleNode("OffsetX").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("OffsetY") Then
                        txtOffsetY.Text = moduleSettings.SelectSingleNode("OffsetY").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ShowTimeout") Then
                        txtShowTimeout.Text = moduleSettings.SelectSingleNode("ShowTimeout").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("HideTimeout") Then
                        txtHideTimeout.Text = moduleSettings.SelectSingleNode("HideTimeout").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ShowProgressBar") Then
                        ddlShowProgressBar.SelectedValue = moduleSettings.SelectSingleNode("ShowProgressBar").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("ProgressBarColor") Then
                        txtProgressBarColor.Text = moduleSettings.SelectSingleNode("ProgressBarColor").InnerText
                    End If

                    ' Preselects this zone so a record without a TimeZone element still shows a
                    ' defined choice. A stored value replaces it just below.
                    ddlTimeZone.SelectedValue = "Pacific Standard Time"

                    If moduleSettings.OuterXml.Contains("TimeZone") Then
                        ddlTimeZone.SelectedValue = moduleSettings.SelectSingleNode("TimeZone").InnerText
                    End If
                    If moduleSettings.OuterXml.Contains("StartCallback") Then
                        txtStartCallback.Text = moduleSettings.SelectSingleNode("StartCallback").InnerText
                    End If

                    If moduleSettings.OuterXml.Contains("EndCallback") Then
                        txtEndCallback.Text = moduleSettings.SelectSingleNode("EndCallback").InnerText
                    End If

                Else
                    ' A record exists but holds no Settings content, so the form starts from the
                    ' template's defaults.
                    BindFromXML()
                End If

            Else
                ' The module has no stored record yet, as on first use, so the template's defaults
                ' fill the form.
                BindFromXML()
            End If

        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies a template's defaults from Templates/&lt;name&gt;/Properties.xml into the form. It
    ''' runs on first load when nothing is stored, and after a template radio is chosen. A field is
    ''' overwritten only when its element exists and is non-empty, so every other control keeps its
    ''' current value. Options such as Direction, Interval, the caching fields and the tooltip
    ''' fields never come from the template.
    ''' </summary>
    Private Sub BindFromXML()

        Try
            ' If no template has been chosen yet, the first subfolder in GetDirectories order that
            ' has a Properties.xml becomes the template. For subfolders Alpha (no file) and Beta
            ' (file), the label becomes Beta. If no folder qualifies, the label stays empty and
            ' the lookup below finds no file.
            If String.IsNullOrEmpty(lblTemplateName.Text) Then
                Dim dir As New DirectoryInfo(Server.MapPath(ResolveUrl("Templates/")))
                If (dir.Exists) Then
                    Dim directories() As DirectoryInfo = dir.GetDirectories()
                    For Each di In directories
                        Dim PropFile As String = Server.MapPath(ResolveUrl("Templates/" & di.Name & "/Properties.xml"))
                        If (IO.File.Exists(PropFile)) Then
                            lblTemplateName.Text = di.Name
                            Exit For
                        End If
                    Next
                End If

            End If
            ' The template used is whatever the label now holds, which is either the one just
            ' picked above or one set earlier by BindSettings or the radio handler.
            Dim templatexmlname As String = lblTemplateName.Text
            Dim propertiesFile = Server.MapPath(ResolveUrl("Templates/" & templatexmlname & "/Properties.xml"))
            ' If the chosen template has no Properties.xml, the form is left unchanged.
            If (IO.File.Exists(propertiesFile)) Then
                Dim propDoc As New XmlDocument
                propDoc.XmlResolver = Nothing
                propDoc.Load(propertiesFile)
                If propDoc.OuterXml.Contains("Properties") Then
                    Dim CurrentNode As XmlNode = propDoc.SelectSingleNode("Properties")
                    ' Width and height are looked up as lower-case elements, unlike the other
                    ' names here. XPath names are case-sensitive, so a Properties.xml must spell
                    ' them width and height to take effect.
                    If Not CurrentNode.SelectSingleNode("width") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("width").InnerText) Then
                            txtWidth.Text = CurrentNode.SelectSingleNode("width").InnerText
                        End If
                    End If

                    If Not CurrentNode.SelectSingleNode("height") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("height").InnerText) Then
                            txtHeight.Text = CurrentNode.SelectSingleNode("height").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("SidebarWidth") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("SidebarWidth").InnerText) Then
                            txtSidebarWidth.Text = CurrentNode.SelectSingleNode("SidebarWidth").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("BorderWidth") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("BorderWidth").InnerText) Then
                            txtBorderWidth.Text = CurrentNode.SelectSingleNode("BorderWidth").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("BorderColor") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("BorderColor").InnerText) Then
                            txtBorderColor.Text = CurrentNode.SelectSingleNode("BorderColor").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("BackgroundColor") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("BackgroundColor").InnerText) Then
                            txtBackgroundColor.Text = CurrentNode.SelectSingleNode("BackgroundColor").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("PreloadColor") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("PreloadColor").InnerText) Then
                            txtPreloadColor.Text = CurrentNode.SelectSingleNode("PreloadColor").InnerText
                        End If
                    End If
                    ' The same rule as in BindSettings applies: a template value missing from the
                    ' drop-down throws, the Catch reports it, and the remaining fields are
                    ' skipped.
                    If Not CurrentNode.SelectSingleNode("Effect") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("Effect").InnerText) Then
                            ddlEffect.SelectedValue = CurrentNode.SelectSingleNode("Effect").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("TransitionEffect") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("TransitionEffect").InnerText) Then
                            ddlTransitionEffect.SelectedValue = CurrentNode.SelectSingleNode("TransitionEffect").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("Orientation") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("Orientation").InnerText) Then
                            ddlOrientation.SelectedValue = CurrentNode.SelectSingleNode("Orientation").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("SlideLayout") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("SlideLayout").InnerText) Then
                            ddlSlideLayout.SelectedValue = CurrentNode.SelectSingleNode("SlideLayout").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("ShowController") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("ShowController").InnerText) Then
                            ddlShowController.SelectedValue = CurrentNode.SelectSingleNode("ShowController").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("ShowMainNavigator") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("ShowMainNavigator").InnerText) Then
                            ddlShowMainNavigator.SelectedValue = CurrentNode.SelectSingleNode("ShowMainNavigator").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("ShowIntrotext") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("ShowIntrotext").InnerText) Then
                            ddlIntrotext.SelectedValue = CurrentNode.SelectSingleNode("ShowIntrotext").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("IntroEffect") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("IntroEffect").InnerText) Then
                            ddlIntroEffect.SelectedValue = CurrentNode.SelectSingleNode("IntroEffect").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("IntroOrientation") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("IntroOrientation").InnerText) Then
                            ddlIntroOrientation.SelectedValue = CurrentNode.SelectSingleNode("IntroOrientation").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("ExitBehavior") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("ExitBehavior").InnerText) Then
                            ddlExitBehavior.SelectedValue = CurrentNode.SelectSingleNode("ExitBehavior").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("IntroBorderWidth") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("IntroBorderWidth").InnerText) Then
                            txtIntroBorderWidth.Text = CurrentNode.SelectSingleNode("IntroBorderWidth").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("IntroBorderColor") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("IntroBorderColor").InnerText) Then
                            txtIntroBorderColor.Text = CurrentNode.SelectSingleNode("IntroBorderColor").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("IntroBackgroundOpacity") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("IntroBackgroundOpacity").InnerText) Then
                            ddlIntroBackgroundOpacity.SelectedValue = CurrentNode.SelectSingleNode("IntroBackgroundOpacity").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("IntroBackgroundColor") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("IntroBackgroundColor").InnerText) Then
                            txtIntroBackgroundColor.Text = CurrentNode.SelectSingleNode("IntroBackgroundColor").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("IntroWidth") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("IntroWidth").InnerText) Then
                            txtIntroWidth.Text = CurrentNode.SelectSingleNode("IntroWidth").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("IntroHeight") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("IntroHeight").InnerText) Then
                            txtIntroHeight.Text = CurrentNode.SelectSingleNode("IntroHeight").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("ShowProgressBar") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("ShowProgressBar").InnerText) Then
                            ddlShowProgressBar.SelectedValue = CurrentNode.SelectSingleNode("ShowProgressBar").InnerText
                        End If
                    End If
                    If Not CurrentNode.SelectSingleNode("ProgressBarColor") Is Nothing Then
                        If Not String.IsNullOrEmpty(CurrentNode.SelectSingleNode("ProgressBarColor").InnerText) Then
                            txtProgressBarColor.Text = CurrentNode.SelectSingleNode("ProgressBarColor").InnerText
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Serializes every form field into one Settings XML string and stores it under this ModuleId.
    ''' Each text box value is trimmed, and an empty result falls back to a fixed default;
    ''' drop-downs contribute their selected value. Every value passes through XMLEncode, so
    ''' characters such as &lt; or &amp; in the callback boxes are escaped instead of breaking the
    ''' document. BindSettings reads elements back by name, so their order here does not matter.
    ''' </summary>
    Private Sub SaveSettings()
        Try
            ' The template name is whatever lblTemplateName holds at this point, as set by
            ' BindSettings, BindFromXML or the radio-button handler.
            Dim templateName As String = IIf(lblTemplateName.Text Is Nothing, "Default", lblTemplateName.Text)
            ' A width box holding only spaces trims to an empty string and is saved as 500, while
            ' "640 " is saved as 640. IIf returns Object, which is converted to String on
            ' assignment.
            Dim GeneralWidth As String = IIf(Not String.IsNullOrEmpty(txtWidth.Text.Trim()), txtWidth.Text.Trim(), "500")
            Dim GeneralHeight As String = IIf(Not String.IsNullOrEmpty(txtHeight.Text.Trim()), txtHeight.Text.Trim(), "308")
            Dim SidebarWidth As String = IIf(Not String.IsNullOrEmpty(txtSidebarWidth.Text.Trim()), txtSidebarWidth.Text.Trim(), "200")
            Dim FrameBorderWidth As String = IIf(Not String.IsNullOrEmpty(txtBorderWidth.Text.Trim()), txtBorderWidth.Text.Trim(), "1")
            Dim FrameBorderColor As String = IIf(Not String.IsNullOrEmpty(txtBorderColor.Text.Trim()), txtBorderColor.Text.Trim(), "CCCCCC")
            Dim FrameBackgroundColor As String = IIf(Not String.IsNullOrEmpty(txtBackgroundColor.Text.Trim()), txtBackgroundColor.Text.Trim(), "FFFFFF")
            Dim FramePreloadColor As String = IIf(Not String.IsNullOrEmpty(txtPreloadColor.Text.Trim()), txtPreloadColor.Text.Trim(), "FFFFFF")
            Dim TransitionEffect As String = IIf(Not ddlEffect.SelectedValue Is Nothing, ddlEffect.SelectedValue, "linear")
            Dim TransitionImageEffect As String = IIf(Not ddlTransitionEffect.SelectedValue Is Nothing, ddlTransitionEffect.SelectedValue, "fade")
            Dim TransitionOrientation As String = IIf(Not ddlOrientation.SelectedValue Is Nothing, ddlOrientation.SelectedValue, "vertical")
            Dim SlideLayout As String = IIf(Not ddlSlideLayout.SelectedValue Is Nothing, ddlSlideLayout.SelectedValue, "slide")
            Dim TransitionDirection As String = IIf(Not ddlDirection.SelectedValue Is Nothing, ddlDirection.SelectedValue, "forward")
            Dim TransitionSwitchEvent As String = IIf(Not ddlSwitchEvent.SelectedValue Is Nothing, ddlSwitchEvent.SelectedValue, "mouseClick")
            Dim TransitionDelay As String = IIf(Not String.IsNullOrEmpty(txtTransitionDelay.Text.Trim()), txtTransitionDelay.Text.Trim(), "1000")
            Dim SlideInterval As String = IIf(Not String.IsNullOrEmpty(txtInterval.Text.Trim()), txtInterval.Text.Trim(), "5000")
            Dim PreloadImageDuration As String = IIf(Not String.IsNullOrEmpty(txtPreloadDuration.Text.Trim()), txtPreloadDuration.Text.Trim(), "500")
            Dim SliderRandomShow As String = IIf(Not ddlRandomShow.SelectedValue Is Nothing, ddlRandomShow.SelectedValue, "Disable")
            ' Number of slides and repeat fall back to an empty string, so an empty element is
            ' stored and read back as an empty box.
            Dim SliderNumberOfSlides As String = IIf(Not String.IsNullOrEmpty(txtNumberOfSlides.Text.Trim()), txtNumberOfSlides.Text.Trim(), "")
            Dim SliderStartItem As String = IIf(Not String.IsNullOrEmpty(txtStartItem.Text.Trim()), txtStartItem.Text.Trim(), "1")
            Dim Sliderrepeat As String = IIf(Not String.IsNullOrEmpty(txtrepeat.Text.Trim()), txtrepeat.Text.Trim(), "")
            Dim ImageQuality As String = IIf(Not ddlImageQuality.SelectedValue Is Nothing, ddlImageQuality.SelectedValue, "default")
            Dim ResizeMode As String = IIf(Not ddlResizeMode.SelectedValue Is Nothing, ddlResizeMode.SelectedValue, "Crop")
            Dim ServerCache As String = IIf(Not ddlServerCache.SelectedValue Is Nothing, ddlServerCache.SelectedValue, "Enable")
            Dim ClientCache As String = IIf(Not ddlClientCache.SelectedValue Is Nothing, ddlClientCache.SelectedValue, "Enable")
            Dim ClientCacheExpiration As String = IIf(Not String.IsNullOrEmpty(txtClientCacheExpiration.Text.Trim()), txtClientCacheExpiration.Text.Trim(), "96")
            Dim ShowController As String = IIf(Not ddlShowController.SelectedValue Is Nothing, ddlShowController.SelectedValue, "true")
            Dim ControllerAutoPlay As String = IIf(Not ddlAutoPlay.SelectedValue Is Nothing, ddlAutoPlay.SelectedValue, "True")
            Dim ControllerMouseWheel As String = IIf(Not ddlMouseWheel.SelectedValue Is Nothing, ddlMouseWheel.SelectedValue, "True")
            Dim PauseOnMouseover As String = IIf(Not ddlPauseOnMouseover.SelectedValue Is Nothing, ddlPauseOnMouseover.SelectedValue, "True")
            Dim ShowMainNavigator As String = IIf(Not ddlShowMainNavigator.SelectedValue Is Nothing, ddlShowMainNavigator.SelectedValue, "True")
            Dim RightToLeft As String = IIf(Not ddlRightToLeft.SelectedValue Is Nothing, ddlRightToLeft.SelectedValue, "false")
            Dim IntrotextShow As String = IIf(Not ddlIntrotext.SelectedValue Is Nothing, ddlIntrotext.SelectedValue, "True")
            Dim IntrotextTransitionEffect As String = IIf(Not ddlIntroTransitionEffect.SelectedValue Is Nothing, ddlIntroTransitionEffect.SelectedValue, "move")
            Dim IntrotextEffect As String = IIf(Not ddlIntroEffect.SelectedValue Is Nothing, ddlIntroEffect.SelectedValue, "linear")
            Dim IntrotextOrientation As String = IIf(Not ddlIntroOrientation.SelectedValue Is Nothing, ddlIntroOrientation.SelectedValue, "horizontal_left")
            Dim IntrotextLayout As String = IIf(Not ddlIntroLayout.SelectedValue Is Nothing, ddlIntroLayout.SelectedValue, "stack")
            Dim ExitBehavior As String = IIf(Not ddlExitBehavior.SelectedValue Is Nothing, ddlExitBehavior.SelectedValue, "return")
            Dim IntrotextTransitionDelay As String = IIf(Not String.IsNullOrEmpty(txtIntroTransitionDelay.Text.Trim()), txtIntroTransitionDelay.Text.Trim(), "800")
            Dim IntrotextBorderWidth As String = IIf(Not String.IsNullOrEmpty(txtIntroBorderWidth.Text.Trim()), txtIntroBorderWidth.Text.Trim(), "0")
            Dim IntrotextBorderColor As String = IIf(Not String.IsNullOrEmpty(txtIntroBorderColor.Text.Trim()), txtIntroBorderColor.Text.Trim(), "CCCCCC")
            Dim IntrotextBackgroundOpacity As String = IIf(Not ddlIntroBackgroundOpacity.SelectedValue Is Nothing, ddlIntroBackgroundOpacity.SelectedValue, "80")
            Dim IntrotextBackgroundColor As String = IIf(Not String.IsNullOrEmpty(txtIntroBackgroundColor.Text.Trim()), txtIntroBackgroundColor.Text.Trim(), "000000")
            Dim IntrotextWidth As String = IIf(Not String.IsNullOrEmpty(txtIntroWidth.Text.Trim()), txtIntroWidth.Text.Trim(), "auto")
            Dim IntrotextHeight As String = IIf(Not String.IsNullOrEmpty(txtIntroHeight.Text.Trim()), txtIntroHeight.Text.Trim(), "auto")
            Dim RoundCorners As String = IIf(Not ddlRoundCorners.SelectedValue Is Nothing, ddlRoundCorners.SelectedValue, "False")
            Dim TopLeft As String = IIf(Not ddlTopLeft.SelectedValue Is Nothing, ddlTopLeft.SelectedValue, "True")
            Dim TopRight As String = IIf(Not ddlTopRight.SelectedValue Is Nothing, ddlTopRight.SelectedValue, "True")
            Dim BottomLeft As String = IIf(Not ddlBottomLeft.SelectedValue Is Nothing, ddlBottomLeft.SelectedValue, "True")
            Dim BottomRight As String = IIf(Not ddlBottomRight.SelectedValue Is Nothing, ddlBottomRight.SelectedValue, "True")
            Dim CornerPattern As String = IIf(Not ddlCornerPattern.SelectedValue Is Nothing, ddlCornerPattern.SelectedValue, "round")
            Dim CornerSize As String = IIf(Not String.IsNullOrEmpty(txtCornerSize.Text.Trim()), txtCornerSize.Text.Trim(), "12")
            Dim ShowTooltip As String = IIf(Not ddlShowTooltip.SelectedValue Is Nothing, ddlShowTooltip.SelectedValue, "True")
            Dim TooltipStyle As String = IIf(Not ddlTooltipStyle.SelectedValue Is Nothing, ddlTooltipStyle.SelectedValue, "Default- White")
            Dim TooltipAlignX As String = IIf(Not ddlAlignX.SelectedValue Is Nothing, ddlAlignX.SelectedValue, "center")
            Dim TooltipAlignY As String = IIf(Not ddlAlignY.SelectedValue Is Nothing, ddlAlignY.SelectedValue, "top")
            Dim TooltipFollowCursor As String = IIf(Not ddlFollowCursor.SelectedValue Is Nothing, ddlFollowCursor.SelectedValue, "false")
            Dim TooltipOffsetX As String = IIf(Not String.IsNullOrEmpty(txtOffsetX.Text.Trim()), txtOffsetX.Text.Trim(), "0")
            Dim TooltipOffsetY As String = IIf(Not String.IsNullOrEmpty(txtOffsetY.Text.Trim()), txtOffsetY.Text.Trim(), "0")
            Dim TooltipShowTimeout As String = IIf(Not String.IsNullOrEmpty(txtShowTimeout.Text.Trim()), txtShowTimeout.Text.Trim(), "")
            Dim TooltipHideTimeout As String = IIf(Not String.IsNullOrEmpty(txtHideTimeout.Text.Trim()), txtHideTimeout.Text.Trim(), "")
            Dim ProgressBarShowProgressBar As String = IIf(Not ddlShowProgressBar.SelectedValue Is Nothing, ddlShowProgressBar.SelectedValue, "true")
            Dim ProgressBarColor As String = IIf(Not String.IsNullOrEmpty(txtProgressBarColor.Text.Trim()), txtProgressBarColor.Text.Trim(), "CCCCCC")
            ' This fallback aside, the stored TimeZone is the drop-down's selected value, which
            ' BindSettings later reselects by value.
            Dim Timezone As String = IIf(Not ddlTimeZone.SelectedValue Is Nothing, ddlTimeZone.SelectedValue, "0")
            Dim StartCallBack As String = IIf(Not String.IsNullOrEmpty(txtStartCallback.Text.Trim()), txtStartCallback.Text.Trim(), "")
            Dim EndCallBack As String = IIf(Not String.IsNullOrEmpty(txtEndCallback.Text.Trim()), txtEndCallback.Text.Trim(), "")
            ' The document is built by concatenation, and every element is written on every save.
            ' That is why a saved record carries each name BindSettings looks for.
            Dim contentXML As String = ""
            contentXML = contentXML & "<Settings>"
            contentXML = contentXML & "<Template>" & XMLEncode(templateName) & "</Template>"
            contentXML = contentXML & "<Width>" & XMLEncode(GeneralWidth) & "</Width>"
            contentXML = contentXML & "<Height>" & XMLEncode(GeneralHeight) & "</Height>"
            contentXML = contentXML & "<SidebarWidth>" & XMLEncode(SidebarWidth) & "</SidebarWidth>"
            contentXML = contentXML & "<BorderWidth>" & XMLEncode(FrameBorderWidth) & "</BorderWidth>"
            contentXML = contentXML & "<BorderColor>" & XMLEncode(FrameBorderColor) & "</BorderColor>"
            contentXML = contentXML & "<BackgroundColor>" & XMLEncode(FrameBackgroundColor) & "</BackgroundColor>"
            contentXML = contentXML & "<PreloadColor>" & XMLEncode(FramePreloadColor) & "</PreloadColor>"
            contentXML = contentXML & "<Effect>" & XMLEncode(TransitionEffect) & "</Effect>"
            contentXML = contentXML & "<TransitionEffect>" & XMLEncode(TransitionImageEffect) & "</TransitionEffect>"
            contentXML = contentXML & "<Orientation>" & XMLEncode(TransitionOrientation) & "</Orientation>"
            contentXML = contentXML & "<SlideLayout>" & XMLEncode(SlideLayout) & "</SlideLayout>"
            contentXML = contentXML & "<Direction>" & XMLEncode(TransitionDirection) & "</Direction>"
            contentXML = contentXML & "<SwitchEvent>" & XMLEncode(TransitionSwitchEvent) & "</SwitchEvent>"
            contentXML = contentXML & "<TransitionDelay>" & XMLEncode(TransitionDelay) & "</TransitionDelay>"
            contentXML = contentXML & "<Interval>" & XMLEncode(SlideInterval) & "</Interval>"
            contentXML = contentXML & "<PreloadDuration>" & XMLEncode(PreloadImageDuration) & "</PreloadDuration>"
            contentXML = contentXML & "<ShowController>" & XMLEncode(ShowController) & "</ShowController>"
            contentXML = contentXML & "<AutoPlay>" & XMLEncode(ControllerAutoPlay) & "</AutoPlay>"
            contentXML = contentXML & "<MouseWheel>" & XMLEncode(ControllerMouseWheel) & "</MouseWheel>"
            contentXML = contentXML & "<PauseOnMouseover>" & XMLEncode(PauseOnMouseover) & "</PauseOnMouseover>"
            contentXML = contentXML & "<ShowMainNavigator>" & XMLEncode(ShowMainNavigator) & "</ShowMainNavigator>"
            contentXML = contentXML & "<RightToLeft>" & XMLEncode(RightToLeft) & "</RightToLeft>"
            contentXML = contentXML & "<RandomShow>" & XMLEncode(SliderRandomShow) & "</RandomShow>"
            contentXML = contentXML & "<NumberOfSlides>" & XMLEncode(SliderNumberOfSlides) & "</NumberOfSlides>"
            contentXML = contentXML & "<StartItem>" & XMLEncode(SliderStartItem) & "</StartItem>"
            contentXML = contentXML & "<repeat>" & XMLEncode(Sliderrepeat) & "</repeat>"
            contentXML = contentXML & "<ShowIntrotext>" & XMLEncode(IntrotextShow) & "</ShowIntrotext>"
            contentXML = contentXML & "<IntroTransitionEffect>" & XMLEncode(IntrotextTransitionEffect) & "</IntroTransitionEffect>"
            contentXML = contentXML & "<IntroEffect>" & XMLEncode(IntrotextEffect) & "</IntroEffect>"
            contentXML = contentXML & "<IntroOrientation>" & XMLEncode(IntrotextOrientation) & "</IntroOrientation>"
            contentXML = contentXML & "<IntroLayout>" & XMLEncode(IntrotextLayout) & "</IntroLayout>"
            contentXML = contentXML & "<ExitBehavior>" & XMLEncode(ExitBehavior) & "</ExitBehavior>"
            contentXML = contentXML & "<IntroTransitionDelay>" & XMLEncode(IntrotextTransitionDelay) & "</IntroTransitionDelay>"
            contentXML = contentXML & "<IntroBorderWidth>" & XMLEncode(IntrotextBorderWidth) & "</IntroBorderWidth>"
            contentXML = contentXML & "<IntroBorderColor>" & XMLEncode(IntrotextBorderColor) & "</IntroBorderColor>"
            contentXML = contentXML & "<IntroBackgroundOpacity>" & XMLEncode(IntrotextBackgroundOpacity) & "</IntroBackgroundOpacity>"
            contentXML = contentXML & "<IntroBackgroundColor>" & XMLEncode(IntrotextBackgroundColor) & "</IntroBackgroundColor>"
            contentXML = contentXML & "<IntroWidth>" & XMLEncode(IntrotextWidth) & "</IntroWidth>"
            contentXML = contentXML & "<IntroHeight>" & XMLEncode(IntrotextHeight) & "</IntroHeight>"
            contentXML = contentXML & "<RoundCorners>" & XMLEncode(RoundCorners) & "</RoundCorners>"
            contentXML = contentXML & "<TopLeft>" & XMLEncode(TopLeft) & "</TopLeft>"
            contentXML = contentXML & "<TopRight>" & XMLEncode(TopRight) & "</TopRight>"
            contentXML = contentXML & "<BottomLeft>" & XMLEncode(BottomLeft) & "</BottomLeft>"
            contentXML = contentXML & "<BottomRight>" & XMLEncode(BottomRight) & "</BottomRight>"
            contentXML = contentXML & "<CornerPattern>" & XMLEncode(CornerPattern) & "</CornerPattern>"
            contentXML = contentXML & "<CornerSize>" & XMLEncode(CornerSize) & "</CornerSize>"
            contentXML = contentXML & "<ShowTooltip>" & XMLEncode(ShowTooltip) & "</ShowTooltip>"
            contentXML = contentXML & "<TooltipStyle>" & XMLEncode(TooltipStyle) & "</TooltipStyle>"
            contentXML = contentXML & "<AlignX>" & XMLEncode(TooltipAlignX) & "</AlignX>"
            contentXML = contentXML & "<AlignY>" & XMLEncode(TooltipAlignY) & "</AlignY>"
            contentXML = contentXML & "<FollowCursor>" & XMLEncode(TooltipFollowCursor) & "</FollowCursor>"
            contentXML = contentXML & "<OffsetX>" & XMLEncode(TooltipOffsetX) & "</OffsetX>"
            contentXML = contentXML & "<OffsetY>" & XMLEncode(TooltipOffsetY) & "</OffsetY>"
            contentXML = contentXML & "<ShowTimeout>" & XMLEncode(TooltipShowTimeout) & "</ShowTimeout>"
            contentXML = contentXML & "<HideTimeout>" & XMLEncode(TooltipHideTimeout) & "</HideTimeout>"
            contentXML = contentXML & "<ImageQuality>" & XMLEncode(ImageQuality) & "</ImageQuality>"
            contentXML = contentXML & "<ResizeMode>" & XMLEncode(ResizeMode) & "</ResizeMode>"
            contentXML = contentXML & "<ServerCache>" & XMLEncode(ServerCache) & "</ServerCache>"
            contentXML = contentXML & "<ClientCache>" & XMLEncode(ClientCache) & "</ClientCache>"
            contentXML = contentXML & "<ClientCacheExpiration>" & XMLEncode(ClientCacheExpiration) & "</ClientCacheExpiration>"
            contentXML = contentXML & "<ShowProgressBar>" & XMLEncode(ProgressBarShowProgressBar) & "</ShowProgressBar>"
            contentXML = contentXML & "<ProgressBarColor>" & XMLEncode(ProgressBarColor) & "</ProgressBarColor>"
            contentXML = contentXML & "<TimeZone>" & XMLEncode(Timezone) & "</TimeZone>"
            contentXML = contentXML & "<StartCallback>" & XMLEncode(StartCallBack) & "</StartCallback>"
            contentXML = contentXML & "<EndCallback>" & XMLEncode(EndCallBack) & "</EndCallback>"
            ' Records the save time, converted from DateTime.Now by Utils.ConvertToUnixTimestamp.
            ' BindSettings does not load it into the form.
            contentXML = contentXML & "<LastWriteTime>" & XMLEncode(CStr(Utils.ConvertToUnixTimestamp(DateTime.Now))) & "</LastWriteTime>"
            contentXML = contentXML & "</Settings>"

            ' The previous record is fetched before writing. Whether it exists decides between
            ' UpdateSettings and AddSettings, and its old content stays in settings for the
            ' right-to-left comparison below.
            Dim controller As New SlideController
            Dim settings As SliderSettingsInfo = controller.GetSettings(ModuleId)
            If settings IsNot Nothing Then
                controller.UpdateSettings(ModuleId, contentXML)
            Else
                controller.AddSettings(ModuleId, contentXML)
            End If

            ' This block applies only when an earlier record existed. If its RightToLeft differs
            ' from the value just saved, the browser is sent to a fresh load of this configuration
            ' control so the page is rebuilt with the new direction. For example, stored "false"
            ' and saved "true" triggers the redirect, while an unchanged value lets the postback
            ' finish normally.
            If settings IsNot Nothing Then
                Dim settingsContent As String = settings.Settings
                If settingsContent.Contains("Settings") Then
                    Dim moduleSettings As XmlNode = Common.Globals.GetContent(settingsContent, "Settings")
                    If moduleSettings.OuterXml.Contains("RightToLeft") Then
                        If moduleSettings.SelectSingleNode("RightToLeft").InnerText <> RightToLeft Then
                            ' Passing True ends the current response at this point, so nothing
                            ' after the redirect runs for this request.
                            Response.Redirect(EditUrl("adminctl", "Configuration", "ControlPanel"), True)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub
#End Region


#Region "Properties"

    ''' <summary>
    ''' Exposes the hosting page as DNN's CDefault page type, and the attributes hide it from the
    ''' designer and from design-time serialization. DirectCast throws InvalidCastException if the
    ''' control is hosted on any other page type.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)>
    Public ReadOnly Property BasePage() As CDefault
        Get
            Return DirectCast(Me.Page, CDefault)
        End Get
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Runs before Page_Load on every request. It sets the highlighted style of the first
    ''' control-panel tab, whose background points at an icon in this control's folder. It also
    ''' gives each settings panel its localized caption, using the resource key named after the
    ''' panel.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            ActiveTab.Text = "<style type=""text/css"">div.DreamSlider-cotrolpanel ul.Tabs #li1 a {background: url(" & ResolveUrl("Resources/Images/ControlPanel/icon_settings32_hover.png") & ") no-repeat 50% 23%;}</style>"
            pnlTemplate.GroupingText = LocalizeString("pnlTemplate")
            pnlFrame.GroupingText = LocalizeString("pnlFrame")
            pnlTransition.GroupingText = LocalizeString("pnlTransition")
            pnlAdditionalSettings.GroupingText = LocalizeString("pnlAdditionalSettings")
            pnlSlides.GroupingText = LocalizeString("pnlSlides")
            pnlIntrotext.GroupingText = LocalizeString("pnlIntrotext")
            pnlTooltip.GroupingText = LocalizeString("pnlTooltip")
            pnlImage.GroupingText = LocalizeString("pnlImage")
            pnlProgressBar.GroupingText = LocalizeString("pnlProgressBar")
            pnlServerTime.GroupingText = LocalizeString("pnlServerTime")
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fixes the order of work for each request. Scripts and validator messages are set every time.
    ''' Tooltip styles, stored settings and remote-control snippets are bound only on first load,
    ''' with styles before settings so a stored style can be selected; on postbacks the form keeps
    ''' the user's posted values. Template radios are rebuilt last on every request, once the
    ''' template label is known.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            RegisterClientScript()
            BindValidatorsText()
            If Not Page.IsPostBack Then
                BindTooltips()
                BindSettings()
                BindRemoteControls()
            End If
            ' Placed after BindSettings so the stored template is already in the label, and
            ' outside the first-load check so the dynamic radios exist on every postback.
            BindTemplates()
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub
  
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Try
            ' Saving happens only when every validator passed. Otherwise the page re-renders with
            ' the messages set in BindValidatorsText and nothing is stored.
            If Page.IsValid Then SaveSettings()
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles CheckedChanged from the template radios built in BindTemplates. The button's ID is
    ''' the template folder name, which becomes the current template. BindFromXML then overwrites
    ''' the form with that template's defaults, replacing any unsaved edits to those fields. Nothing
    ''' is stored until Update is clicked.
    ''' </summary>
    Private Sub rblTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' Only a RadioButton sender is acted on, because its ID is the sole source of the
            ' template name here.
            If TypeOf sender Is RadioButton Then
                Dim rb As RadioButton = TryCast(sender, RadioButton)
                lblTemplateName.Text = rb.ID
                BindFromXML()
            End If

        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try

    End Sub
#End Region


End Class
