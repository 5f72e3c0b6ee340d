''' <summary>
''' The ToolStrip the views and editors of this library place in their designers.
''' </summary>
Public Class TS_ToolStrip
    Inherits ToolStrip

    Public Sub New()
        MyBase.New()
    End Sub
End Class
