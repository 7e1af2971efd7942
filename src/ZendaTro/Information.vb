Public Class Information
    Inherits ObjetGraphique

    Public Sub New(code As Integer, codeScenario As String, texte As String, type As String, typeInfo As Boolean, codeFiches As String, Optional bdd As GestionBD = Nothing)
        ' No end objects or condition are passed; typeInfo fills the Boolean slot that the other
        ' two types fix to False.
        MyBase.New(code, codeScenario, "", texte, type, Nothing, Nothing, typeInfo, "", codeFiches, "", False, "", "", bdd)
    End Sub

    Public Sub New()
        ' Code 0, typeInfo False, references Nothing.
        MyClass.New(0, Nothing, Nothing, Nothing, False, Nothing, Nothing)
    End Sub
End Class
