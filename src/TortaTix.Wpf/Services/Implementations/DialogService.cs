/*
 * Opens WPF windows and dialogs for view models. Each window type is created through its
 * parameterless constructor and gets the view model as its DataContext. Modal dialogs are centred
 * on screen and only report whether ShowDialog ran without throwing, logging any exception. Folder
 * and open-file pickers go to the MvvmDialogs library's own service. Message boxes use
 * CustomMessageBox and dim the owning window while open. Members the app doesn't route through
 * here throw NotSupportedException.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels;
using TortaTix.Wpf.Views.Windows;
using Welvovo.Controls.Base;
using MvvmDialogs;
using MvvmDialogs.FrameworkDialogs.FolderBrowser;
using MvvmDialogs.FrameworkDialogs.MessageBox;
using MvvmDialogs.FrameworkDialogs.OpenFile;
using MvvmDialogs.FrameworkDialogs.SaveFile;
using System;
using System.ComponentModel;
using System.Windows;

namespace TortaTix.Wpf.Services.Implementations
{
    //Examples : https://github.com/FantasticFiasco/mvvm-dialogs/tree/master/examples/MvvmDialogs.Example.Wpf/MvvmDialogs.Example.Wpf
    public class DialogService : IDialogService
    {
        /// <summary>
        /// Opens T non-modally and returns at once; ownerViewModel is not used, so no Owner is set
        /// on the window.
        /// </summary>
        public void Show<T>(INotifyPropertyChanged ownerViewModel, INotifyPropertyChanged viewModel) where T : Window
        {
            // Activator.CreateInstance needs T to have a public parameterless constructor,
            // otherwise it throws before any window appears.
            Window window = (Window)(Activator.CreateInstance(typeof(T)));
            window.DataContext = viewModel;
            window.Show();
        }

        public void Show(INotifyPropertyChanged ownerViewModel, INotifyPropertyChanged viewModel)
        {
            throw new NotSupportedException();
        }
        public void ShowCustom<T>(INotifyPropertyChanged ownerViewModel, INotifyPropertyChanged viewModel) where T : IWindow
        {
            throw new NotSupportedException();
        }

        public bool? ShowCustomDialog<T>(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel) where T : IWindow
        {
            throw new NotSupportedException();
        }
        /// <summary>
        /// Returns false only when ShowDialog throws, and true whenever it returns normally,
        /// whatever DialogResult the window set. It never returns null. Errors while creating the
        /// window happen outside the try and reach the caller.
        /// </summary>
        public bool? ShowDialog<T>(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel,bool topMost) where T : Window
        {
            Window window = (T)(Activator.CreateInstance(typeof(T)));
            window.Topmost = topMost;
            window.DataContext = viewModel;
           
            // NeedMousePosition is copied only when the window is a ModalWindow and the view model
            // a ModalViewModel; any other pairing leaves the window's own default.
            ModalWindow modalWindow = window as ModalWindow;
            if(modalWindow != null)
            {
              ModalViewModel modalViewModel= viewModel as ModalViewModel;
                if(modalViewModel != null)
                {
                    modalWindow.NeedMousePosition = modalViewModel.NeedMousePosition;
                }
            }

          
           

            try
            {
                // Set here, after construction, so it overrides any startup location the window
                // chose itself.
                window.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                // Blocks until the user closes the window.
                window.ShowDialog();
                return true;
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                return false;
            }
        }

        public bool? ShowDialog<T>(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel) where T : Window
        {
            // Dialogs opened without the flag are always topmost.
            return ShowDialog<T>(ownerViewModel, viewModel, true);
        }

        /// <summary>
        /// Unlike ShowDialog, the window is shown non-modally; true means Show and the close
        /// request both ran without throwing, false means one of them threw and was logged.
        /// </summary>
        public bool? ShowAndCloseDialog<T>(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel) where T : Window
        {
            T window = (T)(Activator.CreateInstance(typeof(T)));
            window.DataContext = viewModel;

            try
            {
                ShowAndClose(window, viewModel);
                return true;
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                return false;
            }
        }

        private void ShowAndClose<T>(T window, IModalDialogViewModel viewModel) where T : Window
        {

            window.Show();
            // CloseModal is called right after Show returns, without waiting for any user action;
            // view models that aren't a ModalViewModel get no close request.
            ModalViewModel modalviewModel = viewModel as ModalViewModel;
            if (modalviewModel != null)
            {
                modalviewModel.CloseModal();
            }

        }
        public bool? ShowDialog(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel)
        {
            throw new NotSupportedException();
        }

        public bool? ShowFolderBrowserDialog(INotifyPropertyChanged ownerViewModel, FolderBrowserDialogSettings settings)
        {
            // A new library service is created on each call, and the owner view model is passed
            // through unchanged.
            var DialogService = new MvvmDialogs.DialogService();
            return DialogService.ShowFolderBrowserDialog(ownerViewModel, settings);
        }

        public bool? ShowOpenFileDialog(INotifyPropertyChanged ownerViewModel, OpenFileDialogSettings settings)
        {
            var DialogService = new MvvmDialogs.DialogService();
            return DialogService.ShowOpenFileDialog(ownerViewModel, settings);
        }

        public bool? ShowSaveFileDialog(INotifyPropertyChanged ownerViewModel, SaveFileDialogSettings settings)
        {
            throw new NotSupportedException();
        }

        public bool Activate(INotifyPropertyChanged viewModel)
        {
            throw new NotSupportedException();
        }
        public MessageBoxResult ShowMessageBox(INotifyPropertyChanged ownerViewModel, MessageBoxSettings settings)
        {
            throw new NotSupportedException();
        }

        public MessageBoxResult ShowMessageBox(INotifyPropertyChanged ownerViewModel, string messageBoxText, string caption = "", MessageBoxButton button = MessageBoxButton.OK, MessageBoxImage icon = MessageBoxImage.None, MessageBoxResult defaultResult = MessageBoxResult.None)
        {
            // Computed once so that the dimming and the restore below act on the same window.
            var isLoginViewModel = ownerViewModel is LoginViewModel;

            // With a null owner, no window is dimmed or restored and only the box is shown.
            if (ownerViewModel != null)
            {
                if (isLoginViewModel)
                {
                    // A login owner dims the start-up window held by DemarrageVM; every other
                    // owner dims the main window.
                    ViewModelLocator.DemarrageVM.ChangeWindowOpacity();
                }
                else
                {
                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                }
            }

            // The caption becomes the header, so the default empty caption gives an empty header.
            CustomMessageBox msgWindow = new CustomMessageBox(button, icon) { HeaderText = caption, Text = messageBoxText, WindowStartupLocation = WindowStartupLocation.CenterScreen };
            IDialogServiceExtension.OnMessageBoxDisplayed(true);
            msgWindow.ShowDialog();
            IDialogServiceExtension.OnMessageBoxDisplayed(false);
            // Read after ShowDialog returns, once the box has been closed.
            var result = msgWindow.Result;

            if (ownerViewModel != null)
            {
                if (isLoginViewModel)
                {
                    ViewModelLocator.DemarrageVM.ResetWindowOpacity();
                }
                else
                {
                    // Dans le cas ou engine n'apparait pas sur la main window (mais sur une seconde fenêtre)
                    // On ne réinitialise pas l'autre fenêtre
                    if (!(ownerViewModel is ClientDocumentsViewModel) && !(ownerViewModel is ListeEtudeViewModel))
                    {
                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    }
                }
            }


            return result;
        }

        /// <summary>
        /// Explicit implementation, so it is reachable only through an IDialogService reference,
        /// and it always throws.
        /// </summary>
        bool IDialogService.Close(INotifyPropertyChanged viewModel)
        {
            throw new NotSupportedException();
        }
    }
}
