// Stand-in for the Syncfusion grid-to-Excel converter (not to use): writes the grid's visible columns
// (header row, then one row per record of the view) into a new workbook of the XlsIO stand-in.
using System.Collections.Generic;
using System.Linq;
using Syncfusion.XlsIO;

namespace Syncfusion.UI.Xaml.Grid.Converter
{
    public class ExcelExportingOptions
    {
        public bool ExportStackedHeaders { get; set; }
        public bool ExportMergedCells { get; set; }
        public List<string> ExcludeColumns { get; } = new List<string>();
    }

    public static class GridExcelExportExtension
    {
        /// <summary>
        /// ExportStackedHeaders and ExportMergedCells are ignored and no cell styles are copied,
        /// whereas the real converter honours both options and exports the grid's styling.
        /// </summary>
        public static ExcelEngine ExportToExcel(this SfDataGrid grid, GridView view, ExcelExportingOptions options)
        {
            var engine = new ExcelEngine();
            IWorksheet sheet = engine.Excel.Workbooks.Create(1).Worksheets[0];
            var columns = grid.Columns.Where(c => !c.IsHidden && !options.ExcludeColumns.Contains(c.MappingName)).ToList();

            for (int col = 0; col < columns.Count; col++)
            {
                sheet.Range[Address(col, 1)].Text = columns[col].HeaderText ?? columns[col].MappingName;
                int row = 2;
                foreach (var record in view?.Records ?? new List<Syncfusion.Data.RecordEntry>())
                {
                    object value = ReadPath(record.Data, columns[col].MappingName);
                    if (value is double || value is float || value is int || value is long || value is decimal)
                        sheet.Range[Address(col, row)].Number = System.Convert.ToDouble(value);
                    else
                        sheet.Range[Address(col, row)].Text = value?.ToString() ?? string.Empty;
                    row++;
                }
            }
            return engine;
        }

        /// <summary>Value of a dotted property path ("Regime.Nom") on the record.</summary>
        private static object ReadPath(object data, string path)
        {
            foreach (var name in (path ?? string.Empty).Split('.'))
            {
                if (data == null)
                    return null;
                data = data.GetType().GetProperty(name)?.GetValue(data);
            }
            return data;
        }

        private static string Address(int columnIndex, int row)
        {
            string letters = string.Empty;
            for (int n = columnIndex + 1; n > 0; n = (n - 1) / 26)
                letters = (char)('A' + (n - 1) % 26) + letters;
            return letters + row;
        }
    }
}
