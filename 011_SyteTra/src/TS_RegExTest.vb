' A user control for trying out a regular expression: whenever the pattern or the test text
' changes, it runs a match and colours the test box to show the outcome. ShowOnForm wraps a fresh
' instance in a modal dialog with accept and close buttons. It returns the edited pattern on
' accept, and the pattern passed in otherwise.
Imports System.Text.RegularExpressions
Public Class TS_RegExTest
    ''' <summary>
    ''' Options for every match; only ShowOnForm sets them, before the pattern is assigned.
    ''' </summary>
    Dim _RegExOptions As RegexOptions = RegexOptions.None
    Public Property RegEx As String
        Get
            Return txtRegEx.Text
        End Get
        Set(value As String)
            txtRegEx.Text = value
        End Set
    End Property
    Public Property TestExpression As String
        Get
            Return txtTest.Text
        End Get
        Set(value As String)
            txtTest.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Both boxes share this handler, so editing either re-evaluates. The match is unanchored, so
    ''' pattern "\d" on "ab1" succeeds. An invalid pattern throws, and that is shown like a
    ''' non-match.
    ''' </summary>
    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txtTest.TextChanged, txtRegEx.TextChanged
        Try
            If System.Text.RegularExpressions.Regex.Match(txtTest.Text, txtRegEx.Text, _RegExOptions).Success Then
                txtTest.BackColor = Color.GreenYellow

            Else
                txtTest.BackColor = SystemColors.Window
            End If

        Catch ex As Exception
            txtTest.BackColor = SystemColors.Window
        End Try

    End Sub
    Public Shared Function ShowOnForm(RegEx As String, Optional ByVal Options As RegexOptions = RegexOptions.None) As String
        Dim _Form As New Form
        Dim _OK As New Button
        Dim _Cancel As New Button
        Dim _RegExTest As New TS_RegExTest
        ' Options are set before the pattern because assigning the pattern raises TextChanged,
        ' which already matches with these options.
        _RegExTest._RegExOptions = Options
        _RegExTest.RegEx = RegEx
        Dim _Result As DialogResult
        With _OK
            .Text = "Übernehmen"
            .Location = New Point(310, 56)
            .Width = 80
            .Height = 30
            .Visible = True
            .DialogResult = Windows.Forms.DialogResult.OK
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right
        End With
        With _Cancel
            .Text = "Schliessen"
            .Location = New Point(220, 56)
            .Width = 80
            .Height = 30
            .Visible = True
            .DialogResult = Windows.Forms.DialogResult.Cancel
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right
        End With

        With _Form
            .Text = "RegularExpression Tester"
            .Height = 130
            .Width = 420
            .Controls.Add(_RegExTest)
            _RegExTest.Dock = DockStyle.Top
            .Controls.Add(_OK)
            .Controls.Add(_Cancel)
            .AcceptButton = _OK
            .CancelButton = _Cancel
            ' Enter or Escape close the dialog through the accept and cancel buttons.
            _Result = .ShowDialog()
        End With
        ' The returned pattern is read before Finally disposes the form and the hosted control.
        Try
        If _Result = Windows.Forms.DialogResult.OK Then
            Return _RegExTest.RegEx
        Else
            Return RegEx
        End If
        Finally
            _Form.Dispose()
        End Try
    End Function
End Class
