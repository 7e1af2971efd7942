Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports ZendaTro.Welvovo.Core

''' <summary>
''' Classe EtudeScenarii
''' </summary>
Public Class EtudeScenarii

    ''' <summary>
    ''' Maps rows of the EtudeScenarii table to objects and back, each row tying a client code and a
    ''' study number to a scenario code. Insert and the two Delete overloads build SQL text from the
    ''' fields and run it through the GestionBD held in Bdd. When Bdd is not set, they use
    ''' DorvoTor.ObjGestionBDClient instead. The shared SelectEtudeScenarii builds a
    ''' filtered SELECT and returns a DataSet, and ListeEtudeScenarii turns that DataSet into
    ''' EtudeScenarii objects through the property setters. Every failure is logged through
    ''' LoggingManager and becomes -1 or an empty result instead of an exception.
    ''' </summary>
    Private _codeClient As String
    Private _numero As Integer
    Private _codeScenario As String

    ' objets pour accès base de données :
    Private _bdd As GestionBD


    ''' <summary>
    '''   code du client 
    ''' </summary>
    Public Property CodeClient() As String
        Get
            Return _codeClient
        End Get

        Set(ByVal Value As String)
            ' Nothing becomes an empty string; otherwise the value is trimmed and cut to 20
            ' characters, so "  AB12  " is stored as "AB12" and a 25-character code keeps only its
            ' first 20.
            If Value Is Nothing Then
                _codeClient = String.Empty
            ElseIf Value.Trim.Length <= 20 Then
                _codeClient = Value.Trim
            Else
                _codeClient = Value.Trim.Substring(0, 20)
            End If
        End Set
    End Property

    ''' <summary>
    '''   numero de l'étude
    ''' </summary>
    Public Property Numero() As Integer
        Get
            Return _numero
        End Get

        Set(ByVal Value As Integer)
            _numero = Value
        End Set
    End Property

    ''' <summary>
    '''   code du scénario
    ''' </summary>
    Public Property CodeScenario() As String
        Get
            Return _codeScenario
        End Get

        Set(ByVal Value As String)
            ' Same rule as CodeClient but with a 10-character limit: a 14-character trimmed code
            ' keeps its first 10.
            If Value Is Nothing Then
                _codeScenario = String.Empty
            ElseIf Value.Trim.Length <= 10 Then
                _codeScenario = Value.Trim
            Else
                _codeScenario = Value.Trim.Substring(0, 10)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Insert and both Delete methods run their SQL on this connection when it is set, and on
    ''' DorvoTor.ObjGestionBDClient when it is Nothing.
    ''' </summary>
    Public Property Bdd() As GestionBD
        Get
            Return _bdd
        End Get
        Set(ByVal value As GestionBD)
            _bdd = value
        End Set
    End Property

    ''' <summary>
    '''   Initialise la classe EtudeScenarii
    ''' </summary>
    Public Sub New(ByVal codeClient As String, ByVal numero As Integer, ByVal codeScenario As String, Optional ByVal bdd As GestionBD = Nothing)
        MyBase.New()

        ' The arguments go straight into the fields without passing through the setters, so no
        ' trimming or length limit applies here and Nothing stays Nothing.
        _codeClient = codeClient
        _numero = numero
        _codeScenario = codeScenario
        If bdd IsNot Nothing Then
            _bdd = bdd
        Else
            ' Objet de gestion de la base de données
            _bdd = DorvoTor.ObjGestionBDClient
        End If

    End Sub

    '''  initialiser la classe EtudeScenarii 
    Public Sub New()
        ' Nothing passed for the Integer parameter becomes 0, so the object starts with no codes,
        ' study number 0 and the default connection.
        Me.New(Nothing, Nothing, Nothing)
    End Sub

    '''  initialiser la classe EtudeScenarii 
    Public Sub New(ByVal bdd As GestionBD)
        Me.New(Nothing, Nothing, Nothing, bdd)
    End Sub

    ''' <summary>
    '''  Insertion d'un nouvel enregistrement dans la table "EtudeScenarii" de la base de données
    ''' </summary>
    ''' <returns>1:succès ; -1:échec</returns>
    Public Function Insert() As Integer
        Dim strRequete As String = String.Empty
        Dim retour As Object
        Dim bddUtilise As GestionBD

        If Bdd IsNot Nothing Then
            bddUtilise = Bdd
        Else
            bddUtilise = DorvoTor.ObjGestionBDClient
        End If

        Try
            strRequete = String.Empty
            strRequete &=
             "INSERT INTO EtudeScenarii ("
            strRequete &=
             " es_codeClient,"
            strRequete &=
             " es_numeroEtude,"
            strRequete &=
             " es_codeScenario"
            strRequete &= ") VALUES ("
            strRequete &= bddUtilise.DoubleLesQuotes(_codeClient) & ", "
            strRequete &= _numero & ", "
            strRequete &= bddUtilise.DoubleLesQuotes(_codeScenario)
            strRequete &= ")"

            ' The value returned by ExecuteRequete is converted to Integer and returned; Nothing
            ' is reported as -1, and any exception is logged with the SQL text and also gives -1.
            retour = bddUtilise.ExecuteRequete(strRequete, "", 30, True)
            If Not retour Is Nothing Then
                Return CInt(retour)
            Else
                Return -1
            End If
        Catch exc As Exception
            LoggingManager.LogException(exc, "EtudeScenarii.Insert : " & strRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    '''  Suppression d'un enregsitrement de la table "EtudeScenarii"
    ''' </summary>
    Public Function Delete() As Integer
        Dim strRequete As String
        Dim bddUtilise As GestionBD

        If Bdd IsNot Nothing Then
            bddUtilise = Bdd
        Else
            bddUtilise = DorvoTor.ObjGestionBDClient
        End If

        ' The condition matches all three columns, so only the link equal to this object's client
        ' code, study number and scenario code is removed.
        strRequete = "DELETE FROM EtudeScenarii WHERE es_codeClient = " & Communs.DoubleLesQuotes(_codeClient) & " AND es_numeroEtude = " & _numero & " AND es_codeScenario = " & Communs.DoubleLesQuotes(_codeScenario)
        Try
            Return bddUtilise.ExecuteRequete(strRequete, "", 30, True)
        Catch exc As Exception
            LoggingManager.LogException(exc, "EtudeScenarii.Delete : " & strRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function


    ''' <summary>
    '''  Suppression des enregsitrements de la table "EtudeScenarii" d'un client
    ''' </summary>
    ''' <param name="codeClient">Code du client dont il faut supprimer les EtudeScenarii</param>
    Public Function Delete(ByVal codeClient As String) As Integer
        Dim strRequete As String
        Dim bddUtilise As GestionBD

        If Bdd IsNot Nothing Then
            bddUtilise = Bdd
        Else
            bddUtilise = DorvoTor.ObjGestionBDClient
        End If

        ' The filter uses the client code alone, so every study and scenario link of that client
        ' is removed; the argument is used as given and the object's own fields are ignored.
        strRequete = "DELETE FROM EtudeScenarii WHERE es_codeClient = " & Communs.DoubleLesQuotes(codeClient)
        Try
            Return bddUtilise.ExecuteRequete(strRequete, "", 30, True)
        Catch exc As Exception
            LoggingManager.LogException(exc, "EtudeScenarii.Delete : " & strRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    '''  Renvoit un objet DataSet contenant les enregistrements de la Table EtudeScenarii en fonction d'éléments facultatifs
    ''' </summary>
    Public Shared Function SelectEtudeScenarii(Optional ByVal codeScenario As String = Nothing, Optional ByVal codeClient As String = Nothing, Optional ByVal numeroEtude As Integer = 0, Optional ByVal champRecherche As String = Nothing, Optional ByVal strRecherche As String = Nothing, Optional ByVal bdd As GestionBD = Nothing) As DataSet
        Dim strRequete As String = String.Empty
        Dim dsRetour As DataSet = Nothing
        Dim bddUtilise As GestionBD

        If bdd IsNot Nothing Then
            bddUtilise = bdd
        Else
            bddUtilise = DorvoTor.ObjGestionBDClient
        End If

        strRequete &= "SELECT *"
        ' This base condition excludes rows with an empty client code and opens a WHERE clause
        ' that each optional filter below extends with AND.
        strRequete &= " FROM EtudeScenarii WHERE es_codeClient <> " & Communs.DoubleLesQuotes("")

        ' With VB string comparison, Nothing equals the empty string, so both Nothing and "" skip
        ' this filter; the same holds for codeScenario below.
        If codeClient <> Nothing Then
            strRequete &= " AND es_codeClient = " & Communs.DoubleLesQuotes(codeClient)
        End If
        ' 0 means no filter, so study number 0 cannot be selected on its own; codeClient "C1" with
        ' numeroEtude 3 adds both the client and the study conditions.
        If numeroEtude <> 0 Then
            strRequete &= " AND es_numeroEtude = " & numeroEtude
        End If
        If codeScenario <> Nothing Then
            strRequete &= " AND es_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)
        End If

        ' The column name is inserted unquoted, so it must contain only letters, digits,
        ' underscores and dots; any other name, or a missing search text, silently drops the LIKE
        ' filter. The search text is wrapped in % on both sides, so "AB" matches "XABY".
        If champRecherche <> Nothing AndAlso strRecherche <> Nothing AndAlso Regex.IsMatch(champRecherche, "^[A-Za-z0-9_\.]+$") Then
            strRequete = strRequete & " AND " & champRecherche & " LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%")
        End If

        Try
            ' A False result and an exception both produce a new empty DataSet, so callers cannot
            ' tell a failed query from one with no matching rows.
            If bddUtilise.ExecuteSelect(strRequete, dsRetour, "EtudeScenarii", "", 30) Then
                Return dsRetour
            Else
                Return New DataSet
            End If
        Catch exc As Exception
            LoggingManager.LogException(exc, "EtudeScenarii.SelectEtudeScenarii : " & strRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    '''  Renvoit un objet ArrayList contenant les enregistrements de la Table EtudeScenarii sous forme d'objet EtudeScenarii en fonction d'éléments facultatifs
    ''' </summary>
    Public Shared Function ListeEtudeScenarii(Optional ByVal codeScenario As String = Nothing, Optional ByVal codeClient As String = Nothing, Optional ByVal numeroEtude As Integer = 0, Optional ByVal champRecherche As String = Nothing, Optional ByVal strRecherche As String = Nothing, Optional ByVal bdd As GestionBD = Nothing) As ArrayList
        Dim dsData As DataSet = Nothing
        Dim etude As EtudeScenarii = Nothing
        Dim retour As New ArrayList

        Try
            ' On failure this DataSet has no EtudeScenarii table, so the Rows access below throws
            ' and the catch returns an empty list.
            dsData = SelectEtudeScenarii(codeScenario, codeClient, numeroEtude, champRecherche, strRecherche, bdd)

            For intI As Integer = 0 To dsData.Tables("EtudeScenarii").Rows.Count - 1
                ' Each object gets the bdd argument used for the query, or the default connection
                ' when it is Nothing.
                etude = New EtudeScenarii(bdd)
                ' Values pass through the setters, so they are trimmed and cut to 20 and 10
                ' characters; a DBNull code becomes an empty string through ToString.
                etude.CodeClient = dsData.Tables(0).Rows(intI).Item("es_codeClient").ToString
                ' A DBNull study number leaves Numero at 0.
                If Not IsDBNull(dsData.Tables(0).Rows(intI).Item("es_numeroEtude")) Then
                    etude.Numero = CInt(dsData.Tables(0).Rows(intI).Item("es_numeroEtude"))
                End If
                etude.CodeScenario = dsData.Tables(0).Rows(intI).Item("es_codeScenario").ToString
                retour.Add(etude)
            Next
            Return retour
        Catch exc As Exception
            ' This log entry carries no SQL text, because the query is built inside
            ' SelectEtudeScenarii.
            LoggingManager.LogException(exc, "EtudeScenarii.ListeEtudeScenarii", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try
    End Function
End Class
