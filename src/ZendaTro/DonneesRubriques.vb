Option Compare Text
Imports ZendaTro.Welvovo.Core
Imports ZendaTro.DordabexnVisio
Imports System.Text

''' <summary>
''' Holds one row of the DonneesRubriques table as an object and also provides the shared queries,
''' link-table helpers and combo-box helpers used around it. The deletion checks call the inherited
''' shared ObjetGraphique.ListeObjetGraphique, so this class depends on graphic objects that
''' reference a rubrique by its code.
''' </summary>
Public Class DonneesRubriques
    Inherits ObjetGraphique

    ''' <summary>
    ''' Values stored in dru_typeChp1 and dru_typeChp2, telling how each operand code is read. The
    ''' numbers are persisted and also appear as the trailing digits of combo items, so existing
    ''' members must keep their values; 8 is unused.
    ''' </summary>
    Public Enum eTypeChoix
        Question = 1
        Rubrique = 2
        Valeur = 3
        Donnee = 4
        Recherche = 5
        valeurListe = 6
        Vide = 7
        DonneeOuRubrique = 9
        CaseACocher = 10
        Input = 11
    End Enum

    ''' <summary>
    ''' Persisted in dru_operateur and converted to and from text by stringtooperateur and
    ''' operateurtostring. NON_DEFINI (0) is what the constructor assigns when no operator is
    ''' supplied.
    ''' </summary>
    Public Enum eTypeOperateur
        NON_DEFINI = 0
        plus = 1
        moins = 2
        mult = 3
        div = 4
        sup = 5
        inf = 6
        supegal = 7
        infegal = 8
        egal = 9
        sinon = 10
        et = 11
        ou = 12
        si = 13
        Resultat = 14
        valeurliste = 15
        oui_non = 16
        exposant = 17
    End Enum

    ''' <summary>
    ''' The typerubrique property is a plain Integer rather than this enum, and SelectRubrique
    ''' filters only on 1 or 2, so Elements (3) cannot be used as a typedonnee filter.
    ''' </summary>
    Public Enum eTypeRubrique
        Simple = 1
        Calcul = 2
        Elements = 3
    End Enum

#Region "Propriétés"
    Private _codeRubrique As Integer
    Private _codeWelvovo As String
    Private _libelle As String
    Private _codeChp1 As String
    Private _typeChp1 As eTypeChoix
    Private _codeChp2 As String
    Private _typeChp2 As eTypeChoix
    ''' <summary>
    ''' Holds the literal operand when operand 2 has type Valeur; in that case the constructor
    ''' leaves _codeChp2 as Nothing and insertrubrique stores an empty code.
    ''' </summary>
    Private _valeurbrute As Double
    Private _operateur As eTypeOperateur
    Private _typeresultat As DonneesReferences.eNatureDonnee
    ''' <summary>
    ''' Written by insertrubrique but never assigned by the constructor, ListeRubrique or
    ''' DupliquerDonneesRubriques, so those objects carry 0 here.
    ''' </summary>
    Private _natureResultat As eTypeChoix
    Private _datemodif As Date
    ''' <summary>
    ''' ListeRubrique sets -1 when the column is NULL; insertrubrique and updatebd write the column
    ''' only when the value is greater than 0.
    ''' </summary>
    Private _codearbo As Integer
    Private _commentaire As String
    Private _typerubrique As Integer
    Private _isvisio As Boolean
    ''' <summary>
    ''' 0 means no parent; insertrubrique also stores 0 when the parent equals the rubrique's own
    ''' code, and supprimerlesrubriqueformule deletes rubriques by this value.
    ''' </summary>
    Private _codeParent As Integer
    Private _dateRappel As Date

    Public Property isvisio As Boolean
        Get
            Return _isvisio
        End Get
        Set(value As Boolean)
            _isvisio = value
        End Set
    End Property
    Public Property codeRubrique() As Integer
        Get
            Return _codeRubrique
        End Get
        Set(ByVal value As Integer)
            _codeRubrique = value
        End Set
    End Property
    Public Property codeWelvovo() As String
        Get
            Return _codeWelvovo
        End Get
        Set(ByVal value As String)
            _codeWelvovo = value
        End Set
    End Property
    Public Property libelle() As String
        Get
            Return _libelle
        End Get
        Set(ByVal value As String)
            _libelle = value
        End Set
    End Property
    Public Property codeChp1() As String
        Get
            Return _codeChp1
        End Get
        Set(ByVal value As String)
            _codeChp1 = value
        End Set
    End Property
    Public Property typeChp1() As eTypeChoix
        Get
            Return _typeChp1
        End Get
        Set(ByVal value As eTypeChoix)
            _typeChp1 = value
        End Set
    End Property
    Public Property codeChp2() As String
        Get
            Return _codeChp2
        End Get
        Set(ByVal value As String)
            _codeChp2 = value
        End Set
    End Property
    Public Property typeChp2() As eTypeChoix
        Get
            Return _typeChp2
        End Get
        Set(ByVal value As eTypeChoix)
            _typeChp2 = value
        End Set
    End Property
    Public Property valeurbrute() As Double
        Get
            Return _valeurbrute
        End Get
        Set(ByVal value As Double)
            _valeurbrute = value
        End Set
    End Property
    Public Property operateur() As eTypeOperateur
        Get
            Return _operateur
        End Get
        Set(ByVal value As eTypeOperateur)
            _operateur = value
        End Set
    End Property
    Public Property typeresultat() As DonneesReferences.eNatureDonnee
        Get
            Return _typeresultat
        End Get
        Set(ByVal value As DonneesReferences.eNatureDonnee)
            _typeresultat = value
        End Set
    End Property
    Public Property natureresultat() As eTypeChoix
        Get
            Return _natureResultat
        End Get
        Set(ByVal value As eTypeChoix)
            _natureResultat = value
        End Set
    End Property
    Public Property datemodif() As Date
        Get
            Return _datemodif
        End Get
        Set(ByVal value As Date)
            _datemodif = value
        End Set
    End Property
    Public Property codearbo As Integer
        Get
            Return _codearbo
        End Get
        Set(value As Integer)
            _codearbo = value
        End Set
    End Property
    Public Property commentaire As String
        Get
            Return _commentaire
        End Get
        Set(value As String)
            _commentaire = value
        End Set
    End Property

    Public Property typerubrique As Integer
        Get
            Return _typerubrique
        End Get
        Set(value As Integer)
            _typerubrique = value
        End Set
    End Property

    Public Property codeParent As Integer
        Get
            Return _codeParent
        End Get
        Set(value As Integer)
            _codeParent = value
        End Set
    End Property

    Public Property DateRappel As DateTime
        Get
            Return _dateRappel
        End Get
        Set(ByVal value As DateTime)
            _dateRappel = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Every argument may be Nothing or DBNull, so DataRow fields can be passed in directly; each
    ''' present value is converted to the field type through late binding. A missing or empty code
    ''' gives 0, which marks an unsaved rubrique: updatebd does nothing until insertrubrique has
    ''' assigned a real key.
    ''' </summary>
    Public Sub New(code As Object, codeTorveren As Object, libe As Object, cc1 As Object, tc1 As Object, cc2 As Object, tc2 As Object, valbrute As Object, op As Object, tr As Object, Optional codeArborescence As Object = Nothing, Optional comment As Object = Nothing, Optional typerubq As Integer = 1, Optional estvisio As Boolean = False, Optional dateRappel As Date = #12:00:00 AM#)

        ' String.IsNullOrEmpty also treats an empty string as missing, so both DBNull and "" end
        ' up as code 0.
        If code IsNot Nothing AndAlso Not IsDBNull(code) AndAlso Not String.IsNullOrEmpty(code) Then
            codeRubrique = CInt(code)
        Else
            codeRubrique = 0
        End If
        If codeTorveren IsNot Nothing AndAlso Not IsDBNull(codeTorveren) Then
            Me._codeWelvovo = codeTorveren
        Else
            Me._codeWelvovo = Nothing
        End If
        If libe IsNot Nothing AndAlso Not IsDBNull(libe) Then
            Me._libelle = libe
        Else
            Me._libelle = Nothing
        End If
        If cc1 IsNot Nothing AndAlso Not IsDBNull(cc1) Then
            Me._codeChp1 = cc1
        Else
            Me._codeChp1 = Nothing
        End If
        If tc1 IsNot Nothing AndAlso Not IsDBNull(tc1) Then
            Me._typeChp1 = tc1
        Else
            Me._typeChp1 = 0
        End If
        '=================== CHAMP 2 ===================================================
        If tc2 IsNot Nothing AndAlso Not IsDBNull(tc2) Then
            ' Operand 2 keeps either a literal or a code, never both: with type Valeur only
            ' valbrute is read and cc2 is ignored, and with any other type only cc2 is read and
            ' the raw value stays 0. When tc2 is missing, the type becomes 0 and the code and
            ' value keep their defaults of Nothing and 0.
            Me._typeChp2 = tc2
            If Me._typeChp2 = eTypeChoix.Valeur Then
                If valbrute IsNot Nothing AndAlso Not IsDBNull(valbrute) AndAlso valbrute IsNot "" Then
                    Me._valeurbrute = valbrute
                Else
                    Me._valeurbrute = 0
                    Me._codeChp2 = Nothing
                End If
            Else
                If cc2 IsNot Nothing AndAlso Not IsDBNull(cc2) Then
                    Me._codeChp2 = cc2
                Else
                    Me._codeChp2 = Nothing
                    Me._valeurbrute = 0
                End If
            End If
        Else
            Me._typeChp2 = 0
        End If
        '=================FIN TYPE 2=============================================
        If op IsNot Nothing AndAlso Not IsDBNull(op) Then
            ' A missing operator becomes 0, which is eTypeOperateur.NON_DEFINI.
            Me._operateur = op
        Else
            Me._operateur = 0
        End If
        If tr IsNot Nothing AndAlso Not IsDBNull(tr) Then
            Me._typeresultat = tr
        Else
            ' Without a result type the rubrique is treated as a float, so every object built
            ' through New() starts as a float rubrique.
            Me._typeresultat = DonneesReferences.eNatureDonnee.float
        End If
        ' datemodif is always the construction time. ListeRubrique replaces it only when the row
        ' has a non-null dru_datemodif.
        Me._datemodif = Now
        If codeArborescence IsNot Nothing AndAlso Not IsDBNull(codeArborescence) Then
            Me.codearbo = CInt(codeArborescence)
        Else
            Me.codearbo = 0
        End If
        If comment IsNot Nothing AndAlso Not IsDBNull(comment) Then
            commentaire = comment
        Else
            commentaire = Nothing
        End If
        ' typerubq defaults to 1, which corresponds to eTypeRubrique.Simple, the only type that
        ' the dependency queries search.
        Me.typerubrique = typerubq
        Me._isvisio = estvisio
        ' The default dateRappel is the Date default value (Nothing), which SelectRubrique treats
        ' as "no reminder filter".
        Me.DateRappel = dateRappel
    End Sub

    ''' <summary>
    ''' Builds an empty rubrique with code 0 and type 1. ListeRubrique and DupliquerDonneesRubriques
    ''' start from this constructor and then set the properties one by one.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
    End Sub

    ''' <summary>
    ''' Returns the result of ExecuteRequete, or 0 when the rubrique has no key yet (code 0 or
    ''' lower) or when building or running the statement throws. In the throwing case the exception
    ''' is only logged.
    ''' </summary>
    Public Function updatebd() As Integer
        Dim strsql As String = String.Empty
        updatebd = 0
        If codeRubrique > 0 Then
            Try
                strsql = "UPDATE DonneesRubriques SET "
                ' String columns go through Communs.DoubleLesQuotes, while enums and integers are
                ' concatenated as their numeric values.
                strsql += " dru_codewelvovo=" & Communs.DoubleLesQuotes(codeWelvovo)
                strsql += " ,dru_libelle=" & Communs.DoubleLesQuotes(libelle)
                strsql += " ,dru_codeChp1=" & Communs.DoubleLesQuotes(Me._codeChp1)
                strsql += " ,dru_typeChp1=" & Me._typeChp1
                If Me._typeChp2 = eTypeChoix.Valeur Then
                    strsql += " ,dru_codeChp2=" & Communs.DoubleLesQuotes(Me._codeChp2)
                    strsql += " ,dru_typeChp2=" & Me._typeChp2
                    ' The Double is turned into text with the current culture, so a decimal comma
                    ' becomes a dot before it enters the SQL. Under a French culture, 3.5 renders
                    ' as "3,5" and is written as 3.5.
                    strsql += " ,dru_valeurbrute=" & Replace(Me._valeurbrute, ",", ".")
                Else
                    strsql += " ,dru_codeChp2=" & Communs.DoubleLesQuotes(Me._codeChp2)
                    strsql += " ,dru_typeChp2=" & Me._typeChp2
                    strsql += " ,dru_valeurbrute=" & Replace(Me._valeurbrute, ",", ".")
                End If
                ' dru_datemodif receives today's date, not the in-memory datemodif, so every save
                ' refreshes the modification date.
                strsql += " ,dru_datemodif=" & VariablesConstantesOnyx.ObjGestionBD.FormatDate(Now, GestionBD.eFormatageDate.DATE_SEULE)
                ' A codearbo of -1 (set by ListeRubrique for a NULL column) or 0 leaves
                ' dru_codearbo unchanged; only a positive tree node code is written.
                If Me.codearbo <> 0 Then
                    If Me.codearbo > 0 Then strsql += " ,dru_codearbo=" & Me.codearbo
                End If
                strsql += " ,dru_operateur=" & CStr(operateur)
                strsql += " ,dru_typeresultat=" & CStr(_typeresultat)
                strsql += " ,dru_commentaire=" & Communs.DoubleLesQuotes(_commentaire)
                strsql += " ,dru_typerubrique=" & _typerubrique
                strsql += " ,dru_visio=" & VariablesConstantesOnyx.ObjGestionBD.RenvoiBoolean(Me._isvisio)
                strsql += " ,dru_codeParent=" & Me._codeParent
                ' The reminder is formatted with LES_DEUX here, while insertrubrique and
                ' SelectRubrique use DATE_SEULE.
                strsql += " ,dru_dateRappel=" & VariablesConstantesOnyx.ObjGestionBD.FormatDate(Me.DateRappel, GestionBD.eFormatageDate.LES_DEUX)
                strsql += " WHERE dru_code=" & codeRubrique
                Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(strsql, "Données non mises à jour")
            Catch ex As Exception
                LoggingManager.LogException(ex, "DonneesRubrique.Update :" & strsql, LoggingManager.eTypeLogApplication.Log_Seul)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Unless forcersuppression is True, the rubrique must pass estUtilisee first, and that check
    ''' shows a message box for the first usage it finds. With the force flag no check and no
    ''' message happen; supprimerlesrubriqueformule uses this for child rubriques.
    ''' </summary>
    Public Function deleteRubrique(Optional forcersuppression As Boolean = False) As Boolean
        If (forcersuppression OrElse Me.estUtilisee = False) Then
            ' A visio rubrique first removes its own child rubriques and its single SolFormule
            ' scenario through deleteDordabexRubrique, before its row is removed.
            If Me._isvisio Then
                If Not Me.deleteDordabexRubrique() Then Return False
            End If
            Dim strSQL As String = Nothing
            Try
                strSQL = "DELETE from DonneesRubriques WHERE dru_code=" & codeRubrique.ToString
                If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(strSQL, "") < 0 Then Return False
            Catch ex As Exception
                LoggingManager.LogException(ex, "DonneesRubrique.deletedonnee : " & strSQL, LoggingManager.eTypeLogApplication.Log_Seul)
                Return False
            End Try
            ' True is returned once the DELETE has run without error. False means estUtilisee
            ' reported a usage or the deletion failed.
            deleteRubrique = True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Cascades the removal of a visio rubrique: its formula links and child rubriques go first,
    ''' then its scenario. Any failure gives False, and deleteRubrique then keeps the row.
    ''' </summary>
    Public Function deleteDordabexRubrique() As Boolean
        Dim lstretour As ArrayList
        Try
            ' The rubrique's own code is used as the formula/scenario code. The links whose
            ' drl_codeFormule equals it are deleted, then every rubrique whose codeParent equals
            ' it is force-deleted. A visio child recurses back into this method for its own code.
            If supprimerlesrubriqueformule(Me.codeRubrique) < 0 Then Return False
            lstretour = Scenario.ListeScenario(Me.codeRubrique.ToString, Scenario.eTypeScenario.SolFormule)
            ' The scenario is deleted only when exactly one SolFormule scenario matches. When none
            ' or several match, nothing is deleted and the method still returns True.
            If lstretour.Count = 1 Then
                CType(lstretour(0), Scenario).DeleteScenario()
            End If
            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesRubrique.deleteDordabexRubrique", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' On success the new identity is stored in codeRubrique, so updatebd, lieravec and the link
    ''' deletions that follow work on the saved row. Failures are logged and return False, and
    ''' codeRubrique is left as it was.
    ''' </summary>
    Public Function insertrubrique() As Boolean
        Dim strsql As String
        Try
            ' The column list and the values list are built in parallel, so every conditional
            ' column (dru_codearbo) must be added under the same test in both places or the values
            ' shift columns.
            strsql = "INSERT Into DonneesRubriques (dru_codewelvovo,dru_libelle, dru_codechp1, dru_typechp1, dru_codechp2,dru_typechp2,"
            strsql += "dru_valeurbrute,"
            strsql += "dru_operateur, dru_typeresultat, dru_datemodif,"
            If Me.codearbo > 0 Then
                strsql += "dru_codearbo,"
            End If
            strsql += "dru_commentaire,dru_typerubrique, dru_natureresultat, dru_visio, dru_codeParent, dru_dateRappel) values ("
            ' A missing code is written as SQL NULL instead of going through DoubleLesQuotes. This
            ' matters for copies made by DupliquerDonneesRubriques without a new code.
            If Me.codeWelvovo Is Nothing Then
                strsql += "NULL"
            Else
                strsql += Communs.DoubleLesQuotes(Me.codeWelvovo)
            End If
            strsql += "," & Communs.DoubleLesQuotes(libelle)
            strsql += "," & Communs.DoubleLesQuotes(Me._codeChp1)
            strsql += "," & CStr(Me._typeChp1)
            ' A literal operand stores an empty code in dru_codechp2; the literal itself goes into
            ' dru_valeurbrute just below.
            If Me._typeChp2 = eTypeChoix.Valeur Then
                strsql += " ,''"
                strsql += " ," & CStr(Me._typeChp2)
            Else
                strsql += " ," & Communs.DoubleLesQuotes(Me._codeChp2)
                strsql += " ," & CStr(Me._typeChp2)
            End If
            ' Non-zero values use the same comma-to-dot conversion as updatebd. For example, 0,035
            ' becomes 0.035 in the statement.
            If Me._valeurbrute <> 0 Then
                strsql += " ," & Replace(Me._valeurbrute, ",", ".")
            Else
                strsql += " ,0"
            End If
            strsql += " ," & CStr(Me._operateur)
            strsql += " ," & CStr(Me._typeresultat)
            strsql += " ," & VariablesConstantesOnyx.ObjGestionBD.FormatDate(Now, GestionBD.eFormatageDate.DATE_SEULE)
            If Me.codearbo > 0 Then
                strsql += " ," & CStr(Me.codearbo)
            End If
            strsql += " ," & Communs.DoubleLesQuotes(Me._commentaire)
            strsql += " ," & CStr(Me.typerubrique)
            strsql += " ," & CStr(Me._natureResultat)
            If Me.isvisio Then
                strsql += " , 1"
            Else
                strsql += " , 0"
            End If

            ' A parent code equal to the rubrique's own code is stored as 0, so a rubrique is
            ' never saved as its own parent. On a fresh object both codes are 0 anyway.
            If _codeParent = 0 Then
                strsql += " ,0"
            ElseIf _codeParent = codeRubrique Then
                strsql += " ,0"
            Else
                strsql += " ," & Me._codeParent
            End If
            strsql += " ," & VariablesConstantesOnyx.ObjGestionBD.FormatDate(Me.DateRappel, GestionBD.eFormatageDate.DATE_SEULE)
            strsql += ")"

            ' The identity query runs in the same batch as the INSERT, so ExecuteRequeteScalar
            ' returns the key generated by this statement.
            strsql += "; SELECT @@IDENTITY AS LastId"
            Me.codeRubrique = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequeteScalar(strsql, "Donnée non créée")
            insertrubrique = True
        Catch ex As Exception
            LoggingManager.LogException(ex, "btnappliquerrubrique_Click", LoggingManager.eTypeLogApplication.Log_Seul)
            insertrubrique = False
        End Try


    End Function

    ''' <summary>
    ''' Runs the usage checks in a fixed order and stops at the first one that matches. That check
    ''' shows a modal error message and returns True, so the caller learns only the first reason.
    ''' False means no usage was found and deletion may proceed.
    ''' </summary>
    Public Function estUtilisee() As Boolean

        Dim lstretour As List(Of ObjetGraphique)
        'L'objet graphique
        If Me.isvisio AndAlso Scenario.ListeScenario(Me.codeRubrique, Scenario.eTypeScenario.SolFormule).Count > 0 Then
            ' A visio rubrique that still owns a SolFormule scenario is reported as used;
            ' deleteRubrique(True) is what removes that scenario along with the rubrique.
            Communs.MessageBoxONYX("Suppression impossible, la rubrique possede une formule visio que vous devez supprimer avant", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return True
        End If
        ' Looks up graphic objects that reference this rubrique code through the second argument
        ' of ListeObjetGraphique, which the message describes as use inside a visio formula.
        lstretour = ObjetGraphique.ListeObjetGraphique(0, Me.codeRubrique)
        If lstretour.Count > 0 Then
            'Rubrique utilisée dans une formule visio
            Communs.MessageBoxONYX("Suppression impossible, est utilisée dans une formule visio", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return True
        End If
        Dim dataset As DataSet
        ' Finds other rubriques whose first operand is this rubrique. Only the operand filter
        ' applies here, because codeRub, strRecherche and codeTorveren are all left empty.
        dataset = SelectRubrique(tchp1:=eTypeChoix.Rubrique, moncodechp1:=CInt(Me.codeRubrique))
        ' An empty DataSet, as SelectRubrique returns on failure, has no tables and is therefore
        ' read as "not used".
        If dataset.Tables.Count <> 0 AndAlso dataset.Tables(0).Rows.Count <> 0 Then
            Communs.MessageBoxONYX("Suppression impossible, la rubrique est utilisée au moins une fois dans un calcul", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return True
        End If
        'Selecteur de rubrique, formule et saisie de formulaire     
        dataset = SelectRubrique(tchp2:=eTypeChoix.Rubrique, moncodechp2:=CInt(Me.codeRubrique))
        ' Same check on the second operand. Both operands must be checked, because a rubrique can
        ' appear in either position.
        If dataset.Tables.Count <> 0 AndAlso dataset.Tables(0).Rows.Count <> 0 Then
            Communs.MessageBoxONYX("Suppression impossible, la rubrique est utilisée au moins une fois dans un calcul", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return True
        End If

        'LISTE DES OBJGRAPHIQUES CONDITION D'AFFICHAGE        
        lstretour = ObjetGraphique.ListeObjetGraphique(0, Nothing, Nothing, Nothing, Nothing, Nothing, CStr(Me.codeRubrique))
        ' The code is passed as text in the seventh argument of ListeObjetGraphique, which the
        ' message identifies as a display condition; the next check uses the eighth argument for
        ' validation conditions.
        If lstretour.Count > 0 Then
            Communs.MessageBoxONYX("Suppression impossible, rubrique utilisée comme condition d'affichage", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return True
        End If
        'LISTE DES OBJGRAPHIQUES CONDITION DE VALIDATION             
        lstretour = ObjetGraphique.ListeObjetGraphique(0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, CStr(Me.codeRubrique))
        If lstretour.Count > 0 Then
            Communs.MessageBoxONYX("Suppression impossible, rubrique utilisée comme condition de validation", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds a single SELECT from whichever optional filters are set and returns a DataSet whose
    ''' table is named DonneesRubriques, or an empty DataSet with no tables when the query fails or
    ''' throws. bdd selects the connection, the database type and the date formatting.
    ''' </summary>
    Public Shared Function SelectRubrique(Optional codeRub As String = Nothing, Optional strRecherche As String = Nothing, Optional codeTorveren As String = Nothing, Optional typedonnee As Integer = -1, Optional arbo3 As String = Nothing, Optional arbo2 As String = Nothing, Optional arbo1 As String = Nothing, Optional type As String = Nothing, Optional moncodechp1 As Integer = 0, Optional moncodechp2 As Integer = 0, Optional tchp1 As eTypeChoix = eTypeChoix.Rubrique, Optional tchp2 As eTypeChoix = eTypeChoix.Rubrique, Optional notlike As String = Nothing, Optional strict As Boolean = False, Optional codeParentRubrique As Integer = -1, Optional dateRappel As Date = #12:00:00 AM#, Optional dateRappelDepassee6DerniersMois As Boolean = False, Optional bdd As GestionBD = Nothing) As DataSet
        Dim objBdd As GestionBD
        If bdd Is Nothing Then
            objBdd = VariablesConstantesOnyx.ObjGestionBD
        Else
            objBdd = bdd
        End If
        Dim strsql As String = String.Empty
        Dim dataset As DataSet = Nothing
        'Select requete
        strsql += "SELECT * FROM DonneesRubriques "
        ' The three nested outer joins attach the rubrique's tree node (dr1), that node's parent
        ' (dr2) and the grandparent (dr3). They are added only when an arbo filter needs those
        ' aliases.
        If arbo1 IsNot Nothing OrElse arbo2 IsNot Nothing OrElse arbo3 IsNot Nothing Then
            strsql += _
                "LEFT OUTER JOIN DonneesArborescence dr1 LEFT OUTER JOIN DonneesArborescence dr2 LEFT OUTER JOIN DonneesArborescence dr3 ON dr3.da_code = dr2.da_parent ON dr2.da_code = dr1.da_parent " & _
                "ON dr1.da_code = DonneesRubriques.dru_codeArbo"
        End If
        ' This always-true condition lets every later filter start with AND, whatever combination
        ' is used.
        strsql += " WHERE dru_code<>-1"
        ' codeRub, strRecherche and codeTorveren are mutually exclusive: each applies only when the
        ' other two are Nothing. If two of them are passed together, none of the three filters is
        ' added. Val turns "12abc" into 12 and non-numeric text into 0.
        If codeRub IsNot Nothing AndAlso strRecherche Is Nothing AndAlso codeTorveren Is Nothing Then
            strsql += " AND dru_code = " & Val(codeRub)
        End If
        If strRecherche IsNot Nothing AndAlso codeRub Is Nothing AndAlso codeTorveren Is Nothing Then
            ' An integer search is treated as a rubrique code: "42" gives dru_code=42. Any other
            ' text searches on the factorial code.
            Dim codeRecherche As Integer
            If Integer.TryParse(strRecherche, codeRecherche) Then
                strsql += " AND (dru_code=" & codeRecherche & ")"
            Else
                ' With strict, only an exact factorial code matches. Otherwise "TX" matches any
                ' code or label containing TX, and rows whose code is NULL or empty are excluded
                ' even when their label matches.
                If strict Then
                    strsql += " AND ( dru_codewelvovo = " & Communs.DoubleLesQuotes(strRecherche) & ")"
                Else
                    strsql += " AND ( dru_codewelvovo LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%") & " OR dru_libelle LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%") & ")"
                    strsql += " AND dru_codewelvovo is not null"
                    strsql += " AND dru_codewelvovo <> '' " 'Traiter le cas des strings vides aussi
                End If
            End If
        End If
        If codeTorveren IsNot Nothing AndAlso codeRub Is Nothing AndAlso strRecherche Is Nothing Then
            strsql += " AND dru_codewelvovo=" & Communs.DoubleLesQuotes(codeTorveren)
        End If
        ' Only 1 (Simple) and 2 (Calcul) filter; the default -1 and any other value return every
        ' type.
        If typedonnee = 1 OrElse typedonnee = 2 Then
            strsql += " AND dru_typerubrique=" & typedonnee
        End If
        ' Each arbo value filters one level of the joined tree: arbo1 the rubrique's own node,
        ' arbo2 its parent, arbo3 the grandparent.
        If arbo1 IsNot Nothing Then
            strsql += " AND dr1.da_code = " & Val(arbo1)
        End If
        If arbo2 IsNot Nothing Then
            strsql += " AND dr2.da_code = " & Val(arbo2)
        End If
        If arbo3 IsNot Nothing Then
            strsql += " AND dr3.da_code = " & Val(arbo3)
        End If
        ' An operand filter applies only with a non-zero code, and then it also requires the
        ' matching operand type. tchp1 and tchp2 default to Rubrique, so passing only moncodechp1
        ' searches for rubriques that use that rubrique code.
        If moncodechp1 <> 0 AndAlso moncodechp1 <> 0 Then
            strsql += " AND (dru_codeChp1=" & moncodechp1 & " AND dru_typechp1=" & CStr(tchp1) & ")"
        End If
        If moncodechp2 <> 0 AndAlso moncodechp2 <> 0 Then
            strsql += " AND (dru_codeChp2=" & moncodechp2 & " AND dru_typechp2=" & CStr(tchp2) & ")"
        End If
        If notlike IsNot Nothing Then
            strsql += " AND (dru_codeWelvovo not like " & Communs.DoubleLesQuotes(notlike) & ")"
        End If
        ' type is a pipe-separated list of dru_visio values joined with OR, and empty entries are
        ' skipped. For example, "0|1" adds AND ( dru_visio=0 OR  dru_visio=1).
        If type IsNot Nothing Then
            Dim liste As String() = type.Split("|")
            If liste.Length > 0 Then
                strsql += " AND ("
                For i As Integer = 0 To liste.Length - 1
                    If liste(i) = Nothing Then
                    Else
                        If i <> 0 Then
                            strsql += " OR "
                        End If
                        strsql += " dru_visio=" & Val(liste(i))
                    End If
                Next
                strsql += ")"
            End If
        End If
        ' The default -1 means no parent filter; 0 selects rubriques without a parent, and a
        ' positive value selects the children of that rubrique or formula.
        If codeParentRubrique <> -1 Then
            strsql += " AND dru_codeParent=" & codeParentRubrique
        End If
        ' Comparing against Nothing tests for the Date default value, so the default argument adds
        ' no reminder filter and any other date requires an exact reminder date.
        If dateRappel <> Nothing Then
            strsql += " AND dru_dateRappel=" & objBdd.FormatDate(dateRappel, GestionBD.eFormatageDate.DATE_SEULE)
        End If
        If dateRappelDepassee6DerniersMois Then
            ' Keeps reminders that are later than six months ago, no later than tomorrow, and
            ' later than the last modification. Saving through updatebd sets datemodif to today,
            ' so a reminder dated today or earlier leaves this list once the rubrique is saved
            ' again.
            strsql += String.Format(" AND (dru_dateRappel IS NOT NULL AND dru_dateRappel > {0} AND dru_dateRappel <= {1} AND dru_dateRappel > dru_datemodif)",
                                    objBdd.FormatDate(Date.Now.AddMonths(-6), GestionBD.eFormatageDate.DATE_SEULE),
                                    objBdd.FormatDate(Date.Now.AddDays(1), GestionBD.eFormatageDate.DATE_SEULE))
        End If
        ' Rows are sorted by factorial code only on SQL Server; other database types return them
        ' in the order the database chooses.
        If objBdd.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER Then
            strsql += " ORDER BY dru_codewelvovo "
        End If
        Try
            ' ExecuteSelect fills the DataSet passed by reference. The name is set so that callers
            ' and ListeRubrique can find the table under DonneesRubriques.
            If objBdd.ExecuteSelect(strsql, dataset, "DonneesRubriques") Then
                dataset.DataSetName = "DonneesRubriques"
                Return dataset
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesRubrique.selectrubrique : " & strsql, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    ''' Returns the code and factorial code of every rubrique that depends on codeRub, for use
    ''' before changing or removing it. The result has the same naming and the same empty-DataSet
    ''' behaviour on failure as SelectRubrique.
    ''' </summary>
    Public Shared Function SelectRubriqueDependante(codeRub As String, Optional bdd As GestionBD = Nothing) As DataSet
        Dim objBdd As GestionBD
        If bdd Is Nothing Then
            objBdd = VariablesConstantesOnyx.ObjGestionBD
        Else
            objBdd = bdd
        End If
        Dim sql As New StringBuilder
        Dim dataset As DataSet = Nothing

        ' The first part finds rubriques whose scenario holds a graphic object of type "Rubrique"
        ' pointing at codeRub through og_codesousscenario.
        sql.AppendLine("SELECT distinct og_codeScenario AS NumeroRubrique, dru_codeWelvovo AS CodeTorverenRubrique ")
        sql.AppendLine(" FROM objgraphiques INNER JOIN DonneesRubriques ON og_codescenario = dru_code")
        sql.AppendLine(" WHERE og_type = " & objBdd.DoubleLesQuotes("Rubrique"))
        sql.AppendLine(" AND og_codesousscenario = " & objBdd.DoubleLesQuotes(codeRub))
        ' UNION ALL keeps rows that appear in both parts, so a rubrique that is linked through a
        ' graphic object and also used as an operand is listed twice; DISTINCT removes duplicates
        ' only within each part.
        sql.AppendLine(" UNION ALL ")
        sql.AppendLine(" SELECT distinct dru_code AS NumeroRubrique , dru_codeWelvovo AS CodeTorverenRubrique ")
        sql.AppendLine(" FROM DonneesRubriques ")
        ' The second part finds Simple rubriques (type 1) that use codeRub as operand 1 or 2 with
        ' operand type 2, which is eTypeChoix.Rubrique. The code is compared as quoted text.
        sql.AppendFormat(" WHERE dru_typeRubrique = {0}", 1).AppendLine()
        sql.AppendFormat(" AND ( ( dru_codeChp1 = {0} AND dru_typeChp1 = {1} ) ", objBdd.DoubleLesQuotes(codeRub), 2).AppendLine()
        sql.AppendFormat(" OR ( dru_codeChp2 = {0} AND dru_typeChp2 = {1} ) ) ", objBdd.DoubleLesQuotes(codeRub), 2).AppendLine()
        ' The ORDER BY applies to the whole union through the shared alias CodeTorverenRubrique, and
        ' it is added on every database type.
        sql.AppendLine(" ORDER BY CodeTorverenRubrique ")

        Try
            If objBdd.ExecuteSelect(sql.ToString, dataset, "DonneesRubriques") Then
                dataset.DataSetName = "DonneesRubriques"
                Return dataset
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesRubrique.selectrubrique : " & sql.ToString, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    ''' Same two-part dependency search as SelectRubriqueDependante, but for a data item: graphic
    ''' objects of type "Donnee" and operands of type 4, which is eTypeChoix.Donnee.
    ''' </summary>
    Public Shared Function SelectRubriqueDependanteDeDonnee(codeDonnee As String, Optional bdd As GestionBD = Nothing) As DataSet
        Dim objBdd As GestionBD
        If bdd Is Nothing Then
            objBdd = VariablesConstantesOnyx.ObjGestionBD
        Else
            objBdd = bdd
        End If
        Dim sql As New StringBuilder
        Dim dataset As DataSet = Nothing

        sql.AppendLine("select distinct og_codeScenario AS NumeroRubrique, dru_codeWelvovo AS CodeTorverenRubrique ")
        sql.AppendLine(" FROM objgraphiques INNER JOIN DonneesRubriques ON og_codescenario = dru_code")
        sql.AppendLine(" WHERE og_type = " & objBdd.DoubleLesQuotes("Donnee"))
        sql.AppendLine(" AND og_codesousscenario = " & objBdd.DoubleLesQuotes(codeDonnee))
        sql.AppendLine(" UNION ALL ")
        sql.AppendLine(" SELECT distinct dru_code AS NumeroRubrique , dru_codeWelvovo AS CodeTorverenRubrique ")
        sql.AppendLine(" FROM DonneesRubriques ")
        sql.AppendFormat(" WHERE dru_typeRubrique = {0}", 1).AppendLine()
        sql.AppendFormat(" AND ( ( dru_codeChp1 = {0} AND dru_typeChp1 = {1} ) ", objBdd.DoubleLesQuotes(codeDonnee), 4).AppendLine()
        sql.AppendFormat(" OR ( dru_codeChp2 = {0} AND dru_typeChp2 = {1} ) ) ", objBdd.DoubleLesQuotes(codeDonnee), 4).AppendLine()
        sql.AppendLine(" ORDER BY CodeTorverenRubrique ")

        Try
            If objBdd.ExecuteSelect(sql.ToString, dataset, "DonneesRubriques") Then
                dataset.DataSetName = "DonneesRubriques"
                Return dataset
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesRubrique.selectrubrique : " & sql.ToString, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function


    ''' <summary>
    ''' The LEFT JOIN from rubriques to the link table on the child side returns every rubrique,
    ''' with the link columns NULL when it is nobody's child. hashtableEnfantRubrique calls this
    ''' with Nothing to get all links and relies on that behaviour.
    ''' </summary>
    Public Shared Function selectEnfantRubrique(codeRubParent As String) As DataSet
        Dim strsql As String = String.Empty
        Dim dataset As DataSet = Nothing
        strsql += "SELECT *"
        strsql += " FROM DonneesRubriques"
        strsql += " LEFT JOIN DonneesRubriqueListe ON DonneesRubriques.dru_code=DonneesRubriqueListe.drl_codedruenfant"
        ' With a parent code, the filter on drl_codedruparent drops unlinked rows, so only the
        ' children of that parent remain. A rubrique linked to the same parent through several
        ' formulas appears once per link.
        If Not String.IsNullOrEmpty(codeRubParent) Then
            strsql = strsql & " WHERE dru_code<> " & Communs.DoubleLesQuotes("")
            strsql = strsql & " AND drl_codedruparent=" & Val(codeRubParent)
        End If
        ' Sorted by descending factorial code, and only on SQL Server, as in SelectRubrique.
        If VariablesConstantesOnyx.ObjGestionBD.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER Then
            strsql += " ORDER BY dru_codewelvovo DESC"
        End If
        Try
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(strsql, dataset, "DonneesRubriques") Then
                dataset.DataSetName = "DonneesRubriques"
                Return dataset
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesRubrique.selectEnfantRubrique : " & strsql, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    ''' Chooses one query by precedence: recherche first, then codeParentRubrique, then a plain code
    ''' or factorial-code lookup when codeParentListe is Nothing, otherwise the children of
    ''' codeParentListe. Each row is then mapped onto a new DonneesRubriques. Any failure, including
    ''' a query that returned an empty DataSet, yields an empty list.
    ''' </summary>
    Public Shared Function ListeRubrique(Optional codeRubrique As String = Nothing, Optional codeTorveren As String = Nothing, Optional codeParentListe As String = Nothing, Optional recherche As String = Nothing, Optional codechp1 As Integer = 0, Optional codechp2 As Integer = 0, Optional tchp1 As eTypeChoix = eTypeChoix.Rubrique, Optional tchp2 As eTypeChoix = eTypeChoix.Rubrique, Optional codeParentRubrique As Integer = -1, Optional dateRappel As Date = #12:00:00 AM#, Optional dateRappelDepassee6DerniersMois As Boolean = False, Optional bdd As GestionBD = Nothing) As ArrayList
        If bdd Is Nothing Then
            bdd = VariablesConstantesOnyx.ObjGestionBD
        End If
        Dim i As Integer
        Dim lstretour As New ArrayList
        Dim dtset As DataSet
        Dim DonneesRub As DonneesRubriques

        Try
            If recherche IsNot Nothing Then 'SI RECHERCHE
                dtset = SelectRubrique(strRecherche:=recherche, bdd:=bdd, dateRappel:=dateRappel, dateRappelDepassee6DerniersMois:=dateRappelDepassee6DerniersMois)
            Else
                If codeParentRubrique <> -1 Then 'SI ON DEMANDE LA SOUS LISTE DES RUBRIQUES
                    dtset = SelectRubrique(codeParentRubrique:=codeParentRubrique, bdd:=bdd, dateRappel:=dateRappel, dateRappelDepassee6DerniersMois:=dateRappelDepassee6DerniersMois)
                Else
                    If codeParentListe Is Nothing Then ' Ou Tout simplement on demande une liste
                        dtset = SelectRubrique(codeRub:=codeRubrique, bdd:=bdd, codeTorveren:=codeTorveren, dateRappel:=dateRappel, dateRappelDepassee6DerniersMois:=dateRappelDepassee6DerniersMois)
                    Else 'ou On demande une liste d'enfant rubrique 
                        dtset = selectEnfantRubrique(codeParentListe)
                    End If
                End If
            End If
            ' An empty DataSet has no DonneesRubriques table, so this line throws and the catch
            ' returns an empty list.
            For i = 0 To dtset.Tables("DonneesRubriques").Rows.Count - 1
                DonneesRub = New DonneesRubriques
                ' Rows are mapped onto properties directly rather than through the long
                ' constructor, so NULL columns keep the New() defaults: float result type,
                ' operator 0 and datemodif set to now.
                DonneesRub.codeRubrique = CInt(dtset.Tables(0).Rows(i)("dru_code"))
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_libelle")) Then
                    DonneesRub.libelle = dtset.Tables(0).Rows(i)("dru_libelle").ToString
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_codewelvovo")) Then
                    DonneesRub.codeWelvovo = dtset.Tables(0).Rows(i)("dru_codewelvovo").ToString
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_codeChp1")) Then
                    DonneesRub.codeChp1 = dtset.Tables(0).Rows(i)("dru_codeChp1").ToString
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_typeChp1")) Then
                    DonneesRub.typeChp1 = CInt(dtset.Tables(0).Rows(i)("dru_typeChp1"))
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_codeChp2")) Then
                    DonneesRub.codeChp2 = dtset.Tables(0).Rows(i)("dru_codeChp2").ToString
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_typeChp2")) Then
                    DonneesRub.typeChp2 = CInt(dtset.Tables(0).Rows(i)("dru_typeChp2"))
                End If

                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_valeurBrute")) Then
                    DonneesRub.valeurbrute = CDbl(dtset.Tables(0).Rows(i)("dru_valeurBrute"))
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_operateur")) Then
                    DonneesRub.operateur = CInt(dtset.Tables(0).Rows(i)("dru_operateur"))
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_typeresultat")) Then
                    DonneesRub.typeresultat = CInt(dtset.Tables(0).Rows(i)("dru_typeresultat"))
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_commentaire")) Then
                    DonneesRub.commentaire = dtset.Tables(0).Rows(i)("dru_commentaire")
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_datemodif")) Then
                    DonneesRub.datemodif = Convert.ToDateTime(dtset.Tables(0).Rows(i)("dru_datemodif"))
                End If
                ' NULL becomes -1 here, not 0, so the update and insert methods recognise that
                ' there is no tree node and skip dru_codearbo.
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_codearbo")) Then
                    DonneesRub.codearbo = dtset.Tables(0).Rows(i)("dru_codearbo")
                Else
                    DonneesRub.codearbo = -1
                End If
                ' A NULL type is read as 1 (Simple). The backing field is set directly, which has
                ' the same effect as the property.
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_typeRubrique")) Then
                    DonneesRub._typerubrique = dtset.Tables(0).Rows(i)("dru_typeRubrique")
                Else
                    DonneesRub._typerubrique = 1
                End If
                ' dru_visio is converted implicitly to Boolean, so a numeric 0 or 1, as written by
                ' insertrubrique, maps to False or True.
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_visio")) Then
                    DonneesRub.isvisio = dtset.Tables(0).Rows(i)("dru_visio")
                Else
                    DonneesRub.isvisio = False
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_codeParent")) Then
                    DonneesRub.codeParent = dtset.Tables(0).Rows(i)("dru_codeParent")
                Else
                    DonneesRub.codeParent = 0
                End If
                If Not IsDBNull(dtset.Tables(0).Rows(i)("dru_dateRappel")) Then
                    DonneesRub.DateRappel = Convert.ToDateTime(dtset.Tables(0).Rows(i)("dru_dateRappel"))
                End If

                lstretour.Add(DonneesRub)
            Next
            Return lstretour
        Catch ex As Exception
            LoggingManager.LogException(ex, "DonneesRubrique.listerubrique", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try
    End Function

    ''' <summary>
    ''' Each item is the label padded with spaces to 1000 characters, followed by the eTypeChoix
    ''' value, so only the label shows in the visible part of the combo. For example, "Données" (7
    ''' characters) gets 993 spaces and then 4.
    ''' </summary>
    Public Shared Sub rempliCombotype(ByRef combo As ComboBox)
        combo.Items.Add("Données" & Space(NB_ESPACES_COMBOBOX - "Données".Length) & CInt(eTypeChoix.Donnee))
        combo.Items.Add("Rubrique" & Space(NB_ESPACES_COMBOBOX - "Rubrique".Length) & CInt(eTypeChoix.Rubrique))
        combo.Items.Add("Question" & Space(NB_ESPACES_COMBOBOX - "Question".Length) & CInt(eTypeChoix.Question))
        combo.Items.Add("Valeur" & Space(NB_ESPACES_COMBOBOX - "Valeur".Length) & CInt(eTypeChoix.Valeur))
    End Sub

    ''' <summary>
    ''' Maps a choice to its position in the combo filled by rempliCombotype (Donnee 0, Rubrique 1,
    ''' Question 2, Valeur 3), so the two methods must keep the same order. Any other choice returns
    ''' the Integer default, 0.
    ''' </summary>
    Public Shared Function selectindextype(choix As eTypeChoix) As Integer
        Select Case choix
            Case Is = eTypeChoix.Donnee
                Return 0
            Case Is = eTypeChoix.Question
                Return 2
            Case Is = eTypeChoix.Rubrique
                Return 1
            Case Is = eTypeChoix.Valeur
                Return 3
            Case Else
                'Aucune rubrique selectioné
        End Select
    End Function

    ''' <summary>
    ''' Items use the same padding scheme, with the eTypeOperateur value at the end; E² carries 17
    ''' (exposant).
    ''' </summary>
    Public Shared Sub rempliComboOperateur(ByRef combo As ComboBox)
        combo.Items.Add("+" & Space(NB_ESPACES_COMBOBOX - "+".Length) & CInt(eTypeOperateur.plus))
        combo.Items.Add("-" & Space(NB_ESPACES_COMBOBOX - "-".Length) & CInt(eTypeOperateur.moins))
        combo.Items.Add("x" & Space(NB_ESPACES_COMBOBOX - "x".Length) & CInt(eTypeOperateur.mult))
        combo.Items.Add("/" & Space(NB_ESPACES_COMBOBOX - "/".Length) & CInt(eTypeOperateur.div))
        combo.Items.Add("E²" & Space(NB_ESPACES_COMBOBOX - "E²".Length) & CInt(eTypeOperateur.exposant))
    End Sub

    ''' <summary>
    ''' Positions follow rempliComboOperateur: plus 0, moins 1, mult 2, div 3, exposant 4. Plus and
    ''' every operator missing from the combo fall into Case Else and return index 0.
    ''' </summary>
    Public Shared Function selectoperateur(operateur As eTypeOperateur) As Integer
        Select Case operateur
            Case Is = eTypeOperateur.div
                Return 3
            Case Is = eTypeOperateur.mult
                Return 2
            Case Is = eTypeOperateur.moins
                Return 1
            Case Is = eTypeOperateur.exposant
                Return 4
            Case Else
                'Aucun opérateur sélectionné
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Adds one link row (this rubrique as parent, coderubriqueliee as child, codeformule as
    ''' formula) only if the same triple is not already present, so repeated calls create no
    ''' duplicates. The order is always stored as 1, and Val turns a non-numeric formula code into
    ''' 0. This rubrique must already have its key from insertrubrique.
    ''' </summary>
    Public Sub lieravec(coderubriqueliee As Integer, codeformule As String)
        Dim strsql As String
        strsql = "SELECT 1 FROM DonneesRubriqueListe WHERE drl_codedruparent=" & Me.codeRubrique.ToString
        strsql = strsql & " AND drl_codedruenfant=" & coderubriqueliee.ToString
        strsql = strsql & " AND drl_codeFormule=" & Val(codeformule)
        Dim dataseterreur As DataSet = Nothing

        VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(strsql, dataseterreur, Nothing)
        If dataseterreur.Tables(0).Rows.Count = 0 Then
            strsql = "INSERT into DonneesRubriqueListe (drl_codedruparent,drl_codedruenfant, drl_ordre, drl_codeFormule) values (" & Me.codeRubrique.ToString & "," & coderubriqueliee.ToString & " ,1," & Val(codeformule) & ")"
            VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(strsql, "Erreur dans la liaison des rubriques")
        End If

    End Sub

    ''' <summary>
    ''' Removes every link where this rubrique is the parent, for all formulas at once.
    ''' </summary>
    Public Sub supprimeliaisonparent()
        Dim strsql As String = "DELETE FROM DonneesRubriqueListe where drl_codedruparent=" & Me.codeRubrique.ToString
        VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(strsql, "Erreur dans la suppression des rubriques liées")
    End Sub

    ''' <summary>
    ''' A zero code deletes nothing, so link rows stored with formula 0 are never removed through
    ''' this path.
    ''' </summary>
    Public Shared Sub supprimeliaisonformule(moncodeformule As Integer)
        If moncodeformule <> 0 Then
            Dim strsql As String = "DELETE FROM DonneesRubriqueListe where drl_codeFormule=" & moncodeformule.ToString
            VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(strsql, "Erreur dans la suppression des rubriques liées")
        End If
    End Sub

    ''' <summary>
    ''' Removes every link where this rubrique is the child, leaving the parent rubriques themselves
    ''' untouched.
    ''' </summary>
    Public Sub supprimelaisonenfant()
        Dim strsql As String = "DELETE FROM DonneesRubriqueListe where drl_codedruenfant=" & Me.codeRubrique.ToString
        VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(strsql, "Erreur dans la suppression des rubriques liées")
    End Sub

#Region "Fonctions statiques"
    ''' <summary>
    ''' Option Compare Text makes these comparisons case-insensitive, but the accent must match
    ''' exactly as written ("Donnees"). Unmatched text returns 0, which is no eTypeChoix member.
    ''' </summary>
    Public Shared Function stringtotypedonnee(value As String) As DonneesRubriques.eTypeChoix
        Select Case value
            Case Is = "Question"
                Return DonneesRubriques.eTypeChoix.Question
            Case Is = "Donnees"
                Return DonneesRubriques.eTypeChoix.Donnee
            Case Is = "Valeur"
                Return DonneesRubriques.eTypeChoix.Valeur
            Case Is = "Rubrique"
                Return DonneesRubriques.eTypeChoix.Rubrique
        End Select
    End Function

    ''' <summary>
    ''' Input is lower-cased before matching, and Option Compare Text keeps the "E²" case reachable.
    ''' "x" and "*" both give mult, "oui" and "non" both give oui_non, and any unknown text gives
    ''' valeurliste. A Nothing value throws on ToLower.
    ''' </summary>
    Public Shared Function stringtooperateur(value As String) As DonneesRubriques.eTypeOperateur
        Select Case value.ToLower
            Case Is = ">"
                Return DonneesRubriques.eTypeOperateur.sup
            Case Is = "<"
                Return DonneesRubriques.eTypeOperateur.inf
            Case Is = "<="
                Return DonneesRubriques.eTypeOperateur.infegal
            Case Is = ">="
                Return DonneesRubriques.eTypeOperateur.supegal
            Case Is = "="
                Return DonneesRubriques.eTypeOperateur.egal
            Case Is = "sinon"
                Return DonneesRubriques.eTypeOperateur.sinon
            Case Is = "et"
                Return DonneesRubriques.eTypeOperateur.et
            Case Is = "ou"
                Return DonneesRubriques.eTypeOperateur.ou
            Case Is = "+"
                Return DonneesRubriques.eTypeOperateur.plus
            Case Is = "-"
                Return DonneesRubriques.eTypeOperateur.moins
            Case Is = "/"
                Return DonneesRubriques.eTypeOperateur.div
            Case Is = "x"
                Return DonneesRubriques.eTypeOperateur.mult
            Case Is = "*"
                Return DonneesRubriques.eTypeOperateur.mult
            Case Is = "oui"
                Return DonneesRubriques.eTypeOperateur.oui_non
            Case Is = "non"
                Return DonneesRubriques.eTypeOperateur.oui_non
            Case Is = "oui_non"
                Return DonneesRubriques.eTypeOperateur.oui_non
            Case Is = "E²"
                Return DonneesRubriques.eTypeOperateur.exposant
            Case Else
                'Pas pris en compte par le dictionnaire
                Return DonneesRubriques.eTypeOperateur.valeurliste
        End Select
    End Function

    ''' <summary>
    ''' mult is written as "*", and ou and et as "Ou" and "Et"; stringtooperateur reads all three
    ''' back to the same operator. NON_DEFINI, si and Resultat have no text and return an empty
    ''' string.
    ''' </summary>
    Public Shared Function operateurtostring(value As eTypeOperateur) As String
        Select Case value
            Case Is = eTypeOperateur.inf
                Return "<"
            Case Is = eTypeOperateur.infegal
                Return "<="
            Case Is = eTypeOperateur.sup
                Return ">"
            Case Is = eTypeOperateur.supegal
                Return ">="
            Case Is = eTypeOperateur.egal
                Return "="
            Case Is = eTypeOperateur.sinon
                Return "sinon"
            Case Is = eTypeOperateur.plus
                Return "+"
            Case Is = eTypeOperateur.moins
                Return "-"
            Case Is = eTypeOperateur.mult
                Return "*"
            Case Is = eTypeOperateur.div
                Return "/"
            Case Is = eTypeOperateur.ou
                Return "Ou"
            Case Is = eTypeOperateur.et
                Return "Et"
            Case Is = eTypeOperateur.oui_non
                Return "oui_non"
            Case Is = eTypeOperateur.valeurliste
                Return "ValListe"
            Case Is = eTypeOperateur.exposant
                Return "E²"
            Case Else
                'Rubrique résultat
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Accepts rates such as "3.5", "3,5" or "3,5%": the dot is replaced by a comma and the string
    ''' is converted with the current culture, and a trailing % divides by 100. Under a
    ''' comma-decimal culture, "3,5%" gives 0.035. Any conversion error is swallowed, and the
    ''' function then returns 0.
    ''' </summary>
    Public Shared Function creevaleurbrute(value As String) As Double
        Try
            'Traitement de la valeur des Taux pour avoir soit 3.5 soit 3,5
            Dim rubk As Double
            Dim result As String
            result = Trim(value)
            ' The replacement happens after Trim, so surrounding spaces do not stop the % suffix
            ' test that follows.
            result = result.Replace(".", ",")
            If result.EndsWith("%") Then
                rubk = CDbl(result.Remove(result.Length - 1, 1))
                rubk = rubk / 100
            Else
                rubk = CDbl(result)
            End If
            Return rubk
        Catch ex As Exception

        End Try
    End Function
#End Region

    ''' <summary>
    ''' Clears a formula: first its link rows, then every rubrique whose codeParent is that formula
    ''' code, deleted without usage checks or messages. Returns 1, or -1 if an exception escapes
    ''' or a child rubrique cannot be deleted.
    ''' Because ListeRubrique returns an empty list on errors, a failed lookup still returns 1 with
    ''' nothing deleted.
    ''' </summary>
    Public Shared Function supprimerlesrubriqueformule(codescenario As Integer) As Integer
        Dim lstret As ArrayList
        Try
            supprimeliaisonformule(codescenario)
            lstret = ListeRubrique(codeParentRubrique:=codescenario)
            For i As Integer = 0 To lstret.Count - 1
                If Not CType(lstret(i), DonneesRubriques).deleteRubrique(True) Then Return -1
            Next
            Return 1
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Builds a lookup from parent rubrique to formula code to child codes, taken from every link
    ''' row. Rows from rubriques that are not linked, or that have any NULL link column, are
    ''' skipped. If the query fails, the result is an empty dictionary.
    ''' </summary>
    Public Shared Function hashtableEnfantRubrique() As Dictionary(Of Integer, Dictionary(Of Integer, List(Of Integer)))
        Dim dataSet As DataSet = selectEnfantRubrique(Nothing)
        Dim lstret As New Dictionary(Of Integer, Dictionary(Of Integer, List(Of Integer)))
        Dim codeRubriqueParent, codeRubriqueEnfant, codeFormuleParent As Integer
        If dataSet.Tables.Count > 0 Then
            For Each row As DataRow In dataSet.Tables(0).Rows
                'bouclage sur les données extraites
                'si codeFormuleParent nulle alors pas possible de faire les calculs
                If (Not IsDBNull(row.Item("drl_codedruparent")) AndAlso Not IsDBNull(row.Item("drl_codedruenfant")) AndAlso Not IsDBNull(row.Item("drl_codeFormule"))) Then
                    'insertion dans la hashTable
                    'si la clef codeRubriqueParent représente une clef alors
                    'on rajoute un couple (codeFormuleParent, codeRubriqueEnfant) aux autres reponses deja obtenues
                    'sinon alors on cree un nouveau couple (codeFormuleParent, codeRubriqueEnfant)
                    codeRubriqueParent = CInt(row.Item("drl_codedruparent"))
                    ' For example, the rows (10, 20, 5), (10, 21, 5) and (10, 22, 6), given as
                    ' parent, child, formula, produce {10: {5: [20, 21], 6: [22]}}. Repeated link
                    ' rows add the same child twice.
                    codeRubriqueEnfant = CInt(row.Item("drl_codedruenfant"))
                    codeFormuleParent = CInt(row.Item("drl_codeFormule"))
                    If lstret.ContainsKey(CInt(row.Item("drl_codedruparent"))) Then
                        If (lstret.Item(codeRubriqueParent).ContainsKey(codeFormuleParent)) Then
                            lstret.Item(codeRubriqueParent).Item(codeFormuleParent).Add(codeRubriqueEnfant)
                        Else
                            lstret.Item(codeRubriqueParent).Add(codeFormuleParent, New List(Of Integer)({codeRubriqueEnfant}))
                        End If
                    Else
                        ' The parent entry is created together with its first formula list, so
                        ' every parent key always holds at least one non-empty list.
                        lstret.Add(codeRubriqueParent, New Dictionary(Of Integer, List(Of Integer)))
                        lstret.Item(codeRubriqueParent).Add(codeFormuleParent, New List(Of Integer)({codeRubriqueEnfant}))
                    End If
                End If
            Next
        End If
        Return lstret
    End Function
    ''' <summary>
    ''' Returns an unsaved copy with code 0; the caller must call insertrubrique to persist it and
    ''' get a key. natureresultat is not copied, and datemodif is the copy's construction time.
    ''' </summary>
    Public Shared Function DupliquerDonneesRubriques(rubriqueSource As DonneesRubriques, Optional nouveauCodeWelvovo As String = Nothing) As DonneesRubriques

        Dim nouvelleRubrique As New DonneesRubriques

        nouvelleRubrique.codearbo = rubriqueSource.codearbo
        nouvelleRubrique.codeChp1 = rubriqueSource.codeChp1
        nouvelleRubrique.codeChp2 = rubriqueSource.codeChp2
        ' Without a new factorial code the copy has none (Nothing), which insertrubrique writes as
        ' NULL, and the label stays identical to the source.
        If Not String.IsNullOrEmpty(nouveauCodeWelvovo) Then
            nouvelleRubrique.codeWelvovo = nouveauCodeWelvovo
        End If
        nouvelleRubrique.codeParent = rubriqueSource.codeParent
        nouvelleRubrique.commentaire = rubriqueSource.commentaire
        nouvelleRubrique.isvisio = rubriqueSource.isvisio
        ' Only when a new code is given does the label get the "_copie" suffix, so a copy can be
        ' told apart from its source in lists.
        If String.IsNullOrEmpty(nouveauCodeWelvovo) Then
            nouvelleRubrique.libelle = rubriqueSource.libelle
        Else
            nouvelleRubrique.libelle = String.Format("{0}_copie", rubriqueSource.libelle)
        End If
        nouvelleRubrique.typeresultat = rubriqueSource.typeresultat
        nouvelleRubrique.operateur = rubriqueSource.operateur
        nouvelleRubrique.typeChp1 = rubriqueSource.typeChp1
        nouvelleRubrique.typeChp2 = rubriqueSource.typeChp2
        nouvelleRubrique.valeurbrute = rubriqueSource.valeurbrute
        nouvelleRubrique.typerubrique = rubriqueSource.typerubrique
        nouvelleRubrique.DateRappel = rubriqueSource.DateRappel

        Return nouvelleRubrique
    End Function


End Class
