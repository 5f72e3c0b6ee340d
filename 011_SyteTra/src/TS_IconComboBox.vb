''' <summary>
''' ComboBox drawing an icon before each item's text (DrawMode OwnerDrawFixed, as its designers
''' set it).
''' </summary>
Public Class TS_IconComboBox
    Inherits ComboBox

    ''' <summary>
    ''' One ToolTip per combo box; the ToolTipText setter registers its text with it for this
    ''' control.
    ''' </summary>
    Private _ToolTip As New ToolTip
    Private _ToolTipText As String = ""
    Public Property ToolTipText As String
        Get
            Return _ToolTipText
        End Get
        Set(value As String)
            _ToolTipText = value
            _ToolTip.SetToolTip(Me, value)
        End Set
    End Property

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        e.DrawBackground()
        ' The index can be -1, as when nothing is selected, and then only the background and focus
        ' rectangle are drawn.
        If e.Index >= 0 AndAlso e.Index < Items.Count Then
            Dim Item As Object = Items(e.Index)
            Dim x As Integer = e.Bounds.Left
            Dim IconItem As IconComboItem = TryCast(Item, IconComboItem)
            If IconItem IsNot Nothing AndAlso IconItem.Image IsNot Nothing Then
                ' The icon is scaled to a square as wide as the row is high, and the text moves
                ' right by that height plus 2; with 16-pixel rows it starts 18 pixels in.
                e.Graphics.DrawImage(IconItem.Image, x, e.Bounds.Top, e.Bounds.Height, e.Bounds.Height)
                x += e.Bounds.Height + 2
            End If
            TextRenderer.DrawText(e.Graphics, GetItemText(Item), e.Font, New Point(x, e.Bounds.Top), e.ForeColor)
        End If
        e.DrawFocusRectangle()
        ' DrawItem is raised last, so its handlers draw over this output.
        MyBase.OnDrawItem(e)
    End Sub

    Public Class IconComboItem
        Public Text As String
        Public Image As Image
        Public Sub New(ByVal Text As String, ByVal Image As Image)
            Me.Text = Text
            Me.Image = Image
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Class IconComboItemCollection
        Inherits List(Of IconComboItem)
    End Class
End Class
