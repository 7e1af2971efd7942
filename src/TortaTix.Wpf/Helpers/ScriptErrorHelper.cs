/*
 * Switches the script error dialogs of a WPF WebBrowser on or off. It reads the control's private
 * _axIWebBrowser2 field through reflection and sets the Silent property on the COM browser object
 * stored there.
 */
using System.Reflection;
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Helpers
{
    public static class ScriptErrorHelper
    {
        public static void HideScriptErrors(WebBrowser wb, bool hide)
        {
            FieldInfo fiComWebBrowser = typeof(WebBrowser).GetField("_axIWebBrowser2", BindingFlags.Instance | BindingFlags.NonPublic);
            if (fiComWebBrowser == null) return;
            object objComWebBrowser = fiComWebBrowser.GetValue(wb);
            if (objComWebBrowser == null)
            {
                // When that object does not exist yet, the same call is repeated once the control
                // has loaded.
                wb.Loaded += (o, s) => HideScriptErrors(wb, hide); //In case we are to early
                return;
            }
            objComWebBrowser.GetType().InvokeMember("Silent", BindingFlags.SetProperty, null, objComWebBrowser, new object[] { hide });
        }
    }
}
