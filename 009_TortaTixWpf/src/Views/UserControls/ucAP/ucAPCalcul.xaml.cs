/*
 * Code-behind that does nothing beyond loading the calculation control's markup through
 * InitializeComponent.
 */
using Welvovo.Controls.Main.Extentions;
using System.Windows;
using System.Windows.Controls;
using Xceed.Wpf.Toolkit.PropertyGrid;

namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Interaction logic for ucAPCalcul.xaml
    /// </summary>
    public partial class ucAPCalcul : UserControl
    {
        public ucAPCalcul()
        {
            InitializeComponent();
        }
    }
}
