/*
 * Wraps an empty grid as a user control. The constructor only loads the markup, so any content or
 * behaviour has to be added from outside this class.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;


using TortaTix.Wpf.Views.UserControls.ucAP;

using Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;



namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Logique d'interaction pour ucAPContratsSouscrits1.xaml
    /// </summary>
    public partial class ucAPContratsSouscrits1 : UserControl
    {
        public ucAPContratsSouscrits1()
        {
            // InitializeComponent builds the element tree from the markup. Named elements stay
            // null until it has run, so it must come first.
            this.InitializeComponent();
        }
    }
}
