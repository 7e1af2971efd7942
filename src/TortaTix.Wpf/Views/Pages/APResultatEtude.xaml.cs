/*
 * Result page of a protection audit: the steps of APResultatEtudeViewModel as tabs, the current one below.
 */
namespace TortaTix.Wpf.Views.Pages
{
    public partial class APResultatEtude : PageView
    {
        public APResultatEtude()
        {
            InitializeComponent();
        }
    }
}
