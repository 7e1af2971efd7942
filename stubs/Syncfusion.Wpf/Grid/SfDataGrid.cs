// Stand-in for Syncfusion.UI.Xaml.Grid (not served): a plain grid control that keeps its items, columns,
// filters, current cell, selection and merged (covered) cell ranges, with the events the code handles.
// It draws no cells.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Syncfusion.Data;
using Syncfusion.UI.Xaml.ScrollAxis;

namespace Syncfusion.UI.Xaml.Grid
{
    public enum AddNewRowPosition { None, Top, Bottom }

    public class GridColumn : DependencyObject
    {
        /// <summary>
        /// These are plain CLR properties, where Syncfusion's GridColumn declares dependency
        /// properties, so a XAML Binding on MappingName, HeaderText or IsHidden fails to load here.
        /// </summary>
        public string MappingName { get; set; }
        public string HeaderText { get; set; }
        public bool IsHidden { get; set; }
        public ObservableCollection<FilterPredicate> FilterPredicates { get; } = new ObservableCollection<FilterPredicate>();
    }

    public class GridTextColumn : GridColumn { }

    public class GridTemplateColumn : GridColumn
    {
        public DataTemplate CellTemplate { get; set; }
    }

    public class Columns : ObservableCollection<GridColumn>
    {
        public GridColumn this[string mappingName] => this.FirstOrDefault(c => c.MappingName == mappingName);
    }

    public class CoveredCellInfo
    {
        public CoveredCellInfo(int left, int right, int top, int bottom)
        {
            Left = left;
            Right = right;
            Top = top;
            Bottom = bottom;
        }

        public int Left { get; }
        public int Right { get; }
        public int Top { get; }
        public int Bottom { get; }

        public bool Contains(int rowIndex, int columnIndex) =>
            rowIndex >= Top && rowIndex <= Bottom && columnIndex >= Left && columnIndex <= Right;

        public bool Intersects(CoveredCellInfo other) =>
            other.Left <= Right && other.Right >= Left && other.Top <= Bottom && other.Bottom >= Top;

        public override bool Equals(object obj) =>
            obj is CoveredCellInfo o && o.Left == Left && o.Right == Right && o.Top == Top && o.Bottom == Bottom;

        public override int GetHashCode() => (Left, Right, Top, Bottom).GetHashCode();
    }

    public class CoveredCellInfoCollection : List<CoveredCellInfo>
    {
        public bool IsInRange(CoveredCellInfo range) => this.Any(c => c.Intersects(range));

        public CoveredCellInfo GetCoveredCellInfo(int rowIndex, int columnIndex) =>
            this.FirstOrDefault(c => c.Contains(rowIndex, columnIndex));
    }

    public class GridCellInfo
    {
        public GridCellInfo(GridColumn column)
        {
            Column = column;
        }

        public GridColumn Column { get; }
    }

    public class GridCurrentCell
    {
        public bool IsEditing { get; internal set; }
        public RowColumnIndex RowColumnIndex { get; internal set; }
    }

    public class CurrentCellManager
    {
        private readonly SfDataGrid grid;

        internal CurrentCellManager(SfDataGrid grid)
        {
            this.grid = grid;
        }

        public GridCurrentCell CurrentCell { get; } = new GridCurrentCell();

        public bool HasCurrentCell { get; internal set; }

        public bool BeginEdit()
        {
            // This only sets the flag. No editor opens and no begin-edit event is raised, whereas
            // Syncfusion raises CurrentCellBeginEdit, which a handler can cancel.
            if (!HasCurrentCell)
                return false;
            CurrentCell.IsEditing = true;
            return true;
        }

        public bool EndEdit()
        {
            if (!CurrentCell.IsEditing)
                return false;
            CurrentCell.IsEditing = false;
            grid.RaiseCurrentCellEndEdit(new CurrentCellEndEditEventArgs(CurrentCell.RowColumnIndex));
            return true;
        }
    }

    public class GridSelectionController
    {
        private readonly SfDataGrid grid;

        internal GridSelectionController(SfDataGrid grid)
        {
            this.grid = grid;
            CurrentCellManager = new CurrentCellManager(grid);
        }

        public CurrentCellManager CurrentCellManager { get; }

        public void ClearSelections(bool exceptCurrentRow) => grid.ClearSelections(exceptCurrentRow);
    }

    public class AddNewRowController
    {
        private readonly SfDataGrid grid;

        internal AddNewRowController(SfDataGrid grid)
        {
            this.grid = grid;
        }

        public void CancelAddNew()
        {
            if (grid.View != null)
                grid.View.IsAddingNew = false;
        }
    }

    public class GridColumnSizer
    {
        public GridColumnSizer(SfDataGrid dataGrid)
        {
            DataGrid = dataGrid;
        }

        protected SfDataGrid DataGrid { get; }
    }

    public class VisualContainer : Panel { }

    public class GridView
    {
        private readonly SfDataGrid grid;

        internal GridView(SfDataGrid grid)
        {
            this.grid = grid;
        }

        public List<RecordEntry> Records { get; } = new List<RecordEntry>();

        public Group TopLevelGroup { get; } = new Group();

        public bool IsAddingNew { get; internal set; }

        public event NotifyCollectionChangedEventHandler CollectionChanged;

        public IPropertyAccessProvider GetPropertyAccessProvider() => grid.PropertyAccess;

        internal void Refresh(NotifyCollectionChangedEventArgs sourceChange)
        {
            Records.Clear();
            if (grid.ItemsSource != null)
                Records.AddRange(grid.ItemsSource.Cast<object>().Where(grid.PassesFilters).Select(o => new RecordEntry(o)));
            // TopLevelGroup always lists the filtered records flat. GroupColumnDescriptions is
            // never read, so nothing is grouped here, unlike Syncfusion's grid.
            TopLevelGroup.DisplayElements.Clear();
            TopLevelGroup.DisplayElements.AddRange(Records);
            if (sourceChange == null)
                return;
            switch (sourceChange.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    CollectionChanged?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add,
                        sourceChange.NewItems.Cast<object>().Select(o => new RecordEntry(o)).ToList()));
                    break;
                case NotifyCollectionChangedAction.Remove:
                    CollectionChanged?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove,
                        sourceChange.OldItems.Cast<object>().Select(o => new RecordEntry(o)).ToList()));
                    break;
                default:
                    CollectionChanged?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                    break;
            }
        }
    }

    public class GridItemsSourceChangedEventArgs : EventArgs { }

    public class GridQueryCoveredRangeEventArgs : EventArgs
    {
        public GridQueryCoveredRangeEventArgs(RowColumnIndex rowColumnIndex, GridColumn gridColumn, object record, object originalSource)
        {
            RowColumnIndex = rowColumnIndex;
            GridColumn = gridColumn;
            Record = record;
        }

        public RowColumnIndex RowColumnIndex { get; }
        public GridColumn GridColumn { get; }
        public object Record { get; }
        public CoveredCellInfo Range { get; set; }
        public bool Handled { get; set; }
    }

    public class RowValidatingEventArgs : EventArgs
    {
        public RowValidatingEventArgs(object rowData, int rowIndex)
        {
            RowData = rowData;
            RowIndex = rowIndex;
        }

        public object RowData { get; }
        public int RowIndex { get; }
        public Dictionary<string, string> ErrorMessages { get; } = new Dictionary<string, string>();
        public bool IsValid { get; set; } = true;
    }

    public class CurrentCellEndEditEventArgs : EventArgs
    {
        public CurrentCellEndEditEventArgs(RowColumnIndex rowColumnIndex)
        {
            RowColumnIndex = rowColumnIndex;
        }

        public RowColumnIndex RowColumnIndex { get; }
    }

    public class CurrentCellActivatedEventArgs : EventArgs
    {
        public CurrentCellActivatedEventArgs(RowColumnIndex currentRowColumnIndex)
        {
            CurrentRowColumnIndex = currentRowColumnIndex;
        }

        public RowColumnIndex CurrentRowColumnIndex { get; }
    }

    public class AddNewRowInitiatingEventArgs : EventArgs
    {
        public AddNewRowInitiatingEventArgs(object newObject)
        {
            NewObject = newObject;
        }

        public object NewObject { get; set; }
    }

    public class GridCellToolTipOpeningEventArgs : EventArgs { }

    public class SfDataGrid : ContentControl
    {
        private readonly List<GridCellInfo> selectedCells = new List<GridCellInfo>();
        private readonly AddNewRowController addNewRowController;

        internal readonly IPropertyAccessProvider PropertyAccess = new PropertyAccessProvider();

        public SfDataGrid()
        {
            SelectionController = new GridSelectionController(this);
            addNewRowController = new AddNewRowController(this);
            Content = VisualContainer;
            Columns.CollectionChanged += (s, e) =>
            {
                if (e.NewItems != null)
                    foreach (GridColumn column in e.NewItems)
                        column.FilterPredicates.CollectionChanged += (s2, e2) => RefreshView(null);
            };
        }

        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(IEnumerable), typeof(SfDataGrid), new PropertyMetadata(null, OnItemsSourceChanged));

        public IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public Columns Columns { get; } = new Columns();
        public GridView View { get; private set; }
        public CoveredCellInfoCollection CoveredCells { get; } = new CoveredCellInfoCollection();
        /// <summary>
        /// TableSummaryRows and UnBoundRows are kept but never read. They add no rows and shift no
        /// row index here, whereas Syncfusion's grid shows them as rows.
        /// </summary>
        public ObservableCollection<object> TableSummaryRows { get; } = new ObservableCollection<object>();
        public ObservableCollection<object> UnBoundRows { get; } = new ObservableCollection<object>();
        public ObservableCollection<object> GroupColumnDescriptions { get; } = new ObservableCollection<object>();
        public AddNewRowPosition AddNewRowPosition { get; set; } = AddNewRowPosition.None;
        public bool ShowRowHeader { get; set; }
        public bool AllowRowHoverHighlighting { get; set; }
        public GridColumnSizer GridColumnSizer { get; set; }
        public GridSelectionController SelectionController { get; }
        internal VisualContainer VisualContainer { get; } = new VisualContainer();

        public event EventHandler<GridItemsSourceChangedEventArgs> ItemsSourceChanged;
        public event EventHandler<GridQueryCoveredRangeEventArgs> QueryCoveredRange;
        public event EventHandler<CurrentCellEndEditEventArgs> CurrentCellEndEdit;
        public event EventHandler<CurrentCellActivatedEventArgs> CurrentCellActivated;
        // Raised by the real grid from its editing rows and tooltips; this stand-in shows no cells.
#pragma warning disable CS0067
        public event EventHandler<RowValidatingEventArgs> RowValidating;
        public event EventHandler<AddNewRowInitiatingEventArgs> AddNewRowInitiating;
        public event EventHandler<GridCellToolTipOpeningEventArgs> CellToolTipOpening;
#pragma warning restore CS0067

        private static void OnItemsSourceChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var grid = (SfDataGrid)d;
            if (e.OldValue is INotifyCollectionChanged oldSource)
                oldSource.CollectionChanged -= grid.Source_CollectionChanged;
            if (e.NewValue is INotifyCollectionChanged newSource)
                newSource.CollectionChanged += grid.Source_CollectionChanged;
            grid.View = e.NewValue == null ? null : new GridView(grid);
            grid.RefreshView(null);
            grid.ItemsSourceChanged?.Invoke(grid, new GridItemsSourceChangedEventArgs());
            grid.RefreshCoveredCells();
        }

        private void Source_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            RefreshView(e);
        }

        private void RefreshView(NotifyCollectionChangedEventArgs sourceChange)
        {
            if (View == null)
                return;
            View.Refresh(sourceChange);
            RefreshCoveredCells();
        }

        internal bool PassesFilters(object record)
        {
            foreach (GridColumn column in Columns.Where(c => c.FilterPredicates.Count > 0))
            {
                object value = PropertyAccess.GetValue(record, column.MappingName);
                // Each predicate is tested for equality alone, whatever its FilterType, so
                // LessThan, Contains and the other types match only equal values here, unlike
                // Syncfusion, which applies the chosen comparison. One matching predicate is
                // enough for a column to pass, and every filtered column must pass.
                bool passes = column.FilterPredicates.Any(p =>
                    p.FilterBehavior == FilterBehavior.StringTyped
                        ? string.Equals(value?.ToString(), p.FilterValue?.ToString())
                        : Equals(value, p.FilterValue));
                if (!passes)
                    return false;
            }
            return true;
        }

        internal int FirstColumnIndex => ShowRowHeader ? 1 : 0;

        internal int FirstRecordRowIndex => AddNewRowPosition == AddNewRowPosition.Top ? 2 : 1;

        internal int AddNewRowIndex
        {
            get
            {
                if (AddNewRowPosition == AddNewRowPosition.None)
                    return -1;
                if (AddNewRowPosition == AddNewRowPosition.Bottom)
                    return FirstRecordRowIndex + (View?.Records.Count ?? 0);
                return 1;
            }
        }

        internal int ResolveToColumnIndex(GridColumn column) => Columns.IndexOf(column) + FirstColumnIndex;

        private void RefreshCoveredCells()
        {
            CoveredCells.Clear();
            if (View == null || QueryCoveredRange == null)
                return;
            // The handler is asked about every visible cell of every record each time the view
            // refreshes. Syncfusion's grid asks only for the cells it draws. A range that overlaps
            // one already kept is dropped, so the first query to claim a cell wins.
            for (int r = 0; r < View.Records.Count; r++)
            {
                foreach (GridColumn column in Columns.Where(c => !c.IsHidden))
                {
                    var rowColumnIndex = new RowColumnIndex(FirstRecordRowIndex + r, ResolveToColumnIndex(column));
                    if (CoveredCells.GetCoveredCellInfo(rowColumnIndex.RowIndex, rowColumnIndex.ColumnIndex) != null)
                        continue;
                    var args = new GridQueryCoveredRangeEventArgs(rowColumnIndex, column, View.Records[r].Data, this);
                    QueryCoveredRange(this, args);
                    if (args.Handled && args.Range != null && !CoveredCells.IsInRange(args.Range))
                        CoveredCells.Add(args.Range);
                }
            }
        }

        public object GetRecordAtRowIndex(int rowIndex)
        {
            int index = rowIndex - FirstRecordRowIndex;
            return View != null && index >= 0 && index < View.Records.Count ? View.Records[index].Data : null;
        }

        public void MoveCurrentCell(RowColumnIndex rowColumnIndex, bool needToClearSelection = true)
        {
            if (needToClearSelection)
                selectedCells.Clear();
            var manager = SelectionController.CurrentCellManager;
            bool changed = !manager.HasCurrentCell || !manager.CurrentCell.RowColumnIndex.Equals(rowColumnIndex);
            manager.CurrentCell.RowColumnIndex = rowColumnIndex;
            // An edit in progress is dropped without CurrentCellEndEdit, where Syncfusion's grid
            // ends the edit before the current cell moves.
            manager.CurrentCell.IsEditing = false;
            manager.HasCurrentCell = true;
            if (changed)
                CurrentCellActivated?.Invoke(this, new CurrentCellActivatedEventArgs(rowColumnIndex));
        }

        /// <summary>
        /// This does nothing here. Syncfusion's grid scrolls the cell into view.
        /// </summary>
        public void ScrollInView(RowColumnIndex rowColumnIndex)
        {
        }

        public List<GridCellInfo> GetSelectedCells() => selectedCells.ToList();

        /// <summary>
        /// rowData is ignored, so the kept cell records only its column, unlike Syncfusion, which
        /// selects the cell of that record.
        /// </summary>
        public void SelectCell(object rowData, GridColumn column)
        {
            selectedCells.Add(new GridCellInfo(column));
        }

        /// <summary>
        /// exceptCurrentRow is ignored and every selected cell is cleared, whereas Syncfusion keeps
        /// the current row's selection when it is true.
        /// </summary>
        public void ClearSelections(bool exceptCurrentRow)
        {
            selectedCells.Clear();
        }

        public AddNewRowController GetAddNewRowController() => addNewRowController;

        internal void RaiseCurrentCellEndEdit(CurrentCellEndEditEventArgs e) => CurrentCellEndEdit?.Invoke(this, e);
    }
}
