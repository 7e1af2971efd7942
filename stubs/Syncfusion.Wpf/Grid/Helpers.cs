// Stand-in for Syncfusion.UI.Xaml.Grid.Helpers (not served): row and column index arithmetic of the grid
// stand-in (row 0 is the header row, then the add-new row when it is at the top, then the records).
using System.Linq;
using System.Windows;
using Syncfusion.Data;

namespace Syncfusion.UI.Xaml.Grid.Helpers
{
    public class GridRowInfo
    {
        public GridRowInfo(int rowIndex, object rowData)
        {
            RowIndex = rowIndex;
            RowData = rowData;
        }

        public int RowIndex { get; }
        public object RowData { get; }
    }

    public static class SelectionHelper
    {
        public static NodeEntry GetRecordEntryAtRowIndex(SfDataGrid dataGrid, int rowIndex)
        {
            int index = rowIndex - dataGrid.FirstRecordRowIndex;
            return dataGrid.View != null && index >= 0 && index < dataGrid.View.Records.Count ? dataGrid.View.Records[index] : null;
        }

        public static int GetLastDataRowIndex(SfDataGrid dataGrid)
        {
            int count = dataGrid.View?.Records.Count ?? 0;
            return count == 0 ? -1 : dataGrid.FirstRecordRowIndex + count - 1;
        }

        public static int GetLastRowIndex(SfDataGrid dataGrid)
        {
            return System.Math.Max(GetLastDataRowIndex(dataGrid), dataGrid.AddNewRowIndex);
        }

        public static int GetFirstColumnIndex(SfDataGrid dataGrid, FlowDirection flowDirection)
        {
            var columns = dataGrid.Columns.Where(c => !c.IsHidden);
            var column = flowDirection == FlowDirection.LeftToRight ? columns.FirstOrDefault() : columns.LastOrDefault();
            return column == null ? -1 : dataGrid.ResolveToColumnIndex(column);
        }

        public static GridRowInfo GetNextRowInfo(SfDataGrid dataGrid, int rowIndex)
        {
            int next = rowIndex < GetLastRowIndex(dataGrid) ? rowIndex + 1 : rowIndex;
            return new GridRowInfo(next, dataGrid.GetRecordAtRowIndex(next));
        }
    }

    public static class GridIndexResolver
    {
        /// <summary>
        /// Only the header row and a top add-new row come before the records here. The grid's
        /// UnBoundRows and TableSummaryRows shift no index, though Syncfusion's grid counts such
        /// rows when they sit above the records.
        /// </summary>
        public static int ResolveStartIndexBasedOnPosition(SfDataGrid dataGrid) => dataGrid.FirstRecordRowIndex;

        public static int GetAddNewRowIndex(SfDataGrid dataGrid) => dataGrid.AddNewRowIndex;

        public static bool IsAddNewIndex(SfDataGrid dataGrid, int rowIndex) =>
            dataGrid.AddNewRowIndex >= 0 && rowIndex == dataGrid.AddNewRowIndex;
    }

    public static class MergedCellHelper
    {
        public static void RemoveRange(SfDataGrid dataGrid, CoveredCellInfo range)
        {
            dataGrid.CoveredCells.Remove(range);
        }
    }

    public static class GridHelper
    {
        public static VisualContainer GetVisualContainer(SfDataGrid dataGrid) => dataGrid.VisualContainer;
    }
}
