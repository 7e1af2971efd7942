''' <summary>
''' Holds one parent-to-child rubric link of a formula as plain get/set properties over private
''' fields. The shared methods below write a whole list of these links in one statement and read
''' them back for one formula code.
''' </summary>
Public Class DonneesRubriqueListe

    Private _CodeParent As Integer
    Private _CodeEnfant As Integer
    Private _Ordre As Integer
    Private _Visio As String
    Private _CodeFormule As Integer

    Public Sub New()

    End Sub

#Region "Propriétés"
    ''' <summary>
    ''' Code de la rubrique parente
    ''' </summary>
    Public Property CodeParent As Integer
        Set(value As Integer)
            _CodeParent = value
        End Set
        Get
            Return _CodeParent
        End Get
    End Property
    ''' <summary>
    ''' Code de la rubrique enfant
    ''' </summary>
    Public Property CodeEnfant As Integer
        Set(value As Integer)
            _CodeEnfant = value
        End Set
        Get
            Return _CodeEnfant
        End Get
    End Property
    ''' <summary>
    ''' Ordre de l'enfant dans la liste des enfant de la rubrique parente
    ''' </summary>
    Public Property Ordre As Integer
        Set(value As Integer)
            _Ordre = value
        End Set
        Get
            Return _Ordre
        End Get
    End Property
    ''' <summary>
    ''' Libellé de vision de rubrique enfant quand celle ci est une liste
    ''' </summary>
    Public Property Visio As String
        Set(value As String)
            _Visio = value
        End Set
        Get
            Return _Visio
        End Get
    End Property
    ''' <summary>
    ''' Code de la formule rattachée
    ''' </summary>
    Public Property CodeFormule As Integer
        Set(value As Integer)
            _CodeFormule = value
        End Set
        Get
            Return _CodeFormule
        End Get
    End Property
#End Region


#Region "Méthodes partagées"
    ''' <summary>
    ''' Insère la liste dans la table DonnéesRubriqueListe
    ''' </summary>
    Public Shared Function InsertListe(listeDrl As List(Of DonneesRubriqueListe)) As Boolean
        Dim Requete As New System.Text.StringBuilder
        Try
            ' A null or empty list counts as success and sends nothing to the database, so callers
            ' can pass an empty list without a special case.
            If listeDrl Is Nothing OrElse listeDrl.Count = 0 Then Return True
            Requete.AppendLine("INSERT INTO DonneesRubriqueListe(drl_codedruparent,drl_codedruenfant,drl_ordre,drl_visio,drl_codeFormule)")
            Requete.AppendLine(" VALUES ")
            For Each drl As DonneesRubriqueListe In listeDrl
                ' Each link becomes one tuple followed by a comma, in the column order of the
                ' INSERT line. Visio goes through DoubleLesQuotes, while the integer fields are
                ' formatted as they are.
                Requete.AppendFormat("({0},{1},{2},{3},{4}),", drl.CodeParent, drl.CodeEnfant, drl.Ordre, VariablesConstantesOnyx.ObjGestionBD.DoubleLesQuotes(drl.Visio), drl.CodeFormule)
            Next
            ' ToString(0, Length - 1) drops the comma left after the last tuple: two links produce
            ' "(…),(…),", and the statement ends at the second closing parenthesis. Any result of
            ' zero or more from ExecuteRequete counts as success.
            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(Requete.ToString(0, Requete.Length - 1), "DonneesRubriqueListe non mises à jour", 30, True) >= 0
        Catch ex As Exception
            ' On any exception the full statement text is logged and False is returned, so the
            ' exception does not reach the caller.
            Welvovo.Core.LoggingManager.LogException(ex, "DonneesRubriqueListe.InsertListe : " & Requete.ToString(), Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Méthode qui retourne la liste des DonneesRubriqueListe d'une formule
    ''' </summary>
    ''' <returns>Liste de DonneesRubriqueListe triée par rubrique parente</returns>
    Public Shared Function ObtenirListe(ByVal CodeFormule As Integer) As List(Of DonneesRubriqueListe)

        Dim Requete As New System.Text.StringBuilder
        Dim griData As DataSet = Nothing
        Dim DonneesRubriqueListe As DonneesRubriqueListe

        Requete.Append("SELECT *")
        Requete.Append(" FROM DonneesRubriqueListe")
        Requete.AppendFormat(" WHERE drl_codeFormule = {0}", CodeFormule)
        Requete.Append(" ORDER BY drl_codedruparent ASC")
        Try
            ' ExecuteSelect fills griData. A False result gives Nothing rather than an empty list,
            ' so callers can tell a failed read from a formula with no links.
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(Requete.ToString(), griData, "DonneesRubriqueListe", "", 30) Then
                'Parcours de résultats
                Dim Retour As New List(Of DonneesRubriqueListe)
                Dim i As Integer
                ' The loop bound uses the table named DonneesRubriqueListe while the fields come
                ' from Tables(0), so both must be the same single table.
                For i = 0 To griData.Tables("DonneesRubriqueListe").Rows.Count - 1
                    DonneesRubriqueListe = New DonneesRubriqueListe
                    DonneesRubriqueListe.CodeParent = CInt(griData.Tables(0).Rows(i)("drl_codedruparent"))
                    DonneesRubriqueListe.CodeEnfant = CInt(griData.Tables(0).Rows(i)("drl_codedruenfant"))
                    DonneesRubriqueListe.CodeFormule = CInt(griData.Tables(0).Rows(i)("drl_codeFormule"))
                    ' drl_ordre and drl_visio may be NULL; such rows keep Ordre at 0 and Visio at
                    ' Nothing. The three code columns are converted without a null check.
                    If Not IsDBNull(griData.Tables(0).Rows(i)("drl_ordre")) Then
                        DonneesRubriqueListe.Ordre = CInt(griData.Tables(0).Rows(i)("drl_ordre").ToString())
                    End If
                    If Not IsDBNull(griData.Tables(0).Rows(i)("drl_visio")) Then
                        DonneesRubriqueListe.Visio = griData.Tables(0).Rows(i)("drl_visio").ToString()
                    End If
                    Retour.Add(DonneesRubriqueListe)
                Next
                ' Rows are sorted by parent code only, so callers that need the children of one
                ' parent in sequence must sort them on Ordre.
                Return Retour
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Exceptions are logged with the query text and also yield Nothing.
            Welvovo.Core.LoggingManager.LogException(ex, "DonneesRubriqueListe.ObtenirListe : " & Requete.ToString, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try

    End Function
#End Region
End Class
