' Snaps positions and sizes to a 4-pixel grid by dividing each value by 4, rounding to a whole
' number and multiplying back.
Namespace Desiner
Public Class DesignerFunctions
        Public Shared Function GetRastertLoaction(ByVal Location As Point) As Point
            ' CInt rounds halves to even: X = 6 gives 1.5, then 2, then 8, and X = 10 gives 2.5,
            ' then 2, then 8.
            Dim x As Integer = CInt(Location.X / 4) * 4
            Dim y As Integer = CInt(Location.Y / 4) * 4

            Return New Point(x, y)
        End Function
        Public Shared Function GetRastertSize(ByVal Width As Integer, ByVal Height As Integer) As Size
            Height = CInt(Height / 4) * 4
            Width = CInt(Width / 4) * 4

            Return New Size(Width, Height)
        End Function
End Class
End Namespace
