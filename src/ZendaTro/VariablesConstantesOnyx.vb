Public Class VariablesConstantesOnyx

#Region "VARIABLES ACCESSIBLES PAR REFERENCEMENT"
#Region "Valeurs Onyx"
	''' <summary>
	''' Held as a compile-time constant, so the value is copied into any assembly that references it
	''' at build time.
	''' </summary>
	Public Const VERSION_ZendaTro As String = "1.0.3"
	'Nombre d'espaces ajoutés pour le remplissage de données fixes dans les tables de type combobox pour afficher soit le code soit la valeur
	Public Const NB_ESPACES_COMBOBOX As Integer = 1000
#End Region

#Region "PARAMETRE GENERAUX"
	'Pour récuperer le chemin du répertoire temporaire du PC dans lequel tourne cette appli. Exemple C:\Windows\Temp
	Public Shared CheminRepertoireTemporaire As String
	Public Shared NomApplication As String

	''' <summary>
	''' Shared by every caller in the process; it stays Nothing until some code assigns an instance.
	''' </summary>
	Public Shared ObjGestionBD As GestionBD

	''' <summary>
	''' Defaults to False until it is set.
	''' </summary>
	Public Shared ModeDeveloppementOnyx As Boolean
#End Region


#End Region


#Region "STRUCTURE MEMBRES"
	''' <summary>
	''' Visu has the value 0, so an unassigned variable of this type means Visu.
	''' </summary>
	Public Enum eEtatFenetre
		Visu
		Modif
		Creation
		Suppression
	End Enum

	''' <summary>
	''' LES_DEUX is 0, so an unset value means both states.
	''' </summary>
	Public Enum eValeurBoolean
		LES_DEUX
		VRAI
		FAUX
	End Enum

	Public Enum eEtatActifInactif
		Aucun
		Actif
		Inactif
	End Enum

	Public Enum eSeparateur
		Aucun
		PointVirgule
		Virgule
		Tabulation
		BarreVerticale
	End Enum

	Public Enum eEtatExecution
		Aucun
		Charge
		Demarre
		Arrete
	End Enum

	''' <summary>
	''' Numbering starts at 1, so the default value 0 matches no member.
	''' </summary>
	Public Enum etypeBaseDonnees
		SQLSERVER = 1
		ORACLE = 2
		ORACLE_ODP = 3
		ACCESS = 4
		MYSQL = 5
	End Enum

	Public Enum eFiltrageFrappeNumeriqueClavier
		EntierPositif
		EntierPositifEtNegatif
		DecimalPositif
		DecimalPositifEtNegatif
	End Enum
	''' <summary>
	''' Stays Nothing until it is assigned.
	''' </summary>
	Public Shared SeparateurDecimalSystem As String

#End Region


End Class
