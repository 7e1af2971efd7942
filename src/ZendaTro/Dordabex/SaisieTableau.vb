Imports System.Data
Imports System.Collections
Imports Microsoft.VisualBasic
Imports ZendaTro.Welvovo.Core
Namespace Dordabex



''' <summary>
''' Holds one grid layout in memory and maps it to the SaisieTableau table. Shared methods read and
''' delete grids; instance methods insert or update the current grid together with its cells.
''' </summary>
Public Class SaisieTableau

    Private _Code As Integer
    Private _Libelle As String
    Private _NbLignes As Integer
    Private _NbColonnes As Integer
    Private _HauteurColonnesEntete As Integer
    Private _LargeurLignesEntete As Integer
    ''' <summary>
    ''' Holds the SaisieCellule objects of the grid. InsertSaisieTableau and UpdateSaisieTableau
    ''' iterate it, so it must not be Nothing when they run.
    ''' </summary>
    Private _ListeCellules As ArrayList

    Property Code() As Integer
        Get
            Return (_Code)
        End Get
        Set(ByVal Value As Integer)
            _Code = Value
        End Set
    End Property

    Property Libelle() As String
        Get
            Return (_Libelle)
        End Get
        Set(ByVal Value As String)
            _Libelle = Value
        End Set
    End Property

    Property NbLignes() As Integer
        Get
            Return (_NbLignes)
        End Get
        Set(ByVal Value As Integer)
            _NbLignes = Value
        End Set
    End Property

    Property NbColonnes() As Integer
        Get
            Return (_NbColonnes)
        End Get
        Set(ByVal Value As Integer)
            _NbColonnes = Value
        End Set
    End Property

    Public Property ListeCellules() As ArrayList
        Get
            Return _ListeCellules
        End Get
        Set(ByVal Value As ArrayList)
            _ListeCellules = Value
        End Set
    End Property

    Public Property HauteurColonnesEntete() As Integer
        Get
            Return _HauteurColonnesEntete
        End Get
        Set(ByVal Value As Integer)
            _HauteurColonnesEntete = Value
        End Set
    End Property

    Public Property LargeurLignesEntete() As Integer
        Get
            Return _LargeurLignesEntete
        End Get
        Set(ByVal Value As Integer)
            _LargeurLignesEntete = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the code and label are required. The sizes default to 0, and the cell list always
    ''' starts empty, so callers add cells afterwards.
    ''' </summary>
    Public Sub New(ByVal uncode As Integer,
                   ByVal libe As String,
                    Optional ByVal NombreLignes As Integer = 0,
                    Optional ByVal NombreColonnes As Integer = 0,
                   Optional ByVal LargeurDesLignesEntete As Integer = 0,
                   Optional ByVal HauteurDesColonnesEntete As Integer = 0)
        _Code = uncode
        _Libelle = libe
        _NbLignes = NombreLignes
        _NbColonnes = NombreColonnes
        _LargeurLignesEntete = LargeurDesLignesEntete
        _HauteurColonnesEntete = HauteurDesColonnesEntete
        ' Creating the list here lets the insert and update loops run on a grid with no cells
        ' without a null check.
        _ListeCellules = New ArrayList
    End Sub

    ''' <summary>
    ''' Delegates to the main constructor with code 0, a Nothing label and all sizes at 0.
    ''' </summary>
    Sub New()
        Me.New(0,
               Nothing,
               0, 0,
               0, 0)
    End Sub

    ''' <summary>
    ''' Retourne le premier tableau correspondant aux critères (code passé en paramètre)
    ''' </summary>
    ''' <returns>null si le tableau n'existe pas</returns>
    Public Shared Function SelectTableauSeul(ByVal codetab As Integer) As SaisieTableau
        ' Passing the code filters the query on sat_identifiant, so only rows with that identifier
        ' come back, and the first one is returned.
        Dim lstes = SaisieTableau.ListeTableau(codetab)
        ' ListeTableau returns an empty list rather than Nothing on failure, so an unknown code
        ' and a failed query both end with Nothing here.
        If lstes IsNot Nothing AndAlso lstes.Count > 0 Then
            Return CType(lstes(0), SaisieTableau)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Renvoi la liste des tableaux
    ''' </summary>
    Public Shared Function ListeTableau(Optional ByVal codeTab As Integer = -1) As ArrayList
        Dim _objetGestion As GestionBD = VariablesConstantesOnyx.ObjGestionBD
        Dim maListe As New ArrayList()
        Try
            ' A code of -1, the default, means no filter, so every grid is loaded.
            Dim dstableaux As DataSet = SelectTableau(codeTab)
            Dim mutableau As SaisieTableau
            ' Looks the table up by the name SelectTableau gave it. When SelectTableau returned an
            ' empty DataSet, that lookup yields Nothing, the loop throws, and the catch below
            ' turns this into an empty list.
            For i As Integer = 0 To dstableaux.Tables("SaisieTableau").Rows.Count - 1
                mutableau = New SaisieTableau
                ' Each column is read only when it is not DBNull. A null identifier, label or
                ' count leaves the default from the parameterless constructor, which is 0 or
                ' Nothing.
                If Not IsDBNull(dstableaux.Tables(0).Rows(i)("sat_identifiant")) Then
                    mutableau.Code = CInt(dstableaux.Tables(0).Rows(i)("sat_identifiant").ToString)
                End If

                If Not IsDBNull(dstableaux.Tables(0).Rows(i)("sat_libelle")) Then
                    mutableau.Libelle = dstableaux.Tables(0).Rows(i)("sat_libelle").ToString
                End If
                If Not IsDBNull(dstableaux.Tables(0).Rows(i)("sat_NbLignes")) Then
                    mutableau.NbLignes = CInt(dstableaux.Tables(0).Rows(i)("sat_NbLignes").ToString)
                End If
                If Not IsDBNull(dstableaux.Tables(0).Rows(i)("sat_NbColonnes")) Then
                    mutableau.NbColonnes = CInt(dstableaux.Tables(0).Rows(i)("sat_NbColonnes").ToString)
                End If
                ' Values are converted through their text, so a column holding 12 becomes the
                ' Integer 12. The explicit 0 in the Else branch matches the constructor default.
                If Not IsDBNull(dstableaux.Tables(0).Rows(i)("sat_LargeurLignesEntete")) Then
                    mutableau.LargeurLignesEntete = CInt(dstableaux.Tables(0).Rows(i)("sat_LargeurLignesEntete").ToString)
                Else
                    mutableau.LargeurLignesEntete = 0
                End If

                If Not IsDBNull(dstableaux.Tables(0).Rows(i)("sat_HauteurColonnesEntete")) Then
                    mutableau.HauteurColonnesEntete = CInt(dstableaux.Tables(0).Rows(i)("sat_HauteurColonnesEntete").ToString)
                Else
                    mutableau.HauteurColonnesEntete = 0
                End If

                ' Cells are loaded with one extra query per grid, keyed on the code just read, so
                ' the code must be set before this line.
                mutableau.ListeCellules = SaisieCellule.TableauSaisieCellules(mutableau.Code)

                maListe.Add(mutableau)
            Next


            Return maListe
        Catch ex As Exception
            ' Any failure, including a missing table or a non-numeric value, is logged and yields
            ' an empty list, so callers cannot tell an error from an absence of grids.
            LoggingManager.LogException(ex, "SaisieTableau.ListeTableaux", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try
    End Function

    ''' <summary>Avec un numéro de tableau donnée, retourne le tableau</summary>
    ''' <param name="codeTableau">Identifiant du tableau</param>
    ''' <param name="tableauvaltexte">renvoi du texte possible (non utilisé à ce jour)</param>
    ''' <returns>UN DATASET contenant des tableaux</returns>
    Shared Function SelectTableau(Optional ByVal codeTableau As Integer = -1 _
                                   , Optional ByVal tableauvaltexte As String = Nothing) As DataSet
        Dim _objetGestion As GestionBD = VariablesConstantesOnyx.ObjGestionBD
        Dim requete As String = String.Empty

        Dim dsTableaux As DataSet = Nothing

        ' The query is built by concatenation. For code 5 and text abc, it gets the not-null
        ' condition on sat_identifiant, then " AND sat_identifiant = 5", then a like clause on the
        ' label with %abc% passed through DoubleLesQuotes.
        requete = requete & "SELECT * FROM SaisieTableau "
        'Select all requete
        requete = requete & " WHERE sat_identifiant" & _objetGestion.REQ_NOT_NULL
        'contient ou egal
        If codeTableau <> -1 Then
            ' -1 is the value meaning "all grids", so a grid whose identifier is -1 cannot be
            ' selected on its own.
            requete = requete & " AND sat_identifiant = " & codeTableau
        End If
        If Not String.IsNullOrEmpty(tableauvaltexte) Then 'On souhaite un tableau par valeur (libelle)
            ' The search text is wrapped in % on both sides, so it matches any label containing
            ' it.
            requete = requete & " and sat_Libelle like " & Communs.DoubleLesQuotes("%" & tableauvaltexte & "%")
        End If
        Try

            ' ExecuteSelect fills dsTableaux under the table name SaisieTableau, which
            ' ListeTableau then looks up by that name.
            If _objetGestion.ExecuteSelect(requete, dsTableaux, "SaisieTableau", "", 30) Then
                'Retour Select OK
                dsTableaux.DataSetName = "SaisieTableau"
                Return (dsTableaux)
            End If
            ' When the select reports failure, an empty DataSet with no tables is returned instead
            ' of Nothing. The same happens on an exception below, after the query text is logged.
            Return New DataSet

        Catch ex As Exception
            LoggingManager.LogException(ex, "SaisieTableau.SelectTableau : " & requete,
                                        LoggingManager.eTypeLogApplication.Log_Seul)

            Return New DataSet
        End Try

    End Function 'SelectTableau

    ''' <summary>Supprimer une tableau de la BDD</summary>
    ''' <param name="codeTableau">Identifiant du tableau</param>
    Public Shared Function DeleteTableau(ByVal codeTableau As Integer) As Integer
        Dim requete As String
        Try
            ' Returns the value from ExecuteRequete on success, and -1 when either deletion step
            ' fails.
            requete = "DELETE FROM SaisieTableau WHERE "
            requete = requete & "sat_identifiant = " & codeTableau
            'Transaction pour la suppression
            VariablesConstantesOnyx.ObjGestionBD.DebutTransaction()

            ' Cells are deleted first, inside the same transaction, passing -1 for the other two
            ' arguments. If this fails, the transaction is cancelled and the grid row is never
            ' touched.
            If SaisieCellule.DeleteSaisieCellules(codeTableau, -1, -1) <> -1 Then
                Dim retour As Integer = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
                ' A result of -1 from the grid deletion cancels the transaction, which also undoes
                ' the cell deletion done just before.
                If retour <> -1 Then
                    'Retour delete OK
                    VariablesConstantesOnyx.ObjGestionBD.ValideTransaction()
                    Return retour
                Else
                    'Retour delete en erreur
                    VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
                    Return -1
                End If
            Else
                VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
                Return -1
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "SaisieTableau.DeleteTableau : " & requete,
                                        LoggingManager.eTypeLogApplication.Log_Seul)
            VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
            Return -1
        End Try

    End Function

    ''' <summary>Méthode d'insertion d'un tableau dans la BDD</summary>
    Public Function InsertSaisieTableau() As Integer
        Dim requete As String = String.Empty
        Try
            ' The identifier is always regenerated here, so any Code set by the caller is
            ' replaced. With a current maximum of 7, the new grid gets 8.
            _Code = RenvoiProchainCode()
            If _Code = -1 Then
                Return -1
            End If
            'etape 1
            requete = "INSERT Into SaisieTableau ( "
            requete += " sat_Identifiant, "
            requete += " sat_Libelle, "
            requete += " sat_NbLignes, "
            requete += " sat_NbColonnes, "
            requete += " sat_LargeurLignesEntete, "
            requete += " sat_HauteurColonnesEntete "
            requete += "  ) values ("
            requete &= _Code
            ' Only the label is a string and goes through DoubleLesQuotes. The counts and header
            ' sizes are concatenated as plain integers.
            requete &= "," & Communs.DoubleLesQuotes(_Libelle)
            requete &= "," & _NbLignes
            requete &= "," & _NbColonnes
            requete &= "," & _LargeurLignesEntete
            requete &= "," & _HauteurColonnesEntete
            requete += ")"

            ' The grid row and all its cells are written in one transaction: the grid row first,
            ' then each cell with the new code as its parent.
            VariablesConstantesOnyx.ObjGestionBD.DebutTransaction()
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True) <> -1 Then
                For Each UneCellule As SaisieCellule In ListeCellules
                    ' The first cell that fails cancels the whole transaction, so the grid row
                    ' inserted above is undone too and the method returns -1.
                    If UneCellule.InsertSaisieCellules(_Code) = -1 Then
                        VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
                        Return -1
                    End If
                Next
                VariablesConstantesOnyx.ObjGestionBD.ValideTransaction()
                ' Returns 1 on success rather than a row count. -1 means the insert was cancelled
                ' or an exception was logged.
                Return 1
            Else
                VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
                Return -1
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "SaisieTableau.insertTableau : " & requete,
                                        LoggingManager.eTypeLogApplication.Log_Seul)
            VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
            Return -1
        End Try
    End Function

    ''<summary>Retourne la prochain code disponible pour la table sat</summary>
    Private Function RenvoiProchainCode() As Integer
        Dim requete As String = String.Empty


        Dim dsAffi As DataSet = Nothing
        Try
            Dim res As Integer

            ' The next code is the current maximum plus one, computed in the database. It is read
            ' outside the insert transaction that follows.
            requete = "SELECT (MAX(sat_Identifiant) +1) AS ProchainNumero FROM SaisieTableau;"
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, dsAffi, "SaisieTableau", "", 30) Then 'L'execution du select s'est bien deroulee

                If dsAffi.Tables.Count > 0 Then
                    If dsAffi.Tables("SaisieTableau").Rows.Count > 0 Then
                        ' On an empty table MAX returns NULL, and Exit Function then returns the
                        ' Integer default, 0.
                        If IsDBNull(dsAffi.Tables("SaisieTableau").Rows(0).Item("ProchainNumero")) Then
                            'Le prochain identifiant est NULL : la table est vide
                            Exit Function
                        End If


                        ' A numeric result such as 8 is converted and returned. A non-numeric one
                        ' gives -1, as do a failed select and an exception.
                        If IsNumeric(dsAffi.Tables("SaisieTableau").Rows(0).Item("ProchainNumero")) Then
                            res = CType(dsAffi.Tables("SaisieTableau").Rows(0).Item("ProchainNumero"), Integer)
                            'Retourne le prochain code identifiant
                            Return (res)
                        Else 'La zone de retour n'est pas numerique
                            Return (-1)
                        End If
                    Else
                        'Aucun identifiant existant : retourne 1
                        Return (1)
                    End If
                Else
                    'La requete a retourner aucune ligne : erreur dans la requete
                    Return (-1)
                End If
            End If
            'La requete de selection a retourne une erreur
            Return (-1)


        Catch oExp As Exception
            LoggingManager.LogException(oExp, "Rechercheentete.renvoirprochaincode : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return (-1)
        End Try
    End Function


    ''' <summary>Méthode de Modification d'un tableau dans la BDD</summary>
    Public Function UpdateSaisieTableau(ByVal essaiVieux As SaisieTableau) As Integer
        Dim requete As String = String.Empty
        Try
            ' The SET clause writes every column, including the identifier, from the current
            ' object. The WHERE clause finds the row by the code of essaiVieux, so the old and new
            ' codes may differ.
            requete = "UPDATE SaisieTableau"
            requete += " SET"
            requete += " sat_identifiant = " & _Code
            requete += ", sat_libelle = " & Communs.DoubleLesQuotes(_Libelle)
            requete += ", sat_NbLignes = " & _NbLignes
            requete += ", sat_NbColonnes = " & _NbColonnes
            requete += ", sat_LargeurLignesEntete = " & _LargeurLignesEntete
            requete += ", sat_HauteurColonnesEntete = " & _HauteurColonnesEntete
            requete += " where sat_identifiant = " & essaiVieux.Code
            VariablesConstantesOnyx.ObjGestionBD.DebutTransaction()
            ' After the grid row is updated, its cells are replaced wholesale: every cell under
            ' the old code is deleted, then each cell in ListeCellules is inserted again with
            ' the current code.
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True) <> -1 Then
                'Mise à jour du tableau OK
                If SaisieCellule.DeleteSaisieCellules(essaiVieux.Code, -1, -1) <> -1 Then
                    ' Any failed cell insert cancels the transaction, undoing both the row update
                    ' and the cell deletion. Success commits everything and returns 1.
                    For Each SaisieCel As SaisieCellule In ListeCellules
                        If SaisieCel.InsertSaisieCellules(_Code) = -1 Then
                            VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
                            Return -1
                        End If
                    Next
                    VariablesConstantesOnyx.ObjGestionBD.ValideTransaction()
                    Return 1
                Else
                    VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
                    Return -1
                End If
            Else
                VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
                Return -1
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "SaisieTableau.UpdateSaisieTableau : " & requete,
                                        LoggingManager.eTypeLogApplication.Log_Seul)
            VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
            Return -1
        End Try
    End Function

End Class

End Namespace
