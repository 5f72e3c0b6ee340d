' Lets a user edit one Button's colors and font. Assigning SelectetObject caches the button,
' copies its fore color and font into the preview controls, and points a binding source at it.
' Each click handler opens a dialog preset to the button's current value and writes the choice
' back only on OK.
Imports System.Windows.Forms

Public Class Button_PropertyControl
    Private _Button As Button
    Property SelectetObject() As Button
        Set(ByVal value As Button)
            _Button = value
            pic_ForeColor.BackColor = _Button.ForeColor
            TextBox1.Text = _Button.Font.Name
            TextBox1.Font = _Button.Font
            ButtonBindingSource.DataSource = value
            ' False makes bound controls reread their values without rebuilding the property
            ' schema.
            ButtonBindingSource.ResetBindings(False)

        End Set
        Get
            Return _Button
        End Get
    End Property


    Private Sub pic_BGColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_BGColor.Click
        ColorDialog1.Color = _Button.BackColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _Button.BackColor = ColorDialog1.Color
        End If

    End Sub

    Private Sub pic_ForeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_ForeColor.Click
        ColorDialog1.Color = _Button.ForeColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _Button.ForeColor = ColorDialog1.Color
            pic_ForeColor.BackColor = _Button.ForeColor
        End If
    End Sub

    Private Sub TextBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Click
        FontDialog1.Font = _Button.Font
        If FontDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _Button.Font = FontDialog1.Font
            ' Showing the font name in that same font previews the choice.
            TextBox1.Font = _Button.Font
            TextBox1.Text = _Button.Font.Name
        End If
    End Sub

    Public Sub New(ByVal Button As Button)

        ' This call is required by the designer.
        InitializeComponent()
        SelectetObject = Button
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' SelectetObject must be set before any click, because every handler reads _Button.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
