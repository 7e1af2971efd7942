' Stand-in for Microsoft Excel, the host program reached by CreateObject("Excel.Application") or
' New Excel.Application. Workbooks keep cell values; .xlsx files are read and written through
' ClosedXML. Charts have no renderer here: Chart.Export writes a blank picture of the chart size.
' The interfaces Range, _Application, Workbooks, ChartObject and Sheets come from the project's own
' declarations (src/ZendaTro/Microsoft/Office/Core/DeclarationsOffice.vb), built in this project.
Imports System.IO
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFileFormat
        xlOpenXMLWorkbook
    End Enum

    <System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class Application
        Implements _Application

        Private ReadOnly _classeurs As New WorkbooksClass(Me)

        Public ReadOnly Property Workbooks As Workbooks Implements _Application.Workbooks
            Get
                Return _classeurs
            End Get
        End Property

        Public ReadOnly Property _Default As String Implements _Application._Default
            Get
                Return "Microsoft Excel"
            End Get
        End Property

        Public ReadOnly Property Version As String Implements _Application.Version
            Get
                ' Fixed version string; real Excel returns the version actually installed.
                Return "15.0"
            End Get
        End Property

        Public Property Visible As Boolean

        ''' <summary>The workbook opened or added last, Nothing when none is open.</summary>
        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                If _classeurs.Count = 0 Then Return Nothing
                Return _classeurs._Default(_classeurs.Count)
            End Get
        End Property

        Public Sub Quit() Implements _Application.Quit
            ' Only forgets the open workbooks, dropping unsaved changes without asking; real Excel
            ' asks to save changed workbooks unless alerts are turned off.
            _classeurs.Close()
        End Sub
    End Class

    Public Class WorkbooksClass
        Implements Workbooks

        Private ReadOnly _app As Application
        Private ReadOnly _liste As New List(Of Workbook)

        Friend Sub New(app As Application)
            _app = app
        End Sub

        Public ReadOnly Property _Default(Index As Object) As Workbook Implements Workbooks._Default
            Get
                Return _liste(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements Workbooks.Count
            Get
                Return _liste.Count
            End Get
        End Property

        ''' <summary>
        ''' Only Filename is used: ReadOnly, Password, Delimiter and the other arguments are
        ''' ignored, while real Excel applies them.
        ''' </summary>
        Public Function Open(Filename As String, UpdateLinks As Object, [ReadOnly] As Object, Format As Object, Password As Object, WriteResPassword As Object, IgnoreReadOnlyRecommended As Object, Origin As Object, Delimiter As Object, Editable As Object, Notify As Object, Converter As Object, AddToMru As Object, Local As Object, CorruptLoad As Object) As Workbook Implements Workbooks.Open
            If Not File.Exists(Filename) Then Throw New FileNotFoundException(Filename)
            Dim wb As New Workbook(_app, Filename)
            _liste.Add(wb)
            Return wb
        End Function

        Public Function Add(Optional Template As Object = Nothing) As Workbook Implements Workbooks.Add
            Dim wb As New Workbook(_app, Nothing)
            _liste.Add(wb)
            Return wb
        End Function

        Public Sub Close() Implements Workbooks.Close
            _liste.Clear()
        End Sub

        Friend Sub Retirer(wb As Workbook)
            _liste.Remove(wb)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _liste.GetEnumerator()
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly _app As Application
        Friend ReadOnly Classeur As XLWorkbook
        Private ReadOnly _feuilles As SheetsClass
        Public Property FullName As String
        Public Property ActiveChart As Chart

        Friend Sub New(app As Application, fichier As String)
            _app = app
            FullName = fichier
            If fichier IsNot Nothing AndAlso fichier.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase) Then
                Classeur = New XLWorkbook(fichier)
            Else
                Classeur = New XLWorkbook()
                If fichier IsNot Nothing Then
                    ' Another format (HTML, CSV, text): one sheet, one line of the file per row.
                    Dim ws As IXLWorksheet = Classeur.AddWorksheet("Feuil1")
                    ' Each line lands whole in column A; real Excel splits CSV lines into columns
                    ' and HTML tables into cells.
                    Dim lignes As String() = File.ReadAllLines(fichier)
                    For i As Integer = 0 To lignes.Length - 1
                        ws.Cell(i + 1, 1).Value = lignes(i)
                    Next
                End If
            End If
            If Classeur.Worksheets.Count = 0 Then Classeur.AddWorksheet("Feuil1")
            _feuilles = New SheetsClass(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property

        Public ReadOnly Property Sheets As SheetsClass
            Get
                Return _feuilles
            End Get
        End Property

        Public ReadOnly Property Worksheets As SheetsClass
            Get
                Return _feuilles
            End Get
        End Property

        ''' <summary>
        ''' FileFormat, Password and the other arguments are ignored, and the file is always written
        ''' by ClosedXML; real Excel saves in the requested format.
        ''' </summary>
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As Object = Nothing, Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional Local As Object = Nothing)
            FullName = CStr(Filename)
            Classeur.SaveAs(FullName)
        End Sub

        Public Sub Save()
            Classeur.SaveAs(FullName)
        End Sub

        ''' <summary>
        ''' Without SaveChanges the workbook is closed unsaved; real Excel asks the user when there
        ''' are changes.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso TypeOf SaveChanges Is Boolean AndAlso CBool(SaveChanges) Then Save()
            DirectCast(_app.Workbooks, WorkbooksClass).Retirer(Me)
        End Sub
    End Class

    Public Class SheetsClass
        Implements Sheets

        Private ReadOnly _wb As Workbook

        Friend Sub New(wb As Workbook)
            _wb = wb
        End Sub

        Public ReadOnly Property Count As Integer Implements Sheets.Count
            Get
                Return _wb.Classeur.Worksheets.Count
            End Get
        End Property

        ''' <summary>A sheet by position (from 1) or by name.</summary>
        Public ReadOnly Property _Default(Index As Object) As Object Implements Sheets._Default
            Get
                Return Item(Index)
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then
                    Dim ws As IXLWorksheet = Nothing
                    If Not _wb.Classeur.TryGetWorksheet(CStr(Index), ws) Then Throw New ArgumentException("Feuille introuvable : " & CStr(Index))
                    Return New Worksheet(_wb, ws)
                End If
                Return New Worksheet(_wb, _wb.Classeur.Worksheet(CInt(Index)))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _wb.Classeur.Worksheets.Select(Function(w) New Worksheet(_wb, w)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Private ReadOnly _wb As Workbook
        Friend ReadOnly Feuille As IXLWorksheet

        Friend Sub New(wb As Workbook, feuille As IXLWorksheet)
            _wb = wb
            Me.Feuille = feuille
        End Sub

        Public Property Name As String
            Get
                Return Feuille.Name
            End Get
            Set(value As String)
                Feuille.Name = value
            End Set
        End Property

        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Dim adresse As String = CStr(Cell1)
            If Cell2 IsNot Nothing AndAlso Not TypeOf Cell2 Is System.Reflection.Missing Then adresse &= ":" & CStr(Cell2)
            Return New RangeClass(Feuille.Range(adresse))
        End Function

        Public ReadOnly Property Cells As Range
            Get
                ' Spans the first cell to the last used cell; in real Excel, Cells is every cell
                ' of the sheet.
                Return New RangeClass(Feuille.Range(Feuille.FirstCell().Address, Feuille.LastCellUsed()?.Address))
            End Get
        End Property

        Public Function ChartObjects(Optional Index As Object = Nothing) As ChartObject
            ' Gives a chart object for any index, even when the sheet has no chart; real Excel
            ' raises an error for an index that does not exist.
            Return New ChartObjectClass(_wb, If(Index, 1).ToString())
        End Function

        ''' <summary>
        ''' Select and Activate do nothing here; in real Excel they make the sheet the active one.
        ''' </summary>
        Public Sub [Select](Optional Replace As Object = Nothing)
        End Sub

        Public Sub Activate()
        End Sub

        Public Sub SaveAs(Filename As String, ParamArray autres As Object())
            _wb.SaveAs(Filename)
        End Sub
    End Class

    Public Class RangeClass
        Implements Range

        Private ReadOnly _plage As IXLRange

        Friend Sub New(plage As IXLRange)
            _plage = plage
        End Sub

        Private ReadOnly Property Premiere As IXLCell
            Get
                Return _plage.FirstCell()
            End Get
        End Property

        Default Public Property _Default(RowIndex As Object, ColumnIndex As Object) As Object Implements Range._Default
            Get
                If RowIndex Is Nothing OrElse TypeOf RowIndex Is System.Reflection.Missing Then Return Value
                Return New RangeClass(_plage.Cell(CInt(RowIndex), If(ColumnIndex Is Nothing OrElse TypeOf ColumnIndex Is System.Reflection.Missing, 1, CInt(ColumnIndex))).AsRange())
            End Get
            Set(value As Object)
                Me.Value = value
            End Set
        End Property

        ''' <summary>Replaces What by Replacement in the text of each cell; a blank What fills blank cells.</summary>
        Public Function Replace(What As Object, Replacement As Object, LookAt As Object, SearchOrder As Object, MatchCase As Object, MatchByte As Object, SearchFormat As Object, ReplaceFormat As Object) As Boolean Implements Range.Replace
            Dim quoi As String = If(What, "").ToString()
            Dim par As String = If(Replacement, "").ToString()
            For Each c As IXLCell In _plage.Cells()
                Dim texte As String = c.GetFormattedString()
                If quoi = "" Then
                    If texte = "" Then c.Value = par
                ElseIf texte.Contains(quoi) Then
                    c.Value = texte.Replace(quoi, par)
                End If
            Next
            Return True
        End Function

        Public ReadOnly Property Text As Object Implements Range.Text
            Get
                Return Premiere.GetFormattedString()
            End Get
        End Property

        Public Property Value As Object Implements Range.Value
            Get
                ' Value of the first cell only; real Excel returns a two-dimensional array for a
                ' range of several cells.
                Dim v As XLCellValue = Premiere.Value
                If v.IsBlank Then Return Nothing
                If v.IsNumber Then Return v.GetNumber()
                If v.IsBoolean Then Return v.GetBoolean()
                If v.IsDateTime Then Return v.GetDateTime()
                Return v.ToString()
            End Get
            Set(value As Object)
                For Each c As IXLCell In _plage.Cells()
                    c.Value = XLCellValue.FromObject(value)
                Next
            End Set
        End Property

        Public ReadOnly Property Cells As Range Implements Range.Cells
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements Range.Count
            Get
                Return _plage.Cells(False).Count()
            End Get
        End Property

        Public Property Locked As Object Implements Range.Locked
            Get
                Return _plage.Style.Protection.Locked
            End Get
            Set(value As Object)
                _plage.Style.Protection.Locked = CBool(value)
            End Set
        End Property

        Public Property FormulaHidden As Object Implements Range.FormulaHidden
            Get
                Return _plage.Style.Protection.Hidden
            End Get
            Set(value As Object)
                _plage.Style.Protection.Hidden = CBool(value)
            End Set
        End Property

        Public Function [Select]() As Object Implements Range.Select
            Return True
        End Function

        ''' <summary>
        ''' Without a destination nothing happens, whereas real Excel copies the range to the
        ''' clipboard.
        ''' </summary>
        Public Function Copy(Optional Destination As Object = Nothing) As Object Implements Range.Copy
            Dim dest As RangeClass = TryCast(Destination, RangeClass)
            If dest IsNot Nothing Then dest._plage.FirstCell().CopyFrom(_plage)
            Return True
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _plage.Cells(False).Select(Function(c) CType(New RangeClass(c.AsRange()), Range)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class ChartObjectClass
        Implements ChartObject

        Private ReadOnly _wb As Workbook
        Public ReadOnly Property Name As String

        Friend Sub New(wb As Workbook, nom As String)
            _wb = wb
            Name = nom
        End Sub

        Public Function Activate() As Object Implements ChartObject.Activate
            _wb.ActiveChart = New Chart()
            Return True
        End Function
    End Class

    Public Class ChartGroup
        Public Property VaryByCategories As Boolean
        Public Property FirstSliceAngle As Integer
    End Class

    Public Class Chart
        Private ReadOnly _groupes As New List(Of ChartGroup) From {New ChartGroup()}

        Public Function ChartGroups(Optional Index As Object = Nothing) As Object
            If Index Is Nothing Then Return _groupes
            Return _groupes(CInt(Index) - 1)
        End Function

        Public Function Export(Filename As String, Optional FilterName As Object = Nothing, Optional Interactive As Object = Nothing) As Boolean
            Using bmp As New System.Drawing.Bitmap(480, 288)
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                    g.Clear(System.Drawing.Color.White)
                End Using
                bmp.Save(Filename, System.Drawing.Imaging.ImageFormat.Png)
            End Using
            Return True
        End Function
    End Class

End Namespace
