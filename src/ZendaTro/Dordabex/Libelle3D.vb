Namespace Dordabex
''' <summary>
''' Libellés avec ombre, très moche.
''' </summary>
Public Class Libelle3D
    Inherits Libelle

End Class
End Namespace
