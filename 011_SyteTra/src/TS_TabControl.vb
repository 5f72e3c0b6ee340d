' Draws each tab itself: owner-draw mode is switched on in InitializeComponent, after which every
' DrawItem call paints a vertical gradient, the page's ImageList icon and the page text. It also
' makes a drag that rests over an unselected tab select that tab, using a pair of fields that
' OnDragOver and OnDragLeave share to time the hover.
Imports System.Drawing.Drawing2D

Public Class TS_TabControl
    Inherits System.Windows.Forms.TabControl

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

    Private Sub InitializeComponent()
        '
        'TS_TabControl
        '
        Me.SuspendLayout()
        Me.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.ResumeLayout(False)
        Me.AllowDrop = True

    End Sub

#Region " DrawItem"

    ''' <summary>
    ''' Runs because OwnerDrawFixed is set. tpBounds is the text rectangle, moved right past any
    ''' icon, while i1Bounds is the fill rectangle. If the index has no page, tb1 stays Nothing and
    ''' nothing is drawn.
    ''' </summary>
    Private Sub TS_TabControl_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles MyClass.DrawItem

        Dim ts1 As TabControl = CType(sender, TabControl)
        Dim tb1 As TabPage = Nothing
        Dim img1 As System.Drawing.Image = Nothing

        Dim tpBounds As Rectangle = e.Bounds
        Dim i1Bounds As Rectangle = e.Bounds

        If e.Index < ts1.TabPages.Count Then
            tb1 = ts1.TabPages(e.Index)

            If ts1.ImageList IsNot Nothing Then
                If tb1.ImageIndex >= 0 Then
                    img1 = ts1.ImageList.Images(tb1.ImageIndex)

                    ' For a 16 px icon, the text starts 16 px to the right and is 12 px narrower
                    ' than the tab, so it ends 4 px past the tab's right edge.
                    tpBounds.Offset(img1.Width, 0)
                    tpBounds.Width -= (img1.Width - 4)
                End If
            End If
        End If

        Dim brushBackColor As Color = System.Drawing.SystemColors.ButtonFace
        Dim brushBorderColor As Color = System.Drawing.SystemColors.ButtonShadow

        If tb1 IsNot Nothing Then
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                brushBackColor = Color.White
                brushBorderColor = Color.Orange

                ' Only the selected tab's fill shrinks by 2 px at the top and bottom, and its
                ' gradient runs from white to orange instead of from button face to shadow.
                i1Bounds.Inflate(0, -2)
            End If

            Using brush1 As New LinearGradientBrush(i1Bounds, brushBackColor, brushBorderColor, LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(brush1, i1Bounds)
            End Using

            If img1 IsNot Nothing Then
                Dim imgLocation As System.Drawing.Point = e.Bounds.Location
                ' The icon is centred vertically and inset by the same gap plus 4 px; a 20 px tab
                ' with a 16 px icon places it at (6, 2) from the tab's corner.
                imgLocation.Offset(CInt((e.Bounds.Height - img1.Height) / 2 + 4), CInt((e.Bounds.Height - img1.Height) / 2))
                e.Graphics.DrawImage(img1, imgLocation)
            End If

            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then e.DrawFocusRectangle()

            '..Draw as Text
            TextRenderer.DrawText(e.Graphics, tb1.Text, e.Font, tpBounds, ts1.ForeColor)
        End If

    End Sub

#End Region

#Region " Drag And Drop "


    ''' <summary>
    ''' DragTabIndex is the tab currently hovered during a drag, and DragDate is when that hover
    ''' began; MaxValue blocks any further switch until the hover moves to another tab.
    ''' </summary>
    Private DragDate As Date
    Private DragTabIndex As Integer = -1

    Protected Overrides Sub OnDragOver(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        MyBase.OnDragOver(drgevent)
        Try
            ' Drag event coordinates are in screen space, so they are converted before being
            ' tested against the tab rectangles.
            Dim ptPoint As System.Drawing.Point = Me.PointToClient(New Point(drgevent.X, drgevent.Y))
            For n1Index As Integer = 0 To Me.TabPages.Count - 1
                If Me.GetTabRect(n1Index).Contains(ptPoint) Then

                    If n1Index <> Me.SelectedIndex Then
                        If Me.DragTabIndex <> n1Index Then
                            Me.DragTabIndex = n1Index
                            Me.DragDate = Now
                        End If
                        ' The first event over a new tab only starts the timer, and later
                        ' drag-over events switch tabs once 300 ms have passed; resetting DragDate
                        ' stops the switch from repeating.
                        If Now.Subtract(Me.DragDate).TotalMilliseconds > 300 Then
                            Me.SelectedIndex = n1Index
                            Me.DragDate = Date.MaxValue
                        End If
                    End If

                    Exit For

                End If
            Next

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the hover state so that re-entering later starts a fresh 300 ms wait.
    ''' </summary>
    Protected Overrides Sub OnDragLeave(ByVal e As System.EventArgs)
        Me.DragDate = Date.MaxValue
        Me.DragTabIndex = -1
        MyBase.OnDragLeave(e)
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' The base call raises DrawItem, which is handled by TS_TabControl_DrawItem.
        MyBase.OnDrawItem(e)

    End Sub

#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
End Class
