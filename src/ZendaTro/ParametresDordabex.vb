Imports ZendaTro.Welvovo.Core

''' <summary>
''' Holds the version text of row ps_code 1 in ParametresDordabex, read and written through the
''' shared VariablesConstantesOnyx.ObjGestionBD.
''' </summary>
Public Class ParametresDordabex
    Private _versionWelvovo As String
    Private _code As Integer

    Private _bdd As GestionBD

    Public Property VersionWelvovo As String
        Get
            Return Me._versionWelvovo
        End Get
        Set(value As String)
            ' Trims, then caps at 150 characters; Nothing is stored as String.Empty, and "  3.2  "
            ' is kept as "3.2".
            If value Is Nothing Then
                Me._versionWelvovo = String.Empty
            Else
                If value.Trim().Length <= 150 Then Me._versionWelvovo = value.Trim() Else Me._versionWelvovo = value.Trim().Substring(0, 150)
            End If
        End Set
    End Property

    Public Property Code As Integer
        Get
            Return _code
        End Get
        Set(value As Integer)
            _code = value
        End Set
    End Property


    ''' <summary>
    ''' Keeps the given manager, defaulting to VariablesConstantesOnyx.ObjGestionBD.
    ''' </summary>
    Public Sub New(Optional bdd As GestionBD = Nothing)
        If Not bdd Is Nothing Then
            Me._bdd = bdd
        Else
            Me._bdd = VariablesConstantesOnyx.ObjGestionBD
        End If
    End Sub

    ''' <summary>
    ''' Only ps_versionWelvovo is updated and only in row ps_code 1; Code plays no part here.
    ''' An exception is logged with the statement and becomes -1.
    ''' </summary>
    Public Function UpdateParametresDordabex() As Integer

        Dim Requete As String = "UPDATE ParametresDordabex SET "
        Requete &= " ps_versionWelvovo = " & Communs.DoubleLesQuotes(Me._versionWelvovo)
        Requete &= " WHERE ps_code = 1"
        Try
            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(Requete, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresDordabex.update --> " & Requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' An empty DataSet with no tables comes back when ExecuteSelect returns False or throws.
    ''' </summary>
    Public Shared Function SelectParametresDordabex() As DataSet
        Dim str As String = String.Empty
        Dim ds As DataSet = Nothing

        Try
            str &= " SELECT *"
            str &= " FROM ParametresDordabex WHERE ps_code = 1"

            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(str, ds, "ParametresDordabex", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresDordabex.select --> " & str, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    Public Shared Function ListeParametresDordabex() As ParametresDordabex
        Try
            Dim rs As DataSet = SelectParametresDordabex()
            ' A missing table or an empty row set makes this block throw, so the caller receives a
            ' fresh instance with Code 0 and a Nothing version.
            Dim iCount As Integer = rs.Tables("ParametresDordabex").Rows.Count
            Dim ParametresDordabex As New ParametresDordabex()
            Dim j As Integer = 0

            ParametresDordabex.Code = CInt(rs.Tables(0).Rows(j)("ps_code"))
            ' A DBNull version becomes String.Empty through ToString before the setter trims it.
            ParametresDordabex.VersionWelvovo = rs.Tables(0).Rows(0)("ps_versionWelvovo").ToString()

            Return ParametresDordabex
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresDordabex.ListeParametresDordabex", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ParametresDordabex()
        End Try
    End Function

    ''' <summary>
    ''' Stores the loaded or default settings in DorvoTor.objParametresDordabex.
    ''' </summary>
    Public Shared Sub ChargeParametresDordabex()
        DorvoTor.objParametresDordabex = ListeParametresDordabex()
    End Sub


End Class
