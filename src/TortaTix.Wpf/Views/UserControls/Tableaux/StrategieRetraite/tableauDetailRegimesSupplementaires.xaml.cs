/*
 * Code-behind for the supplementary-schemes table. It only loads its XAML and takes everything
 * else from ScreenshotableControl.
 */
using Welvovo.Controls.Base.ControlesUtilisateur;
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.Tableaux.StrategieRetraite
{
    /// <summary>
    /// Interaction logic for tableauDetailRegimesSupplementaires.xaml
    /// </summary>
    public partial class tableauDetailRegimesSupplementaires : ScreenshotableControl
    {
        public tableauDetailRegimesSupplementaires()
        {
            InitializeComponent();
        }
    }
}
