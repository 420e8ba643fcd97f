' Template tokens (case-insensitive):
'  Anywhere: [CONTAINERID] (DreamSlider-<ModuleId>), [MODULEID], [SLIDECOUNT] and the settings [WIDTH], [HEIGHT],
'   [SWITCHEVENT], [ORIENTATION], [SHOWCONTROLLER], [ROUNDCORNERS], [SHOWINTROTEXT], [SHOWTOOLTIP], [IMAGEQUALITY],
'   [RESIZEMODE], [SERVERCACHE], [CLIENTCACHE], [CLIENTCACHEEXPIRATION], [IMAGEHANDLERURL].
'  [IF:NAME]...[/IF:NAME]: kept only when setting NAME is true, e.g. [IF:SHOWCONTROLLER].
'  [SLIDES]...[/SLIDES]: repeated per slide, with [ITEMID], [INDEX] (1-based), [SLIDE] (image with link, modules or
'   media player), [IMAGEURL], [IMAGEALT], [THUMBNAILURL], [THUMBNAILALT], [LINK], [TITLE], [SUBTITLE],
'   [DESCRIPTION], [INTROTEXT] (the .DS-introtext box), [TOOLTIPCLASS].
<Assembly: WebResource("DreamSlider.js", "text/javascript")>
<Assembly: WebResource("jQuery.js", "text/javascript")>

Public Class LayoutController
    Private ReadOnly PortalId, ModuleId As Integer
    Private ReadOnly ModuleKey As String
    Private Const Opts As RegexOptions = RegexOptions.Singleline Or RegexOptions.IgnoreCase

    Public Sub New(ByVal ps As DotNetNuke.Entities.Portals.PortalSettings, ByVal page As Page, ByVal PortalId As Integer, ByVal TabId As Integer, ByVal ModuleId As Integer, ByVal UserId As Integer, ByVal ModuleKey As String)
        Me.PortalId = PortalId : Me.ModuleId = ModuleId : Me.ModuleKey = ModuleKey
    End Sub

    Public Sub ProcessLayout(ByVal controls As ControlCollection, ByVal user As DotNetNuke.Entities.Users.UserInfo, ByVal template As String, ByVal slides As IList, ByVal tokens As Dictionary(Of String, String))
        Dim t As New Dictionary(Of String, String)(tokens, StringComparer.OrdinalIgnoreCase)
        t("CONTAINERID") = ModuleKey & ModuleId
        t("MODULEID") = ModuleId.ToString
        t("SLIDECOUNT") = slides.Count.ToString
        Dim html As String = Regex.Replace(template, "\[IF:(\w+)\](.*?)\[/IF:\1\]", Function(m) If(IsTrue(t, m.Groups(1).Value), m.Groups(2).Value, ""), Opts)
        html = Fill(html, t)
        html = Regex.Replace(html, "\[SLIDES\](.*?)\[/SLIDES\]", Function(m) String.Concat(slides.Cast(Of SlideInfo).Select(Function(s, i) Fill(m.Groups(1).Value, SlideTokens(s, i, t)))), Opts)
        ' Modules shown in a slide become server-side holders that View.InjectModules finds by ID.
        Dim parts() As String = Regex.Split(html, "<!--DSMOD:(\d+)-->")
        For i As Integer = 0 To parts.Length - 1
            If i Mod 2 = 0 Then
                controls.Add(New LiteralControl(parts(i)))
            Else
                Dim holder As New HtmlGenericControl("div") With {.ID = "DreamSlideriMod" & parts(i)}
                holder.Attributes("class") = "DS-module"
                controls.Add(holder)
            End If
        Next
    End Sub

    Private Shared Function IsTrue(ByVal t As Dictionary(Of String, String), ByVal key As String) As Boolean
        Return t.ContainsKey(key) AndAlso String.Equals(t(key), "true", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function Fill(ByVal text As String, ByVal t As Dictionary(Of String, String)) As String
        Return Regex.Replace(text, "\[(\w+)\]", Function(m) If(t.ContainsKey(m.Groups(1).Value), t(m.Groups(1).Value), m.Value))
    End Function

    Private Shared Function Src(ByVal path As String) As String
        path = If(path, "")
        Return If(Utils.IsLocalImage(path), Utils.IHGetImageURL(path), path)
    End Function

    Private Shared Function Tag(ByVal name As String, ByVal text As String) As String
        Return If(String.IsNullOrEmpty(text), "", "<" & name & ">" & text & "</" & name & ">")
    End Function

    Private Function SlideTokens(ByVal s As SlideInfo, ByVal i As Integer, ByVal t As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim img As String = HttpUtility.HtmlAttributeEncode(t("ImageHandlerUrl") & "?Path=" & HttpUtility.UrlEncode(Src(s.ImagePath)) & "&PortalId=" & PortalId & "&ModuleId=" & ModuleId &
            "&Width=" & t("Width") & "&Height=" & t("Height") & "&ResizeMode=" & t("ResizeMode") & "&ImageQuality=" & t("ImageQuality") &
            "&ServerCache=" & t("ServerCache") & "&ClientCache=" & t("ClientCache") & "&ClientCacheExpiration=" & t("ClientCacheExpiration"))
        Dim alt As String = HttpUtility.HtmlAttributeEncode(s.ImageAlt)
        Dim link As String = HttpUtility.HtmlAttributeEncode(s.Link)
        Dim id As String = ModuleId & "-" & s.ItemId
        Dim slide As String = "<img src=""" & img & """ alt=""" & alt & """ />"
        If link <> "" Then slide = "<a href=""" & link & """" & If(s.Target, " target=""_blank""", "") & ">" & slide & "</a>"
        If s.Mode = 1 Then
            slide = String.Concat(s.iModules.Select(Function(x) "<!--DSMOD:" & x.ModuleId & "-->"))
        ElseIf s.Mode = 2 AndAlso Not String.IsNullOrEmpty(s.MediaPlayer) Then
            slide = "<div id=""wrapper-" & id & """><div id=""placeholder-" & id & """>" & slide & "</div></div>"
        End If
        Dim intro As String = ""
        If s.ShowIntrotext AndAlso IsTrue(t, "showintrotext") Then
            intro = "<div class=""DS-introtext"">" & Tag("h3", s.Title) & Tag("h4", s.SubTitle) & Tag("p", s.Description)
            If s.ShowContent Then intro &= s.BreakLine & Tag("div", HttpUtility.HtmlDecode(s.Content))
            intro &= "</div>"
        End If
        Return New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"ITEMID", s.ItemId.ToString}, {"INDEX", (i + 1).ToString}, {"SLIDE", slide}, {"IMAGEURL", img}, {"IMAGEALT", alt},
            {"THUMBNAILURL", HttpUtility.HtmlAttributeEncode(Src(If(String.IsNullOrEmpty(s.ThumbnailPath), s.ImagePath, s.ThumbnailPath)))},
            {"THUMBNAILALT", HttpUtility.HtmlAttributeEncode(s.ThumbnailAlt)}, {"LINK", link}, {"TITLE", s.Title}, {"SUBTITLE", s.SubTitle},
            {"DESCRIPTION", s.Description}, {"INTROTEXT", intro}, {"TOOLTIPCLASS", If(s.ShowTooltip AndAlso IsTrue(t, "ShowTooltip"), "tooltip-" & id, "")}}
    End Function
End Class
