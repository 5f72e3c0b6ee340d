''' <summary>
''' Holds two shared instances: the global Session and a SpecialDays.SpecialDayGroup.
''' </summary>
Public Module [Global]
    Public mySession As New Session
    Public mySpecialDayGroup As New TELVOVAN.SpecialDays.SpecialDayGroup
End Module
