Option Strict On
Option Explicit On


Partial Public Class Configuration

    '''<summary>
    '''cmdUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''ddlAlignX control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlAlignX As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlAlignY control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlAlignY As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlClientCache control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlClientCache As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlDirection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlDirection As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlEffect control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlEffect As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlExitBehavior control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlExitBehavior As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlFollowCursor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlFollowCursor As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlImageQuality control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlImageQuality As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlIntroBackgroundOpacity control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlIntroBackgroundOpacity As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlIntroTransitionEffect control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlIntroTransitionEffect As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlIntroEffect control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlIntroEffect As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlIntroLayout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlIntroLayout As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlIntroOrientation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlIntroOrientation As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlOrientation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlOrientation As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlRandomShow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlRandomShow As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlResizeMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlResizeMode As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlServerCache control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlServerCache As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlSlideLayout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlSlideLayout As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlSwitchEvent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlSwitchEvent As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlTemplate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlTemplate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlTooltipStyle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlTooltipStyle As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlTransitionEffect control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlTransitionEffect As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlCornerPattern control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlCornerPattern As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlShowController control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlShowController As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlAutoPlay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlAutoPlay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlPauseOnMouseover control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlPauseOnMouseover As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlRoundCorners control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlRoundCorners As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlTopLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlTopLeft As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlTopRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlTopRight As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlBottomLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlBottomLeft As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlBottomRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlBottomRight As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlRightToLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlRightToLeft As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlMouseWheel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlMouseWheel As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlShowMainNavigator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlShowMainNavigator As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlIntrotext control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlIntrotext As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlShowTooltip control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlShowTooltip As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlShowProgressBar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlShowProgressBar As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblTabBasicSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblTabBasicSettings As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTabIntegration control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblTabIntegration As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTabMoreSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblTabMoreSettings As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblUpdate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTemplateName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblTemplateName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlFrame control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlFrame As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlAdditionalSettings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlAdditionalSettings As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlImage As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlIntrotext control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlIntrotext As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlProgressBar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlProgressBar As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlSlideController control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlSlideController As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlSlides control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlSlides As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlTemplate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlTemplate As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlTooltip control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlTooltip As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlTransition control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlTransition As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlServerTime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlServerTime As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''rblShowForwardBackward control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected rblShowForwardBackward As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rblShowNextPrevious control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected rblShowNextPrevious As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rblShowPlayPause control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected rblShowPlayPause As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''txtBackgroundColor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtBackgroundColor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPreloadColor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtPreloadColor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtBackward control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtBackward As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtBorderColor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtBorderColor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtBorderWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtBorderWidth As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtClientCacheExpiration control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtClientCacheExpiration As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEndCallback control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtEndCallback As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtForward control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtForward As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtGoTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtGoTo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHeight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtHeight As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtHideTimeout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtHideTimeout As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtInterval control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtInterval As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtIntroBackgroundColor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtIntroBackgroundColor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtIntroHeight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtIntroHeight As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtIntroWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtIntroWidth As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNext control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtNext As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNumberOfSlides control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtNumberOfSlides As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtOffsetX control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtOffsetX As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtOffsetY control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtOffsetY As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPause control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtPause As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPlay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtPlay As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPreloadDuration control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtPreloadDuration As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPrevious control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtPrevious As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtProgressBarColor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtProgressBarColor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtrepeat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtrepeat As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtShowTimeout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtShowTimeout As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtSidebarWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtSidebarWidth As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtStart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtStart As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtStartCallback control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtStartCallback As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtStartItem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtStartItem As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtWidth As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCornerSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtCornerSize As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtIntroTransitionDelay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtIntroTransitionDelay As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTransitionDelay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtTransitionDelay As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtIntroBorderWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtIntroBorderWidth As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtIntroBorderColor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtIntroBorderColor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ActiveTab control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ActiveTab As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''LitTemplatePreviewConfiguration control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected LitTemplatePreviewConfiguration As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''hiddenEditor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected hiddenEditor As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''phTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected phTemplates As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''valPreloadDuration control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valPreloadDuration As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtBorderWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtBorderWidth As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtClientCacheExpiration control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtClientCacheExpiration As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtHeight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtHeight As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtHideTimeout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtHideTimeout As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtTransitionDelay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtTransitionDelay As Global.System.Web.UI.WebControls.RangeValidator

    '''<summary>
    '''valtxtInterval control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtInterval As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtNumberOfSlides control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtNumberOfSlides As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtIntroTransitionDelay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtIntroTransitionDelay As Global.System.Web.UI.WebControls.RangeValidator

    '''<summary>
    '''valtxtIntroBorderWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtIntroBorderWidth As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtOffsetX control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtOffsetX As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtOffsetY control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtOffsetY As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtrepeat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtrepeat As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtShowTimeout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtShowTimeout As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtSidebarWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtSidebarWidth As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtStartItem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtStartItem As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtWidth As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''valtxtCornerSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected valtxtCornerSize As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''ddlTimeZone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ddlTimeZone As Global.DotNetNuke.Web.UI.WebControls.DnnTimeZoneComboBox
End Class
