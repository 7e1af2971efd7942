Option Compare Text
Option Strict On
''' <summary>
''' Represents one row of the Profils table, identified by pr_role, holding audit fields, seven
''' permission flags and a directory group name. Property setters normalise their input: user names
''' are trimmed and capped at 20 characters, and the group is capped at 255. Insert, Update and
''' Delete then write these values as literals in SQL text through the instance's Bdd. The shared
''' SelectProfil builds a filtered query, ListeProfils turns its rows into Profil objects, and
''' renvoiProfil picks one profile from that list. Every database method catches exceptions, logs
''' them and returns -1 or an empty result instead of throwing.
''' </summary>
Public Class Profil
    Private _role As DorvoTor.eRole
    Private _dateCreation As DateTime
    Private _utilisateurCreation As String
    Private _dateModification As DateTime
    Private _utilisateurModification As String
    Private _annulation As Boolean
    Private _bdd As GestionBD

    Private _droitModifRapports As Boolean
    Private _droitModifProjets As Boolean
    Private _droitGestionClientsCollabo As Boolean
    Private _droitSupprProjets As Boolean
    Private _droitSupprRapports As Boolean
    Private _droitAdmin As Boolean
    Private _droitVoirTousLesClients As Boolean

    Private _groupeLDAP As String

    ''' <summary>
    ''' Whitelist of the column names SelectProfil accepts as a search field, in the same order
    ''' Insert writes them; a name outside it makes SelectProfil return an empty DataSet without
    ''' running any query.
    ''' </summary>
    Private Shared ReadOnly _colonnesProfils As String() = {"pr_role", "pr_dateCreation", "pr_utilisateurCreation", "pr_dateModification",
                                                            "pr_utilisateurModification", "pr_annulation", "pr_droitModifRapports", "pr_droitModifProjets",
                                                            "pr_droitGestionClientsCollabo", "pr_droitSupprProjets", "pr_droitSupprRapports", "pr_droitAdmin",
                                                            "pr_droitVoirTousLesClients", "pr_groupeLDAP"}

    Private Shared Function EstColonneProfil(ByVal nom As String) As Boolean
        ' The match ignores case and surrounding spaces, so " PR_ROLE " is accepted; nom must not
        ' be Nothing, because Trim is called on it.
        Return Array.Exists(_colonnesProfils, Function(c) String.Equals(c, nom.Trim(), StringComparison.OrdinalIgnoreCase))
    End Function

    Public Property Role() As DorvoTor.eRole
        Get
            Return _role
        End Get
        Set(ByVal Value As DorvoTor.eRole)
            _role = Value
        End Set
    End Property

    Public Property DateCreation() As DateTime
        Get
            Dim tick As Long = _dateCreation.Ticks
            Return _dateCreation
        End Get
        Set(ByVal value As DateTime)
            ' Both branches store the same value, since Nothing converted to DateTime is
            ' DateTime.MinValue; an absent date is therefore held as MinValue.
            If value <> Nothing Then
                _dateCreation = value
            Else
                _dateCreation = Nothing
            End If
        End Set
    End Property

    Public Property UtilisateurCreation() As String
        Get
            Return _utilisateurCreation
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string; otherwise the trimmed name is kept, cut to its
            ' first 20 characters, so a 25-character name keeps characters 1 to 20.
            If value Is Nothing Then
                _utilisateurCreation = String.Empty
            ElseIf (value.Trim.Length <= 20) Then
                _utilisateurCreation = value.Trim
            Else
                _utilisateurCreation = value.Trim.Substring(0, 20)
            End If
        End Set
    End Property

    Public Property DateModification() As DateTime
        Get
            Dim tick As Long = _dateModification.Ticks
            Return _dateModification
        End Get
        Set(ByVal value As DateTime)
            If value <> Nothing Then
                _dateModification = value
            Else
                _dateModification = Nothing
            End If
        End Set
    End Property

    Public Property UtilisateurModification() As String
        Get
            Return _utilisateurModification
        End Get
        Set(ByVal value As String)
            ' Same normalisation as UtilisateurCreation: Nothing gives an empty string, and longer
            ' trimmed names are cut to 20 characters.
            If value Is Nothing Then
                _utilisateurModification = String.Empty
            ElseIf (value.Trim.Length <= 20) Then
                _utilisateurModification = value.Trim
            Else
                _utilisateurModification = value.Trim.Substring(0, 20)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Connection object used by Insert, Update and Delete to execute their queries, and by Insert
    ''' to format its values; the constructor replaces Nothing with the shared client connection.
    ''' </summary>
    Public Property Bdd() As GestionBD
        Get
            Return _bdd
        End Get
        Set(ByVal value As GestionBD)
            _bdd = value
        End Set
    End Property

    Public Property Annulation() As Boolean
        Get
            Return _annulation
        End Get
        Set(ByVal value As Boolean)
            _annulation = value
        End Set
    End Property

    Public Property DroitModifRapports() As Boolean
        Get
            Return _droitModifRapports
        End Get
        Set(ByVal value As Boolean)
            _droitModifRapports = value
        End Set
    End Property

    Public Property DroitModifProjets() As Boolean
        Get
            Return _droitModifProjets
        End Get
        Set(ByVal value As Boolean)
            _droitModifProjets = value
        End Set
    End Property

    Public Property DroitGestionClientsCollabo() As Boolean
        Get
            Return _droitGestionClientsCollabo
        End Get
        Set(ByVal value As Boolean)
            _droitGestionClientsCollabo = value
        End Set
    End Property

    Public Property DroitSupprProjets() As Boolean
        Get
            Return _droitSupprProjets
        End Get
        Set(ByVal value As Boolean)
            _droitSupprProjets = value
        End Set
    End Property

    Public Property DroitSupprRapports() As Boolean
        Get
            Return _droitSupprRapports
        End Get
        Set(ByVal value As Boolean)
            _droitSupprRapports = value
        End Set
    End Property

    Public Property DroitVoirTousLesClients() As Boolean
        Get
            Return _droitVoirTousLesClients
        End Get
        Set(ByVal value As Boolean)
            _droitVoirTousLesClients = value
        End Set
    End Property

    Public Property DroitAdmin() As Boolean
        Get
            Return _droitAdmin
        End Get
        Set(ByVal value As Boolean)
            _droitAdmin = value
        End Set
    End Property

    Public Property GroupeLDAP() As String
        Get
            Return _groupeLDAP
        End Get
        Set(ByVal value As String)
            ' Values longer than 255 characters keep only their first 255 through Left. Unlike the
            ' user names, the value is not trimmed, and it must not be Nothing because its Length
            ' is read.
            If value.Length > 255 Then
                _groupeLDAP = Left(value, 255)
            Else
                _groupeLDAP = value
            End If
        End Set
    End Property

    Public Sub New(ByVal role As DorvoTor.eRole, ByVal dateCreation As DateTime, ByVal utilisateurCreation As String, ByVal dateModification As DateTime, ByVal utilisateurModification As String, ByVal annulation As Boolean,
                   Optional ByVal bdd As GestionBD = Nothing, Optional ByVal droitModifRapports As Boolean = False, Optional ByVal droitModifProjets As Boolean = False, Optional ByVal droitGestionClientsCollabo As Boolean = False,
                   Optional ByVal droitSupprProjets As Boolean = False, Optional ByVal droitSupprRapports As Boolean = False, Optional ByVal droitAdmin As Boolean = False, Optional ByVal droitVoirTousLesClients As Boolean = False,
                   Optional monGroupeLADP As String = "")
        ' Every field is assigned through its property so that the setters' trimming and
        ' truncation apply. Only the role, audit fields and cancellation flag are required;
        ' permissions default to False and the group to an empty string.
        Me.Role = role
        Me.DateCreation = dateCreation
        Me.UtilisateurCreation = utilisateurCreation
        Me.DateModification = dateModification
        Me.UtilisateurModification = utilisateurModification
        Me.Annulation = annulation

        Me.DroitModifRapports = droitModifRapports
        Me.DroitModifProjets = droitModifProjets
        Me.DroitGestionClientsCollabo = droitGestionClientsCollabo
        Me.DroitSupprProjets = droitSupprProjets
        Me.DroitSupprRapports = droitSupprRapports
        Me.DroitAdmin = droitAdmin
        Me.DroitVoirTousLesClients = droitVoirTousLesClients
        Me.GroupeLDAP = monGroupeLADP

        ' A profile built without a connection falls back to
        ' DorvoTor.ObjGestionBDClient, so every profile that Insert, Update or Delete
        ' acts on has a connection assigned.
        If bdd IsNot Nothing Then
            Me.Bdd = bdd
        Else
            Me.Bdd = DorvoTor.ObjGestionBDClient
        End If
    End Sub

    Public Sub New()
        ' Gives role Inconnu, MinValue dates, empty user names and every flag False. ListeProfils
        ' fills such an object from each row, and renvoiProfil returns it when nothing is found.
        Me.New(DorvoTor.eRole.Inconnu, Nothing, Nothing, Nothing, Nothing, False)
    End Sub

    ''' <summary>
    ''' Writes all fourteen columns with literal values built by Bdd's formatting helpers. Returns
    ''' the query result converted to Integer, or -1 when that result is Nothing or an exception was
    ''' logged.
    ''' </summary>
    Public Function Insert() As Integer
        Dim requete As String = String.Empty
        Try
            requete = String.Empty
            requete += "INSERT INTO Profils ("
            requete += " pr_role,"
            requete += " pr_dateCreation,"
            requete += " pr_utilisateurCreation,"
            requete += " pr_dateModification,"
            requete += " pr_utilisateurModification,"
            requete += " pr_annulation,"
            requete += " pr_droitModifRapports,"
            requete += " pr_droitModifProjets,"
            requete += " pr_droitGestionClientsCollabo,"
            requete += " pr_droitSupprProjets,"
            requete += " pr_droitSupprRapports,"
            requete += " pr_droitAdmin,"
            requete += " pr_droitVoirTousLesClients,"
            requete += " pr_groupeLDAP"
            requete += ") VALUES ("
            requete += CStr(_role) + ", "
            ' Both audit dates take the current time at insertion, so the DateCreation and
            ' DateModification properties are ignored here.
            requete += Bdd.FormatDate(Now()) + ", "
            requete += Bdd.DoubleLesQuotes(_utilisateurCreation) + ", "
            requete += Bdd.FormatDate(Now()) + ", "
            requete += Bdd.DoubleLesQuotes(_utilisateurModification) + ", "
            requete += Bdd.RenvoiBoolean(_annulation) + ", "
            requete += Bdd.RenvoiBoolean(_droitModifRapports) + ", "
            requete += Bdd.RenvoiBoolean(_droitModifProjets) + ", "
            requete += Bdd.RenvoiBoolean(_droitGestionClientsCollabo) + ", "
            requete += Bdd.RenvoiBoolean(_droitSupprProjets) + ", "
            requete += Bdd.RenvoiBoolean(_droitSupprRapports) + ", "
            requete += Bdd.RenvoiBoolean(_droitAdmin) + ", "
            requete += Bdd.RenvoiBoolean(_droitVoirTousLesClients) + ", "
            ' The group goes through the same quoting helper as the user names; it is the last
            ' column, so no comma follows it.
            requete += Bdd.DoubleLesQuotes(Me.GroupeLDAP)
            requete += ")"

            Dim res As Object = Bdd.ExecuteRequete(requete)
            If res IsNot Nothing Then
                Return CInt(res)
            End If
            Return -1
        Catch ex As Exception
            Call Welvovo.Core.LoggingManager.LogException(ex, "Profil.Insert : " + requete, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Builds the SET list with the Communs helpers but executes it on the instance's _bdd. Returns
    ''' what ExecuteRequete returns, or -1 after logging a failure.
    ''' </summary>
    Function Update() As Integer
        Dim requete As String = String.Empty
        requete = "UPDATE Profils"
        requete += " SET"
        ' For the Administrateur role only pr_groupeLDAP is rewritten, leaving audit fields,
        ' cancellation and permissions as stored. Other roles get every column, and each clause
        ' ends with a comma because the group clause always follows.
        If _role <> DorvoTor.eRole.Administrateur Then
            ' The modification date comes from the clock, not from the property, and the creation
            ' columns are never touched by an update.
            requete += " pr_dateModification = " + Communs.FormatDate(Now) + ","
            requete += " pr_utilisateurModification = " + Communs.DoubleLesQuotes(_utilisateurModification) + ","
            requete += " pr_annulation = " + Communs.RenvoiBoolean(_annulation) + ","
            requete += " pr_droitModifRapports = " + Communs.RenvoiBoolean(_droitModifRapports) + ","
            requete += " pr_droitModifProjets= " + Communs.RenvoiBoolean(_droitModifProjets) + ","
            requete += " pr_droitGestionClientsCollabo= " + Communs.RenvoiBoolean(_droitGestionClientsCollabo) + ","
            requete += " pr_droitSupprProjets= " + Communs.RenvoiBoolean(_droitSupprProjets) + ","
            requete += " pr_droitSupprRapports= " + Communs.RenvoiBoolean(_droitSupprRapports) + ","
            requete += " pr_droitAdmin= " + Communs.RenvoiBoolean(_droitAdmin) + ","
            requete += " pr_droitVoirTousLesClients= " + Communs.RenvoiBoolean(_droitVoirTousLesClients) + ","
        End If
        requete += " pr_groupeLDAP= " + Communs.DoubleLesQuotes(Me.GroupeLDAP)
        ' The row is matched on the enum's numeric value, so a role whose value is 3 gives WHERE
        ' pr_role = 3 and changes only that role's row.
        requete += " WHERE pr_role = " + CStr(_role)

        Try
            Return _bdd.ExecuteRequete(requete)
        Catch ex As Exception
            Call Welvovo.Core.LoggingManager.LogException(ex, "Profil.Update : " + requete, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    Public Function Delete() As Integer
        ' No query is sent for the Administrateur role, so that profile cannot be removed through
        ' this method.
        If _role <> DorvoTor.eRole.Administrateur Then
            ' Targets the single row of this role; the log entry on failure names only the method,
            ' not the query.
            Dim requete As String = "DELETE FROM Profils WHERE pr_role = " + CStr(_role)
            Try
                Return _bdd.ExecuteRequete(requete)
            Catch ex As Exception
                Call Welvovo.Core.LoggingManager.LogException(ex, "Profil.Delete", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
                Return -1
            End Try
        End If
    End Function

    ''' <summary>
    ''' Builds a SELECT on Profils from the optional filters and fills a table named Profils. On a
    ''' rejected search field, a False return from ExecuteSelect or an exception, it returns a new
    ''' DataSet with no tables.
    ''' </summary>
    Public Shared Function SelectProfil(Optional ByVal role As DorvoTor.eRole = DorvoTor.eRole.Inconnu, Optional ByVal annulation As Boolean = False, Optional ByVal champRecherche As String = Nothing,
                                        Optional ByVal strRecherche As String = Nothing, Optional ByVal bdd As GestionBD = Nothing) As DataSet
        Dim requete As String = String.Empty
        Dim ds As DataSet = Nothing

        Dim objBdd As GestionBD
        ' Same connection fallback as the constructor, needed here because the method is shared
        ' and has no instance Bdd.
        If bdd IsNot Nothing Then
            objBdd = bdd
        Else
            objBdd = DorvoTor.ObjGestionBDClient
        End If

        requete += "SELECT *"
        requete += " FROM Profils "
        ' Rows stored with role -1 are excluded. This clause also gives a base WHERE, so every
        ' optional filter below can be appended with AND.
        requete += " WHERE pr_role <> -1"
        ' Inconnu means any role; any other value restricts the result to that role's row.
        If role <> DorvoTor.eRole.Inconnu Then
            requete = requete & " AND pr_role = " + CStr(role)
        End If
        ' By default cancelled profiles are hidden, and a NULL pr_annulation counts as not
        ' cancelled. Passing True drops the filter and returns cancelled and active rows alike.
        If (annulation = False) Then
            requete = requete & " AND (pr_annulation = " + objBdd.RenvoiBoolean(False) + " OR pr_annulation" + objBdd.REQ_NULL + ")"
        End If
        ' The search applies only when both strings are non-empty, because VB compares Nothing to
        ' a string as an empty string. The text is wrapped in %, so strRecherche "adm" becomes the
        ' pattern %adm% and matches anywhere in the column.
        If (champRecherche <> Nothing) AndAlso (strRecherche <> Nothing) Then
            ' An unknown field stops the method here with an empty DataSet, so only whitelisted
            ' column names are concatenated into the query.
            If Not EstColonneProfil(champRecherche) Then
                Return New DataSet
            End If
            requete = requete & " AND " + champRecherche.Trim() + " LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%")
        End If

        Try
            ' A False return from ExecuteSelect is handled like an exception: the caller receives
            ' a new empty DataSet.
            If Not (objBdd.ExecuteSelect(requete, ds, "Profils")) Then
                ds = New DataSet
            End If
        Catch ex As Exception
            Call Welvovo.Core.LoggingManager.LogException(ex, "Profil.SelectProfil : " + requete, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            ds = New DataSet
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Runs SelectProfil with the same filters and converts each row into a Profil, returning them
    ''' in row order. Each object is built with the bdd used for the query, or the shared client
    ''' connection when bdd is Nothing.
    ''' </summary>
    Public Shared Function ListeProfils(Optional ByVal role As DorvoTor.eRole = DorvoTor.eRole.Inconnu, Optional ByVal annulation As Boolean = False,
                                        Optional ByVal champRecherche As String = Nothing,
                                        Optional ByVal strRecherche As String = Nothing, Optional ByVal bdd As GestionBD = Nothing) As ArrayList
        Dim listeProfil As New ArrayList
        Dim ds As DataSet
        Dim monProfil As Profil

        Try
            ds = SelectProfil(role, annulation, champRecherche, strRecherche, bdd)
            ' When SelectProfil returned an empty DataSet, Tables("Profils") is Nothing. The
            ' resulting exception lands in the Catch, which returns an empty list.
            For i As Integer = 0 To ds.Tables("Profils").Rows.Count - 1
                monProfil = New Profil(DorvoTor.eRole.Inconnu, Nothing, Nothing, Nothing, Nothing, False, bdd)
                ' NULL columns are skipped, so those fields keep the defaults that the constructor
                ' above gives: MinValue dates, role Inconnu and False flags.
                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_dateCreation")) Then
                    monProfil.DateCreation = Convert.ToDateTime(ds.Tables(0).Rows(i)("pr_dateCreation"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_dateModification")) Then
                    monProfil.DateModification = Convert.ToDateTime(ds.Tables(0).Rows(i)("pr_dateModification"))
                End If
                ' ToString turns a NULL into an empty string, which the setter then trims and caps
                ' at 20 characters.
                monProfil.UtilisateurCreation = ds.Tables(0).Rows(i)("pr_utilisateurCreation").ToString()
                monProfil.UtilisateurModification = ds.Tables(0).Rows(i)("pr_utilisateurModification").ToString()

                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_role")) Then
                    ' The stored value is cast straight to eRole; a NULL role is mapped to Inconnu
                    ' explicitly.
                    monProfil.Role = CType(ds.Tables(0).Rows(i)("pr_role"), DorvoTor.eRole)
                Else
                    monProfil.Role = DorvoTor.eRole.Inconnu
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_annulation")) Then
                    monProfil.Annulation = CBool(ds.Tables(0).Rows(i)("pr_annulation"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_droitModifRapports")) Then
                    monProfil.DroitModifRapports = CBool(ds.Tables(0).Rows(i)("pr_droitModifRapports"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_droitModifProjets")) Then
                    monProfil.DroitModifProjets = CBool(ds.Tables(0).Rows(i)("pr_droitModifProjets"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_droitGestionClientsCollabo")) Then
                    monProfil.DroitGestionClientsCollabo = CBool(ds.Tables(0).Rows(i)("pr_droitGestionClientsCollabo"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_droitSupprProjets")) Then
                    monProfil.DroitSupprProjets = CBool(ds.Tables(0).Rows(i)("pr_droitSupprProjets"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_droitSupprRapports")) Then
                    monProfil.DroitSupprRapports = CBool(ds.Tables(0).Rows(i)("pr_droitSupprRapports"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_droitAdmin")) Then
                    monProfil.DroitAdmin = CBool(ds.Tables(0).Rows(i)("pr_droitAdmin"))
                End If
                If Not IsDBNull(ds.Tables(0).Rows(i)("pr_droitVoirTousLesClients")) Then
                    monProfil.DroitVoirTousLesClients = CBool(ds.Tables(0).Rows(i)("pr_droitVoirTousLesClients"))
                End If

                ' Read through ToString, so a NULL group becomes an empty string and longer values
                ' are cut to 255 characters by the setter.
                monProfil.GroupeLDAP = ds.Tables(0).Rows(i)("pr_groupeLDAP").ToString()

                listeProfil.Add(monProfil)
            Next
            Return listeProfil
        Catch ex As Exception
            Call Welvovo.Core.LoggingManager.LogException(ex, "Profil.ListeProfils", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try
    End Function

    ''' <summary>
    ''' Returns one profile. Inconnu triggers the administrator case below, and any other role
    ''' yields the first matching active profile; an empty Profil comes back when nothing matches.
    ''' </summary>
    Public Shared Function renvoiProfil(ByVal role As DorvoTor.eRole) As Profil
        Try
            Dim listeProfil As ArrayList = ListeProfils(role)
            ' Cas de l'administrateur
            If role = DorvoTor.eRole.Inconnu Then
                ' With Inconnu, ListeProfils returns every active profile, and the entry is chosen
                ' by its role: the profile whose role equals RoleParDefaut, or an empty profile when
                ' none matches.
                Dim monProfil As Profil = Nothing
                For Each p As Profil In listeProfil
                    If p.Role = DorvoTor.UtilisateurCourant.RoleParDefaut Then
                        monProfil = p
                        Exit For
                    End If
                Next
                If monProfil Is Nothing Then
                    Return New Profil
                End If
                ' An Administrateur profile found this way is returned as is. Otherwise a new
                ' Inconnu profile is built with every permission False, keeping only
                ' DroitVoirTousLesClients from the row found.
                If monProfil.Role = DorvoTor.eRole.Administrateur Then
                    Return monProfil
                Else
                    Return New Profil(DorvoTor.eRole.Inconnu, Now, "", Now, "", False, Nothing, False, False, False, False, False, False, monProfil.DroitVoirTousLesClients, "")
                End If
            Else
                ' For a specific role the filter on pr_role leaves at most that role's rows, and
                ' the first is returned.
                If (listeProfil.Count > 0) Then
                    Return CType(listeProfil(0), Profil)
                End If
            End If
            Return New Profil
        Catch ex As Exception
            ' Any failure ends here and yields the empty profile.
            Call Welvovo.Core.LoggingManager.LogException(ex, "Profil.ListeProfils", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return New Profil
        End Try
    End Function
End Class
