''' <summary>
''' A color picker control that shows the selected color in a text box and opens a color dialog from
''' a toolbar button. Setting SelectedColor in code only refreshes the text box through CalcText.
''' PropertyChanged is raised only after the user confirms the dialog, which pushes a dialog pick
''' back to a binding on SelectedColor.
''' </summary>
<ComponentModel.DefaultBindingProperty("SelectedColor")> _
Public Class TS_ColorSelect
    Implements ComponentModel.INotifyPropertyChanged
    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler _
Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        ' The height is pinned to the text box's height, so a resize cannot change how tall the
        ' control is.
        Me.Height = Color_TextBox.Height
        MyBase.OnSizeChanged(e)
    End Sub
    Public Property SelectedColor() As Color
        Get
            Return _SelectedColor
        End Get
        Set(ByVal value As Color)
            _SelectedColor = value
            CalcText()
        End Set
    End Property
    Public ReadOnly Property SelectedColorBGR() As Integer
        Get
            With _SelectedColor
                ' This places blue in bits 16-23. For example, R 255, G 128 and B 0 give 32768 +
                ' 255 = 33023.
                Return 65536 * CInt(.B) + 256 * CInt(.G) + .R
            End With
        End Get
    End Property

    Dim _SelectedColor As Color
    Public Sub CalcText()
        With Color_TextBox
            ' ToArgb 0 means all four channels are zero, which is shown as "Transparent". Any
            ' other zero-alpha color keeps its own text but gets a white background.
            If _SelectedColor.ToArgb = 0 Then
                .Text = "Transparent"
                .BackColor = Color.White
            Else
                .Text = Me._SelectedColor.ToString
                If _SelectedColor.A = 0 Then
                    .BackColor = Color.White
                Else
                    .BackColor = _SelectedColor
                End If
            End If
        End With
    End Sub
    Private Sub Select_ToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Select_ToolStripButton.Click
        ' Validate runs first so pending edits are committed before the dialog opens.
        Me.Validate()
        ColorDialog1.Color = SelectedColor
        Color_TextBox.Select()
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            SelectedColor = ColorDialog1.Color
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SelectedColor"))
        End If
    End Sub

End Class
