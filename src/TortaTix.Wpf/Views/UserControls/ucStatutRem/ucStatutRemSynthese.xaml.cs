/*
 * Synthesis view of the pay-status study. Leaving it (Unloaded) raises the static
 * CommandExecuteEvent, which StatutRemSyntheseViewModel listens to.
 */
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucStatutRemSynthese : UserControl
    {
        public delegate void CommandExecuteDelegate();

        public static event CommandExecuteDelegate CommandExecuteEvent;

        public ucStatutRemSynthese()
        {
            InitializeComponent();
            Unloaded += ucStatutRemSynthese_Unloaded;
        }

        private void ucStatutRemSynthese_Unloaded(object sender, RoutedEventArgs e)
        {
            CommandExecuteEvent?.Invoke();
        }
    }
}
