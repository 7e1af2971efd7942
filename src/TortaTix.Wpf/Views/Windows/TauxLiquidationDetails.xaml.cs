/*
 * Detail of the pension rate computation (PopUpDetailCalculTauxLiquidationViewModel).
 */
using System.Windows;

namespace TortaTix.Wpf.Views.Windows
{
    public partial class TauxLiquidationDetails : Window
    {
        public TauxLiquidationDetails()
        {
            InitializeComponent();
        }
    }
}
