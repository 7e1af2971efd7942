Imports System.IO
Imports ZendaTro.Welvovo.Core

Public Class Parametres

#Region "Attributs"

    ''' <summary>
    ''' Fields stay Nothing until a setter runs, so an instance returned from a failed load holds
    ''' Nothing in every string field rather than empty strings.
    ''' </summary>
    Private _cheminPrincipal As String
    Private _cheminFichesTechniques As String
    Private _cheminFichesActions As String
    Private _cheminFichesResumes As String
    ''' <summary>
    ''' Never read from or written to the database; SelectParametres derives it from CheminPrincipal
    ''' on each load.
    ''' </summary>
    Private _CheminEditionDordabex As String
    Private _repertoireMAJ As String
    Private _versionBase As String

    ''' <summary>
    ''' Filled from the p_cheminDocs column and written back to it.
    ''' </summary>
    Private _lienDocs As String


    ''' <summary>
    ''' Stays False when p_majEnCours is DBNull on load.
    ''' </summary>
    Private _majEnCours As Boolean


    ''' <summary>
    ''' Set only by the constructor.
    ''' </summary>
    Private _bdd As GestionBD

#End Region

#Region "Propriétés"

    ''' <summary>
    ''' Setter rule shared by all path properties: Nothing becomes an empty string, otherwise the
    ''' value is trimmed first and then cut to its first 300 characters, so surrounding spaces never
    ''' count toward the limit; a value 310 characters long after trimming keeps only characters 0
    ''' to 299.
    ''' </summary>
    Public Property CheminPrincipal As String
        Get
            Return _cheminPrincipal
        End Get
        Set(value As String)
            If value Is Nothing Then
                _cheminPrincipal = String.Empty
            Else
                If value.Trim.Length <= 300 Then
                    _cheminPrincipal = value.Trim
                Else
                    _cheminPrincipal = value.Trim.Substring(0, 300)
                End If
            End If
        End Set
    End Property

    Public Property LienDocs As String
        Get
            Return _lienDocs
        End Get
        Set(value As String)
            ' Only trimmed, with no length cap, unlike the path properties.
            If value Is Nothing Then
                _lienDocs = String.Empty
            Else
                _lienDocs = value.Trim
            End If
        End Set
    End Property

    Public Property CheminFichesTechniques As String
        Get
            Return _cheminFichesTechniques
        End Get
        Set(value As String)
            If value Is Nothing Then
                _cheminFichesTechniques = String.Empty
            Else
                If value.Trim.Length <= 300 Then
                    _cheminFichesTechniques = value.Trim
                Else
                    _cheminFichesTechniques = value.Trim.Substring(0, 300)
                End If
            End If
        End Set
    End Property

    Public Property CheminFichesActions As String
        Get
            Return _cheminFichesActions
        End Get
        Set(value As String)
            If value Is Nothing Then
                _cheminFichesActions = String.Empty
            Else
                If value.Trim.Length <= 300 Then
                    _cheminFichesActions = value.Trim
                Else
                    _cheminFichesActions = value.Trim.Substring(0, 300)
                End If
            End If
        End Set
    End Property

    Public Property CheminFichesResumes As String
        Get
            Return _cheminFichesResumes
        End Get
        Set(value As String)
            If value Is Nothing Then
                _cheminFichesResumes = String.Empty
            Else
                If value.Trim.Length <= 300 Then
                    _cheminFichesResumes = value.Trim
                Else
                    _cheminFichesResumes = value.Trim.Substring(0, 300)
                End If
            End If
        End Set
    End Property

    Public Property CheminEditionDordabex As String
        Get
            Return _CheminEditionDordabex
        End Get
        Set(value As String)
            If value Is Nothing Then
                _CheminEditionDordabex = String.Empty
            Else
                If value.Trim.Length <= 300 Then
                    _CheminEditionDordabex = value.Trim
                Else
                    _CheminEditionDordabex = value.Trim.Substring(0, 300)
                End If
            End If
        End Set
    End Property


    Public Property RepertoireMAJ As String
        Get
            Return _repertoireMAJ
        End Get
        Set(value As String)
            If value Is Nothing Then
                _repertoireMAJ = String.Empty
            Else
                If value.Trim.Length <= 300 Then
                    _repertoireMAJ = value.Trim
                Else
                    _repertoireMAJ = value.Trim.Substring(0, 300)
                End If
            End If
        End Set
    End Property

    Public Property VersionBase As String
        Get
            Return _versionBase
        End Get
        Set(value As String)
            If value Is Nothing Then
                _versionBase = String.Empty
            Else
                ' Same rule as the paths but capped at 20 characters, e.g. "  1.2.3  " is stored
                ' as "1.2.3".
                If value.Trim.Length <= 20 Then
                    _versionBase = value.Trim
                Else
                    _versionBase = value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property

    Public Property MajEnCours As Boolean
        Get
            Return _majEnCours
        End Get
        Set(value As Boolean)
            _majEnCours = value
        End Set
    End Property


#End Region

#Region "Méthodes"

#Region "Constructeurs"

    ''' <summary>
    ''' Without an argument, the shared VariablesConstantesOnyx.ObjGestionBD is kept, which is the
    ''' case for every instance SelectParametres builds.
    ''' </summary>
    Public Sub New(Optional bdd As GestionBD = Nothing)
        If bdd IsNot Nothing Then
            _bdd = bdd
        Else
            _bdd = VariablesConstantesOnyx.ObjGestionBD
        End If
    End Sub

#End Region

    '******************************************************************
    '* Nom de la fonction/procedure : UpdateParametres
    '* 
    '* Description : Met à jour tous les champs de la table parametres 
    '* 
    '* Valeur de retour : un nombre avec la valeur
    '* retournée par le moteur de BD SQL.
    '* 
    '* Syntaxe d’appel : me.UpdateParametres()
    '******************************************************************
    Public Function UpdateParametres() As Integer

        Dim Requete As String
        Dim ret As Integer

        ' Each text value passes through Communs.DoubleLesQuotes before concatenation;
        ' CheminEditionDordabex is not part of the statement because it is rebuilt from
        ' CheminPrincipal on load.
        Requete = "UPDATE parametres SET p_cheminPrincipal = " & Communs.DoubleLesQuotes(_cheminPrincipal)
        Requete &= ", p_cheminFichesTechniques = " & Communs.DoubleLesQuotes(_cheminFichesTechniques)
        Requete &= ", p_cheminFichesActions = " & Communs.DoubleLesQuotes(_cheminFichesActions)
        Requete &= ", p_cheminFichesResumes = " & Communs.DoubleLesQuotes(_cheminFichesResumes)
        Requete &= ", p_repertoireMAJ = " & Communs.DoubleLesQuotes(_repertoireMAJ)
        Requete &= ", p_versionBase = " & Communs.DoubleLesQuotes(_versionBase)
        Requete &= ", p_cheminDocs = " & Communs.DoubleLesQuotes(_lienDocs)
        ' The flag goes through Communs.RenvoiBoolean instead of DoubleLesQuotes.
        Requete &= ", p_majEnCours = " & Communs.RenvoiBoolean(_majEnCours)
        ' Only the row with p_code = 1 is targeted, the same row ListeParametres reads.
        Requete &= " WHERE p_code = 1"


        Try
            ' Runs through the shared VariablesConstantesOnyx.ObjGestionBD object rather than
            ' through _bdd.
            ret = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(Requete, "", 30, True)
        Catch exp As Exception
            LoggingManager.LogException(exp, "Parametres.UpdateParametres --> " & Requete, LoggingManager.eTypeLogApplication.Log_Seul)
            ' The exception is logged together with the statement text and not rethrown, so -1 is
            ' the caller's only failure signal.
            ret = -1
        End Try
        Return ret
    End Function

    '******************************************************************
    '* Nom de la fonction/procedure : ListeParametres
    '* 
    '* Description : rempli un dataset avec le contenu de la table parametres 
    '* 
    '* Valeur de retour : le dataset
    '* 
    '* Syntaxe d’appel : ListeParametres ()
    '******************************************************************
    Public Shared Function ListeParametres() As DataSet

        ' Starts empty so the catch block can log whatever part of the query was built before a
        ' failure.
        Dim Requete As String = String.Empty
        Dim ds As DataSet = Nothing

        Try

            Requete &= " SELECT *"
            Requete &= " FROM parametres WHERE p_code = 1"

            ' ds is passed in as Nothing and returned only when ExecuteSelect reports success;
            ' otherwise the caller gets a DataSet with no tables.
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(Requete, ds, "Parametres", "", 30) Then
                Return ds
            Else
                Return New DataSet()
            End If

        Catch exp As Exception
            LoggingManager.LogException(exp, "Parametres.ListeParametres --> " & Requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    '******************************************************************
    '* Nom de la fonction/procedure : SelectParametres
    '* 
    '* Description : remplir les paramètres à partir de la bdd 
    '* 
    '* Valeur de retour : le dataset
    '* 
    '* Syntaxe d’appel : SelectParametres ()
    '******************************************************************
    Public Shared Function SelectParametres() As Parametres

        Try

            ' A failed read yields a DataSet with no tables, so the first Tables(0) access below
            ' throws and control goes to the catch block.
            Dim dt As DataSet = ListeParametres()
            Dim params As New Parametres
            ' Values go through the property setters, so they are trimmed and truncated; a DBNull
            ' column becomes an empty string through ToString.
            params.CheminPrincipal = dt.Tables(0).Rows(0).Item("p_cheminPrincipal").ToString
            params.CheminFichesTechniques = dt.Tables(0).Rows(0).Item("p_cheminFichesTechniques").ToString()
            params.CheminFichesActions = dt.Tables(0).Rows(0).Item("p_cheminFichesActions").ToString()
            params.CheminFichesResumes = dt.Tables(0).Rows(0).Item("p_cheminFichesResumes").ToString()
            params.RepertoireMAJ = dt.Tables(0).Rows(0).Item("p_repertoireMAJ").ToString()
            params.VersionBase = dt.Tables(0).Rows(0).Item("p_versionBase").ToString()
            ' Built with Path.Combine, so CheminPrincipal works with or without a trailing backslash:
            ' "D:\App\" and "D:\App" both give "D:\App\Fiches\EditionDordabex\". When
            ' CheminPrincipal is empty, the result is a path
            ' relative to the current working directory.
            params.CheminEditionDordabex = Path.Combine(params.CheminPrincipal, "Fiches\EditionDordabex\")
            ' CreateDirectory also creates missing parents such as Fiches; if it throws, the
            ' values already read are discarded and the catch block returns a blank instance.
            If Not Directory.Exists(params.CheminEditionDordabex) Then
                Directory.CreateDirectory(params.CheminEditionDordabex)
            End If
            ' Read after the directory step, so a directory failure leaves LienDocs unset.
            params.LienDocs = dt.Tables(0).Rows(0).Item("p_cheminDocs").ToString()

            ' CType on DBNull would throw, so this check keeps the default False instead of
            ' failing the whole load.
            If Not IsDBNull(dt.Tables(0).Rows(0).Item("p_majEnCours")) Then
                params.MajEnCours = CType(dt.Tables(0).Rows(0).Item("p_majEnCours"), Boolean)
            End If

            Return params

        Catch exp As Exception
            LoggingManager.LogException(exp, "Parametres.SelectParametres", LoggingManager.eTypeLogApplication.Log_Seul)
            ' Callers never see an exception; they get an instance with every string Nothing and
            ' MajEnCours False, so an empty CheminPrincipal cannot be told apart from a failed
            ' read.
            Return New Parametres
        End Try
    End Function

    ''' <summary>
    ''' Replaces the shared DorvoTor.ObjParametres with a newly loaded instance; code
    ''' that still holds the previous reference keeps the old values.
    ''' </summary>
    Public Shared Sub ChargeParametres()
        DorvoTor.ObjParametres = SelectParametres()
    End Sub

#End Region


End Class
