// Stand-in for MvvmDialogs (not served): the settings of the framework dialogs.
using System.Windows;

namespace MvvmDialogs.FrameworkDialogs.OpenFile
{
    public class OpenFileDialogSettings
    {
        public string Title { get; set; } = string.Empty;
        public string Filter { get; set; } = string.Empty;
        public int FilterIndex { get; set; } = 1;
        public string InitialDirectory { get; set; } = string.Empty;
        public string FileName { get; set; } = string.Empty;
        public string[] FileNames { get; set; } = new string[0];
        public string SafeFileName { get; set; } = string.Empty;
        public string[] SafeFileNames { get; set; } = new string[0];
        public string DefaultExt { get; set; } = string.Empty;
        public bool Multiselect { get; set; }
        public bool CheckFileExists { get; set; } = true;
    }
}

namespace MvvmDialogs.FrameworkDialogs.SaveFile
{
    public class SaveFileDialogSettings
    {
        public string Title { get; set; } = string.Empty;
        public string Filter { get; set; } = string.Empty;
        public int FilterIndex { get; set; } = 1;
        public string InitialDirectory { get; set; } = string.Empty;
        public string FileName { get; set; } = string.Empty;
        public string DefaultExt { get; set; } = string.Empty;
        public bool OverwritePrompt { get; set; } = true;
    }
}

namespace MvvmDialogs.FrameworkDialogs.FolderBrowser
{
    public class FolderBrowserDialogSettings
    {
        public string Description { get; set; } = string.Empty;
        public string SelectedPath { get; set; } = string.Empty;
        public bool ShowNewFolderButton { get; set; } = true;
    }
}

namespace MvvmDialogs.FrameworkDialogs.MessageBox
{
    public class MessageBoxSettings
    {
        public string MessageBoxText { get; set; } = string.Empty;
        public string Caption { get; set; } = string.Empty;
        public MessageBoxButton Button { get; set; } = MessageBoxButton.OK;
        public MessageBoxImage Icon { get; set; } = MessageBoxImage.None;
        public MessageBoxResult DefaultResult { get; set; } = MessageBoxResult.None;
    }
}
