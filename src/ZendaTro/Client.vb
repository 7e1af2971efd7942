Option Compare Text
Option Explicit On
Option Strict On

Imports System.Text
Imports ZendaTro.VariablesConstantesOnyx
Imports ZendaTro.Welvovo.Core
Imports System.Data.SqlClient

''' <summary>
''' Holds one row of the Clients table in memory and builds the SQL that writes it back. Instance
''' methods (Insert, Update, Delete and the advisor-link methods) act on the client whose code is
''' held in _code. Shared methods run searches and turn result rows into Client objects. Every
''' string property trims its value and cuts it to a fixed length, so values typed by a user and
''' values read back from the database are normalised the same way before they reach the SQL text.
''' </summary>
Public Class Client

    ''' <summary>
    ''' Chooses which of SelectClient's name, first-name, city, postcode and company arguments are
    ''' matched with a LIKE '%value%' pattern. Aucun (-1, the default) instead compares every
    ''' supplied argument for exact equality. Tous applies the pattern to all five, and arguments
    ''' for fields outside the chosen mode are ignored.
    ''' </summary>
    Public Enum eChampsRecherche
        Aucun = -1
        Tous
        Nom
        Prenom
        Ville
        CodePostal
        Nom_Prenom
        Nom_Ville
        Prenom_Ville
        Ville_CodePostal
        Nom_CodePostal
        Prenom_CodePostal
        Societe
    End Enum

#Region " Déclaration des variables privées "

    ''' <summary>
    ''' Key stored in cl_code. Insert overwrites it with the next free number, and Update, Delete
    ''' and the advisor-link methods all locate the row through it.
    ''' </summary>
    Private _code As String
    Private _nom As String
    Private _prenom As String
    Private _civilite As String
    Private _adresse As String
    Private _adresse2 As String
    Private _ville As String
    Private _codePostal As String
    ''' <summary>
    ''' Date fields hold a zero-tick DateTime when no date is known. The date setters map
    ''' Date.MinValue, which is what an unset Date argument carries, to that value.
    ''' </summary>
    Private _dateNaissance As System.DateTime
    Private _lieuNaissance As String
    Private _telephone As String
    Private _portable As String
    Private _fax As String
    Private _pays As String
    Private _email As String
    Private _web As String
    Private _dateCreation As DateTime
    Private _utilisateurCreation As String
    Private _dateModification As DateTime
    Private _utilisateurModification As String
    Private _annulation As Boolean
    ''' <summary>
    ''' Compared against the dateDebut and dateFin bounds in SelectClient. A client whose column is
    ''' NULL passes those bounds whatever they are.
    ''' </summary>
    Private _dateDerniereEtude As DateTime
    Private _societe As String
    Private _dateCreationSociete As DateTime
    Private _sexe As Boolean    '0 femme 1 homme
    ''' <summary>
    ''' Spouse loaded as a separate Client by ListeClient or RetourneClient. Only its Code is
    ''' persisted, into cl_conjoint.
    ''' </summary>
    Private _Conjoint As Client
    Private _numeroSecu As String
    ''' <summary>
    ''' Handle used by Insert, Update and the advisor-link methods. The constructor fills it with
    ''' DorvoTor.ObjGestionBDClient when none is given, while the shared methods take their
    ''' own handle as a parameter.
    ''' </summary>
    Private _bdd As GestionBD

#End Region

#Region " Déclaration des propriétés publiques "
    Public Property Code() As String
        Get
            Return Me._code
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string. Otherwise surrounding spaces are trimmed before the
            ' length test, so "  A12  " is stored as "A12", and a 25-character code keeps only its
            ' first 20 characters.
            If Value Is Nothing Then
                Me._code = String.Empty
            ElseIf Value.Trim.Length <= 20 Then
                Me._code = Value.Trim
            Else
                Me._code = Value.Trim.Substring(0, 20)
            End If
        End Set
    End Property

    Public Property Nom() As String
        Get
            Return Me._nom
        End Get
        Set(ByVal Value As String)
            ' Same rule with a 50-character limit, so a 60-character name keeps its first 50
            ' characters after trimming. The other string setters repeat this pattern with the
            ' limit written in each.
            If Value Is Nothing Then
                Me._nom = String.Empty
            ElseIf Value.Trim.Length <= 50 Then
                Me._nom = Value.Trim
            Else
                Me._nom = Value.Trim.Substring(0, 50)
            End If
        End Set
    End Property

    Public Property Prenom() As String
        Get
            Return Me._prenom
        End Get
        Set(ByVal Value As String)
            ' Prenom also allows 50 characters. SelectClient compares it exactly in Aucun mode, so
            ' a caller must pass the trimmed form stored here to get a match.
            If Value Is Nothing Then
                Me._prenom = String.Empty
            ElseIf Value.Trim.Length <= 50 Then
                Me._prenom = Value.Trim
            Else
                Me._prenom = Value.Trim.Substring(0, 50)
            End If
        End Set
    End Property

    Public Property Civilite() As String
        Get
            Return Me._civilite
        End Get
        Set(ByVal Value As String)
            ' Civilite is limited to 20 characters. Longer text is cut rather than rejected.
            If Value Is Nothing Then
                Me._civilite = String.Empty
            ElseIf Value.Trim.Length <= 20 Then
                Me._civilite = Value.Trim
            Else
                Me._civilite = Value.Trim.Substring(0, 20)
            End If
        End Set
    End Property

    Public Property Adresse() As String
        Get
            Return Me._adresse
        End Get
        Set(ByVal Value As String)
            ' Adresse and Adresse2 each allow 50 characters and are independent columns. Text cut
            ' from the first line is dropped, not moved into the second.
            If Value Is Nothing Then
                Me._adresse = String.Empty
            ElseIf Value.Trim.Length <= 50 Then
                Me._adresse = Value.Trim
            Else
                Me._adresse = Value.Trim.Substring(0, 50)
            End If
        End Set
    End Property

    Public Property Adresse2() As String
        Get
            Return Me._adresse2
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._adresse2 = String.Empty
            ElseIf Value.Trim.Length <= 50 Then
                Me._adresse2 = Value.Trim
            Else
                Me._adresse2 = Value.Trim.Substring(0, 50)
            End If
        End Set
    End Property

    Public Property Ville() As String
        Get
            Return Me._ville
        End Get
        Set(ByVal Value As String)
            ' Ville allows 50 characters and is matched exactly or by pattern depending on the
            ' eChampsRecherche mode passed to SelectClient.
            If Value Is Nothing Then
                Me._ville = String.Empty
            ElseIf Value.Trim.Length <= 50 Then
                Me._ville = Value.Trim
            Else
                Me._ville = Value.Trim.Substring(0, 50)
            End If
        End Set
    End Property

    Public Property CodePostal() As String
        Get
            Return Me._codePostal
        End Get
        Set(ByVal Value As String)
            ' The postcode limit is 5, so "75001 CEDEX" is trimmed (no change) and then cut to
            ' "75001".
            If Value Is Nothing Then
                Me._codePostal = String.Empty
            ElseIf Value.Trim.Length <= 5 Then
                Me._codePostal = Value.Trim
            Else
                Me._codePostal = Value.Trim.Substring(0, 5)
            End If
        End Set
    End Property

    Public Property DateNaissance() As DateTime
        Get
            If Me._dateNaissance.Ticks <> 0 Then
                Return Me._dateNaissance
            Else
                Return (Me._dateNaissance)
            End If
        End Get
        Set(ByVal Value As DateTime)
            ' A Date left at Nothing arrives here as Date.MinValue and is stored as a zero-tick
            ' DateTime. ListeClient and RetourneClient skip this setter when the column is NULL,
            ' so such clients keep that value.
            If Value <> Date.MinValue Then
                Me._dateNaissance = Value
            Else
                Me._dateNaissance = New DateTime(CLng(0))
            End If
        End Set
    End Property

    Public Property LieuNaissance() As String
        Get
            Return Me._lieuNaissance
        End Get
        Set(ByVal Value As String)
            ' LieuNaissance allows 50 characters after trimming.
            If Value Is Nothing Then
                Me._lieuNaissance = String.Empty
            ElseIf Value.Trim.Length <= 50 Then
                Me._lieuNaissance = Value.Trim
            Else
                Me._lieuNaissance = Value.Trim.Substring(0, 50)
            End If
        End Set
    End Property

    Public Property Telephone() As String
        Get
            Return Me._telephone
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._telephone = String.Empty
            ElseIf Value.Trim.Length <= 15 Then
                ' Telephone, Portable and Fax allow 15 characters. Trimming happens before the
                ' cut, so a 17-character value such as "+33 1 23 45 67 89" keeps "+33 1 23 45 67
                ' ", trailing space included.
                Me._telephone = Value.Trim
            Else
                Me._telephone = Value.Trim.Substring(0, 15)
            End If
        End Set
    End Property

    Public Property Portable() As String
        Get
            Return Me._portable
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._portable = String.Empty
            ElseIf Value.Trim.Length <= 15 Then
                Me._portable = Value.Trim
            Else
                Me._portable = Value.Trim.Substring(0, 15)
            End If
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return Me._fax
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._fax = String.Empty
            ElseIf Value.Trim.Length <= 15 Then
                Me._fax = Value.Trim
            Else
                Me._fax = Value.Trim.Substring(0, 15)
            End If
        End Set
    End Property

    Public Property Pays() As String
        Get
            Return Me._pays
        End Get
        Set(ByVal Value As String)
            ' Pays allows 50 characters.
            If Value Is Nothing Then
                Me._pays = String.Empty
            ElseIf Value.Trim.Length <= 50 Then
                Me._pays = Value.Trim
            Else
                Me._pays = Value.Trim.Substring(0, 50)
            End If
        End Set
    End Property

    Public Property Email() As String
        Get
            Return Me._email
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._email = String.Empty
            ElseIf Value.Trim.Length <= 100 Then
                ' Email allows 100 characters and Web allows 200. Longer values are silently cut.
                Me._email = Value.Trim
            Else
                Me._email = Value.Trim.Substring(0, 100)
            End If
        End Set
    End Property

    Public Property Web() As String
        Get
            Return Me._web
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                Me._web = String.Empty
            ElseIf Value.Trim.Length <= 200 Then
                Me._web = Value.Trim
            Else
                Me._web = Value.Trim.Substring(0, 200)
            End If
        End Set
    End Property

    Public Property DateCreation() As DateTime
        Get
            If Me._dateCreation.Ticks <> 0 Then
                Return Me._dateCreation
            Else
                Return (Me._dateCreation)
            End If
        End Get
        Set(ByVal Value As DateTime)
            ' Insert ignores this value and writes the current time, and Update never writes
            ' cl_dateCreation. The property therefore only reflects what ListeClient or
            ' RetourneClient read back.
            If Value <> Date.MinValue Then
                Me._dateCreation = Value
            Else
                Me._dateCreation = New DateTime(CLng(0))
            End If
        End Set
    End Property

    Public Property UtilisateurCreation() As String
        Get
            Return Me._utilisateurCreation
        End Get
        Set(ByVal Value As String)
            ' Written to cl_utilCreation by Insert only. Update leaves that column alone, so the
            ' creator cannot be changed through this class.
            If Value Is Nothing Then
                Me._utilisateurCreation = String.Empty
            ElseIf Value.Trim.Length <= 20 Then
                Me._utilisateurCreation = Value.Trim
            Else
                Me._utilisateurCreation = Value.Trim.Substring(0, 20)
            End If
        End Set
    End Property

    Public Property DateModification() As DateTime
        Get
            If Me._dateModification.Ticks <> 0 Then
                Return Me._dateModification
            Else
                Return (Me._dateModification)
            End If
        End Get
        Set(ByVal Value As DateTime)
            ' Insert and Update both stamp cl_dateModif with the current time, so a value set here
            ' is never persisted.
            If Value <> Date.MinValue Then
                Me._dateModification = Value
            Else
                Me._dateModification = New DateTime(CLng(0))
            End If
        End Set
    End Property

    Public Property UtilisateurModification() As String
        Get
            Return Me._utilisateurModification
        End Get
        Set(ByVal Value As String)
            ' Written to cl_utilModif by both Insert and Update, so callers should set it to the
            ' acting user before either call.
            If Value Is Nothing Then
                Me._utilisateurModification = String.Empty
            ElseIf Value.Trim.Length <= 20 Then
                Me._utilisateurModification = Value.Trim
            Else
                Me._utilisateurModification = Value.Trim.Substring(0, 20)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The constructors always assign either the given handle or DorvoTor.ObjGestionBDClient,
    ''' so a newly built Client never starts with Nothing here.
    ''' </summary>
    Public Property Bdd As GestionBD
        Get
            Return _bdd
        End Get
        Set(value As GestionBD)
            _bdd = value
        End Set
    End Property

#Region " Propriétés liées aux données supplémentaires "

    Public Property Annulation() As Boolean
        Get
            Return Me._annulation
        End Get
        Set(ByVal Value As Boolean)
            ' Marks the client as cancelled rather than deleted. Searches skip such clients unless
            ' asked to include them, and Update removes the client's advisor links when this is
            ' True.
            Me._annulation = Value
        End Set
    End Property

    Public Property DateDerniereEtude() As DateTime
        Get
            If Me._dateDerniereEtude.Ticks <> 0 Then
                Return Me._dateDerniereEtude
            Else
                Return (Me._dateDerniereEtude)
            End If
        End Get
        Set(ByVal Value As DateTime)
            ' Written by Update, while Insert stamps cl_dateDerniereEtude with the current time
            ' instead.
            If Value <> Date.MinValue Then
                Me._dateDerniereEtude = Value
            Else
                Me._dateDerniereEtude = New DateTime(CLng(0))
            End If
        End Set
    End Property

    Public Property Societe() As String
        Get
            Return Me._societe
        End Get
        Set(ByVal Value As String)
            ' Societe allows 50 characters. It is searched with LIKE in the Tous and Societe modes
            ' and exactly in Aucun mode.
            If Value Is Nothing Then
                Me._societe = String.Empty
            ElseIf Value.Trim.Length <= 50 Then
                Me._societe = Value.Trim
            Else
                Me._societe = Value.Trim.Substring(0, 50)
            End If
        End Set
    End Property

    Public Property DateCreationSociete() As DateTime
        Get
            If Me._dateCreationSociete.Ticks <> 0 Then
                Return Me._dateCreationSociete
            Else
                Return (Me._dateCreationSociete)
            End If
        End Get
        Set(ByVal Value As DateTime)
            ' Written by both Insert and Update, and filtered by SelectClient's
            ' dateCreationSocieteDebut and dateCreationSocieteFin bounds.
            If Value <> Date.MinValue Then
                Me._dateCreationSociete = Value
            Else
                Me._dateCreationSociete = New DateTime(CLng(0))
            End If
        End Set
    End Property

    Public Property Sexe() As Boolean
        Get
            Return Me._sexe
        End Get
        Set(ByVal Value As Boolean)
            Me._sexe = Value
        End Set
    End Property

    Public Property Conjoint() As Client
        Get
            Return Me._Conjoint
        End Get
        Set(ByVal Value As Client)
            ' The object held here may be a partial copy whose own Conjoint is Nothing, because
            ' ListeClient loads spouses with CreerConjoint set to False.
            Me._Conjoint = Value
        End Set
    End Property

    Public Property NumeroSecu() As String
        Get
            Return Me._numeroSecu
        End Get
        Set(ByVal monNumeroSecu As String)
            ' Unlike the other string setters, the value is not trimmed. Left keeps the first 20
            ' characters, so a 25-character number keeps characters 1 to 20, spaces included.
            If monNumeroSecu.Length > 20 Then
                _numeroSecu = Left(monNumeroSecu, 20)
            Else
                _numeroSecu = monNumeroSecu
            End If
        End Set
    End Property
#End Region
#End Region

#Region " Constructeur "

    Public Sub New(code As String, nom As String, prenom As String, civilite As String, adresse As String, adresse2 As String, ville As String, codePostal As String, dateNaissance As Date, lieuNaissance As String, telephone As String, portable As String, fax As String, pays As String, email As String, web As String, dateCreation As Date, utilisateurCreation As String, dateModification As Date, utilisateurModification As String, annulation As Boolean, dateDerniereEtude As Date, societe As String, dateCreationSociete As Date, sexe As Boolean, Optional monConjoint As Client = Nothing, Optional monNumeroSecu As String = "", Optional bdd As GestionBD = Nothing)
        ' Each value goes through its property setter, so the trimming, truncation and date rules
        ' apply from construction onward.
        Me.Code = code
        Me.Nom = nom
        Me.Prenom = prenom
        Me.Civilite = civilite
        Me.Adresse = adresse
        Me.Adresse2 = adresse2
        Me.Ville = ville
        Me.CodePostal = codePostal
        Me.DateNaissance = dateNaissance
        Me.LieuNaissance = lieuNaissance
        Me.Telephone = telephone
        Me.Portable = portable
        Me.Fax = fax
        Me.Pays = pays
        Me.Email = email
        Me.Web = web
        Me.DateCreation = dateCreation
        Me.UtilisateurCreation = utilisateurCreation
        Me.DateModification = dateModification
        Me.UtilisateurModification = utilisateurModification
        Me.Annulation = annulation
        Me.DateDerniereEtude = dateDerniereEtude
        Me.Societe = societe
        Me.DateCreationSociete = dateCreationSociete
        Me.Sexe = sexe
        Me.Conjoint = monConjoint
        ' monNumeroSecu defaults to an empty string, which both shorter constructors rely on:
        ' New() leaves it at the default, and New(bdd) passes "" explicitly.
        Me.NumeroSecu = monNumeroSecu.ToString
        ' The handle is captured at construction. Reassigning DorvoTor.ObjGestionBDClient
        ' later does not change the handle of objects already built.
        If Not bdd Is Nothing Then
            Me.Bdd = bdd
        Else
            Me.Bdd = DorvoTor.ObjGestionBDClient
        End If
    End Sub

    Public Sub New()
        ' Passes Nothing for all 25 required arguments, so strings become empty, dates get zero
        ' ticks, booleans are False and Conjoint is Nothing. The result is a blank client on the
        ' shared handle.
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(bdd As GestionBD)
        ' Builds the same blank client bound to the given handle. Passing Nothing falls back to
        ' the shared handle, just as the full constructor does.
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "", bdd)
    End Sub

#End Region

    ''' <summary>
    ''' Insère un objet client dans la table Clients
    ''' </summary>
    Public Function Insert() As Integer

        ' Returns the value ExecuteRequete gave for the Clients insert. It returns -1 when the
        ' next code cannot be read, when the insert or the advisor link fails, or when an
        ' exception is raised. Any code set on the object beforehand is replaced.
        Dim strRequeteSQL As String = String.Empty
        Dim result As Object
        Dim codeMax As Integer
        Dim DS As New DataSet
        Dim strRequeteSQLMax As String = String.Empty

        ' on recherche le compteur max de la table Clients
        If _bdd IsNot Nothing Then
            ' cl_code is text, so the maximum is taken on its numeric conversion. With codes "2",
            ' "9" and "10" a text MAX would give "9", while CONVERT on SQL Server or VAL on Access
            ' gives 10, and the new code becomes "11".
            Dim bddTmp = _bdd
            If bddTmp.TypeBaseDeDonnees = eTypeBaseDonnees.SQLSERVER Then
                strRequeteSQLMax = "SELECT MAX(CONVERT(integer,cl_code)) FROM Clients"
            ElseIf bddTmp.TypeBaseDeDonnees = eTypeBaseDonnees.ACCESS Then
                strRequeteSQLMax = "SELECT MAX(VAL(cl_code)) FROM Clients"
            End If
            ' On an empty table MAX returns NULL, which arrives as DBNull and yields code "1". A
            ' failed select returns -1 before anything is written.
            If _bdd.ExecuteSelect(strRequeteSQLMax, DS, "RMAX") Then
                If Not IsDBNull(DS.Tables.Item("RMAX").Rows.Item(0).Item(0)) Then
                    codeMax = Convert.ToInt32(DS.Tables.Item("RMAX").Rows.Item(0).Item(0))
                    _code = CStr(codeMax + 1)
                Else
                    _code = "1"
                End If
            Else
                Return -1
            End If
        Else
            ' Without an own handle, the same numbering query runs on
            ' DorvoTor.ObjGestionBDClient.
            Dim bddTmp = DorvoTor.ObjGestionBDClient
            If bddTmp.TypeBaseDeDonnees = eTypeBaseDonnees.SQLSERVER Then
                strRequeteSQLMax = "SELECT MAX(CONVERT(integer,cl_code)) FROM Clients"
            ElseIf bddTmp.TypeBaseDeDonnees = eTypeBaseDonnees.ACCESS Then
                strRequeteSQLMax = "SELECT MAX(VAL(cl_code)) FROM Clients"
            End If
            If DorvoTor.ObjGestionBDClient.ExecuteSelect(strRequeteSQLMax, DS, "RMAX") Then
                If Not IsDBNull(DS.Tables.Item("RMAX").Rows.Item(0).Item(0)) Then
                    codeMax = Convert.ToInt32(DS.Tables.Item("RMAX").Rows.Item(0).Item(0))
                    _code = CStr(codeMax + 1)
                Else
                    _code = "1"
                End If
            Else
                Return -1
            End If

        End If
        'on insere le nouveau client dans la table Client
        Try
            strRequeteSQL = String.Empty

            ' The column list and the value list below must stay in the same order, one for one.
            ' Adding a column means adding its value at the matching position.
            strRequeteSQL &= "INSERT INTO Clients ("
            strRequeteSQL &= " cl_code,"
            strRequeteSQL &= " cl_nom,"
            strRequeteSQL &= " cl_prenom,"
            strRequeteSQL &= " cl_civilite,"
            strRequeteSQL &= " cl_adresse,"
            strRequeteSQL &= " cl_adresse2,"
            strRequeteSQL &= " cl_ville,"
            strRequeteSQL &= " cl_codePostal,"
            strRequeteSQL &= " cl_dateNaissance,"
            strRequeteSQL &= " cl_lieuNaissance,"
            strRequeteSQL &= " cl_telephone,"
            strRequeteSQL &= " cl_portable,"
            strRequeteSQL &= " cl_fax,"
            strRequeteSQL &= " cl_pays,"
            strRequeteSQL &= " cl_email,"
            strRequeteSQL &= " cl_web,"
            strRequeteSQL &= " cl_dateCreation,"
            strRequeteSQL &= " cl_utilCreation,"
            strRequeteSQL &= " cl_dateModif,"
            strRequeteSQL &= " cl_utilModif,"
            strRequeteSQL &= " cl_annulation,"
            strRequeteSQL &= " cl_dateDerniereEtude,"
            strRequeteSQL &= " cl_societe,"
            strRequeteSQL &= " cl_dateCreationSociete,"
            strRequeteSQL &= " cl_sexe,"
            strRequeteSQL &= " cl_conjoint,"
            strRequeteSQL &= " cl_NumeroSecu"
            strRequeteSQL &= ") VALUES ("
            ' Each text value goes through Bdd.DoubleLesQuotes to become a literal. The code is
            ' stored as text even though it was computed as a number.
            strRequeteSQL &= Bdd.DoubleLesQuotes(_code) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_nom) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_prenom) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_civilite) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_adresse) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_adresse2) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_ville) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_codePostal) & ", "
            ' Dates and booleans are turned into SQL literals by Bdd's FormatDate and
            ' RenvoiBoolean rather than being quoted as text.
            strRequeteSQL &= Bdd.FormatDate(_dateNaissance, GestionBD.eFormatageDate.LES_DEUX) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_lieuNaissance) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_telephone) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_portable) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_fax) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_pays) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_email) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_web) & ", "
            ' The creation, modification and last-study columns all receive the current time in
            ' this statement, whatever the matching properties hold.
            strRequeteSQL &= Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_utilisateurCreation) & ", "
            strRequeteSQL &= Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_utilisateurModification) & ", "
            strRequeteSQL &= Bdd.RenvoiBoolean(_annulation) & ", "
            strRequeteSQL &= Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
            strRequeteSQL &= Bdd.DoubleLesQuotes(_societe) & ", "
            strRequeteSQL &= Bdd.FormatDate(_dateCreationSociete, GestionBD.eFormatageDate.LES_DEUX) & ", "
            strRequeteSQL &= Bdd.RenvoiBoolean(_sexe) & ", "

            ' With no spouse an empty string is stored, which ListeClient also reads as no spouse.
            If Not _Conjoint Is Nothing Then
                strRequeteSQL &= Bdd.DoubleLesQuotes(_Conjoint.Code) & ", "
            Else
                strRequeteSQL &= Bdd.DoubleLesQuotes("") & ", "
            End If
            ' Read through the property rather than the field, which returns the same stored
            ' value.
            strRequeteSQL &= Bdd.DoubleLesQuotes(Me.NumeroSecu)

            strRequeteSQL &= ")"

            If _bdd Is Nothing Then

                result = DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)
            Else

                result = _bdd.ExecuteRequete(strRequeteSQL)
            End If

            ' When ExecuteRequete gives back a non-negative value, that value is kept for the
            ' return and the new client is then linked to the logged-in user.
            If Not result Is Nothing AndAlso CInt(result) > -1 Then
                ' The creator becomes one of the client's advisors, so searches filtered by
                ' advisor login find the new client.
                strRequeteSQL = "INSERT INTO ClientsUtilisateurs ("
                strRequeteSQL &= " cu_codeClient,"
                strRequeteSQL &= " cu_loginUtilisateur,"
                strRequeteSQL &= " cu_role"
                strRequeteSQL &= " ) VALUES ("
                strRequeteSQL &= Bdd.DoubleLesQuotes(_code) & ", "
                strRequeteSQL &= Bdd.DoubleLesQuotes(DorvoTor.UtilisateurCourant.Login) & ", "
                ' The default role is appended unquoted, as a number.
                strRequeteSQL &= DorvoTor.UtilisateurCourant.RoleParDefaut
                strRequeteSQL &= " )"
                ' Insert reports success only when this link is also written with a non-negative
                ' result. Otherwise control falls through to -1.
                If _bdd IsNot Nothing Then
                    If _bdd.ExecuteRequete(strRequeteSQL) > -1 Then
                        Return CInt(result)
                    End If
                Else
                    If DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL) > -1 Then
                        Return CInt(result)
                    End If
                End If
            End If
            Return -1

        Catch ex As Exception
            ' Errors are logged together with the SQL text being built or run at that moment, then
            ' reported as -1.
            LoggingManager.LogException(ex, "Client.Insert : " & strRequeteSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Met à jour une ligne dans la table Clients
    ''' </summary>
    Public Function Update() As Integer

        ' Rewrites every editable column of the row whose cl_code equals _code. Returns 1 on
        ' success and -1 on failure or exception.
        Dim strRequeteSQL As String
        Dim result As Integer
        Dim objBdd As GestionBD

        ' The shared handle is used when the object has none of its own.
        If _bdd IsNot Nothing Then
            objBdd = _bdd
        Else
            objBdd = DorvoTor.ObjGestionBDClient
        End If

        ' cl_code, cl_dateCreation and cl_utilCreation are left out of the SET list, so Update
        ' never changes the key or the creation stamp.
        strRequeteSQL = "UPDATE Clients"
        strRequeteSQL &= " SET"
        strRequeteSQL &= " cl_nom = " & Communs.DoubleLesQuotes(_nom) & ","
        strRequeteSQL &= " cl_prenom = " & Communs.DoubleLesQuotes(_prenom) & ","
        strRequeteSQL &= " cl_civilite = " & Communs.DoubleLesQuotes(_civilite) & ","
        strRequeteSQL &= " cl_adresse = " & Communs.DoubleLesQuotes(_adresse) & ","
        strRequeteSQL &= " cl_adresse2 = " & Communs.DoubleLesQuotes(_adresse2) & ","
        strRequeteSQL &= " cl_ville = " & Communs.DoubleLesQuotes(_ville) & ","
        strRequeteSQL &= " cl_codePostal = " & Communs.DoubleLesQuotes(_codePostal) & ","
        strRequeteSQL &= " cl_dateNaissance = " & Communs.FormatDate(_dateNaissance) & ","
        strRequeteSQL &= " cl_lieuNaissance = " & Communs.DoubleLesQuotes(_lieuNaissance) & ","
        strRequeteSQL &= " cl_telephone = " & Communs.DoubleLesQuotes(_telephone) & ","
        strRequeteSQL &= " cl_portable = " & Communs.DoubleLesQuotes(_portable) & ","
        strRequeteSQL &= " cl_fax = " & Communs.DoubleLesQuotes(_fax) & ","
        strRequeteSQL &= " cl_pays = " & Communs.DoubleLesQuotes(_pays) & ","
        strRequeteSQL &= " cl_email = " & Communs.DoubleLesQuotes(_email) & ","
        strRequeteSQL &= " cl_web = " & Communs.DoubleLesQuotes(_web) & ","
        ' The modification date is always the current time, and the DateModification property is
        ' not written.
        strRequeteSQL &= " cl_dateModif = " & Communs.FormatDate(Now()) & ","
        strRequeteSQL &= " cl_utilModif = " & Communs.DoubleLesQuotes(_utilisateurModification) & ","
        strRequeteSQL &= " cl_annulation = " & Communs.RenvoiBoolean(_annulation) & ","
        strRequeteSQL &= " cl_dateDerniereEtude = " & Communs.FormatDate(_dateDerniereEtude) & ","
        strRequeteSQL &= " cl_societe = " & Communs.DoubleLesQuotes(_societe) & ","
        strRequeteSQL &= " cl_dateCreationSociete = " & Communs.FormatDate(_dateCreationSociete) & ","
        strRequeteSQL &= " cl_sexe = " & Communs.RenvoiBoolean(_sexe) & ","
        If Not _Conjoint Is Nothing Then
            strRequeteSQL &= " cl_conjoint = " & Bdd.DoubleLesQuotes(_Conjoint.Code) & ","
        Else
            strRequeteSQL &= " cl_conjoint = " & Bdd.DoubleLesQuotes("") & ","
        End If
        strRequeteSQL &= " cl_numeroSecu = " & Bdd.DoubleLesQuotes(_numeroSecu)
        ' The object must carry the code of an existing client, as set by Insert or read by
        ' ListeClient, or no row will match.
        strRequeteSQL &= " WHERE cl_code = " & Bdd.DoubleLesQuotes(_code)

        Try

            ' execution de la requete
            result = objBdd.ExecuteRequete(strRequeteSQL)
            ' Any non-negative result counts as success, including 0 when no row had that code.
            If result > -1 Then
                ' cas de l'annulation du client
                If _annulation Then
                    ' suppression des associations entre le client à annuler et ses collaborateurs
                    strRequeteSQL = "DELETE FROM ClientsUtilisateurs WHERE cu_codeClient = " & Bdd.DoubleLesQuotes(_code)
                    ' For a cancelled client, all rows linking it to advisors are deleted too.
                    ' Clearing the flag later does not restore them.
                    If objBdd.ExecuteRequete(strRequeteSQL) > -1 Then
                        Return 1
                    Else
                        Return -1
                    End If
                Else
                    ' Callers receive 1 rather than the row count, so they can only tell success
                    ' from failure.
                    Return 1
                End If
            End If
            Return -1

        Catch ex As Exception
            LoggingManager.LogException(ex, "Client.Update : " & strRequeteSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Supprime de la BDD l'ensemble des données associées au client
    ''' </summary>
    ''' <returns>si 1 ou > 1 la suppression a réussi</returns>
    Public Function Delete() As Integer
        ' Clears each table that refers to the client before deleting the Clients row itself.
        ' Every statement runs through DorvoTor.ObjGestionBDClient, whatever handle the
        ' object holds.
        Dim strRequeteSQL As String = String.Empty

        'suppression dans la table réponse
        Try
            strRequeteSQL = String.Format(" DELETE FROM Reponses WHERE rp_codeClient ={0}", Communs.DoubleLesQuotes(_code))
            ' The results of the dependent deletes are not checked. Only an exception stops the
            ' sequence, in which case the remaining tables and the Clients row stay as they are.
            DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)


            'suppression dans la table CarrieresPeriodes

            strRequeteSQL = String.Format(" DELETE FROM CarrieresPeriodes WHERE cp_ClientID ={0}", Communs.DoubleLesQuotes(_code))
            DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)

            'suppression dans la table CarrieresReleves
            strRequeteSQL = String.Format(" DELETE FROM CarrieresReleves WHERE cr_ClientID ={0}", Communs.DoubleLesQuotes(_code))
            DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)


            'suppression dans la table Action
            strRequeteSQL = String.Format(" DELETE FROM Actions WHERE ac_codeClient ={0}", Communs.DoubleLesQuotes(_code))
            DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)

            'suppression dans la table ClientUtilisateurs
            strRequeteSQL = String.Format(" DELETE FROM ClientsUtilisateurs WHERE cu_codeClient ={0}", Communs.DoubleLesQuotes(_code))
            DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)

            'suppression rapport dans la table EtudeRapport (associé au client)
            strRequeteSQL = String.Format(" DELETE FROM EtudeRapport WHERE ER_codeClient ={0}", Communs.DoubleLesQuotes(_code))
            DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)


            'suppression des résultats des simulations chiffrées dans la bdd
            strRequeteSQL = String.Format(" DELETE FROM EtudeScenarii WHERE es_codeClient ={0}", Communs.DoubleLesQuotes(_code))
            DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)

            'suppression du client dans la récapitulation des études (ce dernier était présent dans une ou plusieure études)
            strRequeteSQL = String.Format(" DELETE FROM etudes WHERE et_codeClient ={0}", Communs.DoubleLesQuotes(_code))
            DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)


            'suppression des points qui auraient pu être associé au client à supprimer
            strRequeteSQL = String.Format(" DELETE FROM PointsCdV WHERE pt_codeClient ={0}", Communs.DoubleLesQuotes(_code))
            DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)


            'suppression client de la table client
            strRequeteSQL = String.Format(" DELETE FROM Clients WHERE cl_code ={0}", Communs.DoubleLesQuotes(_code))
            ' Returns the result of this last delete only, so 0 means no Clients row had the code
            ' even if dependent rows were removed.
            Return DorvoTor.ObjGestionBDClient.ExecuteRequete(strRequeteSQL)

        Catch ex As Exception
            LoggingManager.LogException(ex, "Client.Delete : " & strRequeteSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Renvoie un ou plusieurs clients suivant les critères passés en paramètre. 
    ''' Si aucun critère n'est passé, liste tous les clients (à partir de la table "Clients" de la BD courante)
    ''' </summary>
    ''' <param name="code">Si d'une valeur différente de Nothing renvoie un et un seul client à partir de son code.</param>
    ''' <param name="ChampsARechercher">Champs dans lesquelles le nom/prénom/ville/codePostal seront recherchés ("WHERE champ LIKE %valeur%").</param>
    ''' <param name="nom">Si différent de Nothing, renvoie seulement les clients ayant un nom identique (peut être utilisé en conjonction avec le ChampsRecherche).</param>
    ''' <param name="prenom">Si différent de Nothing, renvoie seulement les clients ayant un prénom identique (peut être utilisé en conjonction avec le ChampsRecherche).</param>
    ''' <param name="ville">Si différent de Nothing, renvoie seulement les clients ayant une ville identique (peut être utilisé en conjonction avec le ChampsRecherche).</param>
    ''' <param name="codePostal">Si différent de Nothing, renvoie seulement les clients ayant un code postal identique (peut être utilisé en conjonction avec le ChampsRecherche).</param>
    ''' <param name="dateDebut">Si différent de Nothing, renvoie seulement les clients dont la date dernière étude est égale ou postérieure à cette date (peut être utilisé avec dateFin).</param>
    ''' <param name="dateFin">Si différent de Nothing, renvoie seulement les clients dont la date dernière étude est égale ou antérieure à cette date (peut être utilisé avec dateDebut).</param>
    Public Shared Function SelectClient(Optional ByVal code As String = Nothing,
                              Optional ByVal champsARechercher As eChampsRecherche = eChampsRecherche.Aucun,
                              Optional ByVal nom As String = Nothing,
                              Optional ByVal prenom As String = Nothing,
                              Optional ByVal ville As String = Nothing,
                              Optional ByVal codePostal As String = Nothing,
                              Optional ByVal annulation As Boolean = False,
                              Optional dateDebut As Date = #12:00:00 AM#,
                              Optional dateFin As Date = #12:00:00 AM#,
                              Optional champRecherche As String = Nothing,
                              Optional strRecherche As String = Nothing,
                              Optional ByVal societe As String = Nothing,
                              Optional dateCreationSocieteDebut As Date = #12:00:00 AM#,
                              Optional dateCreationSocieteFin As Date = #12:00:00 AM#,
                              Optional bdd As GestionBD = Nothing,
                              Optional collabos As ArrayList = Nothing) As DataSet

        ' Builds one SELECT from whichever filters are set and returns its rows in a table named
        ' "Clients". A failed query or an exception yields an empty DataSet with no tables at all.
        Dim strRequeteSQL As String = String.Empty
        Dim DS As DataSet = Nothing
        Dim objBdd As GestionBD
        Dim compteurCollabos As Integer = 0

        If bdd IsNot Nothing Then
            objBdd = bdd
        Else
            objBdd = DorvoTor.ObjGestionBDClient
        End If

        ' Adds cl_nomprenom, the name and first name joined by a space, alongside all Clients
        ' columns.
        strRequeteSQL &= "SELECT *, (cl_nom + ' ' + cl_prenom) as cl_nomprenom"
        strRequeteSQL &= " FROM Clients "
        ' The advisor table is joined only when logins are given, because the login filter at the
        ' end needs its columns. A client linked to two of the given logins then appears in two
        ' rows.
        If Not collabos Is Nothing Then
            compteurCollabos = collabos.Count
            If compteurCollabos > 0 Then
                strRequeteSQL &= " LEFT JOIN ClientsUtilisateurs ON ClientsUtilisateurs.cu_codeClient = Clients.cl_code "
            End If
        End If
        ' Excludes rows with an empty code and gives the WHERE clause a first condition, so every
        ' later filter can begin with AND.
        strRequeteSQL &= " WHERE cl_code <> " & Communs.DoubleLesQuotes("")
        ' With annulation False, clients whose flag is false or NULL are kept. With True no
        ' condition is added, so cancelled and active clients both come back.
        If Not annulation Then
            strRequeteSQL &= " AND (cl_annulation = " & Communs.RenvoiBoolean(False) & " OR cl_annulation" & objBdd.REQ_NULL & ")"
        End If
        ' VB compares Nothing and "" as equal, so an empty code also means no code filter. The
        ' same holds for every string test below.
        If code <> Nothing Then
            strRequeteSQL &= " AND cl_code = " & Communs.DoubleLesQuotes(code)
        End If

        ' In Aucun mode, nom "Durand" gives cl_nom = 'Durand'. In Nom mode, nom "Dur" gives cl_nom
        ' LIKE '%Dur%', which also matches names containing "dur" elsewhere, subject to the
        ' database's collation.
        Select Case champsARechercher

            Case eChampsRecherche.Aucun
                If nom <> Nothing Then
                    strRequeteSQL &= " AND cl_nom = " & Communs.DoubleLesQuotes(nom)
                End If
                If prenom <> Nothing Then
                    strRequeteSQL &= " AND cl_prenom = " & Communs.DoubleLesQuotes(prenom)
                End If
                If ville <> Nothing Then
                    strRequeteSQL &= " AND cl_ville = " & Communs.DoubleLesQuotes(ville)
                End If
                If codePostal <> Nothing Then
                    strRequeteSQL &= " AND cl_codePostal = " & Communs.DoubleLesQuotes(codePostal)
                End If
                If societe <> Nothing Then
                    strRequeteSQL &= " AND cl_societe = " & Communs.DoubleLesQuotes(societe)
                End If

            Case eChampsRecherche.Tous
                If nom <> Nothing Then
                    strRequeteSQL &= " AND cl_nom LIKE " & Communs.DoubleLesQuotes("%" & nom & "%")
                End If
                If prenom <> Nothing Then
                    strRequeteSQL &= " AND cl_prenom LIKE " & Communs.DoubleLesQuotes("%" & prenom & "%")
                End If
                If ville <> Nothing Then
                    strRequeteSQL &= " AND cl_ville LIKE " & Communs.DoubleLesQuotes("%" & ville & "%")
                End If
                If codePostal <> Nothing Then
                    strRequeteSQL &= " AND cl_codePostal LIKE " & Communs.DoubleLesQuotes("%" & codePostal & "%")
                End If
                If societe <> Nothing Then
                    strRequeteSQL &= " AND cl_societe LIKE " & Communs.DoubleLesQuotes("%" & societe & "%")
                End If

            Case eChampsRecherche.Nom
                If nom <> Nothing Then
                    strRequeteSQL &= " AND cl_nom LIKE " & Communs.DoubleLesQuotes("%" & nom & "%")
                End If

            Case eChampsRecherche.CodePostal
                If codePostal <> Nothing Then
                    strRequeteSQL &= " AND cl_codePostal LIKE " & Communs.DoubleLesQuotes("%" & codePostal & "%")
                End If

            Case eChampsRecherche.Nom_CodePostal
                If nom <> Nothing Then
                    strRequeteSQL &= " AND cl_nom LIKE " & Communs.DoubleLesQuotes("%" & nom & "%")
                End If
                If codePostal <> Nothing Then
                    strRequeteSQL &= " AND cl_codePostal LIKE " & Communs.DoubleLesQuotes("%" & codePostal & "%")
                End If

            Case eChampsRecherche.Nom_Prenom
                If nom <> Nothing Then
                    strRequeteSQL &= " AND cl_nom LIKE " & Communs.DoubleLesQuotes("%" & nom & "%")
                End If
                If prenom <> Nothing Then
                    strRequeteSQL &= " AND cl_prenom LIKE " & Communs.DoubleLesQuotes("%" & prenom & "%")
                End If

            Case eChampsRecherche.Nom_Ville
                If nom <> Nothing Then
                    strRequeteSQL &= " AND cl_nom LIKE " & Communs.DoubleLesQuotes("%" & nom & "%")
                End If
                If ville <> Nothing Then
                    strRequeteSQL &= " AND cl_ville LIKE " & Communs.DoubleLesQuotes("%" & ville & "%")
                End If

            Case eChampsRecherche.Prenom
                If prenom <> Nothing Then
                    strRequeteSQL &= " AND cl_prenom LIKE " & Communs.DoubleLesQuotes("%" & prenom & "%")
                End If

            Case eChampsRecherche.Prenom_CodePostal
                If prenom <> Nothing Then
                    strRequeteSQL &= " AND cl_prenom LIKE " & Communs.DoubleLesQuotes("%" & prenom & "%")
                End If
                If codePostal <> Nothing Then
                    strRequeteSQL &= " AND cl_codePostal LIKE " & Communs.DoubleLesQuotes("%" & codePostal & "%")
                End If

            Case eChampsRecherche.Prenom_Ville
                If prenom <> Nothing Then
                    strRequeteSQL &= " AND cl_prenom LIKE " & Communs.DoubleLesQuotes("%" & prenom & "%")
                End If
                If ville <> Nothing Then
                    strRequeteSQL &= " AND cl_ville LIKE " & Communs.DoubleLesQuotes("%" & ville & "%")
                End If

            Case eChampsRecherche.Societe
                If societe <> Nothing Then
                    strRequeteSQL &= " AND cl_societe LIKE " & Communs.DoubleLesQuotes("%" & societe & "%")
                End If

        End Select

        ' A Date argument left at its default equals Nothing, so each bound is optional: only
        ' dateFin gives cl_dateDerniereEtude <= dateFin. Clients without a date always pass
        ' because the NULL test is ORed in, and since AND binds tighter than OR, the two-bound
        ' form reads (start and end both hold) OR NULL.
        If dateDebut <> Nothing AndAlso dateFin <> Nothing Then
            strRequeteSQL &= " AND (cl_dateDerniereEtude >= " & Communs.FormatDate(dateDebut) & " AND cl_dateDerniereEtude <= " & Communs.FormatDate(dateFin) & " OR cl_dateDerniereEtude" & ObjGestionBD.REQ_NULL & ") "
        ElseIf dateDebut <> Nothing Then
            strRequeteSQL &= " AND (cl_dateDerniereEtude >= " & Communs.FormatDate(dateDebut) & " OR cl_dateDerniereEtude" & ObjGestionBD.REQ_NULL & ") "
        ElseIf dateFin <> Nothing Then
            strRequeteSQL &= " AND (cl_dateDerniereEtude <= " & Communs.FormatDate(dateFin) & " OR cl_dateDerniereEtude" & ObjGestionBD.REQ_NULL & ") "
        End If

        ' Same scheme for the company creation date, with the same inclusive bounds and the same
        ' NULL pass-through.
        If dateCreationSocieteDebut <> Nothing AndAlso dateCreationSocieteFin <> Nothing Then
            strRequeteSQL &= " AND (cl_dateCreationSociete >= " & Communs.FormatDate(dateCreationSocieteDebut) & " AND cl_dateCreationSociete <= " & Communs.FormatDate(dateCreationSocieteFin) & " OR cl_dateCreationSociete" & ObjGestionBD.REQ_NULL & ") "
        ElseIf dateCreationSocieteDebut <> Nothing Then
            strRequeteSQL &= " AND (cl_dateCreationSociete >= " & Communs.FormatDate(dateCreationSocieteDebut) & " OR cl_dateCreationSociete" & ObjGestionBD.REQ_NULL & ") "
        ElseIf dateCreationSocieteFin <> Nothing Then
            strRequeteSQL &= " AND (cl_dateCreationSociete <= " & Communs.FormatDate(dateCreationSocieteFin) & " OR cl_dateCreationSociete" & ObjGestionBD.REQ_NULL & ") "
        End If

        ' The free-text search needs both a column and a value. The column name is bracketed by
        ' NomDeColonne, and the value is wrapped in % for a contains match.
        If champRecherche <> Nothing AndAlso strRecherche <> Nothing Then
            strRequeteSQL &= " AND " & NomDeColonne(champRecherche) & " LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%")
        End If

        ' The logins are ORed inside one bracket, so {"log1","log2"} gives (cu_loginUtilisateur =
        ' 'log1' OR cu_loginUtilisateur = 'log2'). These equality tests also drop clients without
        ' any link row.
        If compteurCollabos > 0 Then
            strRequeteSQL &= " AND ("
            For i = 0 To compteurCollabos - 1
                If i > 0 Then
                    strRequeteSQL &= " OR "
                End If
                strRequeteSQL &= "ClientsUtilisateurs.cu_loginUtilisateur = " & Communs.DoubleLesQuotes(CStr(collabos(i)))
            Next
            strRequeteSQL &= " )"
        End If

        strRequeteSQL &= " ORDER BY cl_nom, cl_prenom"

        Try
            ' DS starts as Nothing and is returned as ExecuteSelect leaves it when the select
            ' succeeds.
            If objBdd.ExecuteSelect(strRequeteSQL, DS, "Clients") Then
                Return DS
            Else
                Return New DataSet
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Client.SelectClient : " & strRequeteSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    ''' <summary>
    ''' Quotes a possibly dotted column name with square brackets, part by part. "Clients.cl_nom"
    ''' becomes "[Clients].[cl_nom]", an already bracketed "[cl_nom]" is not wrapped twice, and
    ''' "a]b" becomes "[a]]b]".
    ''' </summary>
    Private Shared Function NomDeColonne(ByVal nom As String) As String
        Dim parties As String() = nom.Split("."c)
        For i As Integer = 0 To parties.Length - 1
            Dim partie As String = parties(i).Trim
            ' One outer pair is removed only when a part both starts and ends with a bracket, so
            ' "[x" keeps its "[" inside the new brackets, giving "[[x]".
            If partie.Length >= 2 AndAlso partie.StartsWith("[") AndAlso partie.EndsWith("]") Then
                partie = partie.Substring(1, partie.Length - 2)
            End If
            ' Doubling every ] keeps a name that contains one inside a single bracketed
            ' identifier.
            parties(i) = "[" & partie.Replace("]", "]]") & "]"
        Next
        Return String.Join(".", parties)
    End Function

    ''' <summary>
    ''' Renvoie l'ensemble des clients présents dans la base de données.
    ''' </summary>
    ''' <param name="avecAnnules">Indique s'il faut renvoyer les clients qui ont été marqués comme supprimés.</param>
    Public Shared Function ObtenirClients(bdd As GestionBD, avecAnnules As Boolean) As DataSet

        ' Lists clients together with the display name of each linked advisor, in a Collaborateur
        ' column made of ut_nom and ut_prenom.
        Dim strRequeteSQL As New StringBuilder
        Dim DS As DataSet = Nothing

        ' The parameter itself is replaced, so the rest of the method uses one handle.
        If bdd Is Nothing Then
            bdd = DorvoTor.ObjGestionBDClient
        End If

        strRequeteSQL.AppendLine("SELECT  (cl_nom + ' ' + cl_prenom) as cl_nomprenom, Clients.*, (ut_nom + ' ' + ut_prenom) as Collaborateur ")
        strRequeteSQL.AppendLine(" FROM Clients ")
        ' Both joins are LEFT, so a client with no advisor appears once with a NULL Collaborateur,
        ' and a client with three advisors appears three times.
        strRequeteSQL.AppendLine(" LEFT JOIN ClientsUtilisateurs ON ClientsUtilisateurs.cu_codeClient = Clients.cl_code ")
        strRequeteSQL.AppendLine(" LEFT JOIN Utilisateurs ON ClientsUtilisateurs.cu_loginUtilisateur = Utilisateurs.ut_login ")
        strRequeteSQL.AppendLine(" WHERE cl_code <> " & Communs.DoubleLesQuotes(""))
        ' With avecAnnules False, only clients whose flag is false or NULL are kept.
        If Not avecAnnules Then
            strRequeteSQL.AppendLine(" AND (cl_annulation = " & Communs.RenvoiBoolean(False) & " OR cl_annulation" & bdd.REQ_NULL & ")")
        End If

        strRequeteSQL.AppendLine(" ORDER BY cl_nom, cl_prenom")

        Try
            ' AppendLine separates the clauses with line breaks, which the SQL text treats like
            ' spaces.
            If bdd.ExecuteSelect(strRequeteSQL.ToString, DS, "Clients") Then
                Return DS
            Else
                Return New DataSet
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Client.ObtenirClients : " & strRequeteSQL.ToString, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    ''' <summary>
    ''' Runs SelectClient with the same filters, without advisor logins, and turns each row into a
    ''' Client. A failed select returns a DataSet without a "Clients" table, so the loop throws and
    ''' the catch below returns an empty list.
    ''' </summary>
    Public Shared Function ListeClient(Optional ByVal code As String = Nothing,
                              Optional ByVal champsARechercher As eChampsRecherche = eChampsRecherche.Aucun,
                              Optional ByVal nom As String = Nothing,
                              Optional ByVal prenom As String = Nothing,
                              Optional ByVal ville As String = Nothing,
                              Optional ByVal codePostal As String = Nothing,
                              Optional ByVal annulation As Boolean = False,
                              Optional dateDebut As Date = #12:00:00 AM#,
                              Optional dateFin As Date = #12:00:00 AM#,
                              Optional champRecherche As String = Nothing,
                              Optional strRecherche As String = Nothing,
                              Optional ByVal societe As String = Nothing,
                              Optional dateCreationSocieteDebut As Date = #12:00:00 AM#,
                              Optional dateCreationSocieteFin As Date = #12:00:00 AM#,
                              Optional ByVal bdd As GestionBD = Nothing,
                              Optional CreerConjoint As Boolean = True) As ArrayList
        'On crée un tableau List pour partager les valeurs
        Dim collClient As New System.Collections.ArrayList
        Try
            ' bdd chooses the database searched. The Client objects created below get the same
            ' handle.
            Dim DS = SelectClient(code,
                              champsARechercher,
                              nom,
                              prenom,
                              ville,
                              codePostal,
                              annulation,
                              dateDebut,
                              dateFin,
                              champRecherche,
                              strRecherche,
                              societe,
                              dateCreationSocieteDebut,
                              dateCreationSocieteFin,
                              bdd)

            Dim maClient As Client
            ' One Client is built per row, in the ORDER BY cl_nom, cl_prenom order of the query.
            For i As Integer = 0 To DS.Tables("Clients").Rows.Count - 1

                ' Each Client is bound to bdd, or to DorvoTor.ObjGestionBDClient when bdd is
                ' Nothing.
                maClient = New Client(bdd)
                'Récupère les valeurs issues de la BD
                If Not IsDBNull(DS.Tables(0).Rows(i).Item("cl_dateCreation")) Then
                    maClient.DateCreation = Convert.ToDateTime(DS.Tables(0).Rows(i).Item("cl_dateCreation"))
                End If
                If Not IsDBNull(DS.Tables(0).Rows(i).Item("cl_dateModif")) Then
                    maClient.DateModification = Convert.ToDateTime(DS.Tables(0).Rows(i).Item("cl_dateModif"))
                End If
                maClient.UtilisateurCreation = DS.Tables(0).Rows(i).Item("cl_utilCreation").ToString
                maClient.UtilisateurModification = DS.Tables(0).Rows(i).Item("cl_utilModif").ToString
                ' Values pass through the property setters again, so a stored value longer than a
                ' property's limit is truncated on load.
                maClient.Code = DS.Tables(0).Rows(i).Item("cl_code").ToString
                maClient.Nom = DS.Tables(0).Rows(i).Item("cl_nom").ToString
                maClient.Prenom = DS.Tables(0).Rows(i).Item("cl_prenom").ToString
                maClient.Civilite = DS.Tables(0).Rows(i).Item("cl_civilite").ToString
                maClient.Adresse = DS.Tables(0).Rows(i).Item("cl_adresse").ToString
                maClient.Adresse2 = DS.Tables(0).Rows(i).Item("cl_adresse2").ToString
                maClient.Ville = DS.Tables(0).Rows(i).Item("cl_ville").ToString
                maClient.CodePostal = DS.Tables(0).Rows(i).Item("cl_codePostal").ToString

                If Not IsDBNull(DS.Tables(0).Rows(i).Item("cl_dateNaissance")) Then
                    maClient.DateNaissance = Convert.ToDateTime(DS.Tables(0).Rows(i).Item("cl_dateNaissance"))
                End If
                maClient.LieuNaissance = DS.Tables(0).Rows(i).Item("cl_lieuNaissance").ToString
                maClient.Telephone = DS.Tables(0).Rows(i).Item("cl_telephone").ToString
                maClient.Portable = DS.Tables(0).Rows(i).Item("cl_portable").ToString
                maClient.Fax = DS.Tables(0).Rows(i).Item("cl_fax").ToString
                maClient.Pays = DS.Tables(0).Rows(i).Item("cl_pays").ToString
                maClient.Email = DS.Tables(0).Rows(i).Item("cl_email").ToString
                maClient.Web = DS.Tables(0).Rows(i).Item("cl_web").ToString
                ' CBool accepts numeric flags as well as booleans: 0 gives False and any other
                ' number gives True.
                If Not IsDBNull(DS.Tables(0).Rows(i).Item("cl_annulation")) Then
                    maClient.Annulation = CBool(DS.Tables(0).Rows(i).Item("cl_annulation"))
                End If
                If Not IsDBNull(DS.Tables(0).Rows(i).Item("cl_dateDerniereEtude")) Then
                    maClient.DateDerniereEtude = Convert.ToDateTime(DS.Tables(0).Rows(i).Item("cl_dateDerniereEtude"))
                End If
                maClient.Societe = DS.Tables(0).Rows(i).Item("cl_societe").ToString
                If Not IsDBNull(DS.Tables(0).Rows(i).Item("cl_dateCreationSociete")) Then
                    maClient.DateCreationSociete = Convert.ToDateTime(DS.Tables(0).Rows(i).Item("cl_dateCreationSociete"))
                End If
                If Not IsDBNull(DS.Tables(0).Rows(i).Item("cl_sexe")) Then
                    maClient.Sexe = CBool(DS.Tables(0).Rows(i).Item("cl_sexe"))
                End If
                ' Spouses are loaded one level deep. The nested call passes CreerConjoint False,
                ' so two clients naming each other do not recurse without end.
                If CreerConjoint Then
                    ' Both NULL and an empty string in cl_conjoint mean no spouse.
                    If Not IsDBNull(DS.Tables(0).Rows(i).Item("cl_conjoint")) AndAlso CStr(DS.Tables(0).Rows(i).Item("cl_conjoint")) <> String.Empty Then
                        ' The nested lookup uses the default filters, so it searches the shared
                        ' database and, with annulation False, does not find a cancelled spouse,
                        ' leaving Conjoint at Nothing.
                        Dim collconj = ListeClient(CStr(DS.Tables(0).Rows(i).Item("cl_conjoint")), CreerConjoint:=False)
                        If collconj.Count > 0 AndAlso collconj.Item(0) IsNot Nothing Then
                            maClient.Conjoint = CType(collconj.Item(0), Client)
                        Else
                            maClient.Conjoint = Nothing
                        End If
                    Else
                        maClient.Conjoint = Nothing
                    End If
                Else
                    maClient.Conjoint = Nothing
                End If
                If Not IsDBNull(DS.Tables(0).Rows(i).Item("cl_numeroSecu")) Then
                    ' A NULL number is loaded as an empty string.
                    maClient.NumeroSecu = CStr(DS.Tables(0).Rows(i).Item("cl_numeroSecu"))
                Else
                    maClient.NumeroSecu = String.Empty
                End If
                'On ajoute à la liste
                collClient.Add(maClient)
            Next
            Return collClient
        Catch ex As Exception
            ' The log entry carries no SQL text, and any rows already converted are discarded in
            ' favour of an empty list.
            LoggingManager.LogException(ex, "Client.ListeClient", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try

    End Function


    ''' <summary>
    ''' Maps a single row already fetched, for example from SelectClient or ObtenirClients, to a
    ''' Client with the same rules as ListeClient. Returns Nothing when a column is missing or a
    ''' conversion throws.
    ''' </summary>
    Public Shared Function RetourneClient(ByVal dr As DataRow, Optional ByVal CreerConjoint As Boolean = True) As Client

        Try
            Dim monClient = New Client

            'Récupère les valeurs issues de la BD
            If Not IsDBNull(dr.Item("cl_dateCreation")) Then
                monClient.DateCreation = Convert.ToDateTime(dr.Item("cl_dateCreation"))
            End If
            If Not IsDBNull(dr.Item("cl_dateModif")) Then
                monClient.DateModification = Convert.ToDateTime(dr.Item("cl_dateModif"))
            End If
            monClient.UtilisateurCreation = dr.Item("cl_utilCreation").ToString
            monClient.UtilisateurModification = dr.Item("cl_utilModif").ToString
            monClient.Code = dr.Item("cl_code").ToString
            monClient.Nom = dr.Item("cl_nom").ToString
            monClient.Prenom = dr.Item("cl_prenom").ToString
            monClient.Civilite = dr.Item("cl_civilite").ToString
            monClient.Adresse = dr.Item("cl_adresse").ToString
            monClient.Adresse2 = dr.Item("cl_adresse2").ToString
            monClient.Ville = dr.Item("cl_ville").ToString
            monClient.CodePostal = dr.Item("cl_codePostal").ToString
            If Not IsDBNull(dr.Item("cl_dateNaissance")) Then
                monClient.DateNaissance = Convert.ToDateTime(dr.Item("cl_dateNaissance"))
            End If
            monClient.LieuNaissance = dr.Item("cl_lieuNaissance").ToString
            monClient.Telephone = dr.Item("cl_telephone").ToString
            monClient.Portable = dr.Item("cl_portable").ToString
            monClient.Fax = dr.Item("cl_fax").ToString
            monClient.Pays = dr.Item("cl_pays").ToString
            monClient.Email = dr.Item("cl_email").ToString
            monClient.Web = dr.Item("cl_web").ToString
            If Not IsDBNull(dr.Item("cl_annulation")) Then
                monClient.Annulation = CBool(dr.Item("cl_annulation"))
            End If
            If Not IsDBNull(dr.Item("cl_dateDerniereEtude")) Then
                monClient.DateDerniereEtude = Convert.ToDateTime(dr.Item("cl_dateDerniereEtude"))
            End If
            monClient.Societe = dr.Item("cl_societe").ToString
            If Not IsDBNull(dr.Item("cl_dateCreationSociete")) Then
                monClient.DateCreationSociete = Convert.ToDateTime(dr.Item("cl_dateCreationSociete"))
            End If
            If Not IsDBNull(dr.Item("cl_sexe")) Then
                monClient.Sexe = CBool(dr.Item("cl_sexe"))
            End If
            If CreerConjoint Then
                ' The spouse is loaded the same way as in ListeClient: one level deep, from the
                ' shared database, and cancelled spouses are not found.
                If Not IsDBNull(dr.Item("cl_conjoint")) AndAlso CStr(dr.Item("cl_conjoint")) <> String.Empty Then
                    Dim collconj = ListeClient(CStr(dr.Item("cl_conjoint")), CreerConjoint:=False)
                    If collconj.Count > 0 AndAlso collconj.Item(0) IsNot Nothing Then
                        monClient.Conjoint = CType(collconj.Item(0), Client)
                    Else
                        monClient.Conjoint = Nothing

                    End If
                Else
                    monClient.Conjoint = Nothing
                End If
            Else
                monClient.Conjoint = Nothing
            End If
            If Not IsDBNull(dr.Item("cl_numeroSecu")) Then
                monClient.NumeroSecu = CStr(dr.Item("cl_numeroSecu"))
            Else
                ' A NULL number becomes "0" here, whereas ListeClient uses an empty string.
                monClient.NumeroSecu = CStr(0)
            End If

            'Retour de la valeur
            Return monClient
        Catch ex As Exception
            LoggingManager.LogException(ex, "Client.ListeClient", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the users linked to one client as a table named "Clients", with ut_prenomNom holding
    ''' first name and name joined by a space.
    ''' </summary>
    Public Shared Function ListeDesCollaborateurs(ByVal codeClient As String, Optional ByVal nom As String = Nothing, Optional ByVal prenom As String = Nothing, Optional ByVal annulation As Boolean = False, Optional bdd As GestionBD = Nothing) As DataTable

        Dim strRequeteSQL As String = String.Empty
        Dim DS As DataSet = Nothing
        Dim objBdd As GestionBD

        If bdd IsNot Nothing Then
            objBdd = bdd
        Else
            objBdd = DorvoTor.ObjGestionBDClient
        End If

        strRequeteSQL &= "SELECT *, (ut_prenom + ' ' + ut_nom) as ut_prenomNom"
        strRequeteSQL &= " FROM Utilisateurs "
        strRequeteSQL &= " LEFT JOIN ClientsUtilisateurs ON ClientsUtilisateurs.cu_loginUtilisateur = Utilisateurs.ut_login "
        ' Although the join is LEFT, this condition keeps only users that have a link row for the
        ' given client, so the result is that client's advisors.
        strRequeteSQL &= " WHERE cu_codeClient = " & Communs.DoubleLesQuotes(codeClient)
        ' Cancelled users, whose flag is true, are left out unless annulation is True.
        If Not annulation Then
            strRequeteSQL &= " AND (ut_annulation = " & Communs.RenvoiBoolean(False) & " OR ut_annulation" & objBdd.REQ_NULL & ")"
        End If
        If nom <> Nothing Then
            strRequeteSQL &= " AND ut_nom LIKE " & Communs.DoubleLesQuotes("%" & nom & "%")
        End If
        If prenom <> Nothing Then
            strRequeteSQL &= " AND ut_prenom LIKE " & Communs.DoubleLesQuotes("%" & prenom & "%")
        End If
        strRequeteSQL &= " ORDER BY ut_nom, ut_prenom"

        Try
            ' execution de la requete
            If objBdd.ExecuteSelect(strRequeteSQL, DS, "Clients") Then
                ' On failure an empty table with the same name is returned, so callers can read
                ' Rows without checking for Nothing.
                Return DS.Tables("Clients")
            End If
            Return New DataTable("Clients")

        Catch ex As Exception
            LoggingManager.LogException(ex, "Client.ListeDesCollaborateurs", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataTable("Clients")
        End Try

    End Function

    ''' <summary>
    ''' Adds one link row between this client and a user login with the given role. Returns True
    ''' when ExecuteRequete gives a non-negative result, and False on -1 or an exception.
    ''' </summary>
    Public Function AssocieCollaborateur(ByVal login As String, role As DorvoTor.eRole) As Boolean

        Dim strRequeteSQL As String
        Dim objBdd As GestionBD

        If _bdd IsNot Nothing Then
            objBdd = _bdd
        Else
            objBdd = DorvoTor.ObjGestionBDClient
        End If

        ' on la requete 
        strRequeteSQL = "INSERT INTO ClientsUtilisateurs("
        strRequeteSQL &= " cu_codeClient,"
        strRequeteSQL &= " cu_loginUtilisateur,"
        strRequeteSQL &= " cu_role"
        strRequeteSQL &= ") VALUES ("
        strRequeteSQL &= Bdd.DoubleLesQuotes(_code) & ", "
        strRequeteSQL &= Bdd.DoubleLesQuotes(login) & ", "
        ' The role enum is appended as its numeric value, unquoted, matching how Insert writes the
        ' default role.
        strRequeteSQL &= role
        strRequeteSQL &= ")"

        Try
            Return objBdd.ExecuteRequete(strRequeteSQL) > -1

        Catch ex As Exception
            LoggingManager.LogException(ex, "Client.AssocieCollaborateur : " & strRequeteSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes the link between this client and one login, leaving its other advisors linked. A
    ''' result of 0, when no such link existed, still returns True.
    ''' </summary>
    Public Function SupprimeCollaborateur(ByVal loginUtilisateur As String) As Boolean

        Dim strRequeteSQL As String = String.Empty

        Try
            ' on la requete 
            Dim objBdd As GestionBD
            If _bdd IsNot Nothing Then
                objBdd = _bdd
            Else
                objBdd = DorvoTor.ObjGestionBDClient
            End If
            strRequeteSQL = "DELETE FROM ClientsUtilisateurs WHERE cu_codeClient = " & Bdd.DoubleLesQuotes(_code) & _
                            "AND cu_loginUtilisateur = " & Bdd.DoubleLesQuotes(loginUtilisateur)

            Return objBdd.ExecuteRequete(strRequeteSQL) > -1

        Catch ex As Exception
            LoggingManager.LogException(ex, "Client.Update : " & strRequeteSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Moves an existing link from one login to another in place and returns ExecuteRequete's
    ''' result: 0 when the old login was not linked to this client, and -1 on an exception.
    ''' </summary>
    Public Function RemplaceCollaborateur(loginPrecedent As String, nouveauLogin As String, role As DorvoTor.eRole) As Integer

        Dim objBdd As GestionBD
        Dim strRequeteSQL As System.String = String.Empty

        If _bdd IsNot Nothing Then
            objBdd = _bdd
        Else
            objBdd = DorvoTor.ObjGestionBDClient
        End If

        strRequeteSQL = "UPDATE ClientsUtilisateurs "
        strRequeteSQL &= "SET cu_loginUtilisateur = " & Bdd.DoubleLesQuotes(nouveauLogin)
        ' IdemPrecedent or 0 leaves cu_role unchanged and only the login is rewritten. Any other
        ' role replaces the stored one as a number.
        If role <> DorvoTor.eRole.IdemPrecedent AndAlso role <> 0 Then
            strRequeteSQL &= ", cu_role = " & role
        End If
        strRequeteSQL &= " WHERE "
        strRequeteSQL &= " cu_codeClient = " & Bdd.DoubleLesQuotes(_code)
        strRequeteSQL &= " AND cu_loginUtilisateur = " & Bdd.DoubleLesQuotes(loginPrecedent)

        Try
            ' execution de la requete
            Return objBdd.ExecuteRequete(strRequeteSQL)

        Catch ex As Exception
            LoggingManager.LogException(ex, "Client.RemplaceCollaborateur : " & strRequeteSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function


End Class
