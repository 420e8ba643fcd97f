Option Strict On
Option Explicit On


Namespace UI.Controls
Partial Public Class Upload

    '''<summary>
    '''fileUpload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected fileUpload As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''panStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected panStatus As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''UploadedFileName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected UploadedFileName As Global.System.Web.UI.WebControls.HiddenField
End Class
End Namespace
