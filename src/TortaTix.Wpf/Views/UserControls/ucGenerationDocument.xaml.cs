/*
 * "Documents" tab of the study results (GenerationDocumentViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucGenerationDocument : UserControl
    {
        public ucGenerationDocument()
        {
            InitializeComponent();
        }
    }
}
