''' <summary>
''' Draws a stacked bar: each registered element, in the dictionary's enumeration order, gets a
''' segment sized by its value relative to MaxValue. Elements are registered with Add and values are
''' set through the default indexer. Both are keyed by the upper-cased name, so lookups ignore case.
''' Paint lays the segments one after another from the left edge (horizontal) or upward from the
''' bottom edge (vertical) over a gradient background. Dispose clears the element dictionary.
''' </summary>
Public Class DiagramBar
    Implements IDisposable

    ''' <summary>
    ''' Pairs a fill color with the display name as given, while the outer dictionary stores it
    ''' under the upper-cased name.
    ''' </summary>
    Public Class BarElement
        Public Property Name As String
        Public Property Color As Color

        Public Sub New(ByVal Color As Color, ByVal Name As String)
            Me.Color = Color
            Me.Name = Name
        End Sub
    End Class

    ''' <summary>
    ''' Keyed by upper-cased name. Paint walks this dictionary to decide which segments exist and in
    ''' what order.
    ''' </summary>
    Private _BarElements As New Dictionary(Of String, BarElement)
    Public Property BarElements As Dictionary(Of String, BarElement)
        Get
            Return _BarElements
        End Get
        Set (value As Dictionary(Of String, BarElement))
            _BarElements = value
        End Set
    End Property

    ''' <summary>
    ''' Values are kept apart from the elements, so a value whose name has no element is stored but
    ''' never drawn.
    ''' </summary>
    Private _BarValues As New Dictionary(Of String, Double)

    Private _Orientation As Orientation = Windows.Forms.Orientation.Horizontal
    ''' <summary>
    ''' Full scale: a value equal to MaxValue spans the whole drawing length.
    ''' </summary>
    Public MaxValue As Single = 100
    Public Property Orientation As Orientation
        Get
            Return _Orientation
        End Get
        Set (value As Orientation)
            _Orientation = value
        End Set
    End Property

    ''' <summary>
    ''' Dictionary.Add throws on a duplicate key, so registering "cpu" after "CPU" fails.
    ''' </summary>
    Public Sub Add(ByVal Name As String, ByVal Color As Color)
        _BarElements.Add(Name.ToUpper, New DiagramBar.BarElement(Color, Name))
    End Sub

    ''' <summary>
    ''' The getter returns -1 for a name never set, and Paint skips any value at or below zero, so
    ''' an unset element draws nothing. The setter inserts or overwrites.
    ''' </summary>
    Default Public Property Value(ByVal Name As String) As Double
        Get
            If _BarValues.ContainsKey(Name.ToUpper) Then
                Return _BarValues(Name.ToUpper)
            End If
            Return -1
        End Get
        Set(ByVal value As Double)
            If _BarValues.ContainsKey(Name.ToUpper) Then
                _BarValues(Name.ToUpper) = value
            Else
                _BarValues.Add(Name.ToUpper, value)
            End If
        End Set
    End Property

    Public Sub Paint(ByVal Graphics As Graphics, ByVal Bounds As Rectangle)
        On Error Resume Next
        ' Nothing is drawn into an empty area.
        If Bounds.Height = 0 Or Bounds.Width = 0 Then
            Exit Sub
        End If
        Dim DrawBounds As New Rectangle(Bounds.Left, Bounds.Top, Bounds.Width, Bounds.Height)
        ' Leaves a one-pixel margin: Bounds 0,0,200,20 becomes 1,1,198,18.
        DrawBounds.Inflate(-1, -1)
        Select Case _Orientation
            Case Windows.Forms.Orientation.Horizontal
                ' In a terminal server session, the background is plain white and the bars below
                ' are solid.
                If SystemInformation.TerminalServerSession Then
                    Graphics.FillRectangle(Brushes.White, DrawBounds)
                Else
                    Dim BackGroundBrush As New Drawing2D.LinearGradientBrush(DrawBounds, Color.Transparent, Color.LightGray, Drawing2D.LinearGradientMode.Vertical)
                    Graphics.FillRectangle(BackGroundBrush, DrawBounds)
                    BackGroundBrush.Dispose()
                End If
                If MaxValue > 0 Then
                    Dim PosX As Single = DrawBounds.Left
                    For Each BarElement As KeyValuePair(Of String, DiagramBar.BarElement) In _BarElements
                        Dim BarValue As Double = Value(BarElement.Key)
                        If BarValue > 0 Then
                            ' Example: width 198 and MaxValue 100 give 49.5 px for a value of 25
                            ' and 99 px for a value of 50.
                            Dim BarWidth As Single = (CDbl(DrawBounds.Width) / MaxValue) * BarValue
                            Dim FillBounds As New RectangleF(PosX, DrawBounds.Top, BarWidth, DrawBounds.Height)
                            Dim ColorL As Color = Color.White
                            Dim ColorR As Color = BarElement.Value.Color
                            If SystemInformation.TerminalServerSession = False Then
                                'Change LinearGradientBrush
                                If ColorL = Color.White Then
                                    ' The top of the gradient is the bar color at alpha 80, fading
                                    ' to the full color at the bottom.
                                    ColorL = Color.FromArgb(80, ColorR)
                                End If
                            Else
                                ' Equal start and end colors make the gradient brush paint a solid
                                ' fill.
                                ColorL = ColorR
                            End If
                            Dim FillBrush As New Drawing2D.LinearGradientBrush(FillBounds, ColorL, ColorR, Drawing2D.LinearGradientMode.Vertical)
                            Graphics.FillRectangle(FillBrush, FillBounds)
                            FillBrush.Dispose()
                            ' The next segment starts where this one ends, which stacks the
                            ' segments left to right.
                            PosX += BarWidth
                        End If
                    Next
                End If
            Case Windows.Forms.Orientation.Vertical
                Dim BackGroundBrush As New Drawing2D.LinearGradientBrush(DrawBounds, Color.Transparent, Color.LightGray, Drawing2D.LinearGradientMode.Horizontal)
                Graphics.FillRectangle(BackGroundBrush, DrawBounds)
                BackGroundBrush.Dispose()
                ' Vertical segments grow upward from the bottom edge.
                Dim PosY As Single = DrawBounds.Bottom
                For Each BarElement As KeyValuePair(Of String, DiagramBar.BarElement) In _BarElements
                    Dim BarValue As Double = Value(BarElement.Key)
                    If BarValue > 0 Then
                        Dim BarHeight As Single = (CDbl(DrawBounds.Height) / MaxValue) * BarValue
                        ' The top and height are rounded to whole pixels with CInt, unlike the
                        ' RectangleF used in the horizontal case.
                        Dim FillBounds As New Rectangle(DrawBounds.Left, CInt(PosY - BarHeight), DrawBounds.Width, CInt(BarHeight))
                        Dim ColorT As Color = Color.White
                        Dim ColorB As Color = BarElement.Value.Color
                        'Change LinearGradientBrush
                        If ColorT = Color.White Then
                            ColorT = Color.FromArgb(80, ColorB)
                        End If
                        Dim FillBrush As New Drawing2D.LinearGradientBrush(FillBounds, ColorT, ColorB, Drawing2D.LinearGradientMode.Horizontal)
                        Graphics.FillRectangle(FillBrush, FillBounds)
                        FillBrush.Dispose()
                        ' Moves the base upward by the unrounded height, so the next segment sits
                        ' on top of this one.
                        PosY -= BarHeight
                    End If
                Next
        End Select

    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' Zur Erkennung redundanter Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The disposedValue flag makes repeated Dispose calls do nothing after the first.
        If Not Me.disposedValue Then
            If disposing Then
                If BarElements IsNot Nothing Then
                    BarElements.Clear()
                    BarElements = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in der Überlädt Dispose(disposing As Boolean) ein.
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this object, since cleanup has
        ' already happened.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
