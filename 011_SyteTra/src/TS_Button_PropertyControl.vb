' Edits one TS_Button through a property panel. Assigning SelectetObject shows the button's fore
' color and font, refills the action list from Form_Edit_ControlV5.ActionItemList and rebinds
' TS_ButtonBindingSource to the button. The color and font dialogs write the chosen value straight
' onto the button, and choosing an action sets its Functionname. The _Loading flag is raised only
' during assignment, so that reload does not also overwrite the button text.
Imports System.ComponentModel
Imports SyteTra.Code

<ToolboxItem(False)>
Public Class TS_Button_PropertyControl

    Private _Button As TS_Button
    ''' <summary>
    ''' True only while SelectetObject is being assigned, so change events raised by the reload do
    ''' not rename the button.
    ''' </summary>
    Private _Loading As Boolean

    Public Property SelectetObject As TS_Button
        Get
            Return _Button
        End Get
        Set(ByVal value As TS_Button)
            _Loading = True
            _Button = value
            pic_ForeColor.BackColor = _Button.ForeColor
            TextBox1.Text = _Button.Font.Name
            TextBox1.Font = _Button.Font
            icbo_Action.Items.Clear()
            For i As Integer = 0 To Form_Edit_ControlV5.ActionItemList.Count - 1
                icbo_Action.Items.Add(Form_Edit_ControlV5.ActionItemList.Item(i))
            Next
            TS_ButtonBindingSource.DataSource = value
            ' False because only the bound values changed, not the bound type's property list.
            TS_ButtonBindingSource.ResetBindings(False)
            _Loading = False
        End Set
    End Property

    Private Sub hlpInitEnums()
        TS_CodeDom.BindEnumToListControl(GetType(TS_Button.enClickOnceMode), Me.cbo_ClickOnce)
    End Sub

    Public Sub New(pButton As TS_Button)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        hlpInitEnums()
        ' The parameterless constructor skips this step, so that panel stays unbound until
        ' SelectetObject is assigned.
        SelectetObject = pButton
    End Sub

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        hlpInitEnums()
    End Sub

    Private Sub pic_BGColor_Click(sender As Object, e As EventArgs) Handles pic_BGColor.Click
        Me.ColorDialog1.Color = Me._Button.BackColor
        If Me.ColorDialog1.ShowDialog = DialogResult.OK Then
            _Button.BackColor = ColorDialog1.Color
        End If
    End Sub

    Private Sub pic_ForeColor_Click(sender As Object, e As EventArgs) Handles pic_ForeColor.Click
        Me.ColorDialog1.Color = Me._Button.ForeColor
        If Me.ColorDialog1.ShowDialog = DialogResult.OK Then
            _Button.ForeColor = ColorDialog1.Color
            pic_ForeColor.BackColor = _Button.ForeColor
        End If
    End Sub

    Private Sub TextBox1_Click(sender As Object, e As EventArgs) Handles TextBox1.Click
        Me.FontDialog1.Font = Me._Button.Font
        If Me.FontDialog1.ShowDialog = DialogResult.OK Then
            _Button.Font = Me.FontDialog1.Font
            TextBox1.Font = _Button.Font
            TextBox1.Text = _Button.Font.Name
        End If
    End Sub

    Private Sub icbo_Action_SelectedValueChanged(sender As Object, e As EventArgs) Handles icbo_Action.SelectedValueChanged
        _Button.Functionname = icbo_Action.Text
        ' Functionname is always updated, but the text follows the chosen action only for a user's
        ' pick, not during loading.
        If Not _Loading Then _Button.Text = _Button.Functionname
    End Sub

End Class
