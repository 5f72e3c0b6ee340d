''' <summary>
''' Lists contact search results as detail controls, linking each contact to the queue monitor whose
''' queue address equals its telephone number. SetSearchResult rebuilds the list and brings the form
''' forward. A user close only hides the form, so it can be reused.
''' </summary>
Public Class FormSearchResult
    Public Sub SetSearchResult(ByVal SearchResult As TS_CC_ADM.WF.Server.Contact.SearchResult)
        With Me.TS_FlowPanel1
            ' Layout stays suspended until every control is added, so the panel lays out once.
            .SuspendLayout()
            .Clear()
            .AutoScroll = True
            .PreferredItemSize = New System.Drawing.Size(400, 34)

            For Each Contact As TS_CC_ADM.WF.Server.Contact.Contact In SearchResult.Contacts
                Dim ContactDetail_Control As New TS_CC_ADM.WF.Server.RTS.ContactDetail_Control
                If Not String.IsNullOrEmpty(Contact.Telephone) Then
                    ' The first matching monitor wins; contacts without a telephone number or a
                    ' match get none.
                    For Each Queue_Monitor As TS_CC_ADM.WF.Server.RTS.Queue_Monitor In TS_CC_ADM.TCP_Agent_Sender.TCP.RTS.Queue_Monitors.Values
                        If Queue_Monitor.Queue IsNot Nothing Then
                            If Queue_Monitor.Queue.Address = Contact.Telephone Then
                                ContactDetail_Control.QueueMonitor = Queue_Monitor
                                Exit For
                            End If
                        End If
                    Next
                End If
                ContactDetail_Control.Contact = Contact

                .Controls.Add(ContactDetail_Control)
            Next

            .AddHandlers()
            .ResumeLayout()

        End With
        Me.Visible = True
        ' Toggling TopMost brings the window forward once without pinning it above other windows.
        Me.TopMost = True
        Me.TopMost = False
    End Sub

    Private Sub FormSearchResult_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Other close reasons, such as shutdown, let the form close normally.
        If e.CloseReason = Windows.Forms.CloseReason.UserClosing Then
            Me.Hide()
            e.Cancel = True
        End If
    End Sub

    Private Sub FormSearchResult_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim FormSettingSaver As SyteTra.FormSettingSaver = New SyteTra.FormSettingSaver(Me, "Suche")
    End Sub
End Class
