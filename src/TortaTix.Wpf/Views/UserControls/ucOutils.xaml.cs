/*
 * "Outils" tab of the settings page (OutilsViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucOutils : UserControl
    {
        public ucOutils()
        {
            InitializeComponent();
        }
    }
}
