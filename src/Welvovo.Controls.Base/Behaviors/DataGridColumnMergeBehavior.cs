/*
 * Merges vertically adjacent SfDataGrid cells that show the same value, for the columns whose
 * mapping names are listed in Columns. The grid asks for ranges through QueryCoveredRange. The
 * handler builds each range by walking up and down from the queried row while the formatted value
 * stays equal and only record rows are met. Values are read through the property accessor captured
 * when ItemsSource changes. The Trimestres column compares the total of quarters for the row's
 * year instead of its own cell value, and merging an Annee cell also runs the same query for
 * Trimestres.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Interactivity;
using Welvovo.Model.Entity;
using Syncfusion.UI.Xaml.Grid;
using System.Collections.ObjectModel;
using Syncfusion.Data;
using Syncfusion.UI.Xaml.Grid.Helpers;
using Syncfusion.Data.Extensions;
namespace Welvovo.Controls.Base.Behaviors
{
    public class DataGridColumnMergeBehavior : Behavior<SfDataGrid>
    {
        public const string BlockFusionListPropertyName = "BlockFusionList";

        /// <summary>
        /// Assigned only in the ItemsSourceChanged handler and used by GetRange and both row
        /// walkers without a null check, so the grid must receive an ItemsSource with a view after
        /// the behavior attaches.
        /// </summary>
        private IPropertyAccessProvider reflector;

        #region Constructors

        /// <summary>
        /// Both lists start empty, so with no configuration no column merges and no range is
        /// blocked.
        /// </summary>
        public DataGridColumnMergeBehavior()
        {
            Columns = new List<string>();
            BlockFusionList = new List<CoveredCellInfo>();
        }
        #endregion

        #region DependencyProperty
        /// <summary>
        /// Registered under the name Columns and bound two-way by default; it holds the mapping
        /// names whose cells may merge.
        /// </summary>
        public static readonly DependencyProperty ColumnsItemsProperty = DependencyProperty.Register(
            "Columns",
            typeof(IList),
            typeof(DataGridColumnMergeBehavior),
            new FrameworkPropertyMetadata {BindsTwoWayByDefault = true});

        public IList Columns
        {
            get => (IList)GetValue(ColumnsItemsProperty);
            set => SetValue(ColumnsItemsProperty, value);
        }

        /// <summary>
        /// Ranges listed here are never applied, even when their values match.
        /// </summary>
        public static readonly DependencyProperty BlockFusionListProperty = DependencyProperty.Register(
            BlockFusionListPropertyName,
            typeof(IList),
            typeof(DataGridColumnMergeBehavior),
            new UIPropertyMetadata());

        public IList BlockFusionList
        {
            get => (IList)GetValue(BlockFusionListProperty);
            set => SetValue(BlockFusionListProperty, value);
        }

        #endregion
        #region Override
        /// <summary>
        /// Both events are needed: one captures the property accessor and the other answers merge
        /// queries.
        /// </summary>
        protected override void OnAttached()
        {
            AssociatedObject.ItemsSourceChanged += DataGrid_ItemsSourceChanged;
            AssociatedObject.QueryCoveredRange += DataGrid_QueryCoveredRange;
        }

        protected override void OnDetaching()
        {
            AssociatedObject.ItemsSourceChanged -= DataGrid_ItemsSourceChanged;
            AssociatedObject.QueryCoveredRange -= DataGrid_QueryCoveredRange;
            base.OnDetaching();
        }

        private void DataGrid_ItemsSourceChanged(object sender, GridItemsSourceChangedEventArgs e)
        {
            reflector = AssociatedObject.View != null ? AssociatedObject.View.GetPropertyAccessProvider() : null;
        }

        private void DataGrid_QueryCoveredRange(object sender, GridQueryCoveredRangeEventArgs e)
        {
            // Skips columns with no mapping name or not listed in Columns, which leaves the cell
            // unmerged.
            if (string.IsNullOrWhiteSpace(e?.GridColumn?.MappingName) ||
                !Columns.Contains(e.GridColumn.MappingName))
            {
                return;
            }
            var range = GetRange(e.GridColumn, e.RowColumnIndex.RowIndex, e.RowColumnIndex.ColumnIndex,
                e.Record);
            // A null range means the cell's value is blank.
            if (range == null || BlockFusionList?.Contains(range) == true)
            {
                return;
            }
            // A range that CoveredCells already reports as in range is not applied again.
            if (!AssociatedObject.CoveredCells.IsInRange(range))
            {
                e.Range = range;
                e.Handled = true;

                // After an Annee cell merges, the same query runs for the Trimestres column at
                // fixed index 8 in the same row, with the column looked up by its mapping name.
                if (e.GridColumn.MappingName == "Annee")
                {
                    DataGrid_QueryCoveredRange(sender,
                        new GridQueryCoveredRangeEventArgs(new Syncfusion.UI.Xaml.ScrollAxis.RowColumnIndex(e.RowColumnIndex.RowIndex, 8),
                            AssociatedObject.Columns["Trimestres"], e.Record,
                            sender));
                }
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        ///     Call this method to return valid CoveredCellInfo
        /// </summary>
        private CoveredCellInfo GetRange(GridColumn column, int rowIndex, int columnIndex,
            object rowData)
        {
            // Starts as the single queried cell; only the rows change later, never the column.
            var range = new CoveredCellInfo(columnIndex, columnIndex, rowIndex, rowIndex);
            object data = null;
            object annee = null;
            if (column.MappingName != "Trimestres")
            {
                data = reflector.GetFormattedValue(rowData, column.MappingName);
            }
            // For Trimestres, the compared value is the sum of Trimestres over every AnneeCarriere
            // in ItemsSource that has this row's Annee, and annee keeps that Annee so rows from
            // other years never join. ItemsSource must be an ObservableCollection<AnneeCarriere>
            // and Annee must parse as an int. For example, two 2010 rows with 2 quarters each both
            // give 4 and merge.
            if (column.MappingName == "Trimestres")
            {
                annee = reflector.GetFormattedValue(rowData, "Annee");
                data = ((ObservableCollection<AnneeCarriere>)AssociatedObject.ItemsSource).Where(ac => ac.Annee == int.Parse(annee.ToString())).Sum(ac => ac.Trimestres);
            }
            // Null or blank values return null, so empty cells never merge.
            if (string.IsNullOrWhiteSpace(data != null ? data.ToString() : null))
            {
                return null;
            }


            var previousRowIndex = GetPreviousRowIndexWithIdenticalData(rowIndex, data, column.MappingName,
                range.Top, annee);
            var nextRowIndex = GetNextRowIndexWithIdenticalData(rowIndex, data, column.MappingName, range.Bottom, annee);

            // If rows 3 to 5 match and row 4 is queried, the result spans rows 3 to 5 in the one
            // column.
            return new CoveredCellInfo(range.Left, range.Right, previousRowIndex, nextRowIndex);
        }

        private int GetNextRowIndexWithIdenticalData(int rowIndex, object data, string columnMappingName,
            int currentIndex, object annee)
        {
            var nextrowindex = currentIndex;
            // The upper bound counts table summary rows, unbound rows and an add-new row at the
            // top, plus the records, or the top-level display elements when grouped; the loop
            // includes the bound itself.
            var num = AssociatedObject.TableSummaryRows.Count + AssociatedObject.UnBoundRows.Count +
                              (AssociatedObject.AddNewRowPosition == AddNewRowPosition.Top ? 1 : 0);
            if (AssociatedObject.GroupColumnDescriptions.Count == 0)
            {
                num += AssociatedObject.View.Records.Count;
            }
            else
            {
                num += AssociatedObject.View.TopLevelGroup.DisplayElements.Count;
            }

            for (var i = rowIndex + 1; i < num + 1; i++)
            {
                var recordEntryAtRowIndex = SelectionHelper.GetRecordEntryAtRowIndex(AssociatedObject, i);
                // Stops at the first entry that is not a record, so a merge never crosses a
                // non-record row.
                if (recordEntryAtRowIndex == null || !recordEntryAtRowIndex.IsRecords)
                {
                    break;
                }

                object compareData = null;
                object compareAnnee = null;
                if (columnMappingName != "Trimestres")
                {
                    compareData = reflector.GetFormattedValue(((RecordEntry)recordEntryAtRowIndex).Data, columnMappingName);
                }
                if (columnMappingName == "Trimestres")
                {
                    compareAnnee = reflector.GetFormattedValue(((RecordEntry)recordEntryAtRowIndex).Data, "Annee");
                    compareData = ((ObservableCollection<AnneeCarriere>)AssociatedObject.ItemsSource).Where(ac => ac.Annee == int.Parse(compareAnnee.ToString())).Sum(ac => ac.Trimestres);
                }
                // Compares formatted values; for Trimestres both sides are boxed int sums.
                if (compareData == null || !compareData.Equals(data))
                {
                    break;
                }

                // When a year is set, a row from another Annee ends the walk even if its sum
                // matches; a 2011 row that also totals 4 still stops a 2010 merge.
                if (annee != null && !(compareAnnee?.Equals(annee) == true))
                {
                    break;
                }
                // Extends the range to this row, so the method returns the last matching row
                // before the walk stops.
                nextrowindex = i;
            }

            return nextrowindex;
        }

        private int GetPreviousRowIndexWithIdenticalData(int rowIndex, object data, string columnMappingName,
            int currentIndex, object annee)
        {
            var previousrowindex = currentIndex;

            // The first data row index depends on rows placed above the records, such as top
            // summaries or an add-new row at the top, so the upward walk never goes above it.
            var startindex = GridIndexResolver.ResolveStartIndexBasedOnPosition(AssociatedObject);
            // Mirrors the downward walk, moving up one row at a time with the same stop rules.
            for (var i = rowIndex - 1; i >= startindex; i--)
            {
                var recordEntryAtRowIndex = SelectionHelper.GetRecordEntryAtRowIndex(AssociatedObject, i);

                if (recordEntryAtRowIndex == null || !recordEntryAtRowIndex.IsRecords)
                {
                    break;
                }

                object compareData = null;
                object compareAnnee = null;

                if (columnMappingName != "Trimestres")
                {
                    compareData = reflector.GetFormattedValue(((RecordEntry)recordEntryAtRowIndex).Data, columnMappingName);
                }

                if (columnMappingName == "Trimestres")
                {
                    compareAnnee = reflector.GetFormattedValue(((RecordEntry)recordEntryAtRowIndex).Data, "Annee");
                    compareData = ((ObservableCollection<AnneeCarriere>)AssociatedObject.ItemsSource).Where(ac => ac.Annee == int.Parse(compareAnnee.ToString())).Sum(ac => ac.Trimestres);
                }

                if (compareData == null || !compareData.Equals(data))
                {
                    break;
                }

                if (annee != null && !(compareAnnee?.Equals(annee) == true))
                {
                    break;
                }


                previousrowindex = i;
            }

            return previousrowindex;
        }
        #endregion
    }
}
