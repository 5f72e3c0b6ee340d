' A panel that paints a header bar (a gradient, an optional image and text) and an optional
' border, and that can collapse to about its header height through a toggle button. Most property
' setters store the value and raise PropertyChanged via NotifyPropertyChanged, and some also call
' Refresh. OnPaint lays out the header and border from Padding and BorderWidth, so Padding.Top
' sets the header height and Padding.Left also places the button and image. Collapsing saves the
' current height in _lastHeigth, and expanding restores it. GetPropertyControl returns a
' TS_GroupPanel_PropertyControl built around this panel.
Imports System.ComponentModel
Public Class TS_GroupPanel
    Inherits System.Windows.Forms.Panel
    Implements ICtrl_PropertyControl
    Implements INotifyPropertyChanged
    Private _Text As String = "Tabelle"
    Private _TextToCalculate As Object = ""
    Private _Image As Image
    Private _HeadForeColor As Color = SystemColors.ActiveCaptionText
    ''' <summary>
    ''' Taken from the panel's Font when the instance is created. Changing Font later does not
    ''' change the header font.
    ''' </summary>
    Private _HeadFont As Font = Me.Font
    Private _Size_ButtonVisible As Boolean = False
    Private _Collapsed As Boolean = False
    ''' <summary>
    ''' OnPaint uses this both as the inset of the header and border and as the border pen width.
    ''' </summary>
    Private _BorderWidth As Integer = 4
    Private _HeaderColorLeft As Color = SystemColors.ActiveCaption
    Private _HeaderColorRight As Color = SystemColors.InactiveCaption
    Private _BorderStyle As BorderStyles

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Public Property BorderStyle As BorderStyles
        Get
            Return _BorderStyle
        End Get
        Set(value As BorderStyles)
            ' The base panel border is turned off here, so the Single style is only ever the
            ' border painted in OnPaint.
            MyBase.BorderStyle = Windows.Forms.BorderStyle.None
            _BorderStyle = value
            Me.Refresh()
            NotifyPropertyChanged("BorderStyle")
        End Set
    End Property
    Public Enum BorderStyles
        None = 0
        [Single] = 1
    End Enum

    <System.ComponentModel.Browsable(True)> _
    Public Overrides Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            _Text = value
            Me.Refresh()
            NotifyPropertyChanged("Text")
        End Set
    End Property


    <System.ComponentModel.Browsable(True)> _
    Public Property TextToCalculate As String
        Get
            ' The backing field is an Object, so the stored value is converted to String when
            ' read.
            Return _TextToCalculate
        End Get
        Set(value As String)

            _TextToCalculate = value
            Me.Refresh()
            NotifyPropertyChanged("TextToCalculate")
        End Set
    End Property
    Public Property Image As Image
        Get
            Return _Image
        End Get
        Set(value As Image)

            ' Unlike the other header settings, this setter raises no PropertyChanged.
            _Image = value
            Me.Refresh()
        End Set
    End Property

    Public Property HeadForeColor As Color
        Get
            Return _HeadForeColor
        End Get
        Set(value As Color)
            ' No Refresh is called here or in the setters below, so the new value appears at the
            ' next repaint.
            _HeadForeColor = value
            NotifyPropertyChanged("HeadForeColor")
        End Set
    End Property

    Public Property HeaderColorLeft As Color
        Get
            Return _HeaderColorLeft
        End Get
        Set(value As Color)
            _HeaderColorLeft = value
            NotifyPropertyChanged("HeaderColorLeft")
        End Set
    End Property
    Public Property HeaderColorRight As Color
        Get
            Return _HeaderColorRight
        End Get
        Set(value As Color)
            _HeaderColorRight = value
            NotifyPropertyChanged("HeaderColorRight")
        End Set
    End Property

    Public Property HeadFont As Font
        Get
            Return _HeadFont
        End Get
        Set(value As Font)
            _HeadFont = value
            NotifyPropertyChanged("HeadFont")
        End Set
    End Property

    ''' <summary>
    ''' Breite des Randes
    ''' </summary>
    Public Property BorderWidth As Integer
        Get
            Return _BorderWidth
        End Get
        Set(value As Integer)
            _BorderWidth = value
            NotifyPropertyChanged("BorderWidth")
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets if the button to close or open the surface is visible
    ''' </summary>
    Public Property Size_ButtonVisible As Boolean
        Get
            Return _Size_ButtonVisible
        End Get
        Set(value As Boolean)
            _Size_ButtonVisible = value
            If _Size_ButtonVisible Then
                ' The button is created and placed only on its first show: it is a square of side
                ' Padding.Top - Padding.Left at the top right, inside the padding. Example:
                ' Padding.Top 24 and Left 4 give a 20x20 button at Top 4. Later changes to the
                ' padding or width are not applied to it here.
                If Size_Button.Parent Is Nothing Then
                    Size_Button.Height = Me.Padding.Top - Me.Padding.Left
                    Size_Button.Width = Me.Padding.Top - Me.Padding.Left
                    Size_Button.Left = Width - (Size_Button.Width + Me.Padding.Right)
                    Size_Button.Top = Me.Padding.Left
                    Me.Controls.Add(Size_Button)
                    ' Applies the icon for the current state.
                    Size_Button.Image = If(_Collapsed, My.Resources.Icon_16x16_Expand, My.Resources.Icon_16x16_Reduce)
                End If
                ' After the first show, showing or hiding only toggles Visible.
                Size_Button.Visible = True
            Else
                Size_Button.Visible = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' displays if the groubox is collapsed
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property Collapsed As Boolean
        Get
            Return _Collapsed
        End Get
        Set(value As Boolean)
            Try
                ' Collapsing records the current height and shrinks the panel to Padding.Top +
                ' Padding.Bottom - 4 (24 + 4 - 4 = 24 for those paddings), but not in design mode.
                ' Expanding restores the recorded height only if one was saved, so expanding a
                ' panel that never collapsed keeps its height.
                _Collapsed = value
                If Not _Collapsed Then
                    If _lastHeigth > 0 Then Me.Height = _lastHeigth
                    Size_Button.Image = My.Resources.Icon_16x16_Reduce

                Else
                    _lastHeigth = Me.Height
                    If Not Me.DesignMode Then
                        Me.Height = Me.Padding.Top + Me.Padding.Bottom - 4
                    End If
                    Size_Button.Image = My.Resources.Icon_16x16_Expand

                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' The height before the last collapse. It stays 0 until the first collapse.
    ''' </summary>
    Dim _lastHeigth As Integer
    Protected Overrides Sub OnPaintBackground(e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)
    End Sub

    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        Try
            MyBase.OnPaint(e)
            If Me.Width = 0 Then Exit Sub

            ' DisplayRectangle plus Padding gives the outer area. The header is inset by
            ' BorderWidth on the left, top and right and is Padding.Top tall.
            Dim topRect As Rectangle = New Rectangle(Me.DisplayRectangle.X - Me.Padding.Left + BorderWidth, Me.DisplayRectangle.Y - Me.Padding.Top + BorderWidth, Me.DisplayRectangle.Width + Me.Padding.Left + Me.Padding.Right - 2 * Me.BorderWidth, Me.Padding.Top)
            ' The content area is filled white whatever BackColor is.
            e.Graphics.FillRectangle(Brushes.White, Me.DisplayRectangle)
            Using headerBrush As New Drawing2D.LinearGradientBrush(topRect, _HeaderColorLeft, _HeaderColorRight, Drawing2D.LinearGradientMode.ForwardDiagonal)
                e.Graphics.FillRectangle(headerBrush, topRect)
            End Using

            Dim textrect As Rectangle
            Dim textoffsetX As Integer
            If _Image IsNot Nothing Then
                ' The image sits 2 pixels in from Padding.Left and is centred in the band between
                ' Padding.Left and Padding.Top. Example: Top 24, Left 4 and a 16-pixel image give
                ' (24-4-16)/2 + 4 = 6.
                e.Graphics.DrawImage(_Image, (Me.Padding.Left + 2), CInt((Me.Padding.Top - Me.Padding.Left - _Image.Height) / 2) + Me.Padding.Left)
                ' Text begins after the border, the image and a 2-pixel gap.
                textoffsetX = Me.BorderWidth + _Image.Width + 2
                textrect = New Rectangle(textoffsetX, Me.Padding.Left, Me.Width - (Me.Padding.Left + Me.Padding.Right + 2), Me.Padding.Top - Me.Padding.Left)
            Else
                textrect = New Rectangle(topRect.X, topRect.Y, topRect.Width, topRect.Height)
            End If

            Using stringformat As New StringFormat(StringFormatFlags.NoWrap)
                stringformat.LineAlignment = StringAlignment.Center
                Using textBrush As New SolidBrush(_HeadForeColor)
                    e.Graphics.DrawString(_Text, _HeadFont, textBrush, textrect, stringformat)
                End Using
            End Using
            If BorderStyle = BorderStyles.Single Then
                ' The rectangle is first inset by twice BorderWidth, and Inflate then grows it
                ' back by BorderWidth on each side, which leaves a net inset of BorderWidth.
                ' Example: with BorderWidth 4 the inset is 8 and then 4. The pen of the same width
                ' is centred on that line.
                Dim rect As Rectangle = New Rectangle(Me.DisplayRectangle.X - Me.Padding.Left + 2 * BorderWidth, Me.DisplayRectangle.Y - Me.Padding.Top + 2 * BorderWidth, Me.DisplayRectangle.Width + Me.Padding.Left + Me.Padding.Right - 4 * BorderWidth, Me.DisplayRectangle.Height + Me.Padding.Top + Me.Padding.Bottom - 4 * BorderWidth)
                rect.Inflate(BorderWidth, BorderWidth)

                Using borderPen As New Pen(SystemColors.ActiveCaption, BorderWidth)
                    e.Graphics.DrawRectangle(borderPen, rect)
                End Using
            End If
        Catch ex As Exception
        End Try

    End Sub

    Protected Overrides Sub OnResize(eventargs As System.EventArgs)
        MyBase.OnResize(eventargs)
        ' The header gradient and border depend on the panel size, so they are repainted on every
        ' resize.
        Me.Refresh()
    End Sub


    Private Sub Size_Button_Click(sender As System.Object, e As System.EventArgs) Handles Size_Button.Click
        ' Each click flips the state through the Collapsed setter, which also swaps the button
        ' icon.
        Me.Collapsed = Not _Collapsed
    End Sub

    Public Function GetPropertyControl() As System.Windows.Forms.Control Implements ICtrl_PropertyControl.GetPropertyControl
        ' Each call builds a new property control around this panel.
        Return New TS_GroupPanel_PropertyControl(Me)
    End Function

    Private Sub NotifyPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

End Class
