''' <summary>
''' Holds a color as one BGR integer, with red in the low byte, green in the next byte and blue in
''' the third. Setting BGR also caches its bytes, and R, G and B read those cached bytes back, so
''' every constructor and the dialog store their result through the BGR setter. ARGBColor rebuilds
''' an opaque Color from the three bytes. OpenColorDialog lets the user pick a new value.
''' </summary>
<ComponentModel.DefaultBindingProperty("BGR")> _
Public Class TS_BGRColor
    Public Sub New()
        BGR = BGRFromARGB(Color.Black)
    End Sub
    Public Sub New(ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer)
        ' Joins two-digit hex pairs in blue, green, red order and parses them as one number. For
        ' example, Red 255, Green 0 and Blue 16 give &H1000FF, which is 1048831.
        BGR = CInt("&H" & Hex(Blue).PadLeft(2, "0"c) & Hex(Green).PadLeft(2, "0"c) & Hex(Red).PadLeft(2, "0"c))
    End Sub
    Public Sub New(ByVal BGR As Integer)
        Me.BGR = BGR
    End Sub
    Private _BGR As Integer
    Private _BGRBytes As Byte()
    Public Shared Function BGRFromARGB(ByVal ARGB As Integer) As Integer
        Dim _col As Color = System.Drawing.Color.FromArgb(ARGB)
        ' The weights put blue in bits 16-23, green in bits 8-15 and red in bits 0-7, and they
        ' drop alpha.
        Return 65536 * _col.B + 256 * _col.G + 1 * _col.R
    End Function
    Public Shared Function BGRFromARGB(ByVal ARGB As Color) As Integer
        Dim _col As Color = ARGB
        Return 65536 * _col.B + 256 * _col.G + 1 * _col.R
    End Function

    Public Property BGR() As Integer
        Get
            Return _BGR
        End Get
        Set(ByVal value As Integer)
            ' BitConverter returns the bytes in machine byte order. On little-endian hardware
            ' index 0 is the low (red) byte, and R, G and B rely on that order.
            _BGRBytes = System.BitConverter.GetBytes(value)
            _BGR = value
        End Set
    End Property
    Public ReadOnly Property ARGBColor() As Color
        Get
            Return Color.FromArgb(R, G, B)
        End Get
    End Property
    Public ReadOnly Property R() As Integer
        Get
            Try
                Return _BGRBytes(0)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property G() As Integer
        Get
            Try
                Return _BGRBytes(1)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property B() As Integer
        Get
            Try
                Return _BGRBytes(2)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public Sub OpenColorDialog(Optional ByVal OpenFullColorDialog As Boolean = False)
        Dim ColDia As New System.Windows.Forms.ColorDialog
        ColDia.FullOpen = OpenFullColorDialog
        ' A BGR of 0 (black) leaves the dialog on its own default color instead of presetting it.
        If BGR > 0 Then ColDia.Color = ARGBColor
        Dim dgr As System.Windows.Forms.DialogResult = ColDia.ShowDialog
        If dgr = Windows.Forms.DialogResult.OK Then
            With ColDia.Color
                BGR = CInt("&H" & Hex(.B).PadLeft(2, "0"c) & Hex(.G).PadLeft(2, "0"c) & Hex(.R).PadLeft(2, "0"c))
            End With
        End If
    End Sub
End Class
