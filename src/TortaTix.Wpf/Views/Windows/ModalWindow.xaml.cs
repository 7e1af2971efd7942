/*
 * Host of every popup opened through DialogService.ShowDialog<ModalWindow>: its DataContext is a
 * ModalViewModel, whose ViewModelControl is shown as content, with the custom actions registered
 * for that content as buttons. With NeedMousePosition the window opens at the mouse pointer.
 */
using System.Windows;
using System.Windows.Input;

namespace TortaTix.Wpf.Views.Windows
{
    public partial class ModalWindow : Window
    {
        public ModalWindow()
        {
            InitializeComponent();
        }

        public bool? NeedMousePosition { get; set; }

        private void ModalWindow_Loaded(object sender, RoutedEventArgs e)
        {
            if (NeedMousePosition == true)
            {
                var position = PointToScreen(Mouse.GetPosition(this));
                Left = position.X;
                Top = position.Y;
            }
        }
    }
}
