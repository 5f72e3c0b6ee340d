Imports System.Runtime.InteropServices
Imports TS_AgentPanel
Imports TS_CC_ADM

''' <summary>The jobs a call or a hotkey starts, on 011's TAPI line over the TAPI stand-in (stubs/TAPI).</summary>
Partial Public Class PanelTests

    ''' <summary>The stand-in's hook: a caller rings the agent's line.</summary>
    <DllImport("libtapi32.so")>
    Private Shared Function tapistub_offer(ByVal Caller As String, ByVal Called As String) As Integer
    End Function

    Private ReadOnly Property CTI As SyteTra.TK.I_CTI
        Get
            Return TK.TK_Handler.CTI
        End Get
    End Property

    Private Function CallInfoText() As String
        Dim P = Application.OpenForms.OfType(Of WF.Server.CTI.Form_CallInfo).FirstOrDefault(Function(x) x.Visible)
        Return If(P Is Nothing, "", P.Text & " " & P.Controls(0).Text)
    End Function

    Private Sub PressHotKey1(ByVal Number As String, ByVal Handled As Boolean)
        F.OnUI(Function()
                   CallPrivate(Form_Main_AgentPanel.SharedInstance, "HOTKeyHandler_KeyPressed", Me, New SyteTra.HotKeys.KeyPressedEvenArgs(1) With {.Info = Number, .Handled = Handled})
                   Return True
               End Function)
    End Sub

    Private Sub HangUp()
        F.OnUI(Function()
                   Main.ToolStripButton_HangUp.PerformClick()
                   Return True
               End Function)
        Assert.True(Until(Function() CTI.ActiveCall Is Nothing))
    End Sub

    <Fact>
    Public Sub IncomingCall_PopsUpTheCallInfo_HotKey1AnswersIt()
        Assert.True(Until(Function() CTI IsNot Nothing AndAlso CTI.IsLineOpen))
        F.OnUI(Function()
                   Return tapistub_offer("0301234567", "")
               End Function)
        Assert.True(Until(Function() CallInfoText.StartsWith("Anruf von")))
        Assert.Contains("Anruf von +49301234567", F.OnUI(AddressOf CallInfoText))
        Assert.True(Until(Function() CTI.ActiveCall IsNot Nothing AndAlso CTI.ActiveCall.State = SyteTra.TK.I_CTI.CallStates.OFFERING))
        PressHotKey1("", False)
        Assert.True(Until(Function() CTI.ActiveCall.State = SyteTra.TK.I_CTI.CallStates.TALKING))
        HangUp()
    End Sub

    <Fact>
    Public Sub MakeCall_ANumberClickedInTheAgentWindowDialsThroughItsToolbar_HotKey1OpensTheMakeCallForm()
        Assert.True(Until(Function() CTI IsNot Nothing AndAlso CTI.IsLineOpen))
        F.OnUI(Function()
                   Dim C As New WF.Server.RTS.ContactDetail_Control With {.Contact = New WF.Server.Contact.Contact With {.Name = "Hans Beispiel", .Telephone = "0897654321"}}
                   Main.TS_FlowPanelContacts.Controls.Add(C)
                   F.App.RTS_Client.MakeCall(C, C.Contact.Telephone, "", "")
                   Return True
               End Function)
        Assert.Equal("Wähle 0897654321", F.OnUI(Function() Main.Label1.Text))
        Assert.True(Until(Function() CTI.ActiveCall IsNot Nothing))
        Assert.True(Until(Function() CallInfoText.StartsWith("Anruf an")))
        HangUp()

        Dim Asked As String = Nothing
        F.OnUI(Function()
                   Dim T As New Timer With {.Interval = 200}
                   AddHandler T.Tick, Sub()
                                          Dim Dlg = Application.OpenForms.OfType(Of Form_MakeCall).FirstOrDefault
                                          If Dlg Is Nothing Then Return
                                          T.Stop()
                                          Asked = Dlg.Controls.OfType(Of TextBox).First.Text
                                          Dlg.AcceptButton.PerformClick()
                                      End Sub
                   T.Start()
                   Return True
               End Function)
        PressHotKey1("200", False)
        Assert.Equal("200", Asked)
        Assert.True(Until(Function() CTI.ActiveCall IsNot Nothing))
        HangUp()
    End Sub
End Class
