Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' Helper for determine Reflection Description for a Field
''' You must add the Description Attribute to Properties
''' <Description("Description")> Public Property myProperty 
''' </summary>
Public Class ReflectionHelper
    ''' <summary>
    ''' GetPropertyDescription of the property bound to the control
    ''' </summary>
    Public Shared Function GetPropertyDescription(ByVal boundControl As Object)
        Dim PropName As String = ""

        'Is Control a type of Control?
        If Not TypeOf boundControl Is Control Then Return ""

        Try
            'Get the Binding you want
            Dim boundBinding As Binding = Nothing
            If TypeOf boundControl Is TextBox Then
                'Get the TextBox Text Binding
                boundBinding = DirectCast(boundControl, Control).DataBindings.Item("Text")
            ElseIf TypeOf boundControl Is ComboBox Then
                'Get the ComboBox SelectedValue Binding
                boundBinding = DirectCast(boundControl, Control).DataBindings.Item("SelectedValue")
            ElseIf TypeOf boundControl Is CheckBox Then
                'Get the CheckBox Checked Binding
                boundBinding = DirectCast(boundControl, Control).DataBindings.Item("Checked")
            Else : Return ""
            End If

            'Exists bindingControl?
            If boundBinding Is Nothing Then Return ""

            'Get the Binding Property Info Description and Read it
            Dim boundInfo As PropertyInfo = boundBinding.BindingManagerBase.Current.GetType().GetProperty(boundBinding.BindingMemberInfo.BindingField)
            If boundInfo Is Nothing Then Return ""

            Dim objAttrs() As Object = boundInfo.GetCustomAttributes(False)
            If objAttrs Is Nothing Then Return ""

            'Start Process
            For Each objAttr As Object In objAttrs
                If TypeOf (objAttr) Is DescriptionAttribute Then
                    'Found Property Description
                    PropName = CType(objAttr, DescriptionAttribute).Description
                    Exit For
                End If
            Next


        Catch ex As Exception
            Logging.TraceWarning(ex)
        End Try

        Return PropName
    End Function

End Class
