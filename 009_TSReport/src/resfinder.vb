''' <summary>
''' Empty type through which the checkbox control's toolbox bitmap attribute locates its image.
''' </summary>
Friend Class resfinder
End Class
