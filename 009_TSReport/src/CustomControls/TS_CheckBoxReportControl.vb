' A PerpetuumSoft report box that draws a check glyph. Whether it counts as checked comes from
' Checked, either bound directly or set through the bindable string Value. Value is compared
' against TrueValue and FalseValue, with DefaultValue used when neither matches. At report time,
' Render builds a fresh copy and PopulateProperties gives it the resolved Checked state and the
' appearance settings, but not the comparison settings. The copy is then placed on the engine's
' production page. Painting picks the checked or unchecked style and color and hands them to
' PaintCtrl, which draws the chosen shape inside the content rectangle.
Imports SyteTra
Imports PerpetuumSoft.Reporting
Imports PerpetuumSoft.Reporting.DOM
Imports PerpetuumSoft.Reporting.Design.Serialization
Imports PerpetuumSoft.Framework.Serialization
Imports System.Drawing
Imports System.ComponentModel

Namespace CustomControls


<ToolboxBitmapAttribute(GetType(resfinder), "TS_CheckBoxReportControl.png")> _
<System.ComponentModel.DefaultBindingPropertyAttribute("Value")> _
Public Class TS_CheckBoxReportControl
    Inherits PerpetuumSoft.Reporting.DOM.Box


#Region "DataMember's"


    ''' <summary>
    ''' Field initial values match the DefaultValue attributes on the properties, so the designer
    ''' treats a fresh control as unchanged.
    ''' </summary>
    Private _CheckedColor As System.Drawing.Color = System.Drawing.Color.Black
    Private _CheckedStyle As enStyle = enStyle.Cross
    Private _UnCheckedColor As System.Drawing.Color = System.Drawing.Color.LightGray
    Private _UncheckedStyle As enStyle = enStyle.None
    ''' <summary>
    ''' Starts True, in line with DefaultValueAttribute(True) on Checked, so an unbound control
    ''' paints its checked style.
    ''' </summary>
    Private _check As Boolean = True
    Private _TrueValue As String = ""
    Private _FalseValue As String = ""
    Private _DefaultValue As Boolean = False

    Private _Value As String = ""
    ''' <summary>
    ''' Stroke width in Graphics units. Half of it is also used to inset every shape, so the stroke
    ''' stays inside the content rectangle.
    ''' </summary>
    Private _PenWidth As Single = 10

#End Region


#Region "Constructor"

    ''' <summary>
    ''' Empty: all defaults come from the field initializers above.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' A trimmed Value equal to this string sets Checked to True.
    ''' </summary>
    <XSerializable(), CategoryAttribute("BooleanCompare"), DefaultValue(GetType(String), "")> _
    Public Property TrueValue() As String
        Get
            Return _TrueValue
        End Get
        Set(ByVal Value As String)
            _TrueValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Die Werte "False" und "True" können von ObjectTypÖn und Prozessen gestzt werden.
    ''' die Eigenschaft "Checked" kann dann gebunden sein auf unserem Wert setzen.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XSerializable(), CategoryAttribute("BooleanCompare"), DefaultValue(GetType(String), "")> _
    Public Property FalseValue() As String
        Get
            Return _FalseValue
        End Get
        Set(ByVal Value As String)
            _FalseValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Checked state used when a non-empty Value matches neither TrueValue nor FalseValue.
    ''' </summary>
    <XSerializable(), CategoryAttribute("BooleanCompare"), DefaultValue(GetType(Boolean), "False")> _
    Public Property DefaultValue() As Boolean
        Get
            Return _DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            _DefaultValue = Value
        End Set
    End Property


    ''' <summary>
    ''' Wenn die Checked-Eigenschaft an ein Propertie gebunden ist, dann übergim ein String welcher irgend einen wert trägt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ReportBindable(), Browsable(False), XSerializable(), CategoryAttribute("Appearance"), DefaultValue(GetType(String), "")> _
    Public Property Value() As String
        Get
            ' Returns the stored value already trimmed. A Nothing assignment is stored as an empty
            ' string.
            Return _Value
        End Get
        Set(ByVal Value As String)
            'Wir  versuchen den mitgegeben ist wert auszuwerten
            _Value = If(Value Is Nothing, "", Value.Trim)
            'Wann setzten wir Checked auf wahr und Wann auf Falsh?
            If _Value <> "" Then
                ' A non-empty value starts from DefaultValue, then TrueValue and FalseValue may
                ' override it. Example with TrueValue "J", FalseValue "N", DefaultValue False: " J
                ' " trims to "J" and gives True, "X" gives False, and an empty or blank value
                ' leaves Checked as it was.
                Checked = DefaultValue

                If _Value = _TrueValue Then
                    Checked = True
                End If
                ' Tested after TrueValue, so if both hold the same string, a match ends as False.
                If _Value = _FalseValue Then
                    Checked = False
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Die Farbe für das True Häkchen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XSerializable(), CategoryAttribute("Appearance"), DefaultValue(GetType(System.Drawing.Color), "Black")> _
    Public Property CheckedColor() As System.Drawing.Color
        Get
            Return _CheckedColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _CheckedColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Glyph drawn when Checked is True.
    ''' </summary>
    <XSerializable(), CategoryAttribute("Appearance"), DefaultValue(GetType(enStyle), "Cross")> _
    Public Property CheckedStyle() As enStyle
        Get
            Return _CheckedStyle
        End Get
        Set(ByVal Value As enStyle)
            _CheckedStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' Die Farbe des Häkchens wenn Wert False ist.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XSerializable(), CategoryAttribute("Appearance"), DefaultValue(GetType(System.Drawing.Color), "LightGray")> _
    Public Property UnCheckedColor() As System.Drawing.Color
        Get
            Return _UnCheckedColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _UnCheckedColor = Value
        End Set
    End Property

    ''' <summary>
    ''' With the default None, no Case in PaintCtrl matches and an unchecked box paints nothing.
    ''' </summary>
    <XSerializable(), CategoryAttribute("Appearance"), DefaultValue(GetType(enStyle), "None")> _
    Public Property UnCheckedStyle() As enStyle
        Get
            Return _UncheckedStyle
        End Get
        Set(ByVal Value As enStyle)
            _UncheckedStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' Also drives the inset of every shape, including the filled ellipses that draw no stroke.
    ''' </summary>
    <XSerializable(), CategoryAttribute("Appearance"), DefaultValue(GetType(String), "10")> _
    Public Property PenWidth() As Single
        Get
            Return _PenWidth
        End Get
        Set(ByVal Value As Single)
            _PenWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' The Small variants shrink the glyph by a factor of 0.15. Crosses and hooks move 15% in from
    ''' each side, while ellipses move 7.5% in from each side, so they lose 15% in total.
    ''' </summary>
    Public Enum enStyle
        None
        Cross
        Hook
        SmallCross
        SmallHook
        Ellipse
        SmallEllipse
        FilledEllipse
        SmallFilledEllipse
    End Enum

    ''' <summary>
    ''' Wenn true wird ein Häkchen in Pen-Color angezeigt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ReportBindable(), XSerializable(), CategoryAttribute("Appearance"), DefaultValueAttribute(True)> _
    Public Property Checked() As Boolean
        Set(ByVal Value As Boolean)
            ' Written by the Value setter as well as by direct binding. The rendered copy receives
            ' only this resolved state.
            _check = Value
        End Set
        Get
            Return _check
        End Get
    End Property

#End Region

#Region "Funktionen1"

    ''' <summary>
    ''' Does nothing, so a new control keeps the field defaults.
    ''' </summary>
    Public Overrides Sub InitNew()
    End Sub


    ''' <summary>
    ''' Chooses the style and color pair from Checked; all geometry is left to PaintCtrl.
    ''' </summary>
    Protected Overrides Sub PaintContent(ByVal args As PerpetuumSoft.Reporting.DOM.PaintArguments, ByVal contentRectangle As System.Drawing.RectangleF)
        'Malcode
        If Checked = True Then
            PaintCtrl(args.Graphics, contentRectangle, CheckedStyle, CheckedColor)
        Else
            PaintCtrl(args.Graphics, contentRectangle, UnCheckedStyle, UnCheckedColor)
        End If
    End Sub


    ''' <summary>
    ''' Draws one glyph with a round-capped pen. Every coordinate is pulled in by PenRadius so the
    ''' rounded stroke ends stay within contentRectangle. Example: a 100×100 rectangle at (0,0) with
    ''' PenWidth 10 gives PenRadius 5, and Cross draws (5,5)-(95,95) and (5,95)-(95,5).
    ''' </summary>
    Private Sub PaintCtrl(ByVal g As Graphics, ByVal contentRectangle As System.Drawing.RectangleF, ByVal Style As enStyle, ByVal PenColor As Color)
        Dim MyPen As New Pen(PenColor, PenWidth)
        Dim PenRadius As Single
        MyPen.EndCap = Drawing2D.LineCap.Round
        MyPen.StartCap = Drawing2D.LineCap.Round
        PenRadius = PenWidth / 2

        Select Case Style
            Case enStyle.Cross
                g.DrawLine(MyPen, contentRectangle.X + PenRadius, contentRectangle.Y + PenRadius, contentRectangle.X + contentRectangle.Width - PenRadius, contentRectangle.Y + contentRectangle.Height - PenRadius)
                g.DrawLine(MyPen, contentRectangle.X + PenRadius, contentRectangle.Y + contentRectangle.Height - PenRadius, contentRectangle.X + contentRectangle.Width - PenRadius, contentRectangle.Y + PenRadius)
            Case enStyle.SmallCross
                Dim RelSize As Single
                ' Same example: SmallCross goes from 0+100*0.15+5 = 20 to 100*0.85-5 = 80, drawing
                ' (20,20)-(80,80) and (20,80)-(80,20).
                RelSize = 0.15
                g.DrawLine(MyPen, contentRectangle.X + contentRectangle.Width * RelSize + PenRadius, contentRectangle.Y + contentRectangle.Height * RelSize + PenRadius, contentRectangle.X + contentRectangle.Width * (1 - RelSize) - PenRadius, contentRectangle.Y + contentRectangle.Height * (1 - RelSize) - PenRadius)
                g.DrawLine(MyPen, contentRectangle.X + contentRectangle.Width * RelSize + PenRadius, contentRectangle.Y + contentRectangle.Height * (1 - RelSize) - PenRadius, contentRectangle.X + contentRectangle.Width * (1 - RelSize) - PenRadius, contentRectangle.Y + contentRectangle.Height * RelSize + PenRadius)
            Case enStyle.Hook
                ' Two strokes meeting at the bottom center: from the left middle down, then up to
                ' the top right. Example: (5,50)-(50,95)-(95,5).
                g.DrawLine(MyPen, contentRectangle.X + PenRadius, contentRectangle.Y + contentRectangle.Height / 2, contentRectangle.X + contentRectangle.Width / 2, contentRectangle.Y + contentRectangle.Height - PenRadius)
                g.DrawLine(MyPen, contentRectangle.X + contentRectangle.Width / 2, contentRectangle.Y + contentRectangle.Height - PenRadius, contentRectangle.X + contentRectangle.Width - PenRadius, contentRectangle.Y + PenRadius)
            Case enStyle.SmallHook
                Dim RelSize As Single
                RelSize = 0.15
                ' Same example: (20,50)-(50,80)-(80,20). The start keeps the full-height middle, y
                ' = 50.
                g.DrawLine(MyPen, contentRectangle.X + contentRectangle.Width * RelSize + PenRadius, contentRectangle.Y + contentRectangle.Height / 2, contentRectangle.X + contentRectangle.Width / 2, contentRectangle.Y + contentRectangle.Height * (1 - RelSize) - PenRadius)
                g.DrawLine(MyPen, contentRectangle.X + contentRectangle.Width / 2, contentRectangle.Y + contentRectangle.Height * (1 - RelSize) - PenRadius, contentRectangle.X + contentRectangle.Width * (1 - RelSize) - PenRadius, contentRectangle.Y + contentRectangle.Height * RelSize + PenRadius)
            Case enStyle.Ellipse
                ' The bounding box shrinks by PenRadius on each side, so the example gives
                ' (5,5,90,90).
                g.DrawEllipse(MyPen, contentRectangle.X + PenRadius, contentRectangle.Y + PenRadius, contentRectangle.Width - 2 * PenRadius, contentRectangle.Height - 2 * PenRadius)
            Case enStyle.SmallEllipse
                Dim RelSize As Single
                RelSize = 0.15
                ' Example: x = 100*0.15/2+5 = 12.5 and width = 100*0.85-10 = 75, giving a centered
                ' box (12.5,12.5,75,75).
                g.DrawEllipse(MyPen, contentRectangle.X + contentRectangle.Width * RelSize / 2 + PenRadius, contentRectangle.Y + contentRectangle.Height * RelSize / 2 + PenRadius, contentRectangle.Width * (1 - RelSize) - 2 * PenRadius, contentRectangle.Height * (1 - RelSize) - 2 * PenRadius)
            Case enStyle.FilledEllipse
                Dim ColorBrush As New SolidBrush(PenColor)
                ' Filled with a brush in the glyph color and drawn without an outline. It is still
                ' inset by PenRadius, so PenWidth changes its size.
                g.FillEllipse(ColorBrush, contentRectangle.X + PenRadius, contentRectangle.Y + PenRadius, contentRectangle.Width - 2 * PenRadius, contentRectangle.Height - 2 * PenRadius)
                ' Each brush is created and disposed within its own Case.
                ColorBrush.Dispose()
            Case enStyle.SmallFilledEllipse
                Dim ColorBrush As New SolidBrush(PenColor)
                Dim RelSize As Single
                RelSize = 0.15
                g.FillEllipse(ColorBrush, contentRectangle.X + contentRectangle.Width * RelSize / 2 + PenRadius, contentRectangle.Y + contentRectangle.Height * RelSize / 2 + PenRadius, contentRectangle.Width * (1 - RelSize) - 2 * PenRadius, contentRectangle.Height * (1 - RelSize) - 2 * PenRadius)
                ColorBrush.Dispose()
        End Select
        ' The pen is disposed on every path, including None.
        MyPen.Dispose()
    End Sub

#End Region

#Region "PopulateProperites"

    ''' <summary>
    ''' The base call copies the inherited box settings first. The cast expects a
    ''' TS_CheckBoxReportControl, which Render always passes. TrueValue, FalseValue, DefaultValue
    ''' and Value are not copied; only the resolved Checked is.
    ''' </summary>
    Protected Overrides Sub PopulateProperties(ByVal production As PerpetuumSoft.Reporting.DOM.ReportControl)
        MyBase.PopulateProperties(production)

        Dim Ctrl As TS_CheckBoxReportControl

        Ctrl = CType(production, TS_CheckBoxReportControl)

        Ctrl.Checked = Checked
        Ctrl.CheckedStyle = CheckedStyle
        Ctrl.UnCheckedStyle = UnCheckedStyle
        Ctrl.UnCheckedColor = UnCheckedColor
        Ctrl.CheckedColor = CheckedColor
        Ctrl.PenWidth = PenWidth

    End Sub

#End Region


    ''' <summary>
    ''' Each render pass adds a new instance, not this template, to Engine.ProductionPage.
    ''' Properties and location are applied before the instance is added.
    ''' </summary>
    Public Overrides Sub Render()
        Dim Control As New TS_CheckBoxReportControl

        PopulateProperties(Control)

        Me.RenderLocation(Control)

        Engine.ProductionPage.Controls.Add(Control)
    End Sub
End Class
End Namespace
