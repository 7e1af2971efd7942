Option Compare Text

''' <summary>
''' Classe métier pour manipuler les points
''' </summary>
''' <remarks></remarks>
Public Class Point
    Private _codeClient As String
    ''' <summary>
    ''' The setter trims and caps at 20 characters, and it turns Nothing into an empty string: "  AB
    ''' " becomes "AB".
    ''' </summary>
    Public Property CodeClient As String
        Get
            Return _codeClient
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _codeClient = String.Empty
            Else
                If value.Trim.Length <= 20 Then
                    _codeClient = value.Trim
                Else
                    _codeClient = value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property

    Private _numeroEtude As Integer
    Public Property NumeroEtude As Integer
        Get
            Return _numeroEtude
        End Get
        Set(ByVal value As Integer)
            _numeroEtude = value
        End Set
    End Property

    Private _numCourbe As Integer
    Public Property NumCourbe As Integer
        Get
            Return _numCourbe
        End Get
        Set(ByVal value As Integer)
            _numCourbe = value
        End Set
    End Property

    Private _numPoint As Integer
    Public Property NumPoint As Integer
        Get
            Return _numPoint
        End Get
        Set(ByVal value As Integer)
            _numPoint = value
        End Set
    End Property

    Private _x As System.Int64
    Public Property X As System.Int64
        Get
            Return _x
        End Get
        Set(value As System.Int64)
            _x = value
        End Set
    End Property

    Private _y As System.Int64
    Public Property Y As System.Int64
        Get
            Return _y
        End Get
        Set(value As System.Int64)
            _y = value
        End Set
    End Property

    ''' <summary>
    ''' The database used by Insert, Update and Delete; if it is Nothing, those methods fall back to
    ''' the client database.
    ''' </summary>
    Private _bdd As GestionBD
    Public Property Bdd As GestionBD
        Get
            Return _bdd
        End Get
        Set(ByVal value As GestionBD)
            _bdd = value
        End Set
    End Property

    ''' <summary>
    ''' Fields are written directly, so codeClient here skips the trimming, the 20-character cap and
    ''' the Nothing-to-empty rule of the CodeClient setter.
    ''' </summary>
    Public Sub New(codeClient As String, numeroEtude As Integer, numCourbe As Integer, numPoint As Integer, x As System.Int64, y As System.Int64, Optional bdd As GestionBD = Nothing)
        _codeClient = codeClient
        _numeroEtude = numeroEtude
        _numCourbe = numCourbe
        _numPoint = numPoint
        _x = x
        _y = y
        ' A missing bdd defaults to the client database, so a Point built this way always has a
        ' database to use.
        If bdd IsNot Nothing Then
            _bdd = bdd
        Else
            _bdd = DorvoTor.ObjGestionBDClient
        End If
    End Sub

    Public Sub New()
        ' Nothing passed to the numeric parameters gives 0, so every number starts at 0 and the
        ' code client stays Nothing.
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(bdd As GestionBD)
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, bdd)
    End Sub

#Region "Insert"
    ''' <summary>
    ''' Insére le point dans la BDD
    ''' </summary>
    ''' <returns>retourne l'Id de la ligne créée en BDD</returns>
    ''' <remarks></remarks>
    Public Function Insert() As Integer
        ' Builds one INSERT with the code client quoted and the numbers added as text, then
        ' returns the ExecuteRequete result as an Integer, or -1.
        Dim strSQL As String = String.Empty
        Dim objData As Object
        Dim objGestionBD As GestionBD

        If Bdd IsNot Nothing Then
            objGestionBD = Bdd
        Else
            objGestionBD = DorvoTor.ObjGestionBDClient
        End If

        Try
            strSQL = String.Empty

            ' The column list must stay in the same order as the values added below.
            strSQL &= "INSERT INTO PointsCdV ("
            strSQL &= " pt_codeClient,"
            strSQL &= " pt_numeroEtude,"
            strSQL &= " pt_numCourbe,"
            strSQL &= " pt_numPoint,"
            strSQL &= " pt_x,"
            strSQL &= " pt_y"
            strSQL &= ") VALUES ("

            strSQL &= Bdd.DoubleLesQuotes(_codeClient) & ", "
            ' Numbers go into the SQL as their string form: a point (3, 12) on curve 2 adds "2,
            ' 12... " in key order, then "3, 12".
            strSQL &= _numeroEtude & ", "
            strSQL &= _numCourbe & ", "
            strSQL &= _numPoint & ", "
            strSQL &= _x & ", "
            strSQL &= _y

            strSQL &= ")"

            ' If the returned object cannot convert to Integer, that exception also lands in the
            ' Catch and gives -1.
            objData = objGestionBD.ExecuteRequete(strSQL)
            If objData IsNot Nothing Then
                Return objData
            Else
                Return -1
            End If
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Point.Insert : " & strSQL)
            Return -1
        End Try
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' Mise à jour du point dans la BDD
    ''' </summary>
    ''' <returns>nombre de lignes mises à jour [0 si pas d'update ou -1 si erreur]</returns>
    ''' <remarks></remarks>
    Public Function Update() As Integer
        Dim strSQL As String = String.Empty
        Dim objGestionBD As GestionBD

        If Bdd IsNot Nothing Then
            objGestionBD = Bdd
        Else
            objGestionBD = DorvoTor.ObjGestionBDClient
        End If

        ' Only pt_x and pt_y are changed; the four key fields pick the row, so changing a key on
        ' the object makes Update target another row, or none, which returns 0.
        strSQL = "UPDATE PointsCdV"
        strSQL &= " SET"
        strSQL &= " pt_x = " & _x & ","
        strSQL &= " pt_y = " & _y

        ' The SQL is built outside the Try, so only the execution is covered by the -1 fallback.
        strSQL &= " WHERE pt_codeClient = " & Communs.DoubleLesQuotes(_codeClient)
        strSQL &= " AND pt_numeroEtude = " & _numeroEtude
        strSQL &= " AND pt_numCourbe = " & _numCourbe
        strSQL &= " AND pt_numPoint = " & _numPoint

        Try
            'retourne le nombre de ligne(s) maj 
            Return objGestionBD.ExecuteRequete(strSQL)
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Point.Update : " & strSQL)
            Return -1
        End Try
    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Supprime le point de la BDD
    ''' </summary>
    ''' <returns>nombre de lignes supprimées [0 si pas de suppression ou -1 si erreur]</returns>
    ''' <remarks></remarks>
    Public Function Delete() As Integer
        Dim strSQL As String
        Dim objGestionBD As GestionBD

        If Bdd IsNot Nothing Then
            objGestionBD = Bdd
        Else
            objGestionBD = DorvoTor.ObjGestionBDClient
        End If

        ' Uses the same four-column key as Update: code client, study, curve and point number.
        strSQL = "DELETE FROM PointsCdV WHERE pt_codeClient = " & Communs.DoubleLesQuotes(_codeClient) & " AND pt_numeroEtude = " & _numeroEtude & " AND pt_numCourbe = " & _numCourbe & " AND pt_numPoint = " & _numPoint


        Try
            'retourne le nombre de ligne(s) supprimées
            Return objGestionBD.ExecuteRequete(strSQL)
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Point.Delete : " & strSQL)
            Return -1
        End Try
    End Function
#End Region

#Region "Select"
    ''' <summary>
    ''' Facultatif : critéres de filtres des points à récupérer
    ''' </summary>
    ''' <param name="codeClient"></param>
    ''' <param name="numeroEtude"></param>
    ''' <param name="numCourbe"></param>
    ''' <param name="numPoint"></param>
    ''' <param name="bdd"></param>
    ''' <returns>DataSet : table intitulée "Points" ou DataSet vide : erreur</returns>
    ''' <remarks></remarks>
    Public Shared Function SelectPoint(Optional ByVal codeClient As String = Nothing, Optional ByVal numeroEtude As Integer = Nothing, Optional ByVal numCourbe As Integer = -1, Optional ByVal numPoint As Integer = -1, Optional ByVal bdd As GestionBD = Nothing) As DataSet
        Dim strSQL As String = String.Empty
        Dim objDs As DataSet = Nothing
        Dim objGestionBD As GestionBD

        If bdd IsNot Nothing Then
            objGestionBD = bdd
        Else
            objGestionBD = DorvoTor.ObjGestionBDClient
        End If

        strSQL &= "SELECT *"
        strSQL &= " FROM PointsCdV"
        ' A base condition that drops empty codes, so every optional filter below can start with
        ' AND.
        strSQL &= " WHERE pt_codeClient <> " & Communs.DoubleLesQuotes("")

        ' In VB, comparing a string with Nothing treats Nothing as empty, so both Nothing and ""
        ' skip this filter; Option Compare Text makes the comparison case-insensitive.
        If codeClient <> Nothing Then
            strSQL &= " AND pt_codeClient = " & Communs.DoubleLesQuotes(codeClient)
        End If
        ' The study defaults to Nothing, which is 0, so 0 means no filter and study 0 cannot be
        ' picked alone. The curve and point use -1 instead, so 0 is a valid value for them.
        If numeroEtude <> Nothing Then
            strSQL &= " AND pt_numeroEtude = " & numeroEtude
        End If
        If numCourbe <> -1 Then
            strSQL &= " AND pt_numCourbe = " & numCourbe
        End If
        If numPoint <> -1 Then
            strSQL &= " AND pt_numPoint = " & numPoint
        End If

        Try
            ' Failure or an exception gives a new DataSet with no tables, never Nothing.
            If objGestionBD.ExecuteSelect(strSQL, objDs, "Points") Then
                Return objDs
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Point.SelectPoint : " & strSQL)
            Return New DataSet
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Retourne une liste de points
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ListePoint(Optional ByVal codeClient As String = Nothing, Optional ByVal numeroEtude As Integer = Nothing, Optional ByVal numCourbe As Integer = -1, Optional ByVal numPoint As Integer = -1, Optional ByVal bdd As GestionBD = Nothing) As ArrayList
        ' Wraps SelectPoint and turns each row into a Point; it takes the same filters and
        ' sentinels.
        Dim myArray As New ArrayList
        Dim ds As DataSet
        Dim objPoint As Point

        Try
            ds = SelectPoint(codeClient, numeroEtude, numCourbe, numPoint, bdd)

            ' After a failed select the DataSet has no "Points" table, so Tables("Points") gives
            ' Nothing. The access then throws and the Catch returns an empty list.
            For Ix As Integer = 0 To ds.Tables("Points").Rows.Count - 1
                ' Each point gets the bdd passed to this method, or the client database when it
                ' is Nothing.
                objPoint = New Point(bdd)
                ' Goes through the setter, so the code is trimmed and capped; a DBNull becomes an
                ' empty string.
                objPoint.CodeClient = ds.Tables(0).Rows(Ix)("pt_codeClient").ToString
                ' Null columns are skipped, so the field keeps its default of 0.
                If Not IsDBNull(ds.Tables(0).Rows(Ix)("pt_numeroEtude")) Then objPoint.NumeroEtude = ds.Tables(0).Rows(Ix)("pt_numeroEtude")
                If Not IsDBNull(ds.Tables(0).Rows(Ix)("pt_numCourbe")) Then objPoint.NumCourbe = ds.Tables(0).Rows(Ix)("pt_numCourbe")
                If Not IsDBNull(ds.Tables(0).Rows(Ix)("pt_numPoint")) Then objPoint.NumPoint = ds.Tables(0).Rows(Ix)("pt_numPoint")
                If Not IsDBNull(ds.Tables(0).Rows(Ix)("pt_x")) Then objPoint.X = ds.Tables(0).Rows(Ix)("pt_x")
                If Not IsDBNull(ds.Tables(0).Rows(Ix)("pt_y")) Then objPoint.Y = ds.Tables(0).Rows(Ix)("pt_y")

                myArray.Add(objPoint)
            Next

            Return myArray
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "Point.ListePoint")
            ' Any error mid-loop discards the points already built and returns an empty list.
            Return New ArrayList
        End Try
    End Function
End Class
