' Stand-in for DotNetNuke.Services: localization from .resx files, exception reporting, search items.
Imports System.Reflection
Imports System.Text.RegularExpressions

Namespace DotNetNuke.Services.Localization
    Public Class Localization
        ''' <summary>Reads the resx for the resource file; a key without a dot is looked up as key.Text.</summary>
        Public Shared Function GetString(ByVal key As String, ByVal ResourceFileRoot As String) As String
            If String.IsNullOrEmpty(key) OrElse String.IsNullOrEmpty(ResourceFileRoot) Then Return ""
            If Not key.Contains(".") Then key &= ".Text"
            ' Only this one .resx file is read, without the culture-specific files and
            ' shared-resource fallback that DotNetNuke's Localization searches.
            Dim file As String = ResourceFileRoot
            If Not file.EndsWith(".resx", StringComparison.OrdinalIgnoreCase) Then file &= ".resx"
            If HttpContext.Current IsNot Nothing AndAlso (file.StartsWith("/") OrElse file.StartsWith("~")) Then file = HttpContext.Current.Server.MapPath(file)
            Dim values As Dictionary(Of String, String) = TryCast(HttpRuntime.Cache("resx:" & file), Dictionary(Of String, String))
            If values Is Nothing Then
                values = New Dictionary(Of String, String)
                If IO.File.Exists(file) Then
                    For Each d As XElement In XElement.Load(file).Elements("data")
                        values(d.Attribute("name").Value) = CStr(d.Element("value"))
                    Next
                    HttpRuntime.Cache.Insert("resx:" & file, values, New Caching.CacheDependency(file))
                End If
            End If
            Dim s As String = Nothing
            values.TryGetValue(key, s)
            Return If(s, "")
        End Function

        ''' <summary>Uses the LocalResourceFile of the control or of the nearest parent that has one.</summary>
        Public Shared Function GetString(ByVal key As String, ByVal ctrl As Control) As String
            While ctrl IsNot Nothing
                Dim prop As PropertyInfo = ctrl.GetType().GetProperty("LocalResourceFile")
                Dim file As String = If(prop Is Nothing, Nothing, TryCast(prop.GetValue(ctrl, Nothing), String))
                If Not String.IsNullOrEmpty(file) Then Return GetString(key, file)
                ctrl = ctrl.Parent
            End While
            Return ""
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Services.Exceptions
    Public Module Exceptions
        ''' <summary>Logs the error and shows its message in place of the module.</summary>
        Public Sub ProcessModuleLoadException(ByVal ctrl As Control, ByVal exc As Exception)
            If TypeOf exc Is Threading.ThreadAbortException Then Return
            LogException(exc)
            If ctrl IsNot Nothing Then ctrl.Controls.Add(New LiteralControl("<div class=""dnnModuleError"">" & HttpUtility.HtmlEncode(exc.Message) & "</div>"))
        End Sub

        Public Sub LogException(ByVal exc As Exception)
            ' Writes to standard error, where DotNetNuke records the exception in its event log.
            Console.Error.WriteLine("DNN exception: " & exc.ToString())
        End Sub
    End Module
End Namespace

Namespace DotNetNuke.Services.Search
    Public Class SearchItemInfo
        Public Property Title As String
        Public Property Description As String
        Public Property Author As Integer
        Public Property PubDate As Date
        Public Property ModuleId As Integer
        Public Property SearchKey As String
        Public Property Content As String
        Public Property GUID As String

        Public Sub New(ByVal Title As String, ByVal Description As String, ByVal Author As Integer, ByVal PubDate As Date, ByVal ModuleID As Integer, ByVal SearchKey As String, ByVal Content As String, ByVal Guid As String)
            Me.Title = Title : Me.Description = Description : Me.Author = Author : Me.PubDate = PubDate
            Me.ModuleId = ModuleID : Me.SearchKey = SearchKey : Me.Content = Content : Me.GUID = Guid
        End Sub
    End Class

    Public Class SearchItemInfoCollection
        Inherits List(Of SearchItemInfo)
    End Class
End Namespace
