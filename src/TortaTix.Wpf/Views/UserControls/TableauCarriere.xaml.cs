/*
 * Career table of a study (TableauCarriereViewModel and its variants, given as DataContext): the
 * career years shown and edited in grilleCarriere, with the import, year, points, export and clear
 * commands (each career tab adds its own above it, in BilanRetraite). As the career grid control
 * ReleveDeCarriere (Welvovo.Controls.Main) does, each edited row and each added row goes to
 * ValidateCommand, and a removed row revalidates the table.
 */
using System;
using System.Collections.Specialized;
using System.Linq;
using System.Windows.Controls;
using TortaTix.Wpf.ViewModels;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class TableauCarriere : UserControl
    {
        public TableauCarriere()
        {
            InitializeComponent();
            ((INotifyCollectionChanged)grilleCarriere.Items).CollectionChanged += Carriere_CollectionChanged;
        }

        private TableauCarriereViewModel ViewModel => DataContext as TableauCarriereViewModel;

        /// <summary>
        /// An added row is validated with its quarters recomputed, { row, true, false, false };
        /// a row with no regime yet waits for its edit. A removed row revalidates the table. A
        /// reset (new rows given, table cleared) is left to the view model, which totals it itself.
        /// </summary>
        private void Carriere_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.Action == NotifyCollectionChangedAction.Reset)
                return;
            if (e.Action != NotifyCollectionChangedAction.Add)
            {
                ViewModel?.ValidateCommand.Execute(null);
                return;
            }
            foreach (var ac in e.NewItems.OfType<AnneeCarriere>().Where(ac => ac.Regime != null))
                ViewModel?.ValidateCommand.Execute(new object[] { ac, true, false, false });
        }

        /// <summary>
        /// The edited column chooses the flags { row, recompute quarters, quarters entered by hand,
        /// recompute the Agirc-Arrco points }: the income recomputes quarters and points, the regime
        /// and the cadre flag the points, the quarters are marked as entered by hand.
        /// </summary>
        private void GrilleCarriere_CellEditEnding(object sender, DataGridCellEditEndingEventArgs e)
        {
            if (e.EditAction != DataGridEditAction.Commit || !(e.Row.Item is AnneeCarriere ac))
                return;
            string colonne = e.Column.SortMemberPath;
            var parametres = new object[] { ac, colonne == "RevenusAnnuel", colonne == "Trimestres", colonne == "RevenusAnnuel" || colonne == "Regime" || colonne == "EstCadre" };
            // The edited value reaches the row after this event: validate once it is there.
            Dispatcher.BeginInvoke(new Action(() =>
            {
                if (ac.Regime != null)
                    ViewModel?.ValidateCommand.Execute(parametres);
            }));
        }
    }
}
