''' <summary>
''' Lets an implementer hand back one Control for the caller to host.
''' </summary>
Public Interface ICtrl_PropertyControl
    Function GetPropertyControl() As Control
End Interface
