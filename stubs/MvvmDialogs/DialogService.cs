// Stand-in for MvvmDialogs (not served): the framework dialogs (open/save file, folder, message box)
// over Microsoft.Win32 and WinForms dialogs. Window and custom dialogs are left to the program's own service.
using System;
using System.ComponentModel;
using System.Windows;
using MvvmDialogs.FrameworkDialogs.FolderBrowser;
using MvvmDialogs.FrameworkDialogs.MessageBox;
using MvvmDialogs.FrameworkDialogs.OpenFile;
using MvvmDialogs.FrameworkDialogs.SaveFile;

namespace MvvmDialogs
{
    public class DialogService : IDialogService
    {
        public void Show<T>(INotifyPropertyChanged ownerViewModel, INotifyPropertyChanged viewModel) where T : Window
        {
            var window = (Window)Activator.CreateInstance(typeof(T));
            window.DataContext = viewModel;
            window.Show();
        }

        public void Show(INotifyPropertyChanged ownerViewModel, INotifyPropertyChanged viewModel) => throw new NotSupportedException();

        public void ShowCustom<T>(INotifyPropertyChanged ownerViewModel, INotifyPropertyChanged viewModel) where T : IWindow
        {
            var window = (IWindow)Activator.CreateInstance(typeof(T));
            window.DataContext = viewModel;
            window.Show();
        }

        public bool? ShowCustomDialog<T>(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel) where T : IWindow
        {
            var window = (IWindow)Activator.CreateInstance(typeof(T));
            window.DataContext = viewModel;
            return window.ShowDialog();
        }

        public bool? ShowDialog<T>(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel, bool topMost) where T : Window
        {
            var window = (Window)Activator.CreateInstance(typeof(T));
            window.Topmost = topMost;
            window.DataContext = viewModel;
            return window.ShowDialog();
        }

        public bool? ShowDialog<T>(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel) where T : Window
            => ShowDialog<T>(ownerViewModel, viewModel, false);

        public bool? ShowAndCloseDialog<T>(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel) where T : Window => throw new NotSupportedException();

        public bool? ShowDialog(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel) => throw new NotSupportedException();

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

        public bool? ShowSaveFileDialog(INotifyPropertyChanged ownerViewModel, SaveFileDialogSettings settings)
        {
            var dialog = new Microsoft.Win32.SaveFileDialog
            {
                Title = settings.Title,
                Filter = settings.Filter,
                FilterIndex = settings.FilterIndex,
                InitialDirectory = settings.InitialDirectory,
                FileName = settings.FileName,
                DefaultExt = settings.DefaultExt,
                OverwritePrompt = settings.OverwritePrompt
            };
            var result = dialog.ShowDialog();
            if (result == true)
            {
                settings.FileName = dialog.FileName;
                settings.FilterIndex = dialog.FilterIndex;
            }
            return result;
        }

        public bool Activate(INotifyPropertyChanged viewModel) => throw new NotSupportedException();

        public bool Close(INotifyPropertyChanged viewModel) => throw new NotSupportedException();

        public MessageBoxResult ShowMessageBox(INotifyPropertyChanged ownerViewModel, MessageBoxSettings settings)
            => MessageBox.Show(settings.MessageBoxText, settings.Caption, settings.Button, settings.Icon, settings.DefaultResult);

        public MessageBoxResult ShowMessageBox(INotifyPropertyChanged ownerViewModel, string messageBoxText, string caption = "", MessageBoxButton button = MessageBoxButton.OK, MessageBoxImage icon = MessageBoxImage.None, MessageBoxResult defaultResult = MessageBoxResult.None)
            => MessageBox.Show(messageBoxText, caption, button, icon, defaultResult);
    }
}
