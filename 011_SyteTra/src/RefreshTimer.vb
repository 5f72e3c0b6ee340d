#Region "Partial"

'''<summary>
''' RefreshTimer Base class
'''</summary>
Partial Public Class RefreshTimer
    Inherits System.Windows.Forms.Timer

#Region "Events"
    ''' <summary>
    ''' Raised after the base Tick event with flags showing which slower periods are due on this
    ''' tick.
    ''' </summary>
    Public Event OnRefreshTick(ByVal e As RefreshTimerEventArgs)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Zähler 1000ms
    ''' </summary>
    Property Count_1000ms As Integer
    ''' <summary>
    ''' Zähler 500ms
    ''' </summary>
    Property Count_500ms As Integer
    ''' <summary>
    ''' Zähler 200ms
    ''' </summary>
    Property Count_200ms As Integer
    ''' <summary>
    ''' Zähler 100ms
    ''' </summary>
    Property Count_100ms As Integer

#End Region

#Region "Methods"
    Protected Overrides Sub OnTick(ByVal e As EventArgs)
        Dim ex As New RefreshTimerEventArgs

        With ex
            ' Restarts all counters before the 100 ms count would overflow, so the next tick
            ' counts as 1 again and sets all four flags.
            If Count_100ms = Integer.MaxValue Then
                Count_1000ms = 0
                Count_500ms = 0
                Count_200ms = 0
                Count_100ms = 0
            End If


            Count_100ms = Count_100ms + 1
            .Tick_100ms = True

            ' Odd counts 1, 3, 5 fire the 200 ms flag, so it fires on every second tick.
            If (Count_100ms And 1) = 1 Then
                Count_200ms = Count_200ms + 1
                .Tick_200ms = True
            End If

            ' Counts 1, 6, 11 give every fifth tick; likewise Mod 10 gives 1, 11, 21. The first
            ' tick therefore raises all four flags.
            If Count_100ms Mod 5 = 1 Then
                Count_500ms = Count_500ms + 1
                .Tick_500ms = True
            End If

            If Count_100ms Mod 10 = 1 Then
                Count_1000ms = Count_1000ms + 1
                .Tick_1000ms = True
            End If

            .Count_100ms = Count_100ms
            .Count_200ms = Count_200ms
            .Count_500ms = Count_500ms
            .Count_1000ms = Count_1000ms
        End With

        ' Both the base Tick handlers and OnRefreshTick handlers run inside this block, so a
        ' throwing handler is logged and does not stop later ticks.
        Try
            MyBase.OnTick(ex)
            RaiseEvent OnRefreshTick(ex)
        Catch ex1 As Exception
            Logging.TraceError(ex1)
        End Try
    End Sub
#End Region

End Class

#End Region

#Region "Class"
Partial Public Class RefreshTimer

    ''' <summary>
    ''' Carries this tick's flags and a snapshot of the counters, so handlers need not read the
    ''' timer's properties.
    ''' </summary>
    Public Class RefreshTimerEventArgs
        Inherits EventArgs


        Property Tick_100ms() As Boolean
        Property Tick_200ms() As Boolean
        Property Tick_500ms() As Boolean
        Property Tick_1000ms() As Boolean

        ''' <summary>
        ''' Zähler 1000ms
        ''' </summary>
        Property Count_1000ms As Integer
        ''' <summary>
        ''' Zähler 500ms
        ''' </summary>
        Property Count_500ms As Integer
        ''' <summary>
        ''' Zähler 200ms
        ''' </summary>
        Property Count_200ms As Integer
        ''' <summary>
        ''' Zähler 100ms
        ''' </summary>
        Property Count_100ms As Integer

    End Class

    Public Sub New()
        MyBase.New()
        ' A 100 ms interval is the base unit the divisors in OnTick assume; the timer starts as
        ' soon as it is constructed.
        Interval = 100
        Start()
    End Sub

End Class
#End Region
