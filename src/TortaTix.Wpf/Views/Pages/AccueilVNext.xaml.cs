/*
 * Home page: the latest studies and the clients of AccueilViewModel.
 */
namespace TortaTix.Wpf.Views.Pages
{
    public partial class AccueilVNext : PageView
    {
        public AccueilVNext()
        {
            InitializeComponent();
        }
    }
}
