' Represents one user row of the Utilisateurs table, with its licence flags, licence dates and
' report formatting, and moves it to and from the database through a GestionBD connection. Insert
' and Update first fold the thirty usable and eleven generator flags into semicolon strings, then
' build one SQL statement by concatenation. ListeUtilisateur goes the other way: it splits those
' strings back into flags while it turns each row from SelectUtilisateur into an object. Delete
' removes a user's ClientsUtilisateurs links and then its row inside one transaction. Instance
' methods share the Bdd connection chosen at construction, and Option Compare Text makes string
' comparisons case-insensitive.
Option Compare Text

Imports ZendaTro.Welvovo.Core

''' <summary>
''' A plain data holder plus persistence. Every instance method goes through the Bdd property, so a
''' connection must be in place before Insert, Update, Delete or EnCharge is called. The constructor
''' picks one, using the argument or else DorvoTor.ObjGestionBDClient. The shared methods take an
''' optional connection instead and apply the same fallback themselves.
''' </summary>
Public Class Utilisateur

    Implements ICloneable

#Region "Déclaration des variables"

    ''' <summary>
    ''' Acts as the row key. Update and Delete put it in their WHERE clause, and EnCharge matches it
    ''' against cu_loginUtilisateur. Assigning a different Login before Update therefore aims the
    ''' statement at another row rather than renaming this one, because ut_login is never in the SET
    ''' list.
    ''' </summary>
    Private _login As String
    Private _nom As String
    Private _prenom As String
    ''' <summary>
    ''' Capped at 20 characters by the Mdp setter and written as text into ut_mdp by both Insert and
    ''' Update. It is also one of the four columns SelectUtilisateurWeb returns.
    ''' </summary>
    Private _mdp As String
    Private _cabinet As String
    Private _logo As String
    Private _signature As String
    ''' <summary>
    ''' Written as CInt of the enum into ut_roleParDefaut and read back with CType. The full
    ''' constructor defaults it to Collaborateur, while the parameterless constructor passes Inconnu
    ''' explicitly. Objects built by ListeUtilisateur therefore keep Inconnu when the column is
    ''' NULL.
    ''' </summary>
    Private _roleParDefaut As DorvoTor.eRole
    ''' <summary>
    ''' Filled only by ListeUtilisateur from ut_dateCreation. Insert does not write this field; it
    ''' writes the current time into the creation column, so a value set here before Insert is not
    ''' what ends up stored.
    ''' </summary>
    Private _dateCreation As DateTime
    Private _utilisateurCreation As String
    ''' <summary>
    ''' Read from ut_dateModif by ListeUtilisateur. Both Insert and Update write the current time
    ''' into that column instead of this field.
    ''' </summary>
    Private _dateModification As DateTime
    Private _utilisateurModification As String
    ''' <summary>
    ''' True marks a cancelled user. SelectUtilisateur, SelectUtilisateurWeb and
    ''' RenvoiLicencesUtilisees leave such rows out by default, and they treat a NULL ut_annulation
    ''' the same as False.
    ''' </summary>
    Private _annulation As Boolean

    ''' <summary>
    ''' Stored as the numeric enum value in ut_typeConnexion, where Espace is 1 and LDAP is 2. Both
    ''' constructors set it, so it never keeps the unnamed default 0 on a freshly built object.
    ''' </summary>
    Private _typeConnexion As eTypeConnexion
    ''' <summary>
    ''' The connection used for every SQL statement this instance runs. Clone copies only this
    ''' reference, so a clone and its original talk through the same GestionBD object.
    ''' </summary>
    Private _bdd As GestionBD

    'Logiciels utilisables
    Private _logiciel01 As Boolean
    ''' <summary>
    ''' Together with _logiciel01 these thirty flags are the source of ut_licences on write. Insert
    ''' and Update rebuild _licences from them so that token N holds flag N. On read,
    ''' ListeUtilisateur sets them from the same positions.
    ''' </summary>
    Private _logiciel02 As Boolean
    Private _logiciel03 As Boolean
    Private _logiciel04 As Boolean
    Private _logiciel05 As Boolean
    Private _logiciel06 As Boolean
    Private _logiciel07 As Boolean
    Private _logiciel08 As Boolean
    Private _logiciel09 As Boolean
    Private _logiciel10 As Boolean
    Private _logiciel11 As Boolean
    Private _logiciel12 As Boolean
    Private _logiciel13 As Boolean
    Private _logiciel14 As Boolean
    Private _logiciel15 As Boolean
    Private _logiciel16 As Boolean
    Private _logiciel17 As Boolean
    Private _logiciel18 As Boolean
    Private _logiciel19 As Boolean
    Private _logiciel20 As Boolean
    Private _logiciel21 As Boolean
    Private _logiciel22 As Boolean
    Private _logiciel23 As Boolean
    Private _logiciel24 As Boolean
    Private _logiciel25 As Boolean
    Private _logiciel26 As Boolean
    Private _logiciel27 As Boolean
    Private _logiciel28 As Boolean
    Private _logiciel29 As Boolean
    Private _logiciel30 As Boolean

    'Logiciels générables
    Private _logiciel01Gene As Boolean
    ''' <summary>
    ''' Together with _logiciel01Gene these eleven flags feed ut_licenceGenerateur in the same
    ''' positional way as the usable flags. Token 1 is generator flag 1, up to token 11.
    ''' </summary>
    Private _logiciel02Gene As Boolean
    Private _logiciel03Gene As Boolean
    Private _logiciel04Gene As Boolean
    Private _logiciel05Gene As Boolean
    Private _logiciel06Gene As Boolean
    Private _logiciel07Gene As Boolean
    Private _logiciel08Gene As Boolean
    Private _logiciel09Gene As Boolean
    Private _logiciel10Gene As Boolean
    Private _logiciel11Gene As Boolean

    ''' <summary>
    ''' Semicolon text with one digit per usable flag and a trailing separator, such as 1;0;1; and
    ''' so on. Insert and Update overwrite it from the flags before saving. Assigning Licences on
    ''' its own therefore never changes what gets stored.
    ''' </summary>
    Private _licences As String
    ''' <summary>
    ''' Shared by the two writers and by all three parsers. If it changed, stored text such as
    ''' 1;0;1; would no longer split, and CType of the whole string to Boolean would throw. Inside
    ''' ListeUtilisateur that empties the whole result.
    ''' </summary>
    Private Shared _separ As String = ";"
    ''' <summary>
    ''' Eleven generator tokens with trailing separators, which makes exactly 22 characters when
    ''' rebuilt by Insert or Update, for example 1;1;0;0;0;0;0;0;0;0;1; for flags 1, 2 and 11.
    ''' </summary>
    Private _licencesGenerateur As String
    ''' <summary>
    ''' Per-slot dates whose numbering matches the usable flags. Update writes all thirty from these
    ''' fields. Insert writes FormatDate(Nothing, LES_DEUX) into every date column instead.
    ''' ListeUtilisateur sets each one only when its column is not NULL.
    ''' </summary>
    Private _dateLogiciel01 As DateTime
    Private _dateLogiciel02 As DateTime
    Private _dateLogiciel03 As DateTime
    Private _dateLogiciel04 As DateTime
    Private _dateLogiciel05 As DateTime
    Private _dateLogiciel06 As DateTime
    Private _dateLogiciel07 As DateTime
    Private _dateLogiciel08 As DateTime
    Private _dateLogiciel09 As DateTime
    Private _dateLogiciel10 As DateTime
    Private _dateLogiciel11 As DateTime
    Private _dateLogiciel12 As DateTime
    Private _dateLogiciel13 As DateTime
    Private _dateLogiciel14 As DateTime
    Private _dateLogiciel15 As DateTime
    Private _dateLogiciel16 As DateTime
    Private _dateLogiciel17 As DateTime
    Private _dateLogiciel18 As DateTime
    Private _dateLogiciel19 As DateTime
    Private _dateLogiciel20 As DateTime
    Private _dateLogiciel21 As DateTime
    Private _dateLogiciel22 As DateTime
    Private _dateLogiciel23 As DateTime
    Private _dateLogiciel24 As DateTime
    Private _dateLogiciel25 As DateTime
    Private _dateLogiciel26 As DateTime
    Private _dateLogiciel27 As DateTime
    Private _dateLogiciel28 As DateTime
    Private _dateLogiciel29 As DateTime
    Private _dateLogiciel30 As DateTime

    ''' <summary>
    ''' Written by Update into ut_dateEspace. Insert fills that column with FormatDate(Nothing,
    ''' LES_DEUX) instead of this value.
    ''' </summary>
    Private _dateEspace As DateTime
    ''' <summary>
    ''' The constructor assigns this and _loginWindows directly rather than through their
    ''' properties. A value passed in there is kept untrimmed and uncapped, and Nothing stays
    ''' Nothing. ListeUtilisateur later goes through the setters, which trim to 50 characters.
    ''' </summary>
    Private _nomPoste As String
    Private _loginWindows As String

    ''' <summary>
    ''' Forced to False at the end of the full constructor. None of the database methods here read
    ''' or write it.
    ''' </summary>
    Private _admin As Boolean
    ''' <summary>
    ''' Not part of any SQL statement built in this class, so it survives only in memory, and in
    ''' clones made by Clone.
    ''' </summary>
    Private _onyx As Boolean

    ''' <summary>
    ''' The report customisation values below have plain setters with no trimming, no length cap and
    ''' no Nothing replacement. ListeUtilisateur overwrites them only when the matching column holds
    ''' a usable value; otherwise the constructor defaults remain.
    ''' </summary>
    Private _imageLogoRapport As String
    Private _imagebandeauRapport As String
    Private _imageFondRapport As String
    Private _titre1Police As String
    Private _titre1Taille As Integer
    ''' <summary>
    ''' Each of the four colours is persisted as the Int32 from ToArgb and rebuilt with
    ''' Color.FromArgb. Opaque red, for example, is stored as -65536. A default Color stores 0,
    ''' which reads back as an ARGB value of 0 rather than as Color.Empty.
    ''' </summary>
    Private _titre1Couleur As Color
    Private _titre1Gras As Boolean
    Private _titre1Italique As Boolean
    Private _titre1Souligne As Boolean
    Private _titre2Police As String
    Private _titre2Taille As Integer
    Private _titre2Couleur As Color
    Private _titre2Gras As Boolean
    Private _titre2Italique As Boolean
    Private _titre2Souligne As Boolean
    Private _texte1Police As String
    Private _texte1Taille As Integer
    Private _texte1Couleur As Color
    Private _texte1Gras As Boolean
    Private _texte1Italique As Boolean
    Private _texte1Souligne As Boolean
    Private _texte2Police As String
    Private _texte2Taille As Integer
    Private _texte2Couleur As Color
    Private _texte2Gras As Boolean
    Private _texte2Italique As Boolean
    Private _texte2Souligne As Boolean

    ''' <summary>
    ''' When the stored value is not numeric, ListeUtilisateur sets this and the two page-number
    ''' flags explicitly to False instead of leaving them untouched.
    ''' </summary>
    Private _personnalisationRapportActive As Boolean
    Private _texteEntete As String
    Private _numeroPageDansEntete As Boolean
    Private _textePied As String
    Private _numeroPageDansPied As Boolean

#End Region


#Region "Properties"

    ''' <summary>
    ''' Every capped string property follows this pattern. Nothing becomes String.Empty, and the
    ''' trimmed text is kept if it fits, otherwise cut to the cap. For example, a login of 26
    ''' letters padded with spaces is trimmed to 26 characters and then cut to its first 20.
    ''' </summary>
    Public Property Login As String
        Get
            Return _login
        End Get
        Set(value As String)
            ' After any assignment the getter returns an empty string rather than Nothing, which
            ' lets callers use .Trim or .Length on it freely.
            If value Is Nothing Then
                _login = String.Empty
            ElseIf value.Trim.Length <= 20 Then
                _login = value.Trim()
            Else
                _login = value.Trim().Substring(0, 20)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capped at 50 characters. ListeUtilisateur matches this column with a substring LIKE when a
    ''' nom filter is given.
    ''' </summary>
    Public Property Nom As String
        Get
            Return _nom
        End Get
        Set(value As String)
            If value Is Nothing Then
                _nom = String.Empty
            ElseIf value.Trim.Length <= 50 Then
                _nom = value.Trim()
            Else
                _nom = value.Trim().Substring(0, 50)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capped at 50 characters, with the same Nothing, trim and truncate rules as Login.
    ''' </summary>
    Public Property Prenom As String
        Get
            Return _prenom
        End Get
        Set(value As String)
            If value Is Nothing Then
                _prenom = String.Empty
            ElseIf value.Trim.Length <= 50 Then
                _prenom = value.Trim()
            Else
                _prenom = value.Trim().Substring(0, 50)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capped at 20 characters after trimming, so leading or trailing spaces typed into a password
    ''' are never stored.
    ''' </summary>
    Public Property Mdp As String
        Get
            Return _mdp
        End Get
        Set(value As String)
            If value Is Nothing Then
                _mdp = String.Empty
            ElseIf value.Trim.Length <= 20 Then
                _mdp = value.Trim()
            Else
                _mdp = value.Trim().Substring(0, 20)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capped at 100 characters. The shared selects match it with a substring LIKE when a cabinet
    ''' filter is given.
    ''' </summary>
    Public Property Cabinet As String
        Get
            Return _cabinet
        End Get
        Set(value As String)
            If value Is Nothing Then
                _cabinet = String.Empty
            ElseIf value.Trim.Length <= 100 Then
                _cabinet = value.Trim()
            Else
                _cabinet = value.Trim().Substring(0, 100)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capped at 200 characters, the widest cap in this class, and shared with Signature.
    ''' </summary>
    Public Property Logo As String
        Get
            Return _logo
        End Get
        Set(value As String)
            If value Is Nothing Then
                _logo = String.Empty
            ElseIf value.Trim.Length <= 200 Then
                _logo = value.Trim()
            Else
                _logo = value.Trim().Substring(0, 200)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capped at 200 characters, with the same Nothing, trim and truncate rules as Login.
    ''' </summary>
    Public Property Signature As String
        Get
            Return _signature
        End Get
        Set(value As String)
            If value Is Nothing Then
                _signature = String.Empty
            ElseIf value.Trim.Length <= 200 Then
                _signature = value.Trim()
            Else
                _signature = value.Trim().Substring(0, 200)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A plain pass-through with no validation. Any integer read from ut_roleParDefaut is accepted
    ''' through CType, even one that matches no named eRole member.
    ''' </summary>
    Public Property RoleParDefaut As DorvoTor.eRole
        Get
            Return _roleParDefaut
        End Get
        Set(value As DorvoTor.eRole)
            _roleParDefaut = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored field unchanged.
    ''' </summary>
    Public Property DateCreation As DateTime
        Get
            Dim lDtReturnValue As DateTime
            Dim lTicks As Long = _dateCreation.Ticks
            lDtReturnValue = _dateCreation
            Return lDtReturnValue
        End Get
        Set(value As DateTime)
            ' Nothing passed from the parameterless constructor arrives here as DateTime.MinValue
            ' and leaves the field at the default DateTime value.
            If value <> DateTime.MinValue Then
                _dateCreation = value
            Else
                _dateCreation = New DateTime
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capped at 20 characters. Insert writes it into ut_utilCreation, and Update never touches
    ''' that column.
    ''' </summary>
    Public Property UtilisateurCreation As String
        Get
            Return _utilisateurCreation
        End Get
        Set(value As String)
            If value Is Nothing Then
                _utilisateurCreation = String.Empty
            ElseIf value.Trim.Length <= 20 Then
                _utilisateurCreation = value.Trim()
            Else
                _utilisateurCreation = value.Trim().Substring(0, 20)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same handling as DateCreation. A default input leaves the field at the default DateTime.
    ''' </summary>
    Public Property DateModification As DateTime
        Get
            Dim lDtReturnValue As DateTime
            Dim lTicks As Long = _dateModification.Ticks
            lDtReturnValue = _dateModification
            Return lDtReturnValue
        End Get
        Set(value As DateTime)
            If value <> DateTime.MinValue Then
                _dateModification = value
            Else
                _dateModification = New DateTime
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capped at 20 characters. Both Insert and Update write it into ut_utilModif, so it should be
    ''' set to the acting user before either call.
    ''' </summary>
    Public Property UtilisateurModification As String
        Get
            Return _utilisateurModification
        End Get
        Set(value As String)
            If value Is Nothing Then
                _utilisateurModification = String.Empty
            ElseIf value.Trim.Length <= 20 Then
                _utilisateurModification = value.Trim()
            Else
                _utilisateurModification = value.Trim().Substring(0, 20)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Storing text here does not update the Logiciel flags. Only ListeUtilisateur parses the text
    ''' into them, right after assigning it through this setter, where the 100-character cap still
    ''' covers the 60 characters a full string needs.
    ''' </summary>
    Public Property Licences As String
        Get
            Return _licences
        End Get
        Set(value As String)
            If value Is Nothing Then
                _licences = String.Empty
            ElseIf value.Trim.Length <= 100 Then
                _licences = value.Trim()
            Else
                _licences = value.Trim().Substring(0, 100)
            End If
        End Set
    End Property

    ''' <summary>
    ''' As with Licences, assigning this does not touch the Gene flags. Insert and Update rebuild
    ''' the field from the flags before writing it.
    ''' </summary>
    Public Property LicencesGenerateur As String
        Get
            Return _licencesGenerateur
        End Get
        Set(value As String)
            If value Is Nothing Then
                _licencesGenerateur = String.Empty
            ElseIf value.Trim.Length <= 100 Then
                _licencesGenerateur = value.Trim()
            Else
                _licencesGenerateur = value.Trim().Substring(0, 100)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Can be replaced after construction. ListeUtilisateur does so for every object it builds when
    ''' a connection was passed in, so later Update or Delete calls on those objects use the same
    ''' database the rows came from.
    ''' </summary>
    Public Property Bdd As GestionBD
        Get
            Return _bdd
        End Get
        Set(value As GestionBD)
            _bdd = value
        End Set
    End Property

    ''' <summary>
    ''' Read by ListeUtilisateur through an implicit conversion of the column value. A NULL column
    ''' leaves it False.
    ''' </summary>
    Public Property Annulation As Boolean
        Get
            Return _annulation
        End Get
        Set(value As Boolean)
            _annulation = value
        End Set
    End Property

    ''' <summary>
    ''' Not loaded by ListeUtilisateur, so objects built from the database always report False here.
    ''' </summary>
    Public Property Admin As Boolean
        Get
            Return _admin
        End Get
        Set(value As Boolean)
            _admin = value
        End Set
    End Property

    Public Property Onyx As Boolean
        Get
            Return _onyx
        End Get
        Set(value As Boolean)
            _onyx = value
        End Set
    End Property

    ''' <summary>
    ''' Capped at 50 characters when assigned through this property. The constructor bypasses it, as
    ''' noted on the field.
    ''' </summary>
    Public Property NomPoste As String
        Get
            Return _nomPoste
        End Get
        Set(value As String)
            If value Is Nothing Then
                _nomPoste = String.Empty
            ElseIf value.Trim.Length <= 50 Then
                _nomPoste = value.Trim()
            Else
                _nomPoste = value.Trim().Substring(0, 50)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Capped at 50 characters when assigned through this property. The constructor bypasses it as
    ''' well.
    ''' </summary>
    Public Property LoginWindows As String
        Get
            Return _loginWindows
        End Get
        Set(value As String)
            If value Is Nothing Then
                _loginWindows = String.Empty
            ElseIf value.Trim.Length <= 50 Then
                _loginWindows = value.Trim()
            Else
                _loginWindows = value.Trim().Substring(0, 50)
            End If
        End Set
    End Property

    ''' <summary>
    ''' ListeUtilisateur casts the stored number back with CType, and the shared selects do not
    ''' filter on it.
    ''' </summary>
    Public Property typeConnexion As eTypeConnexion
        Get
            Return _typeConnexion
        End Get
        Set(value As eTypeConnexion)
            _typeConnexion = value
        End Set
    End Property

    ''' <summary>
    ''' Generator flag 1 is the first token of ut_licenceGenerateur. The same position rule holds
    ''' for each Gene property up to Logiciel11Gene.
    ''' </summary>
    Public Property Logiciel01Gene As Boolean
        Get
            Return _logiciel01Gene
        End Get
        Set(value As Boolean)
            _logiciel01Gene = value
        End Set
    End Property

    Public Property Logiciel02Gene As Boolean
        Get
            Return _logiciel02Gene
        End Get
        Set(value As Boolean)
            _logiciel02Gene = value
        End Set
    End Property

    Public Property Logiciel03Gene As Boolean
        Get
            Return _logiciel03Gene
        End Get
        Set(value As Boolean)
            _logiciel03Gene = value
        End Set
    End Property

    Public Property Logiciel04Gene As Boolean
        Get
            Return _logiciel04Gene
        End Get
        Set(value As Boolean)
            _logiciel04Gene = value
        End Set
    End Property

    Public Property Logiciel05Gene As Boolean
        Get
            Return _logiciel05Gene
        End Get
        Set(value As Boolean)
            _logiciel05Gene = value
        End Set
    End Property

    Public Property Logiciel06Gene As Boolean
        Get
            Return _logiciel06Gene
        End Get
        Set(value As Boolean)
            _logiciel06Gene = value
        End Set
    End Property

    Public Property Logiciel07Gene As Boolean
        Get
            Return _logiciel07Gene
        End Get
        Set(value As Boolean)
            _logiciel07Gene = value
        End Set
    End Property

    Public Property Logiciel08Gene As Boolean
        Get
            Return _logiciel08Gene
        End Get
        Set(value As Boolean)
            _logiciel08Gene = value
        End Set
    End Property

    Public Property Logiciel09Gene As Boolean
        Get
            Return _logiciel09Gene
        End Get
        Set(value As Boolean)
            _logiciel09Gene = value
        End Set
    End Property

    Public Property Logiciel10Gene As Boolean
        Get
            Return _logiciel10Gene
        End Get
        Set(value As Boolean)
            _logiciel10Gene = value
        End Set
    End Property

    Public Property Logiciel11Gene As Boolean
        Get
            Return _logiciel11Gene
        End Get
        Set(value As Boolean)
            _logiciel11Gene = value
        End Set
    End Property

    ''' <summary>
    ''' Usable flag 1 is the first token of ut_licences and is counted in element 0 of the list
    ''' returned by RenvoiLicencesUtilisees. The same offset-by-one mapping holds for each Logiciel
    ''' property up to Logiciel30.
    ''' </summary>
    Public Property Logiciel01 As Boolean
        Get
            Return _logiciel01
        End Get
        Set(value As Boolean)
            _logiciel01 = value
        End Set
    End Property

    Public Property Logiciel02 As Boolean
        Get
            Return _logiciel02
        End Get
        Set(value As Boolean)
            _logiciel02 = value
        End Set
    End Property

    Public Property Logiciel03 As Boolean
        Get
            Return _logiciel03
        End Get
        Set(value As Boolean)
            _logiciel03 = value
        End Set
    End Property

    Public Property Logiciel04 As Boolean
        Get
            Return _logiciel04
        End Get
        Set(value As Boolean)
            _logiciel04 = value
        End Set
    End Property

    Public Property Logiciel05 As Boolean
        Get
            Return _logiciel05
        End Get
        Set(value As Boolean)
            _logiciel05 = value
        End Set
    End Property

    Public Property Logiciel06 As Boolean
        Get
            Return _logiciel06
        End Get
        Set(value As Boolean)
            _logiciel06 = value
        End Set
    End Property

    Public Property Logiciel07 As Boolean
        Get
            Return _logiciel07
        End Get
        Set(value As Boolean)
            _logiciel07 = value
        End Set
    End Property

    Public Property Logiciel08 As Boolean
        Get
            Return _logiciel08
        End Get
        Set(value As Boolean)
            _logiciel08 = value
        End Set
    End Property

    Public Property Logiciel09 As Boolean
        Get
            Return _logiciel09
        End Get
        Set(value As Boolean)
            _logiciel09 = value
        End Set
    End Property

    Public Property Logiciel10 As Boolean
        Get
            Return _logiciel10
        End Get
        Set(value As Boolean)
            _logiciel10 = value
        End Set
    End Property

    Public Property Logiciel11 As Boolean
        Get
            Return _logiciel11
        End Get
        Set(value As Boolean)
            _logiciel11 = value
        End Set
    End Property

    Public Property Logiciel12 As Boolean
        Get
            Return _logiciel12
        End Get
        Set(value As Boolean)
            _logiciel12 = value
        End Set
    End Property

    Public Property Logiciel13 As Boolean
        Get
            Return _logiciel13
        End Get
        Set(value As Boolean)
            _logiciel13 = value
        End Set
    End Property

    Public Property Logiciel14 As Boolean
        Get
            Return _logiciel14
        End Get
        Set(value As Boolean)
            _logiciel14 = value
        End Set
    End Property

    Public Property Logiciel15 As Boolean
        Get
            Return _logiciel15
        End Get
        Set(value As Boolean)
            _logiciel15 = value
        End Set
    End Property

    Public Property Logiciel16 As Boolean
        Get
            Return _logiciel16
        End Get
        Set(value As Boolean)
            _logiciel16 = value
        End Set
    End Property

    Public Property Logiciel17 As Boolean
        Get
            Return _logiciel17
        End Get
        Set(value As Boolean)
            _logiciel17 = value
        End Set
    End Property

    Public Property Logiciel18 As Boolean
        Get
            Return _logiciel18
        End Get
        Set(value As Boolean)
            _logiciel18 = value
        End Set
    End Property

    Public Property Logiciel19 As Boolean
        Get
            Return _logiciel19
        End Get
        Set(value As Boolean)
            _logiciel19 = value
        End Set
    End Property

    Public Property Logiciel20 As Boolean
        Get
            Return _logiciel20
        End Get
        Set(value As Boolean)
            _logiciel20 = value
        End Set
    End Property

    Public Property Logiciel21 As Boolean
        Get
            Return _logiciel21
        End Get
        Set(value As Boolean)
            _logiciel21 = value
        End Set
    End Property

    Public Property Logiciel22 As Boolean
        Get
            Return _logiciel22
        End Get
        Set(value As Boolean)
            _logiciel22 = value
        End Set
    End Property

    Public Property Logiciel23 As Boolean
        Get
            Return _logiciel23
        End Get
        Set(value As Boolean)
            _logiciel23 = value
        End Set
    End Property

    Public Property Logiciel24 As Boolean
        Get
            Return _logiciel24
        End Get
        Set(value As Boolean)
            _logiciel24 = value
        End Set
    End Property

    Public Property Logiciel25 As Boolean
        Get
            Return _logiciel25
        End Get
        Set(value As Boolean)
            _logiciel25 = value
        End Set
    End Property

    Public Property Logiciel26 As Boolean
        Get
            Return _logiciel26
        End Get
        Set(value As Boolean)
            _logiciel26 = value
        End Set
    End Property

    Public Property Logiciel27 As Boolean
        Get
            Return _logiciel27
        End Get
        Set(value As Boolean)
            _logiciel27 = value
        End Set
    End Property

    Public Property Logiciel28 As Boolean
        Get
            Return _logiciel28
        End Get
        Set(value As Boolean)
            _logiciel28 = value
        End Set
    End Property

    Public Property Logiciel29 As Boolean
        Get
            Return _logiciel29
        End Get
        Set(value As Boolean)
            _logiciel29 = value
        End Set
    End Property

    Public Property Logiciel30 As Boolean
        Get
            Return _logiciel30
        End Get
        Set(value As Boolean)
            _logiciel30 = value
        End Set
    End Property

    ''' <summary>
    ''' Stored into ut_dateEspace only by Update. ListeUtilisateur loads it when the column is not
    ''' NULL.
    ''' </summary>
    Public Property DateEspace As DateTime
        Get
            Return _dateEspace
        End Get
        Set(value As DateTime)
            _dateEspace = value
        End Set
    End Property

    ''' <summary>
    ''' Update writes this into ut_dateLogiciel01. ListeUtilisateur reads it back only when that
    ''' column is not NULL, and the same holds for each DateLogiciel property up to 30.
    ''' </summary>
    Public Property DateLogiciel01 As DateTime
        Get
            Return _dateLogiciel01
        End Get
        Set(value As DateTime)
            _dateLogiciel01 = value
        End Set
    End Property

    Public Property DateLogiciel02 As DateTime
        Get
            Return _dateLogiciel02
        End Get
        Set(value As DateTime)
            _dateLogiciel02 = value
        End Set
    End Property

    Public Property DateLogiciel03 As DateTime
        Get
            Return _dateLogiciel03
        End Get
        Set(value As DateTime)
            _dateLogiciel03 = value
        End Set
    End Property

    Public Property DateLogiciel04 As DateTime
        Get
            Return _dateLogiciel04
        End Get
        Set(value As DateTime)
            _dateLogiciel04 = value
        End Set
    End Property

    Public Property DateLogiciel05 As DateTime
        Get
            Return _dateLogiciel05
        End Get
        Set(value As DateTime)
            _dateLogiciel05 = value
        End Set
    End Property

    Public Property DateLogiciel06 As DateTime
        Get
            Return _dateLogiciel06
        End Get
        Set(value As DateTime)
            _dateLogiciel06 = value
        End Set
    End Property

    Public Property DateLogiciel07 As DateTime
        Get
            Return _dateLogiciel07
        End Get
        Set(value As DateTime)
            _dateLogiciel07 = value
        End Set
    End Property

    Public Property DateLogiciel08 As DateTime
        Get
            Return _dateLogiciel08
        End Get
        Set(value As DateTime)
            _dateLogiciel08 = value
        End Set
    End Property

    Public Property DateLogiciel09 As DateTime
        Get
            Return _dateLogiciel09
        End Get
        Set(value As DateTime)
            _dateLogiciel09 = value
        End Set
    End Property

    Public Property DateLogiciel10 As DateTime
        Get
            Return _dateLogiciel10
        End Get
        Set(value As DateTime)
            _dateLogiciel10 = value
        End Set
    End Property

    Public Property DateLogiciel11 As DateTime
        Get
            Return _dateLogiciel11
        End Get
        Set(value As DateTime)
            _dateLogiciel11 = value
        End Set
    End Property

    Public Property DateLogiciel12 As DateTime
        Get
            Return _dateLogiciel12
        End Get
        Set(value As DateTime)
            _dateLogiciel12 = value
        End Set
    End Property

    Public Property DateLogiciel13 As DateTime
        Get
            Return _dateLogiciel13
        End Get
        Set(value As DateTime)
            _dateLogiciel13 = value
        End Set
    End Property

    Public Property DateLogiciel14 As DateTime
        Get
            Return _dateLogiciel14
        End Get
        Set(value As DateTime)
            _dateLogiciel14 = value
        End Set
    End Property

    Public Property DateLogiciel15 As DateTime
        Get
            Return _dateLogiciel15
        End Get
        Set(value As DateTime)
            _dateLogiciel15 = value
        End Set
    End Property

    Public Property DateLogiciel16 As DateTime
        Get
            Return _dateLogiciel16
        End Get
        Set(value As DateTime)
            _dateLogiciel16 = value
        End Set
    End Property

    Public Property DateLogiciel17 As DateTime
        Get
            Return _dateLogiciel17
        End Get
        Set(value As DateTime)
            _dateLogiciel17 = value
        End Set
    End Property

    Public Property DateLogiciel18 As DateTime
        Get
            Return _dateLogiciel18
        End Get
        Set(value As DateTime)
            _dateLogiciel18 = value
        End Set
    End Property

    Public Property DateLogiciel19 As DateTime
        Get
            Return _dateLogiciel19
        End Get
        Set(value As DateTime)
            _dateLogiciel19 = value
        End Set
    End Property

    Public Property DateLogiciel20 As DateTime
        Get
            Return _dateLogiciel20
        End Get
        Set(value As DateTime)
            _dateLogiciel20 = value
        End Set
    End Property

    Public Property DateLogiciel21 As DateTime
        Get
            Return _dateLogiciel21
        End Get
        Set(value As DateTime)
            _dateLogiciel21 = value
        End Set
    End Property

    Public Property DateLogiciel22 As DateTime
        Get
            Return _dateLogiciel22
        End Get
        Set(value As DateTime)
            _dateLogiciel22 = value
        End Set
    End Property

    Public Property DateLogiciel23 As DateTime
        Get
            Return _dateLogiciel23
        End Get
        Set(value As DateTime)
            _dateLogiciel23 = value
        End Set
    End Property

    Public Property DateLogiciel24 As DateTime
        Get
            Return _dateLogiciel24
        End Get
        Set(value As DateTime)
            _dateLogiciel24 = value
        End Set
    End Property

    Public Property DateLogiciel25 As DateTime
        Get
            Return _dateLogiciel25
        End Get
        Set(value As DateTime)
            _dateLogiciel25 = value
        End Set
    End Property

    Public Property DateLogiciel26 As DateTime
        Get
            Return _dateLogiciel26
        End Get
        Set(value As DateTime)
            _dateLogiciel26 = value
        End Set
    End Property

    Public Property DateLogiciel27 As DateTime
        Get
            Return _dateLogiciel27
        End Get
        Set(value As DateTime)
            _dateLogiciel27 = value
        End Set
    End Property

    Public Property DateLogiciel28 As DateTime
        Get
            Return _dateLogiciel28
        End Get
        Set(value As DateTime)
            _dateLogiciel28 = value
        End Set
    End Property

    Public Property DateLogiciel29 As DateTime
        Get
            Return _dateLogiciel29
        End Get
        Set(value As DateTime)
            _dateLogiciel29 = value
        End Set
    End Property

    Public Property DateLogiciel30 As DateTime
        Get
            Return _dateLogiciel30
        End Get
        Set(value As DateTime)
            _dateLogiciel30 = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to ut_ImageLogo. Unlike the capped strings, Nothing is stored as is and handed to
    ''' DoubleLesQuotes on save.
    ''' </summary>
    Public Property ImageLogoRapport As String
        Get
            Return _imageLogoRapport
        End Get
        Set(value As String)
            _imageLogoRapport = value
        End Set
    End Property

    Public Property ImagebandeauRapport As String
        Get
            Return _imagebandeauRapport
        End Get
        Set(value As String)
            _imagebandeauRapport = value
        End Set
    End Property

    Public Property ImageFondRapport As String
        Get
            Return _imageFondRapport
        End Get
        Set(value As String)
            _imageFondRapport = value
        End Set
    End Property

    Public Property Titre1Police As String
        Get
            Return _titre1Police
        End Get
        Set(value As String)
            _titre1Police = value
        End Set
    End Property

    ''' <summary>
    ''' Written as a bare number into ut_Titre1Taille. On read, a non-numeric or NULL column leaves
    ''' the existing value, which is 0 for a new object.
    ''' </summary>
    Public Property Titre1Taille As Integer
        Get
            Return _titre1Taille
        End Get
        Set(value As Integer)
            _titre1Taille = value
        End Set
    End Property

    ''' <summary>
    ''' Stored through ToArgb and rebuilt with Color.FromArgb, as described on the colour fields.
    ''' </summary>
    Public Property Titre1Couleur As Color
        Get
            Return _titre1Couleur
        End Get
        Set(value As Color)
            _titre1Couleur = value
        End Set
    End Property

    ''' <summary>
    ''' The bold, italic and underline flags go through Bdd.RenvoiBoolean on save. On read they are
    ''' assigned only when IsNumeric accepts the column value.
    ''' </summary>
    Public Property Titre1Gras As Boolean
        Get
            Return _titre1Gras
        End Get
        Set(value As Boolean)
            _titre1Gras = value
        End Set
    End Property

    Public Property Titre1Italique As Boolean
        Get
            Return _titre1Italique
        End Get
        Set(value As Boolean)
            _titre1Italique = value
        End Set
    End Property

    Public Property Titre1Souligne As Boolean
        Get
            Return _titre1Souligne
        End Get
        Set(value As Boolean)
            _titre1Souligne = value
        End Set
    End Property

    Public Property Titre2Police As String
        Get
            Return _titre2Police
        End Get
        Set(value As String)
            _titre2Police = value
        End Set
    End Property

    Public Property Titre2Taille As Integer
        Get
            Return _titre2Taille
        End Get
        Set(value As Integer)
            _titre2Taille = value
        End Set
    End Property

    Public Property Titre2Couleur As Color
        Get
            Return _titre2Couleur
        End Get
        Set(value As Color)
            _titre2Couleur = value
        End Set
    End Property

    Public Property Titre2Gras As Boolean
        Get
            Return _titre2Gras
        End Get
        Set(value As Boolean)
            _titre2Gras = value
        End Set
    End Property

    Public Property Titre2Italique As Boolean
        Get
            Return _titre2Italique
        End Get
        Set(value As Boolean)
            _titre2Italique = value
        End Set
    End Property

    Public Property Titre2Souligne As Boolean
        Get
            Return _titre2Souligne
        End Get
        Set(value As Boolean)
            _titre2Souligne = value
        End Set
    End Property

    Public Property Texte1Police As String
        Get
            Return _texte1Police
        End Get
        Set(value As String)
            _texte1Police = value
        End Set
    End Property

    Public Property Texte1Taille As Integer
        Get
            Return _texte1Taille
        End Get
        Set(value As Integer)
            _texte1Taille = value
        End Set
    End Property

    Public Property Texte1Couleur As Color
        Get
            Return _texte1Couleur
        End Get
        Set(value As Color)
            _texte1Couleur = value
        End Set
    End Property

    Public Property Texte1Gras As Boolean
        Get
            Return _texte1Gras
        End Get
        Set(value As Boolean)
            _texte1Gras = value
        End Set
    End Property

    Public Property Texte1Italique As Boolean
        Get
            Return _texte1Italique
        End Get
        Set(value As Boolean)
            _texte1Italique = value
        End Set
    End Property

    Public Property Texte1Souligne As Boolean
        Get
            Return _texte1Souligne
        End Get
        Set(value As Boolean)
            _texte1Souligne = value
        End Set
    End Property

    Public Property Texte2Police As String
        Get
            Return _texte2Police
        End Get
        Set(value As String)
            _texte2Police = value
        End Set
    End Property

    Public Property Texte2Taille As Integer
        Get
            Return _texte2Taille
        End Get
        Set(value As Integer)
            _texte2Taille = value
        End Set
    End Property

    Public Property Texte2Couleur As Color
        Get
            Return _texte2Couleur
        End Get
        Set(value As Color)
            _texte2Couleur = value
        End Set
    End Property

    Public Property Texte2Gras As Boolean
        Get
            Return _texte2Gras
        End Get
        Set(value As Boolean)
            _texte2Gras = value
        End Set
    End Property

    Public Property Texte2Italique As Boolean
        Get
            Return _texte2Italique
        End Get
        Set(value As Boolean)
            _texte2Italique = value
        End Set
    End Property

    Public Property Texte2Souligne As Boolean
        Get
            Return _texte2Souligne
        End Get
        Set(value As Boolean)
            _texte2Souligne = value
        End Set
    End Property

    ''' <summary>
    ''' Loaded with a fallback to False when the column is not numeric, unlike the font flags, which
    ''' simply keep their previous value.
    ''' </summary>
    Public Property PersonnalisationRapportActive As Boolean
        Get
            Return _personnalisationRapportActive
        End Get
        Set(value As Boolean)
            _personnalisationRapportActive = value
        End Set
    End Property

    ''' <summary>
    ''' ListeUtilisateur loads it with ToString, so a NULL header becomes an empty string rather
    ''' than Nothing.
    ''' </summary>
    Public Property TexteEntete As String
        Get
            Return _texteEntete
        End Get
        Set(value As String)
            _texteEntete = value
        End Set
    End Property

    ''' <summary>
    ''' Falls back to False on read when the stored value is not numeric.
    ''' </summary>
    Public Property NumeroPageDansEntete As Boolean
        Get
            Return _numeroPageDansEntete
        End Get
        Set(value As Boolean)
            _numeroPageDansEntete = value
        End Set
    End Property

    ''' <summary>
    ''' Loaded with ToString like TexteEntete, so a NULL footer becomes an empty string.
    ''' </summary>
    Public Property TextePied As String
        Get
            Return _textePied
        End Get
        Set(value As String)
            _textePied = value
        End Set
    End Property

    Public Property NumeroPageDansPied As Boolean
        Get
            Return _numeroPageDansPied
        End Get
        Set(value As Boolean)
            _numeroPageDansPied = value
        End Set
    End Property

#End Region


#Region "Constructeurs"

    ''' <summary>
    ''' Assigns most arguments through the property setters so that the trim and cap rules apply,
    ''' then picks a connection and optionally sets every licence flag. Only bdd, ToutesLesLicences
    ''' and the last five parameters are optional. The parameterless constructor passes Nothing for
    ''' most of them.
    ''' </summary>
    Public Sub New(login As String, nom As String, prenom As String, mdp As String, cabinet As String, logo As String, signature As String, dateCreation As DateTime, utilisateurCreation As String, dateModification As DateTime, utilisateurModification As String, annulation As Boolean, licences As String, Optional bdd As GestionBD = Nothing, Optional ToutesLesLicences As Boolean = False, Optional LicencesGenerateur As String = "", Optional nomPoste As String = "", Optional loginWindows As String = "", Optional roleParDefaut As DorvoTor.eRole = DorvoTor.eRole.Collaborateur, Optional typeConnexion As eTypeConnexion = eTypeConnexion.Espace)
        Me.Login = login
        Me.Nom = nom
        Me.Prenom = prenom
        Me.Mdp = mdp
        Me.Cabinet = cabinet
        Me.Logo = logo
        Me.Signature = signature
        Me.RoleParDefaut = roleParDefaut
        ' Going through the setter means a Nothing date, which arrives as DateTime.MinValue,
        ' simply leaves the default DateTime value.
        Me.DateCreation = dateCreation
        Me.UtilisateurCreation = utilisateurCreation
        Me.DateModification = dateModification
        Me.UtilisateurModification = utilisateurModification
        Me.Annulation = annulation
        Me.typeConnexion = typeConnexion
        ' The licence strings are stored as given here. No flag is derived from them, so an object
        ' built with a non-empty licences argument still has all flags False unless
        ' ToutesLesLicences is True.
        Me.Licences = licences
        Me.LicencesGenerateur = LicencesGenerateur
        ' A caller-supplied connection wins. Otherwise the shared DorvoTor.ObjGestionBDClient is
        ' used, the same fallback the shared query methods apply.
        If bdd IsNot Nothing Then
            Me.Bdd = bdd
        Else
            Me.Bdd = DorvoTor.ObjGestionBDClient
        End If
        ' These two fields skip their setters, so text passed here is not trimmed or capped, and
        ' Nothing stays Nothing until a later assignment through the properties.
        _nomPoste = nomPoste
        _loginWindows = loginWindows
        'Gestion temporaire des licences en attendant la mise en place du module
        If ToutesLesLicences = True Then
            ' Sets all thirty usable flags and all eleven generator flags. A later Insert or
            ' Update then writes thirty and eleven 1 tokens respectively.
            _logiciel01 = True
            _logiciel02 = True
            _logiciel03 = True
            _logiciel04 = True
            _logiciel05 = True
            _logiciel06 = True
            _logiciel07 = True
            _logiciel08 = True
            _logiciel09 = True
            _logiciel10 = True
            _logiciel11 = True
            _logiciel12 = True
            _logiciel13 = True
            _logiciel14 = True
            _logiciel15 = True
            _logiciel16 = True
            _logiciel17 = True
            _logiciel18 = True
            _logiciel19 = True
            _logiciel20 = True
            _logiciel21 = True
            _logiciel22 = True
            _logiciel23 = True
            _logiciel24 = True
            _logiciel25 = True
            _logiciel26 = True
            _logiciel27 = True
            _logiciel28 = True
            _logiciel29 = True
            _logiciel30 = True
            _logiciel01Gene = True
            _logiciel02Gene = True
            _logiciel03Gene = True
            _logiciel04Gene = True
            _logiciel05Gene = True
            _logiciel06Gene = True
            _logiciel07Gene = True
            _logiciel08Gene = True
            _logiciel09Gene = True
            _logiciel10Gene = True
            _logiciel11Gene = True
        End If
        ' Runs after everything else, so every constructed object starts as non-admin whatever the
        ' other arguments were.
        _admin = False
    End Sub


    ''' <summary>
    ''' Delegates to the full constructor with Nothing for the strings and dates. The setters turn
    ''' the strings into String.Empty, the dates stay at the default DateTime, the default
    ''' connection is used, the role becomes Inconnu and the connection type becomes Espace.
    ''' _nomPoste and _loginWindows, which bypass their setters, stay Nothing.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, False, Nothing, Nothing, Nothing, DorvoTor.eRole.Inconnu, eTypeConnexion.Espace)
    End Sub

#End Region


#Region "Méthodes publiques"

    ''' <summary>
    ''' Rebuilds both licence strings from the flags, then builds one INSERT covering every
    ''' persisted column and runs it through ExecuteRequete. It returns the integer form of that
    ''' call's result, or -1 when the result is Nothing or anything throws, including building the
    ''' statement itself.
    ''' </summary>
    Public Function Insert() As Integer
        Dim iReturnValue As Integer
        Dim lSql As String = String.Empty
        Dim lrep As Object

        Try
            '--Préparation licence
            Me._licences = Math.Abs(CInt(Me._logiciel01)) & _separ & Math.Abs(CInt(Me._logiciel02)) & _separ & Math.Abs(CInt(Me._logiciel03)) & _separ & Math.Abs(CInt(Me._logiciel04)) & _separ & Math.Abs(CInt(Me._logiciel05)) & _separ
            ' CInt(True) is -1 in VB, hence Math.Abs to store 1, while False gives 0. Each token
            ' is followed by the separator, so thirty flags always give sixty characters ending in
            ' a semicolon, for example flags 1 and 3 set give 1;0;1;0;…;0;.
            Me._licences += Math.Abs(CInt(Me._logiciel06)) & _separ & Math.Abs(CInt(Me._logiciel07)) & _separ & Math.Abs(CInt(Me._logiciel08)) & _separ & Math.Abs(CInt(Me._logiciel09)) & _separ & Math.Abs(CInt(Me._logiciel10)) & _separ
            Me._licences += Math.Abs(CInt(Me._logiciel11)) & _separ & Math.Abs(CInt(Me._logiciel12)) & _separ & Math.Abs(CInt(Me._logiciel13)) & _separ & Math.Abs(CInt(Me._logiciel14)) & _separ & Math.Abs(CInt(Me._logiciel15)) & _separ
            Me._licences += Math.Abs(CInt(Me._logiciel16)) & _separ & Math.Abs(CInt(Me._logiciel17)) & _separ & Math.Abs(CInt(Me._logiciel18)) & _separ & Math.Abs(CInt(Me._logiciel19)) & _separ & Math.Abs(CInt(Me._logiciel20)) & _separ
            Me._licences += Math.Abs(CInt(Me._logiciel21)) & _separ & Math.Abs(CInt(Me._logiciel22)) & _separ & Math.Abs(CInt(Me._logiciel23)) & _separ & Math.Abs(CInt(Me._logiciel24)) & _separ & Math.Abs(CInt(Me._logiciel25)) & _separ
            Me._licences += Math.Abs(CInt(Me._logiciel26)) & _separ & Math.Abs(CInt(Me._logiciel27)) & _separ & Math.Abs(CInt(Me._logiciel28)) & _separ & Math.Abs(CInt(Me._logiciel29)) & _separ & Math.Abs(CInt(Me._logiciel30)) & _separ
            ' Builds the eleven generator tokens the same way. The parser in ListeUtilisateur
            ' depends on exactly this positional layout, so the code here and in Update must stay
            ' identical.
            Me._licencesGenerateur = Math.Abs(CInt(Me._logiciel01Gene)) & _separ & Math.Abs(CInt(Me._logiciel02Gene)) & _separ & Math.Abs(CInt(Me._logiciel03Gene)) & _separ & Math.Abs(CInt(Me._logiciel04Gene)) & _separ & Math.Abs(CInt(Me._logiciel05Gene)) & _separ
            Me._licencesGenerateur += Math.Abs(CInt(Me._logiciel06Gene)) & _separ & Math.Abs(CInt(Me._logiciel07Gene)) & _separ & Math.Abs(CInt(Me._logiciel08Gene)) & _separ & Math.Abs(CInt(Me._logiciel09Gene)) & _separ & Math.Abs(CInt(Me._logiciel10Gene)) & _separ
            Me._licencesGenerateur += Math.Abs(CInt(Me._logiciel11Gene)) & _separ

            lSql = String.Empty

            ' The column list and the VALUES list below are matched purely by position. Adding,
            ' removing or reordering a column means making the same change in both lists, in the
            ' same order.
            lSql += "INSERT INTO Utilisateurs ("
            lSql += " ut_login,"
            lSql += " ut_nom,"
            lSql += " ut_prenom,"
            lSql += " ut_mdp,"
            lSql += " ut_cabinet,"
            lSql += " ut_logo,"
            lSql += " ut_signature,"
            lSql += " ut_dateCreation,"
            lSql += " ut_utilCreation,"
            lSql += " ut_dateModif,"
            lSql += " ut_utilModif,"
            lSql += " ut_annulation,"
            lSql += " ut_licences,"
            lSql += " ut_licenceGenerateur,"
            lSql += " ut_dateLogiciel01,"
            lSql += " ut_dateLogiciel02,"
            lSql += " ut_dateLogiciel03,"
            lSql += " ut_dateLogiciel04,"
            lSql += " ut_dateLogiciel05,"
            lSql += " ut_dateLogiciel06,"
            lSql += " ut_dateLogiciel07,"
            lSql += " ut_dateLogiciel08,"
            lSql += " ut_dateLogiciel09,"
            lSql += " ut_dateLogiciel10,"
            lSql += " ut_dateLogiciel11,"
            lSql += " ut_dateLogiciel12,"
            lSql += " ut_dateLogiciel13,"
            lSql += " ut_dateLogiciel14,"
            lSql += " ut_dateLogiciel15,"
            lSql += " ut_dateLogiciel16,"
            lSql += " ut_dateLogiciel17,"
            lSql += " ut_dateLogiciel18,"
            lSql += " ut_dateLogiciel19,"
            lSql += " ut_dateLogiciel20,"
            lSql += " ut_dateLogiciel21,"
            lSql += " ut_dateLogiciel22,"
            lSql += " ut_dateLogiciel23,"
            lSql += " ut_dateLogiciel24,"
            lSql += " ut_dateLogiciel25,"
            lSql += " ut_dateLogiciel26,"
            lSql += " ut_dateLogiciel27,"
            lSql += " ut_dateLogiciel28,"
            lSql += " ut_dateLogiciel29,"
            lSql += " ut_dateLogiciel30,"
            lSql += " ut_nomPoste,"
            lSql += " ut_loginWindows,"
            lSql += " ut_dateEspace"
            lSql += ", ut_roleParDefaut"
            lSql += ", ut_typeConnexion"
            lSql += ", ut_ImageLogo"
            lSql += ", ut_ImageBandeau"
            lSql += ", ut_ImageFond"
            lSql += ", ut_Titre1Police"
            lSql += ", ut_Titre1Taille"
            lSql += ", ut_Titre1Couleur"
            lSql += ", ut_Titre1Gras"
            lSql += ", ut_Titre1Souligne"
            lSql += ", ut_Titre1Italique"
            lSql += ", ut_Titre2Police"
            lSql += ", ut_Titre2Taille"
            lSql += ", ut_Titre2Couleur"
            lSql += ", ut_Titre2Gras"
            lSql += ", ut_Titre2Souligne"
            lSql += ", ut_Titre2Italique"
            lSql += ", ut_Texte1Police"
            lSql += ", ut_Texte1Taille"
            lSql += ", ut_Texte1Couleur"
            lSql += ", ut_Texte1Gras"
            lSql += ", ut_Texte1Souligne"
            lSql += ", ut_Texte1Italique"
            lSql += ", ut_Texte2Police"
            lSql += ", ut_Texte2Taille"
            lSql += ", ut_Texte2Couleur"
            lSql += ", ut_Texte2Gras"
            lSql += ", ut_Texte2Souligne"
            lSql += ", ut_Texte2Italique"
            lSql += ", ut_personnalisationRapportActive"
            lSql += ", ut_TexteEntete "
            lSql += ", ut_NumeroPageDansEntete "
            lSql += ", ut_TextePied "
            lSql += ", ut_NumeroPageDansPied "
            lSql += ") VALUES ("

            ' Each text value is embedded through Bdd.DoubleLesQuotes. The fields are used
            ' directly, so the trimmed and capped values stored by the setters are what get
            ' written.
            lSql += Me.Bdd.DoubleLesQuotes(_login) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_nom) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_prenom) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_mdp) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_cabinet) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_logo) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_signature) & ", "
            ' The creation and modification columns both receive the current time, formatted by
            ' the connection. The DateCreation and DateModification properties are not consulted.
            lSql += Me.Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_utilisateurCreation) & ", "
            lSql += Me.Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_utilisateurModification) & ", "
            ' Booleans are rendered by the connection's RenvoiBoolean, the same helper the selects
            ' use to build the ut_annulation filter, so written and filtered values agree.
            lSql += Me.Bdd.RenvoiBoolean(_annulation) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_licences) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_licencesGenerateur) & ", "
            ' Thirty identical calls, one per ut_dateLogiciel column, all formatting Nothing
            ' rather than the DateLogiciel properties. Those properties reach the database only
            ' through Update.
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX) & ", "
            ' These two go through DoubleLesQuotes unchanged. Since the constructor bypasses their
            ' setters, Nothing can reach this point when they were never assigned through the
            ' properties.
            lSql += Me.Bdd.DoubleLesQuotes(_nomPoste) & ", "
            lSql += Me.Bdd.DoubleLesQuotes(_loginWindows) & ", "
            ' ut_dateEspace also gets the formatted Nothing value, and it ends the first block of
            ' columns, so no comma follows it here. The rest of the values each start with their
            ' own comma.
            lSql += Me.Bdd.FormatDate(Nothing, GestionBD.eFormatageDate.LES_DEUX)
            ' The role is converted explicitly with CInt, while the connection type is
            ' concatenated as is. Both columns hold the enum's underlying number.
            lSql += ", " & CInt(_roleParDefaut)
            lSql += ", " & _typeConnexion
            lSql += ", " & Me.Bdd.DoubleLesQuotes(Me.ImageLogoRapport)
            lSql += ", " & Me.Bdd.DoubleLesQuotes(Me.ImagebandeauRapport)
            lSql += ", " & Me.Bdd.DoubleLesQuotes(Me.ImageFondRapport)
            lSql += ", " & Me.Bdd.DoubleLesQuotes(Me.Titre1Police)
            lSql += ", " & Me.Titre1Taille
            ' ToArgb yields a signed Int32, so negative numbers are normal here. Opaque colours
            ' all have alpha 255 and come out negative, for example -16777216 for opaque black.
            lSql += ", " & Me.Titre1Couleur.ToArgb
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Titre1Gras)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Titre1Souligne)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Titre1Italique)
            lSql += ", " & Me.Bdd.DoubleLesQuotes(Me.Titre2Police)
            lSql += ", " & Me.Titre2Taille
            lSql += ", " & Me.Titre2Couleur.ToArgb
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Titre2Gras)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Titre2Souligne)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Titre2Italique)
            lSql += ", " & Me.Bdd.DoubleLesQuotes(Me.Texte1Police)
            lSql += ", " & Me.Texte1Taille
            lSql += ", " & Me.Texte1Couleur.ToArgb
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Texte1Gras)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Texte1Souligne)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Texte1Italique)
            lSql += ", " & Me.Bdd.DoubleLesQuotes(Me.Texte2Police)
            lSql += ", " & Me.Texte2Taille
            lSql += ", " & Me.Texte2Couleur.ToArgb
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Texte2Gras)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Texte2Souligne)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.Texte2Italique)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.PersonnalisationRapportActive)
            lSql += ", " & Me.Bdd.DoubleLesQuotes(Me.TexteEntete)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.NumeroPageDansEntete)
            lSql += ", " & Me.Bdd.DoubleLesQuotes(Me.TextePied)
            lSql += ", " & Me.Bdd.RenvoiBoolean(Me.NumeroPageDansPied)
            lSql += ")"

            ' Whatever ExecuteRequete returns is handled generically: Nothing becomes -1, anything
            ' else goes through CInt.
            lrep = Me.Bdd.ExecuteRequete(lSql, "", 30, True)

            If lrep Is Nothing Then
                iReturnValue = -1
            Else
                ' If the result cannot be converted, CInt throws and the catch below turns that
                ' into -1 as well, so callers only ever see -1 or the converted value.
                iReturnValue = CInt(lrep)
            End If

        Catch ex As Exception

            ' Failures are only logged with Log_Seul and never rethrown, so the -1 return is the
            ' caller's only signal.
            LoggingManager.LogException(ex, ("Utilisateur.Insert"), LoggingManager.eTypeLogApplication.Log_Seul)

            iReturnValue = -1

        End Try

        Return iReturnValue

    End Function

    ''' <summary>
    ''' Rebuilds the licence strings exactly as Insert does, then updates every editable column of
    ''' the row whose ut_login equals this object's login. Unlike Insert, it writes the thirty
    ''' licence dates and the space date from the fields. Only the execution itself is inside the
    ''' Try.
    ''' </summary>
    Public Function Update() As Integer
        Dim iReturnValue As Integer
        Dim lSql As String

        ' Must match the serialization in Insert token for token, because ListeUtilisateur and
        ' RenvoiLicencesUtilisees read flags purely by position.
        Me._licences = Math.Abs(CInt(Me._logiciel01)) & _separ & Math.Abs(CInt(Me._logiciel02)) & _separ & Math.Abs(CInt(Me._logiciel03)) & _separ & Math.Abs(CInt(Me._logiciel04)) & _separ & Math.Abs(CInt(Me._logiciel05)) & _separ
        Me._licences += Math.Abs(CInt(Me._logiciel06)) & _separ & Math.Abs(CInt(Me._logiciel07)) & _separ & Math.Abs(CInt(Me._logiciel08)) & _separ & Math.Abs(CInt(Me._logiciel09)) & _separ & Math.Abs(CInt(Me._logiciel10)) & _separ
        Me._licences += Math.Abs(CInt(Me._logiciel11)) & _separ & Math.Abs(CInt(Me._logiciel12)) & _separ & Math.Abs(CInt(Me._logiciel13)) & _separ & Math.Abs(CInt(Me._logiciel14)) & _separ & Math.Abs(CInt(Me._logiciel15)) & _separ
        Me._licences += Math.Abs(CInt(Me._logiciel16)) & _separ & Math.Abs(CInt(Me._logiciel17)) & _separ & Math.Abs(CInt(Me._logiciel18)) & _separ & Math.Abs(CInt(Me._logiciel19)) & _separ & Math.Abs(CInt(Me._logiciel20)) & _separ
        Me._licences += Math.Abs(CInt(Me._logiciel21)) & _separ & Math.Abs(CInt(Me._logiciel22)) & _separ & Math.Abs(CInt(Me._logiciel23)) & _separ & Math.Abs(CInt(Me._logiciel24)) & _separ & Math.Abs(CInt(Me._logiciel25)) & _separ
        Me._licences += Math.Abs(CInt(Me._logiciel26)) & _separ & Math.Abs(CInt(Me._logiciel27)) & _separ & Math.Abs(CInt(Me._logiciel28)) & _separ & Math.Abs(CInt(Me._logiciel29)) & _separ & Math.Abs(CInt(Me._logiciel30)) & _separ
        Me._licencesGenerateur = Math.Abs(CInt(Me._logiciel01Gene)) & _separ & Math.Abs(CInt(Me._logiciel02Gene)) & _separ & Math.Abs(CInt(Me._logiciel03Gene)) & _separ & Math.Abs(CInt(Me._logiciel04Gene)) & _separ & Math.Abs(CInt(Me._logiciel05Gene)) & _separ
        Me._licencesGenerateur += Math.Abs(CInt(Me._logiciel06Gene)) & _separ & Math.Abs(CInt(Me._logiciel07Gene)) & _separ & Math.Abs(CInt(Me._logiciel08Gene)) & _separ & Math.Abs(CInt(Me._logiciel09Gene)) & _separ & Math.Abs(CInt(Me._logiciel10Gene)) & _separ
        Me._licencesGenerateur += Math.Abs(CInt(Me._logiciel11Gene)) & _separ

        'Seuls ces champs sont modifiables
        lSql = "UPDATE Utilisateurs"
        ' Beyond what the existing note says, ut_login, ut_dateCreation and ut_utilCreation are
        ' absent from the SET list. An update can therefore never rename a user or alter its
        ' creation stamp.
        lSql += " SET"
        ' The first block of values goes through the Communs helpers rather than the connection's
        ' own. The report columns further down use Bdd's helpers.
        lSql += " ut_nom = " & Communs.DoubleLesQuotes(_nom) & ","
        lSql += " ut_prenom = " & Communs.DoubleLesQuotes(_prenom) & ","
        lSql += " ut_mdp = " & Communs.DoubleLesQuotes(_mdp) & ","
        lSql += " ut_cabinet = " & Communs.DoubleLesQuotes(_cabinet) & ","
        lSql += " ut_logo = " & Communs.DoubleLesQuotes(_logo) & ","
        lSql += " ut_signature = " & Communs.DoubleLesQuotes(_signature) & ","
        ' The modification time is always the current time, whatever DateModification holds.
        lSql += " ut_dateModif = " & Communs.FormatDate(Now) & ","
        lSql += " ut_utilModif = " & Communs.DoubleLesQuotes(_utilisateurModification) & ","
        lSql += " ut_annulation = " & Communs.RenvoiBoolean(_annulation) & ","
        lSql += " ut_licences = " & Communs.DoubleLesQuotes(_licences) & ","
        lSql += " ut_licenceGenerateur = " & Communs.DoubleLesQuotes(_licencesGenerateur) & ","
        ' Each licence date is written from its field. A never-set field is the default DateTime,
        ' and what that becomes in SQL depends on Communs.FormatDate.
        lSql += " ut_dateLogiciel01=" & Communs.FormatDate(_dateLogiciel01) & ", "
        lSql += " ut_dateLogiciel02=" & Communs.FormatDate(_dateLogiciel02) & ", "
        lSql += " ut_dateLogiciel03=" & Communs.FormatDate(_dateLogiciel03) & ", "
        lSql += " ut_dateLogiciel04=" & Communs.FormatDate(_dateLogiciel04) & ", "
        lSql += " ut_dateLogiciel05=" & Communs.FormatDate(_dateLogiciel05) & ", "
        lSql += " ut_dateLogiciel06=" & Communs.FormatDate(_dateLogiciel06) & ", "
        lSql += " ut_dateLogiciel07=" & Communs.FormatDate(_dateLogiciel07) & ", "
        lSql += " ut_dateLogiciel08=" & Communs.FormatDate(_dateLogiciel08) & ", "
        lSql += " ut_dateLogiciel09=" & Communs.FormatDate(_dateLogiciel09) & ", "
        lSql += " ut_dateLogiciel10=" & Communs.FormatDate(_dateLogiciel10) & ", "
        lSql += " ut_dateLogiciel11=" & Communs.FormatDate(_dateLogiciel11) & ", "
        lSql += " ut_dateLogiciel12=" & Communs.FormatDate(_dateLogiciel12) & ", "
        lSql += " ut_dateLogiciel13=" & Communs.FormatDate(_dateLogiciel13) & ", "
        lSql += " ut_dateLogiciel14=" & Communs.FormatDate(_dateLogiciel14) & ", "
        lSql += " ut_dateLogiciel15=" & Communs.FormatDate(_dateLogiciel15) & ", "
        lSql += " ut_dateLogiciel16=" & Communs.FormatDate(_dateLogiciel16) & ", "
        lSql += " ut_dateLogiciel17=" & Communs.FormatDate(_dateLogiciel17) & ", "
        lSql += " ut_dateLogiciel18=" & Communs.FormatDate(_dateLogiciel18) & ", "
        lSql += " ut_dateLogiciel19=" & Communs.FormatDate(_dateLogiciel19) & ", "
        lSql += " ut_dateLogiciel20=" & Communs.FormatDate(_dateLogiciel20) & ", "
        lSql += " ut_dateLogiciel21=" & Communs.FormatDate(_dateLogiciel21) & ", "
        lSql += " ut_dateLogiciel22=" & Communs.FormatDate(_dateLogiciel22) & ", "
        lSql += " ut_dateLogiciel23=" & Communs.FormatDate(_dateLogiciel23) & ", "
        lSql += " ut_dateLogiciel24=" & Communs.FormatDate(_dateLogiciel24) & ", "
        lSql += " ut_dateLogiciel25=" & Communs.FormatDate(_dateLogiciel25) & ", "
        lSql += " ut_dateLogiciel26=" & Communs.FormatDate(_dateLogiciel26) & ", "
        lSql += " ut_dateLogiciel27=" & Communs.FormatDate(_dateLogiciel27) & ", "
        lSql += " ut_dateLogiciel28=" & Communs.FormatDate(_dateLogiciel28) & ", "
        lSql += " ut_dateLogiciel29=" & Communs.FormatDate(_dateLogiciel29) & ", "
        lSql += " ut_dateLogiciel30=" & Communs.FormatDate(_dateLogiciel30) & ", "
        lSql += " ut_nomPoste = " & Communs.DoubleLesQuotes(_nomPoste) & ", "
        lSql += " ut_loginWindows = " & Communs.DoubleLesQuotes(_loginWindows) & ", "
        ' No comma follows this value, because each remaining assignment begins with its own
        ' leading comma.
        lSql += " ut_dateEspace=" & Communs.FormatDate(_dateEspace)
        lSql += ", ut_roleParDefaut = " & CInt(_roleParDefaut)
        lSql += ", ut_typeConnexion = " & _typeConnexion
        ' Bdd here is the same property as Me.Bdd, so these values are escaped by the instance's
        ' connection.
        lSql += ", ut_ImageLogo = " & Bdd.DoubleLesQuotes(Me.ImageLogoRapport)
        lSql += ", ut_ImageBandeau = " & Bdd.DoubleLesQuotes(Me.ImagebandeauRapport)
        lSql += ", ut_ImageFond = " & Bdd.DoubleLesQuotes(Me.ImageFondRapport)
        lSql += ", ut_Titre1Police = " & Bdd.DoubleLesQuotes(Me.Titre1Police)
        lSql += ", ut_Titre1Taille = " & Me.Titre1Taille
        lSql += ", ut_Titre1Couleur = " & Me.Titre1Couleur.ToArgb
        lSql += ", ut_Titre1Gras = " & Bdd.RenvoiBoolean(Me.Titre1Gras)
        lSql += ", ut_Titre1Souligne = " & Bdd.RenvoiBoolean(Me.Titre1Souligne)
        lSql += ", ut_Titre1Italique = " & Bdd.RenvoiBoolean(Me.Titre1Italique)
        lSql += ", ut_Titre2Police = " & Bdd.DoubleLesQuotes(Me.Titre2Police)
        lSql += ", ut_Titre2Taille = " & Me.Titre2Taille
        lSql += ", ut_Titre2Couleur = " & Me.Titre2Couleur.ToArgb
        lSql += ", ut_Titre2Gras = " & Bdd.RenvoiBoolean(Me.Titre2Gras)
        lSql += ", ut_Titre2Souligne = " & Bdd.RenvoiBoolean(Me.Titre2Souligne)
        lSql += ", ut_Titre2Italique = " & Bdd.RenvoiBoolean(Me.Titre2Italique)
        lSql += ", ut_Texte1Police = " & Bdd.DoubleLesQuotes(Me.Texte1Police)
        lSql += ", ut_Texte1Taille = " & Me.Texte1Taille
        lSql += ", ut_Texte1Couleur = " & Me.Texte1Couleur.ToArgb
        lSql += ", ut_Texte1Gras = " & Bdd.RenvoiBoolean(Me.Texte1Gras)
        lSql += ", ut_Texte1Souligne = " & Bdd.RenvoiBoolean(Me.Texte1Souligne)
        lSql += ", ut_Texte1Italique = " & Bdd.RenvoiBoolean(Me.Texte1Italique)
        lSql += ", ut_Texte2Police = " & Bdd.DoubleLesQuotes(Me.Texte2Police)
        lSql += ", ut_Texte2Taille = " & Me.Texte2Taille
        lSql += ", ut_Texte2Couleur = " & Me.Texte2Couleur.ToArgb
        lSql += ", ut_Texte2Gras = " & Bdd.RenvoiBoolean(Me.Texte2Gras)
        lSql += ", ut_Texte2Souligne = " & Bdd.RenvoiBoolean(Me.Texte2Souligne)
        lSql += ", ut_Texte2Italique = " & Bdd.RenvoiBoolean(Me.Texte2Italique)
        lSql += ", ut_PersonnalisationRapportActive = " & Bdd.RenvoiBoolean(Me.PersonnalisationRapportActive)
        lSql += ", ut_TexteEntete = " & Bdd.DoubleLesQuotes(Me.TexteEntete)
        lSql += ", ut_NumeroPageDansEntete = " & Bdd.RenvoiBoolean(Me.NumeroPageDansEntete)
        lSql += ", ut_TextePied = " & Bdd.DoubleLesQuotes(Me.TextePied)
        lSql += ", ut_NumeroPageDansPied = " & Bdd.RenvoiBoolean(Me.NumeroPageDansPied)
        ' Communs.DoubleLesQuotes is applied to the login key. The statement changes whichever row
        ' matches, or no row if the login is unknown.
        lSql += " WHERE ut_login = " & Communs.DoubleLesQuotes(_login)

        ' Everything above runs outside this Try. An exception while building the statement
        ' therefore reaches the caller instead of becoming -1.
        Try
            ' The execution result is assigned straight to an Integer. An exception during
            ' execution is logged and mapped to -1.
            iReturnValue = _bdd.ExecuteRequete(lSql, "", 30, True)

        Catch ex As Exception

            LoggingManager.LogException(ex, ("Utilisateur.Update"), LoggingManager.eTypeLogApplication.Log_Seul)

            iReturnValue = -1
        End Try

        ' Retour
        Return iReturnValue

    End Function

    ''' <summary>
    ''' Deletes the user's ClientsUtilisateurs links first and then the user row, inside one
    ''' transaction. It returns 1 when both statements report a result above -1, and -1 otherwise.
    ''' The link rows go first so that no link is left pointing at a removed user.
    ''' </summary>
    Public Function Delete() As Integer
        Dim iReturnValue As Integer
        ' Built with Bdd.DoubleLesQuotes, while the second statement uses Communs.DoubleLesQuotes.
        ' Both key on the same _login value.
        Dim lSql As String = "DELETE FROM ClientsUtilisateurs WHERE cu_loginUtilisateur = " & Bdd.DoubleLesQuotes(_login)

        Try

            ' Started before either delete, so the pair is committed or abandoned together.
            Bdd.DebutTransaction()

            ' A result above -1 counts as success even when it is 0, so a user with no links still
            ' proceeds to the second delete.
            If _bdd.ExecuteRequete(lSql, "", 30, True) > -1 Then
                lSql = "DELETE FROM Utilisateurs WHERE ut_login = " & Communs.DoubleLesQuotes(_login)

                If _bdd.ExecuteRequete(lSql, "", 30, True) > -1 Then
                    ' Success returns 1 rather than a row count, so callers cannot tell from it
                    ' how many link rows were removed.
                    Bdd.ValideTransaction()
                    iReturnValue = 1
                Else
                    Bdd.AnnuleTransaction()
                    iReturnValue = -1
                End If
            Else
                Bdd.AnnuleTransaction()
                iReturnValue = -1
            End If

        Catch ex As Exception

            ' Any exception after the transaction started leads to AnnuleTransaction, then
            ' logging, then -1. No partial delete is committed from this method.
            Bdd.AnnuleTransaction()
            LoggingManager.LogException(ex, ("Utilisateur.Delete"), LoggingManager.eTypeLogApplication.Log_Seul)

            iReturnValue = -1
        End Try

        ' Retour
        Return iReturnValue

    End Function

#End Region


#Region "Méthodes partagées"

    ''' <summary>
    ''' Builds a SELECT * over Utilisateurs from whichever optional filters are set and fills a
    ''' DataSet whose table is named Utilisateurs. On failure, or when champRecherche names no real
    ''' column, it returns a new DataSet with no tables. ListeUtilisateur relies on this method for
    ''' every object it builds.
    ''' </summary>
    Public Shared Function SelectUtilisateur(Optional login As String = Nothing, Optional nom As String = Nothing, Optional prenom As String = Nothing, Optional cabinet As String = Nothing, Optional annulation As Boolean = False, Optional champRecherche As String = Nothing, Optional strRecherche As String = Nothing, Optional bdd As GestionBD = Nothing) As DataSet
        Dim lReturnValue As DataSet
        Dim lSql As String = String.Empty

        Dim lDs As DataSet = Nothing

        Dim lBdd As GestionBD
        ' The optional connection lets callers query a database other than the shared default.
        If bdd IsNot Nothing Then
            lBdd = bdd
        Else
            lBdd = DorvoTor.ObjGestionBDClient
        End If

        lSql += "SELECT *"
        lSql += " FROM Utilisateurs "
        ' Always present, so rows with a blank login are never returned, and every further filter
        ' can start with AND.
        lSql += " WHERE ut_login <> " & Communs.DoubleLesQuotes("")

        ' Passing annulation as True adds no condition at all, so cancelled and active users are
        ' returned together, not cancelled users alone.
        If annulation Then
        Else
            ' REQ_NULL is appended directly after the column name, so it must be the connection's
            ' null-test suffix. Active means false or NULL.
            lSql += " AND (ut_annulation = " & lBdd.RenvoiBoolean(False) & " OR ut_annulation" & lBdd.REQ_NULL & ")"
        End If

        ' VB treats Nothing as an empty string in this comparison, so both Nothing and "" skip the
        ' filter. Option Compare Text makes the test case-insensitive.
        If login <> Nothing Then
            lSql += " AND ut_login = " & Communs.DoubleLesQuotes(login)
        End If
        If nom <> Nothing Then
            ' Wraps the value in percent signs for a substring match. For example, nom "dup"
            ' becomes %dup%, matching any name that contains dup.
            lSql += " AND ut_nom LIKE " & Communs.DoubleLesQuotes("%" & nom & "%")
        End If
        If prenom <> Nothing Then
            lSql += " AND ut_prenom LIKE " & Communs.DoubleLesQuotes("%" & prenom & "%")
        End If
        If cabinet <> Nothing Then
            lSql += " AND ut_cabinet LIKE " & Communs.DoubleLesQuotes("%" & cabinet & "%")
        End If
        ' Both arguments are required. A search text without a field, or a field without text, is
        ' silently ignored.
        If champRecherche <> Nothing AndAlso strRecherche <> Nothing Then
            ' The field name is first checked against the table's real columns, and only the
            ' schema's own spelling is placed into the SQL.
            Dim lChamp As String = NomColonneUtilisateurs(champRecherche, lBdd)
            ' An unknown field returns an empty DataSet with no tables rather than an unfiltered
            ' result.
            If lChamp Is Nothing Then Return New DataSet
            lSql += " AND " & lChamp & " LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%")
        End If

        Try
            ' ExecuteSelect fills lDs and names its table Utilisateurs, which ListeUtilisateur
            ' later looks up by that name. A False result yields an empty DataSet.
            If lBdd.ExecuteSelect(lSql, lDs, "Utilisateurs", "", 30) Then
                lReturnValue = lDs
            Else
                lReturnValue = New DataSet
            End If

        Catch ex As Exception

            ' The log entry includes the full SQL text, which helps reproduce the failing query.
            LoggingManager.LogException(ex, ("Utilisateur.SelectUtilisateur : " & lSql), LoggingManager.eTypeLogApplication.Log_Seul)

            lReturnValue = New DataSet
        End Try

        Return lReturnValue

    End Function

    ''' <summary>
    ''' Resolves a caller-supplied field name to an actual Utilisateurs column by loading an empty
    ''' result set and inspecting its columns. It returns Nothing when the name matches no column or
    ''' anything fails, so callers must treat Nothing as "reject".
    ''' </summary>
    Private Shared Function NomColonneUtilisateurs(champ As String, bdd As GestionBD) As String
        Dim lDs As DataSet = Nothing
        Try
            ' WHERE 1 = 0 returns no rows but still yields the full column schema, so the check
            ' costs a round trip without loading any data.
            If Not bdd.ExecuteSelect("SELECT * FROM Utilisateurs WHERE 1 = 0", lDs, "Utilisateurs", "", 30) Then Return Nothing
            Dim lTable As DataTable = lDs.Tables("Utilisateurs")
            ' The name is trimmed before lookup, so " ut_nom " resolves to the ut_nom column.
            If lTable IsNot Nothing AndAlso lTable.Columns.Contains(champ.Trim()) Then
                ' Returning ColumnName rather than the input means the SQL uses the column
                ' spelling reported by the database.
                Return lTable.Columns(champ.Trim()).ColumnName
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, ("Utilisateur.NomColonneUtilisateurs"), LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
        ' Reached when the column is unknown or the table is missing from the result. The catch
        ' above also falls through to here.
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the same filters and connection choice as SelectUtilisateur, but selects only four
    ''' columns. A result from this method cannot be fed to ListeUtilisateur's row mapping.
    ''' </summary>
    Public Shared Function SelectUtilisateurWeb(Optional login As String = Nothing, Optional nom As String = Nothing, Optional prenom As String = Nothing, Optional cabinet As String = Nothing, Optional annulation As Boolean = False, Optional champRecherche As String = Nothing, Optional strRecherche As String = Nothing, Optional bdd As GestionBD = Nothing) As DataSet
        Dim lReturnValue As DataSet
        Dim lSql As String = String.Empty

        Dim lDs As DataSet = Nothing

        Dim lBdd As GestionBD
        If bdd IsNot Nothing Then
            lBdd = bdd
        Else
            lBdd = DorvoTor.ObjGestionBDClient
        End If

        ' Only login, names and password are returned. The filter columns below need not be in
        ' this list for the WHERE clause to use them.
        lSql += "SELECT ut_login,ut_nom,ut_prenom,ut_mdp"
        lSql += " FROM Utilisateurs "
        lSql += " WHERE ut_login <> " & Communs.DoubleLesQuotes("")

        ' Same rule as in SelectUtilisateur: True removes the cancellation filter entirely.
        If annulation Then
        Else
            lSql += " AND (ut_annulation = " & lBdd.RenvoiBoolean(False) & " OR ut_annulation" & lBdd.REQ_NULL & ")"
        End If

        If login <> Nothing Then
            lSql += " AND ut_login = " & Communs.DoubleLesQuotes(login)
        End If
        If nom <> Nothing Then
            lSql += " AND ut_nom LIKE " & Communs.DoubleLesQuotes("%" & nom & "%")
        End If
        If prenom <> Nothing Then
            lSql += " AND ut_prenom LIKE " & Communs.DoubleLesQuotes("%" & prenom & "%")
        End If
        If cabinet <> Nothing Then
            lSql += " AND ut_cabinet LIKE " & Communs.DoubleLesQuotes("%" & cabinet & "%")
        End If
        ' The field is validated the same way as in SelectUtilisateur, and an unknown field yields
        ' an empty DataSet with no tables.
        If champRecherche <> Nothing AndAlso strRecherche <> Nothing Then
            Dim lChamp As String = NomColonneUtilisateurs(champRecherche, lBdd)
            If lChamp Is Nothing Then Return New DataSet
            lSql += " AND " & lChamp & " LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%")
        End If

        Try
            If lBdd.ExecuteSelect(lSql, lDs, "Utilisateurs", "", 30) Then
                lReturnValue = lDs
            Else
                lReturnValue = New DataSet
            End If

        Catch ex As Exception

            LoggingManager.LogException(ex, ("Utilisateur.SelectUtilisateur : " & lSql), LoggingManager.eTypeLogApplication.Log_Seul)

            lReturnValue = New DataSet
        End Try

        Return lReturnValue

    End Function

    ''' <summary>
    ''' Runs SelectUtilisateur with the same filters and converts each row into a Utilisateur
    ''' through the property setters, parsing the licence strings back into flags. It returns an
    ''' ArrayList of those objects, or an empty ArrayList when anything fails. One bad row discards
    ''' the whole result, not just that row.
    ''' </summary>
    Public Shared Function ListeUtilisateur(Optional login As String = Nothing, Optional nom As String = Nothing, Optional prenom As String = Nothing, Optional cabinet As String = Nothing, Optional annulation As Boolean = False, Optional champRecherche As String = Nothing, Optional strRecherche As String = Nothing, Optional bdd As GestionBD = Nothing) As ArrayList
        Dim iReturnValue As ArrayList
        Dim lDs As DataSet
        Dim ligneDSalimenterEnObjet As Utilisateur
        Dim tab As New ArrayList

        Try

            Dim table() As String

            ' When this returns a DataSet with no tables, Tables("Utilisateurs") is Nothing and
            ' the Rows access below throws. The catch then returns an empty list.
            lDs = SelectUtilisateur(login, nom, prenom, cabinet, annulation, champRecherche, strRecherche, bdd)

            For index = 0 To lDs.Tables("Utilisateurs").Rows.Count - 1

                ' Each row starts from the parameterless constructor's defaults: the default
                ' connection, role Inconnu and all flags False. Columns that are NULL or unusable
                ' keep those defaults.
                ligneDSalimenterEnObjet = New Utilisateur
                ' Overrides the default connection only when the caller supplied one, so later
                ' Update or Delete calls on the object reach the same database.
                If bdd IsNot Nothing Then ligneDSalimenterEnObjet.Bdd = bdd

                ' Dates are assigned only when not DBNull. Convert.ToDateTime would throw on
                ' DBNull and end the whole listing.
                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateCreation")) Then
                    ligneDSalimenterEnObjet.DateCreation = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateCreation"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateModif")) Then
                    ligneDSalimenterEnObjet.DateModification = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateModif"))
                End If

                ' ToString turns DBNull into an empty string, and the setters then trim and cap. A
                ' stored login longer than 20 characters therefore comes back truncated.
                ligneDSalimenterEnObjet.UtilisateurCreation = lDs.Tables(0).Rows(index)("ut_utilCreation").ToString
                ligneDSalimenterEnObjet.UtilisateurModification = lDs.Tables(0).Rows(index)("ut_utilModif").ToString
                ligneDSalimenterEnObjet.Login = lDs.Tables(0).Rows(index)("ut_login").ToString
                ligneDSalimenterEnObjet.Nom = lDs.Tables(0).Rows(index)("ut_nom").ToString
                ligneDSalimenterEnObjet.Prenom = lDs.Tables(0).Rows(index)("ut_prenom").ToString
                ligneDSalimenterEnObjet.Mdp = lDs.Tables(0).Rows(index)("ut_mdp").ToString
                ligneDSalimenterEnObjet.Cabinet = lDs.Tables(0).Rows(index)("ut_cabinet").ToString
                ligneDSalimenterEnObjet.Logo = lDs.Tables(0).Rows(index)("ut_logo").ToString
                ligneDSalimenterEnObjet.Signature = lDs.Tables(0).Rows(index)("ut_signature").ToString

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_annulation")) Then
                    ' Assigned through an implicit conversion from the column value, so any value
                    ' VB can convert to Boolean is accepted, for example 1 becomes True.
                    ligneDSalimenterEnObjet.Annulation = lDs.Tables(0).Rows(index)("ut_annulation")
                End If

                'Liste des licences concédées à l'utilisateur
                'Licences temporaires en attendant la mise en place du module
                ligneDSalimenterEnObjet.Licences = lDs.Tables(0).Rows(index)("ut_licences").ToString
                ' A stored string such as 1;0;1; splits into 1, 0, 1 and a final empty token
                ' produced by the trailing separator. Empty tokens are skipped by the
                ' IsNullOrEmpty checks below.
                If Not String.IsNullOrEmpty(ligneDSalimenterEnObjet.Licences.Trim()) Then
                    table = ligneDSalimenterEnObjet.Licences.Split(_separ)
                    If table.Length > 0 Then
                        If Not String.IsNullOrEmpty(table(0).Trim()) Then
                            ' CType of the text "1" to Boolean gives True and "0" gives False.
                            ' Text such as "x" throws and aborts the whole listing.
                            ligneDSalimenterEnObjet.Logiciel01 = CType(table(0), Boolean)
                        End If
                    End If
                    If table.Length > 1 Then
                        If Not String.IsNullOrEmpty(table(1).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel02 = CType(table(1), Boolean)
                        End If
                    End If
                    If table.Length > 2 Then
                        If Not String.IsNullOrEmpty(table(2).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel03 = CType(table(2), Boolean)
                        End If
                    End If
                    If table.Length > 3 Then
                        If Not String.IsNullOrEmpty(table(3).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel04 = CType(table(3), Boolean)
                        End If
                    End If
                    If table.Length > 4 Then
                        If Not String.IsNullOrEmpty(table(4).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel05 = CType(table(4), Boolean)
                        End If
                    End If
                    If table.Length > 5 Then
                        If Not String.IsNullOrEmpty(table(5).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel06 = CType(table(5), Boolean)
                        End If
                    End If
                    If table.Length > 6 Then
                        If Not String.IsNullOrEmpty(table(6).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel07 = CType(table(6), Boolean)
                        End If
                    End If
                    If table.Length > 7 Then
                        If Not String.IsNullOrEmpty(table(7).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel08 = CType(table(7), Boolean)
                        End If
                    End If
                    If table.Length > 8 Then
                        If Not String.IsNullOrEmpty(table(8).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel09 = CType(table(8), Boolean)
                        End If
                    End If
                    If table.Length > 9 Then
                        If Not String.IsNullOrEmpty(table(9).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel10 = CType(table(9), Boolean)
                        End If
                    End If
                    If table.Length > 10 Then
                        If Not String.IsNullOrEmpty(table(10).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel11 = CType(table(10), Boolean)
                        End If
                    End If
                    If table.Length > 11 Then
                        If Not String.IsNullOrEmpty(table(11).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel12 = CType(table(11), Boolean)
                        End If
                    End If
                    If table.Length > 12 Then
                        If Not String.IsNullOrEmpty(table(12).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel13 = CType(table(12), Boolean)
                        End If
                    End If
                    If table.Length > 13 Then
                        If Not String.IsNullOrEmpty(table(13).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel14 = CType(table(13), Boolean)
                        End If
                    End If
                    If table.Length > 14 Then
                        If Not String.IsNullOrEmpty(table(14).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel15 = CType(table(14), Boolean)
                        End If
                    End If
                    If table.Length > 15 Then
                        If Not String.IsNullOrEmpty(table(15).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel16 = CType(table(15), Boolean)
                        End If
                    End If
                    If table.Length > 16 Then
                        If Not String.IsNullOrEmpty(table(16).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel17 = CType(table(16), Boolean)
                        End If
                    End If
                    If table.Length > 17 Then
                        If Not String.IsNullOrEmpty(table(17).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel18 = CType(table(17), Boolean)
                        End If
                    End If
                    If table.Length > 18 Then
                        If Not String.IsNullOrEmpty(table(18).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel19 = CType(table(18), Boolean)
                        End If
                    End If
                    If table.Length > 19 Then
                        If Not String.IsNullOrEmpty(table(19).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel20 = CType(table(19), Boolean)
                        End If
                    End If
                    If table.Length > 20 Then
                        If Not String.IsNullOrEmpty(table(20).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel21 = CType(table(20), Boolean)
                        End If
                    End If
                    If table.Length > 21 Then
                        If Not String.IsNullOrEmpty(table(21).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel22 = CType(table(21), Boolean)
                        End If
                    End If
                    If table.Length > 22 Then
                        If Not String.IsNullOrEmpty(table(22).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel23 = CType(table(22), Boolean)
                        End If
                    End If
                    If table.Length > 23 Then
                        If Not String.IsNullOrEmpty(table(23).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel24 = CType(table(23), Boolean)
                        End If
                    End If
                    If table.Length > 24 Then
                        If Not String.IsNullOrEmpty(table(24).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel25 = CType(table(24), Boolean)
                        End If
                    End If
                    If table.Length > 25 Then
                        If Not String.IsNullOrEmpty(table(25).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel26 = CType(table(25), Boolean)
                        End If
                    End If
                    If table.Length > 26 Then
                        If Not String.IsNullOrEmpty(table(26).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel27 = CType(table(26), Boolean)
                        End If
                    End If
                    If table.Length > 27 Then
                        If Not String.IsNullOrEmpty(table(27).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel28 = CType(table(27), Boolean)
                        End If
                    End If
                    If table.Length > 28 Then
                        If Not String.IsNullOrEmpty(table(28).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel29 = CType(table(28), Boolean)
                        End If
                    End If
                    ' Tokens beyond the thirtieth are ignored, so longer strings do not fail.
                    ' Shorter strings leave the missing flags False.
                    If table.Length > 29 Then
                        If Not String.IsNullOrEmpty(table(29).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel30 = CType(table(29), Boolean)
                        End If
                    End If

                End If

                'Liste des logiciels génératbles par l'utilisateur
                ligneDSalimenterEnObjet.LicencesGenerateur = lDs.Tables(0).Rows(index)("ut_licenceGenerateur").ToString
                ' Same positional parsing for the eleven generator tokens. A stored string with
                ' fewer tokens leaves the remaining Gene flags False.
                If Not String.IsNullOrEmpty(ligneDSalimenterEnObjet.LicencesGenerateur.Trim()) Then
                    table = ligneDSalimenterEnObjet.LicencesGenerateur.Split(_separ)
                    If table.Length > 0 Then
                        If Not String.IsNullOrEmpty(table(0).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel01Gene = CType(table(0), Boolean)
                        End If
                    End If
                    If table.Length > 1 Then
                        If Not String.IsNullOrEmpty(table(1).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel02Gene = CType(table(1), Boolean)
                        End If
                    End If
                    If table.Length > 2 Then
                        If Not String.IsNullOrEmpty(table(2).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel03Gene = CType(table(2), Boolean)
                        End If
                    End If
                    If table.Length > 3 Then
                        If Not String.IsNullOrEmpty(table(3).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel04Gene = CType(table(3), Boolean)
                        End If
                    End If
                    If table.Length > 4 Then
                        If Not String.IsNullOrEmpty(table(4).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel05Gene = CType(table(4), Boolean)
                        End If
                    End If
                    If table.Length > 5 Then
                        If Not String.IsNullOrEmpty(table(5).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel06Gene = CType(table(5), Boolean)
                        End If
                    End If
                    If table.Length > 6 Then
                        If Not String.IsNullOrEmpty(table(6).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel07Gene = CType(table(6), Boolean)
                        End If
                    End If
                    If table.Length > 7 Then
                        If Not String.IsNullOrEmpty(table(7).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel08Gene = CType(table(7), Boolean)
                        End If
                    End If
                    If table.Length > 8 Then
                        If Not String.IsNullOrEmpty(table(8).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel09Gene = CType(table(8), Boolean)
                        End If
                    End If
                    If table.Length > 9 Then
                        If Not String.IsNullOrEmpty(table(9).Trim()) Then
                            ligneDSalimenterEnObjet.Logiciel10Gene = CType(table(9), Boolean)
                        End If
                    End If
                    If table.Length > 10 Then
                        If Not String.IsNullOrEmpty(table(10).Trim()) Then
                            ' The eleventh token is the last one read. Anything after it,
                            ' including the trailing empty token, is ignored.
                            ligneDSalimenterEnObjet.Logiciel11Gene = CType(table(10), Boolean)
                        End If
                    End If
                End If

                ' Each licence date follows the DBNull guard used for the creation date. Slot
                ' numbers match the flag numbers.
                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel01")) Then
                    ligneDSalimenterEnObjet.DateLogiciel01 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel01"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel02")) Then
                    ligneDSalimenterEnObjet.DateLogiciel02 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel02"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel03")) Then
                    ligneDSalimenterEnObjet.DateLogiciel03 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel03"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel04")) Then
                    ligneDSalimenterEnObjet.DateLogiciel04 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel04"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel05")) Then
                    ligneDSalimenterEnObjet.DateLogiciel05 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel05"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel06")) Then
                    ligneDSalimenterEnObjet.DateLogiciel06 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel06"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel07")) Then
                    ligneDSalimenterEnObjet.DateLogiciel07 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel07"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel08")) Then
                    ligneDSalimenterEnObjet.DateLogiciel08 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel08"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel09")) Then
                    ligneDSalimenterEnObjet.DateLogiciel09 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel09"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel10")) Then
                    ligneDSalimenterEnObjet.DateLogiciel10 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel10"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel11")) Then
                    ligneDSalimenterEnObjet.DateLogiciel11 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel11"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel12")) Then
                    ligneDSalimenterEnObjet.DateLogiciel12 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel12"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel13")) Then
                    ligneDSalimenterEnObjet.DateLogiciel13 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel13"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel14")) Then
                    ligneDSalimenterEnObjet.DateLogiciel14 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel14"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel15")) Then
                    ligneDSalimenterEnObjet.DateLogiciel15 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel15"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel16")) Then
                    ligneDSalimenterEnObjet.DateLogiciel16 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel16"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel17")) Then
                    ligneDSalimenterEnObjet.DateLogiciel17 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel17"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel18")) Then
                    ligneDSalimenterEnObjet.DateLogiciel18 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel18"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel19")) Then
                    ligneDSalimenterEnObjet.DateLogiciel19 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel19"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel20")) Then
                    ligneDSalimenterEnObjet.DateLogiciel20 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel20"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel21")) Then
                    ligneDSalimenterEnObjet.DateLogiciel21 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel21"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel22")) Then
                    ligneDSalimenterEnObjet.DateLogiciel22 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel22"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel23")) Then
                    ligneDSalimenterEnObjet.DateLogiciel23 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel23"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel24")) Then
                    ligneDSalimenterEnObjet.DateLogiciel24 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel24"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel25")) Then
                    ligneDSalimenterEnObjet.DateLogiciel25 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel25"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel26")) Then
                    ligneDSalimenterEnObjet.DateLogiciel26 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel26"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel27")) Then
                    ligneDSalimenterEnObjet.DateLogiciel27 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel27"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel28")) Then
                    ligneDSalimenterEnObjet.DateLogiciel28 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel28"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel29")) Then
                    ligneDSalimenterEnObjet.DateLogiciel29 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel29"))
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateLogiciel30")) Then
                    ligneDSalimenterEnObjet.DateLogiciel30 = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateLogiciel30"))
                End If

                ' Unlike the constructor, these go through the setters, so loaded values are
                ' trimmed and capped at 50.
                ligneDSalimenterEnObjet.NomPoste = lDs.Tables(0).Rows(index)("ut_nomPoste").ToString
                ligneDSalimenterEnObjet.LoginWindows = lDs.Tables(0).Rows(index)("ut_loginWindows").ToString

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_dateEspace")) Then
                    ligneDSalimenterEnObjet.DateEspace = Convert.ToDateTime(lDs.Tables(0).Rows(index)("ut_dateEspace"))
                End If

                ' The stored number is cast straight to the enum without checking it against the
                ' named members.
                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_roleParDefaut")) Then
                    ligneDSalimenterEnObjet.RoleParDefaut = CType(lDs.Tables(0).Rows(index)("ut_roleParDefaut"), DorvoTor.eRole)
                End If

                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_typeConnexion")) Then
                    ' The same unchecked cast, to the nested eTypeConnexion enum, where 1 is
                    ' Espace and 2 is LDAP.
                    ligneDSalimenterEnObjet.typeConnexion = CType(lDs.Tables(0).Rows(index)("ut_typeConnexion"), Utilisateur.eTypeConnexion)
                End If

                ' The image and font-name columns are assigned from the raw column value, with no
                ' ToString and no trimming, once DBNull is ruled out.
                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_imageLogo")) Then
                    ligneDSalimenterEnObjet.ImageLogoRapport = lDs.Tables(0).Rows(index)("ut_imageLogo")
                End If
                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_ImageBandeau")) Then
                    ligneDSalimenterEnObjet.ImagebandeauRapport = lDs.Tables(0).Rows(index)("ut_ImageBandeau")
                End If
                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_ImageFond")) Then
                    ligneDSalimenterEnObjet.ImageFondRapport = lDs.Tables(0).Rows(index)("ut_ImageFond")
                End If
                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_Titre1Police")) Then
                    ligneDSalimenterEnObjet.Titre1Police = lDs.Tables(0).Rows(index)("ut_Titre1Police")
                End If
                ' IsNumeric is false for DBNull, so a NULL size leaves 0. A numeric value is
                ' converted implicitly to Integer.
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Titre1Taille")) Then
                    ligneDSalimenterEnObjet.Titre1Taille = lDs.Tables(0).Rows(index)("ut_Titre1Taille")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Titre1Couleur")) Then
                    ' Rebuilds the colour from its stored ARGB integer, the inverse of the ToArgb
                    ' used by Insert and Update.
                    ligneDSalimenterEnObjet.Titre1Couleur = Color.FromArgb(lDs.Tables(0).Rows(index)("ut_Titre1Couleur"))
                End If
                ' Numeric flag columns are converted implicitly to Boolean, so any non-zero value
                ' reads as True.
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Titre1Gras")) Then
                    ligneDSalimenterEnObjet.Titre1Gras = lDs.Tables(0).Rows(index)("ut_Titre1Gras")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Titre1Souligne")) Then
                    ligneDSalimenterEnObjet.Titre1Souligne = lDs.Tables(0).Rows(index)("ut_Titre1Souligne")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Titre1Italique")) Then
                    ligneDSalimenterEnObjet.Titre1Italique = lDs.Tables(0).Rows(index)("ut_Titre1Italique")
                End If
                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_Titre2Police")) Then
                    ligneDSalimenterEnObjet.Titre2Police = lDs.Tables(0).Rows(index)("ut_Titre2Police")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Titre2Taille")) Then
                    ligneDSalimenterEnObjet.Titre2Taille = lDs.Tables(0).Rows(index)("ut_Titre2Taille")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Titre2Couleur")) Then
                    ligneDSalimenterEnObjet.Titre2Couleur = Color.FromArgb(lDs.Tables(0).Rows(index)("ut_Titre2Couleur"))
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Titre2Gras")) Then
                    ligneDSalimenterEnObjet.Titre2Gras = lDs.Tables(0).Rows(index)("ut_Titre2Gras")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Titre2Souligne")) Then
                    ligneDSalimenterEnObjet.Titre2Souligne = lDs.Tables(0).Rows(index)("ut_Titre2Souligne")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Titre2Italique")) Then
                    ligneDSalimenterEnObjet.Titre2Italique = lDs.Tables(0).Rows(index)("ut_Titre2Italique")
                End If
                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_Texte1Police")) Then
                    ligneDSalimenterEnObjet.Texte1Police = lDs.Tables(0).Rows(index)("ut_Texte1Police")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Texte1Taille")) Then
                    ligneDSalimenterEnObjet.Texte1Taille = lDs.Tables(0).Rows(index)("ut_Texte1Taille")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Texte1Couleur")) Then
                    ligneDSalimenterEnObjet.Texte1Couleur = Color.FromArgb(lDs.Tables(0).Rows(index)("ut_Texte1Couleur"))
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Texte1Gras")) Then
                    ligneDSalimenterEnObjet.Texte1Gras = lDs.Tables(0).Rows(index)("ut_Texte1Gras")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Texte1Souligne")) Then
                    ligneDSalimenterEnObjet.Texte1Souligne = lDs.Tables(0).Rows(index)("ut_Texte1Souligne")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Texte1Italique")) Then
                    ligneDSalimenterEnObjet.Texte1Italique = lDs.Tables(0).Rows(index)("ut_Texte1Italique")
                End If
                If Not IsDBNull(lDs.Tables(0).Rows(index)("ut_Texte2Police")) Then
                    ligneDSalimenterEnObjet.Texte2Police = lDs.Tables(0).Rows(index)("ut_Texte2Police")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Texte2Taille")) Then
                    ligneDSalimenterEnObjet.Texte2Taille = lDs.Tables(0).Rows(index)("ut_Texte2Taille")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Texte2Couleur")) Then
                    ligneDSalimenterEnObjet.Texte2Couleur = Color.FromArgb(lDs.Tables(0).Rows(index)("ut_Texte2Couleur"))
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Texte2Gras")) Then
                    ligneDSalimenterEnObjet.Texte2Gras = lDs.Tables(0).Rows(index)("ut_Texte2Gras")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Texte2Souligne")) Then
                    ligneDSalimenterEnObjet.Texte2Souligne = lDs.Tables(0).Rows(index)("ut_Texte2Souligne")
                End If
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_Texte2Italique")) Then
                    ligneDSalimenterEnObjet.Texte2Italique = lDs.Tables(0).Rows(index)("ut_Texte2Italique")
                End If

                ' Unlike the font flags, these three flags are set to False explicitly when the
                ' value is not numeric.
                If IsNumeric(lDs.Tables(0).Rows(index)("ut_PersonnalisationRapportActive")) Then
                    ligneDSalimenterEnObjet.PersonnalisationRapportActive = lDs.Tables(0).Rows(index)("ut_PersonnalisationRapportActive")
                Else
                    ligneDSalimenterEnObjet.PersonnalisationRapportActive = False
                End If

                ' A NULL header becomes an empty string here, whereas the font-name properties
                ' stay Nothing when their column is NULL.
                ligneDSalimenterEnObjet.TexteEntete = lDs.Tables(0).Rows(index)("ut_TexteEntete").ToString

                If IsNumeric(lDs.Tables(0).Rows(index)("ut_NumeroPageDansEntete")) Then
                    ligneDSalimenterEnObjet.NumeroPageDansEntete = lDs.Tables(0).Rows(index)("ut_NumeroPageDansEntete")
                Else
                    ligneDSalimenterEnObjet.NumeroPageDansEntete = False
                End If

                ligneDSalimenterEnObjet.TextePied = lDs.Tables(0).Rows(index)("ut_TextePied").ToString

                If IsNumeric(lDs.Tables(0).Rows(index)("ut_NumeroPageDansPied")) Then
                    ligneDSalimenterEnObjet.NumeroPageDansPied = lDs.Tables(0).Rows(index)("ut_NumeroPageDansPied")
                Else
                    ligneDSalimenterEnObjet.NumeroPageDansPied = False
                End If

                tab.Add(ligneDSalimenterEnObjet)

            Next
            ' The list is returned only after every row converted without error.
            iReturnValue = tab
        Catch ex As Exception

            ' Any failure, whether a missing column, a bad licence token or an absent table, is
            ' logged and replaced by an empty list. Callers cannot tell "no users" from "error".
            LoggingManager.LogException(ex, ("Utilisateur.ListeUtilisateur"), LoggingManager.eTypeLogApplication.Log_Seul)

            iReturnValue = New ArrayList
        End Try

        Return iReturnValue

    End Function

    ''' <summary>
    ''' Counts, among active users, how many have each of the thirty usable licences set. It returns
    ''' an ArrayList of thirty integers where element 0 is the count for Logiciel01, or an empty
    ''' ArrayList on failure. A Count of 30 therefore signals success.
    ''' </summary>
    Public Shared Function RenvoiLicencesUtilisees(Optional bdd As GestionBD = Nothing) As ArrayList
        Dim iReturnValue As ArrayList
        Dim lSql As String = String.Empty

        Dim lDs As DataSet = Nothing
        Dim lLicences As String = String.Empty

        Dim lTable() As String
        ' One counter per licence slot, in the same order as the flags. Each one is incremented
        ' once per user whose token at that position is true.
        Dim lLicencesUtilisees01 = 0
        Dim lLicencesUtilisees02 = 0
        Dim lLicencesUtilisees03 = 0
        Dim lLicencesUtilisees04 = 0
        Dim lLicencesUtilisees05 = 0

        Dim lLicencesUtilisees06 = 0
        Dim lLicencesUtilisees07 = 0
        Dim lLicencesUtilisees08 = 0
        Dim lLicencesUtilisees09 = 0
        Dim lLicencesUtilisees10 = 0

        Dim lLicencesUtilisees11 = 0
        Dim lLicencesUtilisees12 = 0
        Dim lLicencesUtilisees13 = 0
        Dim lLicencesUtilisees14 = 0
        Dim lLicencesUtilisees15 = 0

        Dim lLicencesUtilisees16 = 0
        Dim lLicencesUtilisees17 = 0
        Dim lLicencesUtilisees18 = 0
        Dim lLicencesUtilisees19 = 0
        Dim lLicencesUtilisees20 = 0

        Dim lLicencesUtilisees21 = 0
        Dim lLicencesUtilisees22 = 0
        Dim lLicencesUtilisees23 = 0
        Dim lLicencesUtilisees24 = 0
        Dim lLicencesUtilisees25 = 0

        Dim lLicencesUtilisees26 = 0
        Dim lLicencesUtilisees27 = 0
        Dim lLicencesUtilisees28 = 0
        Dim lLicencesUtilisees29 = 0
        Dim lLicencesUtilisees30 = 0

        Dim lBdd As GestionBD
        If bdd IsNot Nothing Then
            lBdd = bdd
        Else
            lBdd = DorvoTor.ObjGestionBDClient
        End If

        Try

            ' Active means ut_annulation false or NULL, the same test the shared selects use by
            ' default. Cancelled users never consume a licence in these counts.
            lSql = "SELECT ut_licences FROM Utilisateurs WHERE (ut_annulation = " & lBdd.RenvoiBoolean(False) & " OR ut_annulation" & lBdd.REQ_NULL & ")"

            ' A failed select leaves a DataSet without a Licences table. The loop header then
            ' throws, and the catch returns an empty list rather than thirty zeros.
            If lBdd.ExecuteSelect(lSql, lDs, "Licences", "", 30) = False Then lDs = New DataSet

            For index = 0 To lDs.Tables("Licences").Rows.Count - 1

                lLicences = lDs.Tables(0).Rows(index)("ut_licences").ToString
                ' Users with an empty or blank ut_licences are skipped entirely and add nothing to
                ' any counter.
                If Not String.IsNullOrEmpty(lLicences.Trim()) Then
                    lTable = lLicences.Split(_separ)
                    If lTable.Length > 0 Then
                        If Not String.IsNullOrEmpty(lTable(0).Trim()) Then
                            ' Same parsing rule as ListeUtilisateur: "1" counts, "0" does not, and
                            ' a non-Boolean token throws and discards all counts.
                            If CType(lTable(0), Boolean) Then
                                lLicencesUtilisees01 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 1 Then
                        If Not String.IsNullOrEmpty(lTable(1).Trim()) Then
                            If CType(lTable(1), Boolean) Then
                                lLicencesUtilisees02 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 2 Then
                        If Not String.IsNullOrEmpty(lTable(2).Trim()) Then
                            If CType(lTable(2), Boolean) Then
                                lLicencesUtilisees03 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 3 Then
                        If Not String.IsNullOrEmpty(lTable(3).Trim()) Then
                            If CType(lTable(3), Boolean) Then
                                lLicencesUtilisees04 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 4 Then
                        If Not String.IsNullOrEmpty(lTable(4).Trim()) Then
                            If CType(lTable(4), Boolean) Then
                                lLicencesUtilisees05 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 5 Then
                        If Not String.IsNullOrEmpty(lTable(5).Trim()) Then
                            If CType(lTable(5), Boolean) Then
                                lLicencesUtilisees06 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 6 Then
                        If Not String.IsNullOrEmpty(lTable(6).Trim()) Then
                            If CType(lTable(6), Boolean) Then
                                lLicencesUtilisees07 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 7 Then
                        If Not String.IsNullOrEmpty(lTable(7).Trim()) Then
                            If CType(lTable(7), Boolean) Then
                                lLicencesUtilisees08 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 8 Then
                        If Not String.IsNullOrEmpty(lTable(8).Trim()) Then
                            If CType(lTable(8), Boolean) Then
                                lLicencesUtilisees09 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 9 Then
                        If Not String.IsNullOrEmpty(lTable(9).Trim()) Then
                            If CType(lTable(9), Boolean) Then
                                lLicencesUtilisees10 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 10 Then
                        If Not String.IsNullOrEmpty(lTable(10).Trim()) Then
                            If CType(lTable(10), Boolean) Then
                                lLicencesUtilisees11 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 11 Then
                        If Not String.IsNullOrEmpty(lTable(11).Trim()) Then
                            If CType(lTable(11), Boolean) Then
                                lLicencesUtilisees12 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 12 Then
                        If Not String.IsNullOrEmpty(lTable(12).Trim()) Then
                            If CType(lTable(12), Boolean) Then
                                lLicencesUtilisees13 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 13 Then
                        If Not String.IsNullOrEmpty(lTable(13).Trim()) Then
                            If CType(lTable(13), Boolean) Then
                                lLicencesUtilisees14 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 14 Then
                        If Not String.IsNullOrEmpty(lTable(14).Trim()) Then
                            If CType(lTable(14), Boolean) Then
                                lLicencesUtilisees15 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 15 Then
                        If Not String.IsNullOrEmpty(lTable(15).Trim()) Then
                            If CType(lTable(15), Boolean) Then
                                lLicencesUtilisees16 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 16 Then
                        If Not String.IsNullOrEmpty(lTable(16).Trim()) Then
                            If CType(lTable(16), Boolean) Then
                                lLicencesUtilisees17 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 17 Then
                        If Not String.IsNullOrEmpty(lTable(17).Trim()) Then
                            If CType(lTable(17), Boolean) Then
                                lLicencesUtilisees18 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 18 Then
                        If Not String.IsNullOrEmpty(lTable(18).Trim()) Then
                            If CType(lTable(18), Boolean) Then
                                lLicencesUtilisees19 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 19 Then
                        If Not String.IsNullOrEmpty(lTable(19).Trim()) Then
                            If CType(lTable(19), Boolean) Then
                                lLicencesUtilisees20 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 20 Then
                        If Not String.IsNullOrEmpty(lTable(20).Trim()) Then
                            If CType(lTable(20), Boolean) Then
                                lLicencesUtilisees21 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 21 Then
                        If Not String.IsNullOrEmpty(lTable(21).Trim()) Then
                            If CType(lTable(21), Boolean) Then
                                lLicencesUtilisees22 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 22 Then
                        If Not String.IsNullOrEmpty(lTable(22).Trim()) Then
                            If CType(lTable(22), Boolean) Then
                                lLicencesUtilisees23 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 23 Then
                        If Not String.IsNullOrEmpty(lTable(23).Trim()) Then
                            If CType(lTable(23), Boolean) Then
                                lLicencesUtilisees24 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 24 Then
                        If Not String.IsNullOrEmpty(lTable(24).Trim()) Then
                            If CType(lTable(24), Boolean) Then
                                lLicencesUtilisees25 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 25 Then
                        If Not String.IsNullOrEmpty(lTable(25).Trim()) Then
                            If CType(lTable(25), Boolean) Then
                                lLicencesUtilisees26 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 26 Then
                        If Not String.IsNullOrEmpty(lTable(26).Trim()) Then
                            If CType(lTable(26), Boolean) Then
                                lLicencesUtilisees27 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 27 Then
                        If Not String.IsNullOrEmpty(lTable(27).Trim()) Then
                            If CType(lTable(27), Boolean) Then
                                lLicencesUtilisees28 += 1
                            End If
                        End If
                    End If
                    If lTable.Length > 28 Then
                        If Not String.IsNullOrEmpty(lTable(28).Trim()) Then
                            If CType(lTable(28), Boolean) Then
                                lLicencesUtilisees29 += 1
                            End If
                        End If
                    End If
                    ' Tokens after the thirtieth are never examined, so longer strings still count
                    ' correctly for the first thirty slots.
                    If lTable.Length > 29 Then
                        If Not String.IsNullOrEmpty(lTable(29).Trim()) Then
                            If CType(lTable(29), Boolean) Then
                                lLicencesUtilisees30 += 1
                            End If
                        End If
                    End If
                End If

            Next

            ' For example, two active users stored as 1;0;1; and 1;1;0; give 2, 1, 1 followed by
            ' twenty-seven zeros.
            iReturnValue = New ArrayList From {lLicencesUtilisees01, lLicencesUtilisees02, lLicencesUtilisees03, lLicencesUtilisees04, lLicencesUtilisees05,
                lLicencesUtilisees06, lLicencesUtilisees07, lLicencesUtilisees08, lLicencesUtilisees09, lLicencesUtilisees10,
                lLicencesUtilisees11, lLicencesUtilisees12, lLicencesUtilisees13, lLicencesUtilisees14, lLicencesUtilisees15,
                lLicencesUtilisees16, lLicencesUtilisees17, lLicencesUtilisees18, lLicencesUtilisees19, lLicencesUtilisees20,
                lLicencesUtilisees21, lLicencesUtilisees22, lLicencesUtilisees23, lLicencesUtilisees24, lLicencesUtilisees25,
                lLicencesUtilisees26, lLicencesUtilisees27, lLicencesUtilisees28, lLicencesUtilisees29, lLicencesUtilisees30}

        Catch ex As Exception

            LoggingManager.LogException(ex, ("Utilisateur.RenvoiLicencesUtilisees"), LoggingManager.eTypeLogApplication.Log_Seul)

            ' The empty list on failure is how callers can distinguish an error from every count
            ' being zero.
            iReturnValue = New ArrayList
        End Try

        Return iReturnValue

    End Function

    ''' <summary>
    ''' Looks up this user's role for one client in ClientsUtilisateurs. It returns the cu_role of
    ''' the first matching row, or Inconnu when no row matches or anything fails, so Inconnu covers
    ''' both "not linked" and "error".
    ''' </summary>
    Public Function EnCharge(codeClient As String) As DorvoTor.eRole
        Dim iReturnValue As DorvoTor.eRole
        Dim lSql As String = String.Empty

        Dim lDs As DataSet = Nothing

        Try

            ' Matches on the login through the Login property, so the object must already hold the
            ' user's login before this call.
            lSql = "SELECT cu_role FROM ClientsUtilisateurs WHERE cu_codeClient = " & Communs.DoubleLesQuotes(codeClient) & " AND cu_loginUtilisateur = " & Communs.DoubleLesQuotes(Login)

            ' A failed select is replaced by an empty DataSet, whose missing table makes the next
            ' line throw and end up as Inconnu.
            If Me.Bdd.ExecuteSelect(lSql, lDs, "ClientsUtilisateurs", "", 30) = False Then lDs = New DataSet

            ' With duplicate links for the same client and user, only the first row returned
            ' decides the role.
            If lDs.Tables("ClientsUtilisateurs").Rows.Count > 0 Then
                iReturnValue = CType(lDs.Tables(0).Rows(0)("cu_role"), DorvoTor.eRole)
            Else
                ' Returned when the link exists nowhere, which is the same result as a failure.
                iReturnValue = DorvoTor.eRole.Inconnu
            End If

        Catch ex As Exception

            LoggingManager.LogException(ex, ("Utilisateur.EnCharge"), LoggingManager.eTypeLogApplication.Log_Seul)

            iReturnValue = DorvoTor.eRole.Inconnu
        End Try

        Return iReturnValue

    End Function

    ''' <summary>
    ''' MemberwiseClone copies every field, so value types such as flags, dates and colours become
    ''' independent. The Bdd reference is shared, meaning a transaction started through one copy is
    ''' visible through the other.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

#End Region


#Region "Types"

    ''' <summary>
    ''' Values are stored numerically in ut_typeConnexion. Changing a member's number would make
    ''' existing rows read back as a different connection type.
    ''' </summary>
    Public Enum eTypeConnexion
        Espace = 1
        LDAP = 2
    End Enum

#End Region


End Class
