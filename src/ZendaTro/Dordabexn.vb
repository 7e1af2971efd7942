''' <summary>
''' A scenario's dordabexn as a graphical object: it adds no members of its own and only fixes
''' which ObjetGraphique constructor arguments a dordabexn fills in.
''' </summary>
Public Class Dordabexn
	Inherits ObjetGraphique

#Region "Constructeur"
	Public Sub New(code As Integer, codeScenario As String, texte As String, type As String, codeFiches As String,
				   visibiliteFicheDordabexn As Boolean, Optional bdd As GestionBD = Nothing)
		' Only code, codeScenario, texte, type, codeFiches, visibiliteFicheDordabexn and bdd
		' are forwarded; every other base argument is always an empty string, Nothing or
		' False.
		MyBase.New(code, codeScenario, "", texte, type, Nothing, Nothing, False, "", codeFiches, "", visibiliteFicheDordabexn, "", "", bdd)
	End Sub

	Public Sub New()
		' Gives an empty dordabexn: code 0, Nothing for the strings, visibility False, and the
		' default bdd.
		MyClass.New(0, Nothing, Nothing, Nothing, Nothing, False, Nothing)
	End Sub
#End Region

#Region "Methodes Shared"

#End Region

#Region "Methodes"

#End Region

End Class
