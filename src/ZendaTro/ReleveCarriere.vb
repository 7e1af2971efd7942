Option Compare Text

Imports ZendaTro.Welvovo.Core
Imports System.Text

''' <summary>
''' Classe gérant les Carrières Relevées.
''' Un relevé est toujours associé a un client et un régime (qui peut regrouper différents régimes.
''' </summary>
''' <remarks></remarks>
Public Class ReleveCarriere
    Inherits ObjetGraphique

    ''' <summary>
    ''' Type des Rechercges en carriières relevées
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eTypeCarriere As Integer
        ''' <summary>
        ''' Keeps only years before the current calendar year; run in 2024, it keeps 2023 and drops
        ''' 2024.
        ''' </summary>
        CarrierePassee = 1
        ''' <summary>
        ''' Keeps the current calendar year and every later one, so no year is both past and future.
        ''' </summary>
        CarriereFuture = 2
        ''' <summary>
        ''' Default of SelectRelevesCarrieres; it adds no condition on the year relative to today.
        ''' </summary>
        LesDeux = 0
    End Enum

    'Variables locales
    Private _annee, _trimCotises, _trimAssimiles, _trimEquivalents, _trimTotaux As Integer
    ''' <summary>
    ''' Both amounts are written to SQL with their decimal comma turned into a dot, in
    ''' InsertReleveCarriere and in Update alike.
    ''' </summary>
    Private _salaire, _salaireRevalorise As Double
    ''' <summary>
    ''' Database given to the constructor and exposed through Bd; the query methods below take their
    ''' own database argument or fall back to the shared client database.
    ''' </summary>
    Private _bdd As GestionBD
    ''' <summary>
    ''' Set by callers only; it is not among the columns that InsertReleveCarriere, Update or
    ''' RetourneReleveCarriere write or read.
    ''' </summary>
    Private _PossedePotentiellementTrimestresAssimiles As Boolean
    Private _statutCadre As Boolean
    'ARRCO
    Private _pointsArrcoTA As Double
    Private _pointsArrcoT2 As Double
    'AGIRC
    Private _pointsAgircTB As Double
    Private _pointsAgircTC As Double
    Private _TotalPointsArrco As Double
    Private _TotalPointsAgirc As Double
    ''' <summary>
    ''' Study number of the record; 0 after construction, and 0 means no study filter in
    ''' DeleteReleveCarriere.
    ''' </summary>
    Private _numEtude As Integer
    ''' <summary>
    ''' Cached regime object, filled from CodeRegime by the Regime getter when it was never set.
    ''' </summary>
    Private _Regime As Regimes
    ''' <summary>
    ''' Cached client object, filled from CodeClient by the Client getter when it was never set.
    ''' </summary>
    Private _Client As Client

    ''' <summary>
    ''' Four-part key read from the computed cleRC column of SelectRelevesCarrieres;
    ''' ListeRelevesCarrieres uses it as the dictionary key.
    ''' </summary>
    Private _CleRC As String
    ''' <summary>
    ''' With CodeClient, Annee and NumEtude, this code selects the row that Update changes and that
    ''' InsertReleveCarriere replaces.
    ''' </summary>
    Private _CodeRegime As String
    Private _CodeClient As String


    'Autres Propriétés
    Public Property PossedePotentiellementTrimestresAssimiles() As Boolean
        Get
            Return _PossedePotentiellementTrimestresAssimiles
        End Get
        Set(ByVal value As Boolean)
            _PossedePotentiellementTrimestresAssimiles = value
        End Set
    End Property

    ''' <summary>
    ''' Besides being stored, NumEtude decides the scope of the delete run by InsertReleveCarriere:
    ''' 0 clears the record's year in every study of the client and regime.
    ''' </summary>
    Public Property NumEtude() As Integer
        Get
            Return _numEtude
        End Get
        Set(ByVal value As Integer)
            _numEtude = value
        End Set
    End Property

    'Propriétés persos
    'Propriétés
    Public Property Annee() As Integer
        Get
            Return _annee
        End Get
        Set(ByVal Value As Integer)
            _annee = Value
        End Set
    End Property

    ''' <summary>
    ''' Regime object of the record, loaded on first read when only the code is known.
    ''' </summary>
    Public Property Regime As Regimes
        Get
            ' Avec le fonctionnement asynchrone, il est possible que la propriété _Regime ne soit pas renseignée, 
            ' mais que le CodeRegime le soit.
            If _Regime Is Nothing AndAlso Not String.IsNullOrEmpty(CodeRegime) Then
                ' Takes the first regime the lookup returns for the code and caches it, so later
                ' reads skip the query; setting Regime does not change CodeRegime.
                _Regime = Regimes.ListeRegimes(CodeRegime, Nothing, Nothing, False)(0)
            End If
            Return _Regime
        End Get
        Set(ByVal value As Regimes)
            _Regime = value
        End Set
    End Property

    ''' <summary>
    ''' Client object of the record, loaded on first read when only the code is known.
    ''' </summary>
    Public Property Client As Client
        Get
            ' Avec le fonctionnement asynchrone, il est possible que la propriété _Client ne soit pas renseignée, 
            ' mais que le CodeClient le soit.
            If _Client Is Nothing AndAlso Not String.IsNullOrEmpty(CodeClient) Then
                ' Takes the first client returned for CodeClient with every other criterion left
                ' empty, and caches it in _Client.
                _Client = ZendaTro.Client.ListeClient(CodeClient, ZendaTro.Client.eChampsRecherche.Aucun, Nothing, Nothing, Nothing, Nothing, False, DateTime.MinValue, DateTime.MinValue, Nothing, Nothing, Nothing, DateTime.MinValue, DateTime.MinValue, Nothing, True)(0)
            End If
            Return _Client
        End Get
        Set(ByVal value As Client)
            _Client = value
        End Set
    End Property

    Public Property Salaire() As Double
        Get
            Return _salaire
        End Get
        Set(ByVal Value As Double)
            _salaire = Value
        End Set
    End Property

    Public Property SalaireRevalorise() As Double
        Get
            Return _salaireRevalorise
        End Get
        Set(ByVal value As Double)
            _salaireRevalorise = value
        End Set
    End Property

    Public Property TrimCotises() As Integer
        Get
            Return _trimCotises
        End Get
        Set(ByVal value As Integer)
            _trimCotises = value
        End Set
    End Property

    Public Property TrimAssimiles() As Integer
        Get
            Return _trimAssimiles
        End Get
        Set(ByVal value As Integer)
            _trimAssimiles = value
        End Set
    End Property

    Public Property TrimEquivalents() As Integer
        Get
            Return _trimEquivalents
        End Get
        Set(ByVal value As Integer)
            _trimEquivalents = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; no code here sums the contributed, assimilated and equivalent quarters into
    ''' this total.
    ''' </summary>
    Public Property TrimTotaux() As Integer
        Get
            Return _trimTotaux
        End Get
        Set(ByVal value As Integer)
            _trimTotaux = value
        End Set
    End Property

    Public Property Bd() As GestionBD
        Get
            Return _bdd
        End Get
        Set(ByVal Value As GestionBD)
            _bdd = Value
        End Set
    End Property

    Public Property StatutCadre As Boolean
        Get
            Return _statutCadre
        End Get
        Set(value As Boolean)
            _statutCadre = value
        End Set
    End Property

    Public Property PointsArrcoTA As Double
        Get
            Return _pointsArrcoTA
        End Get
        Set(value As Double)
            _pointsArrcoTA = value
        End Set
    End Property

    Public Property PointsArrcoT2 As Double
        Get
            Return _pointsArrcoT2
        End Get
        Set(value As Double)
            _pointsArrcoT2 = value
        End Set
    End Property

    Public Property PointsAgircTB As Double
        Get
            Return _pointsAgircTB
        End Get
        Set(value As Double)
            _pointsAgircTB = value
        End Set
    End Property

    Public Property PointsAgircTC As Double
        Get
            Return _pointsAgircTC
        End Get
        Set(value As Double)
            _pointsAgircTC = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; it is not computed here from PointsArrcoTA and PointsArrcoT2.
    ''' </summary>
    Public Property TotalPointsArrco As Double
        Get
            Return _TotalPointsArrco
        End Get
        Set(value As Double)
            _TotalPointsArrco = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; it is not computed here from PointsAgircTB and PointsAgircTC.
    ''' </summary>
    Public Property TotalPointsAgirc As Double
        Get
            Return _TotalPointsAgirc
        End Get
        Set(value As Double)
            _TotalPointsAgirc = value
        End Set
    End Property

    Public Property CleRC As String
        Get
            Return _CleRC
        End Get
        Set(value As String)
            _CleRC = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a new code does not clear a cached _Regime, so Regime keeps returning the earlier
    ''' object unless it is set too.
    ''' </summary>
    Public Property CodeRegime As String
        Get
            Return _CodeRegime
        End Get
        Set(value As String)
            _CodeRegime = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a new code does not clear a cached _Client, so Client keeps returning the earlier
    ''' object unless it is set too.
    ''' </summary>
    Public Property CodeClient As String
        Get
            Return _CodeClient
        End Get
        Set(value As String)
            _CodeClient = value
        End Set
    End Property


    '*************************************************************************
    '*  Constructeur de la classe
    '*************************************************************************
    ''' <summary>
    ''' Constuit un Relevé de Carrière pour l'année demandée, en fonction du régime et du client.
    ''' </summary>
    ''' <param name="monAnnee">Année du relevé</param>
    ''' <param name="codeRegime">Code du régime de retraite associé</param>
    ''' <param name="codeClient">Code du client associé</param>
    ''' <param name="labd">Représente la base de données ou prendre la carrière relevée</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal monAnnee As Integer, ByVal codeRegime As String, ByVal codeClient As String, Optional ByVal labd As GestionBD = Nothing)
        ' Only the year and the two codes are kept; the Regime and Client objects stay Nothing
        ' until their getters load them from these codes.
        _annee = monAnnee
        Me.CodeRegime = codeRegime
        Me.CodeClient = codeClient

        ' Every amount and counter starts at zero, which is also the value RetourneReleveCarriere
        ' leaves for a null column.
        _salaire = 0
        _salaireRevalorise = 0
        _trimCotises = 0
        _trimAssimiles = 0
        _trimEquivalents = 0
        _trimTotaux = 0
        _pointsArrcoTA = 0
        _pointsArrcoT2 = 0
        _pointsAgircTB = 0
        _pointsAgircTC = 0
        _TotalPointsArrco = 0
        _TotalPointsAgirc = 0
        _numEtude = 0

        _bdd = labd
    End Sub

    ''' <summary>
    ''' Recherche dans la BD les Carrières Relevées correspondant aux critères.
    ''' </summary>
    ''' <param name="codeClient">Code du client associé (hérité de la ObjetGraphique)</param>
    ''' <param name="codeRegime">Code du/des régimes de retraite associé</param>
    ''' <param name="monAnnee">Année du relevé</param>
    ''' <param name="mesTrimCotises">Nomvre de Trimestres cotises</param>
    ''' <param name="mesTrimAssimilés">Nombre de Trimestres Assimiles</param>
    ''' <param name="mesTrimEquivalents">Nombre de TrimestresEquivalents</param>
    ''' <param name="mesTrimTotaux">Nombre de Trimestres Totaux</param>
    ''' <param name="laBD">Representation de la base de données ou récupérer ces Carrières Relevées</param>
    ''' <param name="anneeFin">Permet de n'avoir que les carrières au dessus de l'année donnée</param>
    ''' <param name="monTypeCarriere">Permet de différencier les carrières passées des carrières futures lors de la recherche</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SelectRelevesCarrieres(ByVal codeClient As String, Optional ByVal codeRegime As String = Nothing, Optional ByVal monAnnee As Integer = -1, Optional ByVal mesTrimCotises As Integer = -1, Optional ByVal mesTrimAssimilés As Integer = -1, Optional ByVal mesTrimEquivalents As Integer = -1, Optional ByVal mesTrimTotaux As Integer = -1, Optional ByVal laBD As GestionBD = Nothing, Optional ByVal anneeFin As Integer = -1, Optional ByVal numEtude As Integer = -1, Optional ByVal monTypeCarriere As eTypeCarriere = eTypeCarriere.LesDeux) As DataSet
        Dim mareq As String = String.Empty
        Dim mySet As DataSet = Nothing
        Dim numEtudeTriVersCleRC As String = "cr_numEtude"

        ' Without an explicit database the shared client database is used, and the same one then
        ' serves the existence check and the latest-study lookup.
        Dim laBDr As GestionBD = If(Not laBD Is Nothing, laBD, ObjGestionBDClient)

        ' A positive study number is tried first; if rows exist for it, that study is kept and its
        ' number, not the cr_numEtude column, becomes the last part of cleRC.
        If numEtude > 0 Then
            mySet = VerifieExisteCarriereReleveParNumEtude(codeRegime, numEtude, laBDr, codeClient)

            numEtudeTriVersCleRC = numEtude.ToString
        End If

        ' Stays null when the requested study already had rows.
        Dim laDerniereEtudeMaybeNull As Integer? = Nothing

        ' Reached when no study was asked for or the asked study has no rows; the query then
        ' targets the highest study recorded for this client and regime.
        If mySet Is Nothing OrElse mySet.Tables(0).Rows.Count = 0 Then
            'Priorité à la carrière de l'étude jointe
            laDerniereEtudeMaybeNull = ReleveCarriere.ObtenirNumeroDerniereEtudePourCarrieresReleves(codeClient, codeRegime, laBDr)

            ' Without any row the MAX is null and numEtude keeps its argument, e.g. -1, which the
            ' study filter then uses as is. Asking for study 5 with none stored while 3 is the
            ' latest returns study 3 rows whose cleRC still ends with 5.
            If laDerniereEtudeMaybeNull.HasValue Then
                numEtude = laDerniereEtudeMaybeNull.Value

            End If
        End If

        'Dans le cas de la carriére actuelle, on laisse tombré la priorité (on tombera sur le codeRegime (si Nothing) => Et la on prend la premiere étude
        'par exemple)

        If mySet IsNot Nothing Then mySet.Clear()

        ' All stored columns are returned, and RetourneReleveCarriere reads them by name.
        mareq = mareq & "SELECT *"  'Juste pour passer la boucle de vérification des trim et annee

        ' The computed cleRC joins client, regime, year and study with ":::" between them; client
        ' C1, regime R, year 2010 and study 3 give C1:::R:::2010:::3. RetourneReleveCarriere
        ' requires this column.
        mareq = mareq & ", (" + laBDr.FormatConcat(New List(Of String)({"cr_ClientID", DoubleLesQuotes(":::"), "cr_Regime", DoubleLesQuotes(":::"), "cr_Annee", DoubleLesQuotes(":::"), numEtudeTriVersCleRC})) + ") as cleRC"

        mareq = mareq & " FROM CarrieresReleves"

        ' Teste si Client Null => Renvoi quoi qu'il arrive.
        mareq = mareq & " WHERE cr_ClientID <> " & DoubleLesQuotes("")
        ' Every further criterion is appended with AND after the base condition; an empty client
        ' code drops the client filter and returns rows of all clients.
        If Not String.IsNullOrEmpty(codeClient) Then mareq = mareq & " AND cr_ClientID = " & DoubleLesQuotes(codeClient)

        ' An empty regime code drops the regime filter, so rows of every regime come back for the
        ' chosen study.
        If Not String.IsNullOrEmpty(codeRegime) Then mareq = mareq & " AND cr_Regime = " & DoubleLesQuotes(codeRegime)

        ' -1 is the not-set marker for the year and the quarter counts, so these filters cannot
        ' ask for a stored value of -1.
        If monAnnee <> -1 Then mareq = mareq & " AND cr_Annee = " & monAnnee
        If mesTrimCotises <> -1 Then mareq = mareq & " AND cr_TrimCotises = " & mesTrimCotises
        If mesTrimAssimilés <> -1 Then mareq = mareq & " AND cr_TrimAssimiles = " & mesTrimAssimilés
        If mesTrimEquivalents <> -1 Then mareq = mareq & " AND cr_TrimEquivalents = " & mesTrimEquivalents
        If mesTrimTotaux <> -1 Then mareq = mareq & " AND cr_TrimTotaux = " & mesTrimTotaux

        ' Inclusive upper bound: anneeFin 2015 keeps 2015 and every earlier year.
        If anneeFin <> -1 Then mareq = mareq & " AND cr_Annee <= " & anneeFin

        'On selctionne le numEtude escompté
        mareq = mareq & " AND cr_numEtude = " & numEtude

        ' The current year is read from the machine clock at query time, so the same call may
        ' split past and future differently on another day.
        Select Case monTypeCarriere
            Case eTypeCarriere.CarrierePassee
                mareq = mareq & " AND cr_Annee < " & DateTime.Now.Year
            Case eTypeCarriere.CarriereFuture
                mareq = mareq & " AND cr_Annee >= " & DateTime.Now.Year
        End Select

        Try
            ' A False result gives a new empty DataSet that has no CarrieresReleves table; callers
            ' indexing that table by name then fail inside their own Try and return Nothing.
            If laBDr.ExecuteSelect(mareq, mySet, "CarrieresReleves", "", 30) Then
                Return mySet
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            ' Query failures are logged with the full SQL text and turned into the same empty
            ' DataSet.
            LoggingManager.LogException(ex, "CarrieresReleves.SelectCarrieresReleves : " + mareq, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    ''' Cette fonction permet de savoir si une carriere relevée existe deja pour ce client et avec ce code regime et numéro d'étude
    ''' </summary>
    ''' <param name="CodeRegime">Represente le code du régime de retraite</param>
    ''' <param name="numEtude">Represente le numéro d'étude</param>
    ''' <param name="maBD">Representation de la base de données où récupérer ces Carrières Relevées</param>
    ''' <param name="monClient">Represente le code du client</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function VerifieExisteCarriereReleveParNumEtude(ByVal codeRegime As String, ByVal numEtude As Integer, ByVal maBD As GestionBD, Optional ByVal monClient As String = "") As DataSet
        ' Uses the client, regime and study filters of the main query but no year, quarter or key
        ' column; its caller only checks whether the first table has rows.
        Dim mareq As String = String.Empty
        Dim mySet As DataSet = Nothing

        mareq = mareq & "SELECT *"  'Juste pour passer la boucle de vérification des trim et annee
        mareq = mareq & " FROM CarrieresReleves"

        ' Teste si Client Null => Renvoi quoi qu'il arrive.
        mareq = mareq & " WHERE cr_ClientID <> " & DoubleLesQuotes("")
        If Not String.IsNullOrEmpty(monClient) Then
            mareq = mareq & " AND cr_ClientID = " & DoubleLesQuotes(monClient)
        End If

        If Not String.IsNullOrEmpty(codeRegime) Then
            mareq = mareq & " AND cr_Regime = " & DoubleLesQuotes(codeRegime)
        End If

        'On selctionne le numEtude escompté
        mareq = mareq & " AND cr_numEtude = " & numEtude

        Try
            ' mySet is returned as ExecuteSelect leaves it; the caller treats Nothing and an empty
            ' first table alike as no data for that study.
            maBD.ExecuteSelect(mareq, mySet, "CarrieresReleves", "", 30)
            Return mySet
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresReleves.VerifieExisteCarriereReleveParNumEtude : " + mareq, LoggingManager.eTypeLogApplication.Log_Seul)
            ' Nothing on failure sends the caller to the latest-study fallback.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Supprime un releve Carriere Dans la BD et Renvoi True si c'est réussi
    ''' </summary>
    ''' <param name="codeRegime">Code du régime de retraite associé</param>
    ''' <param name="codeClient">Code du client associé</param>
    ''' <param name="monAnnee"></param>
    ''' <param name="laBD">Représente la base de données</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DeleteReleveCarriere(ByVal codeRegime As String, ByVal codeClient As String, Optional ByVal monAnnee As Integer = Nothing, Optional ByVal laBD As GestionBD = Nothing, Optional ByVal numEtude As Integer = -1) As Integer
        Dim mareq As String = String.Empty

        ' Without an explicit database the shared client database is used.
        Dim laBDr As GestionBD = If(Not laBD Is Nothing, laBD, ObjGestionBDClient)

        Try
            ' Client and regime always bound the delete; with no study and no year it removes
            ' every year of every study for this client and regime.
            mareq = "DELETE FROM CarrieresReleves WHERE cr_Regime = " & ObjGestionBD.DoubleLesQuotes(codeRegime)

            mareq = mareq & " AND cr_ClientID = " & ObjGestionBD.DoubleLesQuotes(codeClient)

            ' Zero or negative study numbers add no study filter.
            If numEtude > 0 Then
                mareq = mareq & " AND cr_numEtude = " & numEtude
            End If

            ' The Optional default Nothing of an Integer is 0, so an omitted year adds no year
            ' filter.
            If monAnnee > 0 Then
                mareq = mareq & " AND cr_Annee = " & monAnnee
            End If

            ' Returns what ExecuteRequete returns; -1 is also returned on an exception, and
            ' InsertReleveCarriere stops on that value.
            Return laBDr.ExecuteRequete(mareq, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "ReleveCarriere.DeleteReleveCarriere : " + mareq, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Deletes a range of years for one client and regime, optionally within one study; either
    ''' bound may be omitted but not both.
    ''' </summary>
    Public Shared Function DeleteReleveCarriereBornee(ByVal codeRegime As String, ByVal codeClient As String, Optional ByVal monAnneeDepart As Integer = Nothing, Optional ByVal monAnneeFin As Integer = Nothing, Optional ByVal laBD As GestionBD = Nothing, Optional ByVal numEtude As Integer = -1) As Integer
        Dim mareq As String = String.Empty

        Dim laBDr As GestionBD = If(Not laBD Is Nothing, laBD, ObjGestionBDClient)

        Try
            'Controle des variables passées en paramètres
            If monAnneeDepart <= 0 AndAlso monAnneeFin <= 0 Then
                ' The exception is caught below, logged and returned as -1, so a call without any
                ' bound deletes nothing.
                Throw New Exception("ReleveCarrieres.DeleteReleveCarriere(" & codeRegime & ", " & codeClient & ", " & monAnneeDepart & ", " & monAnneeFin & ", " & numEtude & ") : La date de debut et de fin sont à 0 => Interdit")
            End If

            mareq = "DELETE FROM CarrieresReleves WHERE cr_Regime = " & ObjGestionBD.DoubleLesQuotes(codeRegime)

            mareq = mareq & " AND cr_ClientID = " & ObjGestionBD.DoubleLesQuotes(codeClient)

            If numEtude > 0 Then
                mareq = mareq & " AND cr_numEtude = " & numEtude
            End If

            ' Both bounds are inclusive: start 2000 with end 0 deletes 2000 onwards, and end 2010
            ' alone deletes every year up to 2010.
            If monAnneeDepart > 0 Then
                mareq = mareq & " AND cr_Annee >= " & monAnneeDepart
            End If

            If monAnneeFin > 0 Then
                mareq = mareq & " AND cr_Annee <= " & monAnneeFin
            End If

            Return laBDr.ExecuteRequete(mareq, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "ReleveCarriere.DeleteReleveCarriere : " + mareq, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Writes this record as one row, first deleting any row with the same year, regime, client and
    ''' study so the insert acts as a replace.
    ''' </summary>
    Public Function InsertReleveCarriere(Optional ByVal laBD As GestionBD = Nothing) As Integer
        Dim mareq As String = String.Empty

        Try
            ' Without an explicit database the shared client database is used for the insert.
            Dim laBDr As GestionBD = If(Not laBD Is Nothing, laBD, ObjGestionBDClient)

            'On détruit dans tous les cas les releves Carrières
            If DeleteReleveCarriere(CodeRegime, CodeClient, _annee, laBDr, _numEtude) = -1 Then Return -1

            ' The delete above runs on the same database as the insert below.
            mareq = String.Empty
            ' The column list and the VALUES list below must stay in the same order, one value per
            ' column.
            mareq = mareq & "INSERT INTO CarrieresReleves ("
            mareq = mareq & " cr_Annee,"
            mareq = mareq & " cr_Regime,"
            mareq = mareq & " cr_ClientID,"
            mareq = mareq & " cr_Salaire,"
            mareq = mareq & " cr_SalaireReval,"
            mareq = mareq & " cr_TrimCotises,"
            mareq = mareq & " cr_TrimAssimiles,"
            mareq = mareq & " cr_TrimEquivalents,"
            mareq = mareq & " cr_TrimTotaux,"
            mareq = mareq & " cr_StatutCadre,"
            mareq = mareq & " cr_PointsArrcoTA,"
            mareq = mareq & " cr_PointsArrcoT2,"
            mareq = mareq & " cr_PointsAgircTB,"
            mareq = mareq & " cr_PointsAgircTC,"
            mareq = mareq & " cr_TotalPointsArrco,"
            mareq = mareq & " cr_TotalPointsAgirc,"
            mareq = mareq & " cr_numEtude"
            mareq = mareq & ") VALUES ("
            ' The year is written as a plain integer, without quotes.
            mareq = mareq & Annee & ", "

            mareq = mareq & laBDr.DoubleLesQuotes(CodeRegime) & ", "
            mareq = mareq & laBDr.DoubleLesQuotes(CodeClient) & ", "
            ' Doubles become text in the current culture, so a decimal comma is replaced by a dot
            ' for SQL: 1234,5 becomes 1234.5.
            mareq = mareq & Replace(Salaire, ",", ".") & ", "
            mareq = mareq & Replace(SalaireRevalorise, ",", ".") & ", "
            mareq = mareq & TrimCotises & ", "
            mareq = mareq & TrimAssimiles & ","
            mareq = mareq & TrimEquivalents & ","
            mareq = mareq & TrimTotaux & ","
            mareq = mareq & RenvoiBoolean(StatutCadre) & ","
            mareq = mareq & Replace(PointsArrcoTA, ",", ".") & ", "
            mareq = mareq & Replace(PointsArrcoT2, ",", ".") & ", "
            mareq = mareq & Replace(PointsAgircTB, ",", ".") & ", "
            mareq = mareq & Replace(PointsAgircTC, ",", ".") & ","
            mareq = mareq & Replace(TotalPointsArrco, ",", ".") & ", "
            mareq = mareq & Replace(TotalPointsAgirc, ",", ".") & ","

            ' NumEtude is written as is, so a record built by the constructor and never given a
            ' study is stored with study 0.
            mareq = mareq & NumEtude

            mareq = mareq & ")"

            ' Returns ExecuteRequete's result; -1 is also returned when the prior delete failed or
            ' this insert raised.
            Return laBDr.ExecuteRequete(mareq, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "ReleveCarriere.InsertReleveCarriere : " + mareq, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Met à jour d'un Relevé Carrière
    ''' </summary>
    Public Function Update() As Integer
        ' Update always writes to the shared client database; it takes no database argument.
        Dim laBD As GestionBD = DorvoTor.ObjGestionBDClient
        Dim mareq As String = "UPDATE CarrieresReleves"

        ' Only amounts, counts, status and points change; year, regime, client and study form the
        ' WHERE clause and cannot be changed here.
        mareq = mareq & " SET"
        mareq = mareq & " cr_Salaire = " & Replace(_salaire, ",", ".") & ","
        mareq = mareq & " cr_SalaireReval = " & Replace(_salaireRevalorise, ",", ".") & ","
        mareq = mareq & " cr_TrimCotises = " & _trimCotises & ","
        mareq = mareq & " cr_TrimAssimiles = " & _trimAssimiles & ","
        mareq = mareq & " cr_TrimEquivalents = " & _trimEquivalents & ","
        mareq = mareq & " cr_TrimTotaux = " & _trimTotaux & ","
        mareq = mareq & " cr_StatutCadre = " & RenvoiBoolean(_statutCadre) & ","
        mareq = mareq & " cr_PointsArrcoTA = " & Replace(_pointsArrcoTA, ",", ".") & ","
        mareq = mareq & " cr_PointsArrcoT2 = " & Replace(_pointsArrcoT2, ",", ".") & ","
        mareq = mareq & " cr_PointsAgircTB = " & Replace(_pointsAgircTB, ",", ".") & ","
        mareq = mareq & " cr_PointsAgircTC = " & Replace(_pointsAgircTC, ",", ".") & ","
        mareq = mareq & " cr_TotalPointsArrco = " & Replace(_TotalPointsArrco, ",", ".") & ","
        mareq = mareq & " cr_TotalPointsAgirc = " & Replace(_TotalPointsAgirc, ",", ".")

        ' A record whose key matches no row updates nothing, and the count returned tells the
        ' caller so.
        mareq = mareq & " WHERE cr_numEtude = " & _numEtude
        mareq = mareq & " AND cr_Annee = " & _annee
        mareq = mareq & " AND cr_Regime = " & laBD.DoubleLesQuotes(CodeRegime)
        mareq = mareq & " AND cr_ClientID = " & laBD.DoubleLesQuotes(CodeClient)

        Try
            Dim lenb As Integer = laBD.ExecuteRequete(mareq, "", 30, True)
            ' Any result of -1 or below is reported as -1, the same value as an exception.
            If lenb > -1 Then
                Return lenb
            Else
                Return -1
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ReleveCarriere.Update : " + mareq, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Cette fonction permer de retourner un dictionnaire de liste de relevés de carrières avec pour clé l'année associée
    ''' </summary>
    ''' <param name="codeClient">Represente le code du client</param>
    ''' <param name="codeRegime">Represente le code du régime de retraite</param>
    ''' <param name="numEtude">Represente le numéro d'étude</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ObtenirRelevesCarrieresParAnnee(codeClient As String, codeRegime As String, Optional numEtude As Integer = -1) As Dictionary(Of Integer, List(Of ReleveCarriere))
        ' Groups records by year; a year can hold several records, one per regime, when codeRegime
        ' is empty.
        Dim lesRelevesParAnnee As New Dictionary(Of Integer, List(Of ReleveCarriere))
        Dim lesSets As DataSet = Nothing


        Try
            ' Goes through SelectRelevesCarrieres, so a study with no rows is replaced by the
            ' latest study of the client and regime.
            lesSets = SelectRelevesCarrieres(codeClient, codeRegime, numEtude:=numEtude)

            For index As Integer = 0 To lesSets.Tables("CarrieresReleves").Rows.Count - 1
                ' Rows missing a required key column become Nothing and are skipped.
                Dim monRC = RetourneReleveCarriere(lesSets.Tables(0).Rows(index))
                If Not monRC Is Nothing Then
                    ' A positive requested study overwrites the number read from the row, even
                    ' when the rows came from the fallback study.
                    If numEtude > 0 Then monRC.NumEtude = numEtude
                    If lesRelevesParAnnee.ContainsKey(monRC.Annee) Then
                        lesRelevesParAnnee(monRC.Annee).Add(monRC)
                    Else
                        lesRelevesParAnnee.Add(monRC.Annee, New List(Of ReleveCarriere)({monRC}))
                    End If
                End If
            Next index

            ' Empty dictionary when no rows match; Nothing only after an exception.
            Return lesRelevesParAnnee
        Catch ex As Exception
            LoggingManager.LogException(ex, "ReleveCarriere.ObtenirRelevesCarrieresParAnnee", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Retourne tous les relevés carrieres pour ce client en fonction du régime et de l'année si demandée
    ''' </summary>
    ''' <param name="codeClient">Code du client</param>
    ''' <param name="codeRegime">Code du régime de retraite associé</param>
    ''' <param name="monAnnee">Année du relevé carrière</param>
    ''' <returns></returns>
    ''' <remarks>Le dictionnaire est constitue de cle : annee et valeur : ReleveCarriere</remarks>
    Public Shared Function ListeRelevesCarrieres(ByVal codeClient As String, ByVal codeRegime As String, Optional ByVal monAnnee As Integer = -1, Optional ByVal numEtude As Integer = -1) As Dictionary(Of String, ReleveCarriere)
        ' Keyed by CleRC, not by year alone, so records of several regimes for one year stay
        ' distinct.
        Dim mesCarrieres As New Dictionary(Of String, ReleveCarriere)
        Dim lesSets As DataSet = Nothing

        Try
            ' The year filter is passed on; -1 keeps every year.
            lesSets = SelectRelevesCarrieres(codeClient, codeRegime, monAnnee, numEtude:=numEtude)

            For index As Integer = 0 To lesSets.Tables("CarrieresReleves").Rows.Count - 1
                Dim monRC = RetourneReleveCarriere(lesSets.Tables(0).Rows(index))
                If Not monRC Is Nothing Then
                    ' Dictionary.Add throws on a repeated key; the Catch then drops the whole
                    ' dictionary and returns Nothing.
                    mesCarrieres.Add(monRC.CleRC, monRC)
                End If
            Next index

            Return mesCarrieres
        Catch ex As Exception
            LoggingManager.LogException(ex, "ReleveCarriere.ListeRelevesCarrieres", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fonction permettant d'obtenir un seul Rc
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ObtenirReleveCarriere(ByVal codeClient As String, ByVal codeRegime As String, ByVal monAnnee As Integer, numEtude As Integer) As ReleveCarriere
        Dim lesSets As DataSet = Nothing

        Try
            ' With a year given, the rows differ only by regime; only the first row returned is
            ' converted.
            lesSets = SelectRelevesCarrieres(codeClient, codeRegime, monAnnee, numEtude:=numEtude)

            If lesSets.Tables("CarrieresReleves").Rows.Count > 0 Then
                ' The conversion itself may give Nothing when a required column is null.
                Return RetourneReleveCarriere(lesSets.Tables(0).Rows(0))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ReleveCarriere.ObtenirReleveCarriere", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fonction de conversion d'une datarow en objet ReleveCarriere
    ''' </summary>
    ''' <param name="marow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function RetourneReleveCarriere(ByVal marow As DataRow) As ReleveCarriere
        ' Year, regime, client and study are required: if any is null the row gives Nothing
        ' instead of a partial record.
        Try
            'On récupére les valeur statiques.
            If IsDBNull(marow.Item("cr_Annee")) OrElse IsDBNull(marow.Item("cr_Regime")) OrElse IsDBNull(marow.Item("cr_ClientID")) OrElse IsDBNull(marow.Item("cr_numEtude")) Then Return Nothing

            'Maintenant la carrière
            Dim monRC As New ReleveCarriere(marow.Item("cr_Annee"), marow.Item("cr_Regime"), marow.Item("cr_ClientID"))

            'Peut etre si une valeur DBnull et on ne peut pas le controler avant
            If Not IsDBNull(marow.Item("cr_salaire")) Then monRC._salaire = marow.Item("cr_salaire")
            ' Nullable columns are copied only when set; otherwise the constructor's zero stays.
            If Not IsDBNull(marow.Item("cr_salaireReval")) Then monRC._salaireRevalorise = marow.Item("cr_salaireReval")
            If Not IsDBNull(marow.Item("cr_TrimCotises")) Then monRC._trimCotises = marow.Item("cr_TrimCotises")
            If Not IsDBNull(marow.Item("cr_TrimAssimiles")) Then monRC._trimAssimiles = marow.Item("cr_TrimAssimiles")
            If Not IsDBNull(marow.Item("cr_TrimEquivalents")) Then monRC._trimEquivalents = marow.Item("cr_TrimEquivalents")
            If Not IsDBNull(marow.Item("cr_TrimTotaux")) Then monRC._trimTotaux = marow.Item("cr_TrimTotaux")
            ' Points and status go through their properties, which only store the value, so the
            ' result matches the direct field writes above.
            If Not IsDBNull(marow.Item("cr_StatutCadre")) Then monRC.StatutCadre = marow.Item("cr_StatutCadre")
            If Not IsDBNull(marow.Item("cr_PointsArrcoTA")) Then monRC.PointsArrcoTA = marow.Item("cr_PointsArrcoTA")
            If Not IsDBNull(marow.Item("cr_PointsArrcoT2")) Then monRC.PointsArrcoT2 = marow.Item("cr_PointsArrcoT2")
            If Not IsDBNull(marow.Item("cr_PointsAgircTB")) Then monRC.PointsAgircTB = marow.Item("cr_PointsAgircTB")
            If Not IsDBNull(marow.Item("cr_PointsAgircTC")) Then monRC.PointsAgircTC = marow.Item("cr_PointsAgircTC")
            If Not IsDBNull(marow.Item("cr_TotalPointsArrco")) Then monRC.TotalPointsArrco = marow.Item("cr_TotalPointsArrco")
            If Not IsDBNull(marow.Item("cr_TotalPointsAgirc")) Then monRC.TotalPointsAgirc = marow.Item("cr_TotalPointsAgirc")

            ' cr_numEtude was already checked non-null above, so this always assigns.
            If Not IsDBNull(marow.Item("cr_numEtude")) Then monRC.NumEtude = marow.Item("cr_numEtude")

            ' The cleRC column exists only in rows from SelectRelevesCarrieres; a row without it
            ' raises here and the record becomes Nothing.
            monRC.CleRC = marow.Item("cleRC")

            Return monRC
        Catch ex As Exception
            ' Any conversion failure, such as an unexpected column type, is logged and returns
            ' Nothing.
            LoggingManager.LogException(ex, "ReleveCarriere.RetourneReleveCarriere", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Cette fonction permet d'obtenir la liste des régimes associés aux relevés pour le client passé.
    ''' La fonction retourne une liste des régimes
    ''' </summary>
    ''' <param name="codeClient">le client concerné</param>
    ''' <param name="bdd">base de données</param>
    ''' <returns>Liste des régimes associés les relevés</returns>
    ''' <remarks></remarks>
    Public Shared Function ObtenirRegimesAvecReleves(codeClient As String, bdd As GestionBD) As List(Of Regimes)
        Dim sbReq As New StringBuilder
        Dim ds As DataSet = Nothing

        ' A null database falls back to the shared client database.
        If bdd Is Nothing Then bdd = DorvoTor.ObjGestionBDClient

        sbReq.AppendLine("SELECT ")
        sbReq.AppendLine("DISTINCT cr_Regime ")
        sbReq.AppendLine(" FROM CarrieresReleves")
        ' An empty client code drops the client filter below, so regimes of all clients are
        ' listed.
        sbReq.AppendFormat(" WHERE cr_ClientID <> {0}", DoubleLesQuotes("")).AppendLine()

        If Not String.IsNullOrEmpty(codeClient) Then
            sbReq.AppendFormat(" AND cr_ClientID = {0}", DoubleLesQuotes(codeClient)).AppendLine()
        End If

        Try
            If bdd.ExecuteSelect(sbReq.ToString, ds, "CarrieresReleves", "", 30) Then

                ' Returns Nothing, never an empty list, when no regime is found, when the select
                ' fails or when it throws, so callers must test for Nothing.
                If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                    Dim lesRows As List(Of Regimes) = New List(Of Regimes)

                    For Each laRow As DataRow In ds.Tables(0).Rows
                        ' Each distinct code is resolved through Regimes.ObtenirRegime, in the
                        ' order the database returns the rows.
                        lesRows.Add(Regimes.ObtenirRegime(laRow("cr_Regime").ToString))
                    Next

                    Return lesRows
                End If
            End If

            Return Nothing
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresReleves.ObtenirRegimesAvecReleves : " & sbReq.ToString, LoggingManager.eTypeLogApplication.Log_Seul)

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Cette fonction permet de savoir si le client possède au moins un releve
    ''' </summary>
    ''' <param name="codeClient">Represente le code du client</param>
    ''' <param name="bdd">Represente la base de données</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PossedeReleve(codeClient As String, bdd As GestionBD) As Boolean
        Dim sbReq As New StringBuilder

        ' A null database falls back to the shared client database.
        If bdd Is Nothing Then bdd = DorvoTor.ObjGestionBDClient

        Try
            sbReq.AppendLine("SELECT count(*) ")
            sbReq.AppendLine(" FROM CarrieresReleves")
            sbReq.AppendFormat(" WHERE cr_ClientID <> {0}", DoubleLesQuotes("")).AppendLine()

            If Not String.IsNullOrEmpty(codeClient) Then
                sbReq.AppendFormat(" AND cr_ClientID = {0}", DoubleLesQuotes(codeClient)).AppendLine()
            End If

            ' The count is converted to Integer; any matching row gives True, and an empty client
            ' code checks every row of the table.
            Return CInt(bdd.ExecuteRequeteScalar(sbReq.ToString, "", 30)) > 0
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresReleves.PossedeReleve : " & sbReq.ToString, LoggingManager.eTypeLogApplication.Log_Seul)

            ' An error also gives False, so a failed query looks like a client without any record.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Cette fonction permet de d'obtenir le numéro de la dernière étude relier à une des carriéres ratachées
    ''' à une étude
    ''' </summary>
    ''' <param name="codeClient">Represente le code du client</param>
    ''' <param name="codeRegime">Represente le code du regime</param>
    ''' <param name="bdd">Represente la base de données</param>
    ''' <returns>le numéro de la dernière étude</returns>
    ''' <remarks></remarks>
    Public Shared Function ObtenirNumeroDerniereEtudePourCarrieresReleves(codeClient As String, codeRegime As String, bdd As GestionBD) As Integer?
        Dim obj As Object = Nothing
        ' Unlike the other queries, the client filter is added even for an empty code.
        Dim sqlReq As String = String.Format("SELECT MAX(cr_numEtude) FROM CarrieresReleves WHERE cr_ClientID = {0}", DoubleLesQuotes(codeClient))

        ' An empty regime code takes the highest study across all regimes of the client.
        If Not String.IsNullOrEmpty(codeRegime) Then
            sqlReq += String.Format(" AND cr_Regime = {0}", DoubleLesQuotes(codeRegime))
        End If

        If bdd Is Nothing Then bdd = DorvoTor.ObjGestionBDClient

        Try
            obj = bdd.ExecuteRequeteScalar(sqlReq, "", 30)

            ' MAX over no rows is NULL, returned as a null Integer?; studies 1, 2 and 4 give 4.
            If Not obj Is Nothing AndAlso Not IsDBNull(obj) Then
                Return CInt(obj)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresReleves.ObtenirNumeroDerniereEtudePourCarrieresReleves : " & sqlReq, LoggingManager.eTypeLogApplication.Log_Seul)

            ' Errors also give a null result, which SelectRelevesCarrieres treats as no study
            ' found.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Cette fonction permet d'obtenir l'annéee minimum ou maximum pour unrle releve sachant qu'une etude possède plusieurs relevés (1 par année)
    ''' </summary>
    ''' <param name="Max">Represente un boolean qui dicte si on veut la Max ou le Min</param>
    ''' <param name="codeClient">Represente le code du client</param>
    ''' <param name="codeRegime">Represente le code du regime</param>
    ''' <param name="numeroEtude">Represente le numéro d'étude</param>
    ''' <param name="bdd">Represente la base de données</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ObtenirAnneeMinOuMaxReleve(Max As Boolean, codeClient As String, codeRegime As String, numeroEtude As Integer, Optional bdd As GestionBD = Nothing) As Integer
        Dim sbReq As New StringBuilder
        Dim obj As Object = Nothing

        If bdd Is Nothing Then bdd = DorvoTor.ObjGestionBDClient

        Try
            ' MIN is the default aggregate; Max set to True switches it to MAX.
            Dim str As String = "MIN(cr_Annee)"

            If Max Then
                str = "MAX(cr_Annee)"
            End If

            sbReq.AppendFormat("SELECT {0} ", str)
            sbReq.AppendLine(" FROM CarrieresReleves")
            ' Client, regime and study are all mandatory here; an empty value filters on that
            ' empty value.
            sbReq.AppendFormat(" WHERE cr_ClientID = {0}", DoubleLesQuotes(codeClient)).AppendLine()
            sbReq.AppendFormat(" AND cr_Regime = {0}", DoubleLesQuotes(codeRegime)).AppendLine()
            sbReq.AppendFormat(" AND cr_numEtude = {0}", numeroEtude).AppendLine()

            obj = bdd.ExecuteRequeteScalar(sbReq.ToString, "", 30)

            ' With no matching rows the aggregate is null, nothing is returned explicitly and the
            ' function yields the Integer default 0.
            If Not obj Is Nothing AndAlso Not IsDBNull(obj) Then
                Return CInt(obj)
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "CarrieresReleves.PossedeReleve : " & sbReq.ToString, LoggingManager.eTypeLogApplication.Log_Seul)

            ' An exception also gives 0, so 0 means that no year could be found.
            Return 0
        End Try
    End Function

End Class
