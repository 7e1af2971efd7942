''' <summary>
''' Empty class: it declares no fields, properties or methods.
''' </summary>
Public Class ucGraphWPF_Histo_Xaml
End Class
