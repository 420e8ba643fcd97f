Imports System.IO
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Security.Permissions

''' <summary>
''' Stores the file the upload control posts (Filedata) in the given folder of the portal, for
''' editors of the module.
''' </summary>
Public Class UploadHandler
    Implements IHttpHandler

    ''' <summary>
    ''' Answers 403 unless the module exists, the user may edit it, the folder lies inside the
    ''' portal's home folder and the file is an image or media file. Otherwise it saves the file
    ''' and writes its path relative to the home folder.
    ''' </summary>
    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim objRequest As HttpRequest = context.Request
        Dim objModuleController As New ModuleController
        Dim objModule As ModuleInfo = objModuleController.GetModule(CInt(Val(objRequest("ModuleId"))), CInt(Val(objRequest("TabId"))))
        Dim strHomePath As String = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath
        Dim strFolder As String = Path.GetFullPath(context.Server.MapPath(objRequest("folder"))).TrimEnd("/"c) & "/"
        Dim objPostedFile As HttpPostedFile = objRequest.Files("Filedata")
        If objModule Is Nothing OrElse Not ModulePermissionController.HasModulePermission(objModule.ModulePermissions, "EDIT") OrElse Not strFolder.StartsWith(strHomePath) OrElse objPostedFile Is Nothing OrElse Not Regex.IsMatch(objPostedFile.FileName, "\.(jpe?g|gif|png|bmp|tif|flv|mp3|mp4|acc)$", RegexOptions.IgnoreCase) Then
            context.Response.StatusCode = 403
            Exit Sub
        End If
        Directory.CreateDirectory(strFolder)
        Dim strTargetFile As String = strFolder & Path.GetFileName(objPostedFile.FileName)
        objPostedFile.SaveAs(strTargetFile)
        context.Response.Write(strTargetFile.Substring(strHomePath.Length))
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

End Class
