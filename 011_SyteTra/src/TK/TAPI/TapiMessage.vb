' Keeps a shared, string-keyed registry of pending asynchronous requests, each tagged with line,
' call, request kind and a text parameter, alongside plain data carriers that bundle the arguments
' of line and call operations. A pending request registers itself on construction under its
' message ID, replacing any earlier entry with the same ID. It leaves the registry through
' FetchMessage, which marks it confirmed, or through Dispose. Entries older than 60 seconds are
' swept out whenever a new one is constructed and are disposed when the Message lookup reaches
' them. All registry state sits in one shared Collection, so every instance sees the same entries.
Namespace TK.TAPI
''' <summary>
''' Enthält Message Instancen und Command die nicht nativ über WinClient ausgeführt werden können
''' </summary>
Friend Class AsyncMessage
    Implements IDisposable

    ''' <summary>
    ''' Kind of pending request, stored in Reason and written to the trace when the message is
    ''' fetched.
    ''' </summary>
    Public Enum Reasons As Integer
        MakeCall = 0
        DropCall = 1
        SetupTransfer = 2
        SetupConference = 3
        SetAgentState = 4
        GetAgentState = 5
    End Enum

    Friend MessageID As Integer
    Friend LineID As Integer
    Friend CallId As Integer
    Friend Reason As Reasons
    Friend Parameter As String
    ''' <summary>
    ''' Set again in the constructor; every 60-second expiry check compares Now against this value.
    ''' </summary>
    Friend CreateTime As Date = Now
    ''' <summary>
    ''' Set only by FetchMessage, just before the entry leaves the registry.
    ''' </summary>
    Friend Confirmed As Boolean

#Region " Properties "
    ''' <summary>
    ''' VB Collection keyed by MessageID.ToString; keys are unique, so at most one pending entry
    ''' exists per ID.
    ''' </summary>
    Private Shared _AsyncronMessages As New Collection
    ''' <summary>
    ''' Looks up without removing: disposes each entry it reaches that is older than 60 seconds and
    ''' returns the first remaining match by ID, or Nothing. The property has no declared type, so
    ''' callers receive Object and must cast it.
    ''' </summary>
    Public Shared ReadOnly Property Message(ByVal MessageID As Integer)
        Get
            For Each msg As AsyncMessage In _AsyncronMessages
                If Now.Subtract(msg.CreateTime).TotalSeconds > 60 Then
                    msg.Dispose()
                ElseIf msg.MessageID = MessageID Then
                    Return msg
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Removes and returns the entry for the ID, setting Confirmed on it; returns Nothing when no
    ''' key matches. Unlike Message, it does no expiry check.
    ''' </summary>
    Public Shared Function FetchMessage(ByVal MessageID As Integer) As AsyncMessage
        If _AsyncronMessages.Contains(MessageID.ToString) Then
            Dim msg = DirectCast(_AsyncronMessages(MessageID.ToString), AsyncMessage)
            If Not msg Is Nothing Then
                msg.Confirmed = True
                Try
                    ' A failing Remove is only traced, so the fetched message is still returned to
                    ' the caller.
                    If _AsyncronMessages.Contains(MessageID.ToString) Then _AsyncronMessages.Remove(MessageID.ToString)
                    Logging.TraceInformation("Get Message: " & MessageID & " " & msg.Reason.ToString)
                Catch ex As Exception
                    Logging.TraceError("AsyncMessage not found: " & MessageID, ex)
                End Try
                Return msg
            End If
        End If
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Registers the new instance in the shared registry as a side effect, then sweeps out stale
    ''' entries.
    ''' </summary>
    Public Sub New(ByVal MessageID As Integer, ByVal LineID As Integer, ByVal CallId As Integer, ByVal Reason As Reasons, ByVal Parameter As String)
        Me.MessageID = MessageID
        Me.LineID = LineID
        Me.CallId = CallId
        Me.Reason = Reason
        Me.Parameter = Parameter
        Me.CreateTime = Now

        Try
            ' Collection keys must be unique, so Add would throw for a reused ID; the older entry
            ' is dropped here without being disposed.
            If _AsyncronMessages.Contains(MessageID.ToString) Then
                Logging.TraceWarning(String.Format("T_Line_MessageHandler::New | Removing already existing AsyncMessage (ID:{0}) to add new one with same ID", MessageID.ToString), Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
                _AsyncronMessages.Remove(MessageID.ToString)
            End If
            _AsyncronMessages.Add(Me, MessageID.ToString)
            ' Walks from the highest 1-based index down so that removing entry i does not shift
            ' entries still to be visited. Example: with three entries where the second is 61
            ' seconds old, i=3 is kept, i=2 is removed, and i=1 is still at index 1.
            For i = _AsyncronMessages.Count To 1 Step -1
                Dim p_AsyncMessage As AsyncMessage = Nothing
                Try
                    p_AsyncMessage = DirectCast(_AsyncronMessages(i), AsyncMessage)
                    ' Strictly greater than 60, so an entry exactly 60 seconds old survives this
                    ' sweep.
                    If Now.Subtract(p_AsyncMessage.CreateTime).TotalSeconds > 60 Then
                        Logging.TraceWarning(String.Format("T_Line_MessageHandler::New | Removing AsyncMessage (ID:{0}) older than 60 seconds", p_AsyncMessage.MessageID.ToString), Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
                        ' Removed before Dispose, so Dispose finds no key and does not remove it
                        ' again.
                        _AsyncronMessages.Remove(p_AsyncMessage.MessageID.ToString)
                        p_AsyncMessage.Dispose()
                    End If
                Catch ex As Exception
                    Logging.TraceError(ex)
                Finally
                    p_AsyncMessage = Nothing
                End Try
            Next


        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the explicit Dispose path (disposing True) removes the entry from the registry; the
        ' flag is set either way, so a second call does nothing.
        If Not Me.disposedValue Then
            If disposing Then
                If _AsyncronMessages.Contains(MessageID.ToString) Then _AsyncronMessages.Remove(MessageID.ToString)
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region
End Class

''' <summary>
''' Holder for seven integer values passed as one object; the constructor copies each argument to
''' the field of the same name without checks.
''' </summary>
Friend Class TapiMessage
    Public ID As Integer
    Public DeviceID As Integer
    Public MsgID As Integer
    Public CallbackInstance As Integer
    Public Parameter1 As Integer
    Public Parameter2 As Integer
    Public Parameter3 As Integer

    Sub New(ByVal ID As Integer, ByVal DeviceID As Integer, ByVal MsgID As Integer, ByVal CallbackInstance As Integer, _
                     ByVal Parameter1 As Integer, ByVal Parameter2 As Integer, ByVal Parameter3 As Integer)
        Me.ID = ID
        Me.DeviceID = DeviceID
        Me.MsgID = MsgID
        Me.CallbackInstance = CallbackInstance
        Me.Parameter1 = Parameter1
        Me.Parameter2 = Parameter2
        Me.Parameter3 = Parameter3
    End Sub
End Class

''' <summary>
''' Arguments for placing a call on a line. The single constructor assigns every field, so the
''' recording defaults below are always overwritten by the caller's values.
''' </summary>
Friend Class MakeCallMessage
    Public LineID As Integer
    Public PhoneNumber As String
    Public ProjektCode As String
    Public CallingNumber As String
    Public IgnoreTK_Settings As Boolean
    Public StartVoiceRecording As Boolean = False
    Public RecordingSuffix As String = ""

    Sub New(ByVal LineID As Integer, ByVal PhoneNumber As String, ByVal ProjektCode As String, ByVal CallingNumber As String, _
                     ByVal IgnoreTK_Settings As Boolean, ByVal StartVoiceRecording As Boolean, ByVal RecordingSuffix As String)
        Me.LineID = LineID
        Me.PhoneNumber = PhoneNumber
        Me.ProjektCode = ProjektCode
        Me.CallingNumber = CallingNumber
        Me.IgnoreTK_Settings = IgnoreTK_Settings
        Me.StartVoiceRecording = StartVoiceRecording
        Me.RecordingSuffix = RecordingSuffix
    End Sub
End Class

''' <summary>
''' Line plus the suffix to use when starting a recording on it.
''' </summary>
Friend Class StartRecordingMessage
    Public LineID As Integer
    Public RecorderSuffix As String

    Sub New(ByVal LineID As Integer, ByVal RecorderSuffix As String)
        Me.LineID = LineID
        Me.RecorderSuffix = RecorderSuffix
    End Sub
End Class

''' <summary>
''' Line, call and the digits to dial on that call.
''' </summary>
Friend Class Dial
    Public LineID As Integer
    Public CallID As Integer
    Public NumberToDial As String

    Sub New(ByVal LineID As Integer, ByVal CallID As Integer, ByVal NumberToDial As String)
        Me.LineID = LineID
        Me.CallID = CallID
        Me.NumberToDial = NumberToDial
    End Sub
End Class

''' <summary>
''' Only identifies the line whose agent status is to be refreshed.
''' </summary>
Friend Class RefeshAgentStatus
    Public LineID As Integer

    Sub New(ByVal LineID As Integer)
        Me.LineID = LineID
    End Sub
End Class

''' <summary>
''' Line and the call to add to a conference on it.
''' </summary>
Friend Class AddToConference
    Public LineID As Integer
    Public CallID As Integer

    Sub New(ByVal LineID As Integer, ByVal CallID As Integer)
        Me.LineID = LineID
        Me.CallID = CallID
    End Sub
End Class

''' <summary>
''' CallID is a String here, while AddToConference and Dial use Integer.
''' </summary>
Friend Class TakeCall
    Public LineID As Integer
    Public CallID As String

    Sub New(ByVal LineID As Integer, ByVal CallID As String)
        Me.LineID = LineID
        Me.CallID = CallID
    End Sub
End Class

''' <summary>
''' Same shape as TakeCall: line number plus call identifier as a String.
''' </summary>
Friend Class ReleaseCall

#Region "Methods, Properties, and Fields"

    Public LineID As Integer
    Public CallID As String

#End Region

#Region "Construction and Destruction"

    Public Sub New(ByVal LineID As Integer, ByVal CallID As String)
        Me.LineID = LineID
        Me.CallID = CallID
    End Sub

#End Region

End Class

''' <summary>
''' Line and first call as integers, the second call as a String, and the transfer mode taken from
''' Public_Enums.LINETRANSFERMODE.
''' </summary>
Friend Class CompleteTranfer
    Public LineID As Integer
    Public CallID As Integer
    Public CallId_2 As String
    Public Mode As Public_Enums.LINETRANSFERMODE
    Sub New(ByVal LineID As Integer, ByVal CallID As Integer, ByVal CallId_2 As String, ByVal Mode As Public_Enums.LINETRANSFERMODE)
        Me.LineID = LineID
        Me.CallID = CallID
        Me.CallId_2 = CallId_2
        Me.Mode = Mode
    End Sub
End Class


End Namespace
