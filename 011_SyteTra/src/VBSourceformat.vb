' Applies Visual Basic syntax coloring and keyword-driven indentation to a RichTextBox it is
' handed. CleanIndent trims every line. IndentCode then finds block keywords and comments by
' regex, sorts them by position, and rewrites each line with leading spaces whose depth comes from
' GetIndent. FormatRTF rebuilds the whole control content as RTF, wrapping keywords, string
' literals and comments in color switches from its own color table. DoFormatNow runs these three
' steps in that order, the KeyUp handler runs subsets of them, and UseVBFormat set to False turns
' off indenting, coloring and key handling.
Imports System.Text.RegularExpressions

Public Class VBSourceformat
    Implements System.IDisposable

    ''' <summary>
    ''' Declared WithEvents so that rtb_KeyUp receives the control's KeyUp events; Dispose only
    ''' drops this reference.
    ''' </summary>
    Private WithEvents rtb As RichTextBox
    Private _iStartPos As Integer
    Private _iStartLine As Integer
    ''' <summary>
    ''' Number of spaces per indentation level, never negative because the iIndent setter clamps it
    ''' to 0.
    ''' </summary>
    Private _iIndent As Integer
    ''' <summary>
    ''' False until the first IndentCode call, which then forces its start position to 0 and sets
    ''' this flag.
    ''' </summary>
    Private _bFormatInit As Boolean

    Private Const cRegKeywords As String = "AddHandler|AddressOf|AndAlso|Alias|And|Ansi|As|Assembly|Auto|Boolean|ByRef|Byte|ByVal|Call|Case|Catch|CBool|CByte|CChar|CDate|CDec|CDbl|Char|CInt|Class|CLng|CObj|Const|CShort|CSng|CStr|CType|Date|Decimal|Declare|Default|Delegate|Dim|DirectCast|Do|Double|Each|Else|End|Enum|Erase|Error|Event|Exit|False|Finally|For|Friend|Function|Get|GetType|Global|GoSub|GoTo|Handles|If|Implements|Imports|In|Inherits|Integer|Interface|Is|Let|Lib|Like|Long|Loop|Me|Mod|Module|MustInherit|MustOverride|MyBase|MyClass|Namespace|Narrowing|New|Next|Not|Nothing|NotInheritable|NotOverridable|Object|On|Operator|Option|Optional|Or|OrElse|Overloads|Overridable|Overrides|ParamArray|Preserve|Private|Property|Protected|Public|RaiseEvent|ReadOnly|ReDim|REM|RemoveHandler|Resume|Return|Select|Set|Shadows|Shared|Short|Single|Static|Step|Stop|String|Structure|SyncLock|Sub|Then|Throw|To|True|Try|TryCast|TypeOf|Unicode|Until|Variant|When|While|Widening|With|WithEvents|WriteOnly|Xor"
    ''' <summary>
    ''' Two-word entries consume both words in one match, so the Sub in "End Sub" or the Case in
    ''' "Select Case" is not also counted as a block opener. ElseIf still matches because the
    ''' trailing lookahead rejects Else before a letter and the regex backtracks to the next
    ''' alternative.
    ''' </summary>
    Private Const cIndentKeyWords As String = "End Structure|End Property|End If|End With|End Sub|End While|End Function|End Class|End Try|End Get|End Set|End Select|Select Case|Exit Sub|Exit Function|Exit For|Exit Do|Next|Loop|If|Do|For|While|Set|Get|Try|Property|Class|Function|Sub|Structure|With|Case|Else|ElseIf|Wend|Catch"

    ''' <summary>
    ''' A keyword counts only at the start of the text or after whitespace, =, &amp;, +, -, a comma
    ''' or a parenthesis, and only if a non-word character, the end of the text or a dot follows; so
    ''' "Dim" matches in "Dim x" but not inside "Dimension".
    ''' </summary>
    Private Const cRegExPatKeywords As String = "((^)|(?<=[\s=&\+\-,\(\)]))(" & cRegKeywords & ")((?=\W)|($)|(\.))"
    Private Const cRegExPatIndentKeyWords As String = "((^)|(?<=[\s=&\+\-,\(\)]))(" & cIndentKeyWords & ")((?=\W)|($)|(\.))"
    ''' <summary>
    ''' A comment runs lazily up to and including the next CR or LF, so a comment on the last line
    ''' with no line break after it is not matched.
    ''' </summary>
    Private Const cRegExPatKommentar As String = "(REM [\d\D]*?[\r\n])|(?<SL>\'[\d\D]*?[\r\n])"
    ''' <summary>
    ''' A doubled quote inside a literal ends one match and starts the next.
    ''' </summary>
    Private Const cRegExPatString As String = "(""[^""]*"")"
    ''' <summary>
    ''' Matches a \cf color switch with or without its trailing space; used to remove coloring
    ''' already present in the RTF or inside a matched literal or comment.
    ''' </summary>
    Private Const cRegExPatRTFColor As String = "(\\cf\d? |\\cf\d)"
    Private Const cRegExPatRtfHeader As String = "\{[^\}]+(;}}|;})"

    Private _UseVBFormat As Boolean = True

    ''' <summary>
    ''' Indentation depth per line as written by IndentCode; the entry before the first processed
    ''' line seeds the running depth.
    ''' </summary>
    Private iLineIndex() As Integer


    Public Property iIndent As Integer
        Get
            Return _iIndent
        End Get
        Set(value As Integer)
            If value < 0 Then
                _iIndent = 0
            Else
                _iIndent = value
            End If
        End Set
    End Property

    Public Property UseVBFormat As Boolean
        Get
            Return _UseVBFormat
        End Get
        Set(value As Boolean)
            _UseVBFormat = value
        End Set
    End Property


    ''' <summary>
    ''' The font set here is replaced by the font table FormatRTF writes on its first run.
    ''' </summary>
    Public Sub New(ByVal _ctlRTB As RichTextBox, _iIndent As Integer)
        rtb = _ctlRTB
        Me.iIndent = _iIndent
        _bFormatInit = False
        rtb.Font = New System.Drawing.Font("Arial Unicode MS", 8.0!, System.Drawing.FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Uses a default of four spaces per level.
    ''' </summary>
    Public Sub New(ByRef _ctlRTB As RichTextBox)
        rtb = _ctlRTB
        Me.iIndent = 4
        _bFormatInit = False
        rtb.Font = New System.Drawing.Font("Arial Unicode MS", 8.0!, System.Drawing.FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Word wrap is switched off during the loop so that GetFirstCharIndexFromLine counts hard
    ''' lines and agrees with the Lines index; trimming never changes the line count. Errors are
    ''' traced, not rethrown.
    ''' </summary>
    Public Sub CleanIndent()

        Try

            With rtb
                Dim WordWrap As Boolean = .WordWrap
                Dim i As Integer

                .WordWrap = False

                For i = 0 To .Lines.GetUpperBound(0)
                    .Select(.GetFirstCharIndexFromLine(i), Len(.Lines(i)))
                    .SelectedText = Trim(.Lines(i))
                Next i
                .WordWrap = WordWrap
            End With

        Catch ex As Exception
            Trace.TraceError("Fehler in CleanIndent")
        End Try

    End Sub

    ''' <summary>
    ''' Removes every color switch from the current RTF, leaving the text uncolored.
    ''' </summary>
    Public Sub ClearRTFFormat()
        With rtb
            .Rtf = Regex.Replace(.Rtf, cRegExPatRTFColor, "")
        End With
    End Sub
    ''' <summary>
    ''' Hides the control while rewriting it, then shows and focuses it again. Only the first indent
    ''' keyword or comment on a line decides that line's depth; errors are traced.
    ''' </summary>
    Private Sub IndentCode(ByVal iStart As Integer)

        If Not UseVBFormat Then
            Exit Sub
        End If
        Dim _allMatch As MatchCollection

        Try
            With rtb

                Dim i, j As Integer
                .Visible = False

                If Not _bFormatInit Then
                    iStart = 0
                    _bFormatInit = True
                End If

                j = .GetLineFromCharIndex(iStart)

                '   REdim an Indexänderung anpassen
                If j < 10 Then
                    j = 1
                    ReDim iLineIndex(.Lines.GetUpperBound(0))
                Else
                    ReDim Preserve iLineIndex(.Lines.GetUpperBound(0))
                    Dim iLineIndexTempA(.Lines.GetUpperBound(0)) As Integer
                    Array.Copy(iLineIndex, iLineIndexTempA, iLineIndexTempA.GetUpperBound(0))
                    Array.ConstrainedCopy(iLineIndexTempA, j - 1, iLineIndex, j, iLineIndex.GetUpperBound(0) - j)
                End If

                _allMatch = Regex.Matches(rtb.Text, cRegExPatIndentKeyWords, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                ' With no matches this array is empty and only comment entries are added below.
                Dim tKeywordInfo(_allMatch.Count - 1) As KeywordInfo
                i = 0

                For Each _m As Match In _allMatch
                    tKeywordInfo(i).strKeyword = _m.ToString
                    tKeywordInfo(i).iAbsCharIndex = _m.Index
                    tKeywordInfo(i).iLine = rtb.GetLineFromCharIndex(_m.Index)
                    tKeywordInfo(i).iLineCharIndex = _m.Index - .GetFirstCharIndexFromLine(.GetLineFromCharIndex(_m.Index))
                    tKeywordInfo(i).iLength = _m.Length
                    i += 1
                Next

                _allMatch = Regex.Matches(rtb.Text, cRegExPatKommentar, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                ' Grows the array by the comment count; i continues after the keyword entries.
                ReDim Preserve tKeywordInfo(tKeywordInfo.GetUpperBound(0) + _allMatch.Count)

                For Each _m As Match In _allMatch
                    tKeywordInfo(i).strKeyword = "TSKommentar"
                    tKeywordInfo(i).iAbsCharIndex = _m.Index
                    tKeywordInfo(i).iLine = .GetLineFromCharIndex(_m.Index)
                    tKeywordInfo(i).iLineCharIndex = _m.Index - .GetFirstCharIndexFromLine(.GetLineFromCharIndex(_m.Index))
                    tKeywordInfo(i).iLength = _m.Length
                    i += 1
                Next

                ' Sorting by absolute character index, via KeywordInfo.CompareTo, puts each line's
                ' entries in reading order, so the scan below meets the first token on a line
                ' first.
                Array.Sort(tKeywordInfo)

                Dim iCurIndent As Integer = 0

                iCurIndent = iLineIndex(j - 1)
                Dim iNextLine As Integer = 0

                ' Example with iIndent 4: "Select Case x" at depth 1 stays at 1 and sets the
                ' running depth to 3; "Case 1" is written at 3-1 = 2, its body at 3; "End Select"
                ' is written at 3-2 = 1.
                For i = j - 1 To (.Lines.GetUpperBound(0))
                    For Each t In tKeywordInfo
                        iNextLine = 0
                        If t.iLine = i Then
                            Select Case t.strKeyword
                                ' A comment as the first token leaves the line's depth unchanged,
                                ' so keywords inside comments are ignored.
                                Case "TSKommentar"
                                    Exit For
                                Case Is = "If", "if"
                                    Dim iPos As Integer
                                    ' iPos is the 1-based start of "Then" in the trimmed line. "If
                                    ' a Then" gives 9 - 6 = 3 and counts as a block If; "If a Then
                                    ' b = 1" gives 15 - 6 = 9, a single-line If that changes
                                    ' nothing. Without Then, iPos stays 0 and any line longer than
                                    ' 3 characters is skipped.
                                    If .Lines(i).Contains("Then") Then
                                        iPos = InStr(Trim(.Lines(i)), "Then")
                                    End If
                                    If .Lines(i).Contains("then") Then
                                        iPos = InStr(Trim(.Lines(i)), "then")
                                    End If

                                    Dim iLen As Integer = Len(Trim(.Lines(i))) - iPos
                                    If iLen > 3 Then

                                        Exit For

                                    End If
                                Case Else
                                    Exit Select

                            End Select

                            ' iCurLine shifts this line's own depth, iNextLine is added after the
                            ' line is written and so shifts the following lines.
                            Dim t_Indent As Indent = GetIndent(t.strKeyword)
                            iCurIndent = iCurIndent + t_Indent.iCurLine
                            iNextLine = t_Indent.iNextLine
                            Exit For
                        ElseIf t.iLine > i Then
                            Exit For
                        End If
                    Next
                    ' Replaces the whole line with its trimmed text behind depth × iIndent spaces;
                    ' a negative depth is clamped to 0 before it is stored and used.
                    .SelectionStart = .GetFirstCharIndexFromLine(i)
                    .SelectionLength = .Lines(i).Length
                    If iCurIndent < 0 Then
                        iCurIndent = 0
                    End If
                    iLineIndex(i) = iCurIndent

                    .SelectedText = Space(iCurIndent * iIndent) & .Lines(i).Trim
                    iCurIndent = iCurIndent + iNextLine
                Next

                .Visible = True
                .Focus()
            End With
        Catch ex As Exception
            Trace.TraceError("Fehler " & ex.Message & " in IndentCode")
        Finally
            _allMatch = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Keyword matching ignores case. Select Case opens two levels so Case lines sit one level in
    ''' and their bodies two; End Select closes both. Any other keyword shows a message box and
    ''' returns 4 for both shifts.
    ''' </summary>
    Private Function GetIndent(ByVal Keyword As String) As Indent
        Select Case Keyword.ToLower
            Case Is = "exit sub", "exit function", "exit for", "exit do"
                GetIndent.iCurLine = 0
                GetIndent.iNextLine = 0
            Case Is = "if", "do", "for", "while", "get", "try", "property", "class", "function", "set", "sub", "structure", "with"
                GetIndent.iCurLine = 0
                GetIndent.iNextLine = 1
            Case Is = "case", "else", "elseif", "wend", "catch"
                GetIndent.iCurLine = -1
                GetIndent.iNextLine = 1
            Case Is = "end property", "end if", "end with", "end sub", "end while", "end function", "end class", "end try", "end structure", "end get", "end set", "next", "loop"
                GetIndent.iCurLine = -1
                GetIndent.iNextLine = 0
            Case Is = "select case"
                GetIndent.iCurLine = 0
                GetIndent.iNextLine = 2
            Case Is = "end select"
                GetIndent.iCurLine = -2
                GetIndent.iNextLine = 0
            Case Else
                MsgBox("Keyword " & Keyword & " wurde nicht gefunden!")
                GetIndent.iCurLine = 4
                GetIndent.iNextLine = 4

        End Select
    End Function

    Private Function RegReplaceEvalKeyWords(ByVal m As Match) As String
        ' Capitalizes only the first letter, so "dim" becomes "Dim" while "DIM" stays as typed;
        ' color 2 is blue in FormatRTF's table and \cf1 returns to black. The space after each
        ' switch ends the RTF control word and is not displayed.
        Return "\cf2 " & Left(m.Value, 1).ToUpper & m.Value.Substring(1) & "\cf1 "
    End Function

    Private Function RegReplaceEvalString(ByVal m As Match) As String
        Dim strValue As String = m.Value
        ' Strips the keyword switches already inserted inside the literal, so a word like Dim
        ' inside quotes shows in the string color (3, red) rather than blue.
        strValue = Regex.Replace(strValue, cRegExPatRTFColor, "")
        Return "\cf3 " & strValue & "\cf1 "
    End Function

    Private Function RegReplaceEvalKommentar(ByVal m As Match) As String
        Dim strValue As String = m.Value
        ' Same stripping as for strings, so keywords and literals inside a comment take the
        ' comment color (4, green).
        strValue = Regex.Replace(strValue, cRegExPatRTFColor, "")
        Return "\cf4 " & strValue & "\cf1 "
    End Function

    Private Function RegReplaceNewLine(ByVal m As Match) As String
        Dim strValue As String = m.Value
        ' Each LF becomes an RTF paragraph mark.
        strValue = Regex.Replace(strValue, "\n", "\par ")
        Return strValue
    End Function

    Private Function RegReplaceTab(ByVal m As Match) As String
        Dim strValue As String = m.Value
        ' Tabs are dropped, not converted to spaces.
        strValue = Regex.Replace(strValue, "\t", "")
        Return strValue
    End Function

    Private Sub FormatRTF(Optional ByVal iStart As Integer = 0)
        If Not UseVBFormat Then
            Exit Sub
        End If

        Dim RTFHeader As String
        Dim strFontTable As String
        Dim strColorTable As String
        Dim strCodeRTF As String

        RTFHeader = "{\rtf1\ansi\ansicpg1252\deff0\deflang1031" & _
                    "{\fonttbl{\f0\fnil\fprq1\fcharset0 Arial Unicode MS;}}"
        strFontTable = ""
        ' After the empty entry 0, index 1 is black, 2 blue, 3 red and 4 green; the color switches
        ' inserted below refer to these indices.
        strColorTable = "{\colortbl ;\red0\green0\blue0;\red0\green0\blue255;\red255\green0\blue0;\red0\green128\blue0;}"
        strCodeRTF = ""
        ClearRTFFormat()
        With rtb
            ' RTF is 7-bit: backslashes and braces of the code are escaped, other characters
            ' (umlauts) become \u escapes with "?" as the fallback that \uc1 declares.
            strCodeRTF = Regex.Replace(Regex.Replace(.Text, "[\\{}]", "\$0"), "[^\x00-\x7F]", Function(c) "\u" & AscW(c.Value) & "?")

            ' Order matters: keywords are colored first, and the string and comment passes then
            ' remove those switches inside literals and comments.
            strCodeRTF = Regex.Replace(strCodeRTF, cRegExPatKeywords, AddressOf RegReplaceEvalKeyWords, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strCodeRTF = Regex.Replace(strCodeRTF, cRegExPatString, AddressOf RegReplaceEvalString)
            strCodeRTF = Regex.Replace(strCodeRTF, cRegExPatKommentar, AddressOf RegReplaceEvalKommentar)
            strCodeRTF = Regex.Replace(strCodeRTF, "\n", AddressOf RegReplaceNewLine)
            strCodeRTF = Regex.Replace(strCodeRTF, "\t", AddressOf RegReplaceTab)
            strCodeRTF = RTFHeader & _
                         strColorTable & _
                         "\viewkind4\uc1\pard\lang1024\f0\fs18" & _
                         strCodeRTF & _
                         "}"
            ' Assigning Rtf replaces the whole content and moves the caret, which rtb_KeyUp
            ' restores afterwards.
            rtb.Rtf = strCodeRTF

        End With
    End Sub

    Public Sub DoFormatNow()
        CleanIndent()
        IndentCode(0)
        FormatRTF(0)
    End Sub


    ''' <summary>
    ''' Event Handler for KeyUp
    ''' reformats the code after STRG+v (paste), Space or Enter
    ''' and restores the cursor position afterwards
    ''' </summary>
    Private Sub rtb_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles rtb.KeyUp
        If Not UseVBFormat Then
            Exit Sub
        End If

        With rtb
            Dim WordWrap As Boolean = .WordWrap
            Dim iCurPos As Integer
            ' With word wrap off, GetLineFromCharIndex returns the same line number as the Lines
            ' array.
            .WordWrap = False
            iCurPos = .SelectionStart
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.V And e.Modifiers = Keys.Control
                    IndentCode(0)
                    FormatRTF(0)
                ' Space only recolors; indentation stays as it is.
                Case System.Windows.Forms.Keys.Space
                    FormatRTF(0)
                Case System.Windows.Forms.Keys.Enter
                    CleanIndent()
                    IndentCode(0)
                    ' Moves the caret past the whitespace now surrounding the trimmed text of its
                    ' line; on an empty new line at depth 2 with iIndent 4 that is 8 characters to
                    ' the right.
                    iCurPos = iCurPos + (.Lines(.GetLineFromCharIndex(iCurPos)).Length - .Lines(.GetLineFromCharIndex(iCurPos)).Trim.Length)
                    FormatRTF(0)
                Case Else
                    Exit Sub
            End Select
            ' Puts the caret back as a plain insertion point, since IndentCode and FormatRTF
            ' replaced the selection and the content.
            .SelectionStart = iCurPos
            .SelectionLength = 0
            .WordWrap = WordWrap
        End With
    End Sub

#Region "IDisposable Support"
    ' To detect redundant calls
    Private disposed As Boolean = False

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Finalization is suppressed because Dispose(True) has already run.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' IDisposable
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            ' The RichTextBox itself is not disposed; only this object's reference to it is
            ' released.
            If disposing Then
                rtb = Nothing
            End If
        End If
        disposed = True
    End Sub

#End Region


    ''' <summary>
    ''' One match found by IndentCode, either an indent keyword or a comment tagged "TSKommentar",
    ''' with its line and position.
    ''' </summary>
    Private Structure KeywordInfo : Implements IComparable
        Public iLine As Integer
        Public iLineCharIndex As Integer
        Public iAbsCharIndex As Integer
        Public iLength As Integer
        Public strKeyword As String

        Private Function IComparable_CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

            ' Compares by absolute character index; obj must be a KeywordInfo or the CType
            ' conversion throws.
            Return iAbsCharIndex.CompareTo(CType(obj, KeywordInfo).iAbsCharIndex)

        End Function


    End Structure

    ''' <summary>
    ''' Depth shifts returned by GetIndent: iCurLine for the keyword's own line, iNextLine for the
    ''' lines after it.
    ''' </summary>
    Private Structure Indent
        Public iCurLine As Integer
        Public iNextLine As Integer
    End Structure

End Class
