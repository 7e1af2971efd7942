/*
 * Note on co-management, shown modally by AfficherPopup.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class PopupNoteCogerance : Window
    {
        public PopupNoteCogerance()
        {
            InitializeComponent();
        }

        /// <summary>Shows the given popup modally.</summary>
        public void AfficherPopup(PopupNoteCogerance popup)
        {
            popup.ShowDialog();
        }

        private void BoutonFermer_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
