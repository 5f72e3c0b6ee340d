' Searches Outlook contacts through the interop session, either by phone number or by
' comma-separated text fields, and turns each hit into an OutlookContact. Initialize must succeed
' first, because it sets the initialized flag that GetFolder, the cache methods and the folder
' helpers check before they touch the session. AddOutlookFolder then registers folders by EntryID,
' each flagged Cached or not and Recursive or not. BuildCache walks the cached folders on a
' background thread and fills a sorted map from converted phone number to contact EntryIDs;
' SearchPhonenumber reads that map first and then scans the non-cached folders item by item.
' Dispose, or Outlook quitting, clears the flag, which stops a running cache build, waits for its
' thread and logs off the session.
Imports Microsoft.Office.Interop
Imports System.Drawing
Imports SyteTra
Imports SyteTra.TK

Public Class OutlookContactSearch : Implements IDisposable

    ''' <summary>
    ''' Declared WithEvents so that appOutlook_Quit runs when Outlook exits. Uninitialize sets it
    ''' back to Nothing after logging off.
    ''' </summary>
    Private WithEvents appOutlook As Outlook.Application

    ''' <summary>
    ''' True only between a successful Initialize and the next Uninitialize. The cache builder polls
    ''' it after each contact, so clearing it is how a running build gets stopped.
    ''' </summary>
    Dim initialized As Boolean = False

    ''' <summary>
    ''' Result cap for exact phone searches. Prefix searches, where the number ends in "*", use 50
    ''' instead. With the value 1, an exact search stops at the first contact it finds.
    ''' </summary>
    Private maxSearchResults As Integer = 1

    ''' <summary>
    ''' Kept so that Uninitialize can join the background build before logging off.
    ''' </summary>
    Private buildCacheThread As Threading.Thread

    ''' <summary>
    ''' Maps a converted phone number to the EntryIDs of every contact that has it, with no EntryID
    ''' repeated under one key. Keys are sorted, so the prefix scan walks them in order. The
    ''' background thread writes it while searches read it; the entry reads and writes take
    ''' cacheLock.
    ''' </summary>
    Private cache As SortedDictionary(Of String, String())

    ''' <summary>
    ''' Guards the cache entries and the check-and-set of _BulidingCache.
    ''' </summary>
    Private ReadOnly cacheLock As New Object()

    ''' <summary>
    ''' EntryID to FolderPath for folders in the default store, filled by GetFolders and read only
    ''' by GetFolderByName. It is never cleared, so repeated walks only add entries.
    ''' </summary>
    Private folders As SortedDictionary(Of String, String)

    ''' <summary>
    ''' Stays Nothing until the first successful AddOutlookFolder. While it is Nothing, every search
    ''' returns an empty array.
    ''' </summary>
    Private outlookFolders As List(Of OutlookFolder)

    Private _TKSettings As I_TKSetting
    Public Property TKSettings() As I_TKSetting
        Get
            Return _TKSettings
        End Get
        Set(value As I_TKSetting)
            _TKSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Raised after the Quit handler has already uninitialized, so subscribers see initialized =
    ''' False.
    ''' </summary>
    Event OutlookClosed()

    ''' <summary>
    ''' Any failure while creating the application or logging on is logged and gives False. The flag
    ''' is reset first, so a failed retry leaves the object uninitialized even if an earlier call
    ''' succeeded.
    ''' </summary>
    Public Function Initialize() As Boolean
        initialized = False
        Try

            Logging.TraceInformation(String.Format("ContactSearch::Initialize | Creating outlook application"))
            Me.appOutlook = New Outlook.Application()

            Logging.TraceInformation(String.Format("ContactSearch::Initialize | Start session"))
            Me.appOutlook.Session.Logon()

            Logging.TraceInformation(String.Format("ContactSearch::Initialize | Session initialized"))
            Me.initialized = True

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return Me.initialized
    End Function

    ''' <summary>
    ''' Each check throws straight into the catch, so every failure is logged and reported as False
    ''' instead of propagating. On success the caller's object is changed: its Name is overwritten
    ''' with the resolved folder path. The same folder can be added twice, and it is then searched
    ''' twice.
    ''' </summary>
    Public Function AddOutlookFolder(outlookFolder As OutlookFolder) As Boolean
        Dim added = False
        Try
            If Not Me.initialized Then
                Throw New Exception("Outlook connection is not initialized")
            End If

            If outlookFolder Is Nothing Then
                Throw New Exception("Outlook folder is null - abort")
            End If

            If String.IsNullOrEmpty(outlookFolder.EntryID) Then
                Throw New Exception("Outlook folder has no entryID - abort")
            End If

            ' GetFolder logs and returns Nothing for an unknown EntryID, so that case gives False
            ' here without a second error.
            Dim folder As Outlook.MAPIFolder = Me.GetFolder(outlookFolder.EntryID)

            If folder IsNot Nothing Then
                outlookFolder.Name = folder.FolderPath

                If Me.outlookFolders Is Nothing Then
                    Me.outlookFolders = New List(Of OutlookFolder)
                End If

                Me.outlookFolders.Add(outlookFolder)
                Logging.TraceInformation(String.Format("ContactSearch::AddOutlookFolder | Folder {0}: {1} added; Recursive: {2}; Cached: {3}", outlookFolder.EntryID, outlookFolder.Name, outlookFolder.Recursive, outlookFolder.Cached))
                added = True
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return added
    End Function

    ''' <summary>
    ''' The flag is cleared before the join, so the cache thread sees it after its current contact
    ''' and can finish. If it is still running after ten seconds, the join gives up, the reference
    ''' is dropped and shutdown carries on.
    ''' </summary>
    Private Sub Uninitialize()
        Me.initialized = False
        Try

            If Me.buildCacheThread IsNot Nothing Then
                Me.buildCacheThread.Join(TimeSpan.FromSeconds(10))
                Me.buildCacheThread = Nothing
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

        Try
            Logging.TraceInformation(String.Format("ContactSearch::Uninitialize | Close session"))
            If Not Me.appOutlook Is Nothing Then
                Me.appOutlook.Session.Logoff()
            End If
            Me.appOutlook = Nothing
        Catch ex As Exception
            Logging.TraceError(ex)
        Finally
            ' Forcing a collection and running finalizers lets interop wrappers that are no longer
            ' referenced release their Outlook objects now rather than at some later collection.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the session's default contacts folder, built with the same two False arguments that
    ''' GetFolderByName passes. If the connection is down or the folder lookup fails, the error is
    ''' logged and Nothing is returned.
    ''' </summary>
    Public Function GetDefaultContactOutlookFolder() As OutlookFolder
        Dim defaultFolder As OutlookFolder = Nothing
        Try

            If Not Me.initialized Then
                Throw New Exception("Outlook connection is not initialized")
            End If

            Dim folder As Outlook.MAPIFolder = Me.appOutlook.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)

            If folder Is Nothing Then
                Throw New Exception("Cannot get default contact folder")
            Else
                defaultFolder = New OutlookFolder(folder.EntryID, False, False)
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

        Return defaultFolder
    End Function

    ''' <summary>
    ''' Compares the name against the full FolderPath stored in folders, not against the short
    ''' folder name, ignoring case. For example, "\\box\contacts" matches a path "\\Box\Contacts".
    ''' The loop does not stop at a match, so when several paths match, the last one in sorted
    ''' EntryID order wins. A Nothing name throws inside the try and yields Nothing.
    ''' </summary>
    Public Function GetFolderByName(name As String) As OutlookFolder
        Dim tempFolder As OutlookFolder = Nothing
        Try

            If Not Me.initialized Then
                Throw New Exception("Outlook connection is not initialized")
            End If

            ' Walks the whole default-store tree again on every call before matching.
            Me.GetFolders()
            For Each entryID In Me.folders.Keys
                If Me.folders.Item(entryID).ToLower = name.ToLower Then

                    tempFolder = New OutlookFolder(entryID, False, False)

                End If
            Next

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return tempFolder
    End Function

    ''' <summary>
    ''' Converts the number, takes any cache hits, then scans the non-cached registered folders live
    ''' if the cap is not yet reached. A trailing "*" switches to prefix mode with a cap of 50.
    ''' </summary>
    Public Function SearchPhonenumber(number As String) As OutlookContact()
        Dim result As New List(Of OutlookContact)

        If Me.outlookFolders Is Nothing Then
            Return result.ToArray()
        End If

        ' The cache builder puts stored numbers through the same conversion, so search term and
        ' keys compare like for like. Prefix mode is decided on the converted value, so it applies
        ' only if the conversion keeps the trailing asterisk.
        number = (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(number, False)

        Logging.TraceInformation(String.Format("SearchPhonenumber | Search number '{0}'", number))

        ' Contacts in folders registered as Cached are only found through this lookup; the loop
        ' below skips those folders.
        result.AddRange(Me.SearchCachedPhonenumber(number))

        ' Prefix searches compare against 50, exact searches against maxSearchResults.
        If result.Count >= If(number.EndsWith("*"), 50, Me.maxSearchResults) Then
            Return result.ToArray()
        End If

        Dim maxCount As Integer = Me.maxSearchResults
        If number.EndsWith("*") Then
            maxCount = 50
        End If

        For Each outlookFolder In Me.outlookFolders
            If Not outlookFolder.Cached Then
                ' A folder whose EntryID no longer resolves gives Nothing here. The recursive
                ' search then fails inside its own try and contributes nothing.
                result.AddRange(Me.SearchPhonenumberRecursive(number, Me.GetFolder(outlookFolder.EntryID), outlookFolder.Recursive))
                ' Checked only after a whole folder's results are added, so the total can go past
                ' maxCount. For example, 30 prefix hits in one folder plus 50 in its subfolder
                ' return 80.
                If result.Count >= maxCount Then Exit For
            End If
        Next
        Return result.ToArray()
    End Function

    Public Function SearchTest(SearchText As String) As OutlookContact()

        Dim result As New List(Of OutlookContact)

        If Me.outlookFolders Is Nothing Then
            Return result.ToArray()
        End If

        ' Doubling apostrophes keeps the text inside the single-quoted literals of the DASL
        ' filters.
        If SearchText IsNot Nothing Then SearchText = SearchText.Replace("'", "''")

        Dim filter As String
        filter = "[Fullname] = '" & SearchText & "'"
        filter = "@SQL=""urn:schemas:httpmail:subject"" ci_phrasematch  '" & SearchText & "%'"
        filter = "@SQL=""http://schemas.microsoft.com/mapi/proptag/0x3A16001E"" like '" & SearchText & "'"
        Logging.TraceInformation(String.Format("Search | Search number '{0}' Filter '{1}'", SearchText, filter))

        Dim listOfIDs As New List(Of String)
        Dim listOfNamen As New List(Of String)


        For Each outlookFolder In Me.outlookFolders
            Try

                Dim folder = Me.GetFolder(outlookFolder.EntryID)

                For Each eineordner In Me.GetMAPIFolders(folder, outlookFolder.Recursive, Nothing).Values
                    Dim xOutlookTable As Outlook.Table
                    xOutlookTable = eineordner.GetTable()
                    xOutlookTable = xOutlookTable.Restrict("@SQL=""http://schemas.microsoft.com/mapi/proptag/0x3A08001E"" Like '" & SearchText & "' OR ""http://schemas.microsoft.com/mapi/proptag/0x3A08001E"" Like '+49 (711%' ")
                    xOutlookTable.Columns.RemoveAll()
                    xOutlookTable.Columns.Add("Subject")
                    xOutlookTable.Columns.Add("http://schemas.microsoft.com/mapi/proptag/0x3A08001E")
                    xOutlookTable.Columns.Add("http://schemas.microsoft.com/mapi/proptag/0x3A56101E")
                    Dim i As Integer
                    Logging.TraceInformation("Start")
                    Do Until xOutlookTable.EndOfTable
                        Dim oRow As Outlook.Row
                        oRow = xOutlookTable.GetNextRow()
                        listOfIDs.Add(oRow.Item("http://schemas.microsoft.com/mapi/proptag/0x3A08001E"))
                        listOfNamen.Add(oRow.Item("http://schemas.microsoft.com/mapi/proptag/0x3A56101E"))
                        i = i + 1
                    Loop ' xOutlookTable.EndOfTable

                    Logging.TraceInformation("Finished" & i)
                    Logging.TraceInformation("TABLECOUNT = " & xOutlookTable.GetRowCount)

                    Dim Items As Outlook.Items

                    Items = eineordner.Items.Restrict(filter)
                    For Each item As Outlook.ContactItem In Items
                        Dim htmlBody As New System.Text.StringBuilder
                        htmlBody.AppendLine("####################--->")
                        htmlBody.AppendLine(eineordner.Name)
                        htmlBody.AppendLine(item.Subject)
                        htmlBody.AppendLine(("BusinessAddress: " & item.BusinessAddress))
                        htmlBody.AppendLine(("BusinessTelephoneNumber: " & item.BusinessTelephoneNumber))
                        htmlBody.AppendLine()
                        Logging.TraceWarning(htmlBody.ToString)
                    Next

                Next

            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        Next
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty array, when there is no application. Selection is a 1-based
    ''' COM collection, hence the loop from 1 to Count. Selected items that are not contacts are
    ''' skipped, and FolderFullPath is left as an empty string.
    ''' </summary>
    Public Function GetSelectedContacts() As OutlookContact()
        If Me.appOutlook Is Nothing Then
            Return Nothing
        End If

        Dim result As New List(Of OutlookContact)
        For idx As Integer = 1 To Me.appOutlook.ActiveExplorer.Selection.Count
            Dim obj = Me.appOutlook.ActiveExplorer.Selection.Item(idx)
            If TypeOf obj Is Outlook.ContactItem Then
                Dim contact As Outlook.ContactItem = DirectCast(obj, Outlook.ContactItem)
                result.Add(Me.MapContact(contact, ""))
            End If
        Next
        Return result.ToArray()
    End Function
    ''' <summary>
    ''' Text without a comma matches the subject anywhere. Text with commas is split by position,
    ''' and each non-blank part adds a LIKE '%part%' clause on a fixed property. The clauses are
    ''' joined with AND, and the query runs in every registered folder, plus its subfolders when
    ''' Recursive is set.
    ''' </summary>
    Public Function Search(SearchText As String) As OutlookContact()
        Dim result As New List(Of OutlookContact)

        If Me.outlookFolders Is Nothing Then
            Return result.ToArray()
        End If

        ' A Nothing SearchText raises here, outside any try, and reaches the caller.
        If SearchText.Trim() = "" Then
            Return result.ToArray()
        End If

        ' Doubling keeps a value such as "it's" inside the quoted literal as it''s, so the
        ' apostrophe does not end the string early.
        SearchText = SearchText.Replace("'", "''")

        Dim filter As String = ""

        ' Suchmuster:
        ' Nachname, Vorname, Firma, Postleitzahl oder Ort, Straße, Telefon
        Dim parts = SearchText.Split(",")



        If parts.Length = 1 Then
            ' Split on text without a comma returns a single element, so this branch uses the
            ' whole escaped text.
            filter = "@SQL=""urn:schemas:httpmail:subject"" LIKE  '%" & SearchText & "%'"
        Else
            filter = ""
            If parts.Length >= 1 AndAlso Not String.IsNullOrEmpty(parts(0).Trim) Then
                ' Blank checks trim the part, but the untrimmed part is inserted. In "abc, xyz",
                ' the second clause becomes '% xyz%' with its leading space.
                filter = filter & String.Format("""http://schemas.microsoft.com/mapi/proptag/0x3A11001E"" Like '%{0}%'", parts(0))
            End If

            If parts.Length >= 2 AndAlso Not String.IsNullOrEmpty(parts(1).Trim) Then
                If Not filter = "" Then filter = filter & " AND "

                filter = filter & String.Format("""http://schemas.microsoft.com/mapi/proptag/0x3A06001E"" Like '%{0}%'", parts(1))
            End If

            If parts.Length >= 3 AndAlso Not String.IsNullOrEmpty(parts(2).Trim) Then
                If Not filter = "" Then filter = filter & " AND "
                filter = filter & String.Format("""http://schemas.microsoft.com/mapi/proptag/0x3A16001E"" Like '%{0}%'", parts(2))
            End If

            If parts.Length >= 4 AndAlso Not String.IsNullOrEmpty(parts(3).Trim) Then
                If Not filter = "" Then filter = filter & " AND "
                ' Picks one of two properties for the fourth part. The numeric one is used only
                ' when Val round-trips to the same text: "70173" gives 70173, which prints back as
                ' "70173" and matches. "01067" gives 1067, which prints as "1067", so it takes the
                ' other property, and so does "70 173".
                If Val(parts(3).Trim()).ToString = parts(3).Trim Then
                    filter = filter & String.Format("""http://schemas.microsoft.com/mapi/proptag/0x3A2A001E"" Like '%{0}%'", parts(3))
                Else
                    filter = filter & String.Format("""http://schemas.microsoft.com/mapi/proptag/0x3A27001E"" Like '%{0}%'", parts(3))

                End If

            End If

            If parts.Length >= 5 AndAlso Not String.IsNullOrEmpty(parts(4).Trim) Then
                If Not filter = "" Then filter = filter & " AND "
                filter = filter & String.Format("""http://schemas.microsoft.com/mapi/proptag/0x3A29001E"" Like '%{0}%'", parts(4))
            End If

            If parts.Length >= 6 AndAlso Not String.IsNullOrEmpty(parts(5).Trim) Then
                If Not filter = "" Then filter = filter & " AND "
                filter = filter & String.Format("""http://schemas.microsoft.com/mapi/proptag/0x3A08001E"" Like '%{0}%'", parts(5))
            End If
            ' The @SQL= prefix is added only when at least one clause was built. Input such as
            ' ",,," leaves filter empty, and the check below then returns no results.
            If filter <> "" Then filter = "@SQL=" + filter


        End If


        If filter = "" Then
            Return result.ToArray()
        End If

        Logging.TraceInformation(String.Format("Search | Search number '{0}' Filter '{1}'", SearchText, filter))
        ' An error in one registered folder is logged and the loop goes on with the next. Contacts
        ' found in earlier folders stay in the result.
        For Each outlookFolder In Me.outlookFolders
            Try

                Dim folder = Me.GetFolder(outlookFolder.EntryID)

                ' A folder that fails to resolve reaches GetMAPIFolders as Nothing, which then
                ' falls back to the default store's root folder.
                For Each eineordner In Me.GetMAPIFolders(folder, outlookFolder.Recursive, Nothing).Values
                    Dim Items As Outlook.Items

                    ' Restrict runs the filter on Outlook's side, so only matching items are
                    ' enumerated here.
                    Items = eineordner.Items.Restrict(filter)
                    ' Items that are not contacts, such as distribution lists, are skipped.
                    For Each item In Items
                        If TypeOf item Is Outlook.ContactItem Then result.Add(Me.MapContact(DirectCast(item, Outlook.ContactItem), eineordner.FolderPath))
                    Next

                Next

            Catch ex As Exception
                Logging.TraceError(ex)
            End Try

        Next
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' Linear scan of one folder, and of its subfolders when recursive is True. Each contact is
    ''' checked with CheckContactByNumber, and the scan stops once the cap for the search mode is
    ''' reached. A Nothing folder fails at the first log call; the catch logs it and an empty array
    ''' comes back.
    ''' </summary>
    Private Function SearchPhonenumberRecursive(number As String, Optional folder As Outlook.MAPIFolder = Nothing, Optional recursive As Boolean = False) As OutlookContact()
        Dim contacts As New List(Of OutlookContact)
        Dim contactFolder As Outlook.MAPIFolder
        Dim counter As Integer = 0

        Try

            If Not Me.initialized Then
                Throw New Exception("Outlook connection is not initialized")
            End If

            Logging.TraceInformation(String.Format("ContactSearch::SearchByPhonenumber | Try to get folder '{0}'", folder.FolderPath))
            contactFolder = folder

            Logging.TraceInformation(String.Format("ContactSearch::SearchByPhonenumber | Folder has {0} items", contactFolder.Items.Count))

            Dim maxCount As Integer = Me.maxSearchResults

            If number.EndsWith("*") Then
                maxCount = 50
            End If

            ' Items that are not contacts are enumerated but neither counted nor checked, so the
            ' counter counts contacts only.
            For Each link In contactFolder.Items
                If TypeOf link Is Outlook.ContactItem Then
                    counter += 1
                    If Me.CheckContactByNumber(number, DirectCast(link, Outlook.ContactItem)) Then
                        Dim contactAsPhoneNumber = DirectCast(link, Outlook.ContactItem)
                        Logging.TraceInformation(String.Format("ContactSearch::SearchByPhonenumber | FOUND: {0}", contactAsPhoneNumber.EntryID))

                        contacts.Add(Me.MapContact(DirectCast(link, Outlook.ContactItem), contactFolder.FolderPath))
                        If contacts.Count >= maxCount Then
                            Exit For
                        End If
                    End If

                    ' clean up interop connection (otherwise maybe stuck)
                    If counter Mod 100 = 0 Then
                        Logging.TraceInformation(String.Format("ContactSearch::SearchByPhonenumber | Clean up RPC connections ({0})", counter))
                        GC.Collect()
                        GC.WaitForPendingFinalizers()
                        Logging.TraceInformation(String.Format("ContactSearch::SearchByPhonenumber | Finished cleaning RPC connections ({0})", counter))
                    End If
                End If
            Next
            ' Each subfolder call applies the cap on its own, and the total is checked only after
            ' that subfolder's results are added.
            If recursive Then
                For Each subFolder As Outlook.MAPIFolder In contactFolder.Folders
                    contacts.AddRange(SearchPhonenumberRecursive(number, subFolder, recursive))
                    If contacts.Count >= maxCount Then
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' The counter in the log shows how many contacts were checked before the failure.
            ' Contacts collected before the exception are still returned.
            Logging.TraceError("ContactSearch::SearchByPhonenumber ID:" & counter, ex)
        Finally
            contactFolder = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try

        Return contacts.ToArray()
    End Function

    ''' <summary>
    ''' Returns Nothing when uninitialized or when the session cannot resolve the EntryID, after
    ''' logging. Callers must handle Nothing.
    ''' </summary>
    Private Function GetFolder(entryID As String) As Outlook.MAPIFolder
        Dim tempFolder As Outlook.MAPIFolder = Nothing

        Try

            If Not Me.initialized Then
                Throw New Exception("Outlook connection is not initialized")
            End If

            tempFolder = Me.appOutlook.Session.GetFolderFromID(entryID)

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

        Return tempFolder
    End Function

    ''' <summary>
    ''' Depth-first walk of the default store. Only the top-level call, with folder Nothing, records
    ''' the root; each call records its direct children and then descends into them. Every level has
    ''' its own try, so a failing subtree only ends that level's loop, and the parent goes on with
    ''' the next sibling.
    ''' </summary>
    Private Sub GetFolders(Optional ByVal folder As Outlook.MAPIFolder = Nothing)
        Try

            If Not Me.initialized Then
                Throw New Exception("Outlook connection is not initialized")
            End If

            If Me.folders Is Nothing Then
                Me.folders = New SortedDictionary(Of String, String)
            End If
            If folder Is Nothing Then
                folder = Me.appOutlook.Session.DefaultStore.GetRootFolder()

                Logging.TraceInformation(String.Format("ContactSearch::GetFolders | {0}: {1}", folder.EntryID, folder.FolderPath))
                If Not Me.folders.ContainsKey(folder.EntryID) Then
                    Me.folders.Add(folder.EntryID, folder.FolderPath)
                End If
            End If

            For Each subFolder As Outlook.MAPIFolder In folder.Folders
                Logging.TraceInformation(String.Format("ContactSearch::GetFolders | {0}: {1}", subFolder.EntryID, subFolder.FolderPath))
                If Not Me.folders.ContainsKey(subFolder.EntryID) Then
                    Me.folders.Add(subFolder.EntryID, subFolder.FolderPath)
                End If
                Me.GetFolders(subFolder)
            Next

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the folder, and with Recursive every descendant, into one dictionary keyed by
    ''' EntryID. The dictionary is passed ByRef and created on the first call, so callers pass
    ''' Nothing. The recursive calls fill the shared dictionary, and their return values are
    ''' ignored. With Recursive False, only the folder itself is returned.
    ''' </summary>
    Private Function GetMAPIFolders(ByVal Folder As Outlook.MAPIFolder, ByVal Recursive As Boolean, ByRef Folders As Dictionary(Of String, Outlook.MAPIFolder)) As Dictionary(Of String, Outlook.MAPIFolder)
        Try

            If Not Me.initialized Then
                Throw New Exception("Outlook connection is not initialized")
            End If

            If Folders Is Nothing Then
                Folders = New Dictionary(Of String, Outlook.MAPIFolder)
            End If

            If Folder Is Nothing Then
                ' A Nothing folder means the default store's root. This happens when a caller's
                ' GetFolder lookup failed.
                Folder = Me.appOutlook.Session.DefaultStore.GetRootFolder()

                Logging.TraceInformation(String.Format("ContactSearch::GetFolders | {0}: {1}", Folder.EntryID, Folder.FolderPath))

            End If
            ' A folder reached twice is kept once, so it is searched once.
            If Not Folders.ContainsKey(Folder.EntryID) Then
                Folders.Add(Folder.EntryID, Folder)
            End If

            If Recursive Then
                For Each subFolder As Outlook.MAPIFolder In Folder.Folders

                    Logging.TraceInformation(String.Format("ContactSearch::GetFolders | {0}: {1}", subFolder.EntryID, subFolder))

                    Me.GetMAPIFolders(subFolder, Recursive, Folders)
                Next
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return Folders
    End Function

    ''' <summary>
    ''' Checks seven phone fields in a fixed order and returns on the first match; empty fields are
    ''' skipped. Each field goes through a new converter, the same conversion the search term had,
    ''' before it is compared.
    ''' </summary>
    Private Function CheckContactByNumber(number As String, contact As Outlook.ContactItem) As Boolean

        If number.EndsWith("*") Then
            ' Removes every asterisk, not only the trailing one. For "123*" the prefix is "123",
            ' so a converted field "12345" matches. For "*" the prefix is empty and StartsWith is
            ' true for any contact with at least one number.
            Dim cleanNumber As String = number.Replace("*", "")

            If Not String.IsNullOrEmpty(contact.BusinessTelephoneNumber) AndAlso (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.BusinessTelephoneNumber, False).StartsWith(cleanNumber) Then
                Return True
            End If

            If Not String.IsNullOrEmpty(contact.Business2TelephoneNumber) AndAlso (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.Business2TelephoneNumber, False).StartsWith(cleanNumber) Then
                Return True
            End If

            If Not String.IsNullOrEmpty(contact.MobileTelephoneNumber) AndAlso (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.MobileTelephoneNumber, False).StartsWith(cleanNumber) Then
                Return True
            End If

            If Not String.IsNullOrEmpty(contact.HomeTelephoneNumber) AndAlso (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.HomeTelephoneNumber, False).StartsWith(cleanNumber) Then
                Return True
            End If

            If Not String.IsNullOrEmpty(contact.Home2TelephoneNumber) AndAlso (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.Home2TelephoneNumber, False).StartsWith(cleanNumber) Then
                Return True
            End If

            If Not String.IsNullOrEmpty(contact.PrimaryTelephoneNumber) AndAlso (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.PrimaryTelephoneNumber, False).StartsWith(cleanNumber) Then
                Return True
            End If

            If Not String.IsNullOrEmpty(contact.OtherTelephoneNumber) AndAlso (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.OtherTelephoneNumber, False).StartsWith(cleanNumber) Then
                Return True
            End If

        Else
            ' Exact mode needs full equality with the converted field, so a field that converts to
            ' "12345" matches only the term "12345".
            If Not String.IsNullOrEmpty(contact.BusinessTelephoneNumber) AndAlso number = (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.BusinessTelephoneNumber, False) Then
                Return True
            End If

            If Not String.IsNullOrEmpty(contact.Business2TelephoneNumber) AndAlso number = (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.Business2TelephoneNumber, False) Then
                Return True
            End If

            If Not String.IsNullOrEmpty(contact.MobileTelephoneNumber) AndAlso number = (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.MobileTelephoneNumber, False) Then
                Return True
            End If


            If Not String.IsNullOrEmpty(contact.HomeTelephoneNumber) AndAlso number = (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.HomeTelephoneNumber, False) Then
                Return True
            End If


            If Not String.IsNullOrEmpty(contact.Home2TelephoneNumber) AndAlso number = (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.Home2TelephoneNumber, False) Then
                Return True
            End If

            If Not String.IsNullOrEmpty(contact.PrimaryTelephoneNumber) AndAlso number = (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.PrimaryTelephoneNumber, False) Then
                Return True
            End If

            If Not String.IsNullOrEmpty(contact.OtherTelephoneNumber) AndAlso number = (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(contact.OtherTelephoneNumber, False) Then
                Return True
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Copies only non-empty Outlook fields, so the other properties keep whatever the new
    ''' OutlookContact starts with. The caller's folder path is stored as given. Home2 fills
    ''' Homephone only when the first home number is empty.
    ''' </summary>
    Private Function MapContact(contact As Outlook.ContactItem, FolderFullPath As String) As OutlookContact
        Dim retval As New OutlookContact



        retval.FolderFullPath = FolderFullPath

        If Not String.IsNullOrEmpty(contact.CompanyName) Then
            retval.Company = contact.CompanyName
        End If

        If Not String.IsNullOrEmpty(contact.FullName) Then
            retval.FullName = contact.FullName
        End If

        If Not String.IsNullOrEmpty(contact.BusinessAddress) Then
            retval.Street = contact.BusinessAddressStreet
        End If

        If Not String.IsNullOrEmpty(contact.BusinessAddressPostalCode) Then
            retval.PostalCode = contact.BusinessAddressPostalCode
        End If

        If Not String.IsNullOrEmpty(contact.BusinessAddressCity) Then
            retval.City = contact.BusinessAddressCity
        End If

        If Not String.IsNullOrEmpty(contact.CustomerID) Then
            retval.CustomerID = contact.CustomerID
        End If

        If Not String.IsNullOrEmpty(contact.BusinessTelephoneNumber) Then
            retval.Telephone = contact.BusinessTelephoneNumber
        End If

        If Not String.IsNullOrEmpty(contact.CompanyMainTelephoneNumber) Then
            retval.TelephoneCompany = contact.CompanyMainTelephoneNumber
        End If


        If Not String.IsNullOrEmpty(contact.MobileTelephoneNumber) Then
            retval.Mobile = contact.MobileTelephoneNumber
        End If


        If Not String.IsNullOrEmpty(contact.HomeTelephoneNumber) Then
            retval.Homephone = contact.HomeTelephoneNumber
        End If

        If Not String.IsNullOrEmpty(contact.Email1Address) Then
            retval.Mail = contact.Email1Address
        End If

        If Not String.IsNullOrEmpty(contact.BusinessFaxNumber) Then
            retval.Fax = contact.BusinessFaxNumber
        End If

        If String.IsNullOrEmpty(retval.Homephone) AndAlso Not String.IsNullOrEmpty(contact.Home2TelephoneNumber) Then
            retval.Homephone = contact.Home2TelephoneNumber
        End If

        If contact.HasPicture Then
            ' The picture is read from the attachment of this name. The temp-file round trip below
            ' is needed because an attachment can only be saved to a path.
            Dim attachment As Outlook.Attachment = contact.Attachments.Item("ContactPicture.jpg")


            If Not attachment Is Nothing Then
                ' A GUID file name in the temp folder keeps concurrent calls from writing to the
                ' same file.
                Dim tempFilename = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("{0}.jpg", Guid.NewGuid().ToString()))

                attachment.SaveAsFile(tempFilename)
                attachment = Nothing

                If IO.File.Exists(tempFilename) Then
                    Using ms As New IO.MemoryStream(IO.File.ReadAllBytes(tempFilename))
                        Using img As Image = Image.FromStream(ms)
                            ' An image from Image.FromStream needs its stream open for its whole
                            ' life. Copying it into a new Bitmap gives a picture that outlives
                            ' both Using blocks.
                            retval.Photo = New Bitmap(img)
                        End Using
                    End Using
                    IO.File.Delete(tempFilename)
                End If
            End If
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Set while a build is queued or running, so that BuildCache does not start a second thread.
    ''' RunBuildCache's Finally clears it.
    ''' </summary>
    Dim _BulidingCache As Boolean

    ''' <summary>
    ''' Check and set happen under the lock, so of two callers arriving together only one starts a
    ''' thread. Returns at once; the build runs in the background.
    ''' </summary>
    Public Sub BuildCache()
        SyncLock cacheLock
            If _BulidingCache Then Exit Sub
            _BulidingCache = True
        End SyncLock
        buildCacheThread = New Threading.Thread(AddressOf RunBuildCache)
        buildCacheThread.Start()
    End Sub
    ''' <summary>
    ''' Clears the existing entries before rebuilding, so searches made during a build see only the
    ''' entries added so far. Any exception is swallowed. The Finally also runs on the Exit Sub
    ''' paths inside the Try, so the building flag is always reset.
    ''' </summary>
    Private Sub RunBuildCache()
        _BulidingCache = True
        SyncLock cacheLock
            If Not cache Is Nothing Then cache.Clear()
        End SyncLock
        Try
            If Me.outlookFolders Is Nothing Then
                Exit Sub
            End If

            For Each outlookFolder In Me.outlookFolders
                If outlookFolder.Cached Then
                    ' BuildCacheRecurive catches its own errors, so one bad folder does not stop
                    ' the other cached folders from being built.
                    Me.BuildCacheRecurive(GetFolder(outlookFolder.EntryID), outlookFolder.Recursive)

                    ' Stops between folders once Uninitialize has cleared the flag.
                    If Not Me.initialized Then
                        Exit Sub
                    End If
                End If
            Next
            If Not cache Is Nothing Then
                Logging.TraceInformation(String.Format("ContactSerach::RunBuildCache | Cache built {0} numbers in cache", cache.Count))
            End If
        Catch ex As Exception

        Finally
            _BulidingCache = False
        End Try
    End Sub
    ''' <summary>
    ''' For every contact, gathers up to seven non-empty raw phone fields, converts each one, and
    ''' files the contact's EntryID under every converted number. Numbers that convert to an empty
    ''' string are dropped. With recursive True, subfolders are filled the same way.
    ''' </summary>
    Private Sub BuildCacheRecurive(Optional folder As Outlook.MAPIFolder = Nothing, Optional recursive As Boolean = False)
        Dim contactFolder As Outlook.MAPIFolder
        Dim counter As Integer = 0
        Try

            If Not Me.initialized Then
                Throw New Exception("Outlook connection is not initialized")
            End If

            Logging.TraceInformation(String.Format("ContactSearch::BuildCache | Try to get folder '{0}'", folder.FolderPath))
            contactFolder = folder

            Logging.TraceInformation(String.Format("ContactSearch::BuildCache | Folder has {0} items", contactFolder.Items.Count))

            If cache Is Nothing Then cache = New SortedDictionary(Of String, String())

            For Each link In contactFolder.Items
                If TypeOf link Is Outlook.ContactItem Then
                    counter += 1
                    Dim numbers As New List(Of String)

                    If Not String.IsNullOrEmpty(link.BusinessTelephoneNumber) Then numbers.Add(link.BusinessTelephoneNumber)
                    If Not String.IsNullOrEmpty(link.Business2TelephoneNumber) Then numbers.Add(link.Business2TelephoneNumber)
                    If Not String.IsNullOrEmpty(link.MobileTelephoneNumber) Then numbers.Add(link.MobileTelephoneNumber)
                    If Not String.IsNullOrEmpty(link.HomeTelephoneNumber) Then numbers.Add(link.HomeTelephoneNumber)
                    If Not String.IsNullOrEmpty(link.Home2TelephoneNumber) Then numbers.Add(link.Home2TelephoneNumber)
                    If Not String.IsNullOrEmpty(link.PrimaryTelephoneNumber) Then numbers.Add(link.PrimaryTelephoneNumber)
                    If Not String.IsNullOrEmpty(link.OtherTelephoneNumber) Then numbers.Add(link.OtherTelephoneNumber)

                    ' Two contacts sharing a converted number end up as one key holding both
                    ' EntryIDs. One contact with the same number in two fields is stored once,
                    ' thanks to the Contains check below.
                    For Each number In numbers
                        number = (New PhoneNumberConverter(TKSettings)).GetCanonicalPhoneNumber(number, False)
                        If Not String.IsNullOrEmpty(number) Then
                            SyncLock cacheLock
                            If Not cache.ContainsKey(number) Then
                                ' Key not contained in dictionary
                                cache.Add(number, New String() {CType(link, Outlook.ContactItem).EntryID})
                            Else
                                Dim numbersForThatContactAsList As New List(Of String)(cache.Item(number))
                                Dim newContactEntryID As String = CType(link, Outlook.ContactItem).EntryID

                                If Not numbersForThatContactAsList.Contains(newContactEntryID) Then
                                    ' It is a different contact -> add it to the list
                                    numbersForThatContactAsList.Add(newContactEntryID)
                                    ' The array is replaced, not edited in place, so a reader
                                    ' holding the old array never sees it change.
                                    cache(number) = numbersForThatContactAsList.ToArray()
                                Else
                                    ' Contact is already stored -> must not add it to the cache again
                                End If
                            End If
                            End SyncLock
                        End If
                    Next

                    ' clean up interop connection (otherwise maybe stuck)
                    If counter Mod 100 = 0 Then
                        Logging.TraceInformation(String.Format("ContactSearch::BuildCache | Clean up RPC connections ({0} items processed)", counter))
                        GC.Collect()
                        GC.WaitForPendingFinalizers()
                    End If

                    ' Checked after each contact. This check is what lets Uninitialize stop a
                    ' build in the middle of a folder.
                    If Not Me.initialized Then
                        Logging.TraceInformation(String.Format("ContactSearch::BuildCache | Initialized changed to false - abort building cache"))
                        Return
                    End If
                End If
            Next
            ' Not reached after the abort Return above. Each subfolder call also checks the flag
            ' at its start, and throws into its own catch if it is cleared.
            If recursive Then
                For Each subFolder As Outlook.MAPIFolder In contactFolder.Folders
                    Me.BuildCacheRecurive(subFolder, recursive)
                Next
            End If
        Catch ex As Exception
            Logging.TraceError("ContactSearch::BuildCache ID:" & counter.ToString, ex)
        Finally
            contactFolder = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' An exact term, with no "*", is looked up directly. A term ending in "*" and longer than two
    ''' characters scans every key that starts with the term minus its asterisks. "1*" has length 2
    ''' and returns nothing from the cache. Each EntryID is opened through the session and mapped
    ''' with the fixed folder label "Outlook".
    ''' </summary>
    Private Function SearchCachedPhonenumber(number As String) As OutlookContact()
        Dim result As New List(Of OutlookContact)

        Try
            If Not Me.initialized Then
                Throw New Exception("Outlook connection is not initialized")
            End If
            SyncLock cacheLock
            If cache IsNot Nothing AndAlso cache.ContainsKey(number) And Not number.Contains("*") Then
                For Each entryID In cache.Item(number)
                    Logging.TraceInformation(String.Format("ContactSearch::SearchCachedPhonenumber | FOUND {0}", entryID))
                    Dim contactAsPhoneNumber As Outlook.ContactItem = DirectCast(Me.appOutlook.Session.GetItemFromID(entryID), Outlook.ContactItem)
                    result.Add(Me.MapContact(contactAsPhoneNumber, "Outlook"))
                    ' Exact lookups stop at maxSearchResults even if the key holds more EntryIDs.
                    If result.Count >= Me.maxSearchResults Then
                        Exit For
                    End If
                Next
            ElseIf cache IsNot Nothing AndAlso number.Length > 2 And number.EndsWith("*") Then
                Dim cleanNumber = number.Replace("*", "")
                Dim maxCount As Integer = 50
                ' Walks every key in sorted order, and stops only when 50 contacts have been
                ' mapped.
                For Each keyval In cache
                    If keyval.Key.StartsWith(cleanNumber) Then
                        For Each entryID In keyval.Value
                            Logging.TraceInformation(String.Format("ContactSearch::SearchCachedPhonenumber | FOUND {0}", entryID))
                            Dim contactAsPhoneNumber As Outlook.ContactItem = DirectCast(Me.appOutlook.Session.GetItemFromID(entryID), Outlook.ContactItem)
                            result.Add(Me.MapContact(contactAsPhoneNumber, "Outlook"))
                            If result.Count >= maxCount Then
                                Exit For
                            End If
                        Next
                    End If
                    If result.Count >= maxCount Then
                        Exit For
                    End If
                Next
            End If
            End SyncLock
        Catch ex As Exception
            Logging.TraceError(ex)
            ' Any failure, for example an EntryID that no longer opens as a contact, logs the
            ' error and starts a rebuild if a cache exists. Contacts mapped before the failure are
            ' still returned.
            If Not Me.cache Is Nothing Then Me.BuildCache()
        End Try

        Return result.ToArray()
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Uninitialize runs only on the first call, and later Dispose calls do nothing.
        If Not Me.disposedValue Then
            Me.Uninitialize()
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) oben ein.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

    ''' <summary>
    ''' Cleans up before raising OutlookClosed, so handlers of the event find the connection already
    ''' closed.
    ''' </summary>
    Private Sub appOutlook_Quit() Handles appOutlook.Quit
        Uninitialize()
        RaiseEvent OutlookClosed()
    End Sub

    ''' <summary>
    ''' Creates a contact prefilled from the given values and shows it to the user. It returns True
    ''' only if the item is saved after the form closes. A full name or company containing
    ''' "unbekannt", in any case, is left blank. Failures are logged, and paths that end without
    ''' reaching Return give the Boolean default, False.
    ''' </summary>
    Public Function CreateOutlookContact(Contact As OutlookContact) As Boolean
        Try
            If Contact Is Nothing Then
                Return False
            End If

            Dim ContactItem As Outlook.ContactItem = DirectCast(Me.appOutlook.CreateItem(Outlook.OlItemType.olContactItem), Outlook.ContactItem)
            If Not String.IsNullOrEmpty(Contact.FullName) AndAlso Not Contact.FullName.ToLower.Contains("unbekannt") Then ContactItem.FullName = Contact.FullName
            If Not String.IsNullOrEmpty(Contact.Company) AndAlso Not Contact.Company.ToLower.Contains("unbekannt") Then ContactItem.CompanyName = Contact.Company
            ContactItem.BusinessAddressStreet = Contact.Street
            ContactItem.BusinessAddressPostalCode = Contact.PostalCode
            ContactItem.BusinessAddressCity = Contact.City
            ContactItem.BusinessAddressPostalCode = Contact.PostalCode
            ContactItem.BusinessTelephoneNumber = Contact.Telephone
            ContactItem.CompanyMainTelephoneNumber = Contact.TelephoneCompany
            ContactItem.MobileTelephoneNumber = Contact.Mobile
            ContactItem.HomeTelephoneNumber = Contact.Homephone
            ContactItem.Email1Address = Contact.Mail
            ContactItem.BusinessFaxNumber = Contact.Fax

            ' Modal display blocks this thread until the form is closed. The Saved check that
            ' follows reflects what happened in the form.
            ContactItem.Display(True)

            If ContactItem.Saved Then
                Return True
            End If
            ContactItem = Nothing
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try


    End Function

End Class
