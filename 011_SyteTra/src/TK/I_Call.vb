' Describes one call on a line: its state, each party's number and name, how it arose and which
' actions apply now. Numbers are read-only while the matching names are writable, so a caller can
' fill in names it looks up itself. The call-control methods mirror those on I_CTI but act on this
' call and take a second CallID only where two calls are involved.
Namespace TK
    Public Interface I_Call

#Region " Properties "
        ''' <summary>
        ''' State uses the CallStates codes declared on I_CTI; CallReason and CallOrigin likewise
        ''' use I_CTI's flag enums.
        ''' </summary>
        ReadOnly Property State() As I_CTI.CallStates
        ReadOnly Property CallId() As String
        ReadOnly Property CallingNumber() As String
        Property CallingName() As String
        ReadOnly Property LastRedirectionNumber() As String
        Property LastRedirectionName() As String
        ReadOnly Property DestinationNumber() As String
        Property DestinationName() As String
        ReadOnly Property ConnectedNumber() As String
        Property ConnectedName() As String
        ReadOnly Property RedirectionNumber() As String
        Property RedirectionName() As String
        ReadOnly Property RedirectingNumber() As String
        Property RedirectingName() As String
        ReadOnly Property UserUserInfo() As String


        'READONLY properties
        ReadOnly Property Incoming() As Boolean
        ReadOnly Property Extern() As Boolean
        ReadOnly Property ACDCall() As Boolean
        ReadOnly Property DDI() As String
        ReadOnly Property DDI_Info() As String
        ReadOnly Property CallTag() As String



        ReadOnly Property IsMakeCallPossible() As Boolean
        ReadOnly Property IsTransferCallPossible() As Boolean
        ReadOnly Property IsConferenceCallPossible() As Boolean
        ReadOnly Property IsTakeCallPossible() As Boolean
        ReadOnly Property IsReleaseCallPossible() As Boolean
        ReadOnly Property IsSwapHoldPossible() As Boolean
        ReadOnly Property IsHoldPossible() As Boolean
        ReadOnly Property IsUnHoldPossible() As Boolean
        ReadOnly Property IsStartRecordingPossible() As Boolean
        ReadOnly Property IsRedirectPossible() As Boolean

        ReadOnly Property CallReason() As I_CTI.CallReasons
        ReadOnly Property CallOrigin() As I_CTI.CallOrigins
        ReadOnly Property CallTime() As Date
        ReadOnly Property LastStatusDate() As Date
        ''' <summary>
        ''' NamesChecked is a TriState, so it holds True, False or UseDefault instead of a Boolean.
        ''' </summary>
        Property NamesChecked() As TriState
        Property IsJournalWritten() As Boolean

#End Region

#Region " Methods "
        Sub Dial(ByVal Destination As String)
        Sub ReleaseCall()
        Sub TakeCall()
        Sub HoldCall()
        Sub UnHold()
        Sub SwapHold(ByVal CallID As String)
        Sub Redirect(ByVal DestinationNumber As String)
        Sub Conference(ByVal CallID_2 As String)
        Sub Transfer(ByVal CallID_2 As String)
        Sub StartRecording(ByVal RecorderNb As String)
        ''' <summary>
        ''' Dispose is declared here directly; I_Call does not inherit IDisposable, so a Using block
        ''' cannot take an I_Call variable.
        ''' </summary>
        Sub Dispose()
#End Region

    End Interface
End Namespace
