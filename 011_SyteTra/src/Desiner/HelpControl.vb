' A plain control that fills itself with BackColor and then draws a border chosen by BorderStyle.
' ControlSizer uses it for its resize handles, white-filled with a single border.
Namespace Desiner
<System.ComponentModel.ToolboxItem(False)> _
Public Class HelpControl
    Public Enum BorderStyles
        None
        Single2D
        Pointed
    End Enum

    Sub New()

        ' Dieser Aufruf ist für den Designer.
        InitializeComponent()

        ' Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' By default no border is drawn; the paint handler reads BorderColor through its backing
    ''' field.
    ''' </summary>
    Public Property BorderStyle As BorderStyles = BorderStyles.None
    Public Property BorderColor As Color = Color.Black

    Private Sub HelpControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim r As Rectangle = Me.ClientRectangle
        Using b As New SolidBrush(Me.BackColor)
            e.Graphics.FillRectangle(b, r)
        End Using
        ' DrawRectangle reaches one pixel past the width and height, so shrinking by one keeps the
        ' right and bottom lines inside the control.
        r.Width -= 1
        r.Height -= 1

        Select Case BorderStyle
            Case BorderStyles.Single2D
                Using p As New Pen(_BorderColor)
                    e.Graphics.DrawRectangle(p, r)
                End Using
            Case BorderStyles.Pointed
                ' The hatch pen draws a patterned border, and the mover image is then drawn over
                ' it at the top-left corner.
                Using hb As New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Me.BorderColor), p As New Pen(hb)
                    e.Graphics.DrawRectangle(p, r)
                End Using
                Using img As Image = My.Resources.mover
                    e.Graphics.DrawImage(img, 0, 0)
                End Using
        End Select
    End Sub
End Class
End Namespace
