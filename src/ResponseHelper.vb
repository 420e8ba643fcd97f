' Sends browser-side actions from an ASP.NET page's server code: a redirect, a message box or
' arbitrary script. Every method except a plain same-window redirect registers a startup script on
' the page through ScriptManager. Each method uses one fixed key, so a second call of the same
' method in one request is ignored.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Services.Localization

Public NotInheritable Class ResponseHelper

    Private Sub New()
    End Sub

    Public Shared Sub Redirect(ByVal page As Page, ByVal url As String, _
                               ByVal target As String, ByVal windowFeatures As String)

        ' A same-window target with no window features becomes a server-side redirect; anything
        ' else falls through to a client-side window.open.
        If String.IsNullOrEmpty(target) OrElse target.Equals("_self", StringComparison.OrdinalIgnoreCase) Then
            If String.IsNullOrEmpty(windowFeatures) Then
                page.Response.Redirect(url)
                Return
            End If
        End If

        If page Is Nothing Then
            Throw New InvalidOperationException("Cannot redirect to new window outside Page context.")
        End If
        ' ResolveClientUrl turns an app-relative path such as ~/Docs/a.aspx into one the browser
        ' can open from this page.
        url = page.ResolveClientUrl(url)

        Dim script As String
        ' With target "_blank" and no features, this gives window.open("url", "_blank"); features
        ' add a third argument.
        If Not String.IsNullOrEmpty(windowFeatures) Then
            script = "window.open(""{0}"", ""{1}"", ""{2}"");"
        Else
            script = "window.open(""{0}"", ""{1}"");"
        End If

        script = String.Format(script, url, target, windowFeatures)
        ' True makes ScriptManager wrap the code in script tags.
        ScriptManager.RegisterStartupScript(page, GetType(Page), "Redirect", script, True)
        
    End Sub

    Public Shared Sub Alert(ByVal Page As Page, ByVal [Text] As String)

        If [String].IsNullOrEmpty([Text]) Then
            Return
        End If

        Dim alert As String = "alert('{0}');"

        ' The text is escaped for the single-quoted script string, so apostrophes and line breaks
        ' in it do not break the script.
        alert = String.Format(alert, HttpUtility.JavaScriptStringEncode([Text]))
        ScriptManager.RegisterStartupScript(Page, GetType(Page), "Alert", alert, True)
    End Sub

    Public Shared Sub Script(ByVal Page As Page, ByVal Script As String)

        If [String].IsNullOrEmpty(Script) Then
            Return
        End If

        ' The text is emitted as is, wrapped in script tags, and runs once the page loads.
        ScriptManager.RegisterStartupScript(Page, GetType(Page), "Script", Script, True)

    End Sub

End Class
