Imports ZendaTro.Welvovo.Core

''' <summary>
''' Represents one node of a reference tree stored in the DonneesArborescence table and moves it
''' between memory and the database. Nodes are built from raw column values by the constructor, or
''' filled row by row in ListeArborescence, which gets its rows from SelectArborescence. updatebd
''' and insertArborescence write the current property values back as concatenated SQL. Nodes link
''' only through parent, which holds the parent's da_code, and ordre, which holds the level number.
''' rempliComboarbo combines these reads to show one level of siblings in a ComboBox and select a
''' given node.
''' </summary>
Public Class DonneesArborescence

    Private _codeArborescence As Integer
    Public Property codeArborescence() As Integer
        Get
            Return _codeArborescence
        End Get
        Set(ByVal value As Integer)
            _codeArborescence = value
        End Set
    End Property

    Private _codeWelvovo As String

    Public Property codeWelvovo() As String
        Get
            Return _codeWelvovo
        End Get
        Set(ByVal value As String)
            _codeWelvovo = value
        End Set
    End Property

    Private _libelle As String
    Public Property libelle() As String
        Get
            Return _libelle
        End Get
        Set(ByVal value As String)
            _libelle = value
        End Set
    End Property

    ''' <summary>
    ''' Holds da_parent, the da_code of the parent node; 0 when no parent was supplied.
    ''' </summary>
    Private _parent As Integer
    Public Property parent() As Integer
        Get
            Return _parent
        End Get
        Set(ByVal value As Integer)
            _parent = value
        End Set
    End Property

    ''' <summary>
    ''' Holds da_numeroarbo, the tree level that SelectArborescence filters on through niveau.
    ''' </summary>
    Private _ordre As Integer
    Public Property ordre() As Integer
        Get
            Return _ordre
        End Get
        Set(ByVal value As Integer)
            _ordre = value
        End Set
    End Property

    ''' <summary>
    ''' Left as Nothing by the constructor unless a value is passed, unlike codeWelvovo and
    ''' libelle, which fall back to String.Empty.
    ''' </summary>
    Private _fichier As String
    Public Property fichier() As String
        Get
            Return _fichier
        End Get
        Set(ByVal value As String)
            _fichier = value
        End Set
    End Property
    ''' <summary>
    ''' Accepts raw values such as DataRow cells, so each may be Nothing or DBNull; code is stored
    ''' only when present, the two strings default to String.Empty and parent to 0.
    ''' </summary>
    Public Sub New(ByVal code As Object, ByVal codeTorveren As Object, ByVal libe As Object, ByVal parentarbo As Object, Optional fichierlie As Object = Nothing, Optional numarbo As Integer = 0)
        Try

            If Not code Is Nothing AndAlso Not IsDBNull(code) Then
                _codeArborescence = CInt(code)
            Else
                code = Nothing
            End If

            If Not codeTorveren Is Nothing AndAlso Not IsDBNull(codeTorveren) Then
                Me.codeWelvovo = CStr(codeTorveren)
            Else
                Me.codeWelvovo = String.Empty
            End If

            If Not libe Is Nothing AndAlso Not IsDBNull(libe) Then
                Me.libelle = CStr(libe)
            Else
                Me.libelle = String.Empty
            End If

            ' parent falls back to 0 when it is Nothing or DBNull.
            If Not parentarbo Is Nothing AndAlso Not IsDBNull(parentarbo) Then
                _parent = CInt(parentarbo)
            Else
                _parent = 0
            End If

            If Not fichierlie Is Nothing Then
                Me.fichier = CStr(fichierlie)
            End If

            ' A zero numarbo leaves ordre at its default, which is also 0.
            If numarbo <> 0 Then
                Me.ordre = numarbo
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub New()

        ' All-Nothing arguments give empty codeWelvovo and libelle, zero code, parent and
        ' ordre, and a Nothing fichier.
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, 0)

    End Sub
    ''' <summary>
    ''' Writes every property except the key to the row whose da_code equals codeArborescence and
    ''' returns ExecuteRequete's result; if an exception is raised, the function falls through and
    ''' returns 0.
    ''' </summary>
    Public Function updatebd() As Integer
        Try
            Dim sql As String = "UPDATE DonneesArborescence SET "
            sql = sql & " da_codewelvovo=" & Communs.DoubleLesQuotes(Me.codeWelvovo)
            sql = sql & " ,da_libelle=" & Communs.DoubleLesQuotes(Me.libelle)
            sql = sql & " ,da_parent=" & Me.parent
            sql = sql & " ,da_fichier=" & Communs.DoubleLesQuotes(Me.fichier)
            sql = sql & " ,da_numeroarbo =" & Me.ordre
            sql = sql & " WHERE da_code=" & Me.codeArborescence
            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(sql, "Données non mises à jour", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesArborescence.updatebd", LoggingManager.eTypeLogApplication.Log_Seul)

        End Try

    End Function

    ''' <summary>
    ''' Adds a row without da_code, so the key comes from the database and this object's
    ''' codeArborescence stays unchanged; returns ExecuteRequete's result, or 0 after an exception.
    ''' </summary>
    Public Function insertArborescence() As Integer
        Dim retour As Integer

        Try
            Dim sql As String = "INSERT Into DonneesArborescence (da_codeWelvovo,da_libelle,da_parent,da_fichier,da_numeroarbo) VALUES ("
            sql = sql & Communs.DoubleLesQuotes(Me.codeWelvovo)
            sql = sql & " ," & Communs.DoubleLesQuotes(Me.libelle)
            ' Numeric columns are appended as plain numbers, while string columns go through
            ' Communs.DoubleLesQuotes.
            sql = sql & " ," & Me.parent
            sql = sql & " ," & Communs.DoubleLesQuotes(Me.fichier)
            sql = sql & " ," & Me.ordre
            sql = sql & ")"

            retour = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(sql, "Donnée non créé", 30, True)

        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesArborescence.insertArborescence", LoggingManager.eTypeLogApplication.Log_Seul)

        End Try

        Return retour
    End Function

    ''' <summary>
    ''' Builds one SELECT whose filters are combined with AND; mabase chooses the connection and
    ''' defaults to the shared ObjGestionBD.
    ''' </summary>
    Public Shared Function SelectArborescence(Optional ByVal codeArbo As String = "-1", Optional ByVal codeparent As String = Nothing, Optional niveau As Integer = -1, Optional ByVal mabase As GestionBD = Nothing) As DataSet
        Dim baseUtilisee As GestionBD
        If mabase IsNot Nothing Then
            baseUtilisee = mabase
        Else
            baseUtilisee = VariablesConstantesOnyx.ObjGestionBD
        End If

        Dim Requete As String = String.Empty
        Dim dsRequete As DataSet = Nothing

        Requete = Requete & "SELECT *"
        Requete = Requete & " FROM DonneesArborescence WHERE da_code<>'' "
        ' codeArbo filters on da_code unless it is Nothing or "-1", codeparent on da_parent unless
        ' Nothing, and niveau on the level unless -1; codeparent "12" with niveau 2 adds a
        ' da_parent condition on the quoted "12" and da_numeroarbo=2.
        If Not codeArbo Is Nothing AndAlso Not codeArbo.Equals("-1") Then
            Requete = Requete & " AND da_code = " & baseUtilisee.DoubleLesQuotes(codeArbo)
        End If
        If Not codeparent Is Nothing Then
            Requete = Requete & " AND da_parent = " & baseUtilisee.DoubleLesQuotes(codeparent)
        End If
        If niveau > -1 Then
            Requete = Requete & " AND da_numeroarbo=" & niveau
        End If
        'Correctif 3.7 : Systeme : en cas de regroupement, sous SQLSERVER, message toujours 'Connection impossible'car le Datatable est déjà pris'
        If baseUtilisee.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER Then
            ' The sort is added only when the base actually queried is SQL Server; otherwise
            ' rows come in database order.
            Requete = Requete & " ORDER BY da_libelle"
        End If

        Try
            ' The table is named DonneesArborescence because ListeArborescence looks it up by that
            ' name; a false result or an exception both return an empty DataSet with no tables, so
            ' indexing Tables(0) on it throws.
            If baseUtilisee.ExecuteSelect(Requete, dsRequete, "DonneesArborescence", "", 30) Then
                dsRequete.DataSetName = "DonneesArborescence"
                Return dsRequete
            Else
                Return New DataSet
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Donneesarborescence.SelectArborescence : " & Requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    ''' <summary>
    ''' Turns SelectArborescence rows into DonneesArborescence objects with the same filters, but
    ''' here a Nothing codeArbo is the default for no code filter; any failure, including the
    ''' Nothing table from an empty DataSet, is logged and yields an empty list.
    ''' </summary>
    Public Shared Function ListeArborescence(Optional ByVal codeArbo As String = Nothing, Optional ByVal codeparent As String = Nothing, Optional niveau As Integer = -1, Optional ByVal mabase As GestionBD = Nothing) As ArrayList

        Dim baseUtilisee As GestionBD
        If mabase IsNot Nothing Then
            baseUtilisee = mabase
        Else
            baseUtilisee = VariablesConstantesOnyx.ObjGestionBD
        End If

        Dim Liste As New ArrayList
        Dim nouvelarbo As DonneesArborescence
        Dim dsArborescence As DataSet
        Try
            ' mabase is passed on unchanged, so SelectArborescence applies its own fallback to the
            ' shared base.
            dsArborescence = SelectArborescence(codeArbo, codeparent, niveau, mabase)

            Dim i As Integer
            For i = 0 To dsArborescence.Tables("DonneesArborescence").Rows.Count - 1
                ' Starts from the parameterless constructor, so DBNull columns keep its defaults:
                ' empty strings, Nothing fichier, zero parent and ordre.
                nouvelarbo = New DonneesArborescence
                ' da_code is read without a DBNull check; a null key throws and ends the whole
                ' list through the catch.
                nouvelarbo.codeArborescence = CInt(dsArborescence.Tables(0).Rows(i)("da_code"))
                If Not IsDBNull(dsArborescence.Tables(0).Rows(i)("da_libelle")) Then
                    nouvelarbo.libelle = dsArborescence.Tables(0).Rows(i)("da_libelle").ToString()
                End If
                If Not IsDBNull(dsArborescence.Tables(0).Rows(i)("da_codewelvovo")) Then
                    nouvelarbo.codeWelvovo = dsArborescence.Tables(0).Rows(i)("da_codewelvovo").ToString()
                End If
                If Not IsDBNull(dsArborescence.Tables(0).Rows(i)("da_fichier")) Then
                    nouvelarbo.fichier = dsArborescence.Tables(0).Rows(i)("da_fichier").ToString()
                End If
                If Not IsDBNull(dsArborescence.Tables(0).Rows(i)("da_parent")) Then
                    nouvelarbo.parent = CInt(dsArborescence.Tables(0).Rows(i)("da_parent"))
                End If
                If Not IsDBNull(dsArborescence.Tables(0).Rows(i)("da_numeroarbo")) Then
                    nouvelarbo.ordre = CInt(dsArborescence.Tables(0).Rows(i)("da_numeroarbo"))
                End If
                Liste.Add(nouvelarbo)

            Next
            Return Liste
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesReferences.ListeAborescence", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try
    End Function

    ''' <summary>
    ''' [experimental] rempli une combo box avec une arborescence, donné depuis le sous-niveau donné
    ''' </summary>
    ''' <param name="combo">La combo à remplir</param>
    ''' <param name="niveau">Le niveau affchée : 0 à N</param>
    ''' <param name="codearbo">Le code de l'arbo remonte à partir du niveau choisi</param>
    ''' <param name="codearboparent">Le code arborescence à partir duquel on liste le sous-niveau</param>
    ''' <remarks></remarks>
    Public Shared Sub rempliComboarbo(ByRef combo As System.Windows.Forms.ComboBox, Optional ByVal niveau As Integer = 0, Optional ByVal codearbo As String = Nothing, Optional ByVal codearboparent As String = Nothing)
        Try
            ' Cleared first, so a failure below leaves the combo empty or filled only up to the
            ' failing entry.
            combo.Items.Clear()
            Dim okarbo As Boolean = True
            ' When codearbo is given, its own record at the requested level is looked up and that
            ' row's fourth column becomes the parent, so the combo lists codearbo with its
            ' siblings; if no record is found, nothing is listed.
            If codearbo IsNot Nothing Then
                Dim dsarborescence As DataSet = SelectArborescence(codearbo, mabase:=Nothing, niveau:=niveau)
                If dsarborescence.Tables(0).Rows.Count > 0 Then
                    codearboparent = CStr(dsarborescence.Tables(0).Rows(0)(3))
                Else
                    okarbo = False
                End If

            End If
            If okarbo Then
                ' With neither code given, codeparent stays Nothing and every node of the level is
                ' listed.
                Dim liste As ArrayList = ListeArborescence(codeparent:=codearboparent, niveau:=niveau)
                For i As Integer = 0 To liste.Count - 1
                    ' Pads libelle with spaces to 1000 characters, then appends parent, "$" and
                    ' the code: libelle "Nord", parent 12, code 45 gives "Nord", 996 spaces,
                    ' "12$45". A libelle over 1000 characters makes Space throw, and the outer
                    ' catch ends the fill.
                    combo.Items.Add(CType(liste(i), DonneesArborescence).libelle & Space(NB_ESPACES_COMBOBOX - (CType(liste(i), DonneesArborescence).libelle.Length)) & CType(liste(i), DonneesArborescence).parent & "$" & CType(liste(i), DonneesArborescence).codeArborescence)
                    Try
                        ' The matching node becomes the selection; a non-numeric codearbo fails
                        ' CInt here, the error is logged, and the loop continues without a
                        ' selection.
                        If (Not codearbo Is Nothing AndAlso CType(liste(i), DonneesArborescence).codeArborescence = CInt(codearbo)) Then
                            combo.SelectedIndex = i
                        End If
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "DonneesArborescence->RempliComboArbo : pb cast string->int", LoggingManager.eTypeLogApplication.Log_Seul)
                    End Try

                Next
            End If

        Catch ex As Exception
            ' Errors are only logged, so the caller gets no signal that the combo was left empty
            ' or partly filled.
            LoggingManager.LogException(ex, "DonneesArborescence->RempliComboArbo", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub
End Class
