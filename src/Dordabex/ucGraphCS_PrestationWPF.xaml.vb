''' <summary>
''' Empty class: it declares no fields, properties or methods.
''' </summary>
Public Class ucGraphCS_PrestationWPF
End Class
