/*
 * Work-and-pension page: the question groups of CumulEmploiRetraiteViewModel.
 */
namespace TortaTix.Wpf.Views.Pages
{
    public partial class CumulEmploiRetraite : PageView
    {
        public CumulEmploiRetraite()
        {
            InitializeComponent();
        }
    }
}
