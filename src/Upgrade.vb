' Moves slide data from an older slideshow layout into this module's form. Images under a portal's
' slideshow_photos folder are copied into slideshow\Images and their paths rewritten, and a
' slide's embedded modules are written out as an XML string. UpgradeModule turns a dotted version
' string into an integer for a version switch, and reports any exception as its returned text.
Imports System
Imports System.Data
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web.UI
Imports DotNetNuke.Framework
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Modules
Imports System.IO
Imports System.Linq

Public Class Upgrade

    ''' <summary>
    ''' Compares each field name using the current culture, ignoring case, and stops at the first
    ''' match; a reader with no fields returns False.
    ''' </summary>
    Public Shared Function ReaderContainsColumn(ByVal reader As IDataReader, ByVal name As String) As Boolean

        For i As Integer = 0 To reader.FieldCount - 1

            If reader.GetName(i).Equals(name, StringComparison.CurrentCultureIgnoreCase) Then
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Collapses stored values to two: 0 stays 0, 1 and 2 both become 1, and anything else, such as
    ''' 3 or -1, becomes 0.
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

    Private Function CorrectImagePath(ByVal Path As String) As String

        ' A path carrying the HASURL: marker is returned without the marker, and no files are
        ' touched.
        If Path.Contains("HASURL:") Then Return Path.Replace("HASURL:", "")

        ' A path naming a placeholder-600 image maps to an empty string.
        If Path.ToLower.Contains("placeholder-600") Then Return ""

        Dim ImageName As String
        Dim objPortalController As New PortalController
        Dim objPortals As IList = objPortalController.GetPortals
        Dim PortalMapPath As String = ""
        Dim PortalPath As String = ""

        ' Takes the first portal whose virtual folder appears in the path and strips that folder,
        ' lowercasing the remainder; PortalMapPath then holds that portal's physical folder.
        For i As Integer = 0 To objPortals.Count - 1
            Dim objInfo As PortalInfo = DirectCast(objPortals(i), PortalInfo)

            PortalMapPath = DotNetNuke.Common.Globals.ApplicationMapPath & "\Portals\" & objInfo.PortalID.ToString & "\"
            PortalPath = DotNetNuke.Common.Globals.ApplicationPath & "/Portals/" & objInfo.PortalID.ToString & "/"

            If Path.ToLower.Contains(PortalPath.ToLower) Then

                Path = Path.ToLower.Replace(PortalPath.ToLower, "")
                Exit For

            End If

        Next

        ImageName = System.IO.Path.GetFileName(Path)

        Dim OldLocation As String = PortalMapPath & Path.Replace("/", "\")
        ' With an empty ApplicationPath, "/Portals/0/slideshow_photos/a.jpg" leaves
        ' "slideshow_photos/a.jpg". OldLocation is then ...\Portals\0\slideshow_photos\a.jpg, and
        ' NewLocation becomes the lowercased ...\portals\0\slideshow\Images\ folder.
        Dim NewLocation As String = OldLocation.ToLower.Replace("slideshow_photos", "slideshow")

        NewLocation = NewLocation.ToLower.Replace(ImageName.ToLower, "Images\")

        ' The target folder is created first so the copy can succeed. A missing source file is
        ' skipped, and the path is still rewritten.
        If Not System.IO.Directory.Exists(NewLocation) Then

            System.IO.Directory.CreateDirectory(NewLocation)

        End If

        If System.IO.File.Exists(OldLocation) Then

            ' Overwrite is true, so running the upgrade again replaces earlier copies instead of
            ' throwing.
            System.IO.File.Copy(OldLocation, NewLocation & ImageName, True)

        End If

        Path = Path.ToLower.Replace("slideshow_photos", "slideshow")

        ' Gives the matching relative URL, e.g. "slideshow/Images/a.jpg".
        Path = Path.ToLower.Replace(ImageName.ToLower, "Images/" & ImageName)

        Return Path

    End Function

    Private Function iModuleSerializer(ByVal objSlideInfo As SlideInfo) As String

        Dim strSerializer As String = Null.NullString

        ' An empty list returns Null.NullString rather than an empty iModules element.
        If objSlideInfo.iModules.Count > 0 Then

            strSerializer = "<iModules>"

            For i As Integer = 0 To objSlideInfo.iModules.Count - 1

                strSerializer += "<iModule>"
                strSerializer += "<TagName>" & objSlideInfo.iModules(i).TagName & "</TagName>"
                ' ModuleTitle is HTML-encoded so markup characters in a title keep the XML well
                ' formed.
                strSerializer += "<ModuleTitle>" & HttpUtility.HtmlEncode(objSlideInfo.iModules(i).ModuleTitle) & "</ModuleTitle>"
                strSerializer += "<ModuleId>" & CStr(objSlideInfo.iModules(i).ModuleId) & "</ModuleId>"
                strSerializer += "<TabId>" & CStr(objSlideInfo.iModules(i).TabId) & "</TabId>"
                strSerializer += "</iModule>"

            Next

            strSerializer += "</iModules>"

        End If

        Return strSerializer

    End Function

    Private Function GetModuleInfo(ByVal PortalID As Integer, ByVal InnerModuleId As Integer, ByVal InnerTabId As Integer) As ModuleInfo

        ' Scans the modules on InnerTabId and matches on TabModuleID; Nothing is returned when no
        ' module matches.
        For Each m As ModuleInfo In New ModuleController().GetTabModules(InnerTabId).Values
            If m IsNot Nothing Then
                If m.TabModuleID = InnerModuleId Then
                    Return m
                End If
            End If
        Next
        Return Nothing

    End Function

    Public Function UpgradeModule(ByVal Version As String) As String

        Try

            ' Dots are removed before parsing, so "05.00.00" becomes 50000 and "04.02.01" becomes
            ' 40201. A non-numeric part makes CInt throw, and the Catch returns that message.
            Dim iVersion As Integer = CInt(Version.Replace(".", ""))

            Select Case iVersion

                Case Is < 50000

            End Select

        Catch ex As Exception

            Return ex.Message

        End Try

        ' An empty string is returned only when no exception occurred.
        Return String.Empty

    End Function

End Class
