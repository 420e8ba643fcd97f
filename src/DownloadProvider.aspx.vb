Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.IO

Public Class DownloadProvider
    Inherits Page
    Implements IRequiresSessionState

#Region "Event Handlers"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        If (Not IsPostBack) AndAlso Not Request.QueryString("File") Is Nothing Then

            Dim Filename As String
            Dim strFile As String = Request.QueryString("File")

            Filename = Path.GetFileName(strFile)

            Response.ContentType = "application/octet-stream"
            Response.AddHeader("Content-Disposition", "attachment; filename=" & Filename)
            Response.WriteFile(Server.MapPath(strFile))
            Response.End()

        End If

    End Sub

#End Region

End Class
