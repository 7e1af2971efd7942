/*
 * Window whose markup declares a stack panel holding a text box and a button; the code-behind only
 * calls InitializeComponent, so layout and names come from that markup alone.
 */
using System.Data.SqlTypes;
using System.Windows.Controls;
using TortaTix.Wpf.Views.Windows;
using GalaSoft.MvvmLight.Messaging;
using log4net;
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls
{
    /// <summary>
    /// Logique d'interaction pour PopUpSuggestions.xaml
    /// </summary>
    public partial class PopUpSuggestions : Window
    {
        public PopUpSuggestions()
        {
            InitializeComponent();
        }
    }
}
