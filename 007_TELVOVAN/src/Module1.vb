''' <summary>
''' Shared helpers for the planner's drawing and diagnostics: the current buffered-graphics context,
''' elapsed-time logging, scaling and decoding of colors, and rounding a time of day down to a
''' minute grid.
''' </summary>
Module Module1
    Public ImageListAppo As ImageList

    Public ReadOnly Property context As BufferedGraphicsContext
        Get
            Return BufferedGraphicsManager.Current
        End Get
    End Property
    Private startTick As Integer
    Private runTick As Integer
    ''' <summary>
    ''' The first call sets both ticks, so it logs zero. Later calls log milliseconds since the
    ''' first call and since the previous one. The result is masked to 32 bits, so a wrapped
    ''' TickCount still gives a positive difference.
    ''' </summary>
    Public Sub Tick(Optional ByVal TickName As String = "")
        Dim Aktuell As Integer = Environment.TickCount

        If startTick = 0 Then
            startTick = Aktuell
            runTick = Aktuell
        End If
        SyteTra.Logging.WriteLine(Application.ProductName & ".TS_Planer-->" & ((CLng(Aktuell) - startTick) And &HFFFFFFFFL) & ":!Timer:" & TickName & ": " & ((CLng(Aktuell) - runTick) And &HFFFFFFFFL))
        runTick = Aktuell
    End Sub

    ''' <summary>
    ''' Scales each channel by Dark, clamps it to 0..255 and drops alpha; e.g. (200,100,50) with 1.5
    ''' gives (255,150,75).
    ''' </summary>
    Public Function ColorBright(ByVal mColor As Color, ByVal Dark As Single) As Color

        Dim red As Integer = mColor.R
        Dim green As Integer = mColor.G
        Dim blue As Integer = mColor.B
        red = red * Dark
        green = green * Dark
        blue = blue * Dark
        If red > 255 Then red = 255
        If green > 255 Then green = 255
        If blue > 255 Then blue = 255
        If red < 0 Then red = 0
        If green < 0 Then green = 0
        If blue < 0 Then blue = 0
        Return Color.FromArgb(red, green, blue)

    End Function


    ''' <summary>
    ''' The stored integer keeps red in the low byte and blue in the high byte, so 255 decodes to
    ''' pure red.
    ''' </summary>
    Public Function ColorFromES(ByVal Value As Object, ByVal DefaultColor As Color) As Color
        If Value Is Nothing Or Value = "" Then Return DefaultColor
        Value = CInt(Value)
        Dim red As Byte = (Value And &HFF0000) / &H10000
        Dim green As Byte = (Value And &HFF00) / &H100
        Dim blue As Byte = (Value And &HFF)
        Return Color.FromArgb(blue, green, red)
    End Function

    ''' <summary>
    ''' Floors the minutes since midnight to a multiple of RoundMinutes and drops the date; e.g.
    ''' 14:47 with 15 gives 887, then 885, i.e. 14:45.
    ''' </summary>
    Public Function TimeRound(ByVal Value As Date, ByVal RoundMinutes As Integer) As Date
        Dim ret As Integer
        ret = Value.Hour * 60 + Value.Minute
        ret = Int(ret / RoundMinutes) * RoundMinutes

        Return TimeSerial(0, ret, 0)
    End Function

End Module
