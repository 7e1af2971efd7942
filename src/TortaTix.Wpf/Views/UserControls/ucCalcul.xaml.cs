/*
 * "Calcul" step of the retirement study (CalculViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucCalcul : UserControl
    {
        public ucCalcul()
        {
            InitializeComponent();
        }
    }
}
