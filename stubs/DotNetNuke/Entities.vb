' Stand-in for DotNetNuke.Entities: the portal, its pages, module instances and users, read from
' the example site's data file (App_Data/Portal.xml).
Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Tabs
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Security.Permissions

Namespace DotNetNuke.Entities
    Friend Class HostData
        Public Shared Function Load() As XElement
            Dim file As String = Path.Combine(Globals.ApplicationMapPath, "App_Data", "Portal.xml")
            Dim cache = HttpRuntime.Cache
            Dim root As XElement = TryCast(cache(file), XElement)
            If root Is Nothing Then
                root = XElement.Load(file)
                cache.Insert(file, root, New Caching.CacheDependency(file))
            End If
            Return root
        End Function

        Public Shared Function Int(ByVal e As XElement, ByVal name As String, Optional ByVal def As Integer = -1) As Integer
            Return If(e.Attribute(name) Is Nothing, def, CInt(e.Attribute(name).Value))
        End Function

        Public Shared Function Str(ByVal e As XElement, ByVal name As String) As String
            Return If(e.Attribute(name) Is Nothing, "", e.Attribute(name).Value)
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Entities.Portals
    Public Class PortalInfo
        Public Property PortalID As Integer
        Public Property PortalName As String
        Public Property HomeDirectory As String
    End Class

    Public Class PortalSettings
        Public Property PortalId As Integer
        Public Property PortalName As String
        Public Property HomeDirectory As String
        Public Property HomeDirectoryMapPath As String
        Public Property CultureCode As String
        Public Property DefaultLanguage As String
        Public Property ActiveTab As TabInfo
    End Class

    Public Class PortalController
        Public Function GetPortals() As ArrayList
            Dim p As XElement = HostData.Load()
            ' This stub always returns one portal, read from the data file, unlike DotNetNuke,
            ' which lists every portal in its database.
            Return New ArrayList From {New PortalInfo With {.PortalID = HostData.Int(p, "id", 0), .PortalName = HostData.Str(p, "name"), .HomeDirectory = HostData.Str(p, "homeDirectory")}}
        End Function

        ''' <summary>The settings of the portal for this request, with the page asked for by tabid.</summary>
        Public Shared Function GetCurrentPortalSettings() As PortalSettings
            Dim ctx As HttpContext = HttpContext.Current
            Dim ps As PortalSettings = If(ctx Is Nothing, Nothing, TryCast(ctx.Items("PortalSettings"), PortalSettings))
            ' DotNetNuke only returns the settings that its request pipeline stored in the context
            ' items. When none are stored, this stub builds them from the data file and caches
            ' them for the request. When tabid is missing or unknown, it falls back to the first
            ' page.
            If ps IsNot Nothing Then Return ps
            Dim p As XElement = HostData.Load()
            Dim home As String = HostData.Str(p, "homeDirectory")
            ps = New PortalSettings With {.PortalId = HostData.Int(p, "id", 0), .PortalName = HostData.Str(p, "name"), .HomeDirectory = Globals.ApplicationPath & "/" & home, .HomeDirectoryMapPath = Path.Combine(Globals.ApplicationMapPath, home), .CultureCode = If(ctx?.Request.QueryString("language"), HostData.Str(p, "culture")), .DefaultLanguage = HostData.Str(p, "culture")}
            Dim tabId As Integer = -1
            If ctx IsNot Nothing Then Integer.TryParse(ctx.Request.QueryString("tabid"), tabId)
            ps.ActiveTab = If(New TabController().GetTab(tabId, ps.PortalId, False), New TabController().GetTabs().FirstOrDefault())
            If ctx IsNot Nothing Then ctx.Items("PortalSettings") = ps
            Return ps
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Entities.Tabs
    Public Class TabInfo
        Public Property TabID As Integer
        Public Property PortalID As Integer
        Public Property TabName As String
        Public Property Title As String
        Public Property ContainerSrc As String = ""
    End Class

    Public Class TabController
        Friend Function GetTabs() As List(Of TabInfo)
            Dim p As XElement = HostData.Load()
            Return p.Element("tabs").Elements("tab").Select(Function(t) New TabInfo With {.TabID = HostData.Int(t, "id"), .PortalID = HostData.Int(p, "id", 0), .TabName = HostData.Str(t, "name"), .Title = HostData.Str(t, "name")}).ToList()
        End Function

        Public Function GetTab(ByVal TabId As Integer, ByVal PortalId As Integer, ByVal ignoreCache As Boolean) As TabInfo
            ' PortalId and ignoreCache have no effect in this stub: the page is looked up by id
            ' alone among the data file's pages.
            Return GetTabs().FirstOrDefault(Function(t) t.TabID = TabId)
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Entities.Users
    Public Class UserInfo
        Public Property UserID As Integer = -1
        Public Property PortalID As Integer
        Public Property Username As String = ""
        Public Property DisplayName As String = ""
        Public Property Password As String = ""
        Public Property Roles As String() = {}
        Public Property IsSuperUser As Boolean

        Public Function IsInRole(ByVal role As String) As Boolean
            ' In this stub only superusers and the user's listed roles pass. DotNetNuke also
            ' grants the All Users role to everyone and the Unauthenticated Users role to
            ' anonymous users.
            Return IsSuperUser OrElse Roles.Contains(role)
        End Function
    End Class

    Public Class UserController
        Friend Shared Function GetUsers() As List(Of UserInfo)
            Dim p As XElement = HostData.Load()
            Dim roleNames = p.Element("roles").Elements("role").ToDictionary(Function(r) HostData.Str(r, "id"), Function(r) HostData.Str(r, "name"))
            Return p.Element("users").Elements("user").Select(Function(u) New UserInfo With {.UserID = HostData.Int(u, "id"), .PortalID = HostData.Int(p, "id", 0), .Username = HostData.Str(u, "name"), .DisplayName = HostData.Str(u, "displayName"), .Password = HostData.Str(u, "password"), .IsSuperUser = HostData.Str(u, "superUser") = "true", .Roles = HostData.Str(u, "roles").Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(id) roleNames(id)).ToArray()}).ToList()
        End Function

        Public Shared Function GetUserByName(ByVal PortalId As Integer, ByVal Username As String) As UserInfo
            ' PortalId is ignored here: names are matched, ignoring case, against every user in
            ' the data file.
            Return GetUsers().FirstOrDefault(Function(u) String.Equals(u.Username, Username, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The signed-in user, or an anonymous user with UserID -1.</summary>
        Public Shared Function GetCurrentUserInfo() As UserInfo
            Dim ctx As HttpContext = HttpContext.Current
            If ctx IsNot Nothing AndAlso ctx.Request.IsAuthenticated Then
                Dim u As UserInfo = GetUserByName(0, ctx.User.Identity.Name)
                If u IsNot Nothing Then Return u
            End If
            Return New UserInfo
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Entities.Modules
    Public Interface IActionable
        ReadOnly Property ModuleActions As Actions.ModuleActionCollection
    End Interface

    Public Interface IPortable
        Function ExportModule(ByVal ModuleID As Integer) As String
        Sub ImportModule(ByVal ModuleID As Integer, ByVal Content As String, ByVal Version As String, ByVal UserID As Integer)
    End Interface

    Public Interface ISearchable
        Function GetSearchItems(ByVal ModInfo As ModuleInfo) As Services.Search.SearchItemInfoCollection
    End Interface

    Public Interface IUpgradeable
        Function UpgradeModule(ByVal Version As String) As String
    End Interface

    Public Class ModuleControlInfo
        Public Property ControlKey As String = ""
        Public Property ControlSrc As String = ""
        Public Property ControlTitle As String = ""
        Public Property SupportsPartialRendering As Boolean
    End Class

    Public Class ModuleInfo
        Public Property ModuleID As Integer
        Public Property TabID As Integer
        Public Property TabModuleID As Integer
        Public Property PortalID As Integer
        Public Property ModuleTitle As String = ""
        Public Property PaneName As String = "ContentPane"
        Public Property ModuleOrder As Integer
        Public Property FolderName As String = ""
        Public Property BusinessControllerClass As String = ""
        Public Property ContainerSrc As String = ""
        Public Property ContainerPath As String = ""
        Public Property StartDate As Date = Date.MinValue
        Public Property EndDate As Date = Date.MaxValue
        Public Property ModuleControl As New ModuleControlInfo
        Public Property ModulePermissions As New ModulePermissionCollection

        Public Function Clone() As ModuleInfo
            Dim m As ModuleInfo = CType(MemberwiseClone(), ModuleInfo)
            m.ModuleControl = ModuleControl.MemberwiseCloneOf()
            Return m
        End Function
    End Class

    Friend Module CloneHelper
        <Runtime.CompilerServices.Extension>
        Function MemberwiseCloneOf(ByVal c As ModuleControlInfo) As ModuleControlInfo
            Return New ModuleControlInfo With {.ControlKey = c.ControlKey, .ControlSrc = c.ControlSrc, .ControlTitle = c.ControlTitle, .SupportsPartialRendering = c.SupportsPartialRendering}
        End Function
    End Module

    ''' <summary>Module instances from the data file; controls and business class from the module's manifest.</summary>
    Public Class ModuleController
        Public Function GetModules(ByVal PortalID As Integer) As ArrayList
            Dim p As XElement = HostData.Load()
            Dim list As New ArrayList
            ' PortalID is ignored in this stub: every module in the data file is returned, with
            ' the file's portal id.
            For Each m As XElement In p.Element("modules").Elements("module")
                list.Add(ToInfo(m, HostData.Int(p, "id", 0), ""))
            Next
            Return list
        End Function

        Private Function ToInfo(ByVal m As XElement, ByVal portalId As Integer, ByVal controlKey As String) As ModuleInfo
            ' This stub sets TabModuleID to the module id. In DotNetNuke, each placement of a
            ' module on a page has its own TabModuleID.
            Dim info As New ModuleInfo With {.ModuleID = HostData.Int(m, "id"), .TabModuleID = HostData.Int(m, "id"), .TabID = HostData.Int(m, "tab"), .PortalID = portalId, .ModuleTitle = HostData.Str(m, "title"), .ModuleOrder = HostData.Int(m, "order", 0), .FolderName = HostData.Str(m, "folder")}
            Dim manifest As Services.Installer.Manifest = Services.Installer.Manifest.ForFolder(info.FolderName)
            If manifest IsNot Nothing Then
                info.BusinessControllerClass = manifest.BusinessControllerClass
                Dim ctl As ModuleControlInfo = Nothing
                If manifest.Controls.TryGetValue(controlKey, ctl) Then info.ModuleControl = ctl.MemberwiseCloneOf()
            End If
            For Each r As String In HostData.Str(m, "editRoles").Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                info.ModulePermissions.Add(New ModulePermissionInfo With {.PermissionKey = "EDIT", .RoleID = CInt(r)})
            Next
            Return info
        End Function

        Public Function GetModule(ByVal ModuleId As Integer, ByVal TabId As Integer) As ModuleInfo
            Return GetModule(ModuleId, TabId, "")
        End Function

        Public Function GetModule(ByVal ModuleId As Integer, ByVal TabId As Integer, ByVal ControlKey As String) As ModuleInfo
            Dim p As XElement = HostData.Load()
            Dim m As XElement = p.Element("modules").Elements("module").FirstOrDefault(Function(x) HostData.Int(x, "id") = ModuleId AndAlso (TabId = -1 OrElse HostData.Int(x, "tab") = TabId))
            If m Is Nothing Then Return Nothing
            Return ToInfo(m, HostData.Int(p, "id", 0), ControlKey)
        End Function

        Public Function GetTabModules(ByVal TabId As Integer) As Dictionary(Of Integer, ModuleInfo)
            Dim d As New Dictionary(Of Integer, ModuleInfo)
            For Each m As ModuleInfo In GetModules(0)
                If m.TabID = TabId Then d.Add(m.ModuleID, m)
            Next
            Return d
        End Function
    End Class

    ''' <summary>Base class of module controls; the host sets ModuleConfiguration before the control loads.</summary>
    Public Class PortalModuleBase
        Inherits UserControl

        Private _nextActionId As Integer = -1
        Public Property ModuleConfiguration As ModuleInfo

        Public ReadOnly Property ModuleId As Integer
            Get
                Return If(ModuleConfiguration Is Nothing, -1, ModuleConfiguration.ModuleID)
            End Get
        End Property

        Public ReadOnly Property TabId As Integer
            Get
                Return If(ModuleConfiguration Is Nothing, PortalSettings.ActiveTab.TabID, ModuleConfiguration.TabID)
            End Get
        End Property

        Public ReadOnly Property PortalId As Integer
            Get
                Return PortalSettings.PortalId
            End Get
        End Property

        Public ReadOnly Property PortalSettings As Portals.PortalSettings
            Get
                Return Portals.PortalController.GetCurrentPortalSettings()
            End Get
        End Property

        Public ReadOnly Property UserInfo As UserInfo
            Get
                Return UserController.GetCurrentUserInfo()
            End Get
        End Property

        Public ReadOnly Property UserId As Integer
            Get
                Return UserInfo.UserID
            End Get
        End Property

        Public ReadOnly Property IsEditable As Boolean
            Get
                Return ModuleConfiguration IsNot Nothing AndAlso ModulePermissionController.HasModulePermission(ModuleConfiguration.ModulePermissions, "EDIT")
            End Get
        End Property

        Public ReadOnly Property ControlPath As String
            Get
                Return TemplateSourceDirectory & "/"
            End Get
        End Property

        Public Property LocalResourceFile As String
            Get
                If _localResourceFile Is Nothing Then _localResourceFile = ControlPath & "App_LocalResources/" & Path.GetFileName(AppRelativeVirtualPath)
                Return _localResourceFile
            End Get
            Set(ByVal value As String)
                _localResourceFile = value
            End Set
        End Property
        Private _localResourceFile As String

        Public Function LocalizeString(ByVal key As String) As String
            Return Services.Localization.Localization.GetString(key, LocalResourceFile)
        End Function

        Public Function GetNextActionID() As Integer
            _nextActionId += 1
            Return _nextActionId
        End Function

        Public Function EditUrl(ByVal ControlKey As String) As String
            Return EditUrl("", "", ControlKey)
        End Function

        Public Function EditUrl(ByVal KeyName As String, ByVal KeyValue As String, ByVal ControlKey As String, ByVal ParamArray AdditionalParameters As String()) As String
            Dim params As New List(Of String) From {"mid=" & ModuleId}
            If KeyName <> "" AndAlso KeyValue <> "" Then params.Add(KeyName & "=" & KeyValue)
            params.AddRange(AdditionalParameters)
            Return Globals.NavigateURL(TabId, ControlKey, params.ToArray())
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Entities.Modules.Actions
    Public Class ModuleAction
        Public Property ID As Integer
        Public Property Title As String
        Public Property CommandName As String
        Public Property Url As String
        Public Property Secure As Security.SecurityAccessLevel
        Public Property Visible As Boolean
        Public Property NewWindow As Boolean
    End Class

    Public Class ModuleActionCollection
        Inherits List(Of ModuleAction)

        Public Overloads Function Add(ByVal ID As Integer, ByVal Title As String, ByVal CmdName As String, ByVal CmdArg As String, ByVal Icon As String, ByVal Url As String, ByVal UseActionEvent As Boolean, ByVal Secure As Security.SecurityAccessLevel, ByVal Visible As Boolean, ByVal NewWindow As Boolean) As ModuleAction
            ' CmdArg, Icon and UseActionEvent are dropped in this stub, unlike DotNetNuke's
            ' ModuleAction, which keeps them as CommandArgument, Icon and UseActionEvent.
            Dim a As New ModuleAction With {.ID = ID, .Title = Title, .CommandName = CmdName, .Url = Url, .Secure = Secure, .Visible = Visible, .NewWindow = NewWindow}
            Add(a)
            Return a
        End Function
    End Class
End Namespace
