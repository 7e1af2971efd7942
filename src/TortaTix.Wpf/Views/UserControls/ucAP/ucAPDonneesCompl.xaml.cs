/*
 * Declares a user control whose markup is an empty grid. The constructor only loads that markup.
 */
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Interaction logic for ucAPDonneesCompl.xaml
    /// </summary>
    public partial class ucAPDonneesCompl : UserControl
    {
        public ucAPDonneesCompl()
        {
            InitializeComponent();
        }
    }
}
