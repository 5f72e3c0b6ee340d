' Extends the WinForms combo box with a read-only mode, an owner-drawn layout that puts an
' optional per-item image before the text, and a cancellable event raised just before the list
' opens. The read-only flag gates selection notifications, key handling and the enabled state, and
' restores the style remembered by the shadowing DropDownStyle property. Item text and image are
' read from each item by property name through late binding. WndProc detects the reflected
' CBN_DROPDOWN notification and lets DropDownOpening handlers cancel the opening.
Imports System.ComponentModel

<DefaultBindingProperty("SelectedValue")> _
Public Class TS_ComboBox
    Inherits System.Windows.Forms.ComboBox
    Implements INotifyPropertyChanged
#Region "Event Klasse"
    Public Event DropDownOpening(ByVal sender As Object, ByVal e As DropDownEventAgrs)
#End Region
#Region "NotifyEvents"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region
#Region "Declares"

    Public Const WM_COMMAND As Integer = &H111
    Public Const WM_USER As Integer = &H400
    ''' <summary>
    ''' Notifications a parent reflects back to its child control arrive under this offset added to
    ''' the original message number, which is what WndProc matches.
    ''' </summary>
    Public Const WM_REFLECT As Integer = WM_USER + &H1C00
    Public Const WM_LBUTTONDOWN As Integer = &H201

    ' ListBox一覧を開いたときの通知コード（CBN_DROPDOWN）
    Public Const CBN_DROPDOWN As Integer = 7
    Public Const CBN_CLOSEUP As Integer = 8

#End Region
#Region "Variablen"
    ''' <summary>
    ''' Dise Farbe wird brim disable angenommen
    ''' </summary>
    ''' <remarks></remarks>
    Private _DisabledColor As System.Drawing.Color = System.Drawing.Color.LightGray

    ''' <summary>
    ''' Der Readonlymode kann gesetzt warden, damit keine Werteänderunge mehr dirchgeführt werden können
    ''' </summary>
    ''' <remarks></remarks>
    Private _ReadOnly As Boolean = False

    ''' <summary>
    ''' Last style requested through the shadowing DropDownStyle property, kept so that leaving
    ''' read-only mode can put it back on the base control.
    ''' </summary>
    Private _DropDownStyle As System.Windows.Forms.ComboBoxStyle
#End Region
#Region "Funktions"


    Public Overloads Property SelectedValue As Object
        Get
            Return MyBase.SelectedValue
        End Get
        Set(ByVal value As Object)
            MyBase.SelectedValue = value
        End Set
    End Property
    ''' <summary>
    ''' Gechtklichen darstellungsfarbe settzen und zurückgeben
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DisabledColor() As System.Drawing.Color

        Get
            Return _DisabledColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _DisabledColor = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an ob das Feld readonly ist oder nich.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal value As Boolean)
            _ReadOnly = value
            ' Turning read-only on disables the control and paints it with DisabledColor; turning
            ' it off restores the remembered style, a white background and the enabled state.
            ' DisabledColor is read only here, so changing it later does not repaint a control
            ' that is already read-only.
            If (value) Then
                Me.Enabled = False
                MyBase.BackColor = _DisabledColor
            Else
                MyBase.DropDownStyle = _DropDownStyle

                MyBase.BackColor = Color.White
                Me.Enabled = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Name of the item property that returns an Image; read by late binding during drawing, and an
    ''' empty name means no image.
    ''' </summary>
    Public Property ImageMember As String

    Public Overloads Property DropDownStyle As System.Windows.Forms.ComboBoxStyle
        Get
            Return _DropDownStyle
        End Get
        Set(ByVal value As System.Windows.Forms.ComboBoxStyle)
            _DropDownStyle = value
            MyBase.DropDownStyle = value

        End Set
    End Property

    Public Sub New()

        ' Seeds the remembered style with the base default, so ReadOnly = False has a style to
        ' restore even if DropDownStyle was never set.
        _DropDownStyle = MyBase.DropDownStyle

    End Sub

#End Region
#Region "Windows"
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        ' 
        ' TS_ComboBox
        ' 

        Me.ResumeLayout(False)

    End Sub
    Private Sub TS_ComboBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

    End Sub

    ''' <summary>
    ''' Paints the background and focus frame, then an ItemHeight square for the image and the text
    ''' centred vertically in the remaining width. With ItemHeight 16, left 0 and width 200, the
    ''' image goes to (1, top+1, 16x16) and the text area starts at 19 and is 181 wide; this offset
    ''' applies even when an item has no image.
    ''' </summary>
    Private Sub TS_ComboBox_DrawItem(sender As Object, e As DrawItemEventArgs)
        e.DrawBackground()
        e.DrawFocusRectangle()

        Dim bounds As Rectangle = e.Bounds

        If e.Index > -1 AndAlso e.Index < Items.Count Then
            ' Let's get our row object from the data binding collection
            Dim row As Object = Items(e.Index)

            ' Validate that the row object has a value
            If row IsNot Nothing Then
                Dim Wert As String = ""
                Dim itemImage As Image = Nothing

                ' A missing property or a value that cannot convert to String is swallowed, so the
                ' entry is drawn with empty text instead of throwing while painting.
                Try
                    If Not String.IsNullOrEmpty(Me.DisplayMember) Then Wert = CallByName(row, DisplayMember, CallType.Get)
                Catch ex As Exception

                End Try

                Try
                    If Not String.IsNullOrEmpty(ImageMember) Then itemImage = CallByName(row, ImageMember, CallType.Get)
                Catch ex As Exception

                End Try


                Dim position_rectangle As New Rectangle(bounds.Left + 1,
                   bounds.Top + 1,
                   ItemHeight,
                   ItemHeight)

                If itemImage IsNot Nothing Then e.Graphics.DrawImage(itemImage, position_rectangle)

                Dim imageSize As Size = position_rectangle.Size


                Dim text_rectangle As New Rectangle(bounds.Left + imageSize.Width + 3,
                      bounds.Top,
                      bounds.Width - imageSize.Width - 3,
                      bounds.Height)

                Using DrawString As New StringFormat(), textBrush As New SolidBrush(e.ForeColor)
                    DrawString.LineAlignment = StringAlignment.Center

                    e.Graphics.DrawString(Wert, e.Font, textBrush, text_rectangle, DrawString)
                End Using

            End If
        Else
            Console.WriteLine("Error, the selected item is nothing")
        End If
        ' Calling the base afterwards still raises the public DrawItem event, so subscribers can
        ' paint over this layout.
        MyBase.OnDrawItem(e)
    End Sub
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' The base calls OnDrawItem only in an owner-draw mode, so this layout applies only when
        ' DrawMode is set to one.
        TS_ComboBox_DrawItem(Me, e)
    End Sub
    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
        ' In read-only mode selection changes never reach SelectedIndexChanged subscribers.
        If (Not Me._ReadOnly) Then
            MyBase.OnSelectedIndexChanged(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = _ReadOnly

        If (Not _ReadOnly) Then
            ' A closed DropDownList opens when a letter A-Z or a-z is typed; digits and other
            ' characters leave it closed.
            If ((Not DroppedDown) And (MyBase.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList)) Then
                If ((e.KeyChar >= "A" And e.KeyChar <= "Z") Or (e.KeyChar >= "a" And e.KeyChar <= "z")) Then
                    DroppedDown = True

                End If
            End If
        End If

        MyBase.OnKeyPress(e)

    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        e.Handled = _ReadOnly
        If (e.KeyCode = Keys.Escape) Then
            DroppedDown = False
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)


    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_REFLECT + WM_COMMAND 'WM_REFLECT + WM_COMMAND = 8465
                ' The notification code is the high word of WParam: 0x0007xxxx masked with
                ' &HFFFF0000 gives 458752, and dividing by 65536 gives 7, matching CBN_DROPDOWN.
                Select Case ((CInt(m.WParam) And &HFFFF0000) / 65536)
                    Case CBN_DROPDOWN  '' CBN_DROPDOWN=7 一覧を開こうとした
                        Dim A As New DropDownEventAgrs

                        RaiseEvent DropDownOpening(Me, A)

                        If (A.Cancel) Then
                            ' Closing is posted with BeginInvoke so it runs after this message has
                            ' been processed; exiting here also keeps the base WndProc from
                            ' handling the notification.
                            Me.BeginInvoke(New Invoke_CloseDropDown(AddressOf CloseDropDown))
                            Exit Sub
                        End If

                End Select
        End Select

        MyBase.WndProc(m)
    End Sub
    Public Sub CloseDropDown()
        DroppedDown = False

    End Sub
#End Region

#Region "Delegates"
    Public Delegate Sub Invoke_CloseDropDown()

#End Region

End Class

''' <summary>
''' Event data for DropDownOpening; Cancel starts False and a handler sets it to close the list
''' again.
''' </summary>
Public Class DropDownEventAgrs
    Inherits System.EventArgs
    Private _Cancel As Boolean
#Region "Properties"
    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property

#End Region

End Class
