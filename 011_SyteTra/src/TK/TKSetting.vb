' Holds the telephony dialling settings behind I_TKSetting: country, area and location codes,
' dialling prefixes, project-code options and call-state display text. Each value starts from a
' field default and can be overwritten through its property. CountryInfo and CityInfo are built
' lazily from CountryCode and AreaCode and cached after the first successful build. Several
' getters prefer the cached country data over the stored fields. AreaCode is blanked when the
' country's long-distance rule contains neither "F" nor "I". NationalPrefix and
' InternationalPrefix come from the leading digits of the country's rules, and the stored values
' are used only when no CountryInfo can be built.
Imports System.Text.RegularExpressions

Namespace TK
Public Class TKSetting : Implements I_TKSetting

    Public Sub New()

    End Sub

    ''' <summary>
    ''' These defaults apply until a setter overwrites them. The national and international prefix
    ''' defaults are returned only when CountryInfo is Nothing.
    ''' </summary>
    Private _CountryCode As String = "49"
    Private _AreaCode As String = "9544"
    Private _LocationCode As String = ""
    Private _LinePrefix As String = ""
    Private _NationalPrefix As String = "0"
    Private _InternationalPrefix As String = "00"
    Private _CCDPrefix As String = "999"
    Private _ExternalPrefix As String = "0"

    Private _ProjectCodeLength As Integer = 4
    Private _ProjectCodePrefix As String = "**1"
    Private _ProjectCodeType As I_TKSetting.ProjectCodeTypes = I_TKSetting.ProjectCodeTypes.PREFIX_CODE_EXTPEFIX_NUMBER

    ''' <summary>
    ''' The Integer literal is stored as the text "3" because the property is typed String.
    ''' </summary>
    Private _MaxLengthOfInternalNumbers As String = 3
    Private _DefaultDDITag As String = "4999:Weitergeleitet"
    Private _TEST_NumberForExternal As String = ""

    '_ForceTerminalServerMode: 1 = Ja, 0 = Nein, -1 = Automatisches Ermitteln
    Private _ForceTerminalServerMode As Integer = -1

    ''' <summary>
    ''' Holds the cached CountryInfo. Once it is set, later changes to CountryCode do not rebuild
    ''' it.
    ''' </summary>
    Dim _countryInfo As CountryInfo = Nothing
    ReadOnly Property CountryInfo As CountryInfo Implements I_TKSetting.CountryInfo
        Get
            ' A failed or empty build is not cached, so every access retries until a CountryInfo
            ' with a non-empty Code is produced.
            If _countryInfo IsNot Nothing Then Return _countryInfo
            Try
                Dim M As CountryInfo = Nothing
                If Not String.IsNullOrEmpty(CountryCode) Then
                    M = New CountryInfo(CountryCode)
                End If
                If M IsNot Nothing AndAlso Not String.IsNullOrEmpty(M.Code) Then _countryInfo = M
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
            Return _countryInfo
        End Get
    End Property
    ''' <summary>
    ''' Holds the cached CityInfo under the same rule: set once on success and never refreshed.
    ''' </summary>
    Dim _cityInfo As CityInfo = Nothing
    ReadOnly Property CityInfo As CityInfo Implements I_TKSetting.CityInfo
        Get
            If _cityInfo IsNot Nothing Then Return _cityInfo
            Try
                Dim M As CityInfo = Nothing
                ' Builds a "+" number from the two codes, e.g. CountryCode "49" and AreaCode
                ' "9544" give "+499544". AreaCode goes through its getter, so it is empty when
                ' area codes are unsupported, and then no CityInfo is built.
                If Not String.IsNullOrEmpty(CountryCode) And Not String.IsNullOrEmpty(AreaCode) Then M = New CityInfo(String.Format("+{0}{1}", CountryCode, AreaCode))
                If M IsNot Nothing AndAlso Not String.IsNullOrEmpty(M.AreaCode) Then _cityInfo = M
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
            Return _cityInfo
        End Get
    End Property

    ReadOnly Property AreaCodeSupported As Boolean Implements I_TKSetting.AreaCodeSupported
        Get
            ' Without country data, area codes are assumed to be supported, so the stored AreaCode
            ' is kept.
            If CountryInfo Is Nothing Then Return True
            Return CountryInfo.LongDistanceRule.Contains("F") OrElse CountryInfo.LongDistanceRule.Contains("I")
        End Get
    End Property

    Public Property FormattingRules As IFormattingRule Implements I_TKSetting.FormattingRules

    ''' <summary>
    ''' RemoveAreaCode and RemoveLocationCode default to True; FormattingRules stays Nothing until
    ''' assigned.
    ''' </summary>
    Public Property RemoveAreaCode As Boolean = True Implements I_TKSetting.RemoveAreaCode
    Public Property RemoveLocationCode As Boolean = True Implements I_TKSetting.RemoveLocationCode

    Property TEST_NumberForExternal As String Implements I_TKSetting.TEST_NumberForExternal
        Get
            Return _TEST_NumberForExternal
        End Get
        Set(value As String)
            _TEST_NumberForExternal = value
        End Set
    End Property
    Property CCDPrefix As String Implements I_TKSetting.CCDPrefix
        Get
            Return _CCDPrefix
        End Get
        Set(value As String)
            _CCDPrefix = value
        End Set
    End Property
    Property ExternalPrefix As String Implements I_TKSetting.ExternalPrefix
        Get
            Return _ExternalPrefix
        End Get
        Set(value As String)
            _ExternalPrefix = value
        End Set
    End Property
    Property ProjectCodeLength As Integer Implements I_TKSetting.ProjectCodeLength
        Get
            Return _ProjectCodeLength
        End Get
        Set(value As Integer)
            _ProjectCodeLength = value
        End Set
    End Property
    Property ProjectCodePrefix As String Implements I_TKSetting.ProjectCodePrefix
        Get
            Return _ProjectCodePrefix
        End Get
        Set(value As String)
            _ProjectCodePrefix = value
        End Set
    End Property
    Property ProjectCodeType As I_TKSetting.ProjectCodeTypes Implements I_TKSetting.ProjectCodeType
        Get
            Return _ProjectCodeType
        End Get
        Set(value As I_TKSetting.ProjectCodeTypes)
            _ProjectCodeType = value
        End Set
    End Property
    Property MaxLengthOfInternalNumbers As String Implements I_TKSetting.MaxLengthOfInternalNumbers
        Get
            Return _MaxLengthOfInternalNumbers
        End Get
        Set(value As String)
            _MaxLengthOfInternalNumbers = value
        End Set
    End Property
    Property DefaultDDITag As String Implements I_TKSetting.DefaultDDITag
        Get
            Return _DefaultDDITag
        End Get
        Set(value As String)
            _DefaultDDITag = value
        End Set
    End Property
    ''' <summary>
    ''' Default indexer giving German display text for a call state. Any state not listed, including
    ''' values added to the enum later, yields "Unbekannt".
    ''' </summary>
    Default ReadOnly Property [TextOfCallState](ByVal CallState As I_CTI.CallStates) As String Implements I_TKSetting.TextOfCallState
        Get
            Select Case CallState
                Case I_CTI.CallStates.BLOCKED : Return "Blockiert"
                Case I_CTI.CallStates.BUSYTONE : Return "Besetzt"
                Case I_CTI.CallStates.CALLING : Return "Ruf"
                Case I_CTI.CallStates.CONFERENCED : Return "Konferenz"
                Case I_CTI.CallStates.DIALING : Return "Wählend"
                Case I_CTI.CallStates.HELD : Return "Gehalten"
                Case I_CTI.CallStates.INIT : Return "Rufaufbau"
                Case I_CTI.CallStates.RECORDING : Return "Mitschnitt"
                Case I_CTI.CallStates.RELEASING : Return "Auslösend"
                Case I_CTI.CallStates.RINGING : Return "Kommender Ruf"
                Case I_CTI.CallStates.TALKING : Return "Im Gerspräch"
                Case I_CTI.CallStates.WAITING : Return "Warten"
            End Select
            Return "Unbekannt"
        End Get

    End Property
    Property RemoveExternalPrefix As String Implements I_TKSetting.RemoveExternalPrefix
        Get
            Return _RemoveExternalPrefix
        End Get
        Set(value As String)
            _RemoveExternalPrefix = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for RemoveExternalPrefix; its position after the property does not matter in
    ''' VB.
    ''' </summary>
    Private _RemoveExternalPrefix As String = ""
    Property AreaCode As String Implements I_TKSetting.AreaCode
        Get
            ' Depends on CountryInfo via AreaCodeSupported, so the result can change once the
            ' country data loads, although the stored _AreaCode stays as it is.
            If AreaCodeSupported = False Then Return ""
            Return _AreaCode
        End Get
        Set(value As String)
            _AreaCode = value
        End Set
    End Property
    Property CountryCode As String Implements I_TKSetting.CountryCode
        Get
            Return _CountryCode
        End Get
        Set(value As String)
            _CountryCode = value
        End Set
    End Property

    Property LocationCode As String Implements I_TKSetting.LocationCode
        Get
            Return _LocationCode
        End Get
        Set(value As String)
            _LocationCode = value
        End Set
    End Property
    Property LinePrefix As String Implements I_TKSetting.LinePrefix
        Get
            Return _LinePrefix
        End Get
        Set(value As String)
            _LinePrefix = value
        End Set
    End Property
    Property NationalPrefix As String Implements I_TKSetting.NationalPrefix
        Get
            ' Takes only the digits at the very start of the rule, e.g. a rule "0F" yields "0". A
            ' rule starting with a non-digit yields an empty string, not the stored
            ' _NationalPrefix, because a failed Match has an empty Value.
            If CountryInfo IsNot Nothing Then Return Regex.Match(CountryInfo.LongDistanceRule, "^\d+").Value
            Return _NationalPrefix
        End Get
        Set(value As String)
            _NationalPrefix = value
        End Set
    End Property
    Property InternationalPrefix As String Implements I_TKSetting.InternationalPrefix
        Get
            ' Same leading-digit extraction applied to InternationalRule; the setter's value is
            ' ignored whenever CountryInfo exists.
            If CountryInfo IsNot Nothing Then Return Regex.Match(CountryInfo.InternationalRule, "^\d+").Value
            Return _InternationalPrefix
        End Get
        Set(value As String)
            _InternationalPrefix = value
        End Set
    End Property

End Class
End Namespace
