/*
 * View of a toast notification: the title, message and image of its CustomDisplayPartViewModel.
 */
using TortaTix.Wpf.ViewModels;
using ToastNotifications.Core;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class CustomDisplayPart : NotificationDisplayPart
    {
        public CustomDisplayPart(CustomDisplayPartViewModel customNotification)
        {
            InitializeComponent();
            DataContext = customNotification;
        }
    }
}
