' A panel that draws its own header background into an off-screen BufferedGraphics buffer and
' copies that buffer to the screen when the background is painted. Resizing the control or setting
' LogoImage or LogoRightOffset redraws the buffer through DrawBackground. The buffer comes from
' the shared BufferedGraphicsManager context and is sized 20% larger than the control, so small
' growth reuses it. It is reallocated only when the control outgrows it or no buffer exists yet.
Option Strict On

Imports System.Drawing.Drawing2D

Public Class TS_HeaderPanel2 : Inherits Panel

#Region "  P r i v a t e   D a t a  "

    Private _LogoImage As Image
    Private _LogoRightOffset As Int32
    Private grafx As BufferedGraphics
    Private MaxHeight As Int32 = 0
    Private MaxWidth As Int32 = 0

#End Region

#Region "  P u b l i c   D a t a  "

    Public Property LogoImage() As Image
        Get
            Return _LogoImage
        End Get
        Set(ByVal value As Image)
            _LogoImage = value
            ' The buffer may not exist yet; in that case the new value is picked up when
            ' CreateGrafix draws later.
            MyBase.CreateControl()
            If grafx IsNot Nothing Then DrawBackground(grafx.Graphics)
            MyBase.Refresh()
        End Set
    End Property

    Public Property LogoRightOffset() As Int32
        Get
            Return _LogoRightOffset
        End Get
        Set(ByVal value As Int32)
            _LogoRightOffset = value
            MyBase.CreateControl()
            If grafx IsNot Nothing Then DrawBackground(grafx.Graphics)
            MyBase.Refresh()
        End Set
    End Property

#End Region

#Region "  O v e r r i d e s  "

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Try
            ' Creates the buffer here if no resize has created it yet, then blits the buffer
            ' instead of doing default background painting.
            If grafx Is Nothing Then CreateGrafix()
            If grafx IsNot Nothing AndAlso grafx.Graphics IsNot Nothing Then
                grafx.Render(e.Graphics)
            End If
        Catch ex As Exception
            ' On failure, falls back to the base class background so the panel still paints.
            Logging.TraceError(ex)
            MyBase.OnPaintBackground(e)
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        CreateGrafix()
        MyBase.Refresh()
    End Sub

#End Region

#Region "  P r i v a t e   M e t h o d s  "

    ''' <summary>
    ''' Shared process-wide context, so raising MaximumBuffer below affects every user of
    ''' BufferedGraphicsManager.Current.
    ''' </summary>
    Public ReadOnly Property context As BufferedGraphicsContext
        Get
            Return BufferedGraphicsManager.Current
        End Get
    End Property

    Public Sub CreateGrafix()

        If MaxHeight < MyBase.Height Or MaxWidth < MyBase.Width Or grafx Is Nothing Then

            ' Headroom example: Height 50 with MaxHeight 0 gives MaxHeight 60, so growing to 55
            ' reuses the buffer and growing to 61 reallocates at 73.
            If MyBase.Height > MaxHeight Then MaxHeight = CInt(MyBase.Height * 1.2)
            If MyBase.Width > MaxWidth Then MaxWidth = CInt(MyBase.Width * 1.2)

            ' Raises the shared context's limit so an allocation of MaxWidth by MaxHeight fits
            ' within it.
            If context.MaximumBuffer.Height < MaxHeight Or context.MaximumBuffer.Width < MaxWidth Then
                context.MaximumBuffer = New Size(MaxWidth, MaxHeight)
            End If

            Try

                If grafx IsNot Nothing Then grafx.Dispose()

                Using g As Graphics = MyBase.CreateGraphics
                    grafx = context.Allocate(g, New Rectangle(0, 0, MaxWidth, MaxHeight))
                End Using

            Catch ex As Exception
                Logging.TraceError(ex)
                ' Zeroing the sizes makes the next call retry the allocation.
                MaxWidth = 0
                MaxHeight = 0
            End Try

        End If

        ' Redraws on every call, even when the existing buffer was kept.
        DrawBackground(grafx.Graphics)

    End Sub

    Private Sub DrawBackground(ByVal Graphics As Graphics)
        ' Any drawing error skips to the next statement instead of propagating.
        On Error Resume Next
        ' With Height 60: AngleOffset 30, NearBottomLine 48, CornerLineFromLeft 10 (9.6 rounded),
        ' CornerLineFromTop 8.
        Dim AngleOffset As Int32 = CInt(Me.Height - Me.Height / 2)
        Dim NearBottomLine As Int32 = CInt(Me.Height * 0.8)
        Dim CornerLineFromLeft As Int32 = CInt(NearBottomLine / 5)
        Dim CornerLineFromTop As Int32 = CInt(NearBottomLine / 6)

        ' With Height 60, p10 is (8,54) and p11 is (32,30), the slanted left edge of the lower
        ' band.
        Dim p10 As New Point(CornerLineFromTop, CInt(AngleOffset + NearBottomLine / 2))
        Dim p11 As New Point(CInt(CornerLineFromTop + (NearBottomLine / 2)), AngleOffset)

        Dim p12 As New Point(Me.Width - AngleOffset, AngleOffset)

        Dim p13 As New Point(Me.Width, 0)
        Dim p14 As New Point(Me.Width, Me.Height)
        Dim p15 As New Point(CornerLineFromTop, Me.Height)

        Dim p16 As New Rectangle(0, AngleOffset - 1, Me.Width, Me.Height)

        Dim p20 As New Point(0, 0)
        Dim p21 As New Point(0, NearBottomLine)
        Dim p22 As New Point(CornerLineFromLeft, NearBottomLine - CornerLineFromLeft)

        Dim p31 As New Point(CornerLineFromLeft, CornerLineFromLeft)
        Dim p32 As New Point(NearBottomLine - CornerLineFromLeft, CornerLineFromLeft)
        Dim p33 As New Point(NearBottomLine, 0)


        Dim area As New Rectangle(0, 0, Me.Width, Me.Height)
        Dim bounds As Rectangle = area
        ' Gradient fills stay 2 pixels inside the edges.
        bounds.Inflate(-2, -2)

        Dim gp As New GraphicsPath
        gp.AddPolygon(New Point() {p10, p11, p12, p14, p15})


        ' The logo is drawn before the translucent layers, so those layers tint it.
        Graphics.Clear(Color.FromArgb(74, 74, 74))
        If _LogoImage IsNot Nothing Then

            ' A fixed 64x64 box, vertically centred, whose left edge sits LogoRightOffset pixels
            ' from the right edge.
            Graphics.DrawImage(_LogoImage, New Rectangle(MyBase.Width - _LogoRightOffset, CInt((MyBase.Height - 64) / 2), 64, 64))
        End If

        Dim brush1 As New LinearGradientBrush( _
                     area, _
                     Color.FromArgb(200, 64, 64, 64), _
                     Color.FromArgb(150, 65, 65, 65), LinearGradientMode.Vertical)
        Graphics.FillRectangle(brush1, bounds)
        brush1.Dispose()


        Dim brush2 As New LinearGradientBrush( _
                     area, _
                     Color.FromArgb(0, 0, 0, 0), _
                     Color.FromArgb(80, 0, 0, 0), LinearGradientMode.Horizontal)
        Graphics.FillRectangle(brush2, bounds)
        brush2.Dispose()

        Dim brush3 As New LinearGradientBrush( _
                     area, _
                     Color.FromArgb(250, 50, 50, 50), _
                     Color.FromArgb(0, 0, 0, 0), LinearGradientMode.ForwardDiagonal)
        ' Top-left corner bracket; with Height 60: (0,0),(0,48),(10,38),(10,10),(38,10),(48,0).
        Graphics.FillPolygon(brush3, New Point() {p20, p21, p22, p31, p32, p33})
        brush3.Dispose()

        Dim brush4 As New LinearGradientBrush( _
             area, _
             Color.FromArgb(240, 0, 0, 0), _
             Color.FromArgb(60, 120, 120, 120), LinearGradientMode.Vertical)
        ' Lower band: from p10 and p11 across to (Width-30,30), up to the top-right corner, down
        ' to the bottom-right corner, and back to (8,60).
        Graphics.FillPolygon(brush4, New Point() {p10, p11, p12, p13, p14, p15})
        brush4.Dispose()

        gp.Dispose()

    End Sub

#End Region

End Class
