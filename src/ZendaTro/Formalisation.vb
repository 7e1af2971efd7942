Public Class Formalisation
    Inherits ObjetGraphique

    Public Sub New(code As Integer, codeScenario As String, texte As String, type As String, codeFiches As String, visibiliteFicheDordabexn As Boolean, Optional bdd As GestionBD = Nothing)
        ' Both end objects are Nothing and the condition empty; the only extra value passed to the
        ' base is visibiliteFicheDordabexn.
        MyBase.New(code, codeScenario, "", texte, type, Nothing, Nothing, False, "", codeFiches, "", visibiliteFicheDordabexn, "", "", bdd)
    End Sub

    Public Sub New()
        ' Code 0, visibility False, references Nothing.
        MyClass.New(0, Nothing, Nothing, Nothing, Nothing, False, Nothing)
    End Sub
End Class
