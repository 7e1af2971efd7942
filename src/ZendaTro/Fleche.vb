Public Class Fleche
    Inherits ObjetGraphique

    Public Sub New(code As Integer, codeScenario As String, texte As String, type As String, objetPrecedent As ObjetGraphique, objetSuivant As ObjetGraphique, codeFiches As String, condition As String, Optional bdd As GestionBD = Nothing)
        ' The two end objects and the condition fill the base link slots; the other base arguments
        ' are fixed to empty strings or False.
        MyBase.New(code, codeScenario, "", texte, type, objetPrecedent, objetSuivant, False, "", codeFiches, condition, False, "", "", bdd)
    End Sub

    Public Sub New()
        ' Code 0, all else Nothing.
        MyClass.New(0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub
End Class
