/*
 * Note on how the pay envelope is rebuilt, shown modally by AfficherPopUpRAP.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucPopupReconstitutionEnveloppe : Window
    {
        public ucPopupReconstitutionEnveloppe()
        {
            InitializeComponent();
        }

        /// <summary>Shows the popup modally.</summary>
        public void AfficherPopUpRAP()
        {
            ShowDialog();
        }

        private void BoutonFermer_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
