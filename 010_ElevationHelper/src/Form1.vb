''' <summary>
''' Empty form class with no members, code or state of its own.
''' </summary>
Public Class Form1

End Class
