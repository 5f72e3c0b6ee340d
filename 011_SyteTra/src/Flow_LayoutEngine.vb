' Arranges the visible children of a TS_FlowPanel in a grid of equal-width columns. Layout counts
' the visible children and derives a column count from the panel width and PreferredItemSize. A
' first pass over the children measures the tallest column for TopDown flow, which decides whether
' 20 pixels are kept back for a scrollbar when the column width is chosen. A second pass sets each
' child's location and width. RightToLeft fills the grid row by row, TopDown fills it column by
' column, and any other direction only logs a warning. When Ingnorelayout is set, nothing is
' arranged, and Layout returns False in every case.
Imports System.Windows.Forms.Layout
Friend Class Flow_LayoutEngine
    Inherits LayoutEngine
    Public MaxHeight As Integer
    ''' <summary>
    ''' Adds just under 1 and truncates, so 2.0 stays 2 and 2.1 becomes 3. A value within 1e-12
    ''' above a whole number stays at that whole number.
    ''' </summary>
    Public Function RoundUp(ByVal Value As Double) As Double
        Return Fix(Value + 0.999999999999)
    End Function

    Public Property Ingnorelayout As Boolean

    Public Overrides Function Layout(ByVal container As Object, ByVal layoutEventArgs As System.Windows.Forms.LayoutEventArgs) As Boolean
        If Ingnorelayout Then Return False
        Dim ControlParent As TS_FlowPanel = container
        ControlParent.SuspendLayout()
        Dim disp As Rectangle = ControlParent.DisplayRectangle
        Dim loc As Point = disp.Location
        Dim numVisiableControls As Double = 0
        For Each Ctrl As Control In ControlParent.Controls
            If Ctrl.Visible Then
                numVisiableControls += 1
            End If
        Next
        Dim NumberOfColumns As Double

        ' Example: Width 450 and item width 200 give 2.25, which rounds up to 3 columns. The check
        ' below then finds 450/3 = 150 < 160 (80% of 200) and drops to 2 columns, where 225 passes
        ' the check.
        NumberOfColumns = RoundUp(ControlParent.Width / ControlParent.PreferredItemSize.Width)
        ' The check is written out twice, so the column count can drop by at most two and never
        ' below 1.
        If ControlParent.Width / NumberOfColumns < (ControlParent.PreferredItemSize.Width * 0.8) And NumberOfColumns > 1 Then NumberOfColumns -= 1
        If ControlParent.Width / NumberOfColumns < (ControlParent.PreferredItemSize.Width * 0.8) And NumberOfColumns > 1 Then NumberOfColumns -= 1
        If NumberOfColumns < 1 Then NumberOfColumns = 1
        ' There are never more columns than visible controls. With none visible this gives 0, and
        ' the block below replaces it.
        If NumberOfColumns > numVisiableControls Then NumberOfColumns = numVisiableControls

        ' Rows per column, then the columns actually needed. Example: 5 controls in 4 columns give
        ' ceil(1.25) = 2 rows and ceil(5/2) = 3 columns.
        Dim VerticalItems As Double = RoundUp(numVisiableControls / NumberOfColumns)
        Dim Columns As Double = RoundUp(numVisiableControls / VerticalItems)
        ' An empty panel gives 0/0 above. These values replace it so that later divisions by
        ' Columns use 1.
        If numVisiableControls = 0 Then
            NumberOfColumns = 0
            VerticalItems = 0
            Columns = 1
        End If
        If Columns < 1 Then Columns = 1
        ' This local hides the public field of the same name and holds the tallest column height
        ' found by the first pass.
        Dim MaxHeight As Integer = 0
        Dim tmpHeight As Integer = 0

        Dim x As Single = 0
        Dim y As Single = 0
        Dim maxScrollPosX, maxScrollPosY As Single
        maxScrollPosX = 0
        maxScrollPosY = 0
        Me.MaxHeight = 0
        ' Only TopDown is measured: the running column height adds 3 pixels per control and
        ' restarts after VerticalItems controls. For RightToLeft, MaxHeight stays 0.
        For Each ctrl As Control In ControlParent.Controls
            If ctrl.Visible = False Then Continue For
            Select Case ControlParent.FlowDirection
                Case FlowDirection.RightToLeft
                Case FlowDirection.TopDown
                    tmpHeight += ctrl.Height + 3
                    If tmpHeight > MaxHeight Then MaxHeight = tmpHeight
                    maxScrollPosY += 1
                    If maxScrollPosY >= VerticalItems Then
                        maxScrollPosY = 0
                        maxScrollPosX += 1
                        tmpHeight = 0
                    End If

                Case Else
                    Logging.TraceWarning("Flowdirection " & ControlParent.FlowDirection & " wurde noch nicht definiert")
            End Select

        Next


        Dim ControlWidth As Single = 100
        ' When hosted in a UserControl, the measured height is clamped to that control's minimum
        ' size and, if it is set, its maximum height. A height of 0 becomes 10 first.
        If TypeOf (ControlParent.Parent) Is UserControl Then
            Dim UC = CType(ControlParent.Parent, UserControl)
            If MaxHeight = 0 Then MaxHeight = 10
            If MaxHeight < UC.MinimumSize.Height Then MaxHeight = UC.MinimumSize.Height
            If UC.MaximumSize.Height > 0 Then
                If MaxHeight > UC.MaximumSize.Height Then MaxHeight = UC.MaximumSize.Height
            End If
            If MaxHeight > ControlParent.Height Then


            End If
            UC = Nothing
        End If

        ' Content taller than the panel keeps 20 pixels back for a vertical scrollbar. Otherwise
        ' one pixel per column is taken off. Example: a client width of 500 with 3 columns gives
        ' (500-3)/3 = 165.67, which rounds to 166 below.
        If MaxHeight > ControlParent.Height Then
            ControlWidth = Int(((ControlParent.Bounds.Width - 20) / Columns)) ' -20 ist für die Scrollbar
        Else

            ControlWidth = (ControlParent.ClientRectangle.Width - Columns) / Columns

        End If

        ControlWidth = Math.Round(ControlWidth, 0, MidpointRounding.ToEven)
        x = 0
        y = 0
        loc = disp.Location
        ' In the second pass each visible control is placed at loc and made 2 pixels narrower than
        ' its column.
        For Each ctrl As Control In ControlParent.Controls

            If ctrl.Visible = False Then Continue For
            ctrl.Location = loc
            ctrl.Width = ControlWidth - 2

            Select Case ControlParent.FlowDirection
                Case FlowDirection.RightToLeft
                    ' The first pass never touches tmpHeight for RightToLeft, so here it starts at
                    ' 0 and tracks the tallest control in the current row. That height sets where
                    ' the next row begins.
                    If ctrl.Height > tmpHeight Then tmpHeight = ctrl.Height
                    x += 1
                    If x >= NumberOfColumns Then
                        x = 0
                        y += 1
                        loc.X = disp.X
                        loc.Y += tmpHeight + 2
                        tmpHeight = 0

                    Else
                        loc.X += ctrl.Width + ctrl.Margin.Right
                    End If
                Case FlowDirection.TopDown
                    y += 1
                    ' After VerticalItems controls, placement returns to the top of the next
                    ' column, whose X is its index times ControlWidth.
                    If y >= VerticalItems Then
                        y = 0
                        x += 1
                        loc.Y = disp.Y
                        loc.X = disp.X + x * ControlWidth
                    Else
                        loc.Y += ctrl.Height + 2
                    End If
                Case Else
                    Logging.TraceWarning("Flowdirection " & ControlParent.FlowDirection & " wurde noch nicht definiert")
            End Select
        Next
        ControlParent.ResumeLayout()
        Return False
    End Function
End Class
