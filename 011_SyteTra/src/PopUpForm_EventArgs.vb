''' <summary>
''' Pairs a PopupInfo with a PopUpForm in two public fields set by the constructor.
''' </summary>
Public Class PopupForm_EventArgs
    Public Sub New(ByVal PopupInfo As PopupInfo, ByVal PopUpForm As PopUpForm)
        Me.PopUpForm = PopUpForm
        Me.PopupInfo = PopupInfo
    End Sub
    Public PopupInfo As PopupInfo
    Public PopUpForm As PopUpForm
End Class
