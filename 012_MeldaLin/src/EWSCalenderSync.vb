' Mirrors the Exchange mailbox calendar into .NET events. EWSCalenderSync pulls changed calendar
' items through incremental folder sync and raises AppointmentCreated, AppointmentUpdated or
' AppointmentDeleted, each carrying an OutlookAppointment copy or an item id. Run starts a worker
' thread that performs one catch-up Sync, then opens a streaming subscription whose notifications
' each trigger another Sync, and idles until Stop clears the running flag. The state returned by
' Exchange is kept in My.Settings.EWSCalenderSyncState, so each Sync resumes where the previous
' one left off, even across process runs.
Imports SyteTra

'---------------------------------------------------------------------------------------------------------------------

Public Class AppointmentEventArgs
  Inherits EventArgs

  '---------------------------------------------------------------------------------------------------------------------
  Public ReadOnly Property Appointment As OutlookAppointment

  '---------------------------------------------------------------------------------------------------------------------
  Friend Sub New(appointment As Microsoft.Exchange.WebServices.Data.Appointment)
    ' Copies the EWS properties into a plain OutlookAppointment, so handlers get no EWS item. Sync
    ' loads these properties beforehand, because the sync call itself returns ids only.
    _Appointment = New OutlookAppointment() With 
      {.Id = appointment.Id.ToString(),
        .Subject = appointment.Subject,
        .Start = appointment.Start,
        .End = appointment.End,
        .Body = appointment.Body,
        .Sensitivity = appointment.Sensitivity,
        .IsAllDayEvent = appointment.IsAllDayEvent,
        .LegacyFreeBusyStatus = appointment.LegacyFreeBusyStatus,
        .Duration = appointment.Duration}
  End Sub

End Class

'---------------------------------------------------------------------------------------------------------------------
Public Class AppointmentCreatedEventArgs
  Inherits AppointmentEventArgs

  '---------------------------------------------------------------------------------------------------------------------
  Friend Sub New(appointment As Microsoft.Exchange.WebServices.Data.Appointment)
    MyBase.New(appointment)
  End Sub

End Class

'---------------------------------------------------------------------------------------------------------------------
Public Class AppointmentUpdatedEventArgs
  Inherits AppointmentEventArgs

  '---------------------------------------------------------------------------------------------------------------------
  Friend Sub New(appointment As Microsoft.Exchange.WebServices.Data.Appointment)
    MyBase.New(appointment)
  End Sub

End Class

'---------------------------------------------------------------------------------------------------------------------
Public Class AppointmentDeletedEventArgs
  Inherits EventArgs

  '---------------------------------------------------------------------------------------------------------------------
  Public ReadOnly Property Id As String

  '---------------------------------------------------------------------------------------------------------------------
  Friend Sub New(itemId As Microsoft.Exchange.WebServices.Data.ItemId)
    ' Deleted items can no longer be loaded, so only the item id text is passed on. It has the
    ' same form as AppointmentEventArgs.Appointment.Id, since both use ItemId.ToString.
    _Id = itemId.ToString()
  End Sub

End Class

'---------------------------------------------------------------------------------------------------------------------
Public Class EWSCalenderSync
'---------------------------------------------------------------------------------------------------------------------
  ' VARIABLEN
  Protected activeDisconnect As Boolean = False
  Protected service As Microsoft.Exchange.WebServices.Data.ExchangeService
  ''' <summary>
  ''' Lives from RunAsync's setup until its teardown. Connection_OnDisconnect reopens it unless
  ''' activeDisconnect was set just before a deliberate Close.
  ''' </summary>
  Protected connection As Microsoft.Exchange.WebServices.Data.StreamingSubscriptionConnection
  Protected thread As Threading.Thread
  ''' <summary>
  ''' The only stop signal: RunAsync polls it, Sync's batch loop checks it through Running, and Stop
  ''' clears it.
  ''' </summary>
  Protected _running As Boolean = False

  '---------------------------------------------------------------------------------------------------------------------
  ' PROPERTY
  Public ReadOnly Property Running As Boolean
    Get
      Return _running
    End Get
  End Property

  '---------------------------------------------------------------------------------------------------------------------
  ' EVENTS
  Public Event AppointmentCreated As EventHandler(Of AppointmentCreatedEventArgs)
  Public Event AppointmentUpdated As EventHandler(Of AppointmentUpdatedEventArgs)
  Public Event AppointmentDeleted As EventHandler(Of AppointmentDeletedEventArgs)

  '---------------------------------------------------------------------------------------------------------------------
  ' METHODEN
  Protected Sub Sync()
    ' Any exception that escapes a batch, such as a failed server call, ends the whole Sync and
    ' goes to Logging.TraceError. The stored state stays at the last saved batch.
    Try
      Dim changes As Microsoft.Exchange.WebServices.Data.ChangeCollection(Of Microsoft.Exchange.WebServices.Data.ItemChange) = Nothing
      ' Each pass fetches at most 512 changes. With 1200 pending, the loop runs passes of 512, 512
      ' and 176, ending when MoreChangesAvailable is false, a pass is empty or Running turns
      ' false.
      Do
        ' IdOnly keeps the response small. The passed state tells Exchange which changes were
        ' already delivered, and a state of Nothing returns every calendar item as a create.
        changes = service.SyncFolderItems(New Microsoft.Exchange.WebServices.Data.FolderId(Microsoft.Exchange.WebServices.Data.WellKnownFolderName.Calendar),
                                          Microsoft.Exchange.WebServices.Data.BasePropertySet.IdOnly, Nothing, 512, Microsoft.Exchange.WebServices.Data.SyncFolderItemsScope.NormalItems,
                                          My.Settings.EWSCalenderSyncState)
        If changes Is Nothing Then
          Return
        End If

        ' The new state is saved before any event is raised, so a later Sync resumes after this
        ' batch even if a handler throws or the process ends mid-batch.
        My.Settings.EWSCalenderSyncState = changes.SyncState
        My.Settings.Save()

        ' No changes means the calendar is current, so Sync returns without raising events.
        If changes.Count = 0 Then
          Return
        End If

        ' handle creates and updates
        Dim createdOrUpdatedItemChanges As IEnumerable(Of Microsoft.Exchange.WebServices.Data.ItemChange) = From i As Microsoft.Exchange.WebServices.Data.ItemChange In changes 
                                                                                                            Where i.Item IsNot Nothing AndAlso TypeOf i.Item Is Microsoft.Exchange.WebServices.Data.Appointment AndAlso (i.ChangeType = Microsoft.Exchange.WebServices.Data.ChangeType.Create OrElse
                                                                                                                    i.ChangeType = Microsoft.Exchange.WebServices.Data.ChangeType.Update)
        ' Only items that are appointments with a create or update change are loaded; other item
        ' types in the folder are skipped here and in the event loop below.
        Dim createdOrUpdatedAppointments As IEnumerable(Of Microsoft.Exchange.WebServices.Data.Appointment) = From i As Microsoft.Exchange.WebServices.Data.ItemChange In createdOrUpdatedItemChanges 
                                                                                                              Select TryCast(i.Item, Microsoft.Exchange.WebServices.Data.Appointment)

        If createdOrUpdatedAppointments IsNot Nothing AndAlso createdOrUpdatedAppointments.Count() > 0 Then
          ' One batched request fills in exactly the properties AppointmentEventArgs copies, with
          ' the body as plain text. Copying a further property there needs its schema entry added
          ' here.
          service.LoadPropertiesForItems(createdOrUpdatedAppointments, New Microsoft.Exchange.WebServices.Data.PropertySet(Microsoft.Exchange.WebServices.Data.BasePropertySet.IdOnly,
                                                                                                                          Microsoft.Exchange.WebServices.Data.ItemSchema.Subject,
                                                                                                                          Microsoft.Exchange.WebServices.Data.AppointmentSchema.Start,
                                                                                                                          Microsoft.Exchange.WebServices.Data.AppointmentSchema.End,
                                                                                                                          Microsoft.Exchange.WebServices.Data.AppointmentSchema.IsAllDayEvent,
                                                                                                                          Microsoft.Exchange.WebServices.Data.AppointmentSchema.LegacyFreeBusyStatus,
                                                                                                                          Microsoft.Exchange.WebServices.Data.AppointmentSchema.Duration,
                                                                                                                          Microsoft.Exchange.WebServices.Data.ItemSchema.Body,
                                                                                                                          Microsoft.Exchange.WebServices.Data.ItemSchema.Sensitivity) With {
                                                .RequestedBodyType = Microsoft.Exchange.WebServices.Data.BodyType.Text})
        End If

        ' Events follow the server's change order within the batch. Creates and updates are raised
        ' first, then all deletes of the same batch.
        For Each change As Microsoft.Exchange.WebServices.Data.ItemChange In changes
          Dim appointment As Microsoft.Exchange.WebServices.Data.Appointment = TryCast(change.Item, Microsoft.Exchange.WebServices.Data.Appointment)
          If appointment Is Nothing Then
            Continue For
          End If

          Select Case change.ChangeType
            Case Microsoft.Exchange.WebServices.Data.ChangeType.Create
              ' Each raise is wrapped on its own so that a throwing handler does not stop the
              ' remaining changes from being reported.
              Try
                RaiseEvent AppointmentCreated(Me, New AppointmentCreatedEventArgs(appointment))
              Catch ex As Exception
                Logging.TraceError(ex)
              End Try
            Case Microsoft.Exchange.WebServices.Data.ChangeType.Update
              Try
                RaiseEvent AppointmentUpdated(Me, New AppointmentUpdatedEventArgs(appointment))
              Catch ex As Exception
                Logging.TraceError(ex)
              End Try
          End Select
        Next

        ' handle deletes
        Dim deletedItemChanges As IEnumerable(Of Microsoft.Exchange.WebServices.Data.ItemChange) = From i As Microsoft.Exchange.WebServices.Data.ItemChange In changes 
                                                                                                   Where i.ChangeType = Microsoft.Exchange.WebServices.Data.ChangeType.[Delete]

        ' Deletes carry no loaded item, so they are not filtered to appointments, and any deleted
        ' item in the calendar folder is reported by id.
        If deletedItemChanges IsNot Nothing AndAlso deletedItemChanges.Count() > 0 Then
          For Each item As Microsoft.Exchange.WebServices.Data.ItemChange In deletedItemChanges
            Try
              RaiseEvent AppointmentDeleted(Me, New AppointmentDeletedEventArgs(item.ItemId))
            Catch ex As Exception
              Logging.TraceError(ex)
            End Try
          Next
        End If

      Loop Until changes Is Nothing OrElse Not changes.MoreChangesAvailable OrElse Not Running
    Catch ex As Exception
      Logging.TraceError(ex)
    End Try
  End Sub

  '---------------------------------------------------------------------------------------------------------------------
  Public Sub Run()
    ' Run returns at once; all work, including the first Sync, runs on this new thread.
    thread = New Threading.Thread(Sub() RunAsync())
    thread.Start()
  End Sub

  '---------------------------------------------------------------------------------------------------------------------
  Protected Sub RunAsync()
    service = EWS.ExchangeServiceInstance
    _running = True
    activeDisconnect = False

    ' The catch-up Sync runs before the version check, so servers without streaming still get one
    ' full pass of events.
    Sync()

    ' Streaming notifications need a requested version of at least Exchange2010_SP1. Below that,
    ' the thread ends after the single Sync and Running reads false.
    If service.RequestedServerVersion < Microsoft.Exchange.WebServices.Data.ExchangeVersion.Exchange2010_SP1 Then
      Logging.TraceWarning("Exchange streaming subscriptions not supported")
      _running = False
      Return
    End If

    Dim subscription As Microsoft.Exchange.WebServices.Data.StreamingSubscription = Nothing
    Try
      subscription = service.SubscribeToStreamingNotifications(New Microsoft.Exchange.WebServices.Data.FolderId() {Microsoft.Exchange.WebServices.Data.WellKnownFolderName.Calendar},
                                                               Microsoft.Exchange.WebServices.Data.EventType.Created,
                                                               Microsoft.Exchange.WebServices.Data.EventType.Deleted,
                                                               Microsoft.Exchange.WebServices.Data.EventType.Modified)

      ' The 5 is the connection lifetime in minutes. When it expires, the connection raises
      ' OnDisconnect, which Connection_OnDisconnect answers by reopening.
      connection = New Microsoft.Exchange.WebServices.Data.StreamingSubscriptionConnection(service, 5)
      connection.AddSubscription(subscription)
      AddHandler connection.OnSubscriptionError, AddressOf Connection_OnSubscriptionError
      AddHandler connection.OnNotificationEvent, AddressOf Connection_OnNotificationEvent
      AddHandler connection.OnDisconnect, AddressOf Connection_OnDisconnect
      connection.Open()
    Catch ex As Exception
      Logging.TraceError(ex)
      ' A partly built connection is disposed so that a later Run starts without one.
      If connection IsNot Nothing Then
        connection.Dispose()
        connection = Nothing
      End If
      _running = False
      Return
    End Try

    ' Keeps the thread alive while the callbacks do the work. The 100 ms poll bounds how long Stop
    ' waits before teardown starts.
    Do While Running
      Threading.Thread.Sleep(100)
    Loop

    Try
      If connection IsNot Nothing Then
        If connection.IsOpen Then
          ' Set before Close so that the OnDisconnect raised by this deliberate close is not
          ' answered with a reopen.
          activeDisconnect = True
          connection.Close()
          If subscription IsNot Nothing Then
            connection.RemoveSubscription(subscription)
          End If
        End If

        connection.Dispose()
        connection = Nothing
      End If
    Catch ex As Exception
      Logging.TraceError(ex)
    End Try
  End Sub

  '---------------------------------------------------------------------------------------------------------------------
  Public Sub [Stop]()
    ' Clearing the flag ends RunAsync's wait loop and, after its current batch, any Sync loop.
    ' Join then blocks the caller until the connection is closed and disposed.
    _running = False
    If thread IsNot Nothing Then
      thread.Join()
      thread = Nothing
    End If
    ' The service is dropped only after Join, since the worker thread still uses it during
    ' teardown.
    service = Nothing
  End Sub

  '---------------------------------------------------------------------------------------------------------------------
  Public Sub ResetSyncState()
    ' With the state cleared, the next Sync reports every calendar appointment as created again.
    My.Settings.EWSCalenderSyncState = Nothing
    My.Settings.Save()
  End Sub

  '---------------------------------------------------------------------------------------------------------------------
  Protected Sub Connection_OnSubscriptionError(ByVal sender As Object, ByVal args As Microsoft.Exchange.WebServices.Data.SubscriptionErrorEventArgs)
    ' Subscription errors are only passed to Logging.TraceError; the connection is not reopened
    ' here.
    Logging.TraceError(args.Exception)
  End Sub

  '---------------------------------------------------------------------------------------------------------------------
  Protected Sub Connection_OnDisconnect(ByVal sender As Object, ByVal args As Microsoft.Exchange.WebServices.Data.SubscriptionErrorEventArgs)
    ' Unexpected disconnects, including lifetime expiry, reopen the same connection with its
    ' existing subscription. A failed reopen leaves it closed while RunAsync keeps waiting until
    ' Stop.
    If Not activeDisconnect Then
      Try
        connection.Open()
      Catch ex As Exception
        Logging.TraceError(ex)
      End Try
    End If
  End Sub

  '---------------------------------------------------------------------------------------------------------------------
  Protected Sub Connection_OnNotificationEvent(ByVal sender As Object, ByVal args As Microsoft.Exchange.WebServices.Data.NotificationEventArgs)
    ' The notification's content is not read. Each one just triggers an incremental Sync, which
    ' fetches whatever changed since the saved state.
    Sync()
  End Sub

End Class
