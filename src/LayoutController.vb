Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Users

<Assembly: WebResource("DreamSlider.js", "text/javascript")>
<Assembly: WebResource("jQuery.js", "text/javascript")>

''' <summary>
''' Turns a template into the slider's controls. Template tokens are case-insensitive:
''' <list type="bullet">
''' <item>Anywhere: [CONTAINERID] (DreamSlider-&lt;ModuleId&gt;), [MODULEID], [SLIDECOUNT] and the
''' settings [WIDTH], [HEIGHT], [SWITCHEVENT], [ORIENTATION], [SHOWCONTROLLER], [ROUNDCORNERS],
''' [SHOWINTROTEXT], [SHOWTOOLTIP], [IMAGEQUALITY], [RESIZEMODE], [SERVERCACHE], [CLIENTCACHE],
''' [CLIENTCACHEEXPIRATION], [IMAGEHANDLERURL].</item>
''' <item>[IF:NAME]...[/IF:NAME]: kept only when setting NAME is true, e.g. [IF:SHOWCONTROLLER].</item>
''' <item>[SLIDES]...[/SLIDES]: repeated per slide, with [ITEMID], [INDEX] (1-based), [SLIDE]
''' (image with link, modules or media player), [IMAGEURL], [IMAGEALT], [THUMBNAILURL],
''' [THUMBNAILALT], [LINK], [TITLE], [SUBTITLE], [DESCRIPTION], [INTROTEXT] (the .DS-introtext
''' box), [TOOLTIPCLASS].</item>
''' </list>
''' </summary>
Public Class LayoutController

#Region " Private Declarations "

    Private Const LayoutRegexOptions As RegexOptions = RegexOptions.Singleline Or RegexOptions.IgnoreCase

    Private ReadOnly PortalId As Integer
    Private ReadOnly ModuleId As Integer
    Private ReadOnly ModuleKey As String

    ' The tokens and slides of the layout being processed, read by the match evaluators.
    Private LayoutTokens As Dictionary(Of String, String)
    Private LayoutSlides As IList

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns True when the token exists and holds "true" in any letter case.
    ''' </summary>
    Private Shared Function IsTrue(ByVal dicTokens As Dictionary(Of String, String), ByVal strKey As String) As Boolean
        Return dicTokens.ContainsKey(strKey) AndAlso String.Equals(dicTokens(strKey), "true", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Replaces every [NAME] in the text that the dictionary holds; unknown tokens stay as they
    ''' are.
    ''' </summary>
    Private Shared Function ReplaceTokens(ByVal strText As String, ByVal dicTokens As Dictionary(Of String, String)) As String
        Dim sbResult As New StringBuilder
        Dim intPosition As Integer = 0
        For Each objMatch As Match In Regex.Matches(strText, "\[(\w+)\]")
            sbResult.Append(strText, intPosition, objMatch.Index - intPosition)
            If dicTokens.ContainsKey(objMatch.Groups(1).Value) Then
                sbResult.Append(dicTokens(objMatch.Groups(1).Value))
            Else
                sbResult.Append(objMatch.Value)
            End If
            intPosition = objMatch.Index + objMatch.Length
        Next
        sbResult.Append(strText, intPosition, strText.Length - intPosition)
        Return sbResult.ToString
    End Function

    ''' <summary>
    ''' Keeps the body of an [IF:NAME] block when setting NAME is true, and drops it otherwise.
    ''' </summary>
    Private Function ReplaceCondition(ByVal objMatch As Match) As String
        If IsTrue(LayoutTokens, objMatch.Groups(1).Value) Then
            Return objMatch.Groups(2).Value
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Repeats the body of the [SLIDES] block once per slide, with that slide's tokens.
    ''' </summary>
    Private Function ReplaceSlides(ByVal objMatch As Match) As String
        Dim sbSlides As New StringBuilder
        Dim intIndex As Integer = 0
        For Each objSlideInfo As SlideInfo In LayoutSlides
            sbSlides.Append(ReplaceTokens(objMatch.Groups(1).Value, SlideTokens(objSlideInfo, intIndex, LayoutTokens)))
            intIndex += 1
        Next
        Return sbSlides.ToString
    End Function

    ''' <summary>
    ''' A local image is served through the image handler's URL; any other path, such as a full
    ''' URL, is used as it is.
    ''' </summary>
    Private Shared Function GetImageSource(ByVal strPath As String) As String
        If strPath Is Nothing Then strPath = ""
        If Utils.IsLocalImage(strPath) Then Return Utils.IHGetImageURL(strPath)
        Return strPath
    End Function

    ''' <summary>
    ''' Wraps the text in the element, or returns an empty string when there is no text.
    ''' </summary>
    Private Shared Function WrapInTag(ByVal strTagName As String, ByVal strText As String) As String
        If String.IsNullOrEmpty(strText) Then Return ""
        Return "<" & strTagName & ">" & strText & "</" & strTagName & ">"
    End Function

    ''' <summary>
    ''' Builds the tokens of one slide. The index is zero-based; [INDEX] shows it from 1.
    ''' </summary>
    Private Function SlideTokens(ByVal objSlideInfo As SlideInfo, ByVal intIndex As Integer, ByVal dicTokens As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim strImageUrl As String = HttpUtility.HtmlAttributeEncode(dicTokens("ImageHandlerUrl") & "?Path=" & HttpUtility.UrlEncode(GetImageSource(objSlideInfo.ImagePath)) & "&PortalId=" & PortalId & "&ModuleId=" & ModuleId &
            "&Width=" & dicTokens("Width") & "&Height=" & dicTokens("Height") & "&ResizeMode=" & dicTokens("ResizeMode") & "&ImageQuality=" & dicTokens("ImageQuality") &
            "&ServerCache=" & dicTokens("ServerCache") & "&ClientCache=" & dicTokens("ClientCache") & "&ClientCacheExpiration=" & dicTokens("ClientCacheExpiration"))
        Dim strImageAlt As String = HttpUtility.HtmlAttributeEncode(objSlideInfo.ImageAlt)
        Dim strLink As String = HttpUtility.HtmlAttributeEncode(objSlideInfo.Link)
        Dim strSlideId As String = ModuleId & "-" & objSlideInfo.ItemId

        Dim strSlide As String = "<img src=""" & strImageUrl & """ alt=""" & strImageAlt & """ />"
        If strLink <> "" Then
            Dim strTarget As String = ""
            If objSlideInfo.Target Then strTarget = " target=""_blank"""
            strSlide = "<a href=""" & strLink & """" & strTarget & ">" & strSlide & "</a>"
        End If
        If objSlideInfo.Mode = 1 Then
            ' A modules slide holds one marker per module, which ProcessLayout turns into a holder.
            strSlide = ""
            For Each objInnerModule As iModule In objSlideInfo.iModules
                strSlide &= "<!--DSMOD:" & objInnerModule.ModuleId & "-->"
            Next
        ElseIf objSlideInfo.Mode = 2 AndAlso Not String.IsNullOrEmpty(objSlideInfo.MediaPlayer) Then
            strSlide = "<div id=""wrapper-" & strSlideId & """><div id=""placeholder-" & strSlideId & """>" & strSlide & "</div></div>"
        End If

        Dim strIntroText As String = ""
        If objSlideInfo.ShowIntrotext AndAlso IsTrue(dicTokens, "showintrotext") Then
            strIntroText = "<div class=""DS-introtext"">" & WrapInTag("h3", objSlideInfo.Title) & WrapInTag("h4", objSlideInfo.SubTitle) & WrapInTag("p", objSlideInfo.Description)
            If objSlideInfo.ShowContent Then strIntroText &= objSlideInfo.BreakLine & WrapInTag("div", HttpUtility.HtmlDecode(objSlideInfo.Content))
            strIntroText &= "</div>"
        End If

        ' The thumbnail falls back to the slide's image when the slide has none of its own.
        Dim strThumbnailPath As String = objSlideInfo.ThumbnailPath
        If String.IsNullOrEmpty(strThumbnailPath) Then strThumbnailPath = objSlideInfo.ImagePath
        Dim strTooltipClass As String = ""
        If objSlideInfo.ShowTooltip AndAlso IsTrue(dicTokens, "ShowTooltip") Then strTooltipClass = "tooltip-" & strSlideId

        Dim dicSlideTokens As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        dicSlideTokens.Add("ITEMID", objSlideInfo.ItemId.ToString)
        dicSlideTokens.Add("INDEX", (intIndex + 1).ToString)
        dicSlideTokens.Add("SLIDE", strSlide)
        dicSlideTokens.Add("IMAGEURL", strImageUrl)
        dicSlideTokens.Add("IMAGEALT", strImageAlt)
        dicSlideTokens.Add("THUMBNAILURL", HttpUtility.HtmlAttributeEncode(GetImageSource(strThumbnailPath)))
        dicSlideTokens.Add("THUMBNAILALT", HttpUtility.HtmlAttributeEncode(objSlideInfo.ThumbnailAlt))
        dicSlideTokens.Add("LINK", strLink)
        dicSlideTokens.Add("TITLE", objSlideInfo.Title)
        dicSlideTokens.Add("SUBTITLE", objSlideInfo.SubTitle)
        dicSlideTokens.Add("DESCRIPTION", objSlideInfo.Description)
        dicSlideTokens.Add("INTROTEXT", strIntroText)
        dicSlideTokens.Add("TOOLTIPCLASS", strTooltipClass)
        Return dicSlideTokens
    End Function

#End Region

#Region " Public Methods "

    Public Sub New(ByVal objPortalSettings As PortalSettings, ByVal objPage As Page, ByVal PortalId As Integer, ByVal TabId As Integer, ByVal ModuleId As Integer, ByVal UserId As Integer, ByVal ModuleKey As String)
        Me.PortalId = PortalId
        Me.ModuleId = ModuleId
        Me.ModuleKey = ModuleKey
    End Sub

    ''' <summary>
    ''' Fills the template with the tokens and slides and adds the result to the controls. The
    ''' given tokens are copied, so the caller's dictionary is not changed.
    ''' </summary>
    Public Sub ProcessLayout(ByVal objControls As ControlCollection, ByVal objUser As UserInfo, ByVal strTemplate As String, ByVal objSlides As IList, ByVal dicTokens As Dictionary(Of String, String))
        LayoutTokens = New Dictionary(Of String, String)(dicTokens, StringComparer.OrdinalIgnoreCase)
        LayoutTokens("CONTAINERID") = ModuleKey & ModuleId
        LayoutTokens("MODULEID") = ModuleId.ToString
        LayoutTokens("SLIDECOUNT") = objSlides.Count.ToString
        LayoutSlides = objSlides

        ' Conditions are resolved first, then the layout tokens, then each slide's tokens.
        Dim strHtml As String = Regex.Replace(strTemplate, "\[IF:(\w+)\](.*?)\[/IF:\1\]", AddressOf ReplaceCondition, LayoutRegexOptions)
        strHtml = ReplaceTokens(strHtml, LayoutTokens)
        strHtml = Regex.Replace(strHtml, "\[SLIDES\](.*?)\[/SLIDES\]", AddressOf ReplaceSlides, LayoutRegexOptions)

        ' Modules shown in a slide become server-side holders that View.InjectModules finds by ID.
        ' Split keeps the captured module IDs, so they stand at the odd indexes of the parts.
        Dim arrParts() As String = Regex.Split(strHtml, "<!--DSMOD:(\d+)-->")
        For intIndex As Integer = 0 To arrParts.Length - 1
            If intIndex Mod 2 = 0 Then
                objControls.Add(New LiteralControl(arrParts(intIndex)))
            Else
                Dim objHolder As New HtmlGenericControl("div")
                objHolder.ID = "DreamSlideriMod" & arrParts(intIndex)
                objHolder.Attributes("class") = "DS-module"
                objControls.Add(objHolder)
            End If
        Next
    End Sub

#End Region

End Class
