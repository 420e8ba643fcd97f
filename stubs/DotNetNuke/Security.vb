' Stand-in for DotNetNuke.Security: access levels, roles from the data file, module edit rights.
Imports DotNetNuke.Entities.Users

Namespace DotNetNuke.Security
    Public Enum SecurityAccessLevel
        ControlPanel = -3
        SkinObject = -2
        Anonymous = -1
        View = 0
        Edit = 1
        Admin = 2
        Host = 3
    End Enum
End Namespace

Namespace DotNetNuke.Security.Roles
    Public Class RoleInfo
        Public Property RoleID As Integer
        Public Property RoleName As String
        Public Property PortalID As Integer
    End Class

    Public Class RoleController
        ''' <summary>Every role of the portal, from the data file.</summary>
        Public Function GetPortalRoles(ByVal PortalId As Integer) As ArrayList
            Dim p As XElement = Entities.HostData.Load()
            Return New ArrayList(p.Element("roles").Elements("role").Select(Function(r) New RoleInfo With {.RoleID = Entities.HostData.Int(r, "id"), .RoleName = Entities.HostData.Str(r, "name"), .PortalID = PortalId}).ToList())
        End Function

        Public Function GetUserRoles(ByVal PortalId As Integer, ByVal UserId As Integer, ByVal includePrivate As Boolean) As ArrayList
            Dim user As UserInfo = UserController.GetUsers().FirstOrDefault(Function(u) u.UserID = UserId)
            Dim list As New ArrayList
            If user IsNot Nothing Then
                For Each r As RoleInfo In GetPortalRoles(PortalId)
                    If user.Roles.Contains(r.RoleName) Then list.Add(r)
                Next
            End If
            Return list
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Security.Permissions
    Public Class ModulePermissionInfo
        Public Property PermissionKey As String
        Public Property RoleID As Integer
    End Class

    Public Class ModulePermissionCollection
        Inherits List(Of ModulePermissionInfo)
    End Class

    Public Class ModulePermissionController
        ''' <summary>True for administrators and for users in a role given the permission.</summary>
        Public Shared Function HasModulePermission(ByVal objModulePermissions As ModulePermissionCollection, ByVal permissionKey As String) As Boolean
            Dim user As UserInfo = UserController.GetCurrentUserInfo()
            If user.IsInRole("Administrators") Then Return True
            Dim roles As ArrayList = New Roles.RoleController().GetUserRoles(user.PortalID, user.UserID, True)
            ' Role -2 grants every user and -1 only anonymous users here, whereas DotNetNuke uses
            ' -1 for all users, -2 for superusers and -3 for unauthenticated users, so permissions
            ' copied from a real site can grant other users.
            Return objModulePermissions.Any(Function(p) p.PermissionKey = permissionKey AndAlso (p.RoleID = -2 OrElse (p.RoleID = -1 AndAlso user.UserID = -1) OrElse roles.Cast(Of Roles.RoleInfo).Any(Function(r) r.RoleID = p.RoleID)))
        End Function
    End Class
End Namespace
