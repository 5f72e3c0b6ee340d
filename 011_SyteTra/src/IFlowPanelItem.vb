' Describes a panel item with entered and active flags and two sizes, one collapsed and one
' expanded.
Imports System.Drawing


Public Interface IFlowPanelItem
    Property Entered As Boolean
    Property Active As Boolean

    Property CollapsedSize As Size
    Property ExpandedSize As Size


End Interface
