' A two-list picker: ListView_A offers each item of the assigned full list whose key is not yet
' chosen, and ListView_B shows the chosen keys in their stored order. Callers assign FullList and
' SelectedList, whose entries are read by reflection through CallByName with the configured field
' names, then call Reload to rebuild both ListViews. Buttons, double-clicks and drag-and-drop
' change the private key collection _SelectedList and call Reload, then EndUpdate, because Reload
' begins an update on both lists without ending it, and then raise SelectionListChanged. Rows
' whose tag implements Tree.I_TreeNodeBindable are owner-drawn with icons and relative dates.
Imports System.ComponentModel

Public Class TS_ListSelector

#Region "Declarations / Eigenschaften"
#Region "Öffentliche Declarations"
    ''' <summary>
    ''' One row entry: Key is the collection key and becomes the ListViewItem Name, Name is the
    ''' first display field shown as the row text, Item is the source object kept in the Tag, and
    ''' ImageIndex 0 marks entries found in the full list while 1 marks those found only elsewhere.
    ''' </summary>
    Public Class SelObject
        Public Key As String
        Public Name As String
        Public Item As Object
        Public ImageIndex As Integer = 0
    End Class

    ''' <summary>
    ''' Raised after every move, drag-drop or column sort; it carries no data, so handlers read
    ''' SelectedList, SelectedObjectList or GetObjectList.
    ''' </summary>
    Event SelectionListChanged()

    ''' <summary>
    ''' Forwarded from either ListView before the control applies its own sorting; the first
    ''' argument tells which ListView was clicked.
    ''' </summary>
    Event ListView_ColumnClick(ByVal ListView As ListView, ByVal e As ColumnClickEventArgs)
    Event ListView_Resize(ByVal ListView As ListView, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Beschriftung der Liste A
    ''' </summary>
    Public Property ListA_Text() As String
        Set(ByVal value As String)
            Label_A.Text = value
        End Set
        Get
            Return Label_A.Text
        End Get
    End Property

    ''' <summary>
    ''' Beschriftung der Liste B
    ''' </summary>
    Public Property ListB_Text() As String
        Set(ByVal value As String)
            Label_B.Text = value
        End Set
        Get
            Return Label_B.Text
        End Get
    End Property

    ''' <summary>
    ''' Member name passed to CallByName by both the FullList setter and FillSelectedObjectList to
    ''' read each object's key.
    ''' </summary>
    Private _KeyField_Name As String = "Key"
    ''' <summary>
    ''' Feldname des FullList Schlüssel-Feldes
    ''' </summary>
    Public Property KeyField_Name() As String
        Get
            Return _KeyField_Name
        End Get
        Set(ByVal value As String)
            _KeyField_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Only the SelectedList setter reads this name; the strings it yields must equal the keys
    ''' built from KeyField_Name, or Reload cannot find them in the full list.
    ''' </summary>
    Private _Selection_KeyField_Name As String = "ReferenzID"

    ''' <summary>
    ''' Feldname des SelectionList-Schlüssel-Feldes
    ''' </summary>
    Public Property Selection_KeyField_Name() As String
        Get
            Return _Selection_KeyField_Name
        End Get
        Set(ByVal value As String)
            _Selection_KeyField_Name = value
        End Set
    End Property

    Private _DisplayedField_Name As String = "Name"
    ''' <summary>
    ''' Angezeieigter Feldname bzw. komaseparierte Liste von FeldNamen
    ''' </summary>
    Public Property DisplayedField_Name() As String
        Get
            Return _DisplayedField_Name
        End Get
        Set(ByVal value As String)
            _DisplayedField_Name = value
            ' The first name becomes the row text and each further name adds a column to both
            ' ListViews. Example: "Name,Date" with one existing column gives i = 2, Columns.Count
            ' 1 < 2, so "Date" is added; setting the same value again adds nothing. Only
            ' ListView_A's count is checked and columns are never removed.
            Dim fieldSplit() As String = _DisplayedField_Name.Split(",")
            If fieldSplit.Length > 1 Then
                For i = 2 To fieldSplit.Length
                    If Me.ListView_A.Columns.Count < i Then
                        Me.ListView_A.Columns.Add(fieldSplit(i - 1))
                        Me.ListView_B.Columns.Add(fieldSplit(i - 1))
                    End If
                Next i
            End If
        End Set
    End Property
    Private _FullList As New Collection
    Private _FullObjectList As Object

    <Browsable(False)> _
    Public WriteOnly Property FullList() As Object
        Set(ByVal value As Object)
            ' Assigning a new list marks the control as not loaded; the ListViews keep their old
            ' rows until Reload runs.
            _FullObjectList = value
            IsLoaded = False
            _FullList = New Collection
            If value IsNot Nothing Then
                Dim sError As Exception = Nothing, sKeys As String = ""
                ' The value is enumerated late-bound, so any enumerable works; entries exposing a
                ' Value property, such as dictionary pairs, are replaced by that value first.
                For Each it In value
                    Dim o As Object = it
                    If o.GetType.GetProperty("Value") IsNot Nothing Then
                        o = o.value
                    End If
                    Dim SO As New SelObject
                    Try
                        SO.Key = CallByName(o, Me.KeyField_Name, CallType.Get).ToString
                        Dim dispSplit() As String = Me.DisplayedField_Name.Split(",")
                        SO.Name = CallByName(o, dispSplit(0), CallType.Get)
                        SO.Item = o
                        ' Only the first object for a key is kept; later duplicates are only
                        ' collected in sKeys for the log.
                        If _FullList.Contains(SO.Key) = False Then
                            _FullList.Add(SO, SO.Key)
                        Else
                            sKeys &= SO.Key & vbCrLf
                            If sError Is Nothing Then
                                sError = New Exception("Doppelte Elemente gefunden:!")
                            End If
                        End If
                    Catch ex As Exception
                        ' A failed property read skips the entry; SO.Key may still be Nothing
                        ' here, so its log line can be empty.
                        sError = ex
                        sKeys &= SO.Key & vbCrLf
                    End Try
                Next
                ' Duplicates and failures go out in one trace call, carrying the last caught
                ' exception, or the duplicate exception when none was caught after it.
                If sKeys IsNot Nothing AndAlso sKeys <> "" Then
                    Logging.TraceError(sKeys, sError)
                End If
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property FullVisibleList() As Collection
        Get
            ' Rebuilt on every read: full-list entries whose key is not in SelectedList, in
            ' FullList order; any failure returns an empty collection.
            Try
                Dim result As New Collection
                For Each o As SelObject In _FullList
                    If Not SelectedList.Contains(o.Key) Then
                        result.Add(o, o.Key)
                    End If
                Next
                Return result
            Catch ex As Exception

            End Try
            Return New Collection
        End Get
    End Property

    ''' <summary>
    ''' Ordered key strings of the chosen entries, each also stored as its own Collection key so
    ''' Contains and Remove work by key; it defines both the contents and the row order of
    ''' ListView_B.
    ''' </summary>
    Private _SelectedList As Collection

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Property SelectedList() As Object
        Get
            ' Created on first read; Reload reaches this getter through FullVisibleList, so after
            ' any Reload the field is no longer Nothing for the handlers that use it directly.
            If _SelectedList Is Nothing Then
                _SelectedList = New Collection
            End If
            Return _SelectedList
        End Get
        Set(ByVal value As Object)
            ' The same objects feed two collections: FillSelectedObjectList keeps them as
            ' SelObjects keyed by KeyField_Name for rows missing from the full list, and the loop
            ' below keeps only their Selection_KeyField_Name strings.
            FillSelectedObjectList(value)
            _SelectedList = New Collection

            If value IsNot Nothing Then
                For Each o As Object In value
                    Try
                        ' Entries whose key cannot be read, and duplicate keys, for which Add
                        ' throws, are silently dropped.
                        Dim key As String = CallByName(o, Me.Selection_KeyField_Name, CallType.Get).ToString
                        _SelectedList.Add(key, key)
                    Catch ex As Exception

                    End Try
                Next
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Leaves both ListViews inside BeginUpdate; each caller in this class calls EndUpdate
    ''' afterwards, and an outside caller has to do the same.
    ''' </summary>
    Public Sub Reload()
        Me.BeginUpdate()
        ListView_A.Items.Clear()
        ListView_B.Items.Clear()
        Dim LVI_A As New List(Of ListViewItem), LVI_B As New List(Of ListViewItem)
        For Each SO As SelObject In Me.FullVisibleList
            AddSelObjectTo(LVI_A, SO)
        Next

        ' Each key is resolved in turn: from the full list with ImageIndex 0, then from the
        ' selected objects with ImageIndex 1, and otherwise as a placeholder whose text is the key
        ' and whose Tag is Nothing.
        For Each key In SelectedList
            If _FullList IsNot Nothing AndAlso _FullList.Contains(key) Then
                Dim SO As SelObject
                SO = _FullList.Item(key)
                ' ImageIndex is written on the shared SelObject, so the value stays on that entry
                ' for later reads.
                SO.ImageIndex = 0
                Me.AddSelObjectTo(LVI_B, SO)
            ElseIf Not Me._SelectedObjectList Is Nothing AndAlso Me._SelectedObjectList.Contains(key) Then
                Dim SO As SelObject
                SO = Me._SelectedObjectList(key)
                SO.ImageIndex = 1
                Me.AddSelObjectTo(LVI_B, SO)
            Else
                'falls noch ATTRIBUT mit Attribut-Typ-Id zusammengehalten hat = change-index 1 sonst -1
                Dim Obj As New SelObject
                With Obj
                    .ImageIndex = 1
                    .Key = key.ToString
                    .Name = key.ToString
                End With
                Me.AddSelObjectTo(LVI_B, Obj)
            End If
        Next

        ' Rows are built first and added with one AddRange per list instead of one insert per row.
        ListView_A.Items.AddRange(LVI_A.ToArray)
        ListView_B.Items.AddRange(LVI_B.ToArray)
        ' Buttons are re-evaluated because Clear dropped any row selection and the list counts
        ' changed.
        IsLoaded = True
        SetButtons()
    End Sub
#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Me.ListView_A.AllowReorder = True  'hier weil sonst die Eigenschaft im designer angezeigt wird.
        Me.ListView_B.AllowReorder = True  'hier weil sonst die Eigenschaft im designer angezeigt wird.

    End Sub
    ''' <summary>
    ''' Nothing until the SelectedList setter or a drag-drop has run FillSelectedObjectList.
    ''' </summary>
    Public ReadOnly Property SelectedObjectList() As Collection
        Get
            Return _SelectedObjectList
        End Get
    End Property
    Private _SelectedObjectList As Object
    ''' <summary>
    ''' Mirrors the FullList setter for the selection objects, but marks each entry ImageIndex 1 and
    ''' drops unreadable entries without logging; only duplicate keys are traced.
    ''' </summary>
    Private Sub FillSelectedObjectList(this As Object)
        _SelectedObjectList = New Collection
        If this IsNot Nothing Then
            Dim sError As Exception = Nothing, sKeys As String = ""
            For Each it In this
                Dim o As Object = it
                If o.GetType.GetProperty("Value") IsNot Nothing Then
                    o = o.value
                End If
                Dim SO As New SelObject
                Try
                    SO.Key = CallByName(o, Me.KeyField_Name, CallType.Get).ToString
                    Dim dispSplit() As String = Me.DisplayedField_Name.Split(",")
                    SO.Name = CallByName(o, dispSplit(0), CallType.Get)
                    SO.Item = o
                    SO.ImageIndex = 1
                    If _SelectedObjectList.Contains(SO.Key) = False Then
                        _SelectedObjectList.Add(SO, SO.Key)
                    Else
                        sKeys &= SO.Key & vbCrLf
                        If sError Is Nothing Then
                            sError = New Exception("Doppelte Elemente in SelectedObjectlist gefunden!")
                        End If
                    End If
                Catch ex As Exception
                    'keine Error-Ausgabe!
                End Try
            Next
            If sKeys IsNot Nothing AndAlso sKeys <> "" Then
                Logging.TraceError(sKeys, sError)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the given generic list and adds the Tag of each ListView_B row in display order;
    ''' placeholder rows add Nothing. An argument that is Nothing or not of a generic type is left
    ''' untouched.
    ''' </summary>
    Public Sub GetObjectList(ByRef GenericListOf As Object)
        If GenericListOf IsNot Nothing AndAlso GenericListOf.GetType.IsGenericType Then
            GenericListOf.Clear()
            For Each LIV As ListViewItem In ListView_B.Items
                GenericListOf.Add(LIV.Tag)
            Next
        End If
    End Sub


    Private Sub MoveAll_A_to_B_Button_Click(sender As System.Object, e As System.EventArgs) Handles MoveAll_A_to_B_Button.Click
        ' Rows of A are by construction absent from _SelectedList, so no Add meets a duplicate
        ' key; A's current order is appended to the selection.
        For Each LVI As ListViewItem In ListView_A.Items
            _SelectedList.Add(LVI.Name, LVI.Name)
        Next
        Me.Reload()
        Me.EndUpdate()
        RaiseEvent SelectionListChanged()
    End Sub

    Private Sub MoveAll_B_to_A_Button_Click(sender As System.Object, e As System.EventArgs) Handles MoveAll_B_to_A_Button.Click
        For Each LVI As ListViewItem In ListView_B.Items
            ' Removing every key from B empties the selection; placeholder keys disappear
            ' entirely, since they have no full-list entry to show up in A.
            _SelectedList.Remove(LVI.Name)
        Next
        Me.Reload()
        Me.EndUpdate()
        RaiseEvent SelectionListChanged()
    End Sub

    Private Sub MoveSel_A_to_B_Button_Click(sender As System.Object, e As System.EventArgs) Handles MoveSel_A_to_B_Button.Click
        If ListView_A.SelectedItems.Count = 0 Then Exit Sub

        ' The first selected row's position is kept so that after Reload the row that slid into
        ' that place is selected. Example: with five rows and the last (index 4) moved, A has four
        ' rows, 4 is not less than 4, so index 3 is selected. When A becomes empty, index -1
        ' throws and the catch skips reselection.
        Dim Index As Integer = Me.ListView_A.SelectedItems.Item(0).Index

        For Each LVI As ListViewItem In ListView_A.Items
            If LVI.Selected = True Then
                _SelectedList.Add(LVI.Name, LVI.Name)
            End If
        Next

        Me.Reload()
        Try
            If Index < ListView_A.Items.Count Then
                ListView_A.Items.Item(Index).Selected = True
                ListView_A.Items.Item(Index).EnsureVisible()
            Else
                ListView_A.Items.Item(ListView_A.Items.Count - 1).Selected = True
                ListView_A.Items.Item(ListView_A.Items.Count - 1).EnsureVisible()
            End If
            ListView_A.Focus()
        Catch ex As Exception

        End Try
        Me.EndUpdate()
        RaiseEvent SelectionListChanged()
    End Sub

    Private Sub MoveSel_B_to_A_Button_Click(sender As System.Object, e As System.EventArgs) Handles MoveSel_B_to_A_Button.Click
        If ListView_B.SelectedItems.Count = 0 Then Exit Sub

        ' Same reselection scheme as the move from A to B, applied to ListView_B.
        Dim Index As Integer = Me.ListView_B.SelectedItems.Item(0).Index

        For Each LVI As ListViewItem In ListView_B.Items
            If LVI.Selected = True Then
                _SelectedList.Remove(LVI.Name)
            End If
        Next
        Me.Reload()

        Try
            If Index < ListView_B.Items.Count Then
                ListView_B.Items.Item(Index).Selected = True
                ListView_B.Items.Item(Index).EnsureVisible()
            Else
                ListView_B.Items.Item(ListView_B.Items.Count - 1).Selected = True
                ListView_B.Items.Item(ListView_B.Items.Count - 1).EnsureVisible()
            End If
            ListView_B.Focus()

        Catch ex As Exception

        End Try

        Me.EndUpdate()
        RaiseEvent SelectionListChanged()
    End Sub

    ''' <summary>
    ''' Suspends both ListViews together; pair each call with EndUpdate.
    ''' </summary>
    Public Sub BeginUpdate()
        Me.ListView_A.BeginUpdate()
        Me.ListView_B.BeginUpdate()
    End Sub


    Public Sub EndUpdate()
        Me.ListView_A.EndUpdate()
        Me.ListView_B.EndUpdate()
    End Sub

    ''' <summary>
    ''' The key goes into Name so the move handlers can read it back, and the source object into Tag
    ''' for drawing and GetObjectList. Extra columns come from the second and later display field
    ''' names; a failing read, such as on a placeholder's Nothing item, stops adding sub-items but
    ''' the row is still added.
    ''' </summary>
    Private Sub AddSelObjectTo(ByVal ListViewItemList As List(Of ListViewItem), ByVal SO As SelObject)
        Dim LVI As New ListViewItem
        LVI.Text = SO.Name
        LVI.Name = SO.Key
        LVI.ImageIndex = SO.ImageIndex
        LVI.Tag = SO.Item
        Try
            Dim DisplayFieldList() As String = Me.DisplayedField_Name.Split(",")
            For i = 2 To DisplayFieldList.Length
                Dim p As String = CallByName(SO.Item, DisplayFieldList(i - 1), CallType.Get)
                LVI.SubItems.Add(p)
            Next
        Catch ex As Exception

        End Try
        ListViewItemList.Add(LVI)
    End Sub

    ''' <summary>
    ''' Single-move buttons need a selected row in their source list; move-all buttons need any row
    ''' there.
    ''' </summary>
    Private Sub SetButtons()
        MoveSel_A_to_B_Button.Enabled = ListView_A.SelectedItems.Count > 0
        MoveSel_B_to_A_Button.Enabled = ListView_B.SelectedItems.Count > 0
        MoveAll_A_to_B_Button.Enabled = ListView_A.Items.Count > 0
        MoveAll_B_to_A_Button.Enabled = ListView_B.Items.Count > 0
    End Sub

    Private Sub ListView_AB_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView_A.ColumnClick, ListView_B.ColumnClick
        RaiseEvent ListView_ColumnClick(sender, e)
        ' sender is late bound; every click sets a new ascending comparer on the clicked column,
        ' so repeated clicks do not reverse the order.
        If sender.HeaderStyle = ColumnHeaderStyle.Clickable Then
            sender.ListViewItemSorter = New Tree.ListViewItemComparer(e.Column, SyteTra.Tree.ListViewItemComparer.Directions.ASC)
            RaiseEvent SelectionListChanged()
        End If
    End Sub

    Private Sub ListView_AB_DrawColumnHeader(sender As Object, e As System.Windows.Forms.DrawListViewColumnHeaderEventArgs) Handles ListView_A.DrawColumnHeader, ListView_B.DrawColumnHeader
        e.DrawDefault = True
    End Sub

    Private Sub ListView_AB_DrawItem(sender As Object, e As System.Windows.Forms.DrawListViewItemEventArgs) Handles ListView_A.DrawItem, ListView_B.DrawItem
        Try
            ' Only items with a non-zero state get a background: unselected rows white, selected
            ' rows light gray starting 16 pixels in so the icon area stays unfilled; text is drawn
            ' in DrawSubItem.
            If e.State <> 0 Then
                If e.Item.Selected = False Then
                    e.Graphics.FillRectangle(Brushes.White, e.Bounds)
                Else
                    Using B As New SolidBrush(Color.LightGray)
                        e.Graphics.FillRectangle(B, Rectangle.FromLTRB(e.Bounds.Left + 16, e.Bounds.Top, e.Bounds.Right, e.Bounds.Bottom))
                    End Using
                End If
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub ListView_AB_DrawSubItem(sender As Object, e As System.Windows.Forms.DrawListViewSubItemEventArgs) Handles ListView_A.DrawSubItem, ListView_B.DrawSubItem
        Try
            ' Custom drawing applies only when the Tag implements Tree.I_TreeNodeBindable; other
            ' rows, including placeholders with Tag Nothing, use default drawing.
            If TypeOf e.Item.Tag Is Tree.I_TreeNodeBindable Then
                Dim ForeColor As Color
                If e.Item.Selected = False Then
                    ForeColor = e.Item.ForeColor
                Else
                    ForeColor = e.Item.ForeColor
                End If
                Using StrFormat As New StringFormat(StringFormatFlags.NoWrap)
                Dim O As Tree.I_TreeNodeBindable = CType(e.Item.Tag, Tree.I_TreeNodeBindable)
                If e.ColumnIndex = 0 Then
                    Try
                        ' An ImageIndex above 0 (entries not found in the full list) draws that
                        ' ImageList image; otherwise the object's Image1 at 16x16, else the
                        ' ImageList image by ImageKey, with Image2 drawn on top.
                        If e.Item.ImageIndex > 0 Then
                            e.Graphics.DrawImage(ImageList.Images(e.Item.ImageIndex), e.Bounds.Location.X, e.Bounds.Location.Y, 16, 16)
                        Else
                            If O.Image1 IsNot Nothing Then
                                e.Graphics.DrawImage(O.Image1, e.Bounds.Location.X, e.Bounds.Location.Y, 16, 16)
                            ElseIf ImageList.Images(e.Item.ImageKey) IsNot Nothing Then
                                e.Graphics.DrawImage(ImageList.Images(e.Item.ImageKey), e.Bounds.Location)
                            End If
                            If O.Image2 IsNot Nothing Then
                                e.Graphics.DrawImage(O.Image2, e.Bounds.Location)
                            End If
                        End If
                        Using B As New SolidBrush(ForeColor)
                            ' Text starts 16 pixels right of the cell edge to clear the icon and
                            ' is not wrapped.
                            e.Graphics.DrawString(e.Item.Text, e.Item.Font, B, Rectangle.FromLTRB(e.Bounds.Left + 16, e.Bounds.Top, e.Bounds.Right, e.Bounds.Bottom), StrFormat)
                        End Using
                    Catch ex As Exception
                    End Try
                Else
                    Dim strText As String = e.SubItem.Text
                    ' Sub-item texts that parse as dates are shown relative to today: the same day
                    ' as "heute" plus hours and minutes, the day before as "gestern", the day
                    ' after as "morgen", otherwise day and month name within the current year,
                    ' else day, month and two-digit year, each with the time.
                    If IsDate(strText) Then
                        If IsDate(strText) Then
                            Dim D As Date
                            D = CDate(strText)
                            If D.Date = Today Then
                                strText = "heute " & Format(D, "HH:mm")
                            ElseIf D.Date = Today.AddDays(-1) Then
                                strText = "gestern " & Format(D, "HH:mm")
                            ElseIf D.Date = Today.AddDays(1) Then
                                strText = "morgen " & Format(D, "HH:mm")
                            ElseIf D.Year = Today.Year Then
                                strText = Format(D, "dd.MMM HH:mm")
                            Else
                                strText = Format(D, "dd.MM.yy HH:mm")
                            End If
                        End If
                    End If
                    Try
                        ' Sub-items are drawn in black regardless of the item's colors.
                        e.Graphics.DrawString(strText, e.Item.Font, Brushes.Black, CType(e.Bounds, RectangleF), StrFormat)
                    Catch ex As Exception
                    End Try
                End If
                O = Nothing
                End Using
            Else
                e.DrawDefault = True
            End If
        Catch ex As Exception
        End Try
    End Sub


    Private Sub ListView_AB_Resize(sender As Object, e As System.EventArgs) Handles ListView_A.Resize, ListView_B.Resize
        ' A single-column list stretches that column to the control width minus 20 pixels; lists
        ' with more columns are not resized here.
        If sender.Columns.Count = 1 Then
            sender.Columns(0).Width = sender.Width - 20
        End If
        RaiseEvent ListView_Resize(sender, e)
    End Sub

    Private Sub ListView_AB_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ListView_A.SelectedIndexChanged, ListView_B.SelectedIndexChanged
        Me.SetButtons()
    End Sub

    Private Sub ListView_A_DoubleClick(sender As System.Object, e As System.EventArgs) Handles ListView_A.DoubleClick
        ' Moves the selected rows with the same reselection as the button; Nothing is passed
        ' because the handler ignores its arguments.
        Me.MoveSel_A_to_B_Button_Click(Nothing, Nothing)
    End Sub

    Private Sub ListView_B_DoubleClick(sender As System.Object, e As System.EventArgs) Handles ListView_B.DoubleClick
        Me.MoveSel_B_to_A_Button_Click(Nothing, Nothing)
    End Sub

    Public Sub ShowListViews(ListViewA As Boolean, ListViewB As Boolean)
        ' In the two-list layout column 1 is a fixed 46-pixel strip between two equal halves;
        ' hiding a list gives its column and the middle one 0 percent. If both flags are False
        ' nothing changes.
        If ListViewA And ListViewB Then
            Me.TableLayoutPanel1.ColumnStyles.Item(0).SizeType = SizeType.Percent
            Me.TableLayoutPanel1.ColumnStyles.Item(0).Width = 50
            Me.TableLayoutPanel1.ColumnStyles.Item(1).SizeType = SizeType.Absolute
            Me.TableLayoutPanel1.ColumnStyles.Item(1).Width = 46
            Me.TableLayoutPanel1.ColumnStyles.Item(2).SizeType = SizeType.Percent
            Me.TableLayoutPanel1.ColumnStyles.Item(2).Width = 50
        ElseIf ListViewA And Not ListViewB Then
            Me.TableLayoutPanel1.ColumnStyles.Item(0).SizeType = SizeType.Percent
            Me.TableLayoutPanel1.ColumnStyles.Item(0).Width = 100
            Me.TableLayoutPanel1.ColumnStyles.Item(1).SizeType = SizeType.Percent
            Me.TableLayoutPanel1.ColumnStyles.Item(1).Width = 0
            Me.TableLayoutPanel1.ColumnStyles.Item(2).SizeType = SizeType.Percent
            Me.TableLayoutPanel1.ColumnStyles.Item(2).Width = 0
        ElseIf Not ListViewA And ListViewB Then
            Me.TableLayoutPanel1.ColumnStyles.Item(0).SizeType = SizeType.Percent
            Me.TableLayoutPanel1.ColumnStyles.Item(0).Width = 0
            Me.TableLayoutPanel1.ColumnStyles.Item(1).SizeType = SizeType.Percent
            Me.TableLayoutPanel1.ColumnStyles.Item(1).Width = 0
            Me.TableLayoutPanel1.ColumnStyles.Item(2).SizeType = SizeType.Percent
            Me.TableLayoutPanel1.ColumnStyles.Item(2).Width = 100
        End If
    End Sub

    ''' <summary>
    ''' False after FullList is assigned, True once Reload has filled both lists.
    ''' </summary>
    Public IsLoaded As Boolean = False

    Private Sub ListView_AB_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles ListView_A.DragDrop, ListView_B.DragDrop
        ' The selection is rebuilt from the rows now in ListView_B, in their current order. Reload
        ' then adds B's rows in _SelectedList order, so B keeps that order. Rows whose Tag is
        ' Nothing (placeholders) are skipped and leave the selection.
        Dim C As New Collection
        For Each LVI As ListViewItem In ListView_B.Items
            If LVI.Tag IsNot Nothing Then C.Add(LVI.Tag)
        Next
        ' Keys here are read with KeyField_Name from the row tags, not with
        ' Selection_KeyField_Name, and tags whose key cannot be read drop out.
        FillSelectedObjectList(C)
        _SelectedList.Clear()
        For Each obj In SelectedObjectList
            _SelectedList.Add(obj.key, obj.key)
        Next
        Me.Reload()
        Me.EndUpdate()
        RaiseEvent SelectionListChanged()
    End Sub

End Class
