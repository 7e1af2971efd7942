/*
 * Check of the Agirc-Arrco points (PopUpVerificationPointsAgircArccoViewModel), shown modally; the view model closes it.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.Windows
{
    public partial class VerificationPointsAgircArrco : Window
    {
        public VerificationPointsAgircArrco()
        {
            InitializeComponent();
        }
    }
}
