' Stand-in for DotNetNuke's module export/import and search results pages.
Imports System.Text.RegularExpressions
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users

Namespace DotNetNuke.Framework
    ''' <summary>Export.aspx?mid=M, administrators only: module M's content as DNN exports it (save=1 gives the file), and import of such content into a chosen module.</summary>
    Public Class ExportPage
        Inherits Page

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Dim user As UserInfo = UserController.GetCurrentUserInfo()
            If Not user.IsInRole("Administrators") Then Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(Request.RawUrl), True)
            Dim mc As New ModuleController
            Dim txt As TextBox = CType(FindControl("txtContent"), TextBox), ddl As DropDownList = CType(FindControl("ddlModule"), DropDownList)
            If IsPostBack Then
                Dim file As HttpPostedFile = Request.Files("fileContent")
                Dim doc As New XmlDocument
                doc.LoadXml(If(file IsNot Nothing AndAlso file.ContentLength > 0, New StreamReader(file.InputStream).ReadToEnd(), txt.Text))
                Dim target As ModuleInfo = mc.GetModule(CInt(ddl.SelectedValue), -1)
                Dim msg As String = "The content is not of this module's type."
                If doc.DocumentElement.GetAttribute("type") = Services.Installer.Manifest.ForFolder(target.FolderName).Name Then
                    CType(Reflection.CreateObject(target.BusinessControllerClass), IPortable).ImportModule(target.ModuleID, doc.DocumentElement.InnerXml, doc.DocumentElement.GetAttribute("version"), user.UserID)
                    msg = "Imported into " & target.ModuleTitle & "."
                End If
                CType(FindControl("lblMessage"), Label).Text = HttpUtility.HtmlEncode(msg)
                Return
            End If
            Dim m As ModuleInfo = mc.GetModule(CInt(Request.QueryString("mid")), -1)
            Dim man As Services.Installer.Manifest = Services.Installer.Manifest.ForFolder(m.FolderName)
            txt.Text = "<content type=""" & man.Name & """ version=""" & man.Version & """>" & CType(Reflection.CreateObject(m.BusinessControllerClass), IPortable).ExportModule(m.ModuleID) & "</content>"
            If Request.QueryString("save") IsNot Nothing Then
                Response.ContentType = "text/xml"
                Response.AddHeader("Content-Disposition", "attachment; filename=content." & man.Name & "." & m.ModuleID & ".xml")
                Response.Write(txt.Text)
                Response.End()
            End If
            For Each x As ModuleInfo In mc.GetModules(0)
                ddl.Items.Add(New ListItem(x.ModuleTitle & " (" & x.ModuleID & ")", x.ModuleID.ToString()))
            Next
            ddl.SelectedValue = m.ModuleID.ToString()
            CType(FindControl("lnkSave"), HyperLink).NavigateUrl = Request.RawUrl & "&save=1"
        End Sub
    End Class

    ''' <summary>Search.aspx?Search=words: asks each module's business controller (ISearchable) for its items and links those holding every word.</summary>
    Public Class SearchPage
        Inherits Page

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Dim box As TextBox = CType(FindControl("txtSearch"), TextBox)
            If IsPostBack Then Response.Redirect("~/Search.aspx?Search=" & HttpUtility.UrlEncode(box.Text), True)
            Dim words As String() = If(Request.QueryString("Search"), "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            box.Text = String.Join(" ", words)
            Dim results As Control = FindControl("phResults")
            For Each m As ModuleInfo In If(words.Length = 0, New ArrayList, New ModuleController().GetModules(0))
                Dim source As ISearchable = If(m.BusinessControllerClass = "", Nothing, TryCast(Reflection.CreateObject(m.BusinessControllerClass), ISearchable))
                If source Is Nothing Then Continue For
                ' This stub asks each module's ISearchable controller for its items on every
                ' search and filters them here, unlike DotNetNuke, whose search indexer collects
                ' those items ahead of time and answers searches from its stored index.
                For Each item As Services.Search.SearchItemInfo In source.GetSearchItems(m)
                    Dim text As String = Regex.Replace(item.Title & " " & item.Description & " " & item.Content, "<[^>]*>", " ")
                    If Not words.All(Function(w) text.IndexOf(w, StringComparison.CurrentCultureIgnoreCase) >= 0) Then Continue For
                    results.Controls.Add(New LiteralControl("<li>"))
                    results.Controls.Add(New HyperLink With {.NavigateUrl = Common.Globals.NavigateURL(m.TabID, "", item.GUID), .Text = HttpUtility.HtmlEncode(item.Title)})
                    results.Controls.Add(New LiteralControl(" " & HttpUtility.HtmlEncode(item.Description) & "</li>"))
                Next
            Next
        End Sub
    End Class
End Namespace
