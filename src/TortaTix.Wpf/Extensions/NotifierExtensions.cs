/*
 * Shows the program's own toast (title, message, image) through the notifier.
 */
using TortaTix.Wpf.ViewModels;
using ToastNotifications;

namespace TortaTix.Wpf.Extensions
{
    public static class NotifierExtensions
    {
        public static void ShowCustomMessage(this Notifier notifier, string title, string message, string sourceImage)
        {
            notifier.Notify<CustomDisplayPartViewModel>(() => new CustomDisplayPartViewModel(title, message, sourceImage));
        }
    }
}
