' Describes a date that is either fixed or counted back from today, so it can be offered as a
' selectable, XML-serializable date option. The constructors choose the Types value. For weeks and
' months they also fill SubTypes with the choices whose keys SelectedSubValue holds. The Value
' getter recomputes the date from Today on every read for Day, Week and Month, with Difference as
' the number of days, weeks or months back, and returns Fix dates as stored. It always appends the
' time of day kept in Time_Value.
Imports System.Xml.Serialization

<Serializable()> _
Public Class DateSelector

    Protected _Difference As Integer
    Protected _Name As String
    Protected _ShowDifference As Boolean
    Protected _SelectedSubValue As String
    Protected _SubTypes As List(Of KeyValuePair(Of String, String))

    ''' <summary>
    ''' Holds only a date part once set through Value; for relative types the getter overwrites it
    ''' on each read.
    ''' </summary>
    Protected _Value As Date
    ''' <summary>
    ''' Keeps only a time of day, because Time_Value strips the date on both set and get.
    ''' </summary>
    Protected _TimeValue As Date

    Protected _DirectDate As Boolean = False
    Protected _Type As Types
    Public Property Type() As Types
        Get
            Return _Type
        End Get
        Set(ByVal value As Types)
            _Type = value
        End Set
    End Property

    Public Property Difference() As Integer
        Get
            Return _Difference
        End Get
        Set(ByVal value As Integer)
            _Difference = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer skips XmlIgnore members, so only Type, Difference, SelectedSubValue,
    ''' Time_Value and Value round-trip; a deserialized instance has no Name, DirectDate flag or
    ''' SubTypes list.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property ShowDifference() As Boolean
        Get
            Return _ShowDifference
        End Get
        Set(ByVal value As Boolean)
            _ShowDifference = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property SubTypes() As List(Of KeyValuePair(Of String, String))
        Get
            Return _SubTypes
        End Get
        Set(ByVal value As List(Of KeyValuePair(Of String, String)))
            _SubTypes = value
        End Set
    End Property

    Public Property SelectedSubValue() As String
        Get
            Return _SelectedSubValue
        End Get
        Set(ByVal value As String)
            _SelectedSubValue = value
        End Set
    End Property


    <XmlIgnore()> _
    Public Property DirectDate() As Boolean
        Get
            Return _DirectDate
        End Get
        Set(ByVal value As Boolean)
            _DirectDate = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves Type at Fix, the enum's first member, and every field at its default; XmlSerializer
    ''' needs this constructor to create instances.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Relative day: Value yields today minus Difference days, so 0 is today and 1 is yesterday.
    ''' </summary>
    Public Sub New(ByVal Name_ofDay As String, ByVal Difference As Integer, ByVal ShowDifference As Boolean)
        _Name = Name_ofDay
        _Difference = Difference
        _ShowDifference = ShowDifference
        _Type = Types.Day

    End Sub

    ''' <summary>
    ''' Fixed date: Value returns this date with the time from Time_Value, which stays at midnight
    ''' unless set.
    ''' </summary>
    Public Sub New(ByVal Name_ofFixed As String, ByVal Value As Date)
        _Name = Name_ofFixed
        _Difference = Difference
        _ShowDifference = False
        _DirectDate = True
        _Value = Value
        _Type = Types.Fix
    End Sub

    ''' <summary>
    ''' SubTypes is filled only for Week and Month, and its keys are the strings that Value compares
    ''' SelectedSubValue against.
    ''' </summary>
    Public Sub New(ByVal Type As Types, ByVal Name As String, ByVal Difference As Integer, ByVal ShowDifference As Boolean, ByVal SelectedSubValue As String)
        _Type = Type

        _Name = Name
        _Difference = Difference
        _ShowDifference = ShowDifference
        _SelectedSubValue = SelectedSubValue

        Select Case Type
            Case Types.Week
                _SubTypes = New List(Of KeyValuePair(Of String, String))
                With _SubTypes
                    ' Keys are day offsets added to the Sunday that starts the current week, so
                    ' "1" is Monday and "7" the following Sunday.
                    .Add(New KeyValuePair(Of String, String)("1", "Montag"))
                    .Add(New KeyValuePair(Of String, String)("2", "Dienstag"))
                    .Add(New KeyValuePair(Of String, String)("3", "Mittwoch"))
                    .Add(New KeyValuePair(Of String, String)("4", "Donnerstag"))
                    .Add(New KeyValuePair(Of String, String)("5", "Freitag"))
                    .Add(New KeyValuePair(Of String, String)("6", "Samstag"))
                    .Add(New KeyValuePair(Of String, String)("7", "Sontag"))
                End With

            Case Types.Month
                _SubTypes = New List(Of KeyValuePair(Of String, String))
                With _SubTypes
                    ' Value treats "1" as the first day of the month; any other key, here "2",
                    ' gives the last day.
                    .Add(New KeyValuePair(Of String, String)("1", "Erster"))
                    .Add(New KeyValuePair(Of String, String)("2", "Letzter"))
                End With
        End Select
    End Sub

    Public Enum Types
        Fix
        Day
        Week
        Month
    End Enum


    ''' <summary>
    ''' TimeValue drops the date and keeps only the clock time, so setting a full date-time stores
    ''' just its time.
    ''' </summary>
    Public Property Time_Value() As Date
        Get
            Return TimeValue(_TimeValue)
        End Get
        Set(ByVal value As Date)
            _TimeValue = TimeValue(value)
        End Set
    End Property

    Public Property Value() As Date
        Get
            Select Case _Type
                Case Types.Fix

                Case Types.Day
                    _Value = Today.AddDays(-_Difference)

                Case Types.Month
                    ' Example with current month 3 and Difference 1: key "1" gives day 1 of month
                    ' 2; otherwise AddMonths(1 - 1) keeps day 1 of month 3, and minus one day is
                    ' the last day of month 2.
                    If SelectedSubValue = "1" Then
                        _Value = New Date(Today.Year, Today.Month, 1).AddMonths(-_Difference)
                    Else
                        _Value = New Date(Today.Year, Today.Month, 1).AddMonths(1 - _Difference).AddDays(-1)
                    End If

                Case Types.Week
                    ' DayOfWeek counts Sunday as 0, so subtracting it reaches this week's Sunday;
                    ' the key string is converted to days and added, then Difference weeks are
                    ' subtracted. Example: on a Wednesday with key "1" and Difference 1, 3 days
                    ' back is Sunday, plus 1 is Monday, minus 7 is the previous Monday.
                    _Value = Today.AddDays(-Today.DayOfWeek).AddDays(SelectedSubValue).AddDays(((-Difference) * 7))

            End Select

            ' Date part and stored time are joined into a string that is implicitly converted back
            ' to Date using the current culture.
            Return DateValue(_Value) & " " & Time_Value
        End Get
        Set(ByVal value As Date)
            ' Splits the input into the date part, kept in _Value, and the time part, kept through
            ' Time_Value; for relative types the date part is replaced on the next read.
            _Value = DateValue(value)
            Time_Value = value
        End Set
    End Property


End Class
