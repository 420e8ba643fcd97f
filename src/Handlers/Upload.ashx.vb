Imports System.IO
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Security.Permissions

''' <summary>Stores the file the upload control posts (Filedata) in the given folder of the portal, for editors of the module.</summary>
Public Class UploadHandler
    Implements IHttpHandler

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim r As HttpRequest = context.Request
        Dim m As ModuleInfo = New ModuleController().GetModule(CInt(Val(r("ModuleId"))), CInt(Val(r("TabId"))))
        Dim home As String = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath
        Dim folder As String = Path.GetFullPath(context.Server.MapPath(r("folder"))).TrimEnd("/"c) & "/"
        Dim f As HttpPostedFile = r.Files("Filedata")
        If m Is Nothing OrElse Not ModulePermissionController.HasModulePermission(m.ModulePermissions, "EDIT") OrElse Not folder.StartsWith(home) OrElse f Is Nothing OrElse Not Regex.IsMatch(f.FileName, "\.(jpe?g|gif|png|bmp|tif|flv|mp3|mp4|acc)$", RegexOptions.IgnoreCase) Then
            context.Response.StatusCode = 403
            Return
        End If
        Directory.CreateDirectory(folder)
        Dim target As String = folder & Path.GetFileName(f.FileName)
        f.SaveAs(target)
        context.Response.Write(target.Substring(home.Length))
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property
End Class
