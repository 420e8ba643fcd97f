Imports System.Web
Imports System.Web.UI.WebControls
Imports System.IO
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Security
Imports System.Web.UI
Imports System.Configuration
Imports System.Xml
Partial Public Class ControlPanel
    Inherits Entities.Modules.PortalModuleBase

    ''' <summary>
    ''' Loads "&lt;Control&gt;.ascx" relative to this control, gives it this module's
    ''' ModuleConfiguration so it works on the same module, and places it in phContainer; its ID is
    ''' the bare name, e.g. "Templates" for "Templates.ascx".
    ''' </summary>
    Private Sub LoadModuleControl(ByVal Control As String)

        Control = Control & ".ascx"

        ' DirectCast throws InvalidCastException when the loaded control does not derive from
        ' PortalModuleBase.
        Dim ModuleControl As Entities.Modules.PortalModuleBase = DirectCast(Page.LoadControl(ResolveUrl(Control)), Entities.Modules.PortalModuleBase)

        ModuleControl.ModuleConfiguration = ModuleConfiguration
        ModuleControl.ID = System.IO.Path.GetFileNameWithoutExtension(Control)
        phContainer.Controls.Add(ModuleControl)

    End Sub

#Region "Event Handlers"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Default view when no adminctl value is given; the toolbar buttons below redirect here
        ' with adminctl set to Configuration, ManageContent, Templates or About.
        Dim Control As String = "Configuration"

        If Not Request.QueryString("adminctl") Is Nothing Then
            Control = Request.QueryString("adminctl")
        End If

        LoadModuleControl(Control)

        Dim cssPath As String = ResolveUrl("Resources/CSS/ControlPanel.css")
        ' Holds the side the tooltips align to, not a flag: "right" by default and "left" under
        ' right-to-left. It is emitted as the $righttoleft variable, which the label control's
        ' tooltip script passes as alignX.
        Dim RightToLeft As String = "right"

        Dim controller As New SlideController
        Dim objSlider As SliderSettingsInfo

        objSlider = controller.GetSettings(ModuleId)

        If Not (objSlider Is Nothing) Then
            Dim SliderSettings As String = objSlider.Settings

            ' A plain substring test guards the XML lookup, so settings without a Settings element
            ' keep the left-to-right defaults.
            If SliderSettings.Contains("Settings") Then

                Dim settingsNode As XmlNode
                settingsNode = DotNetNuke.Common.Globals.GetContent(SliderSettings, "Settings")

                ' Verifica se a linguagem da web é right to left que e usado
                If settingsNode.OuterXml.Contains("RightToLeft") Then

                    ' Text such as "True" or "false" converts; other text such as "yes" throws
                    ' InvalidCastException.
                    Dim RightToLeftNew As Boolean = CType(settingsNode.SelectSingleNode("RightToLeft").InnerText, Boolean)

                    'Verifica se a linguage e RightToLeft vai retorna um dos arquivos CSS certo baseado no valor
                    If RightToLeftNew AndAlso File.Exists(Server.MapPath(ResolveUrl("Resources/CSS/ControlPanel.RTL.css"))) Then

                        ' The right-to-left sheet and "left" are used only when that file exists
                        ' on disk, so a missing file leaves the defaults even with RightToLeft on.
                        cssPath = ResolveUrl("Resources/CSS/ControlPanel.RTL.css")
                        RightToLeft = "left"

                    End If

                End If

            End If

        End If

        ' The request-wide Items flag lets only the first registration in a request declare
        ' $righttoleft, so with several modules on a page the first one's direction wins.
        If HttpContext.Current.Items("DotNetNuke-RTL-License") Is Nothing Then

            ' Registra a direção do texto no script da pagina
            Dim rightToLeftScript As String = "var $righttoleft = '" & RightToLeft & "';"

            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "DotNetNuke-RTL-" & ModuleId.ToString, rightToLeftScript, True)
            HttpContext.Current.Items.Add("DotNetNuke-RTL-License", "true")

        End If


        DotNetNuke.Framework.PageBase.RegisterStyleSheet(Page, cssPath)

        cmdSettings.ToolTip = Localization.GetString("cmdSettings", LocalResourceFile)
        cmdSlides.ToolTip = Localization.GetString("cmdSlides", LocalResourceFile)
        cmdTemplates.ToolTip = Localization.GetString("cmdTemplates", LocalResourceFile)
        cmdAbout.ToolTip = Localization.GetString("cmdAbout", LocalResourceFile)
        cmdReturn.ToolTip = Localization.GetString("cmdReturn", LocalResourceFile)

        lblProductVersion.Text = "DreamSlider " & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        lblCopyRight.Text = "©" & Now.Year.ToString & " DreamSlider"

    End Sub

    ''' <summary>
    ''' Each button redirects to this control with a new adminctl value, so the next request's
    ''' Page_Load loads that view into phContainer.
    ''' </summary>
    Protected Sub cmdSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSettings.Click

        Try

            Response.Redirect(EditUrl("adminctl", "Configuration", "ControlPanel"), True)

        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)

        End Try

    End Sub

    Protected Sub cmdSlides_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSlides.Click

        Try

            Response.Redirect(EditUrl("adminctl", "ManageContent", "ControlPanel"), True)

        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)

        End Try

    End Sub

    Protected Sub cmdTemplates_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTemplates.Click

        Try

            Response.Redirect(EditUrl("adminctl", "Templates", "ControlPanel"), True)

        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)

        End Try

    End Sub

    Protected Sub cmdAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAbout.Click

        Try

            Response.Redirect(EditUrl("adminctl", "About", "ControlPanel"), True)

        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)

        End Try

    End Sub

    Protected Sub cmdReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReturn.Click

        Try

            ' NavigateURL with no arguments points back to the current page, leaving the control
            ' panel.
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(), True)

        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)

        End Try

    End Sub

#End Region

End Class
