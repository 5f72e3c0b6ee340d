' A text box that can sit on a BindingSource, with extras: its background colour is swapped when
' ReadOnly changes, a typed seconds value can be shown as hours:minutes:seconds, and a grey
' caption label is shown while the box is empty. When the Text binding's BindingSource is
' captured, each change of the current row and each edit compares Text with the row's original
' field value and colours the box. It also copies MaxLength from a bound string column.
Imports System.ComponentModel

<DefaultBindingProperty("Text")> _
Public Class TS_TextBox
    Inherits System.Windows.Forms.TextBox


    ''' <summary>
    ''' Captured in OnBindingContextChanged from the Text binding; because it is WithEvents,
    ''' assigning it hooks CurrentChanged to CheckChanges.
    ''' </summary>
    Private WithEvents BindingSource As BindingSource

    ''' <summary>
    ''' Starts as Color.Empty, which ReadOnly's setter treats as "no colour saved yet" and so leaves
    ''' BackColor alone.
    ''' </summary>
    Private _EnabledColor As New Drawing.Color
    Private _DisabledColor As Drawing.Color = System.Drawing.Color.LightGray

    Public Property DisabledColor() As Drawing.Color
        Get
            Return _DisabledColor
        End Get
        Set(ByVal value As Drawing.Color)
            _DisabledColor = value
        End Set
    End Property


    ''' <summary>
    ''' wenn readonly dann Farbewsonst speichern beim Abschalten
    ''' </summary>
    Public Shadows Property [ReadOnly]() As Boolean
        Get
            Return MyBase.ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            'from->to readonly
            If Value Then
                'speichern der Farbe nur , wenn readonly geschaltet wird
                If Not MyBase.ReadOnly Then
                    _EnabledColor = MyBase.BackColor
                End If
                BackColor = _DisabledColor
            Else
                If _EnabledColor <> Nothing Then
                    BackColor = _EnabledColor
                End If
            End If
            MyBase.ReadOnly = Value

        End Set
    End Property
    Public Enum SpecialFormats
        No
        SecondToDate
    End Enum


    <DefaultValue(TS_TextBox.SpecialFormats.No)> Public Property SpecialFormat() As SpecialFormats = SpecialFormats.No

    ''' <summary>
    ''' Sonderformat: Zeit von Sekunden in Stunden umwandeln
    ''' </summary>
    Public Overrides Property [Text]() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)

            If SpecialFormat = SpecialFormats.SecondToDate Then
                If Value <> "" Then
                    ' Val reads the leading number and CInt rounds it. 3725 gives "1:02:05", and
                    ' 90000 gives TimeSpan text "1.01:00:00", whose last six characters give
                    ' "25:00:00", because the hour count comes from TotalHours and not the
                    ' day-wrapped field. The getter returns this formatted text, not the seconds.
                    Dim Tds1 As New TimeSpan(0, 0, CInt(Val(Value)))
                    MyBase.Text = Fix(Tds1.TotalHours) & Microsoft.VisualBasic.Right(Tds1.ToString, 6)
                Else
                    MyBase.Text = ""
                End If
            Else
                MyBase.Text = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' max length erlauben
    ''' </summary>
    Public Overrides Property MaxLength() As Integer
        Get
            Return MyBase.MaxLength
        End Get

        Set(ByVal value As Integer)
            MyBase.MaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' Binding erkennen Datasource=Bindingsource
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnBindingContextChanged(ByVal e As System.EventArgs)
        Try
            'aufhängen der changed function -> change ausführen
            MyBase.OnBindingContextChanged(e)

            'bindingsource aufheben
            For Each dataBinding As Binding In Me.DataBindings
                'bindingsource festhalten
                If dataBinding.PropertyName = "Text" Then
                    'binding an bindingsource anhängen um benachrichtigung zu bekommen, durch bindingsource werden alle controls automatisch aktualisiert
                    Try
                        ' CType throws when the source is not a BindingSource; the error is logged
                        ' and the field keeps its earlier value.
                        BindingSource = CType(dataBinding.DataSource, BindingSource)
                    Catch ex As Exception
                        Logging.TraceInformation("DataSource ist keine BindingSource", ex)
                        'tablecontrol oder listcontrol sind nicht an bindingsource gebunden
                        'sondern an einen anderen binding
                    End Try
                End If
            Next
        Catch ex As Exception
            Logging.TraceWarning("", ex, Log.TraceMessage.DisplayTypes.Log_Only)
        End Try

    End Sub

    Protected Overrides Sub OnParentBindingContextChanged(ByVal e As System.EventArgs)
        MyBase.OnParentBindingContextChanged(e)
    End Sub

    Public Overrides Property BindingContext() As System.Windows.Forms.BindingContext
        Get
            Return MyBase.BindingContext
        End Get
        Set(ByVal value As System.Windows.Forms.BindingContext)
            MyBase.BindingContext = value
        End Set
    End Property

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)

        MyBase.OnValidating(e)

    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        MyBase.OnTextChanged(e)

        'change Backgroundcaption
        OnTextChanged_CheckBackgroundCaption()

        'Prüfen Eigenschaften der Database
        If Me.DataBindings.Count > 0 Then
            For Each dataBinding As Binding In Me.DataBindings
                If dataBinding.PropertyName = "Text" Then
                    ' Only bindings to a BindingSource whose current item is a DataRowView are
                    ' checked. CheckChanges reads the field captured in OnBindingContextChanged,
                    ' not BSrc.
                    Dim BSrc As BindingSource = TryCast(dataBinding.DataSource, BindingSource)
                    If BSrc Is Nothing Then Continue For

                    Dim Ds As Object = BSrc.DataSource
                    Dim BsCurrent As Object = BSrc.Current
                    If BsCurrent IsNot Nothing Then
                        If TypeOf BsCurrent Is Data.DataRowView Then
                            Try
                                CheckChanges()
                                Dim Dt As Data.DataTable = BsCurrent.row.Table
                                Dim DcTest As Data.DataColumn = Dt.Columns.Item(dataBinding.BindingMemberInfo.BindingField)
                                If DcTest IsNot Nothing Then
                                    If DcTest.DataType.Name = "String" Then
                                        ' A DataColumn MaxLength of -1 means no limit, so only a
                                        ' positive limit on a String column is copied; any error
                                        ' in this lookup is swallowed.
                                        If DcTest.MaxLength > 0 Then
                                            MaxLength = DcTest.MaxLength
                                        End If
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Changes prüfen und Farbe anpassen
    ''' </summary>
    Private Sub CheckChanges()
        Try
            'Not Readonly
            If Not MyBase.ReadOnly Then
                ' Current is late-bound to its Row. If no BindingSource was captured, this access
                ' throws and the catch leaves the colour unchanged.
                Dim Obj As Object = BindingSource.Current
                If Obj IsNot Nothing Then
                    'enabled
                    Me.Enabled = True

                    Dim Dr As Data.DataRow = Obj.Row
                    Dim Value As Object = Nothing
                    'benötigtes Fied suchen
                    Dim B As Binding = Me.DataBindings.Item("Text")
                    If B IsNot Nothing Then
                        ' A detached row has no Original version, so its current value is used.
                        ' For other rows, the comparison is against the value as it was loaded or
                        ' last accepted.
                        If Dr.RowState = Data.DataRowState.Detached Then
                            Value = Dr.Item(Me.DataBindings("Text").BindingMemberInfo.BindingField)
                        Else
                            Value = Dr.Item(Me.DataBindings("Text").BindingMemberInfo.BindingField, Data.DataRowVersion.Original)
                        End If
                    End If
                    ' Value stays Nothing only when there is no Text binding, which disables the
                    ' box. A DBNull field gives an empty string, so an empty box over a null field
                    ' counts as unchanged, while "abd" over an original "abc" turns the box aqua.
                    If Value IsNot Nothing Then
                        'changed
                        If Me.Text <> Value.ToString Then
                            'modifiy
                            MyBase.BackColor = Drawing.Color.Aqua
                        Else
                            'normal
                            If MyBase.ReadOnly Then    'wenn readonly
                                MyBase.BackColor = _DisabledColor
                            Else
                                MyBase.BackColor = Drawing.Color.White
                            End If
                        End If
                    Else
                        'disable refundant
                        Me.Enabled = False
                    End If

                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Re-colours the box whenever the BindingSource moves to another row.
    ''' </summary>
    Private Sub BindingSource_CurrentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BindingSource.CurrentChanged
        CheckChanges()

    End Sub

#Region " Caption"



    Private WithEvents CaptionLabel As Label

    <DefaultValue("")> Public Property Caption() As String
        Get
            Return Me._Caption
        End Get
        Set(ByVal value As String)
            Me._Caption = value

            ' The label is created once, on the first non-empty caption, and added as a child of
            ' the text box itself. Setting the caption back to "" later leaves the label in place
            ' with empty text.
            If value <> "" And Me.CaptionLabel Is Nothing Then
                'Default erstellen
                CaptionLabel = New Label
                'Backgroundlabel
                CaptionLabel.AutoSize = False
                CaptionLabel.BackColor = Drawing.Color.Transparent
                CaptionLabel.ForeColor = Drawing.Color.Gray
                Me.SetCaptionLabel()
                'einhängen
                If Me.Parent IsNot Nothing Then
                    Me.Controls.Add(Me.CaptionLabel)
                    CaptionLabel.BringToFront()
                Else
                    Me.Controls.Add(Me.CaptionLabel)
                    CaptionLabel.BringToFront()
                End If
            End If
            ' The label text follows Caption on every set once the label exists.
            If CaptionLabel IsNot Nothing Then
                Me.CaptionLabel.Text = Me._Caption
            End If
        End Set
    End Property
    Private _Caption As String = ""

    Private Sub OnTextChanged_CheckBackgroundCaption()

        If Me.CaptionLabel IsNot Nothing Then
            ' The caption works as a placeholder: it is shown only while Text is empty.
            If Me.Text = "" Then
                Me.CaptionLabel.Visible = True
            Else
                Me.CaptionLabel.Visible = False
            End If
        End If
    End Sub
    Private Sub CaptionLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CaptionLabel.Click
        CaptionLabel.Focus()
        SetCaptionLabel()
        ' A click on the label is passed on as focus to the text box so that typing goes into it.
        Me.Focus()
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)
        SetCaptionLabel()
    End Sub


    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        MyBase.OnLeave(e)
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)
        SetCaptionLabel()
    End Sub

    Protected Overrides Sub OnBorderStyleChanged(ByVal e As System.EventArgs)
        MyBase.OnBorderStyleChanged(e)
        SetCaptionLabel()
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(pevent)

    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        SetCaptionLabel()

    End Sub
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
        SetCaptionLabel()

    End Sub

    Private Sub SetCaptionLabel()
        If CaptionLabel IsNot Nothing Then
            With CaptionLabel
                'align left wegen Labels
                .TextAlign = System.Drawing.ContentAlignment.TopLeft
                .Dock = DockStyle.None

                ' With a Fixed3D border on a 100x20 box, the label is placed at Top 2 and Left 7,
                ' with Height 16 and Width 91; with any other border style, the margin is 0.
                Dim Margin As Integer = 0
                If Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D Then
                    Margin = 2
                End If
                .Top = Margin
                .Height = Me.Height - .Top - Margin
                .Left = Margin + 5
                .Width = Me.Width - .Left - Margin
                .Font = Me.Font
                ' Visibility is rechecked on every layout, so the label stays hidden while text is
                ' present even after a resize or font change.
                .Visible = String.IsNullOrEmpty(Me.Text)
            End With

        End If
    End Sub

#End Region
End Class
