Namespace Licensing.Manager
    ''' <summary>
    ''' Property editor of a LicFileInfo node (LicFileInfo.CreatePropertyControl). Its values are
    ''' shown by the property grid of the view.
    ''' </summary>
    <System.ComponentModel.ToolboxItem(False)> _
    Public Class LicFileInfo_PropertyControl
        Inherits Tree.Property_Control
    End Class
End Namespace
