Imports System.Drawing.Drawing2D

Namespace gg
Partial Public Class c7Days

    ''' <summary>
    ''' The top half of the header names the day, the bottom half the person of each column, in
    ''' the person's colour. Columns match DrawBackground: each person gets Width / Persons.Count.
    ''' </summary>
    Private Sub DrawHeader(ByVal g As Graphics)
        If g Is Nothing Then Exit Sub
        g.Clear(SystemColors.Control)
        ' With no persons, only the cleared background is drawn; this check also keeps the
        ' per-person division below from running with a count of zero.
        If Me.Persons.Count = 0 Then Exit Sub

        ' One less than the panel height so the lower borders stay inside it. Example: height 41
        ' gives U = 40, a day band from 0 to 20 and person cells from 20 to 40.
        Dim U As Integer = Me.HeaderPanel.Height - 1
        Dim SF As New StringFormat(StringFormatFlags.NoWrap)
        SF.Alignment = StringAlignment.Center
        SF.LineAlignment = StringAlignment.Center
        SF.Trimming = StringTrimming.EllipsisCharacter
        Dim B As New SolidBrush(Color.Black)

        For Each Day1 As cDay In Me.Days
            ' U / 2 is a floating division, rounded to Integer on conversion, with halves going to
            ' the even neighbour.
            Dim R As New Rectangle(Day1.Left, 0, Day1.Width, U / 2)
            Dim C As Color = Color.LightGray
            ' Today is orange, overriding the weekend colours.
            If Day1.DayDate <> Today Then
                If Day1.DayDate.DayOfWeek = DayOfWeek.Sunday Then C = Color.DarkRed
                If Day1.DayDate.DayOfWeek = DayOfWeek.Saturday Then C = Color.DimGray
            Else
                C = Color.Orange
            End If
            g.FillRectangle(New LinearGradientBrush(R, Color.White, C, LinearGradientMode.ForwardDiagonal), R)

            Dim F1 As New Font("Arial", 8, FontStyle.Bold)
            Dim Text As String
            ' The date text shrinks with the column. At 50 pixels it shows "dd.MM", at 100 it adds
            ' the short weekday, at 200 the full weekday and month name, and at 350 or more also
            ' the year. Names follow the current culture.
            If R.Width < 60 Then
                Text = Format(Day1.DayDate, "dd.MM")
            ElseIf R.Width < 140 Then
                Text = Format(Day1.DayDate, "ddd dd.MM")
            ElseIf R.Width < 350 Then
                Text = Format(Day1.DayDate, "dddd d.MMMM")
            Else
                Text = Format(Day1.DayDate, "dddd d.MMMM yyyy")
            End If
            g.DrawString(Text, F1, B, R, SF)
            g.DrawRectangle(Pens.Black, R)

            ' The division is rounded, not truncated: width 100 with 3 persons gives 33.33, so
            ' each cell is 33 wide and one pixel at the right stays unfilled.
            Dim PersonWidth As Integer = Day1.Width / Me.Persons.Count
            Dim F2 As New Font("Arial", 7)
            For PersonNb As Integer = 0 To Me.Persons.Count - 1
                ' Persons is indexed from 1, hence PersonNb + 1.
                Dim Person As cPerson = Me.Persons.Item(PersonNb + 1)
                Dim PR As New Rectangle(Day1.Left + PersonNb * PersonWidth, U / 2, PersonWidth, U / 2)
                g.FillRectangle(New SolidBrush(Person.Color), PR)
                g.DrawString(Person.Name, F2, B, PR, SF)
                ' Red borders mark each person's cell, in contrast to the black border of the day
                ' band.
                g.DrawRectangle(Pens.Red, PR)
            Next
        Next
    End Sub

End Class
End Namespace
