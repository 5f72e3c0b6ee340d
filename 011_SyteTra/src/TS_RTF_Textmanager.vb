' Hosts a WPF rich text box (reached through RTF_Box) inside a Windows Forms user control, with a
' toolstrip and context menu for clipboard, undo, font, colour and line-height commands. Content
' enters through Value, RTF, Text and InsertTextAndSetCursor and is read back through Value, RTF
' and Text; the AllowRTF flag decides whether Value uses rich or plain text and which formatting
' buttons appear. SetMenu brings the command states in line with the current selection and
' clipboard, and runs on selection changes, on AllowRTF changes and when the context menu opens.
' The font and colour helpers convert between System.Drawing values and WPF text properties,
' scaling sizes between points and device-independent pixels by 96/72.
Imports System.ComponentModel.DefaultBindingPropertyAttribute
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

<DefaultBindingPropertyAttribute("Value")> _
Public Class TS_RTF_Textmanager
    Inherits System.Windows.Forms.UserControl

    Public InForm As Boolean

    Public TimeFormatType As Integer = 1
    ''' <summary>
    ''' Message shown in lblInfotext; setting it always paints the label red, so it serves only as a
    ''' warning line.
    ''' </summary>
    Private _Warning As String = ""
    Public Event RTF_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event RTF_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event RTF_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs)
    ''' <summary>
    ''' Declared separately from the RTF_TextChanged event; only RTF_TextChanged is raised by the
    ''' inner box's TextChanged handler below.
    ''' </summary>
    Public Event TextChanged(ByVal sender As Object, ByVal e As EventArgs)

    Dim _VBSource As VBSourceformat
    Private _AllowRTF As Boolean = True
    Private _ShowStrip As Boolean = True
    Private _ReadOnly As Boolean = False

    Public Enum InsertPositions
        Start
        SelectionStart
        [End]
    End Enum

    Public Property Warning() As String
        Get
            Return _Warning
        End Get
        Set(ByVal Value As String)
            _Warning = Value
            lblInfotext.Text = _Warning
            lblInfotext.ForeColor = System.Drawing.Color.Red
        End Set
    End Property

    ''' <summary>
    ''' Reads False and ignores writes while no VBSourceformat instance is attached to _VBSource.
    ''' </summary>
    Public Property UseVBCodeFormatter() As Boolean
        Get
            If Not _VBSource Is Nothing Then
                Return _VBSource.UseVBFormat
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Not _VBSource Is Nothing Then _VBSource.UseVBFormat = Value
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return RTF_Box.Text
        End Get
        Set(ByVal Value As String)
            RTF_Box.Text = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property RTF() As String
        Get
            Return RTF_Box.RTF
        End Get
        Set(ByVal Value As String)
            ' If the string cannot be parsed as RTF, the failure is logged as a warning and the
            ' raw string is loaded as plain text instead, so the setter does not throw on bad RTF.
            Try
                RTF_Box.RTF = Value
            Catch ex As Exception
                Logging.TraceWarning(ex)
                RTF_Box.Text = Value
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Replacing the document discards the LineHeight that the constructor and SetLineheight set on
    ''' the previous document.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Document() As FlowDocument
        Get
            Return RTF_Box.RichTextBox1.Document
        End Get
        Set(ByVal Value As FlowDocument)
            RTF_Box.RichTextBox1.Document = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SpellCheckIsEnabled() As Boolean
        Get
            Return RTF_Box.RichTextBox1.SpellCheck.IsEnabled
        End Get
        Set(ByVal Value As Boolean)
            RTF_Box.RichTextBox1.SpellCheck.IsEnabled = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property RTF_Box() As WPF_RichTextBox
        Get
            Return WpF_RichTextBox1
        End Get
        Set(ByVal Value As WPF_RichTextBox)
            WpF_RichTextBox1 = Value
        End Set
    End Property

    Public Sub AppendText(ByVal Text As String)
        RTF_Box.RichTextBox1.AppendText(Text)
    End Sub

    ''' <summary>
    ''' Inserts RunText at the start, at the caret or at the end, tags the inserted range with a
    ''' language and moves the caret past it; LanguageName defaults to the current culture name when
    ''' null or empty.
    ''' </summary>
    Public Sub InsertTextAndSetCursor(ByVal RunText As String, ByVal InsertPosistion As InsertPositions, ByVal NewLine As Boolean, Optional LanguageName As String = "")
        Try

            If String.IsNullOrEmpty(LanguageName) Then
                LanguageName = CultureInfo.CurrentCulture.Name
            End If
            Select Case InsertPosistion
                Case InsertPositions.SelectionStart

                    ' A zero-length range at the caret; setting its Text puts RunText there, and
                    ' the range then spans the inserted text, so .End lies just after it.
                    With New System.Windows.Documents.TextRange(Me.RTF_Box.RichTextBox1.Selection.Start, Me.RTF_Box.RichTextBox1.Selection.Start)
                        .Text = RunText
                        ' The test reads the control's existing Text rather than RunText, so a
                        ' break is added only when the box already holds non-blank text; in this
                        ' case it goes at the document end, not at the insertion point.
                        If Text.Trim.Length > 0 And NewLine Then Me.RTF_Box.RichTextBox1.Document.ContentEnd.InsertParagraphBreak()
                        Me.RTF_Box.RichTextBox1.Selection.Select(.End, .End)
                        .ApplyPropertyValue(Windows.FrameworkContentElement.LanguageProperty, LanguageName)
                    End With

                Case InsertPositions.End
                    ' The break is added before the text, so RunText begins a new paragraph after
                    ' existing non-blank content.
                    If Text.Trim.Length > 0 And NewLine Then Me.RTF_Box.RichTextBox1.Document.ContentEnd.InsertParagraphBreak()
                    With New System.Windows.Documents.TextRange(Me.RTF_Box.RichTextBox1.Document.ContentEnd, Me.RTF_Box.RichTextBox1.Document.ContentEnd)
                        .Text = RunText
                        .ApplyPropertyValue(Windows.FrameworkContentElement.LanguageProperty, LanguageName)
                    End With
                    Me.RTF_Box.RichTextBox1.Selection.Select(Me.RTF_Box.RichTextBox1.Document.ContentEnd, Me.RTF_Box.RichTextBox1.Document.ContentEnd)

                Case InsertPositions.Start
                    ' The break at ContentStart is added before RunText is placed there,
                    ' separating the new text from the old content.
                    If Text.Trim.Length > 0 And NewLine Then Me.RTF_Box.RichTextBox1.Document.ContentStart.InsertParagraphBreak()
                    With New System.Windows.Documents.TextRange(Me.RTF_Box.RichTextBox1.Document.ContentStart, Me.RTF_Box.RichTextBox1.Document.ContentStart)
                        .Text = RunText
                        .ApplyPropertyValue(Windows.FrameworkContentElement.LanguageProperty, LanguageName)
                        Me.RTF_Box.RichTextBox1.Selection.Select(.End, .End)
                    End With
            End Select
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub RTF_Box_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent RTF_DoubleClick(sender, e)
    End Sub

    Private Sub _RTF_Box_LinkClicked(sender As Object, e As System.Windows.Forms.LinkClickedEventArgs)
        RaiseEvent RTF_LinkClicked(sender, e)
    End Sub

    Private Sub RTF_Box_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            SetMenu()
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Re-raised with this control as sender, while the double-click and link-click events pass the
    ''' inner sender through unchanged.
    ''' </summary>
    Private Sub RTF_Box_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            RaiseEvent RTF_TextChanged(Me, e)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' With a data binding on "Value", the getter returns "" when the BindingSource has no current
    ''' item; otherwise, and without bindings, it returns RTF or plain text depending on AllowRTF.
    ''' </summary>
    Public Property Value() As String
        Get
            Try
                If (Me.DataBindings.Count > 0) Then
                    Dim DB As System.Windows.Forms.Binding
                    For Each DB In Me.DataBindings
                        If DB.PropertyName = "Value" Then
                            Dim BS As System.Windows.Forms.BindingSource
                            ' Assumes the binding's source is a BindingSource; any other source
                            ' makes this assignment throw, and the Catch below then returns
                            ' content by AllowRTF.
                            BS = DB.DataSource
                            Dim L As Object = BS.Current
                            If L Is Nothing Then
                                Return ""
                            Else
                                If Me._AllowRTF Then
                                    Return RTF_Box.RTF
                                Else
                                    Return RTF_Box.Text
                                End If
                            End If
                        End If
                    Next
                Else
                    If Me._AllowRTF Then
                        Return RTF_Box.RTF
                    Else
                        Return RTF_Box.Text
                    End If
                End If
            Catch ex As Exception
                If Me._AllowRTF Then
                    Return RTF_Box.RTF
                Else
                    Return RTF_Box.Text
                End If
            End Try
            ' Reached only when bindings exist but none targets "Value".
            Return RTF_Box.Text
        End Get
        Set(ByVal Value As String)
            Try
                ' Null clears the box; rich text is attempted only when AllowRTF is set and the
                ' value starts with "{\rtf1" in any letter case; everything else is loaded as
                ' plain text.
                If Not Value Is Nothing Then
                    If Me._AllowRTF Then
                        If Value.ToLower.StartsWith("{\rtf1") Then
                            Try

                                Me.RTF_Box.RTF = Value
                            Catch ex As Exception
                                'Possible Errors like
                                'System.ArgumentException: Das Format des ausgeschnittenen Textes ist nicht gültig. Nur RTF-Text kann im RTF-Format ausgeschnitten werden."
                                ' Konvertiere daher als normalen Text..
                                Me.RTF_Box.Text = Value
                            End Try
                        Else
                            Me.RTF_Box.Text = Value
                        End If
                    Else
                        Me.RTF_Box.Text = Value
                    End If
                Else
                    Me.RTF_Box.Text = ""
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Overridable Property AllowRTF() As Boolean
        Get
            Return _AllowRTF
        End Get
        Set(ByVal Value As Boolean)
            ' SetMenu runs right away so the font and colour buttons show or hide with the new
            ' setting.
            _AllowRTF = Value
            Me.SetMenu()
        End Set
    End Property

    Public Property ShowStrip() As Boolean
        Get
            Return _ShowStrip
        End Get
        Set(ByVal Value As Boolean)
            _ShowStrip = Value
            Me.ToolStrip1.Visible = Value
        End Set
    End Property

    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            _ReadOnly = Value
            Me.RTF_Box.RichTextBox1.IsReadOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' Created on first use and then reused, so the WithEvents Apply handler stays attached across
    ''' openings.
    ''' </summary>
    Private WithEvents FontDialog As FontDialog
    Private Sub Font_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Font_ToolStripButton.Click
        Dim TR As System.Windows.Documents.TextRange
        If Me.FontDialog Is Nothing Then Me.FontDialog = New FontDialog
        With Me.FontDialog
            ' Captured before the dialog opens; OK applies to this range, while Apply builds a new
            ' range from whatever is selected at that moment.
            TR = New System.Windows.Documents.TextRange(RTF_Box.RichTextBox1.Selection.Start, RTF_Box.RichTextBox1.Selection.End)

            .ShowEffects = True
            .Color = Get_TextRangeForeColor(TR)
            ' Null when the selection mixes fonts, in which case the dialog keeps its previous
            ' font.
            Dim Font = Get_TextRangeFont(TR)
            If Not Font Is Nothing Then .Font = Font
            .ShowColor = True
            ' Apply lets the user preview changes on the selection without closing the dialog.
            .ShowApply = True

            If (.ShowDialog = Windows.Forms.DialogResult.OK) Then
                Set_TextRangeFont(TR, .Font)
                Set_TextRangeForeColor(TR, .Color)
            End If
        End With
    End Sub

    Private Sub FontDialog_Apply(ByVal sender As Object, ByVal e As System.EventArgs) Handles FontDialog.Apply
        Dim TR As New System.Windows.Documents.TextRange(RTF_Box.RichTextBox1.Selection.Start, RTF_Box.RichTextBox1.Selection.End)
        Set_TextRangeFont(TR, CType(sender, FontDialog).Font)
        Set_TextRangeForeColor(TR, CType(sender, FontDialog).Color)
    End Sub

    ''' <summary>
    ''' Copies family, italic, bold and size from a System.Drawing font to the range; underline and
    ''' strikeout are not transferred.
    ''' </summary>
    Public Sub Set_TextRangeFont(ByVal TextRange As System.Windows.Documents.TextRange, ByVal Font As System.Drawing.Font)
        Try
            TextRange.ApplyPropertyValue(TextElement.FontFamilyProperty, New System.Windows.Media.FontFamily(Font.FontFamily.Name))
            TextRange.ApplyPropertyValue(TextElement.FontStyleProperty, IIf(Font.Italic, "Italic", "Normal"))
            TextRange.ApplyPropertyValue(TextElement.FontWeightProperty, IIf(Font.Bold, "Bold", "Normal"))

            ' Points are rounded to whole numbers and scaled to WPF pixels: 12 pt gives 12 × 96/72
            ' = 16; 10.5 pt rounds to 10 (Math.Round rounds halves to even) and gives about 13.33.
            Dim Font_Size As Double = Math.Round(Font.Size)
            Font_Size = (Font_Size * (96 / 72)) + 0.00000001
            TextRange.ApplyPropertyValue(TextElement.FontSizeProperty, Font_Size)

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Public Sub Set_TextRangeForeColor(ByVal TextRange As System.Windows.Documents.TextRange, ByVal Color As System.Drawing.Color)
        Try
            TextRange.ApplyPropertyValue(TextElement.ForegroundProperty, New SolidColorBrush(System.Windows.Media.Color.FromArgb(Color.A, Color.R, Color.G, Color.B)))
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Public Function Get_TextRangeForeColor(ByVal TextRange As System.Windows.Documents.TextRange) As System.Drawing.Color
        Try
            ' WPF returns DependencyProperty.UnsetValue when the range has mixed foregrounds, so
            ' such ranges, like non-solid brushes, report Black.
            Dim O As Object = TextRange.GetPropertyValue(TextElement.ForegroundProperty)
            If TypeOf (O) Is SolidColorBrush Then
                Return System.Drawing.Color.FromArgb(CType(O, SolidColorBrush).Color.A, CType(O, SolidColorBrush).Color.R, CType(O, SolidColorBrush).Color.G, CType(O, SolidColorBrush).Color.B)
            End If
            Return System.Drawing.Color.Black
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Function

    Public Function Get_TextRangeFont(ByVal TextRange As System.Windows.Documents.TextRange) As System.Drawing.Font
        Try

            Dim Family As Object = TextRange.GetPropertyValue(TextElement.FontFamilyProperty)
            ' Pixel sizes are turned back into points: 16 / (96/72) = 12.
            Dim Fsize As Object = TextRange.GetPropertyValue(TextElement.FontSizeProperty)
            If TypeOf (Fsize) Is Double Then
                Fsize = Fsize / (96 / 72)
            End If
            Dim Fstyle As Object = TextRange.GetPropertyValue(TextElement.FontStyleProperty)
            Dim Fweight As Object = TextRange.GetPropertyValue(TextElement.FontWeightProperty)

            ' Each value must have its concrete type; a mixed selection yields UnsetValue for that
            ' property, so the method returns Nothing rather than a partial font.
            If Not TypeOf (Family) Is System.Windows.Media.FontFamily Then Return Nothing
            If Not TypeOf (Fsize) Is Double Then Return Nothing
            If Not TypeOf (Fstyle) Is FontStyle Then Return Nothing
            If Not TypeOf (Fweight) Is FontWeight Then Return Nothing
            Dim Fostyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
            ' Only exact "Italic" and "Bold" map; Oblique or weights such as SemiBold fall back to
            ' regular.
            If Fstyle.ToString = "Italic" Then Fostyle = Fostyle Or System.Drawing.FontStyle.Italic
            If Fweight.ToString = "Bold" Then Fostyle = Fostyle Or System.Drawing.FontStyle.Bold

            Return New System.Drawing.Font(Family.ToString, CSng(Fsize), Fostyle)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return Nothing
    End Function

    Private Sub ForeColor_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ForeColor_ToolStripButton.Click
        ' A new colour dialog each time, preset from the selection's current foreground.
        Dim dlg As ColorDialog = New ColorDialog()
        With dlg

            Dim TR As New System.Windows.Documents.TextRange(RTF_Box.RichTextBox1.Selection.Start, RTF_Box.RichTextBox1.Selection.End)
            .Color = Get_TextRangeForeColor(TR)
            If .ShowDialog() = DialogResult.OK Then
                Set_TextRangeForeColor(TR, .Color)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Each of these handlers serves both the context-menu item and the matching toolstrip button.
    ''' </summary>
    Private Sub AusschneidenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AusschneidenToolStripMenuItem.Click, CutToolStripButton.Click
        RTF_Box.RichTextBox1.Cut()
    End Sub
    Private Sub EinfügenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EinfügenToolStripMenuItem.Click, PasteToolStripButton.Click
        RTF_Box.RichTextBox1.Paste()
    End Sub
    Private Sub KopierenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopierenToolStripMenuItem.Click, CopyToolStripButton.Click
        RTF_Box.RichTextBox1.Copy()
    End Sub
    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        SetMenu()
    End Sub
    Public Sub SetMenu()
        ' Alignment buttons are hidden every time, and the font and colour controls follow
        ' AllowRTF.
        Me.Alignment_Left_ToolStripButton.Visible = False
        Me.Alignment_Center_ToolStripButton.Visible = False
        Me.Alignment_Right_ToolStripButtonToolStripButton.Visible = False
        ToolStripSeparator2.Visible = Me.AllowRTF
        ToolStripSeparator3.Visible = Me.AllowRTF
        Font_ToolStripButton.Visible = Me.AllowRTF
        ForeColor_ToolStripButton.Visible = Me.AllowRTF
        cboLineHeight.Visible = True

        ' From here on, a failing selection or clipboard check skips that statement and the
        ' remaining states are still updated.
        On Error Resume Next
        ' Copy and cut are enabled, and Delete shown, only when the selection holds text.
        If Me.RTF_Box.RichTextBox1.Selection.Text.Length > 0 Then
            Me.KopierenToolStripMenuItem.Enabled = True
            Me.AusschneidenToolStripMenuItem.Enabled = True
            CopyToolStripButton.Enabled = True
            CutToolStripButton.Enabled = True
            Delete_ToolStripMenuItem.Visible = True
        Else
            Me.KopierenToolStripMenuItem.Enabled = False
            Me.AusschneidenToolStripMenuItem.Enabled = False
            CopyToolStripButton.Enabled = False
            CutToolStripButton.Enabled = False
            Delete_ToolStripMenuItem.Visible = False
        End If
        ' Paste is enabled only while the clipboard holds text.
        If System.Windows.Forms.Clipboard.ContainsText Then
            PasteToolStripButton.Enabled = True
            EinfügenToolStripMenuItem.Enabled = True
        Else
            PasteToolStripButton.Enabled = False
            EinfügenToolStripMenuItem.Enabled = False
        End If
        UnDO_ToolStripMenuItem.Enabled = Me.RTF_Box.RichTextBox1.CanUndo
        ReDo_ToolStripMenuItem.Enabled = Me.RTF_Box.RichTextBox1.CanRedo
    End Sub


    Private Sub UnDO_ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnDO_ToolStripMenuItem.Click
        RTF_Box.RichTextBox1.Undo()
    End Sub

    Private Sub ReDo_ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReDo_ToolStripMenuItem.Click
        RTF_Box.RichTextBox1.Redo()
    End Sub

    Private Sub Delete_ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Delete_ToolStripMenuItem.Click
        ' Clearing the selection's text removes the selected content.
        RTF_Box.RichTextBox1.Selection.Text = ""
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first because RTF_Box returns the designer-created box that the
    ''' handlers are attached to.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        AddHandler RTF_Box.RichTextBox1.TextChanged, AddressOf RTF_Box_TextChanged
        AddHandler RTF_Box.RichTextBox1.SelectionChanged, AddressOf RTF_Box_SelectionChanged
        ' If "2" is one of the combo items, selecting it raises SelectedIndexChanged, which
        ' replaces this 2.0 with PointToPixel(2) = 2.7 (2 × 96/72 ≈ 2.667, rounded to one
        ' decimal).
        RTF_Box.RichTextBox1.Document.LineHeight = 2.0
        Me.cboLineHeight.SelectedItem = "2"
    End Sub


    ''' <summary>
    ''' Converts points to WPF pixels at one decimal place: 12 gives 16.0 and 10 gives 13.3.
    ''' </summary>
    Public Shared Function PointToPixel(ByVal Size As Double) As Double 'FontSizes from RTF->TextRange
        Try
            Return Math.Round((Size * (96 / 72)) + 0.00000001, 1)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return Double.NaN
    End Function
    ''' <summary>
    ''' The stacking strategy is set first; the point size is then converted and becomes the
    ''' document's line height.
    ''' </summary>
    Public Sub SetLineheight(ByVal SizePT As Double, ByVal LineStackingStrategy As System.Windows.LineStackingStrategy)
        Try
            Me.Document.LineStackingStrategy = LineStackingStrategy
            Dim Size As Double = PointToPixel(SizePT)
            Me.Document.LineHeight = Size
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    Private Sub cboLineHeight_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboLineHeight.SelectedIndexChanged
        ' The selected item is read as a number of points and applied with MaxHeight stacking.
        SetLineheight(CDbl(Me.cboLineHeight.SelectedItem), System.Windows.LineStackingStrategy.MaxHeight)
    End Sub
    Private Sub cboLineHeight_VisibleChanged(sender As Object, e As EventArgs) Handles cboLineHeight.VisibleChanged
        ' Keeps the caption's visibility in step with the combo box.
        Me.lblLineHeight.Visible = Me.cboLineHeight.Visible
    End Sub

    Private Sub TS_RTF_Textmanager_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

End Class
