Imports ZendaTro.Welvovo.Core

''' <summary>
''' Définit les caractéristiques d'un RegimesCaisses
''' </summary>
Public Class RegimesCaisses

#Region "Propriétés  Privé"
    ''' <summary>
    ''' Backing fields for one row of the RegimesCaisses table; the string setters below cut each
    ''' value to its column width, so these fields never hold longer text when set through the
    ''' properties.
    ''' </summary>
    Private _code As String
    ''' <summary>
    ''' Scheme the fund belongs to; only its Code is written to rc_regime on insert, and a full
    ''' Regimes object is looked up again when a row is read.
    ''' </summary>
    Private _Regime As Regimes
    Private _nom As String
    Private _adresse1 As String
    Private _adresse2 As String
    Private _adresse3 As String
    Private _codePostal As String
    Private _ville As String
    Private _telephone As String
    Private _fax As String
    ''' <summary>
    ''' Fund family number; any value of 0 or below is written as NULL in rc_codeFamille, and a NULL
    ''' or non-numeric column reads back as 0.
    ''' </summary>
    Private _codeFamille As Integer
#End Region

#Region "Propriétés Publique"
    Public Property Code() As String
        Get
            Return Me._code
        End Get
        Set(ByVal value As String)
            ' Longer codes are cut rather than rejected, e.g. a 12-character "ABCDEFGHIJKL" is
            ' kept as "ABCDEFGHIJ"; the value must not be Nothing, since its Length is read first.
            If value.Length > 10 Then
                Me._code = value.Substring(0, 10)
            Else
                Me._code = value
            End If
        End Set
    End Property

    Public Property Regime() As Regimes
        Get
            Return Me._Regime
        End Get
        Set(ByVal value As Regimes)
            Me._Regime = value
        End Set
    End Property

    Public Property Nom() As String
        Get
            Return Me._nom
        End Get
        Set(ByVal value As String)
            ' Same cut-to-width rule as Code, here at 250 characters; the other text setters
            ' follow it with their own limits (8 for the postal code, 20 for phone and fax).
            If value.Length > 250 Then
                Me._nom = value.Substring(0, 250)
            Else
                Me._nom = value
            End If
        End Set
    End Property

    Public Property Adresse1() As String
        Get
            Return Me._adresse1
        End Get
        Set(ByVal value As String)
            If value.Length > 250 Then
                Me._adresse1 = value.Substring(0, 250)
            Else
                Me._adresse1 = value
            End If
        End Set
    End Property

    Public Property Adresse2() As String
        Get
            Return Me._adresse2
        End Get
        Set(ByVal value As String)
            If value.Length > 250 Then
                Me._adresse2 = value.Substring(0, 250)
            Else
                Me._adresse2 = value
            End If
        End Set
    End Property

    Public Property Adresse3() As String
        Get
            Return Me._adresse3
        End Get
        Set(ByVal value As String)
            If value.Length > 250 Then
                Me._adresse3 = value.Substring(0, 250)
            Else
                Me._adresse3 = value
            End If
        End Set
    End Property

    Public Property CodePostal() As String
        Get
            Return Me._codePostal
        End Get
        Set(ByVal value As String)
            If value.Length > 8 Then
                Me._codePostal = value.Substring(0, 8)
            Else
                Me._codePostal = value
            End If
        End Set
    End Property

    Public Property Ville() As String
        Get
            Return Me._ville
        End Get
        Set(ByVal value As String)
            If value.Length > 250 Then
                Me._ville = value.Substring(0, 250)
            Else
                Me._ville = value
            End If
        End Set
    End Property

    Public Property Telephone() As String
        Get
            Return Me._telephone
        End Get
        Set(ByVal value As String)
            If value.Length > 20 Then
                Me._telephone = value.Substring(0, 20)
            Else
                Me._telephone = value
            End If
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return Me._fax
        End Get
        Set(ByVal value As String)
            If value.Length > 20 Then
                Me._fax = value.Substring(0, 20)
            Else
                Me._fax = value
            End If
        End Set
    End Property

    Public Property CodeFamille() As Integer
        Get
            Return Me._codeFamille
        End Get
        Set(ByVal value As Integer)
            Me._codeFamille = value
        End Set
    End Property
#End Region

#Region "Fonctions et sub"

    ''' <summary>
    ''' INSERT d'un regimesCaisses
    ''' </summary>
    ''' <returns>NumberOfRowsAffected ou -1 si erreur</returns>
    Public Function InsertRegimesCaisses() As Integer
        Dim requete As String

        Try
            'Vérifi qu'il exist pas déja 
            Dim MonDs As DataSet
            ' Looks up an existing row with the same code first; a match returns -2, so callers
            ' can tell a duplicate apart from an error (-1) or a row count.
            MonDs = SelectRegimesCaisses(Me._code)
            If Not MonDs Is Nothing AndAlso MonDs.Tables(0).Rows.Count > 0 Then
                Return -2
            End If
            requete = "INSERT INTO RegimesCaisses("
            requete &= " rc_code"
            requete &= ", rc_regime"
            requete &= ", rc_nom"
            requete &= ", rc_adresse1"
            requete &= ", rc_adresse2"
            requete &= ", rc_adresse3"
            requete &= ", rc_codepostal"
            requete &= ", rc_ville"
            requete &= ", rc_telephone"
            requete &= ", rc_fax"
            requete &= ", rc_codeFamille"
            requete &= ") VALUES ("
            ' Values are appended in the same order as the column list above, each passed through
            ' DoubleLesQuotes; Regime must be set, since reading Code on a Nothing Regime throws
            ' and the Catch returns -1.
            requete &= VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._code)
            requete &= ", " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._Regime.Code)
            requete &= ", " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._nom)
            requete &= ", " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._adresse1)
            requete &= ", " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._adresse2)
            requete &= ", " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._adresse3)
            requete &= ", " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._codePostal)
            requete &= ", " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._ville)
            requete &= ", " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._telephone)
            requete &= ", " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._fax)
            ' A family code of 0 or less means no family, so NULL is stored instead of the number;
            ' e.g. CodeFamille = 0 gives ", NULL" and CodeFamille = 3 gives ", 3".
            If Me._codeFamille > 0 Then
                requete &= ", " & Me._codeFamille
            Else
                requete &= ", NULL"
            End If

            requete &= ")"

            ' Returns whatever ExecuteRequete returns, which the summary describes as the number
            ' of affected rows.
            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)

        Catch ex As Exception
            ' Errors are only logged (Log_Seul) and turned into -1, so the caller must check the
            ' return value.
            LoggingManager.LogException(ex, "RegimesCaisses.InsertRegimesCaisses", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' DELETE d'un regimesCaisses
    ''' </summary>
    ''' <returns>NumberOfRowsAffected ou -1 si erreur</returns>
    Public Function DeleteRegimesCaisses() As Integer
        Dim requete As String

        Try
            ' Deletes by code alone; the other fields of the object are ignored, so only Code
            ' needs to be set before calling.
            requete = "DELETE FROM RegimesCaisses "
            requete &= " WHERE rc_code = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._code)
            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)

        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesCaisses.DeleteRegimesCaisses", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' UPDATE d'un regimesCaisses
    ''' </summary>
    ''' <returns>NumberOfRowsAffected ou -1 si erreur</returns>
    Public Function UpdateRegimesCaisses() As Integer
        Dim requete As String

        Try
            ' rc_code is the key in the WHERE clause and rc_regime is not in the SET list, so this
            ' update cannot change a fund's code or its scheme.
            requete = "UPDATE RegimesCaisses"
            requete &= " SET"
            requete &= " rc_nom = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._nom)
            requete &= ", rc_adresse1 = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._adresse1)
            requete &= ", rc_adresse2 = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._adresse2)
            requete &= ", rc_adresse3 = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._adresse3)
            requete &= ", rc_codePostal = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._codePostal)
            requete &= ", rc_ville = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._ville)
            requete &= ", rc_telephone = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._telephone)
            requete &= ", rc_fax = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._fax)
            ' Same rule as the insert: a family code of 0 or less clears the family by writing
            ' NULL.
            If Me._codeFamille > 0 Then
                requete &= ", rc_codeFamille = " & Me._codeFamille
            Else
                requete &= ", rc_codeFamille = NULL"
            End If

            requete &= " WHERE rc_code = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._code)

            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)

        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesCaisses.UpdateRegimesCaisses", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Rempli une liste de RegimesCaisses par rapport à un motif
    ''' </summary>
    ''' <param name="monCode">Code</param>
    ''' <returns>Dataset</returns>
    Public Shared Function SelectRegimesCaisses(Optional ByVal monCode As String = "", Optional ByVal moncodeRegime As String = "", Optional ByVal monnom As String = "", Optional ByVal monCodeFamille As Integer = -1) As DataSet
        ' Every filter is optional; an empty or Nothing string, or a family code of 0 or less,
        ' leaves that filter out, so a call with no arguments lists all rows.
        Dim requete As String = String.Empty
        Dim ds As DataSet = Nothing

        requete &= "SELECT *"
        ' The fixed first condition gives the query a WHERE clause, so each optional filter can
        ' simply be appended with AND.
        requete &= " FROM RegimesCaisses WHERE rc_code <> " & Communs.DoubleLesQuotes("")
        If Not String.IsNullOrEmpty(monCode) Then
            requete &= " AND rc_code = " & Communs.DoubleLesQuotes(monCode)
        End If
        If Not String.IsNullOrEmpty(monnom) Then
            ' The name is wrapped in % so it matches anywhere in rc_nom, e.g. "mut" becomes
            ' "%mut%".
            requete &= " AND rc_nom LIKE " & Communs.DoubleLesQuotes("%" & monnom & "%")
        End If
        If Not String.IsNullOrEmpty(moncodeRegime) Then
            requete &= " AND rc_regime = " & Communs.DoubleLesQuotes(moncodeRegime)
        End If
        If monCodeFamille > 0 Then
            requete &= " AND rc_codeFamille = " & monCodeFamille
        End If
        requete &= " ORDER BY rc_nom;"
        Try
            ' When ExecuteSelect reports failure or throws, a new empty DataSet with no tables is
            ' returned instead of Nothing; on an exception the SQL text goes into the log entry.
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, ds, "RegimesCaisses", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesCaisses.SelectRegimesCaisses : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    ''' Rempli une liste de RegimesCaisses par rapport à un motif
    ''' </summary>
    ''' <param name="monCode">Code</param>
    ''' <returns>ArrayList</returns>
    Public Shared Function ListeRegimesCaisses(Optional ByVal monCode As String = "", Optional ByVal moncodeRegime As String = "", Optional ByVal monnom As String = "") As ArrayList
        Dim maliste As New ArrayList
        Dim ds As DataSet
        Dim CurrentRegimesCaisses As RegimesCaisses

        Try
            ' The family filter is not passed on, so this list is never narrowed by family code.
            ds = SelectRegimesCaisses(monCode, moncodeRegime, monnom)

            ' The table is read by the name given to ExecuteSelect; if the select returned an
            ' empty DataSet, this lookup throws and the Catch returns an empty ArrayList.
            For i As Integer = 0 To ds.Tables("RegimesCaisses").Rows.Count - 1
                CurrentRegimesCaisses = New RegimesCaisses
                ' RetourneRegimesCaisses can return Nothing for a row without a code or on a read
                ' error, and such Nothing entries are still added to the list.
                CurrentRegimesCaisses = RegimesCaisses.RetourneRegimesCaisses(ds.Tables(0).Rows(i))
                maliste.Add(CurrentRegimesCaisses)
            Next
            Return maliste
        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesCaisses.ListeRegimesCaisses", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try
    End Function

    ''' <summary>
    ''' Retourne un regimesCaisses à partir d'une datarow
    ''' </summary>
    ''' <param name="marow">DataRow</param>
    ''' <returns>RegimesCaisses</returns>
    Public Shared Function RetourneRegimesCaisses(ByVal marow As DataRow) As RegimesCaisses
        ' Values are copied through the property setters, so the width limits apply to database
        ' values too; a missing column throws and the method returns Nothing after logging.
        Dim rc As New RegimesCaisses

        Try
            ' A row with a NULL code is not a usable fund, so Nothing is returned at once and no
            ' other column is read.
            If Not IsDBNull(marow.Item("rc_code")) Then
                rc.Code = marow.Item("rc_code")
            Else
                Return Nothing
            End If
            If Not IsDBNull(marow.Item("rc_nom")) Then
                rc.Nom = marow.Item("rc_nom")
            End If
            If Not IsDBNull(marow.Item("rc_adresse1")) Then
                rc.Adresse1 = marow.Item("rc_adresse1")
            End If
            If Not IsDBNull(marow.Item("rc_adresse2")) Then
                rc.Adresse2 = marow.Item("rc_adresse2")
            End If
            If Not IsDBNull(marow.Item("rc_adresse3")) Then
                rc.Adresse3 = marow.Item("rc_adresse3")
            End If
            If Not IsDBNull(marow.Item("rc_codepostal")) Then
                rc.CodePostal = marow.Item("rc_codepostal")
            End If
            If Not IsDBNull(marow.Item("rc_ville")) Then
                rc.Ville = marow.Item("rc_ville")
            End If
            If Not IsDBNull(marow.Item("rc_telephone")) Then
                rc.Telephone = marow.Item("rc_telephone")
            End If
            If Not IsDBNull(marow.Item("rc_fax")) Then
                rc.Fax = marow.Item("rc_fax")
            End If
            ' NULL or non-numeric family values become 0, the same value that Insert and Update
            ' turn back into NULL.
            If Not IsDBNull(marow.Item("rc_codeFamille")) AndAlso IsNumeric(marow.Item("rc_codeFamille")) Then
                rc.CodeFamille = marow.Item("rc_codeFamille")
            Else
                rc.CodeFamille = 0
            End If
            ' The scheme code is resolved with Regimes.ListeRegimes and the first match is kept;
            ' when nothing matches, Regime stays Nothing. Each row read this way costs one extra
            ' query.
            If Not IsDBNull(marow.Item("rc_regime")) AndAlso Not String.IsNullOrEmpty(marow.Item("rc_regime")) Then
                Dim lstRegime As ArrayList = Regimes.ListeRegimes(CStr(marow.Item("rc_regime")), Nothing, Nothing, False)
                If lstRegime.Count > 0 Then
                    rc.Regime = lstRegime.Item(0)
                End If
            End If

            Return rc
        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesCaisses.RetourneRegimesCaisses", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function
#End Region

End Class
