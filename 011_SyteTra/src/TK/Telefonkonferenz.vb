Imports System.ComponentModel

Namespace TK
''' <summary>
''' A reason an agent gives for stepping away, with its display colour, outbound permission and
''' whether it counts as work time.
''' </summary>
Public Class WithdrawCause
    Implements I_WithdrawCause
    ''' <summary>
    ''' WithdrawCause-User ID
    ''' </summary>
    Public Property ID As String Implements I_WithdrawCause.ID


    ''' <summary>
    ''' Convert to from TK_ID
    ''' </summary>
    Public Property TK_ID As String Implements I_WithdrawCause.TK_ID

    ''' <summary>
    ''' WithdrawCause Text
    ''' </summary>
    Public Property Text As String = "" Implements I_WithdrawCause.Text

    Private _ProjektID As String = ""
    'Projektid 101 = Termine
    ''' <summary>
    ''' Projektid 101 = Termine
    ''' </summary>
    Public Property ProjektID As Integer Implements I_WithdrawCause.ProjektID
        Get
            ' The project ID is stored as text. The text starts empty, so an unassigned
            ' project ID reads as 0.
            If _ProjektID = "" Then Return 0
            Return CInt(_ProjektID)
        End Get
        Set(ByVal Value As Integer)
            ' The integer is kept as its decimal text, so reading it back returns the same value.
            _ProjektID = CStr(Value)
        End Set
    End Property


    ''' <summary>
    ''' True for allowing Outbound for this <see cref="WithdrawCause">Cause</see>
    ''' </summary>
    Public Property AllowOutbound As Boolean Implements I_WithdrawCause.AllowOutbound

    ''' <summary>
    ''' Background Color
    ''' </summary>
    Public Property BackColor As Integer Implements I_WithdrawCause.BackColor

    ''' <summary>
    ''' Art der Zusatzinformation
    ''' </summary>
    Public Property AdditionalInfoType As Integer Implements I_WithdrawCause.AdditionalInfoType

    ''' <summary>
    ''' Zählt als Arbeitszeit
    ''' </summary>
    Public Property IsWorkTime As Boolean Implements I_WithdrawCause.IsWorkTime

End Class

''' <summary>
''' Informationen zum Rückruf-/Wiedervorlagehandling
''' </summary>
Public Class CallBackInfo
    Implements I_CallBack

    ''' <summary>
    ''' Wiedervorlagedatum
    ''' </summary>
    Public Property CallBackDate As Date Implements I_CallBack.CallBackDate

    'Bei einer Callback Option möglich
    ''' <summary>
    ''' Zeitraum Rückruf Von
    ''' </summary>
    Public Property FromTime As Date = CDate("07:30:00") Implements I_CallBack.FromTime


    ''' <summary>
    ''' Zeitraum Rückruf Bis
    ''' </summary>
    Public Property TillTime As Date = CDate("22:00:00") Implements I_CallBack.TillTime

    Private _CallBackPhoneNumber As String = "" 'Rückrufnummer Original und Neu
    Private _CallBackPhoneNumberChanged As Boolean = False           'Rückrufnummer hat sich geändert


    ''' <summary>
    ''' Nummer für den Rückruf
    ''' </summary>
    Public Property CallBackPhoneNumber() As String Implements I_CallBack.CallBackPhoneNumber
        Get
            Return _CallBackPhoneNumber
        End Get
        Set(ByVal Value As String)
            _CallBackPhoneNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' TRUE, wenn die Nummer unbekannt ist oder sich die Rückrufnummer von der originalen Nummer unterscheidet
    ''' </summary>
    Public ReadOnly Property CallBackPhoneNumberChanged() As Boolean Implements I_CallBack.CallBackPhoneNumberChanged
        Get
            'Rückrufnummer hat sich geändert
            'wenn Agent leere Lead-Phonenumber editiert
            If PhoneNumberUnknown Then Return True
            ' An empty number counts as unchanged, even when OriginalPhoneNumber holds a number.
            ' VB's "=" treats Nothing like "", so Nothing also returns False here. This check runs
            ' after PhoneNumberUnknown, so an unknown number still reports True.
            If CallBackPhoneNumber = "" Then Return False
            'Es muss sich um eine Rufnummer handeln
            If CallBackPhoneNumber <> OriginalPhoneNumber Then Return True
            ' The comparison is exact text. Original "0891234" against callback "0891234" gives
            ' False, but "089 1234" gives True.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Art des Rückrufs
    ''' </summary>
    Public Property CallBackType() As I_CallBack.CallBackTypes = I_CallBack.CallBackTypes.CampaignCallBack Implements I_CallBack.CallBackType


    ''' <summary>
    ''' Starts as NotSet until a callback option is chosen.
    ''' </summary>
    Private _CallBackOption As I_CallBack.Call_Back_Options = I_CallBack.Call_Back_Options.NotSet
    ''' <summary>
    ''' Definiert was gemacht wird falls der Primäre Kontakt nicht erreicht werden kann
    ''' </summary>
    Public Property CallBackOption() As I_CallBack.Call_Back_Options Implements I_CallBack.CallBackOption
        Get
            Return _CallBackOption
        End Get
        Set(ByVal Value As I_CallBack.Call_Back_Options)
            _CallBackOption = Value
        End Set
    End Property


    ''' <summary>
    ''' Starts as Unknown until a result is assigned.
    ''' </summary>
    Private _Call_Result As I_CallBack.Call_Results = I_CallBack.Call_Results.Unknown
    ''' <summary>
    ''' Das Call Result
    ''' </summary>
    Public Property Call_Result As I_CallBack.Call_Results Implements I_CallBack.Call_Result
        Get
            Return _Call_Result
        End Get
        Set(ByVal Value As I_CallBack.Call_Results)
            _Call_Result = Value
        End Set
    End Property

    ''' <summary>
    ''' Die Originale nummer aus dem Lead
    ''' </summary>
    Public Property OriginalPhoneNumber() As String Implements I_CallBack.OriginalPhoneNumber


    ''' <summary>
    ''' Setting this to True makes CallBackPhoneNumberChanged return True whatever
    ''' CallBackPhoneNumber holds.
    ''' </summary>
    Private _PhoneNumberUnknown As Boolean = False  'Telefonnummer stimmt nicht mehr oder ist unbekannt
    ''' <summary>
    ''' Telefonnummer stimmt nicht mehr oder ist unbekannt
    ''' </summary>
    Public Property PhoneNumberUnknown As Boolean Implements I_CallBack.PhoneNumberUnknown
        Get
            Return _PhoneNumberUnknown
        End Get
        Set(ByVal Value As Boolean)
            _PhoneNumberUnknown = Value
        End Set
    End Property


    Private _CallBackAgentID As String = ""    'Das Ziel des Rückrufes, evtl. kompletter erfasster Name
    ''' <summary>
    ''' ID des Ziel des Rückrufes
    ''' </summary>
    Public Property CallBackAgentID() As String Implements I_CallBack.CallBackAgentID
        Get
            Return _CallBackAgentID
        End Get
        Set(ByVal Value As String)
            _CallBackAgentID = Value
        End Set
    End Property

End Class

''' <summary>
''' One phone line open to the user. ID is the key that identifies it.
''' </summary>
Public Class LineDeviceInfo
    ''' <summary>
    ''' Der Key
    ''' </summary>
    Public Property ID As String

    ''' <summary>
    ''' Name der Rufnummer
    ''' </summary>
    Public Property LineName As String

    ''' <summary>
    ''' Bezeichnung des Telefonen 
    ''' </summary>
    Public Property ProviderInfo As String

    ''' <summary>
    ''' Telefonnummer des Telefon, Format bei Abruf über TSI mit führenden Nullen und Landesvorwahl z.B 00491760000000
    ''' </summary>
    Public Property Address0 As String

End Class
''' <summary>
''' The lines open to the user, bound to a tree node. LineDeviceInfos stays Nothing until a list is
''' assigned.
''' </summary>
Public Class LineDeviceList
    Inherits Tree.BindObjectToTreeNode
    ''' <summary>
    ''' Alle LineDevices die dem Benutzer zur Verfügung stehen
    ''' </summary>
    Public Property LineDeviceInfos As List(Of LineDeviceInfo)


    Public Overrides Function GetSubNodeClasses() As System.Collections.Generic.List(Of Tree.NodeBindable_ObjectList)

        ' The node declares no sub-node classes and returns Nothing rather than an empty list.
        Return Nothing

    End Function

    Public Overrides ReadOnly Property Image1 As Image
        Get
            ' The 16x16 call icon from the project resources.
            Return My.Resources.icon_16x16_anrufen
        End Get
    End Property
End Class
End Namespace
