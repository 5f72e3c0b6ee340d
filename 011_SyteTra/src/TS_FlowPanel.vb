' A Panel that acts as its own container control, laying out item controls through a custom layout
' engine and keeping track of one active item. ActivateControl expands the chosen IFlowPanelItem
' to its expanded height, collapses the others, and then selects and scrolls to it. Up and Down
' arrow presses on the active control move activation to the neighbouring visible tab-stop item.
' AddHandlers gathers the named descendants and hooks their mouse events, so a press anywhere
' inside an item activates that item; FindItemControl maps the inner control back to the item.
' RemoveHandlers must run before children are disposed, as Clear and the Disposed handler do.
Imports System.ComponentModel

Public Class TS_FlowPanel
    Inherits Panel
    Implements IContainerControl


    Public Event AfterAddingControl(ByVal sender As Object, ByVal e As ActivateContolEventArgs)
    Public Event ActiveControlChanged(ByVal sender As Object, ByVal e As ActivateContolEventArgs)
    ''' <summary>
    ''' Raised only through SendListChanged in this class.
    ''' </summary>
    Public Event AddNewItem(ByVal sender As Object, ByVal e As AddNewItemEventArgs)
    Public Event ListChanged(ByVal sender As Object, ByVal e As ContactListChangeEventArgs)


#Region "Sub Classes"
    ''' <summary>
    ''' Wraps a dragged control together with its source panel. OnDragDrop finds it in the data
    ''' object by the type's full name and reads the first entry of DragItems; the constructor adds
    ''' exactly one item.
    ''' </summary>
    Public Class DragItemData
        Public ReadOnly Property FlowPanel As TS_FlowPanel
        Public ReadOnly Property DragItems As ArrayList
        Public Sub New(ByVal FlowPanel As TS_FlowPanel, ByVal Item As Control)
            Me.FlowPanel = FlowPanel
            Me.DragItems = New ArrayList()
            Me.DragItems.Add(Item)
        End Sub
    End Class

    ''' <summary>
    ''' Describes a proposed change of an item: source, destination panel, index and object, and the
    ''' kind of change. The object reaches handlers as a reference, so a Cancel flag they set can be
    ''' read back by the caller after SendListChanged returns.
    ''' </summary>
    Public Class AddNewItemEventArgs
        Inherits EventArgs
        Enum ChangeTypes
            Add
            Remove
            OrderChanged
        End Enum
        Public Property SourceObject As Object
        Public Property SourceParent As TS_FlowPanel
        Public Property DestinationParent As TS_FlowPanel
        Public Property DestinationIndex As Integer
        Public Property DestinationObject As Object
        Public Property ChangeType As ChangeTypes
        Public Property Cancel As Boolean
    End Class
#End Region


    ''' <summary>
    ''' Gates the drop-marker drawing in OnDragOver.
    ''' </summary>
    <Category("Behavior")> Public Property AllowReorder As Boolean

    <Category("Behavior")> Public Property AllowAdd As Boolean

    <Category("Behavior")> Public Property AllowRemove As Boolean

    <Category("Appearance")> Public Property LineColor As Color = Color.Blue

    ''' <summary>
    ''' Handlers are detached first, while _RegisteredControls still lists the controls. Disposing a
    ''' child removes it from Controls, so the loop runs backwards to keep the remaining indices
    ''' valid.
    ''' </summary>
    Public Overloads Sub Clear()
        RemoveHandlers()
        For i As Integer = Me.Controls.Count - 1 To 0 Step -1
            Me.Controls(i).Dispose()
        Next
        Me.Controls.Clear()
    End Sub


    Private _PreviousItem As Control

    Private _FlowDirection As FlowDirection = FlowDirection.TopDown

    Public Property FlowDirection As FlowDirection
        Get
            Return _FlowDirection
        End Get
        Set(ByVal value As FlowDirection)
            _FlowDirection = value
            ' Repaints only once the window exists; before that, the value is just stored and
            ' still feeds NeededHeight.
            If Me.Created Then Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Its width sets the column estimate in NeededHeight; changing it triggers no relayout.
    ''' </summary>
    Private _PreferredItemSize As Size = New Size(250, 20)
    Public Property PreferredItemSize As Size
        Get
            Return _PreferredItemSize
        End Get
        Set(ByVal value As Size)
            _PreferredItemSize = value
        End Set
    End Property

    Private _LayoutEngine As Flow_LayoutEngine
    Public overrides ReadOnly Property LayoutEngine As System.Windows.Forms.Layout.LayoutEngine
        get
            ' Created lazily on first query, so WinForms arranges the children with
            ' Flow_LayoutEngine instead of the panel's default engine.
            If _LayoutEngine Is Nothing Then _LayoutEngine = New Flow_LayoutEngine
            Return _LayoutEngine
        End get
    End Property

    Public Shadows Property Ingnorelayout As Boolean
        Get
            ' Until the engine exists, the getter reports False and the setter drops the value.
            If _LayoutEngine Is Nothing Then Return False Else Return _LayoutEngine.Ingnorelayout
        End Get
        Set(ByVal value As Boolean)
            If _LayoutEngine IsNot Nothing Then _LayoutEngine.Ingnorelayout = value
        End Set
    End Property

#Region "Drag/Drop"
    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        MyBase.OnDragDrop(drgevent)
        ' Erases the drop marker painted during drag-over by clearing the client surface to white.
        Dim g As Graphics = Me.CreateGraphics
        g.Clear(Color.White)
        g.Dispose()
        Dim SourceItem As Control
        ' The presence check uses the type's full name, which is the same format name that GetData
        ' with a Type looks up.
        If drgevent.Data.GetDataPresent(GetType(DragItemData).ToString()) Then
            Dim databack As DragItemData = CType(drgevent.Data.GetData(GetType(DragItemData)), DragItemData)
            SourceItem = databack.DragItems(0)
        End If
    End Sub
    Public Sub SendListChanged(ByRef e As AddNewItemEventArgs)
        RaiseEvent AddNewItem(Me, e)
    End Sub
    ''' <summary>
    ''' Each call wipes the previous marker and draws a red bar 20 px tall over the top edge of the
    ''' child under the cursor (Top-10 to Top+10) and 2 px wider on each side. The base call runs
    ''' first so drag handlers can set Effect; when neither Move nor Copy is allowed, the old marker
    ''' stays.
    ''' </summary>
    Protected Overrides Sub OnDragOver(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        Dim g As Graphics
        MyBase.OnDragOver(drgevent)
        If (drgevent.Effect And (DragDropEffects.Move Or DragDropEffects.Copy)) = 0 Then Return
        g = Me.CreateGraphics
        Try
        g.Clear(Color.White)
        If AllowReorder Then
            Dim nearestItem As Control = FindDragedControl(drgevent)
            ' Exit Sub inside Try still runs the Finally block, so the Graphics object is
            ' disposed.
            If nearestItem Is Nothing Then Exit Sub
            g.FillRectangle(Brushes.Red, nearestItem.Left - 2, nearestItem.Top - 10, nearestItem.Width + 4, 20)
        End If
        Finally
            g.Dispose()
        End Try
    End Sub
    Protected Overrides Sub OnDragLeave(ByVal e As EventArgs)
        MyBase.OnDragLeave(e)
        Dim g As Graphics = Me.CreateGraphics()
        g.Clear(Color.White)
        g.Dispose()
    End Sub
    ''' <summary>
    ''' DragEventArgs coordinates are in screen space, so the panel's client origin in screen space
    ''' is subtracted. For an origin at (100,200) and a cursor at (130,260), the lookup point is
    ''' (30,60). The result is Nothing over empty space.
    ''' </summary>
    Private Function FindDragedControl(ByVal drgevent As DragEventArgs) As Object
        Dim p As Point = Me.PointToScreen(New Point(0, 0))
        Return Me.GetChildAtPoint(New Point(drgevent.X - p.X, drgevent.Y - p.Y))
    End Function


#End Region


    Public Overloads Property ActiveControl As Control Implements System.Windows.Forms.IContainerControl.ActiveControl
        Get
            Return Me._ActiveControl
        End Get
        Set(ByVal value As Control)
            ' Only direct children are accepted; other values are ignored silently. Unlike
            ' ActivateControl, this only records the control and raises the event, without
            ' resizing or selecting.
            If Not Controls.Contains(value) Then Exit Property
            _ActiveControl = value
            Dim arg As New ActivateContolEventArgs
            arg.ActiveControl = _ActiveControl
            RaiseEvent ActiveControlChanged(Me, arg)
            ' The field is cleared after the event, so handlers that keep the args object later
            ' see Nothing.
            arg.ActiveControl = Nothing

        End Set
    End Property
    ''' <summary>
    ''' Declared WithEvents, so every assignment moves the KeyDown subscription to the newly stored
    ''' control.
    ''' </summary>
    Private WithEvents _ActiveControl As Control

    Public Function ActivateControl(ByVal active As Control) As Boolean Implements IContainerControl.ActivateControl
        ' Returns the default False when active is not a direct child.
        If Me.Controls.Contains(active) = False Then Exit Function

        ' Suspended so that all the height changes produce a single layout pass at ResumeLayout.
        SuspendLayout()
        For Each ctr As Control In Me.Controls
            Select Case ctr Is active
                Case True
                    If TypeOf ctr Is IFlowPanelItem Then
                        Dim ctrx As IFlowPanelItem = CType(ctr, IFlowPanelItem)
                        ctrx.Active = True
                        ' The height changes only for a positive reported size; a zero height
                        ' keeps the current height. Width is never touched.
                        If ctrx.ExpandedSize.Height > 0 Then ctr.Height = ctrx.ExpandedSize.Height
                    End If
                Case Else
                    If TypeOf ctr Is IFlowPanelItem Then
                        Dim ctrx As IFlowPanelItem = CType(ctr, IFlowPanelItem)
                        ctrx.Active = False
                        If ctrx.CollapsedSize.Height > 0 Then ctr.Height = ctrx.CollapsedSize.Height
                    End If
            End Select
        Next
        ' Assigned to the field rather than the property, so ActiveControlChanged is not raised
        ' from here, while WithEvents still rehooks KeyDown.
        _ActiveControl = active
        active.Select()
        Me.ResumeLayout()
        ' Scrolls after ResumeLayout so the position reflects the new heights.
        Me.ScrollControlIntoView(active)
        Return True
    End Function
    ''' <summary>
    ''' Down scans Controls in collection order and Up scans in reverse. After meeting the active
    ''' item, each picks the first visible TabStop control, with no wrap-around. With A active, B
    ''' hidden and C visible, Down activates C. The key is swallowed even when no neighbour is
    ''' found.
    ''' </summary>
    Private Sub _ActiveControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _ActiveControl.KeyDown
        If e.KeyCode = Keys.Down Then
            e.Handled = True : e.SuppressKeyPress = True
            If Not ActiveControl Is Nothing Then
                Dim NextCtr As Boolean = False
                For i As Integer = 0 To Me.Controls.Count - 1
                    Dim ctr As Control = Me.Controls.Item(i)
                    If NextCtr AndAlso ctr.Visible And ctr.TabStop Then
                        Me.ActivateControl(ctr)
                        ' ActivateControl has already replaced _ActiveControl, so the new item
                        ' receives focus.
                        ActiveControl.Focus()
                        Exit For
                    Else
                        If Me.Controls.Item(i) Is ActiveControl Then NextCtr = True
                    End If
                Next
            End If
        ElseIf e.KeyCode = Keys.Up Then
            e.Handled = True : e.SuppressKeyPress = True
            If Not ActiveControl Is Nothing Then
                Dim NextCtr As Boolean = False
                For i As Integer = Me.Controls.Count - 1 To 0 Step -1
                    Dim ctr As Control = Me.Controls.Item(i)
                    If NextCtr AndAlso ctr.Visible And ctr.TabStop Then
                        Me.ActivateControl(ctr)
                        ActiveControl.Focus()
                        Exit For
                    Else
                        If Me.Controls.Item(i) Is ActiveControl Then NextCtr = True
                    End If
                Next
            End If
        End If


    End Sub


    ''' <summary>
    ''' Recursive depth-first walk that appends to the same ByRef list. A Nothing list is created
    ''' and handed back to the caller. Only named controls are added, keyed "Name  (Type)", and
    ''' unnamed controls are skipped with their whole subtree. Children of a UserControl are visited
    ''' only when IncludeUserControl is True. ParentControl itself is never added.
    ''' </summary>
    Public Function GetControlList(ByVal ParentControl As Control, ByVal IncludeUserControl As Boolean, ByRef List As List(Of KeyValuePair(Of String, Control))) As List(Of KeyValuePair(Of String, Control))
        If List Is Nothing Then List = New List(Of KeyValuePair(Of String, Control))
        If ParentControl Is Nothing Then Return List
        For Each ctr As Control In ParentControl.Controls
            If Not ctr.Name Is Nothing AndAlso ctr.Name <> "" Then
                List.Add(New KeyValuePair(Of String, Control)(ctr.Name & "  (" & ctr.GetType.ToString & ")", ctr))
                If IncludeUserControl Or Not TypeOf ctr Is UserControl Then
                    If ctr.HasChildren Then
                        If ctr.Name <> "" Then GetControlList(ctr, IncludeUserControl, List)
                    End If
                End If
            End If
        Next
        Return List
    End Function
    Private DragBox As Rectangle
    ''' <summary>
    ''' Records exactly which controls received handlers, so RemoveHandlers detaches from that same
    ''' set even after the tree has changed.
    ''' </summary>
    Private _RegisteredControls As List(Of KeyValuePair(Of String, Control))
    Public Sub RemoveHandlers()
        If _RegisteredControls IsNot Nothing Then
            For Each ctr As KeyValuePair(Of String, Control) In _RegisteredControls

                RemoveHandler ctr.Value.MouseDown, AddressOf Me._MouseDown
                RemoveHandler ctr.Value.MouseEnter, AddressOf Me._MouseEnter
                RemoveHandler ctr.Value.MouseLeave, AddressOf Me._MouseLeave
            Next
            _RegisteredControls.Clear()
            ' Set to Nothing, so a repeated call finds nothing to do.
            _RegisteredControls = Nothing
        End If
    End Sub

    Public Sub AddHandlers()
        ' Removing first prevents double subscription when AddHandlers is called again after items
        ' are added.
        RemoveHandlers()
        _RegisteredControls = GetControlList(Me, True, Nothing)

        For Each ctr As KeyValuePair(Of String, Control) In _RegisteredControls
            ' Buttons get no MouseDown hook, so pressing a button inside an item does not activate
            ' the item through this path.
            If TypeOf ctr.Value Is Button Then
            Else
                AddHandler ctr.Value.MouseDown, AddressOf Me._MouseDown
                AddHandler ctr.Value.MouseEnter, AddressOf Me._MouseEnter
                AddHandler ctr.Value.MouseLeave, AddressOf Me._MouseLeave
            End If
        Next
    End Sub

    Private Sub _MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim Ctrl As Control = FindItemControl(CType(sender, Control))
        If Ctrl IsNot Nothing Then
            ActivateControl(Ctrl)
            Ctrl.Focus()
        End If
    End Sub

    Private Sub _MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Maps the pressed inner control to the direct child of the panel that contains it.
        Dim Ctrl As Control = FindItemControl(CType(sender, Control))
        If Ctrl IsNot Nothing Then
            ActivateControl(Ctrl)
            Ctrl.Focus()
        End If
        If AllowDrop = False Then Exit Sub
        ' Remember the point where the mouse down occurred. The DragSize indicates 
        ' the size that the mouse can move before a drag event should be started.                
        Dim dragSize As Size = SystemInformation.DragSize
        ' Centred on the press point in the sender's own coordinates. With a 4x4 drag size, a
        ' press at (10,10) gives the rectangle (8,8,4,4). When AllowDrop is off, the previous
        ' DragBox is left unchanged.
        DragBox = New Rectangle(New Point(CInt(e.X - dragSize.Width / 2), CInt(e.Y - dragSize.Height / 2)), dragSize)

    End Sub
    Private Sub _MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctrl As Control = FindItemControl(CType(sender, Control))
        If TypeOf ctrl Is IFlowPanelItem Then CType(ctrl, IFlowPanelItem).Entered = True
    End Sub
    Private Sub _MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctrl As Control = FindItemControl(CType(sender, Control))
        If TypeOf ctrl Is IFlowPanelItem Then CType(ctrl, IFlowPanelItem).Entered = False
        ' Leaving a control discards the pending drag rectangle.
        DragBox = Rectangle.Empty
    End Sub
    Private Sub _MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)


    End Sub

    ''' <summary>
    ''' Climbs the Parent chain until it reaches a direct child of this panel. For a label inside an
    ''' item, it returns the item. It returns Nothing if the top is reached, including when it is
    ''' passed the panel itself.
    ''' </summary>
    Private Function FindItemControl(ByVal Item As Control) As Control
        If Item Is Nothing Then Return Nothing
        If Item IsNot Nothing AndAlso Me.Controls.Contains(Item) Then
            Return Item
        Else
            Return FindItemControl(Item.Parent)
        End If
    End Function
    Private Sub TS_FlowPanel_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        RemoveHandlers()
    End Sub

    Private Sub TS_FlowPanel_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown

    End Sub


    ''' <summary>
    ''' Fills with the same white that the drag code clears to, before the base paint.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.FillRectangle(Brushes.White, e.ClipRectangle)
        MyBase.OnPaint(e)
    End Sub
    ''' <summary>
    ''' Ceiling for non-negative values, found by adding just under 1 and truncating: 2.0 gives 2
    ''' and 2.1 gives 3.
    ''' </summary>
    Private Function RoundUp(ByVal Value As Double) As Double
        Return Fix(Value + 0.999999999999)
    End Function

    ''' <summary>
    ''' Estimates the tallest column for top-down flow. The column count is the ceiling of Width
    ''' over the preferred item width. Each column then holds Count_Y = ceil(visible/columns) items,
    ''' each adding its height plus 3 px. For 5 visible items 20 px tall in 2 columns, Count_Y is 3,
    ''' and the columns measure 69 and 46, so the result is 69. With no visible items, the result is
    ''' 0.
    ''' </summary>
    Public ReadOnly Property NeededHeight As Integer
        Get
            Dim RequiredHeight As Integer = 0
            Dim Bound As Point = Me.DisplayRectangle.Location

            Dim count As Double = 0
            For Each ctr As Control In Me.Controls
                If ctr.Visible Then count += 1

            Next

            Dim Count_X As Double = RoundUp(CDbl(Width) / CDbl(PreferredItemSize.Width))

            ' Drops a column at most twice when columns would fall below 80% of the preferred
            ' width. Width 520 with a preferred width of 250 gives 3 columns, and 520/3 is under
            ' 200, so 2 remain.
            If (Width / Count_X) < PreferredItemSize.Width * 0.8 And Count_X > 1 Then Count_X -= 1
            If (Width / Count_X) < PreferredItemSize.Width * 0.8 And Count_X > 1 Then Count_X -= 1
            ' A zero width yields 0 columns here, which is raised to 1.
            If Count_X < 1 Then Count_X = 1
            ' Never more columns than visible items.
            If Count_X > count Then Count_X = count


            Dim XSpacing As Double = Fix(3.6)
            Dim Count_Y As Double = RoundUp(count / Count_X)
            Dim TotalLines As Double = RoundUp(count / Count_Y)

            If TotalLines < 1 Then TotalLines = 1

            Dim calculatedheight As Integer = 0
            Dim YPos As Single = 0
            Dim LineCount As Single = 0
            For Each ctr As Control In Me.Controls
                If Not ctr.Visible Then Continue For
                Select Case FlowDirection
                    ' RightToLeft adds nothing to the height, and the other directions only log a
                    ' warning, so both return 0.
                    Case Windows.Forms.FlowDirection.RightToLeft
                    Case Windows.Forms.FlowDirection.TopDown
                        calculatedheight = calculatedheight + ctr.Height + 3
                        If calculatedheight > RequiredHeight Then RequiredHeight = calculatedheight
                        YPos += 1
                        ' YPos counts the items placed in the current column; on reaching Count_Y,
                        ' the next column starts from zero height.
                        If YPos >= Count_Y Then
                            YPos = 0 : LineCount += 1 : calculatedheight = 0
                        End If
                    Case Else
                        Logging.TraceWarning("Flowdirection " & FlowDirection & " wurde noch nicht definiert")

                End Select
            Next


            Return RequiredHeight
        End Get
    End Property
End Class
