Imports Microsoft.Office.Interop

''' <summary>Outlook contact lookups over the contacts of the Outlook stand-in.</summary>
Public Class OutlookContactSearchTests
    Private ReadOnly app As New Outlook.Application
    ''' <summary>
    ''' A freshly named folder under the default contacts for every test, since xUnit builds a new
    ''' instance per test, so the contacts added below stay apart from others.
    ''' </summary>
    Private ReadOnly folder As Outlook.MAPIFolder = app.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts).Folders.Add("Test " & Guid.NewGuid().ToString("N"))
    Private ReadOnly search As New OutlookContactSearch

    Public Sub New()
        ' Initialize must succeed before any search; every test here depends on it.
        Assert.True(search.Initialize())
    End Sub

    Private Shared Function AddContact(folder As Outlook.MAPIFolder, fullName As String, Optional company As String = "", Optional business As String = "", Optional mobile As String = "",
                                       Optional postalCode As String = "", Optional city As String = "") As Outlook.ContactItem
        Dim contact As Outlook.ContactItem = folder.Items.Add()
        contact.FullName = fullName
        contact.CompanyName = company
        contact.BusinessTelephoneNumber = business
        contact.MobileTelephoneNumber = mobile
        contact.BusinessAddressPostalCode = postalCode
        contact.BusinessAddressCity = city
        contact.Save()
        Return contact
    End Function

    Private Shared Function Names(contacts As OutlookContact()) As String()
        Return contacts.Select(Function(c) c.FullName).ToArray()
    End Function

    <Fact>
    Public Sub ContactsAreFoundByNumberExactlyOrByPrefixInSubfolders()
        AddContact(folder, "Hans Meier", business:="+49 711 1234-10")
        AddContact(folder.Folders.Add("Partner"), "Eva Roth", mobile:="+49 (711) 1234-22")
        ' The first flag takes in subfolders, which is why the contact in Partner is found; the
        ' second flag leaves the folder out of the cache.
        Assert.True(search.AddOutlookFolder(New OutlookFolder(folder.EntryID, True, False)))

        ' Spaces and the hyphen in the stored number are ignored, and the digits must match in
        ' full.
        Assert.Equal({"Hans Meier"}, Names(search.SearchPhonenumber("+49711123410")))
        ' One digit short finds nothing, so there is no prefix match without an asterisk.
        Assert.Empty(search.SearchPhonenumber("+4971112341"))
        ' With the asterisk both contacts match, including the one written with parentheses; the
        ' hit from the top folder comes first.
        Assert.Equal({"Hans Meier", "Eva Roth"}, Names(search.SearchPhonenumber("+49711 1234*")))
        ' Hits report the path of the folder they came from.
        Assert.Equal(folder.FolderPath & "\Partner", search.SearchPhonenumber("+49711123422")(0).FolderFullPath)
    End Sub

    <Fact>
    Public Sub ACachedFolderIsSearchedThroughTheNumberCacheOnly()
        AddContact(folder, "Jan Vogel", business:="+49 30 5555-1")
        ' With the second flag set, the folder is searched through the number cache alone.
        search.AddOutlookFolder(New OutlookFolder(folder.EntryID, False, True))
        ' Before BuildCache the cache is empty, so the number is not found even though the contact
        ' exists.
        Assert.Empty(search.SearchPhonenumber("+49305555 1"))

        search.BuildCache()
        ' The cache is built in the background, hence the wait.
        Assert.True(WaitFor(Function() search.SearchPhonenumber("+493055551").Length = 1))
        ' Cache hits report "Outlook" rather than the folder path.
        Assert.Equal("Outlook", search.SearchPhonenumber("+4930555*")(0).FolderFullPath)
    End Sub

    <Fact>
    Public Sub APrefixSearchWithACachedHitStillScansTheUncachedFolders()
        AddContact(folder, "Jan Vogel", business:="+49 89 100-1")
        Dim partner = folder.Folders.Add("Partner")
        AddContact(partner, "Eva Roth", business:="+49 89 100-2")
        ' A cached folder and an uncached folder side by side.
        search.AddOutlookFolder(New OutlookFolder(folder.EntryID, False, True))
        search.AddOutlookFolder(New OutlookFolder(partner.EntryID, False, False))

        search.BuildCache()
        Assert.True(WaitFor(Function() search.SearchPhonenumber("+49891001").Length = 1))
        ' A prefix search returns the cache hit first and still adds the hit from the scanned
        ' folder.
        Assert.Equal({"Jan Vogel", "Eva Roth"}, Names(search.SearchPhonenumber("+4989100*")))
    End Sub

    <Fact>
    Public Sub ContactsAreFoundByTextInTheSubjectOrByPositionalParts()
        AddContact(folder, "Hans Meier", company:="Meier GmbH", postalCode:="70173", city:="Stuttgart")
        AddContact(folder, "Eva Meier", company:="Roth AG", postalCode:="10115", city:="Berlin")
        search.AddOutlookFolder(New OutlookFolder(folder.EntryID, False, False))

        ' Plain text matches case-insensitively in the names of both contacts.
        Assert.Equal({"Hans Meier", "Eva Meier"}, Names(search.Search("meier")))
        ' Comma-separated parts are positional; here the second part narrows the result by first
        ' name.
        Assert.Equal({"Eva Meier"}, Names(search.Search("Meier,Eva")))
        ' The fourth part matches the postal code or the city.
        Assert.Equal({"Hans Meier"}, Names(search.Search("Meier,,,70173")))
        Assert.Equal({"Eva Meier"}, Names(search.Search("Meier,,,Berlin")))
        ' The third part matches the company.
        Assert.Equal({"Hans Meier"}, Names(search.Search(",,Meier GmbH")))
        ' A part that fits nothing empties the result.
        Assert.Empty(search.Search("Meier,,,70174"))
        ' Blank input gives no hits.
        Assert.Empty(search.Search("   "))
    End Sub

    <Fact>
    Public Sub TheContactsSelectedInTheActiveExplorerAreReturned()
        Dim hans = AddContact(folder, "Hans Meier", business:="+49 711 1")
        AddContact(folder, "Eva Roth")
        Dim explorer = app.Explorers.Add(folder)
        explorer.AddToSelection(hans)
        ' A selected item that is not a contact is skipped.
        explorer.AddToSelection("kein Kontakt")
        Dim selected = search.GetSelectedContacts()
        Assert.Equal({"Hans Meier"}, Names(selected))
        ' The telephone number is taken from the business number.
        Assert.Equal("+49 711 1", selected(0).Telephone)
    End Sub

    <Fact>
    Public Sub ANewContactFromCallerDataIsSavedOnlyWhenTheUserSavesIt()
        ' Ticks make the number unique, so the saved item can be found again among items left by
        ' earlier runs.
        Dim number = "+49 40 " & Now.Ticks
        Dim caller As New OutlookContact With {.FullName = "Unbekannt", .Company = "Hafen KG", .Telephone = number, .City = "Hamburg"}
        Dim created As Boolean
        ' Closing the dialog without its accept button leaves the contact unsaved and returns
        ' False.
        AnswerDialogs(Sub() created = search.CreateOutlookContact(caller), accept:=False)
        Assert.False(created)
        AnswerDialogs(Sub() created = search.CreateOutlookContact(caller))
        Assert.True(created)

        Dim saved = app.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts).Items.Cast(Of Outlook.ContactItem).Single(Function(c) c.BusinessTelephoneNumber = number)
        ' The saved contact keeps an empty full name, while the company and the city from the
        ' caller data are taken over.
        Assert.Equal({"", "Hafen KG", "Hamburg"}, {saved.FullName, saved.CompanyName, saved.BusinessAddressCity})
    End Sub

    <Fact>
    Public Sub FoldersAreFoundAsDefaultAndByPath()
        Dim contacts = app.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        Assert.Equal(contacts.EntryID, search.GetDefaultContactOutlookFolder().EntryID)
        ' The path lookup ignores case.
        Assert.Equal(folder.EntryID, search.GetFolderByName(folder.FolderPath.ToUpper()).EntryID)
        ' An unknown path gives Nothing.
        Assert.Null(search.GetFolderByName("\\Outlook\Gibt es nicht"))
    End Sub
End Class
