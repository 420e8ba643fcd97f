Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.IO

Public Class DownloadProvider
    Inherits Page
    Implements IRequiresSessionState

#Region "Event Handlers"

    ''' <summary>
    ''' Runs only on a first request, not a postback, and only when a File query value is present.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        If (Not IsPostBack) AndAlso Not Request.QueryString("File") Is Nothing Then

            Dim Filename As String
            Dim strFile As String = Request.QueryString("File")

            ' Only the last segment names the download, e.g. "Templates/a/b.xml" gives "b.xml",
            ' while the full relative path is still what gets read.
            Filename = Path.GetFileName(strFile)

            ' Only files inside the module's Templates folder are sent.
            Dim strTemplatesPath As String = Path.GetFullPath(Server.MapPath("Templates")).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            ' The trailing separator added above makes the prefix test match whole folder names,
            ' so a sibling such as "TemplatesOld" does not pass.
            If Not Path.GetFullPath(Server.MapPath(strFile)).StartsWith(strTemplatesPath, StringComparison.OrdinalIgnoreCase) Then
                Response.StatusCode = 404
                Response.End()
            End If

            Response.ContentType = "application/octet-stream"
            Response.AddHeader("Content-Disposition", "attachment; filename=" & Filename)
            Response.WriteFile(Server.MapPath(strFile))
            Response.End()

        End If

    End Sub

#End Region

End Class
