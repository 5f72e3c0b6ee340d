Namespace Tree
    ''' <summary>
    ''' Base of the property editors that I_TreeNodeBindable.CreatePropertyControl returns. Property_View
    ''' and Form_EditProperty hand it the selected object and the tree; derived editors override
    ''' SelectetObject to bind their fields. PanelName, at the top, shows the object's name.
    ''' </summary>
    <System.ComponentModel.ToolboxItem(False)> _
    Public Class Property_Control
        Inherits UserControl
        Implements I_TreeNodeView

        Protected Friend WithEvents PanelName As Panel
        Private NameLabel As Label

        Public Sub New()
            PanelName = New Panel With {.Dock = DockStyle.Top, .Height = 36, .Name = "PanelName"}
            NameLabel = New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .Font = New Font(Font.FontFamily, 12, FontStyle.Bold)}
            PanelName.Controls.Add(NameLabel)
            Controls.Add(PanelName)
        End Sub

        Private _SelectetObject As I_TreeNodeBindable
        Public Overridable Property SelectetObject As I_TreeNodeBindable Implements I_TreeNodeView.SelectetObject
            Get
                Return _SelectetObject
            End Get
            Set(value As I_TreeNodeBindable)
                _SelectetObject = value
                NameLabel.Text = If(value Is Nothing, "", value.Name)
            End Set
        End Property

        Public Overridable Property TreeView As TS_TreeView Implements I_TreeNodeView.TreeView
    End Class
End Namespace
