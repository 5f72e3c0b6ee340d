' Shows hover or click popups for registered Windows Forms controls and animates them through
' fade-in, shown, fade-out and hide states. Add stores a PopupInfo for each control in a shared
' dictionary and hooks the control's events. The click and hover handlers check the info's mode
' flags and pass it to ShowPopupForm. ShowPopupForm reuses a form already tied to that info or
' creates a new one, disposes other unpinned forms, records the new form in the shared form list
' and starts the effect timer. Each timer tick walks that list under a lock, advances each form's
' opacity and state, drops forms that are no longer created, and stops the timer once the list is
' empty.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Forms

Public Class PopUpManager
    ''' <summary>
    ''' Hover popups are allowed only while this time is in the past, so MinValue means hover is
    ''' never suspended at start.
    ''' </summary>
    Private Shared _SuspendHoverPopupTime As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Registry of controls with popups; keys are the control instances, and each value's
    ''' LinkedControl points back to its key.
    ''' </summary>
    Shared ListOfControls As New Dictionary(Of Control, PopupInfo)
    Public Shared ReadOnly Property PopupInfo(ByVal Control As Control) As PopupInfo
        Get
            ' Unregistered controls get a fresh placeholder info on every call, so callers cannot
            ' tell it from a real entry by reference.
            If ListOfControls.ContainsKey(Control) Then
                Return ListOfControls(Control)
            Else
                Return New PopupInfo("NOT FOUND", "NOT FOUND")
            End If
        End Get
    End Property
    Private Shared Property FadeOutTimer
    ''' <summary>
    ''' Durations and delays are in milliseconds and are used by the timer tick; at a 50 ms tick,
    ''' the 100 ms fade-in spans about two ticks.
    ''' </summary>
    Public Shared FadeIn_ms As Integer = 100
    Public Shared FadeOut_ms As Integer = 200
    Public Shared FadeInDelay_ms As Integer = 0 'Delay until fade in starts
    Public Shared FadeOutDelay_ms As Integer = 500  'Delay until fad out starts

    ''' <summary>
    ''' Every popup form the manager has shown and not yet cleaned up; the effect timer and
    ''' ShowPopupForm both lock on this list.
    ''' </summary>
    Shared ListOfPopupForms As New List(Of PopUpForm)

    Public Shared Sub Add(ByVal Control As Control, ByVal PopupInfo As PopupInfo)
        Try
            ' A second Add for an already registered control is ignored, so the first PopupInfo
            ' stays in use.
            If Not ListOfControls.ContainsKey(Control) Then
                ' Without an info, a default one is built with the control's name as title and its
                ' Text as body.
                If PopupInfo Is Nothing Then
                    PopupInfo = New PopupInfo
                    PopupInfo.Titel = Control.Name
                    If Control.GetType().GetProperty("Text") IsNot Nothing Then PopupInfo.BodyText = Control.Text
                End If
                PopupInfo.LinkedControl = Control
                ListOfControls.Add(Control, PopupInfo)

                ' Disposed is hooked so a destroyed control removes itself from the registry
                ' through C_Disposed.
                AddHandler Control.Disposed, AddressOf C_Disposed
                AddHandler Control.MouseClick, AddressOf C_MouseClick
                AddHandler Control.MouseHover, AddressOf C_MouseHover

                End If
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub Remove(ByVal Control As Control)
        Try
            If ListOfControls.ContainsKey(Control) Then
                ' The back-reference is cleared before the entry is dropped, so anyone still
                ' holding the info no longer reaches the control.
                ListOfControls.Item(Control).LinkedControl = Nothing
                ListOfControls.Remove(Control)

                RemoveHandler Control.Disposed, AddressOf C_Disposed
                RemoveHandler Control.MouseClick, AddressOf C_MouseClick
                RemoveHandler Control.MouseHover, AddressOf C_MouseHover
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Shared Sub C_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles C.Disposed
        Try
            ' Passing the sender here relies on its implicit conversion from Object to Control.
            Remove(sender)
        Catch ex As Exception
        End Try
    End Sub
    Private WithEvents C As Control    'CONTROL
    Private Shared WithEvents EffectTimer As System.Windows.Forms.Timer
    Private Const HWND_NOTOPMOST As Short = -2
    Public Delegate Sub OpenEventHandler(ByVal sender As Object, ByVal e As PopupForm_EventArgs)
    Public Shared Event Open As OpenEventHandler
    Public Shared Sub ShowPopupForm(ByVal PopupInfo As PopupInfo, ByVal Location As System.Drawing.Point, Optional IsPinned As Boolean = False)
        Dim LPopupForm As PopUpForm
        Try
            ' TryEnter without a timeout returns at once, so if the lock cannot be taken the
            ' request is dropped and no popup is shown.
            If Monitor.TryEnter(ListOfPopupForms) Then
                Try
                If True Then
                    For Each LPopupForm In ListOfPopupForms
                        If LPopupForm.Created And Not LPopupForm.IsDisposed Then

                            'ARE AT THE SAMP POPUP
                            If LPopupForm.PopupInfo Is PopupInfo Then 'Same SchoolClass
                                ' A form already showing this info only has its pin state updated;
                                ' no new form is made.
                                If LPopupForm.Visible Then
                                    LPopupForm.IsPinned = IsPinned
                                    Exit Sub
                                Else
                                    'POPUP IS OPEN BUT NOT VISIBLE RE-SHOW FORM

                                    LPopupForm.Show(PopupInfo.LinkedControl.FindForm, PopupInfo, Location, 1)
                                    LPopupForm.IsPinned = IsPinned
                                    Exit Sub
                                End If
                            End If

                            'CLOSE POPUPFORM
                            If LPopupForm.IsPinned = False And LPopupForm.SuspendHide = False Then


                            End If

                        End If
                    Next

                    'GONE THRU ALL FORMS BUT NO VISIBLE FORM THAN CREATE NEW FORM 
                    Dim LPopupForm2 As PopUpForm
                    ' A PopupInfo may name its own form type; otherwise the plain PopUpForm is
                    ' used.
                    If PopupInfo.PopupForm Is Nothing Then
                        LPopupForm2 = New PopUpForm
                    Else
                        Try
                            ' With False, only a public parameterless constructor is accepted; if
                            ' creation fails, the error is logged and a plain PopUpForm is used.
                            LPopupForm2 = Activator.CreateInstance(PopupInfo.PopupForm, False) 'SO FUNKTIONIERT DIE VARABLE LPopupForm2 ZWEISCHEN DEM KONSTRUKTOR  Anscheinden gibt es wenn, eine Klass die aus PopupFenster ableitet ein Problem mit Show(...wenn, eine Klass die aus PopupFenster ableitet
                        Catch ex As Exception
                            Logging.TraceError(ex)
                            LPopupForm2 = New PopUpForm
                        End Try
                    End If
                    LPopupForm2.Effect = PopUpForm.EffectType.FadeIn
                    LPopupForm2.IsPinned = IsPinned
                    ' Open is raised before Show, so handlers receive the new form before it
                    ' appears.
                    RaiseEvent Open(PopupInfo, New PopupForm_EventArgs(PopupInfo, LPopupForm2))
                    LPopupForm2.Show(PopupInfo.LinkedControl.FindForm, PopupInfo, Location, 0.02)


                    'Close all form
                    For Each LPopupForm3 In ListOfPopupForms
                        If LPopupForm3.Created And Not LPopupForm3.IsDisposed Then
                            ' Every created form that is not pinned, not suspended and for which
                            ' IsIsAChildOf returns False for the new form is disposed, leaving the
                            ' new popup as the only free one.
                            If LPopupForm3.IsPinned = False And LPopupForm3.SuspendHide = False And LPopupForm3.IsIsAChildOf(LPopupForm2) = False Then

                                LPopupForm3.Effect = PopUpForm.EffectType.Hide
                                LPopupForm3.Dispose()

                            End If
                        End If
                    Next
                    ' The new form joins the list only after the close loop, so that loop never
                    ' checks it against itself.
                    ListOfPopupForms.Add(LPopupForm2)
                    StartEffectTimer() 'Perhaps this need to be start befor the MonitorEnterance FOR both = same as PopupFormVISIBLE
                End If
                Finally
                    ' Finally releases the lock even after an early Exit Sub, which would
                    ' otherwise leave the list locked.
                    Monitor.Exit(ListOfPopupForms)
                End Try


            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Public Shared Sub CleanPopUpList()
        ' Walking from the end keeps RemoveAt from shifting indexes not yet visited.
        For i As Integer = ListOfPopupForms.Count - 1 To 0 Step -1
            If ListOfPopupForms(i).Created = False Then
                ListOfPopupForms.RemoveAt(i)
            End If
        Next
    End Sub
    Private Shared Sub StartEffectTimer()
        If EffectTimer Is Nothing Then EffectTimer = New System.Windows.Forms.Timer
        ' Windows Forms timer, so ticks run on the UI thread about twenty times per second.
        EffectTimer.Interval = 50
        EffectTimer.Start()
    End Sub
    Private Shared Sub EffectTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles EffectTimer.Tick
        Try
            ' SyncLock uses the same monitor as ShowPopupForm, so a tick and a show never change
            ' the list at the same time.
            SyncLock ListOfPopupForms
                If True Then
                    For Each LpopupForm As PopUpForm In ListOfPopupForms
                        If True Then
                            If True Then
                                If LpopupForm.Created Then  'IF THE EFFECT IS start THE CONTROL is Created


                                    Select Case LpopupForm.Effect
                                        Case PopUpForm.EffectType.FadeOut
                                            ' Fade-out is cancelled and the form snaps to full
                                            ' opacity while the mouse is in it, or while it is
                                            ' pinned or suspended.
                                            If LpopupForm.IsEnterted Or LpopupForm.IsPinned Or LpopupForm.SuspendHide Then
                                                LpopupForm.Opacity = 1
                                                LpopupForm.Effect = PopUpForm.EffectType.Show
                                            Else
                                                ' Opacity is one minus the form's default property
                                                ' for the fade-out duration and delay.
                                                LpopupForm.Opacity = (1 - LpopupForm(FadeOut_ms, FadeOutDelay_ms))
                                            End If
                                            ' Once opacity reaches zero the form is marked Hide
                                            ' and disposed; CleanPopUpList then drops it from the
                                            ' list.
                                            If LpopupForm.Opacity <= 0 Then
                                                LpopupForm.Effect = PopUpForm.EffectType.Hide
                                                LpopupForm.Dispose()
                                            End If

                                        Case PopUpForm.EffectType.FadeIn
                                            ' Fade-in stops only when the mouse is in neither the
                                            ' popup nor its linked control and the form is not
                                            ' pinned or suspended.
                                            If LpopupForm.IsEnterted = False And LpopupForm.LinkedControl_MouseEntered = False And LpopupForm.IsPinned = False And LpopupForm.SuspendHide = False Then
                                                'MEAN WHILE THE MOUSSPOINTER iS HOW OVER A OTHER MENU
                                                LpopupForm.Effect = PopUpForm.EffectType.FadeOut
                                                ' The start time is moved back by the delay plus the
                                                ' part of the fade-out that matches the missing
                                                ' opacity; with opacity 0.6 and default timings that
                                                ' is 0.4 × 200 + 500 = 580 ms.
                                                LpopupForm.EffectStartTime = Now.AddMilliseconds(-((1 - LpopupForm.Opacity) * FadeOut_ms + FadeOutDelay_ms))
                                            Else
                                                ' With the mouse inside the popup, fade-in is
                                                ' skipped and the form goes straight to full
                                                ' opacity.
                                                If LpopupForm.IsEnterted = True Then LpopupForm.Opacity = 1 Else LpopupForm.Opacity = LpopupForm(FadeIn_ms, FadeInDelay_ms)
                                                If LpopupForm.Opacity >= 1 Then
                                                    LpopupForm.Opacity = 1
                                                    ' Opacity is clamped to 1 before the state moves to
                                                    ' Show.
                                                    LpopupForm.Effect = PopUpForm.EffectType.Show
                                                End If
                                            End If

                                        Case PopUpForm.EffectType.Show
                                            ' A shown form stays at full opacity until all four
                                            ' conditions are false, then starts fading out.
                                            If LpopupForm.IsEnterted = False And LpopupForm.LinkedControl_MouseEntered = False And LpopupForm.IsPinned = False And LpopupForm.SuspendHide = False Then
                                                LpopupForm.Effect = PopUpForm.EffectType.FadeOut
                                            End If

                                        Case PopUpForm.EffectType.Hide
                                            ' Forms marked Hide, such as those from HidePopupForm,
                                            ' are disposed on the next tick.
                                            LpopupForm.Dispose()
                                    End Select
                                End If

                            End If
                        End If
                    Next
                    CleanPopUpList()
                    ' The timer runs only while forms exist; StartEffectTimer starts it again for
                    ' the next popup.
                    If ListOfPopupForms.Count = 0 Then EffectTimer.Stop()
                End If
            End SyncLock

        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub C_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles C.MouseLeave

    End Sub

    Private Shared Sub C_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles C.MouseClick
        If TypeOf sender Is Control Then
            If ListOfControls.ContainsKey(CType(sender, Control)) Then

                Try
                    Dim LPopupInfo As PopupInfo = ListOfControls(CType(sender, Control))
                    ' PopupMode is a flag set, so one control can react to both click and hover.
                    If (LPopupInfo.PopupMode And SyteTra.PopupInfo.PopupModes.OnMouseClick) <> 0 Then
                        ' The popup is placed at the current screen mouse position, not at the
                        ' click point in the event arguments.
                        ShowPopupForm(LPopupInfo, Control.MousePosition, False)
                    End If
                Catch ex As System.Exception
                End Try
            End If
        End If
    End Sub
    Private Shared Sub C_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles C.MouseHover
        If TypeOf sender Is Control Then
            If ListOfControls.ContainsKey(CType(sender, Control)) Then
                Try
                    Dim LPopupInfo As PopupInfo = ListOfControls(CType(sender, Control))
                    ' Hover popups need both the hover flag and a lapsed suspension window set by
                    ' SuspendHover.
                    If (LPopupInfo.PopupMode And SyteTra.PopupInfo.PopupModes.OnMouseHover) <> 0 _
                            And (_SuspendHoverPopupTime < Now) Then
                        ShowPopupForm(LPopupInfo, Control.MousePosition, False)
                    End If
                Catch ex As System.Exception
                End Try
            End If
        End If
    End Sub

    Private Shared Sub C_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles C.MouseMove
        If TypeOf sender Is Control Then
            If ListOfControls.ContainsKey(CType(sender, Control)) Then

            End If
        End If
    End Sub
    ''' <summary>
    ''' Forms are only marked Hide here; the effect timer, started if needed, disposes them on its
    ''' next tick.
    ''' </summary>
    Public Shared Sub HidePopupForm(ByVal LinkedControl As Control)
        For Each LPopupForm As PopUpForm In ListOfPopupForms
            If LPopupForm.IsDisposed = False Then
                If LPopupForm.PopupInfo.LinkedControl Is LinkedControl Then
                    If LPopupForm.Effect <> PopUpForm.EffectType.Hide Then
                        LPopupForm.Effect = PopUpForm.EffectType.Hide
                        StartEffectTimer()
                    End If
                End If
            End If
        Next
    End Sub
    Public Shared Sub SuspendHover()
        ' Blocks hover popups for two seconds from now; click popups are not affected.
        _SuspendHoverPopupTime = Now.AddSeconds(2)
    End Sub

End Class
