' Lays out one person's appointments for one day in 49 slots, Raster(0) to Raster(48). It counts
' how many appointments overlap and gives each a side-by-side position. AddAppointment registers
' each appointment once by DB_Key and adds it to every slot it covers. ReorganizeTasks then sets
' MaxCount and PosNb on the tasks and marks the column calculated. Any later AddAppointment clears
' the whole column, so every appointment must be added again before the next reorganize.
Imports TELVOVAN.PL
Public Class cPersonColumn
    Public Class cAppRaster
        Public MaxCount As Integer
        Public colAppIt As New System.Collections.ArrayList
    End Class

    ''' <summary>
    ''' Bound 48 gives 49 elements, indices 0 to 48. A slot stays Nothing until some appointment
    ''' covers it.
    ''' </summary>
    Public Raster(48) As cAppRaster
    Public Tasks As New Collection
    Public IsCalculated As Boolean
    Public DayDate As Date
    Public PersonID As String
    Public AuftragID As String
    Public Top As Integer
    Public Sub New(ByVal DayDate As Date, ByVal PersonID As String)
        Me.DayDate = DayDate
        Me.PersonID = PersonID
    End Sub
    Public Sub New(ByVal DayDate As Date, ByVal PersonID As String, ByVal AuftragID As String)
        Me.DayDate = DayDate
        Me.PersonID = PersonID
        Me.AuftragID = AuftragID
    End Sub
    Public Sub ResetColumn()
        Me.IsCalculated = False
        Tasks.Clear()

        For j As Integer = 0 To 48
            Raster(j) = Nothing
        Next

    End Sub
    Public Sub AddAppointment(Appointment As Appointment)
        ' Adding after a calculation starts over from an empty column.
        If isCalculated = True Then ResetColumn()
        Dim i As Integer

        ' A second appointment with the same DB_Key is ignored.
        If Not Tasks.Contains(Appointment.DB_Key) Then

            Dim cTask As cTask = New cTask(Appointment.DB_Key, Appointment)

            cTask.TaskBegin = Appointment.StartDate
            cTask.TaskEnde = Appointment.EndDate
            cTask.DayOfThisTask = DayDate
            Tasks.Add(cTask, Appointment.DB_Key)


            ' Covers DURATION slots starting at TerminStart; for example, start 10 with duration 3
            ' fills slots 10, 11 and 12. Slots beyond 48 are dropped.
            For i = Appointment.TerminStart To Appointment.TerminStart + Appointment.DURATION - 1
                If i > 48 Then
                    Exit For
                End If

                If Raster(i) Is Nothing Then Raster(i) = New cAppRaster()
                Raster(i).colAppIt.Add(cTask)
            Next
        End If
    End Sub
    Public Sub ReorganizeTasks()
        Dim j As Integer
        Dim Appointment As cTask
        Dim Max As Integer
        Dim loopagain As Boolean
        Dim Pos As Integer
        ' Counts are rebuilt from scratch on every call.
        For Each Appointment In Tasks
            Appointment.MaxCount = 0
        Next

        For j = 0 To 48
            If Not Raster(j) Is Nothing Then
                If Raster(j).colAppIt.Count > 0 Then
                    Raster(j).MaxCount = 0
                    ' First pass: each task's MaxCount becomes the largest number of tasks sharing
                    ' any one of its slots. PosNb is cleared for the position pass below.
                    For Each Appointment In Raster(j).colAppIt
                        Appointment.PosNb = 0
                        If Appointment.MaxCount < Raster(j).colAppIt.Count Then
                            Appointment.MaxCount = Raster(j).colAppIt.Count
                        End If
                    Next
                    ' After the loop, Appointment is the slot's last task, so the slot takes that
                    ' task's MaxCount.
                    Raster(j).MaxCount = Appointment.MaxCount

                Else
                    Raster(j) = Nothing
                End If
            End If
        Next

        ' Repeats until no slot raises its count, so the maximum spreads along chains of overlaps.
        ' For example, if A shares slot 0 with B and shares slot 2 with C and D, B ends with 3,
        ' not 2.
        Do While loopagain = False
            loopagain = True
            For j = 0 To 48
                Max = 0
                If Not Raster(j) Is Nothing Then
                    For Each Appointment In Raster(j).colAppIt
                        If Raster(j).MaxCount < Appointment.MaxCount Then
                            Max = Appointment.MaxCount
                            Raster(j).MaxCount = Max
                        End If

                    Next
                    If Max > 0 Then
                        loopagain = False
                        For Each Appointment In Raster(j).colAppIt
                            Appointment.MaxCount = Max
                        Next
                    End If
                End If
            Next
        Loop

        ' Positions are given in the slot where a task starts, counting from 1 and skipping
        ' numbers already held by tasks in that slot. For example, with A=1 and B=2 from slot 0,
        ' tasks C and D starting at slot 2 beside A get 2 and 3.
        For j = 0 To 48
            Pos = 1
            If Not Raster(j) Is Nothing Then
                For Each Appointment In Raster(j).colAppIt
                    If Not Appointment.DBObject Is Nothing Then
                        If Appointment.DBObject.TerminStart = j Then
                            Pos = FreePos(Raster(j).colAppIt, Pos)
                            Appointment.PosNb = Pos
                            Pos = Pos + 1
                        End If
                    End If
                Next
            End If
        Next
        IsCalculated = True

    End Sub
    ''' <summary>
    ''' Returns the smallest number from Pos upward that no task in col holds. After each clash the
    ''' scan restarts, because an earlier task may hold the bumped number.
    ''' </summary>
    Public Function FreePos(col As System.Collections.ArrayList, Pos As Integer) As Integer
        Dim Appointment As cTask
        Dim IsPoss As Boolean
        Do
            IsPoss = True
            For Each Appointment In col
                If Appointment.PosNb = Pos Then
                    Pos = Pos + 1
                    IsPoss = False
                    Exit For
                End If
            Next
        Loop Until IsPoss
        Return Pos
    End Function
End Class
