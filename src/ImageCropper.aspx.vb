Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports System.IO
Imports System.Web.HttpServerUtility
Imports System.Web
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Portals
''' <summary>
''' Image croper page
''' </summary>
''' <remarks></remarks>
Public Class ImageCropper
    Inherits System.Web.UI.Page
    Protected X As HiddenField
    Protected Y As HiddenField
    Protected W As HiddenField
    Protected H As HiddenField
    Protected imgCrop As System.Web.UI.WebControls.Image
    Protected WithEvents cmdCrop As LinkButton
    Protected WithEvents cmdReturn As LinkButton


#Region " Private Variables "
    Dim PortalID As String
    Dim TabID As Integer = -1
    Dim ModuleID As Integer = -1
    Dim Path As String
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Read QueryString
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadQueryString()
        If Not String.IsNullOrEmpty(Request.QueryString.Get("PortalID")) Then
            PortalID = Request.QueryString.Get("PortalID")
        End If

        If Not String.IsNullOrEmpty(Request.QueryString.Get("TabID")) Then
            TabID = Convert.ToInt32(Request.QueryString.Get("TabID"))
        End If

        If Not String.IsNullOrEmpty(Request.QueryString.Get("ModuleID")) Then
            ModuleID = Convert.ToInt32(Request.QueryString.Get("ModuleID"))
        End If

        If Not String.IsNullOrEmpty(Request.QueryString.Get("Path")) Then
            Path = Request.QueryString.Get("Path")
        End If
    End Sub

    ''' <summary>
    ''' Load image
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadImage()
        If Not String.IsNullOrEmpty(Path) Then
            Dim ImagePath As String = MapPath(Path)
            If File.Exists(ImagePath) Then
                'Source or image
                imgCrop.ImageUrl = ResolveUrl(Path) & "?" & Utils.RandomString(20, True, True)
            Else
                imgCrop.ImageUrl = Globals.ApplicationPath & "/Desktopmodules/DreamSlider/Resources/Images/place-holder.gif"
                cmdCrop.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Crop and save image
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CropImage()
        Dim Buffer As Byte()
        Dim iWidth As Integer = Convert.ToInt32(Val(W.Value))
        Dim iHeight As Integer = Convert.ToInt32(Val(H.Value))
        Dim iX As Integer = Convert.ToInt32(Val(X.Value))
        Dim iY As Integer = Convert.ToInt32(Val(Y.Value))
        Dim ImagePath As String = Nothing

        ' Nothing is cropped without a selection (empty fields) or with one under 10 pixels.
        If (iWidth < 10 Or iHeight < 10) Then
            Exit Sub
        Else
            ' Get server path 
            ImagePath = MapPath(Path)
            If Not IsInPortalFolder(ImagePath) Then Exit Sub

            ' Crop image and return as byte array to client 
            ' Create raw data stream
            Buffer = Crop(ImagePath, iWidth, iHeight, iX, iY)

            ' Save to dist and load edit screen with new image
            Using stream As New MemoryStream(Buffer, 0, Buffer.Length)
                stream.Write(Buffer, 0, Buffer.Length)
                ' The image is read from the start of the stream that was just written.
                stream.Position = 0
                Using CroppedImage As System.Drawing.Image = System.Drawing.Image.FromStream(stream, True)
                    CroppedImage.Save(ImagePath, CroppedImage.RawFormat)
                End Using
            End Using

            LoadImage()
        End If
    End Sub

    ''' <summary>
    ''' Crop image
    ''' </summary>
    ''' <param name="Img">Path of the Image</param>
    ''' <param name="Width">Width of target image</param>
    ''' <param name="Height">Height of target image</param>
    ''' <param name="X">Horizontal start position</param>
    ''' <param name="Y">Vertical start position</param>
    ''' <returns>byte array for new resized image</returns>
    ''' <remarks></remarks>
    Private Function Crop(ByVal Img As String, ByVal Width As Integer, ByVal Height As Integer, _
    ByVal X As Integer, ByVal Y As Integer) As Byte()
        Try
            Using OriginalImage As System.Drawing.Image = System.Drawing.Image.FromFile(Img)
                Using bmp As New Bitmap(Width, Height)
                    Using Graphic As Graphics = Graphics.FromImage(bmp)
                        SetupGraphics(Graphic)
                        Graphic.DrawImage(OriginalImage, New Rectangle(0, 0, Width, Height), X, Y, Width, Height, GraphicsUnit.Pixel)

                        Dim ms As New MemoryStream()
                        bmp.Save(ms, OriginalImage.RawFormat)
                        Return ms.GetBuffer()
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Check that a physical path lies within the portal home folder
    ''' </summary>
    ''' <param name="fullPath">Physical path of the file</param>
    ''' <returns>True when the file is inside the portal home folder</returns>
    ''' <remarks></remarks>
    Private Function IsInPortalFolder(ByVal fullPath As String) As Boolean
        Dim basePath As String = System.IO.Path.GetFullPath(PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath)
        If Not basePath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            basePath = basePath & System.IO.Path.DirectorySeparatorChar
        End If
        Return System.IO.Path.GetFullPath(fullPath).StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Setup graphical properties
    ''' </summary>
    ''' <param name="graph"></param>
    ''' <remarks></remarks>
    Private Sub SetupGraphics(ByVal graph As Graphics)
        graph.CompositingMode = CompositingMode.SourceCopy
        graph.CompositingQuality = CompositingQuality.HighQuality
        graph.InterpolationMode = InterpolationMode.HighQualityBicubic
    End Sub
#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Page load event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ReadQueryString()
            'localization
            cmdCrop.Text = Utils.GetModuleResource(ResolveUrl("App_LocalResources/EditContent.ascx.resx"), "cmdCrop")
            cmdReturn.Text = Utils.GetModuleResource(ResolveUrl("App_LocalResources/EditContent.ascx.resx"), "cmdExit")
            cmdReturn.OnClientClick = "window.close();"
            If Not Page.IsPostBack Then
                Dim objModules As New ModuleController
                Dim objMInfo As ModuleInfo = objModules.GetModule(ModuleID, TabID)
                If objMInfo IsNot Nothing AndAlso Security.Permissions.ModulePermissionController.HasModulePermission(objMInfo.ModulePermissions, "EDIT") Then
                    LoadImage()
                Else
                    Response.Write("You are not allowed to view content of this page.")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' crop button click event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub cmdCrop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCrop.Click
        Try
            ' Only editors of the module may crop, on a postback as on the first load.
            Dim objModules As New ModuleController
            Dim objMInfo As ModuleInfo = objModules.GetModule(ModuleID, TabID)
            If Page.IsValid AndAlso objMInfo IsNot Nothing AndAlso Security.Permissions.ModulePermissionController.HasModulePermission(objMInfo.ModulePermissions, "EDIT") Then
                CropImage()
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

#End Region

End Class
