''' <summary>
''' Provides an editing panel for one TS_ValueSplitPanel. Assigning SelectetObject copies the
''' panel's label and value colors into swatch boxes and its fonts into preview text boxes, caps
''' NumericUpDown1 at the panel height, and points the binding source at the panel. Each click
''' handler opens a color or font dialog seeded with the current value, writes the choice back to
''' the panel on OK and refreshes its own preview. The icon button stores a chosen image file as a
''' Base64 string, and the SizeChanged handler keeps the numeric maximum matched to the panel
''' height.
''' </summary>
<System.ComponentModel.ToolboxItem(False)>
Public Class TS_ValueSplitPanel_PropertyControl
    ''' <summary>
    ''' Point size for the font previews, so large or small fonts stay readable; only family and
    ''' style come from the real font. For example, 24pt bold Arial previews as 10pt bold Arial with
    ''' the text "Arial Bold24pt".
    ''' </summary>
    Private Const cFontSize As Single = 10

    ''' <summary>
    ''' WithEvents attaches _VC_SizeChanged to whichever panel is assigned, and moves that
    ''' subscription when a new panel replaces it.
    ''' </summary>
    Private WithEvents _VC As TS_ValueSplitPanel
    Public Property SelectetObject As TS_ValueSplitPanel
        Set(value As TS_ValueSplitPanel)
            _VC = value
            With _VC
                pic_lblBGColor.BackColor = .LabelBackColor
                pic_lblForeColor.BackColor = .LabelForeColor
                With .LabelFont
                    txt_lblFont.Text = .Name & " " & .Style.ToString & .SizeInPoints.ToString & "pt"
                    txt_lblFont.Font = New Font(_VC.LabelFont.FontFamily, cFontSize, _VC.LabelFont.Style)
                End With


                pic_valBGColor.BackColor = .ValueBackColor
                pic_valForeColor.BackColor = .ValueForeColor
                With .ValueFont
                    txt_valFont.Text = .Name & " " & .Style.ToString & .SizeInPoints.ToString & "pt"
                    txt_valFont.Font = New Font(_VC.ValueFont.FontFamily, cFontSize, _VC.ValueFont.Style)
                End With

                NumericUpDown1.Maximum = .Height

                TSValueSplitPanelBindingSource.DataSource = value

                ' False tells bound controls that only values changed, so they reread them from
                ' the new data source without rebuilding property metadata.
                TSValueSplitPanelBindingSource.ResetBindings(False)
            End With
        End Set
        Get
            Return _VC
        End Get
    End Property

    Public Sub New(ByVal c As TS_ValueSplitPanel)
        InitializeComponent()
        ' The setter writes to designer-created controls, so it must run after
        ' InitializeComponent.
        SelectetObject = c

    End Sub
    ''' <summary>
    ''' _VC stays Nothing here, and every handler dereferences it, so SelectetObject must be set
    ''' before the user clicks anything.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
    Private Sub LabelBGColor_Click(sender As Object, e As EventArgs) Handles pic_lblBGColor.Click
        ' Seeding the dialog with the current color means Cancel leaves both the panel and the
        ' swatch unchanged.
        ColorDialog1.Color = _VC.LabelBackColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _VC.LabelBackColor = ColorDialog1.Color
            pic_lblBGColor.BackColor = _VC.LabelBackColor

        End If
    End Sub
    Private Sub LabelForeColor_Click(sender As Object, e As EventArgs) Handles pic_lblForeColor.Click
        ColorDialog1.Color = _VC.LabelForeColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _VC.LabelForeColor = ColorDialog1.Color
            pic_lblForeColor.BackColor = _VC.LabelForeColor

        End If

    End Sub

    Private Sub LabelFont_Click(sender As Object, e As EventArgs) Handles txt_lblFont.Click
        ' On OK the preview is rebuilt from the font the panel now holds.
        FontDialog1.Font = _VC.LabelFont
        If FontDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _VC.LabelFont = FontDialog1.Font
            With _VC.LabelFont
                txt_lblFont.Font = New Font(_VC.LabelFont.FontFamily, cFontSize, _VC.LabelFont.Style)
                txt_lblFont.Text = .Name & " " & .Style.ToString & .SizeInPoints.ToString & "pt"
            End With

        End If

    End Sub
    Private Sub ValueBGColor_Click(sender As Object, e As EventArgs) Handles pic_valBGColor.Click
        ColorDialog1.Color = _VC.ValueBackColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _VC.ValueBackColor = ColorDialog1.Color
            pic_valBGColor.BackColor = _VC.ValueBackColor

        End If

    End Sub
    Private Sub ValueForeColor_Click(sender As Object, e As EventArgs) Handles pic_valForeColor.Click
        ColorDialog1.Color = _VC.ValueForeColor
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _VC.ValueForeColor = ColorDialog1.Color
            pic_valForeColor.BackColor = _VC.ValueForeColor

        End If

    End Sub

    Private Sub ValueFont_Click(sender As Object, e As EventArgs) Handles txt_valFont.Click
        FontDialog1.Font = _VC.ValueFont
        If FontDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            _VC.ValueFont = FontDialog1.Font
            With _VC.ValueFont
                txt_valFont.Font = New Font(_VC.ValueFont.FontFamily, cFontSize, _VC.ValueFont.Style)
                txt_valFont.Text = .Name & " " & .Style.ToString & .SizeInPoints.ToString & "pt"
            End With

        End If

    End Sub

    Private Sub btnLoadIcon_Click(sender As Object, e As EventArgs) Handles btnLoadIcon.Click
        Dim od As New OpenFileDialog()
        If od.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Image.FromFile keeps the file locked until the image is disposed, and Using releases
            ' it once the Base64 string exists.
            Using img = Image.FromFile(od.FileName)

                _VC.IconBase64 = ImageHelper.GetBase64StringFromImage(img)
            End Using
        End If
    End Sub

    Private Sub _VC_SizeChanged(sender As Object, e As EventArgs) Handles _VC.SizeChanged
        ' Keeps the numeric limit equal to the panel's current height after every resize.
        NumericUpDown1.Maximum = _VC.Height

    End Sub
End Class
