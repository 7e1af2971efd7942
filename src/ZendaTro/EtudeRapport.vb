Option Compare Text
Option Explicit On
Imports ZendaTro.Welvovo
Imports ZendaTro.Welvovo.Core

''' <summary>
''' Holds one EtudeRapport row in private fields, one per er_ column, and writes it to the database
''' through Insert or Update. Neither method checks the field values before using them.
''' </summary>
Public Class EtudeRapport
	Private _numEtude As Integer
	Private _codeClient As String
	Private _codeFiche As String
	Private _typeFiche As Integer
	Private _rapport As String
	Private _projet As Boolean
	Private _typeRapport As Integer
	Property NumEtude() As Integer
		Get
			Return _numEtude
		End Get
		Set(ByVal value As Integer)
			_numEtude = value
		End Set
	End Property	
	Property CodeClient() As String
		Get
			Return _codeClient
		End Get
		Set(ByVal value As String)
			_codeClient = value
		End Set
	End Property	
	Property CodeFiche() As String
		Get
			Return _codeFiche
		End Get
		Set(ByVal value As String)
			_codeFiche = value
		End Set
	End Property	
	Property TypeFiche() As Integer
		Get
			Return _typeFiche
		End Get
		Set(ByVal value As Integer)
			_typeFiche = value
		End Set
	End Property	
	Property Rapport() As String
		Get
			Return _rapport
		End Get
		Set(ByVal value As String)
			_rapport = value
		End Set
	End Property	
	Property Projet() As Boolean
		Get
			Return _projet
		End Get
		Set(ByVal value As Boolean)
			_projet = value
		End Set
	End Property	
	Property TypeRapport() As Integer
		Get
			Return _typeRapport
		End Get
		Set(ByVal value As Integer)
			_typeRapport = value
		End Set
	End Property	
    ' Création d'un enregistrement
    Function Insert() As Integer
        ' The method never throws to its caller. It returns the query result when that result is
        ' greater than -1, and -1 on any failure.
        Dim vRetour As Integer
		Dim Req As String = String.Empty
        Dim vDs As New DataSet
        Dim vWhere As String = String.Empty
        Dim vIdentifiant As Object
        ' Gestion des connexions - Dans le cas d'un appel externe
        Dim ObjGestionBD As GestionBD = ObjGestionBDClient 
		Try
			Req = String.Empty
			' Construction de la requete
			Req &= "INSERT INTO EtudeRapport ("
			Req &= " er_numetude," 
			Req &= " er_codeclient," 
			Req &= " er_codefiche," 
			Req &= " er_typefiche," 
			Req &= " er_rapport," 
			Req &= " er_projet," 
			Req &= " er_typerapport"
			Req &= ") VALUES ("
			' Integer fields are joined straight into the SQL text. Strings pass through
			' DoubleLesQuotes and the boolean through RenvoiBoolean first. The values must stay in
			' the same order as the seven columns listed above.
			Req &= _numEtude & ", "
			Req &= ObjGestionBD.DoubleLesQuotes(_codeClient) & ", "	
			Req &= ObjGestionBD.DoubleLesQuotes(_codeFiche) & ", "	
			Req &= _typeFiche & ", "
			Req &= ObjGestionBD.DoubleLesQuotes(_rapport) & ", "	
			Req &= ObjGestionBD.RenvoiBoolean(_projet) & ", "
			Req &= _typeRapport 
			Req &= ")"
			' Execution
			vIdentifiant = ObjGestionBD.ExecuteRequete(Req, "", 30, True)
			' The Object result is compared with -1 under late binding. A result of 12 becomes 12
			' through CInt, while -1 or any lower value gives -1.
			If vIdentifiant > - 1 Then
                vRetour = CInt(vIdentifiant)
            Else
                vRetour = - 1
            End If
        Catch ex As Exception
            ' The log entry carries the method name and the SQL text built so far. After logging,
            ' the caller gets -1.
            LoggingManager.LogException(ex, "EtudeRapport.Insert : " & REQ, LoggingManager.eTypeLogApplication.Log_Seul)
            vRetour = - 1
        End Try
        Return vRetour
    End Function
    ' Mise à jour
    Function Update() As Integer
        Dim vRetour As Integer
		Dim Req As String
		' Gestion des connexions - Dans le cas d'un appel externe
        Dim ObjGestionBD As GestionBD = ObjGestionBDClient 
		' The WHERE clause selects the row by the current study number, client code, sheet code,
		' sheet type and report name. SET writes back those same values, so only er_projet and
		' er_typerapport can actually change.
		Req = "UPDATE EtudeRapport"
		Req &= " SET" 
		Req &= " er_numetude = " & _numEtude & "," 
		Req &= " er_codeclient = " & ObjGestionBD.DoubleLesQuotes(_codeClient) & "," 
		Req &= " er_codefiche = " & ObjGestionBD.DoubleLesQuotes(_codeFiche) & "," 
		Req &= " er_typefiche = " & _typeFiche & "," 
		Req &= " er_rapport = " & ObjGestionBD.DoubleLesQuotes(_rapport) & "," 
		Req &= " er_projet = " & ObjGestionBD.RenvoiBoolean(_projet) & "," 
		Req &= " er_typerapport = " & _typeRapport 
		Req &= " WHERE er_numetude = " & _numEtude 
		Req &= " AND er_codeclient = " & ObjGestionBD.DoubleLesQuotes(_codeClient)
		Req &= " AND er_codeFiche = " & ObjGestionBD.DoubleLesQuotes(CodeFiche)
		Req &= " AND er_typeFiche = " & TypeFiche		
		Req &= " AND er_rapport = " & ObjGestionBD.DoubleLesQuotes(Rapport)		
		' Unlike Insert, the SQL is built before this Try. An exception raised while building it
		' is not caught or logged here.
		Try
			Dim vIDNumber As Object
			vIDNumber = ObjGestionBD.ExecuteRequete(Req, "", 30, True)
			' The result is mapped the same way as in Insert: any value above -1 is returned as an
			' Integer, otherwise -1.
			If vIDNumber > - 1 Then
                vRetour = CInt(vIDNumber)
            Else
                vRetour = - 1
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "EtudeRapport.Update : " & REQ, LoggingManager.eTypeLogApplication.Log_Seul)
            vRetour = - 1
        End Try
        Return vRetour
    End Function
	
End Class
