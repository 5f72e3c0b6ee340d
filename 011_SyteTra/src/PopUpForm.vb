''' <summary>
''' A borderless, drop-shadowed, topmost popup window that draws a bold title and a wrapped body
''' taken from a PopupInfo. It sizes itself to that text and places itself near the info's linked
''' control. Show must run first: it stores the info and the linked control, computes the size, then
''' the location, and registers the form as ChildPopupForm of an owning PopUpForm. Hover state comes
''' from mouse enter and leave on both the form and the linked control, and from any live child
''' popup. Setting Effect stamps EffectStartTime, which EffectPercent turns into a 0..1 progress
''' value. Setting Effect to Hide on a child can cascade a FadeOut to its owner.
''' </summary>
Public Class PopUpForm

    Public Enum EffectType
        Hide
        Show
        FadeOut
        FadeIn
    End Enum

    Private _Effect As EffectType

    Public Property Effect() As EffectType
        Get
            Return _Effect
        End Get
        Set(ByVal value As EffectType)
            Me._Effect = value

            ' Only Hide cascades, and only when the owner is itself a PopUpForm that still points
            ' at a child; other effects just restart the timer below.
            If Me._Effect = EffectType.Hide Then
                If TypeOf Me.Owner Is PopUpForm Then
                    If CType(Me.Owner, PopUpForm).ChildPopupForm IsNot Nothing Then
                        ' The owner's child link must be cleared before its IsEnterted is read,
                        ' because IsEnterted reports True while a live child exists, so the owner
                        ' would never fade out.
                        CType(Me.Owner, PopUpForm).ChildPopupForm = Nothing

                        If CType(Me.Owner, PopUpForm).IsEnterted = False Then
                            CType(Me.Owner, PopUpForm).Effect = EffectType.FadeOut
                        End If
                    End If
                End If
            End If
            ' Each assignment restarts the clock, even when the same effect is set again.
            Me.EffectStartTime = Now
        End Set
    End Property
    ''' <summary>
    ''' Reference time that EffectPercent measures elapsed milliseconds from.
    ''' </summary>
    Friend EffectStartTime As Date
    Public EffectDelay As Double

    ''' <summary>
    ''' Win32 insert-after value that places the window above all non-topmost windows in
    ''' SetWindowPos.
    ''' </summary>
    Private Const HWND_TOPMOST As Short = -1

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            Const CS_DROPSHADOW As Integer = &H20000
            ' CS_DROPSHADOW is a window class style, so it is OR-ed into ClassStyle rather than
            ' Style and takes effect when the handle is created.
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            Return cp
        End Get
    End Property


    ''' <summary>
    ''' Default indexer returning effect progress: elapsed milliseconds since EffectStartTime minus
    ''' Delay, divided by EffectDuration and clamped to 0..1. For example, with duration 400, delay
    ''' 100 and 300 ms elapsed, EffectTime is 200 and the result is 0.5. At 50 ms elapsed it gives
    ''' 0, at 600 ms it gives 1, and a duration of 0 or less gives 1 at once.
    ''' </summary>
    Default ReadOnly Property EffectPercent(ByVal EffectDuration As Double, ByVal Delay As Integer) As Double
        Get
            Dim EP As Double = 0.000001

            If EffectDuration > 0 Then
                Dim EffectTime As Double = Now.Subtract(EffectStartTime).TotalMilliseconds - Delay

                If EffectTime < 0 Then
                    EP = 0
                ElseIf EffectDuration > EffectTime Then
                    EP = EffectTime / EffectDuration
                Else
                    EP = 1
                End If
            Else
                EP = 1
            End If

            Return EP
        End Get
    End Property

    ''' <summary>
    ''' Walks the ChildPopupForm chain recursively and is True if Form appears anywhere below this
    ''' form; the form itself only counts if the chain leads back to it.
    ''' </summary>
    Friend ReadOnly Property IsIsAChildOf(ByVal Form As PopUpForm) As Boolean
        Get
            If ChildPopupForm Is Form Then
                Return True
            Else
                If ChildPopupForm IsNot Nothing Then
                    Return ChildPopupForm.IsIsAChildOf(Form)
                Else
                    Return False
                End If
            End If
        End Get
    End Property


    ''' <summary>
    ''' Shadows instead of overriding and only forwards to the base property, so code holding a
    ''' plain Form reference reaches the base Opacity directly.
    ''' </summary>
    Public Shadows Property Opacity As Double
        Get
            Return MyBase.Opacity
        End Get
        Set(value As Double)
            MyBase.Opacity = value
        End Set
    End Property

    Private _IsPinned As Boolean

    Public Property IsPinned() As Boolean
        Get
            Return _IsPinned
        End Get
        Set(ByVal value As Boolean)
            _IsPinned = value
        End Set
    End Property
    Private _SuspendHide As Boolean
    Public Property SuspendHide() As Boolean
        Get
            Return _SuspendHide
        End Get
        Set(ByVal value As Boolean)
            _SuspendHide = value
        End Set
    End Property

    Public Sub New()
        ' These defaults only hold until Show replaces Size and Location; Manual start position
        ' keeps Windows from overriding the location that Show sets.
        Me.Size = New System.Drawing.Size(200, 200)
        Me.Location = New System.Drawing.Point(500, 500)
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None

        Me.ShowInTaskbar = False
        Me.StartPosition = Windows.Forms.FormStartPosition.Manual
        Me.DoubleBuffered = True

        Me.CloseButton = New System.Windows.Forms.Button
        Me.CloseButton.FlatAppearance.BorderSize = 0

        Me.CloseButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.CloseButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ControlLightLight
        Me.CloseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CloseButton.Image = My.Resources.icon_16x16_abbrechen
        Me.CloseButton.Size = New System.Drawing.Size(16, 16)
        Me.CloseButton.Location = New System.Drawing.Point(Me.Width - 4, 1)
        Me.CloseButton.Anchor = System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top
        Me.CloseButton.Visible = False
        ' As CancelButton, the hidden close button is clicked by Escape while the form is active,
        ' routing Escape through CloseButton_Click.
        Me.CancelButton = Me.CloseButton
        Me.Controls.Add(Me.CloseButton)
    End Sub

    ''' <summary>
    ''' Because of WithEvents, assigning a new info moves the PropertyChanged and LinkedDataChanged
    ''' handlers to that object.
    ''' </summary>
    Public WithEvents PopupInfo As PopupInfo

    Private WithEvents LinkedControl As Control

    ''' <summary>
    ''' Kept so PopupInfo_PropertyChanged can recompute the position from the original point after a
    ''' resize.
    ''' </summary>
    Public StartLocation As Point

    Overridable Sub Show(ByVal Owner As System.Windows.Forms.IWin32Window,
                         ByVal PopupInfo As PopupInfo,
                         ByVal Location As Point,
                         ByVal Opacity As Double)

        Me.PopupInfo = PopupInfo
        Me.LinkedControl = PopupInfo.LinkedControl
        Me.StartLocation = Location
        ' Size must be set before BestLocation, which positions using Me.Size.
        Me.Size = NeededSize()
        Me.Location = BestLocation(Location)
        Me.Opacity = Opacity
        ' Makes the window topmost and shows it without taking focus; IgnoreMove leaves the
        ' location that was just computed untouched.
        WinAPI.User32.SetWindowPos(Me.Handle.ToInt32, HWND_TOPMOST, 0, 0, Size.Width, Size.Height,
                     WinAPI.User32.SetWindowPosFlags.DoNotActivate Or
                     WinAPI.User32.SetWindowPosFlags.IgnoreMove Or
                     WinAPI.User32.SetWindowPosFlags.ShowWindow)
        MyBase.Show(Owner)
        ' Starts as True, so the popup counts the pointer as over its linked control until that
        ' control raises MouseLeave.
        _LinkedControl_MouseEntered = True
        If TypeOf Owner Is PopUpForm Then
            CType(Owner, PopUpForm).ChildPopupForm = Me
        End If
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Me.DesignMode And PopupInfo Is Nothing Then
            PopupInfo = New PopupInfo("Titel", "Body")
        End If
        ' The width and height are reduced by one so that DrawRectangle's right and bottom edges
        ' fall inside the client area.
        Dim FormRectangle As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)

        ' Hovered popups get a lighter gradient and a black border; others get light gray with a
        ' gray border.
        If Me.IsEnterted Then
            Using BackBrush As New Drawing2D.LinearGradientBrush(FormRectangle, Color.White, Color.FromArgb(230, 230, 230), Drawing2D.LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(BackBrush, FormRectangle)
            End Using
            e.Graphics.DrawRectangle(Pens.Black, FormRectangle)
        Else
            Using BackBrush As New Drawing2D.LinearGradientBrush(FormRectangle, Color.White, Color.LightGray, Drawing2D.LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(BackBrush, FormRectangle)
            End Using
            e.Graphics.DrawRectangle(Pens.Gray, FormRectangle)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        If PopupInfo IsNot Nothing Then
            ' Layout matches NeededSize: a 4-pixel margin, a title line followed by a 4-pixel gap,
            ' then the body wrapped in a 400 x 800 box.
            Dim y As Integer = 4
            Dim x As Integer = 4
            Dim BrushColor As Brush = Brushes.DimGray
            If IsEnterted Then
                BrushColor = System.Drawing.Brushes.Black
            End If

            If Not String.IsNullOrEmpty(PopupInfo.Titel) Then
                Using TitleFont As New Font(Me.Font, FontStyle.Bold)
                    e.Graphics.DrawString(PopupInfo.Titel, TitleFont, BrushColor, x, y)
                    y += TextRenderer.MeasureText(PopupInfo.Titel, TitleFont).Height + 4
                End Using
            End If


            If Not String.IsNullOrEmpty(PopupInfo.BodyText) Then
                Using BodyFont As New Font(Me.Font, FontStyle.Regular)
                    e.Graphics.DrawString(PopupInfo.BodyText, BodyFont, BrushColor, New RectangleF(x, y, 400, 800))
                End Using
            End If
        End If
        MyBase.OnPaint(e)
    End Sub

    Overridable Function NeededSize() As Size
        ' Starts from a 4 x 4 margin; with no info, or after disposal, that is the whole result.
        ' For example, a title measuring 120 x 15 gives 128 x 23, and a body of 300 x 40 then
        ' gives height 67 and width max(128, 300) + 16 = 316.
        Dim sz As Size = New Size(4, 4)
        Dim szText As SizeF

        If PopupInfo IsNot Nothing AndAlso Not IsDisposed Then
            Dim szBody As SizeF
            Using gr = Me.CreateGraphics
            If Not String.IsNullOrEmpty(PopupInfo.Titel) Then
                Using TitleFont As New Font(Me.Font, FontStyle.Bold)
                    szText = gr.MeasureString(PopupInfo.Titel, TitleFont)
                End Using
                sz.Height += szText.Height + 4
                sz.Width += szText.Width + 4
            End If


            If Not String.IsNullOrEmpty(PopupInfo.BodyText) Then
                szBody = gr.MeasureString(PopupInfo.BodyText, Me.Font, New Size(400, 800))
                sz.Height += szBody.Height + 4
                sz.Width = Math.Max(sz.Width, szBody.Width)
                If szText.Width = 0 Then
                    sz.Width += 16
                Else
                    sz.Width += 16
                End If
            End If
            End Using

        End If
        Return sz
    End Function

    ''' <summary>
    ''' Only adjusts the point when the info has a linked control; otherwise the prospective point
    ''' is returned unchanged. Reserve is the gap below the control, 24 or 0 when NearToControl is
    ''' set.
    ''' </summary>
    Function BestLocation(ByVal ProspectetLocation As Point) As Point
        Dim FitLocation As Point = ProspectetLocation
        If PopupInfo IsNot Nothing AndAlso PopupInfo.LinkedControl IsNot Nothing Then
            Dim TargetScreen As Screen = Screen.FromPoint(ProspectetLocation)
            Dim TargetSpace As Rectangle = TargetScreen.WorkingArea
            Dim Reserve As Integer = 24
            Dim LCP As Point = PopupInfo.LinkedControl.PointToScreen(New Point(0, 0))
            Dim SafeArea As Integer = 25
            If PopupInfo.NearToControl Then
                Reserve = 0
            End If


            ' When the control's top-left corner lies outside the work area, for example over the
            ' taskbar, the full screen bounds are used instead.
            If Not TargetSpace.Contains(LCP) Then
                TargetSpace = TargetScreen.Bounds

            End If

            ' If the popup would run past the bottom when starting at the control's top, it goes 5
            ' pixels above the control. For example, with a bottom of 1040, a control at Y 900 and
            ' a height of 200, the popup is placed at 900 - 5 - 200 = 695 and then clamped.
            If LCP.Y + Me.Size.Height > TargetSpace.Bottom Then 'Oberhalb
                FitLocation.Y = PopupInfo.LinkedControl.PointToScreen(New Point).Y - 5 - Me.Size.Height
                If FitLocation.Y < TargetSpace.Top Then FitLocation.Y = TargetSpace.Top
                If FitLocation.Y + Me.Size.Height > TargetSpace.Bottom Then FitLocation.Y = TargetSpace.Bottom - Me.Size.Height - Reserve
            Else 'Unterhalb
                ' Controls shorter than 100 pixels get the popup just below their bottom edge;
                ' taller ones place it 24 pixels below the prospective point.
                If PopupInfo.LinkedControl.Height < 100 Then

                    FitLocation.Y = PopupInfo.LinkedControl.PointToScreen(New Point(0, PopupInfo.LinkedControl.Height)).Y + Reserve
                    If FitLocation.Y < TargetScreen.Bounds.Top Then FitLocation.Y = TargetSpace.Top + 24
                    If FitLocation.Y + Me.Size.Height > TargetSpace.Bottom Then FitLocation.Y = TargetSpace.Bottom - Me.Size.Height - 24
                Else
                    FitLocation.Y = ProspectetLocation.Y + 24
                End If
            End If

            ' A popup that would come within 25 pixels of the right edge is right-aligned 5 pixels
            ' inside it. For example, X 1700 and width 300 on a right edge of 1920 give 1615.
            ' Otherwise it is kept at least 25 pixels right of the control's left edge and of the
            ' area's left edge.
            If ProspectetLocation.X + Me.Size.Width + SafeArea > TargetSpace.Right Then
                FitLocation.X = TargetSpace.Right - 5 - Me.Size.Width
            Else
                FitLocation.X = ProspectetLocation.X
                If FitLocation.X < LCP.X + SafeArea Then FitLocation.X = LCP.X + SafeArea
                If FitLocation.X < TargetSpace.Left + SafeArea Then FitLocation.X = TargetSpace.Left + SafeArea
            End If
        End If
        Logging.TraceInformation(FitLocation.ToString)
        Return FitLocation
    End Function

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' Requires PopupInfo to be set; popups bound to a control are hidden through PopUpManager
        ' by that control, after SuspendHover is called, while unbound ones are closed directly.
        If Me.PopupInfo.LinkedControl IsNot Nothing Then
            SyteTra.PopUpManager.SuspendHover()
            SyteTra.PopUpManager.HidePopupForm(Me.PopupInfo.LinkedControl)
        Else
            Me.Close()
        End If
    End Sub

    Private _IsEnterted As Boolean
    ''' <summary>
    ''' Counts as entered when the cursor is inside the form's screen bounds even if the flag is
    ''' False. This covers MouseLeave firing as the pointer moves onto a child control such as the
    ''' close button. A live child popup also counts.
    ''' </summary>
    Public ReadOnly Property IsEnterted() As Boolean
        Get
            If Not _IsEnterted Then
                Dim PP As Point = Cursor.Position
                If Me.Bounds.Contains(PP) Then Return True
            End If
            If ChildPopupForm IsNot Nothing AndAlso ChildPopupForm.IsDisposed = False Then
                Return True
            Else
                Return _IsEnterted
            End If

        End Get
    End Property

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        _IsEnterted = True
        ' Refresh repaints at once so the hover colors in OnPaintBackground and OnPaint switch
        ' immediately.
        Me.Refresh()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        _IsEnterted = False
        Me.Refresh()
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' Does nothing in this class; being Overridable, derived forms can react to LinkedData changes
    ''' here.
    ''' </summary>
    Public Overridable Sub PopupInfo_LinkedDataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PopupInfo.LinkedDataChanged

    End Sub

    Private Sub PopupInfo_PropertyChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PopupInfo.PropertyChanged
        Dim s As Size = NeededSize()
        ' The form is resized and repositioned from StartLocation only when the text needs a
        ' different size; otherwise it is only repainted.
        If Me.Size <> s Then
            Me.Size = s
            Me.Location = Me.BestLocation(Me.StartLocation)
            Me.Refresh()
        Else
            Me.Refresh()
        End If
    End Sub

    Private _LinkedControl_MouseEntered As Boolean
    Public ReadOnly Property LinkedControl_MouseEntered() As Boolean
        Get
            ' A missing or disposed linked control reports False whatever the flag holds.
            If LinkedControl IsNot Nothing AndAlso LinkedControl.IsDisposed = False Then
                Return _LinkedControl_MouseEntered
            Else
                Return False
            End If
        End Get
    End Property

    Private Sub LinkedControl_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkedControl.MouseEnter
        _LinkedControl_MouseEntered = True
    End Sub

    Private Sub LinkedControl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkedControl.MouseLeave
        _LinkedControl_MouseEntered = False
    End Sub

    ''' <summary>
    ''' Set by a child's Show and cleared by the child's Effect setter on Hide, linking popups into
    ''' a chain that IsEnterted and IsIsAChildOf follow.
    ''' </summary>
    Public ChildPopupForm As PopUpForm
End Class
