/*
 * Backs a popup that stacks three empty Syncfusion charts above a close button. The constructor
 * only loads the markup and sets no data context, so the charts see whatever context the popup
 * inherits.
 */
using System.Windows;
using System.Windows.Controls;

using System.Windows.Threading;

using Welvovo.Controls.Base.ControlesUtilisateur.Graphiques;
using Syncfusion.Data.Extensions;

using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.ViewModels;
using static TortaTix.Wpf.Views.UserControls.ucAP.ucAPNotrePropositionSynthese;
using Syncfusion.UI.Xaml.Charts;

namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Logique d'interaction pour ucAPPopupDeces.xaml
    /// </summary>
    public partial class ucAPPopupDeces : UserControl
    {

        public ucAPPopupDeces()
        {
            InitializeComponent();
        }
    }
}
