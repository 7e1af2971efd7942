Imports ZendaTro.Welvovo.Core

''' <summary>
''' Holds the four print option strings of the single ParametresEdition row whose pe_code is 1, and
''' reads, writes and publishes that row.
''' </summary>
Public Class ParametresEdition
    ''' <summary>
    ''' Option fields start as Nothing; only the property setters turn Nothing into String.Empty, so
    ''' a default instance still holds Nothing in all four.
    ''' </summary>
    Private _option1 As String
    Private _option2 As String
    Private _option3 As String
    Private _option4 As String
    Private _bdd As GestionBD

    Public Property Option1 As String
        Get
            Return _option1
        End Get
        Set(value As String)
            ' Nothing is stored as String.Empty and any other value is trimmed, so " A4 " is kept
            ' as "A4"; Option2 to Option4 follow the same rule.
            If value Is Nothing Then
                _option1 = String.Empty
            Else
                _option1 = value.Trim()
            End If
        End Set
    End Property

    Public Property Option2 As String
        Get
            Return _option2
        End Get
        Set(value As String)
            If value Is Nothing Then
                _option2 = String.Empty
            Else
                _option2 = value.Trim()
            End If
        End Set
    End Property

    Public Property Option3 As String
        Get
            Return _option3
        End Get
        Set(value As String)
            If value Is Nothing Then
                _option3 = String.Empty
            Else
                _option3 = value.Trim()
            End If
        End Set
    End Property

    Public Property Option4 As String
        Get
            Return _option4
        End Get
        Set(value As String)
            If value Is Nothing Then
                _option4 = String.Empty
            Else
                _option4 = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Keeps the supplied database manager, or the shared VariablesConstantesOnyx.ObjGestionBD when
    ''' none is passed.
    ''' </summary>
    Public Sub New(Optional bdd As GestionBD = Nothing)
        If Not bdd Is Nothing Then
            Me._bdd = bdd
        Else
            Me._bdd = VariablesConstantesOnyx.ObjGestionBD
        End If
    End Sub

    ''' <summary>
    ''' Builds one UPDATE for row pe_code 1 from the four fields, each passed through
    ''' Communs.DoubleLesQuotes, and returns what ExecuteRequete returns; any exception is logged
    ''' with the statement text and reported as -1.
    ''' </summary>
    Public Function UpdateParametresEdition() As Integer

        Dim Requete As String = "UPDATE ParametresEdition SET pe_option1 = " & Communs.DoubleLesQuotes(Me._option1)
        Requete &= ", pe_option2 = " & Communs.DoubleLesQuotes(Me._option2)
        Requete &= ", pe_option3 = " & Communs.DoubleLesQuotes(Me._option3)
        Requete &= ", pe_option4 = " & Communs.DoubleLesQuotes(Me._option4)
        Requete &= " WHERE pe_code = 1"
        Try
            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(Requete, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresEdition.ParametresEdition --> " & Requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns ds as left by ExecuteSelect when it reports success; a False result or an exception
    ''' gives a new DataSet with no tables, never Nothing from those two paths.
    ''' </summary>
    Public Shared Function SelectParametresEdition() As DataSet
        Dim str As String = String.Empty
        Dim ds As DataSet = Nothing

        Try
            str &= " SELECT *"
            str &= " FROM ParametresEdition WHERE pe_code = 1"

            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(str, ds, "ParametresEdition", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresEdition.SelectParametresEdition --> " & str, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    Public Shared Function ListeParametresEdition() As ParametresEdition
        Try
            Dim rs As DataSet = SelectParametresEdition()
            ' If the select failed, the empty DataSet has no ParametresEdition table, so this line
            ' throws and the catch hands back a default instance; a table with no rows fails the
            ' same way at Rows(j) below.
            Dim iCount As Integer = rs.Tables("ParametresEdition").Rows.Count
            Dim ParametresEdition As New ParametresEdition()
            Dim j As Integer = 0

            ' A DBNull column becomes String.Empty through ToString, and the setters then trim
            ' each value.
            ParametresEdition.Option1 = (rs.Tables(0).Rows(j)("pe_option1").ToString())
            ParametresEdition.Option2 = (rs.Tables(0).Rows(j)("pe_option2").ToString())
            ParametresEdition.Option3 = (rs.Tables(0).Rows(j)("pe_option3").ToString())
            ParametresEdition.Option4 = (rs.Tables(0).Rows(j)("pe_option4").ToString())

            Return ParametresEdition
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresEdition.ListeParametresEdition", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ParametresEdition()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the shared DorvoTor.ObjParametresEdition; ListeParametresEdition always
    ''' returns an instance, so after a failed read it holds the defaults.
    ''' </summary>
    Public Shared Sub ChargeParametresEdition()
        DorvoTor.ObjParametresEdition = ListeParametresEdition()
    End Sub


End Class
