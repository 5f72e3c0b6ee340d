''' <summary>
''' DateTime_Functions - Tools und Funktionen rund um die Uhrzeit
''' </summary>
''' <remarks></remarks>
Public Class DateTime_Functions

#Region "Unix-Zeit"
    ''' <summary>Zeitbasis (Null) für die Unixzeit: systemunabhängig 01.01.1970</summary>
    ''' <remarks>Wird in intern berechnet und ergibt als Wert eine 1</remarks>
    Private Shared UnixBase As New Date(1970, 1, 1)
    ''' <summary>
    ''' Zeitzone
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared mTZ As Long = -1
    ''' <summary>
    ''' Zeitzone
    ''' </summary>
    ''' <value>Sekunden ab Greenwhich </value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property TZ() As Long
        Get
            If mTZ = -1 Then
                mTZ = TimeZone.CurrentTimeZone.GetUtcOffset(Now()).TotalSeconds
            End If
            Return mTZ
        End Get
    End Property

    ''' <summary>
    ''' DateToUnix
    ''' </summary>
    ''' <param name="_Date">_Date</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DateTimeToUnix(ByVal _Date As Date) As Long
        'Falls die Unixtime auf 0 gesetzt wurde hier abfragen und zurück geben
        If _Date = "00:00:00" Then
            Return 0
        End If
        Dim UnixDate As Long = CLng(_Date.ToUniversalTime.Subtract(UnixBase).TotalSeconds)
        Return UnixDate
    End Function

    ''' <summary>
    ''' UnixToDateAsString
    ''' </summary>
    ''' <param name="Value">Value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UnixToDateTimeAsString(ByVal Value As String) As String
        If Value > "0" Then
            Dim UnixDate As DateTime = UnixBase.AddSeconds(Value)
            UnixDate = UnixDate.ToLocalTime
            Return UnixDate.ToString
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Umrechnen der Unix Zeit in einen Datums wert
    ''' </summary>
    ''' <param name="Value">Unix-Zeit in Sekunden</param>
    ''' <returns>Date; Zeitstempel oder bei Fehler 1.1.1970</returns>
    ''' <remarks></remarks>
    Public Shared Function UnixToDateTime(ByVal Value As Long) As DateTime
        Dim UnixDate As DateTime
        Try
            UnixDate = UnixBase.AddSeconds(Value).ToLocalTime
        Catch ex As Exception
            UnixDate = CDate("01.01.1970")
        End Try
        Return UnixDate
    End Function
#End Region
#Region "Time"
    ''' <summary>
    ''' TimeToUnix
    ''' </summary>
    ''' <param name="_Time">_Time</param>
    ''' <returns>Sekunden seit Mitternacht</returns>
    ''' <remarks></remarks>
    Public Shared Function TimeToUnix(ByVal _Time As Date) As Long
        Dim tsp As TimeSpan = New TimeSpan(_Time.Hour, _Time.Minute, _Time.Second)
        Return tsp.TotalSeconds
    End Function
    ''' <summary>
    ''' UnixToTime
    ''' </summary>
    ''' <param name="Value">Value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UnixToTime(ByVal Value As Long) As DateTime
        Return TimeSerial(0, 0, Val(Value))
    End Function
#End Region
#Region "Kalenderwochen"
    ''' <summary>
    ''' Properties and methods of the Calendar object.
    ''' ## RETURN THE WEEK NUMBER OF THE SPECIFIED DATE eg: result = 26 
    ''' </summary>
    ''' <param name="Datum">Datum für das die KW ermittelt werden soll</param>
    ''' <returns>Kalenderwoche</returns>
    ''' <remarks></remarks>
    Public Shared Function GetKW(ByVal Datum As Date) As Short
        Dim objCalendar As Globalization.Calendar = System.Globalization.CultureInfo.CurrentCulture.Calendar
        Dim Tag As DayOfWeek = objCalendar.GetDayOfWeek(Datum)
        If Tag >= DayOfWeek.Monday AndAlso Tag <= DayOfWeek.Wednesday Then
            Datum = Datum.AddDays(3)
        End If
        Return objCalendar.GetWeekOfYear(Datum, System.Globalization.CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
    End Function

    ''' <summary>
    ''' Liefer das Startdatum für die KW 
    ''' </summary>
    ''' <param name="KW">Kalenderwoche</param>
    ''' <param name="Jahr">Jahr der abgefragten KW</param>
    ''' <returns>Datum für die abgefragte KW</returns>
    ''' <remarks></remarks>
    Public Shared Function GetKWDatum(ByVal KW As Short, ByVal Jahr As Short) As Date
        Dim Datum As Date = CDate("01.01." & Jahr)
        Dim Tag1Nummer As Short = Weekday(Datum, FirstDayOfWeek.Monday) - 1
        If Tag1Nummer > 3 Then
            Tag1Nummer = CShort(Tag1Nummer - 7)
        End If
        If KW = 1 Then
            Return DateAdd("d", -Tag1Nummer, Datum)
        Else
            Return DateAdd("d", (KW - 1) * 7 - Tag1Nummer, Datum)
        End If
    End Function
#End Region
#Region "Timer-Function"

    ''' <summary>
    ''' Liefert den positiven Envomnement Tickcount
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPositiveEnvironmentTickCount() As Integer    'ADD-ON: Positive Environment Tickcount:
        'Byte-wert übereinander legen
        Dim signMask As Integer = Integer.MaxValue 'Integer.MaxValue = $7FFFFFFF
        Return (System.Environment.TickCount And signMask)
    End Function

    ''' <summary>
    ''' Gibt ein Differenz zwischen 2 Tickcounts zurück
    ''' </summary>
    ''' <param name="LastTickCount">muss mit GetPositiveEnvironmentTickCount abgerufen sein</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetEnvironmentTickCountDiff(ByVal LastTickCount As Integer) As Integer
        Dim MyTime As Integer = GetPositiveEnvironmentTickCount()
        If MyTime >= LastTickCount Then
            Return (MyTime - LastTickCount)
        Else
            Return (MyTime + ((Integer.MaxValue) - LastTickCount))
        End If
    End Function

    ''' <summary>
    ''' Warten ein TickCount besteht. Achtung DoEvents kann hier nicht verwendet werden
    ''' </summary>
    ''' <param name="Ticks">Anzahl Ticks</param>
    ''' <remarks></remarks>
    Public Shared Sub WaitTicks(ByVal Ticks As Integer)
        Dim tmr As Integer = GetPositiveEnvironmentTickCount()
        Do
            System.Threading.Thread.Sleep(0)
        Loop Until GetEnvironmentTickCountDiff(tmr) > Ticks
    End Sub
#End Region

End Class
