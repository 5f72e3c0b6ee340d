' Records a form's restorable bounds, window state and topmost flag, then reapplies them while
' keeping the form on a visible screen. Save and LoadSetting persist one XML file per form name
' under the user's application-data folder, in a Forms subfolder named after the product. A
' typical flow is LoadSetting then SetToForm at startup, and GetFromForm then Save at close.
' TS_AppBarSettings holds docked app-bar options with defaults and is carried in DockedSettings.
Imports System.IO


Public Class FormSettings
    ''' <summary>
    ''' Point.Empty, Size.Empty, UseDefault and -1 act as "not captured" markers, and SetToForm
    ''' skips anything still at its marker.
    ''' </summary>
    Private _Location As Point = Point.Empty
    Private _Size As Size = Size.Empty
    Private _TopMost As TriState = TriState.UseDefault
    Private _WindowsState As Integer = -1
    ''' <summary>
    ''' Neither GetFromForm nor SetToForm reads or writes this field.
    ''' </summary>
    Private _DockedSettings As TS_AppBarSettings = Nothing

    Public Property Location() As Point
        Get
            Return _Location
        End Get
        Set(ByVal value As Point)
            _Location = value
        End Set
    End Property

    Public Property Size() As Size
        Get
            Return _Size
        End Get
        Set(ByVal value As Size)
            _Size = value
        End Set
    End Property

    Public Property TopMost() As TriState
        Get
            Return _TopMost
        End Get
        Set(ByVal value As TriState)
            _TopMost = value
        End Set
    End Property

    Public Property WindowsState() As Integer
        Get
            Return _WindowsState
        End Get
        Set(ByVal value As Integer)
            _WindowsState = value
        End Set
    End Property

    Public Property DockedSettings() As TS_AppBarSettings
        Get
            Return _DockedSettings
        End Get
        Set(ByVal value As TS_AppBarSettings)
            _DockedSettings = value
        End Set
    End Property

    Public Sub GetFromForm(ByVal _Form As System.Windows.Forms.Form)
        With _Form
            ' Bounds are taken only in Normal state, because a maximized or minimized form does
            ' not report its restorable bounds.
            If .WindowState = FormWindowState.Normal Then
                _Location = .Location
                _Size = .Size
            End If
            ' A minimized state is never stored, so the form is not restored minimized and the
            ' previous value is kept.
            If .WindowState <> FormWindowState.Minimized Then _WindowsState = .WindowState
            _TopMost = If(.TopMost, TriState.True, TriState.False)
        End With
    End Sub


    Public Sub SetToForm(ByVal _Form As System.Windows.Forms.Form)
        With _Form
            ' Location and size are applied only when both were captured.
            If Not _Location.IsEmpty And Not _Size.IsEmpty Then
                Dim FormRect As New Rectangle(_Location, _Size)
                If Not IsOnAnyScreen(FormRect) Then
                    BringOnPrimaryScreen(FormRect)
                End If

                .Location = FormRect.Location

                ' The size is applied only above 32x16, so a tiny stored size keeps the form's
                ' current size while the location is still moved.
                If FormRect.Height > 16 And FormRect.Width > 32 Then .Size = FormRect.Size
            End If

            ' The stored Integer is converted to FormWindowState, and the -1 marker means no state
            ' is applied.
            If Not _WindowsState < 0 Then .WindowState = _WindowsState
            If Not _TopMost = TriState.UseDefault Then .TopMost = _TopMost
        End With
    End Sub

    ''' <summary>
    ''' The form counts as visible only if it overlaps a working area shrunk by 40 pixels per side.
    ''' For example, 0,0,1920x1040 becomes 40,40,1840x960, so a form starting at x=1900 fails. The
    ''' return type is undeclared, so the Boolean comes back as Object.
    ''' </summary>
    Private Function IsOnAnyScreen(ByVal Form_Rect As Rectangle)
        For Each chkScreen As Screen In System.Windows.Forms.Screen.AllScreens
            Dim _ScreenRect As Rectangle = chkScreen.WorkingArea
            _ScreenRect.Inflate(-40, -40)

            If _ScreenRect.IntersectsWith(Form_Rect) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' This moves only the location, to the inset top-left corner of the first entry in AllScreens,
    ''' and leaves the size alone, so a large form may still overhang.
    ''' </summary>
    Private Sub BringOnPrimaryScreen(ByRef Form_Rect As Rectangle)
        Dim _ScreenRect As Rectangle = Screen.AllScreens(0).WorkingArea
        _ScreenRect.Inflate(-40, -40)

        Form_Rect.Location = _ScreenRect.Location
    End Sub

    ''' <summary>
    ''' The folder is created if needed, and any failure is logged rather than thrown, so a failed
    ''' save is silent to callers.
    ''' </summary>
    Public Sub Save(ByVal FormName As String)
        Try
            Dim _FolderInfo As New DirectoryInfo(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & My.Application.Info.ProductName & "\Forms")
            If Not _FolderInfo.Exists Then _FolderInfo.Create()

            Dim _FileName = _FolderInfo.FullName & "\" & Names.GetValidFileName(FormName) & ".xml"

            Logging.TraceInformation("Save FormSetting: " & _FileName)
            xml_Serializer.Serializer(Me, _FileName, True, "", Nothing)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This builds the same path as Save. It returns Nothing when the file is missing or reading
    ''' fails, so callers must handle Nothing before calling SetToForm.
    ''' </summary>
    Public Shared Function LoadSetting(ByVal FormName As String) As FormSettings
        Try
            Dim _FileName As New FileInfo(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & My.Application.Info.ProductName & "\Forms\" & Names.GetValidFileName(FormName) & ".xml")

            If (_FileName.Exists) Then
                Return DirectCast(xml_Serializer.Deserializer(GetType(FormSettings), _FileName.FullName, True, ""), FormSettings)
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

        Return Nothing
    End Function
End Class

''' <summary>
''' Public fields hold the values, and some are also exposed through wrapper properties. Defaults
''' allow every edge plus floating, with always-on-top, slide effect, a 200 timer interval and a
''' 100x100 dock size.
''' </summary>
Public Class TS_AppBarSettings
    Public cbSize As Integer
    Public abEdge As TS_DockedForm.DockStyle = TS_DockedForm.DockStyle.UNKNOWN
    Public abFlags As TS_DockedForm.TAppBarFlags = TS_DockedForm.TAppBarFlags.abfAllowLeft Or TS_DockedForm.TAppBarFlags.abfAllowTop Or TS_DockedForm.TAppBarFlags.abfAllowRight Or TS_DockedForm.TAppBarFlags.abfAllowBottom Or TS_DockedForm.TAppBarFlags.abfAllowFloat
    Public bAutoHide As Boolean
    Public bAlwaysOnTop As Boolean = True
    Public bSlideEffect As Boolean = True
    Public nTimerInterval As Integer = 200
    Public szSizeInc As New Size(1, 1)
    Public szDockSize As New Size(100, 100)
    Public rcFloat As TS_DockedForm.RECT
    Public nMinWidth As Integer
    Public nMinHeight As Integer
    Public nMaxWidth As Integer
    Public nMaxHeight As Integer
    Public szMinDockSize As New Size(1, 1)
    Public szMaxDockSize As New Size
    Public abTaskEntry As TS_DockedForm.TAppBarTaskEntry
    ''' <summary>
    ''' Defaults to screen index 0.
    ''' </summary>
    Public cScreenID As Integer = 0

    Public Property AutoHide() As Boolean
        Get
            Return bAutoHide
        End Get
        Set(ByVal value As Boolean)
            bAutoHide = value
        End Set
    End Property

    Public Property SlideEffect() As Boolean
        Get
            Return bSlideEffect
        End Get
        Set(ByVal value As Boolean)
            bSlideEffect = value
        End Set
    End Property

    Public Property TimerInterval() As Integer
        Get
            Return nTimerInterval
        End Get
        Set(ByVal value As Integer)
            nTimerInterval = value
        End Set
    End Property

    Public Property MinWidth() As Integer
        Get
            Return nMinWidth
        End Get
        Set(ByVal value As Integer)
            nMinWidth = value
        End Set
    End Property

    Public Property Edge() As TS_DockedForm.DockStyle
        Get
            Return abEdge
        End Get
        Set(ByVal value As TS_DockedForm.DockStyle)
            abEdge = value
        End Set
    End Property

    Public Property Flags() As TS_DockedForm.TAppBarFlags
        Get
            Return abFlags
        End Get
        Set(ByVal value As TS_DockedForm.TAppBarFlags)
            abFlags = value
        End Set
    End Property

End Class
