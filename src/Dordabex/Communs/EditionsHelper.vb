Imports Dordabex.Communs
Imports ClosedXML.Excel
Imports System.IO
Imports System.Reflection
Imports Syncfusion.Grouping
Imports Syncfusion.Grid
Imports DevExpress.XtraCharts
Imports DevExpress.XtraCharts.Native
Imports DevExpress.XtraPrinting
Imports Syncfusion.Shared
Imports DevExpress.XtraCharts.Printing
Imports ZendaTro.Welvovo.Core

Namespace Communs
Module EditionsHelper

    ''' <summary>
    ''' Conversion d'un fichier HTML dans le format XL (xlsx)
    ''' </summary>
    ''' <param name="cheminFichierHTML"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvertirHTMLenXL(cheminFichierHTML As String) As String

        ' The Excel instance is declared outside the Try so that the Finally block can still reach
        ' it and shut it down when opening or saving fails.
        Dim app As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim classeurs As Microsoft.Office.Interop.Excel.Workbooks = Nothing
        Dim classeur As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim cheminXLSX As String = String.Empty

        Try

            ' The output path comes from changing the extension, e.g. C:\x\report.html becomes
            ' C:\x\report.xlsx. Any file already at that path is deleted first, so SaveAs never
            ' meets an existing file.
            cheminXLSX = Path.ChangeExtension(cheminFichierHTML, ".xlsx")
            If File.Exists(cheminXLSX) Then
                File.Delete(cheminXLSX)
            End If

            app = New Microsoft.Office.Interop.Excel.Application

            ' Excel opens the HTML file and saves it again as an Open XML workbook. The workbook
            ' collection and the workbook are held in variables so that Finally can release them.
            classeurs = app.Workbooks
            classeur = classeurs.Open(cheminFichierHTML)
            classeur.SaveAs(cheminXLSX, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook)

        Catch ex As Exception
            LoggingManager.LogException(ex, "EditionsHelper.ConvertirHTMLenXL", LoggingManager.eTypeLogApplication.All)
            cheminXLSX = String.Empty
        Finally
            If app IsNot Nothing Then
                If classeurs IsNot Nothing Then
                    classeurs.Close()
                End If
                app.Quit()
            End If
            If classeur IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(classeur) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(classeur)
            End If
            If classeurs IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(classeurs) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(classeurs)
            End If
            If app IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(app) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(app)
            End If
        End Try

        ' The derived path is returned only when the conversion succeeded; otherwise an empty string.
        Return cheminXLSX

    End Function

End Module
End Namespace
