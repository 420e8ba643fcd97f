Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports DotNetNuke.Entities.Portals

''' <summary>Handlers/Image.ashx: the image at Path resized to Width x Height by ResizeMode, kept in the server cache.</summary>
Public Class ImageHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Private Shared Function IsOn(ByVal v As String) As Boolean
        Return v IsNot Nothing AndAlso (v.ToLower = "true" OrElse v.ToLower = "enable")
    End Function

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim q As NameValueCollection = context.Request.QueryString, r As HttpResponse = context.Response
        Dim src As String = q("Path"), w As Integer = CInt(Val(q("Width"))), h As Integer = CInt(Val(q("Height")))
        Dim crop As Boolean = String.Equals(q("ResizeMode"), ImageResizeMode.Crop.ToString, StringComparison.OrdinalIgnoreCase)
        Dim qs As String = If(q("ImageQuality"), "").ToLower
        Dim quality As Long = If(IsNumeric(qs), CLng(qs), If(qs = "high", 100, If(qs = "low", 50, 85)))
        Dim jpeg As Boolean = Regex.IsMatch(src, "\.jpe?g$", RegexOptions.IgnoreCase)
        Dim home As String = PortalController.GetCurrentPortalSettings().HomeDirectoryMapPath
        Dim file As String = Nothing, stamp As String = ""
        If Utils.IsLocalImage(src) Then
            file = If(src.StartsWith("/") OrElse src.StartsWith("~"), context.Server.MapPath(src), Path.Combine(home, src))
            stamp = IO.File.GetLastWriteTimeUtc(file).Ticks.ToString
        End If
        r.ContentType = If(jpeg, "image/jpeg", "image/png")
        If IsOn(q("ClientCache")) Then
            r.Cache.SetCacheability(HttpCacheability.Public)
            r.Cache.SetExpires(Date.Now.AddHours(Val(q("ClientCacheExpiration"))))
        End If
        Dim folder As String = Path.Combine(home, "DreamSlider", "Cache")
        Dim store As IImageStore = New ImageStore(folder)
        Dim id As String = Utils.MD5CalcString(String.Join("|", src, stamp, w, h, crop, quality)) & If(jpeg, ".jpg", ".png")
        Dim cache As Boolean = IsOn(If(q("ServerCache"), "true"))
        If cache AndAlso store.TryTransmitIfContains(id, New HttpResponseWrapper(r), folder) Then Return
        Dim data As Byte()
        Using img As Drawing.Image = If(file Is Nothing, Drawing.Image.FromStream(New MemoryStream(New Net.WebClient().DownloadData(src))), Drawing.Image.FromFile(file))
            If w <= 0 AndAlso h <= 0 Then w = img.Width : h = img.Height
            If w <= 0 Then w = img.Width * h \ img.Height
            If h <= 0 Then h = img.Height * w \ img.Width
            ' Fit scales the whole image into the area, Crop fills the area and cuts what overflows; both centre it.
            Dim s As Double = If(crop, Math.Max(w / img.Width, h / img.Height), Math.Min(w / img.Width, h / img.Height))
            Dim dw As Integer = CInt(img.Width * s), dh As Integer = CInt(img.Height * s)
            Using bmp As New Bitmap(w, h), g As Graphics = Graphics.FromImage(bmp), ms As New MemoryStream
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                If jpeg Then g.Clear(Color.White)
                g.DrawImage(img, (w - dw) \ 2, (h - dh) \ 2, dw, dh)
                If jpeg Then
                    Dim ep As New EncoderParameters(1)
                    ep.Param(0) = New EncoderParameter(Imaging.Encoder.Quality, quality)
                    bmp.Save(ms, ImageCodecInfo.GetImageEncoders().First(Function(c) c.MimeType = "image/jpeg"), ep)
                Else
                    bmp.Save(ms, ImageFormat.Png)
                End If
                data = ms.ToArray()
            End Using
        End Using
        If cache Then store.Add(id, data)
        r.BinaryWrite(data)
    End Sub
End Class
