/*
 * "Documentation" tab of the buyback page (RachatDocumentationViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucRachatDocumentation : UserControl
    {
        public ucRachatDocumentation()
        {
            InitializeComponent();
        }
    }
}
