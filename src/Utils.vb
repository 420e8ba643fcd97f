Imports System.Data
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports System.Text
Imports System.Web
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Security.Roles
Imports DotNetNuke.Services.Localization
Imports System.Web.UI.WebControls
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

''' <summary>
''' Shared helpers with no instance state: file and zip operations on the local file system, a
''' role-based permission check, input validators, date, hash and size conversions, and portal-aware
''' URL and resource lookups.
''' </summary>
Public Class Utils

#Region " File Functions "
    ''' <summary>
    ''' Mirrors the tree under [from] into [to], recursing once per subdirectory and passing
    ''' overRide down each time. It returns an empty string on success or the message of the caught
    ''' exception, so callers must check the return value rather than catch.
    ''' </summary>
    Public Shared Function CopyDirectory(ByVal [from] As String, ByVal [to] As String, ByVal overRide As Boolean) As String
        'create directory if to directory does not exist
        Try
            ' A missing target is created. An existing target is wiped and recreated when overRide
            ' is set. Otherwise its contents stay, and CopyTo without overwrite throws on the
            ' first name clash, which ends the copy and returns that message.
            If Not Directory.Exists([to]) Then
                Directory.CreateDirectory([to])
            ElseIf overRide Then
                DeleteDirectory([to])
                Directory.CreateDirectory([to])
            End If

            Dim DirectoryInfo As New DirectoryInfo([from])
            'copying files
            For Each file As FileInfo In DirectoryInfo.GetFiles()
                file.CopyTo(Path.Combine([to], file.Name))
            Next
            'copying subdirectories
            For Each subDirectory As DirectoryInfo In DirectoryInfo.GetDirectories()
                ' Creates the child folder and then recurses into it. Inside the recursive call
                ' the folder already exists, so the overRide branch only deletes and recreates a
                ' folder that is still empty.
                Directory.CreateDirectory(Path.Combine([to], Path.GetFileName(subDirectory.FullName)))
                CopyDirectory(subDirectory.FullName, Path.Combine([to], Path.GetFileName(subDirectory.FullName)), overRide)
            Next
        Catch ex As Exception
            Return ex.Message
        End Try

        Return String.Empty
    End Function
    ''' <summary>
    ''' Works bottom-up: it deletes the files at this level, recurses into each subfolder, then
    ''' removes the target itself. It returns an empty string on success or the exception message.
    ''' </summary>
    Public Shared Function DeleteDirectory(ByVal sTargetDir As String) As String
        Try
            Dim sFiles As String() = Directory.GetFiles(sTargetDir)
            Dim sDirs As String() = Directory.GetDirectories(sTargetDir)

            For Each sFile As String In sFiles
                ' Resetting the attributes to Normal clears ReadOnly, which would otherwise make
                ' File.Delete fail.
                File.SetAttributes(sFile, FileAttributes.Normal)
                File.Delete(sFile)
            Next

            For Each sDir As String In sDirs
                DeleteDirectory(sDir)
            Next

            ' The recursive flag also removes anything still left after the loops.
            Directory.Delete(sTargetDir, True)
        Catch ex As Exception
            Return ex.Message
        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Entry names are the file paths with the input folder and one separator trimmed off. For
    ''' example, with inputFolderPath "C:\site" (length 7) TrimLength becomes 8, so
    ''' "C:\site\a\b.txt" is stored as "a\b.txt". Everything is written at compression level 9.
    ''' </summary>
    Public Shared Sub ZipFiles(ByVal inputFolderPath As String, ByVal outputPathAndFile As String, ByVal password As String)

        Dim ar As ArrayList = GenerateFileList(inputFolderPath)
        ' generate file list
        Dim TrimLength As Integer = inputFolderPath.Length

        ' find number of chars to remove from original file path
        TrimLength += 1
        'remove '\'
        Using objZipOutputStream As New ZipOutputStream(File.Create(outputPathAndFile))

            ' create zip stream 
            If password IsNot Nothing AndAlso Not [String].Equals(password, [String].Empty) Then
                ' Entries are encrypted only when a non-empty password is given.
                objZipOutputStream.Password = password
            End If
            ' using Compression.Deflater.
            objZipOutputStream.SetLevel(9)

            Dim ZipEntry As ZipEntry
            Dim objBuffer As Byte()

            ' Paths ending in "/" are the empty-folder markers from GenerateFileList; they get an
            ' entry but no data, so the folder survives in the archive.
            For Each Fil As String In ar
                ZipEntry = New ZipEntry(Fil.Remove(0, TrimLength))
                ' create a zip entry
                objZipOutputStream.PutNextEntry(ZipEntry)
                ' store method for files
                If Not Fil.EndsWith("/") Then
                    ' recurse folders
                    objBuffer = File.ReadAllBytes(Fil)
                    ' Each file is read into memory in one piece before it is written to the
                    ' entry.
                    objZipOutputStream.Write(objBuffer, 0, objBuffer.Length)
                End If
            Next
            ' Finish writes the archive's central directory before Using disposes the underlying
            ' file stream.
            objZipOutputStream.Finish()
        End Using
    End Sub
    ''' <summary>
    ''' Returns this folder's files followed by the recursive results for each subfolder. A folder
    ''' with neither files nor subfolders is listed as Dir &amp; "/", for example "C:\site\logs/",
    ''' so ZipFiles can keep it as a directory entry.
    ''' </summary>
    Private Shared Function GenerateFileList(ByVal Dir As String) As ArrayList
        Dim fils As New ArrayList()
        Dim Empty As Boolean = True

        For Each file As String In Directory.GetFiles(Dir)
            fils.Add(file)
            ' add each file in directory
            Empty = False
        Next

        ' A folder that has subfolders but no files gets no marker, because its subfolders already
        ' carry its path.
        If Empty Then
            If Directory.GetDirectories(Dir).Length = 0 Then
                fils.Add(Dir & "/")
            End If
        End If

        For Each dirs As String In Directory.GetDirectories(Dir)
            For Each obj As Object In GenerateFileList(dirs)
                fils.Add(obj)
            Next
        Next
        Return fils
    End Function
    ''' <summary>
    ''' Extracts only entries whose extension appears in the comma-separated AllowedFileTypes, given
    ''' without dots and matched case-insensitively, so "jpg,png" admits "a.JPG". It skips directory
    ''' entries, names containing ".ini" and any entry that would resolve outside outputFolder, then
    ''' optionally deletes the archive.
    ''' </summary>
    Public Shared Sub UnZipFiles(ByVal zipPathAndFile As String, ByVal outputFolder As String, ByVal AllowedFileTypes As String, ByVal password As String, ByVal deleteZipFile As Boolean)
        Using s As New ZipInputStream(File.OpenRead(zipPathAndFile))
            If password IsNot Nothing AndAlso Not [String].Equals(password, [String].Empty) Then
                s.Password = password
            End If

            ' The split does not trim, so a space after a comma becomes part of that extension and
            ' it never matches.
            Dim _AllowedFileTypes() As String = AllowedFileTypes.Split(","c)
            Dim theEntry As ZipEntry = Nothing
            Dim tmpEntry As [String] = [String].Empty
            ' InlineAssignHelper stores the next entry in theEntry and also returns it, so the
            ' loop runs until GetNextEntry yields Nothing.
            While Not (InlineAssignHelper(theEntry, s.GetNextEntry())) Is Nothing
                Dim directoryName As [String] = outputFolder
                ' Path.GetFileName returns an empty string for directory entries that end in a
                ' separator; the check below uses this to skip them.
                Dim pathToZip As [String] = Path.GetFileName(theEntry.Name)
                Dim ext As [String] = Path.GetExtension(theEntry.Name)
                Dim AllowFile As Boolean = False

                For i As Integer = 0 To _AllowedFileTypes.Length - 1
                    If String.Equals("." & _AllowedFileTypes(i), ext, StringComparison.OrdinalIgnoreCase) Then
                        AllowFile = True
                    End If
                Next

                If AllowFile Then
                    If directoryName <> "" Then
                        Directory.CreateDirectory(directoryName)
                        ' Just in case it doesn't yet exist
                    End If
                    ' IndexOf here is case-sensitive, so only the exact lowercase ".ini" is
                    ' excluded.
                    If pathToZip <> [String].Empty AndAlso theEntry.Name.IndexOf(".ini") < 0 Then
                        Dim fileName As String = directoryName & "\" & theEntry.Name
                        ' Removes a space that directly follows a backslash, for example "out\
                        ' a.txt" becomes "out\a.txt".
                        fileName = fileName.Replace("\ ", "\")
                        ' The resolved target must begin with the full output path plus a trailing
                        ' separator. An entry such as "..\x.jpg" resolves above the output folder,
                        ' so it is skipped silently.
                        Dim basePath As String = Path.GetFullPath(directoryName & "\")
                        If Not Path.GetFullPath(fileName).StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
                            Continue While
                        End If
                        Dim entryDirectoryName As String = Path.GetDirectoryName(fileName)

                        If Not Directory.Exists(entryDirectoryName) Then
                            Directory.CreateDirectory(entryDirectoryName)
                        End If

                        ' File.Create creates or truncates the target. The loop copies the current
                        ' entry's decompressed bytes in 2 KB chunks, and a Read result of 0 means
                        ' this entry has ended, not the archive.
                        Using streamWriter As FileStream = File.Create(fileName)

                            Dim size As Integer = 2048
                            Dim data As Byte() = New Byte(2047) {}
                            ' read 2Kb at a time

                            While True
                                size = s.Read(data, 0, data.Length)
                                If size > 0 Then
                                    streamWriter.Write(data, 0, size)
                                Else
                                    Exit While
                                End If
                            End While
                        End Using
                    End If
                End If
            End While
        End Using
        ' The archive is deleted only after Using has closed its stream.
        If deleteZipFile Then
            File.Delete(zipPathAndFile)
        End If
    End Sub
#End Region

#Region " HasPermission "
    ''' <summary>
    ''' _Permissions holds role IDs as strings. An empty list or "-2" admits everyone, "-1" admits
    ''' anonymous users (UserId -1), and a signed-in user passes if any of their roles in the portal
    ''' is listed. For example, {"5"} admits a member of role 5 but rejects an anonymous user.
    ''' </summary>
    Public Shared Function HasPermission(ByVal PortalId As Integer, ByVal UserId As Integer, ByVal _Permissions As ArrayList) As Boolean
        If _Permissions.Count = 0 OrElse _Permissions.Contains("-2") Then
            Return True
        End If
        ' Because UserId is -1 in this branch, this is a check for the literal "-1".
        If UserId = -1 AndAlso _Permissions.Contains(UserId.ToString()) Then
            Return True
        End If

        ' User IDs below -1 reach neither branch and are denied.
        If UserId > -1 Then
            Dim objRoleCtrl As New RoleController()
            Dim objRoles As ArrayList = objRoleCtrl.GetUserRoles(PortalId, UserId, True)
            For Each role As DotNetNuke.Security.Roles.RoleInfo In objRoles
                If _Permissions.Contains(role.RoleID.ToString()) Then
                    Return True
                End If
            Next
            Return False
        End If
        Return False
    End Function
#End Region

#Region " InlineAssignHelper "
    ''' <summary>
    ''' Assigning and returning the same value lets a VB While condition both fetch and test a
    ''' value.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
#End Region

#Region " RandomString "
    ''' <summary>
    ''' Without includeNumber, each character is an uppercase letter A–Z (codes 65–90). With it,
    ''' codes 48–89 are drawn: digits and A–Y are kept, and codes 58–64 (punctuation) are replaced
    ''' by a fresh A–Z draw. For example, a draw of 60 becomes a random letter. Lowercasing is
    ''' applied to the whole string at the end.
    ''' </summary>
    Public Shared Function RandomString(ByVal size As Integer, ByVal lowerCase As Boolean, ByVal includeNumber As Boolean) As String
        Dim builder As New StringBuilder()
        Dim ch As Char
        Dim someChar As Integer
        Dim random As New Random()
        For i As Integer = 0 To size - 1
            ' When includeNumber is set, this first draw is always overwritten.
            someChar = Convert.ToInt32(Math.Floor(((26 * random.NextDouble()) + 65)))
            If includeNumber Then
                someChar = Convert.ToInt32(Math.Floor(((42 * random.NextDouble()) + 48)))
                If someChar < 48 OrElse someChar > 57 Then
                    If someChar < 65 OrElse someChar > 90 Then
                        someChar = Convert.ToInt32(Math.Floor(((26 * random.NextDouble()) + 65)))
                    End If
                End If
            End If
            ch = Convert.ToChar(someChar)
            builder.Append(ch)
        Next
        If lowerCase Then
            Return builder.ToString().ToLower()
        End If
        Return builder.ToString()
    End Function
#End Region

#Region " IsURL "
    Public Shared Function IsURL(ByVal URL As String) As Boolean
        Dim objRegEx As New System.Text.RegularExpressions.Regex("^\w+://(?:[\w-]+(?:\:[\w-]+)?\@)?(?:[\w-]+\.)+[\w-]+(?:\:\d+)?[\w- ./?%&=\+]*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Return objRegEx.IsMatch(URL)
    End Function
#End Region

#Region " IsEmail "
    Public Shared Function IsEmail(ByVal Email As String) As Boolean
        Dim regEx As New System.Text.RegularExpressions.Regex("^\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Return regEx.IsMatch(Email)
    End Function
#End Region

#Region " IsHexadecimal "
    ''' <summary>
    ''' Accepts exactly 3 or 6 hex digits with an optional leading "#", such as "#fff" or "A0B1C2".
    ''' </summary>
    Public Shared Function IsHexadecimal(ByVal Color As String) As Boolean
        Dim regEx As New System.Text.RegularExpressions.Regex("^#?(([a-fA-F0-9]){3}){1,2}$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Return regEx.IsMatch(Color)
    End Function

#End Region

#Region " IsDate "
    ''' <summary>
    ''' TryParse uses the current culture, so the same string can pass or fail depending on the
    ''' server's locale.
    ''' </summary>
    Public Shared Function IsDate(ByVal DateString As String) As Boolean
        Dim dt As DateTime

        Return DateTime.TryParse(DateString, dt)
    End Function
#End Region

#Region " DateTime Functions (convert a DateTime value to and from Unix timestamps) "
    ''' <summary>
    ''' Adds the seconds to midnight of 1970-01-01 without any time zone conversion, so 86400 gives
    ''' 1970-01-02 00:00.
    ''' </summary>
    Public Shared Function ConvertFromUnixTimestamp(ByVal timestamp As Double) As DateTime
        Dim origin As New DateTime(1970, 1, 1, 0, 0, 0, 0)
        Return origin.AddSeconds(timestamp)
    End Function
    ''' <summary>
    ''' Inverse of ConvertFromUnixTimestamp, floored to whole seconds: 00:00:01.9 on 1970-01-01
    ''' gives 1, and earlier dates give negative values.
    ''' </summary>
    Public Shared Function ConvertToUnixTimestamp(ByVal [date] As DateTime) As Double
        Dim origin As New DateTime(1970, 1, 1, 0, 0, 0, 0)
        Dim diff As TimeSpan = [date] - origin
        Return Math.Floor(diff.TotalSeconds)
    End Function
#End Region

#Region " BBCode "
    ''' <summary>
    ''' Converts [url], [url=...], [quote], [b], [i] and [u] tags to HTML. The lazy patterns pair
    ''' each opening tag with the nearest closing tag. Without Singleline, "." does not cross line
    ''' breaks, so tagged text that spans lines is left unconverted.
    ''' </summary>
    Public Shared Function BBCode(ByVal strTextToReplace As String) As String
        'Url Matches

        Dim BBRegEx As New Regex("\[url\]([^\]]+)\[\/url\]", RegexOptions.IgnoreCase)
        Dim MyMatch As Match = BBRegEx.Match(strTextToReplace)

        ' Matches come from the string as it was before the loop. String.Replace converts every
        ' copy of a repeated tag at its first match, and later matches for those copies then find
        ' nothing left to replace.
        While MyMatch.Success
            strTextToReplace = strTextToReplace.Replace(MyMatch.Value, "<a href=""" & Globals.AddHTTP(MyMatch.Groups(1).Value) & """ target=""_blank"">" & MyMatch.Groups(1).Value & "</a>")
            MyMatch = MyMatch.NextMatch()
        End While

        ' The [url=target]label[/url] form: group 1 becomes the href and group 2 the link text.
        BBRegEx = New Regex("\[url=([^\]]+)\]([^\]]+)\[\/url\]", RegexOptions.IgnoreCase)
        MyMatch = BBRegEx.Match(strTextToReplace)

        While MyMatch.Success
            strTextToReplace = strTextToReplace.Replace(MyMatch.Value, "<a href=""" & Globals.AddHTTP(MyMatch.Groups(1).Value) & """ target=""_blank"">" & MyMatch.Groups(2).Value & "</a>")
            MyMatch = MyMatch.NextMatch()
        End While

        'Quote Match
        BBRegEx = New Regex("\[quote\](.+?)\[\/quote\]", RegexOptions.IgnoreCase)
        strTextToReplace = BBRegEx.Replace(strTextToReplace, "<cite title=""Quote"">$1</cite>")

        'Bold Matches
        BBRegEx = New Regex("\[b\](.+?)\[\/b\]", RegexOptions.IgnoreCase)
        strTextToReplace = BBRegEx.Replace(strTextToReplace, "<b>$1</b>")

        'Italic Matches
        BBRegEx = New Regex("\[i\](.+?)\[\/i\]", RegexOptions.IgnoreCase)
        strTextToReplace = BBRegEx.Replace(strTextToReplace, "<i>$1</i>")

        'Underline Matches
        BBRegEx = New Regex("\[u\](.+?)\[\/u\]", RegexOptions.IgnoreCase)
        strTextToReplace = BBRegEx.Replace(strTextToReplace, "<u>$1</u>")

        Return strTextToReplace
    End Function
#End Region

#Region " ByteArrayToString "
    ''' <summary>
    ''' Produces two lowercase hex characters per byte, so {&amp;H0A, &amp;HFF} gives "0aff".
    ''' </summary>
    Public Shared Function ByteArrayToString(ByVal arrInput() As Byte) As String
        Dim sb As New System.Text.StringBuilder(arrInput.Length)
        For i As Integer = 0 To arrInput.Length - 1
            sb.Append(arrInput(i).ToString("X2"))
        Next
        Return sb.ToString().ToLower()
    End Function
#End Region

#Region " MD5CalcString "
    'The string you want to turn into an MD5 hash
    Public Shared Function MD5CalcString(ByVal strData As String) As String
        'instantiate an md5 object
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()

        'convert the input text to a byte array
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(strData)

        ' The 16-byte hash of the UTF-8 input becomes a 32-character lowercase hex string.
        Dim result As Byte() = md5.ComputeHash(data)

        Return ByteArrayToString(result)
    End Function
#End Region

#Region " RoundToUnit "
    ''' <summary>
    ''' Snaps d to a multiple of unit, then rounds to 2 decimals to hide floating-point residue. For
    ''' d=7.3 and unit=0.5, rounding up gives 7.5 and rounding down gives 7.0.
    ''' </summary>
    Public Shared Function RoundToUnit(ByVal d As Double, ByVal unit As Double, ByVal roundDown As Boolean) As Double
        'Returns the value rounded up or down to the given unit of measure.
        If roundDown Then
            Return Math.Round(Math.Floor(d / unit) * unit, 2)
        Else
            Return Math.Round(Math.Ceiling(d / unit) * unit, 2)
        End If
    End Function
#End Region

#Region " Strip Html "
    ''' <summary>
    ''' Removes everything from each "&lt;" to the nearest "&gt;", across line breaks too, while
    ''' text between tags is kept, so "&lt;b&gt;hi&lt;/b&gt;" becomes "hi".
    ''' </summary>
    Public Shared Function StripHtml(ByVal html As String) As String
        Dim StripHtmlPattern As String = "<(.|\n)*?>"
        Return Regex.Replace(html, StripHtmlPattern, String.Empty)
    End Function
#End Region

#Region " Get File Size "
    ''' <summary>
    ''' Uses 1024-based units and rounds to 2 decimals in the current culture: 1536 gives "1.5 KB"
    ''' and 1048576 gives "1 MB". Negative input falls to the Else branch and is shown in bytes.
    ''' </summary>
    Public Shared Function GetFileSize(ByVal bytes As Int32) As String
        Dim kilobyte As Double = 1024
        Dim megabyte As Double = kilobyte * 1024
        Dim gigabyte As Double = megabyte * 1024
        Dim terabyte As Double = gigabyte * 1024

        If bytes >= 0 AndAlso bytes < kilobyte Then
            Return bytes.ToString() & " B"

        ElseIf bytes >= kilobyte AndAlso bytes < megabyte Then
            Return Math.Round(bytes / kilobyte, 2).ToString() & " KB"

        ElseIf bytes >= megabyte AndAlso bytes < gigabyte Then
            Return Math.Round(bytes / megabyte, 2).ToString() & " MB"

        ElseIf bytes >= gigabyte AndAlso bytes < terabyte Then
            Return Math.Round(bytes / gigabyte, 2).ToString() & " GB"

        ElseIf bytes >= terabyte Then
            Return bytes.ToString() & " TB"

        Else
            Return bytes.ToString() & " B"

        End If
    End Function
#End Region

#Region " Sql Builder "

    Public Shared Function GetConnectionString() As String
        Return Common.Utilities.Config.GetConnectionString()
    End Function

    Public Shared Function Getdboq() As String
        ' Database owner and object qualifier are joined into one prefix for naming database
        ' objects in hand-built SQL.
        Return Common.Utilities.Config.GetDataBaseOwner() & Common.Utilities.Config.GetObjectQualifer()
    End Function

#End Region

#Region " IPAddress "
    ''' <summary>
    ''' The forwarded header is preferred. An absent server variable comes back as Nothing, which VB
    ''' treats as equal to "", so the code then falls back to REMOTE_ADDR. The header value is
    ''' returned unparsed.
    ''' </summary>
    Public Shared Function GetIPAddress(ByVal Request As HttpRequest) As String
        ''**Gets user's ip address
        Dim IP As String = Request.ServerVariables("HTTP_X_FORWARDED_FOR")
        If IP = "" Then
            IP = Request.ServerVariables("REMOTE_ADDR")
        End If

        Return IP
    End Function
#End Region

#Region " GetDomain "
    Public Shared Function GetDomain() As String
        ''**Generates a root url for the portal
        Dim rootUrl As String = Globals.AddHTTP(Globals.GetDomainName(HttpContext.Current.Request))
        Return rootUrl
    End Function
#End Region

#Region " IsLocalImage "
    ''' <summary>
    ''' Any path not starting with "http" (case-insensitively) counts as local, including relative
    ''' paths and empty strings.
    ''' </summary>
    Public Shared Function IsLocalImage(ByVal ImagePath As String) As Boolean
        '**Determine whether the image is locally saved or whether it is stored on the web (to correct resizing)
        If Not ImagePath.ToLower().StartsWith("http") Then
            Return True
        End If
        Return False
    End Function
#End Region

#Region " Get Image URL "
    Public Shared Function IHGetImageURL(ByVal ImagePath As String) As String
        ' **Changes a relative image path to an absolute, and also incorporates external URLs * /
        If ImagePath.Length < 4 Then
            ' Paths shorter than 4 characters, including empty ones, get the placeholder image
            ' under the application path.
            Return Globals.ApplicationPath + "/DesktopModules/DreamSlider/Resources/Images/place-holder.gif"
        End If

        If (ImagePath.ToLower().StartsWith("http://")) Or (ImagePath.ToLower().StartsWith("https://")) Then
            Return ImagePath.Replace("://", "")
        End If

        Dim objPS As PortalSettings = PortalController.GetCurrentPortalSettings()
        Return objPS.HomeDirectory + ImagePath
    End Function

    ''' <summary>
    ''' Absolute http(s) URLs are returned unchanged; any other path is appended to the current
    ''' portal's home directory.
    ''' </summary>
    Public Shared Function GetImageURL(ByVal ImagePath As String) As String
        ' **Changes a relative image path to an absolute, and also incorporates external URLs * /

        If (ImagePath.ToLower().StartsWith("http://")) Or (ImagePath.ToLower().StartsWith("https://")) Then
            Return ImagePath
        End If

        Dim objPS As PortalSettings = PortalController.GetCurrentPortalSettings()
        Return objPS.HomeDirectory + ImagePath
    End Function
#End Region

#Region " Get Module Resource "
    Public Shared Function GetModuleResource(ByVal ResourcePath As String, ByVal key As String) As String
        ' Looks the key up in the given resource file through the platform's localization service.
        Return Localization.GetString(key, ResourcePath)
    End Function
#End Region

End Class
