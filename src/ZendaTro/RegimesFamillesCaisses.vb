Imports ZendaTro.Welvovo.Core

''' <summary>
''' Défini les caractéristiques d'un RegimesFamillesCaisses
''' </summary>
Public Class RegimesFamillesCaisses

#Region "Propriétés private"
    ''' <summary>
    ''' Backing fields for one RegimesFamillesCaisses row; _code holds the integer rf_code key and
    ''' is -1 when the object is built with the default constructor.
    ''' </summary>
    Private _code As Integer
    Private _libelle As String
    Private _monRegime As Regimes
#End Region

#Region "Propriétés Public"
    Public Property Code() As Integer
        Get
            Return Me._code
        End Get
        Set(ByVal value As Integer)
            Me._code = value
        End Set
    End Property

    Public Property Libelle() As String
        Get
            Return Me._libelle
        End Get
        Set(ByVal value As String)
            ' Labels longer than 250 characters are cut to 250; the value must not be Nothing
            ' because its Length is read.
            If value.Length > 250 Then
                Me._libelle = value.Substring(0, 250)
            Else
                Me._libelle = value
            End If
        End Set
    End Property

    Public Property MonRegime() As Regimes
        Get
            Return Me._monRegime
        End Get
        Set(ByVal value As Regimes)
            Me._monRegime = value
        End Set
    End Property
#End Region

#Region "Fonctions et subs"

    ''' <summary>
    ''' Constructeur
    ''' </summary>
    ''' <param name="monCode"></param>
    ''' <param name="monLibelle"></param>
    ''' <param name="leRegime"></param>
    Public Sub New(Optional ByVal monCode As Integer = -1, Optional ByVal monLibelle As String = "", Optional ByVal leRegime As Regimes = Nothing)
        ' With no arguments the object gets code -1, an empty label and no scheme; Insert and
        ' Update then return -2 until MonRegime is set.
        Me._code = monCode
        Me._libelle = monLibelle
        Me._monRegime = leRegime
    End Sub

    ''' <summary>
    ''' INSERT d'un RegimesFamillesCaisses
    ''' </summary>
    ''' <returns>NumberOfRowsAffected ou -1 ou -2 si erreur </returns>
    Public Function InsertRegimesFamillesCaisses() As Integer
        Dim requete As String

        Try

            'Vérifie que le régime existe
            If Not Me.MonRegime Is Nothing AndAlso Not String.IsNullOrEmpty(Me.MonRegime.Code) Then
                ' The scheme must be set, have a non-empty code and be found by
                ' Regimes.ListeRegimes; if any check fails, -2 is returned and nothing is written.
                If Regimes.ListeRegimes(Me.MonRegime.Code, Nothing, Nothing, False).Count > 0 Then
                    ' rf_code is not in the column list, so the object's Code is not stored by
                    ' this insert.
                    requete = "INSERT INTO RegimesFamillesCaisses("

                    requete &= "rf_libelle"
                    requete &= ", rf_Regime"

                    requete &= ") VALUES ("
                    requete &= VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._libelle)
                    requete &= ", " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._monRegime.Code)

                    requete &= ")"

                    ' Returns what ExecuteRequete returns; exceptions are logged and turned into
                    ' -1.
                    Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
                Else
                    Return -2
                End If
            End If

            Return -2
        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesFamillesCaisses.InsertRegimesFamillesCaisses", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' DELETE d'un RegimesFamillesCaisses
    ''' </summary>
    ''' <returns>NumberOfRowsAffected ou -1 si erreur</returns>
    Public Function DeleteRegimesFamillesCaisses() As Integer
        Dim requete As String

        Try
            requete = "DELETE FROM RegimesFamillesCaisses "
            ' The integer code is appended directly, so Code must hold the stored rf_code; with
            ' the default -1 the statement targets rf_code = -1.
            requete &= " WHERE rf_code = " & Me._code
            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)

        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesFamillesCaisses.DeleteRegimesFamillesCaisses", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' UPDATE d'un RegimesFamillesCaisses
    ''' </summary>
    ''' <returns>NumberOfRowsAffected ou -1 ou -2 si erreur </returns>
    Public Function UpdateRegimesFamillesCaisses() As Integer
        Dim requete As String

        Try
            'Vérifie que le régime existe
            If Not Me.MonRegime Is Nothing AndAlso Not String.IsNullOrEmpty(Me.MonRegime.Code) Then
                ' Same scheme checks as the insert; when they pass, both the label and the scheme
                ' of the row with this Code are rewritten.
                If Regimes.ListeRegimes(Me.MonRegime.Code, Nothing, Nothing, False).Count > 0 Then
                    requete = "UPDATE RegimesFamillesCaisses"
                    requete &= " SET"
                    requete &= " rf_libelle = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._libelle) & ", "
                    requete &= " rf_regime = " & VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(Me._monRegime.Code)
                    requete &= " WHERE rf_code = " & Me._code
                    Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
                Else
                    Return -2
                End If
            End If
            Return -2
        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesFamillesCaisses.UpdateRegimesFamillesCaisses", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Rempli une liste de RegimesFamillesCaisses par rapport à un motif
    ''' </summary>
    ''' <param name="monCode">Code</param>
    ''' <returns>Dataset</returns>
    Public Shared Function SelectRegimesFamillesCaisses(Optional ByVal monCode As Integer = -1, Optional ByVal monLibelle As String = "", Optional ByVal monCodeRegime As String = "") As DataSet
        ' Each filter is optional: a code of 0 or less and empty or Nothing strings are left out,
        ' so no arguments list every family.
        Dim requete As String = String.Empty
        Dim ds As DataSet = Nothing

        requete &= "SELECT *"
        ' The fixed first condition lets every optional filter start with AND.
        requete &= " FROM RegimesFamillesCaisses WHERE rf_code > -1"
        If monCode > 0 Then
            requete &= " AND rf_code = " & monCode
        End If
        If Not String.IsNullOrEmpty(monLibelle) Then
            ' Unlike the fund search, no % is added here, so the label must match as given unless
            ' the caller puts wildcards in monLibelle, e.g. "%Agri%".
            requete &= " AND rf_libelle LIKE " & Communs.DoubleLesQuotes(monLibelle)
        End If
        If Not String.IsNullOrEmpty(monCodeRegime) Then
            requete &= " AND rf_regime = " & Communs.DoubleLesQuotes(monCodeRegime)
        End If

        requete &= " ORDER BY rf_libelle;"
        Try
            ' Failure and exceptions both yield an empty DataSet without tables; on an exception
            ' the SQL text is logged.
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, ds, "RegimesFamillesCaisses", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesFamillesCaisses.SelectRegimesFamillesCaisses : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    ''' Rempli une liste de RegimesFamillesCaisses par rapport à un motif
    ''' </summary>
    ''' <param name="monCode">Code</param>
    ''' <returns>ArrayList</returns>
    Public Shared Function ListeRegimesFamillesCaisses(Optional ByVal monCode As Integer = -1, Optional ByVal monLibelle As String = "", Optional ByVal monCodeRegime As String = "") As ArrayList
        Dim maliste As New ArrayList
        Dim ds As DataSet
        Dim CurrentRegimesFamillesCaisses As RegimesFamillesCaisses

        Try
            ds = SelectRegimesFamillesCaisses(monCode, monLibelle, monCodeRegime)

            ' If the select failed, the table lookup by name throws and an empty ArrayList is
            ' returned; rows that cannot be mapped are added as Nothing.
            For i As Integer = 0 To ds.Tables("RegimesFamillesCaisses").Rows.Count - 1
                CurrentRegimesFamillesCaisses = New RegimesFamillesCaisses()
                CurrentRegimesFamillesCaisses = RegimesFamillesCaisses.RetourneRegimesFamillesCaisses(ds.Tables(0).Rows(i))
                maliste.Add(CurrentRegimesFamillesCaisses)
            Next
            Return maliste
        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesFamillesCaisses.ListeRegimesFamillesCaisses", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try
    End Function

    ''' <summary>
    ''' Retourne un RegimesFamillesCaisses à partir d'une datarow
    ''' </summary>
    ''' <param name="marow">DataRow</param>
    ''' <returns>RegimesFamillesCaisses</returns>
    Public Shared Function RetourneRegimesFamillesCaisses(ByVal marow As DataRow) As RegimesFamillesCaisses
        Dim rfc As New RegimesFamillesCaisses()

        Try
            ' A NULL or non-numeric rf_code makes the row unusable, so Nothing is returned before
            ' any other column is read.
            If Not IsDBNull(marow.Item("rf_code")) AndAlso IsNumeric(marow.Item("rf_code")) Then
                rfc.Code = marow.Item("rf_code")
            Else
                Return Nothing
            End If
            If Not IsDBNull(marow.Item("rf_Libelle")) Then
                rfc.Libelle = marow.Item("rf_Libelle")
            End If
            ' The scheme is resolved by code through Regimes.ListeRegimes and the first match is
            ' kept; MonRegime stays Nothing when no scheme is found.
            If Not IsDBNull(marow.Item("rf_Regime")) Then
                Dim lstRegime As ArrayList = Regimes.ListeRegimes(CStr(marow.Item("rf_Regime")), Nothing, Nothing, False)
                If lstRegime.Count > 0 Then
                    rfc.MonRegime = lstRegime.Item(0)
                End If
            End If

            Return rfc
        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesFamillesCaisses.RetourneRegimesFamillesCaisses", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

#End Region

End Class
