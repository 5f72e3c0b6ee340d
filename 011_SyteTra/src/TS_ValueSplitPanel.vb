' Shows a description label and a value label on either side of a SplitContainer, with the value
' area's panel carrying a background color and an optional icon. Most appearance properties pass
' through to the inner label or panel and raise PropertyChanged, so bindings and the property
' control stay in step. The icon is loaded from a file path first, with a Base64 string as
' fallback, and setting either one reloads it at once. Mouse presses on the labels are forwarded
' as the control's own events, and Clone builds an independent copy property by property.
Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports SyteTra.TS_Color
Imports SyteTra.ImageHelper
Imports SyteTra.Log
Imports System.Xml.Serialization

<DefaultBindingProperty("ValueText")>
Public Class TS_ValueSplitPanel
    Implements ICtrl_PropertyControl
    Implements INotifyPropertyChanged
    Implements ICloneable


    Public Sub New()


        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()


        ' Set after InitializeComponent, because the setter writes to Panel1, which must already
        ' exist; nothing is subscribed to PropertyChanged yet, so no handler sees this
        ' notification.
        ValueBackColor = Color.IndianRed

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub


    ''' <summary>
    ''' Hidden from the designer and editor, and unlike the styling setters it raises no
    ''' PropertyChanged.
    ''' </summary>
    <Category("Label")>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Property LabelText As String
        Get
            Return lblDescription.Text
        End Get
        Set(value As String)
            lblDescription.Text = value
        End Set
    End Property

    <Category("Label")>
    Public Property LabelText_ToCalculate As String = ""


    <Category("Label")>
    Public Property LabelHeight() As Integer
        Get
            ' The label height is counted from the bottom as the space below the splitter: with
            ' Height 100 and SplitterDistance 70 this returns 30.
            Return SplitContainer1.Height - SplitContainer1.SplitterDistance
        End Get
        Set(ByVal value As Integer)
            Try
                ' Setting 30 on a height of 100 gives SplitterDistance 70; a value the
                ' SplitContainer rejects is logged and the old distance stays, yet the
                ' notification below is still raised.
                SplitContainer1.SplitterDistance = SplitContainer1.Height - value
            Catch ex As Exception
                Logging.TraceError("Error set DescriptionHeight", ex)
            End Try

            NotifyPropertyChanged("LabelHeight")
        End Set
    End Property

    <Category("Label")>
    Public Property LabelBackColor() As Color
        Get
            Return lblDescription.BackColor
        End Get
        Set(ByVal value As Color)
            lblDescription.BackColor = value
            NotifyPropertyChanged("LabelBackColor")
        End Set
    End Property

    <Category("Label")>
    Public Property LabelForeColor() As Color
        Get
            Return lblDescription.ForeColor
        End Get
        Set(ByVal value As Color)
            lblDescription.ForeColor = value
            NotifyPropertyChanged("LabelForeColor")
        End Set
    End Property

    <Category("Label")>
    Public Property LabelFont() As Font
        Get
            Return lblDescription.Font
        End Get
        Set(ByVal value As Font)
            lblDescription.Font = value
            NotifyPropertyChanged("LabelFont")
        End Set
    End Property


    ''' <summary>
    ''' XmlIgnore keeps the shown value out of XML serialization, and the setter raises no
    ''' PropertyChanged.
    ''' </summary>
    <Category("Value")>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <XmlIgnore>
    Public Property ValueText As String
        Get
            Return lblValue.Text
        End Get
        Set(value As String)
            lblValue.Text = value
        End Set
    End Property


    <Category("Value")>
    Public Property ValueText_ToCalculate As String = ""

    <Category("Value")>
    Public Property ValueBackColor() As Color
        Get
            Return Panel1.BackColor
        End Get
        Set(ByVal value As Color)
            Panel1.BackColor = value
            NotifyPropertyChanged("ValueBackColor")
        End Set
    End Property

    ''' <summary>
    ''' The inherited Font is redirected to the value label, so it also raises the ValueFont
    ''' notification.
    ''' </summary>
    <Obsolete>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Category("Obsolete")>
    Public Overrides Property Font() As Font
        Get
            Return Me.ValueFont
        End Get
        Set(ByVal value As Font)
            Me.ValueFont = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the same panel color as ValueBackColor but without raising PropertyChanged.
    ''' </summary>
    <Obsolete>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Category("Obsolete")>
    Public Overrides Property BackColor() As Color
        Get
            Return Panel1.BackColor
        End Get
        Set(ByVal value As Color)
            Panel1.BackColor = value

        End Set
    End Property

    ''' <summary>
    ''' Routed to Panel1 because the icon is drawn as that panel's background image.
    ''' </summary>
    Public Overrides Property BackgroundImageLayout As System.Windows.Forms.ImageLayout
        Get
            Return Panel1.BackgroundImageLayout
        End Get
        Set(value As System.Windows.Forms.ImageLayout)
            Panel1.BackgroundImageLayout = value
        End Set
    End Property

    <Category("Value")>
    Public Property ValueForeColor() As Color
        Get
            Return lblValue.ForeColor
        End Get
        Set(ByVal value As Color)
            lblValue.ForeColor = value
            NotifyPropertyChanged("ValueForeColor")
        End Set
    End Property

    <Obsolete>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Category("Obsolete")>
    Public Overrides Property ForeColor() As Color
        Get
            Return Me.ValueForeColor
        End Get
        Set(ByVal value As Color)
            Me.ValueForeColor = value
        End Set
    End Property


    <Category("Value")>
    Public Property ValueFont() As Font
        Get
            Return lblValue.Font
        End Get
        Set(ByVal value As Font)
            lblValue.Font = value
            NotifyPropertyChanged("ValueFont")

        End Set
    End Property


    ''' <summary>
    ''' Only the bottom padding is kept: setting 5 gives Padding(0, 0, 0, 5), so any left, top or
    ''' right padding is reset to 0.
    ''' </summary>
    <Category("Value")>
    Public Property ValuePadding As Integer
        Get
            Return lblValue.Padding.Bottom
        End Get
        Set(value As Integer)
            lblValue.Padding = New Padding(0, 0, 0, value)
            NotifyPropertyChanged("ValuePadding")


        End Set
    End Property

    Private _IconPath As String = "" 'Wird abgespeichert im User Setting
    Private _IconPath_ToCalculate As String = "" 'Wird nicht abgespeichert, enthält den zusammengebauten Pfad
    Private _IconBase64 As String = "" 'Wird abgespeichert im User Setting
    ''' <summary>
    ''' Cleared by the IconPath and IconBase64 setters before reloading, and set once an image has
    ''' been assigned.
    ''' </summary>
    Private _IconLoaded As Boolean = False

    <Category("Icon")>
    <Browsable(False)>
    <XmlIgnore>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Property IconPath() As String
        Get
            Return _IconPath
        End Get
        Set(value As String)
            ' Each assignment reloads at once, so the icon follows the new path without another
            ' call.
            _IconPath = value
            Me._IconLoaded = False
            LoadIcon()
        End Set
    End Property

    <Category("Icon")>
    Public Property IconPath_ToCalculate As String
        Get
            Return _IconPath_ToCalculate
        End Get
        Set(value As String)
            _IconPath_ToCalculate = value
        End Set
    End Property

    <Category("Icon")>
    Public Property IconBase64 As String
        Get
            Return _IconBase64
        End Get
        Set(value As String)
            _IconBase64 = value
            Me._IconLoaded = False
            LoadIcon()
        End Set
    End Property



    ''' <summary>
    ''' The path has priority: an existing file is loaded and the method returns before the Base64
    ''' string is considered. A blank path skips straight to Base64, while a missing file throws
    ''' into the first Catch, is logged only, and then also falls through to Base64. With both empty
    ''' the current background image is left unchanged.
    ''' </summary>
    Private Sub LoadIcon()
        Try

            If _IconPath.Trim() <> "" Then
                If System.IO.File.Exists(_IconPath) Then
                    Dim oldImage As Image = Panel1.BackgroundImage
                    ' An image made by Bitmap.FromFile keeps the file open for as long as the
                    ' image exists.
                    Panel1.BackgroundImage = Bitmap.FromFile(_IconPath)
                    ' The old image is disposed only after the new one is assigned and only if it
                    ' is a different object, so the panel never holds a disposed image.
                    If oldImage IsNot Nothing AndAlso oldImage IsNot Panel1.BackgroundImage Then oldImage.Dispose()
                    _IconLoaded = True
                    Return
                Else
                    Throw New System.IO.FileNotFoundException("File not found", _IconPath)
                End If

            End If

        Catch ex As Exception
            Logging.TraceError("Fehler", "Fehler Load Icon", ex, TraceMessage.DisplayTypes.Log_Only)
        End Try
        Try

            ' The null check comes first because Trim on Nothing would throw.
            If _IconBase64 IsNot Nothing Then
                If _IconBase64.Trim() <> "" Then

                    Dim oldImage As Image = Panel1.BackgroundImage
                    ' Same replace-then-dispose order as the file branch; a string that cannot be
                    ' decoded is logged and leaves the previous image in place.
                    Panel1.BackgroundImage = GetImageFromBase64String(_IconBase64)
                    If oldImage IsNot Nothing AndAlso oldImage IsNot Panel1.BackgroundImage Then oldImage.Dispose()

                    _IconLoaded = True
                End If

            End If
        Catch ex As Exception
            Logging.TraceError("Fehler", "Fehler Load Icon", ex, TraceMessage.DisplayTypes.Log_Only)
        End Try


    End Sub


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Shared by the styling setters so bindings learn which property changed by name.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))

    End Sub


    ''' <summary>
    ''' Gibt ein PropertyGrid zurück - welches man Beispielsweise aufs Foruular in Design Mode Packen kann
    ''' </summary>
    Public Function GetPropertyControl() As System.Windows.Forms.Control Implements ICtrl_PropertyControl.GetPropertyControl

        ' Each call returns a new editor tied to this instance rather than reusing one.
        Return New TS_ValueSplitPanel_PropertyControl(Me)
    End Function

    ''' <summary>
    ''' Workarround for EqualTo interface
    ''' </summary>
    Private Sub UserCtrl_MouseDown(sender As Object, e As MouseEventArgs) Handles lblValue.MouseDown, lblDescription.MouseDown
        ' Clicks on the labels would otherwise reach only the labels; note that e holds
        ' coordinates relative to the label that was clicked, not to this control.
        MyBase.OnMouseDown(e)
    End Sub

    Private Sub UserCtrl_MouseUp(sender As Object, e As MouseEventArgs) Handles lblDescription.MouseUp, lblValue.MouseUp
        ' Same forwarding as MouseDown, so a press and release on the labels arrive as a matching
        ' pair.
        MyBase.OnMouseUp(e)
    End Sub

    ''' <summary>
    ''' Initializers run in the order written: Size comes before LabelHeight because LabelHeight is
    ''' converted using the split container's current height. IconBase64 is assigned before
    ''' IconPath, and both setters call LoadIcon, so the copy first shows the Base64 icon and then
    ''' the file icon if the path exists, matching the path-first rule.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone

        ' A new tile with its own labels, panel and split container, set up like this one.
        Return New TS_ValueSplitPanel With {.Size = Size, .LabelText = LabelText, .LabelText_ToCalculate = LabelText_ToCalculate,
            .LabelBackColor = LabelBackColor, .LabelForeColor = LabelForeColor, .LabelFont = LabelFont, .LabelHeight = LabelHeight,
            .ValueText = ValueText, .ValueText_ToCalculate = ValueText_ToCalculate, .ValueBackColor = ValueBackColor,
            .ValueForeColor = ValueForeColor, .ValueFont = ValueFont, .ValuePadding = ValuePadding,
            .BackgroundImageLayout = BackgroundImageLayout, .IconPath_ToCalculate = IconPath_ToCalculate, .IconBase64 = IconBase64, .IconPath = IconPath}
    End Function
End Class
