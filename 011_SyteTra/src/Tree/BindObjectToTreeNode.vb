' Provides an abstract base for objects shown as tree nodes, with default display values, a
' context menu for reordering, clipboard, delete and file save or load, and the events a tree
' control listens to. Each derived class exposes its children through GetSubNodeClasses, a set of
' slots that each hold either one child node or a generic list of children, and nearly every
' operation here walks those slots. Insert, Force_Remove and GetIndexOfNodeStart work together: a
' child is removed from its parent's slot, reinserted at a computed position in that list, and
' InsertNodeAt reports the matching flat index across all slots. A paste that finds no fitting
' slot is handed up the Parent chain, while CheckForProblems recurses down and problem flags then
' flow back up through ChildHasAProblem. Collections are held as Object, so calls such as IndexOf,
' Insert and Remove are resolved late at run time.
Imports SyteTra.xml_Serializer
Imports System.ComponentModel
Imports SyteTra.Names
Imports SyteTra.Base
Imports SyteTra.Config
Imports SyteTra.Tree

Namespace Tree
    ''' <summary>
    ''' Enthält wichtige Funktionen, um ein BindObjectToTreeNode-Object als Node darzustellen
    ''' und es mit einem ContextMenu auszustatten.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class BindObjectToTreeNode
        Implements I_TreeNodeBindable


#Region "Verschiedene Properties die für den Tree nötig sind"


        ''' <summary>
        ''' Parent node as assigned through the Parent property; Paste, FindParent, ChildHasAProblem
        ''' and the move handlers use it to climb the tree.
        ''' </summary>
        Protected _Parent As I_TreeNodeBindable
        ''' <summary>
        ''' Cache written by the ParentList getter when it finds a match, and by its setter; when a
        ''' later lookup finds nothing, the getter returns this earlier value unchanged.
        ''' </summary>
        Protected _ParentList As Object

        ''' <summary>
        ''' Wird gefüllt falls das gezogene Object im Property Control angezeigt werden soll.
        ''' </summary>
        Protected _PropertyControlName As String
        ''' <summary>
        ''' Name zur Anzeige
        ''' </summary>
        Protected _Name As String
        ''' <summary>
        ''' Backing value of DB_Key; it is only stored and returned here.
        ''' </summary>
        Protected _DB_Key As String
        ''' <summary>
        ''' Each Allow_ flag switches one group of context menu entries on or off in ToolStripItems;
        ''' all default to True and are marked XmlIgnore and hidden from the property grid.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Public Allow_ReOrder As Boolean = True
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Public Allow_CopyPaste As Boolean = True
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Public Allow_Delete As Boolean = True
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Public Allow_SAVE_LOAD As Boolean = True

#End Region

#Region "Events (werden von Def_Tree genutzt)"
        ''' <summary>
        ''' Index is a flat position across all of the parent's child slots: GetIndexOfNodeStart
        ''' gives where the target list begins, and Insert adds the position inside that list before
        ''' raising this.
        ''' </summary>
        Public Event InsertNodeAt(ByVal Index As Integer, ByVal NewNode As I_TreeNodeBindable) Implements I_TreeNodeBindable.InsertNodeAt

        ''' <summary>
        ''' Raised by RefreshNode when Modified is true, and by CheckForProblems and
        ''' ChildHasAProblem after they change the warning state; the flag tells listeners whether a
        ''' repaint is wanted.
        ''' </summary>
        Public Event ValueChanged(ByVal MustPaint As Boolean) Implements I_TreeNodeBindable.ValueChanged

        ''' <summary>
        ''' Raised by RefreshSubNodes with this node as source, for example after Paste has replaced
        ''' a single-child slot by property name.
        ''' </summary>
        Public Event SubNodesChanged(ByVal Source As Object) Implements I_TreeNodeBindable.SubNodesChanged
        ''' <summary>
        ''' Raised when this node leaves its place: by delete, by cut and by the move handlers
        ''' before reinsertion, and by Force_Remove when it receives a node in place of a list.
        ''' </summary>
        Public Event Removed() Implements I_TreeNodeBindable.Removed
        ''' <summary>
        ''' Raised by the move handlers after reinsertion so listeners can select the moved node
        ''' again.
        ''' </summary>
        Public Event Selected() Implements I_TreeNodeBindable.Selected

        ''' <summary>
        ''' BeginUpdate and EndUpdate are raised only through TreeBeginUpdate and TreeEndUpdate.
        ''' </summary>
        Public Event BeginUpdate() Implements I_TreeNodeBindable.BeginUpdate

        Public Event EndUpdate() Implements I_TreeNodeBindable.EndUpdate
        ''' <summary>
        ''' Raised by RefreshNode when Modified is false, to ask for a repaint without reporting a
        ''' value change.
        ''' </summary>
        Public Event MustPaint() Implements I_TreeNodeBindable.MustPaint
#End Region

        ''' <summary>
        ''' Icon that every derived class must supply for its node.
        ''' </summary>
        <CategoryAttribute("Darstellung")>
        Public MustOverride ReadOnly Property Image1 As System.Drawing.Image Implements I_TreeNodeBindable.Image1

        ''' <summary>
        ''' Describes where this node's children live: each entry wraps, in ObjectList, either a
        ''' single child node or a generic list of children, plus the ClassType and Add_Text that
        ''' Paste uses. Every traversal here tolerates Nothing for the whole result and for single
        ''' entries.
        ''' </summary>
        Public MustOverride Function GetSubNodeClasses() As List(Of NodeBindable_ObjectList) Implements I_TreeNodeBindable.GetSubNodeClasses


        ''' <summary>
        ''' Protected, so only derived classes construct nodes; the Activator-based creation in
        ''' Paste needs the derived class to offer a public parameterless constructor.
        ''' </summary>
        Protected Sub New()

            ' ToString is virtual, so a derived override already runs here; without an override
            ' the default display name is the runtime type's full name.
            _Name = Me.ToString

        End Sub

        ''' <summary>
        ''' Optional second icon; Nothing unless overridden.
        ''' </summary>
        <CategoryAttribute("Darstellung")>
        Public Overridable ReadOnly Property Image2 As Image Implements I_TreeNodeBindable.Image2
            Get
                Image2 = Nothing
            End Get
        End Property

        ''' <summary>
        ''' Text shown on the node; it follows Name unless overridden.
        ''' </summary>
        <CategoryAttribute("Darstellung")>
        Public Overridable ReadOnly Property NodeText As String Implements I_TreeNodeBindable.NodeText
            Get
                NodeText = Name
            End Get
        End Property

        ''' <summary>
        ''' Empty unless overridden.
        ''' </summary>
        <CategoryAttribute("Darstellung")>
        Public Overridable ReadOnly Property ToolTipText As String Implements I_TreeNodeBindable.ToolTipText
            Get
                ToolTipText = ""
            End Get
        End Property


        ''' <summary>
        ''' Overridable flag that stays False here.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)>
        Public Overridable ReadOnly Property DisabledImage As Boolean Implements I_TreeNodeBindable.DisabledImage
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The setter stores the value and calls RefreshNode(False), which raises
        ''' ValueChanged(False) so listeners learn of the new text; the constructor writes _Name
        ''' directly and raises nothing.
        ''' </summary>
        Public Overridable Property Name As String Implements I_TreeNodeBindable.Name
            Set(ByVal value As String)
                _Name = value
                Me.RefreshNode(False)
            End Set
            Get
                Name = _Name
            End Get
        End Property

        ''' <summary>
        ''' A plain stored value, hidden from the property grid.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)>
        Public Overridable Property DB_Key As String Implements I_TreeNodeBindable.DB_Key
            Set(ByVal value As String)
                _DB_Key = value
            End Set
            Get
                DB_Key = _DB_Key
            End Get
        End Property

        ''' <summary>
        ''' Setzt, ließt den Parent Node 
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)>
        Public Property Parent As I_TreeNodeBindable Implements I_TreeNodeBindable.Parent
            Set(ByVal value As I_TreeNodeBindable)
                _Parent = value
            End Set
            Get
                Parent = _Parent
            End Get
        End Property

        ''' <summary>
        ''' Recomputed on every read by scanning the parent's child slots; the result is Nothing
        ''' when there is no parent.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)>
        Public Property ParentList As Object Implements I_TreeNodeBindable.ParentList
            Get
                If Me.Parent Is Nothing Then
                    Return Nothing
                End If
                ' For each slot, the first rule accepts a list whose ToString ends with this
                ' node's ToString in brackets and that contains this node. List(Of T).ToString
                ' gives the generic type name with T in brackets, so with the default ToString, a
                ' node of type A.B.Station matches a list printing as ...List`1[A.B.Station].
                For Each ObjList As NodeBindable_ObjectList In Parent.GetSubNodeClasses
                    If Not ObjList Is Nothing Then
                        Try
                            If Not ObjList.ObjectList Is Nothing AndAlso ObjList.ObjectList.ToString.EndsWith("[" & Me.ToString & "]") Then
                                If ObjList.ObjectList.contains(Me) Then
                                    _ParentList = ObjList.ObjectList
                                    Exit For
                                End If
                            End If
                        Catch ex As Exception
                            TraceError(ex)
                        End Try

                        ' The second rule accepts a generic list declared for the base class
                        ' BindObjectToTreeNode without checking that it holds this node. Both
                        ' rules are tried slot by slot, so the first slot that satisfies either
                        ' rule wins.
                        If TypeOf ObjList.ObjectList Is I_TreeNodeBindable Then
                        Else
                            If ObjList.ObjectList IsNot Nothing AndAlso ObjList.ObjectList.GetType.IsGenericType Then
                                If ObjList.ObjectList.ToString.EndsWith("[SyteTra.Tree.BindObjectToTreeNode]") Then
                                    _ParentList = ObjList.ObjectList
                                    Exit For

                                End If
                            End If
                        End If
                    End If

                Next
                ' If no slot matched, this returns whatever an earlier read or the setter cached;
                ' the Up handler relies on this after it has removed the node from the list.
                Return _ParentList

            End Get
            Set(ByVal value As Object)
                _ParentList = value
            End Set
        End Property

        ''' <summary>
        ''' Works in two modes. When List is itself a node, nothing is searched: Removed is raised
        ''' on this object and True is returned. Otherwise this node's slots are searched for
        ''' ObjectToDelete. Single-child slots are never emptied and return False. On success, the
        ''' containing list is handed back through the ByRef List so callers can reinsert into it.
        ''' </summary>
        Public Overridable Function Force_Remove(ByRef List As Object, ByVal ObjectToDelete As I_TreeNodeBindable) As Boolean Implements I_TreeNodeBindable.Force_Remove
            Try
                If TypeOf List Is I_TreeNodeBindable Then
                    RaiseEvent Removed()
                    Return True
                End If
                Dim SubNodeLists As List(Of NodeBindable_ObjectList) = Me.GetSubNodeClasses()
                If Not SubNodeLists Is Nothing Then
                    For Each ObjList As NodeBindable_ObjectList In SubNodeLists
                        Try
                            If Not ObjList Is Nothing Then
                                If TypeOf ObjList.ObjectList Is I_TreeNodeBindable Then
                                    If ObjList.ObjectList Is ObjectToDelete Then
                                        Return False
                                    End If
                                Else

                                    If ObjList.ObjectList IsNot Nothing AndAlso ObjList.ObjectList.GetType.IsGenericType Then
                                        ' Each element is cast to I_TreeNodeBindable; removal
                                        ' happens inside the loop, but the immediate Return ends
                                        ' the enumeration before it continues over the changed
                                        ' list.
                                        For Each Ressource As I_TreeNodeBindable In ObjList.ObjectList
                                            If Ressource Is ObjectToDelete Then
                                                List = ObjList.ObjectList
                                                ObjList.ObjectList.Remove(Ressource)
                                                Return True
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' A failure in one slot is logged, and the search goes on with the
                            ' next slot.
                            TraceError(ex)
                        End Try
                    Next
                End If
            Catch ex As Exception
                TraceError(ex)
            End Try
            ' False when ObjectToDelete is in none of the lists, and also when GetSubNodeClasses
            ' returns Nothing.
            Return False
        End Function
        ''' <summary>
        ''' Results Index of First Node of the List That Contains the given Object to search for
        ''' </summary>
        ''' <param name="SearchedObject"></param>
        ''' <param name="List"></param>
        Function GetIndexOfNodeStart(ByVal SearchedObject As Object, ByRef List As Object) As Integer
            ' Counts how many nodes come before the target in the flat order of all slots: a
            ' single-child slot counts one and a list counts its Count. Example: with slots
            ' [single node S, list L1 of 3 items, list L2] and List = L2, S adds 1, L1 adds 3, and
            ' L2 matches, giving 4.
            Dim result As Integer = 0

            Dim ObjectList As List(Of NodeBindable_ObjectList) = Me.GetSubNodeClasses
            If Not ObjectList Is Nothing Then

                For Each ObjList As NodeBindable_ObjectList In ObjectList
                    If ObjList IsNot Nothing Then
                        Dim ResList = ObjList.ObjectList
                        Try
                            ' A single-child slot ends the search when it is the searched object;
                            ' otherwise it counts as one node.
                            If TypeOf ObjList.ObjectList Is I_TreeNodeBindable Then
                                If ObjList.ObjectList Is SearchedObject Then


                                    Return result
                                End If
                                result += 1
                            Else

                                ' A list slot ends the search when it is the list passed in, or
                                ' when it is the searched object; in the second case, List is
                                ' replaced by that slot's list.
                                If ObjList.ObjectList Is List Then
                                    Return result
                                End If
                                If (Not SearchedObject Is Nothing) AndAlso ObjList.ObjectList Is SearchedObject Then
                                    List = SearchedObject
                                    Return result
                                End If

                                If (Not SearchedObject Is Nothing) AndAlso ObjList.ObjectList Is Nothing AndAlso ObjList.ObjectList.GetType.IsGenericType Then
                                    result += ObjList.ObjectList.Count
                                Else
                                    ' With a searched object given, every other generic list adds
                                    ' its full Count.
                                    If (Not SearchedObject Is Nothing) AndAlso ObjList.ObjectList.GetType.IsGenericType Then
                                        result += ObjList.ObjectList.Count
                                    Else
                                        ' With a searched object given, slots that are not generic
                                        ' are skipped without counting.
                                        If (Not SearchedObject Is Nothing) AndAlso Not ObjList.ObjectList.GetType.IsGenericType Then
                                            Continue For
                                        End If

                                        ' Reached only when no searched object is given: the list
                                        ' counts fully unless Contains(Nothing) finds a match.
                                        If Not ObjList.ObjectList.Contains(SearchedObject) Then
                                            result += ObjList.ObjectList.Count
                                        Else
                                            List = ObjList
                                            Return result
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
            ' Exceptions inside a slot are swallowed, and that slot adds nothing further; when no
            ' slot matches, the total over all slots is returned.
            Return result
        End Function


        ''' <summary>
        ''' Hook called on the object about to be inserted by both Paste overloads; returning False
        ''' cancels the insert, and Paste then returns Nothing. The default allows every insert.
        ''' </summary>
        Public Overridable Function BeforeInsert(ByVal Parent As I_TreeNodeBindable, ByVal List As Object, ByRef ObjectToInsert As I_TreeNodeBindable, ByVal Insert_From As I_TreeNodeBindable.INSERT_FROM) As Boolean Implements I_TreeNodeBindable.BeforeInsert

            Return True
        End Function

        ''' <summary>
        ''' Hook called on the inserted object after a successful text paste; the Type-based Paste
        ''' overload does not call it.
        ''' </summary>
        Public Overridable Sub AfterInsert(ByVal Parent As I_TreeNodeBindable, ByVal List As Object, ByRef ObjectThatWasInserted As I_TreeNodeBindable, ByVal Insert_From As I_TreeNodeBindable.INSERT_FROM) Implements I_TreeNodeBindable.AfterInsert

        End Sub

        ''' <summary>
        ''' In den ObjectList wird das ObjectToInsert eingefügt.
        ''' </summary>
        ''' <param name="List">Die Liste in die das Object eingefügt werden soll.</param>
        ''' <param name="RelatedObject">Das Objekt das List als Liste zugewiesen seit.</param>
        ''' <param name="ObjectToInsert">Das Object das eingefügt werden soll.</param>
        ''' <param name="Position">Die Position an der das Object eingefügt werden soll</param>
        Public Function Insert(ByVal List As Object, ByVal RelatedObject As Object, ByVal ObjectToInsert As I_TreeNodeBindable, ByVal Position As I_TreeNodeBindable.INSERT_Positions) As Boolean Implements I_TreeNodeBindable.Insert
            ' Nothing is never inserted.
            If ObjectToInsert Is Nothing Then
                Return False
            End If
            Dim a = List.GetType.GetGenericArguments

            ' NodeIndex starts as the flat index where List begins among this node's slots; the
            ' cases below add the position inside List, so InsertNodeAt reports where the new node
            ' lands.
            Dim NodeIndex As Integer = GetIndexOfNodeStart(RelatedObject, List)

            If TypeOf List Is I_TreeNodeBindable Then
                'Wenn das Object der Liste vom Typ I_TreeNodeBindable ist, ersetze, weil eine liste in .net kein I_TreeNodeBindable ist,
                'also ist die liste eigentlich das Object selbst!

                Dim OldObject As I_TreeNodeBindable = CType(List, I_TreeNodeBindable)
                ' Force_Remove, given a node as its list, only raises Removed on the old occupant,
                ' so listeners drop that node before the replacement is announced.
                OldObject.Force_Remove(List, List)

                List = ObjectToInsert

                RaiseEvent InsertNodeAt(NodeIndex, ObjectToInsert)
            Else

                If Not List Is Nothing Then
                    Dim Index As Integer = 0
                    ' First keeps Index at 0, so the new object goes to the front and NodeIndex
                    ' stays at the list start.
                    Select Case Position
                        Case I_TreeNodeBindable.INSERT_Positions.First
                        Case I_TreeNodeBindable.INSERT_Positions.After
                            ' After places the object behind the related object when both have the
                            ' same runtime type, or when the list is declared for the base class;
                            ' otherwise it is appended. Example: a related object at index 1 in a
                            ' list starting at flat index 4 gives Index 2 and NodeIndex 6. A
                            ' related object that is not in the list yields IndexOf -1, so the new
                            ' object goes to the front.
                            If (Not RelatedObject Is Nothing) AndAlso RelatedObject.GetType.FullName = CType(ObjectToInsert, BindObjectToTreeNode).GetType.FullName Then
                                Index = List.IndexOf(RelatedObject)
                                Index += 1
                                NodeIndex += Index
                            Else

                                If List.ToString.EndsWith("[SyteTra.Tree.BindObjectToTreeNode]") Then
                                    Index = List.IndexOf(RelatedObject)
                                    Index += 1
                                    NodeIndex += Index
                                Else
                                    ' A list without Count makes the late-bound call fail, and the
                                    ' insert then reports False.
                                    Try
                                        Index = List.Count

                                        NodeIndex += Index
                                    Catch ex As Exception
                                        Return False
                                    End Try
                                End If
                            End If

                        Case I_TreeNodeBindable.INSERT_Positions.Before
                            ' Before takes the related object's current index; with no related
                            ' object, the new one goes first.
                            If Not RelatedObject Is Nothing Then
                                Index = List.IndexOf(RelatedObject)
                                NodeIndex += Index
                            End If
                        Case I_TreeNodeBindable.INSERT_Positions.Last
                            ' Last appends at Count.
                            Index = List.Count
                            NodeIndex += Index
                    End Select
                    ' Late-bound Insert into the list; the event is raised afterwards with the
                    ' flat index.
                    List.Insert(Index, ObjectToInsert)
                    If List.count > Index Then
                        RaiseEvent InsertNodeAt(NodeIndex, ObjectToInsert)
                    End If
                    ' True once a non-null list has accepted the Insert call.
                    Return True
                Else

                End If
            End If
            ' Reached by the single-child replacement path as well as by a Nothing list, so both
            ' report False.
            Return False
        End Function
#Region "ContextMenu"

        ''' <summary>
        ''' Menu items live in WithEvents fields so that the Handles clauses below attach to them;
        ''' ToolStripItems creates each item once and reuses it on later calls.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_CUT As ToolStripMenuItem
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_COPY As ToolStripMenuItem
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_PASTE As ToolStripMenuItem
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_REPLACE As ToolStripMenuItem
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_DELETE As ToolStripMenuItem
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_FIRST As ToolStripMenuItem
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_UP As ToolStripMenuItem
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_DOWN As ToolStripMenuItem
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_LAST As ToolStripMenuItem
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_SAVE_AS As ToolStripMenuItem
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Protected WithEvents MenuItem_LOAD As ToolStripMenuItem

        ''' <summary>
        ''' Gibt alle benötigten Menüitems zurück
        ''' Referenziert diese auch und fügen ihnen die nötigen Eventhandler hinzu
        ''' </summary>
        Public Overridable Function ToolStripItems() As List(Of ToolStripItem) Implements I_TreeNodeBindable.ToolStripItems
            ' Builds the context menu in up to four groups, in the order reorder, clipboard,
            ' delete and save/load, each gated by its Allow_ flag. A separator goes before a group
            ' only when something precedes it, so there is no leading separator. Example: with
            ' only Allow_Delete and Allow_SAVE_LOAD on, the result is Delete, separator, Save,
            ' Load.
            Dim Result As New List(Of ToolStripItem)


            If Allow_ReOrder Then
                If Result.Count > 0 Then
                    Result.Add(New ToolStripSeparator)
                End If
                ' The Anordnen submenu is created anew on each call, while the four move items
                ' placed inside it are reused.
                Dim MoveMenu As New ToolStripMenuItem("Anordnen")

                If MenuItem_FIRST Is Nothing Then MenuItem_FIRST = New ToolStripMenuItem("Nach ganz oben", Nothing, Nothing, "FIRST")


                ' Only the displayed shortcut text is set; no ShortcutKeys value is assigned in
                ' this code.
                MenuItem_FIRST.ShortcutKeyDisplayString = "CTRL + POS1"
                MoveMenu.DropDownItems.Add(MenuItem_FIRST)

                If MenuItem_UP Is Nothing Then MenuItem_UP = New ToolStripMenuItem("Nach oben", Nothing, Nothing, "UP")

                MenuItem_UP.ShortcutKeyDisplayString = "CTRL + Cursor nach oben"
                MoveMenu.DropDownItems.Add(MenuItem_UP)

                If MenuItem_DOWN Is Nothing Then MenuItem_DOWN = New ToolStripMenuItem("Nach unten", Nothing, Nothing, "DOWN")

                MenuItem_DOWN.ShortcutKeyDisplayString = "CTRL + Cursor nach unten"
                MoveMenu.DropDownItems.Add(MenuItem_DOWN)

                If MenuItem_LAST Is Nothing Then MenuItem_LAST = New ToolStripMenuItem("Nach ganz unten", Nothing, Nothing, "LAST")

                MenuItem_LAST.ShortcutKeyDisplayString = "CTRL + ENDE"
                MoveMenu.DropDownItems.Add(MenuItem_LAST)
                Result.Add(MoveMenu)
            End If
            If Allow_CopyPaste Then
                If Result.Count > 0 Then
                    Result.Add(New ToolStripSeparator)
                End If

                If MenuItem_CUT Is Nothing Then MenuItem_CUT = New ToolStripMenuItem("Ausschneiden", Nothing, Nothing, "CUT")
                MenuItem_CUT.ShortcutKeyDisplayString = "CTRL + X"
                Result.Add(MenuItem_CUT)
                If MenuItem_COPY Is Nothing Then MenuItem_COPY = New ToolStripMenuItem("Kopieren", Nothing, Nothing, "COPY")
                MenuItem_COPY.ShortcutKeyDisplayString = "CTRL + C"
                Result.Add(MenuItem_COPY)

                If MenuItem_PASTE Is Nothing Then MenuItem_PASTE = New ToolStripMenuItem("Einfügen", Nothing, Nothing, "PASTE")
                MenuItem_PASTE.ShortcutKeyDisplayString = "CTRL + V"
                Result.Add(MenuItem_PASTE)
            End If

            If Allow_Delete Then
                If Result.Count > 0 Then
                    Result.Add(New ToolStripSeparator)
                End If
                If MenuItem_DELETE Is Nothing Then MenuItem_DELETE = New ToolStripMenuItem("Löschen", Nothing, Nothing, "DELETE")
                Result.Add(MenuItem_DELETE)
            End If

            If Allow_SAVE_LOAD Then
                If Result.Count > 0 Then
                    Result.Add(New ToolStripSeparator)
                End If
                If MenuItem_SAVE_AS Is Nothing Then MenuItem_SAVE_AS = New ToolStripMenuItem("Speichern als Datei", Nothing, Nothing, "SAVE_AS")
                MenuItem_SAVE_AS.ShortcutKeyDisplayString = "CTRL + S"
                Result.Add(MenuItem_SAVE_AS)

                If MenuItem_LOAD Is Nothing Then MenuItem_LOAD = New ToolStripMenuItem("Laden aus Datei", Nothing, Nothing, "LOAD")
                MenuItem_LOAD.ShortcutKeyDisplayString = "CTRL + L"

                Result.Add(MenuItem_LOAD)
            End If
            Return Result
        End Function

        ''' <summary>
        ''' Deletion asks the parent to remove this node from its lists. A node without a parent, or
        ''' one in a single-child slot (where Force_Remove returns False), gets the information
        ''' message instead.
        ''' </summary>
        Private Sub MenuItem_DELETE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_DELETE.Click
            If Me.Parent IsNot Nothing Then
                If CType(Me.Parent, I_TreeNodeBindable).Force_Remove(Nothing, Me) Then
                    RaiseEvent Removed()
                Else
                    MessageBox.Show("Dieses Element kann nicht gelöscht werden.", "Element löschen", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show("Dieses Element kann nicht gelöscht werden.", "Element löschen", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Sub
        Private Sub MenuItem_COPY_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_COPY.Click

            ' Copies this node under the clipboard format name TS_CONFIG, the same name the paste
            ' handler reads back.
            Dim ce As New Clipboard_Object(Me)
            ce.CopieToClipboard("TS_CONFIG")
        End Sub
        Private Sub MenuItem_CUT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_CUT.Click
            Try
                Dim ce As New Clipboard_Object(Me)

                ' The node is removed only when the copy reported success, and only when
                ' ParentList finds a list; otherwise it stays where it is.
                If ce.CopieToClipboard("TS_CONFIG") Then
                    If CType(Me.ParentList, Object) IsNot Nothing Then
                        CType(Me.ParentList, Object).Remove(Me)
                        RaiseEvent Removed()
                    End If
                End If
            Catch ex As Exception
                TraceError(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Creates a fresh instance of ClassType and inserts it, after ChildClass, into the first
        ''' of this node's lists whose generic argument is exactly that type. Once such a list is
        ''' found, the outcome is final: a veto from BeforeInsert or a failed Insert returns Nothing
        ''' without trying other lists or the parent.
        ''' </summary>
        Public Function Paste(ByVal ClassType As Type, ByVal ChildClass As I_TreeNodeBindable) As I_TreeNodeBindable Implements I_TreeNodeBindable.Paste
            Dim SubNodeLists As List(Of NodeBindable_ObjectList) = Me.GetSubNodeClasses

            If Not SubNodeLists Is Nothing Then
                For Each ObjList As NodeBindable_ObjectList In SubNodeLists

                    If ObjList IsNot Nothing AndAlso Not ObjList.ObjectList Is Nothing Then
                        If ObjList.ObjectList.GetType.IsGenericType AndAlso ObjList.ObjectList.GetType.GetGenericArguments()(0).FullName = ClassType.FullName Then

                            ' Activator needs ClassType to have a public parameterless
                            ' constructor.
                            Dim a As I_TreeNodeBindable = Activator.CreateInstance(ClassType)
                            If a.BeforeInsert(Me, ObjList.ObjectList, a, I_TreeNodeBindable.INSERT_FROM.AsNew) Then
                                If Insert(ObjList.ObjectList, ChildClass, a, I_TreeNodeBindable.INSERT_Positions.After) Then
                                    Return a
                                End If
                            End If
                            Return Nothing
                        End If

                    End If
                Next
            End If
            ' With no matching list here, the request moves to the parent with this node as
            ' ChildClass, so the new object lands right after this node when it has the same type,
            ' and at the end of the parent's list otherwise; at the root the result is Nothing.
            If Not Me.Parent Is Nothing Then
                Return Me.Parent.Paste(ClassType, Me)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Follows the same search-then-climb scheme as the Type overload, but the object is
        ''' deserialized from SerialationText and matched by name, ignoring case. Slots are visited
        ''' in order, and the first slot that meets any of the three rules below decides, so a
        ''' base-typed list earlier in the order wins over an exactly typed list later on.
        ''' </summary>
        Public Function Paste(ByVal TypeName As String, ByVal SerialationText As String, ByVal ChildClass As I_TreeNodeBindable) As I_TreeNodeBindable Implements I_TreeNodeBindable.Paste
            Dim SubNodeLists As List(Of NodeBindable_ObjectList) = Me.GetSubNodeClasses
            If Not SubNodeLists Is Nothing Then
                For Each ObjList As NodeBindable_ObjectList In SubNodeLists
                    If ObjList IsNot Nothing AndAlso Not ObjList.ObjectList Is Nothing Then
                        ' Rule one: the slot's ClassType has the given full name, and the text is
                        ' deserialized into that type.
                        If ObjList.ObjectList.GetType.IsGenericType AndAlso ObjList.ClassType.FullName.ToUpper = TypeName.ToUpper Then

                            Dim a As I_TreeNodeBindable = Deserializer(SerialationText, ObjList.ClassType, True)

                            If a.BeforeInsert(Me, ObjList.ObjectList, a, I_TreeNodeBindable.INSERT_FROM.Pasted) Then
                                If Insert(ObjList.ObjectList, ChildClass, a, I_TreeNodeBindable.INSERT_Positions.After) Then
                                    a.AfterInsert(Me, ObjList.ObjectList, a, I_TreeNodeBindable.INSERT_FROM.Pasted)
                                    Return a
                                Else
                                    Return Nothing
                                End If
                            End If
                            Return Nothing
                        ElseIf ObjList.ObjectList.GetType.IsGenericType AndAlso ObjList.ClassType.FullName.ToUpper = "SyteTra.Tree.BindObjectToTreeNode".ToUpper Then
                            ' Rule two, for a slot declared for the base class: MyBase.GetType is
                            ' the non-virtual Object.GetType, so TypeName is looked up in the
                            ' assembly of this node's runtime type, and Assembly.GetType gives
                            ' Nothing for types outside it.
                            Dim c = MyBase.GetType.Assembly.GetType(TypeName)
                            Dim a As I_TreeNodeBindable = Deserializer(SerialationText, c, True)
                            If a.BeforeInsert(Me, ObjList.ObjectList, a, I_TreeNodeBindable.INSERT_FROM.Pasted) Then
                                If Insert(ObjList.ObjectList, ChildClass, a, I_TreeNodeBindable.INSERT_Positions.After) Then
                                    a.AfterInsert(Me, ObjList.ObjectList, a, I_TreeNodeBindable.INSERT_FROM.Pasted)
                                    Return a
                                Else
                                    Return Nothing
                                End If
                            End If
                            Return Nothing
                        ElseIf ObjList.ObjectList.GetType.FullName.ToUpper = TypeName.ToUpper Then

                            ' Rule three: the slot holds a single node whose own type has the
                            ' given name. The new object replaces it by setting the property named
                            ' in Add_Text through CallByName, and RefreshSubNodes then notifies
                            ' listeners. BeforeInsert and AfterInsert are not called on this path,
                            ' and a failure is swallowed so the search moves on to the next slot.
                            Dim a As I_TreeNodeBindable = Deserializer(SerialationText, ObjList.ClassType, True)

                            Try

                                CallByName(Me, ObjList.Add_Text, CallType.Set, a)
                                Me.RefreshSubNodes()
                                Return a
                            Catch ex As Exception

                            End Try
                        End If
                    Else

                    End If

                Next
            End If
            ' As in the Type overload, an unmatched paste climbs to the parent with this node as
            ' the anchor.
            If Not Me.Parent Is Nothing Then
                Return Me.Parent.Paste(TypeName, SerialationText, Me)
            Else
                Return Nothing
            End If
        End Function
        Private Sub MenuItem_PASTE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_PASTE.Click
            Try
                Dim ido As IDataObject
                Dim ClipObject As Clipboard_Object
                ' Reads back what copy and cut stored under TS_CONFIG. Passing Me as ChildClass
                ' sets the placement: inside this node the anchor is not in its own list, so an
                ' object of this node's type goes to the front (IndexOf -1 plus one); after
                ' climbing to the parent, it lands right after this node. The result is not
                ' checked.
                ido = Clipboard.GetDataObject()
                ClipObject = ido.GetData("TS_CONFIG")
                If Not ClipObject Is Nothing Then
                    Me.Paste(ClipObject.ClassName, ClipObject.SerialationText, Me)
                End If
            Catch ex As Exception
                TraceError(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Removal goes through the parent so that the containing list comes back in OrignalList,
        ''' and the node is then reinserted at the start of that same list. In a single-child slot
        ''' Force_Remove returns False, and nothing moves.
        ''' </summary>
        Private Sub MenuItem_First_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_FIRST.Click
            Try
                If Me.Parent IsNot Nothing Then

                    Dim OrignalList As Object = Nothing
                    If Me.Parent.Force_Remove(OrignalList, Me) Then
                        RaiseEvent Removed()
                        Me.Parent.Insert(OrignalList, Nothing, Me, I_TreeNodeBindable.INSERT_Positions.First)
                        ' DoEvents processes pending window messages before Selected is raised.
                        Application.DoEvents()
                        RaiseEvent Selected()
                    End If
                End If
            Catch ex As Exception
                TraceError(ex)
            End Try
        End Sub
        '_doMoving avoids that the menu items will be executed again if the user clicks twice very fast (sender shortcut or very fast menu clicks)
        Private _doMoving As Boolean
        Private Sub MenuItem_Up_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_UP.Click
            If _doMoving Then Exit Sub
            _doMoving = True
            Try
                ' Each read of ParentList rescans the parent's slots. Example: a node at index 2
                ' is removed, item(1) is its former predecessor, and inserting Before it puts the
                ' node at index 1; a node at index 0 stays put.
                If Me.ParentList IsNot Nothing Then
                    Dim RealIndex As Integer = Me.ParentList.IndexOf(Me)
                    If RealIndex > 0 Then
                        Me.ParentList.Remove(Me)
                        RaiseEvent Removed()
                        ' After the Remove, these lookups no longer find the node by containment,
                        ' so they return a base-typed slot if one exists and otherwise the list
                        ' cached by the reads above.
                        Me.Parent.Insert(Me.ParentList, Me.ParentList.item(RealIndex - 1), Me, I_TreeNodeBindable.INSERT_Positions.Before)
                        Application.DoEvents()
                        RaiseEvent Selected()
                    End If
                End If
            Catch ex As Exception
                TraceError(ex)
            End Try
            ' The flag is reset after the Try block, so a logged failure does not block later
            ' moves.
            _doMoving = False
        End Sub
        Private Sub MenuItem_Down_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_DOWN.Click
            Try
                ' ParentList is read once into a local here, unlike in the Up handler.
                Dim List As Object = Me.ParentList
                If Not List Is Nothing Then
                    Dim RealIndex As Integer = List.IndexOf(Me)
                    ' The last item cannot move down, and a node not found (-1) is treated as
                    ' index 0.
                    If RealIndex < List.Count - 1 Then
                        If RealIndex < 0 Then
                            RealIndex = 0
                        End If
                        List.Remove(Me)
                        RaiseEvent Removed()

                        ' After the Remove, the former successor sits at RealIndex, and inserting
                        ' After it moves the node one place down. Example: at index 1 of 4 items,
                        ' item(1) is then the old index 2, and the node ends at index 2. Insert's
                        ' After rule makes this a one-place step only when both nodes share a
                        ' runtime type or the list is base-typed; otherwise the node is appended.
                        Me.Parent.Insert(List, List.Item(RealIndex), Me, I_TreeNodeBindable.INSERT_Positions.After)
                        Application.DoEvents()
                        RaiseEvent Selected()
                    End If
                End If
            Catch ex As Exception
                TraceError(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Same pattern as the First handler, but the node is reinserted at the end of the list
        ''' that Force_Remove returned.
        ''' </summary>
        Private Sub MenuItem_Last_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_LAST.Click
            Try
                If Me.Parent IsNot Nothing Then
                    Dim OrignalList As Object = Nothing
                    If Me.Parent.Force_Remove(OrignalList, Me) Then
                        RaiseEvent Removed()

                        Me.Parent.Insert(OrignalList, Nothing, Me, I_TreeNodeBindable.INSERT_Positions.Last)
                        Application.DoEvents()
                        RaiseEvent Selected()
                    End If
                End If
            Catch ex As Exception
                TraceError(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Modified chooses between the two notifications: a value change carrying MustPaint, or a
        ''' bare repaint request. The defaults give ValueChanged(False).
        ''' </summary>
        Public Sub RefreshNode(Optional ByVal MustPaint As Boolean = False, Optional ByVal Modified As Boolean = True)
            If Modified Then
                RaiseEvent ValueChanged(MustPaint)

            Else
                RaiseEvent MustPaint()
            End If
        End Sub
        Public Sub RefreshSubNodes()

            RaiseEvent SubNodesChanged(Me)

        End Sub
        ''' <summary>
        ''' Raises BeginUpdate; TreeEndUpdate below raises the matching EndUpdate.
        ''' </summary>
        Public Sub TreeBeginUpdate()
            RaiseEvent BeginUpdate()
        End Sub
        Public Sub TreeEndUpdate()
            RaiseEvent EndUpdate()
        End Sub
        ''' <summary>
        ''' Preselects the file name remembered by Save As or an earlier load, reads the whole file,
        ''' and takes the type name from the first xmlns attribute that is directly followed by
        ''' '&gt;'.
        ''' </summary>
        Private Sub MenuItem_LOAD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_LOAD.Click
            Dim fd As New OpenFileDialog
            If Not _FileName = "" Then
                fd.FileName = _FileName
            End If
            fd.Filter = "TS-Files |*.xml|All Dateien |*.*"
            ' A new dialog has an empty InitialDirectory, so the personal documents folder is set
            ' as the start.
            If String.IsNullOrEmpty(fd.InitialDirectory) Then
                fd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            End If

            If fd.ShowDialog() = DialogResult.OK Then
                Try
                    Dim sr As New System.IO.StreamReader(fd.FileName)
                    Dim a = sr.ReadToEnd

                    sr.Close()
                    ' The pattern captures a run of non-space characters inside xmlns="..." just
                    ' before '>'; a file in which no element ends with that attribute does not
                    ' match, and nothing is loaded.
                    Dim XmlnsPattern As New System.Text.RegularExpressions.Regex("\sxmlns=""(\S+)"">")
                    Dim Result As System.Text.RegularExpressions.Match = XmlnsPattern.Match(a)
                    If Result.Success And Result.Groups.Count >= 1 Then


                        Dim TypeName As String = Result.Groups(1).Value

                        ' Loading is a text paste with this node as the anchor, so the same slot
                        ' rules and the climb to the parent apply.
                        Dim Res As I_TreeNodeBindable = Paste(TypeName, a, Me)
                        If Res Is Nothing Then
                            MessageBox.Show("Die angegebene Datei konnte an dieser Stelle nicht eingefügt werden!", "Laden aus Datei", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            ' When no place accepts the object, it is still deserialized and
                            ' offered in the search form, and the node chosen there is put on the
                            ' clipboard under TS_CONFIG for a later paste.
                            Dim c = MyBase.GetType.Assembly.GetType(TypeName)
                            Dim Res_Add As I_TreeNodeBindable = SyteTra.xml_Serializer.Deserializer(a, c, True)
                            Dim SearchForm As New Form_SearchForTreeObject("Auswahl einer Berechtigung", MyBase.GetType, Res_Add, "", False)
                            SearchForm.ShowDialog()
                            Dim ce As New Clipboard_Object(SearchForm.SelectedNodeObject)
                            ce.CopieToClipboard("TS_CONFIG")
                        End If
                    End If
                Catch ex As Exception
                    TraceError(ex)
                End Try

            End If

        End Sub
        ''' <summary>
        ''' Without a remembered file name, the default is built from the part of ToString after the
        ''' last dot, an underscore, Name and .xml, passed through GetValidFileName. Example:
        ''' ToString A.B.Station with Name North gives Station_North.xml before that call.
        ''' </summary>
        Private Sub MenuItem_SAVE_AS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_SAVE_AS.Click
            Dim sf As New SaveFileDialog
            If _FileName = "" Then
                Dim DefaultFileName = Me.ToString
                If DefaultFileName.Contains(".") Then
                    DefaultFileName = DefaultFileName.Substring(DefaultFileName.LastIndexOf(".") + 1)

                End If
                _FileName = GetValidFileName(DefaultFileName & "_" & Name & ".xml")
            End If
            sf.FileName = _FileName

            Try

                If sf.ShowDialog() = DialogResult.OK Then
                    ' The chosen path is kept only after serializing succeeds; on an exception it
                    ' is cleared, so the next save rebuilds the default.
                    Serializer(Me, sf.FileName, True, "", Nothing)
                    _FileName = sf.FileName
                End If
            Catch ex As Exception
                _FileName = ""
                TraceError(ex)

            End Try
        End Sub
#End Region

#Region "Property-Fenster Control"

        ''' <summary>
        ''' Returns ToString, which without an override is the runtime type's full name.
        ''' </summary>
        <CategoryAttribute("Darstellung")> _
        <Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property PropertyControlName As String Implements I_TreeNodeBindable.PropertyControlName
            Get
                Return ToString()
            End Get
        End Property
        ''' <summary>
        ''' File name shared by Save As and Load; an empty value means none is remembered yet.
        ''' </summary>
        Protected _FileName As String = ""
        ''' <summary>
        ''' Plain stored value, hidden and marked XmlIgnore.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        <Xml.Serialization.XmlIgnore()> _
        Public Overridable Property DetailControlName As String Implements I_TreeNodeBindable.DetailControlName
            Set(ByVal value As String)
                _DetailControlName = value
            End Set
            Get
                DetailControlName = _DetailControlName
            End Get
        End Property
        ''' <summary>
        ''' Returns a new Property_Control on each call unless overridden.
        ''' </summary>
        Overridable Function CreatePropertyControl() As Control Implements I_TreeNodeBindable.CreatePropertyControl
            Return New Property_Control

        End Function
        Private _DetailControlName As String

        ''' <summary>
        ''' Nothing unless overridden.
        ''' </summary>
        Overridable Function CreateDetailControl(ByVal ParentControl As Control) As Control Implements I_TreeNodeBindable.CreateDetailControl
            Return Nothing
        End Function


        ''' <summary>
        ''' Clears the warning before recursing, so warnings that children raise through
        ''' ChildHasAProblem during the recursion survive. Children are checked first and report
        ''' upward; then this node's own HaveAProblem is evaluated and reported with ProblemInfo.
        ''' Finally, ValueChanged(False) lets listeners see the new state.
        ''' </summary>
        Public Sub CheckForProblems() Implements I_TreeNodeBindable.CheckForProblems
            _ShowWarning = False
            Dim AList As List(Of NodeBindable_ObjectList) = Me.GetSubNodeClasses
            If Not AList Is Nothing Then
                For Each ObjList As NodeBindable_ObjectList In AList
                    If Not ObjList Is Nothing Then
                        Try
                            If TypeOf ObjList.ObjectList Is I_TreeNodeBindable Then
                                ' A single-child slot is checked directly, while list slots are
                                ' enumerated with each element cast to the interface; failures are
                                ' logged per slot.
                                Dim ChildResource As I_TreeNodeBindable = ObjList.ObjectList
                                ChildResource.CheckForProblems()
                            Else
                                Try
                                    If ObjList.ObjectList.GetType.IsGenericType Then
                                        For Each ChildResource As I_TreeNodeBindable In ObjList.ObjectList
                                            ChildResource.CheckForProblems()
                                        Next
                                    End If
                                Catch ex As Exception
                                    TraceError(ex)
                                End Try
                            End If
                        Catch ex As Exception
                            TraceError(ex)

                        End Try
                    End If
                Next
            End If


            If HaveAProblem Then
                _ShowWarning = True
                If Not Parent Is Nothing Then
                    Parent.ChildHasAProblem(Me, ProblemInfo)
                End If
            End If
            RaiseEvent ValueChanged(False)
        End Sub
        ''' <summary>
        ''' False unless overridden; when it is True, CheckForProblems sets the warning and reports
        ''' ProblemInfo to the parent.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)> Public Overridable ReadOnly Property HaveAProblem As Boolean Implements I_TreeNodeBindable.HaveAProblem
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Text sent to the parent with a problem report; nothing in this code assigns it.
        ''' </summary>
        Friend ProblemInfo As String

        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)>
        Public Overridable ReadOnly Property Inactive As Boolean Implements I_TreeNodeBindable.Inactive
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' CheckForProblems and ChildHasAProblem write this field directly and raise ValueChanged,
        ''' while the ShowWarning setter only assigns and raises no event.
        ''' </summary>
        Private _ShowWarning As Boolean
        <Xml.Serialization.XmlIgnore()> <ComponentModel.Browsable(False)>
        Public Property ShowWarning As Boolean Implements I_TreeNodeBindable.ShowWarning
            Get
                Return _ShowWarning
            End Get
            Set(ByVal value As Boolean)
                If _ShowWarning = value Then
                    Exit Property
                End If
                _ShowWarning = value
            End Set
        End Property


        ''' <summary>
        ''' Forwards the report toward the root first, then marks this node, so each ancestor flags
        ''' itself and raises ValueChanged. An ancestor with several problem children gets one call,
        ''' and raises one event, per report.
        ''' </summary>
        Sub ChildHasAProblem(ByVal ChildWithProblem As I_TreeNodeBindable, ByVal ProblemInfo As String) Implements I_TreeNodeBindable.ChildHasAProblem
            If Not Parent Is Nothing Then
                Parent.ChildHasAProblem(ChildWithProblem, ProblemInfo)
            End If
            _ShowWarning = True
            RaiseEvent ValueChanged(False)
        End Sub
        ''' <summary>
        ''' Climbs the chain comparing full type names and never returns this node itself. Example:
        ''' with Root and Mid both of type T above this node, FindParent(T) returns Mid, and with
        ''' Toppest it keeps climbing and returns Root. The CType needs each ancestor visited to
        ''' derive from this class.
        ''' </summary>
        Public Function FindParent(ByVal ParentType As Type, Optional ByVal Toppest As Boolean = False) As I_TreeNodeBindable Implements I_TreeNodeBindable.FindParent
            If Not Parent Is Nothing Then

                If CType(Parent, BindObjectToTreeNode).GetType.FullName = ParentType.FullName Then
                    If Toppest Then
                        Dim nextA As I_TreeNodeBindable
                        nextA = Parent.FindParent(ParentType, Toppest)
                        If nextA IsNot Nothing Then
                            Return nextA
                        End If

                        Return Parent
                    Else
                        Return Parent
                    End If

                Else
                    Return Parent.FindParent(ParentType, Toppest)
                End If
            Else
                ' Reached at the root: nothing matched along the chain, so the result is Nothing
                ' whatever this node's type.
                If Me.GetType.FullName = ParentType.FullName Then

                    Return Nothing
                End If
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Copies state onto an object of the identical runtime type and logs each changed value.
        ''' Properties need a getter, a setter and no XmlIgnore; fields need an XmlElement
        ''' attribute. Example: Name is copied and its setter refreshes the target, while DB_Key,
        ''' Parent and the Allow_ flags are not. Values that are equal by Object.Equals are left
        ''' alone, and one exception stops the whole copy.
        ''' </summary>
        Public Sub CopyValuesTo(ByVal TargetObject As I_TreeNodeBindable)

            If Me.GetType.ToString = TargetObject.GetType.ToString Then
                Try
                    For Each Prop As System.Reflection.PropertyInfo In Me.GetType.GetProperties
                        If Not Prop.PropertyType.IsGenericParameter And Prop.CanRead And Prop.CanWrite Then
                            ' Properties with a static setter are skipped.
                            If Prop.GetSetMethod.IsStatic Then
                                Continue For
                            End If
                            Dim IsXmlIgnored As Boolean = False
                            For Each att As System.Reflection.CustomAttributeData In Prop.GetCustomAttributesData
                                ' Attributes are recognized by their text form.
                                If att.ToString = "[System.Xml.Serialization.XmlIgnoreAttribute()]" Then
                                    IsXmlIgnored = True
                                Else

                                End If

                            Next

                            If IsXmlIgnored Then
                                Continue For
                            End If

                            Dim o1 = Prop.GetValue(Me, Nothing)
                            Dim o2 = Prop.GetValue(TargetObject, Nothing)
                            If Not Object.Equals(o1, o2) Then
                                If Not o1 Is Nothing AndAlso Not o2 Is Nothing Then

                                    TraceInformation("Changed PropertyValue " & Prop.Name & " from " & o2.ToString & " to " & o1.ToString)

                                ElseIf o1 Is Nothing Then
                                    TraceInformation("Changed PropertyValue " & Prop.Name & " from " & o2.ToString & " to NOTHING")

                                ElseIf o2 Is Nothing Then
                                    TraceInformation("Changed PropertyValue " & Prop.Name & " from NOTHING to " & o1.ToString)

                                End If
                                TargetObject.GetType.GetProperty(Prop.Name).SetValue(TargetObject, o1, Nothing)
                            End If
                        Else

                        End If
                    Next

                    For Each Field As System.Reflection.FieldInfo In Me.GetType.GetFields
                        ' This checks that the field's type is public, and static fields are
                        ' skipped.
                        If Field.FieldType.IsPublic AndAlso Not Field.FieldType.IsGenericParameter Then
                            If Field.IsStatic Then
                                Continue For
                            End If
                            ' A field is copied only if the last XML attribute found on it is
                            ' XmlElement, since XmlIgnore resets the flag and XmlElement sets it.
                            Dim IsXmlElement As Boolean = False
                            For Each att As System.Reflection.CustomAttributeData In Field.GetCustomAttributesData
                                If att.ToString = "[System.Xml.Serialization.XmlIgnoreAttribute()]" Then
                                    IsXmlElement = False
                                ElseIf att.ToString.StartsWith("[System.Xml.Serialization.XmlElementAttribute") Then
                                    IsXmlElement = True
                                Else

                                End If

                            Next

                            If Not IsXmlElement Then
                                Continue For
                            End If
                            Dim o1 = Field.GetValue(Me)
                            Dim o2 = Field.GetValue(TargetObject)
                            If Not Object.Equals(o1, o2) Then
                                If Not o1 Is Nothing AndAlso Not o2 Is Nothing Then

                                    TraceInformation("Changed FieldValue " & Field.Name & " from " & o2.ToString & " to " & o1.ToString)
                                ElseIf o1 Is Nothing Then
                                    TraceInformation("Changed FieldValue " & Field.Name & " from " & o2.ToString & " to NOTHING")
                                ElseIf o2 Is Nothing Then

                                    TraceInformation("Changed FieldValue " & Field.Name & " from NOTHING to " & o1.ToString)
                                End If
                                TargetObject.GetType.GetField(Field.Name).SetValue(TargetObject, o1)
                            End If
                        End If

                    Next
                Catch ex As Exception
                    TraceError(ex)
                End Try
            Else
                TraceWarning("Different Types between " & Me.GetType.ToString & " and " & TargetObject.GetType.ToString)
            End If
        End Sub

        ''' <summary>
        ''' Empty hook for custom drawing of this node within the given width.
        ''' </summary>
        Overridable Sub OnDrawNode(ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs, ByVal Width As Integer) Implements I_TreeNodeBindable.OnDrawNode

        End Sub

        ''' <summary>
        ''' Makes the copy by a serialize and deserialize round trip as the same runtime type, so it
        ''' holds only what the XML carries, and its Parent is not set here; after a logged failure,
        ''' the result is Nothing.
        ''' </summary>
        Function Clone() As I_TreeNodeBindable Implements I_TreeNodeBindable.Clone
            Try
                Dim XmlText As String = SyteTra.xml_Serializer.Serializer(Me, True, "")
                Return SyteTra.xml_Serializer.Deserializer(XmlText, Me.GetType, True)

            Catch ex As Exception
                TraceError(ex)

            End Try

            Return Nothing
        End Function
#End Region

    End Class
End Namespace
