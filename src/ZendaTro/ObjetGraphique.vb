Option Compare Text
Imports ZendaTro.Welvovo.Core

''' <summary>
''' One element of a guided scenario, such as a question, screen, dordabexn, arrow or tab, as stored
''' in the ObjGraphiques table. Instances sort by on-screen position through CompareTo and point to
''' their previous and next elements. Insert writes one row. ListeObjetGraphique reads rows back as
''' the matching typed classes (Scenario, Question, Fleche and others), held in ObjetGraphique-typed
''' variables. The shared Dupliquer* methods copy a whole scenario under a new code.
''' </summary>
Public Class ObjetGraphique
    Implements IComparable(Of ObjetGraphique)
    Implements IComparable

#Region "Declaration des variables"
    ''' <summary>
    ''' Row key written as og_code. The Code setter turns 0 into -1, but the constructors and
    ''' ListeObjetGraphique write this field directly. So New() leaves it at 0, and a row read from
    ''' the database keeps its stored value unchanged.
    ''' </summary>
    Private _code As Integer
    ''' <summary>
    ''' At most 10 characters when set through CodeScenario. The constructor assigns the raw
    ''' argument without trimming or cutting it.
    ''' </summary>
    Private _codeScenario As String
    Private _codeQuestion As String
    Private _texte As String
    Private _type As String
    ''' <summary>
    ''' Insert stores only this element's _code as og_objetPrecedent. ListeObjetGraphique fills it
    ''' with a one-level copy whose own links are Nothing, so the chain cannot be walked further
    ''' from a loaded object.
    ''' </summary>
    Private _objetPrecedent As ObjetGraphique
    ''' <summary>
    ''' Same rule as _objetPrecedent, stored as og_objetSuivant: only the code is persisted, and a
    ''' loaded neighbour has no further links.
    ''' </summary>
    Private _objetSuivant As ObjetGraphique
    ''' <summary>
    ''' For "Edition" and "Preconisation" rows it is first parsed from the og_typeInfo text, then
    ''' overwritten with the raw column value like every other row.
    ''' </summary>
    Private _typeInfo As Boolean
    Private _resume As String
    ''' <summary>
    ''' At most 20 characters through CodeFiches. It is matched exactly by the og_codeFiches filter
    ''' of SelectObjetGraphique.
    ''' </summary>
    Private _codeFiches As String
    ''' <summary>
    ''' Limited to 100 characters by the Condition setter. It is stored as og_condition without
    ''' further processing.
    ''' </summary>
    Private _condition As String
    Private _visibiliteFicheDordabexn As Boolean
    Private _noteInterne As String
    Private _codeSousScenario As String
    ''' <summary>
    ''' The constructor always creates a fresh list. Dupliquer passes the same reference to the
    ''' copy, so both objects then share one list.
    ''' </summary>
    Private _listeFiches As ArrayList
    ''' <summary>
    ''' Used only by Insert. The shared query methods always go through
    ''' VariablesConstantesOnyx.ObjGestionBD instead, whatever this field holds.
    ''' </summary>
    Private _bdd As GestionBD

    'Type de dordabexn
    Private _typedordabex As eTypeObjetDordabex

    'position du control dans l'objet graphique (x/y)
    Private _x As Integer
    ''' <summary>
    ''' Second-level sort key after _y in CompareTo. Insert writes og_poshorizontal and
    ''' og_posvertical only when both _x and _y are non-zero.
    ''' </summary>
    Private _y As Integer

    'longeur du control en pixels
    Private _width As Integer
    ''' <summary>
    ''' Written as og_sizeheight by Insert only when non-zero. Otherwise the column is left out of
    ''' the INSERT.
    ''' </summary>
    Private _height As Integer

    'condition d'affichage de l'objet
    Private _conditionAffichage As DonneesRubriques

    'condition de validation
    Private _conditionValidation As DonneesRubriques

#End Region

    ''' <summary>
    ''' Orders elements top to bottom, then left to right. Example: (x=50, y=10) against (x=5, y=20)
    ''' gives -1 because 10 &lt; 20. Two elements at (30, 40) give 0. The initial value 1 is
    ''' overwritten in every branch.
    ''' </summary>
    Public Function CompareTo(ByVal other As ObjetGraphique) As Integer Implements IComparable(Of ObjetGraphique).CompareTo
        Dim result As Integer = 1
        If Me.y > other.y Then
            result = 1
        ElseIf Me.y = other.y Then
            If Me.x > other.x Then
                result = 1
            ElseIf Me.x = other.x Then
                result = 0
            Else
                result = -1
            End If
        Else
            result = -1
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same y-then-x ordering for non-generic sorts such as ArrayList.Sort. CType throws
    ''' InvalidCastException when obj is not an ObjetGraphique.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        Dim other As ObjetGraphique = CType(obj, ObjetGraphique)
        Dim result As Integer = 1
        If Me.y > other.y Then
            result = 1
        ElseIf Me.y = other.y Then
            If Me.x > other.x Then
                result = 1
            ElseIf Me.x = other.x Then
                result = 0
            Else
                result = -1
            End If
        Else
            result = -1
        End If
        Return result
    End Function

    Public Function Compare() As Integer
        Return 1

    End Function


#Region "Déclaration variables non utilisées en cas de gestion en entreprise"
    'réponse par défaut de l'objet graphique depuis l'objet, limité à une question
    Private _reponseParDefaut As ObjetGraphique
    ''' <summary>
    ''' Decides how Insert reads _reponseParDefaut: Rubrique takes the DonneesRubriques code, and
    ''' any other value takes the DonneesReferences code. The constructor starts it at Donnee.
    ''' </summary>
    Private _typeReponseDefaut As eTypeReponseDefaut
    ''' <summary>
    ''' Written on every Insert as og_ReponseDefautPrioritaire. It is read back only for rows that
    ''' have a default answer.
    ''' </summary>
    Private _reponseDefautPrioritaire As Boolean

    'couleur de l'objet
    Private _couleur As eCouleur

    ''' <summary>
    ''' Numbering starts at 1, so 0 acts as "no colour". The constructor stores CType(0, eCouleur),
    ''' and Insert leaves og_couleur out while the value is 0.
    ''' </summary>
    Public Enum eCouleur
        Orange = 1
        Jaune
        Vert
        Bleu
        Rose
        VertClair
        Violet
    End Enum

    ''' <summary>
    ''' Tous (0) is never stored. In SelectObjetGraphique it means "do not filter on
    ''' og_TypeReponseDefaut". Donnee and Rubrique are the values written to that column.
    ''' </summary>
    Public Enum eTypeReponseDefaut
        Tous = 0
        Donnee = 1
        Rubrique = 2
    End Enum

#End Region

#Region "Propriétés"
    ''' <summary>
    ''' Setting 0 stores -1, so after Code = 0 the getter returns -1. Any other value, negatives
    ''' included, is stored as given.
    ''' </summary>
    Public Property Code() As Integer
        Get
            Return _code
        End Get
        Set(ByVal Value As Integer)
            If Value = 0 Then
                _code = -1
            Else
                _code = Value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Nothing becomes String.Empty. Other values are trimmed and cut to their first 10 characters,
    ''' e.g. "  ABCDEFGHIJKL " becomes "ABCDEFGHIJ".
    ''' </summary>
    Public Property CodeScenario() As String
        Get
            Return _codeScenario
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _codeScenario = String.Empty
            Else
                If Value.Trim().Length <= 10 Then
                    _codeScenario = Value.Trim()
                Else
                    _codeScenario = Value.Trim().Substring(0, 10)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same rule as CodeScenario: Nothing becomes empty, and the trimmed value keeps at most 10
    ''' characters.
    ''' </summary>
    Public Property CodeQuestion() As String
        Get
            Return _codeQuestion
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _codeQuestion = String.Empty
            Else
                If Value.Trim().Length <= 10 Then
                    _codeQuestion = Value.Trim()
                Else
                    _codeQuestion = Value.Trim().Substring(0, 10)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing becomes empty. The value is trimmed but has no length limit, unlike the code
    ''' properties.
    ''' </summary>
    Public Property Texte() As String
        Get
            Return _texte
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _texte = String.Empty
            Else
                _texte = Value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed and cut to 20 characters. ListeObjetGraphique picks the concrete class from og_type,
    ''' and Option Compare Text makes that match case-insensitive, so "question" also builds a
    ''' Question.
    ''' </summary>
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _type = String.Empty
            Else
                If Value.Trim().Length <= 20 Then
                    _type = Value.Trim()
                Else
                    _type = Value.Trim().Substring(0, 20)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the reference as given. Insert later reads only its _code.
    ''' </summary>
    Public Property ObjetPrecedent() As ObjetGraphique
        Get
            Return _objetPrecedent
        End Get
        Set(ByVal Value As ObjetGraphique)
            _objetPrecedent = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the reference as given. Insert later reads only its _code for og_objetSuivant.
    ''' </summary>
    Public Property ObjetSuivant() As ObjetGraphique
        Get
            Return _objetSuivant
        End Get
        Set(ByVal Value As ObjetGraphique)
            _objetSuivant = Value
        End Set
    End Property

    Public Property TypeInfo() As Boolean
        Get
            Return _typeInfo
        End Get
        Set(ByVal Value As Boolean)
            _typeInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs _resume, which Insert writes as og_resume. Nothing is stored as an empty string.
    ''' </summary>
    Public Property TexteResume() As String
        Get
            Return _resume
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _resume = String.Empty
            Else
                _resume = Value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed and cut to 20 characters, e.g. a 25-character code keeps its first 20.
    ''' </summary>
    Public Property CodeFiches() As String
        Get
            Return _codeFiches
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _codeFiches = String.Empty
            Else
                If Value.Trim().Length <= 20 Then
                    _codeFiches = Value.Trim()
                Else
                    _codeFiches = Value.Trim().Substring(0, 20)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed and cut to 100 characters before it reaches og_condition.
    ''' </summary>
    Public Property Condition() As String
        Get
            Return _condition
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _condition = String.Empty
            Else
                If Value.Trim().Length <= 100 Then
                    _condition = Value.Trim()
                Else
                    _condition = Value.Trim().Substring(0, 100)
                End If
            End If
        End Set
    End Property

    Public Property VisibiliteFicheDordabexn() As Boolean
        Get
            Return _visibiliteFicheDordabexn
        End Get
        Set(ByVal Value As Boolean)
            _visibiliteFicheDordabexn = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing becomes empty. The text is trimmed with no length limit.
    ''' </summary>
    Public Property NoteInterne() As String
        Get
            Return _noteInterne
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _noteInterne = String.Empty
            Else
                _noteInterne = Value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed and cut to 10 characters. DupliquerObjetsGraphiques rewrites og_codeSousScenario
    ''' when it points to the copied scenario itself.
    ''' </summary>
    Public Property CodeSousScenario() As String
        Get
            Return _codeSousScenario
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _codeSousScenario = String.Empty
            Else
                If Value.Trim().Length <= 10 Then
                    _codeSousScenario = Value.Trim()
                Else
                    _codeSousScenario = Value.Trim().Substring(0, 10)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Replaces the list reference. ListeObjetGraphique fills it only for "Edition" and
    ''' "Preconisation" rows when avecFichesObjEdition is True.
    ''' </summary>
    Public Property ListeFiches() As ArrayList
        Get
            Return _listeFiches
        End Get
        Set(ByVal Value As ArrayList)
            _listeFiches = Value
        End Set
    End Property

    ''' <summary>
    ''' Connection Insert uses to quote values and run its statement. The constructor falls back to
    ''' the global VariablesConstantesOnyx.ObjGestionBD when none is given.
    ''' </summary>
    Public Property Bdd() As GestionBD
        Get
            Return _bdd
        End Get
        Set(ByVal Value As GestionBD)
            _bdd = Value
        End Set
    End Property

    ''' <summary>
    ''' Width in pixels. At 0, Insert leaves og_sizewidth out of the row.
    ''' </summary>
    Public Property longueur() As Integer
        Get
            Return _width
        End Get
        Set(ByVal Value As Integer)
            _width = Value
        End Set
    End Property

    ''' <summary>
    ''' Height in pixels. At 0, Insert leaves og_sizeheight out of the row.
    ''' </summary>
    Public Property hauteur() As Integer
        Get
            Return _height
        End Get
        Set(ByVal Value As Integer)
            _height = Value
        End Set
    End Property

    ''' <summary>
    ''' Point is a structure, so each read returns a new copy. Changing it does not move the
    ''' element: use setPosition or x and y.
    ''' </summary>
    Public ReadOnly Property location() As System.Drawing.Point
        Get
            Return New System.Drawing.Point(_x, _y)
        End Get
    End Property

    ''' <summary>
    ''' Built on each read from longueur and hauteur. Changing the returned Size has no effect on
    ''' the element.
    ''' </summary>
    Public ReadOnly Property size_pixel() As Size
        Get
            Return New Size(Me.longueur, Me.hauteur)
        End Get
    End Property

#Region "objet propriétés non utilisées en cas de gestion en entreprise"
    ''' <summary>
    ''' propriétés condition d'affichage
    ''' </summary>
    Public Property conditionAffichage() As DonneesRubriques
        Get
            Return _conditionAffichage
        End Get
        Set(ByVal value As DonneesRubriques)
            ' Insert stores only its codeRubrique. ListeObjetGraphique rebuilds it from
            ' og_conditionAffichage alone.
            _conditionAffichage = value
        End Set
    End Property

    ''' <summary>
    ''' propriétés condition de validation
    ''' </summary>
    Public Property conditionValidation() As DonneesRubriques
        Get
            Return _conditionValidation
        End Get
        Set(ByVal value As DonneesRubriques)
            ' Like conditionAffichage, only codeRubrique goes to og_conditionValidation, and
            ' reading builds an object from that single value.
            _conditionValidation = value
        End Set
    End Property

    ''' <summary>
    ''' propriétés réponse par défaut de cette question (objet de type donnee ou rubrique)
    ''' </summary>
    Public Property ReponseParDefaut() As ObjetGraphique
        Get
            ' Insert casts this to DonneesRubriques when TypeReponseDefaut is Rubrique and to
            ' DonneesReferences otherwise. The two properties must therefore agree, or the cast
            ' throws and Insert returns -1.
            Return _reponseParDefaut
        End Get
        Set(ByVal value As ObjetGraphique)
            _reponseParDefaut = value
        End Set
    End Property

    Public Property couleur() As eCouleur
        Get
            Return _couleur
        End Get
        Set(ByVal value As eCouleur)
            ' Any eCouleur value, including the out-of-range 0, is stored unchecked.
            _couleur = value
        End Set
    End Property

    Public Property x() As Integer
        Get
            Return _x
        End Get
        Set(ByVal value As Integer)
            ' Horizontal sort key used by CompareTo when two elements share the same y.
            _x = value
        End Set
    End Property

    Public Property y() As Integer
        Get
            Return _y
        End Get
        Set(ByVal value As Integer)
            ' Primary sort key in CompareTo. ListeObjetGraphique fills it from og_posvertical when
            ' that column is not null.
            _y = value
        End Set
    End Property


#Region "Partie spécifique à l'import syracuse"
    Public Enum eTypeObjetDordabex
        Condition = 1
        Operateur
        Resultat
    End Enum


    Public Property TypeReponseDefaut() As eTypeReponseDefaut
        Get
            Return _typeReponseDefaut
        End Get
        Set(ByVal value As eTypeReponseDefaut)
            ' Set by ListeObjetGraphique together with ReponseParDefaut. Rubrique when
            ' og_TypeReponseDefaut matches, Donnee otherwise.
            _typeReponseDefaut = value
        End Set
    End Property

    Public Property ReponseDefautPrioritaire() As Boolean
        Get
            Return _reponseDefautPrioritaire
        End Get
        Set(ByVal value As Boolean)
            ' Written on every Insert. Read back only when og_reponseParDefaut is not null.
            _reponseDefautPrioritaire = value
        End Set
    End Property
#End Region

#End Region

#End Region

#Region "Constructeurs de la classe"
    ''' <summary>
    ''' Constructeur de la classe avec dimensionnement des propriétés
    ''' </summary>
    Public Sub New(ByVal code As Integer, ByVal codeScenario As String, ByVal codeQuestion As String, _
                ByVal texte As String, ByVal type As String, ByVal objetPrecedent As ObjetGraphique, _
                ByVal objetSuivant As ObjetGraphique, ByVal typeInfo As Boolean, _
                ByVal texteResume As String, ByVal codeFiches As String, ByVal condition As String, _
                ByVal visibiliteFicheDordabexn As Boolean, ByVal noteInterne As String, _
                ByVal codeSousScenario As String, Optional ByVal bdd As GestionBD = Nothing)
        ' Fields are assigned directly, so the property rules (trim, length limits, 0 turned into
        ' -1) do not apply here. A code of 0 stays 0, and a 15-character scenario code is kept
        ' whole.
        _code = code
        _codeScenario = codeScenario
        _codeQuestion = codeQuestion
        _texte = texte
        _type = type
        _objetPrecedent = objetPrecedent
        _objetSuivant = objetSuivant
        _typeInfo = typeInfo
        _resume = texteResume
        _codeFiches = codeFiches
        _condition = condition
        _visibiliteFicheDordabexn = visibiliteFicheDordabexn
        _noteInterne = noteInterne
        _codeSousScenario = codeSousScenario
        _listeFiches = New ArrayList()
        ' Layout starts at zero. Insert reads zero as "leave the column out", so an element built
        ' here and never positioned gets no position, size or colour columns.
        _x = 0
        _y = 0
        Me.hauteur = 0
        Me.longueur = 0
        Me.couleur = CType(0, eCouleur)
        _conditionAffichage = Nothing
        _conditionValidation = Nothing
        _reponseParDefaut = Nothing
        _reponseDefautPrioritaire = False
        ' Default answer type starts as Donnee. An Insert with a default answer then casts it to
        ' DonneesReferences unless Rubrique is set first.
        _typeReponseDefaut = eTypeReponseDefaut.Donnee

        ' A given connection wins. Otherwise the shared global connection is kept for later Insert
        ' calls.
        If Not bdd Is Nothing Then
            _bdd = bdd
        Else
            _bdd = VariablesConstantesOnyx.ObjGestionBD
        End If
    End Sub

    ''' <summary>
    ''' Constructeur de la classe sans dimensionnement des propriétés
    ''' </summary>
    Public Sub New()
        ' Nothing for a Boolean parameter becomes False. The string fields stay Nothing rather
        ' than empty, because the constructor bypasses the setters.
        Me.New(0, Nothing, Nothing, Nothing, _
            Nothing, Nothing, Nothing, Nothing, _
             Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub
#End Region

#Region "Clónage d'objet"
    ''' <summary>
    ''' Builds a plain ObjetGraphique even when Me is a Question or another derived type. The object
    ''' initializer then copies layout and default-answer settings. Reference members (neighbours,
    ''' conditions, ReponseParDefaut, ListeFiches, Bdd) are shared with the original, not copied.
    ''' </summary>
    Public Function Dupliquer() As ObjetGraphique
        Return New ObjetGraphique(Me.Code, Me.CodeScenario, Me.CodeQuestion, Me.Texte, Me.Type, Me.ObjetPrecedent, Me.ObjetSuivant, Me.TypeInfo, Me.TexteResume, Me.CodeFiches, Me.Condition, Me.VisibiliteFicheDordabexn, Me.NoteInterne, Me.CodeSousScenario, Me.Bdd) With _
        {.conditionAffichage = Me.conditionAffichage, .conditionValidation = Me.conditionValidation, .couleur = Me.couleur, _
        .hauteur = Me.hauteur, .longueur = Me.longueur, .ListeFiches = Me.ListeFiches, .ReponseDefautPrioritaire = Me.ReponseDefautPrioritaire, _
        .ReponseParDefaut = Me.ReponseParDefaut, .TypeReponseDefaut = Me.TypeReponseDefaut, .x = Me.x, .y = Me.y}
    End Function

#End Region

#Region "insert ObjetGraphique"
    ''' <summary>
    ''' Insère un Objet graphique dans la BDD
    ''' </summary>
    ''' <returns>Retourne 0 si pas d'erreur, sinon retourne un code d'erreur</returns>
    Public Function Insert() As Integer
        ' Builds one INSERT whose column list and VALUES list grow in parallel. Every optional
        ' column is added in both halves under the same test and in the same order, so a change to
        ' one half needs the matching change in the other.
        Dim MaRequete As String
        Dim MonResultat As Integer
        MaRequete = String.Empty

        Try
            MaRequete = String.Empty

            MaRequete += "INSERT INTO ObjGraphiques ("
            MaRequete += " og_code,"
            MaRequete += " og_codeScenario,"
            MaRequete += " og_codeQuestion,"
            MaRequete += " og_texte,"
            MaRequete += " og_type,"
            MaRequete += " og_objetPrecedent,"
            MaRequete += " og_objetSuivant,"
            MaRequete += " og_typeInfo,"
            MaRequete += " og_resume,"
            MaRequete += " og_codeFiches,"
            MaRequete += " og_condition,"
            MaRequete += " og_visibiliteFicheDordabexn,"
            MaRequete += " og_noteInterne,"
            MaRequete += " og_codeSousScenario"

            ' Both coordinates must be non-zero. Example: x=0, y=120 writes neither
            ' og_poshorizontal nor og_posvertical.
            If Me._x <> 0 AndAlso Me._y <> 0 Then
                MaRequete += " ,og_poshorizontal, og_posvertical"
            End If
            If Me.hauteur <> 0 Then
                MaRequete += " ,og_sizeheight"
            End If
            If Me.longueur <> 0 Then
                MaRequete += " ,og_sizewidth"
            End If
            ' 0 is the "no colour" value the constructor sets, so the column is left to the
            ' database.
            If Me._couleur <> 0 Then
                MaRequete += " ,og_couleur"
            End If
            ' The condition objects go in as their codeRubrique, the same value
            ' ListeObjetGraphique later turns back into an object.
            If Not _conditionAffichage Is Nothing Then
                MaRequete += ",og_conditionAffichage"
            End If
            If Not _conditionValidation Is Nothing Then
                MaRequete += ",og_conditionValidation"
            End If
            ' The answer and its type are written together or not at all. ListeObjetGraphique
            ' relies on og_TypeReponseDefaut to choose the class when og_reponseParDefaut is set.
            If Not _reponseParDefaut Is Nothing Then
                MaRequete += ",og_reponseParDefaut"
                MaRequete += ",og_TypeReponseDefaut"
            End If
            ' Always present, so og_ReponseDefautPrioritaire is written on every insert even
            ' without a default answer.
            MaRequete += ",og_ReponseDefautPrioritaire"

            MaRequete += ") VALUES ("
            ' The code goes in as a bare number. Every text value passes through
            ' _bdd.DoubleLesQuotes.
            MaRequete += _code & ", "
            MaRequete += _bdd.DoubleLesQuotes(_codeScenario) & ", "
            MaRequete += _bdd.DoubleLesQuotes(_codeQuestion) & ", "
            MaRequete += _bdd.DoubleLesQuotes(_texte) & ", "
            MaRequete += _bdd.DoubleLesQuotes(_type) & ", "
            ' A linked neighbour contributes only its _code. A missing one is written as
            ' DoubleLesQuotes(""), so the column gets that text rather than a code.
            If Me.ObjetPrecedent IsNot Nothing Then
                MaRequete += _objetPrecedent._code & ", "
            Else
                MaRequete += _bdd.DoubleLesQuotes("") & ", "
            End If
            If Not ObjetSuivant Is Nothing Then
                MaRequete += _objetSuivant._code & ", "
            Else
                MaRequete += _bdd.DoubleLesQuotes("") & ", "
            End If
            ' Boolean fields are turned into their SQL form by RenvoiBoolean. The same helper is
            ' used for the priority flag at the end.
            MaRequete += _bdd.RenvoiBoolean(_typeInfo) & ", "
            MaRequete += _bdd.DoubleLesQuotes(_resume) & ", "
            MaRequete += _bdd.DoubleLesQuotes(_codeFiches) & ", "
            MaRequete += _bdd.DoubleLesQuotes(_condition) & ", "
            MaRequete += _bdd.RenvoiBoolean(_visibiliteFicheDordabexn) & ", "
            MaRequete += _bdd.DoubleLesQuotes(_noteInterne) & ", "
            MaRequete += _bdd.DoubleLesQuotes(_codeSousScenario)
            ' Same both-non-zero test as the column list, so the two lists always hold the same
            ' number of entries.
            If Me.x <> 0 AndAlso Me._y <> 0 Then
                MaRequete += "," & _x & "," & _y
            End If
            If Me.hauteur <> 0 Then
                MaRequete += "," & Me.hauteur
            End If
            If Me.longueur <> 0 Then
                MaRequete += "," & Me.longueur
            End If
            If Me._couleur <> 0 Then
                ' Written as the enum's integer value, e.g. eCouleur.Vert gives 3.
                MaRequete += " ," & CInt(Me.couleur)
            End If
            If Not _conditionAffichage Is Nothing Then
                MaRequete += "," & _conditionAffichage.codeRubrique
            End If
            If Not _conditionValidation Is Nothing Then
                MaRequete += "," & _conditionValidation.codeRubrique
            End If
            ' Tous takes the Else branch like Donnee, so only Rubrique reads codeRubrique.
            ' Example: Rubrique gives codeRubrique followed by ",2".
            If Not _reponseParDefaut Is Nothing Then
                If _typeReponseDefaut = eTypeReponseDefaut.Rubrique Then
                    MaRequete += "," & CType(_reponseParDefaut, DonneesRubriques).codeRubrique
                Else
                    MaRequete += "," & CType(_reponseParDefaut, DonneesReferences).codeDonnee
                End If
                MaRequete += "," & CInt(_typeReponseDefaut)
            End If
            MaRequete += "," & _bdd.RenvoiBoolean(_reponseDefautPrioritaire)

            MaRequete += ")"
            ' The statement's result is returned as ExecuteRequete reports it. Only an exception
            ' forces -1, and that exception is logged together with the SQL text.
            MonResultat = _bdd.ExecuteRequete(MaRequete, "", 30, True)
        Catch ex As Exception
            ' Exception lors de l'insertion de l'ObjetGraphique
            LoggingManager.LogException(ex, "ObjetGraphique.Insert : " & MaRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            MonResultat = -1
        End Try
        Return MonResultat
    End Function


#End Region

#Region "select ObjetGraphique"
    ''' <summary>
    ''' Returns ObjGraphiques rows filtered by the given arguments. When ds is supplied and no
    ''' condition, default-answer or tab-screen filter is given, rows are
    ''' first looked up in memory in ds.Tables(0), and the database is queried only when that finds
    ''' nothing. String filters use VB's "&lt;&gt; Nothing" test, so Nothing and empty strings both
    ''' mean "no filter", except where IsNot Nothing or IsNullOrEmpty is used.
    ''' </summary>
    Public Shared Function SelectObjetGraphique(Optional ByVal code As Integer = 0, Optional ByVal codeScenario As String = Nothing, _
                                                Optional ByVal codeQuestion As String = Nothing, _
                                                Optional ByVal typeObjet As String = Nothing, _
                                                Optional ByVal codeObjetPrecedent As String = Nothing, _
                                                Optional ByVal typeobjetparent As String = Nothing, _
                                                Optional ByVal conditionAffichage As String = Nothing, _
                                                Optional ByVal conditionValidation As String = Nothing, _
                                                Optional ByVal reponseParDefaut As String = Nothing, _
                                                Optional ByVal ds As DataSet = Nothing, _
                                                Optional ByVal codeFiches As String = Nothing, _
                                                Optional ByVal TexteObjet As String = Nothing, _
                                                Optional ByVal TypereponseParDefaut As eTypeReponseDefaut = eTypeReponseDefaut.Tous, _
                                                Optional ByVal ReponseParDefautPrioritaire As VariablesConstantesOnyx.eValeurBoolean = VariablesConstantesOnyx.eValeurBoolean.LES_DEUX, _
                                                Optional ByVal RechercherSiCodeFicheEstEcranDUnOnglet As Boolean = False, _
                                                Optional ByVal codeObjetSuivant As String = Nothing) As DataSet
        Dim maRequete As String = String.Empty
        Dim criteres As String
        Dim ligneDs() As DataRow = Nothing
        Dim ds2 As DataSet = Nothing

        If Not ds Is Nothing AndAlso conditionAffichage Is Nothing AndAlso conditionValidation Is Nothing _
            AndAlso reponseParDefaut Is Nothing AndAlso TypereponseParDefaut = eTypeReponseDefaut.Tous _
            AndAlso ReponseParDefautPrioritaire = VariablesConstantesOnyx.eValeurBoolean.LES_DEUX _
            AndAlso Not RechercherSiCodeFicheEstEcranDUnOnglet Then

            ' Always-true base clause, so every later criterion can start with AND. Only code,
            ' scenario, question, type, previous element, fiche code, text and next element are
            ' applied in memory.
            criteres = "og_code <> ''"

            'code
            If code <> 0 Then
                ' The numeric code is compared as a quoted literal, e.g. code 12 gives "og_code =
                ' '12'".
                criteres += " AND og_code = '" & code & "'"
            End If

            'code Scenario
            If codeScenario <> Nothing Then
                criteres += " AND og_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)
            End If

            ' code question
            If codeQuestion <> Nothing Then
                criteres += " AND og_codeQuestion = " & Communs.DoubleLesQuotes(codeQuestion)
            End If

            'Type objet
            If typeObjet <> Nothing Then
                criteres += " AND og_type = " & Communs.DoubleLesQuotes(typeObjet)
            End If

            'code objet Precedent
            If codeObjetPrecedent <> Nothing Then
                criteres += " AND og_objetPrecedent = " & Communs.DoubleLesQuotes(codeObjetPrecedent)
            End If

            'code fiche
            If codeFiches <> Nothing Then
                criteres += " AND og_codeFiches = " & Communs.DoubleLesQuotes(codeFiches)
            End If


            'texte recherché
            If TexteObjet <> Nothing Then
                ' Exact match in memory, whereas the database branch uses LIKE for the same
                ' argument.
                criteres += " AND og_texte = " & Communs.DoubleLesQuotes(TexteObjet)
            End If

            ' IsNot Nothing lets an empty string add a filter here. The database branch below
            ' skips empty strings through IsNullOrEmpty.
            If codeObjetSuivant IsNot Nothing Then
                criteres &= " AND og_objetSuivant = " & Communs.DoubleLesQuotes(codeObjetSuivant)
            End If

            ligneDs = ds.Tables(0).Select(criteres)

            ' Clone copies only the table schema and name, and ImportRow copies the matches, so
            ' the caller's ds is left unchanged. With no match, control falls through to the
            ' database query below.
            If ligneDs.Length > 0 Then
                ds2 = New DataSet
                ds2.Tables.Add(ds.Tables(0).Clone)
                For Each ligne As DataRow In ligneDs
                    ds2.Tables(0).ImportRow(ligne)
                Next
                Return ds2
            End If

        End If
        maRequete += " SELECT *"
        ' Left joins keep ObjGraphiques rows that have no question or sub-scenario. Their qu_* and
        ' sc_* columns come back as DBNull, which ListeObjetGraphique checks before converting.
        maRequete += " FROM (( ObjGraphiques"
        maRequete += " left join Questions ON ObjGraphiques.og_codeQuestion = Questions.qu_code )"
        maRequete &= " left join Scenarii ON ObjGraphiques.og_codeSousScenario = Scenarii.sc_code )"
        ' The tab join exists only under this flag. The og_codeFiches clause below refers to
        ' ogs_codeEcran only under the same flag.
        If RechercherSiCodeFicheEstEcranDUnOnglet Then
            maRequete &= " left join ObjGraphiquesScenario ON ogs_codeOnglet=og_code ANd ogs_CodeOngletScenario=og_codeScenario"
        End If

        'code
        If code <> 0 Then
            ' The first given key, in the order code, scenario, question, type, previous element,
            ' opens the WHERE and the later ones add AND. Example: codeScenario "S1" and typeObjet
            ' "Question" give "WHERE og_codeScenario = … AND og_type = …".
            maRequete = maRequete & " WHERE og_code = '" & code & "'"

            'code Scenario
            If codeScenario <> Nothing Then
                maRequete += " AND og_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)
            End If

            ' code question
            If codeQuestion <> Nothing Then
                maRequete += " AND og_codeQuestion = " & Communs.DoubleLesQuotes(codeQuestion)
            End If

            'Type objet
            If typeObjet <> Nothing Then
                maRequete += " AND og_type = " & Communs.DoubleLesQuotes(typeObjet)
            End If

            'code objet Precedent
            If codeObjetPrecedent <> Nothing Then
                maRequete += " AND og_objetPrecedent = " & Communs.DoubleLesQuotes(codeObjetPrecedent)
            End If

        ElseIf codeScenario <> Nothing Then
            maRequete += " WHERE og_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)

            ' code question
            If codeQuestion <> Nothing Then
                maRequete += " AND og_codeQuestion = " & Communs.DoubleLesQuotes(codeQuestion)
            End If

            'Type objet
            If typeObjet <> Nothing Then
                maRequete += " AND og_type = " & Communs.DoubleLesQuotes(typeObjet)
            End If

            'code objet Precedent
            If codeObjetPrecedent <> Nothing Then
                maRequete += " AND og_objetPrecedent = " & Communs.DoubleLesQuotes(codeObjetPrecedent)
            End If

        Else
            ' code question
            If codeQuestion <> Nothing Then
                maRequete += " WHERE og_codeQuestion = " & Communs.DoubleLesQuotes(codeQuestion)

                'Type objet
                If typeObjet <> Nothing Then
                    maRequete += " AND og_type = " & Communs.DoubleLesQuotes(typeObjet)
                End If

                'code objet Precedent
                If codeObjetPrecedent <> Nothing Then
                    maRequete += " AND og_objetPrecedent = " & Communs.DoubleLesQuotes(codeObjetPrecedent)
                End If

            Else
                'Type objet
                If typeObjet <> Nothing Then
                    maRequete += " WHERE og_type = " & Communs.DoubleLesQuotes(typeObjet)

                    'code objet Precedent
                    If codeObjetPrecedent <> Nothing Then
                        maRequete += " AND og_objetPrecedent = " & Communs.DoubleLesQuotes(codeObjetPrecedent)
                    End If

                Else
                    'code objet Precedent
                    If codeObjetPrecedent <> Nothing Then
                        maRequete += " WHERE og_objetPrecedent = " & Communs.DoubleLesQuotes(codeObjetPrecedent)
                    End If
                End If


            End If
        End If

        'condition d'affichage
        If conditionAffichage IsNot Nothing Then
            ' The query text starts with " SELECT", so a position greater than 0 means a WHERE is
            ' already present. Each later criterion then adds AND instead of opening a second
            ' WHERE.
            If maRequete.IndexOf("WHERE") > 0 Then
                ' Condition codes are compared as quoted text, with single quotes doubled by
                ' Replace rather than by DoubleLesQuotes.
                maRequete &= " AND og_conditionAffichage='" & Replace(conditionAffichage, "'", "''") & "'"
            Else
                maRequete &= " WHERE og_conditionAffichage='" & Replace(conditionAffichage, "'", "''") & "'"
            End If
        End If

        'condition de validation
        If conditionValidation IsNot Nothing Then
            If maRequete.IndexOf("WHERE") > 0 Then
                maRequete &= " AND og_conditionValidation='" & Replace(conditionValidation, "'", "''") & "'"
            Else
                maRequete &= " WHERE og_conditionValidation='" & Replace(conditionValidation, "'", "''") & "'"
            End If
        End If

        'réponse par défaut
        If reponseParDefaut IsNot Nothing Then
            If maRequete.IndexOf("WHERE") > 0 Then
                maRequete &= " AND og_reponseParDefaut='" & Replace(reponseParDefaut, "'", "''") & "'"
            Else
                maRequete &= " WHERE og_reponseParDefaut='" & Replace(reponseParDefaut, "'", "''") & "'"
            End If
        End If

        'type de la réponse par défaut
        If TypereponseParDefaut <> eTypeReponseDefaut.Tous Then
            If maRequete.IndexOf("WHERE") > 0 Then
                ' The enum goes in as its integer, e.g. Rubrique adds "og_TypeReponseDefaut=2".
                maRequete &= " AND og_TypeReponseDefaut=" & CInt(TypereponseParDefaut)
            Else
                maRequete &= " WHERE og_TypeReponseDefaut=" & CInt(TypereponseParDefaut)
            End If
        End If

        'réponse par défaut
        If ReponseParDefautPrioritaire <> VariablesConstantesOnyx.eValeurBoolean.LES_DEUX Then
            If maRequete.IndexOf("WHERE") > 0 Then
                ' VRAI filters on true and any other value except LES_DEUX filters on false.
                ' LES_DEUX adds no filter.
                maRequete &= " AND og_ReponseDefautPrioritaire=" & Communs.RenvoiBoolean(ReponseParDefautPrioritaire = VariablesConstantesOnyx.eValeurBoolean.VRAI)
            Else
                maRequete &= " WHERE og_ReponseDefautPrioritaire=" & Communs.RenvoiBoolean(ReponseParDefautPrioritaire = VariablesConstantesOnyx.eValeurBoolean.VRAI)
            End If
        End If


        'objet graphique avec code fiche
        If codeFiches <> Nothing Then
            If maRequete.IndexOf("WHERE") > 0 Then
                maRequete &= " AND (og_codeFiches=" & Communs.DoubleLesQuotes(codeFiches)
            Else
                maRequete &= " WHERE (og_codeFiches=" & Communs.DoubleLesQuotes(codeFiches)
            End If
            ' Matches elements whose fiche is the screen of a tab, through the
            ' ObjGraphiquesScenario join opened under this same flag.
            If RechercherSiCodeFicheEstEcranDUnOnglet Then
                maRequete += " or ogs_codeEcran= " & Communs.DoubleLesQuotes(codeFiches.ToString)
            End If
            maRequete &= ")"
        End If

        'critere sur le texte à rechercher
        If TexteObjet <> Nothing Then
            If maRequete.IndexOf("WHERE") > 0 Then
                ' LIKE treats % and _ in TexteObjet as wildcards. Text without wildcards behaves
                ' as an equality test.
                maRequete &= " AND og_Texte LIKE " & Communs.DoubleLesQuotes(TexteObjet)
            Else
                maRequete &= " WHERE og_Texte LIKE " & Communs.DoubleLesQuotes(TexteObjet)
            End If
        End If

        If Not String.IsNullOrEmpty(codeObjetSuivant) Then
            If maRequete.IndexOf("WHERE") > 0 Then
                ' An empty codeObjetSuivant adds nothing here, unlike the in-memory branch.
                maRequete = String.Format("{0} AND og_objetSuivant = {1}", maRequete, Communs.DoubleLesQuotes(codeObjetSuivant))
            Else
                maRequete = String.Format("{0} WHERE og_objetSuivant = {1}", maRequete, Communs.DoubleLesQuotes(codeObjetSuivant))
            End If
        End If
        ' Only an "Ecran" parent gets an ORDER BY: vertical position first, then type. Option
        ' Compare Text also accepts "ecran".
        If typeobjetparent IsNot Nothing AndAlso typeobjetparent = "Ecran" Then
            maRequete &= " ORDER BY og_posvertical, og_type ASC"
        End If
        Try
            ' On failure or on an exception, the caller gets a new DataSet with no tables. Callers
            ' must check Tables.Count before using Tables(0).
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(maRequete, ds2, "ObjGraphiques", "", 30) Then
                Return ds2
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            ' Exception lors de la lecture des ObjetGraphiques
            LoggingManager.LogException(ex, "ObjetGraphique.SelectObjetGraphique : " & maRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    ''' <summary>
    ''' Turns ObjGraphiques rows into typed objects. Each row first gets a class from its og_type,
    ''' then every row receives the common columns. Neighbour links are resolved through further
    ''' SelectObjetGraphique calls, which the Ds cache can serve without extra queries.
    ''' </summary>
    Public Shared Function ListeObjetGraphique(Optional ByVal code As Integer = 0, Optional ByVal codeScenario As String = Nothing, _
                                          Optional ByVal codeQuestion As String = Nothing, _
                                          Optional ByVal typeObjet As String = Nothing, _
                                          Optional ByVal codeObjetPrecedent As String = Nothing, _
                                          Optional ByVal typeobjetparent As String = Nothing, _
                                          Optional ByVal conditionAffichage As String = Nothing, _
                                          Optional ByVal conditionValidation As String = Nothing, _
                                          Optional ByVal reponseParDefaut As String = Nothing, _
                                          Optional ByVal Ds As DataSet = Nothing, _
                                          Optional ByVal avecFichesObjEdition As Boolean = False, Optional ByVal codeObjetSuivant As String = Nothing) As System.Collections.Generic.List(Of ObjetGraphique)

        Dim dsObjets As DataSet = Nothing
        Dim ds2 As DataSet = Nothing
        Dim monObjetGraphique As ObjetGraphique = Nothing

        Dim listeObjetsGraphiques As New System.Collections.Generic.List(Of ObjetGraphique)

        'Renvoi un ensemble d'objet graphique
        Try
            'récupération de la structure des objetsGraphiques
            dsObjets = SelectObjetGraphique(code, codeScenario, codeQuestion, typeObjet, codeObjetPrecedent, typeobjetparent, conditionAffichage, conditionValidation, reponseParDefaut, Ds, Nothing, Nothing, eTypeReponseDefaut.Tous, VariablesConstantesOnyx.eValeurBoolean.LES_DEUX, False, codeObjetSuivant)

            ' When the select failed, the returned DataSet has no "ObjGraphiques" table. The
            ' lookup gives Nothing, the Rows access throws, and the Catch returns an empty list.
            Dim NbObjetGraphique As Integer = dsObjets.Tables("ObjGraphiques").Rows.Count()

            If NbObjetGraphique > 0 Then
                For Ind As Integer = 0 To (NbObjetGraphique - 1)
                    ' Option Compare Text makes these Case labels case-insensitive.
                    Select Case dsObjets.Tables(0).Rows(Ind)("og_type").ToString

                        ' sc_* columns come from the Scenarii join on og_codeSousScenario, so they
                        ' describe the sub-scenario the element points to.
                        Case "Scenario"
                            monObjetGraphique = New Scenario()
                            monObjetGraphique._texte = dsObjets.Tables(0).Rows(Ind)("og_texte").ToString
                            CType(monObjetGraphique, Scenario).FichierVisio = dsObjets.Tables(0).Rows(Ind)("sc_fichierVisio").ToString
                            If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("sc_actif")) Then
                                CType(monObjetGraphique, Scenario).Actif = CType(dsObjets.Tables(0).Rows(Ind)("sc_actif").ToString(), Boolean)
                            End If

                            If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("sc_actif")) Then
                                monObjetGraphique.NoteInterne = CType(dsObjets.Tables(0).Rows(Ind)("og_noteinterne").ToString(), String)
                            End If

                            CType(monObjetGraphique, Scenario).LibelleCourt = dsObjets.Tables(0).Rows(Ind)("sc_libelleCourt").ToString
                            CType(monObjetGraphique, Scenario).TexteResume = dsObjets.Tables(0).Rows(Ind)("og_resume").ToString

                        ' All five question kinds build a Question. Its qu_* columns come from the
                        ' Questions join on og_codeQuestion.
                        Case "Question", "QuestionListe", "QuestionValeur", "Questioncaseacocher", "Questioncase"
                            monObjetGraphique = New Question()
                            CType(monObjetGraphique, Question).Libelle = dsObjets.Tables(0).Rows(Ind)("qu_libelle").ToString
                            CType(monObjetGraphique, Question).Aide = dsObjets.Tables(0).Rows(Ind)("qu_aide").ToString

                            If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("qu_annulation")) Then
                                CType(monObjetGraphique, Question).Annulation = CType(dsObjets.Tables(0).Rows(Ind)("qu_annulation"), Boolean)
                            End If

                            ' The raw column value is assigned without a DBNull check, unlike the
                            ' neighbouring question columns.
                            CType(monObjetGraphique, Question).TypeReponse = dsObjets.Tables(0).Rows(Ind)("qu_typeReponse")
                            If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("qu_reponseObligatoire")) Then
                                CType(monObjetGraphique, Question).ReponseObligatoire = CType(dsObjets.Tables(0).Rows(Ind)("qu_reponseObligatoire"), Boolean)
                            End If

                            If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("qu_codeListe")) Then
                                CType(monObjetGraphique, Question).CodeListe = CType(dsObjets.Tables(0).Rows(Ind)("qu_codeListe"), Integer)
                            End If

                            monObjetGraphique._texte = dsObjets.Tables(0).Rows(Ind)("qu_libelle").ToString

                            With CType(monObjetGraphique, Question)
                                ' Only list questions (CodeListe > 0) load per-answer display
                                ' conditions. They are keyed by orl_codeReponseListe, and rows
                                ' missing either column are skipped.
                                If .CodeListe > 0 Then
                                    Dim ClistConditionAffichage As New Hashtable
                                    'récupération des conditions d'affichages des réponses de la liste
                                    Dim dtVariable As DataSet = Question.SelectObjGraphiquesReponseListes(.Code.ToString, .CodeScenario, .CodeListe)
                                    For Jind As Integer = 0 To dtVariable.Tables("ObjGraphiquesReponseListes").Rows.Count - 1
                                        If Not IsDBNull(dtVariable.Tables(0).Rows(Jind)("orl_codeReponseListe")) AndAlso Not IsDBNull(dtVariable.Tables(0).Rows(Jind)("orl_conditionAffichage")) Then
                                            ' Hashtable.Add throws on a duplicate answer code. The
                                            ' outer Catch then returns an empty list for the whole
                                            ' call.
                                            ClistConditionAffichage.Add(dtVariable.Tables(0).Rows(Jind)("orl_codeReponseListe"), dtVariable.Tables(0).Rows(Jind)("orl_conditionAffichage"))
                                        End If
                                    Next
                                    CType(monObjetGraphique, Question).ListeConditionsAffichages = ClistConditionAffichage
                                End If
                            End With

                        Case "Onglet"
                            monObjetGraphique = New Onglets()
                            monObjetGraphique._texte = dsObjets.Tables(0).Rows(Ind)("og_texte").ToString

                        Case "Information"
                            monObjetGraphique = New Information()
                            monObjetGraphique._texte = dsObjets.Tables(0).Rows(Ind)("og_texte").ToString

                        Case "Dordabexn"
                            monObjetGraphique = New Dordabexn()
                            monObjetGraphique._texte = dsObjets.Tables(0).Rows(Ind)("og_texte").ToString

                        Case "Flèche"
                            monObjetGraphique = New Fleche()
                            monObjetGraphique._texte = dsObjets.Tables(0).Rows(Ind)("og_texte").ToString

                        Case ""
                            monObjetGraphique = New ObjetGraphique()
                            monObjetGraphique._texte = dsObjets.Tables(0).Rows(Ind)("og_texte").ToString
                        ' Edition blocks stay plain ObjetGraphique instances. og_typeInfo is
                        ' parsed from its text form, so values like "True" or "False" convert.
                        Case "Edition", "Preconisation"
                            monObjetGraphique = New ObjetGraphique()

                            'Texte du bloc d'édition
                            monObjetGraphique._texte = dsObjets.Tables(0).Rows(Ind)("og_texte").ToString

                            'Type d'information (cadre , onglet)
                            monObjetGraphique._typeInfo = CType(dsObjets.Tables(0).Rows(Ind)("og_typeInfo").ToString, Boolean)

                            ' Fiches are loaded only on request, since each one costs an extra
                            ' lookup per edition block.
                            If avecFichesObjEdition Then
                                monObjetGraphique.ListeFiches = Fiche.ListeObjGraphiqueFiches(dsObjets.Tables(0).Rows(Ind)("og_code"), codeScenario, True, Fiche.eTypeFiche.Aucun)
                            End If

                        Case "ReleveCarrieres"
                            Dim regime As ArrayList
                            monObjetGraphique = Nothing
                            ' og_texte holds a regime label. An object is built only when
                            ' Regimes.ListeRegimes returns exactly one match, whose Code is passed
                            ' to ReleveCarriere.
                            If Not String.IsNullOrEmpty(dsObjets.Tables(0).Rows(Ind)("og_texte").ToString) Then

                                regime = Regimes.ListeRegimes(dsObjets.Tables(0).Rows(Ind)("og_texte").ToString, Nothing, Nothing, False)
                                If regime.Count = 1 Then 'un seul code régime correspond à ce libellé
                                    monObjetGraphique = New ReleveCarriere(0, CType(regime(0), Regimes).Code, Nothing, Nothing)
                                    monObjetGraphique.Texte = dsObjets.Tables(0).Rows(Ind)("og_texte").ToString
                                End If
                            End If
                            If monObjetGraphique Is Nothing Then Continue For

                        Case "CarrierePasseeFuture"
                            ' A career-period element needs a non-empty og_texte. Its note and
                            ' summary are copied here from the same row.
                            If Not String.IsNullOrEmpty(dsObjets.Tables(0).Rows(Ind)("og_texte").ToString) Then

                                monObjetGraphique = New CarrieresPeriodes
                                monObjetGraphique.Texte = dsObjets.Tables(0).Rows(Ind)("og_texte").ToString
                                monObjetGraphique.NoteInterne = dsObjets.Tables(0).Rows(Ind)("og_noteinterne").ToString()
                                monObjetGraphique.TexteResume = dsObjets.Tables(0).Rows(Ind)("og_resume").ToString()
                            Else
                                Continue For
                            End If

                        Case Else
                            ' Unlisted types become plain ObjetGraphique instances carrying only
                            ' their text before the common fields are filled.
                            monObjetGraphique = New ObjetGraphique()
                            'Texte de l'objet graphique
                            monObjetGraphique._texte = dsObjets.Tables(0).Rows(Ind)("og_texte").ToString
                    End Select

                    'Code UNIQUE de l'objet graphique
                    monObjetGraphique._code = dsObjets.Tables(0).Rows(Ind)("og_code")

                    'Code du scénario 
                    monObjetGraphique._codeScenario = dsObjets.Tables(0).Rows(Ind)("og_codeScenario").ToString

                    'Code question
                    monObjetGraphique._codeQuestion = dsObjets.Tables(0).Rows(Ind)("og_codeQuestion").ToString

                    'Type de l'objet
                    monObjetGraphique._type = dsObjets.Tables(0).Rows(Ind)("og_type").ToString

                    'Objet precedent
                    If String.IsNullOrEmpty(dsObjets.Tables(0).Rows(Ind)("og_objetPrecedent").ToString) Then
                        ' An empty og_objetPrecedent means no previous element.
                        monObjetGraphique._objetPrecedent = Nothing
                    Else
                        ' Looks up the neighbour by code within the same scenario. Passing Ds lets
                        ' a cached DataSet answer without a database round trip.
                        ds2 = SelectObjetGraphique(dsObjets.Tables(0).Rows(Ind)("og_objetPrecedent"), dsObjets.Tables(0).Rows(Ind)("og_codeScenario").ToString, , , , , , , , Ds)
                        If Not ds2 Is Nothing AndAlso Not ds2.Tables(0) Is Nothing AndAlso ds2.Tables(0).Rows.Count > 0 Then
                            ' The neighbour copy is built with Nothing links and no position, size
                            ' or colour. It only identifies the element and carries its basic
                            ' texts.
                            monObjetGraphique._objetPrecedent = New ObjetGraphique(ds2.Tables(0).Rows(0)("og_code"), _
                                                                                   ds2.Tables(0).Rows(0)("og_codeScenario").ToString, _
                                                                                   ds2.Tables(0).Rows(0)("og_codeQuestion").ToString, _
                                                                                   ds2.Tables(0).Rows(0)("og_texte").ToString, _
                                                                                   ds2.Tables(0).Rows(0)("og_type").ToString, _
                                                                                   Nothing, Nothing, _
                                                                                   ds2.Tables(0).Rows(0)("og_typeInfo"), _
                                                                                   ds2.Tables(0).Rows(0)("og_resume").ToString, _
                                                                                   ds2.Tables(0).Rows(0)("og_codeFiches").ToString, _
                                                                                   ds2.Tables(0).Rows(0)("og_condition").ToString, _
                                                                                   ds2.Tables(0).Rows(0)("og_visibiliteFicheDordabexn"), _
                                                                                   ds2.Tables(0).Rows(0)("og_noteInterne").ToString, _
                                                                                   ds2.Tables(0).Rows(0)("og_codeSousScenario").ToString)
                        Else
                            ' The code is stored but no matching row was found, so the link is
                            ' left empty.
                            monObjetGraphique._objetPrecedent = Nothing
                        End If
                    End If

                    'objet suivant
                    If String.IsNullOrEmpty(dsObjets.Tables(0).Rows(Ind)("og_objetSuivant").ToString) Then
                        monObjetGraphique._objetSuivant = Nothing
                    Else
                        ' Same lookup as for the previous element, through og_objetSuivant and the
                        ' same scenario.
                        ds2 = SelectObjetGraphique(dsObjets.Tables(0).Rows(Ind)("og_objetSuivant"), dsObjets.Tables(0).Rows(Ind)("og_codeScenario").ToString, , , , , , , , Ds)
                        If Not ds2 Is Nothing _
                        AndAlso Not ds2.Tables(0) Is Nothing _
                        AndAlso ds2.Tables(0).Rows.Count > 0 Then
                            ' One-level copy as for the previous element: links are Nothing and
                            ' layout fields stay at zero.
                            monObjetGraphique._objetSuivant = New ObjetGraphique(ds2.Tables(0).Rows(0)("og_code"), _
                                          ds2.Tables(0).Rows(0)("og_codeScenario").ToString, _
                                          ds2.Tables(0).Rows(0)("og_codeQuestion").ToString, _
                                          ds2.Tables(0).Rows(0)("og_texte").ToString, _
                                          ds2.Tables(0).Rows(0)("og_type").ToString, _
                                          Nothing, _
                                          Nothing, _
                                          ds2.Tables(0).Rows(0)("og_typeInfo"), _
                                          ds2.Tables(0).Rows(0)("og_resume").ToString, _
                                          ds2.Tables(0).Rows(0)("og_codeFiches").ToString, _
                                          ds2.Tables(0).Rows(0)("og_condition").ToString, _
                                          ds2.Tables(0).Rows(0)("og_visibiliteFicheDordabexn"), _
                                          ds2.Tables(0).Rows(0)("og_noteInterne").ToString, _
                                          ds2.Tables(0).Rows(0)("og_codeSousScenario").ToString)
                        Else
                            monObjetGraphique._objetSuivant = Nothing
                        End If
                    End If

                    'type Info
                    monObjetGraphique._typeInfo = dsObjets.Tables(0).Rows(Ind)("og_typeInfo")

                    'texte résumé
                    monObjetGraphique._resume = dsObjets.Tables(0).Rows(Ind)("og_resume").ToString

                    'code fiches
                    monObjetGraphique._codeFiches = dsObjets.Tables(0).Rows(Ind)("og_codeFiches").ToString

                    'condition
                    monObjetGraphique._condition = dsObjets.Tables(0).Rows(Ind)("og_condition").ToString

                    'dordabexn visible ?
                    monObjetGraphique._visibiliteFicheDordabexn = dsObjets.Tables(0).Rows(Ind)("og_visibiliteFicheDordabexn")

                    'note interne
                    monObjetGraphique._noteInterne = dsObjets.Tables(0).Rows(Ind)("og_noteInterne").ToString

                    'code sous scénario
                    monObjetGraphique._codeSousScenario = dsObjets.Tables(0).Rows(Ind)("og_codeSousScenario").ToString

                    ' Null coordinates leave the constructor's 0. Insert will then leave the
                    ' position columns out again when the element is saved.
                    If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("og_poshorizontal")) Then
                        monObjetGraphique._x = CType(dsObjets.Tables(0).Rows(Ind)("og_poshorizontal"), Integer)
                    End If
                    If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("og_posvertical")) Then
                        monObjetGraphique._y = CType(dsObjets.Tables(0).Rows(Ind)("og_posvertical"), Integer)
                    End If

                    ' Null sizes keep 0, the value Insert reads as "no size".
                    If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("og_sizeheight")) Then
                        monObjetGraphique.hauteur = CType(dsObjets.Tables(0).Rows(Ind)("og_sizeheight"), Integer)
                    End If
                    If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("og_sizewidth")) Then
                        monObjetGraphique.longueur = CType(dsObjets.Tables(0).Rows(Ind)("og_sizewidth"), Integer)
                    End If
                    ' The stored integer is cast straight to eCouleur, so 3 becomes Vert. A null
                    ' column keeps the 0 set by the constructor.
                    If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("og_couleur")) Then
                        monObjetGraphique._couleur = CType(dsObjets.Tables(0).Rows(Ind)("og_couleur"), eCouleur)
                    End If
                    ' Only the stored value is passed, as the first constructor argument, and
                    ' every other argument is left empty. The object carries nothing else about
                    ' the rubrique.
                    If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("og_conditionAffichage")) Then
                        monObjetGraphique.conditionAffichage = New DonneesRubriques(dsObjets.Tables(0).Rows(Ind)("og_conditionAffichage"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, False, Date.MinValue)
                    End If
                    If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("og_conditionValidation")) Then
                        monObjetGraphique.conditionValidation = New DonneesRubriques(dsObjets.Tables(0).Rows(Ind)("og_conditionValidation"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, False, Date.MinValue)
                    End If
                    'réponse par défaut de la question
                    If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("og_reponseParDefaut")) Then

                        ' CStr of the enum gives its number, so a column value of 2 selects
                        ' DonneesRubriques. Any other value, including null, builds
                        ' DonneesReferences and sets the type to Donnee.
                        If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("og_reponseParDefaut")) AndAlso dsObjets.Tables(0).Rows(Ind)("og_TypeReponseDefaut").ToString = CStr(eTypeReponseDefaut.Rubrique) Then
                            monObjetGraphique.ReponseParDefaut = New DonneesRubriques(dsObjets.Tables(0).Rows(Ind)("og_reponseParDefaut"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1, False, Date.MinValue)
                            monObjetGraphique.TypeReponseDefaut = eTypeReponseDefaut.Rubrique
                        Else
                            monObjetGraphique.ReponseParDefaut = New DonneesReferences(dsObjets.Tables(0).Rows(Ind)("og_reponseParDefaut"), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Date.MinValue)
                            monObjetGraphique.TypeReponseDefaut = eTypeReponseDefaut.Donnee
                        End If

                        ' The priority flag is read only when a default answer exists. Otherwise
                        ' it keeps the constructor's False.
                        If Not IsDBNull(dsObjets.Tables(0).Rows(Ind)("og_ReponseDefautPrioritaire")) Then
                            monObjetGraphique.ReponseDefautPrioritaire = dsObjets.Tables(0).Rows(Ind)("og_ReponseDefautPrioritaire")
                        End If
                    End If

                    listeObjetsGraphiques.Add(monObjetGraphique)
                Next
            End If
            ' The list keeps the database row order (the ORDER BY applies only for "Ecran").
            ' Callers wanting screen order can Sort it through CompareTo.
            Return (listeObjetsGraphiques)
        Catch ex As Exception
            ' Exception lors de la lecture des ObjetGraphiques
            LoggingManager.LogException(ex, "ObjetGraphique.ListeObjetGraphique", LoggingManager.eTypeLogApplication.Log_Seul)
            ' Any failure while building an object discards the whole result, not just the faulty
            ' row.
            Return New System.Collections.Generic.List(Of ObjetGraphique)
        End Try


    End Function

    ''' <summary>
    ''' The subquery collects every scenario that uses the question. The outer query returns each
    ''' scenario's own heading row: type 'Scenario', or the 'Libelle' row with og_code 1, where
    ''' og_codeScenario equals og_codeSousScenario.
    ''' </summary>
    Public Shared Function SelectScenariiOfQuestion(ByVal codeQuestion As String) As DataSet
        Dim requete = String.Empty
        Dim ds As DataSet = Nothing

        requete = "SELECT * FROM objGraphiques WHERE ((og_type = 'Scenario') OR (og_type = 'Libelle' AND og_code=1)) AND og_codeScenario = og_codeSousScenario AND og_codeScenario IN ("
        requete &= "SELECT DISTINCT og_codeScenario FROM ObjGraphiques WHERE og_codeQuestion = " & Communs.DoubleLesQuotes(codeQuestion)
        requete += ")"
        Try
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, ds, "ObjGraphiques", "", 30) Then
                Return ds
            Else
                ' A failed select gives an empty DataSet with no tables rather than Nothing.
                Return New DataSet
            End If
        Catch ex As Exception
            ' Exception lors de la lecture des ObjetGraphiques
            LoggingManager.LogException(ex, "ObjetGraphique.SelectScenariiOfQuestion : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function
    ''' <summary>
    ''' Combines the scenarios using the question with the DonneesRubriques rows that name it in
    ''' either field. Both halves cast their code to VARCHAR(20) and use the aliases code and
    ''' codeTorveren, so UNION ALL can stack them.
    ''' </summary>
    Public Shared Function SelectScenariiAndRubriquesOfQuestion(ByVal codeQuestion As String) As DataSet
        Dim sbRequete = New Text.StringBuilder()
        Dim ds As DataSet = Nothing

        sbRequete.AppendLine("SELECT convert(VARCHAR(20),og_codeScenario) as code, og_texte as codeTorveren FROM objGraphiques ")
        sbRequete.AppendLine(" WHERE ((og_type = 'Scenario') OR (og_type = 'Libelle' AND og_code=1))")
        sbRequete.AppendLine(" AND og_codeScenario = og_codeSousScenario ")
        sbRequete.AppendFormat(" AND og_codeScenario IN ( SELECT DISTINCT og_codeScenario FROM ObjGraphiques WHERE og_codeQuestion = {0} )", Communs.DoubleLesQuotes(codeQuestion)).AppendLine()
        ' UNION ALL keeps duplicates between the two halves. Only the rubrique half applies
        ' DISTINCT.
        sbRequete.AppendLine("UNION ALL")
        sbRequete.AppendLine("SELECT distinct convert(VARCHAR(20),dru_code) as code, dru_codeWelvovo as codeTorveren  FROM DonneesRubriques ")
        sbRequete.AppendLine("  where dru_typeRubrique = 1 ")
        ' The question may appear in the first or the second field pair. The outer parentheses
        ' keep the two alternatives together under the dru_typeRubrique test.
        sbRequete.AppendFormat(" AND ( ( dru_codeChp1 = {0} AND dru_typeChp1 = 1 ) ", Communs.DoubleLesQuotes(codeQuestion)).AppendLine()
        sbRequete.AppendFormat("  OR ( dru_codeChp2 = {0} AND dru_typeChp2 = 1 ) )", Communs.DoubleLesQuotes(codeQuestion)).AppendLine()

        Try
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(sbRequete.ToString(), ds, "ObjGraphiques", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ObjetGraphique.SelectScenariiAndRubriquesOfQuestion : " & sbRequete.ToString(), LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function


    ''' <summary>
    ''' Returns each scenario code once from ObjGraphiqueFiches, the table
    ''' DupliquerObjetsGraphiquesFiches copies. The result table is still named "ObjGraphiques".
    ''' </summary>
    Public Shared Function SelectScenariiOfFiche(ByVal codeFiche As String) As DataSet
        Dim requete = String.Empty
        Dim ds As DataSet = Nothing

        requete = "SELECT DISTINCT of_codeScenario FROM objGraphiqueFiches WHERE of_codeFiche = " & Communs.DoubleLesQuotes(codeFiche)
        Try
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, ds, "ObjGraphiques", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            ' Exception lors de la lecture des ObjetGraphiques
            LoggingManager.LogException(ex, "ObjetGraphique.SelectScenariiOfFiche : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    ''' <summary>
    ''' Renvoi la liste des question d'un scénario
    ''' </summary>
    Public Shared Function QuestionsOfScenario(ByVal moncodescenario As String) As DataSet
        Dim maRequete As String = String.Empty
        Dim ds As DataSet = Nothing
        ' Rows with a null or empty og_codeQuestion are excluded before the IN list is built.
        maRequete = "SELECT * FROM questions WHERE qu_code IN ( select distinct og_codeQuestion FROM ObjGraphiques WHERE og_codeScenario='" & Replace(moncodescenario, "'", "''") & "' and og_codeQuestion is not null and og_codequestion <> '')"
        Try
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(maRequete, ds, "ObjGraphiques", "", 30) Then
                Return ds
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Exception lors de la lecture des ObjetGraphiques
            LoggingManager.LogException(ex, "ObjetGraphique.QuestionsOfScenario : " & maRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sets both sort keys at once. Insert writes the pair only when both are non-zero.
    ''' </summary>
    Public Sub setPosition(ByVal posx As Integer, ByVal posy As Integer)
        _x = posx
        _y = posy
    End Sub

    ''' <summary>
    ''' og_codeSousScenario is matched with LIKE, so wildcards in the argument widen the search.
    ''' Only the first result table is returned, or Nothing on any failure.
    ''' </summary>
    Public Shared Function SelectScenariiOfRecherche(ByVal codesousscénario As String) As DataTable
        ' Permet de rechercher les critères de recherche afin de savoir quelle Action effectuer.
        Dim ds As New DataSet
        Dim maRequete As String

        maRequete = "SELECT * FROM objGraphiques WHERE og_codeSousScenario like " & Communs.DoubleLesQuotes(codesousscénario)
        maRequete += "and og_type = 'recherche'"

        Try
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(maRequete, ds, "ObjGraphiques", "", 30) Then
                If ds.Tables.Count <> 0 Then
                    Return ds.Tables(0)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Exception lors de la lecture des ObjetGraphiques
            LoggingManager.LogException(ex, "ObjetGraphique.SelectScenariiOfRecherche : " & maRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function
#End Region

#Region "Duplication des objets graphiques d'un scénario vers un autre"

    ''' <summary>
    ''' Copies every ObjGraphiques row of codeScenario under nouveauCodeScenario, keeping og_code,
    ''' so previous and next links stay valid inside the copy. It then repoints self-references,
    ''' copies fiches and list answers, and commits or rolls back the steps it opened.
    ''' </summary>
    Public Shared Function DupliquerObjetsGraphiques(ByVal codeScenario As String, ByVal nouveauCodeScenario As String, ByVal nouveauLibelleScenario As String) As Boolean
        Dim MaRequete As New System.Text.StringBuilder
        Dim ok As Boolean
        Dim commencerTransaction As Boolean = False

        MaRequete.Append("INSERT INTO ObjGraphiques ")
        MaRequete.Append("([og_code]")
        MaRequete.Append(",[og_codeScenario]")
        MaRequete.Append(",[og_codeQuestion]")
        MaRequete.Append(",[og_texte]")
        MaRequete.Append(",[og_type]")
        MaRequete.Append(",[og_objetPrecedent]")
        MaRequete.Append(",[og_objetSuivant]")
        MaRequete.Append(",[og_typeInfo]")
        MaRequete.Append(",[og_resume]")
        MaRequete.Append(",[og_codeFiches]")
        MaRequete.Append(",[og_condition]")
        MaRequete.Append(",[og_visibiliteFicheDordabexn]")
        MaRequete.Append(",[og_noteInterne]")
        MaRequete.Append(",[og_codeSousScenario]")
        MaRequete.Append(",[og_posvertical]")
        MaRequete.Append(",[og_poshorizontal]")
        MaRequete.Append(",[og_sizeheight]")
        MaRequete.Append(",[og_sizewidth]")
        MaRequete.Append(",[og_conditionAffichage]")
        MaRequete.Append(",[og_conditionValidation]")
        MaRequete.Append(",[og_couleur]")
        MaRequete.Append(",[og_reponseParDefaut]")
        MaRequete.Append(",[og_TypeReponseDefaut]")
        MaRequete.Append(",[og_ReponseDefautPrioritaire])")

        MaRequete.Append(" SELECT [og_code]")
        ' The new scenario code replaces og_codeScenario. Every other column, og_codeSousScenario
        ' included, is copied unchanged and adjusted by the UPDATE steps below.
        MaRequete.AppendFormat(",'{0}'", Replace(nouveauCodeScenario, "'", "''"))
        MaRequete.Append(",[og_codeQuestion]")
        MaRequete.Append(",[og_texte]")
        MaRequete.Append(",[og_type]")
        MaRequete.Append(",[og_objetPrecedent]")
        MaRequete.Append(",[og_objetSuivant]")
        MaRequete.Append(",[og_typeInfo]")
        MaRequete.Append(",[og_resume]")
        MaRequete.Append(",[og_codeFiches]")
        MaRequete.Append(",[og_condition]")
        MaRequete.Append(",[og_visibiliteFicheDordabexn]")
        MaRequete.Append(",[og_noteInterne]")
        MaRequete.Append(",[og_codeSousScenario]")
        MaRequete.Append(",[og_posvertical]")
        MaRequete.Append(",[og_poshorizontal]")
        MaRequete.Append(",[og_sizeheight]")
        MaRequete.Append(",[og_sizewidth]")
        MaRequete.Append(",[og_conditionAffichage]")
        MaRequete.Append(",[og_conditionValidation]")
        MaRequete.Append(",[og_couleur]")
        MaRequete.Append(",[og_reponseParDefaut]")
        MaRequete.Append(",[og_TypeReponseDefaut]")
        MaRequete.Append(",[og_ReponseDefautPrioritaire]")
        MaRequete.Append(" FROM ObjGraphiques")
        MaRequete.AppendFormat(" WHERE og_codeScenario='{0}'", Replace(codeScenario, "'", "''"))

        'Ouvre une transaction
        If VariablesConstantesOnyx.ObjGestionBD.TransactionEnCours = False Then
            VariablesConstantesOnyx.ObjGestionBD.DebutTransaction()
            commencerTransaction = True
        End If

        ' A result of 0 or more counts as success, so a scenario with no rows still duplicates
        ' successfully.
        ok = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(MaRequete.ToString, "", 30, True) >= 0

        'Gère les objets sous scénarios
        If ok Then
            If Not String.IsNullOrEmpty(nouveauLibelleScenario) Then

                ' Rows of the copy that pointed to the old scenario now point to the new one and
                ' take the new label. Example: copying S1 to S2 labelled "X" turns (S2, sub S1)
                ' into (S2, sub S2, texte "X"), while links to other sub-scenarios stay unchanged.
                ok = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(String.Format("UPDATE ObjGraphiques SET og_codeSousScenario ='{1}', og_texte = '{2}' WHERE og_codeSousScenario ='{0}' and og_codeScenario ='{1}'", Replace(codeScenario, "'", "''"), Replace(nouveauCodeScenario, "'", "''"), Replace(nouveauLibelleScenario, "'", "''")), "", 30, True) >= 0
            End If
        End If

        If ok Then
            If String.IsNullOrEmpty(nouveauLibelleScenario) Then
                ' Without a new label, only the sub-scenario code is rewritten and the texts keep
                ' the copied values.
                ok = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(String.Format("UPDATE ObjGraphiques SET og_codeSousScenario ='{1}' WHERE og_codeSousScenario ='{0}' and og_codeScenario ='{1}'", Replace(codeScenario, "'", "''"), Replace(nouveauCodeScenario, "'", "''")), "", 30, True) >= 0
            End If
        End If

        ' AndAlso stops at the first failure, so list answers are copied only after the fiches
        ' succeeded.
        ok = ok AndAlso DupliquerObjetsGraphiquesFiches(codeScenario, nouveauCodeScenario) _
            AndAlso DupliquerObjetsGraphiquesReponseListes(codeScenario, nouveauCodeScenario)

        ' Valide la transaction
        If ok Then
            ' Commit only when the transaction was opened here. Otherwise the caller decides.
            If commencerTransaction Then
                VariablesConstantesOnyx.ObjGestionBD.ValideTransaction()
            End If
            Return True
        Else
            ' Rollback only when the transaction was opened here. Inside an outer transaction,
            ' only False reports the failure.
            If commencerTransaction Then
                VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
            End If
            Return False
        End If

    End Function

    ''' <summary>
    ''' Duplique les fiches associées aux objets graphiques d'un autre scénario
    ''' </summary>
    Private Shared Function DupliquerObjetsGraphiquesFiches(ByVal codeScenario As String, _
                                                          ByVal nouveauCodeScenario As String) As Boolean
        ' Copies the ObjGraphiqueFiches rows of the old scenario with the new scenario code.
        ' of_codeObjetGraphique is kept, matching the og_code values copied by
        ' DupliquerObjetsGraphiques.
        Dim MaRequete As New System.Text.StringBuilder
        Dim ok As Boolean


        MaRequete.Append("INSERT INTO ObjGraphiqueFiches ")
        MaRequete.Append("([of_codeObjetGraphique]")
        MaRequete.Append(",[of_codeScenario]")
        MaRequete.Append(",[of_codeFiche]")
        MaRequete.Append(",[of_typeFiche]")
        MaRequete.Append(",[of_typeIcone])")

        MaRequete.Append(" SELECT [of_codeObjetGraphique]")
        MaRequete.AppendFormat(",'{0}'", Replace(nouveauCodeScenario, "'", "''"))
        MaRequete.Append(",[of_codeFiche]")
        MaRequete.Append(",[of_typeFiche]")
        MaRequete.Append(",[of_typeIcone]")
        MaRequete.Append(" FROM ObjGraphiqueFiches")
        MaRequete.AppendFormat(" WHERE of_codeScenario='{0}'", Replace(codeScenario, "'", "''"))

        ' An empty source is not an error: 0 affected rows still counts as success.
        ok = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(MaRequete.ToString, "", 30, True) >= 0

        Return ok

    End Function

    ''' <summary>
    ''' Duplique les réponses de liste associées aux objets graphiques d'un autre scénario
    ''' </summary>
    Private Shared Function DupliquerObjetsGraphiquesReponseListes(ByVal codeScenario As String, _
                                                          ByVal nouveauCodeScenario As String) As Boolean
        ' Copies the per-answer display conditions of list questions under the new scenario.
        ' orl_codeObjGraphique is kept, so ListeObjetGraphique finds them again for the copied
        ' questions.
        Dim MaRequete As New System.Text.StringBuilder
        Dim ok As Boolean


        MaRequete.Append("INSERT INTO ObjGraphiquesReponseListes ")
        MaRequete.Append("([orl_codeObjGraphique]")
        MaRequete.Append(",[orl_codeScenario]")
        MaRequete.Append(",[orl_codeListe]")
        MaRequete.Append(",[orl_codeReponseListe]")
        MaRequete.Append(",[orl_conditionAffichage])")

        MaRequete.Append(" SELECT [orl_codeObjGraphique]")
        MaRequete.AppendFormat(",'{0}'", Replace(nouveauCodeScenario, "'", "''"))
        MaRequete.Append(",[orl_codeListe]")
        MaRequete.Append(",[orl_codeReponseListe]")
        MaRequete.Append(",[orl_conditionAffichage]")
        MaRequete.Append(" FROM ObjGraphiquesReponseListes")
        MaRequete.AppendFormat(" WHERE orl_codeScenario='{0}'", Replace(codeScenario, "'", "''"))

        ' Success means a result of 0 or more, the same test as the other duplication steps.
        ok = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(MaRequete.ToString, "", 30, True) >= 0

        Return ok

    End Function
#End Region

End Class
