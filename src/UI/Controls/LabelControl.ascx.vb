Imports System.Web
Imports System.Web.UI
Imports DotNetNuke.Framework
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

Namespace UI.Controls

Partial Public MustInherit Class labelcontrol
    Inherits UserControl

    Private _ControlName As String
    ''' <summary>
    ''' When empty, bindControls replaces it with the control's ID, so a label with no key looks up
    ''' a resource named after its ID.
    ''' </summary>
    Private _ResourceKey As String
    Private _Text As String
    ''' <summary>
    ''' When empty, bindControls sets it to the resource key plus ".Help".
    ''' </summary>
    Private _HelpKey As String
    Private _HelpText As String
    ''' <summary>
    ''' Appended to the text only when a resource key is in effect, whether the text came from
    ''' resources or from markup.
    ''' </summary>
    Private _Suffix As String
    Private _cssClass As String
    Private _Width As String

    Public Property ResourceKey() As String
        Get
            Return _ResourceKey
        End Get
        Set(ByVal Value As String)
            _ResourceKey = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property

    Public Property HelpKey() As String
        Get
            Return _HelpKey
        End Get
        Set(ByVal Value As String)
            _HelpKey = Value
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return _HelpText
        End Get
        Set(ByVal Value As String)
            _HelpText = Value
        End Set
    End Property

    Public Property Suffix() As String
        Get
            Return _Suffix
        End Get
        Set(ByVal Value As String)
            _Suffix = Value
        End Set
    End Property

    Public Property CssClass() As String
        Get
            Return _cssClass
        End Get
        Set(ByVal Value As String)
            _cssClass = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text; bindControls applies it to the label only when it is numeric.
    ''' </summary>
    Public Property Width() As String
        Get
            Return _Width
        End Get
        Set(ByVal Value As String)
            _Width = Value
        End Set
    End Property

#Region "Private Methods"

    ''' <summary>
    ''' Adds jQuery, the poshytip plugin, the tooltip setup function, its ready-time call and the
    ''' tooltip stylesheet. Each piece is guarded by its own HttpContext.Items flag, so many labels
    ''' on one page register each piece once per request.
    ''' </summary>
    Private Sub RegisterJavaScript()

        Try

            Dim js As New Utilities.ECMAScriptPacker(Utilities.ECMAScriptPacker.PackerEncoding.Normal, True, True)

            If HttpContext.Current.Items("DotNetNuke-JQuery") Is Nothing Then

                'Registra o jQuery
                If New Version(jQuery.Version) >= New Version(1, 3) Then

                    ' Reached for version 1.3 or newer; older versions load the jQuery.js resource
                    ' embedded in this control's assembly instead.
                    jQuery.RequestRegistration()

                Else

                    Me.Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-JQuery", Me.Page.ClientScript.GetWebResourceUrl(GetType(labelcontrol), "jQuery.js"))

                End If

                HttpContext.Current.Items.Add("DotNetNuke-JQuery", "true")

            End If

            If HttpContext.Current.Items("DotNetNuke-Tooltip") Is Nothing Then

                'Registra o plugin de tooltip
                Me.Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-Tooltip", ResolveUrl("LabelControl/jquery.poshytip.min.js"))

                HttpContext.Current.Items.Add("DotNetNuke-Tooltip", "true")

            End If

            'Registra o Script de ativação
            If HttpContext.Current.Items("DotNetNuke-Tooltip-Script") Is Nothing Then

                'Registra o JavaScript para ser executado ao fim da pagina

                Dim tooltipScript As String = "function CallDotNetNukeLabel() {$('.HasTip[title]').poshytip({className: 'tip', showTimeout: 1, alignTo: 'target', alignX: $righttoleft, alignY: 'center',offsetX: 5,showTimeout :100}); };"

                ' The function styles every element with class HasTip and a title, which
                ' bindControls gives the help image. It reads the $righttoleft global that
                ' ControlPanel declares, so that variable must exist by the time the function
                ' runs.
                Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "DotNetNuke-Tooltip-Script", tooltipScript, True)
                HttpContext.Current.Items.Add("DotNetNuke-Tooltip-Script", "true")

            End If


            'Registra o Script de ativação
            If HttpContext.Current.Items("DotNetNuke-Tooltip-Fire") Is Nothing Then

                'Registra o JavaScript para ser executado ao fim da pagina
                Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "DotNetNuke-Tooltip-Fire", "$(function () {CallDotNetNukeLabel();});", True)
                ' The call registered above is wrapped in $(function ...) so it runs once the
                ' document is ready and every label has rendered its image.
                HttpContext.Current.Items.Add("DotNetNuke-Tooltip-Fire", "true")

            End If

            'Verifica o CSS do tooltip
            If HttpContext.Current.Items("DotNetNuke-Tooltip-Style") Is Nothing Then

                'Carrega o estilo do tooltip
                Dim css As New System.Web.UI.HtmlControls.HtmlLink
                css.Href = ResolveUrl("LabelControl/style.css")
                css.Attributes("rel") = "stylesheet"
                css.Attributes("type") = "text/css"
                ' Page.Header is Nothing when the page's head lacks runat="server"; the resulting
                ' exception goes to the Catch below.
                Page.Header.Controls.Add(css)

                HttpContext.Current.Items.Add("DotNetNuke-Tooltip-Style", "true")
            End If

        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)

        End Try

    End Sub

    ''' <summary>
    ''' Resolves the label text and help text from resources, then fills lblLabel and the help
    ''' image. Example: ID "lblSpeed", Suffix ":" and a resource "Speed" for lblSpeed give Text
    ''' "Speed:", and help is looked up under "lblSpeed.Help".
    ''' </summary>
    Private Sub bindControls()

        If _ResourceKey = "" Then
            _ResourceKey = ID
        End If
        If Not String.IsNullOrEmpty(ResourceKey) Then
            Dim res As String = Localization.GetString(_ResourceKey, Me)
            If Not String.IsNullOrEmpty(res) Then
                Text = res & _Suffix
            Else
                ' No resource found: the suffix goes on the markup text, so Text "Speed" with
                ' Suffix ":" shows "Speed:".
                Text = Text & _Suffix
            End If
        End If
        If _HelpKey = "" Then
            _HelpKey = _ResourceKey & ".Help"
        End If
        If Not String.IsNullOrEmpty(_HelpKey) Then
            Dim helpLine As String = Localization.GetString(_HelpKey, Me)

            If Not String.IsNullOrEmpty(helpLine) Then
                ' An empty lookup keeps any HelpText set in markup.
                HelpText = helpLine
            End If
        End If
        If Not String.IsNullOrEmpty(HelpText) Then
            HelpText = HelpText.Replace("""", "'")
        End If
        lblLabel.Text = Text
        If Not String.IsNullOrEmpty(CssClass) Then
            lblLabel.CssClass = CssClass
        End If
        ImageHelp.ImageUrl = ResolveUrl("LabelControl/tooltip.png")
        ImageHelp.Attributes.Add("class", "HasTip")
        ' The Title attribute is what the poshytip selector '.HasTip[title]' picks up as tooltip
        ' text.
        ImageHelp.Attributes.Add("Title", HelpText)
        If Not String.IsNullOrEmpty(Width) AndAlso IsNumeric(Width) Then
            ' IsNumeric also accepts decimals; "150" gives 150 pixels, and "12.5" is rounded by
            ' CType to 12.
            lblLabel.Width = CType(Width, Integer)
        End If

    End Sub


#End Region

#Region "Event Handlers"

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' Scripts are registered before the label is bound; both run on every load, including
            ' postbacks.
            RegisterJavaScript()
            bindControls()

        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)

        End Try

    End Sub

#End Region

End Class

End Namespace
