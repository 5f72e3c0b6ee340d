' Models holidays and other special days and shows each one as a small marker control. SpecialDay
' derives its color and tooltip text from its type and regions. SpecialDayControl paints the day's
' icon over that color and builds its balloon tooltip on hover. SpecialDayGroup keeps days as a
' tree-child list and as a date-keyed lookup.
Imports System.ComponentModel
Imports SyteTra.Tree

Namespace SpecialDays
    Public Class SpecialDay
        Inherits BindObjectToTreeNode

#Region "Deklarationen"

        Private _DayDate As Date
        ''' <summary>
        ''' Type 1 by default; for type 2, BackColor depends on the regions.
        ''' </summary>
        Private _DayType As Integer = 1
        Private _BackColor As Color = Color.LightSalmon
        ''' <summary>
        ''' Pairs of region code and text. "ALLE" marks a day valid everywhere and is left out of
        ''' the tooltip.
        ''' </summary>
        Private _Regions As New List(Of KeyValuePair(Of String, String))
        Private _SpecialDays As New List(Of SpecialDay)
#End Region

#Region "Properties"
        Public Property DayDate As Date
            Get
                Return _DayDate
            End Get
            Set(value As Date)
                _DayDate = value
            End Set
        End Property

        Public Property DayType As Integer
            Get
                Return _DayType
            End Get
            Set(value As Integer)
                _DayType = value
            End Set
        End Property

        ''' <summary>
        ''' For type 2 the stored color is used only when a region is "BY" or "ALLE"; otherwise the
        ''' day shows light gray. E.g. type 2 with only region "NW" gives LightGray, while any other
        ''' type always returns the stored color. The setter stores the value either way.
        ''' </summary>
        Public Property BackColor As Color
            Get
                If _DayType = 2 Then
                    Dim AllFound As Boolean = False
                    For Each Reg In Regions
                        If Reg.Key = "BY" Or Reg.Key = "ALLE" Then
                            AllFound = True
                            Exit For  'BY Oder ALLE → Dann ist immer schulfrei
                        End If


                    Next
                    If AllFound = False Then Return Color.LightGray
                End If

                Return _BackColor
            End Get
            Set(value As Color)
                _BackColor = value

            End Set
        End Property
        ''' <summary>
        ''' Text with a comma is ignored. Digits are read as a 32-bit ARGB value (e.g. "-16776961"
        ''' gives opaque blue), and any other text is taken as a color name. Null or empty text, or
        ''' any exception, leaves the current color unchanged.
        ''' </summary>
        Public Sub SetBackColorFromText(Text As String)
            If String.IsNullOrEmpty(Text) = True Then Exit Sub
            Try
                If Text.Contains(",") = False Then
                    Dim irgb As Integer = -1
                    If Integer.TryParse(Text, irgb) = True Then
                        _BackColor = Color.FromArgb(irgb)
                    Else
                        _BackColor = Color.FromName(Text)
                    End If
                End If

            Catch ex As Exception

            End Try

        End Sub

        Public Property Regions As List(Of KeyValuePair(Of String, String))
            Get
                Return _Regions
            End Get
            Set(value As List(Of KeyValuePair(Of String, String)))
                _Regions = value
            End Set
        End Property

        Public Property SpecialDays As List(Of SpecialDay)
            Get
                Return _SpecialDays
            End Get
            Set(value As List(Of SpecialDay))
                _SpecialDays = value
            End Set
        End Property

        Public Overrides Function GetSubNodeClasses() As List(Of NodeBindable_ObjectList)
            Return Nothing
        End Function
        Public Overrides ReadOnly Property Image1 As Image
            Get

                Return My.Resources.shdoclc_dll_Ico32_ico_Ico11
            End Get

        End Property

        ''' <summary>
        ''' Each region except "ALLE" adds a line with its code and text under a "Regional in:"
        ''' heading. With no other regions the result is two spaces, so the tooltip body is never
        ''' empty.
        ''' </summary>
        Public ReadOnly Property ToolTipText As String
            Get
                Dim ttip As String = ""
                For Each r In Regions
                    If r.Key = "ALLE" Then Continue For
                    If ttip = "" Then ttip = vbCrLf & "Regional in:"
                    ttip &= vbCrLf & "  " & r.Key & vbTab & r.Value
                Next
                If ttip = "" Then ttip = "  "
                Return ttip
            End Get
        End Property

#End Region

#Region "Functions"

        ''' <summary>
        ''' Each call creates a new control bound to this day; the control is not kept here.
        ''' </summary>
        Public Function GetNewControl() As SpecialDayControl
            Return New SpecialDayControl(Me)
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A 16x16 marker for one special day. Its tooltip is created on mouse enter and disposed on
    ''' mouse leave, so each hover rebuilds it from the day's current data.
    ''' </summary>
    <ToolboxItem(False)>
    Public Class SpecialDayControl
        Inherits Control

        Private WithEvents ToolTip As ToolTip
        Private _SpecialDay As SpecialDay

        ''' <summary>
        ''' Does nothing while a tooltip already exists. The balloon appears without delay and stays
        ''' up to 32 seconds; its title names the date and the day, and its body is ToolTipText.
        ''' </summary>
        Private Sub SetToolTip()
            If ToolTip Is Nothing Then
                ToolTip = New ToolTip
                ToolTip.ReshowDelay = 0
                ToolTip.AutomaticDelay = 0
                ToolTip.AutoPopDelay = 32000
                ToolTip.StripAmpersands = False
                ToolTip.ShowAlways = True
                ToolTip.UseFading = False
                ToolTip.UseAnimation = True
                ToolTip.IsBalloon = True
                ToolTip.ToolTipTitle = "Am " & Format(_SpecialDay.DayDate, "dd.MMMM") & " ist " & _SpecialDay.Name & vbCrLf
                ToolTip.SetToolTip(Me, _SpecialDay.ToolTipText)

            End If
        End Sub

        Sub New(ByVal SpecialDay As SpecialDay)
            _SpecialDay = SpecialDay
            Me.Size = New Size(16, 16)
            ' The color is copied once here, so later changes on the day do not recolor an
            ' existing control.
            Me.BackColor = _SpecialDay.BackColor
        End Sub

        ''' <summary>
        ''' Releases the tooltip and drops the day reference. OnPaint checks that reference, so a
        ''' late paint draws nothing.
        ''' </summary>
        Private Sub SpecialDayControl_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

            _SpecialDay = Nothing
            If ToolTip IsNot Nothing Then ToolTip.Dispose()
            ToolTip = Nothing


        End Sub

        Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
            If _SpecialDay IsNot Nothing Then
                e.Graphics.DrawImage(_SpecialDay.Image1, 0, 0, 16, 16)
            End If

        End Sub

        Private Sub SpecialDayControl_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
            SetToolTip()
        End Sub

        Private Sub SpecialDayControl_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
            If ToolTip IsNot Nothing Then
                ToolTip.Dispose()
                ToolTip = Nothing
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Holds days twice: a list shown as tree children, used for adding a new year, and a
    ''' dictionary keyed by date for lookups through the default property.
    ''' </summary>
    Public Class SpecialDayGroup
        Inherits BindObjectToTreeNode

#Region "Deklarationen"
        Private _SpecialDays As New List(Of SpecialDay)

#End Region

        Sub New()
        End Sub

#Region "Properties"
        Public Property SpecialDayYears As List(Of SpecialDay)
            Get
                Return _SpecialDays
            End Get
            Set(value As List(Of SpecialDay))
                _SpecialDays = value
            End Set
        End Property


        Public _SpecialDaysList As New Dictionary(Of Date, SpecialDay)

        ''' <summary>
        ''' Returns Nothing for an unknown date. The key is the full Date value, so a date with a
        ''' time part does not match the same day at midnight. Setting only adds when the date is
        ''' absent, so the first assignment for a date wins.
        ''' </summary>
        Default Public Property SpecialDays(ByVal DayDate As Date) As SpecialDay
            Get
                If _SpecialDaysList.ContainsKey(DayDate) = True Then Return _SpecialDaysList.Item(DayDate)

                Return Nothing

            End Get
            Set(value As SpecialDay)
                If _SpecialDaysList.ContainsKey(DayDate) = False Then
                    _SpecialDaysList.Add(DayDate, value)
                End If
            End Set
        End Property

#End Region

#Region "Functions"

        Public Sub Load()


        End Sub

        Public Overrides Function GetSubNodeClasses() As List(Of NodeBindable_ObjectList)
            Return New List(Of NodeBindable_ObjectList) From {New NodeBindable_ObjectList(_SpecialDays, "Neues Jahr hinzufügen", My.Resources.icon_16x16_heute)}
        End Function

        Public Overrides ReadOnly Property Image1 As Image
            Get

                Return My.Resources.icon_16x16_heute
            End Get
        End Property

#End Region

    End Class

End Namespace
