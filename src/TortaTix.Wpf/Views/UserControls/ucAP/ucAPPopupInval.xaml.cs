/*
 * Backs a popup that holds one Syncfusion chart, preset with a single stacking column series,
 * above a close button. The constructor only loads the markup and assigns no data context.
 */
using System.Windows;
using System.Windows.Controls;

using System.Windows.Threading;

using Welvovo.Controls.Base.ControlesUtilisateur.Graphiques;
using Syncfusion.Data.Extensions;

using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.ViewModels;
using Syncfusion.UI.Xaml.Charts;

namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Logique d'interaction pour ucAPPopupInval.xaml
    /// </summary>
    public partial class ucAPPopupInval : UserControl
    {
        public ucAPPopupInval()
        {
            InitializeComponent();
        }
    }
}
