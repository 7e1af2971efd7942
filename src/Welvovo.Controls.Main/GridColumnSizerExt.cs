/*
 * Column sizer of the career grid (ReleveDeCarriere), in place of the grid's default one.
 */
using Syncfusion.UI.Xaml.Grid;

namespace Welvovo.Controls.Main
{
    public class GridColumnSizerExt : GridColumnSizer
    {
        public GridColumnSizerExt(SfDataGrid dataGrid) : base(dataGrid)
        {
        }
    }
}
