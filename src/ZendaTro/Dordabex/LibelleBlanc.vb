Namespace Dordabex
''' <summary>
''' Adds no members; its implicit parameterless constructor runs Libelle's New().
''' </summary>
Public Class LibelleBlanc
    Inherits Libelle

End Class
End Namespace
