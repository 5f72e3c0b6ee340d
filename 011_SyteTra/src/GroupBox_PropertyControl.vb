''' <summary>
''' Lets the user edit a GroupBox's fore color, back color and font. Setting SelectetObject stores
''' the box, copies its values into two color swatches and a font text box, and rebinds the binding
''' source. Each click handler seeds a shared dialog from the stored box and, on OK, writes the
''' choice back and refreshes its display control.
''' </summary>
Public Class GroupBox_PropertyControl
    Private _GB As GroupBox

    Public Property SelectetObject As GroupBox
        Set(ByVal Obj As GroupBox)
            _GB = Obj
            pic_FontColor.BackColor = _GB.ForeColor
            pic_BackColor.BackColor = _GB.BackColor
            txt_Font.Text = _GB.Font.Name
            txt_Font.Font = _GB.Font
            GroupBoxBindingSource.DataSource = Obj
            ' False means bound controls reread only values, not the property list.
            GroupBoxBindingSource.ResetBindings(False)
        End Set
        Get
            Return _GB
        End Get
    End Property

    Private Sub pic_FontColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_FontColor.Click
        ColorDialog1.Color = _GB.ForeColor
        If ColorDialog1.ShowDialog = DialogResult.OK Then
            _GB.ForeColor = ColorDialog1.Color
            pic_FontColor.BackColor = _GB.ForeColor
        End If
    End Sub

    Private Sub pic_BackColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_BackColor.Click
        ColorDialog1.Color = _GB.BackColor
        If ColorDialog1.ShowDialog = DialogResult.OK Then
            _GB.BackColor = ColorDialog1.Color
            pic_BackColor.BackColor = _GB.BackColor
        End If
    End Sub

    Private Sub txt_Font_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Font.Click
        FontDialog1.Font = _GB.Font
        If FontDialog1.ShowDialog = DialogResult.OK Then
            _GB.Font = FontDialog1.Font
            txt_Font.Font = _GB.Font
            txt_Font.Text = _GB.Font.Name
        End If
    End Sub

    ''' <summary>
    ''' Leaves _GB unset, so SelectetObject must be assigned before any click handler runs.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

    Sub New(ByVal GroupBox As GroupBox)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        SelectetObject = GroupBox
    End Sub

End Class
