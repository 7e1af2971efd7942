/*
 * Sets the notification panel width and the search box width on the main window view model
 * according to the window width. It also sets the tile label visibility on the audit view model.
 */
namespace TortaTix.Wpf.Helpers
{
    using TortaTix.Wpf.ViewModels;

    public static class ResponsiveHelper
    {
        public static void ResizeWidthElements(double widthWindow)
        {
            // The thresholds are tested in ascending order without else, so the last matching
            // block wins. At a width of 1450 the blocks for 1084, 1280 and 1400 all run, leaving
            // 280 and 285. Below 1084 nothing is assigned and the earlier values stay.
            if (widthWindow >= 1084)
            {
                ViewModelLocator.MainWindowVM.WidthBandeauDroitNotification = 200;
                ViewModelLocator.MainWindowVM.WidthTextBoxSearch = 240;
                ViewModelLocator.AuditPrevoyanceVM.VisibilityLibelleTuileVNext = System.Windows.Visibility.Visible;
            }

            if (widthWindow >= 1280)
            {
                ViewModelLocator.MainWindowVM.WidthBandeauDroitNotification = 250;
                ViewModelLocator.MainWindowVM.WidthTextBoxSearch = 285;
                ViewModelLocator.AuditPrevoyanceVM.VisibilityLibelleTuileVNext = System.Windows.Visibility.Visible;
            }

            if (widthWindow >= 1400)
            {
                ViewModelLocator.MainWindowVM.WidthBandeauDroitNotification = 280;
                ViewModelLocator.MainWindowVM.WidthTextBoxSearch = 285;
                ViewModelLocator.AuditPrevoyanceVM.VisibilityLibelleTuileVNext = System.Windows.Visibility.Visible;
            }

            if (widthWindow >= 1600)
            {
                ViewModelLocator.MainWindowVM.WidthBandeauDroitNotification = 350;
                ViewModelLocator.MainWindowVM.WidthTextBoxSearch = 300;
                ViewModelLocator.AuditPrevoyanceVM.VisibilityLibelleTuileVNext = System.Windows.Visibility.Visible;
            }
        }
    }
}
