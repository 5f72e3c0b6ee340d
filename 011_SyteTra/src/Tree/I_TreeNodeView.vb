Namespace Tree
    ''' <summary>
    ''' Interface to a usercontrol that have a TreeView and implement
    ''' </summary>
    ''' <remarks>Does not inherits from TreeNOde (Then I can implemet it on any UserControl e.g. to implement D&D) main purpus it too attach the treeview events to the objct.</remarks>
    Public Interface I_TreeNodeView
        ''' <summary>
        ''' The Object that is connected to the user control 
        ''' </summary>
        Property SelectetObject() As I_TreeNodeBindable
        ''' <summary>
        ''' Attached I_TreeNodeBindable to control
        ''' </summary>
        Property TreeView() As TS_TreeView

    End Interface

End Namespace
