' Finds or creates a top-docked Outlook command bar named "EldeTia" and fills it with buttons made
' by basCommandBars.CreateCBB, keeping each returned button in a WithEvents field.
' CreatePreStartBar adds a single start/stop toggle whose first state depends on the start delay.
' CreateEldeTiaBar then adds the label, view and new-item buttons and hides that toggle if it
' exists. The toggle's Click handler switches the button's Parameter between "STOP" and "START",
' either stopping OutAddIn.TimerStart or calling OutAddIn.Start. Destroy clears the button fields
' so those buttons stop raising events here.
Imports Microsoft.Office.Core
#Region "Imports"
#End Region
''' <summary>
''' Builds the "EldeTia" command bar in an Outlook explorer and holds its buttons in WithEvents
''' fields, so button events are handled only while a field still references its button.
''' </summary>
Class EldetiaBar
#Region "Declarations"
#End Region

    ''' <summary>
    ''' Assigning a button to one of these WithEvents fields wires its Click to any handler in this
    ''' class; assigning another button moves that wiring to the new one.
    ''' </summary>
    Private WithEvents CBBTest As CommandBarButton
    Private WithEvents CBBNewContact As CommandBarButton
    Private WithEvents CBBSearchContact2 As CommandBarButton
    Private WithEvents CBBTasks As CommandBarButton
    Private WithEvents CBBNewTasks As CommandBarButton
    Private WithEvents CBBNewTasksCallback As CommandBarButton
    Private WithEvents CBBNewAppointment As CommandBarButton
    Private WithEvents CBBLightUp As CommandBarButton
    Private WithEvents CBBPlaner As CommandBarButton
    Private WithEvents CBBPlanerMonth As CommandBarButton
    Private WithEvents CBBPlanerWeek As CommandBarButton
    Private WithEvents CBBPlanerDay As CommandBarButton
    Private WithEvents CBBInfo As CommandBarButton
    ''' <summary>
    ''' Public so callers can reach the toggle returned by CreatePreStartBar; CreateEldeTiaBar reads
    ''' it to hide it.
    ''' </summary>
    Public WithEvents CBBCancelStart As CommandBarButton
    ''' <summary>
    ''' A positive StartDelay means a delayed start is pending, so the button offers to cancel it:
    ''' for example StartDelay 5 gives caption "TS-EasySuccess abbrechen" and "STOP". A delay of
    ''' zero or less offers "START" instead.
    ''' </summary>
    Public Function CreatePreStartBar(ByVal strProgID As String, ByVal Explorer As Microsoft.Office.Interop.Outlook.Explorer, ByVal StartDelay As Integer) As Microsoft.Office.Core.CommandBarButton
#Region "Declarations"
        Dim cmbBar As CommandBar = Nothing
#End Region
        Try
            Try
                ' Item throws when no bar has this name, and the Catch then creates it. Because
                ' Temporary:=False keeps the bar between sessions, looking it up first avoids
                ' adding a second bar with the same name.
                cmbBar = Explorer.CommandBars.Item("EldeTia")
            Catch ex As Exception
                cmbBar = Explorer.CommandBars.Add(Name:="EldeTia", Position:=MsoBarPosition.msoBarTop, MenuBar:=False, Temporary:=False)
                cmbBar.Visible = True
            End Try
            With Me
                If StartDelay > 0 Then
                    ' The fourth argument, "STOP" or "START", is the value the Click handler later
                    ' tests in the button's Parameter to decide what a click does.
                    .CBBCancelStart = basCommandBars.CreateCBB(
                                          strProgID,
                                          cmbBar,
                                          "TS-EasySuccess abbrechen",
                                          "STOP",
                                          "TS-EasySuccess abbrechen",
                                          1096,
                                          True,
                                          MsoButtonStyle.msoButtonCaption,
                                          0
                                      )
                Else
                    .CBBCancelStart = basCommandBars.CreateCBB(
                                           strProgID,
                                           cmbBar,
                                           "TS-EasySuccess starten",
                                           "START",
                                           "TS-EasySuccess starten",
                                           1096,
                                           True,
                                           MsoButtonStyle.msoButtonCaption,
                                           0
                                       )
                End If
            End With
        Catch ex As Exception
        End Try
        ' Any exception above is swallowed by the empty Catch, so this can return Nothing or a
        ' button set by an earlier call.
        Return CBBCancelStart
    End Function

    ''' <summary>
    ''' Uses the same lookup-or-create step as CreatePreStartBar, so both methods add their buttons
    ''' to one shared bar. It returns the "?" button, or Nothing if a step fails first.
    ''' </summary>
    Public Function CreateEldeTiaBar(ByVal strProgID As String, ByVal Explorer As Microsoft.Office.Interop.Outlook.Explorer) As Microsoft.Office.Core.CommandBarButton
#Region "Declarations"
        Dim cmbBar As CommandBar
#End Region
        Try
            Try
                cmbBar = Explorer.CommandBars.Item("EldeTia")
            Catch ex As Exception
                cmbBar = Explorer.CommandBars.Add(Name:="EldeTia", Position:=MsoBarPosition.msoBarTop, MenuBar:=False, Temporary:=False)
                cmbBar.Visible = True
            End Try

            With Me
                ' CBBTest is assigned again further down. After this method it holds the "Neu:"
                ' label, and this "Ansicht" label stays on the bar without routing events to this
                ' class.
                .CBBTest = basCommandBars.CreateCBB(
                    strProgID,
                    cmbBar,
                    ".NET Ansicht:",
                    "Ansicht",
                    "Verschiedene Ansichten!",
                    1096,
                    True,
                    MsoButtonStyle.msoButtonCaption,
                    0
                    )
                .CBBPlanerWeek = basCommandBars.CreateCBB(
                                strProgID,
                                cmbBar,
                                "&Woche",
                                "Woche",
                                "Wochenansicht",
                                1095,
                                False,
                                MsoButtonStyle.msoButtonIcon,
                                0
                                )
                .CBBPlanerDay = basCommandBars.CreateCBB(
                                strProgID,
                                cmbBar,
                                "&Tag",
                                "Tag",
                                "Tageansicht",
                                1094,
                                False,
                                MsoButtonStyle.msoButtonIcon,
                                0
                                )
                .CBBLightUp = basCommandBars.CreateCBB(
                                 strProgID,
                                 cmbBar,
                                 "ESTree",
                                 "ESTree",
                                 "Ihnen geht ein Licht auf!",
                                 343,
                                 False,
                                 MsoButtonStyle.msoButtonIcon,
                                 0
                                 )
                .CBBTest = basCommandBars.CreateCBB(
                    strProgID,
                    cmbBar,
                    "Neu:",
                    "Neu:",
                    "Neue Elemente erstellen:",
                    1096,
                    True,
                    MsoButtonStyle.msoButtonCaption,
                    0
                    )
                .CBBNewTasks = basCommandBars.CreateCBB(
                strProgID,
                cmbBar,
                "Neue Aufgabe",
                "NeueAufgaben",
                "Neue Aufgabe erstellen",
                1997,
                False,
                MsoButtonStyle.msoButtonIcon,
                0
                )
                .CBBNewTasksCallback = basCommandBars.CreateCBB(
                strProgID,
                cmbBar,
                "Neue Wiedervorlage",
                "NeueWiedervorlage",
                "Neue Wiedervorlage erstellen",
                1994,
                False,
                MsoButtonStyle.msoButtonIcon,
                0
                )
                .CBBNewAppointment = basCommandBars.CreateCBB(
                strProgID,
                cmbBar,
                "Neuer Termin",
                "NeuerTermin",
                "Neuen Termin erstellen",
                1992,
                False,
                MsoButtonStyle.msoButtonIcon,
                0
                )
                ' Passes a fixed identifier in place of strProgID, unlike every other button
                ' created here.
                .CBBInfo = basCommandBars.CreateCBB(
                        "TS_ES_AddIn.OutAddIn.ShowAbout",
                        cmbBar,
                        "?",
                        "ID",
                        "ES Office PersonalNr",
                        1096,
                        True,
                        MsoButtonStyle.msoButtonCaption,
                        0
                        )
                ' Guarded because CreatePreStartBar may not have run or may have failed. Once the
                ' full bar exists, the start/stop toggle is hidden but not removed.
                If Not CBBCancelStart Is Nothing Then
                    CBBCancelStart.Visible = False
                End If
            End With
        Catch ex As Exception
        End Try
        Return CBBInfo
    End Function
#Region "Create CBBX"
    Private WithEvents CBMUpdateAllInAFolder As CommandBarButton
    Private WithEvents CBMUpdateAContactTyp As CommandBarButton
    Private WithEvents CBMSearchContact As CommandBarButton
    Private WithEvents CBMShowAbout As CommandBarButton
    Private WithEvents CBMHelp As CommandBarButton
#End Region

    ''' <summary>
    ''' On Error Resume Next lets each later line run even if one release fails. Clearing the fields
    ''' only detaches event handling; the buttons stay on the bar. CBBCancelStart and the CBM fields
    ''' are left unchanged.
    ''' </summary>
    Public Sub Destroy()
        On Error Resume Next
        Me.CBBTest = Nothing
        Me.CBBNewContact = Nothing
        Me.CBBSearchContact2 = Nothing
        Me.CBBTasks = Nothing
        Me.CBBNewTasks = Nothing
        Me.CBBNewTasksCallback = Nothing
        Me.CBBNewAppointment = Nothing
        Me.CBBLightUp = Nothing
        Me.CBBPlaner = Nothing
        Me.CBBPlanerMonth = Nothing
        Me.CBBPlanerWeek = Nothing
        Me.CBBPlanerDay = Nothing
        Me.CBBInfo = Nothing
    End Sub

    ''' <summary>
    ''' The button's Parameter stores the toggle state. "STOP" means a start is pending, so a click
    ''' stops TimerStart and turns the button into "START". "START" calls OutAddIn.Start and turns
    ''' it back into "STOP". Any other Parameter value leaves everything unchanged.
    ''' </summary>
    Private Sub CBBCancelStart_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBCancelStart.Click
        If Ctrl.Parameter = "STOP" Then
            Ctrl.Parameter = "START"
            Ctrl.Caption = "EasySucces starten"
            OutAddIn.TimerStart.Stop()
        ElseIf Ctrl.Parameter = "START" Then
            Ctrl.Parameter = "STOP"
            Ctrl.Caption = "EasySucces abbrechen"
            OutAddIn.Start()
        End If
    End Sub
End Class
