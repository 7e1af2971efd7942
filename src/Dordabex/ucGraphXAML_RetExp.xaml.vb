''' <summary>
''' Empty class: it declares no fields, properties or methods.
''' </summary>
Public Class ucGraphXAML_RetExp
End Class
