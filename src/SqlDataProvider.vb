' Maps the module's slide and settings operations onto SQL Server stored procedures through
' SqlHelper. The constructor reads the default data provider's configuration once and fixes the
' connection string, object qualifier and database owner. Every data method then builds its
' procedure name as owner, qualifier, "DreamSlider_" and an operation name, and passes its
' arguments by position. Read methods return open data readers, write methods run non-queries, and
' AddSlide returns a scalar.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Framework.Providers

Imports Microsoft.ApplicationBlocks.Data

Public Class SqlDataProvider
    Inherits DataProvider

#Region " Private Members "

    Private Const ProviderType As String = "data"
    ''' <summary>
    ''' Prefix shared by this module's stored procedures; in each name it comes after the object
    ''' qualifier.
    ''' </summary>
    Private Const ModuleQualifier As String = "DreamSlider_"

    ''' <summary>
    ''' Initialised before the constructor body runs, which needs it to find the default provider.
    ''' </summary>
    Private _providerConfiguration As ProviderConfiguration = ProviderConfiguration.GetProviderConfiguration(ProviderType)
    Private _connectionString As String
    Private _providerPath As String
    Private _objectQualifier As String
    Private _databaseOwner As String

#End Region

#Region " Constructors "

    Public Sub New()

        ' Read the configuration specific information for this provider
        Dim objProvider As Provider = CType(_providerConfiguration.Providers(_providerConfiguration.DefaultProvider), Provider)

        ' Read the attributes for this provider

        'Get Connection string from web.config
        _connectionString = Config.GetConnectionString()

        ' A non-empty platform connection string takes precedence; the provider's own
        ' connectionString attribute is used only when that string is empty.
        If _connectionString = "" Then
            ' Use connection string specified in provider
            _connectionString = objProvider.Attributes("connectionString")
        End If

        _providerPath = objProvider.Attributes("providerPath")

        _objectQualifier = objProvider.Attributes("objectQualifier")
        ' Normalises the qualifier so it can be joined directly: "dnn" becomes "dnn_", "dnn_"
        ' stays as it is, and an empty value adds no prefix.
        If _objectQualifier <> "" And _objectQualifier.EndsWith("_") = False Then
            _objectQualifier += "_"
        End If

        _databaseOwner = objProvider.Attributes("databaseOwner")
        ' Same rule for the owner with a dot: "dbo" becomes "dbo.", so a name reads
        ' "dbo.dnn_DreamSlider_...". An empty owner leaves the name without a schema.
        If _databaseOwner <> "" And _databaseOwner.EndsWith(".") = False Then
            _databaseOwner += "."
        End If

    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property ConnectionString() As String
        Get
            Return _connectionString
        End Get
    End Property

    Public ReadOnly Property ProviderPath() As String
        Get
            Return _providerPath
        End Get
    End Property

    Public ReadOnly Property ObjectQualifier() As String
        Get
            Return _objectQualifier
        End Get
    End Property

    Public ReadOnly Property DatabaseOwner() As String
        Get
            Return _databaseOwner
        End Get
    End Property

#End Region

#Region " Helpers "

    ''' <summary>
    ''' Joins owner, qualifier, module prefix and name, e.g. "dbo." &amp; "dnn_" &amp;
    ''' "DreamSlider_" &amp; "Slides_GetSlide"; the data methods below build the same string inline.
    ''' </summary>
    Private Function GetFullyQualifiedName(ByVal name As String) As String
        Return DatabaseOwner & ObjectQualifier & ModuleQualifier & name
    End Function

    ''' <summary>
    ''' Null.GetNull replaces the platform's null marker for the field's type with DBNull.Value, so
    ''' an unset date reaches the procedure as SQL NULL instead of a sentinel date.
    ''' </summary>
    Private Function GetNull(ByVal Field As Object) As Object
        Return Null.GetNull(Field, DBNull.Value)
    End Function

#End Region

#Region " Slides Methods "

    ''' <summary>
    ''' SqlHelper assigns the trailing values to the procedure's parameters by position, so their
    ''' order here must follow the procedure's declaration. The returned reader keeps its connection
    ''' open until the caller closes it.
    ''' </summary>
    Public Overrides Function ListSlides(ByVal ModuleId As Integer, ByVal Locale As String, ByVal LocaleStatus As Integer, ByVal RowCount As Integer, ByVal IsRandom As Boolean, ByVal IncludeExpired As Boolean) As IDataReader
        Return CType(SqlHelper.ExecuteReader(ConnectionString, _databaseOwner & _objectQualifier & "DreamSlider_Slides_ListSlides", ModuleId, Locale, LocaleStatus, RowCount, IsRandom, IncludeExpired), IDataReader)
    End Function

    Public Overrides Function GetSlide(ByVal ModuleId As Integer, ByVal ItemId As Integer) As IDataReader
        Return CType(SqlHelper.ExecuteReader(ConnectionString, _databaseOwner & _objectQualifier & "DreamSlider_Slides_GetSlide", ModuleId, ItemId), IDataReader)
    End Function

    Public Overrides Function AddSlide(ByVal ModuleId As Integer, ByVal IsEnabled As Boolean, ByVal Locale As String, ByVal Mode As Integer, ByVal ImagePath As String, ByVal ImageAlt As String, ByVal ThumbnailPath As String, ByVal ThumbnailAlt As String, ByVal Link As String, ByVal Target As Boolean, ByVal ShowIntrotext As Boolean, ByVal Title As String, ByVal SubTitle As String, ByVal Description As String, ByVal ShowContent As Boolean, ByVal Content As String, ByVal ShowTooltip As Boolean, ByVal Tooltip As String, ByVal Permissions As String, ByVal Modules As String, ByVal MediaPlayer As String, ByVal WrapModules As Boolean, ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal BreakLine As String, ByVal IsSearchable As Boolean, ByVal SearchSummary As String, ByVal SortOrder As Integer) As Integer

        ' ExecuteScalar yields the first column of the first row the procedure returns, cast to
        ' Integer. StartDate and EndDate go through GetNull so unset dates are stored as NULL.
        Return CType(SqlHelper.ExecuteScalar(ConnectionString, _databaseOwner & _objectQualifier & "DreamSlider_Slides_AddSlide", ModuleId, IsEnabled, Locale, Mode, ImagePath, ImageAlt, ThumbnailPath, ThumbnailAlt, Link, Target, ShowIntrotext, Title, SubTitle, Description, ShowContent, Content, ShowTooltip, Tooltip, Permissions, Modules, MediaPlayer, WrapModules, GetNull(StartDate), GetNull(EndDate), BreakLine, IsSearchable, SearchSummary, SortOrder), Integer)

    End Function

    Public Overrides Sub UpdateSlide(ByVal ModuleId As Integer, ByVal ItemId As Integer, ByVal IsEnabled As Boolean, ByVal Locale As String, ByVal Mode As Integer, ByVal ImagePath As String, ByVal ImageAlt As String, ByVal ThumbnailPath As String, ByVal ThumbnailAlt As String, ByVal Link As String, ByVal Target As Boolean, ByVal ShowIntrotext As Boolean, ByVal Title As String, ByVal SubTitle As String, ByVal Description As String, ByVal ShowContent As Boolean, ByVal Content As String, ByVal ShowTooltip As Boolean, ByVal Tooltip As String, ByVal Permissions As String, ByVal Modules As String, ByVal MediaPlayer As String, ByVal WrapModules As Boolean, ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal BreakLine As String, ByVal IsSearchable As Boolean, ByVal SearchSummary As String, ByVal SortOrder As Integer)

        ' Uses the same positional list as AddSlide, with ItemId inserted after ModuleId. Adding
        ' or reordering a slide field means changing both calls and both procedures to match.
        SqlHelper.ExecuteNonQuery(ConnectionString, _databaseOwner & _objectQualifier & "DreamSlider_Slides_UpdateSlide", ModuleId, ItemId, IsEnabled, Locale, Mode, ImagePath, ImageAlt, ThumbnailPath, ThumbnailAlt, Link, Target, ShowIntrotext, Title, SubTitle, Description, ShowContent, Content, ShowTooltip, Tooltip, Permissions, Modules, MediaPlayer, WrapModules, GetNull(StartDate), GetNull(EndDate), BreakLine, IsSearchable, SearchSummary, SortOrder)

    End Sub

    Public Overrides Sub DeleteSlide(ByVal ModuleId As Integer, ByVal ItemId As Integer)

        ' The delete is keyed by both ModuleId and ItemId.
        SqlHelper.ExecuteNonQuery(ConnectionString, _databaseOwner & _objectQualifier & "DreamSlider_Slides_DeleteSlide", ModuleId, ItemId)

    End Sub

#End Region

#Region " Settings Methods "

    Public Overrides Function ListSettings() As IDataReader
        ' Called with no arguments, unlike the other settings methods, which all pass a ModuleId.
        Return CType(SqlHelper.ExecuteReader(ConnectionString, _databaseOwner & _objectQualifier & "DreamSlider_Settings_ListSettings"), IDataReader)
    End Function

    Public Overrides Function GetSettings(ByVal ModuleId As Integer) As IDataReader
        Return CType(SqlHelper.ExecuteReader(ConnectionString, _databaseOwner & _objectQualifier & "DreamSlider_Settings_GetSettings", ModuleId), IDataReader)
    End Function

    ''' <summary>
    ''' Settings travels as one string value; this layer does not look inside it.
    ''' </summary>
    Public Overrides Sub AddSettings(ByVal ModuleId As Integer, ByVal Settings As String)
        SqlHelper.ExecuteNonQuery(ConnectionString, _databaseOwner & _objectQualifier & "DreamSlider_Settings_AddSettings", ModuleId, Settings)
    End Sub

    Public Overrides Sub UpdateSettings(ByVal ModuleId As Integer, ByVal Settings As String)
        SqlHelper.ExecuteNonQuery(ConnectionString, _databaseOwner & _objectQualifier & "DreamSlider_Settings_UpdateSettings", ModuleId, Settings)
    End Sub

    Public Overrides Sub DeleteSettings(ByVal ModuleId As Integer)
        SqlHelper.ExecuteNonQuery(ConnectionString, _databaseOwner & _objectQualifier & "DreamSlider_Settings_DeleteSettings", ModuleId)
    End Sub

#End Region

End Class
