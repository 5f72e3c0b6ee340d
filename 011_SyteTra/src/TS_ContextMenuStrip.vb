' Positions a context menu according to the form that owns the control it was opened from. For a
' TS_DockedForm that is not floating, the menu flips left or up when it would run off its screen
' and is placed directly with SetWindowPos. For a PopUpForm, the form's SuspendHide flag is set
' while the menu is placed and cleared again in OnClosed. Any exception is logged and the menu
' falls back to the base placement.
Imports System.Runtime.InteropServices

Public Class TS_ContextMenuStrip
    Inherits ContextMenuStrip


#Region "REM-Declares"

    Private Declare Function SetWindowPos Lib "User32" ( _
        ByVal hWnd As Integer, _
        ByVal hwndInsertAfter As Integer, _
        ByVal X As Integer, _
        ByVal Y As Integer, _
        ByVal cx As Integer, _
        ByVal cy As Integer, _
        ByVal wFlags As Integer _
            ) As Integer

    Const SWP_NOSIZE As Integer = &H1
    Const SWP_NOMOVE As Integer = &H2
    Const SWP_NOZORDER As Integer = &H4
    Const SWP_NOACTIVATE As Integer = &H10
    Const SWP_DRAWFRAME As Integer = &H20

#End Region

    Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)

        Try
            If (Not (SourceControl Is Nothing)) Then
                If (TypeOf SourceControl.FindForm Is TS_DockedForm) Then
                    With CType(SourceControl.FindForm, TS_DockedForm)
                        If (Not (.Dock = TS_DockedForm.DockStyle.FLOAT)) Then

                            ' Flips to the other side of the point when it would run past the
                            ' screen holding it: screen width 1920, x 1800, width 200 gives x 1600.
                            If (x + width > System.Windows.Forms.Screen.FromPoint(New System.Drawing.Point(x, y)).Bounds.Right) Then
                                x = x - width
                            End If

                            ' The vertical check uses the screen at the possibly shifted x: screen
                            ' bottom 1080, y 1000 and height 150 give y 850.
                            If (y + height > System.Windows.Forms.Screen.FromPoint(New System.Drawing.Point(x, y)).Bounds.Bottom) Then
                                y = y - height
                            End If

                            ' SWP_NOZORDER keeps the menu's stacking position while moving and
                            ' sizing it; the Exit Sub that follows bypasses the base bounds
                            ' handling for docked forms.
                            SetWindowPos(Me.Handle, 0, x, y, width, height, SWP_NOZORDER)
                            Exit Sub
                        End If
                    End With
                ElseIf (TypeOf SourceControl.FindForm Is PopUpForm) Then
                    With CType(SourceControl.FindForm, PopUpForm)
                        ' Paired with the reset in OnClosed, so the flag stays set for as long as
                        ' the menu is open.
                        .SuspendHide = True
                    End With
                End If
            End If

            MyBase.SetBoundsCore(x, y, width, height, specified)
        Catch ex As Exception
            Logging.TraceError(ex)
            MyBase.SetBoundsCore(x, y, width, height, specified)
        End Try


    End Sub
    ''' <summary>
    ''' Anzeige wieder zulassen
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnClosed(ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
        ' Base close handling runs first; then the PopUpForm flag set in SetBoundsCore is cleared.
        MyBase.OnClosed(e)
        If (Not (SourceControl Is Nothing)) Then

            If (TypeOf SourceControl.FindForm Is PopUpForm) Then
                With CType(SourceControl.FindForm, PopUpForm)
                    .SuspendHide = False
                End With
            End If
        End If
    End Sub
    Sub New()

    End Sub

    Sub New(container As System.ComponentModel.IContainer)
        MyBase.New(container)

    End Sub

End Class
