Option Compare Text
Imports System.Data.SqlClient
Imports System.Text
''' <summary>
''' Implements the SQL Server side of GestionBD with a single connection and one shared SqlCommand
''' that every query method reuses. Each execution takes ObjMutex before it rewrites the command
''' text, transaction and timeout.
''' </summary>
Public Class GestionBDSqlServer
    Inherits GestionBD
    ''' <summary>
    ''' Created by OuvreBDD and closed by FermeBDD; it is Nothing while no session is open.
    ''' </summary>
    Private _SQLConn As SqlConnection
    ''' <summary>
    ''' This is the only command object. ExecuteSelect, ExecuteRequete, ExecuteRequeteScalar,
    ''' ExecuteReader and the parameter methods all overwrite its state, so parameters added here
    ''' stay attached to every later statement until InitialiseExecuteNonQuery clears them.
    ''' </summary>
    Private _SQLCommand As SqlCommand

    ''' <summary>
    ''' Set between DebutTransaction and ValideTransaction or AnnuleTransaction. Every execution
    ''' assigns it to the command, so statements run during that span join the open transaction.
    ''' </summary>
    Private _objetTransaction As SqlTransaction

    ''' <summary>
    ''' Holds the parameter names without the "@" prefix, in the order they were added.
    ''' FormatParametresRequete uses them to rewrite placeholders.
    ''' </summary>
    Private _parametresSQLCommand As ArrayList


    Public Overrides ReadOnly Property ObjConnexion() As Object
        Get
            Return _SQLConn
        End Get
    End Property
    Public Overrides ReadOnly Property ObjTransaction() As Object
        Get
            Return _objetTransaction
        End Get
    End Property

    Public Sub New(ByVal serveur As String, ByVal nomBase As String, ByVal utilisateur As String, ByVal motDePasse As String)
        MyBase.New(serveur, nomBase, utilisateur, motDePasse)

        ' These are the SQL Server spellings of null tests, bit literals and the LIKE wildcard.
        _typeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER

        _REQ_NULL = " IS NULL"
        _REQ_NOT_NULL = " IS NOT NULL"
        _REQ_BOOLEAN_TRUE = "1"
        _REQ_BOOLEAN_FALSE = "0"
        _REQ_CARLIKE = "%"

    End Sub

    ''' <summary>
    ''' With all four values Nothing, OuvreBDD returns False while Serveur stays empty.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Builds the connection string from the stored settings, opens the connection and prepares the
    ''' shared text command. Any exception is logged and turns into False.
    ''' </summary>
    Public Overrides Function OuvreBDD() As Boolean
        Dim connexionString As String = String.Empty

        Try


            ' An empty server name skips the connection entirely, so the connection and the
            ' command both stay Nothing.
            If Not String.IsNullOrEmpty(Serveur) Then
                connexionString &= "Initial Catalog=" & NomBase & ";"
                connexionString &= "Data Source=" & Serveur & ";"
                ' The User Id and Password keys are added only when their values are non-empty.
                If Not String.IsNullOrEmpty(Utilisateur) Then
                    connexionString &= "User Id=" & Utilisateur & ";"
                End If
                If Not String.IsNullOrEmpty(MotDePasse) Then
                    connexionString &= "Password=" & MotDePasse & ";"
                End If

                _SQLConn = New SqlClient.SqlConnection()
                _SQLConn.ConnectionString = connexionString
                _SQLConn.Open()

                _SQLCommand = New SqlClient.SqlCommand()
                _SQLCommand.Connection = _SQLConn
                _SQLCommand.CommandType = CommandType.Text

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "GestionBDSqlServer.OuvreBDD", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Disposes the command and then the connection. Both are set to Nothing, so a second call does
    ''' nothing and returns True, and OuvreBDD can open a new session afterwards.
    ''' </summary>
    Public Overrides Function FermeBDD() As Boolean
        Try
            If Not _SQLCommand Is Nothing Then
                _SQLCommand.Dispose()
                _SQLCommand = Nothing
            End If
            If Not _SQLConn Is Nothing Then
                _SQLConn.Close()
                _SQLConn.Dispose()
                _SQLConn = Nothing
            End If
            Return True

        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "GestionBDSqlServer.FermeBDD", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Fills dsResultats from reqSQL through a SqlDataAdapter wrapped around the shared command. A
    ''' caller's existing DataSet is filled in place. Returns False and sets messageErreur on
    ''' failure.
    ''' </summary>
    Public Overrides Function ExecuteSelect(ByVal reqSQL As String, ByRef dsResultats As DataSet, Optional nomTable As String = Nothing, Optional ByRef messageErreur As String = "", Optional timeOutRequete As Integer = 30) As Boolean
        Dim adapteur As SqlDataAdapter = Nothing
        ' start is taken before waiting on the lock, so the recorded duration here includes the
        ' time spent waiting.
        Dim start As Date = Date.Now

        ObjMutex.WaitOne()
        Try
            _SQLCommand.CommandText = reqSQL
            _SQLCommand.Transaction = _objetTransaction
            _SQLCommand.CommandTimeout = timeOutRequete
            adapteur = New SqlDataAdapter(_SQLCommand)
            If dsResultats Is Nothing Then
                dsResultats = New DataSet()
            End If

            ' With Option Compare Text, comparing to Nothing treats Nothing as an empty string.
            ' Both a missing name and "" therefore use Fill without a table name.
            If nomTable = Nothing Then
                adapteur.Fill(dsResultats)
            Else
                adapteur.Fill(dsResultats, nomTable)
            End If

            Return True
        Catch ex As Exception
            messageErreur = ex.Message & vbCr & "GestionBDSqlServer.ExecuteRequete -> " & reqSQL
            Welvovo.Core.LoggingManager.LogException(ex, "GestionBDSqlServer.ExecuteSelect -> " & reqSQL, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        Finally
            ' Statistics are updated on failure too, so NbreRequete counts attempts rather than
            ' successes.
            If adapteur IsNot Nothing Then
                adapteur.Dispose()
            End If
            adapteur = Nothing
            NbreRequete += 1
            DureeExecutionDerniereRequete = (Date.Now - start).TotalMilliseconds
            DerniereRequete = reqSQL
            ObjMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' Runs a statement with no result set and returns the row count reported by ExecuteNonQuery,
    ''' or -1 after an exception. afficherErreur only controls whether the error is logged;
    ''' messageErreur is always set.
    ''' </summary>
    Public Overrides Function ExecuteRequete(ByVal reqSQL As String, Optional ByRef messageErreur As String = "", Optional timeOutRequete As Integer = 30, Optional ByVal afficherErreur As Boolean = True) As Integer
        ObjMutex.WaitOne()
        Dim cmd As SqlCommand
        ' Unlike ExecuteSelect, timing starts after the lock is acquired.
        Dim start As Date = Date.Now

        Try
            cmd = _SQLCommand
            cmd.CommandText = reqSQL
            cmd.Transaction = _objetTransaction
            cmd.CommandTimeout = timeOutRequete
            Return cmd.ExecuteNonQuery()
        Catch ex As Exception
            messageErreur = ex.Message & vbCr & "GestionBDSqlServer.ExecuteRequete -> " & reqSQL
            If afficherErreur Then Welvovo.Core.LoggingManager.LogException(ex, "GestionBDSqlServer.ExecuteRequete -> " & reqSQL, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        Finally
            NbreRequete += 1
            DureeExecutionDerniereRequete = (Date.Now - start).TotalMilliseconds
            DerniereRequete = reqSQL
            ObjMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when an exception occurs.
    ''' messageErreur then carries the error text and the query.
    ''' </summary>
    Public Overrides Function ExecuteRequeteScalar(ByVal reqSQL As String, Optional ByRef messageErreur As String = "", Optional timeOutRequete As Integer = 30) As Object
        ObjMutex.WaitOne()
        Dim start As Date = Date.Now

        Try
            _SQLCommand.CommandText = reqSQL
            _SQLCommand.Transaction = _objetTransaction
            _SQLCommand.CommandTimeout = timeOutRequete
            Return _SQLCommand.ExecuteScalar()
        Catch ex As Exception
            messageErreur = ex.Message & vbCr & "GestionBDSqlServer.ExecuteRequeteScalar -> " & reqSQL

            Welvovo.Core.LoggingManager.LogException(ex, "GestionBDSqlServer.ExecuteRequeteScalar -> " & reqSQL, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        Finally
            NbreRequete += 1
            DureeExecutionDerniereRequete = (Date.Now - start).TotalMilliseconds
            DerniereRequete = reqSQL
            ObjMutex.ReleaseMutex()
        End Try

    End Function

    ''' <summary>
    ''' Returns a reader over the rows, which are read in full before the lock is released so that
    ''' another query cannot reuse the shared command while they are read, or -1 after an
    ''' exception. Callers must test the type of the result before reading from it.
    ''' </summary>
    Public Overrides Function ExecuteReader(ByVal reqSQL As String, Optional ByRef messageErreur As String = "", Optional timeOutRequete As Integer = 30) As Object
        ObjMutex.WaitOne()
        Dim start As Date = Date.Now

        Try
            _SQLCommand.CommandText = reqSQL
            _SQLCommand.Transaction = _objetTransaction
            _SQLCommand.CommandTimeout = timeOutRequete
            Using lecteur As SqlDataReader = _SQLCommand.ExecuteReader()
                Dim table As New DataTable
                table.Load(lecteur)
                Return table.CreateDataReader()
            End Using
        Catch ex As Exception
            messageErreur = ex.Message & vbCr & "GestionBDSqlServer.ExecuteReader -> " & reqSQL
            Welvovo.Core.LoggingManager.LogException(ex, "GestionBDSqlServer.ExecuteReader -> " & reqSQL, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        Finally
            NbreRequete += 1
            DureeExecutionDerniereRequete = (Date.Now - start).TotalMilliseconds
            DerniereRequete = reqSQL
            ObjMutex.ReleaseMutex()
        End Try
    End Function

#Region "Insertion par paramètres"
    ''' <summary>
    ''' Starts a parameterised statement. It empties the command's parameter collection and the name
    ''' list; it must be called before AjoutParametreExecuteNonQuery, because that method adds to
    ''' this list.
    ''' </summary>
    Public Overrides Function InitialiseExecuteNonQuery() As Boolean
        Try
            _SQLCommand.Parameters.Clear()
            _parametresSQLCommand = New ArrayList
            Return True
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "GestionBDSqlServer.DebutExecuteNonQuery", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a typed parameter named "@" plus nomParametre to the shared command and records the
    ''' bare name for FormatParametresRequete.
    ''' </summary>
    Public Overrides Function AjoutParametreExecuteNonQuery(ByVal nomParametre As String, ByVal typeParametre As SqlDbType, ByVal valeurParametre As Object) As Boolean
        Try
            _SQLCommand.Parameters.Add("@" & nomParametre, typeParametre).Value = valeurParametre
            _parametresSQLCommand.Add(nomParametre)

            Return True
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "GestionBDSqlServer.AjoutParametreExecuteNonQuery : " & nomParametre, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

    Public Overrides Function FormatParametresRequete(reqSQL As String) As String
        Try

            Dim numParam As Integer
            Dim parametre As String

            For numParam = 0 To _parametresSQLCommand.Count - 1
                parametre = _parametresSQLCommand(numParam).ToString
                reqSQL = reqSQL.Replace(CHAINE_PARAMETRE & parametre & CHAINE_PARAMETRE, "@" & parametre)
            Next

            Return reqSQL
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "GestionBDSqlServer.FormatParametresRequete : " & reqSQL, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return ""
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Lists the tables through OLE DB on a separate connection built from the same settings, not
    ''' through _SQLConn. Returns an empty list on failure.
    ''' </summary>
    Public Overrides Function RetourneListeDesTables() As ArrayList

        Try

            Return RetourneListeDesTablesOleDB(RetourneConnexionStringOleDB)
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "GestionBDSqlServer.RetourneListeDesTables", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try
    End Function

    Private Function RetourneConnexionStringOleDB() As String
        Return "Provider=SQLOLEDB;" & _
               "Data Source=" & Serveur & ";" & _
               "Initial Catalog=" & NomBase & ";" & _
               "User ID=" & Utilisateur & ";" & _
               "Password=" & MotDePasse & ";"
    End Function

    ''' <summary>
    ''' Produces a quoted SQL Server date literal, or the word NULL. The yyyyMMdd form avoids
    ''' dependence on the server's date-order setting.
    ''' </summary>
    Public Overrides Function FormatDate(dateAFormater As Date, Optional formatage As eFormatageDate = eFormatageDate.LES_DEUX) As String
        ' A Date compared to Nothing is compared to Date.MinValue, so the default date yields
        ' NULL.
        If dateAFormater <> Nothing Then
            ' Dates before 1 January 1900 keep their time of day but have the date part replaced
            ' by the literal 19000101, whatever formatage asks for. A value at 14:05:00 in such a
            ' year becomes '19000101 14:05:00'.
            If DateTime.Parse(dateAFormater.Date.ToShortDateString()) < New Date(1900, 1, 1) Then
                Return "'" & dateAFormater.ToString("19000101 HH:mm:ss") & "'" 'date de début > 01/01/1900 => requête SQL SERVEUR à suer
            Else
                Select Case formatage
                    Case eFormatageDate.LES_DEUX
                        Return "'" & dateAFormater.ToString("yyyyMMdd HH:mm:ss") & "'"
                    Case eFormatageDate.DATE_SEULE
                        Return "'" & dateAFormater.ToString("yyyyMMdd") & "'"
                    Case eFormatageDate.HEURE_SEULE
                        Return "'" & dateAFormater.ToString("HH:mm:ss") & "'"
                End Select
            End If
        End If
        ' Also reached when formatage matches none of the three cases.
        Return "NULL"
    End Function

    ''' <summary>
    ''' GetDate reads the server's clock, not the client's.
    ''' </summary>
    Public Overrides Function RenvoiRequeteSystemDate() As String
        Return "SELECT GetDate()"
    End Function

    ''' <summary>
    ''' Builds a CONCAT call from the given SQL expressions, inserted as they are. For example,
    ''' ["a", "b", "c"] gives CONCAT(a,b,c), a single element gives CONCAT(a), and an empty list
    ''' gives an empty string.
    ''' </summary>
    Public Overrides Function FormatConcat(listeElements As List(Of String)) As String
        Dim result As New StringBuilder

        If listeElements.Count > 0 Then
            result.AppendFormat("CONCAT({0}", listeElements(0))

            If listeElements.Count > 1 Then
                For i As Integer = 1 To listeElements.Count - 1
                    result.AppendFormat(",{0}", listeElements(i))
                Next
            End If
            result.Append(")")
        End If

        Return result.ToString
    End Function

#Region "Transactions"
    ''' <summary>
    ''' Takes the lock and keeps it after returning. ValideTransaction or AnnuleTransaction must be
    ''' called afterwards on the same thread, because only they release it.
    ''' </summary>
    Public Overrides Function DebutTransaction() As Boolean
        Try
            ObjMutex.WaitOne() ' bloque l'accès à la ressource tant que DebutTransaction n'est pas terminée
            _objetTransaction = _SQLConn.BeginTransaction
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Commits the open transaction and releases the lock taken by DebutTransaction. If Commit
    ''' throws, the transaction is rolled back and cleared, and TransactionEnCours reports False.
    ''' </summary>
    Public Overrides Function ValideTransaction() As Boolean
        Try
            _objetTransaction.Commit()
            ' Clearing the transaction stops later executions from attaching a finished
            ' transaction to the command.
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
            ObjMutex.ReleaseMutex()

        End Try
    End Function

    ''' <summary>
    ''' Rolls back the open transaction and releases the lock in every case.
    ''' </summary>
    Public Overrides Function AnnuleTransaction() As Boolean
        Try
            _objetTransaction.Rollback()
            _objetTransaction = Nothing
            Return True
        Catch ex As Exception
            Return False
        Finally
            ObjMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' Returns True from a successful DebutTransaction until a commit or rollback succeeds.
    ''' </summary>
    Public Overrides Function TransactionEnCours() As Boolean
        Return _objetTransaction IsNot Nothing
    End Function
#End Region

End Class
