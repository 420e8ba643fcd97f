Option Strict On
Option Explicit On


Partial Public Class ImagePicker

    '''<summary>
    '''hfopenerControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected hfopenerControl As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''ddlDirectories control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlDirectories As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''datalistImages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents datalistImages As Global.System.Web.UI.WebControls.DataList

    '''<summary>
    '''upload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents upload As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''fuUploadFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected fuUploadFile As Global.System.Web.UI.WebControls.FileUpload
End Class
