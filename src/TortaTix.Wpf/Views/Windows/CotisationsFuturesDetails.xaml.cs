/*
 * Detail of the future contributions (PopUpDetailCalculCotisationsFuturesViewModel).
 */
using System.Windows;

namespace TortaTix.Wpf.Views.Windows
{
    public partial class CotisationsFuturesDetails : Window
    {
        public CotisationsFuturesDetails()
        {
            InitializeComponent();
        }
    }
}
