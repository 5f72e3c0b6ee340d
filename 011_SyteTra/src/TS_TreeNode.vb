' Keeps a WinForms tree node in step with an I_TreeNodeBindable object. The node copies the
' object's text, tooltip, images and flags, and handles the object's events by refreshing,
' inserting, removing or rebuilding child nodes. Once the tree view exists, that work is posted to
' the view's thread with BeginInvoke; before then it runs directly. Child nodes are built
' recursively from GetSubNodeClasses, filtered by the view's VisibleNodeTypes. Structural changes
' are reported through SendUnsavedModification with the node's Tag.
Imports SyteTra.Tree

Public Class TS_TreeNode
    Inherits Windows.Forms.TreeNode
    ''' <summary>
    ''' This is set to True only after a CreateSubNodes pass finishes without an exception.
    ''' </summary>
    Friend SubNodesCreated As Boolean

    ''' <summary>
    ''' WithEvents is what lets the Handles methods below subscribe. Setting this field to Nothing,
    ''' as Removed and DetachSubNodes do, stops this node from reacting to the object.
    ''' </summary>
    Private WithEvents _BoundedObject As I_TreeNodeBindable
    Private _ImageName As String

    Public ReadOnly Property ImageName As String
        Get
            Return _ImageName
        End Get
    End Property


    Public Property BoundedObject As I_TreeNodeBindable
        Get
            ' Yields the field only while Tag still holds a bindable object. Once Removed clears
            ' Tag, this returns Nothing, so Refresh and CreateSubNodes do nothing.
            If TypeOf Tag Is I_TreeNodeBindable Then Return _BoundedObject Else Return Nothing
        End Get
        Set(val As I_TreeNodeBindable)
            _BoundedObject = val
            Tag = val
        End Set
    End Property
    Public ReadOnly Property TS_TreeView As TS_TreeView
        Get
            ' Returns Nothing until the node sits in a TS_TreeView whose handle is created, so
            ' callers skip view-level updates before then.
            If TreeView IsNot Nothing AndAlso TypeOf TreeView Is TS_TreeView AndAlso TreeView.Created Then Return TreeView Else Return Nothing

        End Get
    End Property
    Public Property Image As Image
    Public Property Image2 As Image
    Public Property Key As String
    Public Property CheckBoxOverPaintState As CheckBoxOverPaintStates

    ''' <summary>
    ''' Within this class, only Hide is ever assigned, and only by the HideCheckBox constructor.
    ''' </summary>
    Public Enum CheckBoxOverPaintStates
        ShowDefault = 0
        ShowLikeChecked = 1
        Checked = 2
        [Unchecked] = 3
        Mixed = 4
        Hide = 5
    End Enum

    Public Sub New()

    End Sub
    Public Sub New(ByVal Text As String)
        MyBase.New(Text)
    End Sub
    ''' <summary>
    ''' The image is looked up in the resource manager under the current thread culture. Key also
    ''' becomes the node's Name, which is the key that TreeNodeCollection.Find and ContainsKey match
    ''' on.
    ''' </summary>
    Public Sub New(ByVal Text As String, ImageResourceName As String, Key As Object, ResManager As Resources.ResourceManager)
        MyBase.New(Text)
        _ImageName = ImageResourceName
        _Image = ResManager.GetObject(_ImageName, Threading.Thread.CurrentThread.CurrentCulture)
        _Key = Key
        Me.Name = Key
    End Sub
    Public Sub New(ByVal Text As String, Image As Image, Key As Object)
        MyBase.New(Text)
        _Image = Image
        _Key = Key
        Me.Name = Key
    End Sub
    Public Sub New(ByVal Text As String, Image As Image, Key As Object, HideCheckBox As Boolean)
        MyBase.New(Text)
        _Image = Image
        _Key = Key
        Me.Name = Key
        If HideCheckBox Then CheckBoxOverPaintState = CheckBoxOverPaintStates.Hide
    End Sub
    ''' <summary>
    ''' A new node has no TreeView yet, so the Refresh call here runs synchronously and the node
    ''' starts out showing the object's current values.
    ''' </summary>
    Public Sub New(ByVal BindableObject As I_TreeNodeBindable)
        MyBase.New
        Tag = BindableObject
        _BoundedObject = BindableObject
        Refresh
    End Sub

    Delegate Sub DELEGATE_Refresh(MustPaint As Boolean)
    ''' <summary>
    ''' When the view is created, the update is queued with BeginInvoke and applied later on the
    ''' view's thread. Otherwise it is applied immediately.
    ''' </summary>
    Public Sub Refresh(Optional MustPaint As Boolean = False)
        If TreeView IsNot Nothing AndAlso TreeView.Created Then
            TreeView.BeginInvoke(New DELEGATE_Refresh(AddressOf INVOKE_Refresh), New Object() {MustPaint})
        Else
            INVOKE_Refresh(MustPaint)
        End If
    End Sub


    Private Sub INVOKE_Refresh(Optional MustPaint As Boolean = False)
        If BoundedObject IsNot Nothing Then
            With BoundedObject
                Try
                    ' Only values that differ are written; images are compared by reference. Text
                    ' is rewritten whenever MustPaint is True, even if it is unchanged.
                    If ToolTipText <> .ToolTipText Then ToolTipText = .ToolTipText
                    If ShowWarningImage <> .ShowWarning Then ShowWarningImage = .ShowWarning
                    If Image2 IsNot .Image2 Then Image2 = .Image2
                    If Image IsNot .Image1 Then Image = .Image1
                    If Inactive <> .DisabledImage Then Inactive = .DisabledImage
                    If Text <> .NodeText Or MustPaint Then Text = .NodeText
                Catch ex As Exception
                    ' An exception from any getter is logged, and the property copies after it are
                    ' skipped.
                    Logging.TraceError(ex)
                End Try

            End With
        End If
    End Sub

    ''' <summary>
    ''' BeginUpdate and EndUpdate must come in pairs from the bound object. An unmatched BeginUpdate
    ''' leaves drawing suspended and the wait cursor on the form.
    ''' </summary>
    Private Sub _BoundedObject_BeginUpdate() Handles _BoundedObject.BeginUpdate
        If TS_TreeView IsNot Nothing Then
            TS_TreeView.BeginUpdate
            Dim F As Form = TS_TreeView.FindForm
            If F IsNot Nothing Then F.Cursor = Cursors.WaitCursor
        End If
    End Sub
    Private Sub _BoundedObject_EndUpdate() Handles _BoundedObject.EndUpdate
        If TS_TreeView IsNot Nothing Then
            TS_TreeView.EndUpdate
            Dim F As Form = TS_TreeView.FindForm
            If F IsNot Nothing Then F.Cursor = Cursors.Default
        End If
    End Sub

    Delegate Sub DELEGATE__BoundedObject_InsertNodeAt(Index As Integer, ObjectToInsert As I_TreeNodeBindable)
    ''' <summary>
    ''' CreateSubNodes(3) fills three levels beneath the inserted node. An Index outside 0 to
    ''' Nodes.Count makes Insert throw, which is caught and logged.
    ''' </summary>
    Public Sub INVOKED_BoundedObject_InsertNodeAt(Index As Integer, ObjectToInsert As I_TreeNodeBindable)
        Try
            ObjectToInsert.Parent = BoundedObject
            Dim ANode As New TS_TreeNode(ObjectToInsert)

            Nodes.Insert(Index, ANode)
            ANode.CreateSubNodes(3)
            If TS_TreeView IsNot Nothing Then
                Me.Refresh
                TS_TreeView.SendUnsavedModification(Tag)
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Marshalled in the same way as Refresh, so the insert happens on the view's thread once the
    ''' view exists.
    ''' </summary>
    Private Sub _BoundedObject_InsertNodeAt(Index As Integer, ObjectToInsert As I_TreeNodeBindable) Handles _BoundedObject.InsertNodeAt
        If TreeView IsNot Nothing AndAlso TreeView.Created Then
            TreeView.BeginInvoke(New DELEGATE__BoundedObject_InsertNodeAt(AddressOf INVOKED_BoundedObject_InsertNodeAt), New Object() {Index, ObjectToInsert})
        Else
            INVOKED_BoundedObject_InsertNodeAt(Index, ObjectToInsert)
        End If
    End Sub

    ''' <summary>
    ''' The modification is reported before Remove, because a removed node has no TreeView and
    ''' TS_TreeView would be Nothing. Clearing the field then unsubscribes this node from the
    ''' object's events.
    ''' </summary>
    Private Sub _BoundedObject_Removed() Handles _BoundedObject.Removed
        If TS_TreeView IsNot Nothing Then TS_TreeView.SendUnsavedModification(Tag)
        Me.Remove
        Tag = Nothing
        _BoundedObject = Nothing
    End Sub


    ''' <summary>
    ''' Unlike Refresh and InsertNodeAt, this is not marshalled and runs on whatever thread raised
    ''' the event.
    ''' </summary>
    Private Sub _BoundedObject_Selected() Handles _BoundedObject.Selected
        If TreeView IsNot Nothing Then TreeView.SelectedNode = Me
    End Sub

    ''' <summary>
    ''' Rebuilds all children using the default depth of 3.
    ''' </summary>
    Private Sub _BoundedObject_SubNodesChanged() Handles _BoundedObject.SubNodesChanged
        CreateSubNodes
        If TS_TreeView IsNot Nothing Then TS_TreeView.SendUnsavedModification(Tag)
    End Sub


    Public Property Inactive As Boolean
    Public Property ShowWarningImage As Boolean

    ''' <summary>
    ''' Because Refresh may be queued, the modification can be reported before the node's display
    ''' changes.
    ''' </summary>
    Private Sub _BoundedObject_ValueChanged(ByVal MustPaint As Boolean) Handles _BoundedObject.ValueChanged
        Refresh(MustPaint)
        If TS_TreeView IsNot Nothing Then TS_TreeView.SendUnsavedModification(Tag)
    End Sub

    ''' <summary>
    ''' Uses late binding on each entry. An entry is kept when its ObjectList's exact type, or the
    ''' exact type of the first item of its generic collection, is listed in VisibleNodeTypes;
    ''' subclasses do not match. For example, with VisibleNodeTypes {A}, a list (A, B) is kept,
    ''' while (B, A), an empty list and Nothing entries are dropped. Without a filter, FullList is
    ''' returned unchanged.
    ''' </summary>
    Public Function GetVisibleList(ByVal FullList As List(Of NodeBindable_ObjectList)) As List(Of NodeBindable_ObjectList)
        'Gibt eine Liste zu sichtbaren Objekten zurück

        If TS_TreeView IsNot Nothing AndAlso TS_TreeView.VisibleNodeTypes IsNot Nothing Then
            Dim TMP As New List(Of NodeBindable_ObjectList)
            For Each O_LC As Object In FullList
                If O_LC Is Nothing Then Continue For
                If TypeOf O_LC.ObjectList Is I_TreeNodeBindable Then
                    Dim O_OL As I_TreeNodeBindable = O_LC.ObjectList
                    Dim T_OL As Type = O_OL.GetType
                    For Each A_VNT As Type In TS_TreeView.VisibleNodeTypes
                        If T_OL Is A_VNT Then
                            TMP.Add(O_LC)
                            Exit For
                        End If
                    Next
                Else
                    If O_LC.ObjectList IsNot Nothing Then
                        If O_LC.ObjectList.GetType.IsGenericType Then
                            If O_LC.ObjectList.Count > 0 AndAlso O_LC.ObjectList.Item(0) IsNot Nothing Then
                                Dim O_OL As I_TreeNodeBindable = O_LC.ObjectList.Item(0)
                                Dim T_OL As Type = O_OL.GetType
                                For Each A_VNT As Type In TS_TreeView.VisibleNodeTypes
                                    If T_OL Is A_VNT Then
                                        TMP.Add(O_LC)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If

            Next
            Return TMP
        Else
            Return FullList
        End If
    End Function

    ''' <summary>
    ''' Depth is decremented before use, and children recurse only while it stays above 0. So 3
    ''' gives children, grandchildren and great-grandchildren, and any value of 1 or less gives only
    ''' direct children. The method returns early without clearing anything if the node is unbound
    ''' or its view is not yet created. A node not in any tree still builds its children.
    ''' </summary>
    Public Sub CreateSubNodes(Optional Depth As Integer = 3)
        'Platzhalter erzeugen
        Try
            Depth -= 1
            If BoundedObject Is Nothing Then Exit Sub

            If TreeView IsNot Nothing AndAlso Not TreeView.Created Then Exit Sub

            ' Unbinding the old children before Clear stops them from handling events from objects
            ' that stay alive.
            DetachSubNodes()
            Nodes.Clear

            Dim TheList As List(Of NodeBindable_ObjectList) = GetVisibleList(BoundedObject.GetSubNodeClasses())

            If TheList IsNot Nothing Then
                'Subnodes übernehmen
                For Each A_SubList As NodeBindable_ObjectList In TheList
                    If A_SubList IsNot Nothing Then
                        If TypeOf A_SubList.ObjectList Is I_TreeNodeBindable Then
                            Dim O_SubObject As I_TreeNodeBindable = A_SubList.ObjectList
                            ' Each child object's Parent is pointed at this node's object, both
                            ' here and in the collection branch below.
                            O_SubObject.Parent = BoundedObject
                            Dim ANode As New TS_TreeNode(O_SubObject)
                            Nodes.Add(ANode)
                            If Depth > 0 Then ANode.CreateSubNodes(Depth)
                        Else
                            If A_SubList.ObjectList IsNot Nothing Then
                                If A_SubList.ObjectList.GetType.IsGenericType Then
                                    For Each O_SubObject As I_TreeNodeBindable In A_SubList.ObjectList
                                        If O_SubObject IsNot Nothing Then
                                            O_SubObject.Parent = BoundedObject
                                            Dim ANode As New TS_TreeNode(O_SubObject)
                                            Nodes.Add(ANode)
                                            If Depth > 0 Then ANode.CreateSubNodes(Depth)
                                        Else
                                            ' A Nothing item in a collection is logged and
                                            ' skipped, and the remaining items are still added.
                                            Logging.TraceError("Fehler in ObjectList von " & A_SubList.ClassType.ToString & "!")
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If

                Next
            End If
            SubNodesCreated = True

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Passing True forces Text to be reassigned even when it is unchanged.
    ''' </summary>
    Private Sub _BoundedObject_MustPaint() Handles _BoundedObject.MustPaint
        Refresh(True)
    End Sub

    ''' <summary>
    ''' Recurses depth-first and clears only the event-bound field, leaving Tag intact.
    ''' BoundedObject on these nodes still returns Nothing, because the field is now empty.
    ''' </summary>
    Private Sub DetachSubNodes()
        For Each N As Windows.Forms.TreeNode In Nodes
            Dim TN As TS_TreeNode = TryCast(N, TS_TreeNode)
            If TN IsNot Nothing Then
                TN.DetachSubNodes()
                TN._BoundedObject = Nothing
            End If
        Next
    End Sub

End Class
