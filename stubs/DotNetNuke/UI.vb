' Stand-in for DotNetNuke.UI: panes that take injected modules, skin paths, the site's label control.
Imports DotNetNuke.Entities.Modules

Namespace DotNetNuke.UI.Skins
    Public Class SkinController
        Public Shared Function FormatSkinSrc(ByVal SkinSrc As String, ByVal PortalSettings As Entities.Portals.PortalSettings) As String
            Return SkinSrc.Replace("[G]", Common.Globals.ApplicationPath & "/Portals/_default/").Replace("[L]", PortalSettings.HomeDirectory)
        End Function

        Public Shared Function FormatSkinPath(ByVal SkinSrc As String) As String
            Return SkinSrc.Substring(0, SkinSrc.LastIndexOf("/"c) + 1)
        End Function
    End Class

    ''' <summary>A pane: InjectModule loads the module's container, then its control into the container's ContentPane.</summary>
    Public Class Pane
        Private ReadOnly _pane As HtmlContainerControl

        Public Sub New(ByVal pane As HtmlContainerControl)
            _pane = pane
        End Sub

        Public Sub InjectModule(ByVal objModule As ModuleInfo)
            Dim page As Page = _pane.Page
            Dim host As Control = _pane
            ' An empty ContainerSrc puts the module straight into the pane with no container,
            ' whereas DotNetNuke falls back to the portal's default container.
            If objModule.ContainerSrc <> "" Then
                Dim container As Control = page.LoadControl(objModule.ContainerSrc)
                container.ID = "ctr" & objModule.ModuleID
                _pane.Controls.Add(container)
                host = If(container.FindControl("ContentPane"), container)
            End If
            Dim ctl As PortalModuleBase = CType(page.LoadControl(objModule.ModuleControl.ControlSrc), PortalModuleBase)
            ctl.ModuleConfiguration = objModule
            ctl.ID = "mod" & objModule.ModuleID
            host.Controls.Add(ctl)
        End Sub
    End Class
End Namespace

Namespace DotNetNuke.UI.UserControls
    ''' <summary>The site's controls/LabelControl.ascx: a label with localized text and help.</summary>
    Public Class LabelControl
        Inherits UserControl

        Public Property ResourceKey As String
        Public Property ControlName As String
        Public Property Suffix As String = ""
        Public Property Text As String = ""
        Public Property HelpText As String = ""

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Dim key As String = If(ResourceKey, ID)
            Dim text As String = Services.Localization.Localization.GetString(key, Me)
            If text = "" Then text = Me.Text
            Dim help As String = Services.Localization.Localization.GetString(key.Replace(".Text", "") & ".Help", Me)
            If help = "" Then help = HelpText
            Dim lbl As Label = TryCast(FindControl("lblLabel"), Label)
            If lbl IsNot Nothing Then
                lbl.Text = text & Suffix
                lbl.ToolTip = help
            End If
        End Sub
    End Class
End Namespace
