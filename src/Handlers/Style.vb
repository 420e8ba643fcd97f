Imports System.IO
Imports DotNetNuke.Entities.Portals

''' <summary>Handlers/Style.ashx: a template or tooltip stylesheet with the query's settings in place of its [TOKEN]s.</summary>
Public Class StyleHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim q As NameValueCollection = context.Request.QueryString
        Dim file As String = q("File")
        If file Is Nothing OrElse Not file.EndsWith(".css", StringComparison.OrdinalIgnoreCase) Then Throw New HttpException(404, "Not found")
        Dim css As String = IO.File.ReadAllText(context.Server.MapPath(file))
        css = Regex.Replace(css, "\[(\w+)\]", Function(m) If(q(m.Groups(1).Value), m.Value))
        ' Relative url()s are made absolute against Path, so the copy in the portal cache still finds them.
        css = Regex.Replace(css, "url\(\s*['""]?(?![a-z]+:|/)", Function(m) m.Value & q("Path") & "/", RegexOptions.IgnoreCase)
        If file.Contains("/Templates/") Then
            Dim cache As String = Path.Combine(PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath, "DreamSlider", q("ModuleID"), "Cache")
            Directory.CreateDirectory(cache)
            IO.File.WriteAllText(Path.Combine(cache, Path.GetFileName(file)), css)
        End If
        context.Response.ContentType = "text/css"
        context.Response.Write(css)
    End Sub
End Class
