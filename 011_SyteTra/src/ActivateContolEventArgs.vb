''' <summary>
''' Event data holding one control, filled with the newly activated item.
''' </summary>
Public Class ActivateContolEventArgs
    Inherits EventArgs
    Public ActiveControl As Control
End Class
