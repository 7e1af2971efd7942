''' <summary>
''' The update manifest (maj.txt) read and written by Telechargement: one MAJ row (generation date)
''' holding the APPLICATION rows, each holding its FICHIER rows. The XML nests them in that order.
''' </summary>
<Serializable()>
Partial Public Class GestionMAJ
    Inherits DataSet

    ''' <summary>
    ''' The three typed tables, created once in New and exposed by the MAJ, APPLICATION and FICHIER
    ''' properties. The row classes reach each other through the relations added in New, not through
    ''' these fields.
    ''' </summary>
    Private _tableMAJ As MAJDataTable
    Private _tableAPPLICATION As APPLICATIONDataTable
    Private _tableFICHIER As FICHIERDataTable

    ''' <summary>
    ''' Tables are added before the relations because a DataRelation needs columns of tables already
    ''' in the set. Nested makes WriteXml put each APPLICATION element inside its MAJ element and
    ''' each FICHIER inside its APPLICATION. ReadXml rebuilds the key links from that nesting.
    ''' </summary>
    Public Sub New()
        DataSetName = "GestionMAJ"
        _tableMAJ = New MAJDataTable()
        _tableAPPLICATION = New APPLICATIONDataTable()
        _tableFICHIER = New FICHIERDataTable()
        Tables.Add(_tableMAJ)
        Tables.Add(_tableAPPLICATION)
        Tables.Add(_tableFICHIER)
        ' Parent and child columns share the name MAJ_Id. The parent's is the auto-numbered
        ' primary key made by ColonneCle; the child's is a plain integer filled by SetParentRow.
        Relations.Add(New DataRelation("MAJ_APPLICATION", _tableMAJ.Columns("MAJ_Id"), _tableAPPLICATION.Columns("MAJ_Id")) With {.Nested = True})
        Relations.Add(New DataRelation("APPLICATION_FICHIER", _tableAPPLICATION.Columns("APPLICATION_Id"), _tableFICHIER.Columns("APPLICATION_Id")) With {.Nested = True})
    End Sub

    Public ReadOnly Property MAJ As MAJDataTable
        Get
            Return _tableMAJ
        End Get
    End Property

    Public ReadOnly Property APPLICATION As APPLICATIONDataTable
        Get
            Return _tableAPPLICATION
        End Get
    End Property

    Public ReadOnly Property FICHIER As FICHIERDataTable
        Get
            Return _tableFICHIER
        End Get
    End Property

    ''' <summary>Adds the hidden key column that links a table to its parent in the nested XML.</summary>
    Private Shared Function ColonneCle(table As DataTable, nom As String, autoIncrement As Boolean) As DataColumn
        ' Integer column. The Hidden mapping keeps these key values out of the XML, where the
        ' nesting alone carries the link.
        Dim col As DataColumn = table.Columns.Add(nom, GetType(Integer))
        col.ColumnMapping = MappingType.Hidden
        ' Only a parent table's own key is auto-numbered and made the primary key. A child's copy
        ' of the parent key stays nullable, so a row without a parent is accepted.
        If autoIncrement Then
            col.AutoIncrement = True
            col.AllowDBNull = False
            table.PrimaryKey = {col}
        End If
        Return col
    End Function

    ''' <summary>What the three tables share: their rows read by position, of the table's row type.</summary>
    Public MustInherit Class TableMAJ(Of TRow As DataRow)
        Inherits TypedTableBase(Of TRow)

        ''' <summary>
        ''' Rows(index) is already a TRow because the table builds that class, so the cast only
        ''' narrows the static type; an index out of range throws.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As TRow
            Get
                Return CType(Rows(index), TRow)
            End Get
        End Property

        ''' <summary>
        ''' Tells the DataTable which class its rows are. Each concrete table pairs this with a
        ''' NewRowFromBuilder that returns the same class.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(TRow)
        End Function
    End Class

    Public Class MAJDataTable
        Inherits TableMAJ(Of MAJRow)

        Public Sub New()
            TableName = "MAJ"
            ' Attribute mapping writes the column as an attribute of the MAJ element rather than
            ' as a child element; every data column of the three tables does the same.
            Columns.Add("dateGeneration", GetType(Date)).ColumnMapping = MappingType.Attribute
            ColonneCle(Me, "MAJ_Id", True)
        End Sub

        Public Function AddMAJRow(dateGeneration As Date) As MAJRow
            ' NewRow goes through NewRowFromBuilder, so the cast to MAJRow holds. MAJ_Id gets its
            ' value from AutoIncrement, never from the caller.
            Dim row As MAJRow = CType(NewRow(), MAJRow)
            row.dateGeneration = dateGeneration
            Rows.Add(row)
            Return row
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New MAJRow(builder)
        End Function
    End Class

    Public Class APPLICATIONDataTable
        Inherits TableMAJ(Of APPLICATIONRow)

        Public Sub New()
            TableName = "APPLICATION"
            ' Text columns: they stay DBNull when the XML lacks the attribute, and the row
            ' properties turn that DBNull into Nothing.
            For Each nom As String In {"nom", "version", "description"}
                Columns.Add(nom, GetType(String)).ColumnMapping = MappingType.Attribute
            Next
            ' Value columns: unlike the text ones, their row properties throw on DBNull. An
            ' element without priorite or dateMAJ can be read, but those properties fail on it.
            Columns.Add("priorite", GetType(Integer)).ColumnMapping = MappingType.Attribute
            Columns.Add("dateMAJ", GetType(Date)).ColumnMapping = MappingType.Attribute
            ColonneCle(Me, "APPLICATION_Id", True)
            ' Foreign key to the parent MAJ row, not auto-numbered: SetParentRow copies the
            ' parent's MAJ_Id into it.
            ColonneCle(Me, "MAJ_Id", False)
        End Sub

        ''' <summary>
        ''' The argument order (nom, version, priorite, description, dateMAJ) differs from the
        ''' column order, so positional callers must follow this signature.
        ''' </summary>
        Public Function AddAPPLICATIONRow(nom As String, version As String, priorite As Integer, description As String, dateMAJ As Date, parentMAJRow As MAJRow) As APPLICATIONRow
            Dim row As APPLICATIONRow = CType(NewRow(), APPLICATIONRow)
            row.nom = nom
            row.version = version
            row.priorite = priorite
            row.description = description
            row.dateMAJ = dateMAJ
            ' DataSet.Relations needs this table to be inside a GestionMAJ; a table built on its
            ' own has no DataSet, and this line then fails once a parent is passed. A Nothing
            ' parent leaves MAJ_Id null.
            If parentMAJRow IsNot Nothing Then row.SetParentRow(parentMAJRow, DataSet.Relations("MAJ_APPLICATION"))
            Rows.Add(row)
            Return row
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New APPLICATIONRow(builder)
        End Function
    End Class

    Public Class FICHIERDataTable
        Inherits TableMAJ(Of FICHIERRow)

        Public Sub New()
            TableName = "FICHIER"
            For Each nom As String In {"nom", "type", "destination", "aExecuter"}
                Columns.Add(nom, GetType(String)).ColumnMapping = MappingType.Attribute
            Next
            Columns.Add("version", GetType(Integer)).ColumnMapping = MappingType.Attribute
            ' The column is named Date, hence the bracketed [Date] property and parameter, since
            ' Date is a Visual Basic keyword.
            Columns.Add("Date", GetType(Date)).ColumnMapping = MappingType.Attribute
            Columns.Add("taille", GetType(Long)).ColumnMapping = MappingType.Attribute
            ' Only a foreign key: FICHIER has no child table, so it needs no auto-numbered key of
            ' its own.
            ColonneCle(Me, "APPLICATION_Id", False)
        End Sub

        Public Function AddFICHIERRow(nom As String, type As String, destination As String, version As Integer, [Date] As Date, aExecuter As String, taille As Long, parentAPPLICATIONRow As APPLICATIONRow) As FICHIERRow
            Dim row As FICHIERRow = CType(NewRow(), FICHIERRow)
            row.nom = nom
            row.type = type
            row.destination = destination
            row.version = version
            row.Date = [Date]
            row.aExecuter = aExecuter
            row.taille = taille
            ' Same rule as in AddAPPLICATIONRow: the table must be inside a GestionMAJ, and a
            ' Nothing parent leaves APPLICATION_Id null, so the file belongs to no application.
            If parentAPPLICATIONRow IsNot Nothing Then row.SetParentRow(parentAPPLICATIONRow, DataSet.Relations("APPLICATION_FICHIER"))
            Rows.Add(row)
            Return row
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New FICHIERRow(builder)
        End Function
    End Class

    Public Class MAJRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property dateGeneration As Date
            Get
                ' CDate of DBNull throws InvalidCastException, so reading this on a MAJ row
                ' without dateGeneration fails instead of giving a default date.
                Return CDate(Me("dateGeneration"))
            End Get
            Set(value As Date)
                Me("dateGeneration") = value
            End Set
        End Property

        Public Function GetAPPLICATIONRows() As APPLICATIONRow()
            ' Child rows are found through the nested relation; the result is an empty array when
            ' the MAJ row has no applications.
            Return GetChildRows("MAJ_APPLICATION").Cast(Of APPLICATIONRow)().ToArray()
        End Function
    End Class

    Public Class APPLICATIONRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property nom As String
            Get
                Return Texte(Me, "nom")
            End Get
            Set(value As String)
                Me("nom") = value
            End Set
        End Property

        Public Property version As String
            Get
                Return Texte(Me, "version")
            End Get
            Set(value As String)
                Me("version") = value
            End Set
        End Property

        Public Property priorite As Integer
            Get
                Return CInt(Me("priorite"))
            End Get
            Set(value As Integer)
                Me("priorite") = value
            End Set
        End Property

        Public Property description As String
            Get
                Return Texte(Me, "description")
            End Get
            Set(value As String)
                Me("description") = value
            End Set
        End Property

        Public Property dateMAJ As Date
            Get
                Return CDate(Me("dateMAJ"))
            End Get
            Set(value As Date)
                Me("dateMAJ") = value
            End Set
        End Property

        Public ReadOnly Property MAJRow As MAJRow
            Get
                ' GetParentRow gives Nothing when MAJ_Id is null or matches no MAJ row.
                Return CType(GetParentRow("MAJ_APPLICATION"), MAJRow)
            End Get
        End Property

        Public Function GetFICHIERRows() As FICHIERRow()
            Return GetChildRows("APPLICATION_FICHIER").Cast(Of FICHIERRow)().ToArray()
        End Function
    End Class

    Public Class FICHIERRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property nom As String
            Get
                Return Texte(Me, "nom")
            End Get
            Set(value As String)
                Me("nom") = value
            End Set
        End Property

        Public Property type As String
            Get
                Return Texte(Me, "type")
            End Get
            Set(value As String)
                Me("type") = value
            End Set
        End Property

        Public Property destination As String
            Get
                Return Texte(Me, "destination")
            End Get
            Set(value As String)
                Me("destination") = value
            End Set
        End Property

        Public Property version As Integer
            Get
                Return CInt(Me("version"))
            End Get
            Set(value As Integer)
                Me("version") = value
            End Set
        End Property

        Public Property [Date] As Date
            Get
                Return CDate(Me("Date"))
            End Get
            Set(value As Date)
                Me("Date") = value
            End Set
        End Property

        Public Property aExecuter As String
            Get
                Return Texte(Me, "aExecuter")
            End Get
            Set(value As String)
                Me("aExecuter") = value
            End Set
        End Property

        Public Property taille As Long
            Get
                ' File size as a Long; CLng of DBNull throws, as the other value properties do.
                Return CLng(Me("taille"))
            End Get
            Set(value As Long)
                Me("taille") = value
            End Set
        End Property

        Public ReadOnly Property APPLICATIONRow As APPLICATIONRow
            Get
                Return CType(GetParentRow("APPLICATION_FICHIER"), APPLICATIONRow)
            End Get
        End Property
    End Class

    ''' <summary>A text column, Nothing when the attribute is absent.</summary>
    Private Shared Function Texte(row As DataRow, colonne As String) As String
        ' IsNull catches DBNull, the value left by an attribute absent from the read XML. Callers
        ' therefore get Nothing instead of the InvalidCastException that CStr would throw.
        If row.IsNull(colonne) Then Return Nothing
        Return CStr(row(colonne))
    End Function

End Class
