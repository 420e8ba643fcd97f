Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Exceptions

''' <summary>
''' Lists every slide of the module with links to add, edit and delete them.
''' </summary>
Partial Public Class ManageContent
    Inherits PortalModuleBase

#Region " Controls "

    Protected lnkAdd As HyperLink
    Protected WithEvents grdSlides As GridView

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Binds every slide of the module, in all languages and including expired ones, to the
    ''' grid.
    ''' </summary>
    Private Sub BindSlides()
        Dim objSlideController As New SlideController
        grdSlides.DataSource = objSlideController.ListSlides(ModuleId, "", 0, 1000, False, True)
        grdSlides.DataBind()
    End Sub

#End Region

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            lnkAdd.NavigateUrl = EditUrl("adminctl", "EditContent", "ControlPanel")
            ' The edit column links each row to the editor, with the slide's ItemId in place of {0}.
            CType(grdSlides.Columns(0), HyperLinkField).DataNavigateUrlFormatString = EditUrl("ItemId", "{0}", "ControlPanel", "adminctl=EditContent")
            If Not IsPostBack Then BindSlides()
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the slide whose ItemId the row's delete link carries, then rebinds the grid.
    ''' </summary>
    Private Sub grdSlides_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles grdSlides.RowCommand
        Try
            If e.CommandName = "Del" Then
                Dim objSlideController As New SlideController
                Dim objSlideInfo As New SlideInfo
                objSlideInfo.ModuleId = ModuleId
                objSlideInfo.ItemId = CInt(e.CommandArgument)
                objSlideController.DeleteSlide(objSlideInfo)
                BindSlides()
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

End Class
