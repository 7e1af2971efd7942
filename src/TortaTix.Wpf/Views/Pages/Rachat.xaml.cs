/*
 * Buy-back page: the steps of RachatViewModel as tabs, the current one below.
 */
namespace TortaTix.Wpf.Views.Pages
{
    public partial class Rachat : PageView
    {
        public Rachat()
        {
            InitializeComponent();
        }
    }
}
