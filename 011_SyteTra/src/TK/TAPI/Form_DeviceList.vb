' Modal dialog that lists the TAPI lines able to carry voice or speech and returns the one the
' user picks. The shadowed ShowDialog seeds SelectedID from the given line before the form loads.
' Load rebuilds the list from T_Line.Devices and pre-selects that ID. OK writes the chosen
' device's ID back to SelectedID, which the caller reads after the dialog closes.
Imports SyteTra.Tree

Namespace TK.TAPI
Friend Class Form_DeviceList
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Stays -1 until ShowDialog seeds it. After OK with no row selected, it keeps the seeded
    ''' value.
    ''' </summary>
    Public SelectedID As Integer = -1
    '====================================================================================================
    Dim _CTI As T_Line
    '====================================================================================================

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        If DeviceList.SelectedItems.Count > 0 Then
            Dim L As Line_DevCaps = DeviceList.SelectedItems(0).Tag
            SelectedID = L.DeviceID
        End If
        Close()
    End Sub

	Private Sub FeatureList_BeforeLabelEdit(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.LabelEditEventArgs)
        Dim Cancel As Boolean = eventArgs.CancelEdit
		Cancel = True
    End Sub
    Private Sub frmDeviceList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim X As New FormSettingSaver(Me, "TAPI DeviceList")
        DeviceList.Items.Clear()
        ' The initial sort is ascending on the third column, which holds the address.
        DeviceList.ListViewItemSorter = New ListViewItemComparer(2, ListViewItemComparer.Directions.ASC)

        T_Line.ResetDevices()
        For Each D As Line_DevCaps In T_Line.Devices.Values
            Try
                ' Refresh yields Nothing on success. Devices whose capabilities cannot be read are
                ' left out of the list.
                If D.Refresh(T_Line._LineApp, D.DeviceID) Is Nothing Then
                    ' The test is true when either the voice bearer bit or the speech bearer bit
                    ' is set.
                    If (D.BearerModes And (Public_Enums.LINEBEARERMODE.VOICE Or Public_Enums.LINEBEARERMODE.SPEECH)) Then
                        Dim Add As New Line_AddressCaps()
                        ' Address capabilities are read only for address 0, and only when the
                        ' device reports an address mode. Otherwise the address column shows the
                        ' default of a fresh Line_AddressCaps.
                        If D.AddressMode > 0 Then
                            Add.Refresh(T_Line._LineApp, D.DeviceID, 0)
                        End If

                        Dim LI As New ListViewItem(D.ProviderInfo)
                        LI.Name = D.DeviceID
                        ' A new item built from one text has a single subitem, so the insert
                        ' branch normally runs and adds the line name and address as columns 1 and
                        ' 2.
                        If LI.SubItems.Count > 2 Then
                            LI.SubItems(1).Text = D.LineName
                            LI.SubItems(2).Text = Add.Address
                        Else
                            LI.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, D.LineName))
                            LI.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, Add.Address))
                        End If
                        LI.Tag = D
                        DeviceList.Items.Add(LI)
                        If D.DeviceID = SelectedID Then
                            LI.Selected = True
                        End If
                    End If
                End If
            Catch ex As Exception
                ' A failing device is logged and skipped, and the loop goes on with the remaining
                ' devices.
                Logging.TraceError(ex)
            End Try
        Next
    End Sub
    Public Shadows Function ShowDialog(ByVal T_Line As T_Line) As System.Windows.Forms.DialogResult
        _CTI = T_Line
        SelectedID = _CTI.DeviceId
        MyBase.ShowDialog()
        _CTI = Nothing
        Return DialogResult
    End Function


    Private Sub DeviceList_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles DeviceList.ColumnClick
        ' Each click sorts ascending by the clicked column. Clicking the same column again does
        ' not reverse the order.
        DeviceList.ListViewItemSorter = New ListViewItemComparer(e.Column, ListViewItemComparer.Directions.ASC)
    End Sub
End Class
End Namespace
