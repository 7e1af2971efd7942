// Stand-in for the Syncfusion Windows Forms grouping grid (GridGroupingControl) used by the client search:
// two plain DataGridViews, the bound table on top and the rows of its first relation for the current
// record below, keeping the layout settings given to it and raising the cell events the screen handles.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Syncfusion.Grouping;
using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;

namespace Syncfusion.Windows.Forms
{
    public enum PopupCloseType { None, Done, Canceled, Deactivated }

    public class PopupClosedEventArgs : EventArgs
    {
        public PopupClosedEventArgs(PopupCloseType t) { PopupCloseType = t; }
        public PopupCloseType PopupCloseType { get; }
    }
}

namespace Syncfusion.Grouping
{
    public enum DisplayElementKind { None, Caption, ColumnHeader, Record, NestedTable, AddNewRecord }

    /// <summary>One displayed element; ParentRecord is the record it belongs to.</summary>
    public class Element
    {
        public virtual DisplayElementKind Kind => DisplayElementKind.None;
        public virtual Record ParentRecord { get; internal set; }
        public virtual Record GetRecord() => ParentRecord;
    }

    /// <summary>A data row shown by the grid.</summary>
    public class Record : Element
    {
        internal readonly DataRow Row;
        internal Func<bool> Selected = () => false;
        public Record(DataRow row) { Row = row; }
        public override DisplayElementKind Kind => DisplayElementKind.Record;
        public override Record ParentRecord { get => this; internal set { } }
        public override Record GetRecord() => this;
        public object this[string field] => GetValue(field);
        public object GetValue(string field) => Row[field];
        public bool IsSelected() => Selected();
    }
}

namespace Syncfusion.Windows.Forms.Grid
{
    public enum GridScrollbarMode { Automatic, Enabled, Disabled, Shared }
    public enum GridCellActivateAction { None, SetCurrent, ClickOnCell, DblClickOnCell, PositionCaret, SelectAll }
    public enum GridShowButtons { Show, ShowCurrentRow, ShowCurrentCell, Hide }
    public enum GridCellAppearance { Flat, Raised, Sunken }
    public enum GridHorizontalAlignment { Left, Center, Right }
    public enum GridDropDownStyle { Editable, Exclusive, AutoComplete }
    public enum GridSetCurrentCellOptions { None, SetFocus, ScrollInView, BeginEndUpdate }

    public class GridFontInfo { public bool Bold { get; set; } }

    public class GridStyleInfo
    {
        public Color BackColor { get; set; }
        public Color TextColor { get; set; }
        public string CellType { get; set; }
        public string Description { get; set; }
        public bool WrapText { get; set; }
        public GridHorizontalAlignment HorizontalAlignment { get; set; }
        public StringCollection ChoiceList { get; set; }
        public GridShowButtons ShowButtons { get; set; }
        public GridCellAppearance CellAppearance { get; set; }
        public object CellValue { get; set; }
        public GridDropDownStyle DropDownStyle { get; set; }
        public GridFontInfo Font { get; } = new GridFontInfo();
    }

    public class GridModelOptions { public GridCellActivateAction ActivateCurrentCellBehavior { get; set; } }
    public class GridModel { public GridModelOptions Options { get; } = new GridModelOptions(); }

    public class GridCellRendererBase { }
    public class GridTextBoxCellRenderer : GridCellRendererBase
    {
        public GridTextBoxCellRenderer(TextBox box) { TextBox = box; }
        public TextBox TextBox { get; }
    }
    public class GridComboBoxCellRenderer : GridCellRendererBase
    {
        /// <summary>
        /// The real combo renderer's ListBoxPart holds the whole choice list; this one holds only
        /// the chosen value, at index 0.
        /// </summary>
        public GridComboBoxCellRenderer(object chosen) { ListBoxPart.Items.Add(chosen); ListBoxPart.SelectedIndex = 0; }
        public ListBox ListBoxPart { get; } = new ListBox();
    }

    /// <summary>The current cell of one level of the grid.</summary>
    public class GridCurrentCell
    {
        private readonly DataGridView view;
        internal GridCurrentCell(DataGridView view) { this.view = view; }
        public int RowIndex => view.CurrentCell?.RowIndex ?? -1;
        public int ColIndex => view.CurrentCell?.ColumnIndex ?? -1;
        public GridCellRendererBase Renderer { get; internal set; }
        public void Refresh() { if (view.CurrentCell != null) view.InvalidateCell(view.CurrentCell); }
        /// <summary>
        /// Only SetFocus among the options has an effect here, a column index past the end falls
        /// back to the last visible column, and the move also makes the cell editable and starts
        /// editing.
        /// </summary>
        public bool MoveTo(int rowIndex, int colIndex, GridSetCurrentCellOptions options)
        {
            var visible = view.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).ToList();
            if (rowIndex < 0 || rowIndex >= view.Rows.Count || visible.Count == 0) return false;
            var col = visible[Math.Min(colIndex, visible.Count - 1)];
            view.CurrentCell = view.Rows[rowIndex].Cells[col.Index];
            if (options == GridSetCurrentCellOptions.SetFocus) view.Focus();
            view.ReadOnly = false;
            col.ReadOnly = false;
            view.BeginEdit(false);
            if (view.EditingControl is TextBox box) Renderer = new GridTextBoxCellRenderer(box);
            return true;
        }
    }
}

namespace Syncfusion.Windows.Forms.Grid.Grouping
{
    public class GridTableOptions
    {
        public Color SelectionBackColor { get; set; }
        public Color SelectionTextColor { get; set; }
        public bool AllowSortColumns { get; set; }
        public bool AllowDragColumns { get; set; }
        public SelectionMode ListBoxSelectionMode { get; set; }
    }

    public class GridGroupOptions
    {
        public bool ShowCaption { get; set; }
        public bool ShowAddNewRecordBeforeDetails { get; set; }
        public bool ShowAddNewRecordAfterDetails { get; set; }
    }

    public class GridAppearance
    {
        public GridStyleInfo AnyHeaderCell { get; } = new GridStyleInfo();
        public GridStyleInfo AnyRecordFieldCell { get; } = new GridStyleInfo();
    }

    public class GridColumnDescriptor
    {
        internal GridColumnDescriptor(string name) { Name = name; }
        public string Name { get; }
        public int Width { get; set; }
        public string HeaderText { get; set; }
        public GridAppearance Appearance { get; } = new GridAppearance();
    }

    public class GridColumnDescriptorCollection : IEnumerable
    {
        private readonly List<GridColumnDescriptor> items = new List<GridColumnDescriptor>();
        public GridColumnDescriptor this[string name] => items.First(c => c.Name == name);
        public int Count => items.Count;
        /// <summary>
        /// Adding a name that is already present does nothing, so reloading a DataTable keeps the
        /// width, header and appearance already set on a column.
        /// </summary>
        internal void Add(string name) { if (!items.Any(c => c.Name == name)) items.Add(new GridColumnDescriptor(name)); }
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public class GridVisibleColumnDescriptorCollection : IEnumerable
    {
        internal readonly List<string> Names = new List<string>();
        public int Count => Names.Count;
        public void Remove(string name) { Names.Remove(name); }
        public void Add(string name) { if (!Names.Contains(name)) Names.Add(name); }
        public IEnumerator GetEnumerator() => Names.GetEnumerator();
    }

    public class FieldDescriptorCollection
    {
        private readonly GridTableDescriptor owner;
        internal FieldDescriptorCollection(GridTableDescriptor owner) { this.owner = owner; }
        internal readonly List<string> Names = new List<string>();
        /// <summary>
        /// Each unbound field only adds its name to the descriptor's column lists; the stub
        /// computes no value for it, and ShowNested turns it into an empty text or combo column in
        /// the nested view.
        /// </summary>
        public void Add(string name)
        {
            Names.Add(name);
            owner.Columns.Add(name);
            owner.VisibleColumns.Add(name);
        }
    }

    public class GridRelationDescriptor
    {
        internal GridRelationDescriptor(string name, GridTableDescriptor child) { Name = name; ChildTableDescriptor = child; }
        public string Name { get; }
        public GridTableDescriptor ChildTableDescriptor { get; }
    }

    /// <summary>Describes one level: its columns, which of them show, its relations and rights.</summary>
    public class GridTableDescriptor
    {
        public GridTableDescriptor() { UnboundFields = new FieldDescriptorCollection(this); }
        public string Name { get; internal set; }
        public GridColumnDescriptorCollection Columns { get; } = new GridColumnDescriptorCollection();
        public GridVisibleColumnDescriptorCollection VisibleColumns { get; } = new GridVisibleColumnDescriptorCollection();
        public List<GridRelationDescriptor> Relations { get; } = new List<GridRelationDescriptor>();
        public FieldDescriptorCollection UnboundFields { get; }
        public bool AllowNew { get; set; }
        public bool AllowEdit { get; set; } = true;
        public bool AllowRemove { get; set; }

        internal void Load(DataTable table)
        {
            Name = table.TableName;
            foreach (DataColumn c in table.Columns) { Columns.Add(c.ColumnName); VisibleColumns.Add(c.ColumnName); }
            Relations.Clear();
            foreach (DataRelation r in table.ChildRelations)
            {
                var child = new GridTableDescriptor();
                child.Load(r.ChildTable);
                Relations.Add(new GridRelationDescriptor(r.RelationName, child));
            }
        }
    }

    /// <summary>A nested table shown under its parent record; ChildTable.ParentTable is that nested table.</summary>
    public class GridNestedTable : Element
    {
        internal GridNestedTable(Record parent, GridTable nested) { ParentRecord = parent; ChildTable = new ChildTable(nested); }
        public override DisplayElementKind Kind => DisplayElementKind.NestedTable;
        public ChildTable ChildTable { get; }
    }

    public class ChildTable : Element
    {
        internal ChildTable(GridTable table) { ParentTable = table; }
        public GridTable ParentTable { get; }
    }

    public class DisplayElementCollection
    {
        private readonly GridTable table;
        internal DisplayElementCollection(GridTable table) { this.table = table; }
        public Element this[int index] => table.RecordAt(index);
        public int Count => table.View.Rows.Count;
    }

    /// <summary>The rows of one level as the grid shows them.</summary>
    public class GridTable
    {
        internal readonly DataGridView View;
        internal GridTable(DataGridView view) { View = view; DisplayElements = new DisplayElementCollection(this); }
        public Record CurrentRecord { get; internal set; }
        public Element CurrentElement { get; internal set; }
        public DisplayElementCollection DisplayElements { get; }
        internal Record RecordAt(int rowIndex)
        {
            if (rowIndex < 0 || rowIndex >= View.Rows.Count) return null;
            var drv = View.Rows[rowIndex].DataBoundItem as DataRowView;
            if (drv == null) return null;
            var view = View;
            var row = View.Rows[rowIndex];
            return new Record(drv.Row) { Selected = () => row.Selected || (view.CurrentRow == row) };
        }
    }

    public class GridTableControl
    {
        internal GridTableControl(GridTableDescriptor descriptor, GridTable table)
        {
            TableDescriptor = descriptor; Table = table; CurrentCell = new GridCurrentCell(table.View);
        }
        public GridTableDescriptor TableDescriptor { get; internal set; }
        public GridTable Table { get; }
        public GridCurrentCell CurrentCell { get; }
        public GridScrollbarMode HScrollBehavior
        {
            get => Table.View.ScrollBars == ScrollBars.Vertical ? GridScrollbarMode.Disabled : GridScrollbarMode.Automatic;
            set => Table.View.ScrollBars = value == GridScrollbarMode.Disabled ? ScrollBars.Vertical : ScrollBars.Both;
        }
    }

    public class GridCellClickEventArgs : EventArgs
    {
        public GridCellClickEventArgs(int row, int col) { RowIndex = row; ColIndex = col; }
        public int RowIndex { get; }
        public int ColIndex { get; }
    }

    public class GridTableControlCellClickEventArgs : EventArgs
    {
        public GridTableControlCellClickEventArgs(GridTableControl tc, GridCellClickEventArgs inner) { TableControl = tc; Inner = inner; }
        public GridTableControl TableControl { get; }
        public GridCellClickEventArgs Inner { get; }
    }

    public class GridTableControlPopupClosedEventArgs : EventArgs
    {
        public GridTableControlPopupClosedEventArgs(GridTableControl tc, PopupClosedEventArgs inner) { TableControl = tc; Inner = inner; }
        public GridTableControl TableControl { get; }
        public PopupClosedEventArgs Inner { get; }
    }

    public class GridTableControlControlEventArgs : EventArgs
    {
        public GridTableControlControlEventArgs(GridTableControl tc, ControlEventArgs inner) { TableControl = tc; Inner = inner; }
        public GridTableControl TableControl { get; }
        public ControlEventArgs Inner { get; }
    }

    public class GridTableControlResizingColumnsEventArgs : EventArgs
    {
        public GridTableControlResizingColumnsEventArgs(GridTableControl tc) { TableControl = tc; }
        public GridTableControl TableControl { get; }
        public CancelEventArgs Inner { get; } = new CancelEventArgs();
    }

    public class GridTableControlResizingRowsEventArgs : EventArgs
    {
        public GridTableControlResizingRowsEventArgs(GridTableControl tc) { TableControl = tc; }
        public GridTableControl TableControl { get; }
        public CancelEventArgs Inner { get; } = new CancelEventArgs();
    }

    public class GridTableCellStyleInfoIdentity
    {
        internal GridTableCellStyleInfoIdentity(Element e) { DisplayElement = e; }
        public Element DisplayElement { get; }
    }

    public class GridTableCellStyleInfo : GridStyleInfo { }

    public class GridTableCellStyleInfoEventArgs : EventArgs
    {
        internal GridTableCellStyleInfoEventArgs(Element e) { TableCellIdentity = new GridTableCellStyleInfoIdentity(e); }
        public GridTableCellStyleInfoIdentity TableCellIdentity { get; }
        public GridTableCellStyleInfo Style { get; } = new GridTableCellStyleInfo();
    }

    public delegate void GridTableCellStyleInfoEventHandler(object sender, GridTableCellStyleInfoEventArgs e);

    /// <summary>The grouping grid: the bound table on top, the first relation's rows of the current record below.</summary>
    public class GridGroupingControl : UserControl, ISupportInitialize
    {
        private readonly DataGridView top = NewView();
        private readonly DataGridView nested = NewView();
        private readonly GridTable topTable, nestedTable;
        private readonly GridTableControl nestedControl;
        private object dataSource;
        private DataTable boundTable;

        public GridGroupingControl()
        {
            var split = new SplitContainer { Dock = DockStyle.Fill, Orientation = Orientation.Horizontal };
            split.Panel1.Controls.Add(top);
            split.Panel2.Controls.Add(nested);
            Controls.Add(split);
            topTable = new GridTable(top);
            nestedTable = new GridTable(nested);
            TableControl = new GridTableControl(TableDescriptor, topTable);
            nestedControl = new GridTableControl(null, nestedTable);

            // Row and column indexes in the click arguments are the DataGridView's zero-based
            // ones, with -1 for headers; the real control reports grid coordinates that count the
            // caption and header rows.
            top.CellClick += (s, e) => { SetCurrentTop(e.RowIndex); TableControlCellClick?.Invoke(this, new GridTableControlCellClickEventArgs(TableControl, new GridCellClickEventArgs(e.RowIndex, e.ColumnIndex))); };
            top.CellDoubleClick += (s, e) => { SetCurrentTop(e.RowIndex); TableControlCellDoubleClick?.Invoke(this, new GridTableControlCellClickEventArgs(TableControl, new GridCellClickEventArgs(e.RowIndex, e.ColumnIndex))); };
            top.CurrentCellChanged += (s, e) => ShowNested();
            nested.CellClick += (s, e) => { SetCurrentNested(e.RowIndex); TableControlCellClick?.Invoke(this, new GridTableControlCellClickEventArgs(nestedControl, new GridCellClickEventArgs(e.RowIndex, e.ColumnIndex))); };
            nested.CellDoubleClick += (s, e) => { SetCurrentNested(e.RowIndex); TableControlCellDoubleClick?.Invoke(this, new GridTableControlCellClickEventArgs(nestedControl, new GridCellClickEventArgs(e.RowIndex, e.ColumnIndex))); };
            // Committing as soon as a combo cell turns dirty makes CellValueChanged, and so the
            // drop-down close event, fire on selection rather than when the cell is left.
            nested.CurrentCellDirtyStateChanged += (s, e) => { if (nested.CurrentCell is DataGridViewComboBoxCell) nested.CommitEdit(DataGridViewDataErrorContexts.Commit); };
            nested.CellValueChanged += NestedCellValueChanged;
            nested.EditingControlShowing += (s, e) =>
            {
                e.Control.Leave -= EditorLeave;
                e.Control.Leave += EditorLeave;
            };
            top.CellFormatting += (s, e) => FormatCell(topTable, e);
            nested.CellFormatting += (s, e) => FormatCell(nestedTable, e);
        }

        private static DataGridView NewView() => new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false, RowHeadersVisible = false,
            AutoGenerateColumns = true, BackgroundColor = Color.White
        };

        public GridTableDescriptor TableDescriptor { get; } = new GridTableDescriptor();
        public GridTable Table => topTable;
        public GridTableControl TableControl { get; }
        public GridTableOptions TableOptions { get; } = new GridTableOptions();
        public GridGroupOptions TopLevelGroupOptions { get; } = new GridGroupOptions();
        public GridGroupOptions NestedTableGroupOptions { get; } = new GridGroupOptions();
        public GridAppearance Appearance { get; } = new GridAppearance();
        public GridModel TableModel { get; } = new GridModel();
        /// <summary>
        /// ThemesEnabled, FreezeCaption, VersionInfo, the group options and TableModel are stored
        /// but never read, so setting them changes nothing here, unlike the real control.
        /// </summary>
        public bool ThemesEnabled { get; set; }
        public bool FreezeCaption { get; set; }
        public string VersionInfo { get; set; }
        public bool ShowRowHeaders { get => top.RowHeadersVisible; set { top.RowHeadersVisible = value; nested.RowHeadersVisible = value; } }

        public event GridTableCellStyleInfoEventHandler QueryCellStyleInfo;
        public event EventHandler<GridTableControlCellClickEventArgs> TableControlCellClick;
        public event EventHandler<GridTableControlCellClickEventArgs> TableControlCellDoubleClick;
        public event EventHandler<GridTableControlPopupClosedEventArgs> TableControlCurrentCellCloseDropDown;
        public event EventHandler<GridTableControlControlEventArgs> TableControlCurrentCellControlLostFocus;
        public event EventHandler<GridTableControlResizingColumnsEventArgs> TableControlResizingColumns;
        public event EventHandler<GridTableControlResizingRowsEventArgs> TableControlResizingRows;

        /// <summary>The DataTable (or DataView) shown at the top level; its first child relation gives the nested level.</summary>
        public object DataSource
        {
            get => dataSource;
            set
            {
                dataSource = value;
                boundTable = value as DataTable ?? (value as DataView)?.Table;
                top.DataSource = null;
                nested.DataSource = null;
                topTable.CurrentRecord = null;
                topTable.CurrentElement = null;
                if (boundTable != null) TableDescriptor.Load(boundTable);
                nestedControl.TableDescriptor = TableDescriptor.Relations.FirstOrDefault()?.ChildTableDescriptor;
                if (boundTable != null) top.DataSource = value;
                // The screen sets the layout right after binding: it is put on the views once the screen's code has run.
                if (!layoutPending) { layoutPending = true; Application.Idle += LayoutOnIdle; }
            }
        }

        private bool layoutPending;
        private void LayoutOnIdle(object sender, EventArgs e)
        {
            Application.Idle -= LayoutOnIdle;
            layoutPending = false;
            nestedControl.TableDescriptor = TableDescriptor.Relations.FirstOrDefault()?.ChildTableDescriptor;
            ShowNested();
            ApplyLayout();
        }

        private void SetCurrentTop(int row)
        {
            var rec = topTable.RecordAt(row);
            topTable.CurrentRecord = rec;
            topTable.CurrentElement = rec;
        }

        private void SetCurrentNested(int row)
        {
            var rec = nestedTable.RecordAt(row);
            if (rec == null) return;
            var parent = topTable.RecordAt(top.CurrentCell?.RowIndex ?? -1);
            nestedTable.CurrentRecord = rec;
            nestedTable.CurrentElement = rec;
            topTable.CurrentRecord = null;
            topTable.CurrentElement = new GridNestedTable(parent, nestedTable);
        }

        private void ShowNested()
        {
            // Any relation after the first is never shown.
            var relation = boundTable?.ChildRelations.Count > 0 ? boundTable.ChildRelations[0] : null;
            var drv = top.CurrentRow?.DataBoundItem as DataRowView;
            nested.DataSource = null;
            nested.Columns.Clear();
            if (relation == null || drv == null) return;
            nested.DataSource = drv.CreateChildView(relation);
            var descriptor = nestedControl.TableDescriptor;
            if (descriptor == null) return;
            foreach (var name in descriptor.UnboundFields.Names)
            {
                var style = descriptor.Columns[name].Appearance.AnyRecordFieldCell;
                DataGridViewColumn col;
                if (style.ChoiceList != null)
                {
                    var combo = new DataGridViewComboBoxColumn { DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox };
                    foreach (var item in style.ChoiceList) combo.Items.Add(item);
                    col = combo;
                }
                else col = new DataGridViewTextBoxColumn();
                col.Name = name;
                nested.Columns.Add(col);
            }
            ApplyLayout();
        }

        /// <summary>Puts the descriptors' widths, headers, visible columns, rights and colours on the views.</summary>
        private void ApplyLayout()
        {
            Apply(top, TableDescriptor);
            if (nestedControl.TableDescriptor != null) Apply(nested, nestedControl.TableDescriptor);
            // Each resizing event is raised once per layout and its Cancel only switches user
            // resizing on or off for both views; the real control raises these events while the
            // user drags.
            var cols = new GridTableControlResizingColumnsEventArgs(TableControl);
            TableControlResizingColumns?.Invoke(this, cols);
            var rows = new GridTableControlResizingRowsEventArgs(TableControl);
            TableControlResizingRows?.Invoke(this, rows);
            foreach (var v in new[] { top, nested })
            {
                v.AllowUserToResizeColumns = !cols.Inner.Cancel;
                v.AllowUserToResizeRows = !rows.Inner.Cancel;
            }
        }

        private void Apply(DataGridView view, GridTableDescriptor d)
        {
            if (Appearance.AnyHeaderCell.BackColor != Color.Empty)
            {
                view.EnableHeadersVisualStyles = false;
                view.ColumnHeadersDefaultCellStyle.BackColor = Appearance.AnyHeaderCell.BackColor;
            }
            if (Appearance.AnyHeaderCell.TextColor != Color.Empty) view.ColumnHeadersDefaultCellStyle.ForeColor = Appearance.AnyHeaderCell.TextColor;
            if (Appearance.AnyRecordFieldCell.TextColor != Color.Empty) view.DefaultCellStyle.ForeColor = Appearance.AnyRecordFieldCell.TextColor;
            if (TableOptions.SelectionBackColor != Color.Empty) view.DefaultCellStyle.SelectionBackColor = TableOptions.SelectionBackColor;
            if (TableOptions.SelectionTextColor != Color.Empty) view.DefaultCellStyle.SelectionForeColor = TableOptions.SelectionTextColor;
            // AllowNew, AllowRemove, AllowDragColumns and ListBoxSelectionMode are ignored; combo
            // columns stay editable even when AllowEdit is false, which the real grid does not
            // allow.
            view.ReadOnly = false;
            foreach (DataGridViewColumn c in view.Columns)
            {
                c.Visible = d.VisibleColumns.Names.Contains(c.Name);
                c.ReadOnly = !(d.AllowEdit || c is DataGridViewComboBoxColumn);
                c.SortMode = TableOptions.AllowSortColumns && !(c is DataGridViewComboBoxColumn) ? DataGridViewColumnSortMode.Automatic : DataGridViewColumnSortMode.NotSortable;
                var cd = d.Columns.Cast<GridColumnDescriptor>().FirstOrDefault(x => x.Name == c.Name);
                if (cd == null) continue;
                if (cd.Width > 0) c.Width = cd.Width;
                if (cd.HeaderText != null) c.HeaderText = cd.HeaderText;
                if (cd.Appearance.AnyRecordFieldCell.TextColor != Color.Empty) c.DefaultCellStyle.ForeColor = cd.Appearance.AnyRecordFieldCell.TextColor;
            }
        }

        private void FormatCell(GridTable table, DataGridViewCellFormattingEventArgs e)
        {
            // Of the style filled in by QueryCellStyleInfo, only Font.Bold is used; colours, cell
            // type, alignment and the other properties the real control applies are dropped, and
            // the identity carries only the record.
            if (QueryCellStyleInfo == null || e.RowIndex < 0) return;
            var rec = table.RecordAt(e.RowIndex);
            if (rec == null) return;
            var args = new GridTableCellStyleInfoEventArgs(rec);
            QueryCellStyleInfo(this, args);
            if (args.Style.Font.Bold) e.CellStyle.Font = new Font(e.CellStyle.Font ?? Font, FontStyle.Bold);
        }

        private void NestedCellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0 || !(nested.Columns[e.ColumnIndex] is DataGridViewComboBoxColumn)) return;
            var cell = nested.Rows[e.RowIndex].Cells[e.ColumnIndex];
            if (cell.Value == null) return;
            SetCurrentNested(e.RowIndex);
            nestedControl.CurrentCell.Renderer = new GridComboBoxCellRenderer(cell.Value);
            // The close type is always None here; the real grid reports how the drop-down was
            // closed, for example Done or Canceled.
            TableControlCurrentCellCloseDropDown?.Invoke(this, new GridTableControlPopupClosedEventArgs(nestedControl, new PopupClosedEventArgs(PopupCloseType.None)));
        }

        private void EditorLeave(object sender, EventArgs e)
        {
            // Only editors of the nested view get this handler, so the lost-focus event always
            // names the nested table control.
            var control = (Control)sender;
            if (nested.IsCurrentCellInEditMode) nested.EndEdit();
            TableControlCurrentCellControlLostFocus?.Invoke(this, new GridTableControlControlEventArgs(nestedControl, new ControlEventArgs(control)));
        }

        /// <summary>
        /// Both methods are empty; the real control suspends and resumes its setup between them.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
    }
}
