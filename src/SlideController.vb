' Provides data access and platform integration for a slide module. Slides and per-module settings
' pass between SlideInfo and SliderSettingsInfo objects and DataProvider.Instance(), with CBO
' filling the objects from the provider's results. Several platform entry points are built on
' those CRUD methods: GetSearchItems feeds searchable slides to the search indexer, ExportModule
' and ImportModule turn a module's slides and settings into XML and back, and UpgradeModule hands
' version upgrades to the Upgrade class. The XML element names that ExportModule writes are the
' paths that ImportModule selects, so a change to one must be matched in the other.
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Search
Imports System.Text
Imports System.Threading
Imports System.Web.HttpUtility
Imports System.Xml
Imports System.Globalization

Public Class SlideController
    Implements ISearchable
    Implements IPortable
    Implements IUpgradeable

#Region " Private Declarations "

    Const MAX_DESCRIPTION_LENGTH As Integer = 100
    ''' <summary>
    ''' Set by GetSearchItems from the current thread's culture name; because it is instance state,
    ''' each call overwrites the value left by the previous one.
    ''' </summary>
    Private UserLocale As String

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Normalises a stored image path. A path carrying the "HASURL:" marker has the marker removed
    ''' and keeps its case. Any other path has each portal's
    ''' "&lt;ApplicationPath&gt;/Portals/&lt;id&gt;/" prefix removed and is lowercased. Example with
    ''' an empty application path and portal 0: "/Portals/0/Images/A.jpg" becomes "images/a.jpg". If
    ''' there are no portals, the loop never runs and the path comes back unchanged, case included.
    ''' </summary>
    Private Function CorrectImagePath(ByVal Path As String) As String
        'If the path contains the string HasURL means the image is stored on another location
        If Path.Contains("HASURL:") Then
            Path = Path.Replace("HASURL:", "")
        Else
            Dim objCtrl As New Entities.Portals.PortalController()
            Dim objPortals As IList = objCtrl.GetPortals()

            Dim portalpath As String
            ' Each portal's prefix is tried in turn. After the first pass the path is already
            ' lowercase, so later passes compare lowercase against lowercase.
            For i As Integer = 0 To objPortals.Count - 1
                Dim objportal As Entities.Portals.PortalInfo = CType(objPortals(i), Entities.Portals.PortalInfo)
                portalpath = Globals.ApplicationPath & "/Portals/" & objportal.PortalID.ToString() & "/"
                ' ToLower runs on every pass, so any path that reaches this line comes back
                ' lowercase whether or not a prefix matched.
                Path = Path.ToLower.Replace(portalpath.ToLower, "")
            Next
        End If
        Return Path
    End Function

    ''' <summary>
    ''' Folds a numeric value into two buckets: 1 and 2 give 1, while 0 and every other value give
    ''' 0. For example, Mode(2) = 1, Mode(5) = 0 and Mode(-1) = 0.
    ''' </summary>
    Private Function Mode(ByVal Value As Integer) As Integer
        Select Case Value
            Case 0
                Return 0
            Case 1, 2
                Return 1
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Builds the XML string kept in SlideInfo.Modules from the slide's iModules list. The element
    ''' names (iModules/iModule with TagName, ModuleTitle, ModuleId and TabId) are the ones
    ''' SlideInfo.XmlDeserializer reads back. Example: one module with ModuleId 5 and TabId 7
    ''' produces
    ''' "&lt;iModules&gt;&lt;iModule&gt;&lt;TagName&gt;…&lt;/TagName&gt;&lt;ModuleTitle&gt;…&lt;/ModuleTitle&gt;&lt;ModuleId&gt;5&lt;/ModuleId&gt;&lt;TabId&gt;7&lt;/TabId&gt;&lt;/iModule&gt;&lt;/iModules&gt;".
    ''' </summary>
    Friend Function iModuleSerializer(ByVal objSlideInfo As SlideInfo) As String
        Dim serializedxml As String = Null.NullString
        ' An empty list produces no wrapper element; the result stays Null.NullString.
        If objSlideInfo.iModules.Count > 0 Then
            serializedxml = "<iModules>"

            For i As Integer = 0 To objSlideInfo.iModules.Count - 1
                serializedxml &= "<iModule>"
                serializedxml &= "<TagName>" & objSlideInfo.iModules(i).TagName & "</TagName>"
                serializedxml &= "<ModuleTitle>" & objSlideInfo.iModules(i).ModuleTitle & "</ModuleTitle>"
                serializedxml &= "<ModuleId>" & objSlideInfo.iModules(i).ModuleId & "</ModuleId>"
                serializedxml &= "<TabId>" & objSlideInfo.iModules(i).TabId & "</TabId>"
                serializedxml &= "</iModule>"
            Next
            serializedxml &= "</iModules>"
        End If

        Return serializedxml
    End Function

    ''' <summary>
    ''' Scans the modules placed on tab InnerTabId and returns the first whose TabModuleID equals
    ''' InnerModuleId, or Nothing when none matches. PortalID plays no part in the search.
    ''' </summary>
    Private Function GetModuleInfo(ByVal PortalID As Integer, ByVal InnerModuleId As Integer, ByVal InnerTabId As Integer) As ModuleInfo
        Dim mCtrl As New ModuleController

        For Each m As ModuleInfo In mCtrl.GetTabModules(InnerTabId).Values
            If Not m Is Nothing AndAlso m.TabModuleID = InnerModuleId Then
                Return m
            End If
        Next

        Return Nothing
    End Function

#End Region

#Region " Public Methods "

#Region " Slides "

    ''' <summary>
    ''' Returns an ArrayList of SlideInfo mapped by CBO from the provider's result. All filtering
    ''' (locale, locale status, row count, random order, expired slides) is passed through to the
    ''' provider.
    ''' </summary>
    Public Function ListSlides(ByVal ModuleId As Integer, ByVal Locale As String, ByVal LocaleStatus As Integer, ByVal RowCount As Integer, ByVal IsRandom As Boolean, ByVal IncludeExpired As Boolean) As ArrayList

        Return CBO.FillCollection(DataProvider.Instance().ListSlides(ModuleId, Locale, LocaleStatus, RowCount, IsRandom, IncludeExpired), GetType(SlideInfo))
    End Function


    ''' <summary>
    ''' Fetches one slide by module and item id; the result is whatever CBO.FillObject returns for
    ''' the provider's reader.
    ''' </summary>
    Public Function GetSlide(ByVal ModuleId As Integer, ByVal ItemId As Integer) As SlideInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetSlide(ModuleId, ItemId), GetType(SlideInfo)), SlideInfo)
    End Function

    ''' <summary>
    ''' Passes every persisted SlideInfo field except ItemId and RowCount to the provider, in the
    ''' provider's parameter order, and returns the provider's integer result. A new field needs
    ''' adding here, in UpdateSlide and in both export and import.
    ''' </summary>
    Public Function AddSlide(ByVal SlideInfo As SlideInfo) As Integer
        Return DataProvider.Instance().AddSlide(SlideInfo.ModuleId, SlideInfo.IsEnabled, SlideInfo.Locale, SlideInfo.Mode, SlideInfo.ImagePath, SlideInfo.ImageAlt, SlideInfo.ThumbnailPath, SlideInfo.ThumbnailAlt, SlideInfo.Link, SlideInfo.Target, SlideInfo.ShowIntrotext, SlideInfo.Title, SlideInfo.SubTitle, SlideInfo.Description, SlideInfo.ShowContent, SlideInfo.Content, SlideInfo.ShowTooltip, SlideInfo.Tooltip, SlideInfo.Permissions, SlideInfo.Modules, SlideInfo.MediaPlayer, SlideInfo.WrapModules, SlideInfo.StartDate, SlideInfo.EndDate, SlideInfo.BreakLine, SlideInfo.IsSearchable, SlideInfo.SearchSummary, SlideInfo.SortOrder)
    End Function

    ''' <summary>
    ''' Same field list as AddSlide, plus ItemId to identify the row being changed.
    ''' </summary>
    Public Sub UpdateSlide(ByVal SlideInfo As SlideInfo)
        DataProvider.Instance().UpdateSlide(SlideInfo.ModuleId, SlideInfo.ItemId, SlideInfo.IsEnabled, SlideInfo.Locale, SlideInfo.Mode, SlideInfo.ImagePath, SlideInfo.ImageAlt, SlideInfo.ThumbnailPath, SlideInfo.ThumbnailAlt, SlideInfo.Link, SlideInfo.Target, SlideInfo.ShowIntrotext, SlideInfo.Title, SlideInfo.SubTitle, SlideInfo.Description, SlideInfo.ShowContent, SlideInfo.Content, SlideInfo.ShowTooltip, SlideInfo.Tooltip, SlideInfo.Permissions, SlideInfo.Modules, SlideInfo.MediaPlayer, SlideInfo.WrapModules, SlideInfo.StartDate, SlideInfo.EndDate, SlideInfo.BreakLine, SlideInfo.IsSearchable, SlideInfo.SearchSummary, SlideInfo.SortOrder)
    End Sub

    ''' <summary>
    ''' Only ModuleId and ItemId are read from the object; every other field is ignored.
    ''' </summary>
    Public Sub DeleteSlide(ByVal SlideInfo As SlideInfo)
        DataProvider.Instance().DeleteSlide(SlideInfo.ModuleId, SlideInfo.ItemId)
    End Sub

#End Region

#Region " Settings "

    ''' <summary>
    ''' Returns the settings rows of all modules, each mapped to a SliderSettingsInfo.
    ''' </summary>
    Public Function ListSettings() As ArrayList
        Return CBO.FillCollection(DataProvider.Instance().ListSettings(), GetType(SliderSettingsInfo))
    End Function

    ''' <summary>
    ''' ImportModule relies on this returning Nothing when the module has no settings row, and uses
    ''' that to choose between AddSettings and UpdateSettings.
    ''' </summary>
    Public Function GetSettings(ByVal ModuleId As Integer) As SliderSettingsInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetSettings(ModuleId), GetType(SliderSettingsInfo)), SliderSettingsInfo)
    End Function

    ''' <summary>
    ''' Settings travel as a single string per module; any structure inside it is not interpreted
    ''' here.
    ''' </summary>
    Public Sub AddSettings(ByVal ModuleId As Integer, ByVal Settings As String)
        DataProvider.Instance().AddSettings(ModuleId, Settings)
    End Sub

    Public Sub UpdateSettings(ByVal ModuleId As Integer, ByVal Settings As String)
        DataProvider.Instance().UpdateSettings(ModuleId, Settings)
    End Sub

    Public Sub DeleteSettings(ByVal ModuleId As Integer)
        DataProvider.Instance().DeleteSettings(ModuleId)
    End Sub

#End Region

#Region " Upgrade "

    ''' <summary>
    ''' Delegates to a fresh Upgrade instance and returns its result string unchanged.
    ''' </summary>
    Public Function UpgradeModule(ByVal Version As String) As String Implements IUpgradeable.UpgradeModule

        Dim _upgrade As New Upgrade()
        Return _upgrade.UpgradeModule(Version)

    End Function

#End Region

#Region " ISearchable Members "

    ''' <summary>
    ''' Builds one search item for each slide that has IsSearchable set. The indexed text joins the
    ''' title, the HTML-decoded content, the description and the search summary. Slides are listed
    ''' with no locale filter, status 0, a row count of 1000, no random order and expired slides
    ''' included.
    ''' </summary>
    Public Function GetSearchItems(ByVal ModInfo As ModuleInfo) As SearchItemInfoCollection Implements ISearchable.GetSearchItems

        Dim SearchItemCollection As New SearchItemInfoCollection
        Dim objSlides As IList
        Dim objSlideInfo As SlideInfo

        UserLocale = Thread.CurrentThread.CurrentCulture.Name

        objSlides = ListSlides(ModInfo.ModuleID, Null.NullString, 0, 1000, False, True)

        If Not objSlides Is Nothing Then
            For i As Integer = 0 To objSlides.Count - 1
                objSlideInfo = CType(objSlides(i), SlideInfo)
                ' Slides with IsSearchable off are skipped and add nothing to the collection.
                If objSlideInfo.IsSearchable Then
                    Dim SearchItem As SearchItemInfo = Nothing
                    ' A Locale of "all" or "fall" (compared case-insensitively) gets a GUID of
                    ' just "SlideID=<id>". Any other locale is prefixed with "language=<locale>&".
                    ' Example: item 12 with locale "de-DE" gives "language=de-DE&SlideID=12".
                    If Not objSlideInfo.Locale.ToLower = "all" AndAlso Not objSlideInfo.Locale.ToLower = "fall" Then
                        SearchItem = New SearchItemInfo(objSlideInfo.Title, objSlideInfo.Title & " - " & objSlideInfo.SearchSummary, 0, DateTime.Now, ModInfo.ModuleID, objSlideInfo.ItemId.ToString, objSlideInfo.Title & " " & HtmlDecode(objSlideInfo.Content) & " " & objSlideInfo.Description & " " & objSlideInfo.SearchSummary, "language=" & objSlideInfo.Locale & "&SlideID=" & objSlideInfo.ItemId.ToString)
                    Else
                        SearchItem = New SearchItemInfo(objSlideInfo.Title, objSlideInfo.Title & " - " & objSlideInfo.SearchSummary, 0, DateTime.Now, ModInfo.ModuleID, objSlideInfo.ItemId.ToString, objSlideInfo.Title & " " & HtmlDecode(objSlideInfo.Content) & " " & objSlideInfo.Description & " " & objSlideInfo.SearchSummary, "SlideID=" & objSlideInfo.ItemId.ToString)
                    End If

                    SearchItemCollection.Add(SearchItem)
                End If
            Next
        End If

        Return SearchItemCollection
    End Function

#End Region

#Region " IPortable Members "

    Public Function ExportModule(ByVal ModuleID As Integer) As String Implements IPortable.ExportModule

        Dim objSlides As IList
        Dim objSlideInfo As SlideInfo

        ' The writer targets this StringBuilder, indents its output and omits the XML declaration,
        ' so the result is a bare "<Content>" fragment.
        Dim strXML As New StringBuilder()

        Dim settings As New XmlWriterSettings()
        settings.Indent = True
        settings.OmitXmlDeclaration = True

        Dim writer As XmlWriter = XmlWriter.Create(strXML, settings)
        writer.WriteStartElement("Content")

        ' Uses the same listing arguments as GetSearchItems, so disabled and expired slides are
        ' exported too.
        objSlides = ListSlides(ModuleID, Null.NullString, 0, 1000, False, True)

        ' The Slides element is written whenever the list object exists, even if it holds no
        ' slides; import then simply finds no Slide nodes.
        If Not objSlides Is Nothing Then
            writer.WriteStartElement("Slides")
            For i As Integer = 0 To objSlides.Count - 1
                objSlideInfo = CType(objSlides(i), SlideInfo)
                writer.WriteStartElement("Slide")
                ' Booleans are written through ToString as "True" or "False", which ImportModule
                ' converts back with CBool.
                writer.WriteElementString("IsEnabled", objSlideInfo.IsEnabled.ToString())
                writer.WriteElementString("Locale", objSlideInfo.Locale)
                writer.WriteElementString("Mode", objSlideInfo.Mode.ToString())
                writer.WriteElementString("ImagePath", objSlideInfo.ImagePath)
                writer.WriteElementString("ImageAlt", objSlideInfo.ImageAlt)
                writer.WriteElementString("ThumbnailPath", objSlideInfo.ThumbnailPath)
                writer.WriteElementString("ThumbnailAlt", objSlideInfo.ThumbnailAlt)
                writer.WriteElementString("Link", objSlideInfo.Link)
                writer.WriteElementString("Target", objSlideInfo.Target.ToString())
                writer.WriteElementString("ShowIntrotext", objSlideInfo.ShowIntrotext.ToString())
                writer.WriteElementString("Title", objSlideInfo.Title)
                writer.WriteElementString("SubTitle", objSlideInfo.SubTitle)
                writer.WriteElementString("Description", objSlideInfo.Description)
                writer.WriteElementString("ShowContent", objSlideInfo.ShowContent.ToString())
                ' WriteElementString escapes markup in the text, and InnerText on import unescapes
                ' it, so HTML content round-trips as text.
                writer.WriteElementString("Content", objSlideInfo.Content)
                writer.WriteElementString("ShowTooltip", objSlideInfo.ShowTooltip.ToString())
                writer.WriteElementString("Tooltip", objSlideInfo.Tooltip)
                writer.WriteElementString("Permissions", objSlideInfo.Permissions)
                writer.WriteElementString("Modules", objSlideInfo.Modules)
                writer.WriteElementString("MediaPlayer", objSlideInfo.MediaPlayer)
                writer.WriteElementString("WrapModules", objSlideInfo.WrapModules.ToString())
                ' Unset dates are left out rather than written as a sentinel. Minutes are the
                ' finest unit, so seconds are lost on a round trip. The text is written in the
                ' invariant culture, the same pattern ImportModule reads.
                If Not Null.IsNull(objSlideInfo.StartDate) Then writer.WriteElementString("StartDate", String.Format(CultureInfo.InvariantCulture, "{0:MM/dd/yyyy HH:mm}", objSlideInfo.StartDate))
                If Not Null.IsNull(objSlideInfo.EndDate) Then writer.WriteElementString("EndDate", String.Format(CultureInfo.InvariantCulture, "{0:MM/dd/yyyy HH:mm}", objSlideInfo.EndDate))
                ' BreakLine is escaped here like any other text, while import applies an extra
                ' HtmlDecode to it.
                writer.WriteElementString("BreakLine", objSlideInfo.BreakLine)
                writer.WriteElementString("IsSearchable", objSlideInfo.IsSearchable.ToString())
                writer.WriteElementString("SearchSummary", objSlideInfo.SearchSummary)
                writer.WriteElementString("SortOrder", objSlideInfo.SortOrder.ToString())
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
        End If

        ' Settings are written only when the module has a settings row; Style is not exported.
        Dim objSliderSettingsInfo As SliderSettingsInfo = Me.GetSettings(ModuleID)
        If Not objSliderSettingsInfo Is Nothing Then
            writer.WriteStartElement("Settings")
            writer.WriteElementString("Settings", objSliderSettingsInfo.Settings)
            writer.WriteElementString("Template", objSliderSettingsInfo.Template)
            writer.WriteEndElement()
        End If

        writer.WriteEndElement()
        ' Close flushes the writer into the StringBuilder, so it has to come before ToString or
        ' the output may be incomplete.
        writer.Close()

        Return strXML.ToString()
    End Function

    ''' <summary>
    ''' Recreates slides and settings from XML produced by ExportModule. Every Slide node becomes a
    ''' new slide under the target ModuleID, and existing slides are never matched or replaced, so
    ''' importing twice adds the slides twice. Settings are then added, or overwritten if a row
    ''' already exists.
    ''' </summary>
    Public Sub ImportModule(ByVal ModuleID As Integer, ByVal Content As String, ByVal Version As String, ByVal UserId As Integer) Implements IPortable.ImportModule

        Dim objSlideInfo As SlideInfo
        Dim objSlideController As SlideController
        Dim objSliderSettingsInfo As SliderSettingsInfo
        Dim xmlDoc As New XmlDocument()
        ' With no resolver set, LoadXml does not fetch external DTDs or entities that the content
        ' refers to.
        xmlDoc.XmlResolver = Nothing

        xmlDoc.LoadXml(Content)

        For Each xmlSlide As XmlNode In xmlDoc.SelectNodes("/Content/Slides/Slide")
            objSlideInfo = New SlideInfo
            ' The ModuleID from the export is not read; every slide is reassigned to the module
            ' being imported into.
            objSlideInfo.ModuleId = ModuleID
            ' Each field is set only when its name occurs somewhere in the slide's markup. When it
            ' is absent, the SlideInfo default stays, for example IsEnabled True, Locale "all" or
            ' BreakLine "<hr />". The check is a substring search, so a name such as "Content"
            ' also matches inside "ShowContent".
            If xmlSlide.OuterXml.Contains("IsEnabled") Then objSlideInfo.IsEnabled = CBool(xmlSlide.Item("IsEnabled").InnerText)
            If xmlSlide.OuterXml.Contains("Locale") Then objSlideInfo.Locale = xmlSlide.Item("Locale").InnerText
            If xmlSlide.OuterXml.Contains("Mode") Then objSlideInfo.Mode = CInt(xmlSlide.Item("Mode").InnerText)
            If xmlSlide.OuterXml.Contains("ImagePath") Then objSlideInfo.ImagePath = xmlSlide.Item("ImagePath").InnerText
            If xmlSlide.OuterXml.Contains("ImageAlt") Then objSlideInfo.ImageAlt = xmlSlide.Item("ImageAlt").InnerText
            If xmlSlide.OuterXml.Contains("ThumbnailPath") Then objSlideInfo.ThumbnailPath = xmlSlide.Item("ThumbnailPath").InnerText
            If xmlSlide.OuterXml.Contains("ThumbnailAlt") Then objSlideInfo.ThumbnailAlt = xmlSlide.Item("ThumbnailAlt").InnerText
            If xmlSlide.OuterXml.Contains("Link") Then objSlideInfo.Link = xmlSlide.Item("Link").InnerText
            If xmlSlide.OuterXml.Contains("Target") Then objSlideInfo.Target = CBool(xmlSlide.Item("Target").InnerText)
            If xmlSlide.OuterXml.Contains("ShowIntrotext") Then objSlideInfo.ShowIntrotext = CBool(xmlSlide.Item("ShowIntrotext").InnerText)
            If xmlSlide.OuterXml.Contains("Title") Then objSlideInfo.Title = xmlSlide.Item("Title").InnerText
            If xmlSlide.OuterXml.Contains("SubTitle") Then objSlideInfo.SubTitle = xmlSlide.Item("SubTitle").InnerText
            If xmlSlide.OuterXml.Contains("Description") Then objSlideInfo.Description = xmlSlide.Item("Description").InnerText
            If xmlSlide.OuterXml.Contains("ShowContent") Then objSlideInfo.ShowContent = CBool(xmlSlide.Item("ShowContent").InnerText)
            If xmlSlide.OuterXml.Contains("Content") Then objSlideInfo.Content = xmlSlide.Item("Content").InnerText
            If xmlSlide.OuterXml.Contains("ShowTooltip") Then objSlideInfo.ShowTooltip = CBool(xmlSlide.Item("ShowTooltip").InnerText)
            If xmlSlide.OuterXml.Contains("Tooltip") Then objSlideInfo.Tooltip = xmlSlide.Item("Tooltip").InnerText
            If xmlSlide.OuterXml.Contains("Permissions") Then objSlideInfo.Permissions = xmlSlide.Item("Permissions").InnerText
            ' Assigning Modules also rebuilds the slide's iModules list through SlideInfo's
            ' setter.
            If xmlSlide.OuterXml.Contains("Modules") Then objSlideInfo.Modules = xmlSlide.Item("Modules").InnerText
            If xmlSlide.OuterXml.Contains("MediaPlayer") Then objSlideInfo.MediaPlayer = xmlSlide.Item("MediaPlayer").InnerText
            If xmlSlide.OuterXml.Contains("WrapModules") Then objSlideInfo.WrapModules = CBool(xmlSlide.Item("WrapModules").InnerText)
            If xmlSlide.OuterXml.Contains("StartDate") Then
                ' A new DateTimeFormatInfo is culture-independent, so text such as "03/04/2024
                ' 10:30" is read month first, matching the invariant format ExportModule writes.
                Dim dtfInfo As New DateTimeFormatInfo()
                dtfInfo.FullDateTimePattern = "MM/dd/yyyy HH:mm"
                objSlideInfo.StartDate = DateTime.Parse(xmlSlide.Item("StartDate").InnerText, dtfInfo)
            End If
            If xmlSlide.OuterXml.Contains("EndDate") Then
                Dim dtfInfo As New DateTimeFormatInfo()
                dtfInfo.FullDateTimePattern = "MM/dd/yyyy HH:mm"
                objSlideInfo.EndDate = DateTime.Parse(xmlSlide.Item("EndDate").InnerText, dtfInfo)
            End If
            ' The text is HTML-decoded after the XML parser has already unescaped it.
            If xmlSlide.OuterXml.Contains("BreakLine") Then objSlideInfo.BreakLine = HtmlDecode(xmlSlide.Item("BreakLine").InnerText)
            If xmlSlide.OuterXml.Contains("IsSearchable") Then objSlideInfo.IsSearchable = CBool(xmlSlide.Item("IsSearchable").InnerText)
            If xmlSlide.OuterXml.Contains("SearchSummary") Then objSlideInfo.SearchSummary = xmlSlide.Item("SearchSummary").InnerText
            If xmlSlide.OuterXml.Contains("SortOrder") Then objSlideInfo.SortOrder = CInt(xmlSlide.Item("SortOrder").InnerText)

            ' Each slide is saved as soon as it is built, so if a later node throws, the earlier
            ' slides stay saved.
            AddSlide(objSlideInfo)
        Next

        ' import settings
        Dim xmlSettingDoc As New XmlDocument()
        xmlSettingDoc.XmlResolver = Nothing
        ' The same content is parsed a second time, independently of xmlDoc, to read the settings.
        xmlSettingDoc.LoadXml(Content)

        ' import settings
        Dim xmlSetting_Settings As XmlNode = xmlSettingDoc.SelectSingleNode("/Content/Settings/Settings")
        Dim strSettings As String = ""

        ' If no Settings node exists, strSettings stays "" and that empty string is still saved
        ' below.
        If Not xmlSetting_Settings Is Nothing AndAlso xmlSetting_Settings.OuterXml.Contains("Settings") Then strSettings = HtmlDecode(xmlSetting_Settings.InnerText)

        'import template
        Dim xmlSetting_Template As XmlNode = xmlSettingDoc.SelectSingleNode("/Content/Settings/Template")

        objSlideController = New SlideController
        objSliderSettingsInfo = objSlideController.GetSettings(ModuleID)

        ' An existing settings row is overwritten and a missing one is created, so after import
        ' the module always holds exactly the imported settings string.
        If Not objSliderSettingsInfo Is Nothing Then
            objSlideController.UpdateSettings(ModuleID, strSettings)
        Else
            objSlideController.AddSettings(ModuleID, strSettings)
        End If

    End Sub

#End Region

#End Region

End Class
