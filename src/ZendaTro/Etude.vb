Option Compare Text

''' <summary>
''' Represents one row of table Etudes, identified by client code plus study number. Insert, Update
''' and Delete write the object through its Bdd, falling back to
''' DorvoTor.ObjGestionBDClient; the shared methods search, list and delete rows without
''' an instance. Under Option Compare Text, string comparisons here ignore case, and comparing a
''' string to Nothing is true for both Nothing and an empty string.
''' </summary>
Public Class Etude

#Region "Membres Privés"
    Private _codeClient As String
    ''' <summary>
    ''' Insert keeps a value of -1 unchanged, and SelectEtude drops that number when asked to
    ''' exclude preliminary studies.
    ''' </summary>
    Private _numero As Integer
    Private _date As Date
    Private _commentaire As String
    Private _utilisateur As String
    Private _fichierRapport As String
    Private _enCours As Boolean
    Private _demarree As Boolean
    Private _numeroTranche As Integer
    Private _numeroSousTranche As Integer
    Private _codeSousTranche As String
    Private _libelle As String
    ''' <summary>
    ''' Connection used by the instance methods; the main constructor fills it with the shared
    ''' client connection when none is passed.
    ''' </summary>
    Private _bdd As GestionBD
    Private _typeetude As eTypeEtude
#End Region

#Region "Propriétés"
    'Code Client
    Public Property CodeClient() As String
        Get
            Return _codeClient
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string; otherwise the value is trimmed and cut to 20
            ' characters, so a 25-character code keeps its first 20.
            If Value Is Nothing Then
                _codeClient = String.Empty
            Else
                If Value.Trim.Length <= 20 Then
                    _codeClient = Value.Trim
                Else
                    _codeClient = Value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property

    'Numero
    Public Property Numero() As Integer
        Get
            Return _numero
        End Get
        Set(ByVal Value As Integer)
            _numero = Value
        End Set
    End Property

    'Date
    Public Property DateEtude() As Date
        Get
            If Not _date.Ticks = Nothing Then
                Return _date
            Else
                Return _date
            End If
        End Get
        Set(ByVal Value As Date)
            ' Assigning Nothing stores the default Date, so an unset date reads back as
            ' Date.MinValue.
            If Not Value = Nothing Then
                _date = Value
            Else
                _date = New Date
            End If
        End Set
    End Property

    Public Property Libelle() As String
        Get
            Return _libelle
        End Get
        Set(ByVal Value As String)
            ' Unlike the client code, the label is only trimmed, with no length limit; Commentaire
            ' below follows the same rule.
            If Value Is Nothing Then
                _libelle = String.Empty
            Else
                _libelle = Value.Trim
            End If
        End Set
    End Property
    'Commentaire
    Public Property Commentaire() As String
        Get
            Return _commentaire
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _commentaire = String.Empty
            Else
                _commentaire = Value.Trim
            End If
        End Set
    End Property

    'Utilisateur
    Public Property Utilisateur() As String
        Get
            Return _utilisateur
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _utilisateur = String.Empty
            Else
                ' Same 20-character cut as CodeClient.
                If Value.Trim.Length <= 20 Then
                    _utilisateur = Value.Trim
                Else
                    _utilisateur = Value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property

    'Rapport
    Public Property FichierRapport() As String
        Get
            Return _fichierRapport
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _fichierRapport = String.Empty
            Else
                ' Trimmed, then limited to 200 characters.
                If Value.Trim.Length <= 200 Then
                    _fichierRapport = Value.Trim
                Else
                    _fichierRapport = Value.Trim.Substring(0, 200)
                End If
            End If
        End Set
    End Property
    'Is Encours
    Public Property EnCours() As Boolean
        Get
            Return _enCours
        End Get
        Set(ByVal Value As Boolean)
            _enCours = Value
        End Set
    End Property

    Public Property Demarree() As Boolean
        Get
            Return _demarree
        End Get
        Set(ByVal Value As Boolean)
            _demarree = Value
        End Set
    End Property

    Public Property NumeroTranche() As Integer
        Get
            Return _numeroTranche
        End Get
        Set(ByVal Value As Integer)
            _numeroTranche = Value
        End Set
    End Property

    Public Property NumeroSousTranche() As Integer
        Get
            Return _numeroSousTranche
        End Get
        Set(ByVal Value As Integer)
            _numeroSousTranche = Value
        End Set
    End Property

    Public Property CodeSousTranche() As String
        Get
            Return _codeSousTranche
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _codeSousTranche = String.Empty
            Else
                ' Kept to two characters: " ABC" is trimmed to "ABC" and stored as "AB".
                If Value.Trim.Length <= 2 Then
                    _codeSousTranche = Value.Trim
                Else
                    _codeSousTranche = Value.Trim.Substring(0, 2)
                End If
            End If
        End Set
    End Property

    Public Property Bdd() As GestionBD
        Get
            Return _bdd
        End Get
        Set(ByVal Value As GestionBD)
            _bdd = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored in et_typeEtude as its integer value. Tous (0) is the value SelectEtude treats as
    ''' "no type filter".
    ''' </summary>
    Public Enum eTypeEtude
        XPEO = 1
        DORDABEX = 2
        GC = 3
        Origine = 5
        Tous = 0
    End Enum
    Public Property typeEtude As eTypeEtude
        Get
            Return _typeetude
        End Get
        Set(value As eTypeEtude)
            _typeetude = value
        End Set
    End Property
#End Region

#Region "Constructeurs"

    Public Sub New(ByVal codeClient As String,
                   ByVal numero As Integer,
                   ByVal dateEtude As Date,
                   ByVal commentaire As String,
                   ByVal utilisateur As String,
                   Optional ByVal fichierRapport As String = "",
                   Optional ByVal enCours As Boolean = False,
                   Optional ByVal demarree As Boolean = False,
                   Optional ByVal numeroTranche As Integer = 0,
                   Optional ByVal numeroSousTranche As Integer = 0,
                   Optional ByVal codeSousTranche As String = "",
                   Optional ByVal bdd As GestionBD = Nothing,
                   Optional ByVal montypeetude As eTypeEtude = eTypeEtude.XPEO,
                   Optional ByVal libelle As String = "")

        ' Fields are assigned directly, so the setters' trimming, length cuts and Nothing-to-empty
        ' rules do not apply here; a Nothing string argument stays Nothing.
        _codeClient = codeClient
        _numero = numero
        _date = dateEtude
        _commentaire = commentaire
        _utilisateur = utilisateur
        _fichierRapport = fichierRapport
        _enCours = enCours
        _demarree = demarree
        _numeroTranche = numeroTranche
        _numeroSousTranche = numeroSousTranche
        _codeSousTranche = codeSousTranche
        _typeetude = montypeetude
        _libelle = libelle
        If Not bdd Is Nothing Then
            _bdd = bdd
        Else
            _bdd = DorvoTor.ObjGestionBDClient
        End If
    End Sub

    Public Sub New()
        ' The eleven Nothing arguments give Numero 0, the default Date and False flags. The
        ' omitted optionals leave typeEtude at XPEO and the label empty.
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(bdd As GestionBD)
        ' Passing Nothing for the type sets typeEtude to 0, unlike the parameterless constructor,
        ' which gets XPEO.
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, bdd, Nothing)
    End Sub

#End Region

#Region "Méthodes"
    ''' <summary>
    ''' Méthode qui sauvegarde une étude
    ''' </summary>
    ''' <returns>Résultat de l'insertion, -1 en cas d'échec</returns>
    Public Function Insert() As Integer
        ' Returns the CInt of what ExecuteRequete gives back for the INSERT. It returns -1 when
        ' the number lookup fails, when ExecuteRequete returns Nothing, or when an exception is
        ' raised.
        Dim Requete As String = String.Empty
        Dim DernierId As Object
        Dim leBdd As GestionBD

        If Not Me.Bdd Is Nothing Then
            leBdd = Me.Bdd
        Else
            leBdd = DorvoTor.ObjGestionBDClient
        End If
        'Trouver le numéro de l'étude maximum pour le client

        If _numero <> -1 Then
            ' Every number except -1 is recomputed from the table, so the value set before calling
            ' Insert only matters when it is -1; that value is written as is.
            Dim gridata As New DataSet
            ' The maximum covers every study type for this client, so XPEO and DORDABEX studies
            ' share one numbering sequence.
            Dim RequeteMax As String = "SELECT MAX(et_numero) FROM Etudes WHERE et_codeClient = " & Communs.DoubleLesQuotes(_codeClient)
            If leBdd.ExecuteSelect(RequeteMax, gridata, "RMAX", "", 30) = True Then
                If Not IsDBNull(gridata.Tables("RMAX").Rows(0).Item(0)) Then
                    Dim R_Max As Integer
                    R_Max = Convert.ToInt32(gridata.Tables("RMAX").Rows(0).Item(0))
                    ' Worked cases: a maximum of 7 gives 8. A maximum of -1, when the client only
                    ' has a study numbered -1, gives 1. A NULL maximum, when the client has no
                    ' study, also gives 1.
                    If R_Max <> -1 Then
                        _numero = R_Max + 1
                    Else
                        _numero = 1
                    End If
                Else
                    _numero = 1
                End If
            Else
                ' A failed lookup stops before the INSERT, and the object keeps its previous
                ' number.
                Return -1
            End If
        End If

        Try
            Requete = String.Empty
            Requete &= "INSERT INTO Etudes ("
            Requete &= " et_codeClient,"
            Requete &= " et_numero,"
            Requete &= " et_date,"
            Requete &= " et_commentaire,"
            Requete &= " et_utilisateur,"
            Requete &= " et_fichierRapport,"
            Requete &= " et_enCours,"
            Requete &= " et_demarree,"
            Requete &= " et_numeroTranche,"
            Requete &= " et_numeroSousTranche,"
            Requete &= " et_codeSousTranche,"
            Requete &= " et_typeEtude,"
            Requete &= " et_libelle"
            Requete &= ") VALUES ("

            Requete &= Bdd.DoubleLesQuotes(_codeClient) & ", "
            Requete &= _numero & ", "
            ' et_date is set to the current time, not to DateEtude; the stored date only follows
            ' DateEtude once Update runs.
            Requete &= Bdd.FormatDate(Now(), GestionBD.eFormatageDate.LES_DEUX) & ", "
            Requete &= Bdd.DoubleLesQuotes(_commentaire) & ", "
            Requete &= Bdd.DoubleLesQuotes(_utilisateur) & ", "
            Requete &= Bdd.DoubleLesQuotes(_fichierRapport) & ", "
            Requete &= Bdd.RenvoiBoolean(_enCours) & ", "
            Requete &= Bdd.RenvoiBoolean(_demarree) & ", "
            Requete &= _numeroTranche & ", "
            Requete &= _numeroSousTranche & ", "
            Requete &= Bdd.DoubleLesQuotes(_codeSousTranche) & ","
            Requete &= CInt(_typeetude) & ","
            Requete &= Bdd.DoubleLesQuotes(_libelle)
            Requete &= ")"

            DernierId = leBdd.ExecuteRequete(Requete, "", 30, True)
            If Not DernierId Is Nothing Then
                Return CInt(DernierId)
            Else
                Return -1
            End If
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Etude.Insert : " & Requete, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Méthode qui met à jour une étude
    ''' </summary>
    ''' <returns>Résultat de la mise à jour, -1 en cas d'échec</returns>
    Public Function Update() As Integer
        ' Updates the row that matches the current client code and number. Neither key column is
        ' rewritten, so changing Numero or CodeClient before the call targets a different row
        ' instead of renaming this one. Returns what ExecuteRequete returns, or -1 on exception.
        Dim Requete As String = String.Empty
        Dim bdd As GestionBD

        If Not Me.Bdd Is Nothing Then
            bdd = Me.Bdd
        Else
            bdd = DorvoTor.ObjGestionBDClient
        End If

        Requete = "UPDATE Etudes"
        Requete &= " SET"
        ' Unlike Insert, this writes the object's own DateEtude value. Values are formatted
        ' through the Communs helpers rather than the Bdd instance.
        Requete &= " et_date = " & Communs.FormatDate(_date) & ","
        Requete &= " et_commentaire = " & Communs.DoubleLesQuotes(_commentaire) & ","
        Requete &= " et_utilisateur = " & Communs.DoubleLesQuotes(_utilisateur) & ","
        Requete &= " et_fichierRapport = " & Communs.DoubleLesQuotes(_fichierRapport) & ","
        Requete &= " et_enCours = " & Communs.RenvoiBoolean(_enCours) & ","
        Requete &= " et_demarree = " & Communs.RenvoiBoolean(_demarree) & ", "
        Requete &= " et_numeroTranche = " & _numeroTranche & ", "
        Requete &= " et_numeroSousTranche = " & _numeroSousTranche & ", "
        Requete &= " et_codeSousTranche = " & Communs.DoubleLesQuotes(_codeSousTranche) & ","
        Requete &= " et_typeEtude = " & CInt(_typeetude) & ","
        Requete &= " et_libelle = " & Communs.DoubleLesQuotes(_libelle)
        Requete &= " WHERE et_codeClient = " & Communs.DoubleLesQuotes(_codeClient)
        Requete &= " AND et_numero = " & _numero
        Try
            Return bdd.ExecuteRequete(Requete, "", 30, True)
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Etude.Update : " & Requete, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Méthode qui supprime une étude dans la Bdd.
    ''' </summary>
    ''' <returns>Résultat de la suppression, -1 en cas d'échec</returns>
    Public Function Delete() As Integer
        ' Deletes the single row keyed by this object's client code and number, through Bdd or the
        ' shared client connection. Returns the result of ExecuteRequete, or -1 if it throws.
        Dim Requete As String
        Dim bdd As GestionBD

        If Not Me.Bdd Is Nothing Then
            bdd = Me.Bdd
        Else
            bdd = DorvoTor.ObjGestionBDClient
        End If

        Requete = "DELETE FROM Etudes WHERE et_codeClient = " & Communs.DoubleLesQuotes(_codeClient) & " AND " & _
                  "et_numero = " & _numero
        Try
            Return bdd.ExecuteRequete(Requete, "", 30, True)
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Etude.Delete : " & Requete, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

#End Region

#Region "Méthodes Partagées"
    ''' <summary>
    ''' Méthode qui supprime les études associées à un code client. Elle supprime l'ensemble des études
    ''' associées si le numéro d'étude n'est pas passé en argument.
    ''' </summary>
    ''' <returns>Résultat de la suppression, -1 en cas d'échec</returns>
    Public Shared Function SupprimerEtudesClient(ByVal codeClient As String, Optional ByVal numeroEtude As Integer = -1, Optional ByVal bdd As GestionBD = Nothing) As Integer
        ' With the default numeroEtude of -1, every study of the client is deleted, including one
        ' numbered -1. Any number of 0 or more limits the delete to that study: ("C1", 3) deletes
        ' study 3 only, while ("C1") deletes them all.
        Dim Requete As String
        Dim LeBdd As GestionBD
        If bdd IsNot Nothing Then
            LeBdd = bdd
        Else
            LeBdd = DorvoTor.ObjGestionBDClient
        End If

        Requete = "DELETE FROM Etudes WHERE et_codeClient = " & Communs.DoubleLesQuotes(codeClient)
        If numeroEtude > -1 Then
            Requete &= " AND et_numero = " & numeroEtude
        End If

        Try
            Return LeBdd.ExecuteRequete(Requete, "", 30, True)
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Etude.SupprimerEtudesClient : " & Requete, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Retourne un dataset des études répondant aux critères passés en argument.
    ''' </summary>
    Public Shared Function SelectEtude(Optional ByVal codeClient As String = Nothing,
                                       Optional ByVal numeroEtude As Integer = 0,
                                       Optional ByVal enCours As Boolean = False,
                                       Optional ByVal champRecherche As String = Nothing,
                                       Optional ByVal strRecherche As String = Nothing,
                                       Optional ByVal exclureEtudePreliminaire As Boolean = False,
                                       Optional ByVal finie As Boolean = False,
                                       Optional ByVal demarree As Boolean = False,
                                       Optional ByVal bdd As GestionBD = Nothing,
                                       Optional monTypeEtude As eTypeEtude = eTypeEtude.XPEO, Optional ByVal libelle As String = Nothing) As DataSet
        ' Every filter is optional and is added as an AND clause. Results go into a table named
        ' Etudes; on failure an empty DataSet with no tables is returned.
        Dim Requete As String = String.Empty
        Dim GrisData As DataSet = Nothing
        Dim leBdd As GestionBD
        If bdd IsNot Nothing Then
            leBdd = bdd
        Else
            leBdd = DorvoTor.ObjGestionBDClient
        End If
        Requete &= "SELECT *"
        ' This base condition skips rows with an empty client code and gives the following clauses
        ' a WHERE to attach to.
        Requete &= " FROM Etudes WHERE et_codeClient <> " & Communs.DoubleLesQuotes("")
        ' Both Nothing and an empty string leave the client filter off.
        If Not codeClient = Nothing Then
            Requete &= " AND et_codeClient = " & Communs.DoubleLesQuotes(codeClient)
        End If
        ' For an Integer, Nothing is 0, so 0 means any number, while -1 selects the study numbered
        ' -1.
        If Not numeroEtude = Nothing Then
            Requete &= " AND et_numero = " & numeroEtude
        End If
        ' enCours and finie each add a condition on et_enCours; setting both asks for True and
        ' False at once and returns no rows. False on either adds nothing.
        If enCours = True Then
            Requete &= " AND et_enCours = " & Communs.RenvoiBoolean(enCours)
        End If
        If finie = True Then
            Requete &= " AND et_enCours = " & Communs.RenvoiBoolean(False)
        End If
        If demarree = True Then
            Requete &= " AND et_demarree = " & Communs.RenvoiBoolean(demarree)
        End If
        If libelle <> Nothing Then
            Requete &= " AND et_libelle = " & Communs.DoubleLesQuotes(libelle)
        End If
        ' The type filter applies unless numeroEtude is -1 or monTypeEtude is 0. Because the
        ' default is XPEO, a caller who omits the type sees only XPEO studies. SelectEtude("C1")
        ' adds et_typeEtude = 1, while SelectEtude("C1", -1) adds et_numero = -1 and no type
        ' condition.
        If Not numeroEtude = -1 AndAlso monTypeEtude <> Nothing Then
            Requete &= " AND et_typeEtude = " & CInt(monTypeEtude)
        End If
        If Not champRecherche = Nothing AndAlso Not strRecherche = Nothing Then
            ' The field name is inserted into the SQL as is, so it must look like a plain
            ' identifier. Otherwise the text search is dropped silently and the other filters
            ' still apply. strRecherche is wrapped in % signs, so it matches anywhere in the
            ' field.
            If System.Text.RegularExpressions.Regex.IsMatch(champRecherche, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                Requete &= " AND " & champRecherche & " LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%")
            End If
        End If

        If exclureEtudePreliminaire = True Then
            Requete &= " AND et_numero <> -1 "
        End If
        ' Newest numbers come first, and within one number the latest date comes first.
        Requete &= " ORDER BY et_numero DESC, et_date DESC"

        Try
            ' A False from ExecuteSelect and an exception both return an empty DataSet with no
            ' Etudes table, unlike a successful search with no match.
            If leBdd.ExecuteSelect(Requete, GrisData, "Etudes", "", 30) = True Then
                Return GrisData
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Etude.SelectEtude : " & Requete, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    ''' <summary>
    ''' Retourne un tableau d'études répondant aux critères passés en argument.
    ''' </summary>
    Public Shared Function ListeEtude(Optional ByVal codeClient As String = Nothing,
                                       Optional ByVal numeroEtude As Integer = 0,
                                       Optional ByVal enCours As Boolean = False,
                                       Optional ByVal champRecherche As String = Nothing,
                                       Optional ByVal strRecherche As String = Nothing,
                                       Optional ByVal exclureEtudePreliminaire As Boolean = False,
                                       Optional ByVal finie As Boolean = False,
                                       Optional ByVal demarree As Boolean = False,
                                       Optional ByVal bdd As GestionBD = Nothing, Optional monTypeEtude As eTypeEtude = eTypeEtude.XPEO, Optional ByVal libelle As String = Nothing) As ArrayList
        ' Runs SelectEtude with the same arguments and turns each row into an Etude; any error
        ' gives an empty ArrayList.
        Dim laListe As New ArrayList
        Dim grisData As DataSet
        Dim uneEtude As Etude
        Try
            grisData = SelectEtude(codeClient, numeroEtude, enCours, champRecherche, strRecherche, exclureEtudePreliminaire, finie, demarree, bdd, monTypeEtude, libelle)
            Dim i As Integer
            ' After a failed search the DataSet has no Etudes table, so this lookup throws and the
            ' Catch returns an empty list.
            For i = 0 To grisData.Tables("Etudes").Rows.Count - 1
                ' Built with the parameterless constructor, then given the bdd argument when one
                ' was passed, so each result uses the connection it was read from.
                uneEtude = New Etude
                If bdd IsNot Nothing Then uneEtude.Bdd = bdd

                If Not IsDBNull(grisData.Tables(0).Rows(i)("et_date")) Then
                    uneEtude.DateEtude = Convert.ToDateTime(grisData.Tables(0).Rows(i)("et_date"))
                End If
                ' Text columns go through the property setters, so trimming and length cuts apply,
                ' and DBNull becomes an empty string via ToString. Nullable numeric and boolean
                ' columns are assigned only when present, otherwise they stay 0 or False.
                uneEtude.Utilisateur = grisData.Tables(0).Rows(i)("et_utilisateur").ToString
                uneEtude.CodeClient = grisData.Tables(0).Rows(i)("et_codeClient").ToString
                If Not IsDBNull(grisData.Tables(0).Rows(i)("et_numero")) Then
                    uneEtude.Numero = CInt(grisData.Tables(0).Rows(i)("et_numero"))
                End If
                uneEtude.Commentaire = grisData.Tables(0).Rows(i)("et_commentaire").ToString
                uneEtude.FichierRapport = grisData.Tables(0).Rows(i)("et_fichierRapport").ToString
                If Not IsDBNull(grisData.Tables(0).Rows(i)("et_enCours")) Then
                    uneEtude.EnCours = CBool(grisData.Tables(0).Rows(i)("et_enCours"))
                End If
                If Not IsDBNull(grisData.Tables(0).Rows(i)("et_demarree")) Then
                    uneEtude.Demarree = CBool(grisData.Tables(0).Rows(i)("et_demarree"))
                End If
                If Not IsDBNull(grisData.Tables(0).Rows(i)("et_numeroTranche")) Then
                    uneEtude.NumeroTranche = CInt(grisData.Tables(0).Rows(i)("et_numeroTranche"))
                End If
                If Not IsDBNull(grisData.Tables(0).Rows(i)("et_numeroSousTranche")) Then
                    uneEtude.NumeroSousTranche = CInt(grisData.Tables(0).Rows(i)("et_numeroSousTranche"))
                End If
                If Not IsDBNull(grisData.Tables(0).Rows(i)("et_typeEtude")) Then
                    ' The stored integer is cast straight to eTypeEtude, so a value other than 1
                    ' or 2 is kept as an unnamed member.
                    uneEtude.typeEtude = CType(grisData.Tables(0).Rows(i)("et_typeEtude"), eTypeEtude)
                End If
                If Not IsDBNull(grisData.Tables(0).Rows(i)("et_libelle")) Then
                    uneEtude.Libelle = CStr(grisData.Tables(0).Rows(i)("et_libelle"))
                End If
                uneEtude.CodeSousTranche = grisData.Tables(0).Rows(i)("et_codeSousTranche").ToString
                laListe.Add(uneEtude)
            Next
            Return laListe
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Etude.ListeEtude", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try

    End Function

    Public Shared Function ObtenirNumeroDerniereEtudeDordabex(codeClient As String, Optional bdd As GestionBD = Nothing) As Integer?
        ' Returns the highest number among the client's DORDABEX studies, or Nothing when there is
        ' none or the query throws. A Nothing bdd falls back to the shared client connection.
        Dim Requete As String
        Dim Resultat As Object = Nothing
        Requete = String.Format("SELECT MAX(et_numero) FROM Etudes WHERE et_typeEtude = {0} AND et_codeClient = {1}", CInt(eTypeEtude.DORDABEX), Communs.DoubleLesQuotes(codeClient))

        If bdd Is Nothing Then
            bdd = DorvoTor.ObjGestionBDClient
        End If

        Try
            Resultat = bdd.ExecuteRequeteScalar(Requete, "", 30)
            ' MAX over no rows comes back as DBNull, which maps to Nothing rather than 0, so a
            ' caller can tell "no DORDABEX study" from a study numbered 0.
            If Resultat IsNot Nothing AndAlso Not IsDBNull(Resultat) Then
                Return CInt(Resultat)
            End If
            Return Nothing
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Etude.ObtenirNumeroDerniereEtude : " & Requete, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

#End Region

End Class
