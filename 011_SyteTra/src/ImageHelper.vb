''' <summary>
''' Converts images to and from Base64 text via ImageConverter, scales images with high-quality
''' resampling, translates colors between the WPF and GDI+ color structures, and paints a
''' translucent fill over a bitmap. The conversion and resize methods log exceptions instead of
''' throwing. On failure they return Nothing, an empty string, or a possibly blank target bitmap.
''' </summary>
Public Class ImageHelper
    ''' <summary>
    ''' Returns Nothing for null or empty input, for decoding to zero bytes, and when the Base64
    ''' text or image data is invalid (logged).
    ''' </summary>
    Public Shared Function GetImageFromBase64String(ImageData As String) As Image
        Try
            If Not String.IsNullOrEmpty(ImageData) Then
                Dim bytes() As Byte = Convert.FromBase64String(ImageData)
                If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
                    Dim ImageConverter As New ImageConverter
                    Return ImageConverter.ConvertFrom(bytes)
                End If
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns "" for Nothing or on failure. The Base64 output contains no line breaks.
    ''' </summary>
    Public Shared Function GetBase64StringFromImage(Image As Image) As String
        Try
            If Image IsNot Nothing Then
                Dim ImageConverter As New ImageConverter
                Dim bytes() As Byte = ImageConverter.ConvertTo(Image, GetType(Byte()))
                Return Convert.ToBase64String(bytes, Base64FormattingOptions.None)
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Aspect ratio is not kept: an 800x600 image with a 400x400 limit comes back as 400x400. An
    ''' image already within both limits is returned as the same instance.
    ''' </summary>
    Public Shared Function Image_MaxSize(Image As Image, ByVal MaxWidth As Integer, ByVal MaxHeight As Integer) As Image
        If Image Is Nothing Then Return Nothing
        If Image.Width > MaxWidth Or Image.Height > MaxHeight Then
            Return ResizeImage(Image, MaxWidth, MaxHeight)
        End If
        Return Image
    End Function

    ''' <summary>
    ''' The target bitmap is created outside the Try, so invalid sizes throw to the caller, while a
    ''' drawing failure is only logged and returns the blank bitmap.
    ''' </summary>
    Public Shared Function ResizeImage(Image As Image, ByVal Width As Integer, ByVal Height As Integer) As Image
        If Image Is Nothing Then Return Nothing

        Dim destRect As New Rectangle(0, 0, Width, Height)
        Dim destImage As New Bitmap(Width, Height)
        Try

            destImage.SetResolution(Image.HorizontalResolution, Image.VerticalResolution)


            Using g As Graphics = Graphics.FromImage(destImage)
                ' SourceCopy writes source pixels, alpha included, instead of blending them onto
                ' the empty target.
                g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                Using wrapMode As New System.Drawing.Imaging.ImageAttributes()
                    ' Mirroring at the edges gives the bicubic filter real pixels to sample past
                    ' the border, which avoids a faint dark fringe around the result.
                    wrapMode.SetWrapMode(Drawing2D.WrapMode.TileFlipXY)
                    g.DrawImage(Image, destRect, 0, 0, Image.Width, Image.Height, GraphicsUnit.Pixel, wrapMode)
                End Using
            End Using
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return destImage
    End Function

    Public Shared Function CColorMediaToDrawing(ByVal Color As System.Windows.Media.Color) As System.Drawing.Color
        Return Drawing.Color.FromArgb(Color.A, Color.R, Color.G, Color.B)
    End Function

    Public Shared Function CColorDrawingToMedia(ByVal Color As System.Drawing.Color) As System.Windows.Media.Color
        Return System.Windows.Media.Color.FromArgb(Color.A, Color.R, Color.G, Color.B)
    End Function

    Public Shared Function GetImageWithRectangle(ByVal bmp As Bitmap, ByVal FillColor As Color) As Bitmap
        ' An unset color (the default structure value) becomes white at alpha 160.
        If FillColor = Nothing Then FillColor = Color.FromArgb(160, Color.White)
        ' Paints directly onto the caller's bitmap and returns that same instance rather than a
        ' copy.
        Using g As Graphics = Graphics.FromImage(bmp)
            Using brush As New SolidBrush(FillColor)
                g.FillRectangle(brush, 0, 0, bmp.Width, bmp.Height)
            End Using
        End Using
        Return bmp
    End Function


End Class
