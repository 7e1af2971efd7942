/*
 * "Hypothèse" step of the retirement study (HypothesesViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucHypotheses : UserControl
    {
        public ucHypotheses()
        {
            InitializeComponent();
        }
    }
}
