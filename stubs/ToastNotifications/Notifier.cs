// Stand-in for ToastNotifications (not served): Notifier shows each notification's display part in a
// borderless window placed by the position provider, closed by the lifetime supervisor.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Threading;
using ToastNotifications.Core;
using ToastNotifications.Lifetime;
using ToastNotifications.Position;

namespace ToastNotifications
{
    /// <summary>
    /// Unlike the library, which stacks notifications in one shared window, each notification gets
    /// its own window here. FreezeOnMouseEnter is never read, so a notification closes when its
    /// lifetime ends even while under the mouse. With no lifetime supervisor, nothing closes a
    /// notification until Dispose.
    /// </summary>
    public class NotifierConfiguration
    {
        public TimeAndCountBasedLifetimeSupervisor LifetimeSupervisor { get; set; }
        public PrimaryScreenPositionProvider PositionProvider { get; set; }
        public Dispatcher Dispatcher { get; set; }
    }

    public class Notifier : IDisposable
    {
        private readonly NotifierConfiguration _configuration = new NotifierConfiguration();
        private readonly List<Window> _shown = new List<Window>();

        public Notifier(Action<NotifierConfiguration> configureAction)
        {
            configureAction(_configuration);
        }

        public void Notify<T>(Func<INotification> createNotification) where T : INotification
        {
            var dispatcher = _configuration.Dispatcher ?? Dispatcher.CurrentDispatcher;
            dispatcher.Invoke(() => Show(createNotification()));
        }

        private void Show(INotification notification)
        {
            var supervisor = _configuration.LifetimeSupervisor;
            if (supervisor != null)
            {
                while (_shown.Count >= supervisor.MaximumNotificationCount.Count && _shown.Count > 0)
                    Close(_shown[0]);
            }

            var window = new Window
            {
                Content = notification.DisplayPart,
                WindowStyle = WindowStyle.None,
                ResizeMode = ResizeMode.NoResize,
                SizeToContent = SizeToContent.WidthAndHeight,
                ShowInTaskbar = false,
                Topmost = true,
                ShowActivated = false
            };
            window.Loaded += (s, e) =>
            {
                // The index is taken once at load and the position is never recomputed. When an
                // earlier notification closes, the others keep their place and leave a gap, where
                // the library moves them up.
                var position = (_configuration.PositionProvider ?? new PrimaryScreenPositionProvider(Corner.BottomRight, 0, 0))
                    .GetPosition(window.ActualWidth, window.ActualHeight, _shown.IndexOf(window));
                window.Left = position.X;
                window.Top = position.Y;
            };
            _shown.Add(window);
            window.Show();

            if (supervisor != null)
            {
                var timer = new DispatcherTimer { Interval = supervisor.NotificationLifetime };
                timer.Tick += (s, e) => { timer.Stop(); Close(window); };
                timer.Start();
            }
        }

        private void Close(Window window)
        {
            _shown.Remove(window);
            window.Close();
        }

        public void Dispose()
        {
            foreach (var window in _shown.ToArray())
                Close(window);
        }
    }
}

namespace ToastNotifications.Core
{
    public interface INotification
    {
        string Message { get; }
        NotificationDisplayPart DisplayPart { get; }
    }

    public class MessageOptions
    {
        public double? FontSize { get; set; }
        public bool FreezeOnMouseEnter { get; set; }
    }

    public abstract class NotificationBase : INotification
    {
        protected NotificationBase(string message, MessageOptions options)
        {
            Message = message;
            Options = options ?? new MessageOptions();
        }

        public string Message { get; }
        public MessageOptions Options { get; }
        public abstract NotificationDisplayPart DisplayPart { get; }
    }

    public class NotificationDisplayPart : System.Windows.Controls.UserControl
    {
    }
}

namespace ToastNotifications.Lifetime
{
    public class MaximumNotificationCount
    {
        private MaximumNotificationCount(int count) { Count = count; }

        public int Count { get; }

        public static MaximumNotificationCount FromCount(int count) => new MaximumNotificationCount(count);
    }

    public class TimeAndCountBasedLifetimeSupervisor
    {
        public TimeAndCountBasedLifetimeSupervisor(TimeSpan notificationLifetime, MaximumNotificationCount maximumNotificationCount)
        {
            NotificationLifetime = notificationLifetime;
            MaximumNotificationCount = maximumNotificationCount;
        }

        public TimeSpan NotificationLifetime { get; }
        public MaximumNotificationCount MaximumNotificationCount { get; }
    }
}

namespace ToastNotifications.Position
{
    public enum Corner { TopRight, TopLeft, BottomRight, BottomLeft }

    public class PrimaryScreenPositionProvider
    {
        private readonly Corner _corner;
        private readonly double _offsetX;
        private readonly double _offsetY;

        public PrimaryScreenPositionProvider(Corner corner, double offsetX, double offsetY)
        {
            _corner = corner;
            _offsetX = offsetX;
            _offsetY = offsetY;
        }

        /// <summary>Top-left point of a notification of the given size, stacked by its index from the corner.</summary>
        public Point GetPosition(double width, double height, int index)
        {
            var area = SystemParameters.WorkArea;
            double shift = index * height;
            double x = _corner == Corner.TopLeft || _corner == Corner.BottomLeft ? area.Left + _offsetX : area.Right - _offsetX - width;
            double y = _corner == Corner.TopLeft || _corner == Corner.TopRight ? area.Top + _offsetY + shift : area.Bottom - _offsetY - height - shift;
            return new Point(x, y);
        }
    }
}
