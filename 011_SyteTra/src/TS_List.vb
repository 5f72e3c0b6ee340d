''' <summary>
''' A List(Of T) that raises ListCount_Changed after each shadowed add, insert, clear or remove.
''' When EnableListLimit is set, it refuses additions that would push Count past ListLimit and
''' raises ListLimit_Exceeded instead. Both events carry the Count at the moment they are raised.
''' The members are declared Shadows, so calls made through a List(Of T) or interface reference
''' reach the base methods and bypass both the limit and the events. RemoveAt, RemoveAll and the
''' indexer are not shadowed, so they change the list without raising ListCount_Changed.
''' </summary>
Public Class TS_List(Of T)
    Inherits System.Collections.Generic.List(Of T)

    ''' <summary>
    ''' Defaults to 0, so enabling the limit without setting it refuses every Add and Insert.
    ''' </summary>
    Private _ListLimit As Integer
    ''' <summary>
    ''' Limit checks run only while this is True; it is off by default.
    ''' </summary>
    Private _EnableListLimit As Boolean = False

    Public Property ListLimit As Integer
        Get
            Return _ListLimit
        End Get

        Set(ByVal value As Integer)
            ' Not validated; a negative value blocks every addition once the limit is enabled.
            _ListLimit = value
        End Set
    End Property

    Public Property EnableListLimit As Boolean
        Get
            Return _EnableListLimit
        End Get

        Set(ByVal value As Boolean)
            _EnableListLimit = value
        End Set
    End Property

    Public Event ListCount_Changed As EventHandler(Of AnzahlEventArgs)
    Public Event ListLimit_Exceeded As EventHandler(Of AnzahlEventArgs)

    ''' <summary>
    ''' For ListLimit_Exceeded, Anzahl is the unchanged Count, because the refused items are never
    ''' added.
    ''' </summary>
    Public Class AnzahlEventArgs
        Inherits EventArgs
        Private m_Anzahl As Integer

        Public Property Anzahl() As Integer
            Get
                Return m_Anzahl
            End Get
            Set(ByVal Value As Integer)
                m_Anzahl = Value
            End Set
        End Property

        Public Sub New(ByVal anzahl As Integer)
            MyBase.New()
            m_Anzahl = anzahl
        End Sub

    End Class

    Public Shadows Sub Add(ByVal item As T)
        If Me.EnableListLimit = True Then
            ' Blocks when Count reaches or exceeds the limit. With a limit of 3 and 3 items, a fourth is
            ' refused.
            If Me.Count >= _ListLimit Then
                ' The item is dropped without an exception, so callers learn of the refusal only
                ' through this event.
                RaiseEvent ListLimit_Exceeded(Me, New AnzahlEventArgs(Me.Count))
                Exit Sub
            End If
        End If
        MyBase.Add(item)
        ' Raised after the add, so the reported Count includes the new item.
        RaiseEvent ListCount_Changed(Me, New AnzahlEventArgs(Me.Count))
    End Sub

    Public Shadows Sub Insert(index As Integer, item As T)
        If Me.EnableListLimit = True Then
            ' Same rule as Add: with a limit of 3 and 3 items, the insert is refused whatever the
            ' index.
            If Me.Count >= _ListLimit Then
                RaiseEvent ListLimit_Exceeded(Me, New AnzahlEventArgs(Me.Count))
                Exit Sub
            End If
        End If
        MyBase.Insert(index, item)
        RaiseEvent ListCount_Changed(Me, New AnzahlEventArgs(Me.Count))
    End Sub


    Public Shadows Sub InsertRange(index As Integer, collection As IEnumerable(Of T))
        If Me.EnableListLimit = True Then
            ' The collection must implement ICollection(Of T). The whole range is refused once the
            ' sum exceeds the limit, so nothing is partly added.
            If Me.Count + DirectCast(collection, ICollection(Of T)).Count > _ListLimit Then
                RaiseEvent ListLimit_Exceeded(Me, New AnzahlEventArgs(Me.Count))
                Exit Sub
            End If
        End If
        MyBase.InsertRange(index, collection)
        RaiseEvent ListCount_Changed(Me, New AnzahlEventArgs(Me.Count))
    End Sub

    Public Shadows Sub AddRange(collection As IEnumerable(Of T))
        If Me.EnableListLimit = True Then
            ' Example: with a limit of 5 and 3 items, adding 2 gives 5 and is allowed. Adding 3
            ' gives 6, so the whole range is refused.
            If Me.Count + DirectCast(collection, ICollection(Of T)).Count > _ListLimit Then
                RaiseEvent ListLimit_Exceeded(Me, New AnzahlEventArgs(Me.Count))
                Exit Sub
            End If
        End If
        MyBase.AddRange(collection)
        RaiseEvent ListCount_Changed(Me, New AnzahlEventArgs(Me.Count))
    End Sub

    Public Shadows Sub Clear()
        ' Raised even when the list was already empty, with Count 0.
        MyBase.Clear()
        RaiseEvent ListCount_Changed(Me, New AnzahlEventArgs(Me.Count))
    End Sub

    Public Shadows Sub Remove(item As T)
        ' The Boolean result of the base Remove is discarded, so the event fires even when the
        ' item was not found and Count is unchanged.
        MyBase.Remove(item)
        RaiseEvent ListCount_Changed(Me, New AnzahlEventArgs(Me.Count))
    End Sub

End Class
