' Reads the status of one address on a TAPI line into a LINEADDRESSSTATUS structure and exposes
' its fields. Refresh must run first: it sizes the structure, calls lineGetAddressStatus and
' returns what CheckError makes of the result code. The read-only properties then return the
' stored counters and flags, or pull the variable-length strings out of the buffer.
Imports SyteTra.TK.TAPI.TAPI32
Imports System.Diagnostics
Imports SyteTra.TK.TAPI

Namespace TK.TAPI
Public Class Line_AdressStatus
    Friend LineAddressStatus As New LINEADDRESSSTATUS
    Private _LineID As Integer
    ''' <summary>
    ''' The fixed part of LINEADDRESSSTATUS is 16 four-byte fields, 64 bytes, which come before the
    ''' variable-length data.
    ''' </summary>
    Private _HEADERLENGTH As Integer = 64
    '----------------------------------------------------------------------------------------------------
    Friend Function Refresh(ByVal LineID As Integer, ByVal AddressID As Integer) As System.Exception

        _LineID = LineID
        ' dwTotalSize tells TAPI how much memory it may fill: the 64-byte header plus 512 bytes of
        ' variable data.
        LineAddressStatus.dwTotalSize = (512 + _HEADERLENGTH)

        Dim Res As Integer = lineGetAddressStatus(LineID, AddressID, LineAddressStatus)
        ' A negative result is a LINEERR code, and in that case the size TAPI reported as needed
        ' is logged for diagnosis.
        If Res < 0 Then
            Logging.TraceInformation("LineAddressStatus- Needed Size: " & CStr(LineAddressStatus.dwNeededSize))
        End If

        Dim tmpRet As LINEERR
        tmpRet = CType(Res, LINEERR)
        Dim m_FunctionName As String = "Line_AddressStatus"
        ' The exception CheckError builds from the code, traced at error level, is returned
        ' instead of thrown. Nothing means the call succeeded.
        Dim m_Error As System.Exception = CheckError(tmpRet, m_FunctionName, TraceLevel.Error)
        Res = tmpRet
        Return m_Error
    End Function

    '===========================================================
    '===========================================================
    Public ReadOnly Property DevSpecific() As String
        Get
            With LineAddressStatus
                ' TAPI offsets count from the start of the structure, so the header length is
                ' passed along for ExractString to map offset and size into Buffer.
                Return ExractString(.dwDevSpecificOffset, .dwDevSpecificSize, .Buffer, _HEADERLENGTH)
            End With
        End Get
    End Property
    Public ReadOnly Property ForwardNumEntries() As Integer
        Get
            Return LineAddressStatus.dwForwardNumEntries
        End Get
    End Property
    Public ReadOnly Property AddressFeatures() As Public_Enums.LINEADDRFEATURE
        Get
            ' The raw flags are cast to the public LINEADDRFEATURE enum so callers can test
            ' individual features.
            Return CType(LineAddressStatus.dwAddressFeatures, Public_Enums.LINEADDRFEATURE)
        End Get
    End Property
    Public ReadOnly Property Frorward() As String
        Get
            With LineAddressStatus
                Return ExractString(.dwForwardOffset, .dwForwardSize, .Buffer, _HEADERLENGTH)
            End With
        End Get
    End Property
    Public ReadOnly Property NumActiveCalls() As Integer
        Get
            Return LineAddressStatus.dwNumActiveCalls
        End Get
    End Property
    Public ReadOnly Property NumInUse() As Integer
        Get
            Return LineAddressStatus.dwNumInUse
        End Get
    End Property
    Public ReadOnly Property NumOnHoldCalls() As Integer
        Get
            Return LineAddressStatus.dwNumOnHoldCalls
        End Get
    End Property
    Public ReadOnly Property NumOnHoldPendCalls() As Integer
        Get
            Return LineAddressStatus.dwNumOnHoldPendCalls
        End Get
    End Property
    Public ReadOnly Property NumRingsNoAnswer() As Integer
        Get
            Return LineAddressStatus.dwNumRingsNoAnswer
        End Get
    End Property
    Public ReadOnly Property TerminalModes() As String
        Get
            With LineAddressStatus
                Return ExractString(.dwTerminalModesOffset, .dwTerminalModesSize, .Buffer, _HEADERLENGTH)
            End With
        End Get
    End Property

    '===========================================================

    Public Sub New()

    End Sub
End Class
End Namespace
