' Wraps a WebBrowser control in a user control with an address combo box, a toolbar, three
' host-defined action buttons and a zoom selector. Navigation goes through the URI property, which
' the address box, the file-open dialog and the tree binding all set. After each navigation, the
' Navigated handler re-applies the current zoom. For file: addresses it also applies the Explorer
' view style that is checked in the drop-down, by finding the shell's SysListView32 child window
' and sending it LVM_SETVIEW. The visibility flags decide which toolbar items show, and the whole
' toolbar hides only when all of them are off.
Imports System.Runtime.InteropServices
Imports System.Text

Public Class TS_Browser
    Implements Tree.I_TreeNodeView

    ''' <summary>
    ''' Raised by btn_Aktion_Click, one event per action button, so the host can attach its own
    ''' behaviour to buttons it labels through the LabelButtonAktion properties.
    ''' </summary>
    Public Event AktionButton1_Click()
    Public Event AktionButton2_Click()
    Public Event AktionButton3_Click()

#Region "Anzeige als Tabellenansicht"

    ''' <summary>
    ''' Win32 list-view view modes; the literal numbers chosen from the view-style menu texts match
    ''' these values.
    ''' </summary>
    Const LV_VIEW_ICON As Integer = &H0
    Const LV_VIEW_DETAILS As Integer = &H1
    Const LV_VIEW_SMALLICON As Integer = &H2
    Const LV_VIEW_LIST As Integer = &H3
    Const LV_VIEW_TILE As Integer = &H4


    'Explorer switching view
    Const EM_HIDEBALLOONTIP As Integer = &H1504
    ' MSDN documentation states LVM_FIRST + 142, where
    ' LVM_FIRST is equal to 0x1000.
    Const LVM_SETVIEW As Integer = &H1000 + 142
    ' The class name for the window that control the Details/Tiles/Icon/List
    ' views on the user's desktop... we'll search for this window class.
    Const ListViewClassName As String = "SysListView32"
    ' Holds the handle for the window that controls the view style
    ' (Details, Tiles, Icons, List) on the desktop.
    Private listViewHandle As HandleRef
    ''' <summary>
    ''' Zero handle used to reset listViewHandle and as the unused lParam of the enumeration.
    ''' </summary>
    Private Shared ReadOnly NullHandleRef As New HandleRef(Nothing, IntPtr.Zero)
    ' Enables apps to search through the child windows of a parent window.
    <DllImport("user32.dll", ExactSpelling:=True)> _
    Private Shared Function EnumChildWindows(ByVal hwndParent As HandleRef, ByVal lpEnumFunc As EnumChildrenCallback, ByVal lParam As HandleRef) As Boolean
    End Function
    ' Delegate that defines the signature for EnumChildWindows callback function

    Private Delegate Function EnumChildrenCallback(ByVal hwnd As IntPtr, ByVal lParam As IntPtr) As Boolean
    ' Sends a message to a window/control - used to set the view style
    <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function SendMessage(ByVal hWnd As HandleRef, ByVal Msg As UInteger, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    ' Gets the type of window supplied via handle
    <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function RealGetWindowClass(ByVal hwnd As IntPtr, <Out()> ByVal pszType As StringBuilder, ByVal cchType As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' Refreshes listViewHandle before every view change, because the shell view window is created
    ''' anew when the browser loads a folder, so a cached handle would go stale. If no SysListView32
    ''' is found, the handle stays null.
    ''' </summary>
    Private Sub FindListViewHandle()
        ' Reset the handle...
        listViewHandle = NullHandleRef
        ' Create a new instance of EnumWindows callback delegate
        Dim Callback As EnumChildrenCallback = AddressOf EnumChildren
        ' EnumChildWindows also walks grandchildren, so the list view nested inside the shell view
        ' is reached from the browser's own handle. Passing WebBrowser1 in the HandleRef keeps the
        ' control alive during the native call.
        EnumChildWindows(New HandleRef(WebBrowser1, WebBrowser1.Handle), Callback, NullHandleRef)
    End Sub

    ''' <summary>
    ''' Callback run once per child window. Returning True every time lets enumeration run to the
    ''' end, so if several SysListView32 windows exist, the last one visited is kept.
    ''' </summary>
    Private Function EnumChildren(ByVal hwnd As IntPtr, ByVal lparam As IntPtr) As Boolean
        ' Room for 100 characters, far more than the class name being compared needs.
        Dim className As New StringBuilder(100)
        RealGetWindowClass(hwnd, className, 100)
        ' The Details/Tile/Icons/List view is contained in a SysListView32 control, 
        ' which lives inside the ShellView.
        If className.ToString() = ListViewClassName Then
            listViewHandle = New HandleRef(Nothing, hwnd)
        End If
        Return True
    End Function

    ''' <summary>
    ''' OLE command id for ExecWB; 63 is the optical zoom command, which takes a percentage as its
    ''' input value.
    ''' </summary>
    Private Enum Exec As Integer
        OLECMDID_OPTICAL_ZOOM = 63
    End Enum

    Private Enum ExecOpt As Integer
        OLECMDEXECOPT_DODEFAULT = 0
        OLECMDEXECOPT_PROMPTUSER = 1
        OLECMDEXECOPT_DONTPROMPTUSER = 2
        OLECMDEXECOPT_SHOWHELP = 3
    End Enum

    ''' <summary>
    ''' Acts as a radio group: only the clicked item stays checked, so the Navigated handler can
    ''' later find one checked style to re-apply. The menu text is then mapped to a view mode, e.g.
    ''' "Liste" gives 3 (list). Unknown text leaves listStyle at 0, the icon view.
    ''' </summary>
    Private Sub btnExplorerViewStyle_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles btnExplorerViewStyle.DropDownItemClicked
        Dim listStyle As Integer
        Dim CBsender As ToolStripMenuItem
        For Each CBsender In btnExplorerViewStyle.DropDownItems
            If e.ClickedItem.Text = CBsender.Text Then
                CBsender.Checked = True
            Else
                CBsender.Checked = False
            End If
        Next
        Select Case e.ClickedItem.Text
            Case "Details" : listStyle = 1
            Case "Symbole" : listStyle = 0
            Case "Liste" : listStyle = 3
            Case "Kacheln" : listStyle = 4
        End Select
        FindListViewHandle()
        SendMessage(listViewHandle, LVM_SETVIEW, listStyle, 0)
    End Sub

#End Region

#Region "Allgemeine Eigenschaften"
    Private _URI_To_CalCulate As String
    Public Property URI_To_CalCulate() As String
        Get
            Return _URI_To_CalCulate
        End Get
        Set(ByVal value As String)
            _URI_To_CalCulate = value
        End Set
    End Property
    ''' <summary>
    ''' Inside a VB property Get, assigning to the property name sets its return value, so these
    ''' assignments return the browser's address, or "" when nothing is loaded or reading it fails.
    ''' </summary>
    Public Property URI() As String
        Get
            Try
                If WebBrowser1.Url Is Nothing Then
                    URI = ""
                    Exit Property
                End If
                URI = WebBrowser1.Url.OriginalString
            Catch ex As Exception
                URI = ""
            End Try
        End Get
        Set(ByVal value As String)
            Try
                With WebBrowser1
                    ' Setting the address the browser already shows does nothing, so no extra
                    ' reload happens. The address box is updated as well, to show the new target.
                    If value = URI Then Exit Property
                    .Navigate(value)
                    cboURI.Text = value
                End With
            Catch ex As Exception
                ' A bad address is logged rather than thrown, so callers such as the address box
                ' never see the exception.
                Logging.TraceError("Fehlerhafte URL-Adresse", ex)
            End Try
        End Set
    End Property

    Public Property ScriptErrorsSuppressed() As Boolean
        Get
            Return WebBrowser1.ScriptErrorsSuppressed
        End Get
        Set(ByVal value As Boolean)
            WebBrowser1.ScriptErrorsSuppressed = value
        End Set
    End Property

    ''' <summary>
    ''' One flag covers four buttons: back, forward, stop and refresh.
    ''' </summary>
    Private _ShowNavigationButtons As Boolean = True
    Public Property ShowNavigationButtons() As Boolean
        Get
            Return _ShowNavigationButtons
        End Get
        Set(ByVal value As Boolean)
            _ShowNavigationButtons = value
            btnBack.Visible = value
            btnForward.Visible = value
            btnStop.Visible = value
            btnRefresh.Visible = value
            ' Only the eight toolbar flags are checked there. The URI bar and action button flags
            ' do not affect whether the toolbar shows.
            CheckHideToolStrip1()
        End Set
    End Property

    Private _ShowHomeButton As Boolean = True
    Public Property ShowHomeButton() As Boolean
        Get
            Return _ShowHomeButton
        End Get
        Set(ByVal value As Boolean)
            _ShowHomeButton = value
            CheckHideToolStrip1()
            btnHome.Visible = value
        End Set
    End Property

    Private _ShowSearchButton As Boolean = True
    Public Property ShowSearchButton() As Boolean
        Get
            Return _ShowSearchButton
        End Get
        Set(ByVal value As Boolean)
            _ShowSearchButton = value
            CheckHideToolStrip1()
            btnSearch.Visible = value
        End Set
    End Property

    Private _ShowPrintButton As Boolean = True
    Public Property ShowPrintButton() As Boolean
        Get
            Return _ShowPrintButton
        End Get
        Set(ByVal value As Boolean)
            _ShowPrintButton = value
            btnPrint.Visible = value
            CheckHideToolStrip1()
        End Set
    End Property

    Private _ShowSaveButton As Boolean = True
    Public Property ShowSaveButton() As Boolean
        Get
            Return _ShowSaveButton
        End Get
        Set(ByVal value As Boolean)
            _ShowSaveButton = value
            btnSave.Visible = value
            CheckHideToolStrip1()
        End Set
    End Property

    Private _ShowZoomCombo As Boolean = True
    Public Property ShowZoomCombo() As Boolean
        Get
            Return _ShowZoomCombo
        End Get
        Set(ByVal value As Boolean)
            _ShowZoomCombo = value
            cboZoom.Visible = value
            CheckHideToolStrip1()
        End Set
    End Property

    Private _ShowFileOpenButton As Boolean = True
    Public Property ShowFileOpenButton() As Boolean
        Get
            Return _ShowFileOpenButton
        End Get
        Set(ByVal value As Boolean)
            _ShowFileOpenButton = value
            btnFileOpen.Visible = value
            CheckHideToolStrip1()
        End Set
    End Property
    Private _ShowFolderStyleButton As Boolean = True
    Public Property ShowFolderStyleButton() As Boolean
        Get
            Return _ShowFolderStyleButton
        End Get
        Set(ByVal value As Boolean)
            _ShowFolderStyleButton = value
            btnExplorerViewStyle.Visible = value
            CheckHideToolStrip1()
        End Set
    End Property

    Private _ShowURIBar As Boolean = True
    Public Property ShowURIBar() As Boolean
        Get
            Return _ShowURIBar
        End Get
        Set(ByVal value As Boolean)
            _ShowURIBar = value
            URIBar.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Action buttons start hidden; a host turns them on and gives them text through the matching
    ''' label properties.
    ''' </summary>
    Private _ShowButtonAktion1 As Boolean = False
    Public Property ShowButtonAktion1() As Boolean
        Get
            Return _ShowButtonAktion1
        End Get
        Set(ByVal value As Boolean)
            _ShowButtonAktion1 = value
            btn_Aktion1.Visible = value
        End Set
    End Property
    Private _ShowButtonAktion2 As Boolean = False
    Public Property ShowButtonAktion2() As Boolean
        Get
            Return _ShowButtonAktion2
        End Get
        Set(ByVal value As Boolean)
            _ShowButtonAktion2 = value
            btn_Aktion2.Visible = value
        End Set
    End Property
    Private _ShowButtonAktion3 As Boolean = False
    Public Property ShowButtonAktion3() As Boolean
        Get
            Return _ShowButtonAktion3
        End Get
        Set(ByVal value As Boolean)
            _ShowButtonAktion3 = value
            btn_Aktion3.Visible = value
        End Set
    End Property
    Private _LabelButtonAktion1 As String = ""
    Public Property LabelButtonAktion1() As String
        Get
            Return _LabelButtonAktion1
        End Get
        Set(ByVal value As String)
            _LabelButtonAktion1 = value
            btn_Aktion1.Text = value
        End Set
    End Property

    Private _LabelButtonAktion2 As String = ""
    Public Property LabelButtonAktion2() As String
        Get
            Return _LabelButtonAktion2
        End Get
        Set(ByVal value As String)
            _LabelButtonAktion2 = value
            btn_Aktion2.Text = value
        End Set
    End Property

    Private _LabelButtonAktion3 As String = ""
    Public Property LabelButtonAktion3() As String
        Get
            Return _LabelButtonAktion3
        End Get
        Set(ByVal value As String)
            _LabelButtonAktion3 = value
            btn_Aktion3.Text = value
        End Set
    End Property

    ''' <summary>
    ''' One shared handler tells the three buttons apart by control name through a late-bound call.
    ''' A sender with any other name raises nothing.
    ''' </summary>
    Private Sub btn_Aktion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Aktion1.Click, btn_Aktion2.Click, btn_Aktion3.Click
        Select Case sender.name
            Case "btn_Aktion1" : RaiseEvent AktionButton1_Click()
            Case "btn_Aktion2" : RaiseEvent AktionButton2_Click()
            Case "btn_Aktion3" : RaiseEvent AktionButton3_Click()
        End Select
    End Sub

#End Region

#Region "Toolbar"
    ''' <summary>
    ''' Picking an entry from the list and pressing Enter both navigate through the URI setter,
    ''' which skips the address already shown.
    ''' </summary>
    Private Sub cboURI_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboURI.SelectedIndexChanged
        URI = cboURI.Text
    End Sub
    Private Sub cboURI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboURI.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                URI = cboURI.Text
        End Select
    End Sub
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        WebBrowser1.GoBack()
    End Sub

    Private Sub btnForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnForward.Click
        WebBrowser1.GoForward()
    End Sub

    Private Sub btnHome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHome.Click
        WebBrowser1.GoHome()
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        WebBrowser1.GoSearch()
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        WebBrowser1.Stop()
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        WebBrowser1.Refresh()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        WebBrowser1.ShowSaveAsDialog()
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        WebBrowser1.ShowPrintDialog()
    End Sub
    ''' <summary>
    ''' Strips the trailing percent sign, e.g. "150%" becomes "150", which is implicitly converted
    ''' to 150. Text that is empty or not a number makes the conversion throw, and the zoom falls
    ''' back to 100.
    ''' </summary>
    Private Sub cboZoom_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboZoom.SelectedIndexChanged
        Try
            Dim tmp As String = cboZoom.Text
            Zoom = tmp.Substring(0, tmp.Length - 1)
        Catch ex As Exception
            Zoom = 100
        End Try
    End Sub
    Private _Zoom As Integer = 100
    Public Property Zoom() As Integer
        Get
            Return _Zoom
        End Get
        Set(ByVal value As Integer)
            ' Stores the value, applies it to the page and writes it back as "n%", so typed text
            ' such as "80%" is normalised in the combo box.
            _Zoom = value
            ZoomPage(value)
            cboZoom.Text = value.ToString & "%"
        End Set
    End Property

    ''' <summary>
    ''' ActiveXInstance is Nothing until the native browser has been created, so nothing is sent
    ''' before then. ExecWB is called late-bound on the COM object, and On Error Resume Next ignores
    ''' its failures, e.g. when no document is loaded yet.
    ''' </summary>
    Private Sub ZoomPage(ByRef ZoomVal As Integer)
        On Error Resume Next
        If Me.WebBrowser1.ActiveXInstance Is Nothing Then Exit Sub
        Dim vb As Object = Me.WebBrowser1.ActiveXInstance
        vb.ExecWB(Exec.OLECMDID_OPTICAL_ZOOM, ExecOpt.OLECMDEXECOPT_DODEFAULT, ZoomVal, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Keeps the toolbar visible while at least one of its eight items is enabled. It hides only
    ''' when every flag is False, so an empty bar takes no space. The flags are read from their
    ''' fields, so calling it before a setter changes a button's Visible does not change the result.
    ''' </summary>
    Private Sub CheckHideToolStrip1()
        If ShowHomeButton = True _
            Or ShowNavigationButtons = True _
            Or ShowSearchButton = True _
            Or ShowFileOpenButton = True _
            Or ShowPrintButton = True _
            Or ShowSaveButton = True _
            Or ShowZoomCombo = True _
            Or ShowFolderStyleButton = True Then
            TS_ToolStrip1.Visible = True
        Else
            TS_ToolStrip1.Visible = False
        End If
    End Sub
    Private Sub btnFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFileOpen.Click
        ' A cancelled dialog leaves FileName empty, and the Exit Sub still disposes the dialog
        ' through Using. A chosen local path is handed to the URI setter, which lets the browser
        ' open it like an address.
        Using dlgFile As New OpenFileDialog
        With dlgFile
            .Title = "Öffnen"
            .Filter = "Alle (*.*)|*.*"
            .ShowDialog()
            If Len(.FileName) = 0 Then Exit Sub
            URI = .FileName
        End With
        End Using
    End Sub
#End Region

    ''' <summary>
    ''' Hosts this control in a new modeless form that it fills completely; adding it to that form's
    ''' Controls moves it out of any current parent.
    ''' </summary>
    Public Sub ShowForm()
        Dim f As New Form
        With f.Controls
            .Add(Me)
            Me.Dock = DockStyle.Fill
            f.Text = "Webbrowser"
            f.Show()
        End With
    End Sub
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Back and forward stay enabled only while the browser's history allows that step.
    ''' </summary>
    Private Sub WebBrowser1_CanGoBackChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebBrowser1.CanGoBackChanged
        btnBack.Enabled = WebBrowser1.CanGoBack
    End Sub

    Private Sub WebBrowser1_CanGoForwardChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebBrowser1.CanGoForwardChanged
        btnForward.Enabled = WebBrowser1.CanGoForward
    End Sub

    ''' <summary>
    ''' Runs after every completed navigation, including those the browser starts itself, so zoom
    ''' and folder view survive page changes.
    ''' </summary>
    Private Sub WebBrowser1_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles WebBrowser1.Navigated
        Dim listStyle As Integer

        Dim scheme As String = WebBrowser1.Url.Scheme
        cboURI.Text = WebBrowser1.Url.OriginalString
        ' Re-applies the zoom from the combo text, e.g. "125%" to 125. If the text cannot be
        ' parsed, the last stored _Zoom is sent again instead.
        Dim tmp As String = cboZoom.Text
        Try
            Me.Zoom = tmp.Substring(0, tmp.Length - 1)
        Catch ex As Exception
            Me.Zoom = _Zoom
        End Try
        ' Only local folders show a shell list view, so the view style is applied only for the
        ' file scheme. With no item checked, the icon view (0) is used.
        If scheme = "file" Then
            Dim foundchecked As Boolean = False
            For Each CBsender As ToolStripMenuItem In btnExplorerViewStyle.DropDownItems
                If CBsender.Checked = True Then
                    foundchecked = True
                    Select Case CBsender.Text
                        Case "Details" : listStyle = 1
                        Case "Symbole" : listStyle = 0
                        Case "Liste" : listStyle = 3
                        Case "Kacheln" : listStyle = 4
                    End Select
                    Exit For
                End If
            Next
            If foundchecked = False Then listStyle = 0
            ' Failures while finding or messaging the list view are ignored, so a folder page
            ' without a list view still loads normally.
            Try
                FindListViewHandle()
                SendMessage(listViewHandle, LVM_SETVIEW, listStyle, 0)
            Catch ex As Exception

            End Try
        End If
    End Sub
#Region "Tree.I_TreeNodeView"
    Private _NodeBindableObject As Tree.BindObjectToTreeNode
    ''' <summary>
    ''' Hidden from designer serialization, so the bound object is set only at run time, never
    ''' written into form code.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SelectetObject() As Tree.I_TreeNodeBindable Implements Tree.I_TreeNodeView.SelectetObject
        Get
            Return _NodeBindableObject
        End Get
        Set(ByVal value As Tree.I_TreeNodeBindable)
            _NodeBindableObject = value
            'falls das Objekt eine Eigenschaft key besitzt, nehmen es als Adresse
            Dim p As System.Reflection.PropertyInfo
            ' Any bound object that exposes a property named Key is treated as holding an address.
            ' Its value is converted to a string and opened through the URI setter; objects
            ' without Key only get stored.
            p = value.GetType.GetProperty("Key")
            If Not p Is Nothing Then
                Dim adresse As String = p.GetValue(value, Nothing)
                URI = adresse
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept for the tree-view interface; this class only stores and returns it.
    ''' </summary>
    Private _TreeView As TS_TreeView
    Public Property TreeView() As TS_TreeView Implements Tree.I_TreeNodeView.TreeView
        Get
            Return _TreeView
        End Get
        Set(ByVal value As TS_TreeView)
            _TreeView = value
        End Set
    End Property


#End Region

End Class
