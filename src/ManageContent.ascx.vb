''' <summary>Lists every slide of the module with links to add, edit and delete them.</summary>
Partial Public Class ManageContent
    Inherits Entities.Modules.PortalModuleBase

    Protected lnkAdd As HyperLink
    Protected WithEvents grdSlides As GridView

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        lnkAdd.NavigateUrl = EditUrl("adminctl", "EditContent", "ControlPanel")
        CType(grdSlides.Columns(0), HyperLinkField).DataNavigateUrlFormatString = EditUrl("ItemId", "{0}", "ControlPanel", "adminctl=EditContent")
        If Not IsPostBack Then BindSlides()
    End Sub

    Private Sub BindSlides()
        grdSlides.DataSource = New SlideController().ListSlides(ModuleId, "", 0, 1000, False, True)
        grdSlides.DataBind()
    End Sub

    Private Sub grdSlides_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles grdSlides.RowCommand
        If e.CommandName <> "Del" Then Return
        Call New SlideController().DeleteSlide(New SlideInfo With {.ModuleId = ModuleId, .ItemId = CInt(e.CommandArgument)})
        BindSlides()
    End Sub
End Class
