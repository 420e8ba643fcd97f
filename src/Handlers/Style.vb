Imports System.IO
Imports DotNetNuke.Entities.Portals

''' <summary>
''' Handlers/Style.ashx: serves a template or tooltip stylesheet with the query's settings in
''' place of its [TOKEN]s.
''' </summary>
Public Class StyleHandler
    Implements IHttpHandler

    ''' <summary>
    ''' Holds the query string of one request for the match evaluators. The handler itself is
    ''' reusable across requests, so the query is not kept in a field of the handler.
    ''' </summary>
    Private Class QueryStringEvaluator

        Private ReadOnly QueryString As NameValueCollection

        Public Sub New(ByVal objQueryString As NameValueCollection)
            QueryString = objQueryString
        End Sub

        ''' <summary>
        ''' Returns the query value named by the token, or the token itself when the query has
        ''' no such value.
        ''' </summary>
        Public Function ReplaceToken(ByVal objMatch As Match) As String
            Dim strValue As String = QueryString(objMatch.Groups(1).Value)
            If strValue Is Nothing Then Return objMatch.Value
            Return strValue
        End Function

        ''' <summary>
        ''' Puts the query's Path folder in front of a relative url().
        ''' </summary>
        Public Function ReplaceUrl(ByVal objMatch As Match) As String
            Return objMatch.Value & QueryString("Path") & "/"
        End Function

    End Class

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Only .css files are served. A template's stylesheet is also written to the module's
    ''' cache folder in the portal, which the view links to afterwards.
    ''' </summary>
    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim objQueryString As NameValueCollection = context.Request.QueryString
        Dim strFile As String = objQueryString("File")
        If strFile Is Nothing OrElse Not strFile.EndsWith(".css", StringComparison.OrdinalIgnoreCase) Then
            Throw New HttpException(404, "Not found")
        End If
        Dim strCss As String = File.ReadAllText(context.Server.MapPath(strFile))
        Dim objEvaluator As New QueryStringEvaluator(objQueryString)
        strCss = Regex.Replace(strCss, "\[(\w+)\]", AddressOf objEvaluator.ReplaceToken)
        ' Relative url()s are made absolute against Path, so the copy in the portal cache still
        ' finds them.
        strCss = Regex.Replace(strCss, "url\(\s*['""]?(?![a-z]+:|/)", AddressOf objEvaluator.ReplaceUrl, RegexOptions.IgnoreCase)
        If strFile.Contains("/Templates/") Then
            Dim strCacheFolder As String = Path.Combine(PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath, "DreamSlider", objQueryString("ModuleID"), "Cache")
            Directory.CreateDirectory(strCacheFolder)
            File.WriteAllText(Path.Combine(strCacheFolder, Path.GetFileName(strFile)), strCss)
        End If
        context.Response.ContentType = "text/css"
        context.Response.Write(strCss)
    End Sub

End Class
