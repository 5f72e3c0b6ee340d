' A user control that wraps a RichTextBox with a toolbar and menu items for clipboard, undo/redo,
' font, colour and alignment editing. Text and RTF give raw access to the box, while Value is the
' data-binding property and returns or accepts RTF or plain text depending on AllowRTF. SetMenu is
' the shared refresh routine: selection changes, alignment clicks, AllowRTF changes and the menu
' opening all call it to show, enable and check the commands. Box events are re-raised as
' RTF_TextChanged, RTF_DoubleClick and RTF_LinkClicked. Setting UseVBCodeFormatter to True
' attaches a VBSourceformat to the box.
Option Strict On
Option Explicit On

Imports System.ComponentModel

''' <summary>
''' Makes Value the property the designer binds to by default, so bound data flows through the Value
''' getter and setter rather than Text.
''' </summary>
<DefaultBindingProperty("Value")> _
Public Class TS_RTF_Textmanager_old
    Public InForm As Boolean
    Public Event RTF_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event RTF_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event RTF_LinkClicked(ByVal sender As Object, ByVal e As LinkClickedEventArgs)
    Public Event TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public TimeFormatType As Integer = 1

    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, _
       ByVal e As System.ComponentModel.CancelEventArgs)
        SetMenu()
    End Sub

    Private _VBSource As VBSourceformat

    ''' <summary>
    ''' The getter reports False until a VBSourceformat exists. The setter creates one only the
    ''' first time True is set, and later True or False values just toggle UseVBFormat on that
    ''' instance, so the object is never discarded.
    ''' </summary>
    Public Property UseVBCodeFormatter() As Boolean
        Get
            If _VBSource IsNot Nothing Then
                Return _VBSource.UseVBFormat
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                If _VBSource Is Nothing Then
                    _VBSource = New VBSourceformat(_RTF_Box, 4)
                End If
            Else
            End If
            If _VBSource IsNot Nothing Then
                _VBSource.UseVBFormat = value
            End If
        End Set
    End Property



    ''' <summary>
    ''' Unformatierter Text!!!
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return RTF_Box.Text
        End Get
        Set(ByVal value As String)
            RTF_Box.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Formatierter Text
    ''' </summary>
    Public Property RTF() As String
        Get
            Return RTF_Box.Rtf
        End Get
        Set(ByVal value As String)
            ' If the box rejects the string as RTF, it is shown as plain text instead of throwing
            ' to the caller.
            Try
                RTF_Box.Rtf = value
            Catch ex As Exception
                RTF_Box.Text = value
            End Try
        End Set
    End Property

    Public Property RTF_Box() As System.Windows.Forms.RichTextBox
        Get
            Return _RTF_Box
        End Get
        Set(ByVal value As System.Windows.Forms.RichTextBox)
            _RTF_Box = value
        End Set
    End Property

    Private Sub RTF_Box_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _RTF_Box.DoubleClick
        RaiseEvent RTF_DoubleClick(sender, e)
    End Sub

    Private Sub _RTF_Box_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles _RTF_Box.LinkClicked
        RaiseEvent RTF_LinkClicked(sender, e)
    End Sub

    ''' <summary>
    ''' Each caret move or selection change refreshes which commands are enabled and checked;
    ''' failures are logged rather than raised from the event.
    ''' </summary>
    Private Sub RTF_Box_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _RTF_Box.SelectionChanged
        Try
            SetMenu()
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Passes Me as sender, whereas the double-click and link-click handlers forward the inner
    ''' RichTextBox as sender.
    ''' </summary>
    Private Sub RTF_Box_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _RTF_Box.TextChanged
        Try
            RaiseEvent RTF_TextChanged(Me, e)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Text für binding
    ''' </summary>
    Public Property Value() As String

        Get
            ' With bindings, only the binding on "Value" decides the result; without any, the box
            ' content is returned directly, as RTF when _AllowRTF is set and as plain text
            ' otherwise.
            Try
                If Me.DataBindings.Count > 0 Then
                    For Each db As System.Windows.Forms.Binding In Me.DataBindings
                        If db.PropertyName = "Value" Then
                            ' If the binding source is not a BindingSource, the cast throws and
                            ' the Catch below returns the box content as if unbound.
                            Dim bs As BindingSource = DirectCast(db.DataSource, BindingSource)
                            Dim v As Object = bs.Current

                            ' When the bound source has no current item, "" is returned whatever
                            ' the box shows.
                            If v Is Nothing Then
                                Return ""
                            End If
                            If _AllowRTF Then
                                Return RTF_Box.Rtf
                            End If
                            Return RTF_Box.Text
                        End If
                    Next
                Else
                    If _AllowRTF Then
                        Return RTF_Box.Rtf
                    End If
                    Return RTF_Box.Text
                End If
            Catch ex As Exception
                If _AllowRTF Then
                    Return RTF_Box.Rtf
                End If
                Return RTF_Box.Text
            End Try
            ' Reached only when bindings exist but none of them targets Value.
            Return RTF_Box.Text
        End Get
        Set(ByVal value As String)
            Try
                ' Nothing clears the box. With _AllowRTF, only strings starting with the RTF
                ' header (case-insensitive) are loaded as RTF: "{\RTF1\ansi...}" becomes formatted
                ' content, while "Hello" is set as plain text. With _AllowRTF off, everything is
                ' loaded as plain text.
                If value IsNot Nothing Then
                    If _AllowRTF Then
                        If value.ToLower.StartsWith("{\rtf1") Then
                            Try
                                RTF_Box.Rtf = value
                            Catch ex As Exception
                                RTF_Box.Text = value
                            End Try
                        Else
                            RTF_Box.Text = value
                        End If
                    Else
                        RTF_Box.Text = value
                    End If
                Else
                    RTF_Box.Text = ""
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property
    Private _AllowRTF As Boolean = True

    ''' <summary>
    ''' Changes both how Value reads and writes content and which formatting buttons SetMenu shows;
    ''' the setter calls SetMenu so the toolbar matches at once.
    ''' </summary>
    Public Overridable Property AllowRTF() As Boolean
        Get
            Return _AllowRTF
        End Get
        Set(ByVal value As Boolean)
            _AllowRTF = value
            SetMenu()
        End Set
    End Property

    Private _ShowStrip As Boolean = True

    Public Property ShowStrip() As Boolean
        Get
            Return _ShowStrip
        End Get
        Set(ByVal value As Boolean)
            ' Only the toolbar is hidden; the context-menu commands are unaffected.
            _ShowStrip = value
            ToolStrip1.Visible = value
        End Set
    End Property

    Private _ReadOnly As Boolean = False

    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal value As Boolean)
            _ReadOnly = value
            ' Mirrors the flag onto the box so the stored value and the box's editability stay in
            ' step.
            RTF_Box.ReadOnly = value
        End Set
    End Property


    ''' <summary>
    ''' WithEvents lets FontDialog_Apply handle the dialog's Apply button. Both dialogs are created
    ''' on first use and then reused.
    ''' </summary>
    Private WithEvents FontDialog As System.Windows.Forms.FontDialog
    Private ColorDialog As System.Windows.Forms.ColorDialog

    Private Sub Font_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Font_ToolStripButton.Click
        If FontDialog Is Nothing Then
            FontDialog = New System.Windows.Forms.FontDialog
        End If
        With FontDialog
            ' Seeds the dialog with the current selection's font and colour so OK without changes
            ' leaves the formatting as it was.
            .Font = RTF_Box.SelectionFont
            .Color = RTF_Box.SelectionColor
            .ShowColor = True
            ' With Apply shown, FontDialog_Apply can format the selection while the dialog stays
            ' open; OK applies the final choice again.
            .ShowApply = True
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                RTF_Box.SelectionFont = .Font
                RTF_Box.SelectionColor = .Color
            End If
        End With
    End Sub

    Private Sub FontDialog_Apply(ByVal sender As Object, ByVal e As EventArgs) Handles FontDialog.Apply
        RTF_Box.SelectionFont = FontDialog.Font
        RTF_Box.SelectionColor = FontDialog.Color
    End Sub

    Private Sub ForeColor_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ForeColor_ToolStripButton.Click
        If ColorDialog Is Nothing Then
            ColorDialog = New System.Windows.Forms.ColorDialog
        End If
        With ColorDialog
            .Color = RTF_Box.SelectionColor
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                RTF_Box.SelectionColor = .Color

            End If
        End With
    End Sub

    ''' <summary>
    ''' SetMenu runs after each alignment change so exactly the matching alignment button shows as
    ''' checked.
    ''' </summary>
    Private Sub Alignment_Left_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Alignment_Left_ToolStripButton.Click
        RTF_Box.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Left
        SetMenu()
    End Sub

    Private Sub Alignment_Center_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Alignment_Center_ToolStripButton.Click
        RTF_Box.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Center
        SetMenu()
    End Sub

    Private Sub Alignment_Right_ToolStripButtonToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Alignment_Right_ToolStripButtonToolStripButton.Click
        RTF_Box.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Right
        SetMenu()
    End Sub

    ''' <summary>
    ''' One handler serves both the context-menu item and the toolbar button; the same pattern is
    ''' used for paste and copy.
    ''' </summary>
    Private Sub AusschneidenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AusschneidenToolStripMenuItem.Click, _
        CutToolStripButton.Click
        RTF_Box.Cut()
    End Sub

    Private Sub EinfügenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EinfügenToolStripMenuItem.Click, _
        PasteToolStripButton.Click
        RTF_Box.Paste()
    End Sub

    Private Sub KopierenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopierenToolStripMenuItem.Click, _
        CopyToolStripButton.Click
        RTF_Box.Copy()
    End Sub

    ''' <summary>
    ''' The visibility lines before On Error run normally, so an exception there propagates to the
    ''' caller, as in the selection-change handler, which logs it.
    ''' </summary>
    Public Sub SetMenu()
        Alignment_Left_ToolStripButton.Visible = AllowRTF
        Alignment_Center_ToolStripButton.Visible = AllowRTF
        Alignment_Right_ToolStripButtonToolStripButton.Visible = AllowRTF
        ToolStripSeparator2.Visible = AllowRTF
        ToolStripSeparator3.Visible = AllowRTF
        Font_ToolStripButton.Visible = AllowRTF
        ForeColor_ToolStripButton.Visible = AllowRTF


        ' From here on, a failing statement is skipped and the next one runs, so a clipboard or
        ' selection error leaves only that command's state unchanged.
        On Error Resume Next
        ' Copy and cut are disabled, and Delete is hidden rather than disabled, when nothing is
        ' selected.
        If RTF_Box.SelectedText.Length > 0 Then
            KopierenToolStripMenuItem.Enabled = True
            AusschneidenToolStripMenuItem.Enabled = True
            CopyToolStripButton.Enabled = True
            CutToolStripButton.Enabled = True
            Delete_ToolStripMenuItem.Visible = True
        Else
            KopierenToolStripMenuItem.Enabled = False
            AusschneidenToolStripMenuItem.Enabled = False
            CopyToolStripButton.Enabled = False
            CutToolStripButton.Enabled = False
            Delete_ToolStripMenuItem.Visible = False
        End If
        ' Paste is offered only for clipboard text, so image-only clipboard content leaves both
        ' paste commands disabled.
        If Clipboard.ContainsText Then
            PasteToolStripButton.Enabled = True
            EinfügenToolStripMenuItem.Enabled = True
        Else
            PasteToolStripButton.Enabled = False
            EinfügenToolStripMenuItem.Enabled = False
        End If
        UnDO_ToolStripMenuItem.Enabled = RTF_Box.CanUndo
        ReDo_ToolStripMenuItem.Enabled = RTF_Box.CanRedo

        ' Each button is checked when the selection alignment equals its own value.
        Alignment_Left_ToolStripButton.Checked = RTF_Box.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Alignment_Center_ToolStripButton.Checked = RTF_Box.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Center
        Alignment_Right_ToolStripButtonToolStripButton.Checked = RTF_Box.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Right
    End Sub

    Private Sub UnDO_ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnDO_ToolStripMenuItem.Click
        RTF_Box.Undo()
    End Sub

    Private Sub ReDo_ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReDo_ToolStripMenuItem.Click
        RTF_Box.Redo()
    End Sub

    Private Sub Delete_ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Delete_ToolStripMenuItem.Click
        ' Deletes by replacing the selection with an empty string; with no selection, nothing is
        ' removed.
        RTF_Box.SelectedText = ""
    End Sub


    Private Sub TS_RTF_Textmanager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Copies the control's Font to the box at load, so a font set on the control in the
        ' designer applies to the text.
        RTF_Box.Font = Font
    End Sub

End Class
