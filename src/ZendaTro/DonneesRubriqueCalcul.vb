Option Compare Text
Imports ZendaTro.Welvovo
Imports ZendaTro.Welvovo.Core
Imports ZendaTro.Dordabex.Calculateur

''' <summary>
''' Turns item rows into DonneesRubriqueCalcul objects that add a current result, state and
''' calculation comment to the inherited item data, plus hashtables of named result and comment
''' snapshots. ListeRubrique and ObtenirRubriques get a table from SelectRubriquesCalculs, which
''' picks one query from the filters given and yields Nothing on failure, and they map each row
''' through ObtenirRubriqueCalcul. The number-keyed dictionary from ObtenirRubriques feeds
''' CreerIndexRubriques, which builds number and trimmed-code indexes for one tool code. It also
''' feeds SauverToutesLesValeursDans, which files values under a snapshot name. Load the dictionary
''' first, since both work on its item objects directly.
''' </summary>
Public Class DonneesRubriqueCalcul
    Inherits DonneesRubriques
    ''' <summary>
    ''' Current value of the item as text; SauverToutesLesValeursDans puts it into a snapshot only
    ''' when it is non-empty, and may overwrite it when asked to copy a value back.
    ''' </summary>
    Private _resultat As String
    Private _etat As eEtatResultatCalcul
    ''' <summary>
    ''' Neither copy constructor nor the snapshot code touches this field; the snapshot code works
    ''' with the inherited commentaire instead.
    ''' </summary>
    Private _commentaireCalcul As String

    Public Property resultat() As String
        Get
            Return _resultat
        End Get
        Set(ByVal Value As String)
            _resultat = Value
        End Set
    End Property
    Public Property etat() As eEtatResultatCalcul
        Get
            Return _etat
        End Get
        Set(ByVal Value As eEtatResultatCalcul)
            _etat = Value
        End Set
    End Property
    Public Property commentaireCalcul() As String
        Get
            Return _commentaireCalcul
        End Get
        Set(ByVal Value As String)
            _commentaireCalcul = Value
        End Set
    End Property

    ''' <summary>
    ''' Reports Elements when the stored type is 0, so an item whose type was never set reads as
    ''' Elements; any other number is cast as it stands, even one with no matching enum member,
    ''' since the cast does no range check.
    ''' </summary>
    Public Property typerubriqueDuCalcul() As eTypeRubrique
        Get
            If typerubrique = 0 Then
                Return eTypeRubrique.Elements
            End If
            Return CType(typerubrique, eTypeRubrique)
        End Get
        Set(ByVal Value As eTypeRubrique)
            typerubrique = Value
        End Set
    End Property

    ''' <summary>
    ''' A stored operator of 0 reads as NON_DEFINI; every other value is returned unchanged.
    ''' </summary>
    Public Property operateurDuCalcul() As eTypeOperateur
        Get
            If operateur = 0 Then
                Return eTypeOperateur.NON_DEFINI
            End If
            Return operateur
        End Get
        Set(ByVal Value As eTypeOperateur)

        End Set
    End Property

#Region "Collection des résultats "
    ''' <summary>
    ''' Snapshot values keyed by snapshot name; it stays Nothing until SauverToutesLesValeursDans
    ''' first stores a value for this item, and the copy constructors do not carry it over.
    ''' </summary>
    Private _resultats As Hashtable
    Public Property resultats() As Hashtable
        Get
            Return _resultats
        End Get
        Set(ByVal Value As Hashtable)
            _resultats = Value
        End Set
    End Property

#End Region

#Region "Collection des commentaires"
    ''' <summary>
    ''' Snapshot comments keyed by the same snapshot names as resultats; SauverToutesLesValeursDans
    ''' reaches the field directly and creates it the first time it stores a value.
    ''' </summary>
    Private _commentaires As Hashtable
    Public Property Commentaires() As Hashtable
        Get
            Return _commentaires
        End Get
        Set(ByVal value As Hashtable)
            _commentaires = value
        End Set
    End Property
#End Region
#Region "CONSTRUCTEUR"

    ''' <summary>
    ''' Copies the shared item fields from a plain item; commentaire, datemodif, codearbo and
    ''' codeParent are not among them, so they keep the new object's defaults.
    ''' </summary>
    Public Sub New(ByVal unerubrique As DonneesRubriques)
        codeRubrique = unerubrique.codeRubrique
        codeWelvovo = unerubrique.codeWelvovo
        codeChp1 = unerubrique.codeChp1
        typeChp1 = unerubrique.typeChp1
        codeChp2 = unerubrique.codeChp2
        typeChp2 = unerubrique.typeChp2
        valeurbrute = unerubrique.valeurbrute
        operateur = unerubrique.operateur
        natureresultat = unerubrique.natureresultat
        typeresultat = unerubrique.typeresultat
        typerubrique = unerubrique.typerubrique
        isvisio = unerubrique.isvisio
        libelle = unerubrique.libelle
    End Sub

    ''' <summary>
    ''' Same copy plus the current resultat, etat and commentaire; the snapshot tables and
    ''' commentaireCalcul are not copied, so the copy starts with no snapshots at all.
    ''' </summary>
    Public Sub New(ByVal unerubrique As DonneesRubriqueCalcul)
        codeRubrique = unerubrique.codeRubrique
        codeWelvovo = unerubrique.codeWelvovo
        codeChp1 = unerubrique.codeChp1
        typeChp1 = unerubrique.typeChp1
        codeChp2 = unerubrique.codeChp2
        typeChp2 = unerubrique.typeChp2
        valeurbrute = unerubrique.valeurbrute
        operateur = unerubrique.operateur
        natureresultat = unerubrique.natureresultat
        typeresultat = unerubrique.typeresultat
        typerubrique = unerubrique.typerubrique
        isvisio = unerubrique.isvisio
        libelle = unerubrique.libelle
        resultat = unerubrique.resultat
        etat = unerubrique.etat
        commentaire = unerubrique.commentaire
    End Sub
    ''' <summary>
    ''' Private, so outside code can only build an item by copying one; ObtenirRubriqueCalcul uses
    ''' it to get a blank item to fill from a row.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region
    '***************************************************************
    '*
    '*  Nom : ListeRubrique
    '*
    '*  Objet : renvoie une collection de rubrique "DonneesRubriqueCalcul"
    '*
    '*  Paramétre :
    '*              codeRubrique : numéro de la rubriques
    '*              codefacto : code factoirelles de la rubrique
    '*              codeParentListe : code rubrique parent des sous-rubriques à récupérer,
    '*                                  a usage interne liste des sous-rubriques avec ecran
    '*
    '*  Date de création : 06/12/2006
    '*
    '***************************************************************
    Public Overloads Shared Function ListeRubrique(Optional ByVal codeRubrique As String = Nothing, _
                                                     Optional ByVal codeTorveren As String = Nothing, _
                                                     Optional ByVal codeParentListe As String = Nothing, _
                                                     Optional ByVal recherche As String = Nothing, _
                                                     Optional ByVal codechp1 As Integer = 0, _
                                                     Optional ByVal codechp2 As Integer = 0, _
                                                     Optional ByVal tchp1 As eTypeChoix = eTypeChoix.Rubrique, _
                                                     Optional ByVal tchp2 As eTypeChoix = eTypeChoix.Rubrique, _
                                                     Optional ByVal codeParentRubrique As Integer = -1, _
                                                     Optional ByVal dateRappel As Date = Nothing, _
                                                     Optional ByVal dateRappelDepassee6DerniersMois As Boolean = False, _
                                                     Optional ByVal bdd As GestionBD = Nothing) As List(Of DonneesRubriqueCalcul)
        ' Stays Nothing when the query failed, so a caller must treat Nothing (error) differently
        ' from an empty list (no matching rows).
        Dim listeRubriquesCalculs As List(Of DonneesRubriqueCalcul) = Nothing
        Dim dataListeRubriqueCalcul As DataTable
        Dim unedonneerubriquecalcul As DonneesRubriqueCalcul
        ' Falls back to the shared default GestionBD; SelectRubriquesCalculs repeats the same
        ' fallback, so passing Nothing anywhere along the chain ends on that connection.
        If bdd Is Nothing Then
            bdd = VariablesConstantesOnyx.ObjGestionBD
        End If
        dataListeRubriqueCalcul = SelectRubriquesCalculs(codeRubrique, _
                                                    codeTorveren, _
                                                    codeParentListe, _
                                                    recherche, _
                                                    codechp1, _
                                                    codechp2, _
                                                    tchp1, _
                                                    tchp2, _
                                                    codeParentRubrique, _
                                                    dateRappel, _
                                                    dateRappelDepassee6DerniersMois, _
                                                    bdd)
        If Not dataListeRubriqueCalcul Is Nothing Then
            listeRubriquesCalculs = New List(Of DonneesRubriqueCalcul)()
            'ajout des données dans la collection 
            For Each row As DataRow In dataListeRubriqueCalcul.Rows
                ' A row whose dru_code is null makes the mapping throw, and nothing in this method
                ' catches it, so one bad row fails the whole call.
                unedonneerubriquecalcul = ObtenirRubriqueCalcul(row)
                listeRubriquesCalculs.Add(unedonneerubriquecalcul)
            Next
        End If
        Return listeRubriquesCalculs
    End Function
    ''' <summary>
    ''' Loads the items the unfiltered query returns and keys each one by item number, which is the
    ''' shape CreerIndexRubriques and SauverToutesLesValeursDans expect; returns Nothing when the
    ''' query failed.
    ''' </summary>
    Public Overloads Shared Function ObtenirRubriques() As Dictionary(Of Integer, DonneesRubriqueCalcul)
        Dim dataListeRubriqueCalcul As DataTable
        Dim unedonneerubriquecalcul As DonneesRubriqueCalcul = Nothing
        Dim HTRubriques As Dictionary(Of Integer, DonneesRubriqueCalcul)
        HTRubriques = Nothing
        ' With every argument left at its default, SelectRubriquesCalculs takes its code branch
        ' with both codeRubrique and codeTorveren as Nothing.
        dataListeRubriqueCalcul = SelectRubriquesCalculs()
        If Not dataListeRubriqueCalcul Is Nothing Then
            HTRubriques = New Dictionary(Of Integer, DonneesRubriqueCalcul)()
            'ajout des données dans la collection 
            For Each row As DataRow In dataListeRubriqueCalcul.Rows
                unedonneerubriquecalcul = ObtenirRubriqueCalcul(row)
                ' Dictionary.Add throws on a repeated item number and nothing here catches it, so
                ' a duplicate number makes the whole load fail back to the caller.
                HTRubriques.Add(unedonneerubriquecalcul.codeRubrique, unedonneerubriquecalcul)
            Next
        End If
        Return HTRubriques
    End Function

    '*******************************************************************
    '*
    '* Nom : SelectRubriquesCalculs
    '*
    '* Objet : charge un jeu de données fonction de critéres (arborescence listes) dans 
    '*         une datatable
    ' * cette fonction utilise la classe DonneesRubriques
    '*
    '* Date de création : 5/09/2014
    '*
    '*******************************************************************
    Overloads Private Shared Function SelectRubriquesCalculs(Optional ByVal codeRubrique As String = Nothing, _
                                                            Optional ByVal codeTorveren As String = Nothing, _
                                                            Optional ByVal codeParentListe As String = Nothing, _
                                                            Optional ByVal recherche As String = Nothing, _
                                                            Optional ByVal codechp1 As Integer = 0, _
                                                            Optional ByVal codechp2 As Integer = 0, _
                                                            Optional ByVal tchp1 As eTypeChoix = eTypeChoix.Rubrique, _
                                                            Optional ByVal tchp2 As eTypeChoix = eTypeChoix.Rubrique, _
                                                            Optional ByVal codeParentRubrique As Integer = -1, _
                                                            Optional ByVal dateRappel As Date = Nothing, _
                                                            Optional ByVal dateRappelDepassee6DerniersMois As Boolean = False, _
                                                            Optional ByVal bdd As GestionBD = Nothing) As DataTable
        Dim mDsListe As DataSet
        If bdd Is Nothing Then
            bdd = VariablesConstantesOnyx.ObjGestionBD
        End If
        ' Only one branch runs, and their order sets precedence: a search text wins over a parent
        ' number, which wins over the list parent code. Only when all three are absent are
        ' codeRubrique and codeTorveren used. Example: recherche "abc" with codeParentRubrique 5 runs
        ' the text search alone and ignores the parent.
        Try
            If Not recherche Is Nothing Then
                mDsListe = DonneesRubriques.SelectRubrique(Nothing, recherche, Nothing, -1, Nothing, Nothing, Nothing, Nothing, 0, 0, eTypeChoix.Rubrique, eTypeChoix.Rubrique, Nothing, False, -1, dateRappel, dateRappelDepassee6DerniersMois, bdd)
            ElseIf codeParentRubrique <> -1 Then
                mDsListe = DonneesRubriques.SelectRubrique(Nothing, Nothing, Nothing, -1, Nothing, Nothing, Nothing, Nothing, 0, 0, eTypeChoix.Rubrique, eTypeChoix.Rubrique, Nothing, False, codeParentRubrique, dateRappel, dateRappelDepassee6DerniersMois, bdd)
            ElseIf codeParentListe Is Nothing Then
                mDsListe = DonneesRubriques.SelectRubrique(codeRubrique, Nothing, codeTorveren, -1, Nothing, Nothing, Nothing, Nothing, 0, 0, eTypeChoix.Rubrique, eTypeChoix.Rubrique, Nothing, False, -1, dateRappel, dateRappelDepassee6DerniersMois, bdd)
            Else
                ' This branch passes only codeParentListe; bdd and the reminder-date filters are
                ' not forwarded to selectEnfantRubrique.
                mDsListe = DonneesRubriques.selectEnfantRubrique(codeParentListe)
            End If
            ' The table collection returns Nothing when the set holds no table of that name, so
            ' callers see Nothing both for a failed query and for a missing table.
            Return mDsListe.Tables("DonneesRubriques")
        Catch ex1 As Exception
            ' Any error, connection failures included, is only logged and turned into a Nothing
            ' result.
            LoggingManager.LogException(ex1, "DonneesRubriqueCalcul.SelectRubriquesCalculs", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    '*******************************************************************
    '*
    '*  Nom : ObtenirRubriqueCalcul
    '*
    '*  Objet : cette fonction renvoie une rubrique DonneesRubriqueCalcul
    '*          construite à partir d'une ligne de données
    '*
    '*  Date de création : 15/04/2006
    '*  Derniere modif : 08/12/2006
    '*
    '*******************************************************************
    Private Overloads Shared Function ObtenirRubriqueCalcul(ByVal row As DataRow) As DonneesRubriqueCalcul
        Dim unerubriqueCalcul As New DonneesRubriqueCalcul()


        ' dru_code is the only column read without a null check, so CInt throws on a null there.
        ' Every column named below must exist in the row, or the indexer throws.
        unerubriqueCalcul.codeRubrique = CInt(row("dru_code"))
        If Not IsDBNull(row("dru_libelle")) Then
            unerubriqueCalcul.libelle = row("dru_libelle").ToString()
        End If
        If Not IsDBNull(row("dru_codewelvovo")) Then
            unerubriqueCalcul.codeWelvovo = row("dru_codewelvovo").ToString()
        End If
        If Not IsDBNull(row("dru_codeChp1")) Then
            unerubriqueCalcul.codeChp1 = row("dru_codeChp1").ToString()
        End If
        If Not IsDBNull(row("dru_typeChp1")) Then
            ' The stored integer is cast to the enum with no range check; the same holds for the
            ' second field type and the operator below.
            unerubriqueCalcul.typeChp1 = CType(row("dru_typeChp1"), eTypeChoix)
        End If
        If Not IsDBNull(row("dru_codeChp2")) Then
            unerubriqueCalcul.codeChp2 = row("dru_codeChp2").ToString()
        End If
        If Not IsDBNull(row("dru_typeChp2")) Then
            unerubriqueCalcul.typeChp2 = CType(row("dru_typeChp2"), eTypeChoix)
        End If
        If Not IsDBNull(row("dru_valeurBrute")) Then
            unerubriqueCalcul.valeurbrute = CDbl(row("dru_valeurBrute"))
        End If
        If Not IsDBNull(row("dru_operateur")) Then
            unerubriqueCalcul.operateur = CType(row("dru_operateur"), eTypeOperateur)
        End If
        If Not IsDBNull(row("dru_typeresultat")) Then
            unerubriqueCalcul.typeresultat = CType(row("dru_typeresultat"), DonneesReferences.eNatureDonnee)
        End If
        If Not IsDBNull(row("dru_commentaire")) Then
            unerubriqueCalcul.commentaire = CType(row("dru_commentaire"), String)
        End If
        If Not IsDBNull(row("dru_datemodif")) Then
            unerubriqueCalcul.datemodif = Convert.ToDateTime(row("dru_datemodif"))
        End If
        If Not IsDBNull(row("dru_codearbo")) Then
            unerubriqueCalcul.codearbo = CInt(row("dru_codearbo"))
        Else
            ' -1 marks an item with no tree, as opposed to a real tree code.
            unerubriqueCalcul.codearbo = -1 'pas d'arborescence
        End If
        If Not IsDBNull(row("dru_typeRubrique")) Then
            unerubriqueCalcul.typerubrique = CInt(row("dru_typeRubrique"))
        Else
            ' A null type defaults to 1, so items loaded here never carry type 0, and
            ' typerubriqueDuCalcul's 0-to-Elements rule only comes into play for items set up some
            ' other way.
            unerubriqueCalcul.typerubrique = 1
        End If

        If Not IsDBNull(row("dru_visio")) Then
            unerubriqueCalcul.isvisio = CBool(row("dru_visio"))
        Else
            ' A null flag counts as not shown.
            unerubriqueCalcul.isvisio = False
        End If
        If Not IsDBNull(row("dru_codeParent")) Then
            unerubriqueCalcul.codeParent = CInt(row("dru_codeParent"))
        Else
            unerubriqueCalcul.codeParent = Nothing
        End If

        Return unerubriqueCalcul
    End Function

    ''' <summary>
    ''' Rebuilds both indexes for one tool code. Only top-level items (codeParent 0) whose type is
    ''' not 3 are considered, and for the named tool codes any item whose code starts with a listed
    ''' prefix is left out. Each kept item gets two separate DonneesRubriquesSimplifiees, one per
    ''' index, both holding the trimmed code.
    ''' </summary>
    Public Overloads Shared Sub CreerIndexRubriques(ByVal HTRubriques As Dictionary(Of Integer, DonneesRubriqueCalcul),
                                                    ByRef indexRubriquesCode As Dictionary(Of Integer, DonneesRubriquesSimplifiees),
                                                    ByRef indexRubriquesCodeTorveren As Dictionary(Of String, DonneesRubriquesSimplifiees),
                                                    ByVal codeOutil As String)
        Dim unerubrique As DonneesRubriqueCalcul
        Try
            ' The caller's dictionaries are replaced, not cleared; if an error stops the loop, the
            ' caller keeps these new, partly filled ones.
            indexRubriquesCode = New Dictionary(Of Integer, DonneesRubriquesSimplifiees)
            indexRubriquesCodeTorveren = New Dictionary(Of String, DonneesRubriquesSimplifiees)
            ' The source dictionary's enumeration order decides which item wins when two items
            ' share a trimmed code.
            For Each unerubrique In HTRubriques.Values
                If unerubrique.codeParent = 0 AndAlso unerubrique.typerubrique <> 3 Then
                    ' Option Compare Text makes this Select Case ignore case, so a tool code
                    ' written in other casing still matches. The StartsWith prefix tests below are
                    ' ordinary .NET calls that Option Compare does not affect, so they stay
                    ' case-sensitive.
                    Select Case codeOutil
                        Case "Dordabex2"
                            ' on retire les formules qui ne sont pas adaptées à Dordabex2
                            If Not unerubrique.codeWelvovo.StartsWith("ERE_") AndAlso Not unerubrique.codeWelvovo.StartsWith("AP_") AndAlso Not unerubrique.codeWelvovo.StartsWith("CONJ_") _
                                       AndAlso Not unerubrique.codeWelvovo.StartsWith("EXP_") AndAlso Not unerubrique.codeWelvovo.StartsWith("CS_") AndAlso Not unerubrique.codeWelvovo.StartsWith("TAB_") AndAlso Not unerubrique.codeWelvovo.StartsWith("BONUS_") AndAlso Not unerubrique.codeWelvovo.StartsWith("OPT_") _
                                       AndAlso Not unerubrique.codeWelvovo.StartsWith("SAL_") AndAlso Not unerubrique.codeWelvovo.StartsWith("TNS_") Then
                                ' This Add sits outside the inner Try. A repeated number, or a
                                ' Nothing code that makes Trim or StartsWith throw, goes to the
                                ' outer Catch, which stops the loop for every remaining item.
                                indexRubriquesCode.Add(unerubrique.codeRubrique, New DonneesRubriquesSimplifiees(unerubrique.codeRubrique, unerubrique.codeWelvovo.Trim, unerubrique.typerubrique))
                                Try
                                    ' A second item with the same trimmed code fails here
                                    ' silently, so the number index holds both items while the
                                    ' code index keeps only the first one met.
                                    indexRubriquesCodeTorveren.Add(unerubrique.codeWelvovo.Trim, New DonneesRubriquesSimplifiees(unerubrique.codeRubrique, unerubrique.codeWelvovo.Trim, unerubrique.typerubrique))
                                Catch ex1 As Exception
                                    'ko
                                End Try
                            End If
                        ' Example: a code such as "CS_TOTAL" is dropped by the first case and by
                        ' the last named case but kept here, because this list only excludes the
                        ' ERE_, AP_, CONJ_, EXP_ and BRCE_ prefixes.
                        Case "Dordabex1", "Dordabex3", "Dordabex6"
                            ' on retire les formules qui ne sont pas adaptées à Dordabex1, Dordabex3, Dordabex6
                            If Not unerubrique.codeWelvovo.StartsWith("ERE_") AndAlso Not unerubrique.codeWelvovo.StartsWith("AP_") AndAlso Not unerubrique.codeWelvovo.StartsWith("CONJ_") _
                                       AndAlso Not unerubrique.codeWelvovo.StartsWith("EXP_") AndAlso Not unerubrique.codeWelvovo.StartsWith("BRCE_") Then
                                indexRubriquesCode.Add(unerubrique.codeRubrique, New DonneesRubriquesSimplifiees(unerubrique.codeRubrique, unerubrique.codeWelvovo.Trim, unerubrique.typerubrique))
                                Try
                                    indexRubriquesCodeTorveren.Add(unerubrique.codeWelvovo.Trim, New DonneesRubriquesSimplifiees(unerubrique.codeRubrique, unerubrique.codeWelvovo.Trim, unerubrique.typerubrique))
                                Catch ex1 As Exception
                                    'ko
                                End Try
                            End If
                        ' This case keeps ERE_ and EXP_ codes, which the two cases above drop, but
                        ' excludes CS_, TAB_, BONUS_, OPT_, SAL_ and TNS_ like the first case
                        ' does.
                        Case "Dordabex7"
                            ' on retire les formules qui ne sont pas adaptées à Dordabex7
                            If Not unerubrique.codeWelvovo.StartsWith("AP_") AndAlso Not unerubrique.codeWelvovo.StartsWith("CONJ_") AndAlso Not unerubrique.codeWelvovo.StartsWith("CS_") AndAlso Not unerubrique.codeWelvovo.StartsWith("TAB_") AndAlso Not unerubrique.codeWelvovo.StartsWith("BONUS_") AndAlso Not unerubrique.codeWelvovo.StartsWith("OPT_") _
                                       AndAlso Not unerubrique.codeWelvovo.StartsWith("SAL_") AndAlso Not unerubrique.codeWelvovo.StartsWith("TNS_") Then
                                indexRubriquesCode.Add(unerubrique.codeRubrique, New DonneesRubriquesSimplifiees(unerubrique.codeRubrique, unerubrique.codeWelvovo.Trim, unerubrique.typerubrique))
                                Try
                                    indexRubriquesCodeTorveren.Add(unerubrique.codeWelvovo.Trim, New DonneesRubriquesSimplifiees(unerubrique.codeRubrique, unerubrique.codeWelvovo.Trim, unerubrique.typerubrique))
                                Catch ex1 As Exception
                                    'ko
                                End Try
                            End If
                        ' Any other tool code, Nothing included, applies no prefix filter and
                        ' indexes every top-level item whose type is not 3.
                        Case Else
                            indexRubriquesCode.Add(unerubrique.codeRubrique, New DonneesRubriquesSimplifiees(unerubrique.codeRubrique, unerubrique.codeWelvovo.Trim, unerubrique.typerubrique))
                            Try
                                indexRubriquesCodeTorveren.Add(unerubrique.codeWelvovo.Trim, New DonneesRubriquesSimplifiees(unerubrique.codeRubrique, unerubrique.codeWelvovo.Trim, unerubrique.typerubrique))
                            Catch ex1 As Exception
                                'ko
                            End Try
                    End Select

                End If
            Next
        Catch ex1 As Exception
            ' The error is only logged; the method returns normally with whatever the indexes hold
            ' so far.
            LoggingManager.LogException(ex1, "CreerIndexRubriques", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Stores each item's value under the snapshot name given in resultat. The value is the current
    ''' resultat, replaced by the snapshot named source when source is given and that snapshot
    ''' exists. With CopieDansResultatsCourants, the chosen value and comment are also written back
    ''' as current. Example: source "A", resultat "B", copy True: an item with resultats("A") = "12"
    ''' ends with resultats("B") = "12" and resultat "12".
    ''' </summary>
    Public Overloads Shared Sub SauverToutesLesValeursDans(ByRef HTRubriques As Dictionary(Of Integer, DonneesRubriqueCalcul), ByVal resultat As String, Optional ByVal source As String = "", Optional ByVal CopieDansResultatsCourants As Boolean = False)
        'Parcourt la hashtable des rubriques et stock sa valeur actuelle dans la collection "resultats"
        Dim rubrique As DonneesRubriqueCalcul
        Dim val As String
        Dim comment As String

        Try
            For Each rubrique In HTRubriques.Values
                ' An item is skipped only when its current result is Nothing and no source is
                ' named. An empty-string result still enters, but its value stays empty unless a
                ' source snapshot supplies one.
                If rubrique.resultat IsNot Nothing OrElse Not String.IsNullOrEmpty(source) Then
                    val = String.Empty
                    comment = String.Empty
                    If Not String.IsNullOrEmpty(rubrique.resultat) Then
                        val = String.Copy(rubrique.resultat)
                        ' The current comment is taken only along with a non-empty current result.
                        If Not String.IsNullOrEmpty(rubrique.commentaire) Then
                            comment = String.Copy(rubrique.commentaire)
                        End If
                    End If
                    If Not String.IsNullOrEmpty(source) Then
                        ' A source snapshot overrides the current value; when the source has no
                        ' entry for this item, the current value is kept.
                        If rubrique.resultats IsNot Nothing AndAlso rubrique.resultats(source) IsNot Nothing Then val = String.Copy(CStr(rubrique.resultats(source)))
                    End If
                    ' A comment stored under the source name likewise overrides the current
                    ' comment, even when the value itself came from the current result.
                    If rubrique._commentaires IsNot Nothing AndAlso rubrique._commentaires(source) IsNot Nothing Then
                        comment = String.Copy(CStr(rubrique._commentaires(source)))
                    End If
                    ' With no value, nothing is written, so an existing snapshot under resultat is
                    ' never blanked, and the current fields stay untouched even when copying back.
                    If Not String.IsNullOrEmpty(val) Then
                        Try
                            If CopieDansResultatsCourants Then
                                rubrique.resultat = val
                            End If
                            If rubrique.resultats Is Nothing Then
                                rubrique.resultats = New Hashtable
                            End If
                            ' Adds when absent and overwrites otherwise. A Nothing snapshot name
                            ' makes the Hashtable lookup throw, which the inner Catch logs before
                            ' moving on to the next item.
                            If rubrique.resultats(resultat) Is Nothing Then
                                rubrique.resultats.Add(resultat, val)
                            Else
                                rubrique.resultats(resultat) = val
                            End If
                            ' When copying back, the current comment is always replaced, and
                            ' becomes empty if no comment was found.
                            If CopieDansResultatsCourants Then
                                rubrique.commentaire = comment
                            End If
                            If rubrique._commentaires Is Nothing Then
                                rubrique._commentaires = New Hashtable
                            End If
                            ' An empty comment leaves any earlier comment under this snapshot name
                            ' in place, so an old comment can sit beside a newer value.
                            If Not String.IsNullOrEmpty(comment) Then
                                If rubrique._commentaires(resultat) Is Nothing Then
                                    rubrique._commentaires.Add(resultat, comment)
                                Else
                                    rubrique._commentaires(resultat) = comment
                                End If
                            End If
                        Catch ex As Exception
                            ' The failing value goes into the log text, and the loop continues
                            ' with the next item.
                            LoggingManager.LogException(ex, "DonneesRubriqueCalcul.Sauvertouteslesvaleurs (copie de valeur : " & val & " )", LoggingManager.eTypeLogApplication.Log_Seul)
                        End Try
                    End If
                End If
            Next
        Catch ex As Exception
            ' An error outside the inner Try ends the whole pass; items already handled keep their
            ' changes.
            LoggingManager.LogException(ex, "DonneesRubriqueCalcul.Sauvertouteslesvaleurs", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

End Class


#Region "class : DonneesRubriquesSimplifiees"

''' <summary>
''' Light record of an item's number, trimmed code and type, built by CreerIndexRubriques as the
''' entry of both indexes; it carries no results or comments.
''' </summary>
Public Class DonneesRubriquesSimplifiees

#Region "Membres"
    Private _Code As Integer
    Private _CodeTorveren As String
    Private _TypeRubrique As Integer

#End Region

#Region "Accesseurs"
    Public Property Code() As Integer
        Get
            Return _Code
        End Get
        Set(ByVal Value As Integer)
            _Code = Value
        End Set
    End Property
    Public Property CodeTorveren() As String
        Get
            Return _CodeTorveren
        End Get
        Set(ByVal Value As String)
            _CodeTorveren = Value
        End Set
    End Property
    Public Property TypeRubrique() As Integer
        Get
            Return _TypeRubrique
        End Get
        Set(ByVal Value As Integer)
            _TypeRubrique = Value
        End Set
    End Property

#End Region
#Region "Constructeur"

    ''' <summary>
    ''' Stores the values as given; CreerIndexRubriques already passes the code trimmed.
    ''' </summary>
    Public Sub New(code As Integer, codeTorveren As String, typeRubrique As Integer)
        Me._Code = code
        Me._CodeTorveren = codeTorveren
        Me._TypeRubrique = typeRubrique
    End Sub
#End Region
End Class

#End Region
