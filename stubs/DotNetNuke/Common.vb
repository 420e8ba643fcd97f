' Stand-in for DotNetNuke.Common: URLs, paths and the small utilities the module calls.
Imports System.Reflection
Imports DotNetNuke.Entities.Portals

Namespace DotNetNuke.Common
    Public Module Globals
        Public ReadOnly Property ApplicationPath As String
            Get
                If HttpContext.Current Is Nothing Then Return ""
                Return HttpContext.Current.Request.ApplicationPath.TrimEnd("/"c)
            End Get
        End Property

        Public ReadOnly Property ApplicationMapPath As String
            Get
                If HttpContext.Current IsNot Nothing Then Return HttpRuntime.AppDomainAppPath.TrimEnd("/"c, "\"c)
                Return If(ConfigurationManager.AppSettings("ApplicationMapPath"), AppDomain.CurrentDomain.BaseDirectory).TrimEnd("/"c, "\"c)
            End Get
        End Property

        Public Function NavigateURL() As String
            Return NavigateURL(PortalController.GetCurrentPortalSettings().ActiveTab.TabID)
        End Function

        Public Function NavigateURL(ByVal TabID As Integer) As String
            Return NavigateURL(TabID, "")
        End Function

        Public Function NavigateURL(ByVal TabID As Integer, ByVal ControlKey As String, ByVal ParamArray AdditionalParameters As String()) As String
            ' This stub always builds a plain Default.aspx query string, unlike DotNetNuke, which
            ' passes the URL through its friendly URL provider.
            Dim url As String = ApplicationPath & "/Default.aspx?tabid=" & TabID
            If ControlKey <> "" Then url &= "&ctl=" & ControlKey
            For Each p As String In AdditionalParameters
                If p <> "" Then url &= "&" & p
            Next
            Return url
        End Function

        Public Function AddHTTP(ByVal strURL As String) As String
            If strURL <> "" AndAlso Not strURL.Contains("://") AndAlso Not strURL.StartsWith("mailto:") Then strURL = "http://" & strURL
            Return strURL
        End Function

        Public Function GetDomainName(ByVal Request As HttpRequest) As String
            Return Request.Url.Authority & ApplicationPath
        End Function

        ''' <summary>Loads the XML content and returns the node at the given path.</summary>
        Public Function GetContent(ByVal Content As String, ByVal ContentType As String) As XmlNode
            Dim doc As New XmlDocument
            doc.LoadXml(Content)
            If ContentType = "" Then Return doc.DocumentElement
            Return doc.SelectSingleNode(ContentType)
        End Function
    End Module
End Namespace

Namespace DotNetNuke.Common.Utilities
    Public Class Null
        Public Shared ReadOnly Property NullString As String
            Get
                Return ""
            End Get
        End Property
        Public Shared ReadOnly Property NullInteger As Integer
            Get
                Return -1
            End Get
        End Property
        Public Shared ReadOnly Property NullDate As Date
            Get
                Return Date.MinValue
            End Get
        End Property

        Public Shared Function IsNull(ByVal objField As Object) As Boolean
            If objField Is Nothing OrElse IsDBNull(objField) Then Return True
            ' Only Integer, Date and String can count as null here, so any other value gives
            ' False. DotNetNuke also counts its null Single, Double, Decimal, Boolean and Guid
            ' values as null.
            Select Case True
                Case TypeOf objField Is Integer : Return CInt(objField) = NullInteger
                Case TypeOf objField Is Date : Return CDate(objField) = NullDate
                Case TypeOf objField Is String : Return CStr(objField) = NullString
            End Select
            Return False
        End Function

        Public Shared Function GetNull(ByVal objField As Object, ByVal objDBNull As Object) As Object
            If IsNull(objField) Then Return objDBNull
            Return objField
        End Function

        Public Shared Function SetNull(ByVal objType As Type) As Object
            If objType Is GetType(String) Then Return NullString
            If objType Is GetType(Integer) Then Return NullInteger
            If objType Is GetType(Date) Then Return NullDate
            If objType Is GetType(Boolean) Then Return False
            If objType.IsValueType Then Return Activator.CreateInstance(objType)
            Return Nothing
        End Function
    End Class

    ''' <summary>Fills objects from data readers: columns map to properties by name, ignoring case.</summary>
    Public Class CBO
        Private Shared Function CreateObject(ByVal objType As Type, ByVal dr As IDataReader) As Object
            Dim obj As Object = Activator.CreateInstance(objType)
            For i As Integer = 0 To dr.FieldCount - 1
                Dim prop As PropertyInfo = objType.GetProperty(dr.GetName(i), BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                If prop Is Nothing OrElse Not prop.CanWrite Then Continue For
                Dim value As Object = dr.GetValue(i)
                Dim t As Type = If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)
                If IsDBNull(value) Then
                    value = Null.SetNull(t)
                ElseIf t.IsEnum Then
                    value = [Enum].ToObject(t, Convert.ToInt32(value))
                ElseIf Not t.IsInstanceOfType(value) Then
                    value = Convert.ChangeType(value, t)
                End If
                prop.SetValue(obj, value, Nothing)
            Next
            Return obj
        End Function

        Public Shared Function FillObject(ByVal dr As IDataReader, ByVal objType As Type) As Object
            Try
                If dr.Read() Then Return CreateObject(objType, dr)
                Return Nothing
            Finally
                dr.Close()
            End Try
        End Function

        Public Shared Function FillCollection(ByVal dr As IDataReader, ByVal objType As Type) As ArrayList
            Dim list As New ArrayList
            Try
                While dr.Read()
                    list.Add(CreateObject(objType, dr))
                End While
            Finally
                dr.Close()
            End Try
            Return list
        End Function
    End Class

    Public Class Config
        Private Shared Function DataProvider() As Framework.Providers.Provider
            Dim cfg = Framework.Providers.ProviderConfiguration.GetProviderConfiguration("data")
            Return CType(cfg.Providers(cfg.DefaultProvider), Framework.Providers.Provider)
        End Function

        Public Shared Function GetConnectionString() As String
            Dim name As String = If(DataProvider().Attributes("connectionStringName"), "SiteSqlServer")
            Dim cs = ConfigurationManager.ConnectionStrings(name)
            Return If(cs Is Nothing, "", cs.ConnectionString)
        End Function

        Public Shared Function GetDataBaseOwner() As String
            Dim owner As String = If(DataProvider().Attributes("databaseOwner"), "")
            If owner <> "" AndAlso Not owner.EndsWith(".") Then owner &= "."
            Return owner
        End Function

        Public Shared Function GetObjectQualifer() As String
            Dim q As String = If(DataProvider().Attributes("objectQualifier"), "")
            If q <> "" AndAlso Not q.EndsWith("_") Then q &= "_"
            Return q
        End Function
    End Class

    Public Class XmlUtils
        Public Shared Function XMLEncode(ByVal HTML As String) As String
            Return System.Security.SecurityElement.Escape(HTML)
        End Function
    End Class

    Public Class Calendar
        ''' <summary>A script link that asks for a date and writes it into the text box.</summary>
        Public Shared Function InvokePopupCal(ByVal Field As TextBox) As String
            ' This stub asks for the date with a browser prompt in MM/dd/yyyy, unlike DotNetNuke,
            ' which opens its popup calendar.
            Return "javascript:(function(){var f=document.getElementById('" & Field.ClientID & "');var d=prompt('Date (MM/dd/yyyy)',f.value||new Date().toLocaleDateString('en-US'));if(d!==null)f.value=d;})();"
        End Function
    End Class
End Namespace
