' Stand-in for DotNetNuke.Framework: provider configuration, object creation, script registration
' and the host page.
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users

Namespace DotNetNuke.Framework.Providers
    Public Class Provider
        Public Property Name As String
        Public Property Type As String
        Public ReadOnly Property Attributes As New NameValueCollection
    End Class

    ''' <summary>The &lt;dotnetnuke&gt; provider sections of the configuration file.</summary>
    Public Class ProviderConfiguration
        Public Property DefaultProvider As String
        Public ReadOnly Property Providers As New Hashtable

        Public Shared Function GetProviderConfiguration(ByVal strProvider As String) As ProviderConfiguration
            Return CType(ConfigurationManager.GetSection("dotnetnuke/" & strProvider), ProviderConfiguration)
        End Function
    End Class

    Public Class ProviderConfigurationHandler
        Implements IConfigurationSectionHandler

        Public Function Create(ByVal parent As Object, ByVal context As Object, ByVal node As XmlNode) As Object Implements IConfigurationSectionHandler.Create
            Dim cfg As New ProviderConfiguration With {.DefaultProvider = node.Attributes("defaultProvider").Value}
            For Each p As XmlNode In node.SelectNodes("providers/add")
                Dim prov As New Provider With {.Name = p.Attributes("name").Value, .Type = p.Attributes("type")?.Value}
                For Each a As XmlAttribute In p.Attributes
                    prov.Attributes.Add(a.Name, a.Value)
                Next
                cfg.Providers.Add(prov.Name, prov)
            Next
            Return cfg
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Framework
    Public Class Reflection
        ''' <summary>Creates &lt;namespace&gt;.&lt;default provider name&gt; of the provider type, e.g. ...SqlDataProvider.</summary>
        Public Shared Function CreateObject(ByVal ObjectProviderType As String, ByVal ObjectNamespace As String, ByVal ObjectAssemblyName As String) As Object
            ' ObjectAssemblyName is ignored in this stub. The type is found by the namespace and
            ' default provider name alone, searched across the loaded assemblies, whereas
            ' DotNetNuke uses that argument to name the assembly that holds the provider type.
            Dim cfg = Providers.ProviderConfiguration.GetProviderConfiguration(ObjectProviderType)
            Dim typeName As String = ObjectNamespace & "." & cfg.DefaultProvider
            Return Activator.CreateInstance(FindType(typeName))
        End Function

        Public Shared Function CreateObject(ByVal TypeName As String) As Object
            Return Activator.CreateInstance(FindType(TypeName))
        End Function

        Friend Shared Function FindType(ByVal typeName As String) As Type
            Dim t As Type = Type.GetType(typeName)
            If t IsNot Nothing Then Return t
            For Each a As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                t = a.GetType(typeName, False, True)
                If t IsNot Nothing Then Return t
            Next
            If HttpContext.Current IsNot Nothing Then Return Compilation.BuildManager.GetType(typeName, True, True)
            Throw New TypeLoadException(typeName)
        End Function
    End Class

    Public Class jQuery
        Public Const Version As String = "1.9.1"
        Friend Const ScriptPath As String = "~/Resources/Shared/Scripts/jquery/jquery.min.js"

        Public Shared Sub RequestRegistration()
            HttpContext.Current.Items("jquery_registered") = True
        End Sub

        Friend Shared ReadOnly Property IsRequested As Boolean
            Get
                Return HttpContext.Current.Items("jquery_registered") IsNot Nothing
            End Get
        End Property
    End Class

    ''' <summary>ASP.NET AJAX: the host page carries a script manager (partial rendering off), so ScriptManager startup scripts are written.</summary>
    Public Class AJAX
        Public Shared Function IsInstalled() As Boolean
            Return True
        End Function

        Public Shared Sub RegisterScriptManager()
            Dim page As Page = TryCast(HttpContext.Current.Handler, Page)
            If page IsNot Nothing AndAlso page.Form IsNot Nothing AndAlso ScriptManager.GetCurrent(page) Is Nothing Then page.Form.Controls.Add(New ScriptManager With {.ID = "ScriptManager", .EnablePartialRendering = False})
        End Sub

        ''' <summary>
        ''' This stub leaves the body empty, so the control is never registered. DotNetNuke passes
        ''' it to the page's ScriptManager.RegisterPostBackControl so that it makes a full postback
        ''' under partial rendering.
        ''' </summary>
        Public Shared Sub RegisterPostBackControl(ByVal objControl As Control)
        End Sub
    End Class

    Public Class PageBase
        Inherits Page

        Public Shared Sub RegisterStyleSheet(ByVal page As Page, ByVal styleSheet As String)
            Dim id As String = "css" & styleSheet.GetHashCode().ToString("x")
            If page.Header Is Nothing OrElse page.Header.FindControl(id) IsNot Nothing Then Return
            Dim link As New HtmlLink With {.ID = id, .Href = styleSheet}
            link.Attributes("rel") = "stylesheet"
            link.Attributes("type") = "text/css"
            page.Header.Controls.Add(link)
        End Sub
    End Class

    ''' <summary>
    ''' The host page: Default.aspx?tabid=T shows every module of page T through its view control;
    ''' with mid=M and ctl=KEY it shows module M's control registered under KEY.
    ''' </summary>
    Public Class CDefault
        Inherits PageBase

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            Services.Installer.Installer.EnsureInstalled()
            jQuery.RequestRegistration() ' as DNN 6, every page carries jQuery
            AJAX.RegisterScriptManager() ' last in the form, so controls added later keep their view state
            Dim ps = Entities.Portals.PortalController.GetCurrentPortalSettings()
            Dim pane As Control = FindControl("ContentPane")
            Dim user As UserInfo = UserController.GetCurrentUserInfo()
            Dim login As New HyperLink With {.NavigateUrl = "~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(Request.RawUrl), .Text = If(user.UserID = -1, "Login", "Logout " & user.Username), .CssClass = "login"}
            If user.UserID <> -1 Then login.NavigateUrl = "~/Login.aspx?logout=1"
            pane.Controls.Add(login) : pane.Controls.Add(New LiteralControl(" | "))
            pane.Controls.Add(New HyperLink With {.NavigateUrl = "~/Search.aspx", .Text = "Search", .CssClass = "search"})
            Title = ps.ActiveTab.TabName
            Dim mid As Integer
            Dim controller As New ModuleController
            If Integer.TryParse(Request.QueryString("mid"), mid) Then
                Dim m As ModuleInfo = controller.GetModule(mid, ps.ActiveTab.TabID, If(Request.QueryString("ctl"), ""))
                If m Is Nothing OrElse m.ModuleControl.ControlSrc = "" Then Throw New HttpException(404, "No such module control")
                If Not Security.Permissions.ModulePermissionController.HasModulePermission(m.ModulePermissions, "EDIT") Then
                    Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(Request.RawUrl), True)
                End If
                AddModule(pane, m, False)
            Else
                For Each m As ModuleInfo In controller.GetTabModules(ps.ActiveTab.TabID).Values.OrderBy(Function(x) x.ModuleOrder)
                    AddModule(pane, controller.GetModule(m.ModuleID, m.TabID), True)
                Next
            End If
        End Sub

        Private Sub AddModule(ByVal pane As Control, ByVal m As ModuleInfo, ByVal showActions As Boolean)
            Dim box As New HtmlGenericControl("div") With {.ID = "ctr" & m.ModuleID}
            box.Attributes("class") = "DnnModule DnnModule-" & m.FolderName
            pane.Controls.Add(box)
            box.Controls.Add(New LiteralControl("<h2 class=""title"">" & HttpUtility.HtmlEncode(m.ModuleTitle) & "</h2>"))
            Dim ctl As PortalModuleBase = CType(LoadControl(m.ModuleControl.ControlSrc), PortalModuleBase)
            ctl.ModuleConfiguration = m
            ctl.ID = Path.GetFileNameWithoutExtension(m.ModuleControl.ControlSrc).Replace(".", "_")
            Dim actionable As IActionable = TryCast(ctl, IActionable)
            If showActions AndAlso actionable IsNot Nothing AndAlso ctl.IsEditable Then
                For Each a As Entities.Modules.Actions.ModuleAction In actionable.ModuleActions
                    If a.Visible Then box.Controls.Add(New HyperLink With {.NavigateUrl = a.Url, .Text = a.Title, .CssClass = "action", .Target = If(a.NewWindow, "_blank", "")})
                Next
                If m.BusinessControllerClass <> "" Then box.Controls.Add(New HyperLink With {.NavigateUrl = "~/Export.aspx?mid=" & m.ModuleID, .Text = "Export/Import", .CssClass = "action"})
            End If
            box.Controls.Add(ctl)
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If jQuery.IsRequested AndAlso Header IsNot Nothing Then
                Header.Controls.AddAt(0, New LiteralControl("<script type=""text/javascript"" src=""" & ResolveUrl(jQuery.ScriptPath) & """></script>"))
            End If
            ClientScript.RegisterStartupScript(GetType(CDefault), "pageLoad", "window.setTimeout(function(){if(typeof pageLoad=='function'&&typeof Sys=='undefined')pageLoad();},0);", True)
        End Sub
    End Class

    ''' <summary>The example site's sign-in page: checks the data file's users and sets the forms cookie.</summary>
    Public Class LoginPage
        Inherits Page

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Request.QueryString("logout") IsNot Nothing Then
                System.Web.Security.FormsAuthentication.SignOut()
                Response.Redirect("~/Default.aspx", True)
            End If
            If IsPostBack Then
                Dim name As String = CType(FindControl("txtUsername"), TextBox).Text
                Dim user As UserInfo = UserController.GetUserByName(0, name)
                If user IsNot Nothing AndAlso user.Password = CType(FindControl("txtPassword"), TextBox).Text Then
                    System.Web.Security.FormsAuthentication.SetAuthCookie(user.Username, False)
                    Dim returnUrl As String = Request.QueryString("ReturnUrl")
                    Response.Redirect(If(String.IsNullOrEmpty(returnUrl) OrElse Not returnUrl.StartsWith("/"), "~/Default.aspx", returnUrl), True)
                End If
                CType(FindControl("lblMessage"), Label).Text = "Wrong user name or password."
            End If
        End Sub
    End Class
End Namespace
