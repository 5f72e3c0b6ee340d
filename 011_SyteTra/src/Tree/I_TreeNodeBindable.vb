Namespace Tree
    ''' <summary>
    ''' Interface to any object that can be inserted into a TreeView as an intelligent Node
    ''' </summary>
    ''' <remarks>Does not inherits from TreeNOde (Then I can implemet it on any UserControl e.g. to implement D&D)</remarks>
    Public Interface I_TreeNodeBindable
        ''' <summary>
        ''' Get the Name of the Object
        ''' </summary>
        Property Name() As String
        ''' <summary>
        ''' GetDbKey if it has ome
        ''' </summary>
        Property DB_Key() As String
        ''' <summary>
        ''' Gets if any of the Parent objects is designated to inactive 
        ''' if it is then it will be Greyed out (generated in the DrawEvent of the tree node
        ''' </summary>
        ReadOnly Property Inactive() As Boolean 'Gets if any of the Parent objects is designated to inactive (Will be Greyed out then)
        ''' <summary>
        ''' Gets the text that can be used by the Tree Node to display it
        ''' </summary>
        ReadOnly Property NodeText() As String 'Gets the text that can be used by the Tree node to display it
        ''' <summary>
        ''' Gets the tooltip that needs to be used by the tree node
        ''' </summary>
        ReadOnly Property ToolTipText() As String 'Gets the tooltip that needs to be used by the tree node

#Region "Icons"
        ''' <summary>
        ''' Gets the Icon that can be used by the tree node.
        ''' </summary>
        ReadOnly Property Image1() As Image 'Gets the Icon that can be used by the tree node. (Normaly displays the type of the node
        ''' <summary>
        ''' Gets the eventual additional icon in use by the tree node. (Normaly displays a problem
        ''' </summary>
        ReadOnly Property Image2() As Image 'Gets the eventual additional icon in use by the tree node. (Normaly displays a problem
        ''' <summary>
        ''' Gets if the First Icon must be darken etc. to display that the object has been press in the table
        ''' </summary>
        ReadOnly Property DisabledImage() As Boolean
        ''' <summary>
        ''' Read only in the interface, so callers cannot set it directly. Problems are reported
        ''' through ChildHasAProblem and CheckForProblems instead.
        ''' </summary>
        ReadOnly Property HaveAProblem() As Boolean
#End Region
        ''' <summary>
        ''' Gets if the node is a Warning Node
        ''' </summary>
        Property ShowWarning() As Boolean


        ''' <summary>
        ''' Gets/sets the name of the UserControl to use to show the details / or the propertyControl (if it is empty)
        ''' </summary>
        Property DetailControlName() As String


        ''' <summary>
        ''' Gets the name of the UserControl to use to change the proporties(if any) of this class
        ''' </summary>
        ReadOnly Property PropertyControlName() As String 'Gets the name of the UserControl to use to change the proporties(if any) of this class

#Region "Parents and Subnodes"
        ''' <summary>
        ''' Get or sets the Parent Node
        ''' </summary>
        Property Parent() As I_TreeNodeBindable 'A reference to the Parent Class
        ''' <summary>
        ''' Get or sets the List that this object is part of
        ''' </summary>
        ''' <remarks>The object remains the owner of the List as it can be seen with the ObjectToDelete in Remove_SubNode() </remarks>
        Property ParentList() As Object


        ''' <summary>
        ''' Gets the SubSub classes that can be attached to this class
        ''' </summary>
        Function GetSubNodeClasses() As List(Of NodeBindable_ObjectList) 'A reference to the subnodes that belong to this class
        ''' <summary>
        ''' Removes the node from the List identified with its Parents
        ''' </summary>
        ''' <returns>True if the object was deleted</returns>
        ''' <remarks>The object remains the owner of the List as it can be seen with the ObjectToDelete </remarks>
        Function Force_Remove(ByRef List As Object, ObjectToDelete As I_TreeNodeBindable) As Boolean

#End Region

#Region "Properties / Control"
        ''' <summary>
        ''' Creates a UserControl for the class (if no control name is defined with ProportyControlName
        ''' </summary>
        ''' <remarks>e.g. to change proportyies of an interface (if any)</remarks>
        Function CreatePropertyControl() As Control
        ''' <summary>
        ''' Creates the Usercontrol pf the class
        ''' </summary>
        ''' <remarks>E.g. to show the details of the class</remarks>
        Function CreateDetailControl(ByVal ParentControl As Control) As Control
#End Region

#Region "Context Menu"
        ''' <summary>
        ''' Gets the item that can be inserted in the treeview as options for this class
        ''' </summary>
        Function ToolStripItems() As List(Of ToolStripItem)
#End Region

#Region "Cut/Paste/Insert/Clone"
        ''' <summary>
        ''' Pastes (or Insert_as_New) a new object to the attached subnodes based on the ClassTypeName
        ''' </summary>
        ''' <remarks>Goes recursive to find the right class</remarks>
        Function Paste(ByVal ClassTypeName As String, SerialationText As String, ChildClass As I_TreeNodeBindable) As I_TreeNodeBindable 'Inserts the node from the list of cut nodes (No cut=copy)
        ''' <summary>
        ''' Pastes (or Insert_as_New) a new object to the attached subnodes based on the ClassType
        ''' </summary>
        ''' <remarks>Goes recursive to find the right class</remarks>
        Function Paste(ByVal ClassType As Type, ChildClass As I_TreeNodeBindable) As I_TreeNodeBindable 'Inserts the node from the list of cut nodes (No cut=copy)

        ''' <summary>
        ''' Called from the Parent(s) before inserting the object in the main role
        ''' </summary>
        ''' <param name="Parent">Parent of this object (identified by Add_SubNode)</param>
        ''' <param name="List">List to include this object in</param>
        ''' <param name="ObjectToInsert">ObjectToinsert which needs to be replaced in the function, if the function returns false</param>
        ''' <returns>If false the object can not be inserted</returns>
        Function BeforeInsert(ByVal Parent As I_TreeNodeBindable, ByVal List As Object, ByRef ObjectToInsert As I_TreeNodeBindable, ByVal Insert_From As INSERT_FROM) As Boolean

        ''' <summary>
        ''' Is Called after a node was inserted
        ''' </summary>
        Sub AfterInsert(ByVal Parent As I_TreeNodeBindable, ByVal List As Object, ByRef ObjectThatWasInserted As I_TreeNodeBindable, ByVal Insert_From As INSERT_FROM)

        ''' <summary>
        ''' Passed to both BeforeInsert and AfterInsert so the handlers can tell a newly created
        ''' object from a pasted one. AsNew is 0, which is the value of an unset variable of this
        ''' type.
        ''' </summary>
        Enum INSERT_FROM
            AsNew
            Pasted
        End Enum

        ''' <summary>
        ''' Inserts a node (using the eventual BeforeInsert and AfterInsert)
        ''' </summary>
        ''' <param name="RelatedObject">Must be defined if Positions = before or after</param>
        ''' <param name="ObjectToInsert">Must be defined</param>
        ''' <remarks>This function should use Add_SubNode to find the right List (if List is nothing)</remarks>
        Function Insert(List As Object, ByVal RelatedObject As Object, ByVal ObjectToInsert As I_TreeNodeBindable, ByVal Position As INSERT_Positions) As Boolean

        ''' <summary>
        ''' Before and After place ObjectToInsert next to RelatedObject, so Insert needs
        ''' RelatedObject only for these two. First and Last refer to the ends of the list. First is
        ''' 0, so an unset position means First.
        ''' </summary>
        Enum INSERT_Positions
            First
            Before
            After
            Last
        End Enum


        ''' <summary>
        ''' Try to find the Parent of the class type defined in ParentType
        ''' </summary>
        Function FindParent(ParentType As Type, Optional ByVal Toppest As Boolean = False) As I_TreeNodeBindable

        ''' <summary>
        ''' Creates a valid Clone of the object (This function should not clone it "away" from its Parent
        ''' </summary>
        Function Clone() As I_TreeNodeBindable 'Clones the object (for IVR Paste) This function should not clone it "away" from its Parents
#End Region


#Region "Events"
        ''' <summary>
        ''' Insert a SubNode at the defined Index
        ''' </summary>
        Event InsertNodeAt(ByVal Index As Integer, ObjectToInsert As I_TreeNodeBindable) 'Insert a SubNode at the defined Index

        ''' <summary>
        ''' The Name, Class subnodes, dbkey, or the inactive status changed; == Changes that can affect the business logic 
        '''  Note that the events model the business logic (not the GUI)
        ''' </summary>
        Event ValueChanged(ByVal MustPaint As Boolean) 'The Name, Class subnodes, dbkey, or the inactive status changed == Pres OK changed
        ''' <summary>
        ''' The Tree should be repainted 
        '''  Note that the GUI can have as many events as it want to trigger a Repain event e.g. Dragdrop
        ''' </summary>
        Event MustPaint() 'The Tree should be repainted

        ''' <summary>
        ''' Sender lets a listener tell which object changed the subnodes.
        ''' </summary>
        Event SubNodesChanged(ByVal Sender As Object) 'A Node was inserted/deleted by any other interface
        Event Removed() 'The object has to be deleted by the GUI
        Event Selected() 'The object want to be selected
        ''' <summary>
        ''' BeginUpdate and EndUpdate are meant to be raised in pairs. If a listener forwards them
        ''' to TreeView.BeginUpdate and EndUpdate, a missing EndUpdate leaves the tree without
        ''' redrawing.
        ''' </summary>
        Event BeginUpdate() 'The object want to initiate an update
        Event EndUpdate() ' The object want to complete the connected update 

        ''' <summary>
        ''' Takes the child that has the problem and a text describing it, so the receiver can tell
        ''' which subnode the problem belongs to.
        ''' </summary>
        Sub ChildHasAProblem(ChildWithProblem As I_TreeNodeBindable, ProblemInfo As String)
        Sub CheckForProblems()

#End Region

        'Does OnDrawNode in the tree base class (TS_Treeview) , accessible like this and when ever possible, do it :-)
        Sub OnDrawNode(e As DrawTreeNodeEventArgs, widht As Integer)
    End Interface

End Namespace
