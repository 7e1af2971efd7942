/*
 * Studies of the current client (ListeEtudeViewModel, given as DataContext) in the main window:
 * the search text and the sorted list.
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ListeEtudeClient : UserControl
    {
        public ListeEtudeClient()
        {
            InitializeComponent();
        }
    }
}
