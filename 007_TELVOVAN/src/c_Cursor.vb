Public Class c_Cursor
    Private WithEvents Cursor As Label
    Private MainClass As IPlanerView
    Friend WithEvents FrontPanel As Panel

    Public SelectedHour As Double
    Public SelectedDay As Date
    Public SelectedPerson As Integer
    Public SelectCursor As Boolean = False

    Private Sub Cursor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cursor.Click
    End Sub

    Public Sub New(ByVal MainClass As IPlanerView, ByVal FrontPanel As Panel)
    End Sub
    Private Sub FrontPanel_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles FrontPanel.MouseClick

    End Sub
    Public Sub NewCursor(ByVal FrontPanel As Panel)

    End Sub
    Private WithEvents TimerBlink As Timer
    Private BlinkIntervall As Integer = 0
    ''' <summary>
    ''' Each tick flips the alpha of BackColor between 2 and 0, so the label is at most faintly
    ''' tinted blue.
    ''' </summary>
    Private Sub TimerBlink_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerBlink.Tick
        If BlinkIntervall = 0 Then
            BlinkIntervall = 1
            Cursor.BackColor = Color.FromArgb(2, Color.Blue)
        Else
            BlinkIntervall = 0
            Cursor.BackColor = Color.FromArgb(0, Color.Blue)
        End If
        Cursor.Refresh()
    End Sub
    Public Sub SetCursor()
    End Sub
    Public Sub SetCursor(ByVal SelectedDay, ByVal SelectedHour, ByVal SelectedPerson)

    End Sub
    ''' <summary>
    ''' One handler serves key previews from both the cursor label and the panel.
    ''' </summary>
    Private Sub FrontPanel_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles Cursor.PreviewKeyDown, FrontPanel.PreviewKeyDown

    End Sub
End Class
