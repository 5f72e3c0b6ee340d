''' <summary>
''' Holds one appointment's values in plain properties with private backing fields, with no
''' validation or link between them. Start, End and Duration are stored separately, so setting Start
''' and End does not change Duration.
''' </summary>
Public Class OutlookAppointment

    Public Property Id() As String
        Get
            Return _Id
        End Get
        Set(ByVal value As String)
            _Id = value
        End Set
    End Property
    Private _Id As String

    Public Property Subject() As String
        Get
            Return _Subject
        End Get
        Set(ByVal value As String)
            _Subject = value
        End Set
    End Property
    Private _Subject As String

    Public Property Start() As Date
        Get
            Return _Start
        End Get
        Set(ByVal value As Date)
            _Start = value
        End Set
    End Property
    Private _Start As Date

    ''' <summary>
    ''' End is a Visual Basic keyword, so the property name needs brackets.
    ''' </summary>
    Public Property [End]() As Date
        Get
            Return _End
        End Get
        Set(ByVal value As Date)
            _End = value
        End Set
    End Property
    Private _End As Date

    Public Property Body() As String
        Get
            Return _Body
        End Get
        Set(ByVal value As String)
            _Body = value
        End Set
    End Property
    Private _Body As String

    Public Property Sensitivity() As SensitivityEnum
        Get
            Return _Sensitivity
        End Get
        Set(ByVal value As SensitivityEnum)
            _Sensitivity = value
        End Set
    End Property
    Private _Sensitivity As SensitivityEnum

    Public Property IsAllDayEvent() As Boolean
        Get
            Return _IsAllDayEvent
        End Get
        Set(ByVal value As Boolean)
            _IsAllDayEvent = value
        End Set
    End Property
    Private _IsAllDayEvent As Boolean

    Public Property LegacyFreeBusyStatus() As LegacyFreeBusyStatusEnum
        Get
            Return _LegacyFreeBusyStatus
        End Get
        Set(ByVal value As LegacyFreeBusyStatusEnum)
            _LegacyFreeBusyStatus = value
        End Set
    End Property
    Private _LegacyFreeBusyStatus As LegacyFreeBusyStatusEnum

    ''' <summary>
    ''' Members take the implicit values 0 to 5, so Free is 0 and NoData is 5; a new object reports
    ''' Free.
    ''' </summary>
    Public Enum LegacyFreeBusyStatusEnum
        Free
        Tentative
        Busy
        OOF
        WorkingElsewhere
        NoData
    End Enum

    ''' <summary>
    ''' Normal is 0, so a new object reports Normal until it is set.
    ''' </summary>
    Public Enum SensitivityEnum
        Normal
        Personal
        [Private]
        Confidential
    End Enum

    ''' <summary>
    ''' It is not computed: with Start 9:00 and End 10:00, this stays TimeSpan.Zero unless assigned.
    ''' </summary>
    Public Property Duration() As TimeSpan
        Get
            Return _Duration
        End Get
        Set(ByVal value As TimeSpan)
            _Duration = value
        End Set
    End Property
    Private _Duration As TimeSpan

End Class
