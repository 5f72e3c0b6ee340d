' Binds a set of WinForms buttons and two text-bearing controls to an I_CTI line so the user can
' place, release, take and transfer calls from a form. Button clicks call directly into the line
' object. The line's CallStateChanged and LineStateChanged events are queued onto the owning form
' with BeginInvoke before any control is touched. Call-state updates set each button's visibility
' from the line's Is...Possible flags and show the active call's state text. Closing the form
' disposes the instance, which clears every WithEvents field and so detaches all handlers.
Namespace TK

    Public Class CTILine_Buttons
        Implements IDisposable

        ''' <summary>
        ''' The fields are WithEvents so the Handles clauses below bind automatically. The update
        ''' methods check the optional controls for Nothing, but MakeCallButton must not be Nothing
        ''' because the constructor always sets its context menu.
        ''' </summary>
        Private WithEvents Form As Form
        Private WithEvents MakeCallButton As Button
        Private WithEvents ReleaseCallButton As Button
        Private WithEvents TransferCallButton As Button
        Private WithEvents TakeCallButton As Button
        Private WithEvents MakeCallPhoneNumber As Control
        Private WithEvents StatusItem As Control
        Private WithEvents TK_CTILine As I_CTI

        ''' <summary>
        ''' Assigning a new line here rebinds the WithEvents handlers to it, but the context menu
        ''' set in the constructor stays as it was.
        ''' </summary>
        Public Property CTI_Line As I_CTI
            Get
                Return TK_CTILine
            End Get
            Set(value As I_CTI)
                TK_CTILine = value
            End Set
        End Property

        ''' <summary>
        ''' Raised just before dialing. Every argument is ByRef, so a handler can fill in or
        ''' overwrite the number, project code, calling number, recording flag and suffix that are
        ''' then passed to MakeCall.
        ''' </summary>
        Public Event NeedMakeCallInformations(ByRef PhoneNumber As String, ByRef ProjectCode As String, ByRef CallingNumber As String, ByRef StartVoiceRecording As Boolean, ByRef RecordingSuffix As String)

        ''' <summary>
        ''' Copied into the event's project code argument on each dial, as the default a handler may
        ''' replace.
        ''' </summary>
        Public ProjectCode As String = ""

        Public Sub New(ByVal MakeCallButton As Button, ByVal ReleaseCallButton As Button, ByVal TransferCallButton As Button, ByVal TakeCallButton As Button, ByVal MakeCallPhoneNumber As Control, ByVal StatusItem As Control, ByVal Form As Form, ByVal TK_CTILine As I_CTI, Optional ByVal ShowTapiContextMenu As Boolean = True)

            Me.Form = Form
            Me.MakeCallButton = MakeCallButton
            Me.ReleaseCallButton = ReleaseCallButton
            Me.TransferCallButton = TransferCallButton
            Me.TakeCallButton = TakeCallButton
            Me.MakeCallPhoneNumber = MakeCallPhoneNumber
            Me.StatusItem = StatusItem
            Me.TK_CTILine = TK_CTILine

            ' The line's context menu is attached only when a line exists and ShowTapiContextMenu
            ' is True; otherwise any menu already on the button is removed.
            If TK_CTILine IsNot Nothing And ShowTapiContextMenu Then
                MakeCallButton.ContextMenuStrip = TK_CTILine.CTI_ContextMenu
            Else
                MakeCallButton.ContextMenuStrip = Nothing
            End If

        End Sub

        Private Sub MakeCallButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MakeCallButton.Click
            Try
                If MakeCallPhoneNumber IsNot Nothing Then
                    Dim PhoneNumber As String = ""
                    If MakeCallPhoneNumber IsNot Nothing Then
                        PhoneNumber = MakeCallPhoneNumber.Text
                    End If

                    ' An empty number text ends the click here: no event is raised and no call is
                    ' made.
                    If Not PhoneNumber = "" Then
                        Dim ProjCode As String = ProjectCode
                        Dim CallingNumber As String = ""
                        Dim StartVoice As Boolean = False
                        Dim RecordingSuffix As String = ""
                        ' Handler changes flow straight into MakeCall: if ProjectCode is "A" and a
                        ' handler sets ProjCode to "B" and StartVoice to True, MakeCall receives
                        ' "B" and True.
                        RaiseEvent NeedMakeCallInformations(PhoneNumber, ProjCode, CallingNumber, StartVoice, RecordingSuffix)
                        If TK_CTILine IsNot Nothing Then
                            TK_CTILine.MakeCall(PhoneNumber, ProjCode, CallingNumber, False, StartVoice, RecordingSuffix)
                        End If
                    End If

                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        End Sub

        Private Sub ReleaseCallButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReleaseCallButton.Click
            Try
                ' Acts on the line's current active call by its CallId; with no active call the
                ' click does nothing. Exceptions here are caught without being logged.
                If TK_CTILine.ActiveCall IsNot Nothing Then
                    TK_CTILine.ReleaseCall(TK_CTILine.ActiveCall.CallId)
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Sub TransferCallButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TransferCallButton.Click
            Try
                TK_CTILine.TransferCall("", "")
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        End Sub

        Private Sub TakeCallButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TakeCallButton.Click
            Try
                If TK_CTILine.ActiveCall IsNot Nothing Then
                    TK_CTILine.TakeCall(TK_CTILine.ActiveCall.CallId)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Serves both the line's event and Form_VisibleChanged; the actual update is queued on the
        ''' form, not run synchronously.
        ''' </summary>
        Private Sub TK_CTILine_CallStateChanged(ByVal CTI As I_CTI, ByVal _Call As I_Call) Handles TK_CTILine.CallStateChanged
            Try
                ' The backing field is copied to a local so a Dispose that clears it between the
                ' check and BeginInvoke cannot cause a null reference. Created is required because
                ' BeginInvoke needs the form's window handle.
                Dim CurrentForm As Form = _Form
                If CurrentForm IsNot Nothing AndAlso CurrentForm.Created Then
                    CurrentForm.BeginInvoke(New DELEGATE_CallStateChanged(AddressOf Invoke_CallStateChanged), New Object() {CTI, _Call})
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        End Sub

        Private Delegate Sub DELEGATE_CallStateChanged(ByVal CTI As I_CTI, ByVal _Call As I_Call)
        Private Sub Invoke_CallStateChanged(ByVal CTI As I_CTI, ByVal _Call As I_Call)
            Try
                ' Nothing is updated while the form is hidden; Form_VisibleChanged replays the
                ' current state when it is shown again, so changes made meanwhile are not lost.
                If Form.Visible Then

                    If MakeCallButton IsNot Nothing Then
                        MakeCallButton.Visible = TK_CTILine.IsMakeCallPossible
                    End If

                    If ReleaseCallButton IsNot Nothing Then
                        ReleaseCallButton.Visible = TK_CTILine.IsReleaseCallPossible
                    End If

                    If TakeCallButton IsNot Nothing Then
                        TakeCallButton.Visible = TK_CTILine.IsTakeCallPossible
                    End If

                    If TransferCallButton IsNot Nothing Then
                        TransferCallButton.Visible = TK_CTILine.IsTransferCallPossible
                    End If

                    If StatusItem IsNot Nothing Then
                        If TK_CTILine.ActiveCall IsNot Nothing Then
                            ' The status text is looked up in TK_Settings by the active call's
                            ' State; with no active call the text is cleared.
                            StatusItem.Text = TK_CTILine.TK_Settings(TK_CTILine.ActiveCall.State)
                        Else
                            StatusItem.Text = ""
                        End If
                    End If

                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        End Sub

        Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Form.FormClosed
            ' Disposing drops all references and handlers, so line events raised after the form
            ' closes no longer reach it.
            Me.Dispose()
        End Sub

        Private Sub Form_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Form.VisibleChanged
            ' Reuses the call-state path to bring the buttons in line with the line's current
            ' state after a hidden period.
            If Form.Visible And TK_CTILine IsNot Nothing Then
                TK_CTILine_CallStateChanged(TK_CTILine, TK_CTILine.ActiveCall)
            End If
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Setting a WithEvents field to Nothing removes its Handles subscriptions,
                    ' which is what stops the line from calling back into this object.
                    Me.Form = Nothing
                    Me.MakeCallButton = Nothing
                    Me.ReleaseCallButton = Nothing
                    Me.TransferCallButton = Nothing
                    Me.MakeCallPhoneNumber = Nothing
                    Me.TakeCallButton = Nothing
                    Me.StatusItem = Nothing
                    Me.TK_CTILine = Nothing

                End If

            End If
            ' Set even when disposing is False, so any later Dispose call does nothing.
            Me.disposedValue = True
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein. 
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Private Sub TK_CTILine_LineStateChanged(ByVal Sender As Object) Handles TK_CTILine.LineStateChanged
            ' Uses the same local copy and Created check as TK_CTILine_CallStateChanged, for the
            ' same reasons.
            Dim CurrentForm As Form = _Form
            If CurrentForm IsNot Nothing AndAlso CurrentForm.Created Then
                CurrentForm.BeginInvoke(New DELEGATE_LineStateChanged(AddressOf Invoke_LineStateChanged), New Object() {Sender})
            End If
        End Sub

        Private Delegate Sub DELEGATE_LineStateChanged(ByVal Sender As Object)

        Private Sub Invoke_LineStateChanged(ByVal Sender As Object)
            Try
                If TK_CTILine IsNot Nothing Then
                    If MakeCallButton IsNot Nothing Then
                        If MakeCallButton.Image IsNot Nothing Then
                            ' The width of the current image picks the size. A button showing a
                            ' 24-pixel-wide image gets MakeCallImageLarge, and one showing a
                            ' 16-pixel image gets MakeCallImageSmall. A button with no image is
                            ' left without one.
                            If MakeCallButton.Image.Width > 16 Then
                                MakeCallButton.Image = TK_CTILine.MakeCallImageLarge
                            Else
                                MakeCallButton.Image = TK_CTILine.MakeCallImageSmall
                            End If
                        End If
                    End If
                Else
                    ' With no line, only the make and release buttons are disabled; the take and
                    ' transfer buttons keep their state.
                    If MakeCallButton IsNot Nothing Then
                        MakeCallButton.Enabled = False
                    End If
                    If ReleaseCallButton IsNot Nothing Then
                        ReleaseCallButton.Enabled = False
                    End If
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        End Sub

    End Class

End Namespace
