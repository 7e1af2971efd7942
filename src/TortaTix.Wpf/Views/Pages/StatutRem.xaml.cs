/*
 * Pay-status study: the steps of StatutRemViewModel as tabs, with previous/next.
 */
namespace TortaTix.Wpf.Views.Pages
{
    public partial class StatutRem : PageView
    {
        public StatutRem()
        {
            InitializeComponent();
        }
    }
}
