/*
 * Supplementary schemes page: the contracts of each type and the entry of one
 * (RegimesSupplementairesViewModel), above them the study's schemes (PopUpDetailRegimesSupplementairesViewModel).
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
