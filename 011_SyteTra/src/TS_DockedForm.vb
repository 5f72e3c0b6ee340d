' Turns a Windows Forms window into a shell application desktop toolbar that can dock to a screen
' edge, float freely, or auto-hide at an edge, negotiating its space with the shell through
' SHAppBarMessage. Assigning Settings (directly or via FormSettingsName) clamps the docked sizes
' and calls OnCreate, which registers the bar, places it and starts the timer; clearing Settings
' or closing the form calls OnDestroy, which unregisters it. The Edge setter is the single step
' that applies a placement: it talks to the shell, moves the window, and sets Z-order, caption and
' taskbar styles. UpdateBar simply re-runs that setter. WndProc routes moving, sizing and min/max
' messages to handlers that rewrite the native structures in place, and a drag runs
' OnEnterSizeMove, then OnMoving, then OnExitSizeMove, with FabEdgeProposedPrev carrying the
' proposed edge between them. The timer polls the cursor to slide an auto-hidden bar in and out
' and re-applies the edge while _MustUpdate counts down.
Option Explicit On

Public Class TS_DockedForm
    Inherits Form

#Region "Definitionen"
    ''' <summary>
    ''' Shell appbar message codes typed for the dwMessage parameter of SHAppBarMessage.
    ''' AppBarMessage casts every TAppBarMessage to this type, so the codes not listed here (2, 4
    ''' and 6 to 9) still reach the shell as plain integers. The values are used one at a time as
    ''' codes, never combined.
    ''' </summary>
    <System.FlagsAttribute()>
            Private Enum ABM As Integer
        [NEW] = 0
        REMOVE = 1
        SETPOS = 3
        GETTASKBARPOS = 5
    End Enum


    ''' <summary>
    ''' Same layout as the Win32 RECT: four 32-bit values in the order left, top, right, bottom.
    ''' Right and Bottom are the far edges, so width is Right - Left and height is Bottom - Top
    ''' everywhere in this class. The saved floating rectangle FABS.rcFloat has this type too.
    ''' </summary>
    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    ''' <summary>
    ''' Field order and widths mirror the structure the shell expects, because it is passed by
    ''' reference to SHAppBarMessage. It is filled only inside AppBarMessage, which sets cbSize from
    ''' Len of the structure.
    ''' </summary>
    Private Structure APPBARDATA
        Dim cbSize As Integer
        Dim hWnd As Integer
        Dim uCallbackMessage As Integer
        Dim uEdge As Integer
        Dim rc As RECT
        Dim lParam As Integer
    End Structure

    ''' <summary>
    ''' Public edge values. The four edges equal the shell's edge codes, and FLOAT = 5 and UNKNOWN =
    ''' 4 match TAppBarEdge, so CType between the two enums keeps each meaning. Inside this class
    ''' the name hides System.Windows.Forms.DockStyle.
    ''' </summary>
    Public Enum DockStyle As Integer
        [LEFT] = 0
        [TOP] = 1
        [RIGHT] = 2
        [BOTTOM] = 3
        [FLOAT] = 5
        [UNKNOWN] = 4
    End Enum


    ''' <summary>
    ''' Return codes for WM_NCHITTEST. HTSIZEFIRST..HTSIZELAST, which is 10..17, spans all eight
    ''' sizing borders and corners, and OnNcHitTest relies on that range check to recognise a resize
    ''' grip.
    ''' </summary>
    Private Enum HITTEST As Short
        HTCLIENT = 1
        HTCAPTION = 2
        HTLEFT = 10
        HTRIGHT = 11
        HTTOP = 12
        HTTOPLEFT = 13
        HTTOPRIGHT = 14
        HTBOTTOM = 15
        HTBOTTOMLEFT = 16
        HTBOTTOMRIGHT = 17
        HTBORDER = 18
        HTSIZEFIRST = HTLEFT
        HTSIZELAST = HTBOTTOMRIGHT
    End Enum

    ''' <summary>
    ''' Only a working copy. OnGetMinMaxInfo never marshals this structure directly; it copies ten
    ''' Integers from the native buffer and narrows each one into these Short fields, so the Short
    ''' layout does not have to match native memory.
    ''' </summary>
    Private Structure MINMAXINFO
        Dim ptReserved As POINTS
        Dim ptMaxSize As POINTS
        Dim ptMaxPosition As POINTS
        Dim ptMinTrackSize As POINTS
        Dim ptMaxTrackSize As POINTS
    End Structure

    ''' <summary>
    ''' 16-bit point, used for the centre-relative offsets in GetEdgeFromPoint and for the client
    ''' position in OnNcHitTest.
    ''' </summary>
    Private Structure POINTS
        Dim X As Short
        Dim Y As Short
    End Structure

    ''' <summary>
    ''' Only NOSIZE and NOMOVE are typed here. The other SWP_ flags are Integer constants Or'ed into
    ''' the same argument, and VB widens the result.
    ''' </summary>
    <FlagsAttribute()>
    Private Enum SetPosFlags As Short
        SWP_NOSIZE = 1
        SWP_NOMOVE = 2
    End Enum

    ''' <summary>
    ''' Internal placement state, built from DockStyle so the two convert one-to-one. abeUnknown
    ''' means the bar is not registered with the shell (the Edge setter removes it), and abeFloat
    ''' means an undocked, freely movable window.
    ''' </summary>
    Private Enum TAppBarEdge As Integer
        abeLeft = DockStyle.LEFT
        abeTop = DockStyle.TOP
        abeRight = DockStyle.RIGHT
        abeBottom = DockStyle.BOTTOM
        abeUnknown = 4
        abeFloat = DockStyle.FLOAT
    End Enum

    ''' <summary>
    ''' Bit mask of allowed placements, read from FABS.abFlags. Top is 4 and Right is 2, but each
    ''' check in GetEdgeFromPoint tests the named flag, so the bits only need to be distinct.
    ''' </summary>
    <FlagsAttribute()> Public Enum TAppBarFlags As Integer
        abfAllowLeft = 1           '= (1 << abeLeft)
        abfAllowTop = 4
        abfAllowRight = 2
        abfAllowBottom = 8         '= (1 << abeBottom)
        abfAllowFloat = 16
    End Enum

    ''' <summary>
    ''' All shell appbar message codes 0..9. Every call goes through AppBarMessage, which converts
    ''' the code to ABM.
    ''' </summary>
    Private Enum TAppBarMessage As Integer
        abmNew = ABM.NEW
        abmRemove = ABM.REMOVE
        abmQueryPos = 2
        abmSetPos = ABM.SETPOS
        abmGetState = 4
        abmGetTaskBarPos = ABM.GETTASKBARPOS
        abmActivate = 6
        abmGetAutoHideBar = 7
        abmSetAutoHideBar = 8
        abmWindowPosChanged = 9
    End Enum

    ''' <summary>
    ''' Controls the taskbar button through WS_EX_APPWINDOW in the Edge setter. abtShow adds the
    ''' style, abtHide removes it, and abtFloatDependent adds it only while floating. The Settings
    ''' setter forces abtHide.
    ''' </summary>
    Public Enum TAppBarTaskEntry As Integer
        abtShow = 0
        abtHide = 1
        abtFloatDependent = 2
    End Enum

    Private Const WM_USER As Integer = &H400S
    ''' <summary>
    ''' 1024 + 100 = 1124. AppBarMessage registers this number with the shell as the callback
    ''' message, and HandleBevoreWndProc matches the literal 1124, so both have to change together.
    ''' </summary>
    Private Const WM_APPBARNOTIFY As Decimal = WM_USER + 100

    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOZORDER As Integer = &H4
    Private Const SWP_NOACTIVATE As Integer = &H10
    Private Const SWP_DRAWFRAME As Integer = &H20

    ''' <summary>
    ''' Insert-after handles for SetWindowPos. The Edge setter picks topmost (-1) for always-on-top
    ''' bars, bottom (1) while a full-screen application is reported, and not-topmost (-2)
    ''' otherwise.
    ''' </summary>
    Private Const HWND_NOTOPMOST As Short = -2
    Private Const HWND_TOPMOST As Short = -1
    Private Const HWND_BOTTOM As Short = 1

    ''' <summary>
    ''' Offsets and bits used with ModifyStyle. OnAppBarStateChange toggles WS_CAPTION and
    ''' WS_SYSMENU in the normal style, and the Edge setter toggles WS_EX_APPWINDOW in the extended
    ''' style.
    ''' </summary>
    Private Const GWL_STYLE As Short = -16
    Private Const GWL_EXSTYLE As Short = -20
    Private Const WS_CAPTION As Integer = &HC00000
    Private Const WS_SYSMENU As Integer = &H80000
    Private Const WS_EX_APPWINDOW As Integer = &H40000

    ''' <summary>
    ''' Notification codes the shell puts in wParam of the WM_APPBARNOTIFY callback, dispatched in
    ''' HandleBevoreWndProc.
    ''' </summary>
    Private Const ABN_FULLSCREENAPP As Integer = 2
    Private Const ABN_POSCHANGED As Integer = 1
    Private Const ABN_WINDOWARRANGE As Integer = 3

    Private Const ABM_NEW As Integer = &H0
    Private Const ABM_REMOVE As Integer = &H1
    Private Const ABM_QUERYPOS As Integer = &H2
    Private Const ABM_SETPOS As Integer = &H3
    Private Const ABM_GETSTATE As Integer = &H4
    Private Const ABM_GETTASKBARPOS As Integer = &H5
    Private Const ABM_ACTIVATE As Integer = &H6
    Private Const ABM_GETAUTOHIDEBAR As Integer = &H7
    Private Const ABM_SETAUTOHIDEBAR As Integer = &H8
    Private Const ABM_WINDOWPOSCHANGED As Integer = &H9

    Private Const AUTO_HIDE_TIMER_ID As Short = 100
    Private Const SLIDE_DEF_TIMER_INTERVAL As Short = 400

    Private Const HKEY_CURRENT_USER As Integer = &H80000001
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002

    Private Const AB_DEF_SIZE_INC As Short = 1
    Private Const AB_DEF_DOCK_SIZE As Short = 32
    Private Const AB_DEF_ROOT_KEY As Integer = HKEY_CURRENT_USER
    Private Const AB_DEF_KEY_NAME As String = "Software\AppBar\1.4\VB"

    Private Const ABE_LEFT As Short = 0
    Private Const ABE_TOP As Short = 1
    Private Const ABE_RIGHT As Short = 2
    Private Const ABE_BOTTOM As Short = 3
    Private Const ABE_UNKNOWN As Short = 4
    Private Const ABE_FLOAT As Short = 5

    Private Const ABF_ALLOWLEFT As Short = 1             '= (1 << abeLeft)
    Private Const ABF_ALLOWTOP As Short = 4
    Private Const ABF_ALLOWRIGHT As Short = 2
    Private Const ABF_ALLOWBOTTOM As Short = 8           '= (1 << abeBottom)
    Private Const ABF_ALLOWFLOAT As Short = 16

    ''' <summary>
    ''' GetSystemMetrics indices. The screen size caps the dock size in the Settings setter. The
    ''' scroll-bar sizes shrink the float zone in GetEdgeFromPoint. The border sizes set the visible
    ''' strip of a hidden bar, and the double-click sizes widen the zone that keeps an auto-hidden
    ''' bar shown.
    ''' </summary>
    Private Const SM_CXSCREEN As Short = 0
    Private Const SM_CYSCREEN As Short = 1
    Private Const SM_CXVSCROLL As Short = 2
    Private Const SM_CYHSCROLL As Short = 3

    Private Const SM_CXBORDER As Short = 5
    Private Const SM_CYBORDER As Short = 6
    Private Const SM_SWAPBUTTON As Short = 23
    Private Const SM_CXDOUBLECLK As Short = 36
    Private Const SM_CYDOUBLECLK As Short = 37

    ''' <summary>
    ''' wParam values of WM_SIZING, naming the edge or corner being dragged. OnSizing switches on
    ''' them to decide which side of the rectangle to move.
    ''' </summary>
    Private Const WMSZ_LEFT As Short = 1
    Private Const WMSZ_RIGHT As Short = 2
    Private Const WMSZ_TOP As Short = 3
    Private Const WMSZ_TOPLEFT As Short = 4
    Private Const WMSZ_TOPRIGHT As Short = 5
    Private Const WMSZ_BOTTOM As Short = 6
    Private Const WMSZ_BOTTOMLEFT As Short = 7
    Private Const WMSZ_BOTTOMRIGHT As Short = 8

    ''' <summary>
    ''' Virtual-key codes for GetAsyncKeyState in OnNcHitTest. The right-button code is used when
    ''' the mouse buttons are swapped.
    ''' </summary>
    Private Const VK_LBUTTON As Integer = &H1S
    Private Const VK_RBUTTON As Integer = &H2S
    Private Const VK_CONTROL As Integer = &H11S


    ''' <summary>
    ''' Window messages handled in the WndProc pair. Decimal and hex forms are mixed; for example
    ''' WM_SIZING 532 = &amp;H214 and WM_NCHITTEST 132 = &amp;H84.
    ''' </summary>
    Private Const WM_ACTIVATE As Integer = &H6S
    Private Const WM_SIZING As Integer = 532   '&H214
    Private Const WM_ENTERSIZEMOVE As Integer = 561
    Private Const WM_EXITSIZEMOVE As Integer = 562
    Private Const WM_GETMINMAXINFO As Integer = 36         '&H24
    Private Const WM_MOVING As Integer = &H216
    Private Const WM_WINDOWPOSCHANGED As Integer = 71      '&H47
    Private Const WM_NCMOUSEMOVE As Integer = 160
    Private Const WM_NCHITTEST As Integer = 132
    Private Const WM_TIMER As Integer = &H113S
#End Region
#Region "EventHandler"
    'Implementiere Code um anderen registierten Handlern den Handler zu aktualisieren
    Public Event DockChanged(sender As Object, e As EventArgs)
#End Region

#Region "Member"
    ''' <summary>
    ''' When True, the timer stops re-applying the edge even though _MustUpdate stays pending.
    ''' Cursor polling for auto-hide continues.
    ''' </summary>
    Public SuspendUpdate As Boolean
    ''' <summary>
    ''' Countdown of pending UpdateBar calls. The AutoHide setter, the full-screen notification,
    ''' OnCreate and OnExitSizeMove set it to 2. Each timer tick that is neither moving nor
    ''' suspended decrements it and re-applies the edge, so a value of 2 means two consecutive ticks
    ''' each run the full Edge setter.
    ''' </summary>
    Private _MustUpdate As Integer
    ''' <summary>
    ''' Set from the ABN_FULLSCREENAPP notification. While True, an always-on-top bar is placed at
    ''' the bottom of the Z-order by the next Edge update.
    ''' </summary>
    Private _FullScreenAppIsOpen As Boolean
    ''' <summary>
    ''' True between WM_ENTERSIZEMOVE and WM_EXITSIZEMOVE. The timer skips both cursor polling and
    ''' updates during that time, so a drag is never interrupted by a re-placement.
    ''' </summary>
    Private _IsMoving As Boolean
    ''' <summary>
    ''' Edge proposed during a drag. Whenever it is not abeUnknown, the Edge getter returns it in
    ''' place of the stored edge, so everything that reads Edge during a move sees the proposed
    ''' placement. OnExitSizeMove and the Dock setter reset it to abeUnknown.
    ''' </summary>
    Private FabEdgeProposedPrev As TAppBarEdge
    ''' <summary>
    ''' Monitor hosting the bar. GetRect and AdjustLocationForAutohide overwrite it, and
    ''' OnExitSizeMove stores its index in FABS.cScreenID.
    ''' </summary>
    Private _UsedScreen As Screen
    ''' <summary>
    ''' Whether an auto-hidden bar is currently slid out. AdjustLocationForAutohide is passed this
    ''' value from the Edge setter, so an update keeps the bar in its current shown or hidden
    ''' position.
    ''' </summary>
    Private _AutoHideIsVisible As Boolean
    Private _Dock As DockStyle
    Private _DockedSize As Size
    Private _FormSettingsName As String
    Private _Settings As FormSettings
    Private _Docked As Boolean

    Private APD As APPBARDATA
    ''' <summary>
    ''' Set by OnCreate and cleared after the first timer-driven update. While it is True,
    ''' SlideWindow jumps to the target without animating.
    ''' </summary>
    Private Init As Boolean

#End Region

#Region "WinAPI Methoden"
    ''' <summary>
    ''' pData is passed by reference so that the rectangle the shell adjusts for ABM_QUERYPOS and
    ''' ABM_SETPOS comes back in the same structure.
    ''' </summary>
    Private Declare Function SHAppBarMessage Lib "Shell32" Alias "SHAppBarMessage" (ByVal dwMessage As ABM, ByRef pData As APPBARDATA) As Integer

    Private Declare Function SetWindowPos Lib "User32" Alias "SetWindowPos" (ByVal hWnd As Integer, ByVal hwndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As SetPosFlags) As Integer

    Private Declare Function GetSystemMetrics Lib "user32" Alias "GetSystemMetrics" (ByVal nIndex As Integer) As Integer

    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer

    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    Private Declare Function GetWindowRect Lib "user32" Alias "GetWindowRect" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

    Private Declare Function MoveWindow Lib "user32" Alias "MoveWindow" (ByVal hWnd As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Repaint As Boolean) As Integer

    Private Declare Function UpdateWindow Lib "user32" Alias "UpdateWindow" (ByVal hwnd As Integer) As Integer

    Private Declare Function GetActiveWindow Lib "user32" Alias "GetActiveWindow" () As Integer

    Private Declare Function InflateRect Lib "user32" Alias "InflateRect" (ByRef lpRect As RECT, ByVal X As Integer, ByVal Y As Integer) As Integer

    ''' <summary>
    ''' The high bit (&amp;H8000) of the returned Short means the key is down at the moment of the
    ''' call.
    ''' </summary>
    Private Declare Function GetAsyncKeyState Lib "user32" Alias "GetAsyncKeyState" (ByVal vKey As Integer) As Short

    ''' <summary>
    ''' System.Drawing.Point holds two 32-bit integers, the same shape as a Win32 POINT, so the
    ''' conversion is done in place through the ByRef argument.
    ''' </summary>
    Private Declare Function ScreenToClient Lib "user32" Alias "ScreenToClient" (ByVal hwnd As Integer, ByRef lpPoint As Point) As Integer

    Private Declare Function ClientToScreen Lib "user32" Alias "ClientToScreen" (ByVal hwnd As Integer, ByRef lpPoint As Point) As Integer

    Private Declare Function GetClientRect Lib "user32" Alias "GetClientRect" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
#End Region

    ''' <summary>
    ''' Falls back to the primary screen whenever no screen has been recorded, so assigning Nothing
    ''' makes the next read return the primary screen again.
    ''' </summary>
    Public Property UsedScreen() As Screen
        Get
            If _UsedScreen Is Nothing Then
                _UsedScreen = Screen.PrimaryScreen
            End If
            Return _UsedScreen
        End Get
        Set(value As Screen)
            _UsedScreen = value
        End Set
    End Property

    ''' <summary>
    ''' The docked part of the current FormSettings, or Nothing when there are no settings. Most
    ''' methods dereference it under On Error Resume Next, so without settings those statements are
    ''' skipped instead of throwing.
    ''' </summary>
    Public ReadOnly Property FABS As TS_AppBarSettings
        Get
            If _Settings IsNot Nothing Then
                Return _Settings.DockedSettings
            Else
                Return Nothing
            End If
        End Get
    End Property

    'Default Eigenschaft: Gibt an, ob die Leiste stehts an der Spitze des Z-Wertes liegen soll
    Public Property AlwaysOnTop As Boolean
        Get
            ' Without settings the error is swallowed and the default False is returned. Setting
            ' the value does not reorder the window by itself; the Edge setter applies it at the
            ' next update.
            On Error Resume Next
            Return FABS.bAlwaysOnTop
        End Get
        Set(value As Boolean)
            On Error Resume Next
            FABS.bAlwaysOnTop = value
        End Set
    End Property

    'Eigenschaft: Verwaltet, ob die Leiste versteckt werden soll
    Public Property AutoHide As Boolean
        Get
            If FABS IsNot Nothing Then
                Return FABS.bAutoHide
            End If
            Return False
        End Get
        Set(value As Boolean)
            ' Schedules two timer-driven updates, so the edge and the shell's auto-hide claim are
            ' re-applied after the change.
            On Error Resume Next
            FABS.bAutoHide = value
            _MustUpdate = 2
        End Set
    End Property

    'Eigenschaft: Gibt die Stelle an, auf die Leiste angedockt werden soll
    Public Property Dock() As DockStyle
        Get
            ' Reads through Edge, so during a drag it reports the proposed edge, and a stored
            ' UNKNOWN edge is reported as FLOAT.
            Return CType(Edge, DockStyle)
        End Get
        Set(value As DockStyle)
            ' Assigning runs the full Edge setter at once. That setter reads Me.Edge for its
            ' auto-hide and rectangle steps, and at that moment the getter still prefers
            ' FabEdgeProposedPrev, because it is cleared only on the next line.
            _Dock = value
            Edge = CType(value, TAppBarEdge)
            FabEdgeProposedPrev = TAppBarEdge.abeUnknown
        End Set
    End Property

    Public Property DockedSize As Size
        Get
            Return _DockedSize
        End Get
        Set(value As Size)
            _DockedSize = value
        End Set
    End Property

    Public Property FormSettingsName As String
        Get
            Return _FormSettingsName
        End Get
        Set(value As String)
            ' Settings are replaced only when a setting with this name loads. An unknown name
            ' leaves the current Settings in place. The name is also the key SaveSettings uses.
            _FormSettingsName = value
            If Not String.IsNullOrEmpty(_FormSettingsName) Then
                Dim fs As FormSettings = FormSettings.LoadSetting(_FormSettingsName)
                If fs IsNot Nothing Then
                    Me.Settings = fs
                End If
            End If
        End Set
    End Property

    Public Property Settings As FormSettings
        Get
            Return _Settings
        End Get
        Set(value As FormSettings)
            ' Caps the docked sizes from the primary screen's metrics before registering. For
            ' example, on 1920x1080 the maximum floating size becomes 1920x1080 and the maximum
            ' dock size 640x360 (integer division by 3), so a stored dock size of 800x32 is cut to
            ' 640x32. The taskbar entry is always forced to hidden. Assigning Nothing, or settings
            ' without DockedSettings, unregisters the bar through OnDestroy.
            _Settings = value
            If _Settings IsNot Nothing AndAlso _Settings.DockedSettings IsNot Nothing Then
                _Settings.DockedSettings.nMaxWidth = GetSystemMetrics(SM_CXSCREEN)
                _Settings.DockedSettings.nMaxHeight = GetSystemMetrics(SM_CYSCREEN)
                _Settings.DockedSettings.szMaxDockSize.Width = GetSystemMetrics(SM_CXSCREEN) \ 3
                _Settings.DockedSettings.szMaxDockSize.Height = GetSystemMetrics(SM_CYSCREEN) \ 3
                _Settings.DockedSettings.abTaskEntry = TAppBarTaskEntry.abtHide
                If _Settings.DockedSettings.szDockSize.Width > _Settings.DockedSettings.szMaxDockSize.Width Then
                    _Settings.DockedSettings.szDockSize.Width = _Settings.DockedSettings.szMaxDockSize.Width
                End If
                If _Settings.DockedSettings.szDockSize.Height > _Settings.DockedSettings.szMaxDockSize.Height Then
                    _Settings.DockedSettings.szDockSize.Height = _Settings.DockedSettings.szMaxDockSize.Height
                End If
                Me.OnCreate()
            Else
                Me.OnDestroy()
            End If
        End Set
    End Property

#Region "Private Properties"

    'Ermittelt den Zustand welcher Docking beinhaltet, Startposition festlegen und Prüfen
    Private Property Edge() As TAppBarEdge
        Get
            ' Order of precedence: the edge proposed by a drag, then the stored edge, and a stored
            ' UNKNOWN edge is reported as floating.
            On Error Resume Next
            If FabEdgeProposedPrev <> TAppBarEdge.abeUnknown Then
                Return FabEdgeProposedPrev
            Else
                If FABS.Edge <> DockStyle.UNKNOWN Then
                    Return CType(FABS.Edge, TAppBarEdge)
                Else
                    Return TAppBarEdge.abeFloat
                End If
            End If
        End Get
        Set(value As TAppBarEdge)
            ' Applies a placement in this order: release any auto-hide claim, store the edge, give
            ' the shell the bar's rectangle, move the window, then fix Z-order, shell activation,
            ' caption and taskbar styles. UpdateBar re-runs all of this by assigning the current
            ' edge to itself.
            On Error Resume Next
            ' Releases this window's auto-hide claim (lParam 0) on whichever edge the shell
            ' reports it holds, so claiming the new edge further down cannot clash with the old
            ' claim.
            Dim abEdgeCur As TAppBarEdge = Me.GetAutohideEdge()
            If abEdgeCur <> TAppBarEdge.abeUnknown Then
                Me.AppBarMessage3(TAppBarMessage.abmSetAutoHideBar, abEdgeCur, 0)
            End If

            Dim rc As RECT, rcProposed As RECT

            ' DockChanged is raised here only when the stored edge actually changes.
            If value <> FABS.abEdge Then
                FABS.abEdge = CType(value, DockStyle)
                RaiseEvent DockChanged(Me, New EventArgs)
            End If

            Select Case value
                ' Unregisters the bar from the shell; the window is not moved. OnDestroy takes
                ' this path.
                Case TAppBarEdge.abeUnknown
                    Me.AppBarMessage1(TAppBarMessage.abmRemove)
                ' Reports an empty rectangle so the shell reserves no space, then restores the
                ' saved floating rectangle. For example, rcFloat (100,100,400,300) puts the window
                ' at 100,100 with size 300x200.
                Case TAppBarEdge.abeFloat
                    rc.Left = 0
                    rc.Top = 0
                    rc.Right = 0
                    rc.Bottom = 0
                    Me.AppBarMessage4(TAppBarMessage.abmSetPos, value, 0, rc)
                    MoveWindow(Me.Handle, FABS.rcFloat.Left, FABS.rcFloat.Top, FABS.rcFloat.Right - FABS.rcFloat.Left, FABS.rcFloat.Bottom - FABS.rcFloat.Top, True)
                Case Else
                    ' If auto-hide is wanted but the shell refuses the claim (result 0), auto-hide
                    ' is switched off in the settings and the user is told. The bar then continues
                    ' as an ordinary docked bar.
                    If (Me.AutoHide AndAlso Me.AppBarMessage3(TAppBarMessage.abmSetAutoHideBar, Me.Edge, -1) = 0) Then
                        Me.FABS.bAutoHide = False
                        Me.OnAppBarForcedToDocked()
                    End If
                    Me.GetRect(Me.Edge, rcProposed, UsedScreen)

                    ' An auto-hide bar sends the shell a tiny rectangle in place of its docked
                    ' rectangle. The window itself still uses rcProposed.
                    If Me.AutoHide Then
                        rc.Left = 0
                        rc.Top = 0
                        rc.Right = 0
                        rc.Bottom = 5
                        Me.AppBarMessage4(TAppBarMessage.abmSetPos, TAppBarEdge.abeLeft, 0, rc)
                    Else
                        Me.AppBarMessage4(TAppBarMessage.abmSetPos, value, 0, rcProposed)
                    End If
                    ' For a docked auto-hide bar this shifts rcProposed to the shown or hidden
                    ' position. For other bars it returns False and leaves rcProposed unchanged.
                    Me.AdjustLocationForAutohide(_AutoHideIsVisible, rcProposed)

                    Me.SlideWindow(rcProposed)
            End Select

            ' The bar is topmost only with AlwaysOnTop, and drops to the bottom while a
            ' full-screen application is reported, so it does not cover that window.
            Dim hWndZorder As Integer = HWND_NOTOPMOST
            If FABS.bAlwaysOnTop Then
                hWndZorder = HWND_TOPMOST
                If _FullScreenAppIsOpen Then hWndZorder = HWND_BOTTOM
            End If

            SetWindowPos(Me.Handle, hWndZorder, 0, 0, 0, 0, SetPosFlags.SWP_NOMOVE Or SetPosFlags.SWP_NOSIZE Or SWP_NOACTIVATE)

            Me.AppBarMessage1(TAppBarMessage.abmActivate)
            ' Adds the caption and system menu when floating and removes them when docked.
            Me.OnAppBarStateChange(False, value)
            Select Case FABS.abTaskEntry
                Case TAppBarTaskEntry.abtShow
                    Me.ModifyStyle(CInt(Me.Handle.ToInt32), GWL_EXSTYLE, 0, WS_EX_APPWINDOW, 0, True)
                Case TAppBarTaskEntry.abtHide
                    Me.ModifyStyle(CInt(Me.Handle.ToInt32), GWL_EXSTYLE, WS_EX_APPWINDOW, 0, 0, True)
                Case TAppBarTaskEntry.abtFloatDependent
                    Select Case value
                        Case TAppBarEdge.abeLeft, TAppBarEdge.abeTop, TAppBarEdge.abeRight, TAppBarEdge.abeBottom
                            Me.ModifyStyle(CInt(Me.Handle.ToInt32), GWL_EXSTYLE, WS_EX_APPWINDOW, 0, 0, True)
                        Case TAppBarEdge.abeFloat
                            Me.ModifyStyle(CInt(Me.Handle.ToInt32), GWL_EXSTYLE, 0, WS_EX_APPWINDOW, 0, True)
                    End Select
            End Select
        End Set
    End Property

#End Region


#Region "Methods"
    ''' <summary>
    ''' Delegates to GetEdgeFromPoint with the allowed-placement flags from the settings.
    ''' </summary>
    Private Function CalcProposedState(ByRef pt As Point) As TAppBarEdge
        On Error Resume Next
        Dim bDemandFancyFloat As Boolean = CBool(FABS.abFlags And TAppBarFlags.abfAllowFloat) And False
        If bDemandFancyFloat Then
            Return TAppBarEdge.abeFloat
        Else
            Return Me.GetEdgeFromPoint(FABS.abFlags, pt)
        End If
    End Function

    ''' <summary>
    ''' Computes the docked rectangle for an edge on a screen. It starts from the monitor bounds,
    ''' lets the shell trim them through ABM_QUERYPOS around other bars, and then keeps only the
    ''' dock thickness from that edge. For example, on a 1920x1080 monitor trimmed by the shell to
    ''' (0,0,1920,1040), abeLeft with a dock width of 200 gives (0,0,200,1040). For abeFloat it
    ''' returns before touching rcProposed but still records the screen. The result comes back only
    ''' through rcProposed.
    ''' </summary>
    Private Function GetRect(ByVal abEdgeProposed As TAppBarEdge, ByRef rcProposed As RECT, Optional ByVal mScreen As Screen = Nothing) As Object
        On Error Resume Next
        If mScreen Is Nothing Then mScreen = Screen.PrimaryScreen
        _UsedScreen = mScreen
        If abEdgeProposed = TAppBarEdge.abeFloat Then Return Nothing

        rcProposed.Left = mScreen.Bounds.Left
        rcProposed.Top = mScreen.Bounds.Top
        rcProposed.Right = mScreen.Bounds.Right
        rcProposed.Bottom = mScreen.Bounds.Bottom
        If Not Me.AutoHide Or True Then
            Me.AppBarMessage4(TAppBarMessage.abmQueryPos, abEdgeProposed, 0, rcProposed)
        End If

        Select Case abEdgeProposed
            Case TAppBarEdge.abeLeft
                rcProposed.Right = rcProposed.Left + FABS.szDockSize.Width
            Case TAppBarEdge.abeTop
                rcProposed.Bottom = rcProposed.Top + FABS.szDockSize.Height
            Case TAppBarEdge.abeRight
                rcProposed.Left = rcProposed.Right - FABS.szDockSize.Width
            Case TAppBarEdge.abeBottom
                rcProposed.Top = rcProposed.Bottom - FABS.szDockSize.Height
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps a screen point to a placement. When floating is allowed, a point well inside the
    ''' working area, or a flag set that allows no edge, gives abeFloat. Otherwise the point is
    ''' measured from the monitor centre and compared against the screen's diagonals: |dy|*width
    ''' &lt;= |dx|*height picks left or right, else top or bottom. An edge that is not allowed falls
    ''' back to floating (if allowed) or the stored edge.
    ''' </summary>
    Private Function GetEdgeFromPoint(ByVal abFlags As TAppBarFlags, ByRef pt As Point) As TAppBarEdge
        On Error Resume Next
        Dim pt_ As New Point(pt.X, pt.Y)
        Dim rcDockable As Rectangle = Screen.GetWorkingArea(pt_)
        Dim rcEnclosure As Rectangle = Screen.GetBounds(pt_)

        If abFlags And TAppBarFlags.abfAllowFloat Then
            'Assume the user only wants to drag a floating window near the edge of the screen. So,
            'if the mouse cursor is away from the edge of the screen, assume they
            'want to float this thing.
            rcDockable = Rectangle.Inflate(rcDockable, -GetSystemMetrics(SM_CXVSCROLL), -GetSystemMetrics(SM_CYHSCROLL))
            If rcDockable.Contains(pt.X, pt.Y) Or Not Me.IsDockable(abFlags) Then
                Return TAppBarEdge.abeFloat
            End If
        End If

        Dim dwHor As Integer = rcEnclosure.Width
        Dim dwVer As Integer = rcEnclosure.Height
        Dim pt_1st_quad As New POINTS   'Translated to 1st quadrant
        Dim pt_offsets As New POINTS

        pt_1st_quad.X = CShort(rcEnclosure.Width \ 2) 'Translate origin to center of screen
        pt_1st_quad.Y = CShort(rcEnclosure.Height \ 2)
        pt_offsets.X = CShort(pt.X - pt_1st_quad.X - rcEnclosure.Left)
        pt_offsets.Y = CShort(pt.Y - pt_1st_quad.Y - rcEnclosure.Top)

        ' Worked example on a 1920x1080 monitor at the origin with the cursor at (1800,600): the
        ' centre is (960,540) and the offsets are (840,60). Then 60*1920 = 115200 <= 840*1080 =
        ' 907200, so the result is abeRight.
        Dim bEdgeIsVerticalDifference As Boolean = (Math.Abs(pt_offsets.Y) * dwHor) <= (Math.Abs(pt_offsets.X) * dwVer)
        Dim abEdgeProposed As TAppBarEdge
        If bEdgeIsVerticalDifference Then 'If height of triangles is less, then
            If 0 <= pt_offsets.X Then 'Moving to the right
                abEdgeProposed = TAppBarEdge.abeRight
            Else 'Moving to the left
                abEdgeProposed = TAppBarEdge.abeLeft
            End If
        Else  'Height of triangles is greater, then
            If 0 <= pt_offsets.Y Then 'Moving down
                abEdgeProposed = TAppBarEdge.abeBottom
            Else 'Moving up
                abEdgeProposed = TAppBarEdge.abeTop
            End If
        End If

        Dim abEdgeCur As TAppBarEdge
        If (abFlags And TAppBarFlags.abfAllowFloat) Then
            abEdgeCur = TAppBarEdge.abeFloat
        Else
            abEdgeCur = CType(FABS.abEdge, TAppBarEdge)
        End If

        Select Case abEdgeProposed
            Case TAppBarEdge.abeLeft
                If (abFlags And TAppBarFlags.abfAllowLeft) = 0 Then
                    abEdgeProposed = abEdgeCur
                End If
            Case TAppBarEdge.abeTop
                If (abFlags And TAppBarFlags.abfAllowTop) = 0 Then
                    abEdgeProposed = abEdgeCur
                End If
            Case TAppBarEdge.abeRight
                If (abFlags And TAppBarFlags.abfAllowRight) = 0 Then
                    abEdgeProposed = abEdgeCur
                End If
            Case TAppBarEdge.abeBottom
                If (abFlags And TAppBarFlags.abfAllowBottom) = 0 Then
                    abEdgeProposed = abEdgeCur
                End If
        End Select
        Return abEdgeProposed
    End Function

    ''' <summary>
    ''' Only docked auto-hide bars are adjusted; for anything else it returns False and leaves rc
    ''' unchanged. When showing, the bar is placed flush with its edge of UsedScreen. When hiding,
    ''' it is pushed off that edge so that only four border widths stay visible. rc keeps its size
    ''' and is moved to the computed X and Y.
    ''' </summary>
    Private Function AdjustLocationForAutohide(ByVal bShow As Boolean, ByRef rc As RECT) As Boolean
        On Error Resume Next
        Dim rcMon As Rectangle = UsedScreen.Bounds
        Dim X As Integer, Y As Integer, dwDockedWidth As Integer, dwDockedHeight As Integer
        If Edge = TAppBarEdge.abeUnknown Or Edge = TAppBarEdge.abeFloat Or Not Me.AutoHide Then
            Return False
        End If

        X = rcMon.Left
        Y = rcMon.Top
        If bShow Then 'Asking to show window
            ' Clears any window region before the bar is slid out.
            Me.Region = Nothing
            Select Case Edge
                Case TAppBarEdge.abeRight
                    X = rcMon.Left + rcMon.Width - (rc.Right - rc.Left)
                Case TAppBarEdge.abeBottom
                    Y = rcMon.Top + rcMon.Height - (rc.Bottom - rc.Top)
            End Select
        Else
            ' With a border metric of 1 this gives a 4-pixel strip. A left bar 200 wide on a
            ' monitor starting at 0 moves to X = 0 - (200 - 4) = -196, leaving columns 0..3 on
            ' screen.
            dwDockedWidth = 4 * GetSystemMetrics(SM_CXBORDER)
            dwDockedHeight = 4 * GetSystemMetrics(SM_CYBORDER)

            Select Case Edge
                Case TAppBarEdge.abeLeft
                    ' UsedScreen is re-resolved from a point 100 pixels beyond the docked side.
                    ' Screen.FromPoint returns the nearest screen when the point lies on none, so
                    ' with a single monitor it stays the same.
                    UsedScreen = Screen.FromPoint(New Point(rcMon.Left - 100, Y))
                    Y = UsedScreen.Bounds.Top
                    X = UsedScreen.Bounds.Left - (rc.Right - rc.Left - dwDockedWidth)
                Case TAppBarEdge.abeRight
                    UsedScreen = Screen.FromPoint(New Point(rcMon.Right + 100, Y))
                    Y = UsedScreen.Bounds.Top
                    X = UsedScreen.Bounds.Right - dwDockedWidth
                Case TAppBarEdge.abeTop
                    UsedScreen = Screen.FromPoint(New Point(X, rcMon.Top + 100))
                    X = UsedScreen.Bounds.Left
                    Y = UsedScreen.Bounds.Top - (rc.Bottom - rc.Top - dwDockedHeight)
                Case TAppBarEdge.abeBottom
                    UsedScreen = Screen.FromPoint(New Point(X, rcMon.Bottom + 100))
                    X = UsedScreen.Bounds.Left
                    Y = UsedScreen.Bounds.Bottom - dwDockedHeight
            End Select
        End If

        rc.Right = X + (rc.Right - rc.Left)
        rc.Bottom = Y + (rc.Bottom - rc.Top)
        rc.Left = X
        rc.Top = Y
        Return True
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' Asks the shell which window owns auto-hide on each edge, in the order left, top, right,
    ''' bottom. It returns the first edge owned by this window, or abeUnknown when none is.
    ''' </summary>
    Private Function GetAutohideEdge() As TAppBarEdge
        On Error Resume Next
        If Me.Handle = Me.AppBarMessage2(TAppBarMessage.abmGetAutoHideBar, TAppBarEdge.abeLeft) Then
            Return TAppBarEdge.abeLeft
        Else
            If Me.Handle = Me.AppBarMessage2(TAppBarMessage.abmGetAutoHideBar, TAppBarEdge.abeTop) Then
                Return TAppBarEdge.abeTop
            Else
                If Me.Handle = Me.AppBarMessage2(TAppBarMessage.abmGetAutoHideBar, TAppBarEdge.abeRight) Then
                    Return TAppBarEdge.abeRight
                Else
                    If Me.Handle = Me.AppBarMessage2(TAppBarMessage.abmGetAutoHideBar, TAppBarEdge.abeBottom) Then
                        Return TAppBarEdge.abeBottom
                    Else
                        Return TAppBarEdge.abeUnknown
                    End If
                End If
            End If
        End If
    End Function

    'Fügt dem Fenster dwAdd hinzu und entfernt dwRemove
    Private Function ModifyStyle(ByVal hwnd As Integer, ByVal nStyleOffset As Integer, ByVal dwRemove As Integer, ByVal dwAdd As Integer, ByVal nFlags As Integer, ByVal bRefresh As Boolean) As Boolean
        ' Returns False without touching the window when the style is already as requested. For
        ' example, removing WS_CAPTION Or WS_SYSMENU clears the bits &HC80000 and keeps all
        ' others.
        On Error Resume Next
        Dim style As Integer = GetWindowLong(hwnd, nStyleOffset)
        Dim dwNewStyle As Integer = (style And Not dwRemove) Or dwAdd
        If style = dwNewStyle Then Return False

        ' With bRefresh set, the window is hidden and shown again around the style change.
        If bRefresh Then WinAPI.User32.ShowWindow(hwnd, WinAPI.User32.ShowWindowCommands.Hide)
        SetWindowLong(hwnd, nStyleOffset, dwNewStyle)
        If bRefresh Then WinAPI.User32.ShowWindow(hwnd, WinAPI.User32.ShowWindowCommands.Show)

        ' A nonzero nFlags (SWP_DRAWFRAME from OnAppBarStateChange) triggers a SetWindowPos that
        ' keeps position, size and Z-order and only applies those extra flags, so the new frame is
        ' drawn.
        If nFlags Then
            SetWindowPos(hwnd, 0, 0, 0, 0, 0, CShort(SWP_NOZORDER Or SetPosFlags.SWP_NOSIZE Or SetPosFlags.SWP_NOMOVE Or SWP_NOACTIVATE Or nFlags))
        End If
        Return True
    End Function

#Region "WndProc"
    ''' <summary>
    ''' The pre-handler edits the native structures pointed to by lParam before the base procedure
    ''' uses them. The post-handler rewrites the hit-test result the base procedure has just
    ''' computed.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Me.HandleBevoreWndProc(m)
        MyBase.WndProc(m)
        Me.HandleAfterWndProc(m)
    End Sub

    ''' <summary>
    ''' The handlers change the rectangles and min/max data in place; the base WndProc then runs
    ''' with the modified values. Every exception is swallowed, so an error in a handler leaves the
    ''' message for the base procedure to process unchanged.
    ''' </summary>
    Public Sub HandleBevoreWndProc(ByRef m As System.Windows.Forms.Message)
        Try
            Dim nResult As Integer = -1
            Dim b As Boolean
            Select Case m.Msg
                ' 1124 is WM_APPBARNOTIFY. A nonzero lParam with ABN_FULLSCREENAPP means a
                ' full-screen application has opened, and ABN_POSCHANGED means another bar changed
                ' the work area.
                Case 1124 'WM_APPBARNOTIFY
                    b = (m.WParam = CType(ABN_FULLSCREENAPP, IntPtr))
                    If b Then
                        b = CInt(m.LParam) <> 0
                        Me.OnABNFullScreenApp(b)
                    Else
                        b = (m.WParam = CType(ABN_POSCHANGED, IntPtr))
                        If b Then
                            Me.OnABNPosChanged()
                        Else
                            b = (m.WParam = CType(ABN_WINDOWARRANGE, IntPtr))
                            If b Then
                            End If
                        End If
                    End If
                    nResult = 0

                Case WM_GETMINMAXINFO
                    nResult = Me.OnGetMinMaxInfo(CType(m.LParam, IntPtr))
                Case WM_ENTERSIZEMOVE
                    nResult = Me.OnEnterSizeMove()
                Case WM_EXITSIZEMOVE


                    nResult = Me.OnExitSizeMove()
                Case WM_NCMOUSEMOVE

                Case WM_MOVING
                    nResult = Me.OnMoving(CType(m.LParam, IntPtr))
                Case WM_SIZING
                    nResult = CInt(Me.OnSizing(CType(m.WParam, Integer), CType(m.LParam, IntPtr)))

            End Select
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' WM_NCHITTEST is handled after the base procedure so that OnNcHitTest starts from the default
    ''' hit code and replaces m.Result with its own.
    ''' </summary>
    Public Sub HandleAfterWndProc(ByRef m As System.Windows.Forms.Message)
        Try
            Select Case m.Msg
                Case WM_NCHITTEST
                    Dim lParamTmp As Integer = CType(m.LParam, Integer)
                    Dim lParamRes As Integer = CType(m.Result, Integer)
                    Me.OnNcHitTest(lParamTmp, lParamRes)
                    m.Result = CType(lParamRes, IntPtr)
                Case WM_WINDOWPOSCHANGED
                    Me.OnWindowPosChanged()
                Case WM_ACTIVATE
                    Me.OnActivate(CInt(m.WParam))
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Polls the cursor for auto-hide. The window rectangle is grown by 1 pixel so the edge of the
    ''' visible strip counts. When the cursor is over the bar and on its screen, a hidden bar slides
    ''' out, is shown without activation and is made topmost. A shown bar slides back only after the
    ''' cursor leaves the rectangle grown further by the double-click tolerance, which keeps small
    ''' overshoots from hiding it.
    ''' </summary>
    Private Function OnAppBarTimer() As Object
        On Error Resume Next
        Dim pt As Point = Cursor.Position
        Dim rc As RECT

        GetWindowRect(Me.Handle, rc)
        InflateRect(rc, 1, 1)

        ' For a bar that is not auto-hiding, ShowHiddenAppBar moves nothing and only marks it
        ' visible, so afterwards this branch does no more work.
        If PtInRect(rc, pt) And UsedScreen.Bounds.Contains(pt.X, pt.Y) Then
            If Not _AutoHideIsVisible Then
                Me.ShowHiddenAppBar(True)
                WinAPI.User32.ShowWindow(Me.Handle, WinAPI.User32.ShowWindowCommands.ShowNA)
                If Me.AutoHide OrElse Me.AlwaysOnTop Then
                    SetWindowPos(Me.Handle, HWND_TOPMOST, 0, 0, 0, 0, SetPosFlags.SWP_NOSIZE Or SetPosFlags.SWP_NOMOVE Or SWP_NOACTIVATE)
                End If
            End If
        Else
            If _AutoHideIsVisible Then
                InflateRect(rc, GetSystemMetrics(SM_CXDOUBLECLK), GetSystemMetrics(SM_CYDOUBLECLK))
                If Not PtInRect(rc, pt) Then Me.ShowHiddenAppBar(False)
            End If
        End If
        Return Nothing
    End Function

    Private Property HorzSizeInc() As Integer
        Get
            On Error Resume Next
            Return FABS.szSizeInc.Width
        End Get
        Set(value As Integer)
            On Error Resume Next
            FABS.szSizeInc.Width = value
        End Set
    End Property

    Private Property VertSizeInc() As Integer
        Get
            On Error Resume Next
            Return FABS.szSizeInc.Height
        End Get
        Set(value As Integer)
            On Error Resume Next
            FABS.szSizeInc.Height = value
        End Set
    End Property


    ''' <summary>
    ''' Inclusive on all four sides, unlike the Win32 PtInRect, which excludes the right and bottom
    ''' edges.
    ''' </summary>
    Private Function PtInRect(ByRef rc As RECT, ByRef pt As Point) As Boolean
        On Error Resume Next

        Return ((pt.X >= rc.Left) And (pt.X <= rc.Right)) And ((pt.Y >= rc.Top) And (pt.Y <= rc.Bottom))
    End Function

    ''' <summary>
    ''' Adjusts the non-client hit code. Pressing the button over the client area turns it into a
    ''' caption hit, so the bar can be dragged from anywhere. Sizing grips are then restricted by
    ''' the size increments: a floating window loses the axis whose increment is 0, and a docked bar
    ''' keeps only its inner edge.
    ''' </summary>
    Private Function OnNcHitTest(ByVal lParam As Integer, ByRef Result As Integer) As Integer
        On Error Resume Next
        Dim htResult As HITTEST = CType(Math.Abs(Result), HITTEST)
        Dim bMouseIsDown As Boolean
        Dim rcClient As RECT
        Dim pt As POINTS
        Dim nVirtKey As Integer = VK_LBUTTON
        ' lParam packs signed 16-bit screen coordinates. Shifting left and then arithmetically
        ' right by 16 sign-extends the low word. For example, the cursor at (-20,300) on a monitor
        ' left of the primary arrives as low word &HFFEC and high word &H12C, giving xPos -20 and
        ' yPos 300.
        Dim xPos As Short = CShort((lParam << 16) >> 16)
        Dim yPos As Short = CShort(lParam >> 16)

        If GetSystemMetrics(SM_SWAPBUTTON) Then
            nVirtKey = VK_RBUTTON
        End If

        bMouseIsDown = (GetAsyncKeyState(nVirtKey) And &H8000) <> 0

        Dim ptWin As New Point(xPos, yPos)
        ScreenToClient(Me.Handle, ptWin)
        pt.X = CShort(ptWin.X)
        pt.Y = CShort(ptWin.Y)

        If htResult = HITTEST.HTCLIENT And bMouseIsDown And Not Me.ControlAtPos(pt, False) Then
            htResult = HITTEST.HTCAPTION
        End If

        ' Example: with a width increment of 0 and a height increment of 5, a top-left corner grip
        ' becomes HTTOP, so the window only resizes vertically. With both increments at 0, every
        ' grip becomes a plain border.
        If Edge = TAppBarEdge.abeFloat And HITTEST.HTSIZEFIRST <= htResult And htResult <= HITTEST.HTSIZELAST Then
            Select Case htResult
                Case HITTEST.HTLEFT, HITTEST.HTRIGHT
                    If FABS.szSizeInc.Width = 0 Then htResult = HITTEST.HTBORDER
                Case HITTEST.HTTOP, HITTEST.HTBOTTOM
                    If FABS.szSizeInc.Height = 0 Then htResult = HITTEST.HTBORDER
                Case HITTEST.HTTOPLEFT
                    If FABS.szSizeInc.Width = 0 And FABS.szSizeInc.Height = 0 Then
                        htResult = HITTEST.HTBORDER
                    Else
                        If FABS.szSizeInc.Width = 0 And FABS.szSizeInc.Height <> 0 Then
                            htResult = HITTEST.HTTOP
                        Else
                            If FABS.szSizeInc.Width <> 0 And FABS.szSizeInc.Height = 0 Then
                                htResult = HITTEST.HTLEFT
                            End If
                        End If
                    End If
                Case HITTEST.HTTOPRIGHT
                    If FABS.szSizeInc.Width = 0 And FABS.szSizeInc.Height = 0 Then
                        htResult = HITTEST.HTBORDER
                    Else
                        If FABS.szSizeInc.Width = 0 And FABS.szSizeInc.Height <> 0 Then
                            htResult = HITTEST.HTTOP
                        Else
                            If FABS.szSizeInc.Width <> 0 And FABS.szSizeInc.Height = 0 Then
                                htResult = HITTEST.HTRIGHT
                            End If
                        End If
                    End If
                Case HITTEST.HTBOTTOMLEFT
                    If FABS.szSizeInc.Width = 0 And FABS.szSizeInc.Height = 0 Then
                        htResult = HITTEST.HTBORDER
                    Else
                        If FABS.szSizeInc.Width = 0 And FABS.szSizeInc.Height <> 0 Then
                            htResult = HITTEST.HTBOTTOM
                        Else
                            If FABS.szSizeInc.Width <> 0 And FABS.szSizeInc.Height = 0 Then
                                htResult = HITTEST.HTLEFT
                            End If
                        End If
                    End If
                Case HITTEST.HTBOTTOMRIGHT
                    If FABS.szSizeInc.Width = 0 And FABS.szSizeInc.Height = 0 Then
                        htResult = HITTEST.HTBORDER
                    Else
                        If FABS.szSizeInc.Width = 0 And FABS.szSizeInc.Height <> 0 Then
                            htResult = HITTEST.HTBOTTOM
                        Else
                            If FABS.szSizeInc.Width <> 0 And FABS.szSizeInc.Height = 0 Then
                                htResult = HITTEST.HTRIGHT
                            End If
                        End If
                    End If
            End Select
        End If

        ' A docked bar can only be sized on the side facing the screen centre. The client
        ' rectangle is converted to screen coordinates, and a grip counts only when the cursor
        ' lies outside it on that side. For example, a left-docked bar with xPos beyond the
        ' client's right edge gets HTRIGHT, and everything else is a plain border.
        If (Edge <> TAppBarEdge.abeFloat) And (Edge <> TAppBarEdge.abeUnknown) And HITTEST.HTSIZEFIRST <= htResult And htResult <= HITTEST.HTSIZELAST Then
            If ((Me.IsEdgeLeftOrRight(Edge) And FABS.szSizeInc.Width = 0) Or (Not Me.IsEdgeLeftOrRight(Edge) And FABS.szSizeInc.Height = 0)) Then
                htResult = HITTEST.HTBORDER
            Else
                GetClientRect(Me.Handle, rcClient)
                ptWin = New Point(rcClient.Left, rcClient.Top)
                ClientToScreen(Me.Handle, ptWin)
                rcClient.Left = ptWin.X
                rcClient.Top = ptWin.Y
                ptWin = New Point(rcClient.Right, rcClient.Bottom)
                ClientToScreen(Me.Handle, ptWin)
                rcClient.Right = ptWin.X
                rcClient.Bottom = ptWin.Y

                htResult = HITTEST.HTBORDER
                Select Case Edge
                    Case TAppBarEdge.abeLeft
                        If xPos > rcClient.Right Then htResult = HITTEST.HTRIGHT
                    Case TAppBarEdge.abeTop
                        If yPos > rcClient.Bottom Then htResult = HITTEST.HTBOTTOM
                    Case TAppBarEdge.abeRight
                        If xPos < rcClient.Left Then htResult = HITTEST.HTLEFT
                    Case TAppBarEdge.abeBottom
                        If yPos < rcClient.Top Then htResult = HITTEST.HTTOP
                End Select
            End If
        End If

        Result = CShort(htResult)
        Return Nothing
    End Function

    ''' <summary>
    ''' Assigns Edge to itself so the full setter runs again with the current edge, or the proposed
    ''' edge while dragging.
    ''' </summary>
    Private Function UpdateBar() As Object
        On Error Resume Next
        Me.Edge = Me.Edge
        Return Nothing
    End Function

    Private Sub OnActivate(ByVal WParam As Integer)
        Me.AppBarMessage1(TAppBarMessage.abmActivate)
    End Sub

    Private Sub OnWindowPosChanged()
        Me.AppBarMessage1(TAppBarMessage.abmWindowPosChanged)
    End Sub

    ''' <summary>
    ''' The flag is read by the Edge setter at the next update.
    ''' </summary>
    Private Sub OnABNFullScreenApp(ByVal FullScreenAppIsOpen As Boolean)
        _FullScreenAppIsOpen = FullScreenAppIsOpen
        _MustUpdate = 2 'This is required to reset the topmost attribute to the top.
    End Sub

    ''' <summary>
    ''' Docked bars that are not auto-hiding recompute their rectangle when another bar changes the
    ''' work area. Floating and auto-hide bars ignore the notification.
    ''' </summary>
    Private Function OnABNPosChanged() As Object
        On Error Resume Next
        If (Edge <> TAppBarEdge.abeFloat) And Not AutoHide Then
            UpdateBar()
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Shown when the shell refuses the auto-hide claim; the Edge setter has already switched
    ''' auto-hide off.
    ''' </summary>
    Private Function OnAppBarForcedToDocked() As Object
        On Error Resume Next
        MessageBox.Show("There is already an auto hidden window on this edge." & vbLf & vbCr & "Only one auto hidden window is allowed on each edge.")
        Return Nothing
    End Function

    ''' <summary>
    ''' A floating window gets a caption and system menu and a docked one loses them, with
    ''' SWP_DRAWFRAME redrawing the frame and no hide/show. OnMoving calls it on every move, so the
    ''' frame changes live as the proposed edge crosses between floating and docked.
    ''' </summary>
    Private Function OnAppBarStateChange(ByVal bProposed As Boolean, ByVal abEdgeProposed As TAppBarEdge) As Object
        On Error Resume Next
        Dim TrueBit As Integer = 1
        If (TrueBit Or CInt(Not bProposed)) Then
            If (abEdgeProposed = TAppBarEdge.abeFloat) Then
                ModifyStyle(CInt(Me.Handle), GWL_STYLE, 0, WS_CAPTION Or WS_SYSMENU, SWP_DRAWFRAME, False)
            Else
                ModifyStyle(CInt(Me.Handle), GWL_STYLE, WS_CAPTION Or WS_SYSMENU, 0, SWP_DRAWFRAME, False)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The visible flag is set before adjusting. When AdjustLocationForAutohide succeeds, the flag
    ''' takes the requested state and the bar slides. Otherwise nothing moves and the flag stays
    ''' True.
    ''' </summary>
    Private Function ShowHiddenAppBar(ByVal bShow As Boolean) As Object
        On Error Resume Next
        Dim rc As RECT
        GetWindowRect(Me.Handle, rc)
        _AutoHideIsVisible = True
        If (Me.AdjustLocationForAutohide(bShow, rc)) Then
            _AutoHideIsVisible = bShow
            Me.SlideWindow(rc)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Animates only when the slide effect is on, the rectangles differ and Init is not set.
    ''' Position and size are interpolated linearly over nTimerInterval milliseconds of tick count.
    ''' For example, sliding left from 0 to -196 over 400 ms gives x = 0 - 196*100\400 = -49 after
    ''' 100 ms. The loop blocks the UI thread for the whole interval, repainting through
    ''' UpdateWindow. An interval of 0 skips the loop.
    ''' </summary>
    Private Function SlideWindow(ByRef rcEnd As RECT) As Object
        On Error Resume Next
        Dim TrueBit As Integer = 1
        Dim rcStart As RECT
        GetWindowRect(Me.Handle, rcStart)

        If (TrueBit And CInt(FABS.bSlideEffect)) And
           (TrueBit And CInt(((rcStart.Left <> rcEnd.Left) Or
           (rcStart.Top <> rcEnd.Top) Or
           (rcStart.Right <> rcEnd.Right) Or
           (rcStart.Bottom <> rcEnd.Bottom)))) And
           (TrueBit And CInt(Not Init)) Then
            Dim tStart, tEnd, t As Integer
            Dim x, y, cx, cy As Integer

            tStart = Environment.TickCount
            tEnd = tStart + FABS.nTimerInterval
            t = tStart

            While t < tEnd
                x = rcStart.Left - (rcStart.Left - rcEnd.Left) * (t - tStart) \ FABS.nTimerInterval
                y = rcStart.Top - (rcStart.Top - rcEnd.Top) * (t - tStart) \ FABS.nTimerInterval
                cx = rcStart.Right - rcStart.Left - (rcStart.Right - rcStart.Left - (rcEnd.Right - rcEnd.Left)) * (t - tStart) \ FABS.nTimerInterval
                cy = rcStart.Bottom - rcStart.Top - (rcStart.Bottom - rcStart.Top - (rcEnd.Bottom - rcEnd.Top)) * (t - tStart) \ FABS.nTimerInterval
                SetWindowPos(Me.Handle, 0, x, y, cx, cy, SWP_NOZORDER Or SWP_NOACTIVATE Or SWP_DRAWFRAME)

                UpdateWindow(CInt(Me.Handle))
                t = Environment.TickCount
            End While
        End If

        ' The final placement is always exactly rcEnd, whether or not the animation ran.
        SetWindowPos(Me.Handle, 0, rcEnd.Left, rcEnd.Top, rcEnd.Right - rcEnd.Left, rcEnd.Bottom - rcEnd.Top, SWP_NOZORDER Or SWP_NOACTIVATE Or SWP_DRAWFRAME)
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' The window is registered with the shell (ABM_NEW) before any position is set. The screen
    ''' comes from the stored index; an index that does not exist raises an error that is skipped,
    ''' which leaves thisScreen as Nothing so GetRect uses the primary screen. The first UpdateBar
    ''' runs before Init is set, and Init then suppresses animation for the next timer-driven
    ''' update. The timer ticks every second, and _MustUpdate = 2 re-applies the edge on the next
    ''' two ticks.
    ''' </summary>
    Private Function OnCreate() As Object
        On Error Resume Next
        If FABS Is Nothing Then Return Nothing
        If Timer Is Nothing Then Timer = New Timer

        AppBarMessage1(TAppBarMessage.abmNew)

        Dim rcProposed As RECT
        Dim thisScreen As Screen = Screen.AllScreens(FABS.cScreenID)
        GetRect(CType(FABS.Edge, TAppBarEdge), rcProposed, thisScreen)

        Me.Left = rcProposed.Left
        Me.Top = rcProposed.Top
        Me.Width = rcProposed.Right - rcProposed.Left
        Me.Height = rcProposed.Bottom - rcProposed.Top

        UpdateBar()

        Init = True

        Timer.Interval = 1000
        Timer.Start()
        _MustUpdate = 2

        RaiseEvent DockChanged(Me, New EventArgs)

        Return Nothing
    End Function

    ''' <summary>
    ''' Disposes the timer and sets Edge to abeUnknown, which unregisters the bar through abmRemove
    ''' and raises DockChanged if the stored edge differs. OnCreate creates a new timer when the bar
    ''' is registered again.
    ''' </summary>
    Private Function OnDestroy() As Object
        On Error Resume Next
        If Timer IsNot Nothing Then Timer.Dispose()
        Timer = Nothing
        Edge = TAppBarEdge.abeUnknown
        Return Nothing
    End Function

    ''' <summary>
    ''' The native MINMAXINFO is five POINTs, that is ten 32-bit values. They are copied into an
    ''' array, the tracking limits are edited, and the values are copied back. A floating window
    ''' uses the min and max sizes from the settings. A docked bar uses the minimum dock size, with
    ''' the monitor size as maximum and only the thickness axis capped. For example, left-docked on
    ''' 1920x1080 with a maximum dock size of 640x360 gives a maximum track size of 640x1080.
    ''' </summary>
    Private Function OnGetMinMaxInfo(ByVal lpMinMaxInfo As IntPtr) As Integer
        On Error Resume Next
        Dim mmi As New MINMAXINFO
        Dim lppoint(10) As Integer

        Runtime.InteropServices.Marshal.Copy(lpMinMaxInfo, lppoint, 0, 10)

        mmi.ptReserved.X = CShort(lppoint(0))
        mmi.ptReserved.Y = CShort(lppoint(1))
        mmi.ptMaxSize.X = CShort(lppoint(2))
        mmi.ptMaxSize.Y = CShort(lppoint(3))
        mmi.ptMaxPosition.X = CShort(lppoint(4))
        mmi.ptMaxPosition.Y = CShort(lppoint(5))
        mmi.ptMinTrackSize.X = CShort(lppoint(6))
        mmi.ptMinTrackSize.Y = CShort(lppoint(7))
        mmi.ptMaxTrackSize.X = CShort(lppoint(8))
        mmi.ptMaxTrackSize.Y = CShort(lppoint(9))

        If Edge = TAppBarEdge.abeFloat Then
            mmi.ptMinTrackSize.X = CShort(FABS.nMinWidth)
            mmi.ptMinTrackSize.Y = CShort(FABS.nMinHeight)
            mmi.ptMaxTrackSize.X = CShort(FABS.nMaxWidth)
            mmi.ptMaxTrackSize.Y = CShort(FABS.nMaxHeight)
        Else
            mmi.ptMinTrackSize.X = CShort(FABS.szMinDockSize.Width)
            mmi.ptMinTrackSize.Y = CShort(FABS.szMinDockSize.Height)
            mmi.ptMaxTrackSize.X = CShort(UsedScreen.Bounds.Width)
            mmi.ptMaxTrackSize.Y = CShort(UsedScreen.Bounds.Height)
            If Not IsEdgeTopOrBottom(Edge) Then
                mmi.ptMaxTrackSize.X = CShort(FABS.szMaxDockSize.Width)
            End If
            If Not IsEdgeLeftOrRight(Edge) Then
                mmi.ptMaxTrackSize.Y = CShort(FABS.szMaxDockSize.Height)
            End If
        End If

        lppoint(0) = CInt(mmi.ptReserved.X)
        lppoint(1) = CInt(mmi.ptReserved.Y)
        lppoint(2) = CInt(mmi.ptMaxSize.X)
        lppoint(3) = CInt(mmi.ptMaxSize.Y)
        lppoint(4) = CInt(mmi.ptMaxPosition.X)
        lppoint(5) = CInt(mmi.ptMaxPosition.Y)
        lppoint(6) = CInt(mmi.ptMinTrackSize.X)
        lppoint(7) = CInt(mmi.ptMinTrackSize.Y)
        lppoint(8) = CInt(mmi.ptMaxTrackSize.X)
        lppoint(9) = CInt(mmi.ptMaxTrackSize.Y)

        Runtime.InteropServices.Marshal.Copy(lppoint, 0, lpMinMaxInfo, 10)
        Return 0
    End Function

    ''' <summary>
    ''' Copies the current edge into FabEdgeProposedPrev, so Edge keeps reporting it during the drag
    ''' and OnMoving can detect a change from docked to floating.
    ''' </summary>
    Private Function OnEnterSizeMove() As Integer
        On Error Resume Next
        _IsMoving = True
        FabEdgeProposedPrev = Edge
        Return 0
    End Function

    ''' <summary>
    ''' lParam points to the window rectangle proposed for the move, in screen coordinates. The
    ''' placement is chosen from the cursor. On the change from docked to floating, the rectangle is
    ''' replaced by the saved floating size, centred horizontally under the cursor with its top at
    ''' the cursor. For example, a 300x200 float with the cursor at (1000,500) becomes
    ''' (850,500,1150,700). GetRect then snaps docked placements to the monitor under the cursor.
    ''' The rectangle is written back so Windows moves the window there, and DockChanged is raised
    ''' for every WM_MOVING message.
    ''' </summary>
    Private Function OnMoving(ByVal lParam As IntPtr) As Integer
        On Error Resume Next
        Dim lppoint(3) As Integer
        Dim rcProposed As RECT

        Runtime.InteropServices.Marshal.Copy(lParam, lppoint, 0, 4)
        rcProposed.Left = lppoint(0)
        rcProposed.Top = lppoint(1)
        rcProposed.Right = lppoint(2)
        rcProposed.Bottom = lppoint(3)

        Dim pt As Point
        pt = Cursor.Position
        Dim abEdgeProposed As TAppBarEdge = Me.CalcProposedState(pt)

        If (FabEdgeProposedPrev <> TAppBarEdge.abeFloat) And (abEdgeProposed = TAppBarEdge.abeFloat) Then
            rcProposed = FABS.rcFloat
            Dim x As Integer = rcProposed.Right - rcProposed.Left
            Dim y As Integer = rcProposed.Bottom - rcProposed.Top
            rcProposed.Left = pt.X - x \ 2
            rcProposed.Top = pt.Y
            rcProposed.Right = pt.X - x \ 2 + x
            rcProposed.Bottom = pt.Y + y
        End If
        FabEdgeProposedPrev = abEdgeProposed
        Me.GetRect(abEdgeProposed, rcProposed, Screen.FromPoint(New Point(pt.X, pt.Y)))
        Me.OnAppBarStateChange(True, abEdgeProposed)

        lppoint(0) = rcProposed.Left
        lppoint(1) = rcProposed.Top
        lppoint(2) = rcProposed.Right
        lppoint(3) = rcProposed.Bottom

        Runtime.InteropServices.Marshal.Copy(lppoint, 0, lParam, 4)
        Dim result As Integer = 0
        RaiseEvent DockChanged(Me, New EventArgs)
        Return result
    End Function

    ''' <summary>
    ''' Snaps the dragged size to whole size increments above the minimum, moving only the dragged
    ''' side. For example, with a minimum of 32, an increment of 10 and a dragged width of 57: ((57
    ''' - 32 + 5) \ 10) * 10 + 32 = 62. An increment of 0 keeps the dragged size. The minimum
    ''' follows the stored edge FABS.abEdge, not the proposed one.
    ''' </summary>
    Private Function OnSizing(ByVal wParam As Integer, ByVal lParam As IntPtr) As Object
        Dim rc As RECT
        On Error Resume Next
        Dim lppoint(3) As Integer
        Runtime.InteropServices.Marshal.Copy(lParam, lppoint, 0, 4)
        rc.Left = lppoint(0)
        rc.Top = lppoint(1)
        rc.Right = lppoint(2)
        rc.Bottom = lppoint(3)
        Dim rcMin As RECT
        rcMin.Left = 0
        rcMin.Top = 0
        Dim dwMinDockedWidth As Integer
        Dim dwMinDockedHeight As Integer
        With FABS
            Select Case .abEdge
                Case Is = DockStyle.FLOAT
                    rcMin.Right = .nMinWidth
                    rcMin.Bottom = .nMinHeight
                Case Else
                    rcMin.Right = .szMinDockSize.Width
                    rcMin.Bottom = .szMinDockSize.Height
            End Select
        End With

        If (FABS.szSizeInc.Width) Then
            dwMinDockedWidth = ((rc.Right - rc.Left - (rcMin.Right - rcMin.Left) + FABS.szSizeInc.Width \ 2) \ FABS.szSizeInc.Width) * FABS.szSizeInc.Width + (rcMin.Right - rcMin.Left)
        Else
            dwMinDockedWidth = rc.Right - rc.Left
        End If

        If (FABS.szSizeInc.Height) Then
            dwMinDockedHeight = ((rc.Bottom - rc.Top - (rcMin.Bottom - rcMin.Top) + FABS.szSizeInc.Height \ 2) \ FABS.szSizeInc.Height) * FABS.szSizeInc.Height + (rcMin.Bottom - rcMin.Top)
        Else
            dwMinDockedHeight = rc.Bottom - rc.Top
        End If

        ' For each case the opposite side stays fixed. For example, WMSZ_LEFT keeps Right and
        ' recomputes Left from the snapped width.
        Select Case wParam
            Case WMSZ_LEFT
                rc.Left = rc.Right - dwMinDockedWidth
            Case WMSZ_TOP
                rc.Top = rc.Bottom - dwMinDockedHeight
            Case WMSZ_RIGHT
                rc.Right = rc.Left + dwMinDockedWidth
            Case WMSZ_BOTTOM
                rc.Bottom = rc.Top + dwMinDockedHeight
            Case WMSZ_BOTTOMLEFT
                rc.Bottom = rc.Top + dwMinDockedHeight
                rc.Left = rc.Right - dwMinDockedWidth
            Case WMSZ_BOTTOMRIGHT
                rc.Bottom = rc.Top + dwMinDockedHeight
                rc.Right = rc.Left + dwMinDockedWidth
            Case WMSZ_TOPLEFT
                rc.Left = rc.Right - dwMinDockedWidth
                rc.Top = rc.Bottom - dwMinDockedHeight
            Case WMSZ_TOPRIGHT
                rc.Top = rc.Bottom - dwMinDockedHeight
                rc.Right = rc.Left + dwMinDockedWidth
        End Select

        lppoint(0) = rc.Left
        lppoint(1) = rc.Top
        lppoint(2) = rc.Right
        lppoint(3) = rc.Bottom
        Runtime.InteropServices.Marshal.Copy(lppoint, 0, lParam, 4)

        Return 0
    End Function

    ''' <summary>
    ''' Commits the drag. The edge last proposed becomes the new edge. Here Edge already reads the
    ''' stored edge, because FabEdgeProposedPrev was just cleared.
    ''' </summary>
    Private Function OnExitSizeMove() As Integer
        On Error Resume Next
        Dim result As Integer = 0

        Dim abEdgeCur As TAppBarEdge = FabEdgeProposedPrev
        FabEdgeProposedPrev = TAppBarEdge.abeUnknown

        Dim rc As RECT
        GetWindowRect(Me.Handle, rc)

        ' The drag ended on the same edge it started from, so it was a resize, and the new
        ' thickness is saved as the dock size.
        If Edge = abEdgeCur Then
            Select Case Edge
                Case TAppBarEdge.abeLeft, TAppBarEdge.abeRight
                    FABS.szDockSize.Width = rc.Right - rc.Left
                Case TAppBarEdge.abeTop, TAppBarEdge.abeBottom
                    FABS.szDockSize.Height = rc.Bottom - rc.Top
            End Select
        End If

        ' Ending as a float: a window that was already floating saves its whole rectangle, and one
        ' that left an edge keeps its position but takes the size rule described below.
        If abEdgeCur = TAppBarEdge.abeFloat Then
            If Edge = TAppBarEdge.abeFloat Then
                FABS.rcFloat = rc
            Else
                Dim x As Integer = rc.Right - rc.Left
                Dim y As Integer = rc.Bottom - rc.Top

                ' Das Window kann zwar nicht ausserhalb des Bildschirms gezogen werden
                ' allerdings ist es möglich die Größe so zu verändern, das das Fenster ausserhalb des Bildschirms geraten kann.
                ' Verhindert, dass das Fenster grösser als der Bildschirm ist, 
                ' weil die Maße des Fenster beim undocken an die Maße beim docken angepasst werden
                Dim tscr As Rectangle = UsedScreen.WorkingArea
                If (x >= tscr.Right - tscr.Left) Or (y >= tscr.Bottom - tscr.Top) Then
                    x = FABS.rcFloat.Right - FABS.rcFloat.Left
                    y = FABS.rcFloat.Bottom - FABS.rcFloat.Top
                End If
                FABS.rcFloat.Left = rc.Left
                FABS.rcFloat.Top = rc.Top
                FABS.rcFloat.Right = rc.Left + x
                FABS.rcFloat.Bottom = rc.Top + y
            End If
        End If
        ' The form bounds are synchronised with the native rectangle before the Edge setter
        ' re-places the window on the committed edge.
        Me.Left = rc.Left
        Me.Top = rc.Top
        Me.Width = rc.Right - rc.Left
        Me.Height = rc.Bottom - rc.Top
        Me.Edge = abEdgeCur

        ' Stores the index of the monitor that GetRect recorded during the move, matched by device
        ' name, so OnCreate restores the bar on the same screen.
        For x As Integer = 0 To Screen.AllScreens.Length - 1
            If Screen.AllScreens(x).DeviceName = UsedScreen.DeviceName Then
                FABS.cScreenID = x
                Exit For
            End If
        Next

        _IsMoving = False
        _MustUpdate = 2

        Return result
    End Function

    ''' <summary>
    ''' True when any of the four edge bits is set; the float bit does not count.
    ''' </summary>
    Private Function IsDockable(ByVal abFlags As TAppBarFlags) As Boolean
        Return (abFlags And (TAppBarFlags.abfAllowLeft Or TAppBarFlags.abfAllowTop Or TAppBarFlags.abfAllowRight Or TAppBarFlags.abfAllowBottom))
    End Function

    Private Function IsEdgeLeftOrRight(ByVal abEdge As TAppBarEdge) As Boolean
        On Error Resume Next
        Return abEdge = TAppBarEdge.abeLeft Or abEdge = TAppBarEdge.abeRight
    End Function

    Private Function IsEdgeTopOrBottom(ByVal abEdge As TAppBarEdge) As Boolean
        On Error Resume Next
        Return abEdge = TAppBarEdge.abeTop Or abEdge = TAppBarEdge.abeBottom
    End Function

    ''' <summary>
    ''' Every call uses WM_APPBARNOTIFY as the callback, so ABM_NEW registers 1124 for
    ''' notifications. With bRect the rectangle is sent to the shell and the shell's adjusted
    ''' rectangle is copied back into rc. The shell's return value is passed through.
    ''' </summary>
    Private Function AppBarMessage(ByVal abMessage As TAppBarMessage, ByVal abEdge As TAppBarEdge, ByVal lParam As Integer, ByVal bRect As Boolean, ByRef rc As RECT) As Integer
        On Error Resume Next
        Dim result As Integer
        Dim abd As APPBARDATA

        abd.cbSize = Len(abd)
        abd.hWnd = CInt(Me.Handle.ToInt32)
        abd.uCallbackMessage = CType(WM_APPBARNOTIFY, Integer)
        abd.uEdge = CInt(abEdge)
        If bRect Then
            abd.rc = rc
        Else
            abd.rc.Left = 0
            abd.rc.Top = 0
            abd.rc.Right = 0
            abd.rc.Bottom = 0
        End If
        abd.lParam = lParam

        result = SHAppBarMessage(CType(abMessage, ABM), abd)

        If bRect Then rc = abd.rc

        Return result
    End Function

    ''' <summary>
    ''' For messages whose edge does not matter (new, remove, activate, window position changed);
    ''' the edge field is sent as abeFloat and the rectangle is empty.
    ''' </summary>
    Private Function AppBarMessage1(ByVal abMessage As TAppBarMessage) As Integer
        On Error Resume Next
        Dim nullrect As RECT
        Return AppBarMessage(abMessage, TAppBarEdge.abeFloat, 0, False, nullrect)
    End Function

    Private Function AppBarMessage2(ByVal abMessage As TAppBarMessage, ByVal abEdge As TAppBarEdge) As Integer
        On Error Resume Next
        Dim nullrect As RECT
        Return AppBarMessage(abMessage, abEdge, 0, False, nullrect)
    End Function

    ''' <summary>
    ''' The lParam form is used for ABM_SETAUTOHIDEBAR: a nonzero value (-1) claims the edge and 0
    ''' releases it.
    ''' </summary>
    Private Function AppBarMessage3(ByVal abMessage As TAppBarMessage, ByVal abEdge As TAppBarEdge, ByVal lParam As Integer) As Integer
        On Error Resume Next
        Dim nullrect As RECT
        Return AppBarMessage(abMessage, abEdge, lParam, False, nullrect)
    End Function

    Private Function AppBarMessage4(ByVal abMessage As TAppBarMessage, ByVal abEdge As TAppBarEdge, ByVal lParam As Integer, ByRef rc As RECT) As Integer
        On Error Resume Next
        Return AppBarMessage(abMessage, abEdge, lParam, True, rc)
    End Function

    Private Function ControlAtPos(ByRef Pos As POINTS, ByVal AllowDisabled As Boolean) As Boolean
        On Error Resume Next
        Return False
    End Function
#End Region

#Region "Timer"
    ''' <summary>
    ''' WithEvents keeps Timer_Tick attached when the field is reassigned in OnCreate. Tick runs on
    ''' the UI thread, the same thread as the window messages.
    ''' </summary>
    Private WithEvents Timer As Timer
#End Region

#Region "New/Dispose"


    ''' <summary>
    ''' The proposed edge ends as abeUnknown, so Edge reads the stored settings. The timer is
    ''' created here but starts only in OnCreate.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        FabEdgeProposedPrev = TAppBarEdge.abeFloat

        _UsedScreen = Nothing
        _AutoHideIsVisible = True
        SuspendUpdate = False
        _MustUpdate = 0
        _Dock = DockStyle.FLOAT
        _DockedSize = New Size(200, 100)
        _FormSettingsName = ""
        _Docked = False

        Timer = New Timer

        FabEdgeProposedPrev = TAppBarEdge.abeUnknown
        _FullScreenAppIsOpen = False
        _AutoHideIsVisible = False
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' The bar is unregistered from the shell before the form finishes closing. SaveSettings
        ' has already run from FormClosing, before the settings reference is dropped here.
        OnDestroy()
        _Settings = Nothing
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Polls for auto-hide and then works off one pending update per tick. Both steps are skipped
    ''' during a drag, and the update also waits while SuspendUpdate is set.
    ''' </summary>
    Private Sub Timer_Tick(sender As System.Object, e As System.EventArgs) Handles Timer.Tick

        If Not _IsMoving Then
            OnAppBarTimer()
        End If

        If Not _IsMoving And Not SuspendUpdate And _MustUpdate > 0 Then
            _MustUpdate -= 1
            UpdateBar()
            Init = False
        End If
    End Sub

    Private Sub TS_DockedForm_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        _UsedScreen = Nothing
        _Settings = Nothing
    End Sub
#End Region

    Private Sub TS_DockedForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.SaveSettings()
    End Sub

    ''' <summary>
    ''' Saves under FormSettingsName. Without a name it only writes a trace message. Any exception
    ''' is logged and not rethrown, so closing the form continues.
    ''' </summary>
    Public Sub SaveSettings()
        Try
            If Me.Settings IsNot Nothing Then
                If Not String.IsNullOrEmpty(Me.FormSettingsName) Then
                    Me.Settings.Save(Me.FormSettingsName)
                Else
                    Logging.TraceInformation("Formulareinstellungen werden nicht gespeichert, da kein FormSettingsName vorhanden!")
                End If
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

End Class
