Imports SyteTra.Tree
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace WF.Server.USERS

    Public Class User
        Public AgentID As String = ""
        Public Name As String = ""
        Public SIPAddress As String = ""
        Public Allow_CallPopUp As Boolean = True
        Public Rights As New List(Of Permissions.UserRight)

        ''' <summary>The access flags (CCPermission.AuthAccessRight) the agent has on a right; 0 for none.</summary>
        Public Function Permission(ByVal Right As Permissions.Rights) As Integer
            Dim R = Rights.FirstOrDefault(Function(x) x.Right = Right)
            If R Is Nothing Then Return 0
            Return R.Access
        End Function
    End Class

    ''' <summary>The agent's own settings: edited in the settings dialog and saved at the server.</summary>
    <Serializable()>
    Public Class UserSetting
        Inherits BindObjectToTreeNode

        ''' <summary>Set when a setting changed; the panel then sends it (Send_SaveUserSetting).</summary>
        <XmlIgnore(), Browsable(False)> Public Modified As Boolean

        Public Sub New()
            Me._Name = "Eigene Einstellungen"
        End Sub

        <TypeConverter(GetType(ExpandableObjectConverter))> Public Property MainFormSettings As New MainFormSettings
        <TypeConverter(GetType(ExpandableObjectConverter))> Public Property HotKeySetting As New HotKeySetting
        <Browsable(False)> Public Property HotKeyGroup As New Settings.HotKeyGroup
        Public Property CallPopUp_Settings As New List(Of CallPopUp_Setting)
        <Browsable(False)> Public Property Events As New List(Of Global.TS_CC_ADM.WF.Server.Events.EventItem)

        Public Function Clone() As UserSetting
            Return FromXml(Of UserSetting)(ToXml(Me))
        End Function

        Public Overrides ReadOnly Property Image1 As Image
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides Function GetSubNodeClasses() As List(Of NodeBindable_ObjectList)
            Return New List(Of NodeBindable_ObjectList)
        End Function
    End Class

    Public Class MainFormSettings
        ''' <summary>Ask at start whether to log on to the queues.</summary>
        Public Property AskLogOn As Boolean
        Public Property TopMost As Boolean
        Public Overrides Function ToString() As String
            Return ""
        End Function
    End Class

    Public Class HotKeySetting
        ''' <summary>Hotkey 1 with a number opens the make-call form instead of dialling at once.</summary>
        Public Property ShowMakeCallForm As Boolean = True
        Public Overrides Function ToString() As String
            Return ""
        End Function
    End Class

    ''' <summary>When the call-information pop-up opens: InType for incoming, OutType for outgoing calls (0 never).</summary>
    Public Class CallPopUp_Setting
        Public Property InType As Integer
        Public Property OutType As Integer
    End Class

End Namespace

Namespace Permissions
    Public Enum Rights
        ChangeLoginState
        ChangePresence
    End Enum

    Public Class CCPermission
        <Flags()> Public Enum AuthAccessRight
            None = 0
            Read = 1
            Change = 2
        End Enum
    End Class

    Public Class UserRight
        Public Right As Rights
        Public Access As Integer
    End Class
End Namespace
