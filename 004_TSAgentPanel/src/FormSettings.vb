' Shows a modal settings dialog in which the user edits a clone of the client's user settings in a
' tree and property-grid control. On OK, the clone replaces the live settings, the user event
' manager is rebuilt and the settings are sent for saving. ShowDialog captures the client and the
' setting to preselect, clones the settings and runs the load routine itself before showing the
' form. It releases the client reference afterwards. While the dialog is open, a ConfigChanged
' event from the client re-clones the settings and rebuilds the tree on the UI thread.
Imports TS_CC_ADM
Imports TS_CC_ADM.WF.Server.RTS
Imports TS_CC_ADM.WF.Server.USERS
Imports SyteTra
Imports SyteTra.Tree
Imports SyteTra.TS_Collection
Public Class FormSettings
	Public Sub New()

		' Dieser Aufruf ist für Windows Form-Designer erforderlich.
		InitializeComponent()

		' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

	End Sub
	Dim WithEvents _RTS_Client As TS_CC_ADM.WF.Server.RTS.RTS_Client 'nicht Disposen!!! ist nur Referenz!
	Dim _UserSettings_Clone As TS_CC_ADM.WF.Server.USERS.UserSetting
	Dim _SelectedSetting As SyteTra.Tree.I_TreeNodeBindable
	''' <summary>
	''' Callers must use this overload, because it sets the client reference and clone that the load
	''' routine and LoadTrees read.
	''' </summary>
	Public Overloads Function ShowDialog(ByVal Owner As Object, ByVal RTS_Client As WF.Server.RTS.RTS_Client, ByVal e As WF.Server.RTS.RequestClientSettingsEventArgs) As System.Windows.Forms.DialogResult

		_RTS_Client = RTS_Client
		If Not e Is Nothing Then
			_SelectedSetting = e.SelectedSettings
		Else
			_SelectedSetting = Nothing
		End If
		If Not _RTS_Client.RTS_Client_Config Is Nothing Then
			_UserSettings_Clone = RTS_Client.RTS_Client_Config.UserSetting.Clone
		End If


		If TypeOf Owner Is Form Then
			Me.Icon = Owner.Icon
		End If
		' FormSettings_Load has no Handles clause, so it only runs because of this explicit call,
		' before the window is shown.
		FormSettings_Load(Me, New EventArgs)
		Dim ret As DialogResult = MyBase.ShowDialog(Owner)
		If ret = Windows.Forms.DialogResult.OK AndAlso Not _RTS_Client.RTS_Client_Config Is Nothing Then
			' The order matters: the old event manager is disposed, the edited clone becomes the
			' live setting, and only then is the manager initialised again, so it starts from the
			' new settings.
			_RTS_Client.UserEventManager.Dispose()
			_RTS_Client.RTS_Client_Config.UserSetting = _UserSettings_Clone
			_RTS_Client.UserEventManager.Init(_RTS_Client)

			_RTS_Client.Send_SaveUserSetting()
			_RTS_Client.CheckcallBacksForWarning(True)
			_RTS_Client.CheckUnreadJournalItmesIn(3000)
			_RTS_Client.CLIP_List = Nothing
		End If
		' Setting the WithEvents field to Nothing unhooks the ConfigChanged handler, so later
		' config changes no longer reach this closed form.
		_RTS_Client = Nothing
		Return ret
	End Function


	Private Sub FormSettings_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		_RTS_Client = Nothing
	End Sub

	Private Sub FormSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim HelpHandler As New TS_Help.Helper(Me)
		Dim s As New FormSettingSaver(Me, "AgentPanel_Settings")

		Me.Wiz_Control = TabControl_WIZ
		TabPage_WIZ.Text = "CYSAREX-AgentPanel"
		TabPage2.Parent = Nothing  'Info
		Me.WIZ_Start()
		LoadTrees()

		Dim setted As Boolean = False
		If Not _SelectedSetting Is Nothing Then
			For Each t As TreeNode In UserSettings_TS_TreePropertyControl.TS_TreeView1.AllNodes
				' Nodes are matched by the runtime type of their Tag rather than by identity, so
				' the first node bound to an object of the same class as the requested setting is
				' selected.
				If t.Tag.GetType.Equals(Me._SelectedSetting.GetType) Then
					setted = True
					UserSettings_TS_TreePropertyControl.TS_TreeView1.SelectedNode = t
					Exit For
				End If
			Next
		End If
		' Fallback: select the first child of the first top-level node, or that node itself if it
		' has no children; nothing is selected when the tree is empty.
		If Not setted Then
			If UserSettings_TS_TreePropertyControl.TS_TreeView1.Nodes.Count > 0 Then
				If UserSettings_TS_TreePropertyControl.TS_TreeView1.Nodes(0).Nodes.Count > 0 Then
					'direkt unter den root
					UserSettings_TS_TreePropertyControl.TS_TreeView1.SelectedNode = UserSettings_TS_TreePropertyControl.TS_TreeView1.Nodes(0).Nodes(0)
				Else
					UserSettings_TS_TreePropertyControl.TS_TreeView1.SelectedNode = UserSettings_TS_TreePropertyControl.TS_TreeView1.Nodes(0)    'also root selected
				End If
			End If
		End If


		Me.GoToPage(Me.TabPage_WIZ, False)
	End Sub
	Delegate Sub DELEGATELoadTrees()
	Private Sub _RTS_Client_ConfigChanged(ByVal Sender As Object) Handles _RTS_Client.ConfigChanged
		If Not _RTS_Client.RTS_Client_Config Is Nothing Then
			_UserSettings_Clone = _RTS_Client.RTS_Client_Config.UserSetting.Clone
		End If
		If Me.Created Then
			' BeginInvoke runs the reload on the form's UI thread, and only once the window has
			' been created.
			Me.BeginInvoke(New DELEGATELoadTrees(AddressOf LoadTrees))
		End If
	End Sub
	Private Sub LoadTrees()
		Try
			UserSettings_TS_TreePropertyControl.TS_TreeView1.Nodes.Clear()
			UserSettings_TS_TreePropertyControl.TS_TreeView1.ContextMenuStrip = Nothing

			If Not _RTS_Client.RTS_Client_Config Is Nothing Then
				' The property grid is shown only when the user's ChangeLoginState right includes
				' the Change flag.
				UserSettings_TS_TreePropertyControl.ShowPropertyGrid = ((_RTS_Client.RTS_Client_Config.User.Permission(Permissions.Rights.ChangeLoginState) And Permissions.CCPermission.AuthAccessRight.Change) > 0)

				UserSettings_TS_TreePropertyControl.Root_Object = _UserSettings_Clone
				UserSettings_TS_TreePropertyControl.Create()
			Else
				UserSettings_TS_TreePropertyControl.ShowPropertyGrid = False
			End If

			' The About node is always added as the last top-level node, even when no client
			' config exists.
			Dim TSt As New TS_TreeNode(New myAppSettings.About("Über CYSAREX-AgentPanel"))
			UserSettings_TS_TreePropertyControl.TS_TreeView1.Nodes.Add(TSt)

			UserSettings_TS_TreePropertyControl.TS_TreeView1.ExpandAll()

			If Not Me.TabPage2.Parent Is Nothing Then
				Me.ServerInfo_TS_TreePropertyControl.Root_Object = _RTS_Client.RTS_Client_Config
				ServerInfo_TS_TreePropertyControl.Create()
				ServerInfo_TS_TreePropertyControl.TS_TreeView1.ExpandAll()
			End If
		Catch ex As Exception
			Logging.TraceError(ex)
		End Try

	End Sub

	Public Overrides Sub WIZ_Buttons_Valid(ByRef Page As System.Windows.Forms.TabPage, ByRef VisibleButtons As TS_Dialog_Form.ButtonStyles, ByRef Valid As Boolean)
		If Page Is TabPage_WIZ Then
			' On the main page, only OK and Cancel are offered.
			VisibleButtons = TS_Dialog_Form.ButtonStyles.OKCancel  'nicht Next anbieten, wenn nichts offensichlich einzustellen ist
		End If
		MyBase.WIZ_Buttons_Valid(Page, VisibleButtons, Valid)
	End Sub

End Class
