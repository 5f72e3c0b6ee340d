''' <summary>
''' Paints a header background from an off-screen BufferedGraphics buffer. DrawBackground clears the
''' buffer to BackColor, stretches BackgroundImage across the full width at the image's own height,
''' then draws LogoImage. The logo is a 64x64 square placed LogoRightOffset pixels from the right
''' edge and centred vertically, or is drawn at natural size at LogoLeftOffset when that offset is
''' not positive. CreateGrafix allocates the buffer 20% larger than the panel whenever the panel
''' outgrows it, raising the shared context's maximum buffer if needed, and then redraws it. Each
''' setter and each resize redraws the buffer, and OnPaintBackground renders it.
''' </summary>
Public Class TS_HeaderPanel
    Inherits System.Windows.Forms.Panel
    Private _LogoImage As Image
    Private _BackgroundImage As Image
    Private _LogoRightOffset As Integer
    Private _LogoLeftOffset As Integer
    Private grafx As BufferedGraphics
    Private MaxHeight As Integer = 0
    Private MaxWidth As Integer = 0
    Public Property LogoImage As Image
        Get
            Return _LogoImage
        End Get
        Set(value As Image)
            _LogoImage = value
            Me.CreateControl()
            If grafx IsNot Nothing Then DrawBackground(grafx.Graphics)
            Me.Refresh()

        End Set
    End Property

    Public Property BackgroundImage As Image
        Get
            Return _BackgroundImage
        End Get
        Set(value As Image)
            _BackgroundImage = value
            Me.CreateControl()
            If grafx IsNot Nothing Then DrawBackground(grafx.Graphics)
            Me.Refresh()

        End Set
    End Property

    Public Property LogoRightOffset As Integer
        Get
            Return _LogoRightOffset
        End Get
        Set(value As Integer)
            _LogoRightOffset = value
            Me.CreateControl()
            If grafx IsNot Nothing Then DrawBackground(grafx.Graphics)
            Me.Refresh()

        End Set
    End Property

    Public Property LogoLeftOffset As Integer
        Get
            Return _LogoLeftOffset
        End Get
        Set(value As Integer)
            _LogoLeftOffset = value
            Me.CreateControl()
            If grafx IsNot Nothing Then DrawBackground(grafx.Graphics)
            Me.Refresh()

        End Set
    End Property
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        Try
            If grafx Is Nothing Then CreateGrafix()
            If grafx IsNot Nothing AndAlso grafx.Graphics IsNot Nothing Then
                grafx.Render(e.Graphics)
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
            MyBase.OnPaintBackground(e)
        End Try
    End Sub
    Protected Overrides Sub OnResize(e As System.EventArgs)
        MyBase.OnResize(e)
        CreateGrafix()
        Me.Refresh()
    End Sub
    Public ReadOnly Property context() As System.Drawing.BufferedGraphicsContext
        Get
            Return BufferedGraphicsManager.Current
        End Get

    End Property
    Public Sub CreateGrafix()
        If MaxHeight < Me.Height Or MaxWidth < Me.Width Or grafx Is Nothing Then
            If Me.Height > MaxHeight Then MaxHeight = Me.Height * 1.2
            If Me.Width > MaxWidth Then MaxWidth = Me.Width * 1.2

            If context.MaximumBuffer.Height < MaxHeight Or context.MaximumBuffer.Width < MaxWidth Then
                context.MaximumBuffer = New Size(MaxWidth, MaxHeight)
            End If
            Try
                If grafx IsNot Nothing Then grafx.Dispose()
                Using g As Graphics = Me.CreateGraphics()
                    grafx = context.Allocate(g, New Rectangle(0, 0, MaxWidth, MaxHeight))
                End Using
            Catch ex As Exception
                Logging.TraceError(ex)
                MaxWidth = 0
                MaxHeight = 0
            End Try
        End If
        DrawBackground(grafx.Graphics)
    End Sub

    Private Sub DrawBackground(ByVal Graphics As Graphics)
        On Error Resume Next
        Dim Basehight As Integer = Me.Height - (Me.Height / 2)

        Dim UpperRight As Integer = Me.Height * 0.8
        Dim Spacer As Integer = UpperRight / 5
        Dim Spacer2 As Integer = UpperRight / 6


        Dim M1 As New Point(Spacer2, UpperRight / 2 + Basehight)
        Dim M2 As New Point(Spacer2 + UpperRight / 2, Basehight)
        Dim M3 As New Point(Me.Width - Basehight, Basehight)
        Dim M4 As New Point(Me.Width, 0)
        Dim M5 As New Point(Me.Width, Me.Height)
        Dim M6 As New Point(Spacer2, Me.Height)

        Dim Rect1 As New Rectangle(0, Basehight - 1, Me.Width, Me.Height)

        Dim O1 As New Point(0, 0)
        Dim O2 As New Point(0, UpperRight)
        Dim O3 As New Point(Spacer, UpperRight - (Spacer))
        Dim O4 As New Point(Spacer, Spacer)
        Dim O5 As New Point(UpperRight - (Spacer), Spacer)
        Dim O6 As New Point(UpperRight, 0)

        Dim Sbounds As Rectangle = Me.Bounds
        Sbounds.Inflate(-2, -2)
        ' The buffer starts empty and is reused, so what the images leave uncovered gets BackColor.
        Graphics.Clear(Me.BackColor)
        Graphics.DrawImage(_BackgroundImage, New Rectangle(0, 0, Me.Width, _BackgroundImage.Height))

        If _LogoImage IsNot Nothing Then
            If _LogoRightOffset > 0 Then
                Graphics.DrawImage(_LogoImage, New Rectangle(Me.Width - _LogoRightOffset, (Me.Height - 64) / 2, 64, 64))
            Else
                Graphics.DrawImage(_LogoImage, _LogoLeftOffset, 0)
            End If

        End If


    End Sub

End Class
