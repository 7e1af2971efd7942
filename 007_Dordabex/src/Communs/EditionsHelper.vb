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
        Dim cheminXLSX As String = String.Empty

        Try

            ' The output path comes from text replacement, e.g. C:\x\report.html becomes
            ' C:\x\report.xlsx. Any file already at that path is deleted first, so SaveAs never
            ' meets an existing file.
            cheminXLSX = cheminFichierHTML.Replace(".html", ".xlsx")
            If File.Exists(cheminXLSX) Then
                File.Delete(cheminXLSX)
            End If

            app = New Microsoft.Office.Interop.Excel.Application

            ' Excel opens the HTML file and saves it again as an Open XML workbook. The workbook
            ' is never held in a variable, so it is released only by Workbooks.Close below.
            app.Workbooks.Open(cheminFichierHTML). _
                    SaveAs(cheminXLSX, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook)

        Catch ex As Exception
            LoggingManager.LogException(ex, "EditionsHelper.ConvertirHTMLenXL", LoggingManager.eTypeLogApplication.All)
        Finally
            If app IsNot Nothing Then
                app.Workbooks.Close()
                app.Quit()
            End If
        End Try

        ' The derived path is returned even when the conversion threw and was only logged.
        Return cheminXLSX

    End Function

End Module
End Namespace
