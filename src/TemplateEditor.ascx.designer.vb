Option Strict On
Option Explicit On

Partial Public Class TemplateEditor

    '''<summary>
    '''tblTokenHelp control.
    '''</summary>
    Protected tblTokenHelp As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''cmdCopyFiles control.
    '''</summary>
    Protected WithEvents cmdCopyFiles As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdCutFiles control.
    '''</summary>
    Protected WithEvents cmdCutFiles As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdDeleteFiles control.
    '''</summary>
    Protected WithEvents cmdDeleteFiles As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdNavFirst control.
    '''</summary>
    Protected WithEvents cmdNavFirst As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdNavLast control.
    '''</summary>
    Protected WithEvents cmdNavLast As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdNavNext control.
    '''</summary>
    Protected WithEvents cmdNavNext As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdNavPrevious control.
    '''</summary>
    Protected WithEvents cmdNavPrevious As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdPasteFiles control.
    '''</summary>
    Protected WithEvents cmdPasteFiles As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdRefresh control.
    '''</summary>
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdUploadFile control.
    '''</summary>
    Protected WithEvents cmdUploadFile As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdReturn control.
    '''</summary>
    Protected WithEvents cmdReturn As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdUpdate control.
    '''</summary>
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdReleaseDate control.
    '''</summary>
    Protected WithEvents cmdReleaseDate As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''gridFileManager control.
    '''</summary>
    Protected WithEvents gridFileManager As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''hiddenEditor control.
    '''</summary>
    Protected WithEvents hiddenEditor As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hiddenTreeScrollPos control.
    '''</summary>
    Protected hiddenTreeScrollPos As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''imgCutFiles control.
    '''</summary>
    Protected imgCutFiles As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''imgCopyFiles control.
    '''</summary>
    Protected imgCopyFiles As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''imgDeleteDirectory control.
    '''</summary>
    Protected imgDeleteDirectory As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''imgDeleteFiles control.
    '''</summary>
    Protected imgDeleteFiles As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''imgImageEditor control.
    '''</summary>
    Protected imgImageEditor As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''imgPasteFiles control.
    '''</summary>
    Protected imgPasteFiles As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''imgRefresh control.
    '''</summary>
    Protected imgRefresh As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''imgTemplate control.
    '''</summary>
    Protected imgTemplate As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''lblCopyFiles control.
    '''</summary>
    Protected lblCopyFiles As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCounter control.
    '''</summary>
    Protected lblCounter As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCutFiles control.
    '''</summary>
    Protected lblCutFiles As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDeleteFiles control.
    '''</summary>
    Protected lblDeleteFiles As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDescription control.
    '''</summary>
    Protected lblDescription As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''lblEditorHeader control.
    '''</summary>
    Protected lblEditorHeader As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblError control.
    '''</summary>
    Protected lblError As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblPasteFiles control.
    '''</summary>
    Protected lblPasteFiles As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblRefresh control.
    '''</summary>
    Protected lblRefresh As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblReleaseDate control.
    '''</summary>
    Protected lblReleaseDate As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''lblSpaceUsed control.
    '''</summary>
    Protected lblSpaceUsed As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblUploadFile control.
    '''</summary>
    Protected lblUploadFile As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''treeFileManager control.
    '''</summary>
    Protected treeFileManager As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''txtAddFolder control.
    '''</summary>
    Protected txtAddFolder As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtName control.
    '''</summary>
    Protected txtName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtAuthor control.
    '''</summary>
    Protected txtAuthor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCategory control.
    '''</summary>
    Protected txtCategory As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtColors control.
    '''</summary>
    Protected txtColors As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDescription control.
    '''</summary>
    Protected txtDescription As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEditor control.
    '''</summary>
    Protected txtEditor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEmail control.
    '''</summary>
    Protected txtEmail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtReleaseDate control.
    '''</summary>
    Protected txtReleaseDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtScreenshot control.
    '''</summary>
    Protected txtScreenshot As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTemplate control.
    '''</summary>
    Protected txtTemplate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTemplateName control.
    '''</summary>
    Protected txtTemplateName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtStyle control.
    '''</summary>
    Protected txtStyle As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uploadUploadFile control.
    '''</summary>
    Protected uploadUploadFile As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''ActiveTab control.
    '''</summary>
    Protected ActiveTab As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''imgReleaseDate control.
    '''</summary>
    Protected imgReleaseDate As Global.System.Web.UI.WebControls.Image
End Class
