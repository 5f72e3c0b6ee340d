Imports System.Collections.Concurrent
Imports Microsoft.Exchange.WebServices.Data

''' <summary>The Exchange contact cache and calendar sync against the mailbox of the EWS stand-in.</summary>
Public Class EWSTests
    ''' <summary>
    ''' The mailbox behind the URL that the code's Exchange service uses, so items saved here are
    ''' the ones the cache and the sync read.
    ''' </summary>
    Private ReadOnly box As Mailbox = Mailbox.At(EWS.ExchangeServiceInstance.Url)

    <Fact>
    Public Sub TheContactCacheIsBuiltAndSearchedByNumberAndName()
        Dim anna As New Contact With {.DisplayName = "Anna Berg", .CompanyName = "Berg KG"}
        anna.PhoneNumbers(PhoneNumberKey.BusinessPhone) = "+49 89 4711-0"
        anna.PhysicalAddresses(PhysicalAddressKey.Business) = New PhysicalAddressEntry With {.Street = "Hauptstr. 1", .PostalCode = "80331", .City = "München"}
        anna.EmailAddresses(EmailAddressKey.EmailAddress1) = New EmailAddress With {.Address = "anna@berg.example"}
        box.Save(WellKnownFolderName.Contacts, anna)
        Dim otto As New Contact With {.DisplayName = "Otto Berger", .CompanyName = "Berger AG"}
        otto.PhoneNumbers(PhoneNumberKey.MobilePhone) = "+49 170 4711"
        box.Save(WellKnownFolderName.Contacts, otto)
        ' A contact group is saved too; the list below holds two entries, so groups stay out of
        ' the cache.
        box.Save(WellKnownFolderName.Contacts, New ContactGroup With {.DisplayName = "Vertrieb"})

        Dim search As New EWSContactSearch
        ' Reads the contacts into ContactList, which the searches below then use.
        search.BulidCache()
        Assert.Equal({"Anna Berg", "Otto Berger"}, search.ContactList.Select(Function(c) c.FullName))
        Assert.Equal({"80331", "München", "anna@berg.example"}, {search.ContactList(0).PostalCode, search.ContactList(0).City, search.ContactList(0).Mail})

        ' A trailing asterisk turns the search into a prefix match on the stored business number.
        Assert.Equal({"Anna Berg"}, search.SearchPhonenumber("+49 89 4711*").Select(Function(c) c.FullName))
        ' Without an asterisk the digits must match in full; the spaces in the stored mobile
        ' number are ignored.
        Assert.Equal({"Otto Berger"}, search.SearchPhonenumber("+491704711").Select(Function(c) c.FullName))
        ' Mode 0 needs both words, case-insensitive: the second contact contains "berg" but has no
        ' city, so only the first contact fits.
        Assert.Equal({"Anna Berg"}, search.SearchName("berg münchen", 0).Select(Function(c) c.FullName))
        ' In mode 1 the term no longer hits the second contact, although its name and company
        ' contain "Berg", so this mode does not match any substring.
        Assert.Equal({"Anna Berg"}, search.SearchName("Berg", 1).Select(Function(c) c.FullName))
        ' Wildcards alone match both entries, while a single letter finds nothing.
        Assert.Equal(2, search.SearchName("**", 0).Length)
        Assert.Empty(search.SearchName("b", 0))
    End Sub

    <Fact>
    Public Sub TheCalendarSyncRaisesCreatedUpdatedAndDeletedUntilStoppedAndStartsOverAfterAReset()
        ' The sync raises its events on another thread, so they are queued in a blocking
        ' collection and taken one at a time.
        Dim events As New BlockingCollection(Of String)
        Dim created As OutlookAppointment = Nothing
        Dim sync As New EWSCalenderSync
        AddHandler sync.AppointmentCreated, Sub(s, e)
                                               created = e.Appointment
                                               events.Add("created " & e.Appointment.Subject)
                                           End Sub
        AddHandler sync.AppointmentUpdated, Sub(s, e) events.Add("updated " & e.Appointment.Subject)
        AddHandler sync.AppointmentDeleted, Sub(s, e) events.Add("deleted " & e.Id)
        Dim nextEvent = Function()
                            Dim text As String = Nothing
                            ' Waits up to ten seconds; on a timeout text stays Nothing, so the
                            ' assertion fails instead of hanging.
                            events.TryTake(text, 10000)
                            Return text
                        End Function
        Dim start = New Date(2026, 12, 16, 10, 0, 0)
        ' After a reset the first run reports items that already exist as created.
        sync.ResetSyncState()
        Dim first As New Appointment With {.Subject = "Rückruf Meier", .Start = start, .End = start.AddHours(1), .Body = "Angebot", .Sensitivity = Sensitivity.Private,
                                           .IsAllDayEvent = False, .LegacyFreeBusyStatus = LegacyFreeBusyStatus.Busy}
        box.Save(WellKnownFolderName.Calendar, first)

        ' Run returns at once, and the events arrive while the test goes on.
        sync.Run()
        Try
            Assert.Equal("created Rückruf Meier", nextEvent())
            Assert.Equal("Angebot", created.Body)
            ' Duration is End minus Start, here one hour.
            Assert.Equal(TimeSpan.FromHours(1), created.Duration)
            Assert.Equal(OutlookAppointment.SensitivityEnum.Private, created.Sensitivity)
            Assert.Equal(OutlookAppointment.LegacyFreeBusyStatusEnum.Busy, created.LegacyFreeBusyStatus)
            Threading.Thread.Sleep(1000)

            box.Save(WellKnownFolderName.Calendar, New Appointment With {.Subject = "Besuch Roth", .Start = start, .End = start.AddHours(2), .Body = "", .Sensitivity = Sensitivity.Normal,
                                                                         .IsAllDayEvent = True, .LegacyFreeBusyStatus = LegacyFreeBusyStatus.Free})
            Assert.Equal("created Besuch Roth", nextEvent())
            first.Subject = "Rückruf Meier verschoben"
            ' Saving the same item again is reported as an update, not as a creation.
            box.Save(WellKnownFolderName.Calendar, first)
            Assert.Equal("updated Rückruf Meier verschoben", nextEvent())
            box.Delete(first.Id)
            ' A deletion is reported by id, matching the text of the item's Id.
            Assert.Equal("deleted " & first.Id.ToString(), nextEvent())
        Finally
            sync.Stop()
        End Try
        ' After Stop the sync is no longer running, and an item saved within the next half second
        ' raises nothing.
        Assert.False(sync.Running)
        box.Save(WellKnownFolderName.Calendar, New Appointment With {.Subject = "Nach dem Stopp", .Start = start, .End = start})
        Threading.Thread.Sleep(500)
        Assert.Empty(events)

        ' Resetting again makes the next run report both remaining items as created, including the
        ' one saved while stopped; the deleted item does not come back.
        sync.ResetSyncState()
        sync.Run()
        Try
            Assert.Equal({"created Besuch Roth", "created Nach dem Stopp"}, {nextEvent(), nextEvent()})
        Finally
            sync.Stop()
        End Try
    End Sub
End Class
