Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports DotNetNuke.Entities.Portals

''' <summary>
''' Handlers/Image.ashx: serves the image at Path resized to Width by Height by ResizeMode, and
''' keeps the result in the server cache.
''' </summary>
Public Class ImageHandler
    Implements IHttpHandler

    ''' <summary>
    ''' Returns True for "true" or "enable" in any letter case.
    ''' </summary>
    Private Shared Function IsOn(ByVal strValue As String) As Boolean
        Return Not strValue Is Nothing AndAlso (strValue.ToLower = "true" OrElse strValue.ToLower = "enable")
    End Function

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Writes the resized image: a JPEG for .jpg and .jpeg sources, a PNG for any other. A
    ''' width or height of 0 follows the image's proportions; with both 0 the size is kept.
    ''' </summary>
    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim objQueryString As NameValueCollection = context.Request.QueryString
        Dim objResponse As HttpResponse = context.Response
        Dim strImagePath As String = objQueryString("Path")
        Dim intWidth As Integer = CInt(Val(objQueryString("Width")))
        Dim intHeight As Integer = CInt(Val(objQueryString("Height")))
        Dim blnCrop As Boolean = String.Equals(objQueryString("ResizeMode"), ImageResizeMode.Crop.ToString, StringComparison.OrdinalIgnoreCase)

        ' ImageQuality is a number, or "high" (100), "low" (50) or anything else (85).
        Dim strQuality As String = objQueryString("ImageQuality")
        If strQuality Is Nothing Then strQuality = ""
        strQuality = strQuality.ToLower
        Dim lngQuality As Long
        If IsNumeric(strQuality) Then
            lngQuality = CLng(strQuality)
        Else
            Select Case strQuality
                Case "high"
                    lngQuality = 100
                Case "low"
                    lngQuality = 50
                Case Else
                    lngQuality = 85
            End Select
        End If

        Dim blnJpeg As Boolean = Regex.IsMatch(strImagePath, "\.jpe?g$", RegexOptions.IgnoreCase)
        Dim strHomePath As String = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath

        ' A local image is read from disk, and its write time joins the cache ID so an edited
        ' file is resized again. Any other image is downloaded.
        Dim strFileName As String = Nothing
        Dim strStamp As String = ""
        If Utils.IsLocalImage(strImagePath) Then
            If strImagePath.StartsWith("/") OrElse strImagePath.StartsWith("~") Then
                strFileName = context.Server.MapPath(strImagePath)
            Else
                strFileName = Path.Combine(strHomePath, strImagePath)
            End If
            strStamp = File.GetLastWriteTimeUtc(strFileName).Ticks.ToString
        End If

        Dim strExtension As String
        If blnJpeg Then
            objResponse.ContentType = "image/jpeg"
            strExtension = ".jpg"
        Else
            objResponse.ContentType = "image/png"
            strExtension = ".png"
        End If
        If IsOn(objQueryString("ClientCache")) Then
            objResponse.Cache.SetCacheability(HttpCacheability.Public)
            objResponse.Cache.SetExpires(Date.Now.AddHours(Val(objQueryString("ClientCacheExpiration"))))
        End If

        ' The server cache is on unless ServerCache says otherwise.
        Dim strCacheFolder As String = Path.Combine(strHomePath, "DreamSlider", "Cache")
        Dim objImageStore As IImageStore = New ImageStore(strCacheFolder)
        Dim strCacheId As String = Utils.MD5CalcString(String.Join("|", strImagePath, strStamp, intWidth, intHeight, blnCrop, lngQuality)) & strExtension
        Dim strServerCache As String = objQueryString("ServerCache")
        If strServerCache Is Nothing Then strServerCache = "true"
        Dim blnServerCache As Boolean = IsOn(strServerCache)
        If blnServerCache AndAlso objImageStore.TryTransmitIfContains(strCacheId, New HttpResponseWrapper(objResponse), strCacheFolder) Then Exit Sub

        Dim arrData As Byte()
        Dim objImage As Drawing.Image
        If strFileName Is Nothing Then
            Dim objWebClient As New Net.WebClient
            objImage = Drawing.Image.FromStream(New MemoryStream(objWebClient.DownloadData(strImagePath)))
        Else
            objImage = Drawing.Image.FromFile(strFileName)
        End If
        Using objImage
            If intWidth <= 0 AndAlso intHeight <= 0 Then
                intWidth = objImage.Width
                intHeight = objImage.Height
            End If
            If intWidth <= 0 Then intWidth = objImage.Width * intHeight \ objImage.Height
            If intHeight <= 0 Then intHeight = objImage.Height * intWidth \ objImage.Width
            ' Fit scales the whole image into the area, Crop fills the area and cuts what
            ' overflows; both centre it.
            Dim dblScale As Double
            If blnCrop Then
                dblScale = Math.Max(intWidth / objImage.Width, intHeight / objImage.Height)
            Else
                dblScale = Math.Min(intWidth / objImage.Width, intHeight / objImage.Height)
            End If
            Dim intDrawWidth As Integer = CInt(objImage.Width * dblScale)
            Dim intDrawHeight As Integer = CInt(objImage.Height * dblScale)
            Using objBitmap As New Bitmap(intWidth, intHeight), objGraphics As Graphics = Graphics.FromImage(objBitmap), objStream As New MemoryStream
                objGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                ' A JPEG has no transparency, so the margins of a fitted image are white.
                If blnJpeg Then objGraphics.Clear(Color.White)
                objGraphics.DrawImage(objImage, (intWidth - intDrawWidth) \ 2, (intHeight - intDrawHeight) \ 2, intDrawWidth, intDrawHeight)
                If blnJpeg Then
                    Dim objEncoderParameters As New EncoderParameters(1)
                    objEncoderParameters.Param(0) = New EncoderParameter(Imaging.Encoder.Quality, lngQuality)
                    Dim objJpegCodec As ImageCodecInfo = Nothing
                    For Each objCodec As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
                        If objCodec.MimeType = "image/jpeg" Then
                            objJpegCodec = objCodec
                            Exit For
                        End If
                    Next
                    objBitmap.Save(objStream, objJpegCodec, objEncoderParameters)
                Else
                    objBitmap.Save(objStream, ImageFormat.Png)
                End If
                arrData = objStream.ToArray()
            End Using
        End Using

        If blnServerCache Then objImageStore.Add(strCacheId, arrData)
        objResponse.BinaryWrite(arrData)
    End Sub

End Class
