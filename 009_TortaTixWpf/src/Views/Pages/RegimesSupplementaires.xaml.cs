/*
 * Supplementary schemes of the study, shown by PopUpDetailRegimesSupplementairesViewModel.
 */
namespace TortaTix.Wpf.Views.Pages
{
    public partial class RegimesSupplementaires : PageView
    {
        public RegimesSupplementaires()
        {
            InitializeComponent();
        }
    }
}
