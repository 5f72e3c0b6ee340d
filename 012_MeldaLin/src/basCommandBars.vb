' Builds Office command bar controls for a COM add-in: buttons on a bar or a popup, and combo
' boxes, each tied to the add-in through its OnAction string. Each builder runs under On Error
' Resume Next, so a failing Add gives back Nothing instead of raising an error. Button clicks are
' passed on with the control's Parameter, which CreateCBB fills from the tag.
Imports Microsoft.Office.Core

Module basCommandBars
#Region "CommandBar Button CreateCBB"
    Public Function CreateCBB(ByRef strProgId As String, _
                             ByRef objCommandBar As CommandBar, _
                             ByRef strCaption As String, _
                             ByRef strTag As String, _
                             ByRef strTip As String, _
                             ByRef intFaceID As Short, _
                             ByRef blnBeginGroup As Boolean, _
                             ByRef intStyle As Short, _
                             Optional ByRef intBefore As Short = 0) _
                             As CommandBarButton
        Dim objCommandBarButton As CommandBarButton = Nothing

        ' From here on, errors are swallowed. If Add fails, each property set below fails too and
        ' the function returns Nothing.
        On Error Resume Next
        ' The tag is also passed as the button's Parameter, which the click handlers switch on.
        objCommandBarButton = objCommandBar.Controls.Add(MsoControlType.msoControlButton, , strTag, , True)

        With objCommandBarButton
            .Caption = strCaption
            .Tag = strTag
            ' Style 2 is msoButtonCaption, a caption-only button, so no face icon is set for it.
            If intStyle <> 2 Then
                .FaceId = intFaceID
            End If
            .Style = intStyle
            .TooltipText = strTip
            .BeginGroup = blnBeginGroup
            ' The "<!ProgID>" form sends the control's action to the COM add-in registered under
            ' that ProgID.
            .OnAction = "<!" & strProgId & ">"
        End With

        Return objCommandBarButton
    End Function
#End Region
#Region "CommandBar Button CreateCBBxPopp"
    Public Function CreateCBBxPopp(ByRef strProgId As String, _
                             ByRef objCommandBar As CommandBarPopup, _
                             ByRef strCaption As String, _
                             ByRef strTag As String, _
                             ByRef strTip As String, _
                             ByRef intFaceID As Short, _
                             ByRef blnBeginGroup As Boolean, _
                             ByRef intStyle As Short, _
                             Optional ByRef intBefore As Short = 0) _
                             As CommandBarButton
        Dim objCommandBarButton As CommandBarButton
        Dim objTempCommandBarButton As CommandBarButton

        On Error Resume Next
        ' This is set to Nothing just before the check, so the If always passes and each call adds
        ' a new button. Unlike CreateCBB, no Parameter is passed to Add.
        objTempCommandBarButton = Nothing

        If objTempCommandBarButton Is Nothing Then
            objCommandBarButton = objCommandBar.Controls.Add(MsoControlType.msoControlButton, , , , True)

            With objCommandBarButton
                .Caption = strCaption
                .Tag = strTag
                If intStyle <> 2 Then
                    .FaceId = intFaceID
                End If
                .Style = intStyle
                .TooltipText = strTip
                .BeginGroup = blnBeginGroup
                .OnAction = "<!" & strProgId & ">"
            End With
        End If

        Return objCommandBarButton
    End Function

#End Region
#Region "CommandBar ComboBox CreateAddInCommandBarComboBox"
    Public Function CreateAddInCommandBarComboBox(ByRef strProgId As String, _
                             ByRef objCommandBar As CommandBar, _
                             ByRef strCaption As String, _
                             ByRef strTag As String, _
                             ByRef strTip As String, _
                             ByRef blnBeginGroup As Boolean) _
                             As CommandBarComboBox
        Dim objCommandBarComboBox As CommandBarComboBox
        Dim objTempCommandBarComboBox As CommandBarComboBox

        On Error Resume Next
        ' Looks for an existing control with this tag, so the combo box is added only when none is
        ' found.
        objTempCommandBarComboBox = objCommandBar.FindControl(, , strTag, , )

        If objTempCommandBarComboBox Is Nothing Then
            objCommandBarComboBox = objCommandBar.Controls.Add(MsoControlType.msoControlComboBox, , strTag, , )

            With objCommandBarComboBox
                .Caption = strCaption
                .Tag = strTag
                .TooltipText = strTip
                .BeginGroup = blnBeginGroup
                .OnAction = "<!" & strProgId & ">"
            End With
        End If

        ' When a control with the tag already exists, this local is never assigned, so the
        ' function returns Nothing rather than the existing control.
        Return objCommandBarComboBox
    End Function
#End Region
#Region "CODE to test Add in Button Using Add Ins Tab and Macros Tab"
    Private Sub CommandBarButton_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        ' Forwards the clicked button's Parameter, which CreateCBB set to the tag, under the kind
        ' "BUTTON" with an empty third argument.
        OutAddIn.SendTOEaysSuccess("BUTTON", Ctrl.Parameter, "")
    End Sub
#End Region
End Module
