Partial Class PopUpForm
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        _IsEnterted = False
        If CloseButton IsNot Nothing Then
            CloseButton.Dispose()
            CloseButton = Nothing
        End If
        ChildPopupForm = Nothing
        Me.LinkedControl = Nothing
        PopupInfo = Nothing
        MyBase.Dispose(disposing)
    End Sub

    Public WithEvents CloseButton As System.Windows.Forms.Button
End Class
