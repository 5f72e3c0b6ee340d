' Builds an in-memory cache of Exchange contacts through EWS and answers phone-number and name
' lookups from that cache. BulidCache pages through the mailbox Contacts folder, maps each Contact
' into an OutlookContact with MapContact, and swaps the finished list into ContactList. MapContact
' canonicalizes the phone numbers with the TKSettings-based converter and precomputes lowercase
' SearchPhone and SearchText strings. SearchPhonenumber and SearchName only scan those strings, so
' lookups return nothing until a build has completed.
Imports System.Linq
Imports Microsoft.Exchange.WebServices.Data

Public Class EWSContactSearch


    ''' <summary>
    ''' Passed to every PhoneNumberConverter, so cached numbers and search input are canonicalized
    ''' by the same rules.
    ''' </summary>
    Public Property TKSettings As SyteTra.TK.I_TKSetting

    Private _ContactList As New List(Of OutlookContact)
    Public Property ContactList As List(Of OutlookContact)
        Get
            Return _ContactList
        End Get
        Set(value As List(Of OutlookContact))
            ' Clears the previous list instance before replacing it, so a caller still holding the
            ' old reference sees it emptied.
            _ContactList.Clear()
            _ContactList = value
        End Set
    End Property

    ''' <summary>
    ''' MinValue means no build has finished yet; MaxValue is set while a build runs and remains if
    ''' that build fails.
    ''' </summary>
    Private _BulidDuration As TimeSpan = TimeSpan.MinValue
    Public ReadOnly Property BulidDuration As TimeSpan
        Get
            Return _BulidDuration
        End Get
    End Property

    Private _LastBulid As DateTime = DateTime.MinValue
    Public ReadOnly Property LastBulid As DateTime
        Get
            Return _LastBulid
        End Get
    End Property

    ''' <summary>
    ''' Re-entry guard: a call made while a build is running returns at once without building.
    ''' </summary>
    Private BulidingCache As Boolean = False
    Public Sub BulidCache()

        If BulidingCache = True Then
            Exit Sub
        End If

        BulidingCache = True
        Try
            SyteTra.Logging.TraceInformation("EWS:BuildCache: Start")
            ' Marks the build as in progress; only a successful run overwrites this with the real
            ' elapsed time.
            _BulidDuration = TimeSpan.MaxValue
            Dim start As DateTime = Now

            Dim temp As New List(Of OutlookContact)
            Dim service As ExchangeService = EWS.ExchangeServiceInstance


            Dim SearchFilter As New Microsoft.Exchange.WebServices.Data.SearchFilter.SearchFilterCollection()
            SearchFilter.Add(New Microsoft.Exchange.WebServices.Data.SearchFilter.IsNotEqualTo(Microsoft.Exchange.WebServices.Data.ContactSchema.BusinessPhone, ""))

            Dim offset As Integer = 0
            ' Requests everything in one page; the MoreAvailable loop below still advances the
            ' offset if the server returns fewer items.
            Dim pageSize As Integer = Int32.MaxValue
            Dim moreAvailable As Boolean = True
            While moreAvailable
                Dim MyView As New ItemView(pageSize, offset)
                MyView.OrderBy.Add(Microsoft.Exchange.WebServices.Data.ContactSchema.DisplayName, Microsoft.Exchange.WebServices.Data.SortDirection.Ascending)
                ' Ids only here, because the listed contact properties are fetched for the whole
                ' page in one batch call below.
                MyView.PropertySet = New PropertySet(BasePropertySet.IdOnly)

                Dim results As FindItemsResults(Of Microsoft.Exchange.WebServices.Data.Item) = service.FindItems(WellKnownFolderName.Contacts, MyView)

                ' An empty or missing result ends paging; the list gathered so far is still
                ' published.
                If results Is Nothing OrElse results.Count = 0 Then
                    Exit While
                End If


                service.LoadPropertiesForItems(results, New PropertySet(ContactSchema.DisplayName, ContactSchema.CompanyName, ContactSchema.BusinessPhone, ContactSchema.CompanyMainPhone, ContactSchema.BusinessFax,
                    ContactSchema.MobilePhone, ContactSchema.HomePhone, ContactSchema.HomePhone2, ContactSchema.EmailAddress1,
                    ContactSchema.BusinessAddressCity, ContactSchema.BusinessAddressPostalCode, ContactSchema.BusinessAddressStreet))

                ' Each item has its own Try, so one failing item is logged and skipped without
                ' aborting the build.
                For Each item As Microsoft.Exchange.WebServices.Data.Item In results.Items
                    Try
                        If TypeOf item Is Microsoft.Exchange.WebServices.Data.Contact Then


                            Dim item_tmp As Contact = TryCast(item, Contact)
                            temp.Add(MapContact(item_tmp, "Outlook EWS"))


                        ElseIf TypeOf item Is ContactGroup Then

                            ' Contact groups are logged only and never added to the cache.
                            Dim group As ContactGroup = DirectCast(item, ContactGroup)
                            SyteTra.Logging.TraceInformation("ContactGroup: " & group.DisplayName)

                        End If
                    Catch ex As Exception
                        SyteTra.Logging.TraceError(ex)
                    End Try
                Next
                moreAvailable = results.MoreAvailable
                If moreAvailable Then
                    ' Next page starts after the items already read, e.g. 1000 items returned
                    ' means the next view starts at offset 1000.
                    offset += results.Items.Count
                End If
            End While
            ' Published only after all pages succeed; on an exception the previous ContactList
            ' stays in place and LastBulid is unchanged.
            ContactList = temp
            _BulidDuration = Now.Subtract(start)
            _LastBulid = Now
            SyteTra.Logging.TraceInformation("EWS:BuildCache: Finished Count:" & temp.Count & " Duration: " & BulidDuration.ToString)
        Catch ex As Exception
            SyteTra.Logging.TraceError("ExchangeWebService", "Anbindung nicht erfolgreich", ex)
        End Try
        ' Reached on success and on a caught failure alike, so a later call can build again.
        BulidingCache = False

    End Sub


    Private Function MapContact(contact As Contact, FolderFullPath As String) As OutlookContact
        ' Any failing statement is skipped, so a partially filled OutlookContact is still returned
        ' rather than an exception.
        On Error Resume Next
        Dim o As OutlookContact = New OutlookContact()
        o.FolderFullPath = FolderFullPath

        'Name
        If Not String.IsNullOrEmpty(contact.DisplayName) Then
            o.FullName = contact.DisplayName
        End If

        If Not String.IsNullOrEmpty(contact.CompanyName) Then
            o.Company = contact.CompanyName
        End If

        'Adresse
        Dim physicaLKey = New PhysicalAddressEntry()
        If contact.PhysicalAddresses.TryGetValue(PhysicalAddressKey.Business, physicaLKey) Then
            o.Street = physicaLKey.Street
            o.PostalCode = physicaLKey.PostalCode
            o.City = physicaLKey.City
        End If

        Dim val = ""
        ' Each number is stored canonicalized, so it compares directly with input canonicalized
        ' the same way in SearchPhonenumber.
        If contact.PhoneNumbers.TryGetValue(PhoneNumberKey.BusinessPhone, val) Then
            o.Telephone = New SyteTra.TK.PhoneNumberConverter(TKSettings).GetCanonicalPhoneNumber(val, False)
        End If


        val = ""
        If contact.PhoneNumbers.TryGetValue(PhoneNumberKey.CompanyMainPhone, val) Then
            o.TelephoneCompany = New SyteTra.TK.PhoneNumberConverter(TKSettings).GetCanonicalPhoneNumber(val, False)
        End If

        val = ""
        If contact.PhoneNumbers.TryGetValue(PhoneNumberKey.MobilePhone, val) Then
            o.Mobile = New SyteTra.TK.PhoneNumberConverter(TKSettings).GetCanonicalPhoneNumber(val, False)
        End If

        val = ""
        ' HomePhone2 is used only when HomePhone is absent.
        If contact.PhoneNumbers.TryGetValue(PhoneNumberKey.HomePhone, val) Then
            o.Homephone = New SyteTra.TK.PhoneNumberConverter(TKSettings).GetCanonicalPhoneNumber((val), False)
        ElseIf contact.PhoneNumbers.TryGetValue(PhoneNumberKey.HomePhone2, val) Then
            o.Homephone = New SyteTra.TK.PhoneNumberConverter(TKSettings).GetCanonicalPhoneNumber((val), False)
        End If

        val = ""
        If contact.PhoneNumbers.TryGetValue(PhoneNumberKey.BusinessFax, val) Then
            o.Fax = New SyteTra.TK.PhoneNumberConverter(TKSettings).GetCanonicalPhoneNumber((val), False)
        End If

        'Mail
        Dim mail = New EmailAddress()
        If contact.EmailAddresses.TryGetValue(EmailAddressKey.EmailAddress1, mail) Then
            o.Mail = mail.Address
        End If

        ' Numbers joined with "|" and lowercased; a missing number leaves an empty slot, e.g. only
        ' a business number gives "<business>|||".
        o.SearchPhone = String.Join("|", o.Telephone, o.TelephoneCompany, o.Homephone, o.Mobile).ToLower()

        ' Only name, city and company are searchable by text; padding gives e.g. "  max muster
        ' berlin acme  " for SearchName's substring tests.
        o.SearchText = String.Join(" ", " ", o.FullName, o.City, o.Company,
                             " ").ToLower

        If Not String.IsNullOrEmpty(contact.CompanyName) Then
            o.Company = contact.CompanyName
        End If


        Return o
    End Function


    ''' <summary>
    ''' Writes a contact's id, company, name and three phone numbers to the error log; On Error
    ''' Resume Next skips any line whose value cannot be read.
    ''' </summary>
    Public Sub DispErr(contact As Contact)
        On Error Resume Next
        SyteTra.Logging.TraceError("---> FEHLERHAFTER KONTAKT")
        SyteTra.Logging.TraceError("---> ID:" & contact.Id.ToString)
        SyteTra.Logging.TraceError("---> CompanyName:" & contact.CompanyName.ToString)
        SyteTra.Logging.TraceError("---> CompleteName:" & contact.CompleteName.ToString)


        Dim businessPhone As String = ""
        If contact.PhoneNumbers.TryGetValue(Microsoft.Exchange.WebServices.Data.PhoneNumberKey.BusinessPhone, businessPhone) Then
            SyteTra.Logging.TraceError("---> businessPhone:" & businessPhone)
        End If
        Dim CompanyMainPhone As String = ""
        If contact.PhoneNumbers.TryGetValue(Microsoft.Exchange.WebServices.Data.PhoneNumberKey.CompanyMainPhone, CompanyMainPhone) Then
            SyteTra.Logging.TraceError("---> CompanyMainPhone:" & CompanyMainPhone)
        End If
        Dim MobilePhone As String = ""
        If contact.PhoneNumbers.TryGetValue(Microsoft.Exchange.WebServices.Data.PhoneNumberKey.MobilePhone, MobilePhone) Then
            SyteTra.Logging.TraceError("---> MobilePhone:" & MobilePhone)
        End If

    End Sub

    Private Function GetPhonePhone(Contact As Contact, PhoneKey As Microsoft.Exchange.WebServices.Data.PhoneNumberKey) As String
        Dim val As String = ""
        ' Numbers of two characters or fewer, or absent ones, yield Nothing instead of a canonical
        ' number.
        If Contact.PhoneNumbers.TryGetValue(PhoneKey, val) AndAlso val.Length > 2 Then
            Return New SyteTra.TK.PhoneNumberConverter(TKSettings).GetCanonicalPhoneNumber(val, False)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Number must not be Nothing; it is trimmed and canonicalized before matching.
    ''' </summary>
    Public Function SearchPhonenumber(Number As String) As OutlookContact()
        If Number.EndsWith("*") Then
            ' A trailing "*" is removed, e.g. "0301234*" becomes "0301234"; matching is a
            ' substring test anyway, so partial numbers still hit.
            Number = Number.Remove(Number.Length - 1)
        End If

        Number = New SyteTra.TK.PhoneNumberConverter(TKSettings).GetCanonicalPhoneNumber(Number, False)
        Dim ret As New List(Of OutlookContact)

        ' Canonical results shorter than two characters return an empty array instead of matching
        ' almost every contact.
        If String.IsNullOrEmpty(Number) OrElse Number.Length < 2 Then
            Return ret.ToArray
        End If

        Try

            For Each item In ContactList
                Try
                    ' Substring match against all four joined numbers, so a number found in any
                    ' field selects the contact.
                    If item.SearchPhone.Contains(Number.ToLower) Then
                        ret.Add(item)
                    End If

                Catch ex As Exception
                    SyteTra.Logging.TraceError(ex)
                End Try
            Next

        Catch ex As Exception
            SyteTra.Logging.TraceError(ex)
        End Try
        Return ret.ToArray
    End Function


    ''' <summary>
    ''' Limit of zero or less returns all matches; otherwise scanning stops once Limit contacts are
    ''' collected.
    ''' </summary>
    Public Function SearchName(SearchText As String, Limit As Integer) As OutlookContact()
        Dim ret As New List(Of OutlookContact)
        Try


            ' One-character or empty input returns nothing; "  " passes this check but splits into
            ' no tokens, so nothing matches either.
            If String.IsNullOrEmpty(SearchText) OrElse SearchText.Length < 2 Then
                Return ret.ToArray
            End If

            Dim split = SearchText.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

            For Each item In ContactList
                Try
                    Dim found As Boolean = False
                    ' The exact text "**" matches every contact, still subject to Limit.
                    If SearchText = "**" Then
                        found = True
                    Else
                        ' All tokens must occur: "max berl" matches "  max muster berlin acme  ",
                        ' while "max hamburg" fails on the second token.
                        For Each spl In split
                            If item.SearchText.Contains(spl.ToLower) Then
                                found = True
                            Else
                                found = False
                                Exit For
                            End If
                        Next
                    End If


                    If found Then
                        ret.Add(item)

                        If Limit > 0 AndAlso ret.Count >= Limit Then
                            ' Leaves the loop over ContactList, since the token loop has already
                            ' ended.
                            Exit For
                        End If
                    End If

                Catch ex As Exception
                    SyteTra.Logging.TraceError(ex)
                End Try
            Next


        Catch ex As Exception
            SyteTra.Logging.TraceError(ex)
        End Try

        Return ret.ToArray
    End Function


End Class
