''' <summary>
''' Runs a modal license-activation wizard whose steps are the tab pages of TabControl1.
''' Show_Wizzard sets the shared LicManager and Show_CID before the form loads, then returns "" when
''' the dialog ends with OK and "-1" otherwise. The overrides WIZ_HidePage, WIZ_GetNextPage and
''' WIZ_Buttons_Valid decide which page follows, which is skipped and which buttons are usable.
''' Activation runs either by web request on a background thread, whose result is marshalled back to
''' ActReady through BeginInvoke, or by phone, using typed keys or a license file that ReadLicFile
''' parses.
''' </summary>
Public Class WIZ_Activation
#Region "Show Fucntions"
    Dim LicManager As Licensing.LicenseManager
    Dim Show_CID As Boolean
    Public Shared Function Show_Wizzard(ByVal LicManager As Licensing.LicenseManager) As String
        Dim WIZ As New WIZ_Activation
        WIZ.LicManager = LicManager
        ' The customer-ID page is needed when the ID equals 10001 or fails validation; for
        ' example, a valid ID of 10001 still shows the page.
        WIZ.Show_CID = LicManager.LicenceInfo.CustomerID = 10001 Or Not LicManager.LicenceInfo.IsCustomeridValid
        ' Remaining days are RunOutDays minus RunningDays, so 30 and 12 give 18, which is
        ' converted implicitly to the label text.
        WIZ.Days_Left_Label.Text = LicManager.LicenceInfo.RunOutDays - LicManager.LicenceInfo.RunningDays
        ' OK returns an empty string; any other result, including closing the window, returns
        ' "-1".
        Select Case WIZ.ShowDialog
            Case Windows.Forms.DialogResult.OK
            Case Else
                Return "-1"
        End Select
        Return ""
    End Function

    Private Sub WIZ_Activation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WinAPI.User32.SetForegroundWindow(Me.Handle)
        ' Tells the wizard base which tab control holds the pages.
        Wiz_Control = TabControl1
        If LicManager.LicenceInfo.IsLicenseValid Then
            ' A valid license with a negative Amount is shown as a demo and starts at Tab_Start;
            ' otherwise the overview tree is filled and the wizard starts at Tab_LicOverview.
            If LicManager.LicenceInfo.Amount < 0 Then
                GroupBox_Demo.Visible = True
                WIZ_Start(Tab_Start)
            Else
                GroupBox_Demo.Visible = False
                WIZ_Start()
                CreateLicInfoTree(TS_TreeView_Overview)
                WIZ_Start(Tab_LicOverview)
                OK_Button.Text = "Aktivieren"
                If LicManager.LicenceInfo IsNot Nothing Then
                    Cancel_Button.Text = "Übernehmen"
                End If
            End If
        Else
            GroupBox_Demo.Visible = False
            WIZ_Start(Tab_Start)
        End If
        ' Called by hand so Tab_Start gets its button texts even though the selection did not
        ' change.
        TabControl1_SelectedIndexChanged(TabControl1, Nothing)
    End Sub

#End Region

#Region "Aktivierung"
    Public Overrides Function WIZ_HidePage(ByRef Page As TabPage) As Boolean
        ' Tab_CID is hidden only when Show_CID is false; every other page falls through to the
        ' default False and stays visible.
        If Page.Equals(Tab_CID) Then Return Not Show_CID
    End Function
    ''' <summary>
    ''' Returning Actual_Page keeps the user on the current page, and returning Next_Page accepts
    ''' the default order; a valid customer ID falls through to that default.
    ''' </summary>
    Public Overrides Function WIZ_GetNextPage(ByRef Actual_Page As System.Windows.Forms.TabPage, ByRef Next_Page As System.Windows.Forms.TabPage, ByRef CanGoBack As Boolean) As System.Windows.Forms.TabPage
        If Actual_Page.Equals(Tab_LicOverview) Then
            CanGoBack = False
            If Show_CID Then
                Return Tab_CID
            Else
                Return Tab_SelectActivate
            End If
        End If
        If Actual_Page.Equals(Tab_CID) Then
            LicManager.LicenceInfo.CustomerID_Crypt = KeyValue(Key1_MaskedTextBox.Text)
            If Not LicManager.LicenceInfo.IsCustomeridValid Then
                ' An invalid key resets CustomerID to 10001 and keeps the user on the page.
                LicManager.LicenceInfo.CustomerID = 10001
                MsgBox("Ungültiger Lizenzschlüssel", MsgBoxStyle.Exclamation)
                Return Actual_Page
            End If
        End If
        If Actual_Page.Equals(Tab_SelectActivate) Then
            If AutoActivate_RadioButton.Checked Then
                CanGoBack = False
                Return Tab_PerWeb
            End If
            If Telefone_RadioButton.Checked Then
                ' Both branches create a request key, but it goes to a different page depending on
                ' whether a license file is needed; the plain phone page also clears the response
                ' box.
                If LicManager.NeedLicFile Then
                    Dim act1 As String = LicManager.LicenceInfo.CreateLicenseRequestKey
                    Key2_MaskedText_2.Text = act1
                    Return Tab_PerTelefoneWithLicFile
                Else
                    Dim act1 As String = LicManager.LicenceInfo.CreateLicenseRequestKey
                    Key2_MaskedText.Text = act1
                    Dim val As String = ""
                    Key3_MaskedText.Text = val
                    Return Tab_PerTelefone
                End If
            End If
        End If
        If Actual_Page.Equals(Tab_PerTelefone) Then
            Dim act1 As String = KeyValue(Key2_MaskedText.Text)
            Dim act2 As String = KeyValue(Key3_MaskedText.Text)
            Dim lic As String = ""
            ' SetActivationKey returns an empty string on success and error text otherwise.
            Dim err As String = LicManager.SetActivationKey(act1, act2, lic)
            If err = "" Then
                Return Tab_Finished_OK
            Else
                ErrorMessage_TextBox.Text = err
                Return Tab_Error
            End If
        End If
        If Actual_Page.Equals(Tab_PerTelefoneWithLicFile) Then
            If ReadLicFile() Then
                Return Tab_LicInfo
            Else
                Return Tab_Error
            End If
        End If
        Return Next_Page
    End Function

    Public Overrides Sub WIZ_Buttons_Valid(ByRef Page As TabPage, ByRef VisibleButtons As TS_Dialog_Form.ButtonStyles, ByRef Valid As Boolean)
        ' Each page sets Valid on its own. KeyValue is applied first, so "ABCD-1234" becomes
        ' "ABCD1234", whose length of 8 passes.
        If Page.Equals(Tab_CID) Then
            Valid = KeyValue(Key1_MaskedTextBox.Text).Length = 8
        End If
        If Page.Equals(Tab_PerTelefone) Then
            Valid = KeyValue(Key3_MaskedText.Text).Length = 8
        End If
        If Page.Equals(Tab_PerTelefoneWithLicFile) Then
            Valid = KeyValue(LicFileName_TextBox.Text).Length > 2
        End If

        If Page.Equals(Tab_Error) Then
            VisibleButtons = TS_Dialog_Form.ButtonStyles.BackCancel
        End If
        If Page.Equals(Tab_Finished_OK) Then
            VisibleButtons = TS_Dialog_Form.ButtonStyles.Finished
        End If
        If Page.Equals(Tab_SelectActivate) Then
            Valid = Check_LicOk.Checked
        End If
        If Page.Equals(Tab_PerWeb) Then
            ' The web page offers only Cancel, because ActReady moves on by itself when the
            ' request ends.
            Valid = False
            VisibleButtons = TS_Dialog_Form.ButtonStyles.Cancel
        End If
        If Page.Equals(Tab_Start) Then
            Valid = True
            VisibleButtons = TS_Dialog_Form.ButtonStyles.ForwardCancel
        End If
    End Sub
    ''' <summary>
    ''' Removes the dash, space and underscore characters used by the masks and uppercases the rest,
    ''' so "ab12-cd3_" gives "AB12CD3".
    ''' </summary>
    Public Function KeyValue(ByVal Key As String) As String
        Key = Key.Replace("-", "")
        Key = Key.Replace(" ", "")
        Key = Key.Replace("_", "")
        Return Key.ToUpper
    End Function
    Private Sub MaskedTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Key1_MaskedTextBox.TextChanged, Key3_MaskedText.TextChanged
        UpdateVaid()
    End Sub
    Private Sub Check_LicOk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Check_LicOk.CheckedChanged
        UpdateVaid()
    End Sub
    Private Sub Tab_PerWeb_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tab_PerWeb.Enter
        ' Act_Result is cleared before the thread starts, so a result from an earlier visit cannot
        ' be reused.
        Dim ActThread As New Threading.Thread(AddressOf ActPerWeb)
        Act_Result = Nothing
        ActThread.SetApartmentState(Threading.ApartmentState.STA)
        ActThread.Start()
    End Sub
    ''' <summary>
    ''' Written by the worker thread and read by ActReady on the UI thread after BeginInvoke.
    ''' </summary>
    Dim Act_Result As String
    Public Sub ActPerWeb()
        ThreadTracker.AddThread("Activation Wizzard ActPerWeb")
        Try
            Act_Result = LicManager.ActivatePerWebRequest
            ' ActReady changes controls, so it is queued onto the UI thread. If the request
            ' throws, the error is only logged and the wizard stays on the web page.
            Me.BeginInvoke(New INV_ActReady(AddressOf ActReady))
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Public Delegate Sub INV_ActReady()
    Public Sub ActReady()
        ' An empty result means success; the next page depends on NeedLicFile.
        If Act_Result = "" Then
            If LicManager.NeedLicFile Then
                CreateLicInfoTree(TS_TreeView_Info)
                GoToPage(Tab_LicInfo, True)
            Else
                GoToPage(Tab_Finished_OK, True)
            End If

        Else
            ErrorMessage_TextBox.Text = Act_Result
            GoToPage(Tab_Error, True)
        End If
    End Sub

    Dim ActThread As Threading.Thread
    Private Sub Tab_PerWeb_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tab_PerWeb.Leave
        Try
            ActThread.Abort()
        Catch ex As Exception

        End Try
    End Sub

#End Region

    Private Sub Wiz_Aktivation_LicensNumber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Wiz_Aktivation_LicensNumber.Click

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Tab_Start gets its own button captions whenever it becomes the selected tab.
        If TabControl1.SelectedTab Is Tab_Start Then
            OK_Button.Text = "Aktivieren"
            Cancel_Button.Text = "Starten"
        End If
    End Sub

    Private Sub SelectLicFile_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectLicFile_Button.Click
        Dim OFD As New OpenFileDialog
        Try
            OFD.FileName = LicFileName_TextBox.Text
            If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                LicFileName_TextBox.Text = OFD.FileName
                ' A chosen file is read at once, and the wizard jumps to the info page or the
                ' error page.
                If ReadLicFile() Then
                    GoToPage(Tab_LicInfo, True)
                Else
                    GoToPage(Tab_Error, True)
                End If
            Else
                ' Cancelling the file dialog disables OK.
                OK_Button.Enabled = False
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
            OK_Button.Enabled = False
        End Try
    End Sub
    Function ReadLicFile() As Boolean
        Try
            If Not LicFileName_TextBox.Text = "" Then
                Dim FileName As String = LicFileName_TextBox.Text
                Dim req As String = KeyValue(Key2_MaskedText_2.Text)
                Dim req_check As String
                Dim str As String
                str = My.Computer.FileSystem.ReadAllText(FileName, New System.Text.UTF8Encoding())
                str = str.Replace(vbCrLf, vbLf)
                str = str.Replace(vbCr, vbLf)
                Dim lines() As String = str.Split(vbLf)
                req_check = lines(0)
                Dim lic As String = lines(2)
                ' The static CurrentLicFileInfo is used afterwards both as the validity signal and
                ' as the source for the info tree.
                LicManager.CheckLicFile(lic)
                If Licensing.LicenseManager.CurrentLicFileInfo IsNot Nothing Then
                    CreateLicInfoTree(TS_TreeView_Info)
                    ' The request key shown on the page is compared against the key read from the
                    ' file.
                    Dim err As String = LicManager.SetActivationKey(req, req_check, lic)
                    If err = "" Then
                        Return True
                    Else
                        ErrorMessage_TextBox.Text = err
                        Return False
                    End If
                Else
                    ErrorMessage_TextBox.Text = "Lizenzdatei ungültig!"
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            ErrorMessage_TextBox.Text = "Lizenzdatei ungültig!" & vbCrLf & ex.Message
            GoToPage(Tab_Error, True)
        End Try
    End Function
    ''' <summary>
    ''' Clears BoundedObject and Tag on every node before removing them, then adds one root node
    ''' built from CurrentLicFileInfo with CreateSubNodes(999). The tree stays empty when no info is
    ''' set, and BeginUpdate and EndUpdate wrap the changes so they are drawn once.
    ''' </summary>
    Sub CreateLicInfoTree(ByVal TreeView As TS_TreeView)
        TreeView.BeginUpdate()
        For Each node As TS_TreeNode In TreeView.AllNodes
            node.BoundedObject = Nothing
            node.Tag = Nothing
        Next
        TreeView.Nodes.Clear()
        If Licensing.LicenseManager.CurrentLicFileInfo IsNot Nothing Then
            Dim node As New TS_TreeNode(Licensing.LicenseManager.CurrentLicFileInfo)
            node.CreateSubNodes(999)
            TreeView.Nodes.Add(node)
        End If
        TreeView.ExpandAll()
        TreeView.EndUpdate()
    End Sub

End Class
