Namespace Dordabex
''' <summary>
''' Graphiquement, les libellés restent à plat
''' </summary>
Public Class Libelle
    Inherits ObjetGraphique
#Region "CONSTRUCTEURS"
    Public Sub New(ByVal code As Integer, ByVal codeScenario As String, ByVal texte As String, Optional bdd As GestionBD = Nothing)
        Me.Code = code
        Me.CodeScenario = codeScenario
        Me.Texte = texte
        Me.Bdd = bdd
    End Sub


    ''' <summary>
    ''' Parameterless form chains to the full constructor with code 0, no scenario or text, and
    ''' VariablesConstantesOnyx.ObjGestionBD as database instead of the Nothing default.
    ''' </summary>
    Public Sub New()
        Me.New(0, Nothing, Nothing, VariablesConstantesOnyx.ObjGestionBD)
    End Sub
#End Region
End Class
End Namespace
