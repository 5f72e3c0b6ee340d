''' <summary>
''' A button that can disable itself when clicked and be enabled again later, shows a function name
''' as its tooltip, and supplies an editor control for its own settings. ClickOnce holds flag bits.
''' Any nonzero setting makes OnClick disable the button before Click handlers run, and
''' ResetTSButtonsClickOnce later enables buttons whose flags share a bit with the given mode.
''' Setters raise PropertyChanged so bindings see changes.
''' </summary>
Public Class TS_Button
    Inherits System.Windows.Forms.Button
    Implements ICtrl_PropertyControl
    Implements System.ComponentModel.INotifyPropertyChanged


#Region "Button Instanciate"


    ''' <summary>
    ''' These are flags, so values can be combined; for example, 3 resets on both the init script
    ''' and a record change.
    ''' </summary>
    <Flags()> _
    Public Enum enClickOnceMode
        Disabled = 0
        ResetOnInitScript = 1
        ResetOnRecordChanged = 2
    End Enum

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(PropertyName))
    End Sub
    Private _ClickOnce As Int32 = TS_Button.enClickOnceMode.Disabled
    <ComponentModel.DefaultValue(enClickOnceMode.Disabled)> Public Property ClickOnce() As TS_Button.enClickOnceMode
        Get
            Return _ClickOnce
        End Get
        Set(ByVal value As TS_Button.enClickOnceMode)
            _ClickOnce = value
            NotifyPropertyChanged("ClickOnce")
        End Set
    End Property
    Private _Functionname As String = ""
    Public Property Functionname() As String
        Get
            ' A blank or whitespace-only name falls back to the button's Text.
            If _Functionname.Trim = "" Then Return Me.Text Else Return _Functionname
        End Get
        Set(ByVal value As String)
            _Functionname = value
            NotifyPropertyChanged("FunctionName")
        End Set
    End Property

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' Disabling the button before MyBase.OnClick keeps it off while Click handlers run, so a
        ' second click cannot start them again.
        If ClickOnce > 0 Then Me.Enabled = False
        MyBase.OnClick(e)
    End Sub
    Public Shared Sub ResetTSButtonsClickOnce(ByVal ParentControl As Control, ByVal ClickOnceMode As TS_Button.enClickOnceMode)
        If ParentControl Is Nothing Then Exit Sub
        For Each ctl As Control In ParentControl.Controls
            Try
                If TypeOf ctl Is TS_Button Then
                    With DirectCast(ctl, TS_Button)
                        ' A bitwise And tests for overlap. ClickOnce 3 with mode 2 gives 2, which
                        ' is nonzero, so the button is enabled. ClickOnce 1 with mode 2 gives 0,
                        ' so the button stays disabled.
                        If (.ClickOnce And ClickOnceMode) Then .Enabled = True
                    End With
                End If
            Catch ex As Exception
                TraceError(ex)
            End Try
            ' Recursing into child controls reaches buttons nested inside panels or other
            ' containers.
            If ctl.Controls.Count > 0 Then ResetTSButtonsClickOnce(ctl, ClickOnceMode)
        Next
    End Sub
#End Region

#Region "PropertyControl"
    Public Function GetPropertyControl() As Control Implements ICtrl_PropertyControl.GetPropertyControl
        Return New TS_Button_PropertyControl(Me)
    End Function
#End Region


    Private Sub TS_Button_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseHover
        ' The tooltip is created on the first hover and reused after that.
        If ToolTip1 Is Nothing Then ToolTip1 = New ToolTip
        ToolTip1.SetToolTip(Me, Functionname)
    End Sub
End Class
