' Planner data objects that bind to tree nodes. Appointment holds one task's times, owners and
' display colors, and turns its times into half-hour slots for the grid. Person and PersonGroup
' model staff and teams, and a group lists both persons and nested groups as its child nodes. Each
' class exposes DB_Key as the XML element "ID", supplies no property control, and in its
' constructor forbids deleting, copy/paste and reordering in the tree.
Imports SyteTra.Tree

Namespace PL

    ''' <summary>
    ''' Ein Termin/Aufgabe des Mitarbeiters
    ''' </summary>
    Public Class Appointment
        Inherits SyteTra.Tree.BindObjectToTreeNode


        ''' <summary>
        ''' Wer ist verantwortlich
        ''' </summary>
        Private _Personal_Key As String
        ''' <summary>
        ''' Wer hat es erstellt
        ''' </summary>
        Private _CreatedBy_Key As String
        ''' <summary>
        ''' wer hat es zuletzt geändert
        ''' </summary>
        Private _ChangedBy_Key As String
        Private _Information As String
        Private _StartDate As Date
        Private _EndDate As Date

        ''' <summary>
        ''' Ob Sichtbar bzw. Greifbar , True= auf der oberfläche sichtbar und greifbar
        ''' </summary>
        Private _ShowInPlaner As Boolean

        ''' <summary>
        ''' Fertig
        ''' </summary>
        Private _Finished As Boolean
        ''' <summary>
        ''' Privater Termin, nur sichtbar für Ersteller und Beteiligter, auch wenn freigegeben
        ''' </summary>
        Private _Private As Boolean


        ''' <summary>
        ''' Defaults to the today icon. Image1 returns this same field, so replacing Image also
        ''' changes the tree icon.
        ''' </summary>
        Private _Image As Image = My.Resources.icon_16x16_heute

        ''' <summary>
        ''' Serialized as the XML element "ID" and shown in property grids; the value itself is
        ''' stored by the base class.
        ''' </summary>
        <Xml.Serialization.XmlElement("ID")>
        <ComponentModel.Browsable(True)>
        Public Overrides Property DB_Key As String
            Get
                Return MyBase.DB_Key
            End Get
            Set(value As String)
                MyBase.DB_Key = value
            End Set
        End Property

        ''' <summary>
        ''' Declares its own Name that forwards to the base Name, so reads and writes reach the same
        ''' storage.
        ''' </summary>
        Public Property Name As String
            Get
                Return MyBase.Name
            End Get
            Set(value As String)
                MyBase.Name = value
            End Set
        End Property

        ''' <summary>
        ''' No editor control is supplied for this node.
        ''' </summary>
        Public Overrides Function CreatePropertyControl() As Control
            Return Nothing
        End Function
        Public Property Personal_Key As String
            Get
                Return _Personal_Key
            End Get
            Set(value As String)
                _Personal_Key = value
            End Set
        End Property

        Public Property CreatedBy_Key As String
            Get
                Return _CreatedBy_Key
            End Get
            Set(value As String)
                _CreatedBy_Key = value
            End Set
        End Property

        Public Property ChangedBy_Key As String
            Get
                Return _ChangedBy_Key
            End Get
            Set(value As String)
                _ChangedBy_Key = value
            End Set
        End Property

        Public Property Information As String
            Get
                Return _Information
            End Get
            Set(value As String)
                _Information = value
            End Set
        End Property

        Public Property StartDate As Date
            Get
                Return _StartDate
            End Get
            Set(value As Date)
                _StartDate = value

            End Set
        End Property

        Public Property EndDate As Date
            Get
                Return _EndDate
            End Get
            Set(value As Date)
                _EndDate = value
            End Set
        End Property

        ''' <summary>
        ''' Length in half-hour slots from TerminStart to the end time of day, at least 1 and capped
        ''' so that start plus length does not pass slot 47. E.g. 09:45 to 11:10 gives 22.33 minus
        ''' 19, i.e. 3. An end before the start, such as 08:00 to 07:00, gives -2 and becomes 47-16
        ''' = 31, which runs to the last slot. Only the time of EndDate counts, not its date, and
        ''' the setter ignores its value.
        ''' </summary>
        Public Property DURATION As Integer
            Get
                Dim Dur As Integer = Int((TimeValue(EndDate).Hour + TimeValue(EndDate).Minute / 60) * 2 - TerminStart)
                ' E.g. 09:45 to 09:55 gives 0.83, which floors to 0, so one slot is still shown.
                If Dur = 0 Then Dur = 1
                If Dur < 0 Or TerminStart + Dur > 47 Then Dur = 47 - TerminStart

                Return Dur
            End Get
            Set(value As Integer)

            End Set
        End Property



        ''' <summary>
        ''' Index of the half-hour slot where the start falls, 0 to 47: hours plus minutes/60,
        ''' doubled and floored, so 09:45 gives 19.5, i.e. 19. The date part is ignored and the
        ''' setter discards its value, so the slot always follows StartDate.
        ''' </summary>
        Public Property TerminStart As Integer
            Get
                Dim ss As Integer
                ss = Int((TimeValue(StartDate).Hour + TimeValue(StartDate).Minute / 60) * 2)

                Return ss
            End Get
            Set(value As Integer)

            End Set
        End Property

        Public Property ShowInPlaner As Boolean
            Get
                Return _ShowInPlaner
            End Get
            Set(value As Boolean)
                _ShowInPlaner = value
            End Set
        End Property

        ''' <summary>
        ''' Anzeigen im Plan nur als Label
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ShowOnlyAsIcon As Boolean

        Public Property Finished As Boolean
            Get
                Return _Finished
            End Get
            Set(value As Boolean)
                _Finished = value
            End Set
        End Property

        Public Property [Private] As Boolean
            Get
                Return _Private
            End Get
            Set(value As Boolean)
                _Private = value
            End Set
        End Property
        ''' <summary>
        ''' Not serialized to XML; the image lives only in memory.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property Image As Image
            Get
                Return _Image
            End Get
            Set(value As Image)
                _Image = value
            End Set
        End Property
        ''' <summary>
        ''' Background defaults to white and the priority color to blue until they are set.
        ''' </summary>
        Private _BackColor As Color = Color.White
        Public Property BackColor As Color
            Get
                Return _BackColor
            End Get
            Set(value As Color)
                _BackColor = value
            End Set
        End Property
        Private _PrioColor As Color = Color.Blue
        Public Property PrioColor As Color
            Get
                Return _PrioColor
            End Get
            Set(value As Color)
                _PrioColor = value
            End Set
        End Property

        Public Overrides ReadOnly Property Image1 As Image
            Get
                Return _Image
            End Get
        End Property
        Public Overrides Function GetSubNodeClasses() As List(Of NodeBindable_ObjectList)

        End Function


        ''' <summary>
        ''' Appointments cannot be deleted, copied, pasted or reordered through the tree.
        ''' </summary>
        Public Sub New()
            MyBase.Allow_Delete = False
            MyBase.Allow_CopyPaste = False
            MyBase.Allow_ReOrder = False
        End Sub

    End Class


#Region "Personal Base"
    ''' <summary>
    ''' A staff member bound to a tree node, with a link to a data row (TabelName, DataObject,
    ''' ConnectionId), a selection flag, a color and an optional image. Disposing only drops the
    ''' DataObject reference.
    ''' </summary>
    Public Class Person
        Inherits SyteTra.Tree.BindObjectToTreeNode
        Implements IDisposable


#Region "Deklarationen"
        Private _TabelName As String = ""
        Private _DataObject As Object
        Private _ConnectionId As Integer
        Private _IsSelected As Boolean
#End Region

#Region "Properties"

        <Xml.Serialization.XmlElement("ID")>
        <ComponentModel.Browsable(True)>
        Public Overrides Property DB_Key As String
            Get
                Return MyBase.DB_Key
            End Get
            Set(value As String)
                MyBase.DB_Key = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return MyBase.Name
            End Get
            Set(value As String)
                MyBase.Name = value
            End Set
        End Property

        ''' <summary>
        ''' Kurzzeichen, das die Teamansicht in der Namensspalte zeigt
        ''' </summary>
        Public Property Matchcode As String

        Public Property TabelName As String
            Get
                Return _TabelName
            End Get
            Set(value As String)
                _TabelName = value
            End Set
        End Property

        Public Property DataObject As Object
            Get
                Return _DataObject
            End Get
            Set(value As Object)
                _DataObject = value
            End Set
        End Property

        Public Property ConnectionId As Integer
            Get
                Return _ConnectionId
            End Get
            Set(value As Integer)
                _ConnectionId = value
            End Set
        End Property

        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
            End Set
        End Property
        Public Overrides Function CreatePropertyControl() As Control
            Return Nothing
        End Function

        ''' <summary>
        ''' Nothing until set, in which case Image1 supplies the default icon.
        ''' </summary>
        Private _Image As Image
        <Xml.Serialization.XmlIgnore>
        Public Property Image As Image
            Get
                Return _Image
            End Get
            Set(value As Image)
                _Image = value
            End Set
        End Property
        Private _Color As Color = Color.White
        Public Property Color As Color
            Get
                Return _Color
            End Get
            Set(value As Color)
                _Color = value
            End Set
        End Property

        ''' <summary>
        ''' Falls back to the built-in employee icon while no image is set, so the tree node always
        ''' has an icon.
        ''' </summary>
        Public Overrides ReadOnly Property Image1 As Image
            Get
                If _Image Is Nothing Then
                    Return My.Resources.icon_16x16_mitarbeiter
                Else

                    Return _Image
                End If

            End Get
        End Property
        Public Overrides Function GetSubNodeClasses() As List(Of NodeBindable_ObjectList)

        End Function

#End Region


        Sub New()
            MyBase.Allow_Delete = False
            MyBase.Allow_CopyPaste = False
            MyBase.Allow_ReOrder = False
        End Sub


        Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Only the first call clears the DataObject reference. The flag is set afterwards, so
            ' repeat calls do nothing; the disposing argument is not consulted.
            If Not Me.disposedValue Then
                _DataObject = Nothing
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Diese Funktion wird von Visual Basic hinzugefügt, um die Objekte richtig entsorgen zu können.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Entsorgen Sie hier den Code nicht, fügen Sie diesen Code in die Dispose(disposing) Methode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
    ''' <summary>
    ''' A team whose Persons and nested PersonGroups appear as two child lists under its tree node,
    ''' so teams can nest inside teams.
    ''' </summary>
    Public Class PersonGroup
        Inherits SyteTra.Tree.BindObjectToTreeNode

        <Xml.Serialization.XmlElement("ID")>
        <ComponentModel.Browsable(True)>
        Public Overrides Property DB_Key As String
            Get
                Return MyBase.DB_Key
            End Get
            Set(value As String)
                MyBase.DB_Key = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return MyBase.Name
            End Get
            Set(value As String)
                MyBase.Name = value
            End Set
        End Property

        Public Overrides Function CreatePropertyControl() As Control
            Return Nothing
        End Function

        Private _Image As Image
        <Xml.Serialization.XmlIgnore>
        Public Property Image As Image
            Get
                Return _Image
            End Get
            Set(value As Image)
                _Image = value
            End Set
        End Property

        Private _Color As Color = Color.White
        Public Property Color As Color
            Get
                Return _Color
            End Get
            Set(value As Color)
                _Color = value
            End Set
        End Property

        ''' <summary>
        ''' Both lists start empty, so members can be added to a new group directly.
        ''' </summary>
        Private _Persons As New List(Of Person)
        Public Property Persons As List(Of Person)
            Get
                Return _Persons
            End Get
            Set(value As List(Of Person))
                _Persons = value
            End Set
        End Property
        Private _PersonGroups As New List(Of PersonGroup)
        Public Property PersonGroups As List(Of PersonGroup)
            Get
                Return _PersonGroups
            End Get
            Set(value As List(Of PersonGroup))
                _PersonGroups = value
            End Set
        End Property


        ''' <summary>
        ''' Falls back to the team icon when no image is set.
        ''' </summary>
        Public Overrides ReadOnly Property Image1 As Image
            Get
                If _Image Is Nothing Then
                    Return My.Resources.icon_16x16_personal
                Else
                    Return _Image
                End If

            End Get
        End Property
        ''' <summary>
        ''' Built anew on each call from the current list properties, so a list assigned later is
        ''' the one the tree receives. Both entries use the linked-item icon and are labelled
        ''' "Person" and "Teams".
        ''' </summary>
        Public Overrides Function GetSubNodeClasses() As List(Of NodeBindable_ObjectList)
            Return New List(Of NodeBindable_ObjectList) From {New NodeBindable_ObjectList(Persons, "Person", My.Resources.LA_Linked),
             New NodeBindable_ObjectList(PersonGroups, "Teams", My.Resources.LA_Linked)}
        End Function

        Sub New()
            MyBase.Allow_Delete = False
            MyBase.Allow_CopyPaste = False
            MyBase.Allow_ReOrder = False

        End Sub

    End Class

#End Region

End Namespace
