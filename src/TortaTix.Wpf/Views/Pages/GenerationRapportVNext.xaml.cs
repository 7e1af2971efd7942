/*
 * Report generation page of a protection audit (APGenerationDocumentViewModel).
 */
namespace TortaTix.Wpf.Views.Pages
{
    public partial class GenerationRapportVNext : PageView
    {
        public GenerationRapportVNext()
        {
            InitializeComponent();
        }
    }
}
