' Renders one instance of a DotNetNuke slideshow module. On page load it reads an optional slide
' id from the query string, loads the module's XML settings and its HTML template, and collects
' the slides the current user may see. The fields and flags filled there drive three steps in a
' fixed order: client scripts (slider configuration, media player, tooltips, rounded corners),
' stylesheets (a cached file or a handler URL with parameters), and page content built from the
' template and slides. Shared script includes are registered once per request through marker keys
' in HttpContext.Items, and every generated function, element id and script key carries the
' ModuleId so several instances can share a page.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Caching
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Collections.Generic
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Security
Imports System.Xml
Imports System.Linq
Imports Microsoft.VisualBasic
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Cache
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.UI.Modules
Imports System.IO
''' <summary>
''' A portal module control whose private fields hold the settings of the current request.
''' BindSettings fills them, the three Register methods read them, and the ModuleActions property
''' adds the module's edit menu entry.
''' </summary>
Public Class View

    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable

#Region " Private Members "

    ''' <summary>
    ''' Full text of the chosen template's template.html. It is read in BindSettings and handed to
    ''' the layout processor in RegisterContent.
    ''' </summary>
    Private TemplateText As String
    Private Template As String
    Private Width As String
    Private Height As String
    Private SidebarWidth As String
    Private BorderWidth As String
    Private BorderColor As String
    Private BackgroundColor As String
    Private PreloadColor As String
    Private Effect As String
    Private TransitionEffect As String
    Private Orientation As String
    Private SlideLayout As String
    Private Direction As String
    Private SwitchEvent As String
    Private TransitionDelay As String
    Private Interval As String
    Private PreloadDuration As String
    Private RandomShow As Boolean
    Private NumberOfSlides As Integer
    ''' <summary>
    ''' One-based position of the first slide shown, written unquoted as the script's active value.
    ''' BindSettings overrides it when a SlideID in the query string matches a visible slide.
    ''' </summary>
    Private StartItem As String
    ''' <summary>
    ''' Text written unquoted as the script's loop value. A stored number is raised by one before
    ''' use, while the default is used as is.
    ''' </summary>
    Private repeat As String
    Private ImageQuality As String
    Private ResizeMode As String
    Private ServerCache As String
    Private ClientCache As String
    Private ClientCacheExpiration As String
    Private AutoPlay As String
    Private MouseWheel As String
    Private ShowController As String
    Private PauseOnMouseover As String
    Private ShowMainNavigator As String
    Private RightToLeft As Boolean
    Private ShowIntrotext As String
    Private IntroTransitionEffect As String
    Private IntroEffect As String
    Private IntroOrientation As String
    Private IntroLayout As String
    Private ExitBehavior As String
    Private IntroTransitionDelay As String
    Private IntroBackgroundOpacity As String
    Private IntroBorderWidth As String
    Private IntroBorderColor As String
    Private IntroBackgroundColor As String
    Private IntroWidth As String
    Private IntroHeight As String
    Private RoundCorners As Boolean
    Private TopLeft As Boolean
    Private TopRight As Boolean
    Private BottomLeft As Boolean
    Private BottomRight As Boolean
    Private CornerPattern As String
    Private CornerSize As String
    Private ShowTooltip As Boolean
    Private TooltipStyle As String
    Private AlignX As String
    Private AlignY As String
    Private FollowCursor As String
    Private OffsetX As String
    Private OffsetY As String
    Private ShowTimeout As String
    Private HideTimeout As String
    Private ShowProgressBar As String
    Private ProgressBarColor As String
    Private StartCallback As String
    Private EndCallback As String
    ''' <summary>
    ''' Item id requested through the SlideID query value. The value -1 means none was given, and
    ''' BindSettings then leaves StartItem as configured.
    ''' </summary>
    Private SearchIndex As Integer = -1
    ''' <summary>
    ''' Compared in RegisterCSS with the cached stylesheet's write time.
    ''' </summary>
    Private LastWriteTime As DateTime
    ''' <summary>
    ''' Slides that passed CheckPermission, in the order ListSlides returned them. Positions in this
    ''' list are the indexes used by the media trigger script and, plus one, by StartItem.
    ''' </summary>
    Private SlideInfoList As New List(Of SlideInfo)
    ''' <summary>
    ''' Placed first in the body of the slider's startCallback. It is set only when media slides
    ''' exist, so that each slide change calls this instance's player trigger.
    ''' </summary>
    Private strStartCallback As String = ""
    Private strEndCallback As String = ""
    ''' <summary>
    ''' jQuery statements that hide or show this instance's play and pause buttons. They are filled
    ''' only when a media slide exists; otherwise they add nothing to the trigger script.
    ''' </summary>
    Private HidePlayPauseButton As String = ""
    Private ShowPlayPauseButton As String = ""

    ''' <summary>
    ''' Set when the module setting and at least one visible slide both enable tooltips. It decides
    ''' whether the tooltip script, the tooltip stylesheet and the hidden tooltip content are
    ''' emitted.
    ''' </summary>
    Private HasTip As Boolean = False
    ''' <summary>
    ''' Set when a visible slide is in mode 2 with player settings. It decides whether the player
    ''' scripts and the play/pause toggles are emitted.
    ''' </summary>
    Private HasMedia As Boolean = False
    Private HasAlert As Boolean = False
    Private AlertText As String = ""
    ''' <summary>
    ''' Prefix handed to the LayoutController together with the page, tab, module and user ids.
    ''' </summary>
    Private ModuleKey As String = "DreamSlider-"

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Only reads the query string. A value CInt cannot convert throws before the assignment, so
    ''' SearchIndex stays -1 and the exception goes to ProcessModuleLoadException.
    ''' </summary>
    Private Sub ReadQueryString()
        Try
            If HttpContext.Current.Request.QueryString("SlideID") IsNot Nothing Then
                ' BindSettings matches this against slide item ids, which is why Page_Load calls
                ' this method first.
                SearchIndex = CInt(HttpContext.Current.Request.QueryString("SlideID"))
            End If
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the module's stored settings and returns False, so that nothing is rendered, when
    ''' there is no settings record, its text lacks "Settings", the template file is missing, or no
    ''' slide is visible to the user. Each setting first gets its default and is replaced only when
    ''' its element name occurs in the serialized XML. Several settings also ignore empty text, and
    ''' the numeric ones ignore non-numeric text. After the template and slides are loaded, it
    ''' derives StartItem, the intro size when intro text is off, and the HasTip and HasMedia flags.
    ''' </summary>
    Private Function BindSettings() As Boolean
        Dim objSlideController As New SlideController
        Dim objModuleSettings As SliderSettingsInfo = objSlideController.GetSettings(ModuleId)
        If objModuleSettings IsNot Nothing Then
            Dim strSettings As String = objModuleSettings.Settings
            If strSettings.Contains("Settings") Then
                ' Each SelectSingleNode below uses a bare element name, which as XPath finds a
                ' direct child element of this node.
                Dim SettingsDoc As XmlNode = GetContent(strSettings, "Settings")

                ' Template names a folder under Templates. It selects both the template.html read
                ' below and the style.css that RegisterCSS links.
                Template = "CS-Borna"
                If SettingsDoc.OuterXml.Contains("Template") Then
                    Template = SettingsDoc.SelectSingleNode("Template").InnerText
                End If
                ' Width and Height are written unquoted into the script object, passed to the
                ' stylesheet handler, and used as WIDTH and HEIGHT tokens for the intro size. An
                ' empty stored value keeps the default.
                Width = "500"
                If SettingsDoc.OuterXml.Contains("Width") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("Width").InnerText) Then
                    Width = SettingsDoc.SelectSingleNode("Width").InnerText
                End If
                Height = "308"
                If SettingsDoc.OuterXml.Contains("Height") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("Height").InnerText) Then
                    Height = SettingsDoc.SelectSingleNode("Height").InnerText
                End If
                ' SidebarWidth only reaches the stylesheet handler and the SIDEBARWIDTH intro
                ' token.
                SidebarWidth = "200"
                If SettingsDoc.OuterXml.Contains("SidebarWidth") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("SidebarWidth").InnerText) Then
                    SidebarWidth = SettingsDoc.SelectSingleNode("SidebarWidth").InnerText
                End If
                BorderWidth = "1"
                If SettingsDoc.OuterXml.Contains("BorderWidth") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("BorderWidth").InnerText) Then
                    BorderWidth = SettingsDoc.SelectSingleNode("BorderWidth").InnerText
                End If
                ' An element that is present but empty means no color and is stored as "none"; a
                ' missing element keeps CCCCCC. The same rule applies to the other colors below.
                BorderColor = "CCCCCC"
                If SettingsDoc.OuterXml.Contains("BorderColor") Then
                    If String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("BorderColor").InnerText) Then
                        BorderColor = "none"
                    Else
                        BorderColor = SettingsDoc.SelectSingleNode("BorderColor").InnerText
                    End If
                End If
                BackgroundColor = "FFFFFF"
                If SettingsDoc.OuterXml.Contains("BackgroundColor") Then
                    If String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("BackgroundColor").InnerText) Then
                        BackgroundColor = "none"
                    Else
                        BackgroundColor = SettingsDoc.SelectSingleNode("BackgroundColor").InnerText
                    End If
                End If
                PreloadColor = "FFFFFF"
                If SettingsDoc.OuterXml.Contains("PreloadColor") Then
                    If String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("PreloadColor").InnerText) Then
                        PreloadColor = "none"
                    Else
                        PreloadColor = SettingsDoc.SelectSingleNode("PreloadColor").InnerText
                    End If
                End If
                ' Effect, TransitionEffect, Orientation, SlideLayout, Direction and SwitchEvent
                ' are copied as stored text and become quoted strings in the script object.
                ' SwitchEvent and Orientation are also layout tokens.
                Effect = "linear"
                If SettingsDoc.OuterXml.Contains("Effect") Then
                    Effect = SettingsDoc.SelectSingleNode("Effect").InnerText
                End If
                TransitionEffect = "fade"
                If SettingsDoc.OuterXml.Contains("TransitionEffect") Then
                    TransitionEffect = SettingsDoc.SelectSingleNode("TransitionEffect").InnerText
                End If
                Orientation = "vertical"
                If SettingsDoc.OuterXml.Contains("Orientation") Then
                    Orientation = SettingsDoc.SelectSingleNode("Orientation").InnerText
                End If
                SlideLayout = "slide"
                If SettingsDoc.OuterXml.Contains("SlideLayout") Then
                    SlideLayout = SettingsDoc.SelectSingleNode("SlideLayout").InnerText
                End If
                Direction = "forward"
                If SettingsDoc.OuterXml.Contains("Direction") Then
                    Direction = SettingsDoc.SelectSingleNode("Direction").InnerText
                End If
                SwitchEvent = "mouseClick"
                If SettingsDoc.OuterXml.Contains("SwitchEvent") Then
                    SwitchEvent = SettingsDoc.SelectSingleNode("SwitchEvent").InnerText
                End If
                ' Written unquoted as the script's transitionTime.
                TransitionDelay = "1000"
                If SettingsDoc.OuterXml.Contains("TransitionDelay") Then
                    TransitionDelay = SettingsDoc.SelectSingleNode("TransitionDelay").InnerText
                End If
                Interval = "5000"
                ' Interval, PreloadDuration and StartItem are written unquoted into the script
                ' object in RegisterJavaScript, so only numeric text replaces their defaults.
                If SettingsDoc.OuterXml.Contains("Interval") AndAlso
                     Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("Interval").InnerText) AndAlso
                     IsNumeric(SettingsDoc.SelectSingleNode("Interval").InnerText) Then
                    Interval = SettingsDoc.SelectSingleNode("Interval").InnerText
                End If
                PreloadDuration = "500"
                If SettingsDoc.OuterXml.Contains("PreloadDuration") AndAlso
                     Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("PreloadDuration").InnerText) AndAlso
                     IsNumeric(SettingsDoc.SelectSingleNode("PreloadDuration").InnerText) Then
                    PreloadDuration = SettingsDoc.SelectSingleNode("PreloadDuration").InnerText
                End If
                ' AutoPlay, MouseWheel, PauseOnMouseover and ShowMainNavigator go into the script
                ' object unquoted, so their stored text must be a script literal such as true or
                ' false.
                AutoPlay = "true"
                If SettingsDoc.OuterXml.Contains("AutoPlay") Then
                    AutoPlay = SettingsDoc.SelectSingleNode("AutoPlay").InnerText
                End If
                MouseWheel = "true"
                If SettingsDoc.OuterXml.Contains("MouseWheel") Then
                    MouseWheel = SettingsDoc.SelectSingleNode("MouseWheel").InnerText
                End If
                PauseOnMouseover = "false"
                If SettingsDoc.OuterXml.Contains("PauseOnMouseover") Then
                    PauseOnMouseover = SettingsDoc.SelectSingleNode("PauseOnMouseover").InnerText
                End If
                ShowMainNavigator = "true"
                If SettingsDoc.OuterXml.Contains("ShowMainNavigator") Then
                    ShowMainNavigator = SettingsDoc.SelectSingleNode("ShowMainNavigator").InnerText
                End If
                ' RightToLeft has no default here and stays False unless set. CBool throws on text
                ' it cannot convert, and the exception reaches the handler in Page_Load, which
                ' stops the render.
                If SettingsDoc.OuterXml.Contains("RightToLeft") Then
                    RightToLeft = CBool(SettingsDoc.SelectSingleNode("RightToLeft").InnerText)
                End If

                ' RandomShow is passed to ListSlides below and affects which slides are chosen and
                ' in what order.
                RandomShow = False
                If SettingsDoc.OuterXml.Contains("RandomShow") Then
                    RandomShow = CBool(SettingsDoc.SelectSingleNode("RandomShow").InnerText)
                End If
                ' NumberOfSlides is the count asked of ListSlides below; the default fetches
                ' up to 100.
                NumberOfSlides = 100
                If SettingsDoc.OuterXml.Contains("NumberOfSlides") AndAlso
                     Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("NumberOfSlides").InnerText) AndAlso
                     IsNumeric(SettingsDoc.SelectSingleNode("NumberOfSlides").InnerText) Then
                    NumberOfSlides = CInt(SettingsDoc.SelectSingleNode("NumberOfSlides").InnerText)
                End If
                StartItem = "1"
                If SettingsDoc.OuterXml.Contains("StartItem") AndAlso
                     Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("StartItem").InnerText) AndAlso
                     IsNumeric(SettingsDoc.SelectSingleNode("StartItem").InnerText) Then
                    StartItem = SettingsDoc.SelectSingleNode("StartItem").InnerText
                End If
                ' Example: a stored repeat of 3 gives a loop value of "4". With no usable stored
                ' value, the loop value is the default 25.
                repeat = "25"
                If SettingsDoc.OuterXml.Contains("repeat") AndAlso
                     Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("repeat").InnerText) AndAlso
                     IsNumeric(SettingsDoc.SelectSingleNode("repeat").InnerText) Then
                    Dim Repeats As Integer = CInt(SettingsDoc.SelectSingleNode("repeat").InnerText)
                    Repeats += 1
                    repeat = CStr(Repeats)
                End If
                ' ShowIntrotext is converted with CBool later in this method, so it must be text
                ' CBool can read. It is also passed as the showintrotext layout token.
                ShowIntrotext = "true"
                If SettingsDoc.OuterXml.Contains("ShowIntrotext") Then
                    ShowIntrotext = SettingsDoc.SelectSingleNode("ShowIntrotext").InnerText
                End If
                ' The intro transition, effect, orientation, layout and exit settings become
                ' quoted strings inside introTextData, while IntroTransitionDelay and
                ' IntroBackgroundOpacity are written unquoted.
                IntroTransitionEffect = "move"
                If SettingsDoc.OuterXml.Contains("IntroTransitionEffect") Then
                    IntroTransitionEffect = SettingsDoc.SelectSingleNode("IntroTransitionEffect").InnerText
                End If
                IntroEffect = "linear"
                If SettingsDoc.OuterXml.Contains("IntroEffect") Then
                    IntroEffect = SettingsDoc.SelectSingleNode("IntroEffect").InnerText
                End If
                IntroOrientation = "horizontal_left"
                If SettingsDoc.OuterXml.Contains("IntroOrientation") Then
                    IntroOrientation = SettingsDoc.SelectSingleNode("IntroOrientation").InnerText
                End If
                IntroLayout = "stack"
                If SettingsDoc.OuterXml.Contains("IntroLayout") Then
                    IntroLayout = SettingsDoc.SelectSingleNode("IntroLayout").InnerText
                End If
                ExitBehavior = "return"
                If SettingsDoc.OuterXml.Contains("ExitBehavior") Then
                    ExitBehavior = SettingsDoc.SelectSingleNode("ExitBehavior").InnerText
                End If
                IntroTransitionDelay = "800"
                If SettingsDoc.OuterXml.Contains("IntroTransitionDelay") Then
                    IntroTransitionDelay = SettingsDoc.SelectSingleNode("IntroTransitionDelay").InnerText
                End If
                IntroBackgroundOpacity = "80"
                If SettingsDoc.OuterXml.Contains("IntroBackgroundOpacity") Then
                    IntroBackgroundOpacity = SettingsDoc.SelectSingleNode("IntroBackgroundOpacity").InnerText
                End If
                ' IntroBorderWidth and IntroBorderColor go only to the stylesheet handler.
                ' IntroBorderWidth also serves the INTROTEXTBORDERWIDTH intro token.
                IntroBorderWidth = "0"
                If SettingsDoc.OuterXml.Contains("IntroBorderWidth") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("IntroBorderWidth").InnerText) Then
                    IntroBorderWidth = SettingsDoc.SelectSingleNode("IntroBorderWidth").InnerText
                End If
                IntroBorderColor = "CCCCCC"
                If SettingsDoc.OuterXml.Contains("IntroBorderColor") Then
                    If String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("IntroBorderColor").InnerText) Then
                        IntroBorderColor = "none"
                    Else
                        IntroBorderColor = SettingsDoc.SelectSingleNode("IntroBorderColor").InnerText
                    End If
                End If
                ' IntroBackgroundColor is written as '#' plus this value, so a stored empty value
                ' yields '#none' in the script.
                IntroBackgroundColor = "CCCCCC"
                If SettingsDoc.OuterXml.Contains("IntroBackgroundColor") Then
                    If String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("IntroBackgroundColor").InnerText) Then
                        IntroBackgroundColor = "none"
                    Else
                        IntroBackgroundColor = SettingsDoc.SelectSingleNode("IntroBackgroundColor").InnerText
                    End If
                End If
                ' IntroWidth and IntroHeight may be plain numbers or expressions with bracketed
                ' tokens, which ProcessIntrotextWH reduces to whole numbers. They are computed
                ' after Width, Height, SidebarWidth and IntroBorderWidth are set, because the
                ' tokens read those fields.
                IntroWidth = "0"
                If SettingsDoc.OuterXml.Contains("IntroWidth") Then
                    IntroWidth = ProcessIntrotextWH(SettingsDoc.SelectSingleNode("IntroWidth").InnerText)
                End If
                IntroHeight = "0"
                If SettingsDoc.OuterXml.Contains("IntroHeight") Then
                    IntroHeight = ProcessIntrotextWH(SettingsDoc.SelectSingleNode("IntroHeight").InnerText)
                End If
                ' RegisterJavaScript emits the corner script only when RoundCorners is on and at
                ' least one of the four corner flags is True.
                RoundCorners = False
                If SettingsDoc.OuterXml.Contains("RoundCorners") Then
                    RoundCorners = CBool(SettingsDoc.SelectSingleNode("RoundCorners").InnerText)
                End If
                TopLeft = True
                If SettingsDoc.OuterXml.Contains("TopLeft") Then
                    TopLeft = CBool(SettingsDoc.SelectSingleNode("TopLeft").InnerText)
                End If
                TopRight = True
                If SettingsDoc.OuterXml.Contains("TopRight") Then
                    TopRight = CBool(SettingsDoc.SelectSingleNode("TopRight").InnerText)
                End If
                BottomLeft = True
                If SettingsDoc.OuterXml.Contains("BottomLeft") Then
                    BottomLeft = CBool(SettingsDoc.SelectSingleNode("BottomLeft").InnerText)
                End If
                BottomRight = True
                If SettingsDoc.OuterXml.Contains("BottomRight") Then
                    BottomRight = CBool(SettingsDoc.SelectSingleNode("BottomRight").InnerText)
                End If
                CornerPattern = "round"
                If SettingsDoc.OuterXml.Contains("CornerPattern") Then
                    CornerPattern = SettingsDoc.SelectSingleNode("CornerPattern").InnerText
                End If
                ' CornerSize is appended with "px" in the corner script, so it is expected to be a
                ' bare number.
                CornerSize = "12"
                If SettingsDoc.OuterXml.Contains("CornerSize") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("CornerSize").InnerText) Then
                    CornerSize = SettingsDoc.SelectSingleNode("CornerSize").InnerText
                End If
                ShowTooltip = True
                If SettingsDoc.OuterXml.Contains("ShowTooltip") Then
                    ShowTooltip = CBool(SettingsDoc.SelectSingleNode("ShowTooltip").InnerText)
                End If
                ' Two stored style names, compared without regard to case, are mapped to
                ' Default-Yellow. Any other text is used as a folder name under
                ' Resources/Tooltip/Styles.
                TooltipStyle = "Default-White"
                If SettingsDoc.OuterXml.Contains("TooltipStyle") Then
                    If SettingsDoc.SelectSingleNode("TooltipStyle").InnerText.ToLower = "default-admin" Or SettingsDoc.SelectSingleNode("TooltipStyle").InnerText.ToLower = "template-tip" Then
                        TooltipStyle = "Default-Yellow"
                    Else
                        TooltipStyle = SettingsDoc.SelectSingleNode("TooltipStyle").InnerText
                    End If
                End If
                ' AlignX and AlignY are lowercased, quoted and used only when FollowCursor is
                ' false. OffsetX and OffsetY stay empty unless set, and empty offsets are left out
                ' of the tooltip options.
                AlignX = "0"
                If SettingsDoc.OuterXml.Contains("AlignX") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("AlignX").InnerText) Then
                    AlignX = SettingsDoc.SelectSingleNode("AlignX").InnerText
                End If
                AlignY = "0"
                If SettingsDoc.OuterXml.Contains("AlignY") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("AlignY").InnerText) Then
                    AlignY = SettingsDoc.SelectSingleNode("AlignY").InnerText
                End If
                ' FollowCursor is converted with CBool in RegisterJavaScript, so it must be text
                ' CBool can read.
                FollowCursor = "false"
                If SettingsDoc.OuterXml.Contains("FollowCursor") Then
                    FollowCursor = SettingsDoc.SelectSingleNode("FollowCursor").InnerText
                End If
                OffsetX = ""
                If SettingsDoc.OuterXml.Contains("OffsetX") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("OffsetX").InnerText) Then
                    OffsetX = SettingsDoc.SelectSingleNode("OffsetX").InnerText
                End If
                OffsetY = ""
                If SettingsDoc.OuterXml.Contains("OffsetY") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("OffsetY").InnerText) Then
                    OffsetY = SettingsDoc.SelectSingleNode("OffsetY").InnerText
                End If
                ' ShowTimeout and HideTimeout are written unquoted into the tooltip options.
                ShowTimeout = "500"
                If SettingsDoc.OuterXml.Contains("ShowTimeout") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("ShowTimeout").InnerText) Then
                    ShowTimeout = SettingsDoc.SelectSingleNode("ShowTimeout").InnerText
                End If
                HideTimeout = "1000"
                If SettingsDoc.OuterXml.Contains("HideTimeout") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("HideTimeout").InnerText) Then
                    HideTimeout = SettingsDoc.SelectSingleNode("HideTimeout").InnerText
                End If
                ' ImageQuality, ResizeMode, ServerCache, ClientCache and ClientCacheExpiration are
                ' used only as layout tokens in RegisterContent.
                ImageQuality = "default"
                If SettingsDoc.OuterXml.Contains("ImageQuality") Then
                    ImageQuality = SettingsDoc.SelectSingleNode("ImageQuality").InnerText
                End If
                ResizeMode = "Crop"
                If SettingsDoc.OuterXml.Contains("ResizeMode") Then
                    ResizeMode = SettingsDoc.SelectSingleNode("ResizeMode").InnerText
                End If
                ServerCache = "true"
                If SettingsDoc.OuterXml.Contains("ServerCache") Then
                    ServerCache = SettingsDoc.SelectSingleNode("ServerCache").InnerText
                End If
                ClientCache = "true"
                If SettingsDoc.OuterXml.Contains("ClientCache") Then
                    ClientCache = SettingsDoc.SelectSingleNode("ClientCache").InnerText
                End If
                ClientCacheExpiration = "96"
                If SettingsDoc.OuterXml.Contains("ClientCacheExpiration") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("ClientCacheExpiration").InnerText) Then
                    ClientCacheExpiration = SettingsDoc.SelectSingleNode("ClientCacheExpiration").InnerText
                End If
                ' ShowProgressBar is written unquoted as enableProgressBar, while ProgressBarColor
                ' goes to the stylesheet handler.
                ShowProgressBar = "true"
                If SettingsDoc.OuterXml.Contains("ShowProgressBar") Then
                    ShowProgressBar = SettingsDoc.SelectSingleNode("ShowProgressBar").InnerText
                End If
                ProgressBarColor = "CCCCCC"
                If SettingsDoc.OuterXml.Contains("ProgressBarColor") Then
                    If String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("ProgressBarColor").InnerText) Then
                        ProgressBarColor = "none"
                    Else
                        ProgressBarColor = SettingsDoc.SelectSingleNode("ProgressBarColor").InnerText
                    End If
                End If
                ' ShowController is used only as a layout token.
                ShowController = "true"
                If SettingsDoc.OuterXml.Contains("ShowController") Then
                    ShowController = SettingsDoc.SelectSingleNode("ShowController").InnerText
                End If
                ' The callbacks are inserted as statements into the startCallback and endCallback
                ' function bodies, where the slide number is available as $slideNumber.
                StartCallback = ""
                If SettingsDoc.OuterXml.Contains("StartCallback") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("StartCallback").InnerText) Then
                    StartCallback = SettingsDoc.SelectSingleNode("StartCallback").InnerText
                End If
                EndCallback = ""
                If SettingsDoc.OuterXml.Contains("EndCallback") AndAlso Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("EndCallback").InnerText) Then
                    EndCallback = SettingsDoc.SelectSingleNode("EndCallback").InnerText
                End If
                ' Without a stored timestamp, the settings count as three years old, so a cached
                ' stylesheet written after that still qualifies in RegisterCSS. A stored value is
                ' read as a Unix timestamp through Utils.
                LastWriteTime = System.DateTime.Now.AddYears(-3)
                If SettingsDoc.OuterXml.Contains("LastWriteTime") Then
                    If Not String.IsNullOrEmpty(SettingsDoc.SelectSingleNode("LastWriteTime").InnerText) Then
                        LastWriteTime = Utils.ConvertFromUnixTimestamp(CDbl(SettingsDoc.SelectSingleNode("LastWriteTime").InnerText))
                    End If
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

        ' Server.MapPath of the resolved URL gives the template file on disk. If the file is
        ' missing, the method returns False before any slide is listed.
        Dim TemplateFolder As String = Server.MapPath(ResolveUrl("Templates/" & Template & "/template.html"))

        If IO.File.Exists(TemplateFolder) Then
            Using Reader As New StreamReader(TemplateFolder)
                TemplateText = Reader.ReadToEnd()
            End Using
        Else
            Return False
        End If

        Dim CultureCode As String = PortalController.GetCurrentPortalSettings().CultureCode.ToString()
        ' Slides are listed for the portal's current culture, with NumberOfSlides and RandomShow
        ' passed through. Slides that fail CheckPermission are dropped, so fewer than
        ' NumberOfSlides may remain.
        Dim SlideInfoTempList As IList = objSlideController.ListSlides(Me.ModuleId, CultureCode, 1, NumberOfSlides, RandomShow, False)
        For i As Integer = 0 To SlideInfoTempList.Count - 1
            Dim SlideInfo As SlideInfo = CType(SlideInfoTempList(i), SlideInfo)
            If CheckPermission(SlideInfo) = True Then
                SlideInfoList.Add(SlideInfo)
            End If
        Next
        ' An empty visible list stops rendering, so the later loops and all generated scripts can
        ' rely on at least one slide.
        If SlideInfoList.Count < 1 Then
            Return False
        End If
        ' Example: with visible item ids 7, 12 and 30 and SlideID=12, StartItem becomes "2". An id
        ' not in the list resets StartItem to "1" instead of keeping the configured value.
        If SearchIndex > -1 Then
            StartItem = "1"
            For i As Integer = 0 To SlideInfoList.Count - 1
                If SlideInfoList(i).ItemId = SearchIndex Then
                    StartItem = (i + 1).ToString
                    Exit For
                End If
            Next
        End If
        ' With intro text off, the intro box is fixed at 5 by 5, overriding whatever IntroWidth
        ' and IntroHeight gave.
        If Not CBool(ShowIntrotext) Then
            IntroWidth = "5"
            IntroHeight = "5"
        End If

        ' HasTip needs both the module setting and a slide's own flag. The loop stops at the first
        ' match.
        For i As Integer = 0 To SlideInfoList.Count - 1
            If SlideInfoList(i).ShowTooltip = True AndAlso Me.ShowTooltip = True Then
                HasTip = True
                Exit For
            End If
        Next

        ' Mode 2 with non-empty MediaPlayer XML marks a media slide. RegisterJavaScript uses the
        ' same test to pick the slides that get a player.
        For i As Integer = 0 To SlideInfoList.Count - 1
            If SlideInfoList(i).Mode = 2 AndAlso Not String.IsNullOrEmpty(SlideInfoList(i).MediaPlayer) Then
                HasMedia = True
                Exit For
            End If
        Next

        If HasMedia Then
            ' The selectors target this instance's main navigator by module id. These statements
            ' are spliced into the media trigger so the buttons are hidden while a player is shown
            ' and restored on other slides.
            HidePlayPauseButton = "$(""#DreamSlider-" & ModuleId.ToString & " .DS-MainNavigator .play"").css(""display"", ""none""); $(""#DreamSlider-" & ModuleId.ToString & " .DS-MainNavigator .pause"").css(""display"", ""none"");"
            ShowPlayPauseButton = "$(""#DreamSlider-" & ModuleId.ToString & " .DS-MainNavigator .play"").css(""display"", """"); $(""#DreamSlider-" & ModuleId.ToString & " .DS-MainNavigator .pause"").css(""display"", """");"
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds and registers every client script for this instance. Shared libraries are included
    ''' once per request, guarded by keys in HttpContext.Items, so other instances on the same page
    ''' reuse them. It then emits the media player functions when HasMedia is set, the slider
    ''' configuration object with its make call, the tooltip bindings when HasTip is set, and the
    ''' corner script when rounding applies. Startup scripts are keyed by ModuleId, so each instance
    ''' registers its own. An exception goes to ProcessModuleLoadException, and any scripts not yet
    ''' registered are left out.
    ''' </summary>
    Private Sub RegisterJavaScript()

        Try
            Dim js As New ECMAScriptPacker(ECMAScriptPacker.PackerEncoding.Normal, True, True)
            Dim strDreamSlider As String
            If HasAlert Then

                ' jQuery 1.4 or later is registered through the framework; older versions get the
                ' copy embedded as a web resource. The Items flag is set in both cases, so later
                ' checks in this and other instances skip it.
                If HttpContext.Current.Items("DotNetNuke-JQuery") Is Nothing Then
                    ' The version is compared part by part: "1.4.2" and "1.10.2" use the
                    ' framework's registration, while "1.3.2" falls back to the embedded
                    ' jQuery.js.
                    If New Version(DotNetNuke.Framework.jQuery.Version) >= New Version(1, 4) Then
                        DotNetNuke.Framework.jQuery.RequestRegistration()
                    Else
                        Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-JQuery", Page.ClientScript.GetWebResourceUrl(GetType(View), "jQuery.js"))
                    End If
                    HttpContext.Current.Items.Add("DotNetNuke-JQuery", "true")
                End If
                If HttpContext.Current.Items("DotNetNuke-Alert") Is Nothing Then
                    Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-Alert", ResolveUrl("Resources/Alert/jquery.jgrowl_minimized.js"))
                    HttpContext.Current.Items.Add("DotNetNuke-Alert", "true")
                End If
            End If
            If HasMedia Then
                ' swfobject is included once per request under its own Items flag.
                If HttpContext.Current.Items("DotNetNuke-swfobject") Is Nothing Then
                    Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-swfobject", ResolveUrl("Resources/MediaPlayer/swfobject.js"))
                    HttpContext.Current.Items.Add("DotNetNuke-swfobject", "true")
                End If
                ' MP defines, with names suffixed by the ModuleId, a holder for the current
                ' player's wrapper id and its original markup, a function that restores that
                ' markup, and createPlayer. createPlayer first removes any previous player, saves
                ' the new wrapper's markup and then embeds the player with the given variables.
                Dim MP As String = "var oldWrapper[MODULEID] = null; var oldCode[MODULEID]; function removeOldPlayer[MODULEID](theOldWrapper, theOldCode) { document.getElementById(theOldWrapper).innerHTML = theOldCode; }; function createPlayer[MODULEID](theWrapper, thePlaceholder, thePlayer, theSWF, theFile, theImage, theSkin, theWidth, theHeight, theAutostart, theControlbar, theRepeat, theStretching, theVolume, theOpaque) { if (oldWrapper[MODULEID] != null) { removeOldPlayer[MODULEID](oldWrapper[MODULEID], oldCode[MODULEID]); }; oldWrapper[MODULEID] = theWrapper; oldCode[MODULEID] = document.getElementById(oldWrapper[MODULEID]).innerHTML; var flashvars = { file: theFile, image: theImage, skin: theSkin, width: theWidth, height: theHeight, autostart: theAutostart, controlbar: theControlbar, repeat: theRepeat, stretching: theStretching, volume: theVolume, autoscroll: 'false', quality: 'true', link: '#', linktarget: '_blank', abouttext: 'DreamSlider Player', aboutlink: 'http://www.product.example' }; var params = { allowfullscreen: 'true', allowscriptaccess: 'always', wmode: theOpaque }; var attributes = { id: thePlayer, name: thePlayer }; swfobject.embedSWF(theSWF, thePlaceholder, theWidth, theHeight, '9.0.115', false, flashvars, params, attributes); };"
                MP = MP.Replace("[MODULEID]", ModuleId.ToString)
                Dim strMP As String = ""
                ' The trigger function takes a slide index. It gets one if-branch per media slide,
                ' each creating that slide's player inside its wrapper element.
                strMP &= "function createPlayertrigger" & ModuleId.ToString & "(item) {"
                Dim SWF As String = ResolveUrl("Resources/MediaPlayer/player.swf")
                ' Collects the list indexes of media slides for the exclusion test built after the
                ' loop.
                Dim MediaPlayerIndexList As New List(Of Integer)
                For i As Integer = 0 To SlideInfoList.Count - 1
                    If SlideInfoList(i).Mode = 2 AndAlso Not String.IsNullOrEmpty(SlideInfoList(i).MediaPlayer) Then
                        MediaPlayerIndexList.Add(i)
                        Dim MediaURL As String = ""
                        Dim ImageURL As String = ""
                        Dim SkinURL As String = ""
                        Dim Autostart As String = "false"
                        Dim Controlbar As String = "bottom"
                        Dim Repeated As String = "none"
                        Dim Stretching As String = "uniform"
                        Dim Volume As String = "90"
                        Dim Wmode As String = "opaque"
                        ' The player size falls back to the slider size, and the defaults above
                        ' apply to any element missing from the slide's player XML.
                        Dim PlayerWidth As String = Width
                        Dim PlayerHeight As String = Height
                        ' Each slide's player settings come from its own MediaPlayer XML, parsed
                        ' separately from the module settings.
                        Dim MediaPlayerSettingDoc As XmlNode = GetContent(SlideInfoList(i).MediaPlayer, "Settings")
                        ' MediaSource "3" keeps the stored URL as given; any other source is taken
                        ' as relative to the portal's home directory. Both are URL-encoded before
                        ' going into the script, and a missing MediaSource leaves the file empty.
                        If Not String.IsNullOrEmpty(MediaPlayerSettingDoc.SelectSingleNode("MediaURL").InnerText) AndAlso MediaPlayerSettingDoc.OuterXml.Contains("MediaSource") Then
                            Dim MediaSource As String = MediaPlayerSettingDoc.SelectSingleNode("MediaSource").InnerText
                            Select Case MediaSource
                                Case "3"
                                    MediaURL = HttpUtility.UrlEncode(MediaPlayerSettingDoc.SelectSingleNode("MediaURL").InnerText)
                                Case Else
                                    MediaURL = HttpUtility.UrlEncode(PortalController.GetCurrentPortalSettings().HomeDirectory & MediaPlayerSettingDoc.SelectSingleNode("MediaURL").InnerText)
                            End Select
                        End If
                        ' A preview image from the player settings takes precedence. When none is
                        ' stored, the slide's own image URL from Utils.IHGetImageURL is used.
                        If Not String.IsNullOrEmpty(MediaPlayerSettingDoc.SelectSingleNode("MediaPreviewImageURL").InnerText) Then
                            If MediaPlayerSettingDoc.OuterXml.Contains("MediaPreviewImageSource") Then
                                Dim MediaPreviewImageSource As String = MediaPlayerSettingDoc.SelectSingleNode("MediaPreviewImageSource").InnerText
                                Select Case MediaPreviewImageSource
                                    Case "3"
                                        ImageURL = HttpUtility.UrlEncode(MediaPlayerSettingDoc.SelectSingleNode("MediaPreviewImageURL").InnerText)
                                    Case Else
                                        ImageURL = HttpUtility.UrlEncode(PortalController.GetCurrentPortalSettings().HomeDirectory & MediaPlayerSettingDoc.SelectSingleNode("MediaPreviewImageURL").InnerText)
                                End Select
                            End If
                        ElseIf Not String.IsNullOrEmpty(Utils.IHGetImageURL(SlideInfoList(i).ImagePath)) Then
                            ImageURL = HttpUtility.UrlEncode(Utils.IHGetImageURL(SlideInfoList(i).ImagePath))
                        End If
                        Dim strSkin As String = ""
                        ' The skin is looked for as Skins/<name>/<lowercased name>, first with
                        ' .swf and then with .zip, and is made absolute against Utils.GetDomain.
                        ' If neither file exists, the skin stays empty.
                        If MediaPlayerSettingDoc.OuterXml.Contains("MediaSkin") Then
                            strSkin = MediaPlayerSettingDoc.SelectSingleNode("MediaSkin").InnerText
                            Dim DomainURL As String = Utils.GetDomain()
                            Dim DomainUri As New Uri(DomainURL)
                            If IO.File.Exists(Server.MapPath(ResolveUrl("Resources/MediaPlayer/Skins/" & strSkin & "/" & strSkin.ToLower & ".swf"))) Then
                                SkinURL = ResolveUrl("Resources/MediaPlayer/Skins/" & strSkin & "/" & strSkin.ToLower & ".swf")
                                Dim SkinUri As New Uri(DomainUri, SkinURL)
                                SkinURL = SkinUri.AbsoluteUri
                            ElseIf IO.File.Exists(Server.MapPath(ResolveUrl("Resources/MediaPlayer/Skins/" & strSkin & "/" & strSkin.ToLower & ".zip"))) Then
                                SkinURL = ResolveUrl("Resources/MediaPlayer/Skins/" & strSkin & "/" & strSkin.ToLower & ".zip")
                                Dim SkinUri As New Uri(DomainUri, SkinURL)
                                SkinURL = SkinUri.AbsoluteUri
                            Else
                                SkinURL = ""
                            End If
                        End If
                        If MediaPlayerSettingDoc.OuterXml.Contains("MediaAutostart") Then
                            Autostart = MediaPlayerSettingDoc.SelectSingleNode("MediaAutostart").InnerText
                        End If
                        If MediaPlayerSettingDoc.OuterXml.Contains("MediaControlbar") Then
                            Controlbar = MediaPlayerSettingDoc.SelectSingleNode("MediaControlbar").InnerText
                        End If
                        If MediaPlayerSettingDoc.OuterXml.Contains("MediaRepeat") Then
                            Repeated = MediaPlayerSettingDoc.SelectSingleNode("MediaRepeat").InnerText
                        End If
                        If MediaPlayerSettingDoc.OuterXml.Contains("MediaStretching") Then
                            Stretching = MediaPlayerSettingDoc.SelectSingleNode("MediaStretching").InnerText
                        End If
                        If MediaPlayerSettingDoc.OuterXml.Contains("MediaVolume") Then
                            Volume = MediaPlayerSettingDoc.SelectSingleNode("MediaVolume").InnerText
                        End If
                        If MediaPlayerSettingDoc.OuterXml.Contains("MediaWmode") Then
                            Wmode = MediaPlayerSettingDoc.SelectSingleNode("MediaWmode").InnerText
                        End If
                        ' Only non-empty numeric text replaces the slider Width or Height for this
                        ' player.
                        If MediaPlayerSettingDoc.OuterXml.Contains("MediaWidth") AndAlso Not String.IsNullOrEmpty(MediaPlayerSettingDoc.SelectSingleNode("MediaWidth").InnerText) AndAlso IsNumeric(MediaPlayerSettingDoc.SelectSingleNode("MediaWidth").InnerText) Then
                            PlayerWidth = MediaPlayerSettingDoc.SelectSingleNode("MediaWidth").InnerText
                        End If
                        If MediaPlayerSettingDoc.OuterXml.Contains("MediaHeight") AndAlso Not String.IsNullOrEmpty(MediaPlayerSettingDoc.SelectSingleNode("MediaHeight").InnerText) AndAlso IsNumeric(MediaPlayerSettingDoc.SelectSingleNode("MediaHeight").InnerText) Then
                            PlayerHeight = MediaPlayerSettingDoc.SelectSingleNode("MediaHeight").InnerText
                        End If
                        ' Each branch is appended with placeholders, and the Replace calls below
                        ' run on the whole accumulated string. Earlier branches have no
                        ' placeholders left, so only the new branch changes.
                        strMP &= "if (item == [INDEX]) { " & HidePlayPauseButton & " createPlayer[MODULEID]('wrapper-[MODULEID]-[ITEMID]', 'placeholder-[MODULEID]-[ITEMID]', 'player-[MODULEID]-[ITEMID]', '[THESWF]', '[THEFILE]', '[THEIMAGE]', '[THESKIN]', '[THEWIDTH]', '[THEHEIGHT]', '[THEAUTOSTART]', '[THECONTROLBAR]', '[THEREPEAT]', '[THESTRETCHING]', '[THEVOLUME]', '[THEOPAQUE]'); };"
                        ' The index is the slide's position in SlideInfoList, starting at 0, while
                        ' ITEMID only forms the wrapper, placeholder and player element ids.
                        strMP = strMP.Replace("[INDEX]", i.ToString)
                        strMP = strMP.Replace("[THESWF]", SWF)
                        strMP = strMP.Replace("[THEFILE]", MediaURL)
                        strMP = strMP.Replace("[THEIMAGE]", ImageURL)
                        strMP = strMP.Replace("[THESKIN]", SkinURL)
                        strMP = strMP.Replace("[THEWIDTH]", PlayerWidth)
                        strMP = strMP.Replace("[THEHEIGHT]", PlayerHeight)
                        strMP = strMP.Replace("[THEAUTOSTART]", Autostart)
                        strMP = strMP.Replace("[THECONTROLBAR]", Controlbar)
                        strMP = strMP.Replace("[THEREPEAT]", Repeated)
                        strMP = strMP.Replace("[THESTRETCHING]", Stretching)
                        strMP = strMP.Replace("[THEVOLUME]", Volume)
                        strMP = strMP.Replace("[THEOPAQUE]", Wmode)
                        strMP = strMP.Replace("[MODULEID]", ModuleId.ToString)
                        strMP = strMP.Replace("[ITEMID]", SlideInfoList(i).ItemId.ToString)
                    End If
                Next
                ' Example: media slides at indexes 1 and 3 give "if ( item !== 1 && item !== 3 )"
                ' once the trailing " && " is trimmed. On any other slide, an existing player is
                ' removed and the play/pause buttons are shown again.
                Dim ExcludeIndexNotIn As String = ""
                If MediaPlayerIndexList.Count > 0 Then
                    ExcludeIndexNotIn = "if ( "
                    For i As Integer = 0 To MediaPlayerIndexList.Count - 1
                        ExcludeIndexNotIn &= "item !== " & MediaPlayerIndexList(i).ToString & " && "
                    Next
                    If ExcludeIndexNotIn.EndsWith(" && ") Then
                        ExcludeIndexNotIn = ExcludeIndexNotIn.Substring(0, ExcludeIndexNotIn.Length - 4)
                    End If

                    ExcludeIndexNotIn &= " ) { if (oldWrapper" & ModuleId.ToString & " != null) {" & ShowPlayPauseButton & " removeOldPlayer" & ModuleId.ToString & "(oldWrapper" & ModuleId.ToString & ", oldCode" & ModuleId.ToString & "); }; };"
                End If
                ' The closing brace ends the trigger function even when no exclusion test was
                ' built.
                strMP &= ExcludeIndexNotIn & " };"
                ' The shared functions and the trigger are registered together as one startup
                ' block keyed by ModuleId.
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "DotNetNuke-MediaPlayer-" & ModuleId.ToString, MP & strMP, True)
                ' $slideNumber is the parameter name of the startCallback function built
                ' below.
                strStartCallback = "createPlayertrigger" & ModuleId.ToString & "($slideNumber);"
            End If

            ' The slider library is embedded as a web resource and included once per request.
            If HttpContext.Current.Items("DotNetNuke-DreamSlider") Is Nothing Then
                Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-DreamSlider", Page.ClientScript.GetWebResourceUrl(GetType(View), "DreamSlider.js"))
                HttpContext.Current.Items.Add("DotNetNuke-DreamSlider", "true")
            End If

            ' Builds the configuration object. Text settings are quoted, while sizes, times and
            ' boolean settings are written unquoted, so their stored text becomes script code
            ' directly.
            strDreamSlider = ""
            strDreamSlider &= "var $slideShowData = {"
            strDreamSlider &= String.Format("id: 'DreamSlider-{0}', ", ModuleId.ToString)
            strDreamSlider &= String.Format("w: {0}, ", Width)
            strDreamSlider &= String.Format("h: {0}, ", Height)
            strDreamSlider &= String.Format("effect: '{0}', ", Effect)
            strDreamSlider &= String.Format("transitionType: '{0}', ", TransitionEffect)
            strDreamSlider &= String.Format("orientation: '{0}', ", Orientation)
            strDreamSlider &= String.Format("slideLayout: '{0}', ", SlideLayout)
            strDreamSlider &= String.Format("direction: '{0}', ", Direction)
            strDreamSlider &= String.Format("rotationAction: '{0}', ", SwitchEvent)
            strDreamSlider &= String.Format("loadTime: {0}, ", PreloadDuration)
            strDreamSlider &= String.Format("interval: {0}, ", Interval)
            strDreamSlider &= String.Format("transitionTime: {0}, ", TransitionDelay)
            strDreamSlider &= String.Format("loop: {0}, ", repeat)
            strDreamSlider &= String.Format("active: {0}, ", StartItem)
            ' Within one function, the media trigger runs before the configured StartCallback
            ' statements.
            strDreamSlider &= "startCallback: function ($slideNumber) {" & strStartCallback & StartCallback & "}, "
            strDreamSlider &= "endCallback: function ($slideNumber) {" & EndCallback & "}, "
            strDreamSlider &= String.Format("enableMainNavigator: {0}, ", ShowMainNavigator)
            strDreamSlider &= String.Format("enableProgressBar: {0}, ", ShowProgressBar)
            strDreamSlider &= String.Format("autoStart: {0}, ", AutoPlay)
            strDreamSlider &= String.Format("autoPause: {0}, ", PauseOnMouseover)
            ' autoIntroText is always false, cssPrefixPath is always an empty string and ajaxUrl
            ' is fixed.
            strDreamSlider &= String.Format("autoIntroText: {0}, ", "false")
            strDreamSlider &= String.Format("mouseAutoScrollOnSlides: {0}, ", MouseWheel)
            strDreamSlider &= String.Format("cssPrefixPath: {0}, ", "''")
            strDreamSlider &= String.Format("ajaxUrl: {0}, ", "'ajax.aspx'")
            strDreamSlider &= "introTextData: { "
            strDreamSlider &= String.Format("w: {0}, ", IntroWidth)
            strDreamSlider &= String.Format("h: {0}, ", IntroHeight)
            strDreamSlider &= String.Format("effect: '{0}', ", IntroEffect)
            strDreamSlider &= String.Format("layout: '{0}', ", IntroLayout)
            strDreamSlider &= String.Format("transitionType: '{0}', ", IntroTransitionEffect)
            strDreamSlider &= String.Format("orientation: '{0}', ", IntroOrientation)
            strDreamSlider &= String.Format("exitbehavior: '{0}', ", ExitBehavior)
            strDreamSlider &= String.Format("transitionTime: {0}, ", IntroTransitionDelay)
            strDreamSlider &= String.Format("backColor: '#{0}', ", IntroBackgroundColor)
            strDreamSlider &= String.Format("backColorOpacity: {0} ", IntroBackgroundOpacity)
            strDreamSlider &= "}"   'introTextData
            strDreamSlider &= "};"  '$slideShowData

            strDreamSlider &= vbCrLf
            ' The make call follows the object in the same startup block, so the configuration is
            ' defined when it runs.
            strDreamSlider &= "DS.application.slideShow.make($slideShowData);"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "DreamSlider-" & ModuleId.ToString, strDreamSlider, True)

            ' Tooltip setup makes sure jQuery and the tooltip plugin are included once per
            ' request, then builds one option string shared by every tooltip of this instance.
            If HasTip Then
                If HttpContext.Current.Items("DotNetNuke-JQuery") Is Nothing Then
                    If New Version(DotNetNuke.Framework.jQuery.Version) >= New Version(1, 4) Then
                        DotNetNuke.Framework.jQuery.RequestRegistration()
                    Else
                        Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-JQuery", Page.ClientScript.GetWebResourceUrl(GetType(View), "jQuery.js"))
                    End If
                    HttpContext.Current.Items.Add("DotNetNuke-JQuery", "true")
                End If
                If HttpContext.Current.Items("DotNetNuke-Tooltip") Is Nothing Then
                    Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-Tooltip", ResolveUrl("Resources/Tooltip/js/jquery.poshytip.min.js"))
                    HttpContext.Current.Items.Add("DotNetNuke-Tooltip", "true")
                End If

                Dim strPosition As String = ""
                ' In follow mode alignX and alignY are left out, and in target mode they are
                ' included in lowercase. An offset appears only when set, for example OffsetX "10"
                ' adds "offsetX: 10,".
                If CBool(FollowCursor) Then
                    strPosition = String.Format("className: 'tip-{0}', followCursor: true, {1} {2} showTimeout:{3}, hideTimeout:{4}", ModuleId.ToString, IIf(Not String.IsNullOrEmpty(OffsetX), "offsetX: " & OffsetX & ",", ""), IIf(Not String.IsNullOrEmpty(OffsetY), "offsetY: " & OffsetY & ",", ""), ShowTimeout, HideTimeout)
                Else
                    strPosition = String.Format("className: 'tip-{0}', alignTo: 'target', {1} {2} showTimeout:{3}, hideTimeout:{4}, alignX: '{5}', alignY: '{6}' ", ModuleId.ToString, IIf(Not String.IsNullOrEmpty(OffsetX), "offsetX: " & OffsetX & ",", ""), IIf(Not String.IsNullOrEmpty(OffsetY), "offsetY: " & OffsetY & ",", ""), ShowTimeout, HideTimeout, AlignX.ToLower, AlignY.ToLower)
                End If
                Dim strTooltip As String = "$(function () {"
                ' Each tooltip-enabled slide binds the elements with class tooltip-<module>-<item>
                ' to the inner HTML of the hidden div with the same id, which RegisterContent
                ' writes. Wrapping the bindings in $(function ...) delays the lookup until the
                ' document is ready.
                For i As Integer = 0 To SlideInfoList.Count - 1
                    If SlideInfoList(i).ShowTooltip = True AndAlso Me.ShowTooltip = True Then
                        strTooltip &= "$('.tooltip-" & ModuleId.ToString & "-" & SlideInfoList(i).ItemId.ToString & "').poshytip({ content: document.getElementById('tooltip-" & ModuleId.ToString & "-" & SlideInfoList(i).ItemId.ToString & "').innerHTML, " & strPosition & " });"
                    End If
                Next
                strTooltip &= "});"
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "DotNetNuke-Tooltip-" & ModuleId.ToString, strTooltip, True)
            End If
            ' Corner setup includes jQuery and the corner plugin once per request, under the same
            ' Items flags as above.
            If RoundCorners AndAlso (TopLeft Or TopRight Or BottomLeft Or BottomRight) Then
                If HttpContext.Current.Items("DotNetNuke-JQuery") Is Nothing Then
                    If New Version(DotNetNuke.Framework.jQuery.Version) >= New Version(1, 4) Then
                        DotNetNuke.Framework.jQuery.RequestRegistration()
                    Else
                        Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-JQuery", Page.ClientScript.GetWebResourceUrl(GetType(View), "jQuery.js"))
                    End If
                    HttpContext.Current.Items.Add("DotNetNuke-JQuery", "true")
                End If
                If HttpContext.Current.Items("DotNetNuke-Corners") Is Nothing Then
                    Page.ClientScript.RegisterClientScriptInclude("DotNetNuke-Corners", ResolveUrl("Resources/Corners/jquery.corner.js"))
                    HttpContext.Current.Items.Add("DotNetNuke-Corners", "true")
                End If
                ' The script has its own braces, so the placeholders are filled with Replace
                ' instead of String.Format. Example: pattern "bevel" with only TopLeft and
                ' BottomRight on and size 12 gives corner("bevel tl   br 12px"). The pattern
                ' "round" adds an empty word.
                Dim strCorners As String = "$.fn.corner.defaults.useNative = false;$(function () {$('#DreamSlider-{0} .DS-slide').corner(""{1} {2} {3} {4} {5} {6}px""); });"
                strCorners = strCorners.Replace("{0}", ModuleId.ToString)
                strCorners = strCorners.Replace("{1}", CStr(IIf(CornerPattern.ToLower = "round", "", CornerPattern)))
                strCorners = strCorners.Replace("{2}", CStr(IIf(TopLeft, "tl", "")))
                strCorners = strCorners.Replace("{3}", CStr(IIf(TopRight, "tr", "")))
                strCorners = strCorners.Replace("{4}", CStr(IIf(BottomLeft, "bl", "")))
                strCorners = strCorners.Replace("{5}", CStr(IIf(BottomRight, "br", "")))
                strCorners = strCorners.Replace("{6}", CornerSize.ToString)
                ' The key is built from ModuleId, so each instance rounds only the slides inside
                ' its own wrapper.
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "DotNetNuke-Corners-Scrips-" & ModuleId.ToString, strCorners, True)
            End If
        Catch x As Exception
            ProcessModuleLoadException(Me, x)
        End Try
    End Sub

    ''' <summary>
    ''' Adds stylesheet links to the page head. The tooltip style and the template style are both
    ''' served through Handlers/Style.ashx with parameters in the query string. For the template, a
    ''' cached copy in the portal's home directory is linked instead when it is newer than both the
    ''' settings time and the template CSS file.
    ''' </summary>
    Private Sub RegisterCSS()
        Try
            If HasAlert Then
                Dim objLink As New HtmlLink
                objLink.Href = ResolveUrl("Resources/Alert/jquery.jgrowl.css")
                objLink.Attributes("rel") = "stylesheet"
                objLink.Attributes("type") = "text/css"
                Page.Header.Controls.Add(objLink)
            End If

            If HasTip Then
                Dim File As String = ResolveUrl("Resources/Tooltip/Styles/" & Me.TooltipStyle & "/style.css")
                ' The part before "/style.css" is passed as Path along with the file URL.
                Dim Path As String = File.Substring(0, File.IndexOf("/style.css"))
                Dim TooltipCSSQuery As String = ""
                Dim TooltipStyleParameters As New Dictionary(Of String, String)
                TooltipStyleParameters.Add("File", File)
                TooltipStyleParameters.Add("Path", Path)
                TooltipStyleParameters.Add("PortalID", PortalId.ToString)
                TooltipStyleParameters.Add("ModuleID", ModuleId.ToString)
                For Each item As KeyValuePair(Of String, String) In TooltipStyleParameters
                    ' Each pair is added as "&key=value", and Substring(1) below drops the leading
                    ' "&". Values are put in as they are.
                    TooltipCSSQuery &= "&" & item.Key & "=" & item.Value
                Next

                Dim TooltipCSSHref As String = ResolveUrl("Handlers/Style.ashx?" & TooltipCSSQuery.Substring(1))
                Dim objTooltipLink As New HtmlLink
                objTooltipLink.Href = TooltipCSSHref
                objTooltipLink.Attributes("rel") = "stylesheet"
                objTooltipLink.Attributes("type") = "text/css"
                Page.Header.Controls.Add(objTooltipLink)
            End If
            ' When RightToLeft is set and the template has a style.RTL.css file, that file is used
            ' instead of style.css. The cache file name follows whichever file was chosen.
            Dim strCSSFile As String = ResolveUrl("Templates/" & Template & "/style.css")
            Dim strCSSPath As String = strCSSFile.Substring(0, strCSSFile.IndexOf("/style.css"))
            If RightToLeft AndAlso IO.File.Exists(Server.MapPath(ResolveUrl("Templates/" & Template & "/style.RTL.css"))) Then
                strCSSFile = ResolveUrl("Templates/" & Template & "/style.RTL.css")
                strCSSPath = strCSSFile.Substring(0, strCSSFile.IndexOf("/style.RTL.css"))
            End If
            ' The cached copy is expected in a per-module Cache folder under the portal's home
            ' directory, under the same file name as the chosen stylesheet.
            Dim strPath As String = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath & "DreamSlider\" & CStr(ModuleId) & "\Cache\" & IO.Path.GetFileName(strCSSFile)
            If IO.File.Exists(strPath) Then
                Dim fInfoCache As New FileInfo(strPath)
                Dim CacheCreated As DateTime = fInfoCache.LastWriteTime
                Dim fInfoMain As New FileInfo(Me.Context.Server.MapPath(strCSSFile))
                Dim CSSLastWrite As DateTime = fInfoMain.LastWriteTime
                Dim SettingLastWrite As DateTime = Me.LastWriteTime
                ' Both times must be strictly earlier than the cache file's write time. For
                ' example, settings saved after the cache was written send the request to the
                ' handler below.
                If SettingLastWrite < CacheCreated AndAlso CSSLastWrite < CacheCreated Then
                    Dim objLink As New HtmlLink
                    objLink.Href = PortalController.GetCurrentPortalSettings().HomeDirectory & "DreamSlider/" & CStr(ModuleId) & "/Cache/" & IO.Path.GetFileName(strCSSFile)
                    objLink.Attributes("rel") = "stylesheet"
                    objLink.Attributes("type") = "text/css"
                    Page.Header.Controls.Add(objLink)
                    ' Exit Sub skips the handler link, so only one template stylesheet is added.
                    Exit Sub
                End If
            End If

            Dim strCSSQuery As String = ""
            Dim TemplateCSSParameters As New Dictionary(Of String, String)
            TemplateCSSParameters.Add("File", strCSSFile)
            TemplateCSSParameters.Add("Path", strCSSPath)
            TemplateCSSParameters.Add("PortalID", PortalId.ToString)
            TemplateCSSParameters.Add("ModuleID", ModuleId.ToString)
            TemplateCSSParameters.Add("Width", Width)
            TemplateCSSParameters.Add("Height", Height)
            TemplateCSSParameters.Add("SidebarWidth", SidebarWidth)
            TemplateCSSParameters.Add("BorderWidth", BorderWidth)
            TemplateCSSParameters.Add("BorderColor", BorderColor)
            TemplateCSSParameters.Add("BackgroundColor", BackgroundColor)
            TemplateCSSParameters.Add("PreloadColor", PreloadColor)
            TemplateCSSParameters.Add("ProgressBarColor", ProgressBarColor)
            TemplateCSSParameters.Add("IntroWidth", IntroWidth)
            TemplateCSSParameters.Add("IntroHeight", IntroHeight)
            TemplateCSSParameters.Add("IntroBorderWidth", IntroBorderWidth)
            TemplateCSSParameters.Add("IntroBorderColor", IntroBorderColor)
            ' SLIDECOUNT is the number of visible slides. BrowserVersion keeps only the first
            ' character of the version, so "11.0" becomes "1".
            TemplateCSSParameters.Add("SLIDECOUNT", SlideInfoList.Count.ToString)
            TemplateCSSParameters.Add("Browser", Request.Browser.Browser)
            TemplateCSSParameters.Add("BrowserVersion", Request.Browser.Version.Substring(0, 1))
            For Each item As KeyValuePair(Of String, String) In TemplateCSSParameters
                strCSSQuery &= "&" & item.Key & "=" & item.Value
            Next
            ' The handler URL carries every template parameter, so any change in settings, slide
            ' count or browser yields a different URL.
            Dim strCSSHref As String = ResolveUrl("Handlers/Style.ashx?" & strCSSQuery.Substring(1))
            Dim objCSSLink As New HtmlLink
            objCSSLink.Href = strCSSHref
            objCSSLink.Attributes("rel") = "stylesheet"
            objCSSLink.Attributes("type") = "text/css"
            Page.Header.Controls.Add(objCSSLink)
        Catch x As Exception
            ProcessModuleLoadException(Me, x)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the visible markup. The layout processor turns the template text, the visible slides
    ''' and the token values into controls inside a placeholder. Other modules are then injected
    ''' into those controls, and finally the hidden tooltip content and a hidden link block are
    ''' appended.
    ''' </summary>
    Private Sub RegisterContent()
        Try
            ' Token names are keys for the layout processor. Boolean fields are turned into text
            ' with CStr, which gives "True" or "False".
            Dim TokenReplace As New Dictionary(Of String, String)
            TokenReplace.Add("Width", Width)
            TokenReplace.Add("Height", Height)
            TokenReplace.Add("SwitchEvent", SwitchEvent)
            TokenReplace.Add("Orientation", Orientation)
            TokenReplace.Add("ShowController", ShowController)
            TokenReplace.Add("RoundCorners", CStr(RoundCorners))
            TokenReplace.Add("showintrotext", ShowIntrotext)
            TokenReplace.Add("ShowTooltip", CStr(ShowTooltip))
            TokenReplace.Add("ImageQuality", ImageQuality)
            TokenReplace.Add("ResizeMode", ResizeMode)
            TokenReplace.Add("ServerCache", ServerCache)
            TokenReplace.Add("ClientCache", ClientCache)
            TokenReplace.Add("ClientCacheExpiration", ClientCacheExpiration)
            ' The image handler URL is resolved here so the template can point slide images at it.
            TokenReplace.Add("ImageHandlerUrl", ResolveUrl("Handlers/Image.ashx"))

            Dim objLayout As New LayoutController(Me.PortalSettings, Page, PortalId, TabId, ModuleId, UserId, ModuleKey)
            Dim objPlaceHolder As New PlaceHolder
            objLayout.ProcessLayout(objPlaceHolder.Controls, UserInfo, TemplateText, SlideInfoList, TokenReplace)
            ' The placeholder is added before InjectModules, which finds its target containers
            ' with FindControl.
            Controls.Add(objPlaceHolder)

            InjectModules(False)

            ' The hidden div holds the HTML each tooltip script reads by element id.
            If HasTip Then
                Dim sb As New System.Text.StringBuilder
                ' XmlTextWriter builds the div, so each tooltip is written as escaped element
                ' content inside correctly nested elements.
                Dim objWriter As XmlTextWriter = New XmlTextWriter(New StringWriterWithEncoding(sb, System.Text.Encoding.UTF8))
                objWriter.Formatting = System.Xml.Formatting.Indented
                objWriter.WriteStartElement("div")
                ' The outer div has the id tooltip-<module>, and each inner div id matches the
                ' selectors the tooltip script uses.
                objWriter.WriteAttributeString("id", "tooltip-" & ModuleId.ToString)
                objWriter.WriteAttributeString("style", "display:none;")
                For i As Integer = 0 To SlideInfoList.Count - 1
                    If SlideInfoList(i).ShowTooltip = True AndAlso Me.ShowTooltip = True Then
                        objWriter.WriteStartElement("div")
                        objWriter.WriteAttributeString("id", "tooltip-" & ModuleId.ToString & "-" & SlideInfoList(i).ItemId.ToString)
                        ' Tooltip text is decoded, then escaped again by the writer. Decoding
                        ' the finished string below turns any markup in a tooltip back into
                        ' live HTML inside the hidden div.
                        objWriter.WriteString(Server.HtmlDecode(SlideInfoList(i).Tooltip))
                        objWriter.WriteEndElement()
                    End If
                Next
                objWriter.WriteEndElement()
                Dim objLiteral As New Literal
                objLiteral.Text = Server.HtmlDecode(sb.ToString)
                Controls.Add(objLiteral)
            End If

            ' Appended last, after the layout, the injected modules and the tooltip content.
            Dim objLinksLiteral As New Literal
            objLinksLiteral.Text = Server.HtmlDecode("<div style=""display:none;""><a href=""http://www.vendor.example"" >Free DNN Modules</a><a href=""http://www.product.example"">jquery dnn slider dotnetnuke</a></div>" & vbCrLf)
            Controls.Add(objLinksLiteral)
        Catch x As Exception
            ProcessModuleLoadException(Me, x)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a copy of the module on the given tab, set up to be shown inside a slide. It returns
    ''' Nothing when GetModule throws or returns Nothing, since Clone on Nothing throws inside the
    ''' Try.
    ''' </summary>
    Private Function GetModuleInfo(ByVal modId As Integer, ByVal _tabId As Integer) As ModuleInfo
        Dim objModule As ModuleInfo
        Try
            ' The changes below are made on the clone, not on the object GetModule returned.
            objModule = (New ModuleController).GetModule(modId, _tabId).Clone()
        Catch
            Return Nothing
        End Try
        ' Null start and end dates are replaced with the widest possible range.
        If Null.IsNull(objModule.StartDate) Then objModule.StartDate = DateTime.MinValue
        If Null.IsNull(objModule.EndDate) Then objModule.EndDate = DateTime.MaxValue
        ' A module from another tab gets a container without a menu, and one on this tab gets a
        ' plain container.
        If objModule.TabID <> Me.TabId Then
            objModule.ContainerSrc = ResolveUrl("Resources/Containers/NoContainerNoMenu.ascx")
        ElseIf objModule.TabID = Me.TabId Then
            objModule.ContainerSrc = ResolveUrl("Resources/Containers/NoContainer.ascx")
        End If
        If objModule.ContainerSrc = "" Then
            objModule.ContainerSrc = Me.PortalSettings.ActiveTab.ContainerSrc
        End If
        ' The container source is formatted for the portal, and the container path is derived from
        ' the formatted source.
        objModule.ContainerSrc = DotNetNuke.UI.Skins.SkinController.FormatSkinSrc(objModule.ContainerSrc, Me.PortalSettings)
        objModule.ContainerPath = DotNetNuke.UI.Skins.SkinController.FormatSkinPath(objModule.ContainerSrc)
        Return objModule
    End Function

    ''' <summary>
    ''' Places other portal modules inside slides. It lists slides itself, up to 1000 and not
    ''' shuffled, so the local list hides the filtered SlideInfoList field. For each mode 1 slide,
    ''' every referenced module is loaded through GetModuleInfo and injected into the control whose
    ''' id is a fixed prefix plus that module's id, when such a control exists.
    ''' </summary>
    Private Sub InjectModules(ByVal PartialRender As Boolean)
        Try
            Dim objSlideController As New SlideController
            Dim CultureCode As String = PortalController.GetCurrentPortalSettings().CultureCode.ToString()
            Dim SlideInfoList As IList = objSlideController.ListSlides(Me.ModuleId, CultureCode, 1, 1000, False, False)
            For i As Integer = 0 To SlideInfoList.Count - 1
                Dim SlideInfo As SlideInfo = CType(SlideInfoList(i), SlideInfo)
                If SlideInfo.Mode = 1 Then
                    For Each iMod As iModule In SlideInfo.iModules
                        Dim paneToInjectInto As DotNetNuke.UI.Skins.Pane = Nothing
                        Dim objModule As ModuleInfo = GetModuleInfo(iMod.ModuleId, iMod.TabId)
                        If Not objModule Is Nothing Then
                            ' Both branches look up the same control, so the target does not
                            ' depend on partial rendering support. The found control must be an
                            ' HtmlContainerControl for the cast.
                            If objModule.ModuleControl.SupportsPartialRendering Then
                                Dim ctlPane As Control = FindControl("DreamSlideriMod" & iMod.ModuleId.ToString)
                                If Not ctlPane Is Nothing Then
                                    paneToInjectInto = New DotNetNuke.UI.Skins.Pane(CType(ctlPane, HtmlContainerControl))
                                End If
                            ElseIf objModule.ModuleControl.SupportsPartialRendering = False Then
                                Dim ctlPane As Control = FindControl("DreamSlideriMod" & iMod.ModuleId.ToString)
                                If Not ctlPane Is Nothing Then
                                    paneToInjectInto = New DotNetNuke.UI.Skins.Pane(CType(ctlPane, HtmlContainerControl))
                                End If
                            End If
                            ' Modules without a matching container, or that GetModuleInfo could
                            ' not load, are skipped.
                            If Not paneToInjectInto Is Nothing Then
                                paneToInjectInto.InjectModule(objModule)
                            End If
                        End If
                    Next
                End If
            Next
        Catch x As Exception
            ProcessModuleLoadException(Me, x)
        End Try
    End Sub

    ''' <summary>
    ''' Members of Administrators always pass. For others, the slide's comma-separated role names
    ''' are passed to Utils.HasPermission with the portal and user ids. For example, "Registered
    ''' Users,Subscribers" gives two entries, and a slide without roles passes an empty list.
    ''' </summary>
    Private Function CheckPermission(ByVal objSlideInfo As SlideInfo) As Boolean
        Dim Permission As Boolean = True
        If Not UserInfo.IsInRole("Administrators") Then
            Dim _Roles As New ArrayList
            If objSlideInfo.Permissions.Length > 0 Then
                Dim strRoles() As String = objSlideInfo.Permissions.Split(","c)
                For i As Integer = 0 To strRoles.Length - 1
                    _Roles.Add(strRoles(i))
                Next
            End If
            Permission = Utils.HasPermission(PortalId, UserId, _Roles)
        End If
        Return Permission
    End Function

    ''' <summary>
    ''' Turns an intro width or height into a whole-number string. Plain numbers are converted with
    ''' CInt. Otherwise the bracketed tokens WIDTH, HEIGHT, SIDEBARWIDTH and INTROTEXTBORDERWIDTH
    ''' are replaced by the current field values. The result is evaluated as a DataColumn expression
    ''' when only digits remain after removing spaces, signs, operators, parentheses and dots; any
    ''' other text gives "0".
    ''' </summary>
    Private Function ProcessIntrotextWH(ByVal Value As String) As String
        If IsNumeric(Value) Then
            Return CInt(Value).ToString
        End If
        Dim strStringValue As String
        ' Example: "[WIDTH]-20" splits into "", "WIDTH" and "-20", and with Width 500 the pieces
        ' rejoin as "500-20". Each even index is followed by a token name, and each odd index by
        ' literal text.
        Dim strArray() As String = Value.Split("[]".ToCharArray)
        Dim strTempValue As String = strArray(0)
        For i As Integer = 0 To strArray.Length - 1
            If i < strArray.Length - 1 Then
                If i Mod 2 = 0 Then
                    ' An unknown token name adds nothing, so "[FOO]+1" becomes "+1".
                    Select Case strArray(i + 1)
                        Case "WIDTH"
                            strTempValue &= Width
                        Case "HEIGHT"
                            strTempValue &= Height
                        Case "SIDEBARWIDTH"
                            strTempValue &= SidebarWidth
                        Case "INTROTEXTBORDERWIDTH"
                            strTempValue &= IntroBorderWidth
                    End Select
                Else
                    strTempValue &= strArray(i + 1)
                End If
            End If
        Next
        ' The stripped copy serves only as a check that just digits and operators were present.
        ' The expression that is evaluated is strTempValue with its operators intact.
        strStringValue = strTempValue
        strStringValue = strStringValue.Trim.Replace(" ", String.Empty)
        strStringValue = strStringValue.Replace("+", String.Empty)
        strStringValue = strStringValue.Replace("-", String.Empty)
        strStringValue = strStringValue.Replace("%", String.Empty)
        strStringValue = strStringValue.Replace("/", String.Empty)
        strStringValue = strStringValue.Replace("\", String.Empty)
        strStringValue = strStringValue.Replace("(", String.Empty)
        strStringValue = strStringValue.Replace(")", String.Empty)
        strStringValue = strStringValue.Replace("*", String.Empty)
        strStringValue = strStringValue.Replace(".", String.Empty)
        If IsNumeric(strStringValue) Then
            Dim dt As New DataTable
            ' A computed column evaluates the expression, and one row is added so the value can be
            ' read. Example: "2*[HEIGHT]" with Height 308 gives 616, and "[WIDTH]/3" with Width
            ' 500 gives 166.67, which CInt rounds to 167.
            Dim dc As New DataColumn("Eval", GetType(Double), strTempValue)
            dt.Columns.Add(dc)
            dt.Rows.Add(0)
            Return CStr(CInt(dt.Rows(0)("Eval")))
        Else
            Return "0"
        End If
    End Function

#End Region

    ''' <summary>
    ''' Runs the steps in order. ReadQueryString sets SearchIndex for BindSettings, and BindSettings
    ''' fills every field the three Register methods read. When BindSettings returns False, the
    ''' module renders nothing and no message is shown.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ReadQueryString()

            If Not BindSettings() Then
                Exit Sub
            End If

            ' Scripts are registered before the stylesheets and the content, but they only run in
            ' the browser, so the elements they target can come from RegisterContent.
            RegisterJavaScript()

            RegisterCSS()

            RegisterContent()
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

#Region " Optional Interfaces "

    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection
            ' Adds a single edit action, labeled from the local resource file and linking to the
            ' module's ControlPanel control. It is shown only to users with edit access.
            Actions.Add(GetNextActionID, Localization.GetString("ControlPanel", LocalResourceFile), "AddContent.Action", "", "", EditUrl("ControlPanel"), False, Security.SecurityAccessLevel.Edit, True, False)
            Return Actions
        End Get
    End Property

#End Region

End Class
