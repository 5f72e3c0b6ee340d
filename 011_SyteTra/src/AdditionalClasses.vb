' Saves a form's position, size, window state and topmost flag under a per-form subkey of the
' current user's registry hive. It restores them when the saver is constructed, pulling them back
' onto a visible screen first. The saver hooks the form's events: it saves when the form closes or
' becomes invisible, and drops its form reference once the form has closed. A second class owns a
' hidden native window that registers system-wide hotkeys and raises KeyPressed with the hotkey's
' id. That window's handle exists from construction until Dispose.
Imports Microsoft.Win32

Public Class FormSettingSaver
    Implements IDisposable

    Private WithEvents m_Form As Form
    Private Form_Name As String
    ''' <summary>
    ''' Root path under HKEY_CURRENT_USER; the form name from the constructor is appended to it to
    ''' give each form its own subkey.
    ''' </summary>
    Private Base_KeyName As String = "Software\Eldetia GmbH\"
    ''' <summary>
    ''' Shared by every saver: Load widens the chosen working area by X pixels on both the left and
    ''' the right before checking the fit, and Y is not read here.
    ''' </summary>
    Shared Property ScreenBorderInflate As Point = New Point(0, 0)


    ''' <summary>
    ''' Loads at once, so the saved placement is applied before the caller shows the form; Load also
    ''' sets StartPosition to Manual so the stored location is kept when the form appears.
    ''' </summary>
    Public Sub New(ByVal Form As Form, ByVal Form_Name As String)

        m_Form = Form
        Me.Form_Name = Form_Name

        Load()

    End Sub

    ''' <summary>
    ''' Each stored value defaults to the form's current value, so a form with no saved subkey keeps
    ''' its present bounds. Any exception ends the method silently, with nothing or only part of the
    ''' placement applied.
    ''' </summary>
    Public Sub Load()
        Try
            Dim iSetTop As Integer = CInt(GetKey("Top", 0 + m_Form.Top))
            Dim iSetLeft As Integer = CInt(GetKey("Left", 0 + m_Form.Left))
            Dim iSetHeight As Integer = CInt(GetKey("Height", 0 + m_Form.Height))
            Dim iSetWidth As Integer = CInt(GetKey("Width", 0 + m_Form.Width))
            Dim Form_Rect As New Rectangle(iSetLeft, iSetTop, iSetWidth, iSetHeight)
            Dim iSetState As Integer = CInt(GetKey("State", FormWindowState.Normal))
            ' TopMost is written as CInt of a Boolean, so true arrives as -1; any nonzero value
            ' counts as true below.
            Dim b_setTopMost As Integer = CInt(GetKey("TopMost", 0))

            ' A top of -9999 skips everything below through the swallowed exception, and the form
            ' keeps the bounds it already has.
            If iSetTop = -9999 Then Throw New Exception("Nothing Saved")

            With m_Form
                Dim Screen_Rect As Rectangle
                'Wenn es keine Bildschirme gibt...
                If Screen.AllScreens.Length = 0 Then
                    Screen_Rect = Screen.AllScreens(0).WorkingArea
                    Screen_Rect.Inflate(ScreenBorderInflate.X, 0)
                    If (Not Screen_Rect.IntersectsWith(Form_Rect) _
                        Or Not Screen_Rect.Contains(Form_Rect.Location) _
                        Or Not Screen_Rect.Contains(Form_Rect.Location.X + Form_Rect.Size.Width, Form_Rect.Location.Y + Form_Rect.Size.Height)) Then
                        BringInScreen(Form_Rect, Screen_Rect)
                    End If
                Else 'überprüfung, ob form auf irgend einem vorhandenen screen wäre
                    ' Picks the first screen whose working area, shrunk by 40 pixels on every
                    ' side, still overlaps the saved rectangle, so a thin strip overlapping the
                    ' screen's margin does not select it; with no match the primary screen is
                    ' used.
                    Dim RightScreen As Screen = Nothing
                    For Each Screen As Screen In System.Windows.Forms.Screen.AllScreens
                        Dim Area As Object = Screen.WorkingArea
                        Area.Inflate(-40, -40)
                        If Area.IntersectsWith(Form_Rect) Then
                            RightScreen = Screen
                            Exit For
                        End If

                    Next

                    If RightScreen Is Nothing Then RightScreen = Screen.PrimaryScreen
                    Screen_Rect = RightScreen.WorkingArea
                    Screen_Rect.Inflate(ScreenBorderInflate.X, 0)

                    ' Both the top-left and the bottom-right corners must lie inside. Contains
                    ' excludes the right and bottom edges, so a form ending exactly on an edge
                    ' also goes through BringInScreen, which then leaves it unchanged.
                    If (Not Screen_Rect.IntersectsWith(Form_Rect) _
                        Or Not Screen_Rect.Contains(Form_Rect.Location) _
                        Or Not Screen_Rect.Contains(Form_Rect.Location.X + Form_Rect.Size.Width, Form_Rect.Location.Y + Form_Rect.Size.Height)) Then
                        BringInScreen(Form_Rect, Screen_Rect)
                    End If
                End If

                ' Rectangles with a height of 10 or less or a width of 60 or less are not applied,
                ' but the state and TopMost below still are.
                If Form_Rect.Height > 10 And Form_Rect.Width > 60 Then
                    .Top = Form_Rect.Top
                    .Left = Form_Rect.Left
                    .Width = Form_Rect.Width
                    .Height = Form_Rect.Height
                End If

                .WindowState = iSetState
                .TopMost = b_setTopMost <> 0
                .StartPosition = FormStartPosition.Manual
            End With

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adjusts the caller's rectangle in place through ByRef. Bottom and right overflow are moved
    ''' first, then the top and left clamps win, and only then is the size cut. Example: screen 0,0
    ''' at 1920 wide, form left 100, width 2500: right 2600 moves left to -580, left clamps to 0,
    ''' width cuts to 1920.
    ''' </summary>
    Private Sub BringInScreen(ByRef Form_Rect As Rectangle, ByVal Screen_Rect As Rectangle)

        If Form_Rect.Bottom > Screen_Rect.Bottom Then
            Form_Rect.Location = New Point(Form_Rect.Left, Screen_Rect.Bottom - Form_Rect.Height)
        End If
        If Form_Rect.Right > Screen_Rect.Right Then
            Form_Rect.Location = New Point(Screen_Rect.Right - Form_Rect.Width, Form_Rect.Top)
        End If
        If Form_Rect.Top < Screen_Rect.Top Then
            Form_Rect.Location = New Point(Form_Rect.Left, Screen_Rect.Top)
        End If
        If Form_Rect.Left < Screen_Rect.Left Then
            Form_Rect.Location = New Point(Screen_Rect.Left, Form_Rect.Top)
        End If
        If Form_Rect.Height > Screen_Rect.Height Then
            Form_Rect.Size = New Size(Form_Rect.Width, Screen_Rect.Height)
        End If

        If Form_Rect.Width > Screen_Rect.Width Then
            Form_Rect.Size = New Size(Screen_Rect.Width, Form_Rect.Height)
        End If

    End Sub

    ''' <summary>
    ''' When maximized, only the state and TopMost are written, so the last normal bounds stay
    ''' stored and Load restores them under the maximized state; a minimized form writes nothing.
    ''' Normal bounds are written only when width exceeds 60, height exceeds 16 (borderless) or 30
    ''' (bordered), and top and left lie strictly between -10000 and 10000.
    ''' </summary>
    Public Sub Save()
        With m_Form
            Try
                If .WindowState = FormWindowState.Maximized Then
                    SetKey("State", CInt(.WindowState))
                    SetKey("TopMost", CInt(.TopMost))

                ElseIf .WindowState = FormWindowState.Normal Then
                    If (.Width > 60 And ((m_Form.FormBorderStyle = FormBorderStyle.None And .Height > 16) Or (m_Form.FormBorderStyle <> FormBorderStyle.None And .Height > 30))) _
                        And (.Left > -10000 And .Left < 10000) And (.Top > -10000 And .Top < 10000) Then
                        SetKey("State", CInt(.WindowState))
                        SetKey("TopMost", CInt(.TopMost))
                        SetKey("Top", .Top)
                        SetKey("Left", .Left)
                        SetKey("Height", .Height)
                        SetKey("Width", .Width)
                    End If
                End If

            Catch ex As Exception

            End Try
        End With

    End Sub

    ''' <summary>
    ''' Opens the form's subkey read-only on every call; a missing subkey or a missing value both
    ''' yield the default.
    ''' </summary>
    Private Function GetKey(ByVal Name As String, ByVal DefaultValue As Object) As Object
        Dim RegKey As RegistryKey
        RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Base_KeyName & Form_Name)
        If RegKey IsNot Nothing Then
            Return RegKey.GetValue(Name, DefaultValue)
        Else
            Return DefaultValue
        End If
    End Function

    ''' <summary>
    ''' Opens the subkey writable, and when it does not exist creates it with read/write rights and
    ''' reopens it. Registry failures are traced rather than raised, so Save goes on to the next
    ''' value.
    ''' </summary>
    Private Sub SetKey(ByVal Name As String, ByVal Value As Object)
        Dim RegKey As RegistryKey
        RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Base_KeyName & Form_Name, True)
        Try
            If RegKey IsNot Nothing Then
                RegKey.SetValue(Name, Value)
            Else
                Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Base_KeyName & Form_Name, RegistryKeyPermissionCheck.ReadWriteSubTree)
                RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Base_KeyName & Form_Name, True)
                RegKey.SetValue(Name, Value)
            End If
        Catch ex As Exception
            TraceError("Error in Reg Key-Setting ", ex)
        End Try
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Only the form reference is dropped; a later Load or Save then fails inside its
                ' Try and ends silently.
                m_Form = Nothing
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' FormClosed follows FormClosing, which has already saved, so dropping the form here loses
    ''' nothing.
    ''' </summary>
    Private Sub m_Form_FormClosed(sender As Object, e As FormClosedEventArgs) Handles m_Form.FormClosed
        Dispose()
    End Sub

#End Region

    Private Sub m_Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles m_Form.FormClosing
        Save()
    End Sub

    ''' <summary>
    ''' Saves on hiding as well as on closing, so a form that is only hidden still has its placement
    ''' stored.
    ''' </summary>
    Private Sub m_Form_VisibleChanged(sender As Object, e As EventArgs) Handles m_Form.VisibleChanged
        If m_Form.Visible = False Then
            Save()
        End If
    End Sub
End Class

''' <summary>
''' Hotkeys generell class
''' </summary>
Public Class HotKeys
    Inherits NativeWindow
    Implements IDisposable

    ''' <summary>
    ''' Windows posts this message to the registering window when a registered hotkey is pressed;
    ''' its WParam carries the registration id.
    ''' </summary>
    Private Const WM_HOTKEY As Integer = &H312

#Region "Windows API"

    Private Declare Function RegisterHotKey Lib "user32.dll" (ByVal hWnd As Integer, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vlc As Integer) As Boolean
    Private Declare Function UnregisterHotKey Lib "user32.dll" (ByVal hWnd As Integer, ByVal id As Integer) As Boolean

#End Region

#Region "Enums"

    ''' <summary>
    ''' Values match the Win32 modifier flags and are passed straight to the API; they combine, e.g.
    ''' ALT Or CONTROL = 3.
    ''' </summary>
    <Flags()>
    Enum Modifiers
        NONE = 0
        ALT = 1
        CONTROL = 2
        SHIFT = 4
        WIN = 8
    End Enum

#End Region

#Region "KeyPressed Event"
    ''' <summary>
    ''' ID is the id given at registration, read from the message's WParam.
    ''' </summary>
    Public Class KeyPressedEvenArgs
        Inherits EventArgs

        Public ID As Integer
        Public Handled As Boolean = False
        Public Info As String

        Public Sub New(ByVal ID As Integer)
            Me.ID = ID
        End Sub
    End Class

    Delegate Sub KeyPressedEventHandler(ByVal sender As Object, ByVal e As KeyPressedEvenArgs)

    Public Event KeyPressed As KeyPressedEventHandler

#End Region


    ''' <summary>
    ''' Every message, hotkey or not, still reaches the base window procedure after the KeyPressed
    ''' handlers return.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        If m.Msg = WM_HOTKEY Then
            RaiseEvent KeyPressed(Me, New KeyPressedEvenArgs(CInt(m.WParam)))
        End If

        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Unpacks one combined code: bits 8–15 hold the modifier flags and bits 0–7 hold the key.
    ''' Example: &amp;H341 gives &amp;H300 / 256 = 3 (ALT Or CONTROL) and key &amp;H41 (Keys.A).
    ''' </summary>
    Public Function RegisterHotKey(ByVal Id As Integer, ByVal KeyCode As Integer) As Boolean
        Dim Modifiers As Integer
        Dim Key As Integer

        Modifiers = CInt(((KeyCode And 65280) / 256))
        Key = KeyCode And 255

        Return RegisterHotKey(Id, Modifiers, Key)

    End Function

    ''' <summary>
    ''' Registeres an hotkey
    ''' </summary>
    Public Function RegisterHotKey(ByVal Id As Integer, ByVal Modifiers As Modifiers, ByVal Key As Keys) As Boolean

        Try
            ' A key of zero unregisters the id instead and reports success whatever the API
            ' returns.
            If Key > 0 Then 'Register
                If RegisterHotKey(Handle, Id, Modifiers, Key) = True Then
                    TraceInformation("Registered Hotkey for id  " & CStr(Id) & " Modifiers: " & Modifiers.ToString & " Key: " & Key.ToString, Log.TraceMessage.DisplayTypes.Log_Only)
                    Return True
                Else
                    TraceWarning("Unable to register Hotkey for id  " & CStr(Id) & " Modifiers: " & Modifiers.ToString & " Key: " & Key.ToString, Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
                    Return False
                End If
            Else 'unregister
                UnregisterHotKey(Handle, Id)
                Return True
            End If
        Catch ex As Exception
            ' After a traced exception the function falls through and returns the default, False.
            TraceError(ex)
        End Try

    End Function

    ''' <summary>
    ''' Unregister an hotkey
    ''' </summary>
    Public Function UnregisterHotKey(ByVal Id As Integer) As Boolean
        Try
            If (UnregisterHotKey(Handle, Id) = True) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' After a traced exception the function falls through and returns the default, False.
            TraceError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Creates the hidden window whose Handle every registration binds to, so hotkeys can be
    ''' registered as soon as the object exists.
    ''' </summary>
    Sub New()
        Dim cp As New CreateParams With {.Caption = ""}
        CreateHandle(cp)
    End Sub


#Region "IDisposable"

    Private disposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Off Windows, Mono's DestroyHandle takes every window it destroys for a control's and
                ' throws InvalidCastException for this plain NativeWindow: there the handle is
                ' released, and its hidden window ends with the process.
                If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyHandle() Else ReleaseHandle()
            End If

        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
