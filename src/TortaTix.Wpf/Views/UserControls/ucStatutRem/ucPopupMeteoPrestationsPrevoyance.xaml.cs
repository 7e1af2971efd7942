/*
 * Protection outlook of the compared situations (PopupMeteoPrestationsPrevoyanceViewModel), which closes it.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucPopupMeteoPrestationsPrevoyance : Window
    {
        public ucPopupMeteoPrestationsPrevoyance()
        {
            InitializeComponent();
        }
    }
}
