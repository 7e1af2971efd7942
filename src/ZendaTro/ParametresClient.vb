Imports System.Data
Imports System.Drawing
Imports ZendaTro.Welvovo.Core

''' <summary>
''' Holds the one settings row of table parametresClient, the row with pc_code = 1, as plain
''' fields. ListeParametresClient builds an instance from that row. The caller changes
''' properties, and UpdateParametresClient writes every column back from the fields. Because the
''' update always rewrites the whole row, an instance loaded earlier overwrites any column
''' changed since it was loaded, including the four backup columns that
''' EnregistrerParametresSauvegarde writes on its own.
''' </summary>
Public Class ParametresClient
    Implements ICloneable

    ''' <summary>
    ''' Saved as its integer in pc_type and read back with CType. A new instance starts at
    ''' Inconnu (0) because an enum field defaults to zero. CType does not check the value, so a
    ''' stored 5 comes back as eTypeClient 5, not Inconnu. Renumbering members changes the
    ''' meaning of rows already saved.
    ''' </summary>
    Public Enum eTypeClient
        Inconnu = 0
        Assureur = 1
        Expert = 2
    End Enum
    ''' <summary>
    ''' Used by two fields: _typeInstallXpeo, saved in pc_typeInstall, and _typeInstallPossible,
    ''' saved in pc_typeInstallPossible. Both are written and read as plain integers, so the
    ''' member values must stay 0, 1 and 2 for existing rows to keep their meaning.
    ''' </summary>
    Public Enum eTypeInstallXpeo
        Inconnu = 0
        Monoposte = 1
        Reseau = 2
    End Enum
    ''' <summary>
    ''' Has the same numbering as eTypeInstallXpeo but is its own type, saved in
    ''' pc_typeInstallDordabex. Converting between the two enums would need an explicit cast by
    ''' number; nothing in this class does that.
    ''' </summary>
    Public Enum eTypeInstallDordabex
        Inconnu = 0
        Monoposte = 1
        Reseau = 2
    End Enum
    ''' <summary>
    ''' Saved as its integer in pc_typeInternet. A null column leaves the field at Inconnu (0)
    ''' after loading, because ListeParametresClient skips null columns.
    ''' </summary>
    Public Enum eTypeInternet
        Inconnu = 0
        ADSL = 1
        RTC = 2
    End Enum

    ''' <summary>
    ''' Path fields hold Nothing on a freshly constructed instance until their setter runs.
    ''' After ListeParametresClient they are never Nothing, because every column is passed
    ''' through ToString and then a setter that turns Nothing into an empty string.
    ''' </summary>
    Private _cheminPrincipal As String
    Private _cheminFichesActions As String
    Private _cheminReseau As String
    Private _cheminDordabex As String
    Private _IdClientRaldavia As String
    ''' <summary>
    ''' Saved in pc_idClient as an ordinary column. It is not the key used to find the row: both
    ''' load and save always target pc_code = 1, whatever this number holds.
    ''' </summary>
    Private _IdClient As Integer
    Private _codeClient As String
    Private _nom As String
    ''' <summary>
    ''' Read and written through Mdp, which trims it and keeps at most 20 characters. It is
    ''' written to pc_mdp in the same UPDATE as every other column.
    ''' </summary>
    Private _mdp As String
    Private _type As eTypeClient
    Private _nbUtilisateurs As Integer
    ''' <summary>
    ''' The three date fields stay at Date.MinValue on a new instance, and also after loading
    ''' when their column is null. Communs.FormatDate receives that MinValue on the next save.
    ''' </summary>
    Private _dateExpirationLicence As Date
    Private _numLicenceActuelle As String
    Private _dateDerniereConnectionOK As Date
    Private _dateDernierRappel As Date
    Private _ValiditeMAJ As Integer
    Private _dureeRappel As Integer
    ''' <summary>
    ''' Derived value. UpdateParametresClient rebuilds it from _logiciel01 to _logiciel30 before
    ''' writing pc_licences, so anything assigned through Licences is lost at the next save.
    ''' When loading, the string is split back into those 30 counters.
    ''' </summary>
    Private _licences As String
    ''' <summary>
    ''' May be Nothing. The importDonneesDordabex getter then returns a default of seven zero
    ''' fields, and that default is also what gets saved.
    ''' </summary>
    Private _importDonneesDordabex As String
    ''' <summary>
    ''' Desktop licence counts, one per module slot. Field n is the nth ';'-separated value of
    ''' pc_licences. A value of 0 makes UpdateParametresClient(web:=False) set the matching
    ''' LogicielNN right to False for every user.
    ''' </summary>
    Private _logiciel01 As Integer
    Private _logiciel02 As Integer
    Private _logiciel03 As Integer
    Private _logiciel04 As Integer
    Private _logiciel05 As Integer
    Private _logiciel06 As Integer
    Private _logiciel07 As Integer
    Private _logiciel08 As Integer
    Private _logiciel09 As Integer
    Private _logiciel10 As Integer
    Private _logiciel11 As Integer
    Private _logiciel12 As Integer
    Private _logiciel13 As Integer
    Private _logiciel14 As Integer
    Private _logiciel15 As Integer
    Private _logiciel16 As Integer
    Private _logiciel17 As Integer
    Private _logiciel18 As Integer
    Private _logiciel19 As Integer
    Private _logiciel20 As Integer
    Private _logiciel21 As Integer
    Private _logiciel22 As Integer
    Private _logiciel23 As Integer
    Private _logiciel24 As Integer
    Private _logiciel25 As Integer
    Private _logiciel26 As Integer
    Private _logiciel27 As Integer
    Private _logiciel28 As Integer
    Private _logiciel29 As Integer
    Private _logiciel30 As Integer
    Private _typeInstallXpeo As eTypeInstallXpeo
    Private _typeInstallDordabex As eTypeInstallDordabex
    ''' <summary>
    ''' Typed with eTypeInstallXpeo, not with an enum of its own, so it takes the same three
    ''' values as _typeInstallXpeo.
    ''' </summary>
    Private _typeInstallPossible As eTypeInstallXpeo
    Private _actif As Boolean
    Private _commentaires As String
    ''' <summary>
    ''' Web licence counts, parallel to _logiciel01 to _logiciel30 and serialized into
    ''' pc_licencesw in the same format. UpdateParametresClient(web:=True) tests these counters
    ''' instead of the desktop ones, but it clears the same user properties, Logiciel01 to
    ''' Logiciel30.
    ''' </summary>
    Private _logiciel01w As Integer
    Private _logiciel02w As Integer
    Private _logiciel03w As Integer
    Private _logiciel04w As Integer
    Private _logiciel05w As Integer
    Private _logiciel06w As Integer
    Private _logiciel07w As Integer
    Private _logiciel08w As Integer
    Private _logiciel09w As Integer
    Private _logiciel10w As Integer
    Private _logiciel11w As Integer
    Private _logiciel12w As Integer
    Private _logiciel13w As Integer
    Private _logiciel14w As Integer
    Private _logiciel15w As Integer
    Private _logiciel16w As Integer
    Private _logiciel17w As Integer
    Private _logiciel18w As Integer
    Private _logiciel19w As Integer
    Private _logiciel20w As Integer
    Private _logiciel21w As Integer
    Private _logiciel22w As Integer
    Private _logiciel23w As Integer
    Private _logiciel24w As Integer
    Private _logiciel25w As Integer
    Private _logiciel26w As Integer
    Private _logiciel27w As Integer
    Private _logiciel28w As Integer
    Private _logiciel29w As Integer
    Private _logiciel30w As Integer
    ''' <summary>
    ''' Web counterpart of _licences. It is rebuilt from the 30 web counters on every save and
    ''' split back into them on load.
    ''' </summary>
    Private _licencesw As String
    ''' <summary>
    ''' Set through UrlWeb, which trims it and caps it at 300 characters. After loading it is
    ''' never empty, because ListeParametresClient substitutes a fixed default address for an
    ''' empty column.
    ''' </summary>
    Private _urlWeb As String
    Private _premiereInstallation As Boolean
    Private _typeInternet As eTypeInternet
    Private _majLocales As Boolean
    Private _cheminMAJ As String
    Private _referentMajLocales As Boolean
    Private _visibiliteFicheClient As Boolean
    Private _authentificationLDAP As Boolean
    Private _serveurLDAP As String
    Private _domaineLDAP As String

    ''' <summary>
    ''' The three report image values are kept exactly as given, with no trimming and no length
    ''' cap, and are saved through DoubleLesQuotes.
    ''' </summary>
    Private _imageLogoRapport As String
    Private _imagebandeauRapport As String
    Private _imageFondRapport As String

    ''' <summary>
    ''' Each of the four text styles (titre1, titre2, texte1, texte2) has the same six settings.
    ''' Font names are loaded only when the column is not null. Sizes, colours and the bold,
    ''' italic and underline flags are loaded only when IsNumeric accepts the column.
    ''' </summary>
    Private _titre1Police As String
    Private _titre1Taille As Integer
    ''' <summary>
    ''' Colour fields are saved as the signed 32-bit ARGB integer from Color.ToArgb and rebuilt
    ''' with Color.FromArgb. A colour never set is Color.Empty, whose ToArgb is 0, so it reloads
    ''' as fully transparent black.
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
    ''' Loaded as False whenever its column is null or not numeric; the same applies to the two
    ''' page-number flags below.
    ''' </summary>
    Private _personnalisationRapportActive As Boolean

    Private _texteEntete As String
    Private _numeroPageDansEntete As Boolean

    Private _textePied As String
    Private _numeroPageDansPied As Boolean

    ''' <summary>
    ''' These four backup fields are written by UpdateParametresClient from this instance.
    ''' EnregistrerParametresSauvegarde writes the same four columns directly, without using any
    ''' instance.
    ''' </summary>
    Private _sauvegardeChemin As String
    Private _sauvegardeMotDePasse As String
    Private _sauvegardeDemarrage As Boolean
    Private _sauvegardeFermeture As Boolean

    ''' <summary>
    ''' Shared by every instance and used both to join and to split the licence strings.
    ''' Changing it changes the saved format, and strings already stored with the old separator
    ''' would no longer split into 30 values.
    ''' </summary>
    Private Shared _separ As String = ";"

#Region " Propriétés "

    Public Property IdClientRaldavia() As String
        Get
            Return Me._IdClientRaldavia
        End Get
        Set(ByVal value As String)
            Me._IdClientRaldavia = value
        End Set
    End Property

    Public Property IdClient() As Integer
        Get
            Return Me._IdClient
        End Get
        Set(ByVal value As Integer)
            Me._IdClient = value
        End Set
    End Property

    ''' <summary>
    ''' Trims the value, then keeps at most 300 characters. For example, "  C:\Data  " is stored
    ''' as "C:\Data", and a 320-character trimmed path keeps its first 300 characters. Nothing
    ''' becomes an empty string, so the getter returns Nothing only on an instance whose setter
    ''' never ran.
    ''' </summary>
    Public Property CheminPrincipal() As String
        Get
            Return Me._cheminPrincipal
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._cheminPrincipal = String.Empty
            ElseIf Value.Trim.Length <= 300 Then
                Me._cheminPrincipal = Value.Trim
            Else
                Me._cheminPrincipal = Value.Trim.Substring(0, 300)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same normalisation as CheminPrincipal: Nothing becomes empty, the value is trimmed, and
    ''' anything past 300 characters is cut.
    ''' </summary>
    Public Property CheminReseau() As String
        Get
            Return Me._cheminReseau
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._cheminReseau = String.Empty
            ElseIf Value.Trim.Length <= 300 Then
                Me._cheminReseau = Value.Trim
            Else
                Me._cheminReseau = Value.Trim.Substring(0, 300)
            End If
        End Set
    End Property

    Public Property CheminDordabex() As String
        Get
            Return Me._cheminDordabex
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._cheminDordabex = String.Empty
            ElseIf Value.Trim.Length <= 300 Then
                Me._cheminDordabex = Value.Trim
            Else
                Me._cheminDordabex = Value.Trim.Substring(0, 255)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same normalisation as CheminPrincipal: Nothing becomes empty, the value is trimmed, and
    ''' at most 300 characters are kept.
    ''' </summary>
    Public Property CheminFichesActions() As String
        Get
            Return Me._cheminFichesActions
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._cheminFichesActions = String.Empty
            ElseIf Value.Trim.Length <= 300 Then
                Me._cheminFichesActions = Value.Trim
            Else
                Me._cheminFichesActions = Value.Trim.Substring(0, 300)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed and capped at 20 characters. A 25-character code keeps its first 20, and "  AB12
    ''' " is stored as "AB12".
    ''' </summary>
    Public Property CodeClient() As String
        Get
            Return Me._codeClient
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._codeClient = String.Empty
            ElseIf Value.Trim.Length <= 20 Then
                Me._codeClient = Value.Trim
            Else
                Me._codeClient = Value.Trim.Substring(0, 20)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed and capped at 50 characters; Nothing becomes an empty string.
    ''' </summary>
    Public Property Nom() As String
        Get
            Return Me._nom
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._nom = String.Empty
            ElseIf Value.Trim.Length <= 50 Then
                Me._nom = Value.Trim
            Else
                Me._nom = Value.Trim.Substring(0, 50)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed and capped at 20 characters like CodeClient, so leading and trailing spaces in
    ''' the given value are not kept.
    ''' </summary>
    Public Property Mdp() As String
        Get
            Return Me._mdp
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._mdp = String.Empty
            ElseIf Value.Trim.Length <= 20 Then
                Me._mdp = Value.Trim
            Else
                Me._mdp = Value.Trim.Substring(0, 20)
            End If
        End Set
    End Property

    Public Property Type() As eTypeClient
        Get
            Return Me._type
        End Get
        Set(ByVal value As eTypeClient)
            Me._type = value
        End Set
    End Property

    ''' <summary>
    ''' No range check: a negative or zero count is stored and saved as given.
    ''' </summary>
    Public Property NombreUtilisateurs() As Integer
        Get
            Return _nbUtilisateurs
        End Get
        Set(ByVal Value As Integer)
            Me._nbUtilisateurs = Value
        End Set
    End Property

    Public Property DateExpirationLicence() As Date
        Get
            Return Me._dateExpirationLicence
        End Get
        Set(ByVal Value As Date)
            If Value = Date.MinValue Then
                Me._dateExpirationLicence = Date.MinValue
            Else
                Me._dateExpirationLicence = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed and capped at 100 characters; Nothing becomes an empty string.
    ''' </summary>
    Public Property NumeroLicenceActuelle() As String
        Get
            Return Me._numLicenceActuelle
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._numLicenceActuelle = String.Empty
            ElseIf Value.Trim.Length <= 100 Then
                Me._numLicenceActuelle = Value.Trim
            Else
                Me._numLicenceActuelle = Value.Trim.Substring(0, 100)
            End If
        End Set
    End Property

    Public Property DateDerniereConnexionOK() As Date
        Get
            Return Me._dateDerniereConnectionOK
        End Get
        Set(ByVal Value As Date)
            If Value = Date.MinValue Then
                Me._dateDerniereConnectionOK = Date.MinValue
            Else
                Me._dateDerniereConnectionOK = Value
            End If
        End Set
    End Property

    Public Property DateDernierRappel() As Date
        Get
            Return Me._dateDernierRappel
        End Get
        Set(ByVal Value As Date)
            If Value = Date.MinValue Then
                Me._dateDernierRappel = Date.MinValue
            Else
                Me._dateDernierRappel = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored and saved to pc_ValiditeMAJ unchanged; on load it is set only when the column is
    ''' not null.
    ''' </summary>
    Public Property ValiditeMAJ() As Integer
        Get
            Return Me._ValiditeMAJ
        End Get
        Set(ByVal value As Integer)
            Me._ValiditeMAJ = value
        End Set
    End Property

    Public Property DureeRappel() As Integer
        Get
            Return Me._dureeRappel
        End Get
        Set(ByVal Value As Integer)
            Me._dureeRappel = Value
        End Set
    End Property

    ''' <summary>
    ''' Trimmed and capped at 100 characters, and ListeParametresClient loads pc_licences
    ''' through this setter. Each count takes its digits plus one ';'. With 30 counts of 100,
    ''' the string is 30 × 4 = 120 characters, so the load keeps the first 100, which is exactly
    ''' 25 fields, and Logiciel26 to Logiciel30 stay 0.
    ''' </summary>
    Public Property Licences() As String
        Get
            Return Me._licences
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._licences = String.Empty
            ElseIf Value.Trim.Length <= 100 Then
                Me._licences = Value.Trim
            Else
                Me._licences = Value.Trim.Substring(0, 100)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same 100-character cap and load behaviour as Licences, applied to the web counts in
    ''' pc_licencesw.
    ''' </summary>
    Public Property Licencesw() As String
        Get
            Return Me._licencesw
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._licencesw = String.Empty
            ElseIf Value.Trim.Length <= 100 Then
                Me._licencesw = Value.Trim
            Else
                Me._licencesw = Value.Trim.Substring(0, 100)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Saved in pc_typeInstallPossible, separate from TypeInstallXpeo even though both share
    ''' eTypeInstallXpeo.
    ''' </summary>
    Public Property TypeInstallPossible() As eTypeInstallXpeo
        Get
            Return Me._typeInstallPossible
        End Get
        Set(ByVal value As eTypeInstallXpeo)
            Me._typeInstallPossible = value
        End Set
    End Property

    ''' <summary>
    ''' Saved in the column pc_typeInstall; the column name does not repeat the property name.
    ''' </summary>
    Public Property TypeInstallXpeo() As eTypeInstallXpeo
        Get
            Return Me._typeInstallXpeo
        End Get
        Set(ByVal Value As eTypeInstallXpeo)
            Me._typeInstallXpeo = Value
        End Set
    End Property

    Public Property TypeInstallDordabex() As eTypeInstallDordabex
        Get
            Return Me._typeInstallDordabex
        End Get
        Set(ByVal Value As eTypeInstallDordabex)
            Me._typeInstallDordabex = Value
        End Set
    End Property

    ' Propriétés de l'url web
    Public Property UrlWeb() As String
        Get
            Return Me._urlWeb
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes empty, otherwise the value is trimmed and capped at 300
            ' characters. An empty result is later replaced with a default address only during
            ' ListeParametresClient, not here.
            If Value Is Nothing Then
                Me._urlWeb = String.Empty
            ElseIf Value.Trim.Length <= 300 Then
                Me._urlWeb = Value.Trim
            Else
                Me._urlWeb = Value.Trim.Substring(0, 300)
            End If
        End Set
    End Property

    Public Property Actif() As Boolean
        Get
            Return Me._actif
        End Get
        Set(ByVal Value As Boolean)
            Me._actif = Value
        End Set
    End Property

    Public Property Commentaires() As String
        Get
            Return Me._commentaires
        End Get
        Set(ByVal Value As String)
            ' Trimmed but not capped, unlike the other text properties; Nothing becomes an
            ' empty string.
            If Value Is Nothing Then
                Me._commentaires = String.Empty
            Else
                Me._commentaires = Value.Trim
            End If
        End Set
    End Property

    Public Property PremiereInstallation() As Boolean
        Get
            Return Me._premiereInstallation
        End Get
        Set(ByVal value As Boolean)
            Me._premiereInstallation = value
        End Set
    End Property

    Public Property TypeInternet() As eTypeInternet
        Get
            Return Me._typeInternet
        End Get
        Set(ByVal value As eTypeInternet)
            Me._typeInternet = value
        End Set
    End Property

    Public Property MajLocales() As Boolean
        Get
            Return Me._majLocales
        End Get
        Set(ByVal value As Boolean)
            Me._majLocales = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing becomes an empty string and a value of up to 300 characters is trimmed.
    ''' </summary>
    Public Property CheminMAJ() As String
        Get
            Return Me._cheminMAJ
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._cheminMAJ = String.Empty
            ElseIf Value.Trim.Length <= 300 Then
                Me._cheminMAJ = Value.Trim
            Else
                Me._cheminMAJ = Value.Trim.Substring(0, 255)
            End If
        End Set
    End Property

    Public Property ReferentMajLocales() As Boolean
        Get
            Return Me._referentMajLocales
        End Get
        Set(ByVal value As Boolean)
            Me._referentMajLocales = value
        End Set
    End Property

    ''' <summary>
    ''' The getter never returns Nothing: an unset field reads as the seven-zero default. The
    ''' setter stores the value untouched, with no trimming, so assigning Nothing restores the
    ''' default on the next read.
    ''' </summary>
    Public Property importDonneesDordabex() As String
        Get
            If Me._importDonneesDordabex Is Nothing Then
                Return "0-0-0-0-0-0-0"
            End If
            Return Me._importDonneesDordabex
        End Get
        Set(ByVal value As String)
            Me._importDonneesDordabex = value
        End Set
    End Property

    Public Property VisibiliteFicheClient() As Boolean
        Get
            Return Me._visibiliteFicheClient
        End Get
        Set(ByVal value As Boolean)
            Me._visibiliteFicheClient = value
        End Set
    End Property

    Public Property AuthentificationLDAP() As Boolean
        Get
            Return Me._authentificationLDAP
        End Get
        Set(ByVal value As Boolean)
            Me._authentificationLDAP = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the first 255 characters of the value without trimming, unlike the path
    ''' properties. It is loaded only when pc_ServeurLDAP is not null.
    ''' </summary>
    Public Property ServeurLDAP() As String
        Get
            Return Me._serveurLDAP
        End Get
        Set(ByVal Value As String)
            If Value.Length > 255 Then
                Me._serveurLDAP = Left(Value, 255)
            Else
                Me._serveurLDAP = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same 255-character cut as ServeurLDAP, with no trimming, fed from pc_DomaineLDAP when
    ''' that column is not null.
    ''' </summary>
    Public Property DomaineLDAP() As String
        Get
            Return Me._domaineLDAP
        End Get
        Set(ByVal Value As String)
            If Value.Length > 255 Then
                Me._domaineLDAP = Left(Value, 255)
            Else
                Me._domaineLDAP = Value
            End If
        End Set
    End Property

    Public Property SauvegardeChemin() As String
        Get
            Return Me._sauvegardeChemin
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string. A value of up to 300 characters is stored
            ' trimmed; the same value can also be written without this setter by
            ' EnregistrerParametresSauvegarde.
            If Value Is Nothing Then
                Me._sauvegardeChemin = String.Empty
            ElseIf Value.Trim.Length <= 300 Then
                Me._sauvegardeChemin = Value.Trim
            Else
                Me._sauvegardeChemin = Value.Trim.Substring(0, 255)
            End If
        End Set
    End Property

    Public Property SauvegardeMotDePasse() As String
        Get
            Return Me._sauvegardeMotDePasse
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string and a value of up to 300 characters is trimmed.
            ' Saved to pc_sauvegardeMotDePasse in both update methods.
            If Value Is Nothing Then
                Me._sauvegardeMotDePasse = String.Empty
            ElseIf Value.Trim.Length <= 300 Then
                Me._sauvegardeMotDePasse = Value.Trim
            Else
                Me._sauvegardeMotDePasse = Value.Trim.Substring(0, 255)
            End If
        End Set
    End Property

    Public Property SauvegardeDemarrage() As Boolean
        Get
            Return Me._sauvegardeDemarrage
        End Get
        Set(ByVal value As Boolean)
            Me._sauvegardeDemarrage = value
        End Set
    End Property

    Public Property SauvegardeFermeture() As Boolean
        Get
            Return Me._sauvegardeFermeture
        End Get
        Set(ByVal value As Boolean)
            Me._sauvegardeFermeture = value
        End Set
    End Property

    ''' <summary>
    ''' Desktop count for module slot 1 and the first field of pc_licences. No range check: a
    ''' negative value is saved as "-1" by Str and parsed back by CInt. Only an exact 0 revokes
    ''' the matching user right.
    ''' </summary>
    Public Property Logiciel01() As Integer
        Get
            Return Me._logiciel01
        End Get
        Set(ByVal value As Integer)
            Me._logiciel01 = value
        End Set
    End Property

    Public Property Logiciel02() As Integer
        Get
            Return Me._logiciel02
        End Get
        Set(ByVal value As Integer)
            Me._logiciel02 = value
        End Set
    End Property

    Public Property Logiciel03() As Integer
        Get
            Return Me._logiciel03
        End Get
        Set(ByVal value As Integer)
            Me._logiciel03 = value
        End Set
    End Property
    Public Property Logiciel04() As Integer
        Get
            Return Me._logiciel04
        End Get
        Set(ByVal value As Integer)
            Me._logiciel04 = value
        End Set
    End Property
    Public Property Logiciel05() As Integer
        Get
            Return Me._logiciel05
        End Get
        Set(ByVal value As Integer)
            Me._logiciel05 = value
        End Set
    End Property
    Public Property Logiciel06() As Integer
        Get
            Return Me._logiciel06
        End Get
        Set(ByVal value As Integer)
            Me._logiciel06 = value
        End Set
    End Property
    Public Property Logiciel07() As Integer
        Get
            Return Me._logiciel07
        End Get
        Set(ByVal value As Integer)
            Me._logiciel07 = value
        End Set
    End Property
    Public Property Logiciel08() As Integer
        Get
            Return Me._logiciel08
        End Get
        Set(ByVal value As Integer)
            Me._logiciel08 = value
        End Set
    End Property
    Public Property Logiciel09() As Integer
        Get
            Return Me._logiciel09
        End Get
        Set(ByVal value As Integer)
            Me._logiciel09 = value
        End Set
    End Property
    Public Property Logiciel10() As Integer
        Get
            Return Me._logiciel10
        End Get
        Set(ByVal value As Integer)
            Me._logiciel10 = value
        End Set
    End Property
    Public Property Logiciel11() As Integer
        Get
            Return Me._logiciel11
        End Get
        Set(ByVal value As Integer)
            Me._logiciel11 = value
        End Set
    End Property
    Public Property Logiciel12() As Integer
        Get
            Return Me._logiciel12
        End Get
        Set(ByVal value As Integer)
            Me._logiciel12 = value
        End Set
    End Property
    Public Property Logiciel13() As Integer
        Get
            Return Me._logiciel13
        End Get
        Set(ByVal value As Integer)
            Me._logiciel13 = value
        End Set
    End Property
    Public Property Logiciel14() As Integer
        Get
            Return Me._logiciel14
        End Get
        Set(ByVal value As Integer)
            Me._logiciel14 = value
        End Set
    End Property
    Public Property Logiciel15() As Integer
        Get
            Return Me._logiciel15
        End Get
        Set(ByVal value As Integer)
            Me._logiciel15 = value
        End Set
    End Property
    Public Property Logiciel16() As Integer
        Get
            Return Me._logiciel16
        End Get
        Set(ByVal value As Integer)
            Me._logiciel16 = value
        End Set
    End Property
    Public Property Logiciel17() As Integer
        Get
            Return Me._logiciel17
        End Get
        Set(ByVal value As Integer)
            Me._logiciel17 = value
        End Set
    End Property
    Public Property Logiciel18() As Integer
        Get
            Return Me._logiciel18
        End Get
        Set(ByVal value As Integer)
            Me._logiciel18 = value
        End Set
    End Property
    Public Property Logiciel19() As Integer
        Get
            Return Me._logiciel19
        End Get
        Set(ByVal value As Integer)
            Me._logiciel19 = value
        End Set
    End Property
    Public Property Logiciel20() As Integer
        Get
            Return Me._logiciel20
        End Get
        Set(ByVal value As Integer)
            Me._logiciel20 = value
        End Set
    End Property
    Public Property Logiciel21() As Integer
        Get
            Return Me._logiciel21
        End Get
        Set(ByVal value As Integer)
            Me._logiciel21 = value
        End Set
    End Property
    Public Property Logiciel22() As Integer
        Get
            Return Me._logiciel22
        End Get
        Set(ByVal value As Integer)
            Me._logiciel22 = value
        End Set
    End Property
    Public Property Logiciel23() As Integer
        Get
            Return Me._logiciel23
        End Get
        Set(ByVal value As Integer)
            Me._logiciel23 = value
        End Set
    End Property
    Public Property Logiciel24() As Integer
        Get
            Return Me._logiciel24
        End Get
        Set(ByVal value As Integer)
            Me._logiciel24 = value
        End Set
    End Property
    Public Property Logiciel25() As Integer
        Get
            Return Me._logiciel25
        End Get
        Set(ByVal value As Integer)
            Me._logiciel25 = value
        End Set
    End Property
    Public Property Logiciel26() As Integer
        Get
            Return Me._logiciel26
        End Get
        Set(ByVal value As Integer)
            Me._logiciel26 = value
        End Set
    End Property
    Public Property Logiciel27() As Integer
        Get
            Return Me._logiciel27
        End Get
        Set(ByVal value As Integer)
            Me._logiciel27 = value
        End Set
    End Property
    Public Property Logiciel28() As Integer
        Get
            Return Me._logiciel28
        End Get
        Set(ByVal value As Integer)
            Me._logiciel28 = value
        End Set
    End Property
    Public Property Logiciel29() As Integer
        Get
            Return Me._logiciel29
        End Get
        Set(ByVal value As Integer)
            Me._logiciel29 = value
        End Set
    End Property
    Public Property Logiciel30() As Integer
        Get
            Return Me._logiciel30
        End Get
        Set(ByVal value As Integer)
            Me._logiciel30 = value
        End Set
    End Property

    ''' <summary>
    ''' Web count for module slot 1 and the first field of pc_licencesw. When
    ''' UpdateParametresClient runs with web:=True, a 0 here clears Logiciel01 on every user,
    ''' the same user property that the desktop count governs.
    ''' </summary>
    Public Property Logiciel01w() As Integer
        Get
            Return Me._logiciel01w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel01w = value
        End Set
    End Property

    Public Property Logiciel02w() As Integer
        Get
            Return Me._logiciel02w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel02w = value
        End Set
    End Property

    Public Property Logiciel03w() As Integer
        Get
            Return Me._logiciel03w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel03w = value
        End Set
    End Property
    Public Property Logiciel04w() As Integer
        Get
            Return Me._logiciel04w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel04w = value
        End Set
    End Property
    Public Property Logiciel05w() As Integer
        Get
            Return Me._logiciel05w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel05w = value
        End Set
    End Property
    Public Property Logiciel06w() As Integer
        Get
            Return Me._logiciel06w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel06w = value
        End Set
    End Property
    Public Property Logiciel07w() As Integer
        Get
            Return Me._logiciel07w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel07w = value
        End Set
    End Property
    Public Property Logiciel08w() As Integer
        Get
            Return Me._logiciel08w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel08w = value
        End Set
    End Property
    Public Property Logiciel09w() As Integer
        Get
            Return Me._logiciel09w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel09w = value
        End Set
    End Property
    Public Property Logiciel10w() As Integer
        Get
            Return Me._logiciel10w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel10w = value
        End Set
    End Property
    Public Property Logiciel11w() As Integer
        Get
            Return Me._logiciel11w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel11w = value
        End Set
    End Property
    Public Property Logiciel12w() As Integer
        Get
            Return Me._logiciel12w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel12w = value
        End Set
    End Property
    Public Property Logiciel13w() As Integer
        Get
            Return Me._logiciel13w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel13w = value
        End Set
    End Property
    Public Property Logiciel14w() As Integer
        Get
            Return Me._logiciel14w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel14w = value
        End Set
    End Property
    Public Property Logiciel15w() As Integer
        Get
            Return Me._logiciel15w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel15w = value
        End Set
    End Property
    Public Property Logiciel16w() As Integer
        Get
            Return Me._logiciel16w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel16w = value
        End Set
    End Property
    Public Property Logiciel17w() As Integer
        Get
            Return Me._logiciel17w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel17w = value
        End Set
    End Property
    Public Property Logiciel18w() As Integer
        Get
            Return Me._logiciel18w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel18w = value
        End Set
    End Property
    Public Property Logiciel19w() As Integer
        Get
            Return Me._logiciel19w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel19w = value
        End Set
    End Property
    Public Property Logiciel20w() As Integer
        Get
            Return Me._logiciel20w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel20w = value
        End Set
    End Property
    Public Property Logiciel21w() As Integer
        Get
            Return Me._logiciel21w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel21w = value
        End Set
    End Property
    Public Property Logiciel22w() As Integer
        Get
            Return Me._logiciel22w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel22w = value
        End Set
    End Property
    Public Property Logiciel23w() As Integer
        Get
            Return Me._logiciel23w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel23w = value
        End Set
    End Property
    Public Property Logiciel24w() As Integer
        Get
            Return Me._logiciel24w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel24w = value
        End Set
    End Property
    Public Property Logiciel25w() As Integer
        Get
            Return Me._logiciel25w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel25w = value
        End Set
    End Property
    Public Property Logiciel26w() As Integer
        Get
            Return Me._logiciel26w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel26w = value
        End Set
    End Property
    Public Property Logiciel27w() As Integer
        Get
            Return Me._logiciel27w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel27w = value
        End Set
    End Property
    Public Property Logiciel28w() As Integer
        Get
            Return Me._logiciel28w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel28w = value
        End Set
    End Property
    Public Property Logiciel29w() As Integer
        Get
            Return Me._logiciel29w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel29w = value
        End Set
    End Property
    Public Property Logiciel30w() As Integer
        Get
            Return Me._logiciel30w
        End Get
        Set(ByVal value As Integer)
            Me._logiciel30w = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no trimming or cap, and saved to pc_ImageLogo; the two image
    ''' properties below behave the same way.
    ''' </summary>
    Public Property ImageLogoRapport() As String
        Get
            Return Me._imageLogoRapport
        End Get
        Set(ByVal value As String)
            Me._imageLogoRapport = value
        End Set
    End Property

    Public Property ImagebandeauRapport() As String
        Get
            Return Me._imagebandeauRapport
        End Get
        Set(ByVal value As String)
            Me._imagebandeauRapport = value
        End Set
    End Property

    Public Property ImageFondRapport() As String
        Get
            Return Me._imageFondRapport
        End Get
        Set(ByVal value As String)
            Me._imageFondRapport = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. On load it keeps its previous value (Nothing on a new instance) when
    ''' pc_Titre1Police is null.
    ''' </summary>
    Public Property Titre1Police() As String
        Get
            Return Me._titre1Police
        End Get
        Set(ByVal value As String)
            Me._titre1Police = value
        End Set
    End Property
    ''' <summary>
    ''' Stays 0 after loading when pc_Titre1Taille is null or not numeric, because IsNumeric
    ''' guards the read.
    ''' </summary>
    Public Property Titre1Taille() As Integer
        Get
            Return Me._titre1Taille
        End Get
        Set(ByVal value As Integer)
            Me._titre1Taille = value
        End Set
    End Property
    ''' <summary>
    ''' Saved as Titre1Couleur.ToArgb. For example, Color.Red gives -65536 (0xFFFF0000 read as a
    ''' signed Int32), and Color.FromArgb(-65536) on load gives back opaque red.
    ''' </summary>
    Public Property Titre1Couleur() As Color
        Get
            Return Me._titre1Couleur
        End Get
        Set(ByVal value As Color)
            Me._titre1Couleur = value
        End Set
    End Property
    ''' <summary>
    ''' Saved through Communs.RenvoiBoolean. On load, any numeric column value converts with
    ''' CType, so a non-zero number becomes True and 0 becomes False.
    ''' </summary>
    Public Property Titre1Gras() As Boolean
        Get
            Return Me._titre1Gras
        End Get
        Set(ByVal value As Boolean)
            Me._titre1Gras = value
        End Set
    End Property
    Public Property Titre1Italique() As Boolean
        Get
            Return Me._titre1Italique
        End Get
        Set(ByVal value As Boolean)
            Me._titre1Italique = value
        End Set
    End Property
    Public Property Titre1Souligne() As Boolean
        Get
            Return Me._titre1Souligne
        End Get
        Set(ByVal value As Boolean)
            Me._titre1Souligne = value
        End Set
    End Property
    ''' <summary>
    ''' The titre2 settings mirror titre1: font name, size, ARGB colour and three style flags,
    ''' each saved in its own pc_Titre2 column and loaded under the same null and IsNumeric
    ''' guards.
    ''' </summary>
    Public Property Titre2Police() As String
        Get
            Return Me._titre2Police
        End Get
        Set(ByVal value As String)
            Me._titre2Police = value
        End Set
    End Property
    Public Property Titre2Taille() As Integer
        Get
            Return Me._titre2Taille
        End Get
        Set(ByVal value As Integer)
            Me._titre2Taille = value
        End Set
    End Property
    Public Property Titre2Couleur() As Color
        Get
            Return Me._titre2Couleur
        End Get
        Set(ByVal value As Color)
            Me._titre2Couleur = value
        End Set
    End Property
    Public Property Titre2Gras() As Boolean
        Get
            Return Me._titre2Gras
        End Get
        Set(ByVal value As Boolean)
            Me._titre2Gras = value
        End Set
    End Property
    Public Property Titre2Italique() As Boolean
        Get
            Return Me._titre2Italique
        End Get
        Set(ByVal value As Boolean)
            Me._titre2Italique = value
        End Set
    End Property
    Public Property Titre2Souligne() As Boolean
        Get
            Return Me._titre2Souligne
        End Get
        Set(ByVal value As Boolean)
            Me._titre2Souligne = value
        End Set
    End Property
    ''' <summary>
    ''' The texte1 settings mirror the titre groups column for column: pc_Texte1Police,
    ''' pc_Texte1Taille, pc_Texte1Couleur and the three style flags.
    ''' </summary>
    Public Property Texte1Police() As String
        Get
            Return Me._texte1Police
        End Get
        Set(ByVal value As String)
            Me._texte1Police = value
        End Set
    End Property
    Public Property Texte1Taille() As Integer
        Get
            Return Me._texte1Taille
        End Get
        Set(ByVal value As Integer)
            Me._texte1Taille = value
        End Set
    End Property
    Public Property Texte1Couleur() As Color
        Get
            Return Me._texte1Couleur
        End Get
        Set(ByVal value As Color)
            Me._texte1Couleur = value
        End Set
    End Property
    Public Property Texte1Gras() As Boolean
        Get
            Return Me._texte1Gras
        End Get
        Set(ByVal value As Boolean)
            Me._texte1Gras = value
        End Set
    End Property
    Public Property Texte1Italique() As Boolean
        Get
            Return Me._texte1Italique
        End Get
        Set(ByVal value As Boolean)
            Me._texte1Italique = value
        End Set
    End Property
    Public Property Texte1Souligne() As Boolean
        Get
            Return Me._texte1Souligne
        End Get
        Set(ByVal value As Boolean)
            Me._texte1Souligne = value
        End Set
    End Property
    ''' <summary>
    ''' The texte2 settings complete the fourth style group, with the same storage and load
    ''' rules as texte1.
    ''' </summary>
    Public Property Texte2Police() As String
        Get
            Return Me._texte2Police
        End Get
        Set(ByVal value As String)
            Me._texte2Police = value
        End Set
    End Property
    Public Property Texte2Taille() As Integer
        Get
            Return Me._texte2Taille
        End Get
        Set(ByVal value As Integer)
            Me._texte2Taille = value
        End Set
    End Property
    Public Property Texte2Couleur() As Color
        Get
            Return Me._texte2Couleur
        End Get
        Set(ByVal value As Color)
            Me._texte2Couleur = value
        End Set
    End Property
    Public Property Texte2Gras() As Boolean
        Get
            Return Me._texte2Gras
        End Get
        Set(ByVal value As Boolean)
            Me._texte2Gras = value
        End Set
    End Property
    Public Property Texte2Italique() As Boolean
        Get
            Return Me._texte2Italique
        End Get
        Set(ByVal value As Boolean)
            Me._texte2Italique = value
        End Set
    End Property
    Public Property Texte2Souligne() As Boolean
        Get
            Return Me._texte2Souligne
        End Get
        Set(ByVal value As Boolean)
            Me._texte2Souligne = value
        End Set
    End Property
    ''' <summary>
    ''' Personnalisation des rapports de calculs utilisée oui / non
    ''' </summary>
    Public Property PersonnalisationRapportActive() As Boolean
        Get
            Return Me._personnalisationRapportActive
        End Get
        Set(ByVal value As Boolean)
            Me._personnalisationRapportActive = value
        End Set
    End Property
    ''' <summary>
    ''' Texte d'entete du rapport
    ''' </summary>
    Public Property TexteEntete() As String
        Get
            Return Me._texteEntete
        End Get
        Set(ByVal value As String)
            Me._texteEntete = value
        End Set
    End Property
    ''' <summary>
    ''' Numéro de page dans l'entete : actif / inactif
    ''' </summary>
    Public Property NumeroPageDansEntete() As Boolean
        Get
            Return Me._numeroPageDansEntete
        End Get
        Set(ByVal value As Boolean)
            Me._numeroPageDansEntete = value
        End Set
    End Property
    ''' <summary>
    ''' Texte du pied de page du rapport
    ''' </summary>
    Public Property TextePied() As String
        Get
            Return Me._textePied
        End Get
        Set(ByVal value As String)
            Me._textePied = value
        End Set
    End Property
    ''' <summary>
    ''' Numéro de page dans le pied de page : actif / inactif 
    ''' </summary>
    Public Property NumeroPageDansPied() As Boolean
        Get
            Return Me._numeroPageDansPied
        End Get
        Set(ByVal value As Boolean)
            Me._numeroPageDansPied = value
        End Set
    End Property
    ''' <summary>
    ''' Saves the whole settings row, then revokes user rights for modules with no licences. The
    ''' return value is the row count from ExecuteRequete on full success, or -1 when the
    ''' update, any user save, or any exception fails. web chooses whether the desktop counts or
    ''' the web counts decide which rights to clear. Both licence strings are rebuilt and both
    ''' are written whatever web is.
    ''' </summary>
    Public Function UpdateParametresClient(Optional ByVal web As Boolean = False) As Integer
        ' Str puts a leading space before non-negative numbers, which Trim removes. For
        ' example, Str(3) gives " 3", which becomes "3", while Str(-2) gives "-2". With
        ' Logiciel01 = 3 and every other count 0, the result is "3;0;0;...;0;": 30 values,
        ' each followed by ';', so the string ends with a separator.
        Me._licences = Str(Me._logiciel01).Trim & _separ _
        & Str(Me._logiciel02).Trim & _separ _
        & Str(Me._logiciel03).Trim & _separ _
        & Str(Me._logiciel04).Trim & _separ _
        & Str(Me._logiciel05).Trim & _separ _
        & Str(Me._logiciel06).Trim & _separ _
        & Str(Me._logiciel07).Trim & _separ _
        & Str(Me._logiciel08).Trim & _separ _
        & Str(Me._logiciel09).Trim & _separ _
        & Str(Me._logiciel10).Trim & _separ _
        & Str(Me._logiciel11).Trim & _separ _
        & Str(Me._logiciel12).Trim & _separ _
        & Str(Me._logiciel13).Trim & _separ _
        & Str(Me._logiciel14).Trim & _separ _
        & Str(Me._logiciel15).Trim & _separ _
        & Str(Me._logiciel16).Trim & _separ _
        & Str(Me._logiciel17).Trim & _separ _
        & Str(Me._logiciel18).Trim & _separ _
        & Str(Me._logiciel19).Trim & _separ _
        & Str(Me._logiciel20).Trim & _separ _
        & Str(Me._logiciel21).Trim & _separ _
        & Str(Me._logiciel22).Trim & _separ _
        & Str(Me._logiciel23).Trim & _separ _
        & Str(Me._logiciel24).Trim & _separ _
        & Str(Me._logiciel25).Trim & _separ _
        & Str(Me._logiciel26).Trim & _separ _
        & Str(Me._logiciel27).Trim & _separ _
        & Str(Me._logiciel28).Trim & _separ _
        & Str(Me._logiciel29).Trim & _separ _
        & Str(Me._logiciel30).Trim & _separ

        ' Same format as _licences but built from the web counters. With Logiciel02w = 12 and
        ' the rest 0, it reads "0;12;0;...;0;", which is 61 characters long.
        Me._licencesw = Str(Me._logiciel01w).Trim & _separ _
        & Str(Me._logiciel02w).Trim & _separ _
        & Str(Me._logiciel03w).Trim & _separ _
        & Str(Me._logiciel04w).Trim & _separ _
        & Str(Me._logiciel05w).Trim & _separ _
        & Str(Me._logiciel06w).Trim & _separ _
        & Str(Me._logiciel07w).Trim & _separ _
        & Str(Me._logiciel08w).Trim & _separ _
        & Str(Me._logiciel09w).Trim & _separ _
        & Str(Me._logiciel10w).Trim & _separ _
        & Str(Me._logiciel11w).Trim & _separ _
        & Str(Me._logiciel12w).Trim & _separ _
        & Str(Me._logiciel13w).Trim & _separ _
        & Str(Me._logiciel14w).Trim & _separ _
        & Str(Me._logiciel15w).Trim & _separ _
        & Str(Me._logiciel16w).Trim & _separ _
        & Str(Me._logiciel17w).Trim & _separ _
        & Str(Me._logiciel18w).Trim & _separ _
        & Str(Me._logiciel19w).Trim & _separ _
        & Str(Me._logiciel20w).Trim & _separ _
        & Str(Me._logiciel21w).Trim & _separ _
        & Str(Me._logiciel22w).Trim & _separ _
        & Str(Me._logiciel23w).Trim & _separ _
        & Str(Me._logiciel24w).Trim & _separ _
        & Str(Me._logiciel25w).Trim & _separ _
        & Str(Me._logiciel26w).Trim & _separ _
        & Str(Me._logiciel27w).Trim & _separ _
        & Str(Me._logiciel28w).Trim & _separ _
        & Str(Me._logiciel29w).Trim & _separ _
        & Str(Me._logiciel30w).Trim & _separ

        ' Builds one UPDATE covering every column. Text goes through Communs.DoubleLesQuotes,
        ' enums are written as their integer values, booleans go through Communs.RenvoiBoolean
        ' and dates through Communs.FormatDate. A column added to the table needs a matching
        ' line here and in ListeParametresClient, or it is never saved or loaded.
        Dim sSql As String = "UPDATE parametresClient SET pc_cheminPrincipal = " & Communs.DoubleLesQuotes(Me._cheminPrincipal)
        sSql &= ", pc_cheminFichesActions = " & Communs.DoubleLesQuotes(Me._cheminFichesActions)
        sSql &= ", pc_cheminReseau = " & Communs.DoubleLesQuotes(Me._cheminReseau)
        sSql &= ", pc_codeClient = " & Communs.DoubleLesQuotes(Me._codeClient)
        sSql &= ", pc_nom = " & Communs.DoubleLesQuotes(Me._nom)
        sSql &= ", pc_mdp = " & Communs.DoubleLesQuotes(Me._mdp)
        ' CType to Integer and then CStr write the enum's number, so eTypeClient.Expert is
        ' saved as 2.
        sSql &= ", pc_type = " & CStr(CType(Me._type, Integer))
        sSql &= ", pc_nbUtilisateurs = " & Me._nbUtilisateurs
        sSql &= ", pc_dateExpirationLicence = " & Communs.FormatDate(Me._dateExpirationLicence)
        sSql &= ", pc_numLicenceActuelle = " & Communs.DoubleLesQuotes(Me._numLicenceActuelle)
        sSql &= ", pc_dateDerniereConnectionOK = " & Communs.FormatDate(Me._dateDerniereConnectionOK)
        sSql &= ", pc_dateDernierRappel = " & Communs.FormatDate(Me._dateDernierRappel)
        sSql &= ", pc_ValiditeMAJ = " & Me._ValiditeMAJ
        sSql &= ", pc_dureeRappel = " & Me._dureeRappel
        ' Writes the string rebuilt just above, not anything assigned earlier through
        ' Licences.
        sSql &= ", pc_licences = " & Communs.DoubleLesQuotes(Me._licences)
        sSql &= ", pc_typeInstall = " & CStr(CType(Me._typeInstallXpeo, Integer))
        sSql &= ", pc_urlWeb = " & Communs.DoubleLesQuotes(Me._urlWeb)
        sSql &= ", pc_actif = " & Communs.RenvoiBoolean(Me._actif)
        sSql &= ", pc_commentaires = " & Communs.DoubleLesQuotes(Me._commentaires)
        sSql &= ", pc_premiereInstallation = " & Communs.RenvoiBoolean(Me._premiereInstallation)
        sSql &= ", pc_typeInternet = " & CStr(CType(Me._typeInternet, Integer))
        sSql &= ", pc_typeInstallDordabex = " & CStr(CType(Me._typeInstallDordabex, Integer))
        sSql &= ", pc_cheminDordabex = " & Communs.DoubleLesQuotes(Me._cheminDordabex)
        sSql &= ", pc_majLocales = " & Communs.RenvoiBoolean(Me._majLocales)
        sSql &= ", pc_licencesw = " & Communs.DoubleLesQuotes(Me._licencesw)
        sSql &= ", pc_cheminMAJ = " & Communs.DoubleLesQuotes(Me._cheminMAJ)
        sSql &= ", pc_typeInstallPossible = " & CStr(CType(Me._typeInstallPossible, Integer))
        sSql &= ", pc_referentMajLocales = " & Communs.RenvoiBoolean(Me._referentMajLocales)
        ' Reads the property rather than the field, so an unset value is saved as the
        ' seven-zero default instead of being passed to DoubleLesQuotes as Nothing.
        sSql &= ", pc_importDonneesDordabex = " & Communs.DoubleLesQuotes(Me.importDonneesDordabex)
        sSql &= ", pc_visibiliteFicheClient = " & Communs.RenvoiBoolean(Me._visibiliteFicheClient)

        sSql &= ", pc_authentificationLDAP = " & Communs.RenvoiBoolean(Me._authentificationLDAP)
        sSql &= ", pc_serveurLDAP = " & Communs.DoubleLesQuotes(Me._serveurLDAP)
        sSql &= ", pc_domaineLDAP = " & Communs.DoubleLesQuotes(Me._domaineLDAP)

        ' The remaining columns are read through the public properties. The image, font and
        ' header/footer strings were never normalised, so they are saved exactly as assigned.
        sSql &= ", pc_ImageLogo = " & Communs.DoubleLesQuotes(Me.ImageLogoRapport)
        sSql &= ", pc_ImageBandeau = " & Communs.DoubleLesQuotes(Me.ImagebandeauRapport)
        sSql &= ", pc_ImageFond = " & Communs.DoubleLesQuotes(Me.ImageFondRapport)

        sSql &= ", pc_Titre1Police = " & Communs.DoubleLesQuotes(Me.Titre1Police)
        sSql &= ", pc_Titre1Taille = " & CStr(Me.Titre1Taille)
        ' The colour is saved as a signed integer and can be negative; an opaque colour always
        ' has its top bit set, so it always comes out below zero.
        sSql &= ", pc_Titre1Couleur = " & CStr(Me.Titre1Couleur.ToArgb)
        sSql &= ", pc_Titre1Gras = " & Communs.RenvoiBoolean(Me.Titre1Gras)
        sSql &= ", pc_Titre1Souligne = " & Communs.RenvoiBoolean(Me.Titre1Souligne)
        sSql &= ", pc_Titre1Italique = " & Communs.RenvoiBoolean(Me.Titre1Italique)
        sSql &= ", pc_Titre2Police = " & Communs.DoubleLesQuotes(Me.Titre2Police)
        sSql &= ", pc_Titre2Taille = " & CStr(Me.Titre2Taille)
        sSql &= ", pc_Titre2Couleur = " & CStr(Me.Titre2Couleur.ToArgb)
        sSql &= ", pc_Titre2Gras = " & Communs.RenvoiBoolean(Me.Titre2Gras)
        sSql &= ", pc_Titre2Souligne = " & Communs.RenvoiBoolean(Me.Titre2Souligne)
        sSql &= ", pc_Titre2Italique = " & Communs.RenvoiBoolean(Me.Titre2Italique)
        sSql &= ", pc_Texte1Police = " & Communs.DoubleLesQuotes(Me.Texte1Police)
        sSql &= ", pc_Texte1Taille = " & CStr(Me.Texte1Taille)
        sSql &= ", pc_Texte1Couleur = " & CStr(Me.Texte1Couleur.ToArgb)
        sSql &= ", pc_Texte1Gras = " & Communs.RenvoiBoolean(Me.Texte1Gras)
        sSql &= ", pc_Texte1Souligne = " & Communs.RenvoiBoolean(Me.Texte1Souligne)
        sSql &= ", pc_Texte1Italique = " & Communs.RenvoiBoolean(Me.Texte1Italique)
        sSql &= ", pc_Texte2Police = " & Communs.DoubleLesQuotes(Me.Texte2Police)
        sSql &= ", pc_Texte2Taille = " & CStr(Me.Texte2Taille)
        sSql &= ", pc_Texte2Couleur = " & CStr(Me.Texte2Couleur.ToArgb)
        sSql &= ", pc_Texte2Gras = " & Communs.RenvoiBoolean(Me.Texte2Gras)
        sSql &= ", pc_Texte2Souligne = " & Communs.RenvoiBoolean(Me.Texte2Souligne)
        sSql &= ", pc_Texte2Italique = " & Communs.RenvoiBoolean(Me.Texte2Italique)
        sSql &= ", pc_PersonnalisationRapportActive = " & Communs.RenvoiBoolean(Me.PersonnalisationRapportActive)
        sSql &= ", pc_TexteEntete = " & Communs.DoubleLesQuotes(Me.TexteEntete)
        sSql &= ", pc_NumeroPageDansEntete = " & Communs.RenvoiBoolean(Me.NumeroPageDansEntete)
        sSql &= ", pc_TextePied = " & Communs.DoubleLesQuotes(Me.TextePied)
        sSql &= ", pc_NumeroPageDansPied = " & Communs.RenvoiBoolean(Me.NumeroPageDansPied)
        sSql &= ", pc_sauvegardeChemin = " & Communs.DoubleLesQuotes(Me.SauvegardeChemin)
        sSql &= ", pc_sauvegardeMotDePasse = " & Communs.DoubleLesQuotes(Me.SauvegardeMotDePasse)
        sSql &= ", pc_sauvegardeDemarrage = " & Communs.RenvoiBoolean(Me.SauvegardeDemarrage)
        sSql &= ", pc_sauvegardeFermeture = " & Communs.RenvoiBoolean(Me.SauvegardeFermeture)
        ' pc_idClient is just another column in the SET list. The WHERE clause below still
        ' selects the row by pc_code, not by this value.
        sSql &= ", pc_idClient = " & CStr(Me.IdClient)
        sSql &= ", pc_idClientRaldavia = " & Communs.DoubleLesQuotes(Me.IdClientRaldavia)
        ' Every save and load in this class targets the single row with pc_code = 1. If that
        ' row is missing, the update matches no row and nothing is inserted.
        sSql &= " WHERE pc_code = 1"

        Try
            ' The method treats -1 from ExecuteRequete as failure and any other value as the
            ' number of rows changed.
            Dim nbLignes As Integer = DorvoTor.ObjGestionBDClient.ExecuteRequete(sSql, "", 30, True)
            ' Only -1 stops here. A result of 0, meaning no pc_code = 1 row, still goes on to
            ' revoke user rights.
            If nbLignes <> -1 Then
                ' Loads every user through Utilisateur.ListeUtilisateur, so each save of the
                ' settings touches each user record once.
                Dim lstUtilisateurs As ArrayList = Utilisateur.ListeUtilisateur(Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing)
                For Each objU As Utilisateur In lstUtilisateurs
                    ' Both branches clear the same user properties. web picks only which set
                    ' of 30 counts is tested, never which rights exist.
                    If web = False Then
                        ' Only ever sets a right to False. A count above zero leaves the
                        ' user's flag as it was, so raising a count back from 0 does not
                        ' restore rights cleared by an earlier save.
                        If Me._logiciel01 = 0 Then objU.Logiciel01 = False
                        If Me._logiciel02 = 0 Then objU.Logiciel02 = False
                        If Me._logiciel03 = 0 Then objU.Logiciel03 = False
                        If Me._logiciel04 = 0 Then objU.Logiciel04 = False
                        If Me._logiciel05 = 0 Then objU.Logiciel05 = False

                        If Me._logiciel06 = 0 Then objU.Logiciel06 = False
                        If Me._logiciel07 = 0 Then objU.Logiciel07 = False
                        If Me._logiciel08 = 0 Then objU.Logiciel08 = False
                        If Me._logiciel09 = 0 Then objU.Logiciel09 = False
                        If Me._logiciel10 = 0 Then objU.Logiciel10 = False

                        If Me._logiciel11 = 0 Then objU.Logiciel11 = False
                        If Me._logiciel12 = 0 Then objU.Logiciel12 = False
                        If Me._logiciel13 = 0 Then objU.Logiciel13 = False
                        If Me._logiciel14 = 0 Then objU.Logiciel14 = False
                        If Me._logiciel15 = 0 Then objU.Logiciel15 = False

                        If Me._logiciel16 = 0 Then objU.Logiciel16 = False
                        If Me._logiciel17 = 0 Then objU.Logiciel17 = False
                        If Me._logiciel18 = 0 Then objU.Logiciel18 = False
                        If Me._logiciel19 = 0 Then objU.Logiciel19 = False
                        If Me._logiciel20 = 0 Then objU.Logiciel20 = False

                        If Me._logiciel21 = 0 Then objU.Logiciel21 = False
                        If Me._logiciel22 = 0 Then objU.Logiciel22 = False
                        If Me._logiciel23 = 0 Then objU.Logiciel23 = False
                        If Me._logiciel24 = 0 Then objU.Logiciel24 = False
                        If Me._logiciel25 = 0 Then objU.Logiciel25 = False

                        If Me._logiciel26 = 0 Then objU.Logiciel26 = False
                        If Me._logiciel27 = 0 Then objU.Logiciel27 = False
                        If Me._logiciel28 = 0 Then objU.Logiciel28 = False
                        If Me._logiciel29 = 0 Then objU.Logiciel29 = False
                        If Me._logiciel30 = 0 Then objU.Logiciel30 = False
                    Else
                        ' A web count of 0 clears the user's right even when the desktop count
                        ' for that slot is positive. For example, Logiciel05 = 2 and
                        ' Logiciel05w = 0 with web:=True sets Logiciel05 to False for every
                        ' user.
                        If Me._logiciel01w = 0 Then objU.Logiciel01 = False
                        If Me._logiciel02w = 0 Then objU.Logiciel02 = False
                        If Me._logiciel03w = 0 Then objU.Logiciel03 = False
                        If Me._logiciel04w = 0 Then objU.Logiciel04 = False
                        If Me._logiciel05w = 0 Then objU.Logiciel05 = False

                        If Me._logiciel06w = 0 Then objU.Logiciel06 = False
                        If Me._logiciel07w = 0 Then objU.Logiciel07 = False
                        If Me._logiciel08w = 0 Then objU.Logiciel08 = False
                        If Me._logiciel09w = 0 Then objU.Logiciel09 = False
                        If Me._logiciel10w = 0 Then objU.Logiciel10 = False

                        If Me._logiciel11w = 0 Then objU.Logiciel11 = False
                        If Me._logiciel12w = 0 Then objU.Logiciel12 = False
                        If Me._logiciel13w = 0 Then objU.Logiciel13 = False
                        If Me._logiciel14w = 0 Then objU.Logiciel14 = False
                        If Me._logiciel15w = 0 Then objU.Logiciel15 = False

                        If Me._logiciel16w = 0 Then objU.Logiciel16 = False
                        If Me._logiciel17w = 0 Then objU.Logiciel17 = False
                        If Me._logiciel18w = 0 Then objU.Logiciel18 = False
                        If Me._logiciel19w = 0 Then objU.Logiciel19 = False
                        If Me._logiciel20w = 0 Then objU.Logiciel20 = False

                        If Me._logiciel21w = 0 Then objU.Logiciel21 = False
                        If Me._logiciel22w = 0 Then objU.Logiciel22 = False
                        If Me._logiciel23w = 0 Then objU.Logiciel23 = False
                        If Me._logiciel24w = 0 Then objU.Logiciel24 = False
                        If Me._logiciel25w = 0 Then objU.Logiciel25 = False

                        If Me._logiciel26w = 0 Then objU.Logiciel26 = False
                        If Me._logiciel27w = 0 Then objU.Logiciel27 = False
                        If Me._logiciel28w = 0 Then objU.Logiciel28 = False
                        If Me._logiciel29w = 0 Then objU.Logiciel29 = False
                        If Me._logiciel30w = 0 Then objU.Logiciel30 = False
                    End If

                    ' Each user is saved even when none of its flags changed. The first -1
                    ' returns -1 at once: the settings row and the users already saved stay
                    ' written, and the remaining users are not processed.
                    If objU.Update = -1 Then
                        Return -1
                    End If
                Next
                ' Returns the settings row count, normally 1, only after every user save
                ' succeeded.
                Return nbLignes
            Else
                Return -1
            End If
        Catch ex As Exception
            ' Catches failures from the UPDATE, from loading users and from each user save
            ' alike, logs them, and reports -1, so the caller cannot tell which step failed.
            LoggingManager.LogException(ex, "ParametresClient.UpdateParametresClient", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Writes only the four backup columns of the pc_code = 1 row, straight from the arguments.
    ''' It does not use the property setters, so no trimming or 300-character handling applies.
    ''' It does not touch licences or user rights, and an instance loaded before this call still
    ''' holds the old backup values.
    ''' </summary>
    Public Shared Function EnregistrerParametresSauvegarde(ByVal dossier As String, ByVal auDemarrage As Boolean, ByVal aLaFermeture As Boolean, ByVal motDePasse As String) As Boolean
        Dim sSql As String = "UPDATE parametresClient SET pc_sauvegardeChemin = " & Communs.DoubleLesQuotes(dossier)
        sSql &= ", pc_sauvegardeMotDePasse = " & Communs.DoubleLesQuotes(motDePasse)
        sSql &= ", pc_sauvegardeDemarrage = " & Communs.RenvoiBoolean(auDemarrage)
        sSql &= ", pc_sauvegardeFermeture = " & Communs.RenvoiBoolean(aLaFermeture)
        sSql &= " WHERE pc_code = 1"

        Try
            ' Returns True for any row count other than -1, including 0 when the row is
            ' missing.
            Return (DorvoTor.ObjGestionBDClient.ExecuteRequete(sSql, "", 30, True) <> -1)
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresClient.EnregistrerParametresSauvegarde", LoggingManager.eTypeLogApplication.Log_Seul)
            ' Any exception is logged and reported as False, the same result as a -1 row
            ' count.
            Return False
        End Try
    End Function

#End Region

#Region " Méthodes shared "

    ''' <summary>
    ''' Returns the pc_code = 1 row as a DataSet whose table is named "ParametresClient". On
    ''' failure, or when ExecuteSelect returns False, it returns a new DataSet, which has no
    ''' tables at all, so callers that index Tables(0) must expect an exception.
    ''' </summary>
    Public Shared Function SelectParametresClient() As DataSet

        Dim sSql As String = String.Empty
        Dim dsParams As DataSet = Nothing
        Try
            ' Selects every column, so ListeParametresClient depends on each column name it
            ' reads being present in the result.
            sSql &= " SELECT *"
            sSql &= " FROM parametresClient WHERE pc_code = 1"

            If DorvoTor.ObjGestionBDClient.ExecuteSelect(sSql, dsParams, "ParametresClient", "", 30) Then
                Return dsParams
            Else
                Return New DataSet
            End If

        Catch ex As Exception
            ' The log text includes the SQL that was built, which helps show which query
            ' failed.
            LoggingManager.LogException(ex, "ParametresClient.SelectParametresClient --> " & sSql, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    ''' Builds an instance from the first row of SelectParametresClient. Any failure, whether no
    ''' table, no row, a missing column or an unparsable licence count, goes to the catch and
    ''' returns a default instance. Callers therefore always get an object, never Nothing, and
    ''' cannot tell a default instance from a real load.
    ''' </summary>
    Public Shared Function ListeParametresClient() As ParametresClient

        Try
            Dim ds As DataSet = SelectParametresClient()

            Dim i As Integer
            Dim obj As ParametresClient
            ' Only row 0 is read. The WHERE clause leaves at most the pc_code = 1 row, and an
            ' empty result throws here on Rows(0).
            i = 0

            obj = New ParametresClient
            ' ToString turns DBNull into an empty string, and the setter then trims and caps
            ' it, so these text fields never end up Nothing.
            obj.CheminPrincipal = ds.Tables(0).Rows(i).Item("pc_cheminPrincipal").ToString
            obj.CheminFichesActions = ds.Tables(0).Rows(i).Item("pc_cheminFichesActions").ToString
            obj.CheminReseau = ds.Tables(0).Rows(i).Item("pc_cheminReseau").ToString
            obj.CodeClient = ds.Tables(0).Rows(i).Item("pc_codeClient").ToString
            obj.Nom = ds.Tables(0).Rows(i).Item("pc_nom").ToString
            obj.Mdp = ds.Tables(0).Rows(i).Item("pc_mdp").ToString

            ' A null column leaves the field at its default, here eTypeClient.Inconnu, instead
            ' of failing the cast.
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_type")) Then
                obj.Type = CType(ds.Tables(0).Rows(i)("pc_type"), ZendaTro.ParametresClient.eTypeClient)
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_nbUtilisateurs")) Then
                obj.NombreUtilisateurs = CType(ds.Tables(0).Rows(i)("pc_nbUtilisateurs"), Integer)
            End If

            ' A null date keeps Date.MinValue. A non-null value goes through the setter
            ' unchanged.
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_dateExpirationLicence")) Then
                obj.DateExpirationLicence = CType(ds.Tables(0).Rows(i)("pc_dateExpirationLicence"), Date)
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_dateDerniereConnectionOK")) Then
                obj.DateDerniereConnexionOK = CType(ds.Tables(0).Rows(i)("pc_dateDerniereConnectionOK"), Date)
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_dateDernierRappel")) Then
                obj.DateDernierRappel = CType(ds.Tables(0).Rows(i)("pc_dateDernierRappel"), Date)
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_ValiditeMAJ")) Then
                obj.ValiditeMAJ = CType(ds.Tables(0).Rows(i)("pc_ValiditeMAJ"), Integer)
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_dureeRappel")) Then
                obj.DureeRappel = CType(ds.Tables(0).Rows(i)("pc_dureeRappel"), Integer)
            End If

            obj.NumeroLicenceActuelle = ds.Tables(0).Rows(i).Item("pc_numLicenceActuelle").ToString
            ' Loaded through the Licences setter, so the 100-character cap applies before the
            ' split.
            obj.Licences = ds.Tables(0).Rows(i).Item("pc_licences").ToString
            If Not String.IsNullOrEmpty(obj.Licences.Trim) Then
                ' Because the saved string ends with ';', splitting 30 values gives 31 parts
                ' with an empty last part. Only indexes 0 to 29 are read, so that extra part
                ' is ignored.
                Dim arrLicences() As String = obj.Licences.Split(_separ)
                ' Each slot is set only if the part exists and is not blank, so a shorter
                ' string such as "2;1" fills Logiciel01 = 2 and Logiciel02 = 1 and leaves
                ' slots 3 to 30 at 0. A non-numeric part makes CInt throw, and the whole load
                ' then falls back to a default instance.
                If arrLicences.Length > 0 AndAlso Not String.IsNullOrEmpty(arrLicences(0).Trim) Then obj.Logiciel01 = CInt(arrLicences(0))
                If arrLicences.Length > 1 AndAlso Not String.IsNullOrEmpty(arrLicences(1).Trim) Then obj.Logiciel02 = CInt(arrLicences(1))
                If arrLicences.Length > 2 AndAlso Not String.IsNullOrEmpty(arrLicences(2).Trim) Then obj.Logiciel03 = CInt(arrLicences(2))
                If arrLicences.Length > 3 AndAlso Not String.IsNullOrEmpty(arrLicences(3).Trim) Then obj.Logiciel04 = CInt(arrLicences(3))
                If arrLicences.Length > 4 AndAlso Not String.IsNullOrEmpty(arrLicences(4).Trim) Then obj.Logiciel05 = CInt(arrLicences(4))
                If arrLicences.Length > 5 AndAlso Not String.IsNullOrEmpty(arrLicences(5).Trim) Then obj.Logiciel06 = CInt(arrLicences(5))
                If arrLicences.Length > 6 AndAlso Not String.IsNullOrEmpty(arrLicences(6).Trim) Then obj.Logiciel07 = CInt(arrLicences(6))
                If arrLicences.Length > 7 AndAlso Not String.IsNullOrEmpty(arrLicences(7).Trim) Then obj.Logiciel08 = CInt(arrLicences(7))
                If arrLicences.Length > 8 AndAlso Not String.IsNullOrEmpty(arrLicences(8).Trim) Then obj.Logiciel09 = CInt(arrLicences(8))
                If arrLicences.Length > 9 AndAlso Not String.IsNullOrEmpty(arrLicences(9).Trim) Then obj.Logiciel10 = CInt(arrLicences(9))
                If arrLicences.Length > 10 AndAlso Not String.IsNullOrEmpty(arrLicences(10).Trim) Then obj.Logiciel11 = CInt(arrLicences(10))
                If arrLicences.Length > 11 AndAlso Not String.IsNullOrEmpty(arrLicences(11).Trim) Then obj.Logiciel12 = CInt(arrLicences(11))
                If arrLicences.Length > 12 AndAlso Not String.IsNullOrEmpty(arrLicences(12).Trim) Then obj.Logiciel13 = CInt(arrLicences(12))
                If arrLicences.Length > 13 AndAlso Not String.IsNullOrEmpty(arrLicences(13).Trim) Then obj.Logiciel14 = CInt(arrLicences(13))
                If arrLicences.Length > 14 AndAlso Not String.IsNullOrEmpty(arrLicences(14).Trim) Then obj.Logiciel15 = CInt(arrLicences(14))
                If arrLicences.Length > 15 AndAlso Not String.IsNullOrEmpty(arrLicences(15).Trim) Then obj.Logiciel16 = CInt(arrLicences(15))
                If arrLicences.Length > 16 AndAlso Not String.IsNullOrEmpty(arrLicences(16).Trim) Then obj.Logiciel17 = CInt(arrLicences(16))
                If arrLicences.Length > 17 AndAlso Not String.IsNullOrEmpty(arrLicences(17).Trim) Then obj.Logiciel18 = CInt(arrLicences(17))
                If arrLicences.Length > 18 AndAlso Not String.IsNullOrEmpty(arrLicences(18).Trim) Then obj.Logiciel19 = CInt(arrLicences(18))
                If arrLicences.Length > 19 AndAlso Not String.IsNullOrEmpty(arrLicences(19).Trim) Then obj.Logiciel20 = CInt(arrLicences(19))
                If arrLicences.Length > 20 AndAlso Not String.IsNullOrEmpty(arrLicences(20).Trim) Then obj.Logiciel21 = CInt(arrLicences(20))
                If arrLicences.Length > 21 AndAlso Not String.IsNullOrEmpty(arrLicences(21).Trim) Then obj.Logiciel22 = CInt(arrLicences(21))
                If arrLicences.Length > 22 AndAlso Not String.IsNullOrEmpty(arrLicences(22).Trim) Then obj.Logiciel23 = CInt(arrLicences(22))
                If arrLicences.Length > 23 AndAlso Not String.IsNullOrEmpty(arrLicences(23).Trim) Then obj.Logiciel24 = CInt(arrLicences(23))
                If arrLicences.Length > 24 AndAlso Not String.IsNullOrEmpty(arrLicences(24).Trim) Then obj.Logiciel25 = CInt(arrLicences(24))
                If arrLicences.Length > 25 AndAlso Not String.IsNullOrEmpty(arrLicences(25).Trim) Then obj.Logiciel26 = CInt(arrLicences(25))
                If arrLicences.Length > 26 AndAlso Not String.IsNullOrEmpty(arrLicences(26).Trim) Then obj.Logiciel27 = CInt(arrLicences(26))
                If arrLicences.Length > 27 AndAlso Not String.IsNullOrEmpty(arrLicences(27).Trim) Then obj.Logiciel28 = CInt(arrLicences(27))
                If arrLicences.Length > 28 AndAlso Not String.IsNullOrEmpty(arrLicences(28).Trim) Then obj.Logiciel29 = CInt(arrLicences(28))
                If arrLicences.Length > 29 AndAlso Not String.IsNullOrEmpty(arrLicences(29).Trim) Then obj.Logiciel30 = CInt(arrLicences(29))
            End If

            ' Read from the column pc_typeInstall into TypeInstallXpeo, matching the column
            ' name used when saving.
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_typeInstall")) Then
                obj.TypeInstallXpeo = CType(ds.Tables(0).Rows(i)("pc_typeInstall"), ZendaTro.ParametresClient.eTypeInstallXpeo)
            End If

            obj.UrlWeb = ds.Tables(0).Rows(i).Item("pc_urlWeb").ToString
            ' An empty or null pc_urlWeb is replaced here by a fixed default address. The
            ' instance then holds that default, and the next UpdateParametresClient saves it
            ' into the row.
            If String.IsNullOrEmpty(obj.UrlWeb) Then obj.UrlWeb = "www.editeur-logiciel.example"

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_actif")) Then
                obj.Actif = CType(ds.Tables(0).Rows(i)("pc_actif"), Boolean)
            End If

            obj.Commentaires = ds.Tables(0).Rows(i).Item("pc_commentaires").ToString

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_premiereInstallation")) Then
                obj.PremiereInstallation = CType(ds.Tables(0).Rows(i)("pc_premiereInstallation"), Boolean)
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_typeInternet")) Then
                obj.TypeInternet = CType(ds.Tables(0).Rows(i)("pc_typeInternet"), ZendaTro.ParametresClient.eTypeInternet)
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_typeInstallDordabex")) Then
                obj.TypeInstallDordabex = CType(ds.Tables(0).Rows(i)("pc_typeInstallDordabex"), ZendaTro.ParametresClient.eTypeInstallDordabex)
            End If

            obj.CheminDordabex = ds.Tables(0).Rows(i).Item("pc_cheminDordabex").ToString

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_majLocales")) Then
                obj.MajLocales = CType(ds.Tables(0).Rows(i)("pc_majLocales"), Boolean)
            End If

            ' The web counts follow the same rules as the desktop ones: a 100-character cap
            ' through the setter, a trailing empty part ignored, blank parts skipped, and
            ' non-numeric parts failing the whole load.
            obj.Licencesw = ds.Tables(0).Rows(i).Item("pc_licencesw").ToString
            If Not String.IsNullOrEmpty(obj.Licencesw.Trim) Then
                Dim arrLicencesw() As String = obj.Licencesw.Split(_separ)
                If arrLicencesw.Length > 0 AndAlso Not String.IsNullOrEmpty(arrLicencesw(0).Trim) Then obj.Logiciel01w = CInt(arrLicencesw(0))
                If arrLicencesw.Length > 1 AndAlso Not String.IsNullOrEmpty(arrLicencesw(1).Trim) Then obj.Logiciel02w = CInt(arrLicencesw(1))
                If arrLicencesw.Length > 2 AndAlso Not String.IsNullOrEmpty(arrLicencesw(2).Trim) Then obj.Logiciel03w = CInt(arrLicencesw(2))
                If arrLicencesw.Length > 3 AndAlso Not String.IsNullOrEmpty(arrLicencesw(3).Trim) Then obj.Logiciel04w = CInt(arrLicencesw(3))
                If arrLicencesw.Length > 4 AndAlso Not String.IsNullOrEmpty(arrLicencesw(4).Trim) Then obj.Logiciel05w = CInt(arrLicencesw(4))
                If arrLicencesw.Length > 5 AndAlso Not String.IsNullOrEmpty(arrLicencesw(5).Trim) Then obj.Logiciel06w = CInt(arrLicencesw(5))
                If arrLicencesw.Length > 6 AndAlso Not String.IsNullOrEmpty(arrLicencesw(6).Trim) Then obj.Logiciel07w = CInt(arrLicencesw(6))
                If arrLicencesw.Length > 7 AndAlso Not String.IsNullOrEmpty(arrLicencesw(7).Trim) Then obj.Logiciel08w = CInt(arrLicencesw(7))
                If arrLicencesw.Length > 8 AndAlso Not String.IsNullOrEmpty(arrLicencesw(8).Trim) Then obj.Logiciel09w = CInt(arrLicencesw(8))
                If arrLicencesw.Length > 9 AndAlso Not String.IsNullOrEmpty(arrLicencesw(9).Trim) Then obj.Logiciel10w = CInt(arrLicencesw(9))
                If arrLicencesw.Length > 10 AndAlso Not String.IsNullOrEmpty(arrLicencesw(10).Trim) Then obj.Logiciel11w = CInt(arrLicencesw(10))
                If arrLicencesw.Length > 11 AndAlso Not String.IsNullOrEmpty(arrLicencesw(11).Trim) Then obj.Logiciel12w = CInt(arrLicencesw(11))
                If arrLicencesw.Length > 12 AndAlso Not String.IsNullOrEmpty(arrLicencesw(12).Trim) Then obj.Logiciel13w = CInt(arrLicencesw(12))
                If arrLicencesw.Length > 13 AndAlso Not String.IsNullOrEmpty(arrLicencesw(13).Trim) Then obj.Logiciel14w = CInt(arrLicencesw(13))
                If arrLicencesw.Length > 14 AndAlso Not String.IsNullOrEmpty(arrLicencesw(14).Trim) Then obj.Logiciel15w = CInt(arrLicencesw(14))
                If arrLicencesw.Length > 15 AndAlso Not String.IsNullOrEmpty(arrLicencesw(15).Trim) Then obj.Logiciel16w = CInt(arrLicencesw(15))
                If arrLicencesw.Length > 16 AndAlso Not String.IsNullOrEmpty(arrLicencesw(16).Trim) Then obj.Logiciel17w = CInt(arrLicencesw(16))
                If arrLicencesw.Length > 17 AndAlso Not String.IsNullOrEmpty(arrLicencesw(17).Trim) Then obj.Logiciel18w = CInt(arrLicencesw(17))
                If arrLicencesw.Length > 18 AndAlso Not String.IsNullOrEmpty(arrLicencesw(18).Trim) Then obj.Logiciel19w = CInt(arrLicencesw(18))
                If arrLicencesw.Length > 19 AndAlso Not String.IsNullOrEmpty(arrLicencesw(19).Trim) Then obj.Logiciel20w = CInt(arrLicencesw(19))
                If arrLicencesw.Length > 20 AndAlso Not String.IsNullOrEmpty(arrLicencesw(20).Trim) Then obj.Logiciel21w = CInt(arrLicencesw(20))
                If arrLicencesw.Length > 21 AndAlso Not String.IsNullOrEmpty(arrLicencesw(21).Trim) Then obj.Logiciel22w = CInt(arrLicencesw(21))
                If arrLicencesw.Length > 22 AndAlso Not String.IsNullOrEmpty(arrLicencesw(22).Trim) Then obj.Logiciel23w = CInt(arrLicencesw(22))
                If arrLicencesw.Length > 23 AndAlso Not String.IsNullOrEmpty(arrLicencesw(23).Trim) Then obj.Logiciel24w = CInt(arrLicencesw(23))
                If arrLicencesw.Length > 24 AndAlso Not String.IsNullOrEmpty(arrLicencesw(24).Trim) Then obj.Logiciel25w = CInt(arrLicencesw(24))
                If arrLicencesw.Length > 25 AndAlso Not String.IsNullOrEmpty(arrLicencesw(25).Trim) Then obj.Logiciel26w = CInt(arrLicencesw(25))
                If arrLicencesw.Length > 26 AndAlso Not String.IsNullOrEmpty(arrLicencesw(26).Trim) Then obj.Logiciel27w = CInt(arrLicencesw(26))
                If arrLicencesw.Length > 27 AndAlso Not String.IsNullOrEmpty(arrLicencesw(27).Trim) Then obj.Logiciel28w = CInt(arrLicencesw(27))
                If arrLicencesw.Length > 28 AndAlso Not String.IsNullOrEmpty(arrLicencesw(28).Trim) Then obj.Logiciel29w = CInt(arrLicencesw(28))
                If arrLicencesw.Length > 29 AndAlso Not String.IsNullOrEmpty(arrLicencesw(29).Trim) Then obj.Logiciel30w = CInt(arrLicencesw(29))
            End If

            ' Passes through the CheminMAJ setter, so a null column becomes an empty string.
            obj.CheminMAJ = ds.Tables(0).Rows(i).Item("pc_cheminMAJ").ToString

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_typeInstallPossible")) Then
                obj.TypeInstallPossible = CType(ds.Tables(0).Rows(i)("pc_typeInstallPossible"), ZendaTro.ParametresClient.eTypeInstallXpeo)
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_referentMajLocales")) Then
                obj.ReferentMajLocales = CType(ds.Tables(0).Rows(i)("pc_referentMajLocales"), Boolean)
            End If
            ' When pc_importDonneesDordabex is null, the field stays Nothing and the getter
            ' then supplies the seven-zero default.
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_importDonneesDordabex")) Then
                obj.importDonneesDordabex = CType(ds.Tables(0).Rows(i)("pc_importDonneesDordabex"), String)
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_visibiliteFicheClient")) Then
                obj.VisibiliteFicheClient = CType(ds.Tables(0).Rows(i)("pc_visibiliteFicheClient"), Boolean)
            End If
            ' The LDAP columns are read with the capitalisation pc_AuthentificationLDAP,
            ' pc_ServeurLDAP and pc_DomaineLDAP. DataRow column lookup ignores case, so this
            ' still matches the names used in the UPDATE.
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_AuthentificationLDAP")) Then
                obj.AuthentificationLDAP = CType(ds.Tables(0).Rows(i)("pc_AuthentificationLDAP"), Boolean)
            End If
            ' Assigned only when not null, because ServeurLDAP's setter reads Value.Length. A
            ' null column leaves the field Nothing, and the next save passes Nothing to
            ' DoubleLesQuotes.
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_ServeurLDAP")) Then
                obj.ServeurLDAP = CType(ds.Tables(0).Rows(i)("pc_ServeurLDAP"), String)
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_DomaineLDAP")) Then
                obj.DomaineLDAP = CType(ds.Tables(0).Rows(i)("pc_DomaineLDAP"), String)
            End If

            ' The image columns are assigned only when not null; otherwise the properties keep
            ' Nothing on this fresh instance.
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_imageLogo")) Then
                obj.ImageLogoRapport = CType(ds.Tables(0).Rows(i)("pc_imageLogo"), String)
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_ImageBandeau")) Then
                obj.ImagebandeauRapport = CType(ds.Tables(0).Rows(i)("pc_ImageBandeau"), String)
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_ImageFond")) Then
                obj.ImageFondRapport = CType(ds.Tables(0).Rows(i)("pc_ImageFond"), String)
            End If

            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_Titre1Police")) Then
                obj.Titre1Police = CType(ds.Tables(0).Rows(i)("pc_Titre1Police"), String)
            End If
            ' IsNumeric is False for DBNull, so a null size is skipped as well as a
            ' non-numeric one. This guard differs from the IsDBNull guard used for the font
            ' names.
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Titre1Taille")) Then
                obj.Titre1Taille = CType(ds.Tables(0).Rows(i)("pc_Titre1Taille"), Integer)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Titre1Couleur")) Then
                ' Rebuilds the colour from the saved signed ARGB integer, the reverse of
                ' ToArgb in UpdateParametresClient. A null column leaves Color.Empty.
                obj.Titre1Couleur = Color.FromArgb(CType(ds.Tables(0).Rows(i)("pc_Titre1Couleur"), Integer))
            End If
            ' The style flags use IsNumeric as well. A numeric 1 or -1 becomes True, 0 becomes
            ' False, and a null column leaves False.
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Titre1Gras")) Then
                obj.Titre1Gras = CType(ds.Tables(0).Rows(i)("pc_Titre1Gras"), Boolean)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Titre1Souligne")) Then
                obj.Titre1Souligne = CType(ds.Tables(0).Rows(i)("pc_Titre1Souligne"), Boolean)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Titre1Italique")) Then
                obj.Titre1Italique = CType(ds.Tables(0).Rows(i)("pc_Titre1Italique"), Boolean)
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_Titre2Police")) Then
                obj.Titre2Police = CType(ds.Tables(0).Rows(i)("pc_Titre2Police"), String)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Titre2Taille")) Then
                obj.Titre2Taille = CType(ds.Tables(0).Rows(i)("pc_Titre2Taille"), Integer)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Titre2Couleur")) Then
                obj.Titre2Couleur = Color.FromArgb(CType(ds.Tables(0).Rows(i)("pc_Titre2Couleur"), Integer))
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Titre2Gras")) Then
                obj.Titre2Gras = CType(ds.Tables(0).Rows(i)("pc_Titre2Gras"), Boolean)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Titre2Souligne")) Then
                obj.Titre2Souligne = CType(ds.Tables(0).Rows(i)("pc_Titre2Souligne"), Boolean)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Titre2Italique")) Then
                obj.Titre2Italique = CType(ds.Tables(0).Rows(i)("pc_Titre2Italique"), Boolean)
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_Texte1Police")) Then
                obj.Texte1Police = CType(ds.Tables(0).Rows(i)("pc_Texte1Police"), String)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Texte1Taille")) Then
                obj.Texte1Taille = CType(ds.Tables(0).Rows(i)("pc_Texte1Taille"), Integer)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Texte1Couleur")) Then
                obj.Texte1Couleur = Color.FromArgb(CType(ds.Tables(0).Rows(i)("pc_Texte1Couleur"), Integer))
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Texte1Gras")) Then
                obj.Texte1Gras = CType(ds.Tables(0).Rows(i)("pc_Texte1Gras"), Boolean)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Texte1Souligne")) Then
                obj.Texte1Souligne = CType(ds.Tables(0).Rows(i)("pc_Texte1Souligne"), Boolean)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Texte1Italique")) Then
                obj.Texte1Italique = CType(ds.Tables(0).Rows(i)("pc_Texte1Italique"), Boolean)
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_Texte2Police")) Then
                obj.Texte2Police = CType(ds.Tables(0).Rows(i)("pc_Texte2Police"), String)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Texte2Taille")) Then
                obj.Texte2Taille = CType(ds.Tables(0).Rows(i)("pc_Texte2Taille"), Integer)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Texte2Couleur")) Then
                obj.Texte2Couleur = Color.FromArgb(CType(ds.Tables(0).Rows(i)("pc_Texte2Couleur"), Integer))
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Texte2Gras")) Then
                obj.Texte2Gras = CType(ds.Tables(0).Rows(i)("pc_Texte2Gras"), Boolean)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Texte2Souligne")) Then
                obj.Texte2Souligne = CType(ds.Tables(0).Rows(i)("pc_Texte2Souligne"), Boolean)
            End If
            If IsNumeric(ds.Tables(0).Rows(i)("pc_Texte2Italique")) Then
                obj.Texte2Italique = CType(ds.Tables(0).Rows(i)("pc_Texte2Italique"), Boolean)
            End If
            ' Unlike the style flags, this flag is set to False explicitly when the column is
            ' not numeric, which gives the same result as the field default on a new instance.
            If IsNumeric(ds.Tables(0).Rows(i)("pc_PersonnalisationRapportActive")) Then
                obj.PersonnalisationRapportActive = CType(ds.Tables(0).Rows(i)("pc_PersonnalisationRapportActive"), Boolean)
            Else
                obj.PersonnalisationRapportActive = False
            End If
            ' ToString turns a null header text into an empty string. The footer text below is
            ' read the same way.
            obj.TexteEntete = ds.Tables(0).Rows(i).Item("pc_TexteEntete").ToString
            If IsNumeric(ds.Tables(0).Rows(i)("pc_NumeroPageDansEntete")) Then
                obj.NumeroPageDansEntete = CType(ds.Tables(0).Rows(i)("pc_NumeroPageDansEntete"), Boolean)
            Else
                obj.NumeroPageDansEntete = False
            End If
            obj.TextePied = ds.Tables(0).Rows(i).Item("pc_TextePied").ToString
            If IsNumeric(ds.Tables(0).Rows(i)("pc_NumeroPageDansPied")) Then
                obj.NumeroPageDansPied = CType(ds.Tables(0).Rows(i)("pc_NumeroPageDansPied"), Boolean)
            Else
                obj.NumeroPageDansPied = False
            End If

            ' The backup path and password go through their setters, so null columns become
            ' empty strings.
            obj.SauvegardeChemin = ds.Tables(0).Rows(i).Item("pc_sauvegardeChemin").ToString
            obj.SauvegardeMotDePasse = ds.Tables(0).Rows(i).Item("pc_sauvegardeMotDePasse").ToString
            ' These two flags use an IsDBNull guard, not IsNumeric, so a non-null value that
            ' cannot convert to Boolean throws, and the whole load returns a default instance.
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_sauvegardeDemarrage")) Then
                obj.SauvegardeDemarrage = CType(ds.Tables(0).Rows(i)("pc_sauvegardeDemarrage"), Boolean)
            Else
                obj.SauvegardeDemarrage = False
            End If
            If Not IsDBNull(ds.Tables(0).Rows(i)("pc_sauvegardeFermeture")) Then
                obj.SauvegardeFermeture = CType(ds.Tables(0).Rows(i)("pc_sauvegardeFermeture"), Boolean)
            Else
                obj.SauvegardeFermeture = False
            End If

            ' A null or non-numeric pc_idClient leaves IdClient at 0.
            If IsNumeric(ds.Tables(0).Rows(i)("pc_idClient")) Then
                obj.IdClient = CType(ds.Tables(0).Rows(i)("pc_idClient"), Integer)
            End If
            ' ToString turns a null column into an empty string; this property has no trimming
            ' or cap.
            obj.IdClientRaldavia = ds.Tables(0).Rows(i).Item("pc_idClientRaldavia").ToString

            Return obj
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresClient.SelectParametresClient", LoggingManager.eTypeLogApplication.Log_Seul)
            ' The fallback instance has every string field Nothing, every count 0 and every
            ' enum at Inconnu. Saving it with UpdateParametresClient would write those
            ' defaults over the stored row.
            Return New ParametresClient
        End Try
    End Function
#End Region

#Region " ICloneable implementation "
    ''' <summary>
    ''' MemberwiseClone copies every field. All fields are value types, enums, Dates, Colors or
    ''' immutable strings, so changing a property on the copy never changes the original. The
    ''' result is typed Object and must be cast back to ParametresClient.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function
#End Region

End Class
