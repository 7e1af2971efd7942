/*
 * Quick entry of career years (SaisieExpressRdCViewModel), shown modally; the view model closes it.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.Windows
{
    public partial class SaisieExpress : Window
    {
        public SaisieExpress()
        {
            InitializeComponent();
        }
    }
}
