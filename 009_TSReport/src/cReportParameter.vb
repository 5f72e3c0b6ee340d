' A serializable wrapper around a PerpetuumSoft Parameter. Its name, type, default value and value
' properties read and write the wrapped Parameter directly, holding no copies of their own.
Imports PerpetuumSoft.Reporting.DOM

<Serializable()> _
Public Class cReportParameter
    ''' <summary>
    ''' Each instance owns its own Parameter, and every property reads and writes it.
    ''' </summary>
    Private PPara As New Parameter

#Region "Properties"

    Public Property ParamName() As String
        Get
            Return PPara.Name
        End Get
        Set(ByVal value As String)
            PPara.Name = value
        End Set
    End Property

    Public Property ParamType() As String
        Get
            Return PPara.ParameterType
        End Get
        Set(ByVal value As String)
            PPara.ParameterType = value
        End Set
    End Property

    Public Property ParamDefaultValue() As String
        Get
            Return PPara.DefaultValue
        End Get
        Set(ByVal value As String)
            PPara.DefaultValue = value
        End Set
    End Property

    Public Property ParamValue() As Object
        Get
            Return PPara.Value
        End Get
        Set(ByVal value As Object)
            PPara.Value = value
        End Set
    End Property

#End Region

#Region "Contructor"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Arguments follow the order name, type, value, default. The default is applied after the
    ''' value.
    ''' </summary>
    Public Sub New(ByVal ParamName As String, ByVal ParamType As String, ByVal ParamValue As Object, ByVal ParamDefaultValue As String)
        Me.ParamName = ParamName
        Me.ParamType = ParamType
        Me.ParamValue = ParamValue
        Me.ParamDefaultValue = ParamDefaultValue
    End Sub

#End Region

End Class
