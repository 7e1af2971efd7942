/*
 * List of studies of EtudesViewModel, with its search text and create command.
 */
namespace TortaTix.Wpf.Views.Pages
{
    public partial class Etudes : PageView
    {
        public Etudes()
        {
            InitializeComponent();
        }
    }
}
