/*
 * Detail of the quarters counted (PopUpDetailCalculNbTrimViewModel).
 */
using System.Windows;

namespace TortaTix.Wpf.Views.Windows
{
    public partial class TrimestresRetenusDetails : Window
    {
        public TrimestresRetenusDetails()
        {
            InitializeComponent();
        }
    }
}
