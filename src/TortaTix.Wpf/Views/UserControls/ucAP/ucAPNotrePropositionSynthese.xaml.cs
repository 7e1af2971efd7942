/*
 * Wraps a single ucAPSyntheseControl. On load it asks the inner control to check its default
 * button, and on unload it raises a static event so subscribers elsewhere can react.
 */
using Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Logique d'interaction pour ucAPNotrePropositionSynthese.xaml
    /// </summary>
    public partial class ucAPNotrePropositionSynthese : UserControl
    {
        public delegate void CommandExecuteDelegate();
        /// <summary>
        /// Static, so handlers subscribe on the type rather than on an instance, and they run
        /// whenever any instance unloads.
        /// </summary>
        public static event CommandExecuteDelegate CommandExecuteEvent;
        public ucAPNotrePropositionSynthese()
        {
            this.InitializeComponent();
            Loaded += UcAPNotrePropositionSynthese_Loaded;
            Unloaded += UcAPNotrePropositionSynthese_Unloaded;
        }

        private void UcAPNotrePropositionSynthese_Unloaded(object sender, RoutedEventArgs e)
        {
            // The null check skips the raise when nothing has subscribed.
            if (CommandExecuteEvent != null)
            {
                CommandExecuteEvent();
            }
        }

        private void UcAPNotrePropositionSynthese_Loaded(object sender, RoutedEventArgs e)
        {
            // Called with no argument, Select checks the IJ button and notifies no view model.
            ucApSynthesControl.Select();
        }
    }
}
