/*
 * Handles preview wheel events of the ScrollViewer declared in this panel's markup, scrolling two
 * extra lines for each event.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace TortaTix.Wpf.Views.UserControls
{
    /// <summary>
    /// Logique d'interaction pour ucDetailUtilisateur.xaml
    /// </summary>
    public partial class ucDetailUtilisateur : UserControl
    {
        public ucDetailUtilisateur()
        {
            InitializeComponent();            
        }

        /// <summary>
        /// A positive Delta (wheel turned away from the user) scrolls up, and anything else,
        /// including 0, scrolls down. e.Handled stays false, so the ScrollViewer's own wheel
        /// scrolling still runs after this preview step and the two lines come on top of it.
        /// </summary>
        private void ScrollViewer_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            var scrollViewer = sender as ScrollViewer;
            if (scrollViewer != null)
            {
                if (e.Delta > 0)
                {
                    scrollViewer.LineUp();
                    scrollViewer.LineUp();
                }
                else
                {
                    scrollViewer.LineDown();
                    scrollViewer.LineDown();
                }
            }
        }
    }
}
