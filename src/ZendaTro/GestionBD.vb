Imports ZendaTro.Welvovo.Core

''' <summary>
''' Base for engine-specific data access. It holds the connection settings and one mutex per
''' instance, and declares the overridable connection, query, transaction and formatting methods. It
''' also supplies quoting helpers that read the SQL fragments each subclass assigns in its
''' constructor.
''' </summary>
Public Class GestionBD

#Region "Membres"

    ''' <summary>
    ''' Left at its default here; each subclass constructor sets the engine it drives, and
    ''' TypeBaseDeDonnees reports it.
    ''' </summary>
    <CLSCompliant(False)>
    Protected _typeBaseDeDonnees As VariablesConstantesOnyx.etypeBaseDonnees
    Private _serveur As String      ' Répertoire, Serveur ... Contenant la base
    Private _nomBase As String      ' Nom de la base de données (fichier, nom de base ...)
    Private _utilisateur As String
    Private _motDePasse As String
    ''' <summary>
    ''' Created unowned in the constructor and shared by every call on this instance only; two
    ''' instances do not block each other.
    ''' </summary>
    Private _mutex As System.Threading.Mutex

    ' Fragments de requêtes spécifiques aux différents moteurs
    <CLSCompliant(False)>
    Protected _REQ_NULL As String
    <CLSCompliant(False)>
    Protected _REQ_NOT_NULL As String
    <CLSCompliant(False)>
    Protected _REQ_BOOLEAN_TRUE As String
    <CLSCompliant(False)>
    Protected _REQ_BOOLEAN_FALSE As String
    <CLSCompliant(False)>
    Protected _REQ_CARLIKE As String

    Public Const CHAINE_PARAMETRE As String = "@@"

    ''' <summary>
    ''' Plain storage behind the diagnostic properties, with no logic attached. The Access query
    ''' methods count into Communs.nbRequetes rather than into this field.
    ''' </summary>
    Private _nbreRequete As Integer
    Private _dureeExecDerniereRequete As Double
    Private _derniereRequete As String

#Region "Propriétés"

    'Accès à la base
    Public ReadOnly Property TypeBaseDeDonnees As VariablesConstantesOnyx.etypeBaseDonnees
        Get
            Return _typeBaseDeDonnees
        End Get
    End Property

    ' Serveur
    Public Property [Serveur]() As String
        Get
            Return _serveur
        End Get
        Set(value As String)
            ' Nothing is stored as an empty string. Because the constructor assigns through these
            ' setters, the four connection fields are never Nothing afterwards.
            If value IsNot Nothing Then
                _serveur = value
            Else
                _serveur = String.Empty
            End If
        End Set
    End Property

    ' NomBase
    Public Property [NomBase]() As String
        Get
            Return _nomBase
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _nomBase = value
            Else
                _nomBase = String.Empty
            End If
        End Set
    End Property

    ' Utilisateur
    Public Overloads Property [Utilisateur]() As String
        Get
            Return _utilisateur
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _utilisateur = value
            Else
                _utilisateur = String.Empty
            End If
        End Set
    End Property

    ' MotDePasse
    Public Overloads Property [MotDePasse]() As String
        Get
            Return _motDePasse
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _motDePasse = value
            Else
                _motDePasse = String.Empty
            End If
        End Set
    End Property

    ' Verrou d'accès à la base de données (Plusieurs threads peuvent accéder à la bdd
    ' d'où la nécessité de protéger l'accès par un mutex, qui garantira l'accès à 
    ' un seul thread à la fois)
    Public ReadOnly Property ObjMutex() As System.Threading.Mutex
        Get
            ' Exposed so callers can hold the lock across several calls. A Mutex is owned by the
            ' thread that acquired it and is re-entrant for that thread. Each WaitOne needs a
            ' matching ReleaseMutex on the same thread.
            Return _mutex
        End Get
    End Property

    Public ReadOnly Property [REQ_NULL] As String
        Get
            Return _REQ_NULL
        End Get
    End Property

    Public ReadOnly Property [REQ_NOT_NULL] As String
        Get
            Return _REQ_NOT_NULL
        End Get
    End Property

    Public ReadOnly Property REQ_CARLIKE As String
        Get
            Return _REQ_CARLIKE
        End Get
    End Property

    ''' <summary>
    ''' The base class has no connection and returns Nothing; a subclass overrides this to expose
    ''' its engine's connection object.
    ''' </summary>
    Public Overridable ReadOnly Property ObjConnexion As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Nothing in the base class; the Access override returns the open OleDbTransaction, or Nothing
    ''' when no transaction is open.
    ''' </summary>
    Public Overridable ReadOnly Property ObjTransaction As Object
        Get
            Return Nothing
        End Get
    End Property

    ' Accesseurs diagnostic
    Public Property NbreRequete As Integer
        Get
            Return _nbreRequete
        End Get
        Set(value As Integer)
            _nbreRequete = value
        End Set
    End Property

    Public Property DureeExecutionDerniereRequete As Double
        Get
            Return _dureeExecDerniereRequete
        End Get
        Set(value As Double)
            _dureeExecDerniereRequete = value
        End Set
    End Property

    Public Property DerniereRequete As String
        Get
            Return _derniereRequete
        End Get
        Set(value As String)
            _derniereRequete = value
        End Set
    End Property

#End Region

#End Region

    ' Constructeurs public -------------------------------------------------------------

#Region "Constructeurs public"

#Region "New()"

    ''' <summary>
    ''' Parameters go through the properties so that Nothing becomes an empty string. The mutex is
    ''' created here, once, before any query can run.
    ''' </summary>
    Public Sub New(serveur As String, nomBase As String, utilisateur As String, motDePasse As String)
        Me.Serveur = serveur
        Me.NomBase = nomBase
        Me.Utilisateur = utilisateur
        Me.MotDePasse = motDePasse
        ' Verrou d'accès à la base de données (Plusieurs threads peuvent accéder à la bdd)
        _mutex = New System.Threading.Mutex()
    End Sub

    Public Sub New()
        ' Every connection setting ends up as an empty string through the property setters.
        Me.New(Nothing, Nothing, Nothing, Nothing)
    End Sub

#End Region ' /New()

#End Region

    ' Fonctions et procédures public ---------------------------------------------------

#Region "Fonctions et procédures public"

#Region "Gestion de la base"

    ''' <summary>
    ''' These base methods have empty bodies, so they return the Visual Basic default (False, 0 or
    ''' Nothing) until a subclass overrides them.
    ''' </summary>
    Public Overridable Function OuvreBDD() As Boolean
    End Function

    Public Overridable Function FermeBDD() As Boolean
    End Function

#End Region

#Region "Exécution de requêtes"

    ''' <summary>
    ''' In the Access override the result is the number of affected rows, or -1 on failure with
    ''' messageErreur filled.
    ''' </summary>
    Public Overridable Function ExecuteRequete(ByVal requete As String, Optional ByRef messageErreur As String = "", Optional timeOutRequete As Integer = 30, Optional afficherErreur As Boolean = True) As Integer
        ' Exécute une requête quelconque
    End Function

    Public Overridable Function ExecuteRequeteScalar(ByVal requete As String, Optional ByRef messageErreur As String = "", Optional timeOutRequete As Integer = 30) As Object
        ' Retourne une simple chaine correspondant à la requete
    End Function

    ''' <summary>
    ''' dtResultats is ByRef: a Nothing dataset is created by the override, and an existing one
    ''' receives the new table.
    ''' </summary>
    Public Overridable Function ExecuteSelect(ByVal reqSQL As String, ByRef dtResultats As DataSet, Optional ByVal nomTable As String = Nothing, Optional ByRef messageErreur As String = "", Optional ByVal timeOutRequete As Integer = 30) As Boolean
    End Function

    Public Overridable Function ExecuteReader(reqSQL As String, Optional ByRef messageErreur As String = "", Optional timeOutRequete As Integer = 30) As Object
        ' Retourne un Data Reader pour la requete
    End Function

#Region "Execute NonQuery avec paramètres"
' Edite le string de la requete (doit contenir les marqueurs de paramètres appropriés au système de Base de données) 
' puis transforme les paramètres dans l'ordre ou ils sont spécifiés (TRES IMPORTANT)

    Public Overridable Function InitialiseExecuteNonQuery() As Boolean

    End Function

    Public Overridable Function AjoutParametreExecuteNonQuery(ByVal nomParametre As String, ByVal typeParametre As SqlDbType, ByVal valeurParametre As Object) As Boolean

    End Function

    ''' <summary>
    ''' The base class returns an empty string, so a query built without an override loses its text.
    ''' </summary>
    Public Overridable Function FormatParametresRequete(ByVal reqSQL As String) As String
        Return String.Empty
    End Function
#End Region

#End Region

#Region "Transactions"

    ''' <summary>
    ''' In the Access override the mutex is taken here and held until ValideTransaction or
    ''' AnnuleTransaction releases it.
    ''' </summary>
    Public Overridable Function DebutTransaction() As Boolean
        'Se base sur la connexion idoine et déclenche une transaction
    End Function

    Public Overridable Function ValideTransaction() As Boolean
        ' Se base sur la transaction idoine, la valide
    End Function

    Public Overridable Function AnnuleTransaction() As Boolean
        ' Se base sur la transaction idoine, l'annule
    End Function

    Public Overridable Function TransactionEnCours() As Boolean
        ' Se base sur l'état d'une transaction, pour renvoyer si une transaction est en cours ou pas
    End Function

#End Region

#Region "Formatage/Validation de commandes"

    Public Overridable Function RenvoiRequeteSystemDate() As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Wraps the text in single quotes and doubles any embedded quote. For example, O'Neil becomes
    ''' 'O''Neil'. Nothing gives '', the empty SQL literal.
    ''' </summary>
    Public Overridable Function DoubleLesQuotes(ByVal chaine As String) As String
        Dim reponse As String

        If chaine IsNot Nothing Then
            reponse = "'" & chaine.Replace("'", "''") & "'"
        Else
            reponse = "''"
        End If

        Return reponse
    End Function

    Public Overridable Function DoubleLesQuotesLike(ByVal chaine As String, ByVal position As ePositionCarLike) As String
        Dim reponse As String

        ' Both Nothing and an empty string give '', with no wildcard at all, so an empty search
        ' term matches only empty values.
        If Not String.IsNullOrEmpty(chaine) Then
            Select Case position
                Case ePositionCarLike.LES_DEUX
                    ' With the Access wildcard %, l'an becomes '%l''an%': the quote is doubled
                    ' before the wildcards are added.
                    reponse = String.Format("'{0}{1}{0}'", _REQ_CARLIKE, chaine.Replace("'", "''"))
                Case ePositionCarLike.AVANT
                    reponse = String.Format("'{0}{1}'", _REQ_CARLIKE, chaine.Replace("'", "''"))
                Case ePositionCarLike.APRES
                    ' The arguments are swapped in the format string, so the wildcard follows the
                    ' text: abc becomes 'abc%'.
                    reponse = String.Format("'{1}{0}'", _REQ_CARLIKE, chaine.Replace("'", "''"))
                Case Else
                    ' A position value outside the enum yields the empty literal instead of
                    ' raising an error.
                    reponse = "''"
            End Select
        Else
            reponse = "''"
        End If

        Return reponse
    End Function


    Public Overridable Function FormatDate(ByVal dateAFormater As DateTime, Optional ByVal formatage As eFormatageDate = eFormatageDate.LES_DEUX) As String
        Return String.Empty
    End Function

    Public Overridable Function RenvoiBoolean(ByVal bool As Boolean) As String
        If bool Then
            Return _REQ_BOOLEAN_TRUE
        Else
            Return _REQ_BOOLEAN_FALSE
        End If
    End Function

    Public Overridable Function FormatConcat(listeElements As List(Of String)) As String

        Return String.Empty
    End Function

#End Region

#Region "Fonctions utilitaires diverses"

    Public Overridable Function RetourneListeDesTables() As ArrayList

        Return Nothing

    End Function

    ''' <summary>
    ''' Opens a separate, short-lived connection from the given string. It does not use this
    ''' instance's connection or its mutex.
    ''' </summary>
    Protected Function RetourneListeDesTablesOleDB(chaineConnexionOleBD As String) As ArrayList

        Dim retourneListe As New ArrayList
        Dim Conn As System.Data.OleDb.OleDbConnection = Nothing
        Dim dtTables As DataTable = Nothing

        Try
            Conn = New OleDb.OleDbConnection(chaineConnexionOleBD)

            Conn.Open()

            ' The restriction array follows the OLE DB Tables schema order (catalog, schema, name,
            ' type). Filtering on TABLE keeps user tables and leaves out views and system tables.
            dtTables = Conn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

            For i As Integer = 0 To dtTables.Rows.Count - 1
                ' Column 2 of that schema rowset is TABLE_NAME.
                retourneListe.Add(dtTables.Rows(i)(2).ToString)
            Next

            Return retourneListe

        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionBD.RetourneListeDesTables", LoggingManager.eTypeLogApplication.Log_Seul)
            ' Any failure is logged and an empty list is returned, so callers cannot tell an error
            ' from a database with no tables.
            Return New ArrayList
        Finally
            ' Runs after either Return, so the temporary connection is always closed.
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Factory: picks the concrete class from the configured driver, fills objGestionBDAConnecter
    ''' with it, then opens the connection. It returns True only when OuvreBDD succeeds.
    ''' </summary>
    Public Shared Function ConnexionBD(ByVal fichierDeConfig As FichierConfigWelvovo, ByRef objGestionBDAConnecter As GestionBD) As Boolean

        Select Case fichierDeConfig.BDPilote
            Case VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER
                objGestionBDAConnecter = New GestionBDSqlServer(fichierDeConfig.BDServeur, fichierDeConfig.BDNomBase, fichierDeConfig.BDUtilisateur, fichierDeConfig.BDMotDePasse)
            Case VariablesConstantesOnyx.etypeBaseDonnees.MYSQL
            Case Else
                ' A driver value not listed here returns False.
                GoTo LBL_ERREUR
        End Select

        ' The object stays assigned to the ByRef argument even when opening fails and False is
        ' returned.
        If Not objGestionBDAConnecter.OuvreBDD Then GoTo LBL_ERREUR

        Return True

LBL_ERREUR:

        Return False


    End Function

    Public Enum eFormatageDate
        LES_DEUX = 0 ' date complete
        DATE_SEULE = 1
        HEURE_SEULE = 2
    End Enum

    Public Enum ePositionCarLike
        LES_DEUX = 0
        AVANT = 1
        APRES = 2
    End Enum


    ''' <summary>
    ''' Reads one row of the table mainly to obtain its column structure. It returns an empty
    ''' DataTable on failure.
    ''' </summary>
    Public Overridable Function ChargeInfosTable(ByVal nomTable As String) As DataTable
        Dim dsResults As DataSet = Nothing
        Dim reqSQL As String
        Dim retour As DataTable

        Try

            ' The table name is concatenated directly into the SQL, so it must be a valid table
            ' identifier.
            reqSQL = "SELECT TOP 1 * FROM " & nomTable
            If ExecuteSelect(reqSQL, dsResults, nomTable) Then
                retour = dsResults.Tables(nomTable)
                ' A DataTable can belong to only one DataSet. Removing it from dsResults lets it
                ' be returned on its own.
                dsResults.Tables.Remove(nomTable)
                Return retour
            End If

            Return New DataTable
        Catch ex As Exception
            LoggingManager.LogException(ex, "frmParametrageTaches.ChargeInfosTable : " & nomTable, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataTable
        End Try
    End Function

#End Region

#End Region


End Class
