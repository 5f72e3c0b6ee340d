Imports System.Windows.Forms

''' <summary>
''' A basic Windows form providing
''' the kind of looks you expect from a dialog.
''' 
''' Some version history:
''' - 7.0.60.0 (made some small updates and introduced the WIZ_GetNextPage function.)
''' - 7.0.61.0 (A complete rewrite of the WIZ_.. functions. Introduced the WIZ_NextPage_Click() function with in-class usage in mind)
'''               
''' </summary>
''' <remarks></remarks>
Public Class TS_Dialog_Form

    ''' <summary>
    ''' This is read in the constructor, so a new image only affects forms created afterwards.
    ''' </summary>
    Public Shared Logo As Image = My.Resources.EldeTia_Logo

    ''' <summary>
    ''' Torch dialog buttons
    ''' </summary>
    ''' <remarks></remarks>
    Enum ButtonStyles
        ''' <summary>
        ''' Forward and Cancel buttons
        ''' </summary>
        ForwardCancel = 1
        ''' <summary>
        ''' Back, Forward and Cancel buttons
        ''' </summary>
        BackForwardCancel = 2
        ''' <summary>
        ''' OK and Cancel buttons
        ''' </summary>
        OKCancel = 3
        ''' <summary>
        ''' Finish and Cancel buttons
        ''' </summary>
        ReadyCancel = 4
        ''' <summary>
        ''' Only Finish Button
        ''' </summary>
        Finished = 5
        ''' <summary>
        ''' Back, Finish and Cancel buttons
        ''' </summary>
        ''' <remarks></remarks>
        BackFinishesCancel = 6

        ''' <summary>
        ''' Back and Cancel buttons
        ''' </summary>
        ''' <remarks></remarks>
        BackCancel = 7

        ''' <summary>
        ''' Only Cancel button
        ''' </summary>
        ''' <remarks></remarks>
        Cancel = 8

        ''' <summary>
        ''' Finish and Cancel buttons
        ''' </summary>
        ''' <remarks></remarks>
        FinishCancel = 9

        ''' <summary>
        ''' YES, NO and Cancel buttons
        ''' </summary>
        ''' <remarks></remarks>
        YesNoCancel = 10
        ''' <summary>
        ''' Only Yes and No buttons
        ''' </summary>
        ''' <remarks></remarks>
        YesNo = 11
    End Enum

    ''' <summary>
    ''' The setter is not run for this default, so the designer's button texts apply until
    ''' ButtonsVisible is assigned.
    ''' </summary>
    Private m_ButtonsStyle As ButtonStyles = ButtonStyles.BackForwardCancel

    ''' <summary>
    ''' True matches the OK button being enabled in the designer.
    ''' </summary>
    Private m_Ready As Boolean = True

    Public Property ButtonsVisible() As ButtonStyles
        Get
            Return m_ButtonsStyle
        End Get
        Set(ByVal value As ButtonStyles)
            m_ButtonsStyle = value
            Select Case value
                Case ButtonStyles.BackForwardCancel
                    BackButton.Visible = True
                    BackButton.Text = "&zurück"
                    OK_Button.Visible = True
                    OK_Button.Text = "&weiter"
                    Cancel_Button.Visible = True
                    Cancel_Button.Text = "&Abbrechen"
                    AcceptButton = OK_Button

                Case ButtonStyles.ForwardCancel
                    BackButton.Visible = False
                    BackButton.Text = "&zurück"
                    OK_Button.Visible = True
                    OK_Button.Text = "&weiter"
                    Cancel_Button.Visible = True
                    Cancel_Button.Text = "&Abbrechen"
                    AcceptButton = OK_Button

                Case ButtonStyles.OKCancel
                    BackButton.Visible = False
                    BackButton.Text = "&zurück"
                    OK_Button.Visible = True
                    OK_Button.Text = "&Ok"
                    Cancel_Button.Visible = True
                    Cancel_Button.Text = "&Abbrechen"
                    AcceptButton = OK_Button

                Case ButtonStyles.FinishCancel
                    BackButton.Visible = False
                    BackButton.Text = "&zurück"
                    OK_Button.Visible = True
                    OK_Button.Text = "&Fertigstellen"
                    Cancel_Button.Visible = True
                    Cancel_Button.Text = "&Abbrechen"
                    AcceptButton = OK_Button

                Case ButtonStyles.ReadyCancel
                    BackButton.Visible = False
                    BackButton.Text = "&zurück"
                    OK_Button.Visible = True
                    OK_Button.Text = "&Fertigstellen"
                    Cancel_Button.Visible = True
                    Cancel_Button.Text = "&Abbrechen"

                Case ButtonStyles.Finished
                    BackButton.Visible = False
                    BackButton.Text = "&zurück"
                    OK_Button.Visible = True
                    OK_Button.Text = "&Fertig"
                    Cancel_Button.Visible = False
                    Cancel_Button.Text = "&Abbrechen"
                    AcceptButton = OK_Button

                Case ButtonStyles.BackFinishesCancel
                    BackButton.Visible = True
                    BackButton.Text = "&zurück"
                    OK_Button.Visible = True
                    OK_Button.Text = "&Fertigstellen"
                    Cancel_Button.Visible = True
                    Cancel_Button.Text = "&Abbrechen"
                    AcceptButton = OK_Button

                Case ButtonStyles.BackCancel
                    BackButton.Visible = True
                    BackButton.Text = "&zurück"
                    OK_Button.Visible = False
                    OK_Button.Text = "&Fertigstellen"
                    Cancel_Button.Visible = True
                    Cancel_Button.Text = "&Abbrechen"
                    AcceptButton = Nothing

                Case ButtonStyles.Cancel
                    BackButton.Visible = False
                    BackButton.Text = "&zurück"
                    OK_Button.Visible = False
                    OK_Button.Text = "&Fertigstellen"
                    Cancel_Button.Visible = True
                    Cancel_Button.Text = "&Abbrechen"
                    AcceptButton = Nothing

                Case ButtonStyles.YesNoCancel
                    ' In this style the back button is the "Ja" button and also the accept button.
                    AcceptButton = BackButton
                    BackButton.Visible = True
                    BackButton.Text = "&Ja"
                    OK_Button.Visible = True
                    OK_Button.Text = "&Nein"
                    Cancel_Button.Visible = True
                    Cancel_Button.Text = "&Abbrechen"


                ' Here the cancel button is "Nein", so choosing it ends the dialog with
                ' DialogResult Cancel. The back button text is left as it was.
                Case ButtonStyles.YesNo
                    AcceptButton = OK_Button
                    BackButton.Visible = False
                    OK_Button.Visible = True
                    OK_Button.Text = "&Ja"
                    Cancel_Button.Visible = True
                    Cancel_Button.Text = "&Nein"


            End Select
            ' Escape stays bound to Cancel_Button for every style.
            CancelButton = Cancel_Button
        End Set
    End Property

    ''' <summary>
    ''' Accept the selected page without checking the buttonstyle.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AcceptPage()
        ' AcceptButton is Nothing in BackCancel and Cancel. A disabled button is not clicked, so
        ' Page_Valid False blocks this call. The cast assumes a Button was assigned.
        If AcceptButton IsNot Nothing Then
            If CType(AcceptButton, Button).Enabled Then
                AcceptButton.PerformClick()
            End If
        End If

    End Sub

    ''' <summary>
    ''' GoToPage overwrites this with the text of each page it shows.
    ''' </summary>
    Public Property Caption() As String
        Get
            Return Caption_Label.Text
        End Get
        Set(ByVal Value As String)
            Caption_Label.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' This indicates if the ok button is enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Page_Valid() As Boolean
        Get
            Return m_Ready
        End Get
        Set(ByVal Value As Boolean)
            m_Ready = Value
            ' In YesNo style this also enables or disables the "Ja" button.
            OK_Button.Enabled = Value
        End Set
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Wiz_Control Is Nothing = False Then
            If m_ButtonsStyle <> ButtonStyles.YesNoCancel Then
                ' WIZ_OK_Finish_Click runs before every forward step as well as before finishing;
                ' returning False keeps the current page.
                If WIZ_OK_Finish_Click() = True Then
                    ' Only the two forward styles advance; every other style closes with OK.
                    If ButtonsVisible = ButtonStyles.BackForwardCancel Or ButtonsVisible = ButtonStyles.ForwardCancel Then
                        WIZ_NextPage_Click()
                    Else
                        DialogResult = DialogResult.OK
                        Me.Close()
                    End If
                End If
            Else
                ' In YesNoCancel the OK button is labelled "Nein".
                DialogResult = Windows.Forms.DialogResult.No
                Me.Close()
            End If
        Else
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub


    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        If Wiz_Control Is Nothing = False Then
            ' Cancel_Button has DialogResult Cancel, so a modal dialog still ends with Cancel when
            ' an override does not call Close, unless the override resets DialogResult.
            WIZ_Aboart_Click()
        Else
            DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub Back_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        If Wiz_Control Is Nothing = False Then
            If m_ButtonsStyle <> ButtonStyles.YesNoCancel Then
                WIZ_PrePage_Click()
            Else
                ' In YesNoCancel the back button is labelled "Ja".
                DialogResult = Windows.Forms.DialogResult.Yes
                Me.Close()
            End If
        Else
            ' Without a wizard, Back closes with Retry so the caller can tell it apart from OK and
            ' Cancel.
            DialogResult = Windows.Forms.DialogResult.Retry
            Me.Close()
        End If
    End Sub

#Region "WIZ - WIZ_Control"

    Private m_WIZ_Control As TabControl

    ''' <summary>
    ''' Set a TabControl to some Page into a wizard.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Wiz_Control() As TabControl
        Get
            Return m_WIZ_Control
        End Get
        Set(ByVal value As TabControl)
            m_WIZ_Control = value
            If value Is Nothing = False Then
                If Me.DesignMode = False Then
                    With m_WIZ_Control
                        .SuspendLayout()
                        .Dock = DockStyle.None
                        ' Sending the tab control to the back lets the docked PanelTop and
                        ' PanelBottom cover its edges, including the tab strip.
                        .SendToBack()
                        .Alignment = TabAlignment.Bottom
                        .Top = PanelTop.Top + PanelTop.Height
                        .Left = 1
                        .Width = PanelTop.Width - 1
                        ' At runtime the height reaches 24 pixels past PanelBottom.Top, so the
                        ' bottom tab strip sits under the bottom panel and is not shown. With the
                        ' default layout this is Top 44 and Height 274 - 44 + 24 = 254.
                        .Height = PanelBottom.Top - .Top + 24
                        .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
                        .ResumeLayout()
                    End With
                Else
                    With m_WIZ_Control
                        .SuspendLayout()
                        .Dock = DockStyle.None
                        .SendToBack()
                        .Alignment = TabAlignment.Bottom
                        .Top = PanelTop.Top + PanelTop.Height
                        .Left = 1
                        .Width = PanelTop.Width - 1
                        ' In the designer the height stops at PanelBottom, so the tab headers stay
                        ' visible for editing pages.
                        .Height = PanelBottom.Top - .Top
                        .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
                        .ResumeLayout()
                    End With
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Start the Wizar. Actually call WIZ_Start(Wiz_Control.Pages(0))
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub WIZ_Start()
        Try
            ' Errors are swallowed, so a missing Wiz_Control or an empty tab collection simply
            ' starts nothing.
            WIZ_Start(Wiz_Control.TabPages.Item(0))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Start the Wizard at the given from the list the given StartPage first. WiZ_GetNextPage can 
    ''' be used for the following pages!
    ''' </summary>
    ''' <param name="StartPage">The page to start at, but must be contained in the WIZ_Control.TabPages collection.</param>
    ''' <remarks></remarks>
    Public Sub WIZ_Start(ByVal StartPage As TabPage)
        GoToPage(StartPage)
    End Sub

    ''' <summary>
    ''' When CanGoBack is false, It is not possible to go back to the previous pages.
    ''' </summary>
    ''' <param name="Page"></param>
    ''' <remarks></remarks>
    Public Sub GoToPage(ByVal Page As TabPage, Optional ByVal CanGoBack As Boolean = True)
        Try
            ' The first page always enters the history, even with CanGoBack False, so Back can
            ' never empty it.
            If Wiz_Handled_Pages.Count = 0 Then
                Wiz_Handled_Pages.Add(Page)
            End If

            If CanGoBack = True Then
                ' Consecutive duplicates are not recorded. With CanGoBack False the page is shown
                ' but left out of the history.
                If Wiz_Handled_Pages(Wiz_Handled_Pages.Count - 1).Equals(Page) = False Then
                    Wiz_Handled_Pages.Add(Page)
                End If
            End If

            Wiz_Control.SelectTab(Page)
            Caption = Page.Text
            Dim Bs As ButtonStyles

            ' Only the first recorded page lacks Back. The last tab gets Finished, which hides
            ' Cancel.
            If Wiz_Handled_Pages.Count = 1 Then
                Bs = ButtonStyles.ForwardCancel
            Else
                If Wiz_Control.TabPages.IndexOf(Page) = Wiz_Control.TabPages.Count - 1 Then
                    Bs = ButtonStyles.Finished
                Else
                    Bs = ButtonStyles.BackForwardCancel
                End If
            End If

            Dim pagevalid As Boolean = True
            ' Style and validity go ByRef, so an override may change both. Page_Valid is applied
            ' before the style.
            WIZ_Buttons_Valid(Page, Bs, pagevalid)
            Page_Valid = pagevalid
            ButtonsVisible = Bs
        Catch ex As Exception
            ' Errors are logged and not rethrown; the page may be selected while the buttons keep
            ' their old state.
            Logging.TraceError(ex)
        End Try

    End Sub


    Private Wiz_Handled_Pages As New ArrayList


    Public Overridable Sub WIZ_NextPage_Click()
        Dim tabind As Object = Wiz_Control.TabPages.IndexOf(Wiz_Control.SelectedTab)
        If tabind < Wiz_Control.TabPages.Count - 1 Then
            Dim Forward As Boolean = True
            Dim nextpage As TabPage = WIZ_GetNextPage(Wiz_Control.SelectedTab, (Wiz_Control.TabPages(tabind + 1)), Forward)
            ' Hidden pages are skipped in tab order, starting from the page WIZ_GetNextPage
            ' returned. The default WIZ_HidePage returns False.
            While WIZ_HidePage(nextpage) = True AndAlso Wiz_Control.TabPages.IndexOf(nextpage) < Wiz_Control.TabPages.Count - 1
                nextpage = Wiz_Control.TabPages(Wiz_Control.TabPages.IndexOf(nextpage) + 1)
            End While
            ' Forward is ByRef in WIZ_GetNextPage; an override that sets it False keeps the next
            ' page out of the Back history.
            GoToPage(nextpage, Forward)
        Else
            ' On the last tab this closes without setting DialogResult.
            Me.Close()
        End If
    End Sub

    Public Overridable Sub WIZ_PrePage_Click()
        Dim lastTabindex = Wiz_Handled_Pages.Count - 1
        ' A page reached with CanGoBack False is never recorded. From such a page, Back returns to
        ' the last recorded page and drops nothing from the history.
        If Wiz_Handled_Pages(lastTabindex).Equals(Wiz_Control.SelectedTab) Then
            ' The current page is removed first, so the entry before it becomes the target;
            ' GoToPage will not add it again because it is now last.
            If lastTabindex > 0 Then
                Wiz_Handled_Pages.RemoveAt(lastTabindex)
                GoToPage(Wiz_Handled_Pages(lastTabindex - 1), True)
            End If
        Else
            GoToPage(Wiz_Handled_Pages(lastTabindex), True)
        End If
    End Sub

    ''' <summary>
    ''' Returning False keeps the dialog on the current page.
    ''' </summary>
    Public Overridable Function WIZ_OK_Finish_Click() As Boolean
        Return True
    End Function

    Public Overridable Sub WIZ_Aboart_Click()
        Me.Close()
    End Sub

    ''' <summary>
    ''' WIZ_HidePage Should be overriden if you don't want to open some pages.
    ''' </summary>
    ''' <param name="Page">The suggested page.</param>
    ''' <returns>If true, the Page will not be used and the wizard will try to open the page to the current Page.</returns>
    ''' <remarks></remarks>
    Public Overridable Function WIZ_HidePage(ByRef Page As TabPage) As Boolean

    End Function

    ''' <summary>
    ''' WIZ_GetNextPage return the Next_Page by default. It is recommended to overwirte this function for some advanced
    ''' page handling. After this function returned the Next_Page or Forward will be used in the GoToPage function.
    ''' </summary>
    ''' <param name="Actual_Page">The active page. Or the page to go from, if the wizard is started at an other page.</param>
    ''' <param name="Next_Page">The default page suggested by the order of the tabpages.</param>
    ''' <returns>Return a page, when you want to give an other page to GoToPage </returns>
    ''' <remarks></remarks>
    Public Overridable Function WIZ_GetNextPage(ByRef Actual_Page As TabPage, ByRef Next_Page As TabPage, ByRef CanGoBack As Boolean) As TabPage
        ' By default the next tab in order is used.
        Return Next_Page
    End Function

#End Region

    ''' <summary>
    ''' Call WIZ_Buttons_Valid for the active page, to update OK_Button.Enabled 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateVaid()
        If Wiz_Control Is Nothing = False Then
            ' The properties are passed ByRef, so VB writes any changes back through their
            ' setters: a new style or validity updates the buttons.
            WIZ_Buttons_Valid(Wiz_Control.SelectedTab, ButtonsVisible, Page_Valid)
        End If
    End Sub

    ''' <summary>
    ''' WIZ_Buttons_Valid can be overriden for some advanced check and may change the Ansicht.
    ''' Valid is True by default and can be reseted after a succesful change. The Buttonstyle should only/also be changed
    ''' when the contet of the page needs global change. ""Page_Valid" can simple be changed.
    ''' </summary>
    ''' <param name="Page">The Actual_Page.</param>
    ''' <param name="VisibleButtons">The buttons that are created by the wizard logic.</param>
    ''' <param name="Valid">Set to true by the wizard setup but may be enabled or disabled.</param>
    ''' <remarks></remarks>
    Public Overridable Sub WIZ_Buttons_Valid(ByRef Page As TabPage, ByRef VisibleButtons As ButtonStyles, ByRef Valid As Boolean)

    End Sub

    ''' <summary>
    ''' The shared Logo replaces the designer image, so it must be set after InitializeComponent.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Logo_PictureBox.Image = Logo
    End Sub

    ''' <summary>
    ''' ExtraButton is hidden by default; the sender passed on is the button itself.
    ''' </summary>
    Public Event ExtraButtonClicked(ByVal sender As Object, ByVal e As EventArgs)

    Private Sub ExtraButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExtraButton.Click
        RaiseEvent ExtraButtonClicked(sender, e)
    End Sub


End Class
