#Region " Namespace "
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports System.IO
Imports System.Web.HttpServerUtility
Imports System.Web
Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Portals
#End Region

#Region " Page "
''' <summary>
''' pop up UI for select image file
''' </summary>
''' <remarks></remarks>
Partial Public Class ImagePicker
    Inherits System.Web.UI.Page

#Region " Private Variables "
    ''' <summary>
    ''' PortalID keeps the raw query text and is only copied into the image handler URLs. It stays
    ''' Nothing when the query has no value.
    ''' </summary>
    Dim PortalID As String
    ''' <summary>
    ''' A new page instance is made for each request, so these fields are parsed again in Page_Load
    ''' on postbacks too. upload_Click relies on that. The -1 remains when the query lacks the
    ''' value.
    ''' </summary>
    Dim TabID As Integer = -1
    Dim ModuleID As Integer = -1
    ''' <summary>
    ''' The value "media", in any letter case, switches both the file listing and the thumbnails.
    ''' Any other value lists images.
    ''' </summary>
    Dim FileType As String = "image"
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' read all existing folder from files
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BindExistFolder()
        Try
            ' Clearing first stops the rebind after an upload from duplicating folders.
            ddlDirectories.Items.Clear()
            Dim strPath As String = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath
            Dim parentDir As New DirectoryInfo(strPath)
            ' The recursion starts at the home folder, so item 0 is always the root. Page_Load
            ' relies on this.
            AddFolderToList(parentDir, strPath)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' add recrusive subfolder to listing
    ''' </summary>
    ''' <param name="di"></param>
    ''' <param name="path"></param>
    ''' <remarks></remarks>
    Private Sub AddFolderToList(ByVal di As DirectoryInfo, ByVal path As String)
        Try
            Dim dirInfoArray() As DirectoryInfo
            Dim info As DirectoryInfo
            ' Removing the home path leaves the part below it. For a subfolder Images\Banners, the
            ' text becomes /Images/Banners/ and the value becomes the home path followed by
            ' Images/Banners\.
            Dim displaypath As String = di.FullName.Replace(path, "").Replace("\", "/")
            Dim localPath As String = di.FullName.Replace(path, "").Replace("\", "/")
            If Not displaypath.StartsWith("/") Then displaypath = "/" & displaypath
            If Not displaypath.EndsWith("/") Then displaypath = displaypath & "/"
            ' The item value is the folder's physical path. ShowImages and upload_Click use it
            ' directly as a folder on disk.
            ddlDirectories.Items.Add(New ListItem(IIf(displaypath = "/", "Root/", displaypath), path & localPath & "\"))
            dirInfoArray = di.GetDirectories
            For Each info In dirInfoArray
                ' Folders named cache, in any letter case, are skipped along with everything under
                ' them. This keeps the handlers' DreamSlider\Cache output out of the list.
                If (info.Name.ToLower = "cache") Then Continue For
                AddFolderToList(info, path)
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' listing all supported file in selected folder
    ''' </summary>
    ''' <param name="p_sPhysicalImageDir"></param>
    ''' <remarks></remarks>
    Private Sub ShowImages(ByVal p_sPhysicalImageDir As String)
        Try
            Dim objParentDirectory As New DirectoryInfo(p_sPhysicalImageDir)
            Dim objArrayList As New ArrayList  ' Empty ArrayList And assign it to datagrid
            ' Add Dir And Images to ArrayList
            If (FileType.ToLower = "media") Then
                AddToList(objParentDirectory.GetFiles("*.mp3"), objArrayList)
                AddToList(objParentDirectory.GetFiles("*.mp4"), objArrayList)
                AddToList(objParentDirectory.GetFiles("*.flv"), objArrayList)
                AddToList(objParentDirectory.GetFiles("*.acc"), objArrayList)
            Else
                AddToList(objParentDirectory.GetFiles("*.png"), objArrayList)
                AddToList(objParentDirectory.GetFiles("*.jpg"), objArrayList)
                AddToList(objParentDirectory.GetFiles("*.jpeg"), objArrayList)
                AddToList(objParentDirectory.GetFiles("*.gif"), objArrayList)
                AddToList(objParentDirectory.GetFiles("*.bmp"), objArrayList)
            End If

            datalistImages.DataSource = objArrayList
            datalistImages.DataBind()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' add image/ media path to arrys
    ''' </summary>
    ''' <param name="FileInfo"></param>
    ''' <param name="objArrayList"></param>
    ''' <remarks></remarks>
    Private Sub AddToList(ByVal FileInfo() As FileInfo, ByRef objArrayList As ArrayList)
        Try
            Dim I As Integer
            Dim objFileInfo As FileInfo
            For I = 0 To FileInfo.Length - 1
                objFileInfo = CType(FileInfo.GetValue(I), FileInfo)
                'Indicate file object
                Dim objImageObject As New ImagePickerInfo
                Dim strPhysicalImageDir As String = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath
                ' Removing the home map path and turning backslashes into slashes gives a path
                ' below the home folder. dlItems_OnItemDataBound later puts the home URL in front
                ' of the item's bound image URL.
                Dim RelativePath As String = objFileInfo.FullName.Replace(strPhysicalImageDir, "").Replace("\", "/")
                objImageObject.Name = objFileInfo.Name
                objImageObject.RelativePath = RelativePath
                ' CLng rounds half to even. For example, 1536 bytes is 1.5 and shows as (2kb), and
                ' files under 512 bytes show (0kb).
                objImageObject.FileSize = "(" & CStr(CLng(objFileInfo.Length / 1024)) & "kb)"
                objArrayList.Add(objImageObject)
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Page load event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The hidden field keeps the client ID of the opener's text box, which SetPickerUrl in
            ' EditContent passes as opener.
            hfopenerControl.Value = Request.QueryString.Get("opener")
            If Not String.IsNullOrEmpty(Request.QueryString.Get("PortalID")) Then
                PortalID = Request.QueryString.Get("PortalID")
            End If

            If Not String.IsNullOrEmpty(Request.QueryString.Get("TabID")) Then
                ' Convert.ToInt32 throws on text that is not numeric, and the Catch below rethrows
                ' that error.
                TabID = Convert.ToInt32(Request.QueryString.Get("TabID"))
            End If

            If Not String.IsNullOrEmpty(Request.QueryString.Get("ModuleID")) Then
                ModuleID = Convert.ToInt32(Request.QueryString.Get("ModuleID"))
            End If

            If Not String.IsNullOrEmpty(Request.QueryString.Get("FileType")) Then
                FileType = Request.QueryString.Get("FileType")
            End If

            If Not Page.IsPostBack Then
                Dim objModules As New ModuleController

                Dim objMInfo As ModuleInfo = objModules.GetModule(ModuleID, TabID)
                If objMInfo IsNot Nothing Then
                    ' A user without edit permission gets the message and no folder list. When no
                    ' module is found, nothing is bound at all.
                    If Security.Permissions.ModulePermissionController.HasModulePermission(objMInfo.ModulePermissions, "EDIT") Then
                        BindExistFolder()
                        ' Item 0 is the home root that BindExistFolder adds first.
                        ShowImages(ddlDirectories.Items(0).Value)
                    Else
                        ddlDirectories.Visible = False
                        Response.Write("You are not allowed to view content of this page.")
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' change listing of files based on selected folder
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub ddlDirectories_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The selected value is the physical folder path that AddFolderToList stored.
            ShowImages(ddlDirectories.SelectedItem.Value)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' data bound event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dlItems_OnItemDataBound(ByVal sender As Object, ByVal e As DataListItemEventArgs) Handles datalistImages.ItemDataBound
        Try
            ' Header, footer and separator items have no image or label, so they are passed over.
            If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
                Dim itemImage As Image = CType(e.Item.FindControl("itemImage"), Image)
                If Not itemImage Is Nothing Then
                    Dim strHomeUrl As String = PortalController.GetCurrentPortalSettings().HomeDirectory
                    Dim strImgUrl As String = itemImage.ImageUrl
                    ' Get source path of image
                    Dim strMapPath As String = strHomeUrl + "/" + strImgUrl
                    Dim strImagePath As String = Server.MapPath(strHomeUrl + "/" + strImgUrl)
                    ' Check if file exists 
                    If (Not File.Exists(strImagePath)) Then Return
                    If (FileType.ToLower = "media") Then
                        ' Every media file shows the same icon. All thumbnails come from
                        ' Image.ashx at 90 by 90, with no ResizeMode given.
                        itemImage.ImageUrl = ResolveUrl("Handlers/Image.ashx?Path=" & Server.UrlEncode(ResolveUrl("Resources/Images/flv.png")) & "&PortalId=" & PortalID.ToString & "&Width=90&Height=90")
                    Else
                        itemImage.ImageUrl = ResolveUrl("Handlers/Image.ashx?Path=" & Server.UrlEncode(strMapPath) & "&PortalId=" & PortalID.ToString & "&Width=90&Height=90")
                    End If
                End If

                Dim lblItem As Label = CType(e.Item.FindControl("itemLabel"), Label)
                ' For example, a 24-character name such as summer_holiday_beach.jpg keeps its
                ' first 10 and last 4 characters and becomes summer_hol~.jpg.
                If lblItem.Text.Length > 15 Then
                    lblItem.Text = lblItem.Text.Substring(0, 10) & "~" & lblItem.Text.Substring(lblItem.Text.Length - 4, 4)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' upload image
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub upload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles upload.Click
        Try
            ' Only editors of the module may upload, on a postback as on the first load.
            Dim objModules As New ModuleController
            Dim objMInfo As ModuleInfo = objModules.GetModule(ModuleID, TabID)
            If objMInfo Is Nothing OrElse Not Security.Permissions.ModulePermissionController.HasModulePermission(objMInfo.ModulePermissions, "EDIT") Then Return
            If Not fuUploadFile.HasFile Then Return
            'Get Upload filename, decoded before its folder and extension are taken off
            Dim UploadFileName As String = System.IO.Path.GetFileName(Server.UrlDecode(fuUploadFile.PostedFile.FileName))
            'Get File Extension
            Dim UploadFileExt As String = System.IO.Path.GetExtension(UploadFileName)
            'Get Upload Path
            Dim UploadPath As String = ddlDirectories.SelectedValue
            'If Save Path not exist, auto create one.
            If Not System.IO.Directory.Exists(UploadPath) Then
                System.IO.Directory.CreateDirectory(UploadPath)
            End If
            Select Case UploadFileExt.ToLower
                Case ".jpg", ".jpeg", ".gif", ".bmp", ".png", ".tif", ".flv", ".mp3", ".mp4", ".acc"
                    'Save upload file
                    fuUploadFile.PostedFile.SaveAs(UploadPath & "\" & UploadFileName)
                Case Else
                    Exit Sub
            End Select

            ' Reload existing folder
            BindExistFolder()
            ShowImages(UploadPath)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

#End Region
End Class
#End Region
