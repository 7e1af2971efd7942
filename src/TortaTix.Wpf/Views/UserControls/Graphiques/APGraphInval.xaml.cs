/*
 * Hosts one Syncfusion chart preset with a single stacking column series. The constructor only
 * loads that markup and sets no data context.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.ViewModels;

using System.Windows.Controls;
using Syncfusion.UI.Xaml.Charts;

namespace TortaTix.Wpf.Views.UserControls.Graphiques
{
    public partial class APGraphInval : UserControl
    {
        public APGraphInval()
        {
            InitializeComponent();
        }
    }
}
