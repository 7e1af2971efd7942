Imports ZendaTro.Welvovo.Core

''' <summary>
''' Holds the version text stored in row pod_code 1 of ParametresOutilsDocs; unlike the other
''' settings classes it reads and writes through DorvoTor.ObjGestionBDDocs.
''' </summary>
Public Class ParametresOutilsDocs
    Private _versionWelvovo As String
    Private _code As Integer

    Private _bdd As GestionBD

    Public Property VersionWelvovo As String
        Get
            Return Me._versionWelvovo
        End Get
        Set(value As String)
            ' Nothing becomes String.Empty; other values are trimmed and then cut to their first
            ' 150 characters, so a 160-character value keeps characters 1 to 150.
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
    ''' Keeps the supplied manager or falls back to VariablesConstantesOnyx.ObjGestionBD.
    ''' </summary>
    Public Sub New(Optional bdd As GestionBD = Nothing)
        If Not bdd Is Nothing Then
            Me._bdd = bdd
        Else
            Me._bdd = VariablesConstantesOnyx.ObjGestionBD
        End If
    End Sub

    ''' <summary>
    ''' Writes only the version column, always to row pod_code 1 whatever Code holds; returns
    ''' ExecuteRequete's result, or -1 after logging the statement on an exception.
    ''' </summary>
    Public Function UpdateParametresOutilsDocs() As Integer

        Dim Requete As String = "UPDATE ParametresOutilsDocs SET "
        Requete &= " pod_versionWelvovo = " & Communs.DoubleLesQuotes(Me._versionWelvovo)
        Requete &= " WHERE pod_code = 1"
        Try
            Return DorvoTor.ObjGestionBDDocs.ExecuteRequete(Requete, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresOutilsDocs.update --> " & Requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Success returns ds as left by ExecuteSelect; a False result or an exception yields an empty
    ''' DataSet with no tables.
    ''' </summary>
    Public Shared Function SelectParametresOutilsDocs() As DataSet
        Dim str As String = String.Empty
        Dim ds As DataSet = Nothing

        Try
            str &= " SELECT *"
            str &= " FROM ParametresOutilsDocs WHERE pod_code = 1"

            If DorvoTor.ObjGestionBDDocs.ExecuteSelect(str, ds, "ParametresOutilsDocs", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresOutilsDocs.select --> " & str, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    Public Shared Function ListeParametresOutilsDocs() As ParametresOutilsDocs
        Dim rs As DataSet = Nothing
        Try
            rs = SelectParametresOutilsDocs()
            ' With an empty DataSet this line throws, and the catch returns a default instance
            ' whose Code is 0 and whose version is Nothing.
            Dim iCount As Integer = rs.Tables("ParametresOutilsDocs").Rows.Count
            Dim ParametresOutilsDocs As New ParametresOutilsDocs()
            Dim j As Integer = 0

            ' CInt throws on a DBNull pod_code, which also ends in the default instance.
            ParametresOutilsDocs.Code = CInt(rs.Tables(0).Rows(j)("pod_code"))
            ParametresOutilsDocs.VersionWelvovo = rs.Tables(0).Rows(0)("pod_versionWelvovo").ToString()
            Return ParametresOutilsDocs
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresOutilsDocs.ListeParametresOutilsDocs", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ParametresOutilsDocs()
        End Try
    End Function

    ''' <summary>
    ''' Publishes the result in DorvoTor.objParametresOutilsDocs; it is never Nothing.
    ''' </summary>
    Public Shared Sub ChargeParametresOutilsDocs()
        DorvoTor.objParametresOutilsDocs = ListeParametresOutilsDocs()
    End Sub


End Class
