' Edits the header colors, background color and header font of one TS_GroupPanel. Assigning
' SelectetObject copies the panel's current values into preview controls and points the binding
' source at it. Each click handler then opens a shared color or font dialog seeded with the
' current value, and only on OK writes the choice back to the panel and refreshes its preview.
Imports SyteTra.Code

Public Class TS_GroupPanel_PropertyControl
    Private WithEvents _GP As TS_GroupPanel
    Public Property SelectetObject() As TS_GroupPanel
        Get
            Return _GP
        End Get
        Set(ByVal value As TS_GroupPanel)
            _GP = value

            ' The setter reads members of _GP right away, so assigning Nothing throws here. The
            ' previews reflect the values at assignment time and are only updated later by this
            ' control's own handlers.
            pic_FontColor.BackColor = _GP.HeadForeColor
            pic_BackColor.BackColor = _GP.BackColor
            Pic_ColorLeft.BackColor = _GP.HeaderColorLeft
            Pic_ColorRight.BackColor = _GP.HeaderColorRight
            txt_Font.Text = _GP.HeadFont.Name
            txt_Font.Font = _GP.HeadFont
            Me.TS_GroupPanelBindingSource.DataSource = value
            ' False means the schema is unchanged, so bound controls only re-read their values
            ' from the newly assigned panel.
            Me.TS_GroupPanelBindingSource.ResetBindings(False)
        End Set
    End Property
 
    ''' <summary>
    ''' Like the other handlers, this reads _GP directly, so SelectetObject must already be set.
    ''' </summary>
    Private Sub pic_FontColor_Click(sender As System.Object, e As System.EventArgs) Handles pic_FontColor.Click
        ColorDialog1.Color = _GP.HeadForeColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _GP.HeadForeColor = ColorDialog1.Color
            pic_FontColor.BackColor = _GP.HeadForeColor
        End If
    End Sub

    Private Sub pic_BackColor_Click(sender As System.Object, e As System.EventArgs) Handles pic_BackColor.Click
        ColorDialog1.Color = _GP.BackColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _GP.BackColor = ColorDialog1.Color
            pic_BackColor.BackColor = _GP.BackColor
        End If
    End Sub

    Private Sub Pic_ColorLeft_Click(sender As System.Object, e As System.EventArgs) Handles Pic_ColorLeft.Click
        ColorDialog1.Color = _GP.HeaderColorLeft
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _GP.HeaderColorLeft = ColorDialog1.Color
            Pic_ColorLeft.BackColor = _GP.HeaderColorLeft
        End If
    End Sub

    Private Sub Pic_ColorRight_Click(sender As System.Object, e As System.EventArgs) Handles Pic_ColorRight.Click
        ColorDialog1.Color = _GP.HeaderColorRight
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _GP.HeaderColorRight = ColorDialog1.Color
            Pic_ColorRight.BackColor = _GP.HeaderColorRight
        End If
    End Sub

    Private Sub txt_Font_Click(sender As System.Object, e As System.EventArgs) Handles txt_Font.Click
        FontDialog1.Font = _GP.HeadFont
        If FontDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _GP.HeadFont = FontDialog1.Font
            txt_Font.Font = _GP.HeadFont
            txt_Font.Text = _GP.HeadFont.Name
        End If
    End Sub
    Private Sub hlpInitEnums()
        ' The combo box is filled in both constructors before any panel is bound, so its items
        ' exist when the binding source attaches.
        TS_CodeDom.BindEnumToListControl(GetType(TS_GroupPanel.BorderStyles), cboBorderStyle)
    End Sub


    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        hlpInitEnums()
    End Sub
    Public Sub New(ByVal _BC As TS_GroupPanel)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        hlpInitEnums()
        ' Assigning through the property rather than the field fills the previews and bindings.
        Me.SelectetObject = _BC
    End Sub
End Class
