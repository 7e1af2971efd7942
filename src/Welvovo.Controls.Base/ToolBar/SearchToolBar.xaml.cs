/*
 * Shows a hint text behind the search box while the box is empty. When the control loads, the hint
 * is copied from a SearchToolBarType in its DataContext. After that, each text change either
 * clears the hint or puts it back.
 */
using Welvovo.Controls.Base.ToolBar;
using System.Windows;
using System.Windows.Controls;
using System.Linq.Expressions;
using Welvovo.Controls.Base.Extensions;

namespace Welvovo.Controls.Base.ToolBar
{
    /// <summary>
    /// Logique d'interaction pour SearchToolBar.xaml
    /// </summary>
    public partial class SearchToolBar : ActionBase
    {
        private string _waterMark = string.Empty;


        public SearchToolBar()
        {
            InitializeComponent();


            // Event
            this.Loaded += new RoutedEventHandler(SearchToolBar_Loaded);
        }

        /// <summary>
        /// The DataContext is read only once, so a SearchToolBarType that is set or changed after
        /// loading leaves the stored hint unchanged.
        /// </summary>
        void SearchToolBar_Loaded(object sender, RoutedEventArgs e)
        {
            var item = this.DataContext as SearchToolBarType;

            if (item!=null)
            {
                _waterMark = item.TextWaterMark;
            }
        }

        private void Tb_TextChanged(object sender, TextChangedEventArgs e)
        {
            

            if (tb.Text!=string.Empty)
            {
                tbWatermark.Text = "";
            }
            else
            {
                tbWatermark.Text = _waterMark;
            }
        }


    }


}
