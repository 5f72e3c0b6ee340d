''' <summary>
''' Shows a closable progress window whose Panel1 is painted with a banded white-to-gray vertical
''' gradient; the close button and activation handler only close the form or clear its TopMost flag.
''' </summary>
Public Class Form_Progress

#Region "Events"

#Region "WinControls"

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub ProgressBar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgressBar.Click

    End Sub


#End Region


    Private Sub Panel1_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint
        Dim rect As Rectangle
        rect = Me.ClientRectangle

        Dim f As Single
        ' Scaling every blend factor by 0.5 keeps the fill at most halfway from white toward gray.
        f = 0.5
        Dim blend As Drawing2D.Blend
        blend = New Drawing2D.Blend
        Dim factors() As Single = {0.38 * f, 0.617 * f, 0.621 * f, 0.74 * f, 1 * f, 0.8 * f, 0.4 * f}
        ' Repeated positions at 0.137 and 0.3345 make instant steps rather than smooth ramps, e.g.
        ' 0.37 to 0.5 at 0.3345.
        Dim positions() As Single = {0.0F, 0.137F, 0.137F, 0.3345F, 0.3345F, 0.8F, 1.0F}
        blend.Factors = factors
        blend.Positions = positions
        Dim lgbr As Drawing2D.LinearGradientBrush
        lgbr = New Drawing2D.LinearGradientBrush(rect, Color.White, Color.Gray, Drawing2D.LinearGradientMode.Vertical)
        lgbr.Blend = blend
        e.Graphics.FillRectangle(lgbr, Me.ClientRectangle)
        lgbr.Dispose()

    End Sub


#End Region

    Private Sub Form_Progress_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Every activation clears TopMost.
        Me.TopMost = False
    End Sub

    Private Sub Form_Progress_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
