/*
 * Provides an attached string property that XAML can bind, and pushes each new value into a
 * WebBrowser's Source.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace TelviVel
{
    public static class WebBrowserUtility
    {
        /// <summary>
        /// Default null; every change is routed through BindableSourcePropertyChanged.
        /// </summary>
        public static readonly DependencyProperty BindableSourceProperty =
            DependencyProperty.RegisterAttached("BindableSource", typeof(string), typeof(WebBrowserUtility),
            new UIPropertyMetadata(null, BindableSourcePropertyChanged));

        public static string GetBindableSource(DependencyObject obj)
        {
            return (string)obj.GetValue(BindableSourceProperty);
        }

        public static void SetBindableSource(DependencyObject obj, string value)
        {
            obj.SetValue(BindableSourceProperty, value);
        }

        /// <summary>
        /// Acts only on a WebBrowser that is visible when the value changes. A change made while it
        /// is hidden is skipped and is not replayed when it becomes visible.
        /// </summary>
        public static void BindableSourcePropertyChanged
          (DependencyObject o, DependencyPropertyChangedEventArgs e)
        {
            var browser = o as WebBrowser;
            if (browser != null)
                if (browser.Visibility == Visibility.Visible)
                {
                    string uri = e.NewValue as string;
                    try
                    {
                        // A null or empty string clears Source. A string that cannot be parsed as
                        // a Uri throws inside the try and leaves the current page unchanged.
                        browser.Source = !String.IsNullOrEmpty(uri) ? new Uri(uri) : null;
                    }
                    catch
                    {
                    }
                }
        }
    }
}
