// Stand-in for MvvmDialogs (not served): the framework dialogs the program's own dialog service hands on
// (folder and open file), over WinForms and Microsoft.Win32 dialogs.
using System.ComponentModel;
using MvvmDialogs.FrameworkDialogs.FolderBrowser;
using MvvmDialogs.FrameworkDialogs.OpenFile;

namespace MvvmDialogs
{
    /// <summary>
    /// The owner view model is never used, so the dialogs open with no owner window, unlike
    /// MvvmDialogs, which looks up the view registered for that view model.
    /// </summary>
    public class DialogService
    {
        public bool? ShowFolderBrowserDialog(INotifyPropertyChanged ownerViewModel, FolderBrowserDialogSettings settings)
        {
            using (var dialog = new System.Windows.Forms.FolderBrowserDialog
            {
                Description = settings.Description,
                SelectedPath = settings.SelectedPath,
                ShowNewFolderButton = settings.ShowNewFolderButton
            })
            {
                if (dialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                    return false;
                settings.SelectedPath = dialog.SelectedPath;
                return true;
            }
        }

        public bool? ShowOpenFileDialog(INotifyPropertyChanged ownerViewModel, OpenFileDialogSettings settings)
        {
            var dialog = new Microsoft.Win32.OpenFileDialog
            {
                Title = settings.Title,
                Filter = settings.Filter,
                FilterIndex = settings.FilterIndex,
                InitialDirectory = settings.InitialDirectory,
                FileName = settings.FileName,
                DefaultExt = settings.DefaultExt,
                Multiselect = settings.Multiselect,
                CheckFileExists = settings.CheckFileExists
            };
            var result = dialog.ShowDialog();
            if (result == true)
            {
                settings.FileName = dialog.FileName;
                settings.FileNames = dialog.FileNames;
                settings.SafeFileName = dialog.SafeFileName;
                settings.SafeFileNames = dialog.SafeFileNames;
                settings.FilterIndex = dialog.FilterIndex;
            }
            return result;
        }
    }
}
