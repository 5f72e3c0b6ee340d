''' <summary>
''' Describes one popup: title and body text, the control it is tied to, extra linked data, a form
''' type and the modes that open it. Changing Titel or BodyText raises PropertyChanged, which a
''' shown PopUpForm uses to resize and repaint. Setting LinkedData raises LinkedDataChanged. Show
''' hands the object to PopUpManager.
''' </summary>
Public Class PopupInfo

    Private _Titel As String
    Private _BodyText As String
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    <Flags()> Public Enum PopupModes
        ''' <summary>
        ''' Flag values combine with Or; the default enables both hover and click.
        ''' </summary>
        OnMouseHover = 1
        OnMouseClick = 2
    End Enum

    Public PopupForm As Type
    Public Property PopupMode As PopupModes = PopupModes.OnMouseHover Or PopupModes.OnMouseClick
    Public Property NearToControl As Boolean = False

    Public Property Titel As String
        Get
            Return _Titel
        End Get
        Set(ByVal value As String)
            _Titel = value
            ' Raised on every assignment, even when the value is unchanged.
            RaiseEvent PropertyChanged(Me, New EventArgs)
        End Set
    End Property
    Public Property BodyText As String
        Get
            Return _BodyText
        End Get
        Set(ByVal value As String)
            _BodyText = value
            RaiseEvent PropertyChanged(Me, New EventArgs)
        End Set
    End Property

    Private _LinkedControl As Control

    Public Event LinkedDataChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Property LinkedControl As Control
        Get
            Return _LinkedControl
        End Get
        Set(value As Control)
            ' Raises no event, so a form already shown keeps the control it captured in Show.
            _LinkedControl = value
        End Set
    End Property

    Private _LinkedData As Object

    Public Property LinkedData As Object
        Get
            Return _LinkedData
        End Get
        Set(ByVal value As Object)
            _LinkedData = value
            Logging.TraceInformation("LinkedData LinkedDataChanged")
            ' Raised on every assignment, after the trace message is logged.
            RaiseEvent LinkedDataChanged(Me, New EventArgs)
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal Titel As String, ByVal BodyText As String)
        ' The constructors write the backing fields directly, so no PropertyChanged is raised
        ' during construction.
        _Titel = Titel
        _BodyText = BodyText
    End Sub

    Public Sub New(ByVal Titel As String, ByVal BodyText As String, ByVal PopupForm As Type, ByVal PopupMode As PopupModes, ByVal NearToControl As Boolean)
        _Titel = Titel
        _BodyText = BodyText
        Me.PopupForm = PopupForm
        Me.PopupMode = PopupMode
        Me.NearToControl = NearToControl
    End Sub

    Public Sub Show(ByVal Location As Point, Optional ByVal IsPinned As Boolean = False)
        ' IsPinned defaults to False and is passed to PopUpManager.ShowPopupForm together with
        ' this info.
        PopUpManager.ShowPopupForm(Me, Location, IsPinned)
    End Sub

    Private Sub PopupInfo_LinkedDataChanged(sender As Object, e As EventArgs) Handles Me.LinkedDataChanged

    End Sub
End Class
