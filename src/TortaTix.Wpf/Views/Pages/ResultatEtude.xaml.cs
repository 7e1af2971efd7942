/*
 * Result page of a retirement study: the steps of ResultatEtudeViewModel as tabs, the current one
 * below. Leaving the page (Unloaded) raises the static CommandExecuteEvent, on which
 * SyntheseViewModel may open the rating popup.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.Pages
{
    public partial class ResultatEtude : PageView
    {
        public delegate void CommandExecuteDelegate();

        public static event CommandExecuteDelegate CommandExecuteEvent;

        public ResultatEtude()
        {
            InitializeComponent();
            Unloaded += ResultatEtude_Unloaded;
        }

        private void ResultatEtude_Unloaded(object sender, RoutedEventArgs e)
        {
            CommandExecuteEvent?.Invoke();
        }
    }
}
