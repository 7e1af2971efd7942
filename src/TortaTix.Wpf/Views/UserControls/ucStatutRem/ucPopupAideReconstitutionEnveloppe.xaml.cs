/*
 * Help on the pay envelope rebuild, shown modally by AfficherPopUp.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucPopupAideReconstitutionEnveloppe : Window
    {
        public ucPopupAideReconstitutionEnveloppe()
        {
            InitializeComponent();
        }

        /// <summary>Shows the popup modally.</summary>
        public void AfficherPopUp()
        {
            ShowDialog();
        }

        private void BoutonFermer_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
