Imports System.Drawing
Public Class ESOffice

    ''' <summary>
    ''' konvertiert eine Farbe von einem Access system
    ''' </summary>
    ''' <param name="Value">Farbcode von Access</param>
    ''' <returns>System.Drawing.Color  wenn Value als Farbe nicht verfügbar Return = DefaultColor</returns>
    ''' <remarks></remarks>
    Public Shared Function ColorFromES(ByVal Value As Object, ByVal DefaultColor As Color) As Color
        Dim rgbRED, rgbGREEN, rgbBLUE As Byte
        If Value Is Nothing Or Value = 0 Then Return DefaultColor
        'konvertieren der Farbwerte für alle COLOR Member.
        Value = CInt(Value)
        rgbBLUE = (Value And &HFF0000) / &H10000
        rgbGREEN = (Value And &HFF00) / &H100
        rgbRED = Value And &HFF
        Return Color.FromArgb(rgbRED, rgbGREEN, rgbBLUE)
    End Function

    ''' <summary>
    ''' konvertiert eine Farbe zu Access Farbcode
    ''' </summary>
    ''' <param name="SystemColor">System.Drawing.Color</param>
    ''' <returns>Integer Farbe</returns>
    ''' <remarks></remarks>
    Public Shared Function ColorToES(ByVal SystemColor As Color) As Integer
        Return (((SystemColor.B * (&H10000)) + (SystemColor.G * (&H100))) + (SystemColor.R))
    End Function

    ''' <summary>
    ''' Zeigt den ColorDialog mit Rggf vorbelegung der Farbe. Die Working Farbe ist vom Diallog zurück gegeben.
    ''' </summary>
    ''' <param name="Row"></param>
    ''' <param name="Member"></param>
    ''' <param name="DefaultColor"></param>
    ''' <returns></returns>
    ''' <remarks> </remarks>
    Public Shared Function ShowColorDialog(ByVal Row As DataRow, ByVal Member As String, ByVal DefaultColor As Color) As Color
        Dim objvalue = Row.Item(Member)
        Dim NewColor As Color = DefaultColor
        If Not IsDBNull(objvalue) Then NewColor = ColorFromES(objvalue, NewColor)
        Dim cd As New System.Windows.Forms.ColorDialog
        cd.Color = NewColor
        If cd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Row.Item(Member) = ColorToES(cd.Color)
        End If
        Return cd.Color
    End Function
End Class
