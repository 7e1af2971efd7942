/*
 * Work-and-pension page: the question groups of CumulEmploiRetraiteViewModel.
 */
using GalaSoft.MvvmLight.Messaging;
using TortaTix.Wpf.ViewModels;

namespace TortaTix.Wpf.Views.Pages
{
    public partial class CumulEmploiRetraite : PageView
    {
        public CumulEmploiRetraite()
        {
            InitializeComponent();
            // Any string sent with the "GetScreen" token runs the view model's GetScreenCERCommand
            // on the gridCER element; the message text itself is ignored.
            Messenger.Default.Register<string>(this, "GetScreen", msg => ((CumulEmploiRetraiteViewModel)DataContext).GetScreenCERCommand.Execute(gridCER));
        }
    }
}
