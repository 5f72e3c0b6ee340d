' Turns free-form phone numbers into a canonical "+country…" form, a readable form and a dialable
' string, using country and city tables unpacked from gzip-compressed XML resources. CountryInfo
' and CityInfo each load their table once into a shared XPathDocument and find a record by trying
' longer and longer prefixes of the number, stopping at the first match. PhoneNumberConverter
' keeps its working number in PhoneNumberText, which its public methods overwrite before reading
' it back through the cleaning PhoneNumber property. It reads prefixes, codes and lengths from an
' I_TKSetting. A country's dialing rules are templates whose letters E, F/I and G become format
' placeholders for the country code, the area code and the rest.
Imports System.Xml.XPath
Imports System.Xml
Imports System.IO.Compression
Imports System.IO

Namespace TK
    ''' <summary>
    ''' Holds one country record: display name, country code and the three dialing-rule templates
    ''' that NumberToCall and GetCanonicalPhoneNumber fill in. A failed lookup leaves Code empty,
    ''' and callers test that to detect it.
    ''' </summary>
    Public Class CountryInfo
        ''' <summary>
        ''' Both fields are set only by the constructor once the table is available, and Init
        ''' depends on them.
        ''' </summary>
        Private navCountries As XPathNavigator
        Private xmlnsManager As XmlNamespaceManager

        ''' <summary>
        ''' Shared by all instances, so the resource is decompressed and parsed at most once per
        ''' successful load.
        ''' </summary>
        Private Shared m_docCountries As XPathDocument = Nothing

        ''' <summary>
        ''' Lazily parses the gzip resource. On failure it logs and returns Nothing, and because the
        ''' field stays Nothing, the next access tries the load again.
        ''' </summary>
        Private Shared ReadOnly Property DocCountries As XPathDocument
            Get
                If m_docCountries IsNot Nothing Then
                    Return m_docCountries
                End If
                Try

                    ' The MemoryStream feeds the GZipStream, which decompresses while
                    ' XPathDocument reads. The document is fully built before both streams are
                    ' disposed.
                    Using Strm = New MemoryStream(My.Resources.Resources.countries)
                        Using zipStream = New GZipStream(Strm, CompressionMode.Decompress)
                            m_docCountries = New XPathDocument(zipStream)
                        End Using

                    End Using

                Catch ex As Exception
                    SyteTra.Logging.TraceError(ex)
                End Try
                Return m_docCountries
            End Get
        End Property

        Public Property Code As String = ""
        Public Property Name As String = ""
        Public Property SameAreaRule As String = ""
        Public Property LongDistanceRule As String = ""
        Public Property InternationalRule As String = ""

        ''' <summary>
        ''' The input is either a bare table ID or a "+"-prefixed number. On any failure the
        ''' properties keep their empty defaults rather than throwing.
        ''' </summary>
        Sub New(ByVal countryId As String)
            Try
                If String.IsNullOrEmpty(countryId) Then
                    Exit Sub
                End If
                If DocCountries Is Nothing Then
                    Exit Sub
                End If
                navCountries = DocCountries.CreateNavigator
                xmlnsManager = New XmlNamespaceManager(navCountries.NameTable)
                ' The table's elements live in this namespace, so every XPath in Init has to use
                ' the "x" prefix.
                xmlnsManager.AddNamespace("x", "http://www.w3.org/2001/XMLSchema")

                ' Normale LÃ¤ndercodes
                If Not countryId.StartsWith("+") Then
                    ' A bare ID is looked up exactly once, with no prefix search.
                    Call Init(countryId)
                    Exit Sub
                End If
                ' Performance Problem bei cool framework
                ' Auf der Xml zu suchen kostet Zeit
                For t = 1 To countryId.Length - 1 ' If codes are like +44,+43 we can cut strings
                    If Init(countryId.Substring(1, t)) Then
                        ' If codes are like +444,+431 we can cut strings
                        ' And search for larger codes
                        ' Is faster than search and error
                        Exit Sub
                    End If
                Next
            Catch ex As Exception
                Call Logging.TraceError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only when the record and all five child elements exist. Properties assigned
        ''' before a missing element is found keep their new values even though False is returned.
        ''' </summary>
        Private Function Init(ByVal countryId As String) As Boolean
            Try
                If String.IsNullOrEmpty(countryId) Then
                    Return False
                End If
                ' The ID is pasted into the XPath literal between double quotes, so it has to be
                ' plain digits for the query to stay valid.
                Dim p = String.Format("/x:countries/x:country[@ID=""{0}""]", countryId)
                Dim oCountry As Object = navCountries.SelectSingleNode(p, xmlnsManager)
                If oCountry Is Nothing Then
                    Return False
                End If
                Dim oName = oCountry.SelectSingleNode("x:name", xmlnsManager)
                If oName Is Nothing Then
                    Return False
                End If
                name = oName.Value
                ' A localized name replaces the default one when the record has an element named
                ' after the installed UI language. A "de" culture, for example, looks for
                ' x:name_de.
                Dim userLanguage = String.Format("x:name_{0}", Globalization.CultureInfo.InstalledUICulture.TwoLetterISOLanguageName.ToLower)
                oName = oCountry.SelectSingleNode(userLanguage, xmlnsManager)
                If oName IsNot Nothing Then
                    Name = oName.Value
                End If

                Dim oCode = oCountry.SelectSingleNode("x:countryCode", xmlnsManager)
                If oCode Is Nothing Then
                    Return False
                End If
                Code = CStr(oCode.Value)
                oCode = oCountry.SelectSingleNode("x:SameAreaRule", xmlnsManager)
                If oCode Is Nothing Then
                    Return False
                End If
                SameAreaRule = CStr(oCode.Value)
                oCode = oCountry.SelectSingleNode("x:LongDistanceRule", xmlnsManager)
                If oCode Is Nothing Then
                    Return False
                End If
                LongDistanceRule = CStr(oCode.Value)
                oCode = oCountry.SelectSingleNode("x:InternationalRule", xmlnsManager)
                If oCode Is Nothing Then
                    Return False
                End If
                InternationalRule = CStr(oCode.Value)
                Return True
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Resolves a "+"-prefixed number to the first city record whose ID is a prefix of it. It
    ''' exposes the city name, the country code from the record and the area code derived from the
    ''' ID.
    ''' </summary>
    Public Class CityInfo
        Private navCities As XPathNavigator = Nothing
        Private countryId As String = ""
        Private id As String = ""
        ''' <summary>
        ''' Shared and loaded lazily in the same way as the country table, with a retry on the next
        ''' access after a failed load.
        ''' </summary>
        Private Shared m_docCities As XPathDocument = Nothing

        Private Shared ReadOnly Property DocCities As XPathDocument
            Get
                If m_docCities IsNot Nothing Then
                    Return m_docCities
                End If
                Try
                    Using Strm = New MemoryStream(My.Resources.Resources.cities)
                        Using zipStream = New GZipStream(Strm, CompressionMode.Decompress)
                            m_docCities = New XPathDocument(zipStream)
                        End Using

                    End Using
                Catch ex As Exception
                    SyteTra.Logging.TraceError(ex)
                End Try
                Return m_docCities
            End Get
        End Property

        Public Property Name As String = ""
        ''' <summary>
        ''' Gives the countryID attribute of the matched record, without "+", or "" when nothing
        ''' matched.
        ''' </summary>
        Public ReadOnly Property CountryCode
            Get
                Return countryId
            End Get
        End Property

        ''' <summary>
        ''' Strips "+" and the country code from the matched ID. For example, ID "+4930" with
        ''' countryId "49" gives "30". An ID no longer than "+" plus the country code gives "".
        ''' </summary>
        Public ReadOnly Property AreaCode As String
            Get
                Try
                    If String.IsNullOrEmpty(id) OrElse String.IsNullOrEmpty(countryId) Then
                        Return ""
                    End If
                    If id.Length > (countryId.Length + 1) Then
                        Return id.Substring(countryId.Length + 1)
                    End If
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
                Return ""
            End Get
        End Property

        Dim _countryInfo As CountryInfo = Nothing
        ''' <summary>
        ''' Builds the CountryInfo on first use and caches it only if its Code came out non-empty. A
        ''' failed lookup returns Nothing and is tried again on the next call. Because countryId has
        ''' no "+", the constructor does a single exact lookup.
        ''' </summary>
        Public ReadOnly Property CountryInfo As CountryInfo
            Get
                Try
                    If _countryInfo IsNot Nothing Then
                        Return _countryInfo
                    End If
                    If String.IsNullOrEmpty(countryId) Then
                        Return Nothing
                    End If
                    Dim _result As New CountryInfo(countryId)
                    If Not String.IsNullOrEmpty(_result.Code) Then
                        _countryInfo = _result
                    End If

                Catch ex As Exception
                    SyteTra.Logging.TraceError(ex)
                End Try
                Return _countryInfo
            End Get
        End Property

        Sub New(ByVal phonenumberSC As String)
            Try
                If String.IsNullOrEmpty(phonenumberSC) Then
                    Exit Sub
                End If
                ' The first pass keeps only "+", commas and digits. The second keeps the leading
                ' character but leaves only digits after it. For example, "+49 (30) 1234" becomes
                ' "+49301234".
                phonenumberSC = Text.RegularExpressions.Regex.Replace(phonenumberSC, "[^+,0-9]", "")
                If phonenumberSC.Length > 0 Then
                    phonenumberSC = phonenumberSC.Substring(0, 1) & Text.RegularExpressions.Regex.Replace(phonenumberSC.Substring(1), "[^0-9]", "")
                End If
                If Not phonenumberSC.StartsWith("+") Then
                    Exit Sub
                End If
                If CityInfo.DocCities Is Nothing Then
                    Exit Sub
                End If
                navCities = DocCities.CreateNavigator()
                ' Performance Problem bei cool framework
                ' Auf der Xml zu suchen kostet zu viel Zeit
                For t = 2 To phonenumberSC.Length - 1 ' If codes are like +44,+43 we can cut strings
                    If Init(phonenumberSC.Substring(0, t + 1)) Then
                        ' If codes are like +444,+431 we can cut strings
                        ' And search for larger codes
                        ' Is faster than search and error
                        Exit Sub
                    End If
                Next
            Catch ex As Exception
                SyteTra.Logging.TraceError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' City IDs keep their "+" and the table uses no namespace. On success, Name, id and
        ''' countryId are all set together, and AreaCode and CountryInfo are derived from them.
        ''' </summary>
        Private Function Init(ByVal id As String) As Boolean
            Try

                If String.IsNullOrEmpty(id) Then
                    Return False
                End If
                Dim o As Object
                Dim p = String.Format("/cities/city[@ID=""{0}""]", id)
                o = navCities.SelectSingleNode(p)
                If o Is Nothing Then
                    Return False
                End If
                Dim tagName = o.SelectSingleNode("name")
                If tagName Is Nothing Then
                    Return False
                End If
                Me.Name = tagName.Value
                Me.id = id
                Me.countryId = CStr(o.GetAttribute("countryID", ""))
                Return True
            Catch ex As Exception
                SyteTra.Logging.TraceError(ex)
            End Try
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Instance state is shared across calls: each public method overwrites PhoneNumberText, and
    ''' GetCanonicalPhoneNumber also does this when it is called from the others.
    ''' </summary>
    Public Class PhoneNumberConverter

        ''' <summary>
        ''' Raw or partly processed input. PhoneNumber always re-cleans it on read.
        ''' </summary>
        Public PhoneNumberText As String = ""
        ''' <summary>
        ''' Added to NumberToCall's result only when its length equals the setting's
        ''' ProjectCodeLength.
        ''' </summary>
        Public ProjectCode As String = ""
        ''' <summary>
        ''' True when removing the grouping characters ( ) / - space and apostrophe leaves nothing
        ''' except digits, ".", "+", ",", "#" and "*". For example, "030/123-4" passes and "030 12a"
        ''' fails.
        ''' </summary>
        Shared Function IsPhoneNumber(ByVal Number As String, ByVal CountryCode As String, ByVal AreaCode As String, ByVal LocationCode As String) As Boolean
            Dim _Number1
            Dim _Number2 As String
            _Number1 = Number.Replace("(", "").Replace(")", "").Replace("/", "").Replace("-", "").Replace(" ", "").Replace("'", "")
            _Number2 = Text.RegularExpressions.Regex.Replace(Number, "[^.+,0-9,#,\*]", "")
            If _Number1 = _Number2 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Result is "+" followed by the country code and the number, or the cleaned number when no
        ''' setting or country is available. Passing KnownAsExternal skips the step that expands a
        ''' short internal extension.
        ''' </summary>
        Public Function GetCanonicalPhoneNumber(number As String, Optional KnownAsExternal As Boolean = False) As String
            PhoneNumberText = number
            Dim pn As String = PhoneNumber
            If String.IsNullOrEmpty(pn) Then
                Return ""
            End If
            ' Keeps dial characters. After this, only the first character may be "+", and the rest
            ' is digits, commas, "*" and "#".
            pn = Text.RegularExpressions.Regex.Replace(pn, "[^+,0-9,#,*]", "")
            If pn.Length > 0 Then
                pn = pn.Substring(0, 1) & Text.RegularExpressions.Regex.Replace(pn.Substring(1), "[^0-9,*,#]", "")
            End If
            If TK_Setting Is Nothing Then
                Return pn
            End If
            If TK_Setting.CountryInfo Is Nothing Then
                Return pn
            End If
            With TK_Setting
                ' A national prefix followed by a nonzero digit is replaced with "+" and the own
                ' country code. With prefix "0" and code "49", "030123" becomes "+4930123".
                ' Because the match needs a nonzero digit next, "0044…" is left for the
                ' international check below.
                If Not String.IsNullOrEmpty(.NationalPrefix) AndAlso Text.RegularExpressions.Regex.IsMatch(pn, String.Format("^{0}[1-9]+", .NationalPrefix)) Then
                    pn = String.Format("+{0}{1}", .CountryCode, pn.Substring(.NationalPrefix.Length))
                End If
                ' Runs after the national step, so a number already rewritten to "+…" is not
                ' matched again. With prefix "00", "0044207" becomes "+44207".
                If Not String.IsNullOrEmpty(.InternationalPrefix) AndAlso Text.RegularExpressions.Regex.IsMatch(pn, String.Format("^{0}[1-9]+", .InternationalPrefix)) Then
                    pn = String.Format("+{0}", pn.Substring(.InternationalPrefix.Length))
                End If
                Dim rule = .CountryInfo.InternationalRule
                ' Leading digits of the template are dropped here, since the prefix they stand for
                ' is replaced by "+".
                rule = Text.RegularExpressions.Regex.Replace(rule, "^\d+", "")
                rule = rule.Replace("E", "{0}")
                rule = rule.Replace("F", "{1}")
                rule = rule.Replace("I", "{1}")
                rule = rule.Replace("G", "{2}")

                ' A short number without "+" counts as an internal extension. The template gets
                ' "{3}" for the extension, so with a stripped template "EFG", codes 49/30/1234 and
                ' extension "56", the result is "+4930123456".
                If Not KnownAsExternal AndAlso pn.Length <= .MaxLengthOfInternalNumbers AndAlso Not pn.StartsWith("+") Then
                    ' Convert to external Prefix
                    rule = "+" & rule & "{3}"
                    pn = String.Format(rule, .CountryCode, .AreaCode, .LocationCode, pn)
                End If
                ' Convert short int then rule too
                If Not pn.StartsWith("+") Then
                    rule = "+" & rule
                    pn = String.Format(rule, .CountryCode, .AreaCode, pn)
                End If
            End With
            Return pn

        End Function

        ''' <summary>
        ''' Turns the canonical form into "+49 (30) 123456". The area part appears only when both a
        ''' country and a city match the number. Otherwise the canonical digits are returned as they
        ''' are.
        ''' </summary>
        Public Function GetReadablePhoneNumber(ByVal number As String) As String
            PhoneNumberText = GetCanonicalPhoneNumber(number, False)
            Dim pn As String = PhoneNumber
            If String.IsNullOrEmpty(pn) Then
                Return ""
            End If
            pn = Text.RegularExpressions.Regex.Replace(pn, "[^+,0-9,#,*]", "")
            If pn.Length > 0 Then
                pn = pn.Substring(0, 1) & Text.RegularExpressions.Regex.Replace(pn.Substring(1), "[^0-9,*,#]", "")
            End If
            If TK_Setting Is Nothing Then
                Return pn
            End If
            With TK_Setting
                If TK_Setting.CountryInfo Is Nothing Then
                    Return pn
                End If
                Dim ci = New CountryInfo(pn)
                Dim ai = New CityInfo(pn)
                If Not String.IsNullOrEmpty(ci.Code) AndAlso Not String.IsNullOrEmpty(ai.Name) Then
                    ' The remainder starts after "+", the country code and the area code. So for
                    ' "+4930123456" with code "49" and area "30", it is "123456".
                    pn = String.Format("+{0} ({1}) {2}", ci.Code, ai.AreaCode, pn.Substring(1 + ci.Code.Length + ai.AreaCode.Length))
                End If
            End With
            Return pn
        End Function

        ''' <summary>
        ''' Takes a number as a phone line reported it and decides whether it still has a dial
        ''' prefix to resolve or is already canonical.
        ''' </summary>
        Public Function GetCanonicalFromLine(ByVal LinePhoneNumber As String) As String
            Dim RC As String
            If String.IsNullOrEmpty(LinePhoneNumber) Then
                Return ""
            End If
            RC = LinePhoneNumber
            If TK_Setting Is Nothing Then
                Return GetCanonicalPhoneNumber(RC, False)
            End If

            With TK_Setting
                ' A number that begins with the line's own external prefix is outside traffic. The
                ' prefix is removed and the rest is canonicalized with the internal-extension step
                ' skipped.
                If .RemoveExternalPrefix.Length > 0 Then
                    'Special for MSN with a dedicated 'External prefix' entry on IP-PBX!!!
                    'Number is 'External' if removed external prefix is present!
                    If RC.StartsWith(.RemoveExternalPrefix) Then
                        'Remove "National" or "International" prefix from number!
                        RC = RC.Substring(.RemoveExternalPrefix.Length)
                        'Convert already external number to canonical!
                        Return GetCanonicalPhoneNumber(RC, True)
                    End If
                End If

                ' Numbers with neither the international nor the national prefix are passed back
                ' unchanged. An empty prefix makes StartsWith true, which sends every number on to
                ' canonicalization.
                If Not RC.StartsWith(.InternationalPrefix) AndAlso Not RC.StartsWith(.NationalPrefix) Then
                    'Assuming that number is 'External' and already converted to canonical! (no pre-fix)
                    Return RC
                End If
            End With

            Return GetCanonicalPhoneNumber(RC, False)
        End Function

        ''' <summary>
        ''' Supplies every prefix, code and length rule. When it is Nothing, the canonical methods
        ''' return cleaned input and NumberToCall returns "".
        ''' </summary>
        Public TK_Setting As I_TKSetting

        ''' <summary>
        ''' Cleans PhoneNumberText without changing the object's state. It drops a scheme such as
        ''' "tel:" when the colon falls at positions 1 to 6, removes "(0)", and keeps only digits,
        ''' "+", "#", "*", commas, parentheses, "-" and whitespace. For example, "tel:+49 (0)30
        ''' 1234" becomes "+49 30 1234".
        ''' </summary>
        Public ReadOnly Property PhoneNumber As String
            Get
                Dim Number = PhoneNumberText
                If Number Is Nothing Then
                    Return ""
                End If
                Number = Number.Trim
                Try
                    Dim Sub_Number_I As Int32 = Number.IndexOf(":"c)
                    If Sub_Number_I > 0 And Sub_Number_I < 7 Then
                        Number = Number.Substring(Sub_Number_I + 1)
                    End If

                    Number = Number.Replace("(0)", "")
                    Number = Text.RegularExpressions.Regex.Replace(Number, "[^0-9,+,#,*,(,),\-,\s]", "")
                    If String.IsNullOrEmpty(Number) Then
                        Return ""
                    End If
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
                Return Number

            End Get
        End Property


        ''' <summary>
        ''' Produces the string to dial from this line: a bare extension for own-site numbers,
        ''' otherwise the external prefix, an optional project code and the number shaped by the
        ''' matching rule. Any exception is logged and gives "".
        ''' </summary>
        Public ReadOnly Property NumberToCall As String
            Get
                Try
                    If String.IsNullOrEmpty(PhoneNumber) Then
                        Return ""
                    End If
                    If PhoneNumber.Trim = "" Then
                        Return ""
                    End If
                    If TK_Setting Is Nothing Then
                        Return ""
                    End If
                    If TK_Setting.CountryInfo Is Nothing Then
                        Return ""
                    End If

                    Dim pn As String = GetCanonicalPhoneNumber(PhoneNumber)
                    Dim setting As I_TKSetting = Me.TK_Setting
                    Dim number As String = pn
                    ' The country is found by prefix search on the canonical "+…" number. Its Code
                    ' sets how many digits are cut after the "+".
                    Dim ci = New CountryInfo(pn)
                    With ci
                        Dim sCountryCode = ""
                        Dim sAreaCode = ""
                        Dim sLocationCode = ""
                        sCountryCode = ci.Code
                        number = number.Substring(sCountryCode.Length + 1)
                        'rausl√∂schen des laendercodes
                        If TK_Setting.RemoveAreaCode AndAlso number.StartsWith(setting.AreaCode) Then
                            number = number.Substring(setting.AreaCode.Length)
                            sAreaCode = setting.AreaCode
                        End If
                        ' The location code is removed only after the area code was removed, or
                        ' when the setting does not support area codes.
                        If TK_Setting.RemoveLocationCode AndAlso number.StartsWith(setting.LocationCode) AndAlso (Not String.IsNullOrEmpty(sAreaCode) OrElse Not setting.AreaCodeSupported) Then
                            number = number.Substring(setting.LocationCode.Length)
                            sLocationCode = setting.LocationCode
                        End If

                        ' With codes 49/30/1234 and a maximum length of 4, "+4930123456" reduces
                        ' to "56" and is returned as an internal extension.
                        If number.Length <= setting.MaxLengthOfInternalNumbers AndAlso sAreaCode = setting.AreaCode AndAlso sLocationCode = setting.LocationCode AndAlso sCountryCode = setting.CountryCode Then
                            Return number
                        End If

                        Dim rule As String = ""
                        ' The template depends on how far away the number is: another country uses
                        ' the international rule, another area the long-distance rule, and the own
                        ' area the same-area rule. For "+4989555" from area 30, the long-distance
                        ' rule is used with an empty area and the rest "89555".
                        If sCountryCode <> setting.CountryInfo.Code Then
                            rule = setting.CountryInfo.InternationalRule
                        ElseIf sCountryCode = setting.CountryInfo.Code AndAlso sAreaCode <> setting.AreaCode Then
                            rule = setting.CountryInfo.LongDistanceRule
                        ElseIf sCountryCode = setting.CountryInfo.Code AndAlso sAreaCode = setting.AreaCode Then
                            rule = setting.CountryInfo.SameAreaRule
                        End If
                        rule = rule.Replace("E", "{0}")
                        rule = rule.Replace("F", "{1}")
                        rule = rule.Replace("I", "{1}")
                        rule = rule.Replace("G", "{2}")
                        ' Unlike GetCanonicalPhoneNumber, this step keeps the template's leading
                        ' digits. The rest is cut after "+", the country code and whatever area
                        ' code was removed.
                        number = String.Format(rule, sCountryCode, sAreaCode, pn.Substring(1 + sCountryCode.Length + sAreaCode.Length))
                        number = (setting.ExternalPrefix) & number
                        If ProjectCode.Length > 0 AndAlso ProjectCode.Length = setting.ProjectCodeLength Then
                            number = setting.ProjectCodePrefix & ProjectCode & number
                        End If

                        ' A configured test number replaces the computed one, and a warning that
                        ' shows both is logged.
                        If Not String.IsNullOrEmpty(setting.TEST_NumberForExternal) Then
                            Logging.TraceWarning(String.Format("Test number for external set - returning '{0}' instead of '{1}'", setting.TEST_NumberForExternal, number))
                            number = setting.TEST_NumberForExternal
                        End If
                        Return number
                    End With
                Catch ex As Exception
                    Logging.TraceWarning("Error calculate Phonenumber '" & PhoneNumber & "'.", ex)
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Give back the Error free PhoneNumber with ExtPrefix
        ''' Apply TK-Setting
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetPhoneNumberWithExtPrefix(PhoneNumberText As String)
            ' Overwrites the converter's current number, so later reads of PhoneNumber or
            ' NumberToCall see this input.
            Me.PhoneNumberText = PhoneNumberText
            Return Me.NumberToCall
        End Function

        Sub New(ByVal PhoneNumberText As String, ByVal ProjectCode As String, ByVal TK_Setting As I_TKSetting)
            Me.PhoneNumberText = PhoneNumberText
            ' Cleans the raw text at once, so the stored number is already in PhoneNumber form.
            Me.PhoneNumberText = Me.PhoneNumber
            Me.ProjectCode = ProjectCode
            Me.TK_Setting = TK_Setting
        End Sub

        ''' <summary>
        ''' Splits dialed input that may start with a project-code prefix and code, and optionally
        ''' the external prefix. With prefix "*7", code length 3 and external prefix "0",
        ''' "*71230301234" gives ProjectCode "123" and, when RemovePrefix is 1, the number "301234".
        ''' </summary>
        Sub New(ByVal FullPhoneNumberText As String, ByVal TK_Setting As I_TKSetting, ByVal RemovePrefix As Integer)
            ' Remove Pers Code
            Try
                Me.PhoneNumberText = FullPhoneNumberText

                Me.TK_Setting = TK_Setting
                Me.PhoneNumberText = Me.PhoneNumber


                ' "And" is not short-circuiting, so StartsWith is evaluated even when the
                ' project-code prefix is empty. The length check is what stops an empty prefix
                ' from matching.
                If FullPhoneNumberText <> "" AndAlso
                    PhoneNumberText.StartsWith(TK_Setting.ProjectCodePrefix) And
                    TK_Setting.ProjectCodePrefix.Length > 0 Then
                    Me.ProjectCode = PhoneNumberText.Substring(TK_Setting.ProjectCodePrefix.Length, TK_Setting.ProjectCodeLength)
                    Me.PhoneNumberText = Me.PhoneNumberText.Substring(TK_Setting.ProjectCodePrefix.Length + TK_Setting.ProjectCodeLength)
                End If

                ' The external prefix is removed only after any project code has been removed, and
                ' only when RemovePrefix is exactly 1.
                If FullPhoneNumberText <> "" AndAlso PhoneNumberText.StartsWith(TK_Setting.ExternalPrefix) AndAlso RemovePrefix = 1 Then
                    PhoneNumberText = PhoneNumberText.Substring(TK_Setting.ExternalPrefix.Length)
                End If

            Catch ex As Exception
                Logging.TraceError("Fehler bei der Telefonummern Berechnung", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Leaves PhoneNumberText empty, for callers that pass each number to the methods that take
        ''' one.
        ''' </summary>
        Sub New(ByVal TK_Setting As I_TKSetting)
            Me.TK_Setting = TK_Setting
        End Sub
    End Class
End Namespace
