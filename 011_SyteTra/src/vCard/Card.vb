' Represents one vCard contact as a set of string properties and two addresses. Load reads a file
' or stream as text and hands it to Parse. Parse unfolds continuation lines into name/value pairs
' and passes each complete pair to AssignField, which maps it onto a property by property name and
' type parameters. BuildCard turns the properties back into version 2.1 text; SaveAs and GetStream
' both use it. The photo is kept as base64 JPEG text, either taken raw from a PHOTO line or
' encoded from an image shrunk to at most 64×64. Phone numbers pass through a PhoneNumberConverter
' for country code 49 on both reading and writing.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions


Namespace vCard
Public Class Card

    ''' <summary>
    ''' Written as the CHARSET parameter of every text property that BuildCard emits.
    ''' </summary>
    Const charSet As String = "utf-8"

    Property DisplayName As String
    Property GivenName As String
    Property Surname As String
    Property CompanyName As String
    Property BusinessHomePage As String
    Property BusinessAddress As Address
    Property HomeAddress As Address
    Property BusinessFax As String
    Property BusinessPhone As String
    Property CompanyMainPhone As String
    Property HomePhone As String
    Property MobilePhone As String
    Property EmailAddress1 As String
    Property ImAddress As String


    Public Class Address
        Property City As String
        Property CountryOrRegion As String
        Property PostalCode As String
        Property State As String
        Property Street As String
    End Class

    ''' <summary>
    ''' Base64 text with embedded line breaks. It is shared by the Photo property, by AssignField
    ''' (which stores the PHOTO value as it stands) and by BuildCard (which folds it on output).
    ''' </summary>
    Protected photoBase64 As String = Nothing
    Public Property Photo As Image
        Get
            If photoBase64 Is Nothing Then
                Return Nothing
            Else
                Try
                    ' Decodes on every read, so each call returns a new image. Bad base64 or bad
                    ' image data is logged and yields Nothing.
                    Return Bitmap.FromStream(New System.IO.MemoryStream(Convert.FromBase64String(photoBase64)))
                Catch ex As Exception
                    Logging.TraceError(ex)
                    Return Nothing
                End Try
            End If
        End Get
        Set(value As Image)
            If value Is Nothing Then
                photoBase64 = Nothing
            Else
                Try
                    Dim originalImg As Image = value

                    ' If either side exceeds 64, the image is stretched to exactly 64×64 without
                    ' keeping its aspect ratio; a 200×100 image becomes 64×64. Smaller images are
                    ' encoded at their own size.
                    If originalImg.Width > 64 OrElse originalImg.Height > 64 Then
                        originalImg = ResizeImage(value, 64, 64)
                    End If

                    Dim bytes As Byte()
                    Using ms As New System.IO.MemoryStream()
                        originalImg.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)

                        bytes = ms.ToArray()
                    End Using
                    ' Only the resized copy made here is disposed; the image the caller passed in
                    ' is left alone.
                    If originalImg IsNot value Then
                        originalImg.Dispose()
                    End If

                    ' InsertLineBreaks splits the text into 76-character lines. BuildCard turns
                    ' each line break into a folded continuation line.
                    photoBase64 = System.Convert.ToBase64String(bytes, System.Base64FormattingOptions.InsertLineBreaks)
                Catch ex As Exception
                    ' On failure, photoBase64 keeps whatever value it held before.
                    Logging.TraceError(ex)
                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' Draws the whole source stretched into a width × height bitmap that keeps the source
    ''' resolution.
    ''' </summary>
    Private Shared Function ResizeImage(ByVal sourceImage As Image, ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim destRect = New Rectangle(0, 0, width, height)
        Dim destImage = New Bitmap(width, height)

        destImage.SetResolution(sourceImage.HorizontalResolution, sourceImage.VerticalResolution)

        Using gfx = System.Drawing.Graphics.FromImage(destImage)
            gfx.CompositingMode = Drawing2D.CompositingMode.SourceCopy
            gfx.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            gfx.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            gfx.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            gfx.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality

            Using wrapMode = New System.Drawing.Imaging.ImageAttributes()
                ' Mirrored tiling gives the high-quality filter valid pixels to sample past the
                ' image edges, which avoids dark borders.
                wrapMode.SetWrapMode(Drawing2D.WrapMode.TileFlipXY)
                gfx.DrawImage(sourceImage, destRect, 0, 0, sourceImage.Width, sourceImage.Height, GraphicsUnit.Pixel, wrapMode)
            End Using
        End Using

        Return destImage
    End Function

    ''' <summary>
    ''' When the property name contains both "quoted" and "printable" (in any case), each
    ''' space-separated word is wrapped as an iso-8859-1 Q-encoded word. The attachment's Name then
    ''' comes back decoded, and the words are rejoined with single spaces. Any other value is
    ''' returned unchanged.
    ''' </summary>
    Private Function GetValue(name As String, value As String) As String
        If name.ToLower.Contains("quoted") AndAlso name.ToLower.Contains("printable") Then
            Dim resValue = ""

            Dim values As String() = value.Split(" "c)

            For Each val As String In values
                Dim tmp As System.Net.Mail.Attachment = System.Net.Mail.Attachment.CreateAttachmentFromString("", $"=?iso-8859-1?Q?{val}?=")
                resValue += tmp.Name + " "
            Next

            Return resValue.Trim()
        Else
            Return value
        End If
    End Function
    ''' <summary>
    ''' Empty names or values are ignored. The name is uppercased so that the Contains checks on
    ''' type parameters match in any case. A later property of the same kind overwrites an earlier
    ''' one. Phone numbers are canonicalized and skip GetValue.
    ''' </summary>
    Protected Sub AssignField(name As String, value As String)
        If String.IsNullOrEmpty(name) Then
            Return
        End If

        If String.IsNullOrEmpty(value) Then
            Return
        End If

        Try
            name = name.ToUpper()

            Dim Conv As New SyteTra.TK.PhoneNumberConverter(New SyteTra.TK.TKSetting With {.CountryCode = "49"})
            Dim components As String()

            ' Matches N alone or N followed by parameters, but not NICKNAME or NOTE. The value's
            ' components are read as family name, then given name.
            If Regex.IsMatch(name, "^N([:;]|$)", RegexOptions.IgnoreCase) Then
                components = value.Split(";"c)

                If components.Length > 0 Then
                    Surname = GetValue(name, components(0))
                End If
                If components.Length > 1 Then
                    GivenName = GetValue(name, components(1))
                End If
            ElseIf Regex.IsMatch(name, "^FN[:;]*", RegexOptions.IgnoreCase) Then
                DisplayName = GetValue(name, value)
            ElseIf Regex.IsMatch(name, "^ORG[:;]*", RegexOptions.IgnoreCase) Then
                components = value.Split(";"c)

                If components.Length > 0 Then
                    CompanyName = GetValue(name, components(0))
                End If
            ElseIf Regex.IsMatch(name, "^(TEL|X-MS-TEL)[:;]", RegexOptions.IgnoreCase) Then
                ' Tests run in order and the first match wins: "TEL;HOME;CELL" ends up in
                ' HomePhone. A home or cell fax, and any type not listed here, is dropped.
                If name.Contains("WORK") AndAlso Not name.Contains("FAX") Then
                    BusinessPhone = Conv.GetCanonicalPhoneNumber(value, False)
                ElseIf name.Contains("WORK") AndAlso name.Contains("FAX") Then
                    BusinessFax = Conv.GetCanonicalPhoneNumber(value, False)
                ElseIf name.Contains("HOME") AndAlso Not name.Contains("FAX") Then
                    HomePhone = Conv.GetCanonicalPhoneNumber(value, False)
                ElseIf name.Contains("CELL") AndAlso Not name.Contains("FAX") Then
                    MobilePhone = Conv.GetCanonicalPhoneNumber(value, False)
                ElseIf name.Contains("COMPANY") AndAlso Not name.Contains("FAX") Then
                    CompanyMainPhone = Conv.GetCanonicalPhoneNumber(value, False)
                End If
            ElseIf Regex.IsMatch(name, "^EMAIL[:;]", RegexOptions.IgnoreCase) Then
                ' Only addresses typed INTERNET are kept.
                If name.Contains("INTERNET") Then
                    EmailAddress1 = GetValue(name, value)
                End If
            ElseIf Regex.IsMatch(name, "^X-MS-IMADDRESS[:;]", RegexOptions.IgnoreCase) Then
                ImAddress = GetValue(name, value)
            ElseIf Regex.IsMatch(name, "^URL[:;]", RegexOptions.IgnoreCase) Then
                If name.Contains("WORK") Then
                    BusinessHomePage = GetValue(name, value)
                End If
            ElseIf Regex.IsMatch(name, "^ADR[:;]", RegexOptions.IgnoreCase) Then
                ' Components 0 and 1 are skipped; 2 through 6 become street, city, state, postal
                ' code and country, matching GetAddrString's two leading empty fields. An ADR with
                ' neither WORK nor HOME is discarded.
                components = value.Split(";"c)

                Dim adr = New Address

                If components.Length > 2 Then
                    adr.Street = GetValue(name, components(2))
                End If
                If components.Length > 3 Then
                    adr.City = GetValue(name, components(3))
                End If
                If components.Length > 4 Then
                    adr.State = GetValue(name, components(4))
                End If
                If components.Length > 5 Then
                    adr.PostalCode = GetValue(name, components(5))
                End If
                If components.Length > 6 Then
                    adr.CountryOrRegion = GetValue(name, components(6))
                End If


                If name.Contains("WORK") Then
                    BusinessAddress = adr
                ElseIf name.Contains("HOME") Then
                    HomeAddress = adr
                End If
            ElseIf Regex.IsMatch(name, "^PHOTO[:;]", RegexOptions.IgnoreCase) Then
                ' "ENCODING=B" also matches "ENCODING=BASE64", the form BuildCard writes. The
                ' value is stored raw, with the line breaks Parse inserted between chunks.
                If name.Contains("JPEG") AndAlso name.Contains("ENCODING=B") Then
                    photoBase64 = value
                End If
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Splits the text into lines at CRLF, LF or CR and joins continuation lines (those starting
    ''' with a space or tab) onto the current value. Each property is passed to AssignField once its
    ''' last continuation line has been read.
    ''' </summary>
    Protected Sub Parse(content As String)
        If String.IsNullOrEmpty(content) Then
            Return
        End If

        Try
            Dim lines As String() = content.Split(New String() {vbCrLf, vbLf, vbCr}, StringSplitOptions.None)

            For idx As Integer = 0 To lines.Length - 1
                ' Any CR or LF left after splitting is removed, so each entry holds only the line text.
                lines(idx) = lines(idx).Replace(vbLf, "").Replace(vbCr, "")
            Next

            Dim currentName As String = "", currentValue As String = ""

            For idx As Integer = 0 To lines.Length - 1
                Dim line As String = lines(idx)

                If line.Trim() = String.Empty Then
                    ' A blank line passes on the pair held so far, which may repeat the last
                    ' property's assignment with the same value.
                    If Not String.IsNullOrEmpty(currentName) AndAlso Not String.IsNullOrEmpty(currentValue) Then
                        AssignField(currentName, currentValue)
                    End If
                    Continue For
                Else
                    If line.StartsWith(" ") OrElse line.StartsWith(vbTab) Then
                        ' Base64 chunks are joined with a newline, so BuildCard folds the photo
                        ' again as it was read. Text chunks keep their folding whitespace.
                        If currentName.ToUpper().Contains("ENCODING=B") Then
                            currentValue &= line.Trim() + Environment.NewLine
                        Else
                            currentValue &= line
                        End If

                        ' While the next line is also a continuation, keep collecting before
                        ' assigning.
                        If idx + 1 < lines.Length Then
                            If lines(idx + 1).StartsWith(" ") OrElse lines(idx + 1).StartsWith(vbTab) Then
                                Continue For
                            End If
                        End If
                    End If

                    ' A continuation line keeps the current name and the value built so far.
                    Dim p As Integer = line.IndexOf(":"c)

                    ' Only a non-continuation line with a colon starts a new property. It is split
                    ' at the first colon, so "NOTE:a:b" gives name "NOTE" and value "a:b".
                    If p <> -1 AndAlso Not (line.StartsWith(" ") OrElse line.StartsWith(vbTab)) Then
                        currentName = line.Substring(0, p)
                        currentValue = line.Substring(p + 1)
                    End If

                    'Does the value end here or continue on the next line?
                    If idx + 1 < lines.Length Then
                        If lines(idx + 1).StartsWith(" ") OrElse lines(idx + 1).StartsWith(vbTab) Then
                            Continue For
                        End If
                    End If

                    'Now use name and value
                    If Not String.IsNullOrEmpty(currentName) AndAlso Not String.IsNullOrEmpty(currentValue) Then
                        AssignField(currentName, currentValue)
                    End If
                End If

            Next

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reads as UTF-8 unless a byte-order mark says otherwise. Errors are logged and may leave the
    ''' card partly filled.
    ''' </summary>
    Sub Load(file As String)
        Try
            Dim cont As String = Nothing
            Using sr As New StreamReader(file, New UTF8Encoding(False), True, 4096)
                cont = sr.ReadToEnd()
            End Using

            Parse(cont)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Disposing the reader also closes the stream the caller passed in.
    ''' </summary>
    Sub Load(stream As MemoryStream)
        Try
            Dim cont As String = Nothing
            Using sr As New StreamReader(stream, New UTF8Encoding(False), True, 4096)
                cont = sr.ReadToEnd()
            End Using

            Parse(cont)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Two empty leading components put the street at index 2, where AssignField expects it;
    ''' missing fields are written as empty.
    ''' </summary>
    Private Function GetAddrString(address As Address, type As String) As String
        Return $"ADR;{type};CHARSET={charSet}:;;{If(String.IsNullOrEmpty(address.Street), "", address.Street)};{If(String.IsNullOrEmpty(address.City), "", address.City)};{If(String.IsNullOrEmpty(address.State), "", address.State)};{If(String.IsNullOrEmpty(address.PostalCode), "", address.PostalCode)};{If(String.IsNullOrEmpty(address.CountryOrRegion), "", address.CountryOrRegion)}"
    End Function
    ''' <summary>
    ''' Emits a line only for non-empty properties and canonicalizes phone numbers again. On an
    ''' exception, the text built so far is still returned.
    ''' </summary>
    Protected Function BuildCard() As String
        Dim Conv As New SyteTra.TK.PhoneNumberConverter(New SyteTra.TK.TKSetting With {.CountryCode = "49"})

        Dim sb As New StringBuilder()

        Try
            sb.AppendLine("BEGIN:VCARD")
            sb.AppendLine("VERSION:2.1")

            If Not String.IsNullOrEmpty(GivenName) OrElse Not String.IsNullOrEmpty(Surname) Then
                sb.AppendLine($"N;CHARSET={charSet}:{If(String.IsNullOrEmpty(Surname), "", Me.Surname)};{If(String.IsNullOrEmpty(GivenName), "", Me.GivenName)}")
            End If
            If Not String.IsNullOrEmpty(DisplayName) Then
                sb.AppendLine($"FN;CHARSET={charSet}:{DisplayName}")
            End If
            If Not String.IsNullOrEmpty(CompanyName) Then
                sb.AppendLine($"ORG;CHARSET={charSet}:{Me.CompanyName}")
            End If
            If Not String.IsNullOrEmpty(BusinessPhone) Then
                sb.AppendLine($"TEL;WORK;VOICE;CHARSET={charSet}:{Conv.GetCanonicalPhoneNumber(BusinessPhone, False)}")
            End If
            If Not String.IsNullOrEmpty(BusinessFax) Then
                sb.AppendLine($"TEL;WORK;FAX;CHARSET={charSet}:{Conv.GetCanonicalPhoneNumber(BusinessFax, False)}")
            End If
            If Not String.IsNullOrEmpty(HomePhone) Then
                sb.AppendLine($"TEL;HOME;VOICE;CHARSET={charSet}:{Conv.GetCanonicalPhoneNumber(HomePhone, False)}")
            End If
            If Not String.IsNullOrEmpty(MobilePhone) Then
                sb.AppendLine($"TEL;CELL;VOICE;CHARSET={charSet}:{Conv.GetCanonicalPhoneNumber(MobilePhone, False)}")
            End If
            If Not String.IsNullOrEmpty(CompanyMainPhone) Then
                sb.AppendLine($"X-MS-TEL;COMPANY;VOICE;CHARSET={charSet}:{Conv.GetCanonicalPhoneNumber(CompanyMainPhone, False)}")
            End If
            If Not String.IsNullOrEmpty(EmailAddress1) Then
                sb.AppendLine($"EMAIL;INTERNET;PREF;CHARSET={charSet}:{EmailAddress1}")
            End If
            If Not String.IsNullOrEmpty(ImAddress) Then
                sb.AppendLine($"X-MS-IMADDRESS;CHARSET={charSet}:{ImAddress}")
            End If
            If Not String.IsNullOrEmpty(BusinessHomePage) Then
                sb.AppendLine($"URL;WORK;CHARSET={charSet}:{BusinessHomePage}")
            End If
            If BusinessAddress IsNot Nothing Then
                ' The address is written when any one of its five fields is non-empty.
                If Not (String.IsNullOrEmpty(BusinessAddress.Street) AndAlso String.IsNullOrEmpty(BusinessAddress.City) AndAlso String.IsNullOrEmpty(BusinessAddress.State) AndAlso String.IsNullOrEmpty(BusinessAddress.CountryOrRegion)) OrElse Not String.IsNullOrEmpty(BusinessAddress.PostalCode) Then
                    sb.AppendLine(GetAddrString(BusinessAddress, "WORK"))
                End If
            End If
            If HomeAddress IsNot Nothing Then
                If Not (String.IsNullOrEmpty(HomeAddress.Street) AndAlso String.IsNullOrEmpty(HomeAddress.City) AndAlso String.IsNullOrEmpty(HomeAddress.State) AndAlso String.IsNullOrEmpty(HomeAddress.CountryOrRegion)) OrElse Not String.IsNullOrEmpty(HomeAddress.PostalCode) Then
                    sb.AppendLine(GetAddrString(HomeAddress, "HOME"))
                End If
            End If
            If photoBase64 IsNot Nothing Then
                sb.AppendLine($"PHOTO;TYPE=JPEG;ENCODING=BASE64:")
                ' Each base64 line becomes a continuation line starting with a space. The
                ' following blank lines end the PHOTO value for readers.
                sb.AppendLine(" " + photoBase64.Replace(Environment.NewLine, Environment.NewLine + " "))
                sb.AppendLine()
                sb.AppendLine()
            End If
            ' The time is converted to UTC first so that the literal Z suffix holds.
            sb.AppendLine("REV:" + Date.Now.ToUniversalTime().ToString("yyyyMMdd'T'HHmmss'Z'"))
            sb.AppendLine("END:VCARD")
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

        Return sb.ToString()
    End Function
    Sub SaveAs(file As String)
        Try
            ' Overwrites any existing file and writes UTF-8 without a byte-order mark.
            Using sr As New StreamWriter(file, False, New UTF8Encoding(False))
                sr.Write(BuildCard())
            End Using

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns a new MemoryStream over the card's UTF-8 bytes; the caller owns and disposes it.
    ''' </summary>
    Function GetStream() As Stream
        Dim cont As String = BuildCard()
        Dim utf8 As New UTF8Encoding(False)
        Dim byteArray As Byte() = utf8.GetBytes(cont)

        Dim memStream As New MemoryStream(byteArray)
        memStream.Position = 0
        Return memStream
    End Function

End Class
End Namespace
