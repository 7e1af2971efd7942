/*
 * Base of the pages that NavigationService shows in the main window: a plain UserControl, so that a
 * page can sit in the window's ContentControl. Each page sets its DataContext to its view model
 * in XAML; NavigationService then reaches that view model through the DataContext.
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.Pages
{
    public class PageView : UserControl
    {
    }
}
