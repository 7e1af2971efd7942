Imports ZendaTro.Welvovo.Core

''' <summary>
''' Holds the integer thresholds and brackets of row px_code 1 in ParametresXpeo plus a version
''' text, and loads, saves and publishes them through VariablesConstantesOnyx.ObjGestionBD.
''' </summary>
Public Class ParametresXpeo
    Private _code As Integer

    ''' <summary>
    ''' Each integer field maps to the px_ column with the same suffix; all stay 0 until loaded, and
    ''' UpdateParametresXpeo writes every one of them back.
    ''' </summary>
    Private _esperanceH As Integer
    Private _esperanceF As Integer
    Private _installation As Integer
    Private _plenitude As Integer
    Private _finCarriere As Integer
    Private _retraite As Integer
    ''' <summary>
    ''' The ten bracket fields come in groups: tranches 1 and 3 have two sub-values, tranches 2 and
    ''' 4 have three, matching columns px_t1_st1 to px_t4_st3.
    ''' </summary>
    Private _t1_st1 As Integer
    Private _t1_st2 As Integer
    Private _t2_st1 As Integer
    Private _t2_st2 As Integer
    Private _t2_st3 As Integer
    Private _t3_st1 As Integer
    Private _t3_st2 As Integer
    Private _t4_st1 As Integer
    Private _t4_st2 As Integer
    Private _t4_st3 As Integer


    ''' <summary>
    ''' Capped at 150 characters by its property; the only text column this class writes.
    ''' </summary>
    Private _versionWelvovo As String

    Private _bdd As GestionBD

    ''' <summary>
    ''' Filled from px_code on load but never written back; the update always targets px_code 1.
    ''' </summary>
    Public Property Code As Integer
        Get
            Return _code
        End Get
        Set(value As Integer)
            _code = value
        End Set
    End Property

    ''' <summary>
    ''' EsperanceH and EsperanceF, like the other integer properties, store any value unchecked,
    ''' including zero or negatives; no ordering between thresholds is enforced here.
    ''' </summary>
    Public Property EsperanceH As Integer
        Get
            Return _esperanceH
        End Get
        Set(value As Integer)
            _esperanceH = value
        End Set
    End Property


    Public Property EsperanceF As Integer
        Get
            Return _esperanceF
        End Get
        Set(value As Integer)
            _esperanceF = value
        End Set
    End Property

    Public Property Installation As Integer
        Get
            Return _installation
        End Get
        Set(value As Integer)
            _installation = value
        End Set
    End Property

    Public Property Plenitude As Integer
        Get
            Return _plenitude
        End Get
        Set(value As Integer)
            _plenitude = value
        End Set
    End Property

    Public Property FinCarriere As Integer
        Get
            Return _finCarriere
        End Get
        Set(value As Integer)
            _finCarriere = value
        End Set
    End Property

    Public Property Retraite As Integer
        Get
            Return _retraite
        End Get
        Set(value As Integer)
            _retraite = value
        End Set
    End Property

    ''' <summary>
    ''' The Tranche/SousTranche properties pass straight through to the matching _tN_stM fields, for
    ''' example Tranche2_SousTranche3 reads and writes _t2_st3.
    ''' </summary>
    Public Property Tranche1_SousTranche1 As Integer
        Get
            Return _t1_st1
        End Get
        Set(value As Integer)
            _t1_st1 = value
        End Set
    End Property

    Public Property Tranche1_SousTranche2 As Integer
        Get
            Return _t1_st2
        End Get
        Set(value As Integer)
            _t1_st2 = value
        End Set
    End Property

    Public Property Tranche2_SousTranche1 As Integer
        Get
            Return _t2_st1
        End Get
        Set(value As Integer)
            _t2_st1 = value
        End Set
    End Property

    Public Property Tranche2_SousTranche2 As Integer
        Get
            Return _t2_st2
        End Get
        Set(value As Integer)
            _t2_st2 = value
        End Set
    End Property

    Public Property Tranche2_SousTranche3 As Integer
        Get
            Return _t2_st3
        End Get
        Set(value As Integer)
            _t2_st3 = value
        End Set
    End Property

    Public Property Tranche3_SousTranche1 As Integer
        Get
            Return _t3_st1
        End Get
        Set(value As Integer)
            _t3_st1 = value
        End Set
    End Property

    Public Property Tranche3_SousTranche2 As Integer
        Get
            Return _t3_st2
        End Get
        Set(value As Integer)
            _t3_st2 = value
        End Set
    End Property


    Public Property Tranche4_SousTranche1 As Integer
        Get
            Return _t4_st1
        End Get
        Set(value As Integer)
            _t4_st1 = value
        End Set
    End Property

    Public Property Tranche4_SousTranche2 As Integer
        Get
            Return _t4_st2
        End Get
        Set(value As Integer)
            _t4_st2 = value
        End Set
    End Property

    Public Property Tranche4_SousTranche3 As Integer
        Get
            Return _t4_st3
        End Get
        Set(value As Integer)
            _t4_st3 = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing becomes String.Empty; otherwise the trimmed text is kept, truncated to its first 150
    ''' characters when longer.
    ''' </summary>
    Public Property VersionWelvovo As String
        Get
            Return Me._versionWelvovo
        End Get
        Set(value As String)
            If value Is Nothing Then
                Me._versionWelvovo = String.Empty
            Else
                If value.Trim().Length <= 150 Then Me._versionWelvovo = value.Trim() Else Me._versionWelvovo = value.Trim().Substring(0, 150)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Keeps the supplied manager, or the shared VariablesConstantesOnyx.ObjGestionBD when none is
    ''' given.
    ''' </summary>
    Public Sub New(Optional bdd As GestionBD = Nothing)
        If Not bdd Is Nothing Then
            Me._bdd = bdd
        Else
            Me._bdd = VariablesConstantesOnyx.ObjGestionBD
        End If
    End Sub

    ''' <summary>
    ''' Builds a single UPDATE setting all sixteen integer columns and the version column for row
    ''' px_code 1, then runs it through the shared ObjGestionBD.
    ''' </summary>
    Public Function UpdateParametresXpeo() As Integer

        Dim Requete As String = String.Empty
        ' Integers are appended as plain decimal text, so EsperanceH 85 yields "px_esperanceH =
        ' 85" and a value of -3 yields "= -3"; no quoting is applied to them.
        Requete = "UPDATE ParametresXpeo SET px_esperanceH = " & _esperanceH
        Requete &= ", px_esperanceF  = " & _esperanceF
        Requete &= ", px_installation  = " & _installation
        Requete &= ", px_plenitude  = " & _plenitude
        Requete &= ", px_finCarriere  = " & _finCarriere
        Requete &= ", px_retraite  = " & _retraite
        Requete &= ", px_t1_st1 = " & _t1_st1
        Requete &= ", px_t1_st2 = " & _t1_st2
        Requete &= ", px_t2_st1 = " & _t2_st1
        Requete &= ", px_t2_st2 = " & _t2_st2
        Requete &= ", px_t2_st3 = " & _t2_st3
        Requete &= ", px_t3_st1 = " & _t3_st1
        Requete &= ", px_t3_st2 = " & _t3_st2
        Requete &= ", px_t4_st1 = " & _t4_st1
        Requete &= ", px_t4_st2 = " & _t4_st2
        Requete &= ", px_t4_st3 = " & _t4_st3
        ' Only the version text passes through Communs.DoubleLesQuotes before it is concatenated.
        Requete &= ", px_versionWelvovo = " & Communs.DoubleLesQuotes(Me._versionWelvovo)
        Requete &= " WHERE px_code = 1"
        ' Returns ExecuteRequete's result; an exception is logged with the full statement and
        ' reported as -1, so a caller tests for -1 instead of catching.
        Try
            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(Requete, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresXpeo.UpdateParametresXpeo --> " & Requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Returns ds as left by ExecuteSelect on success; a False result or an exception gives a new
    ''' DataSet with no tables.
    ''' </summary>
    Public Shared Function SelectParametresXpeo() As DataSet
        Dim str As String = String.Empty
        Dim ds As DataSet = Nothing

        Try
            str &= " SELECT *"
            str &= " FROM ParametresXpeo WHERE px_code = 1"

            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(str, ds, "ParametresXpeo", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ParametresXpeo.SelectParametresXpeo --> " & str, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    Public Shared Function ListeParametresXpeo() As ParametresXpeo
        Try
            Dim rs As DataSet = SelectParametresXpeo()
            ' When the select failed there is no ParametresXpeo table, so this line throws and the
            ' catch returns a default instance with every integer 0 and the version Nothing; a
            ' table without rows fails at Rows(i) the same way.
            Dim iCount As Integer = rs.Tables("ParametresXpeo").Rows.Count
            Dim ParametresXpeo As ParametresXpeo
            Dim i As Integer = 0
            ParametresXpeo = New ParametresXpeo

            ' px_code is converted without a DBNull check, so a null code also sends the whole
            ' load to the default instance.
            ParametresXpeo.Code = CInt(rs.Tables(0).Rows(i)("px_code"))

            ' Each integer column is read only when not DBNull; a null column leaves that property
            ' at 0 while the others still load, so a null px_retraite gives Retraite 0 with the
            ' rest filled. CInt rounds fractional values half to even, so 62.5 becomes 62.
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_esperanceH"))) Then ParametresXpeo.EsperanceH = CInt(rs.Tables(0).Rows(i)("px_esperanceH"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_esperanceF"))) Then ParametresXpeo.EsperanceF = CInt(rs.Tables(0).Rows(i)("px_esperanceF"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_installation"))) Then ParametresXpeo.Installation = CInt(rs.Tables(0).Rows(i)("px_installation"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_plenitude"))) Then ParametresXpeo.Plenitude = CInt(rs.Tables(0).Rows(i)("px_plenitude"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_finCarriere"))) Then ParametresXpeo.FinCarriere = CInt(rs.Tables(0).Rows(i)("px_finCarriere"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_retraite"))) Then ParametresXpeo.Retraite = CInt(rs.Tables(0).Rows(i)("px_retraite"))
            ' The ten bracket columns follow the same rule, so any one of them left null reads
            ' back as 0 and is then written back as 0 by the next UpdateParametresXpeo.
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_t1_st1"))) Then ParametresXpeo.Tranche1_SousTranche1 = CInt(rs.Tables(0).Rows(i)("px_t1_st1"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_t1_st2"))) Then ParametresXpeo.Tranche1_SousTranche2 = CInt(rs.Tables(0).Rows(i)("px_t1_st2"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_t2_st1"))) Then ParametresXpeo.Tranche2_SousTranche1 = CInt(rs.Tables(0).Rows(i)("px_t2_st1"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_t2_st2"))) Then ParametresXpeo.Tranche2_SousTranche2 = CInt(rs.Tables(0).Rows(i)("px_t2_st2"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_t2_st3"))) Then ParametresXpeo.Tranche2_SousTranche3 = CInt(rs.Tables(0).Rows(i)("px_t2_st3"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_t3_st1"))) Then ParametresXpeo.Tranche3_SousTranche1 = CInt(rs.Tables(0).Rows(i)("px_t3_st1"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_t3_st2"))) Then ParametresXpeo.Tranche3_SousTranche2 = CInt(rs.Tables(0).Rows(i)("px_t3_st2"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_t4_st1"))) Then ParametresXpeo.Tranche4_SousTranche1 = CInt(rs.Tables(0).Rows(i)("px_t4_st1"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_t4_st2"))) Then ParametresXpeo.Tranche4_SousTranche2 = CInt(rs.Tables(0).Rows(i)("px_t4_st2"))
            If Not (IsDBNull(rs.Tables(0).Rows(i)("px_t4_st3"))) Then ParametresXpeo.Tranche4_SousTranche3 = CInt(rs.Tables(0).Rows(i)("px_t4_st3"))

            ' Row 0 is the same row as i; a DBNull version becomes String.Empty via ToString, and
            ' the setter trims and caps it.
            ParametresXpeo.VersionWelvovo = rs.Tables(0).Rows(0)("px_versionWelvovo").ToString()

            Return ParametresXpeo
        Catch ex As Exception
            ' Any failure part way through discards the partly filled object, so an exception
            ' never yields a mix of loaded and default values.
            LoggingManager.LogException(ex, "ParametresXpeo.ListeParametresXpeo", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ParametresXpeo()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the shared DorvoTor.ObjParametresXpeo with the loaded settings, or with
    ''' the default instance after any read failure.
    ''' </summary>
    Public Shared Sub ChargeParametresXpeo()
        DorvoTor.ObjParametresXpeo = ListeParametresXpeo()
    End Sub

End Class
