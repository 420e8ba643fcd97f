' Fills the About panel of the module with the product name and the version of the assembly that
' contains this control. It registers a client pageLoad script and injects an inline style rule
' for the about tab icon. Two link buttons hand the support and updates addresses from Constants
' to ResponseHelper.Redirect with a "_blank" target. Errors in every handler go to
' ProcessModuleLoadException.
Imports System
Imports System.Reflection
Imports System.Web.UI
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions

Partial Public Class About
    Inherits Entities.Modules.PortalModuleBase

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            lblProductName.Text = Constants.Product_Name
            lblProductVersion.Text = Assembly.GetExecutingAssembly().GetName().Version.ToString()

            ' ASP.NET AJAX calls pageLoad after each load and partial postback. The key includes
            ' ModuleId, so each module instance registers its own script block instead of being
            ' dropped as a duplicate key.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "DotNetNuke-pageLoad-" & Me.ModuleId.ToString, "function pageLoad() {CallDotNetNukeLabel();}", True)
            ' ResolveUrl turns the control-relative image path into a browser path for the hover
            ' background of the tab link.
            ActiveTab.Text = "<style type=""text/css"">div." & Constants.Product_Name & "-cotrolpanel ul.Tabs #li4 a {background: url(" & ResolveUrl("Resources/Images/ControlPanel/icon_about32_hover.png") & ") no-repeat 50% 23%;}</style>"

        Catch exc As Exception
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Protected Sub lbSupportForums_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lbSupportForums.Click
        Try
            ResponseHelper.Redirect(Page, Constants.Support_Forums_URL, "_blank", "")
        Catch exc As Exception 'Module failed to load
            Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Protected Sub lbProductUpdates_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lbProductUpdates.Click
        Try
            ResponseHelper.Redirect(Page, Constants.Product_Updates_URL, "_blank", "")
        Catch exc As Exception 'Module failed to load
            Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

End Class 'About
