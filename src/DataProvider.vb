' Defines the abstract data layer for slides and per-module settings. The shared constructor makes
' one concrete provider through DotNetNuke's reflection factory, keyed by "data" and the module
' namespace. It keeps that provider in a shared field, and Instance hands it out. The class is
' MustInherit, so callers reach the data only through Instance, and a concrete subclass must
' override every slide and settings member.
Imports DotNetNuke
Imports DotNetNuke.Framework.Providers
Imports System.Data

Public MustInherit Class DataProvider

#Region " Shared/Static Methods "

    ' singleton reference to the instantiated object 
    Private Shared objProvider As DataProvider = Nothing

    ' constructor
    Shared Sub New()
        ' The shared constructor runs once, before the first use of the class. If provider
        ' creation throws here, every later use of DataProvider fails with a
        ' TypeInitializationException.
        CreateProvider()
    End Sub

    ' dynamically create provider
    Private Shared Sub CreateProvider()
        ' CType throws if the created object does not derive from DataProvider, so the configured
        ' concrete class must inherit it.
        objProvider = CType(Framework.Reflection.CreateObject("data", "DotNetNuke.Modules.DreamSlider", ""), DataProvider)
    End Sub

    ' return the provider
    Public Shared Shadows Function Instance() As DataProvider
        ' Every call returns the same shared object, so implementations must tolerate concurrent
        ' use across requests.
        Return objProvider
    End Function

#End Region

#Region " Abstract methods "

#Region " Slides "

    ''' <summary>
    ''' The caller receives an open IDataReader and must close it. How the filter and row arguments
    ''' are applied is up to the implementation.
    ''' </summary>
    Public MustOverride Function ListSlides(ByVal ModuleId As Integer, ByVal Locale As String, ByVal LocaleStatus As Integer, ByVal RowCount As Integer, ByVal IsRandom As Boolean, ByVal IncludeExpired As Boolean) As IDataReader
    Public MustOverride Function GetSlide(ByVal ModuleId As Integer, ByVal ItemId As Integer) As IDataReader
    Public MustOverride Function AddSlide(ByVal ModuleId As Integer, ByVal IsEnabled As Boolean, ByVal Locale As String, ByVal Mode As Integer, ByVal ImagePath As String, ByVal ImageAlt As String, ByVal ThumbnailPath As String, ByVal ThumbnailAlt As String, ByVal Link As String, ByVal Target As Boolean, ByVal ShowIntrotext As Boolean, ByVal Title As String, ByVal SubTitle As String, ByVal Description As String, ByVal ShowContent As Boolean, ByVal Content As String, ByVal ShowTooltip As Boolean, ByVal Tooltip As String, ByVal Permissions As String, ByVal Modules As String, ByVal MediaPlayer As String, ByVal WrapModules As Boolean, ByVal StartDate As Date, ByVal EndDate As Date, ByVal BreakLine As String, ByVal IsSearchable As Boolean, ByVal SearchSummary As String, ByVal SortOrder As Integer) As Integer
    ''' <summary>
    ''' This takes the same field list as AddSlide plus ItemID, so adding a slide field means
    ''' changing both signatures and every override.
    ''' </summary>
    Public MustOverride Sub UpdateSlide(ByVal ModuleId As Integer, ByVal ItemID As Integer, ByVal IsEnabled As Boolean, ByVal Locale As String, ByVal Mode As Integer, ByVal ImagePath As String, ByVal ImageAlt As String, ByVal ThumbnailPath As String, ByVal ThumbnailAlt As String, ByVal Link As String, ByVal Target As Boolean, ByVal ShowIntrotext As Boolean, ByVal Title As String, ByVal SubTitle As String, ByVal Description As String, ByVal ShowContent As Boolean, ByVal Content As String, ByVal ShowTooltip As Boolean, ByVal Tooltip As String, ByVal Permissions As String, ByVal Modules As String, ByVal MediaPlayer As String, ByVal WrapModules As Boolean, ByVal StartDate As Date, ByVal EndDate As Date, ByVal BreakLine As String, ByVal IsSearchable As Boolean, ByVal SearchSummary As String, ByVal SortOrder As Integer)
    Public MustOverride Sub DeleteSlide(ByVal ModuleId As Integer, ByVal ItemId As Integer)

#End Region

#Region " Settings "

    ''' <summary>
    ''' Settings are stored as one string per module, and ListSettings returns them for all modules
    ''' without a module filter.
    ''' </summary>
    Public MustOverride Function ListSettings() As IDataReader
    Public MustOverride Function GetSettings(ByVal ModuleId As Integer) As IDataReader
    Public MustOverride Sub AddSettings(ByVal ModuleId As Integer, ByVal Settings As String)
    Public MustOverride Sub UpdateSettings(ByVal ModuleId As Integer, ByVal Settings As String)
    Public MustOverride Sub DeleteSettings(ByVal ModuleId As Integer)

#End Region

#End Region

End Class
