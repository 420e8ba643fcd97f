Option Strict On
Option Explicit On

Partial Public Class ControlPanel

    '''<summary>
    '''phContainer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected phContainer As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''cmdSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdSettings As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdSlides control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdSlides As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdAbout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdAbout As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdReturn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdReturn As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdTemplates As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblProductVersion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblProductVersion As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCopyRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblCopyRight As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLicense control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblLicense As Global.System.Web.UI.WebControls.Label
End Class
