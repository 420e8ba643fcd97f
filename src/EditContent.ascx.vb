Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Security.Roles
Imports DotNetNuke.Services.Exceptions

''' <summary>
''' Adds a slide, or edits the one given by ItemId, with every SlideInfo field.
''' </summary>
Partial Public Class EditContent
    Inherits PortalModuleBase

#Region " Controls "

    ''' <summary>
    ''' ASP.NET binds each of these fields to the markup control with the same ID, so renaming a
    ''' field means renaming that control in the markup as well.
    ''' </summary>
    Protected chkEnabled, chkTarget, chkShowIntrotext, chkShowContent, chkShowTooltip, chkWrapModules, chkIsSearchable As CheckBox
    Protected ddlLocale As DropDownList
    Protected rblMode As RadioButtonList
    ''' <summary>
    ''' MediaURL and MediaPreviewImageURL have no prefix because their IDs also serve as element
    ''' names in the MediaPlayer XML. Page_Load reads that XML back through FindControl, and
    ''' cmdUpdate_Click writes it from arrMediaControlIds.
    ''' </summary>
    Protected txtSortOrder, txtImagePath, txtImageAlt, txtThumbnailPath, txtThumbnailAlt, txtLink, txtTitle, txtSubTitle, txtDescription, txtContent, txtBreakLine, txtTooltip, txtStartDate, txtEndDate, txtSearchSummary, MediaURL, MediaPreviewImageURL As TextBox
    Protected cblRoles, cblModules As CheckBoxList
    Protected lnkImage, lnkCrop, lnkThumbnail, lnkMedia, lnkPreview, lnkStartDate, lnkEndDate, lnkCancel As HyperLink
    ''' <summary>
    ''' WithEvents lets Validate and cmdUpdate_Click attach through Handles clauses. A single
    ''' Validate handler serves all three validators and tells them apart by the source argument.
    ''' </summary>
    Protected WithEvents valLink, valStartDate, valEndDate As CustomValidator
    Protected WithEvents cmdUpdate As LinkButton
    Protected ctlUpload As UI.Controls.Upload

#End Region

#Region " Private Declarations "

    ''' <summary>
    ''' Page_Load sets this at the start of every request, including postbacks. On a postback Load
    ''' runs before the click event, so cmdUpdate_Click sees the same value.
    ''' </summary>
    Private ItemId As Integer

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns a script link that opens the page in an 800 by 600 window, passing the portal,
    ''' tab and module. The query is a script expression appended to that address.
    ''' </summary>
    Private Function GetPopupUrl(ByVal strPage As String, ByVal strQuery As String) As String
        ' For example, GetPopupUrl("ImagePicker.aspx", "'&FileType=image'") gives
        ' window.open('…/ImagePicker.aspx?PortalID=…&TabID=…&ModuleID=…'+'&FileType=image','ImagePickeraspx',…).
        ' Stripping the dot gives each page a fixed window name, so repeated clicks reuse one
        ' window.
        Return "javascript:void(window.open('" & ResolveUrl(strPage) & "?PortalID=" & PortalId & "&TabID=" & TabId & "&ModuleID=" & ModuleId & "'+" & strQuery & ",'" & strPage.Replace(".", "") & "','width=800,height=600,scrollbars=1'))"
    End Function

    ''' <summary>
    ''' Points the link at the image picker, which writes the chosen file of the given type into
    ''' the text box.
    ''' </summary>
    Private Sub SetPickerUrl(ByVal lnkPicker As HyperLink, ByVal txtTarget As TextBox, ByVal strFileType As String)
        ' The quotes turn the query into a script string literal. opener carries the text box's
        ' ClientID, which ImagePicker stores in its hidden field.
        lnkPicker.NavigateUrl = GetPopupUrl("ImagePicker.aspx", "'&FileType=" & strFileType & "&opener=" & txtTarget.ClientID & "'")
    End Sub

#End Region

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            ' When ItemId is missing or not a number, TryParse leaves it at 0.
            Integer.TryParse(Request.QueryString("ItemId"), ItemId)
            ' jQuery is requested because the upload callbacks set below are jQuery script.
            DotNetNuke.Framework.jQuery.RequestRegistration()
            SetPickerUrl(lnkImage, txtImagePath, "image")
            SetPickerUrl(lnkThumbnail, txtThumbnailPath, "image")
            SetPickerUrl(lnkMedia, MediaURL, "media")
            SetPickerUrl(lnkPreview, MediaPreviewImageURL, "image")
            ' The cropper opens on whatever image path the text box holds when the link is clicked.
            lnkCrop.NavigateUrl = GetPopupUrl("ImageCropper.aspx", "'&Path=" & PortalSettings.HomeDirectory & "'+encodeURIComponent(document.getElementById('" & txtImagePath.ClientID & "').value)")
            lnkStartDate.NavigateUrl = Calendar.InvokePopupCal(txtStartDate)
            lnkEndDate.NavigateUrl = Calendar.InvokePopupCal(txtEndDate)
            ' Cancel and a successful save both lead to the same ManageContent control.
            lnkCancel.NavigateUrl = EditUrl("adminctl", "ManageContent", "ControlPanel")
            ' Uploaded images go to the portal's home folder, and their path fills the image box.
            ctlUpload.Folder = PortalSettings.HomeDirectory
            ctlUpload.FileExt = "*.jpg;*.jpeg;*.gif;*.png;*.bmp"
            ctlUpload.ScriptData("TabId") = TabId.ToString
            ctlUpload.ScriptData("ModuleId") = ModuleId.ToString
            ' These script fragments run in the browser. They use the names fileObj, data and
            ' response, which the upload control's callbacks must supply.
            ctlUpload.OnProgress = "jQuery('#" & ctlUpload.StatusClientID & "').text(fileObj.name + ' ' + data.percentage + '%');"
            ctlUpload.OnComplete = "jQuery('#" & txtImagePath.ClientID & "').val(response);"

            ' The lists and fields are filled only on the first load. On a postback, view state
            ' keeps the user's edits for cmdUpdate_Click. Filling them again would overwrite those
            ' edits and duplicate the list items.
            If Not IsPostBack Then
                ' The list starts with only the portal culture. The slide's own locale is added
                ' below when it differs, so setting SelectedValue finds an item instead of
                ' throwing.
                ddlLocale.Items.Add(PortalSettings.CultureCode)
                ' These entries carry -2 and -1, which are saved into Permissions alongside the
                ' real role IDs.
                cblRoles.Items.Add(New ListItem("All Users", "-2"))
                cblRoles.Items.Add(New ListItem("Unauthenticated Users", "-1"))
                Dim objRoleController As New RoleController
                For Each objRole As RoleInfo In objRoleController.GetPortalRoles(PortalId)
                    cblRoles.Items.Add(New ListItem(objRole.RoleName, objRole.RoleID.ToString))
                Next
                ' Every other module of the portal can be shown in a slide; the value holds its
                ' ModuleID and TabID.
                Dim objModuleController As New ModuleController
                For Each objModule As ModuleInfo In objModuleController.GetModules(PortalId)
                    ' The module hosting this slider is left out. The value has the form
                    ' ModuleID,TabID (for example "412,57"). cmdUpdate_Click splits it on the
                    ' comma, and the iModules loop below rebuilds it in the same form.
                    If objModule.ModuleID <> ModuleId Then cblModules.Items.Add(New ListItem(objModule.ModuleTitle, objModule.ModuleID & "," & objModule.TabID))
                Next

                ' A new slide starts from the defaults of an empty SlideInfo.
                Dim objSlideController As New SlideController
                ' A postback calls GetSlide again in cmdUpdate_Click. Nothing loaded here survives
                ' into that handler except through the controls.
                Dim objSlideInfo As SlideInfo = objSlideController.GetSlide(ModuleId, ItemId)
                If objSlideInfo Is Nothing Then objSlideInfo = New SlideInfo
                chkEnabled.Checked = objSlideInfo.IsEnabled
                If ddlLocale.Items.FindByValue(objSlideInfo.Locale) Is Nothing Then ddlLocale.Items.Add(objSlideInfo.Locale)
                ddlLocale.SelectedValue = objSlideInfo.Locale
                txtSortOrder.Text = objSlideInfo.SortOrder.ToString
                ' rblMode needs an item whose value equals Mode as text. Otherwise the assignment
                ' throws and ProcessModuleLoadException handles it.
                rblMode.SelectedValue = objSlideInfo.Mode.ToString
                txtImagePath.Text = objSlideInfo.ImagePath
                txtImageAlt.Text = objSlideInfo.ImageAlt
                txtThumbnailPath.Text = objSlideInfo.ThumbnailPath
                txtThumbnailAlt.Text = objSlideInfo.ThumbnailAlt
                txtLink.Text = objSlideInfo.Link
                chkTarget.Checked = objSlideInfo.Target
                chkShowIntrotext.Checked = objSlideInfo.ShowIntrotext
                txtTitle.Text = objSlideInfo.Title
                txtSubTitle.Text = objSlideInfo.SubTitle
                txtDescription.Text = objSlideInfo.Description
                chkShowContent.Checked = objSlideInfo.ShowContent
                txtContent.Text = objSlideInfo.Content
                txtBreakLine.Text = objSlideInfo.BreakLine
                chkShowTooltip.Checked = objSlideInfo.ShowTooltip
                txtTooltip.Text = objSlideInfo.Tooltip
                ' Permissions holds the role IDs that may see the slide, separated by commas.
                For Each strRoleId As String In (objSlideInfo.Permissions & "").Split(","c)
                    Dim objRoleItem As ListItem = cblRoles.Items.FindByValue(strRoleId)
                    If Not objRoleItem Is Nothing Then objRoleItem.Selected = True
                Next
                For Each objInnerModule As iModule In objSlideInfo.iModules
                    ' The key must be built exactly like the item values above, with the module
                    ' ID, a comma and then the tab ID.
                    Dim objModuleItem As ListItem = cblModules.Items.FindByValue(objInnerModule.ModuleId & "," & objInnerModule.TabId)
                    If Not objModuleItem Is Nothing Then objModuleItem.Selected = True
                Next
                chkWrapModules.Checked = objSlideInfo.WrapModules
                ' Each media setting is stored in an element named after the control that edits it.
                If Not String.IsNullOrEmpty(objSlideInfo.MediaPlayer) Then
                    ' Malformed XML throws here. That skips the dates and search fields below and
                    ' lands in the Catch.
                    Dim objMediaSettings As XElement = XElement.Parse(objSlideInfo.MediaPlayer)
                    For Each objSetting As XElement In objMediaSettings.Elements
                        ' FindControl looks up the control by ID in this control's naming
                        ' container. An element that names no text control is ignored.
                        Dim objTextControl As ITextControl = TryCast(FindControl(objSetting.Name.LocalName), ITextControl)
                        If Not objTextControl Is Nothing Then objTextControl.Text = objSetting.Value
                    Next
                End If
                ' "g" is the current culture's short date and short time. CDate in cmdUpdate_Click
                ' reads it back under the same culture.
                If Not Null.IsNull(objSlideInfo.StartDate) Then txtStartDate.Text = objSlideInfo.StartDate.ToString("g")
                If Not Null.IsNull(objSlideInfo.EndDate) Then txtEndDate.Text = objSlideInfo.EndDate.ToString("g")
                chkIsSearchable.Checked = objSlideInfo.IsSearchable
                txtSearchSummary.Text = objSlideInfo.SearchSummary
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Try
            ' This runs in PreRender, which comes after Load and after any postback handler of
            ' this request.
            ctlUpload.Reload()
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' The link must be a full URL; both dates must be valid dates.
    ''' </summary>
    Private Sub Validate(ByVal source As Object, ByVal args As ServerValidateEventArgs) Handles valLink.ServerValidate, valStartDate.ServerValidate, valEndDate.ServerValidate
        Try
            ' Validators are told apart by reference. Any source other than valLink gets the date
            ' check.
            If source Is valLink Then
                args.IsValid = Utils.IsURL(args.Value)
            Else
                args.IsValid = Utils.IsDate(args.Value)
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the form into the slide, adding it when it is new, and returns to the slide list.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        Try
            ' The link button causes validation before its Click event fires, so Validate has
            ' already set each validator's result.
            If Page.IsValid Then
                Dim objSlideController As New SlideController
                ' Loading the stored slide keeps any values this form does not edit. A slide that
                ' is not found starts empty, with only ModuleId set.
                Dim objSlideInfo As SlideInfo = objSlideController.GetSlide(ModuleId, ItemId)
                If objSlideInfo Is Nothing Then
                    objSlideInfo = New SlideInfo
                    objSlideInfo.ModuleId = ModuleId
                End If
                objSlideInfo.IsEnabled = chkEnabled.Checked
                objSlideInfo.Locale = ddlLocale.SelectedValue
                ' CInt throws on a sort order that is not numeric. The Catch below then handles
                ' it, and nothing is saved.
                objSlideInfo.SortOrder = CInt(txtSortOrder.Text)
                objSlideInfo.Mode = CInt(rblMode.SelectedValue)
                objSlideInfo.ImagePath = txtImagePath.Text
                objSlideInfo.ImageAlt = txtImageAlt.Text
                objSlideInfo.ThumbnailPath = txtThumbnailPath.Text
                objSlideInfo.ThumbnailAlt = txtThumbnailAlt.Text
                objSlideInfo.Link = txtLink.Text
                objSlideInfo.Target = chkTarget.Checked
                objSlideInfo.ShowIntrotext = chkShowIntrotext.Checked
                objSlideInfo.Title = txtTitle.Text
                objSlideInfo.SubTitle = txtSubTitle.Text
                objSlideInfo.Description = txtDescription.Text
                objSlideInfo.ShowContent = chkShowContent.Checked
                objSlideInfo.Content = txtContent.Text
                objSlideInfo.BreakLine = txtBreakLine.Text
                objSlideInfo.ShowTooltip = chkShowTooltip.Checked
                objSlideInfo.Tooltip = txtTooltip.Text

                Dim lstRoleIds As New List(Of String)
                For Each objRoleItem As ListItem In cblRoles.Items
                    If objRoleItem.Selected Then lstRoleIds.Add(objRoleItem.Value)
                Next
                ' For example, checking All Users and role 5 gives "-2,5". With nothing checked
                ' this is an empty string, which Page_Load reads back as no roles checked.
                objSlideInfo.Permissions = String.Join(",", lstRoleIds.ToArray())

                ' Assigning Modules clears the iModules list, so the checked modules are added
                ' afresh and then serialized back into Modules.
                objSlideInfo.Modules = Nothing
                For Each objModuleItem As ListItem In cblModules.Items
                    If objModuleItem.Selected Then
                        ' Element 0 is the module ID and element 1 the tab ID, in the order the
                        ' item value was built in Page_Load.
                        Dim arrModuleIds() As String = objModuleItem.Value.Split(","c)
                        ' The module title is HTML-encoded before it is stored in the slide.
                        objSlideInfo.iModules.Add(New iModule(CInt(arrModuleIds(0)), CInt(arrModuleIds(1)), HttpUtility.HtmlEncode(objModuleItem.Text)))
                    End If
                Next
                objSlideInfo.Modules = objSlideController.iModuleSerializer(objSlideInfo)
                objSlideInfo.WrapModules = chkWrapModules.Checked

                ' A source of "3" makes the view use the address as written; "1" makes it
                ' relative to the portal's home folder.
                Dim strMediaSource As String = "1"
                If Utils.IsURL(MediaURL.Text) Then strMediaSource = "3"
                Dim strPreviewImageSource As String = "1"
                If Utils.IsURL(MediaPreviewImageURL.Text) Then strPreviewImageSource = "3"
                Dim objMediaSettings As New XElement("Settings")
                objMediaSettings.Add(New XElement("MediaSource", strMediaSource))
                objMediaSettings.Add(New XElement("MediaPreviewImageSource", strPreviewImageSource))
                ' Every ID listed here must be a text control on the page. FindControl on a
                ' missing ID returns Nothing, and reading .Text from it throws. These names are
                ' also the element names Page_Load matches when loading.
                Dim arrMediaControlIds() As String = New String() {"MediaURL", "MediaPreviewImageURL", "MediaSkin", "MediaAutostart", "MediaControlbar", "MediaRepeat", "MediaStretching", "MediaVolume", "MediaWmode", "MediaWidth", "MediaHeight"}
                For Each strControlId As String In arrMediaControlIds
                    ' The settings are collected for every mode and discarded below unless the
                    ' slide is a media slide.
                    objMediaSettings.Add(New XElement(strControlId, CType(FindControl(strControlId), ITextControl).Text))
                Next
                ' Only a media slide keeps its player settings.
                If objSlideInfo.Mode = 2 Then
                    ' DisableFormatting writes the XML on one line, without indentation.
                    objSlideInfo.MediaPlayer = objMediaSettings.ToString(SaveOptions.DisableFormatting)
                Else
                    objSlideInfo.MediaPlayer = ""
                End If

                ' An empty date box means the slide has no start or end.
                If txtStartDate.Text = "" Then
                    objSlideInfo.StartDate = Null.NullDate
                Else
                    ' CDate parses with the current culture, the same one whose "g" format filled
                    ' the box.
                    objSlideInfo.StartDate = CDate(txtStartDate.Text)
                End If
                If txtEndDate.Text = "" Then
                    objSlideInfo.EndDate = Null.NullDate
                Else
                    objSlideInfo.EndDate = CDate(txtEndDate.Text)
                End If
                objSlideInfo.IsSearchable = chkIsSearchable.Checked
                objSlideInfo.SearchSummary = txtSearchSummary.Text

                ' A slide loaded from the store keeps its positive ItemId and is updated. Any
                ' other slide is added.
                If objSlideInfo.ItemId > 0 Then
                    objSlideController.UpdateSlide(objSlideInfo)
                Else
                    objSlideController.AddSlide(objSlideInfo)
                End If
                ' The redirect ends the response with a thread abort, which
                ' ProcessModuleLoadException passes over.
                Response.Redirect(EditUrl("adminctl", "ManageContent", "ControlPanel"), True)
            End If
        Catch exc As Exception
            ' Errors from parsing, saving or media settings all end here, and nothing after the
            ' failing step runs.
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

End Class
