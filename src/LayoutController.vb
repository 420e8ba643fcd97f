' PLACEHOLDER - replaced by the view helper
Public Class LayoutController
    Public Sub New(ByVal ps As DotNetNuke.Entities.Portals.PortalSettings, ByVal page As Page, ByVal PortalId As Integer, ByVal TabId As Integer, ByVal ModuleId As Integer, ByVal UserId As Integer, ByVal ModuleKey As String)
    End Sub
    Public Sub ProcessLayout(ByVal controls As ControlCollection, ByVal user As DotNetNuke.Entities.Users.UserInfo, ByVal template As String, ByVal slides As IList, ByVal tokens As Dictionary(Of String, String))
    End Sub
End Class
