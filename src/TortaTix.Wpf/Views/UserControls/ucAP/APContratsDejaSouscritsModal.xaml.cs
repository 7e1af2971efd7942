using TortaTix.Wpf.ViewModels;
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Interaction logic for APContratsDejaSouscritsModal.xaml
    /// </summary>
    public partial class APContratsDejaSouscritsModal : Window
    {
        public APContratsDejaSouscritsModal()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Setting DialogResult closes the window and makes ShowDialog return true. If the window
        /// was opened with Show instead, WPF throws InvalidOperationException.
        /// </summary>
        private void oui_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
        }

        private void non_Click(object sender, RoutedEventArgs e)
        {
            // Makes ShowDialog return false and closes the dialog.
            this.DialogResult = false;
        }
    }
}
