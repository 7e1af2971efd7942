Option Compare Text

Imports System.Text
Imports ZendaTro.Welvovo.Core
Imports ZendaTro.Dordabex

''' <summary>
''' Represents one career period of a client under a pension scheme within a numbered study, and
''' moves it to and from the CarrieresPeriodes table. Instance methods insert or update the current
''' object, sum quarters or income over its client and scheme, and recompute its quarter counts from
''' questionnaire answers. Shared methods select, delete and list rows, and turn each DataRow into
''' an object through RetourneCarrierePeriode. A row is identified by client, scheme code, start
''' date and study number. Every database method uses DorvoTor.ObjGestionBDClient when no
''' GestionBD is supplied, and errors are logged and returned as -1, empty collections or "0".
''' </summary>
Public Class CarrieresPeriodes
    Inherits ObjetGraphique

    ''' <summary>
    ''' Enumeration des differents types de carrieres
    ''' </summary>
    Public Enum eTypeCarrieres
        ''' <summary>
        ''' TOUS adds no date condition in DeleteCarrieresPeriodes or CalculerResultats, so every
        ''' period of the client is taken.
        ''' </summary>
        TOUS = 0
        ''' <summary>
        ''' PASSEES and FUTURES split periods on their start date against 1 January of the current
        ''' year. If the current year is Y, a period starting in Y-1 is past and one starting on 1
        ''' January of Y is future.
        ''' </summary>
        PASSEES = 1
        FUTURES = 2
    End Enum

    ''' <summary>
    ''' Enumeration des types des options
    ''' </summary>
    Public Enum eTypeOption
        ''' <summary>
        ''' The integer value of each member is what is written to cp_TypeOption1..3, and
        ''' RetourneCarrierePeriode reads it back with CInt.
        ''' </summary>
        Texte = 0
        Entier = 1
        NbReel = 2
        Booleen = 3
        DateSeule = 4
        typeMontant = 5
        typePourcentage = 6
        typeTempsTrajet = 7
        Aucune = -1
    End Enum

    ''' <summary>
    ''' Enumeration des types de resultats
    ''' </summary>
    Public Enum eTypeResultat
        TrimCotises = 0
        TrimAssimiles = 1
        TrimEquivalents = 2
        ''' <summary>
        ''' In CalculerResultats, NbTrimestres sums cp_NbTrimestres and RevenuAnnuelMoyen sums
        ''' cp_Revenus.
        ''' </summary>
        NbTrimestres = 3
        RevenuAnnuelMoyen = 4
        SommeOption1 = 5
        SommeOption2 = 6
        SommeOption3 = 7
    End Enum


    ''' <summary>
    ''' Propriete : identifiant du client
    ''' </summary>
    Private _clientID As String


    ''' <summary>
    ''' Propriete : objet representant le regime de l'assure pendant cette periode
    ''' </summary>
    Private _leRegime As Regimes

    ''' <summary>
    ''' Propriete : date de debut de la periode
    ''' </summary>
    Private _dateDebut As Date


    ''' <summary>
    ''' Propriete : date de fin de la periode
    ''' </summary>
    Private _dateFin As Date


    ''' <summary>
    ''' Propriete : revenus de cette carriere
    ''' </summary>
    Private _revenus As Double

    ''' <summary>
    ''' Propriete : nombre de trimestres cotises
    ''' </summary>
    Private _trimCotises As Integer

    ''' <summary>
    ''' Propriete : nombre de trimestres assimiles
    ''' </summary>
    Private _trimAssimiles As Integer

    ''' <summary>
    ''' Propriete : nombre de trimestres equivalents
    ''' </summary>
    Private _trimEquivalents As Integer

    ''' <summary>
    ''' Propriete : nombre de trimestres supplementaires (de majoration)
    ''' </summary>
    Private _nbTrimestres As Integer

    ''' <summary>
    ''' Propriete : libelle de l'option 1
    ''' </summary>
    Private _libelleoption1 As String

    ''' <summary>
    ''' Propriete : type de l'option 1 (Entier, Reel, Booleen, Date)
    ''' </summary>
    Private _typeoption1 As eTypeOption

    ''' <summary>
    ''' Propriete : reponse a l'option 1
    ''' </summary>
    Private _reponseoption1 As String

    ''' <summary>
    ''' Propriete : libelle de l'option 2
    ''' </summary>
    Private _libelleoption2 As String

    ''' <summary>
    ''' Propriete : type de l'option 2 (Entier, Reel, Booleen, Date)
    ''' </summary>
    Private _typeoption2 As eTypeOption

    ''' <summary>
    ''' Propriete : reponse a l'option 2
    ''' </summary>
    Private _reponseoption2 As String


    ''' <summary>
    ''' Propriete : libelle de l'option 3
    ''' </summary>
    Private _libelleoption3 As String

    ''' <summary>
    ''' Propriete : type de l'option 3 (Entier, Reel, Booleen, Date)
    ''' </summary>
    Private _typeoption3 As eTypeOption

    ''' <summary>
    ''' Propriete : reponse a l'option 3
    ''' </summary>
    Private _reponseoption3 As String

    ''' <summary>
    ''' Propriétés : Le numéro de l'étude à laquelle est rattaché cette carrière
    ''' </summary>
    Private _numEtude As Integer

#Region "Getters and Setters"
    ''' <summary>
    ''' Together with client, scheme code and start date, this identifies the row.
    ''' UpdateCarrieresPeriodes matches on it, and the list methods may overwrite it after loading.
    ''' </summary>
    Public Property NumEtude As Integer
        Get
            Return _numEtude
        End Get
        Set(value As Integer)
            _numEtude = value
        End Set
    End Property

    ''' <summary>
    ''' Written as cp_ClientID. If it is empty, InsertCarrieresPeriodes and UpdateCarrieresPeriodes
    ''' return -1 before building any SQL.
    ''' </summary>
    Public Property ClientID() As String
        Get
            Return _clientID
        End Get
        Set(value As String)
            _clientID = value
        End Set
    End Property


    ''' <summary>
    ''' Only Code is stored, as cp_Regime. Insert and Update return -1 when the scheme is Nothing or
    ''' its code is empty, while ListeCarrieresPeriodesHT and creetableIndex read Code without a
    ''' check.
    ''' </summary>
    Public Property LeRegime As Regimes
        Get
            Return _leRegime
        End Get
        Set(value As Regimes)
            _leRegime = value
        End Set
    End Property

    ''' <summary>
    ''' This is part of the row identity, so UpdateCarrieresPeriodes uses it to find the row and can
    ''' never move a period to another start date. Its Year also goes into the hashtable key and the
    ''' quarter formulas.
    ''' </summary>
    Public Property DateDebut As Date
        Get
            Return _dateDebut
        End Get
        Set(value As Date)
            _dateDebut = value
        End Set
    End Property

    ''' <summary>
    ''' Only its year enters the quarter capacity. The full date decides whether
    ''' RecalculerTrimestresCotises treats the period as future.
    ''' </summary>
    Public Property DateFin As Date
        Get
            Return _dateFin
        End Get
        Set(value As Date)
            _dateFin = value
        End Set
    End Property

    ''' <summary>
    ''' Written with a dot decimal separator, and summed by CalculerResultats for RevenuAnnuelMoyen.
    ''' </summary>
    Public Property Revenus As Double
        Get
            Return _revenus
        End Get
        Set(value As Double)
            _revenus = value
        End Set
    End Property

    Public Property TrimCotises As Integer
        Get
            Return _trimCotises
        End Get
        Set(value As Integer)
            _trimCotises = value
        End Set
    End Property

    Public Property TrimAssimiles As Integer
        Get
            Return _trimAssimiles
        End Get
        Set(value As Integer)
            _trimAssimiles = value
        End Set
    End Property

    Public Property TrimEquivalents As Integer
        Get
            Return _trimEquivalents
        End Get
        Set(value As Integer)
            _trimEquivalents = value
        End Set
    End Property

    ''' <summary>
    ''' RecalculerDonneesPeriode overwrites this with assimilated plus contributed quarters;
    ''' equivalent quarters are left out of it.
    ''' </summary>
    Public Property NbTrimestres As Integer
        Get
            Return _nbTrimestres
        End Get
        Set(value As Integer)
            _nbTrimestres = value
        End Set
    End Property


    Public Property LibelleOption1 As String
        Get
            Return _libelleoption1
        End Get
        Set(value As String)

            ' Keeps at most 100 characters, so a 120-character label keeps its first 100. The
            ' value must not be Nothing, because Length is read before any test.
            If value.Length > 100 Then
                _libelleoption1 = value.Substring(0, 100)
            Else
                _libelleoption1 = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored by its integer value, as are the other two option types.
    ''' </summary>
    Public Property TypeOption1 As eTypeOption
        Get
            Return _typeoption1
        End Get
        Set(value As eTypeOption)
            _typeoption1 = value
        End Set
    End Property

    Public Property ReponseOption1 As String
        Get
            Return _reponseoption1
        End Get
        Set(value As String)

            ' Same 100-character cut as the labels. RetourneCarrierePeriode only calls it with
            ' non-null column values.
            If value.Length > 100 Then
                _reponseoption1 = value.Substring(0, 100)
            Else
                _reponseoption1 = value
            End If
        End Set
    End Property


    Public Property LibelleOption2 As String
        Get
            Return _libelleoption2
        End Get
        Set(value As String)

            If value.Length > 100 Then
                _libelleoption2 = value.Substring(0, 100)
            Else
                _libelleoption2 = value
            End If
        End Set
    End Property

    Public Property TypeOption2 As eTypeOption
        Get
            Return _typeoption2
        End Get
        Set(value As eTypeOption)
            _typeoption2 = value
        End Set
    End Property

    Public Property ReponseOption2 As String
        Get
            Return _reponseoption2
        End Get
        Set(value As String)

            If value.Length > 100 Then
                _reponseoption2 = value.Substring(0, 100)
            Else
                _reponseoption2 = value
            End If
        End Set
    End Property


    Public Property LibelleOption3 As String
        Get
            Return _libelleoption3
        End Get
        Set(value As String)

            If value.Length > 100 Then
                _libelleoption3 = value.Substring(0, 100)
            Else
                _libelleoption3 = value
            End If
        End Set
    End Property

    Public Property TypeOption3 As eTypeOption
        Get
            Return _typeoption3
        End Get
        Set(value As eTypeOption)
            _typeoption3 = value
        End Set
    End Property

    Public Property ReponseOption3 As String
        Get
            Return _reponseoption3
        End Get
        Set(value As String)

            If value.Length > 100 Then
                _reponseoption3 = value.Substring(0, 100)
            Else
                _reponseoption3 = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propriete : classe de gestion de la base de données
    ''' </summary>
    Private _bdd As GestionBD
    ''' <summary>
    ''' The GestionBD used by UpdateCarrieresPeriodes and CalculerResultats, and by
    ''' InsertCarrieresPeriodes through the same field. When it is Nothing, UpdateCarrieresPeriodes
    ''' stores the default connection here, so later calls on this object keep using that
    ''' connection.
    ''' </summary>
    Public Property Bd As GestionBD
        Get
            Return _bdd
        End Get
        Set(value As GestionBD)
            _bdd = value
        End Set
    End Property
    'Ajout pour montée en charge dynamique des points ARRCO et AGIRC
    Private _pointsArrcoTA As Double
    ''' <summary>
    ''' The ARRCO and AGIRC point fields are copied as given between the object, the table and
    ''' creetableIndex; no method in this class computes them.
    ''' </summary>
    Public Property PointsArrcoTA As Double
        Get
            Return _pointsArrcoTA
        End Get
        Set(value As Double)
            _pointsArrcoTA = value
        End Set
    End Property

    Private _pointsArrcoT2 As Double
    Public Property PointsArrcoT2 As Double
        Get
            Return _pointsArrcoT2
        End Get
        Set(value As Double)
            _pointsArrcoT2 = value
        End Set
    End Property

    Private _pointsAgircTB As Double
    Public Property PointsAgircTB As Double
        Get
            Return _pointsAgircTB
        End Get
        Set(value As Double)
            _pointsAgircTB = value
        End Set
    End Property

    Private _pointsAgircTC As Double
    Public Property PointsAgircTC As Double
        Get
            Return _pointsAgircTC
        End Get
        Set(value As Double)
            _pointsAgircTC = value
        End Set
    End Property


    Private _TotalPointsArrco As Double
    ''' <summary>
    ''' The totals are stored as supplied and are not derived here from the four point fields.
    ''' </summary>
    Public Property TotalPointsArrco As Double
        Get
            Return _TotalPointsArrco
        End Get
        Set(value As Double)
            _TotalPointsArrco = value
        End Set
    End Property

    Private _TotalPointsAgirc As Double
    Public Property TotalPointsAgirc As Double
        Get
            Return _TotalPointsAgirc
        End Get
        Set(value As Double)
            _TotalPointsAgirc = value
        End Set
    End Property
#End Region

#Region "Constructeurs"

    ''' <summary>
    ''' constructeur vide.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' bdd may be Nothing, in which case the database methods use
    ''' DorvoTor.ObjGestionBDClient. Every other field keeps its default (0, Nothing, or Texte
    ''' for option types) until it is set.
    ''' </summary>
    Public Sub New(monClientID As String, monRegime As Regimes, maDateDebut As Date, maDateFin As Date, optional bdd as GestionBD = nothing)
        _clientID = monClientID
        _leRegime = monRegime
        _dateDebut = maDateDebut
        _dateFin = maDateFin
        _bdd = bdd
    End Sub

#End Region

#Region "Fonctions Publiques"

    ''' <summary>
    ''' Fonction permettant de valider dans la table CarriersPeriodes de la base de données la
    ''' ligne correspondante à la carrière en cours. Retourne un entier égal à 0 si tout s'est bien passé, un entier négatif sinon.
    ''' </summary>
    Public Function InsertCarrieresPeriodes() As Integer
        Dim monRequete As String
        Dim retour As Integer

        ' Vérification que la BDD a bien été initialisée, sinon on utilise la BDD par défaut
        Dim currentBd As GestionBD
        ' The fallback goes into a local variable, unlike UpdateCarrieresPeriodes, so _bdd is
        ' still Nothing after the call.
        If _bdd IsNot Nothing Then
            currentBd = _bdd
        Else
            currentBd = DorvoTor.ObjGestionBDClient
        End If

        Try
            ' These guards run before any SQL is built. A missing scheme, scheme code or client ID
            ' gives -1 and nothing is written.
            If _leRegime Is Nothing Then
                Return -1
            End If
            If String.IsNullOrEmpty(_leRegime.Code) OrElse String.IsNullOrEmpty(_clientID) Then Return -1

            ' The column list and the VALUES list must stay in the same order. A new column needs
            ' its value added at the same position further down.
            monRequete = "INSERT INTO CarrieresPeriodes("
            monRequete += "cp_ClientID"
            monRequete += ", cp_Regime"
            monRequete += ", cp_dateDebut"
            monRequete += ", cp_dateFin"
            monRequete += ", cp_Revenus"
            monRequete += ", cp_TrimCotises"
            monRequete += ", cp_TrimAssimiles"
            monRequete += ", cp_TrimEquivalents"
            monRequete += ", cp_nbTrimestres"
            monRequete += ", cp_LibelleOption1"
            monRequete += ", cp_TypeOption1"
            monRequete += ", cp_ReponseOption1"
            monRequete += ", cp_LibelleOption2"
            monRequete += ", cp_TypeOption2"
            monRequete += ", cp_ReponseOption2"
            monRequete += ", cp_LibelleOption3"
            monRequete += ", cp_TypeOption3"
            monRequete += ", cp_ReponseOption3"
            monRequete += ", cp_PointsArrcoTA"
            monRequete += ", cp_PointsArrcoT2"
            monRequete += ", cp_PointsAgircTB"
            monRequete += ", cp_PointsAgircTC"
            monRequete += ", cp_TotalPointsArrco"
            monRequete += ", cp_TotalPointsAgirc"
            monRequete += ", cp_numEtude"
            monRequete += ")VALUES("
            ' Text goes through ObjGestionBD.DoubleLesQuotes and dates are formatted date-only.
            ' The connection used is currentBd, not ObjGestionBD.
            monRequete += ObjGestionBD.DoubleLesQuotes(ClientID)
            monRequete += ", " & ObjGestionBD.DoubleLesQuotes(_leRegime.Code)
            monRequete += ", " & ObjGestionBD.FormatDate(_dateDebut, GestionBD.eFormatageDate.DATE_SEULE)
            monRequete += ", " & ObjGestionBD.FormatDate(_dateFin, GestionBD.eFormatageDate.DATE_SEULE)
            ' The Double becomes text in the current culture, and the comma is swapped for a dot,
            ' so 1234,5 becomes the SQL literal 1234.5. The same replacement is applied to every
            ' point field.
            monRequete += ", " & Replace(_revenus, ",", ".")
            monRequete += ", " & _trimCotises
            monRequete += ", " & _trimAssimiles
            monRequete += ", " & _trimEquivalents
            monRequete += ", " & _nbTrimestres

            monRequete += ", " & ObjGestionBD.DoubleLesQuotes(LibelleOption1)
            ' Concatenating the enum writes its numeric value; for example, Booleen is written as
            ' 3.
            monRequete += ", " & TypeOption1
            monRequete += ", " & ObjGestionBD.DoubleLesQuotes(ReponseOption1)

            monRequete += ", " & ObjGestionBD.DoubleLesQuotes(LibelleOption2)
            monRequete += ", " & TypeOption2
            monRequete += ", " & ObjGestionBD.DoubleLesQuotes(ReponseOption2)

            monRequete += ", " & ObjGestionBD.DoubleLesQuotes(LibelleOption3)
            monRequete += ", " & TypeOption3
            monRequete += ", " & ObjGestionBD.DoubleLesQuotes(ReponseOption3)

            monRequete += ", " & Replace(PointsArrcoTA, ",", ".")
            monRequete += ", " & Replace(PointsArrcoT2, ",", ".")
            monRequete += ", " & Replace(PointsAgircTB, ",", ".")
            monRequete += ", " & Replace(PointsAgircTC, ",", ".")

            monRequete += ", " & Replace(TotalPointsArrco, ",", ".")
            monRequete += ", " & Replace(TotalPointsAgirc, ",", ".")
            ' cp_numEtude is last in both lists, matching the column order above.
            monRequete += ", " & _numEtude
            monRequete += ");"

            ' When no exception occurs, the result of ExecuteRequete is returned unchanged.
            retour = currentBd.ExecuteRequete(monRequete, "", 30, True)

        Catch ex As Exception
            ' Any exception, including one raised while building the text, is logged and reported
            ' as -1.
            LoggingManager.LogException(ex, "CarrieresPeriodes.InsertCarrieresPeriodes", LoggingManager.eTypeLogApplication.Log_Seul)
            retour = -1
        End Try

        Return retour
    End Function

    ''' <summary>
    ''' Fonction permettant de mettre à jour la ligne de la table CarrieresPeriodes correspondante à la carrière en court.
    ''' Retourne un entier égal à 0 si tout s'est bien passé, un entier négatif en cas d'erreur.
    ''' </summary>
    Public Function UpdateCarrieresPeriodes() As Integer

        Dim monRequete As StringBuilder = New StringBuilder

        Dim retour As Integer
        ' Unlike the insert, the fallback is written into Bd, so the object keeps the default
        ' connection afterwards.
        If Bd Is Nothing Then
            Bd = DorvoTor.ObjGestionBDClient
        End If

        Try
            ' Same guards as the insert: -1 with no query when the scheme, its code or the client
            ' is missing.
            If _leRegime Is Nothing Then Return -1

            If String.IsNullOrEmpty(_leRegime.Code) OrElse String.IsNullOrEmpty(_clientID) Then Return -1

            monRequete.AppendLine("UPDATE CarrieresPeriodes")
            ' SET covers every stored column except client, scheme and start date, which identify
            ' the row. cp_numEtude is both set and matched, so its value does not change.
            monRequete.AppendFormat(" SET cp_dateFin ={0} ", ObjGestionBD.FormatDate(_dateFin, GestionBD.eFormatageDate.DATE_SEULE)).AppendLine()
            monRequete.AppendFormat(" , cp_Revenus ={0} ", Replace(_revenus, ",", ".")).AppendLine()
            monRequete.AppendFormat(" , cp_TrimCotises ={0} ", _trimCotises).AppendLine()
            monRequete.AppendFormat(" , cp_TrimAssimiles ={0} ", _trimAssimiles).AppendLine()
            monRequete.AppendFormat(" , cp_TrimEquivalents ={0} ", _trimEquivalents).AppendLine()
            monRequete.AppendFormat(" , cp_nbTrimestres ={0} ", _nbTrimestres).AppendLine()

            monRequete.AppendFormat(" , cp_LibelleOption1 ={0} ", ObjGestionBD.DoubleLesQuotes(LibelleOption1)).AppendLine()
            ' CInt makes AppendFormat write the enum's number; passing the enum directly would
            ' write its name, such as Entier.
            monRequete.AppendFormat(" , cp_TypeOption1 ={0} ", CInt(TypeOption1)).AppendLine()
            monRequete.AppendFormat(" , cp_ReponseOption1 ={0} ", ObjGestionBD.DoubleLesQuotes(ReponseOption1)).AppendLine()

            monRequete.AppendFormat(" , cp_LibelleOption2 ={0} ", ObjGestionBD.DoubleLesQuotes(LibelleOption2)).AppendLine()
            monRequete.AppendFormat(" , cp_TypeOption2 ={0} ", CInt(TypeOption2)).AppendLine()
            monRequete.AppendFormat(" , cp_ReponseOption2 ={0} ", ObjGestionBD.DoubleLesQuotes(ReponseOption2)).AppendLine()

            monRequete.AppendFormat(" , cp_LibelleOption3 ={0} ", ObjGestionBD.DoubleLesQuotes(LibelleOption3)).AppendLine()
            monRequete.AppendFormat(" , cp_TypeOption3 ={0} ", CInt(TypeOption3)).AppendLine()
            monRequete.AppendFormat(" , cp_ReponseOption3 ={0} ", ObjGestionBD.DoubleLesQuotes(ReponseOption3)).AppendLine()

            monRequete.AppendFormat(" , cp_numEtude ={0} ", _numEtude).AppendLine()

            ' The comma is swapped for a dot as in the insert, so each Double reads as a SQL
            ' decimal.
            monRequete.AppendFormat(" , cp_PointsArrcoTA ={0} ", Replace(PointsArrcoTA, ",", ".")).AppendLine()
            monRequete.AppendFormat(" , cp_PointsArrcoT2 ={0} ", Replace(PointsArrcoT2, ",", ".")).AppendLine()
            monRequete.AppendFormat(" , cp_PointsAgircTB ={0} ", Replace(PointsAgircTB, ",", ".")).AppendLine()
            monRequete.AppendFormat(" , cp_PointsAgircTC ={0} ", Replace(PointsAgircTC, ",", ".")).AppendLine()

            monRequete.AppendFormat(" , cp_TotalPointsArrco ={0} ", Replace(TotalPointsArrco, ",", ".")).AppendLine()
            monRequete.AppendFormat(" , cp_TotalPointsAgirc ={0} ", Replace(TotalPointsAgirc, ",", ".")).AppendLine()

            ' The row is found by client, scheme code, start date and study. If no row matches,
            ' the UPDATE changes nothing and no row is created.
            monRequete.AppendFormat(" WHERE  cp_ClientID ={0} AND cp_Regime={1} AND cp_DateDebut ={2} AND cp_numEtude={3}", ObjGestionBD.DoubleLesQuotes(ClientID), ObjGestionBD.DoubleLesQuotes(_leRegime.Code), ObjGestionBD.FormatDate(_dateDebut, GestionBD.eFormatageDate.DATE_SEULE), _numEtude).AppendLine()

            ' The result of ExecuteRequete is passed back as is; an exception gives -1.
            retour = Bd.ExecuteRequete(monRequete.ToString, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresPeriodes.UpdateCarrieresPeriodes", LoggingManager.eTypeLogApplication.Log_Seul)
            retour = -1
        End Try
        Return retour
    End Function


    ''' <summary>
    ''' Fonction permettant de supprimer la ou les lignes de la table CarrieresPeriodes correspondants soit à l'ensemble des carrieres, soit aux carrieres passees, soit aux carrieres futures.
    ''' Les variables optionnelles numEtude et monRegime vont limiter le domaine de recherche (le cas echeant)
    ''' Retourne un entier égal à 0 si tout s'est bien passé, un entier négatif en cas d'erreur.
    ''' </summary>
    ''' <param name="Type">TOUS : toutes les annees
    ''' PASSEES : les annees passees
    ''' FUTURES : les annees futures</param>
    Public Shared Function DeleteCarrieresPeriodes(ClientID As String, Optional numEtude As Integer = -1, Optional monRegime As Regimes = Nothing,
                                                   Optional Type As eTypeCarrieres = eTypeCarrieres.TOUS,
                                                   Optional labd As GestionBD = Nothing) As Integer
        Try

            ' Vérification que la BDD a bien été initialisée, sinon on utilise la BDD par défaut
            Dim bddCarriere As GestionBD
            ' Same fallback to the default connection as the other shared methods.
            If labd IsNot Nothing Then
                bddCarriere = labd
            Else
                bddCarriere = DorvoTor.ObjGestionBDClient
            End If

            Dim ds As DataSet = SelectCarrieresPeriodes(ClientID, monRegime, -1, -1, Nothing, numEtude)
            Dim monRequete As String
            Dim retour As Integer
            monRequete = "DELETE FROM CarrieresPeriodes WHERE "
            ' The client is always a filter, and the scheme is added only when one is given.
            monRequete = monRequete & " cp_ClientID = " & ObjGestionBD.DoubleLesQuotes(ClientID)

            If monRegime IsNot Nothing Then
                monRequete = monRequete & " AND cp_Regime = " & ObjGestionBD.DoubleLesQuotes(monRegime.Code)
            End If
            ' The study number is always added. With the default -1, only rows stored with study
            ' -1 match.
            monRequete = monRequete & " AND cp_numEtude = " & numEtude

            ' The date split is 1 January of the current year. The text "01/01/" parses to the
            ' same day whichever day-month order the culture uses.
            Select Case Type
                Case eTypeCarrieres.PASSEES
                    monRequete = monRequete & " AND cp_DateDebut < " + ObjGestionBD.FormatDate(CDate("01/01/" & Now.Year), GestionBD.eFormatageDate.DATE_SEULE)
                Case eTypeCarrieres.FUTURES
                    monRequete = monRequete & " AND cp_DateDebut >= " + ObjGestionBD.FormatDate(CDate("01/01/" & Now.Year), GestionBD.eFormatageDate.DATE_SEULE)
            End Select

            ' Returns the ExecuteRequete result; any exception is logged and gives -1.
            retour = bddCarriere.ExecuteRequete(monRequete, "", 30, True)
            Return retour

        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresPeriodes.DeleteCarrieresPeriodes", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Fonction permettant de renvoyer la liste des carrieres de l'assure sous la forme d'un Dataset.
    ''' Les variables optionnelles monClientID, monRegime, monAnneeDebut, monAnneeFin et numEtude vont permettent de limiter le domaine de recherche.
    ''' </summary>
    Public Shared Function SelectCarrieresPeriodes(Optional monClientID As String = "", Optional monRegime As Regimes = Nothing, Optional monAnneeDebut As Integer = -1,
                                                   Optional monAnneeFin As Integer = -1, Optional labd As GestionBD = Nothing, Optional numEtude As Integer = -1) As DataSet
        Dim monRequete As String = String.Empty
        Dim ds As DataSet = Nothing

        ' Vérification que la BDD a bien été initialisée, sinon on utilise la BDD par défaut
        Dim maBd As GestionBD
        ' An explicit labd wins; otherwise the shared client connection is used for both queries
        ' below.
        If labd IsNot Nothing Then
            maBd = labd
        Else
            maBd = DorvoTor.ObjGestionBDClient
        End If

        Try
            ' Par défaut on doit prendre la dernière étude du client
            'donc si le numéro d'étude n'est pas renseigné (=-1) alors, je vais lire le dernier numéro d'étude du client
            'et relancer une lecture avec ce numéro d'étude
            VerifieExisteCarrierePeriodeParNumEtude(ds, monClientID, monRegime, monAnneeDebut, monAnneeFin, numEtude, maBd)
            ' When the first query finds no rows, the client's highest stored study number
            ' replaces numEtude, even if the caller passed one. For example, asking for study 2
            ' when only studies 1 and 3 exist returns the rows of study 3. If the client has no
            ' rows at all, numEtude stays as passed.
            If ds.Tables(0).Rows.Count = 0 Then
                Dim numeroEtude? As Integer
                numeroEtude = ObtenirNumeroDerniereEtudePourCarrieresPeriodes(monClientID, maBd)
                If (numeroEtude.HasValue) Then
                    numEtude = numeroEtude.Value
                End If
            End If
            ' DataSet.Clear removes the rows but keeps the tables, so the second query refills the
            ' same DataSet.
            ds.Clear() ' on vide pour le remplir de nouveau

            monRequete &= "SELECT *"
            monRequete &= " FROM CarrieresPeriodes"
            ' This base condition lets every optional filter below start with AND.
            monRequete &= " WHERE cp_ClientID <> " & Communs.DoubleLesQuotes("")

            If Not String.IsNullOrEmpty(monClientID) Then
                monRequete = monRequete & " AND cp_ClientID = " + Communs.DoubleLesQuotes(monClientID)
            End If
            If monRegime IsNot Nothing Then
                monRequete = monRequete & " AND cp_Regime = " + Communs.DoubleLesQuotes(monRegime.Code)
            End If
            If monAnneeDebut <> -1 Then
                ' Years become 1 January bounds. monAnneeDebut 2010 keeps periods starting on or
                ' after 1 January 2010, and monAnneeFin 2020 keeps only periods ending on or
                ' before 1 January 2020.
                monRequete += " AND cp_DateDebut >= " + Communs.FormatDate(New Date(monAnneeDebut, 1, 1))
            End If
            If monAnneeFin <> -1 Then
                monRequete += " AND cp_DateFin <= " + Communs.FormatDate(New Date(monAnneeFin, 1, 1))
            End If
            If numEtude <> -1 Then
                monRequete = monRequete & " AND cp_numEtude = " & numEtude
            End If

            ' Sorted by start date, then scheme; the list methods keep this order.
            monRequete &= " ORDER BY cp_DateDebut, cp_Regime"

            ' If the query fails, an empty DataSet with no tables is returned. Callers that then
            ' ask for the "CarrieresPeriodes" table get Nothing.
            If maBd.ExecuteSelect(monRequete, ds, "CarrieresPeriodes", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresPeriodes.SelectCarrieresPeriodes : " & monRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    ''' Returns the client's highest cp_numEtude, or Nothing when the client has no rows or the
    ''' query fails. SelectCarrieresPeriodes uses it as its fallback study.
    ''' </summary>
    Public Shared Function ObtenirNumeroDerniereEtudePourCarrieresPeriodes(codeClient As String, bdd As GestionBD) As Integer?
        Dim retour As Object = Nothing
        Dim monRequete As String = $"SELECT MAX(cp_numEtude) FROM CarrieresPeriodes WHERE cp_ClientID = {Communs.DoubleLesQuotes(codeClient)}"

        ' A Nothing connection is replaced by the shared client connection.
        If (bdd Is Nothing) Then bdd = DorvoTor.ObjGestionBDClient

        Try
            retour = bdd.ExecuteRequeteScalar(monRequete, "", 30)
            ' MAX over no rows yields NULL, which arrives as DBNull, so the caller gets Nothing
            ' rather than 0.
            If retour IsNot Nothing AndAlso Not IsDBNull(retour) Then
                Return CInt(retour)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresPeriodes.ObtenirNumeroDerniereEtudePourCarrieresPeriodes : " & monRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the same filtered query as SelectCarrieresPeriodes and fills the caller's DataSet
    ''' through ByRef, so that method can test the row count. Its filters must stay in step with the
    ''' ones there.
    ''' </summary>
    Private Shared Function VerifieExisteCarrierePeriodeParNumEtude(ByRef dsTemp As DataSet, monClientID As String, monRegime As Regimes, monAnneeDebut As Integer, monAnneeFin As Integer, numEtude As Integer, maBD As GestionBD) As Integer
        Dim requete As String = String.Empty
        requete &= "SELECT *"
        requete &= " FROM CarrieresPeriodes"
        requete &= " WHERE cp_ClientID <> " & Communs.DoubleLesQuotes("")

        If Not String.IsNullOrEmpty(monClientID) Then
            requete = requete & " AND cp_ClientID = " + Communs.DoubleLesQuotes(monClientID)
        End If
        If monRegime IsNot Nothing Then
            requete = requete & " AND cp_Regime = " + Communs.DoubleLesQuotes(monRegime.Code)
        End If
        If monAnneeDebut <> -1 Then
            requete += " AND cp_DateDebut >= " + Communs.FormatDate(New Date(monAnneeDebut, 1, 1))
        End If
        If monAnneeFin <> -1 Then
            requete += " AND cp_DateFin <= " + Communs.FormatDate(New Date(monAnneeFin, 1, 1))
        End If
        If numEtude <> -1 Then
            requete = requete & " AND cp_numEtude = " & numEtude
        End If

        requete &= " ORDER BY cp_DateDebut, cp_Regime"
        ' The success flag from ExecuteSelect is not looked at; the caller inspects dsTemp
        ' directly.
        maBD.ExecuteSelect(requete, dsTemp, "CarrieresPeriodes", "", 30)
    End Function

    ''' <summary>
    ''' fonction renvoyant une collection de tous les objets CarrieresPeriodes de l'interface.
    ''' Les variables optionnelles monClientID, monRegime, monAnneeDebut, monAnneeFin, DonneesSimples et numEtude vont permettent de limiter le domaine de recherche.
    ''' DonneesSimples =true
    ''' va permettre de remplir la propriete "LeRegime" par un regime simple. Ceci est utile en cas de
    ''' modification de la carriere par le client
    ''' </summary>
    Public Shared Function ListeCarrieresPeriodes(Optional monClientID As String = "", Optional monRegime As Regimes = Nothing, Optional monAnneeDebut As Integer = -1,
                                                  Optional monAnneeFin As Integer = -1, Optional DonneesSimples As Boolean = False, Optional numEtude As Integer = -1) As ArrayList
        Dim maCollectionCarrieresPeriodes As New ArrayList
        Dim ds As DataSet
        Dim CarrierePeriode As CarrieresPeriodes

        Try
            ' No GestionBD is passed, so the rows always come from the default client connection.
            ds = SelectCarrieresPeriodes(monClientID, monRegime, monAnneeDebut, monAnneeFin, Nothing, numEtude)
            ' If the select failed, the DataSet has no table of this name and the Rows access
            ' throws. The catch then returns an empty list.
            For i As Integer = 0 To ds.Tables("CarrieresPeriodes").Rows.Count - 1
                ' Rows that RetourneCarrierePeriode rejects (a null key column, an unknown scheme,
                ' or an error) are skipped, so the list can be shorter than the table.
                CarrierePeriode = RetourneCarrierePeriode(ds.Tables(0).Rows(i), DonneesSimples)
                If CarrierePeriode IsNot Nothing Then
                    ' A positive numEtude is stamped on each object. Because
                    ' SelectCarrieresPeriodes may have fallen back to the latest study, rows read
                    ' from study 3 for a request for study 2 come back labelled 2.
                    If numEtude > 0 Then
                        CarrierePeriode.NumEtude = numEtude
                    End If
                    maCollectionCarrieresPeriodes.Add(CarrierePeriode)
                End If
            Next

            Return maCollectionCarrieresPeriodes

        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresPeriodes.ListeCarrieresPeriodes", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList

        End Try
    End Function

    ''' <summary>
    ''' fonction similaire à ListeCarrieresPeriodes mais retournant une hashtable au lieu d'un ArrayList.
    ''' Les clefs de la hashtable sont une chaine de caracteres incluant le code du client,
    ''' Le code du regime, l'annee de debut et le numéro d'étude.
    ''' La valeur associee est un objet carrierePeriode
    ''' Les variables optionnelles monClientID, monRegime, monAnneeDebut, monAnneeFin et numEtude vont permettent de limiter le domaine de recherche.
    ''' </summary>
    Public Shared Function ListeCarrieresPeriodesHT(Optional monClientID As String = "", Optional monRegime As Regimes = Nothing, Optional monAnneeDebut As Integer = -1,
                                                    Optional monAnneeFin As Integer = -1, Optional numEtude As Integer = -1) As Hashtable
        Dim maListe As New Hashtable
        Dim ds As DataSet
        Dim CarrierePeriode As CarrieresPeriodes

        Try
            ds = SelectCarrieresPeriodes(monClientID, monRegime, monAnneeDebut, monAnneeFin, Nothing, numEtude)
            For i As Integer = 0 To ds.Tables("CarrieresPeriodes").Rows.Count - 1
                ' Schemes are always resolved through Regimes.ListeRegimes here, because
                ' DonneesSimples is passed as True.
                CarrierePeriode = RetourneCarrierePeriode(ds.Tables(0).Rows(i), True)
                If CarrierePeriode IsNot Nothing Then
                    If numEtude > 0 Then
                        CarrierePeriode.NumEtude = numEtude
                    End If
                    ' The key is client:::scheme code:::start year:::study, for example
                    ' "C1:::R:::2015:::2". Two periods of one scheme starting in the same year
                    ' give the same key, so only the first of them is kept.
                    Dim cle As String = CarrierePeriode.ClientID & ":::" & CarrierePeriode.LeRegime.Code & ":::" & CarrierePeriode.DateDebut.Year & ":::" & CarrierePeriode.NumEtude
                    If Not maListe.ContainsKey(cle) Then
                        maListe.Add(cle, CarrierePeriode)
                    End If
                End If
            Next

            Return maListe
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresPeriodes.ListeCarrieresPeriodes", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New Hashtable
        End Try
    End Function

    ''' <summary>
    ''' Fonction retournant une carrierePeriode depuis une datarow
    ''' </summary>
    Shared Function RetourneCarrierePeriode(ByVal marow As DataRow, Optional DonneesSimples As Boolean = False) As CarrieresPeriodes
        ' A column missing from the row's table makes Item throw, and the catch returns Nothing,
        ' so every cp_ column read below must exist.
        Try
            Dim maCarrierePeriode As CarrieresPeriodes
            ' Start date, end date, scheme and client are required; a DBNull in any of them
            ' returns Nothing.
            If Not IsDBNull(marow.Item("cp_DateDebut")) AndAlso Not IsDBNull(marow.Item("cp_DateFin")) AndAlso
                    Not IsDBNull(marow.Item("cp_Regime")) AndAlso Not IsDBNull(marow.Item("cp_ClientID")) Then
                Dim leRegime As Regimes

                ' Without DonneesSimples, a Regimes is built that carries only the stored code.
                ' With it, the first scheme returned by Regimes.ListeRegimes for that code is
                ' used.
                If Not DonneesSimples Then
                    leRegime = New Regimes(marow.Item("cp_Regime"), "", "", "", Nothing, 0, "", Nothing,
                                           Nothing, 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                           Nothing, Nothing, Nothing, Nothing)
                Else
                    leRegime = Regimes.ListeRegimes(marow.Item("cp_Regime"), Nothing, Nothing, True)(0)
                End If
                Dim leclientid As String = marow.Item("cp_ClientID")
                If leRegime IsNot Nothing Then
                    maCarrierePeriode = New CarrieresPeriodes(leclientid,
                                                              leRegime,
                                                              marow.Item("cp_DateDebut"),
                                                              marow.Item("cp_DateFin"),
                                                              Nothing)
                Else
                    'gérer la suppression du régime car la fiche regime n'existe plus
                    'on retourne nothing et on ne supprime pas la carrière
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
            ' Each remaining column is copied only when it is non-null. A NULL leaves the
            ' constructor default of 0, Nothing or Texte.
            If Not IsDBNull(marow.Item("cp_revenus")) Then
                maCarrierePeriode.Revenus = marow.Item("cp_revenus")
            End If
            If Not IsDBNull(marow.Item("cp_TrimCotises")) Then
                maCarrierePeriode.TrimCotises = marow.Item("cp_TrimCotises")
            End If
            If Not IsDBNull(marow.Item("cp_TrimAssimiles")) Then
                maCarrierePeriode.TrimAssimiles = marow.Item("cp_TrimAssimiles")
            End If
            If Not IsDBNull(marow.Item("cp_TrimEquivalents")) Then
                maCarrierePeriode.TrimEquivalents = marow.Item("cp_TrimEquivalents")
            End If
            If Not IsDBNull(marow.Item("cp_NbTrimestres")) Then
                maCarrierePeriode.NbTrimestres = marow.Item("cp_NbTrimestres")
            End If
            If Not IsDBNull(marow.Item("cp_LibelleOption1")) Then
                ' Strings go through the property setters and so are cut to 100 characters.
                maCarrierePeriode.LibelleOption1 = marow.Item("cp_LibelleOption1")
            End If
            If Not IsDBNull(marow.Item("cp_LibelleOption2")) Then
                maCarrierePeriode.LibelleOption2 = marow.Item("cp_LibelleOption2")
            End If
            If Not IsDBNull(marow.Item("cp_LibelleOption3")) Then
                maCarrierePeriode.LibelleOption3 = marow.Item("cp_LibelleOption3")
            End If

            If Not IsDBNull(marow.Item("cp_TypeOption1")) Then
                ' CInt gives the number that becomes the enum value; a number outside 0 to 4 is
                ' kept as an unnamed value.
                maCarrierePeriode.TypeOption1 = CInt(marow.Item("cp_TypeOption1"))
            End If
            If Not IsDBNull(marow.Item("cp_TypeOption2")) Then
                maCarrierePeriode.TypeOption2 = CInt(marow.Item("cp_TypeOption2"))
            End If
            If Not IsDBNull(marow.Item("cp_TypeOption3")) Then
                maCarrierePeriode.TypeOption3 = CInt(marow.Item("cp_TypeOption3"))
            End If

            If Not IsDBNull(marow.Item("cp_ReponseOption1")) Then
                maCarrierePeriode.ReponseOption1 = marow.Item("cp_ReponseOption1")
            End If
            If Not IsDBNull(marow.Item("cp_ReponseOption2")) Then
                maCarrierePeriode.ReponseOption2 = marow.Item("cp_ReponseOption2")
            End If
            If Not IsDBNull(marow.Item("cp_ReponseOption3")) Then
                maCarrierePeriode.ReponseOption3 = marow.Item("cp_ReponseOption3")
            End If

            If Not IsDBNull(marow.Item("cp_PointsArrcoTA")) Then
                maCarrierePeriode.PointsArrcoTA = marow.Item("cp_PointsArrcoTA")
            End If

            If Not IsDBNull(marow.Item("cp_PointsArrcoT2")) Then
                maCarrierePeriode.PointsArrcoT2 = marow.Item("cp_PointsArrcoT2")
            End If

            If Not IsDBNull(marow.Item("cp_PointsAgircTB")) Then
                maCarrierePeriode.PointsAgircTB = marow.Item("cp_PointsAgircTB")
            End If

            If Not IsDBNull(marow.Item("cp_PointsAgircTC")) Then
                maCarrierePeriode.PointsAgircTC = marow.Item("cp_PointsAgircTC")
            End If

            If Not IsDBNull(marow.Item("cp_TotalPointsArrco")) Then
                maCarrierePeriode.TotalPointsArrco = marow.Item("cp_TotalPointsArrco")
            End If

            If Not IsDBNull(marow.Item("cp_TotalPointsAgirc")) Then
                maCarrierePeriode.TotalPointsAgirc = marow.Item("cp_TotalPointsAgirc")
            End If

            If Not IsDBNull(marow.Item("cp_numEtude")) Then
                ' The stored study number is set here, but ListeCarrieresPeriodes and
                ' ListeCarrieresPeriodesHT may replace it afterwards.
                maCarrierePeriode.NumEtude = marow.Item("cp_numEtude")
            End If
            Return maCarrierePeriode
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrierePeriode.RetourneCarrierePeriode", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Fonction permettant de calculer soit le nombre de trimestres cotises, soit le nombre de trimestres assimilés,
    ''' soit le nombre de trimestres équivalents, soit le nombre de trimestres supplémentaires sur une carrière complète,
    ''' soit seulement sur la partie passée ou future de la carrière, soit seulement pour un régime donné.
    ''' La variable monTypeResultat va avoir pour valeurs possibles "TrimCotises", "TrimAssimiles", " TrimEquivalents" ou "NbTrimestres" ou "RevenuAnnuelMoyen".
    ''' La variable "monTypeCarriere" va avoir pour valeurs possibles "Tous", " Passées" ou "Futures"
    ''' </summary>
    ''' <param name="monTypeResultat"> enum eTyperesultat </param>
    ''' <param name="monTypeCarriere"> Enum eTypeTypeCarrieres</param>
    Public Function CalculerResultats(ByVal monTypeResultat As eTypeResultat,
                                      ByVal monTypeCarriere As eTypeCarrieres) As String

        Dim maRequete As String = String.Empty
        Dim tb As DataSet = Nothing
        ' Vérification que la BDD a bien été initialisée, sinon on utilise la BDD par défaut
        Dim bddCarriere As GestionBD
        ' The fallback is local, so Bd is not changed by this method.
        If Bd IsNot Nothing Then
            bddCarriere = Bd
        Else
            bddCarriere = DorvoTor.ObjGestionBDClient
        End If

        Select Case monTypeResultat

            ' Each query begins its WHERE with an IS NOT NULL test, so the filters below attach
            ' with AND. The result is a plain SUM; nothing divides it.
            Case eTypeResultat.TrimCotises

                maRequete = "SELECT SUM(cp_TrimCotises) AS Valeur FROM CarrieresPeriodes WHERE cp_TrimCotises IS NOT NULL"

            Case eTypeResultat.TrimAssimiles

                maRequete = "SELECT SUM(cp_TrimAssimiles) AS Valeur FROM CarrieresPeriodes WHERE cp_TrimAssimiles IS NOT NULL"

            Case eTypeResultat.TrimEquivalents

                maRequete = "SELECT SUM(cp_TrimEquivalents) AS Valeur FROM CarrieresPeriodes WHERE cp_TrimEquivalents IS NOT NULL"

            Case eTypeResultat.NbTrimestres

                maRequete = "SELECT SUM(cp_NbTrimestres) AS Valeur FROM CarrieresPeriodes WHERE cp_NbTrimestres IS NOT NULL"

            Case eTypeResultat.RevenuAnnuelMoyen

                maRequete = "SELECT SUM(cp_Revenus) AS Valeur FROM CarrieresPeriodes WHERE cp_Revenus IS NOT NULL"

        End Select

        ' The filters come from this instance's scheme and client only. The study number is not
        ' filtered, so rows of every study are added together.
        If LeRegime IsNot Nothing Then
            maRequete = maRequete + " AND cp_regime = " + ObjGestionBD.DoubleLesQuotes(LeRegime.Code)
        End If

        If Not String.IsNullOrEmpty(ClientID) Then
            maRequete = maRequete + " AND cp_ClientID = " + ObjGestionBD.DoubleLesQuotes(ClientID)
        End If

        ' Same split as DeleteCarrieresPeriodes: the start date is compared with 1 January of the
        ' current year, and TOUS adds nothing.
        Select Case monTypeCarriere

            Case eTypeCarrieres.FUTURES

                maRequete = maRequete + " AND cp_DateDebut >= " + ObjGestionBD.FormatDate(CDate("01/01/" & Now.Year), GestionBD.eFormatageDate.DATE_SEULE)

            Case eTypeCarrieres.PASSEES

                maRequete = maRequete + " AND cp_DateDebut < " + ObjGestionBD.FormatDate(CDate("01/01/" & Now.Year), GestionBD.eFormatageDate.DATE_SEULE)

            Case eTypeCarrieres.TOUS

        End Select

        Try

            If bddCarriere.ExecuteSelect(maRequete, tb, "CarrieresPeriodes", "", 30) Then

                ' SUM over no matching rows gives NULL, which is reported as "0". Otherwise the
                ' Object value is converted to the String return type, so a sum of 37 is returned
                ' as "37".
                If tb.Tables.Count > 0 AndAlso tb.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(tb.Tables(0).Rows(0).Item("Valeur")) Then
                    Return tb.Tables(0).Rows(0).Item("Valeur")
                Else
                    Return "0"
                End If

            Else

                Return "0"
            End If

        Catch ex As Exception
            ' A failure is logged with the query text and also yields "0".
            LoggingManager.LogException(ex, "CarrieresPeriodes.SelectCarrieresPeriodes : " & maRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' Fonction permettant de creer une datatable pour l'affichage, à partir de la hashtable renvoyée par ListeCarrieresPeriodesHT
    ''' </summary>
    Public Shared Function creetableIndex(ByVal mahashtable As Hashtable) As DataTable
        ' Builds one display row per hashtable entry, with the period's years, options, points and
        ' study number.
        Dim maDateTable As New DataTable
        Dim maDateRow As DataRow
        maDateTable.Columns.Add("Client")
        maDateTable.Columns.Add("Regime")
        ' Only AnneeDebut, AnneeFin and the point columns are typed; the other columns default to
        ' String.
        maDateTable.Columns.Add("AnneeDebut", GetType(Integer), "")
        maDateTable.Columns.Add("AnneeFin", GetType(Integer), "")
        maDateTable.Columns.Add("TypeOption1")
        maDateTable.Columns.Add("ReponseOption1")
        maDateTable.Columns.Add("TypeOption2")
        maDateTable.Columns.Add("ReponseOption2")
        maDateTable.Columns.Add("TypeOption3")
        maDateTable.Columns.Add("ReponseOption3")
        ' CleCarriere keeps the hashtable key, so a display row can be matched back to its object
        ' in the same hashtable.
        maDateTable.Columns.Add("CleCarriere")

        maDateTable.Columns.Add("PointsArrcoTA", GetType(Double), "")
        maDateTable.Columns.Add("PointsArrcoT2", GetType(Double), "")
        maDateTable.Columns.Add("PointsAgircTB", GetType(Double), "")
        maDateTable.Columns.Add("PointsAgircTC", GetType(Double), "")
        maDateTable.Columns.Add("TotalPointsArrco", GetType(Double), "")
        maDateTable.Columns.Add("TotalPointsAgirc", GetType(Double), "")

        maDateTable.Columns.Add("NumEtude")

        ' Rows follow Hashtable enumeration, which has no defined order, so callers that need
        ' chronological order must sort the table.
        For Each clef As String In mahashtable.Keys
            maDateRow = maDateTable.NewRow
            maDateRow("Client") = CType(mahashtable(clef), CarrieresPeriodes).ClientID
            ' Each value must be a CarrieresPeriodes with a non-null LeRegime. Otherwise the cast
            ' or the Code access throws, and nothing here catches it.
            maDateRow("Regime") = CType(mahashtable(clef), CarrieresPeriodes).LeRegime.Code
            maDateRow("AnneeDebut") = CType(mahashtable(clef), CarrieresPeriodes).DateDebut.Year
            maDateRow("AnneeFin") = CType(mahashtable(clef), CarrieresPeriodes).DateFin.Year
            maDateRow("TypeOption1") = CType(mahashtable(clef), CarrieresPeriodes).TypeOption1
            maDateRow("ReponseOption1") = CType(mahashtable(clef), CarrieresPeriodes).ReponseOption1
            maDateRow("TypeOption2") = CType(mahashtable(clef), CarrieresPeriodes).TypeOption2
            maDateRow("ReponseOption2") = CType(mahashtable(clef), CarrieresPeriodes).ReponseOption2
            maDateRow("TypeOption3") = CType(mahashtable(clef), CarrieresPeriodes).TypeOption3
            maDateRow("ReponseOption3") = CType(mahashtable(clef), CarrieresPeriodes).ReponseOption3
            maDateRow("CleCarriere") = clef

            maDateRow("PointsArrcoTA") = CType(mahashtable(clef), CarrieresPeriodes).PointsArrcoTA
            maDateRow("PointsArrcoT2") = CType(mahashtable(clef), CarrieresPeriodes).PointsArrcoT2
            maDateRow("PointsAgircTB") = CType(mahashtable(clef), CarrieresPeriodes).PointsAgircTB
            maDateRow("PointsAgircTC") = CType(mahashtable(clef), CarrieresPeriodes).PointsAgircTC
            maDateRow("TotalPointsArrco") = CType(mahashtable(clef), CarrieresPeriodes).TotalPointsArrco
            maDateRow("TotalPointsAgirc") = CType(mahashtable(clef), CarrieresPeriodes).TotalPointsAgirc

            maDateRow("NumEtude") = CType(mahashtable(clef), CarrieresPeriodes).NumEtude

            maDateTable.Rows.Add(maDateRow)
        Next
        Return maDateTable
    End Function

    ''' <summary>
    ''' Fonction permettant de supprimer et de réinsérer l'ensemble des carrières du dossier dont le code client est donné en entrée.
    ''' L'ensemble des carrières à ré-insérer est donnée dans un objet de type Hashtable en entrée.
    ''' </summary>
    ''' <returns>True si tout s'est bien passé, sinon False</returns>
    Public Shared Function mettreAJour(ByRef maHashTable As Hashtable, ByVal leCodeClient As String, numEtude As Integer) As Boolean
        ' DeleteCarrieresPeriodes logs its own errors and returns -1, and a failed delete returns
        ' False before any insert.
        Try
            ' Supprimer l'ensemble des carrières du client
            If DeleteCarrieresPeriodes(leCodeClient, numEtude, Nothing, eTypeCarrieres.TOUS, Nothing) < 0 Then Return False
            Dim toutOk As Boolean = True
            ' Insérer l'ensemble des carrières de la hashtable
            Dim CarrierePeriode As CarrieresPeriodes
            ' Only entries whose ClientID and NumEtude match are reinserted; all other entries in
            ' the hashtable are ignored. Under Option Compare Text, the client comparison ignores
            ' case.
            For Each Cle As String In maHashTable.Keys
                CarrierePeriode = CType(maHashTable(Cle), CarrieresPeriodes)
                If (CarrierePeriode.ClientID = leCodeClient And CarrierePeriode.NumEtude = numEtude) Then
                    ' Each insert uses the object's own GestionBD or the default one. A failed
                    ' insert makes the result False.
                    If CarrierePeriode.InsertCarrieresPeriodes() < 0 Then toutOk = False
                End If
            Next
            Return toutOk
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresPeriodes.mettreAJour -> Impossible de mettre à jour les carrières.", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

#End Region

#Region "Fonctions Privées"

    ''' <summary>
    ''' The order of the calls matters. Assimilated quarters are capped first, the cap on equivalent
    ''' quarters uses the capped assimilated count, and contributed quarters take what remains. For
    ''' 2020 to 2022 the capacity is 12; with 15 assimilated and 5 equivalent, this gives 12, 0, 0
    ''' and NbTrimestres 12.
    ''' </summary>
    Public Sub RecalculerDonneesPeriode(calculateur As Calculateur)
        RecalculerTrimestresAssimiles()
        RecalculerTrimestresEquivalents()
        RecalculerTrimestresCotises(calculateur)
        ' Equivalent quarters are not part of NbTrimestres.
        NbTrimestres = (TrimAssimiles + TrimCotises)
    End Sub

    Private Sub RecalculerTrimestresAssimiles()
        ' Capacity is four quarters per calendar year, counted from years alone. A period from 1
        ' November 2020 to 28 February 2021 counts two years, so 8 quarters.
        If TrimAssimiles > (DateFin.Year - DateDebut.Year + 1) * 4 Then
            TrimAssimiles = (DateFin.Year - DateDebut.Year + 1) * 4
        End If
    End Sub

    Private Sub RecalculerTrimestresEquivalents()
        ' The cap is the capacity minus the assimilated quarters. With capacity 12, 5 assimilated
        ' and 9 equivalent, equivalent becomes 7.
        If TrimEquivalents > (DateFin.Year - DateDebut.Year + 1) * 4 - TrimAssimiles Then
            TrimEquivalents = (DateFin.Year - DateDebut.Year + 1) * 4 - TrimAssimiles
        End If
    End Sub

    Private Sub RecalculerTrimestresCotises(calculateur As Calculateur)
        ' Contributed quarters are recomputed from scratch as the remainder, so any value loaded
        ' from the database is replaced.
        TrimCotises = (DateFin.Year - DateDebut.Year + 1) * 4 - TrimAssimiles - TrimEquivalents

        Dim typeCarriere As DorvoTor.etypeCarriere = DorvoTor.etypeCarriere.Passée
        ' A period is future here when its end date is after now, not by the start-date rule used
        ' in the queries. A period that began last year and ends next year counts as future.
        If (DateFin > Now) Then
            typeCarriere = DorvoTor.etypeCarriere.Future
        End If

        Dim rep764 As Reponse = Nothing
        ' Answers are read from calculateur.ReponsesAuxQuestions by question number, so
        ' calculateur must not be Nothing.
        If calculateur.ReponsesAuxQuestions.ContainsKey(764) Then rep764 = calculateur.ReponsesAuxQuestions(764)

        Dim dureeMaxTrimCot As Integer = 1
        ' A missing or empty answer 764 leaves the value at 1, which leads to the largest
        ' deduction, 4. A non-numeric label makes CInt throw, and nothing in this method catches
        ' it.
        If Not rep764 Is Nothing AndAlso Not String.IsNullOrEmpty(rep764.Libelle) Then dureeMaxTrimCot = CInt(rep764.Libelle)

        Dim rep146 As Reponse = Nothing
        If calculateur.ReponsesAuxQuestions.ContainsKey(146) Then rep146 = calculateur.ReponsesAuxQuestions(146)

        ' The deduction applies only to future periods, when answer 146 exists and differs from
        ' "MSA (Exploitant agricole)". Under Option Compare Text, that comparison ignores case.
        If Not rep146 Is Nothing AndAlso rep146.Libelle <> "MSA (Exploitant agricole)" AndAlso typeCarriere = DorvoTor.etypeCarriere.Future Then
            ' Above 9 removes 1 quarter, 7 to 9 removes 2, 4 to 6 removes 3, and 3 or less removes
            ' 4. For a future period from 2030 to 2031 with 2 assimilated quarters: 8 - 2 = 6,
            ' then answer 5 gives 3. The result is floored at 0, so a remainder of 0 with a
            ' deduction of 4 gives 0.
            If (dureeMaxTrimCot > 9) Then
                TrimCotises -= 1
            ElseIf (dureeMaxTrimCot > 6) Then
                TrimCotises -= 2
            ElseIf (dureeMaxTrimCot > 3) Then
                TrimCotises -= 3
            Else
                TrimCotises -= 4
            End If
            If TrimCotises < 0 Then TrimCotises = 0
        End If

    End Sub
#End Region

End Class
