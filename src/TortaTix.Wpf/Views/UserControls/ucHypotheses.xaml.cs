/*
 * "Hypothèse" step of the retirement study (HypothesesViewModel). Each edited future year goes to
 * ValidateCarriereCommand { row, recompute quarters, quarters entered by hand }, then the dates are
 * recalculated by ReCalculTxPleinEtDepartAnticipeCommand, as the career grid control
 * ReleveDeCarriere (Welvovo.Controls.Main) does with CalculerTxPleinEtDateDepartCommand.
 */
using System;
using System.Windows.Controls;
using TortaTix.Wpf.ViewModels;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucHypotheses : UserControl
    {
        public ucHypotheses()
        {
            InitializeComponent();
        }

        /// <summary>
        /// A departure date chosen by the user (not the first one shown) updates the departure
        /// year through IsStartDateChanged.
        /// </summary>
        private void DateDepart_SelectedDateChanged(object sender, SelectionChangedEventArgs e)
        {
            if (e.RemovedItems.Count > 0 && DataContext is HypothesesViewModel vm)
                vm.IsStartDateChanged = true;
        }

        /// <summary>
        /// The income and the regime recompute the quarters; the quarters are marked as entered by
        /// hand.
        /// </summary>
        private void GrilleCarriereFuture_CellEditEnding(object sender, DataGridCellEditEndingEventArgs e)
        {
            if (e.EditAction != DataGridEditAction.Commit || !(e.Row.Item is AnneeCarriere ac) || !(DataContext is HypothesesViewModel vm))
                return;
            string colonne = e.Column.SortMemberPath;
            bool recalculerTrimestres = colonne == "RevenusAnnuel" || colonne == "Regime";
            // The edited value reaches the row after this event: validate once it is there.
            Dispatcher.BeginInvoke(new Action(() =>
            {
                vm.ValidateCarriereCommand.Execute(new object[] { ac, recalculerTrimestres, colonne == "Trimestres" });
                vm.ReCalculTxPleinEtDepartAnticipeCommand.Execute(recalculerTrimestres);
            }));
        }
    }
}
