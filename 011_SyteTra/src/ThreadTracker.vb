Imports System.Threading
Imports System.Diagnostics
''' <summary>
''' Hilfsklassen um genauere Namen in Threads Anzuteigen
''' </summary>
''' <remarks></remarks>
Public Class ThreadTracker

    ''' <summary>
    ''' Info über ThreadNamen holen
    ''' </summary>
    ''' <remarks> EldeTia-Assembly:  7.00.310 </remarks>
    Private Shared _ThreadInfoList As New Dictionary(Of Integer, ThreadTrackingInfo)
    ''' <summary>
    ''' Inof über ThreadNamen holen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ThreadInfoList As Dictionary(Of Integer, ThreadTrackingInfo)
        Get
            ' The field is already created where it is declared, so this only rebuilds it if it
            ' has been set to Nothing.
            If _ThreadInfoList Is Nothing Then
                _ThreadInfoList = New Dictionary(Of Integer, ThreadTrackingInfo)
            End If
            Return _ThreadInfoList
        End Get
    End Property
    ''' <summary>
    ''' Bekanntgeben des aktuellen Threadnamens
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddThread(Optional ByVal Name As String = "")
        Try
            ' The same dictionary is also keyed by ProcessThread.Id in UpdateAllThreads and
            ' LogAllThreads, so a name given here attaches to those entries only when the two ids
            ' match.
            Dim ID As Integer = WinAPI.Kernel32.GetCurrentThreadId
            ' The name falls back from the argument to the managed Thread.Name, then to the id in
            ' angle brackets, for example "<4812>".
            If String.IsNullOrEmpty(Name) Then
                Dim thrdCurrent As Thread = Thread.CurrentThread
                If Not String.IsNullOrEmpty(thrdCurrent.Name) Then
                    Name = thrdCurrent.Name
                Else
                    Name = "<" & ID & ">"
                End If
            End If
            ' A repeated call for the same thread only renames the existing entry and keeps its
            ' stored ProcessorTime. Any exception in this method is silently swallowed.
            SyncLock ThreadInfoList
                If Not ThreadInfoList.ContainsKey(ID) Then
                    Dim Info As New ThreadTrackingInfo(ID, Name)
                    ThreadInfoList.Add(ID, Info)
                Else
                    ThreadInfoList(ID).Name = Name
                End If
            End SyncLock
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Alle momentan aktiven Threads hinzufügen
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub UpdateAllThreads()
        Try
            ' For a known id, the thread's current TotalProcessorTime is stored as the baseline
            ' that LogAllThreads later subtracts. A new id gets an "<id>" placeholder with a zero
            ' baseline, so its baseline is only recorded on the next call. Entries for threads
            ' that have ended are never removed.
            For Each thread As ProcessThread In Process.GetCurrentProcess.Threads
                Dim Info As ThreadTrackingInfo = Nothing
                'Vorhanden?

                SyncLock ThreadInfoList
                If ThreadInfoList.ContainsKey(thread.Id) Then
                    ThreadInfoList(thread.Id).ProcessorTime = thread.TotalProcessorTime
                Else

                        Info = New ThreadTrackingInfo(thread.ID, "<" & thread.ID & ">")
                        ThreadInfoList.Add(thread.ID, Info)
                End If
                End SyncLock


            Next
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loggen aller Threadnamen
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub LogAllThreads()

        Try
            Logging.TraceInformation("CurrentProcess.Threads.Count: " & Process.GetCurrentProcess.Threads.Count)
            For Each thread As ProcessThread In Process.GetCurrentProcess.Threads
                Dim Txt As String = ""
                Dim Time As System.TimeSpan = thread.TotalProcessorTime
                'Vorhanden?
                Dim Info As ThreadTrackingInfo = Nothing
                If ThreadInfoList.ContainsKey(thread.ID) Then
                    Info = ThreadInfoList(thread.ID)

                    ' The id, a tab and the name are padded with spaces and then cut to 45
                    ' characters, which keeps the columns aligned and truncates long names.
                    Txt &= "THREAD ID: " & (CStr(Info.ID) & vbTab & Info.Name & "                                         ").Substring(0, 45)


                    ' Time becomes the CPU time used since the last UpdateAllThreads call for this
                    ' thread. For a thread without an entry, Time stays at its full
                    ' TotalProcessorTime.
                    Time -= Info.ProcessorTime
                    Txt &= "PROCESSOR TIME: " & Time.ToString
                Else
                    Txt &= "THREAD ID: " & (CStr(thread.Id) & vbTab & "  -No Name-                                                               ").Substring(0, 45)
                End If

                With thread
                    Txt = Txt & vbTab & " TotalProcessorTime: " & .TotalProcessorTime.ToString & "    UserProcessorTime: " & .UserProcessorTime.ToString & "   PrivilegedProcessorTime: " & .PrivilegedProcessorTime.ToString
                    Txt = Txt & "   ThreadState: " & .ThreadState.ToString
                    ' WaitReason is only read for threads in the Wait state, because ProcessThread
                    ' refuses it in any other state.
                    If .ThreadState = System.Diagnostics.ThreadState.Wait Then
                        Txt = Txt & "   WaitReason: " & .WaitReason.ToString
                    End If
                    ' Five seconds or more of CPU time since the baseline turns the line into a
                    ' warning. For example, a total of 12 s against a 9 s baseline gives 3 s and
                    ' is logged as information, while a 6 s difference is logged as a warning.
                    If Time.TotalSeconds < 5 Then
                        Logging.TraceInformation(Txt)
                    Else
                        Logging.TraceWarning(Txt)
                    End If
                End With
            Next
            Logging.TraceInformation("Finished LogAllThreads    ThreadInfoList.Count: " & ThreadInfoList.Count)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

End Class
''' <summary>
''' ThreadTrackingInfo
''' </summary>
''' <remarks></remarks>
Public Class ThreadTrackingInfo
    ''' <summary>Name</summary>
    Public Name As String
    Public ID As Integer

    ''' <summary>
    ''' Prozessor ZeitSummenwert mit dem ich vor einem Check vergleichen kann
    ''' </summary>
    ''' <remarks></remarks>
    Public ProcessorTime As TimeSpan

    ''' <summary>
    ''' ProcessorTime starts at zero here and is only set by UpdateAllThreads.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal Name As String)
        Me.ID = ID
        Me.Name = Name
    End Sub
End Class
