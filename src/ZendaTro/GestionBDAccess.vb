Option Compare Text

Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Text
Imports ZendaTro.Welvovo.Core

''' <summary>
''' Access implementation over OLE DB. One connection and one command object serve every call; the
''' inherited mutex serialises calls from different threads. Literal formatting follows Access
''' syntax: #date#, -1 for true and &amp; for concatenation.
''' </summary>
Public Class GestionBDAccess
    Inherits GestionBD

#Region "Membres"

    ''' <summary>
    ''' Command text, timeout, transaction and parameters on this shared command are overwritten by
    ''' each call. That shared state is why every execution method waits on the mutex first.
    ''' </summary>
    Dim _AccessConnexion As OleDbConnection
    Dim _AccessCommand As OleDbCommand
    ''' <summary>
    ''' Not Nothing only between DebutTransaction and ValideTransaction or AnnuleTransaction. Each
    ''' execution method attaches it to the command.
    ''' </summary>
    Dim _objetTransaction As OleDbTransaction
    ''' <summary>
    ''' Parameter names in the order they were added. FormatParametresRequete walks this list to
    ''' replace the delimited markers.
    ''' </summary>
    Private _parametresAccessCommand As ArrayList

    ''' <summary>
    ''' Provider and data-source keyword. OuvreBDD appends the file path after it.
    ''' </summary>
    Const PREFIXE_CHAINE As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source="
    ''' <summary>
    ''' Password keyword. OuvreBDD always appends it, even when the password is empty.
    ''' </summary>
    Const PREFIXE_PASSWORD As String = "Jet OLEDB:Database Password="

#Region "Propriétés"

    Public Overrides ReadOnly Property ObjConnexion As Object
        Get
            Return _AccessConnexion
        End Get
    End Property


    Public Overrides ReadOnly Property ObjTransaction As Object
        Get
            Return _objetTransaction
        End Get
    End Property

#End Region

#End Region

    ' Constructeurs public -------------------------------------------------------------

#Region "Constructeurs public"

#Region "New()"

    ''' <summary>
    ''' New : Si on utilise cette version du constructeur, il faut systématiquement dans la foulée appeler
    '''       la fonction OuvreBDD() qui se chargera d'effectuer une connexion de base à la bdd avant d'exécuter 
    '''       les autres requêtes
    ''' </summary>
    ''' <param name="serveur"></param>
    ''' <param name="nomBase"></param>
    ''' <param name="motDePasse"></param>
    ''' <remarks></remarks>

    Public Sub New(serveur As String, nomBase As String, motDePasse As String)
        ' No user name is passed, so Utilisateur becomes an empty string; OuvreBDD never uses it.
        MyBase.New(serveur, nomBase, Nothing, motDePasse)

        ' Le type de gestionnaire de base de données est Access
        _typeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS

        ' On initialise les variables spécfiques aux différents moteurs

        ' - Traduction de NULL
        _REQ_NULL = " IS NULL"
        _REQ_NOT_NULL = " IS NOT NULL"

        ' - Traduction de boolean (TRUE/FALSE)
        _REQ_BOOLEAN_TRUE = "-1"
        ' Access stores True as -1 and False as 0. RenvoiBoolean returns these strings for use in
        ' SQL text.
        _REQ_BOOLEAN_FALSE = "0"

        ' - caractère Like
        _REQ_CARLIKE = "%"

    End Sub

    Public Sub New()
        Me.New(Nothing, Nothing, Nothing)
    End Sub

#End Region ' /New()

#End Region


    ' Fonctions et procédures public ---------------------------------------------------

#Region "Fonctions et procédures public"

#Region "Gestion de la base"

    ''' <summary>
    ''' Must succeed before any Execute method is called, because it creates both the connection and
    ''' the shared command those methods use.
    ''' </summary>
    Public Overrides Function OuvreBDD() As Boolean
        Dim chaineConnexion As String = String.Empty

        Try
            ' With no base name, it returns False without trying to connect.
            If Not String.IsNullOrEmpty(Me.NomBase) Then
                chaineConnexion = PREFIXE_CHAINE
                ' Serveur is the folder and NomBase the file name, joined with a backslash. For
                ' example, folder X and file b.accdb give Data Source=X\b.accdb.
                chaineConnexion = chaineConnexion & Me.Serveur & "\" & Me.NomBase & ";"
                chaineConnexion = chaineConnexion & PREFIXE_PASSWORD & Me.MotDePasse & ";"


                ' Création de l'objet de connexion puis ouverture de la connexion
                _AccessConnexion = New OleDbConnection
                _AccessConnexion.ConnectionString = chaineConnexion
                _AccessConnexion.Open()

                ' On crée la structure de commande
                _AccessCommand = New OleDbCommand
                _AccessCommand.Connection = _AccessConnexion

                _AccessCommand.CommandType = CommandType.Text

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionBDACCESSServeur.OuvreBDD", LoggingManager.eTypeLogApplication.Log_Seul)

            ' An error whose message names the Access provider is rethrown as a new exception. Any
            ' other error is logged, and the method returns False.
            If ex.Message.Contains("Microsoft.ACE.OLEDB.12.0") Then
                Throw New Exception("Erreur avec le Runtime Access")
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Disposes the command before the connection and sets both to Nothing, so OuvreBDD can later
    ''' open a fresh pair.
    ''' </summary>
    Public Overrides Function FermeBDD() As Boolean
        Try

            If _AccessCommand IsNot Nothing Then
                _AccessCommand.Dispose()
                _AccessCommand = Nothing
            End If

            If _AccessConnexion IsNot Nothing Then
                _AccessConnexion.Close()
                _AccessConnexion.Dispose()
                _AccessConnexion = Nothing
            End If
            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionBDACCESSServeur.FermeBDD", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

#End Region

#Region "Exécution de requêtes"

    Public Overrides Function ExecuteSelect(reqSQL As String,
                                            ByRef dsResultats As DataSet,
                                            Optional nomTable As String = Nothing,
                                            Optional ByRef messageErreur As String = "",
                                            Optional timeOutRequete As Integer = 30) As Boolean
        Dim adaptateur As OleDbDataAdapter = Nothing

        ' Waits before the Try, so the Finally block only releases a mutex this thread actually
        ' holds. Re-entry makes the wait pass immediately inside a transaction started on the same
        ' thread.
        ObjMutex.WaitOne()
        Try
            Communs.nbRequetes += 1
            _AccessCommand.CommandText = reqSQL
            ' Outside a transaction this assigns Nothing; inside one, the statement joins the open
            ' transaction.
            _AccessCommand.Transaction = _objetTransaction
            _AccessCommand.CommandTimeout = timeOutRequete
            adaptateur = New OleDbDataAdapter(_AccessCommand)
            ' A dataset passed in is reused, and the new table is filled into it alongside any
            ' existing tables.
            If dsResultats Is Nothing Then
                dsResultats = New DataSet
            End If
            ' In Visual Basic a string compared with = Nothing is also True when it is empty. An
            ' empty name therefore goes to Fill(dsResultats), which names the table "Table".
            If nomTable = Nothing Then
                adaptateur.Fill(dsResultats)
            Else
                adaptateur.Fill(dsResultats, nomTable)
            End If

            Return True
        Catch ex As Exception
            ' The error text and the query go back through messageErreur as well as to the log.
            messageErreur = ex.Message & vbCr & "GestionBDAccess.ExecuteRequete -> " & reqSQL
            LoggingManager.LogException(ex, "GestionBDAccess.GestionBDAccess -> " & reqSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        Finally
            ' Released in Finally, so a failed query does not leave the database locked for other
            ' threads.
            ObjMutex.ReleaseMutex()
            If adaptateur IsNot Nothing Then
                adaptateur.Dispose()
            End If
            adaptateur = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Returns the affected row count, or -1 on failure. afficherErreur only controls logging;
    ''' messageErreur is filled either way.
    ''' </summary>
    Public Overrides Function ExecuteRequete(ByVal reqSQL As String, Optional ByRef messageErreur As String = "", Optional timeOutRequete As Integer = 30, Optional afficherErreur As Boolean = True) As Integer

        ObjMutex.WaitOne()
        Try
            Communs.nbRequetes += 1
            _AccessCommand.CommandText = reqSQL
            _AccessCommand.Transaction = _objetTransaction
            _AccessCommand.CommandTimeout = timeOutRequete

            Return _AccessCommand.ExecuteNonQuery
        Catch ex As Exception
            messageErreur = ex.Message & vbCr & "GestionBDAccess.ExecuteRequete -> " & reqSQL
            If afficherErreur Then
                LoggingManager.LogException(ex, "GestionBDAccess.ExecuteRequete -> " & reqSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            End If
            Return -1
        Finally
            ObjMutex.ReleaseMutex()
        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the first row. It also returns Nothing both on error and when
    ''' the query yields no rows. This method does not increment Communs.nbRequetes.
    ''' </summary>
    Public Overrides Function ExecuteRequeteScalar(ByVal reqSQL As String, Optional ByRef messageErreur As String = "", Optional timeOutRequete As Integer = 30) As Object

        ObjMutex.WaitOne()
        Try
            _AccessCommand.CommandText = reqSQL
            _AccessCommand.Transaction = _objetTransaction
            _AccessCommand.CommandTimeout = timeOutRequete

            Return _AccessCommand.ExecuteScalar
        Catch ex As Exception
            messageErreur = ex.Message & vbCr & "GestionBDAccess.ExecuteRequeteScalar -> " & reqSQL
            LoggingManager.LogException(ex, "GestionBDAccess.ExecuteRequeteScalar -> " & reqSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        Finally
            ObjMutex.ReleaseMutex()
        End Try

    End Function


    ''' <summary>
    ''' Returns a reader over the rows, which are read in full before the lock is released so that
    ''' another query cannot reuse the shared command while they are read, but the Integer -1 on
    ''' failure, so callers must check the type of the result.
    ''' </summary>
    Public Overrides Function ExecuteReader(ByVal reqSQL As String, Optional ByRef messageErreur As String = "", Optional timeOutRequete As Integer = 30) As Object
        ObjMutex.WaitOne()
        Try
            _AccessCommand.CommandText = reqSQL
            _AccessCommand.Transaction = _objetTransaction
            _AccessCommand.CommandTimeout = timeOutRequete

            Using lecteur As OleDbDataReader = _AccessCommand.ExecuteReader
                Dim table As New DataTable
                table.Load(lecteur)
                Return table.CreateDataReader()
            End Using

        Catch ex As Exception
            messageErreur = ex.Message & vbCr & "GestionBDAccess.ExecuteReader -> " & reqSQL
            LoggingManager.LogException(ex, "GestionBDAccess.ExecuteReader -> " & reqSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        Finally
            ObjMutex.ReleaseMutex()
        End Try
    End Function

#Region "Gestion des commandes préparées avec table de paramètres"
    'Création sur toutes les bases pour éviter une erreur à la compil!

    Public Overrides Function InitialiseExecuteNonQuery() As Boolean
        Try
            ' Parameters stay attached to the shared command and travel with every later query
            ' until this clears them. Call it before building each parameterised statement.
            _AccessCommand.Parameters.Clear()
            ' Needs OuvreBDD first; without the command, the exception is caught and the method
            ' returns False.
            _parametresAccessCommand = New ArrayList
            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionBDAccess.DebutExecuteNonQuery", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Requires InitialiseExecuteNonQuery first; otherwise the name list is Nothing, and the
    ''' failure is logged and returns False.
    ''' </summary>
    Public Overrides Function AjoutParametreExecuteNonQuery(ByVal nomParametre As String, ByVal typeParametre As SqlDbType, ByVal valeurParametre As Object) As Boolean
        Try
            ' AddWithValue receives typeParametre as the initial value. The assignment that
            ' follows replaces it with valeurParametre.
            _AccessCommand.Parameters.AddWithValue(nomParametre, typeParametre).Value = valeurParametre
            _parametresAccessCommand.Add(nomParametre)
            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionBDAccess.AjoutParametreExecuteNonQuery : " & nomParametre, LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

    Public Overrides Function FormatParametresRequete(ByVal reqSQL As String) As String
        Try
            Dim nomParam As String
            For i As Integer = 0 To _parametresAccessCommand.Count - 1
                nomParam = _parametresAccessCommand(i).ToString
                reqSQL = reqSQL.Replace(CHAINE_PARAMETRE & nomParam & CHAINE_PARAMETRE, "?")
            Next

            Return reqSQL

        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionBDAccess.FormatParametresRequete : " & reqSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            ' An empty string comes back when replacement fails, for instance when no name list
            ' exists yet.
            Return ""
        End Try
    End Function
#End Region

#End Region

#Region "Formatage/Validation de commandes"

    ' Formate une date
    Public Overrides Function FormatDate(ByVal dateAFormater As DateTime, Optional ByVal formatage As GestionBD.eFormatageDate = GestionBD.eFormatageDate.LES_DEUX) As String
        ' Il existe plusieurs cas de figure:
        ' 1) La date est vide dans ce cas on renvoie 'NULL' (sans quotes)
        ' 2) La date est une date complete dans ce cas elle peut etre formatée pour ne renvoyer que la partie voulue
        ' 3) La date fournie est antérieure à 1900 dans ce cas on ne formate que l'heure
        ' 
        ' On retourne le tout format #MM/dd/yyyy HH:mm:ss#
        If dateAFormater <> Nothing Then
            ' Only the date part is compared, so any date before 1900 takes this branch whatever
            ' its time.
            If DateTime.Parse(dateAFormater.Date.ToShortDateString) < #1/1/1900# Then
                ' In this format pattern, 01 and 1900 are literal text. Only the time comes from
                ' the value, for example #01/01/1900 14:30:00#.
                Return "#" & dateAFormater.ToString("01/01/1900 HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"
            Else
                Select Case formatage
                    ' Date et heure:
                    Case GestionBD.eFormatageDate.LES_DEUX
                        ' For example, 5 March 2021 at 14:30 gives #03/05/2021 14:30:00#, month
                        ' first. Each / is written as a slash whatever the culture.
                        Return "#" & dateAFormater.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"

                        ' Date seule
                    Case GestionBD.eFormatageDate.DATE_SEULE
                        Return "#" & dateAFormater.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"

                        ' Heure seule
                    Case GestionBD.eFormatageDate.HEURE_SEULE
                        Return "#" & dateAFormater.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"

                    Case Else
                        ' A formatage value outside the enum yields the unquoted NULL keyword.
                        Return "NULL"
                End Select
            End If

        Else
            ' Nothing for a DateTime is DateTime.MinValue, so an unset date is written as SQL
            ' NULL.
            Return "NULL"
        End If
    End Function

    ''' <summary>
    ''' Joins the elements with the Access &amp; operator inside parentheses. For example, a, b and
    ''' c give (a &amp; b &amp; c), and an empty list gives an empty string.
    ''' </summary>
    Public Overrides Function FormatConcat(listeElements As List(Of String)) As String
        Dim concat As New StringBuilder

        If listeElements.Count > 0 Then
            concat.AppendFormat("({0}", listeElements(0))
            If listeElements.Count > 1 Then
                For i As Integer = 1 To listeElements.Count - 1
                    ' Elements are inserted as they are, so text literals must already be quoted,
                    ' for example with DoubleLesQuotes.
                    concat.AppendFormat(" & {0}", listeElements(i))
                Next
            End If
            concat.Append(")")
        End If

        Return concat.ToString
    End Function

#End Region

#End Region

#Region "Transactions"

    Public Overrides Function DebutTransaction() As Boolean
        'Déclenche une transaction
        Try
            ' The mutex is held from here until ValideTransaction or AnnuleTransaction. Other
            ' threads block for the whole transaction, and the closing call must run on this same
            ' thread.
            ObjMutex.WaitOne()
            ' The transaction is not attached to the command here; each Execute method attaches it
            ' on its next call.
            _objetTransaction = _AccessConnexion.BeginTransaction()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Overrides Function ValideTransaction() As Boolean
        ' Se base sur la transaction idoine, la valide
        Try
            _objetTransaction.Commit()
            ' Clearing the field makes TransactionEnCours return False and stops later statements
            ' from joining the finished transaction.
            _objetTransaction = Nothing
            Return True
        Catch ex As Exception
            Try
                _objetTransaction.Rollback()
            Catch
            End Try
            _objetTransaction = Nothing
            Return False
        Finally
            ' Releases the wait taken in DebutTransaction, whether or not the commit succeeded.
            ObjMutex.ReleaseMutex()
        End Try

    End Function

    Public Overrides Function AnnuleTransaction() As Boolean
        ' Se base sur la transaction idoine, l'annule

        Try
            ' Undoes every statement run through the shared command since DebutTransaction.
            _objetTransaction.Rollback()

            _objetTransaction = Nothing
            Return True
        Catch ex As Exception
            Return False
        Finally
            ObjMutex.ReleaseMutex()
        End Try

    End Function

    Public Overrides Function TransactionEnCours() As Boolean
        ' True exactly while a transaction started by DebutTransaction has not yet been committed
        ' or rolled back.
        Return (Not (_objetTransaction Is Nothing))
    End Function

#End Region

End Class
