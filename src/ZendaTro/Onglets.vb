Public Class Onglets
    Inherits Dordabex.EcranDordabexClient
    ''' <summary>
    ''' Filled only by ObtenirListeEcrans, one entry per ObjGraphiquesScenario row, in ogs_ordre
    ''' order.
    ''' </summary>
    Private _ListeEcrans As ArrayList
#Region "Accesseurs"
    Public Property ListeEcrans As ArrayList
        Get
            Return _ListeEcrans
        End Get
        Set(ByVal Value As ArrayList)
            _ListeEcrans = Value
        End Set
    End Property
#End Region


    Public Sub New()
        MyBase.New
        ' Created here so that ObtenirListeEcrans can add to it at once; that method never clears
        ' it, so each further call appends the same screens again.
        _ListeEcrans = New ArrayList
    End Sub
    ''' <summary>
    ''' Returns False when the select fails or anything throws; screens added before an exception
    ''' stay in the list.
    ''' </summary>
    Public Function ObtenirListeEcrans() As Boolean
        Dim myDs As System.Data.DataSet = Nothing

        Dim rq As String
        Dim objLigne As DataRow

        Try
            ' The LEFT JOIN keeps a screen row even when no Scenarii row has a matching sc_code.
            rq = "SELECT *  FROM ObjGraphiquesScenario LEFT JOIN Scenarii ON Scenarii.sc_code = ObjGraphiquesScenario.ogs_codeEcran WHERE"
            rq = rq & " ObjGraphiquesScenario.ogs_codeOnglet = " & Communs.DoubleLesQuotes(Me.Code) & " AND ObjGraphiquesScenario.ogs_codeOngletScenario = " & Communs.DoubleLesQuotes(Me.CodeScenario) & " ORDER BY ogs_ordre"

            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(rq, myDs, "ListeEcransOnglets") Then
                For Each objLigne In myDs.Tables("ListeEcransOnglets").Rows
                    ' Only the first scenario of each lookup is kept, fetched by the row's screen
                    ' code as a tab screen.
                    _ListeEcrans.Add(Scenario.ListeScenario(objLigne("ogs_codeEcran"), Scenario.eTypeScenario.SolEcranOnglets)(0))
                Next
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Onglets.ObtenirListeEcrans", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function
End Class
