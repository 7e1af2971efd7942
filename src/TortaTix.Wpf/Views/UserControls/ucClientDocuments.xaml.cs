/*
 * Documents tab of the client record popup; its DataContext (ClientDocumentsViewModel) is given by
 * NavigationService.GoFicheClient.
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucClientDocuments : UserControl
    {
        public ucClientDocuments()
        {
            InitializeComponent();
        }
    }
}
