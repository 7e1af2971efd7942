/*
 * Declares toast notifications: Show takes a title, a message and an image source, and the
 * ToastNotifications Notifier is exposed for direct use.
 */
using ToastNotifications;
using ToastNotifications.Lifetime;
using ToastNotifications.Position;
using System.Media;
using Welvovo.Model.Entity;
using ToastNotifications.Core;
using System.Windows;

namespace TortaTix.Wpf.Services.Interfaces
{
    public interface INotificationService
    {
        Notifier Notifier { get; }
        void Show(string title, string message, string sourceImage);
    }
}
