/*
 * "Synthèse" tab of the study results (SyntheseViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucSynthese : UserControl
    {
        public ucSynthese()
        {
            InitializeComponent();
        }
    }
}
