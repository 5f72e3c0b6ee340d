' Acts as an event hub and a periodic refresher for registered grids. The constructor makes the
' new instance the global mySession and starts a two-minute timer. On each tick,
' RedrawAllAppointment calls RefreshAll on every registered grid, and any grid whose call throws
' is dropped from the list. SendAction, SendShowTaskList and OpenAppointment only raise events for
' their subscribers. Dispose stops the timer and clears the global, but only if it still points to
' this instance.
Imports SyteTra.Logging
Imports TELVOVAN.PL

Public Class Session

    Implements IDisposable


    Public Event AppointmentShow(ByVal Appointment As TELVOVAN.PL.Appointment)
    Public Event ShowAuftragsList(ByVal Sender As Object, ByRef ListOfSelectedAuftäge As Microsoft.VisualBasic.Collection)
    Public Event Action(ByVal ActionClass As Object)

    ''' <summary>
    ''' Returns the global instance, which can differ from Me if another Session was constructed
    ''' later.
    ''' </summary>
    Public ReadOnly Property CurrentSession() As Session
        Get
            Return mySession
        End Get
    End Property

    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer

    Public Sub New()
        ' The most recently constructed Session replaces the global one.
        mySession = Me

        RefreshTimer = New System.Windows.Forms.Timer
        ' 120000 ms is two minutes.
        RefreshTimer.Interval = 120000
        RefreshTimer.Start()
    End Sub

    Friend Sub SendAction(ByVal ActionClass As Object)
        RaiseEvent Action(ActionClass)
    End Sub
    Friend Function SendShowTaskList(ByVal sender As Object, ByRef ListOfSelectedAuftäge As Microsoft.VisualBasic.Collection) As Object
        ' The collection is passed ByRef, so a handler can replace it and the caller sees the new
        ' collection.
        RaiseEvent ShowAuftragsList(sender, ListOfSelectedAuftäge)
    End Function

    Friend Sub OpenAppointment(ByVal Appointment As TELVOVAN.PL.Appointment)
        RaiseEvent AppointmentShow(Appointment)
    End Sub

    Private MyGridCol As New ArrayList
    Friend Sub RegisterGrid(ByRef Grid As Object)
        ' A grid registered twice is stored once. Registering also makes sure the timer is
        ' running.
        If Not MyGridCol.Contains(Grid) Then
            MyGridCol.Add(Grid)
        End If
        RefreshTimer.Start()
    End Sub
    Friend Sub UnregisterGrid(ByRef Grid As Object)
        Try
            If MyGridCol.Contains(Grid) Then
                MyGridCol.Remove(Grid)
            End If
        Catch ex As Exception
            TraceError(ex)
        End Try
    End Sub

    Public Sub RedrawAllAppointment(ByVal ActiveForm As System.Windows.Forms.Form)


        Try
            Dim x As Short
            Dim MyTrgGrid As Object
            ' Walks backwards so that RemoveAt does not shift grids not yet visited. For example,
            ' with three grids, if index 1 fails and is removed, index 0 is still processed.
            For x = MyGridCol.Count - 1 To 0 Step -1
                TraceInformation("RedrawAllAppointment ->" & x)
                MyTrgGrid = MyGridCol(x)
                Try
                    ' Late-bound call. Any exception, including a missing RefreshAll, unregisters
                    ' that grid.
                    MyTrgGrid.RefreshAll()
                Catch ex As Exception
                    MyGridCol.RemoveAt(x)
                End Try
            Next
        Catch ex As Exception

            TraceError(ex)
        End Try

        ' Makes sure the timer keeps running after each redraw, whether or not the loop above
        ' threw.
        RefreshTimer.Interval = 120000
        RefreshTimer.Start()

        Try
            ' Forces a full garbage collection after every refresh pass.
            GC.Collect()
        Catch ex As Exception
            TraceWarning(ex)
        End Try
    End Sub

    Private Sub RefreshTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshTimer.Tick
        RedrawAllAppointment(Nothing)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag turns repeated Dispose calls into no-ops.
        If Not Me.disposedValue Then
            If disposing Then
                ' After the current session is disposed, CurrentSession returns Nothing until another Session is created.
                If mySession Is Me Then
                    mySession = Nothing
                End If
                ' Disposing the timer stops further ticks, so the grids are no longer refreshed.
                If Not RefreshTimer Is Nothing Then
                    RefreshTimer.Dispose()
                    RefreshTimer = Nothing
                End If

            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region


End Class
