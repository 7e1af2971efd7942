/*
 * Paging selector holding a list of page labels and the selected label. Whenever a new list is
 * assigned, a "Tout voir" entry is placed at its head. On load, the first entry becomes the
 * selection.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour PagingControl.xaml
    /// </summary>
    public partial class PagingControl : UserControl
    {
        public const string PaginateItemsPropertyName = "PaginateItems";
        public const string SelectedPaginateItemPropertyName = "SelectedPaginateItem";

        /// <summary>
        /// The callback runs only when a different list instance is assigned. It does not run for
        /// the default empty list or when the current list's contents change.
        /// </summary>
        public static readonly DependencyProperty PaginateItemsProperty =
       DependencyProperty.Register(PaginateItemsPropertyName, typeof(List<string>), typeof(PagingControl), new UIPropertyMetadata(new List<string>(),new PropertyChangedCallback(InsertToutVoir)));

        public static readonly DependencyProperty SelectedPaginateItemProperty =
            DependencyProperty.Register(SelectedPaginateItemPropertyName, typeof(string), typeof(PagingControl), new UIPropertyMetadata(string.Empty));

        public PagingControl()
        {
            this.InitializeComponent();
        }

        private void PaginateControl_Loaded(object sender, RoutedEventArgs e)
        {
            // With an assigned list this picks "Tout voir", while with the default empty list
            // FirstOrDefault yields null.
            SelectedPaginateItem = PaginateItems?.FirstOrDefault();

        }

        public List<string> PaginateItems
        {
            get { return (List<string>)GetValue(PaginateItemsProperty); }
            set { SetValue(PaginateItemsProperty, value); }
        }


        /// <summary>
        /// Modifies the assigned list in place, so anyone still holding a reference to that list
        /// also sees the extra first entry.
        /// </summary>
        private static void InsertToutVoir(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            List<string> items = (d as PagingControl).PaginateItems;
            if (items != null)
                items.Insert(0, "Tout voir");
        }

        public string SelectedPaginateItem
        {
            get { return (string)GetValue(SelectedPaginateItemProperty); }
            set { SetValue(SelectedPaginateItemProperty, value); }
        }
    }
}
