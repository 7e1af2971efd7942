Option Compare Text
Imports ZendaTro.Welvovo.Core

''' <summary>
''' Holds one reference data item and moves it to and from the DonneesReference table, with shared
''' helpers that search that table and fill kind choice lists. The constructor accepts raw column
''' values, including DBNull, and sets defaults: no branch (codeArbo -1), kind Entier and visible
''' True. updatebd, insertdonnee and deletedonnee build SQL text from the current property values.
''' The key is codeDonnee, which insertdonnee fills from the generated identity. SelectDonnee
''' composes the filtered query, ListeDonnee turns its rows into objects, and ObtenirDonnees and
''' CreerIndexCodeTorveren build lookup dictionaries from that list. The two combo fillers and
''' selectindexnature share one item order, so a kind maps to a list index.
''' </summary>
Public Class DonneesReferences
    Inherits ObjetGraphique
'---------------------
'ATTRIBUTS
'-----------------------
    Dim _codeDonnee As Integer
    Dim _codeWelvovo As String
    Dim _libelle As String
    Dim _valeurText As String
    Dim _valeurNumerique As Double
    ''' <summary>
    ''' Kind of the value, stored in dr_nature as the integer of the enum member. It defaults to
    ''' Entier when the constructor gets no kind.
    ''' </summary>
    Dim _nature As eNatureDonnee
    Dim _commentaire As String
    ''' <summary>
    ''' Only ListeDonnee fills this, directly from dr_dateModif, because the property is read-only.
    ''' updatebd and insertdonnee always write the current date to the column instead of this value.
    ''' </summary>
    Dim _dateModif As Date
    ''' <summary>
    ''' Branch of the DonneesArborescence tree. A value of -1 means no branch, and updatebd and
    ''' insertdonnee then leave dr_codeArbo out of their SQL.
    ''' </summary>
    Dim _codeArbo As Integer
    Dim _visible As Boolean
    ''' <summary>
    ''' Date.MinValue (the Nothing default) means no reminder. SelectDonnee uses this value to skip
    ''' its reminder filter.
    ''' </summary>
    Dim _dateRappel As Date
    ''' <summary>
    ''' The integer values are what dr_nature holds. SelectDonnee treats ValeurListe and 0 (Rien) as
    ''' rows to exclude unless a list search is asked for.
    ''' </summary>
    Public Enum eNatureDonnee As Integer
        Rien = 0
        Euros = 1
        Pourcentage = 2
        Entier = 3
        [float] = 4
        Texte = 5
        Dat = 6
        Booleen = 7
        ValeurListe = 8
        FinImpossible = 9
        Information = 10
        Tronc = 11
        MEMO = 12
    End Enum

    Dim _valeursNumeriques As Dictionary(Of String, Double)
    Dim _valeursTextes As Dictionary(Of String, String)

'---------------------
'PROPRIETES
'---------------------
    Property codeDonnee() As Integer
        Get
            Return _codeDonnee
        End Get
        Set(ByVal value As Integer)
            _codeDonnee = value
        End Set
    End Property

    Property codeWelvovo() As String
        Get
            Return _codeWelvovo
        End Get
        Set(ByVal value As String)
            _codeWelvovo = value
        End Set
    End Property

    Property libelle() As String
        Get
            Return _libelle
        End Get
        Set(ByVal value As String)
            _libelle = value
        End Set
    End Property

    Property valeurText() As String
        Get
            Return _valeurText
        End Get
        Set(ByVal value As String)
            ' A Nothing or empty value becomes String.Empty, so reads never return Nothing. Any
            ' other value is stored without leading and trailing blanks.
            If String.IsNullOrEmpty(value) Then
                _valeurText = String.Empty
            Else
                _valeurText = value.Trim()
            End If
        End Set
    End Property

    Property valeurNumerique() As Double
        Get
            Return _valeurNumerique
        End Get
        Set(ByVal value As Double)
            _valeurNumerique = value
        End Set
    End Property

    Property nature() As eNatureDonnee
        Get
            Return _nature
        End Get
        Set(ByVal value As eNatureDonnee)
            _nature = value
        End Set
    End Property

    Property commentaire() As String
        Get
            Return _commentaire
        End Get
        Set(ByVal value As String)
            ' In VB string equality Nothing equals String.Empty, so a Nothing comment also ends up
            ' as String.Empty rather than Nothing.
            If value = String.Empty Then
                _commentaire = String.Empty
            Else
                _commentaire = value.Trim()
            End If
        End Set
    End Property

    ReadOnly Property dateModif() As Date
        Get
            Return _dateModif
        End Get
    End Property

    Property codeArbo() As Integer
        Get
            Return _codeArbo
        End Get
        Set(ByVal value As Integer)
            _codeArbo = value
        End Set
    End Property

    Property visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            _visible = value
        End Set
    End Property

    Property ValeursNumeriques() As Dictionary(Of String, Double)
        Get
            Return _valeursNumeriques
        End Get
        Set(ByVal value As Dictionary(Of String, Double))
            _valeursNumeriques = value
        End Set
    End Property

    Property ValeursTextess() As Dictionary(Of String, String)
        Get
            Return _valeursTextes
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _valeursTextes = value
        End Set
    End Property

    Public Property DateRappel() As Date
        Get
            Return _dateRappel
        End Get
        Set(ByVal value As Date)
            _dateRappel = value
        End Set
    End Property


'---------------
'CONSTRUCTEUR
'---------------
    ''' <summary>
    ''' Création d'une donnée avec ses informations
    ''' </summary>
    ''' <param name="code">Code de la donnée à créer</param>
    ''' <param name="codeTorveren">Code Welvovo de la donnée</param>
    ''' <param name="libe">Libellé de la donnée</param>
    ''' <param name="nat">Type de la donnée (euros,pourcent...)</param>
    ''' <param name="valTexte">Valeur texte de la donnée (null pour les autres données)</param>
    ''' <param name="valNum">Valeur chiffrée de la donnée (null pour les autres données)</param>
    ''' <param name="comment">Commentaire associé à la donnée</param>
    ''' <param name="dateMAJ">Date de la dernière mise à jour de la donnée</param>
    ''' <param name="codeArborescence">Code de l'arborescence à laquelle elle appartient</param>
    ''' <param name="dateRappel">Date de rappel associée à la donnée</param>
    Public Sub New(ByVal code As Object, ByVal codeTorveren As Object, ByVal libe As Object, ByVal nat As Object, Optional ByVal valTexte As Object = Nothing, Optional ByVal valNum As Object = Nothing, Optional ByVal comment As Object = Nothing, Optional ByVal dateMAJ As Object = Nothing, Optional ByVal codeArborescence As Object = Nothing, Optional ByVal dateRappel As Date = Nothing)
        ' Each argument may be Nothing, DBNull or a raw value, so a DataRow column can be passed
        ' directly. If a conversion throws, the Catch ends the assignments at that point, and the
        ' remaining fields keep their type defaults. In that case visible stays False and strings
        ' stay Nothing.
        Try
            If Not code Is Nothing AndAlso Not IsDBNull(code) Then
                ' CInt rounds a fractional value to the nearest integer with banker's rounding, so
                ' "2.5" gives 2 and "3.5" gives 4.
                codeDonnee = CInt(code)
                code = CInt(code)
            Else
                codeDonnee = 0
            End If
            If Not codeTorveren Is Nothing AndAlso Not IsDBNull(codeTorveren) Then
                codeWelvovo = CStr(codeTorveren)
            Else
                codeWelvovo = String.Empty
            End If
            If Not libe Is Nothing AndAlso Not IsDBNull(libe) Then
                libelle = CStr(libe)
            Else
                libelle = String.Empty
            End If
            If Not valTexte Is Nothing AndAlso Not IsDBNull(valTexte) Then
                valeurText = CStr(valTexte)
            Else
                valeurText = String.Empty
            End If
            If Not valNum Is Nothing AndAlso Not IsDBNull(valNum) Then
                valeurNumerique = CDbl(valNum)
            Else
                valeurNumerique = 0
            End If
            If Not nat Is Nothing AndAlso Not IsDBNull(nat) Then
                ' The integer is stored as is, even if no enum member matches it.
                nature = CInt(nat)
            Else
                ' A missing kind defaults to Entier, not Rien. As a result, a new item passes
                ' SelectDonnee's exclusion of kind 0.
                nature = eNatureDonnee.Entier
            End If
            If Not comment Is Nothing AndAlso Not IsDBNull(comment) Then
                commentaire = CStr(comment)
            Else
                commentaire = String.Empty
            End If
            If Not codeArborescence Is Nothing AndAlso Not IsDBNull(codeArborescence) Then
                codeArbo = CInt(codeArborescence)
            Else
                ' -1 marks "no branch". Both SQL builders test codeArbo > -1 before they write
                ' dr_codeArbo.
                codeArbo = -1
            End If
            visible = True
            ' With no argument this is Date.MinValue, the value SelectDonnee reads as "no reminder
            ' date".
            Me.DateRappel = dateRappel
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Gives codeDonnee 0, empty texts, value 0, kind Entier, codeArbo -1, visible True and
    ''' DateRappel Date.MinValue. ListeDonnee starts from this state and overwrites each non-null
    ''' column.
    ''' </summary>
    Public Sub New()
        'construction d'une donnée normale
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

'-------------------
'METHODES
'-------------------
    ''' <summary>
    ''' Modifie une donnee dans l'arborescence
    ''' </summary>
    ''' <param name="bdd">Connexion à la base de donnée</param>
    ''' <returns>retourne l'identifiant de la donnée mise à jour</returns>
    Public Function updatebd(Optional ByVal bdd As GestionBD = Nothing) As Integer

        Dim Requete As String
        'gestion de la connexion
        Dim Cnx As GestionBD
        ' Without an explicit connection, the shared application connection in
        ' VariablesConstantesOnyx is used. All the data methods here follow this rule.
        If bdd Is Nothing Then
            Cnx = VariablesConstantesOnyx.ObjGestionBD
        Else
            Cnx = bdd
        End If

        ' On any exception the Catch logs the error and the function falls through, so it returns
        ' 0, the default Integer value. Otherwise it returns what ExecuteRequete returns.
        Try
            Requete = "UPDATE DonneesReference SET "
            Requete += " dr_codewelvovo=" + Communs.DoubleLesQuotes(codeWelvovo)
            Requete += " ,dr_libelle=" + Communs.DoubleLesQuotes(libelle)
            Requete += " ,dr_valText=" + Communs.DoubleLesQuotes(valeurText)
            ' CStr uses the current culture, so a comma decimal separator is replaced by a dot to
            ' give a SQL literal. For example, 12.5 formatted as "12,5" is written as 12.5.
            Requete += " ,dr_valNum=" + Replace(CStr(valeurNumerique), ",", ".")
            Requete += " ,dr_nature=" + CStr(nature)
            Requete += " ,dr_commentaire=" + Communs.DoubleLesQuotes(commentaire)
            ' The modification date is always today, not _dateModif. The reminder query in
            ' SelectDonnee compares dr_dateRappel against this column.
            Requete += " ,dr_datemodif=" + Cnx.FormatDate(Now, GestionBD.eFormatageDate.DATE_SEULE)
            ' When the item has no branch (-1), the column is left out of the SET list, so the
            ' branch already stored in the row stays unchanged.
            If codeArbo > -1 Then
                Requete += " ,dr_codearbo=" + CStr(codeArbo)
            End If
            Requete += " ,dr_dateRappel=" + Cnx.FormatDate(DateRappel, GestionBD.eFormatageDate.DATE_SEULE)
            ' The row is matched on codeDonnee alone. An object that was never inserted has code
            ' 0, and SelectDonnee never returns a row with that code.
            Requete += " WHERE dr_code=" + CStr(codeDonnee)
            Return Cnx.ExecuteRequete(Requete, "Données non mises à jour", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesReference.updatebd : " + Requete, LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Function

    ''' <summary>
    ''' insertion d'une nouvelle donnée dans la table des donnees
    ''' </summary>
    ''' <param name="bdd">Connexion à la base de donnée</param>
    ''' <returns>retourne l'identifiant de la donnée insérée</returns>
    Public Function insertdonnee(Optional ByVal bdd As GestionBD = Nothing) As Integer
        ' The caller's argument is replaced by the shared connection when it is missing, as in
        ' updatebd.
        If bdd Is Nothing Then
            bdd = VariablesConstantesOnyx.ObjGestionBD
        End If
        Try
            Dim Requete As String
            ' The optional dr_codeArbo column is added here only under the same codeArbo > -1 test
            ' used for its value below. This keeps the column list and the VALUES list aligned.
            Requete = "INSERT Into DonneesReference (dr_codeWelvovo,dr_libelle,dr_valText,dr_valNum,dr_nature,dr_commentaire,dr_datemodif"
            If codeArbo > -1 Then
                Requete += ",dr_codeArbo"
            End If
            Requete += ",dr_dateRappel"
            Requete += ") VALUES("
            Requete += Communs.DoubleLesQuotes(codeWelvovo)
            Requete += " ," + Communs.DoubleLesQuotes(libelle)
            Requete += " ," + Communs.DoubleLesQuotes(valeurText)
            ' Same culture fix as in updatebd. For example, 0,75 is written as 0.75.
            Requete += " ," + Replace(CStr(valeurNumerique), ",", ".")
            Requete += " ," + CStr(nature)
            Requete += " ," + Communs.DoubleLesQuotes(commentaire)
            Requete += " ," + bdd.FormatDate(Now, GestionBD.eFormatageDate.DATE_SEULE)
            If codeArbo > -1 Then
                Requete += " ," + CStr(codeArbo)
            End If
            Requete += " ," + bdd.FormatDate(DateRappel, GestionBD.eFormatageDate.DATE_SEULE)
            Requete = Requete + ")"
            ' A second statement in the same batch returns the identity generated by the INSERT.
            ' ExecuteRequeteScalar reads that value back as the new key.
            Requete += "; SELECT @@IDENTITY AS LastId"
            ' The object takes its new key here, so later calls to updatebd or deletedonnee on it
            ' address the inserted row. If anything throws, the key is not changed and the
            ' function returns 0.
            codeDonnee = CInt(bdd.ExecuteRequeteScalar(Requete, "Donnée non créée", 30))
            Return codeDonnee
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesReference.insertdonnee", LoggingManager.eTypeLogApplication.Log_Seul)

        End Try
    End Function


    ''' <summary>
    ''' Supprimer une donnée
    ''' </summary>
    ''' <param name="bdd">Connexion à la base de donnée</param>
    Public Sub deletedonnee(Optional ByVal bdd As GestionBD = Nothing)
        Dim Cnx As GestionBD
        If bdd Is Nothing Then
            Cnx = VariablesConstantesOnyx.ObjGestionBD
        Else
            Cnx = bdd
        End If
        Dim strRequete As String = Nothing
        ' The DELETE is built before the Try, so the log message can include the exact SQL text.
        ' Errors are logged only and never reach the caller.
        strRequete = "DELETE from DonneesReference WHERE dr_code=" + codeDonnee.ToString
        Try
            Cnx.ExecuteRequete(strRequete, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesReference.deletedonnee : " + strRequete, LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Selection d'une donnée
    ''' </summary>
    ''' <param name="codeDon">Code de la donnée à sélectionner</param>
    ''' <param name="strRecherche">Type de recherche de la donnée</param>
    ''' <param name="codefacto">Code Welvovo de la donnée</param>
    ''' <param name="bdd">Connexion à la base de donnée</param>
    ''' <returns>retourne un dataset contenant la donner</returns>
    Public Shared Function SelectDonnee(Optional ByVal codeDon As String = Nothing, Optional ByVal strRecherche As String = Nothing, Optional ByVal codefacto As String = Nothing, Optional ByVal arbo3 As String = Nothing, Optional ByVal arbo2 As String = Nothing, Optional ByVal arbo1 As String = Nothing, Optional ByVal bdd As GestionBD = Nothing, Optional ByVal recherchevalbrute As Integer = 0, Optional ByVal recherchevaltexte As String = Nothing, Optional ByVal recherchetype As DonneesReferences.eNatureDonnee = eNatureDonnee.Rien, Optional ByVal dateRappel As Date = Nothing, Optional dateRappelDepassee6DerniersMois As Boolean = False) As DataSet
        Dim Cnx As GestionBD
        If bdd Is Nothing Then
            Cnx = VariablesConstantesOnyx.ObjGestionBD
        Else
            Cnx = bdd
        End If
        Dim spSql As String = String.Empty
        Dim ds As DataSet = Nothing
        spSql = spSql + "SELECT * FROM DonneesReference "
        ' The three nested joins link the item's branch (dr1), that branch's parent (dr2) and the
        ' grandparent (dr3). They are added only when an arbo filter needs those aliases.
        If arbo1 IsNot Nothing OrElse arbo2 IsNot Nothing OrElse arbo3 IsNot Nothing Then
            spSql = spSql + "LEFT OUTER JOIN DonneesArborescence dr1 LEFT OUTER JOIN DonneesArborescence dr2 LEFT OUTER JOIN DonneesArborescence dr3 ON dr3.da_code = dr2.da_parent ON dr2.da_code = dr1.da_parent ON dr1.da_code = DonneesReference.dr_codeArbo"
        End If
        ' No row has key 0, so this clause keeps every row, and each optional filter below can
        ' simply start with AND.
        spSql = spSql + " WHERE dr_code <> 0"
        ' The three identity filters are exclusive. Each applies only when the other two are
        ' Nothing, so a call that passes two of them applies neither.
        If codeDon IsNot Nothing AndAlso strRecherche Is Nothing AndAlso codefacto Is Nothing Then
            ' Val keeps the leading digits. "12abc" becomes 12, and a string with no leading
            ' digits becomes 0, which matches nothing because of the dr_code <> 0 clause.
            spSql = spSql + " AND dr_code = " + CStr(Val(codeDon))
        End If
        If strRecherche IsNot Nothing AndAlso codeDon Is Nothing AndAlso codefacto Is Nothing Then
            ' An integer search string is taken as a key. Any other string is matched as a
            ' substring of the code or the label; for example, "tva" becomes LIKE '%tva%' on both
            ' columns.
            Dim codeRecherche As Integer
            If Integer.TryParse(strRecherche, codeRecherche) Then
                spSql = spSql + " AND dr_code = " + CStr(codeRecherche)
            Else
                spSql = spSql + " AND (dr_codewelvovo LIKE " + Cnx.DoubleLesQuotes("%" + strRecherche + "%") + " OR dr_libelle LIKE " + Cnx.DoubleLesQuotes("%" + strRecherche + "%") + ")"
            End If
        End If
        If codefacto IsNot Nothing AndAlso codeDon Is Nothing AndAlso strRecherche Is Nothing Then
            spSql = spSql + " AND dr_codeWelvovo =" + Cnx.DoubleLesQuotes(codefacto)
        End If
        ' Each arbo argument filters one level of the chain: arbo1 the item's own branch, arbo2
        ' its parent, arbo3 its grandparent. Several of them can be combined.
        If arbo1 IsNot Nothing Then
            spSql = spSql + " AND dr1.da_code = " + CStr(Val(arbo1))
        End If
        If arbo2 IsNot Nothing Then
            spSql = spSql + " AND dr2.da_code = " + CStr(Val(arbo2))
        End If
        If arbo3 IsNot Nothing Then
            spSql = spSql + " AND dr3.da_code = " + CStr(Val(arbo3))
        End If
        If Not String.IsNullOrEmpty(recherchevaltexte) Then
            ' The value text filter applies only when the search type is ValeurListe. With any
            ' other type, recherchevaltexte is ignored.
            If recherchetype = DonneesReferences.eNatureDonnee.ValeurListe Then
                spSql = spSql + " AND dr_valtext =" + Communs.DoubleLesQuotes(recherchevaltexte) + " AND dr_nature=" + CStr(recherchetype)
            End If
        End If
        ' This condition holds whenever the type is not ValeurListe. Every search except a list
        ' search therefore excludes kinds ValeurListe and 0.
        If (recherchetype <> eNatureDonnee.ValeurListe) Or recherchetype = eNatureDonnee.Rien Then
            'exclusion des listes et des discriminants trcs-branches
            spSql = spSql + " AND dr_nature NOT IN (" + CStr(eNatureDonnee.ValeurListe) + "," + CStr(0) + ")"
        End If
        ' Date.MinValue, the default of the argument, means "no filter on the reminder date". Any
        ' other date must match dr_dateRappel exactly.
        If dateRappel <> DateTime.MinValue Then
            spSql = spSql + " AND dr_dateRappel=" + Cnx.FormatDate(dateRappel, GestionBD.eFormatageDate.DATE_SEULE)
        End If
        ' Keeps reminders that are set, later than six months ago, no later than tomorrow, and
        ' later than the last modification. For example, a reminder two weeks ago on an item last
        ' saved a month ago is kept. If the item has been saved since the reminder, it is dropped.
        If dateRappelDepassee6DerniersMois Then
            spSql = spSql + $" AND (dr_dateRappel IS NOT NULL AND dr_dateRappel > {Cnx.FormatDate(DateTime.Now.AddMonths(-6), GestionBD.eFormatageDate.DATE_SEULE)} AND dr_dateRappel <= {Cnx.FormatDate(DateTime.Now.AddDays(1), GestionBD.eFormatageDate.DATE_SEULE)} AND dr_dateRappel > dr_datemodif)"
        End If
        ' The sort is added only for SQL Server connections. For other database types, the row
        ' order is whatever the database returns.
        If Cnx.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER Then
            spSql = spSql + " ORDER BY dr_codewelvovo"
        End If
        Try
            ' On success the DataSet holds a table named DonneesReference. When ExecuteSelect
            ' reports failure or throws, a new DataSet with no tables is returned instead of
            ' Nothing.
            If Cnx.ExecuteSelect(spSql, ds, "DonneesReference", "", 30) Then
                ds.DataSetName = "DonneesReference"
                Return ds
            End If
            Return New DataSet()
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesReference.SelectDonnee : " + spSql, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet()
        End Try
    End Function

    ''' <summary>
    ''' Creer la liste de données
    ''' </summary>
    ''' <param name="codeDon">Code de la donnée à selectionner</param>
    ''' <param name="codefacto">Code welvovo de la donnée</param>
    ''' <param name="bdd">Connexion à la base de donnée</param>
    ''' <param name="recherchevalbrute">type de la donnée</param>
    ''' <param name="recherchevaltexte">élément à rechercher</param>
    ''' <returns>retourne un arraylist contenant les données</returns>
    Public Shared Function ListeDonnee(Optional ByVal codeDon As String = Nothing, Optional ByVal codefacto As String = Nothing, Optional ByVal bdd As GestionBD = Nothing, Optional ByVal recherchevalbrute As Integer = 0, Optional ByVal recherchevaltexte As String = Nothing, Optional ByVal recherchetype As DonneesReferences.eNatureDonnee = eNatureDonnee.Rien, Optional ByVal recherche As String = Nothing, Optional ByVal dateRappel As Date = Nothing, Optional dateRappelDepassee6DerniersMois As Boolean = False) As ArrayList
        Dim Cnx As GestionBD
        If bdd Is Nothing Then
            Cnx = VariablesConstantesOnyx.ObjGestionBD
        Else
            Cnx = bdd
        End If
        Try
            Dim ListeDonnees As ArrayList
            Dim ds As DataSet
            Dim unedonnee As DonneesReferences
            ListeDonnees = New ArrayList
            ' The free text search is passed as SelectDonnee's strRecherche. This overload never
            ' passes the arbo filters, so branch searches go through SelectDonnee directly.
            ds = DonneesReferences.SelectDonnee(codeDon, recherche, codefacto, bdd:=Cnx, recherchevalbrute:=recherchevalbrute, recherchevaltexte:=recherchevaltexte, recherchetype:=recherchetype, dateRappel:=dateRappel, dateRappelDepassee6DerniersMois:=dateRappelDepassee6DerniersMois)
            ' If SelectDonnee returned its empty DataSet, this table lookup gives Nothing and
            ' reading Rows throws. The Catch then logs the error and the method returns Nothing,
            ' not an empty list.
            For i As Integer = 0 To ds.Tables("DonneesReference").Rows.Count - 1
                unedonnee = New DonneesReferences
                ' dr_code is read without a DBNull check. The other columns are copied only when
                ' not null, so a null column keeps the default set by the parameterless
                ' constructor.
                unedonnee.codeDonnee = CInt(ds.Tables(0).Rows.Item(i).Item("dr_code"))
                If Not IsDBNull(ds.Tables(0).Rows.Item(i).Item("dr_libelle")) Then
                    unedonnee.libelle = ds.Tables(0).Rows.Item(i).Item("dr_libelle").ToString
                End If
                If Not IsDBNull(ds.Tables(0).Rows.Item(i).Item("dr_codewelvovo")) Then
                    unedonnee.codeWelvovo = ds.Tables(0).Rows.Item(i).Item("dr_codewelvovo").ToString
                End If
                If Not IsDBNull(ds.Tables(0).Rows.Item(i).Item("dr_valtext")) Then
                    unedonnee.valeurText = ds.Tables(0).Rows.Item(i).Item("dr_valtext").ToString
                End If
                If Not IsDBNull(ds.Tables(0).Rows.Item(i).Item("dr_valnum")) Then
                    unedonnee.valeurNumerique = CDbl(ds.Tables(0).Rows.Item(i).Item("dr_valnum"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows.Item(i).Item("dr_nature")) Then
                    unedonnee.nature = CInt(ds.Tables(0).Rows.Item(i).Item("dr_nature"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows.Item(i).Item("dr_commentaire")) Then
                    unedonnee.commentaire = ds.Tables(0).Rows.Item(i).Item("dr_commentaire").ToString
                End If
                If Not IsDBNull(ds.Tables(0).Rows.Item(i).Item("dr_codeArbo")) Then
                    unedonnee.codeArbo = CInt(ds.Tables(0).Rows.Item(i).Item("dr_codeArbo"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows.Item(i).Item("dr_dateModif")) Then
                    ' The private field is written directly because dateModif has no setter. This
                    ' is the only place an item receives its stored modification date.
                    unedonnee._dateModif = Convert.ToDateTime(ds.Tables(0).Rows.Item(i).Item("dr_dateModif"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows.Item(i).Item("dr_dateRappel")) Then
                    unedonnee.DateRappel = Convert.ToDateTime(ds.Tables(0).Rows.Item(i).Item("dr_dateRappel"))
                End If
                ListeDonnees.Add(unedonnee)
            Next
            Return ListeDonnees
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesReferences.ListeDonnee", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    Shared Sub rempliComboNature(ByRef combo As System.Windows.Forms.ComboBox)
        Dim entier As String = "Nombre entier"
        ' Each label is padded with spaces to 1000 characters before the kind's number is
        ' appended. The number therefore sits out of view in the list, but can still be read from
        ' the end of the item text. For example, "Euros" gets 995 spaces followed by "1".
        combo.Items.Add(entier + Space(NB_ESPACES_COMBOBOX - entier.Length) + CInt(eNatureDonnee.Entier).ToString())
        Dim nombre As String = "Nombre à virgule"
        ' The order of the items matters: selectindexnature returns the list index for a kind, and
        ' those indices 0 to 5 follow this sequence.
        combo.Items.Add(nombre + Space(NB_ESPACES_COMBOBOX - nombre.Length) + CInt(eNatureDonnee.float).ToString())
        Dim pourcentage As String = "Pourcentage"
        combo.Items.Add(pourcentage + Space(NB_ESPACES_COMBOBOX - pourcentage.Length) + CInt(eNatureDonnee.Pourcentage).ToString())
        Dim euro As String = "Euros"
        combo.Items.Add(euro + Space(NB_ESPACES_COMBOBOX - euro.Length) + CInt(eNatureDonnee.Euros).ToString())
        Dim finImpossible As String = "Fin Impossible"
        combo.Items.Add(finImpossible + Space(NB_ESPACES_COMBOBOX - finImpossible.Length) + CInt(eNatureDonnee.FinImpossible).ToString())
        Dim texte As String = "Text"
        combo.Items.Add(texte + Space(NB_ESPACES_COMBOBOX - texte.Length) + CInt(eNatureDonnee.Texte).ToString())
    End Sub
    ''' <summary>
    ''' Uses the same six leading items and padding as rempliComboNature, then adds Booleen, Tronc
    ''' and Dat at indices 6, 7 and 8. Only a list filled here can take the last three indices from
    ''' selectindexnature.
    ''' </summary>
    Shared Sub rempliComboNatureRubriques(ByRef combo As System.Windows.Forms.ComboBox)
        Dim entier As String = "Nombre entier"
        combo.Items.Add(entier + Space(NB_ESPACES_COMBOBOX - entier.Length) + CInt(eNatureDonnee.Entier).ToString())
        Dim nombre As String = "Nombre à virgule"
        combo.Items.Add(nombre + Space(NB_ESPACES_COMBOBOX - nombre.Length) + CInt(eNatureDonnee.float).ToString())
        Dim pourcentage As String = "Pourcentage"
        combo.Items.Add(pourcentage + Space(NB_ESPACES_COMBOBOX - pourcentage.Length) + CInt(eNatureDonnee.Pourcentage).ToString())
        Dim euro As String = "Euros"
        combo.Items.Add(euro + Space(NB_ESPACES_COMBOBOX - euro.Length) + CInt(eNatureDonnee.Euros).ToString())
        Dim finImpossible As String = "Fin Impossible"
        combo.Items.Add(finImpossible + Space(NB_ESPACES_COMBOBOX - finImpossible.Length) + CInt(eNatureDonnee.FinImpossible).ToString())
        Dim texte As String = "Text"
        combo.Items.Add(texte + Space(NB_ESPACES_COMBOBOX - texte.Length) + CInt(eNatureDonnee.Texte).ToString())
        Dim booleen As String = "Oui-Non"
        combo.Items.Add(booleen + Space(NB_ESPACES_COMBOBOX - booleen.Length) + CInt(eNatureDonnee.Booleen).ToString())
        Dim tronc As String = "Tronc"
        combo.Items.Add(tronc + Space(NB_ESPACES_COMBOBOX - tronc.Length) + CInt(eNatureDonnee.Tronc).ToString())
        Dim date_ As String = "Date"
        combo.Items.Add(date_ + Space(NB_ESPACES_COMBOBOX - date_.Length) + CInt(eNatureDonnee.Dat).ToString())
    End Sub
    ''' <summary>
    ''' Converts a kind into its position in the lists filled above. Any kind not handled here, such
    ''' as Rien, ValeurListe or Information, maps to index 1, the decimal number entry.
    ''' </summary>
    Shared Function selectindexnature(ByVal choix As eNatureDonnee) As Integer
        Select Case choix
            Case eNatureDonnee.Entier
                Return 0
            Case eNatureDonnee.float
                Return 1
            Case eNatureDonnee.Pourcentage
                Return 2
            Case eNatureDonnee.Euros
                Return 3
            Case eNatureDonnee.FinImpossible
                Return 4
            Case eNatureDonnee.Texte
                Return 5
            Case eNatureDonnee.Booleen
                Return 6
            Case eNatureDonnee.Tronc
                Return 7
            Case eNatureDonnee.Dat
                Return 8
            Case Else
                Return 1
        End Select
    End Function

    Public Shared Function ObtenirDonnees() As Dictionary(Of Integer, DonneesReferences)
        Dim donnees As Dictionary(Of Integer, DonneesReferences) = Nothing

        ' Called with no filter, so the exclusion of kinds ValeurListe and 0 still applies. When
        ' ListeDonnee fails and returns Nothing, this function also returns Nothing rather than an
        ' empty dictionary.
        Dim liste As ArrayList = ListeDonnee()
        If liste IsNot Nothing Then
            donnees = New Dictionary(Of Integer, DonneesReferences)
            For Each dr As DonneesReferences In liste
                ' Items are keyed by codeDonnee. Dictionary.Add throws if a key appears twice, and
                ' nothing here catches that.
                donnees.Add(dr.codeDonnee, dr)
            Next
        End If

        Return donnees
    End Function

    ''' <summary>
    ''' Builds a reverse index from the trimmed code to the item key. For example, an item with code
    ''' " TVA " and key 12 gives the entry "TVA" -&gt; 12.
    ''' </summary>
    Public Shared Function CreerIndexCodeTorveren(dico As Dictionary(Of Integer, DonneesReferences)) As Dictionary(Of String, Integer)
        Dim dicoCodesTorveren As New Dictionary(Of String, Integer)
        For Each dr In dico.Values
            Try
                ' A duplicate code makes Add throw, and the empty Catch skips it, so the first
                ' item met keeps the code. An item whose code is Nothing throws on Trim and is
                ' skipped in the same way.
                dicoCodesTorveren.Add(dr.codeWelvovo.Trim, dr.codeDonnee)
            Catch
            End Try
        Next
        Return dicoCodesTorveren
    End Function

End Class
