' Hosts a WPF RichTextBox (RichTextBox1) and exposes its document as plain text through Text and
' as RTF through RTF, each using a TextRange that spans the whole document. Setting Text replaces
' the contents, then applies the current culture's language, the control's font family, normal
' style and weight, and a fixed font size to the whole range. Every TextChanged event runs
' CheckHyperlinks, which gathers hyperlinks through the recursive FindHperlinks and clears the
' NavigateUri of any hyperlink whose host check throws.
Option Explicit On
Option Strict On
Option Infer On

Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Navigation

Partial Public Class WPF_RichTextBox
    Inherits UserControl


    Public Sub New()
        InitializeComponent()

    End Sub

    Public Delegate Sub DEL_Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
    Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
    End Sub

    ''' <summary>
    ''' The getter returns 0 and the setter ignores the value.
    ''' </summary>
    Public Property MaxLength() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    Public Property Text() As String
        Get
            ' ContentStart to ContentEnd covers the whole FlowDocument, so the text of every block
            ' is returned.
            Dim range As New TextRange(Me.RichTextBox1.Document.ContentStart, Me.RichTextBox1.Document.ContentEnd)
            Return range.Text
        End Get
        Set(ByVal value As String)
            Dim range As New TextRange(Me.RichTextBox1.Document.ContentStart, Me.RichTextBox1.Document.ContentEnd)
            range.Text = value
            ' On an empty value, the box's font size and the document's line height are also
            ' reset.
            If value = "" Then
                Me.RichTextBox1.FontSize = 13.333333343333333
                Me.RichTextBox1.Document.LineHeight = 2
            End If
            Try
                ' WPF uses the Language property to choose the spell-check dictionary, so it is
                ' set to the current culture's name.
                range.ApplyPropertyValue(FrameworkContentElement.LanguageProperty, System.Globalization.CultureInfo.CurrentCulture.Name)
                ' A new FontFamily is built from the control's own FontFamily name, so the
                ' document text matches the control.
                range.ApplyPropertyValue(TextElement.FontFamilyProperty, New FontFamily(Me.FontFamily.ToString))
                ' These are passed as strings, which ApplyPropertyValue converts to the property's
                ' type.
                range.ApplyPropertyValue(TextElement.FontStyleProperty, "Normal")
                range.ApplyPropertyValue(TextElement.FontWeightProperty, "Normal")
                range.ApplyPropertyValue(TextElement.FontSizeProperty, 13.333333343333333)
            Catch ex As Exception
                Logging.TraceWarning("Set CurrentCulture.Name for SpellCheck", ex, Log.TraceMessage.DisplayTypes.Log_Only)
            End Try

        End Set

    End Property

    Public Property RTF() As String
        Get
            Dim range As New TextRange(Me.RichTextBox1.Document.ContentStart, Me.RichTextBox1.Document.ContentEnd)
            Dim strm As New System.IO.MemoryStream
            ' The whole document is saved as RTF into memory, and the bytes are decoded as ASCII.
            range.Save(strm, System.Windows.Forms.DataFormats.Rtf)
            Return Encoding.ASCII.GetString(strm.ToArray)
        End Get
        Set(ByVal value As String)
            Dim DataBytes As Byte() = Encoding.ASCII.GetBytes(value)
            Dim strm As New System.IO.MemoryStream(DataBytes)
            ' An empty string gives a zero-length stream, so the Text setter clears the box and
            ' resets its formatting.
            If strm.Length > 0 Then
                Dim range As New TextRange(Me.RichTextBox1.Document.ContentStart, Me.RichTextBox1.Document.ContentEnd)
                range.Load(strm, System.Windows.Forms.DataFormats.Rtf)
            Else
                Text = ""
            End If
        End Set
    End Property

    Private Sub RichTextBox1_TextChanged(sender As Object, e As Controls.TextChangedEventArgs) Handles RichTextBox1.TextChanged
        CheckHyperlinks()
    End Sub

    Public Sub CheckHyperlinks()
        ' A Static local keeps its value between calls, so a nested call made while a check is
        ' running returns at once.
        Static TODO As Boolean = False
        If TODO Then Exit Sub
        TODO = True

        Try
            ' ToList builds the full list before the loop, so changes to a hyperlink do not alter
            ' the sequence being walked.
            For Each HL In RichTextBox1.Document.Blocks.SelectMany(Function(iBlock) FindHperlinks(iBlock)).ToList

                Try
                    ' Reading Host throws for a relative URI, so the catch below handles it.
                    If HL.NavigateUri Is Nothing = False AndAlso
                        Uri.CheckHostName(HL.NavigateUri.Host) <> UriHostNameType.Unknown Then
                    End If
                Catch ex As Exception
                    Logging.TraceWarning("CheckHyperlinks.RemoveWrongHostNameUri", ex, Log.TraceMessage.DisplayTypes.Log_Only)
                    ' The hyperlink and its text stay in the document, but it no longer has a
                    ' navigation target.
                    HL.NavigateUri = Nothing
                End Try

            Next
        Catch ex As Exception
            Logging.TraceError("WPF_RichTextBox.CheckHyperlinks", "FindHperlinks", ex, Log.TraceMessage.DisplayTypes.Log_Only)
        End Try
        ' The flag is cleared after the outer catch, so a failed run does not block later checks.
        TODO = False
    End Sub

    ''' <summary>
    ''' Walks blocks recursively. Tables go through row groups, then rows, then cells, then blocks.
    ''' Lists go through items, then blocks.
    ''' </summary>
    Public Function FindHperlinks(BL As Block) As IEnumerable(Of Hyperlink)
        If TypeOf (BL) Is Table Then
            Return CType(BL, Table).RowGroups.SelectMany(Function(x) x.Rows) _
                                                        .SelectMany(Function(x) x.Cells) _
                                                        .SelectMany(Function(x) x.Blocks) _
                                                        .SelectMany(Function(iBlock) FindHperlinks(iBlock))
        ElseIf TypeOf (BL) Is Paragraph Then
            ' Only Hyperlinks that are direct children of the paragraph's Inlines are returned.
            Return CType(BL, Paragraph).Inlines.OfType(Of Hyperlink)
        ElseIf TypeOf (BL) Is System.Windows.Documents.List Then
            Return CType(BL, System.Windows.Documents.List).ListItems _
                                                         .SelectMany(Function(x) x.Blocks) _
                                                         .SelectMany(Function(iBlock) FindHperlinks(iBlock))
        ElseIf TypeOf (BL) Is Section Then
            Return CType(BL, Section).Blocks _
                                     .SelectMany(Function(iBlock) FindHperlinks(iBlock))
        Else
            ' Any other block type is logged and contributes no hyperlinks.
            Logging.TraceWarning("WPF_RichTextBox.CheckHyperlinks-->UnknownTyp:" & BL.GetType.ToString, Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
            Return New List(Of Hyperlink)
        End If
    End Function

End Class
