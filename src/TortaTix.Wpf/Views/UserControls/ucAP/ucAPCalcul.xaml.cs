/*
 * Code-behind that does nothing beyond loading the calculation control's markup through
 * InitializeComponent.
 */
using System.Windows;
using System.Windows.Controls;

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
