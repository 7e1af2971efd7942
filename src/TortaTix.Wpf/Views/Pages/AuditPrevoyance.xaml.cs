/*
 * Protection audit study: the steps of AuditPrevoyanceViewModel as tabs, with previous/next.
 */
namespace TortaTix.Wpf.Views.Pages
{
    public partial class AuditPrevoyance : PageView
    {
        public AuditPrevoyance()
        {
            InitializeComponent();
        }
    }
}
