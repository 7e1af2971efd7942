/*
 * "Support" tab of the sign-in page (SupportViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucSupport : UserControl
    {
        public ucSupport()
        {
            InitializeComponent();
        }
    }
}
