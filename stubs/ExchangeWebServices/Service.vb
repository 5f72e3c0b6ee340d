' Stand-in for Exchange Web Services (Microsoft.Exchange.WebServices.Data), called members only:
' the service, its results and streaming notifications. Each service URL is one mailbox kept in
' memory (Mailbox.At) with a calendar and a contacts folder. Every change there gets the next
' number: a sync state is the last number a client has seen, SyncFolderItems returns the changes
' after it, and open streaming connections are notified of each change.
Imports System.Threading

Namespace Microsoft.Exchange.WebServices.Data
    Public Class ExchangeService
        Public ReadOnly Property RequestedServerVersion As ExchangeVersion
        Public Property UseDefaultCredentials As Boolean
        Public Property Url As Uri

        Public Sub New(requestedServerVersion As ExchangeVersion)
            Me.RequestedServerVersion = requestedServerVersion
        End Sub

        Friend ReadOnly Property Mailbox As Mailbox
            Get
                Return Mailbox.At(Url)
            End Get
        End Property

        Public Function FindItems(parentFolderName As WellKnownFolderName, view As ItemView) As FindItemsResults(Of Item)
            Return Mailbox.Find(parentFolderName, view)
        End Function

        Public Sub LoadPropertiesForItems(items As IEnumerable(Of Item), propertySet As PropertySet)
            For Each item In items
                Mailbox.Load(item, propertySet)
            Next
        End Sub

        Public Function SyncFolderItems(syncFolderId As FolderId, propertySet As PropertySet, ignoredItemIds As IEnumerable(Of ItemId), maxChangesReturned As Integer, syncScope As SyncFolderItemsScope, syncState As String) As ChangeCollection(Of ItemChange)
            ' The propertySet, ignoredItemIds and syncScope arguments are ignored. Each changed
            ' item comes back with only its id set, so reading any of its properties throws, while
            ' EWS fills in the requested properties.
            Return Mailbox.Sync(syncFolderId.Folder, syncState, maxChangesReturned)
        End Function

        Public Function SubscribeToStreamingNotifications(folderIds As IEnumerable(Of FolderId), ParamArray eventTypes As EventType()) As StreamingSubscription
            ' The eventTypes are ignored here, so a subscription is notified of every create,
            ' update and delete in its folders, while EWS notifies only the listed event types.
            Return New StreamingSubscription With {.Mailbox = Mailbox, .Folders = folderIds.Select(Function(f) f.Folder).ToList()}
        End Function
    End Class

    ''' <summary>The mailbox behind one service URL; tests and examples fill it with Save and Delete.</summary>
    Public Class Mailbox
        Private Shared ReadOnly boxes As New Dictionary(Of String, Mailbox)
        Private ReadOnly items As New Dictionary(Of String, (Folder As WellKnownFolderName, Item As Item))
        Private ReadOnly log As New List(Of (Version As Integer, Folder As WellKnownFolderName, Id As String, Kind As Type, Change As ChangeType))

        Friend Event Changed(folder As WellKnownFolderName)

        Public Shared Function At(url As Uri) As Mailbox
            Dim key = If(url Is Nothing, "", url.ToString().ToLowerInvariant())
            SyncLock boxes
                If Not boxes.ContainsKey(key) Then boxes(key) = New Mailbox
                Return boxes(key)
            End SyncLock
        End Function

        ''' <summary>Stores a copy of the item: a new one (Id Nothing) gets its id, a known one is updated.</summary>
        Public Function Save(folder As WellKnownFolderName, item As Item) As ItemId
            Dim change = If(item.Id Is Nothing, ChangeType.Create, ChangeType.Update)
            If item.Id Is Nothing Then item.Id = New ItemId(Convert.ToBase64String(Guid.NewGuid().ToByteArray()))
            Dim copy = NewOf(item)
            For Each pair In item.Values
                copy.Values(pair.Key) = pair.Value
            Next
            If copy.Values.ContainsKey("Start") AndAlso copy.Values.ContainsKey("End") Then copy.Values("Duration") = CDate(copy.Values("End")) - CDate(copy.Values("Start"))
            SyncLock Me
                items(item.Id.UniqueId) = (folder, copy)
                log.Add((log.Count + 1, folder, item.Id.UniqueId, item.GetType(), change))
            End SyncLock
            RaiseEvent Changed(folder)
            Return item.Id
        End Function

        Public Sub Delete(id As ItemId)
            Dim folder As WellKnownFolderName
            SyncLock Me
                Dim stored = items(id.UniqueId)
                folder = stored.Folder
                items.Remove(id.UniqueId)
                log.Add((log.Count + 1, folder, id.UniqueId, stored.Item.GetType(), ChangeType.Delete))
            End SyncLock
            RaiseEvent Changed(folder)
        End Sub

        Private Shared Function NewOf(item As Item) As Item
            Dim result = CType(Activator.CreateInstance(item.GetType()), Item)
            result.Id = item.Id
            Return result
        End Function

        Friend Sub Load(item As Item, propertySet As PropertySet)
            Dim stored As (Folder As WellKnownFolderName, Item As Item) = Nothing
            SyncLock Me
                If Not items.TryGetValue(item.Id.UniqueId, stored) Then Throw New InvalidOperationException("The specified object was not found in the store.")
            End SyncLock
            ' A requested property the item has no value for is loaded as empty.
            For Each name In propertySet.Properties.Select(Function(p) p.Name)
                Dim value As Object = Nothing
                stored.Item.Values.TryGetValue(name, value)
                item.Values(name) = value
            Next
        End Sub

        Friend Function Find(folder As WellKnownFolderName, view As ItemView) As FindItemsResults(Of Item)
            Dim found As List(Of Item)
            SyncLock Me
                found = items.Values.Where(Function(s) s.Folder = folder).Select(Function(s) s.Item).ToList()
            End SyncLock
            For Each order In view.OrderBy.AsEnumerable().Reverse()
                ' Values are compared as strings here, so dates sort by their text, while EWS
                ' orders by the property's typed value.
                Dim key = Function(i As Item) If(i.Values.ContainsKey(order.Name), CStr(i.Values(order.Name)), "")
                found = found.OrderBy(key).ToList()
            Next
            Dim page = found.Skip(view.Offset).Take(view.PageSize).Select(AddressOf NewOf).ToList()
            ' Without a PropertySet, the items here carry only their ids and reading any property
            ' throws, while EWS loads the first-class properties by default.
            If view.PropertySet IsNot Nothing Then page.ForEach(Sub(i) Load(i, view.PropertySet))
            Return New FindItemsResults(Of Item)(page, view.Offset + page.Count < found.Count)
        End Function

        ''' <summary>
        ''' The changes after the numbered state, one per item: created and then deleted gives
        ''' nothing, created and updated gives Create. At most max items; the state returned is the
        ''' number of the last change taken.
        ''' </summary>
        Friend Function Sync(folder As WellKnownFolderName, state As String, max As Integer) As ChangeCollection(Of ItemChange)
            Dim since = If(String.IsNullOrEmpty(state), 0, CInt(state))
            Dim result As New List(Of ItemChange), kinds As New Dictionary(Of String, Type)
            Dim last = since, more = False
            SyncLock Me
                For Each entry In log.Where(Function(e) e.Version > since AndAlso e.Folder = folder)
                    Dim known = result.FirstOrDefault(Function(c) c.ItemId.UniqueId = entry.Id)
                    If known Is Nothing Then
                        If result.Count >= max Then
                            more = True
                            Exit For
                        End If
                        result.Add(New ItemChange With {.ChangeType = entry.Change, .ItemId = New ItemId(entry.Id)})
                        kinds(entry.Id) = entry.Kind
                    ElseIf entry.Change = ChangeType.Delete Then
                        If known.ChangeType = ChangeType.Create Then result.Remove(known) Else known.ChangeType = ChangeType.Delete
                    End If
                    last = entry.Version
                Next
            End SyncLock
            For Each change In result.Where(Function(c) c.ChangeType <> ChangeType.Delete)
                change.Item = CType(Activator.CreateInstance(kinds(change.ItemId.UniqueId)), Item)
                change.Item.Id = change.ItemId
            Next
            Return New ChangeCollection(Of ItemChange)(result, last.ToString(), more)
        End Function
    End Class

    Public Class ItemChange
        Public Property ChangeType As ChangeType
        Public Property Item As Item
        Public Property ItemId As ItemId
    End Class

    Public Class ChangeCollection(Of TChange)
        Implements IEnumerable(Of TChange)
        Private ReadOnly changes As List(Of TChange)
        Public ReadOnly Property SyncState As String
        Public ReadOnly Property MoreChangesAvailable As Boolean

        Friend Sub New(changes As List(Of TChange), syncState As String, more As Boolean)
            Me.changes = changes
            Me.SyncState = syncState
            MoreChangesAvailable = more
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return changes.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of TChange) Implements IEnumerable(Of TChange).GetEnumerator
            Return changes.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class FindItemsResults(Of TItem)
        Implements IEnumerable(Of TItem)
        Public ReadOnly Property Items As List(Of TItem)
        Public ReadOnly Property MoreAvailable As Boolean

        Friend Sub New(items As List(Of TItem), more As Boolean)
            Me.Items = items
            MoreAvailable = more
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of TItem) Implements IEnumerable(Of TItem).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ItemView
        Public ReadOnly Property PageSize As Integer
        Public ReadOnly Property Offset As Integer
        Public ReadOnly Property OrderBy As New OrderByCollection
        Public Property PropertySet As PropertySet

        Public Sub New(pageSize As Integer, Optional offset As Integer = 0)
            Me.PageSize = pageSize
            Me.Offset = offset
        End Sub
    End Class

    Public Class OrderByCollection
        Inherits List(Of PropertyDefinition)

        Public Overloads Sub Add(propertyDefinition As PropertyDefinition, sortDirection As SortDirection)
            Add(propertyDefinition)
        End Sub
    End Class

    ''' <summary>Search filters are built by the add-in but handed to no call, so they hold nothing.</summary>
    Public MustInherit Class SearchFilter
        Public Class SearchFilterCollection
            Inherits SearchFilter

            Public Sub Add(searchFilter As SearchFilter)
            End Sub
        End Class

        Public Class IsNotEqualTo
            Inherits SearchFilter

            Public Sub New(propertyDefinition As PropertyDefinition, value As Object)
            End Sub
        End Class
    End Class

    Public Class StreamingSubscription
        Friend Mailbox As Mailbox
        Friend Folders As List(Of WellKnownFolderName)
    End Class

    ''' <summary>
    ''' These arguments carry no events or subscription here, so a handler learns only that
    ''' something changed, while EWS lists each event with its item id.
    ''' </summary>
    Public Class NotificationEventArgs
        Inherits EventArgs
    End Class

    Public Class SubscriptionErrorEventArgs
        Inherits EventArgs
        Public ReadOnly Property Exception As Exception

        Friend Sub New(exception As Exception)
            Me.Exception = exception
        End Sub
    End Class

    ''' <summary>
    ''' Delivers a notification on a pool thread for each change in a subscribed folder while open.
    ''' It disconnects after its lifetime in minutes, and on Close, raising OnDisconnect both times.
    ''' </summary>
    Public Class StreamingSubscriptionConnection
        Implements IDisposable
        Private ReadOnly lifetime As Integer
        Private ReadOnly subscriptions As New List(Of StreamingSubscription)
        Private timer As Timer

        Public Event OnNotificationEvent(sender As Object, args As NotificationEventArgs)
        ''' <summary>
        ''' This event is never raised here, while EWS raises it when a subscription fails.
        ''' </summary>
        Public Event OnSubscriptionError(sender As Object, args As SubscriptionErrorEventArgs)
        Public Event OnDisconnect(sender As Object, args As SubscriptionErrorEventArgs)

        Public Sub New(service As ExchangeService, lifetime As Integer)
            ' The service is ignored and the lifetime is not checked here, while EWS rejects a
            ' lifetime outside 1 to 30 minutes.
            Me.lifetime = lifetime
        End Sub

        Public ReadOnly Property IsOpen As Boolean

        Public Sub AddSubscription(subscription As StreamingSubscription)
            subscriptions.Add(subscription)
        End Sub

        Public Sub RemoveSubscription(subscription As StreamingSubscription)
            subscriptions.Remove(subscription)
        End Sub

        Public Sub Open()
            If subscriptions.Count = 0 Then Throw New InvalidOperationException("You must add at least one subscription to this connection before it can be opened.")
            _IsOpen = True
            For Each subscription In subscriptions
                AddHandler subscription.Mailbox.Changed, AddressOf Mailbox_Changed
            Next
            timer = New Timer(Sub() Disconnect(), Nothing, lifetime * 60000, Timeout.Infinite)
        End Sub

        Public Sub Close()
            If Not IsOpen Then Throw New InvalidOperationException("The connection is already closed.")
            Disconnect()
        End Sub

        Private Sub Disconnect()
            If Not IsOpen Then Return
            _IsOpen = False
            timer.Dispose()
            For Each subscription In subscriptions
                RemoveHandler subscription.Mailbox.Changed, AddressOf Mailbox_Changed
            Next
            RaiseEvent OnDisconnect(Me, New SubscriptionErrorEventArgs(Nothing))
        End Sub

        Private Sub Mailbox_Changed(folder As WellKnownFolderName)
            For Each subscription In subscriptions.Where(Function(s) s.Folders.Contains(folder))
                ThreadPool.QueueUserWorkItem(Sub() RaiseEvent OnNotificationEvent(Me, New NotificationEventArgs))
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
        End Sub
    End Class
End Namespace
