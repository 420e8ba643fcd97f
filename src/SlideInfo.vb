' Holds the slide module's data objects: SlideInfo for one slide row, iModule for a module
' reference embedded in a slide, SliderSettingsInfo for a module's settings row, and TemplateInfo
' for template metadata. SlideController fills SlideInfo and SliderSettingsInfo through CBO, reads
' their properties to build provider calls, and writes and reads them in export and import. The
' only behaviour beyond plain storage is on SlideInfo: some getters normalise values on read, and
' setting Modules parses its XML into the iModules list. SlideController.iModuleSerializer
' produces that XML, so the two element layouts must stay in step.
Imports System.Collections.Generic
Imports System.Xml

Public Class SlideInfo
    Private _ModuleID As Integer
    Private _ItemID As Integer
    ''' <summary>
    ''' A new SlideInfo starts enabled, with Locale "all" and Mode 0. SlideController.ImportModule
    ''' keeps these defaults for any field missing from a slide's XML.
    ''' </summary>
    Private _IsEnabled As Boolean = True
    ''' <summary>
    ''' "all" is one of the two locale values for which GetSearchItems leaves the language part out
    ''' of a search item's GUID.
    ''' </summary>
    Private _Locale As String = "all"
    Private _Mode As Integer = 0
    Private _ImagePath As String
    Private _ImageAlt As String
    Private _ThumbnailPath As String
    Private _ThumbnailAlt As String
    Private _Link As String
    Private _Target As Boolean = False
    Private _ShowIntrotext As Boolean = True
    Private _Title As String
    Private _SubTitle As String
    Private _Description As String
    Private _ShowContent As Boolean = False
    Private _Content As String
    Private _ShowTooltip As Boolean = False
    Private _Tooltip As String
    Private _Permissions As String
    Private _Modules As String
    Private _MediaPlayer As String
    Private _WrapModules As Boolean = False
    ''' <summary>
    ''' Left unset, both dates keep Date's default value. ExportModule writes a date only when
    ''' Null.IsNull does not report it as null.
    ''' </summary>
    Private _StartDate As Date
    Private _EndDate As Date
    ''' <summary>
    ''' The default break line is the literal markup "&lt;hr /&gt;".
    ''' </summary>
    Private _BreakLine As String = "<hr />"
    ''' <summary>
    ''' Slides are excluded from search unless this is turned on, because GetSearchItems skips any
    ''' slide without it.
    ''' </summary>
    Private _IsSearchable As Boolean = False
    Private _SearchSummary As String
    Private _SortOrder As Integer
    ''' <summary>
    ''' RowCount is not sent by AddSlide or UpdateSlide, nor exported; it is only filled when a
    ''' result set supplies it.
    ''' </summary>
    Private _RowCount As Integer
    ''' <summary>
    ''' Created with the object, so iModules is never Nothing unless a caller assigns Nothing
    ''' through the iModules setter.
    ''' </summary>
    Private _iModules As New List(Of iModule)

    Public Property ModuleId() As Integer
        Get
            Return _ModuleID
        End Get
        Set(ByVal Value As Integer)
            _ModuleID = Value
        End Set
    End Property

    Public Property ItemId() As Integer
        Get
            Return _ItemID
        End Get
        Set(ByVal Value As Integer)
            _ItemID = Value
        End Set
    End Property

    Public Property IsEnabled() As Boolean
        Get
            If CStr(_IsEnabled) = "" Then
                _IsEnabled = False
            End If
            Return _IsEnabled
        End Get
        Set(ByVal Value As Boolean)
            _IsEnabled = Value
        End Set
    End Property

    Public Property Locale() As String
        Get
            Return _Locale
        End Get
        Set(ByVal Value As String)
            _Locale = Value
        End Set
    End Property

    ''' <summary>
    ''' A stored Mode of -1 is read back as 0, and the getter also writes the 0 back into the field.
    ''' Example: setting Mode to -1 and then reading it returns 0, and so does every later read. Any
    ''' other value, including 2, is returned as stored.
    ''' </summary>
    Public Property Mode() As Integer
        Get
            If _Mode = -1 Then
                _Mode = 0
            End If
            Return _Mode
        End Get
        Set(ByVal Value As Integer)
            _Mode = Value
        End Set
    End Property

    Public Property ImagePath() As String
        Get
            Return _ImagePath
        End Get
        Set(ByVal Value As String)
            _ImagePath = Value
        End Set
    End Property

    Public Property ImageAlt() As String
        Get
            Return _ImageAlt
        End Get
        Set(ByVal Value As String)
            _ImageAlt = Value
        End Set
    End Property

    Public Property ThumbnailPath() As String
        Get
            Return _ThumbnailPath
        End Get
        Set(ByVal Value As String)
            _ThumbnailPath = Value
        End Set
    End Property

    Public Property ThumbnailAlt() As String
        Get
            Return _ThumbnailAlt
        End Get
        Set(ByVal Value As String)
            _ThumbnailAlt = Value
        End Set
    End Property

    Public Property Link() As String
        Get
            Return _Link
        End Get
        Set(ByVal Value As String)
            _Link = Value
        End Set
    End Property

    Public Property Target() As Boolean
        Get
            If CStr(_Target) = "" Then
                _Target = False
            End If
            Return _Target
        End Get
        Set(ByVal Value As Boolean)
            _Target = Value
        End Set
    End Property

    Public Property ShowIntrotext() As Boolean
        Get
            If CStr(_ShowIntrotext) = "" Then
                _ShowIntrotext = False
            End If
            Return _ShowIntrotext
        End Get
        Set(ByVal Value As Boolean)
            _ShowIntrotext = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property

    Public Property SubTitle() As String
        Get
            Return _SubTitle
        End Get
        Set(ByVal Value As String)
            _SubTitle = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property ShowContent() As Boolean
        Get
            If CStr(_ShowContent) = "" Then
                _ShowContent = False
            End If
            Return _ShowContent
        End Get
        Set(ByVal Value As Boolean)
            _ShowContent = Value
        End Set
    End Property

    Public Property Content() As String
        Get
            Return _Content
        End Get
        Set(ByVal Value As String)
            _Content = Value
        End Set
    End Property

    Public Property ShowTooltip() As Boolean
        Get
            If CStr(_ShowTooltip) = "" Then
                _ShowTooltip = False
            End If
            Return _ShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            _ShowTooltip = Value
        End Set
    End Property

    Public Property Tooltip() As String
        Get
            Return _Tooltip
        End Get
        Set(ByVal Value As String)
            _Tooltip = Value
        End Set
    End Property

    Public Property Permissions() As String
        Get
            Return _Permissions
        End Get
        Set(ByVal Value As String)
            _Permissions = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the raw XML string and rebuilds iModules from it. The list is cleared first because
    ''' XmlDeserializer only appends; without the Clear, each assignment would add another copy of
    ''' the modules. Assigning Nothing or "" therefore leaves an empty list.
    ''' </summary>
    Public Property Modules() As String
        Get
            Return _Modules
        End Get
        Set(ByVal Value As String)
            _Modules = Value

            _iModules.Clear()
            XmlDeserializer(Value)
        End Set
    End Property

    Public Property MediaPlayer() As String
        Get
            Return _MediaPlayer
        End Get
        Set(ByVal Value As String)
            _MediaPlayer = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning this list does not update the Modules string. The string catches up only when a
    ''' caller sets Modules, for example from SlideController.iModuleSerializer.
    ''' </summary>
    Public Property iModules() As List(Of iModule)
        Get
            Return _iModules
        End Get
        Set(ByVal Value As List(Of iModule))
            _iModules = Value
        End Set
    End Property

    Public Property WrapModules() As Boolean
        Get
            If CStr(_WrapModules) = "" Then
                _WrapModules = False
            End If
            Return _WrapModules
        End Get
        Set(ByVal Value As Boolean)
            _WrapModules = Value
        End Set
    End Property

    Public Property StartDate() As Date
        Get
            Return _StartDate
        End Get
        Set(ByVal Value As Date)
            _StartDate = Value
        End Set
    End Property

    Public Property EndDate() As Date
        Get
            Return _EndDate
        End Get
        Set(ByVal Value As Date)
            _EndDate = Value
        End Set
    End Property

    Public Property BreakLine() As String
        Get
            Return _BreakLine
        End Get
        Set(ByVal Value As String)
            _BreakLine = Value
        End Set
    End Property

    Public Property IsSearchable() As Boolean
        Get
            Return _IsSearchable
        End Get
        Set(ByVal Value As Boolean)
            _IsSearchable = Value
        End Set
    End Property

    Public Property SearchSummary() As String
        Get
            Return _SearchSummary
        End Get
        Set(ByVal Value As String)
            _SearchSummary = Value
        End Set
    End Property

    Public Property SortOrder() As Integer
        Get
            Return _SortOrder
        End Get
        Set(ByVal Value As Integer)
            _SortOrder = Value
        End Set
    End Property

    Public Property RowCount() As Integer
        Get
            Return _RowCount
        End Get
        Set(ByVal Value As Integer)
            _RowCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Appends one iModule to _iModules for each child of the iModules node in Data, using
    ''' Globals.GetContent to reach that node. Nothing is appended when Data is Nothing, empty or
    ''' lacks the text "iModules". Each child field is read only if its name occurs in that child's
    ''' markup; otherwise it keeps the iModule default of 0 or Nothing. ModuleId and TabId go
    ''' through CInt, so non-numeric text makes the Modules setter throw.
    ''' </summary>
    Private Sub XmlDeserializer(ByVal Data As String)
        Dim objiModuleInfo As iModule
        Dim objModule As XmlNode

        If Not String.IsNullOrEmpty(Data) Then
            If Data.Contains("iModules") Then
                Dim objNode As XmlNode = Common.Globals.GetContent(Data, "iModules")
                ' Each child node of iModules produces exactly one entry, in document order,
                ' including a child whose fields are all missing.
                For Each objModule In objNode
                    objiModuleInfo = New iModule
                    ' The presence checks use substring matching, so they find names anywhere in
                    ' the child's markup, including inside text.
                    If objModule.OuterXml.Contains("TagName") Then objiModuleInfo.TagName = objModule.Item("TagName").InnerText
                    If objModule.OuterXml.Contains("ModuleTitle") Then objiModuleInfo.ModuleTitle = objModule.Item("ModuleTitle").InnerText
                    If objModule.OuterXml.Contains("ModuleId") Then objiModuleInfo.ModuleId = CInt(objModule.Item("ModuleId").InnerText)
                    If objModule.OuterXml.Contains("TabId") Then objiModuleInfo.TabId = CInt(objModule.Item("TabId").InnerText)
                    _iModules.Add(objiModuleInfo)
                Next
            End If
        End If
    End Sub

End Class

''' <summary>
''' A reference to a module placed on a tab, stored inside a slide's Modules XML. Its four fields
''' match the child elements that iModuleSerializer writes and XmlDeserializer reads.
''' </summary>
Public Class iModule
    Private _ModuleId As Integer
    Private _TabId As Integer
    Private _TagName As String
    Private _ModuleTitle As String

    ''' <summary>
    ''' XmlDeserializer creates instances through this constructor and then sets fields one at a
    ''' time.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Leaves TagName as Nothing, so serializing such an entry writes an empty TagName element.
    ''' </summary>
    Public Sub New(ByVal ModuleId As Integer, ByVal TabId As Integer, ByVal ModuleTitle As String)
        _ModuleId = ModuleId
        _TabId = TabId
        _ModuleTitle = ModuleTitle
    End Sub

    Public Property TagName() As String
        Get
            Return _TagName
        End Get
        Set(ByVal Value As String)
            _TagName = Value
        End Set
    End Property

    Public Property ModuleTitle() As String
        Get
            Return _ModuleTitle
        End Get
        Set(ByVal Value As String)
            _ModuleTitle = Value
        End Set
    End Property

    Public Property ModuleId() As Integer
        Get
            Return _ModuleId
        End Get
        Set(ByVal Value As Integer)
            _ModuleId = Value
        End Set
    End Property

    Public Property TabId() As Integer
        Get
            Return _TabId
        End Get
        Set(ByVal Value As Integer)
            _TabId = Value
        End Set
    End Property
End Class

''' <summary>
''' One settings row per module, filled by SlideController.GetSettings. Export and import carry only
''' Settings and Template, so Style is not part of the exported XML.
''' </summary>
Public Class SliderSettingsInfo
    Private _ModuleID As Integer
    Private _Settings As String
    Private _Template As String
    Private _Style As String

    Public Property ModuleId() As Integer
        Get
            Return _ModuleID
        End Get
        Set(ByVal Value As Integer)
            _ModuleID = Value
        End Set
    End Property

    ''' <summary>
    ''' An opaque string for the controller; SlideController saves it as given and does not parse
    ''' it.
    ''' </summary>
    Public Property Settings() As String
        Get
            Return _Settings
        End Get
        Set(ByVal Value As String)
            _Settings = Value
        End Set
    End Property

    ''' <summary>
    ''' Written by ExportModule alongside Settings; the value ImportModule saves is only the
    ''' Settings string.
    ''' </summary>
    Public Property Template() As String
        Get
            Return _Template
        End Get
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    Public Property Style() As String
        Get
            Return _Style
        End Get
        Set(ByVal Value As String)
            _Style = Value
        End Set
    End Property

End Class

''' <summary>
''' Plain descriptive metadata for a template, with every field held as a string.
''' </summary>
Public Class TemplateInfo
    Private _TemplateName As String
    Private _ReleaseDate As String
    Private _Screenshot As String
    Private _Description As String
    Private _Author As String
    Private _Category As String
    Private _Email As String

    Public Property TemplateName() As String
        Get
            Return _TemplateName
        End Get
        Set(ByVal Value As String)
            _TemplateName = Value
        End Set
    End Property

    ''' <summary>
    ''' The release date is kept as text and never parsed here, so no date format is enforced.
    ''' </summary>
    Public Property ReleaseDate() As String
        Get
            Return _ReleaseDate
        End Get
        Set(ByVal Value As String)
            _ReleaseDate = Value
        End Set
    End Property

    Public Property Screenshot() As String
        Get
            Return _Screenshot
        End Get
        Set(ByVal Value As String)
            _Screenshot = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property Author() As String
        Get
            Return _Author
        End Get
        Set(ByVal Value As String)
            _Author = Value
        End Set
    End Property

    Public Property Category() As String
        Get
            Return _Category
        End Get
        Set(ByVal Value As String)
            _Category = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
        End Set
    End Property

End Class
