/*
 * Code-behind for the news panel that reacts to three string messages. One plays a video URL in
 * the embedded browser after clearing the URL's WinINet cache entry, one clears the search box and
 * one shows a warning dialog. HideScriptErrors silences a WebBrowser's script error dialogs
 * through its ActiveX control.
 */
using GalaSoft.MvvmLight.Messaging;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;

namespace TelviVel.Views.UserControls
{
    /// <summary>
    /// Logique d'interaction pour AlerteActu.xaml
    /// </summary>
    public partial class AlerteActu : UserControl
    {
        /// <summary>
        /// WinINet call that removes the cached copy of a URL, so the following Navigate fetches it
        /// again.
        /// </summary>
        [DllImport("wininet.dll", SetLastError = true)]
        private static extern long DeleteUrlCacheEntry(string lpszUrlName);

        private TelviVel.ViewModels.AlerteActusViewModel AlerteActuVM;

        public AlerteActu()
        {
            InitializeComponent();
            // Null if the DataContext is not yet an AlerteActusViewModel when the constructor
            // runs.
            AlerteActuVM = this.DataContext as TelviVel.ViewModels.AlerteActusViewModel;
            Messenger.Default.Register<string>(this, "displayMessageBoxExclamation", DisplayMessageBoxExclamation);
            Messenger.Default.Register<string>(this, "clearSearchBox", ClearSearchBox);
            Messenger.Default.Register<string>(this, "loadVideo", LoadVideo);
        }

        private void LoadVideo(string source)
        {
            DeleteUrlCacheEntry(source);
            browser.Navigate(source);
        }

        private void ClearSearchBox(string obj)
        {
            searchBox.Clear();
        }

        private void DisplayMessageBoxExclamation(string msg)
        {
            MessageBox.Show(msg, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Exclamation);
        }

        public void HideScriptErrors(WebBrowser wb, bool hide)
        {
            // Private field holding the ActiveX IWebBrowser2; when the field doesn't exist, the
            // method does nothing.
            var fiComWebBrowser = typeof(WebBrowser).GetField("_axIWebBrowser2",
                System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            if (fiComWebBrowser == null) return;
            object objComWebBrowser = fiComWebBrowser.GetValue(wb);
            if (objComWebBrowser == null)
            {
                // The ActiveX object only exists once the control is loaded, so the call is
                // retried from the Loaded event.
                wb.Loaded += (o, s) => HideScriptErrors(wb, hide); //In case we are to early
                return;
            }
            objComWebBrowser.GetType().InvokeMember("Silent",
                System.Reflection.BindingFlags.SetProperty, null, objComWebBrowser, new object[] { hide });
        }


    }
}
