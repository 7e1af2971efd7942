/*
 * Career table of a study (TableauCarriereViewModel and its variants, given as DataContext): the
 * career years in dataGridRdC, with the import, export and clear commands.
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class TableauCarriere : UserControl
    {
        public TableauCarriere()
        {
            InitializeComponent();
        }
    }
}
