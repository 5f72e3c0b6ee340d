' A user picks a dock style from a combo box and toggles four picture boxes that stand for anchor
' edges, and the control exposes both choices as bindable properties. Anchor state lives only in
' the boxes' back colors: a click flips a box's color, reading AnchorStyles rebuilds the flags
' from the colors, and setting it repaints the boxes. The constructor fills the combo box from the
' DockStyle enum. A dock selection change or an anchor click raises PropertyChanged so bindings
' pick up the new value.
Imports System.ComponentModel
Imports SyteTra.Code

<ToolboxItem(False)> <DefaultBindingPropertyAttribute("AnchorStyles")> _
Public Class DockAnchorStyleControl
    Implements INotifyPropertyChanged

    Private _Dock As DockStyle
    Private _Anchor As AnchorStyles
    ''' <summary>
    ''' These two colors are the only record of whether an edge is anchored.
    ''' </summary>
    Private _ColorDisabled As Color = Color.WhiteSmoke
    Private _ColorEnabled As Color = Color.DarkGray
#Region " Properties "


    Public Property AnchorStyles As AnchorStyles
        Get
            ' The getter rebuilds the flags from the box colors, so it reflects clicks made since
            ' the last set.
            GetAnchorStyles()
            Return _Anchor
        End Get
        Set(ByVal value As AnchorStyles)
            SetAnchorPics(value)
            _Anchor = value
        End Set
    End Property

    Public Property DockStyle As DockStyle
        Get
            Return _Dock
        End Get
        Set(ByVal value As DockStyle)
            Try
                ' Any error while selecting the matching combo item is swallowed, so _Dock is
                ' still stored.
                cboDock.SelectedValue = Val(value)

            Catch ex As Exception
            End Try
            

            _Dock = value
        End Set
    End Property

    Private Sub cboDock_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDock.SelectedValueChanged
        Try

            ' Goes through the DockStyle setter, which writes the selection back to the combo box;
            ' a failed conversion is ignored and the notification below still fires.
            Me.DockStyle = Val(cboDock.Text)

        Catch ex As Exception
        End Try
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DockStyle"))
    End Sub

#End Region

#Region " Buttons "

    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picTop.Click, PicLeft.Click, PicRight.Click, PicBottom.Click
        ' A box in any color other than _ColorDisabled becomes disabled.
        If sender.backcolor = _ColorDisabled Then
            sender.backcolor = _ColorEnabled
        Else
            sender.backcolor = _ColorDisabled
        End If
        GetAnchorStyles()
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("AnchorStyles"))
    End Sub


#End Region

#Region " Methods "


    ''' <summary>
    ''' An edge counts only when its box color equals _ColorEnabled exactly; with Top and Left
    ''' enabled the result is Top Or Left.
    ''' </summary>
    Private Function GetAnchorStyles() As AnchorStyles
        _Anchor = AnchorStyles.None
        If PicBottom.BackColor = _ColorEnabled Then _Anchor = _Anchor Or AnchorStyles.Bottom
        If picTop.BackColor = _ColorEnabled Then _Anchor = _Anchor Or AnchorStyles.Top
        If PicLeft.BackColor = _ColorEnabled Then _Anchor = _Anchor Or AnchorStyles.Left
        If PicRight.BackColor = _ColorEnabled Then _Anchor = _Anchor Or AnchorStyles.Right
    End Function
    Private Sub SetAnchorPics(ByVal AnchorStyles As AnchorStyles)
        If AnchorStyles And AnchorStyles.None Then
            PicBottom.BackColor = _ColorDisabled
            picTop.BackColor = _ColorDisabled
            PicLeft.BackColor = _ColorDisabled
            PicRight.BackColor = _ColorDisabled

        End If
        ' Each edge is tested on its own, so Top Or Bottom paints those two boxes enabled and Left
        ' and Right disabled.
        If AnchorStyles And AnchorStyles.Bottom Then
            PicBottom.BackColor = _ColorEnabled
        Else
            PicBottom.BackColor = _ColorDisabled
        End If
        If AnchorStyles And AnchorStyles.Top Then
            picTop.BackColor = _ColorEnabled
        Else
            picTop.BackColor = _ColorDisabled
        End If
        If AnchorStyles And AnchorStyles.Left Then
            PicLeft.BackColor = _ColorEnabled
        Else
            PicLeft.BackColor = _ColorDisabled
        End If
        If AnchorStyles And AnchorStyles.Right Then
            PicRight.BackColor = _ColorEnabled
        Else
            PicRight.BackColor = _ColorDisabled
        End If
    End Sub
#End Region

#Region " Events "

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#End Region

#Region " Initialize "
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Loads the DockStyle enum members into the combo box as its items.
        TS_CodeDom.BindEnumToListControl(GetType(DockStyle), Me.cboDock)

    End Sub

#End Region

End Class
