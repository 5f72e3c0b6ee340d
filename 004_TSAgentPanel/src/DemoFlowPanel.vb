''' <summary>
''' Stacks the panel's child controls into columns and lets one child at a time be the expanded,
''' focused one. The panel supplies DemoFlowLayout as its layout engine, so each layout pass places
''' visible children column by column and sets their widths. ActivateControl sets the chosen child's
''' height to 120 and every other child's height to 25, then records it. Because that record is a
''' WithEvents field, only the active child's KeyDown events reach the handler, where the Down and
''' Up arrow keys move activation to the next or previous visible tab stop in Controls order.
''' </summary>
Public Class DemoFlowPanel
    Inherits Panel
    Implements IContainerControl
    Public Overrides ReadOnly Property LayoutEngine() As System.Windows.Forms.Layout.LayoutEngine
        Get
            ' Created on first request and reused for every later layout pass.
            If layoutEng Is Nothing Then layoutEng = New DemoFlowLayout
            Return layoutEng
        End Get
    End Property

    Private layoutEng As DemoFlowLayout = Nothing


    Public Shadows Property ActiveControl() As Control Implements System.Windows.Forms.IContainerControl.ActiveControl
        Get
            Return myActiveControl
        End Get
        Set(ByVal value As Control)
            ' Values that are not children of this panel are ignored, and unlike ActivateControl
            ' this setter changes no heights.
            If Me.Controls.Contains(value) Then
                myActiveControl = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Assigning this field moves the KeyDown subscription from the old control to the new one.
    ''' </summary>
    Private WithEvents myActiveControl As Control

    Public Function ActivateControl(ByVal active As Control) As Boolean Implements System.Windows.Forms.IContainerControl.ActivateControl
        If Me.Controls.Contains(active) Then
            ' Suspending layout stops each height change from starting its own layout pass, so
            ' ResumeLayout lays out once.
            Me.SuspendLayout()
            active.Height = 120
            For Each c As Control In Me.Controls
                If c IsNot active Then c.Height = 25
            Next
            active.Select()
            Me.ResumeLayout()
            ' Scrolling after the resumed layout uses the control's final position.
            Me.ScrollControlIntoView(active)
            myActiveControl = active
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Arrow keys are swallowed even when no control is active, so they never reach the control
    ''' itself.
    ''' </summary>
    Private Sub myActiveControl_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles myActiveControl.KeyDown
        If e.KeyCode = Keys.Down Then
            e.Handled = True
            e.SuppressKeyPress = True
            If ActiveControl IsNot Nothing Then
                Dim bNext As Boolean = False
                For I As Integer = 0 To Me.Controls.Count - 1
                    ' bNext turns on only once the active control has been passed, so the first
                    ' qualifying child after it is activated; if none follows, nothing changes.
                    If (bNext AndAlso Me.Controls.Item(I).Visible) And Me.Controls.Item(I).TabStop = True Then
                        ActivateControl(Me.Controls.Item(I))
                        ActiveControl.Focus()
                        Return
                    End If
                    If Me.Controls(I) Is ActiveControl Then
                        bNext = True
                    End If
                Next
            End If
        ElseIf e.KeyCode = Keys.Up Then
            e.Handled = True
            e.SuppressKeyPress = True
            If ActiveControl IsNot Nothing Then
                Dim bNext As Boolean = False
                ' Runs the same search backwards to find the previous qualifying child.
                For I As Integer = Me.Controls.Count - 1 To 0 Step -1
                    If (bNext AndAlso Me.Controls.Item(I).Visible) And Me.Controls.Item(I).TabStop = True Then
                        ActivateControl(Me.Controls.Item(I))
                        ActiveControl.Focus()
                        Return
                    End If
                    If Me.Controls(I) Is ActiveControl Then
                        bNext = True
                    End If
                Next
            End If
        End If
    End Sub
End Class
Public Class DemoFlowLayout
    Inherits Windows.Forms.Layout.LayoutEngine
    Public Overrides Function Layout(ByVal container As Object, ByVal layoutEventArgs As System.Windows.Forms.LayoutEventArgs) As Boolean

        Dim pnl As Panel = container
        Dim Area As Rectangle = pnl.DisplayRectangle
        Dim pLoc As New Point
        pLoc = Area.Location
        Dim control As Control
        Dim nVisible As Integer = 0
        For Each control In pnl.Controls
            If control.Visible Then nVisible += 1
        Next
        ' With no visible children, nothing is moved.
        If nVisible = 0 Then Return False
        ' Aims for columns about 200 pixels wide; for example, a width of 450 gives 2 columns, and
        ' 5 visible children then need 3 rows, since Int(2.5+0.99) is 3.
        Dim nCols As Integer = Area.Width / 200
        If nCols < 1 Then nCols = 1

        If nCols > nVisible Then nCols = nVisible
        Dim nRows As Integer = Int(nVisible / nCols + 0.99)
        ' Recounts the columns actually filled: 5 children in rows of 3 fill 2 columns, so each
        ' column is 450/2 = 225 wide and each control 221, leaving a 4-pixel gap.
        Dim nWidth As Integer = Int(nVisible / nRows + 0.99)
        Dim nColWidth As Integer = Int(Area.Width / nWidth)
        Dim iRow As Integer = 0
        Dim iCol As Integer = 0
        pLoc.X = Area.X
        pLoc.Y = Area.Y
        For Each control In pnl.Controls
            If control.Visible Then
                control.Location = pLoc
                If pnl.ClientRectangle.Height < pnl.Height Then
                    control.Width = nColWidth - 4
                Else
                    control.Width = nColWidth - 4
                End If
                iCol += 1
                ' After nRows children, the next child starts at the top of the next column.
                If iCol >= nRows Then
                    iCol = 0
                    iRow += 1
                    pLoc.Y = Area.Y
                    pLoc.X = Area.X + iRow * nColWidth
                Else
                    pLoc.Y = pLoc.Y + control.Height + control.Margin.Bottom
                End If
            End If
        Next

        ' Returning False tells the caller that the parent need not be laid out again.
        Return False
    End Function
End Class
Friend Class MyTB
    Inherits TextBox
    Public Sub New()
    End Sub
End Class
