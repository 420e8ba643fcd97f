Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Security.Roles

''' <summary>Adds a slide, or edits the one given by ItemId, with every SlideInfo field.</summary>
Partial Public Class EditContent
    Inherits PortalModuleBase

    Protected chkEnabled, chkTarget, chkShowIntrotext, chkShowContent, chkShowTooltip, chkWrapModules, chkIsSearchable As CheckBox
    Protected ddlLocale As DropDownList
    Protected rblMode As RadioButtonList
    Protected txtSortOrder, txtImagePath, txtImageAlt, txtThumbnailPath, txtThumbnailAlt, txtLink, txtTitle, txtSubTitle, txtDescription, txtContent, txtBreakLine, txtTooltip, txtStartDate, txtEndDate, txtSearchSummary, MediaURL, MediaPreviewImageURL As TextBox
    Protected cblRoles, cblModules As CheckBoxList
    Protected lnkImage, lnkCrop, lnkThumbnail, lnkMedia, lnkPreview, lnkStartDate, lnkEndDate, lnkCancel As HyperLink
    Protected WithEvents valLink, valStartDate, valEndDate As CustomValidator
    Protected WithEvents cmdUpdate As LinkButton
    Protected ctlUpload As UI.Controls.Upload
    Private ItemId As Integer

    Private Function Popup(ByVal page As String, ByVal query As String) As String
        Return "javascript:void(window.open('" & ResolveUrl(page) & "?PortalID=" & PortalId & "&TabID=" & TabId & "&ModuleID=" & ModuleId & "'+" & query & ",'" & page.Replace(".", "") & "','width=800,height=600,scrollbars=1'))"
    End Function

    Private Sub Picker(ByVal lnk As HyperLink, ByVal txt As TextBox, ByVal fileType As String)
        lnk.NavigateUrl = Popup("ImagePicker.aspx", "'&FileType=" & fileType & "&opener=" & txt.ClientID & "'")
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Integer.TryParse(Request.QueryString("ItemId"), ItemId)
        DotNetNuke.Framework.jQuery.RequestRegistration()
        Picker(lnkImage, txtImagePath, "image")
        Picker(lnkThumbnail, txtThumbnailPath, "image")
        Picker(lnkMedia, MediaURL, "media")
        Picker(lnkPreview, MediaPreviewImageURL, "image")
        lnkCrop.NavigateUrl = Popup("ImageCropper.aspx", "'&Path=" & PortalSettings.HomeDirectory & "'+encodeURIComponent(document.getElementById('" & txtImagePath.ClientID & "').value)")
        lnkStartDate.NavigateUrl = Calendar.InvokePopupCal(txtStartDate)
        lnkEndDate.NavigateUrl = Calendar.InvokePopupCal(txtEndDate)
        lnkCancel.NavigateUrl = EditUrl("adminctl", "ManageContent", "ControlPanel")
        ctlUpload.Folder = PortalSettings.HomeDirectory
        ctlUpload.FileExt = "*.jpg;*.jpeg;*.gif;*.png;*.bmp"
        ctlUpload.ScriptData("TabId") = TabId.ToString
        ctlUpload.ScriptData("ModuleId") = ModuleId.ToString
        ctlUpload.OnProgress = "jQuery('#" & ctlUpload.StatusClientID & "').text(fileObj.name + ' ' + data.percentage + '%');"
        ctlUpload.OnComplete = "jQuery('#" & txtImagePath.ClientID & "').val(response);"
        If IsPostBack Then Return
        ddlLocale.Items.Add(PortalSettings.CultureCode)
        cblRoles.Items.Add(New ListItem("All Users", "-2"))
        cblRoles.Items.Add(New ListItem("Unauthenticated Users", "-1"))
        For Each r As RoleInfo In New RoleController().GetPortalRoles(PortalId)
            cblRoles.Items.Add(New ListItem(r.RoleName, r.RoleID.ToString))
        Next
        For Each m As ModuleInfo In New ModuleController().GetModules(PortalId)
            If m.ModuleID <> ModuleId Then cblModules.Items.Add(New ListItem(m.ModuleTitle, m.ModuleID & "," & m.TabID))
        Next
        Dim s As SlideInfo = If(New SlideController().GetSlide(ModuleId, ItemId), New SlideInfo)
        chkEnabled.Checked = s.IsEnabled
        If ddlLocale.Items.FindByValue(s.Locale) Is Nothing Then ddlLocale.Items.Add(s.Locale)
        ddlLocale.SelectedValue = s.Locale
        txtSortOrder.Text = s.SortOrder.ToString
        rblMode.SelectedValue = s.Mode.ToString
        txtImagePath.Text = s.ImagePath
        txtImageAlt.Text = s.ImageAlt
        txtThumbnailPath.Text = s.ThumbnailPath
        txtThumbnailAlt.Text = s.ThumbnailAlt
        txtLink.Text = s.Link
        chkTarget.Checked = s.Target
        chkShowIntrotext.Checked = s.ShowIntrotext
        txtTitle.Text = s.Title
        txtSubTitle.Text = s.SubTitle
        txtDescription.Text = s.Description
        chkShowContent.Checked = s.ShowContent
        txtContent.Text = s.Content
        txtBreakLine.Text = s.BreakLine
        chkShowTooltip.Checked = s.ShowTooltip
        txtTooltip.Text = s.Tooltip
        For Each id As String In (s.Permissions & "").Split(","c)
            If cblRoles.Items.FindByValue(id) IsNot Nothing Then cblRoles.Items.FindByValue(id).Selected = True
        Next
        For Each m As iModule In s.iModules
            If cblModules.Items.FindByValue(m.ModuleId & "," & m.TabId) IsNot Nothing Then cblModules.Items.FindByValue(m.ModuleId & "," & m.TabId).Selected = True
        Next
        chkWrapModules.Checked = s.WrapModules
        If Not String.IsNullOrEmpty(s.MediaPlayer) Then
            For Each x As XElement In XElement.Parse(s.MediaPlayer).Elements
                Dim c As ITextControl = TryCast(FindControl(x.Name.LocalName), ITextControl)
                If c IsNot Nothing Then c.Text = x.Value
            Next
        End If
        If Not Null.IsNull(s.StartDate) Then txtStartDate.Text = s.StartDate.ToString("g")
        If Not Null.IsNull(s.EndDate) Then txtEndDate.Text = s.EndDate.ToString("g")
        chkIsSearchable.Checked = s.IsSearchable
        txtSearchSummary.Text = s.SearchSummary
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        If Not IsPostBack Then ctlUpload.Reload()
    End Sub

    Private Sub Validate(ByVal source As Object, ByVal args As ServerValidateEventArgs) Handles valLink.ServerValidate, valStartDate.ServerValidate, valEndDate.ServerValidate
        args.IsValid = If(source Is valLink, Utils.IsURL(args.Value), Utils.IsDate(args.Value))
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        If Not Page.IsValid Then Return
        Dim ctl As New SlideController
        Dim s As SlideInfo = If(ctl.GetSlide(ModuleId, ItemId), New SlideInfo With {.ModuleId = ModuleId})
        s.IsEnabled = chkEnabled.Checked
        s.Locale = ddlLocale.SelectedValue
        s.SortOrder = CInt(txtSortOrder.Text)
        s.Mode = CInt(rblMode.SelectedValue)
        s.ImagePath = txtImagePath.Text
        s.ImageAlt = txtImageAlt.Text
        s.ThumbnailPath = txtThumbnailPath.Text
        s.ThumbnailAlt = txtThumbnailAlt.Text
        s.Link = txtLink.Text
        s.Target = chkTarget.Checked
        s.ShowIntrotext = chkShowIntrotext.Checked
        s.Title = txtTitle.Text
        s.SubTitle = txtSubTitle.Text
        s.Description = txtDescription.Text
        s.ShowContent = chkShowContent.Checked
        s.Content = txtContent.Text
        s.BreakLine = txtBreakLine.Text
        s.ShowTooltip = chkShowTooltip.Checked
        s.Tooltip = txtTooltip.Text
        s.Permissions = String.Join(",", From i As ListItem In cblRoles.Items Where i.Selected Select i.Value)
        s.Modules = Nothing
        For Each i As ListItem In cblModules.Items
            If i.Selected Then s.iModules.Add(New iModule(CInt(i.Value.Split(","c)(0)), CInt(i.Value.Split(","c)(1)), HttpUtility.HtmlEncode(i.Text)))
        Next
        s.Modules = ctl.iModuleSerializer(s)
        s.WrapModules = chkWrapModules.Checked
        Dim media As New XElement("Settings", New XElement("MediaSource", If(Utils.IsURL(MediaURL.Text), "3", "1")), New XElement("MediaPreviewImageSource", If(Utils.IsURL(MediaPreviewImageURL.Text), "3", "1")))
        For Each id As String In {"MediaURL", "MediaPreviewImageURL", "MediaSkin", "MediaAutostart", "MediaControlbar", "MediaRepeat", "MediaStretching", "MediaVolume", "MediaWmode", "MediaWidth", "MediaHeight"}
            media.Add(New XElement(id, CType(FindControl(id), ITextControl).Text))
        Next
        s.MediaPlayer = If(s.Mode = 2, media.ToString(SaveOptions.DisableFormatting), "")
        s.StartDate = If(txtStartDate.Text = "", Null.NullDate, CDate(txtStartDate.Text))
        s.EndDate = If(txtEndDate.Text = "", Null.NullDate, CDate(txtEndDate.Text))
        s.IsSearchable = chkIsSearchable.Checked
        s.SearchSummary = txtSearchSummary.Text
        If s.ItemId > 0 Then ctl.UpdateSlide(s) Else ctl.AddSlide(s)
        Response.Redirect(EditUrl("adminctl", "ManageContent", "ControlPanel"), True)
    End Sub
End Class
