// Stand-in built on System.Windows.Forms for the add-in's build and tests; it is not the real control library.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Syncfusion.Data;
using Syncfusion.WinForms.Controls;
using Syncfusion.WinForms.DataGrid.Enums;
using Syncfusion.WinForms.DataGrid.Events;
using Syncfusion.WinForms.DataGrid.Interactivity;
using Syncfusion.WinForms.DataGrid.Renderers;
using Syncfusion.WinForms.DataGrid.Styles;
using Syncfusion.WinForms.GridCommon.ScrollAxis;

namespace Syncfusion.WinForms.DataGrid.Enums
{
    public enum AutoSizeColumnsMode { None, Fill, ColumnHeader, AllCells }
    public enum EditMode { DoubleClick, SingleClick }
    public enum GridSelectionMode { Single, Extended }
    public enum ToolTipMode { Default, None, ShowForAllCells, ShowAllTime, Cell, OnHover, Popup }
    public enum RowType { DefaultRow, CaptionCoveredRow, HeaderRow }
}

namespace Syncfusion.WinForms.DataGrid
{
    public class GroupColumnDescription
    {
        public string ColumnName { get; set; }
    }

    public class SortColumnDescription
    {
        public string ColumnName { get; set; }
        public ListSortDirection SortDirection { get; set; }
    }

    /// <summary>A details view: the rows of RelationalColumn shown under a record, in a grid built like DataGrid.</summary>
    public class GridViewDefinition
    {
        public string RelationalColumn { get; set; }
        public SfDataGrid DataGrid { get; set; }
    }

    public class DataRowBase
    {
        internal DataRowBase(int rowIndex, RowType rowType, object rowData, bool isExpanded)
        { RowIndex = rowIndex; RowType = rowType; RowData = rowData; IsExpanded = isExpanded; }
        /// <summary>0 is the header row; rows below count from 1.</summary>
        public int RowIndex { get; }
        public RowType RowType { get; }
        /// <summary>The record's data object, or the Group of a caption row.</summary>
        public object RowData { get; }
        public bool IsExpanded { get; }
    }

    public class DataColumnBase
    {
        internal DataColumnBase(GridColumn column) { GridColumn = column; }
        public GridColumn GridColumn { get; }
    }

    public class CurrentCellManager
    {
        internal CurrentCellManager(TableControl tc) { CellRenderer = new GridCellRendererBase { TableControl = tc }; }
        public GridCellRendererBase CellRenderer { get; }
    }

    public static class DataGridIndexResolver
    {
        /// <summary>Row index (header = 0) to the index of the record in View.Records; -1 for other rows.</summary>
        public static int ResolveToRecordIndex(TableControl tableControl, int rowIndex)
        {
            var g = tableControl.Grid;
            g.EnsureRows();
            var data = g.RecordAt(rowIndex - 1);
            return data == null || g.View == null ? -1 : g.View.Records.FindIndex(r => ReferenceEquals(r.Data, data));
        }

        public static int ResolveToRowIndex(TableControl tableControl, object record)
        {
            tableControl.Grid.EnsureRows();
            var i = tableControl.Grid.RowOf(record);
            return i < 0 ? -1 : i + 1;
        }
    }

    /// <summary>
    /// The grid's body: a DataGridView in virtual mode. Its row i is the grid's row index i + 1 (0 is the
    /// header), and its column index is the grid's visual column index (group indents and the details
    /// expander first, then Columns in order).
    /// </summary>
    public class TableControl : DataGridView
    {
        internal readonly SfDataGrid Grid;

        internal TableControl(SfDataGrid grid)
        {
            Grid = grid;
            VirtualMode = true;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AllowUserToResizeRows = false;
            RowHeadersVisible = false;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            MultiSelect = true;
            EditMode = DataGridViewEditMode.EditProgrammatically;
            BackgroundColor = SystemColors.Window;
            BorderStyle = BorderStyle.None;
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True;
            ShowCellToolTips = false;
            Dock = DockStyle.Fill;
        }

        public RowColumnIndex PointToCellRowColumnIndex(Point point, bool isInCellArea)
        {
            var h = HitTest(point.X, point.Y);
            return new RowColumnIndex(h.RowIndex + 1, h.ColumnIndex);
        }

        public Rectangle GetCellRectangle(int rowIndex, int columnIndex, bool cellVisibility) =>
            GetCellDisplayRectangle(columnIndex, rowIndex - 1, false);
    }

    /// <summary>A grid shown under a record of its parent; its events are raised on the definition's grid.</summary>
    public class DetailsViewDataGrid : SfDataGrid
    {
        internal DetailsViewDataGrid(SfDataGrid parent, object record, SfDataGrid template)
        {
            parentGrid = parent;
            parentRecord = record;
            TableControl.BorderStyle = BorderStyle.FixedSingle;
            if (template == null) return;
            target = template;
            SelectionMode = template.SelectionMode;
            EditMode = template.EditMode;
            AutoSizeColumnsMode = template.AutoSizeColumnsMode;
            ShowToolTip = template.ShowToolTip;
            ShowHeaderToolTip = template.ShowHeaderToolTip;
            foreach (var c in template.Columns) Columns.Add(c.Clone());
        }

        internal int DesiredHeight
        {
            get
            {
                var tc = TableControl;
                int h = tc.ColumnHeadersHeight + tc.RowCount * tc.RowTemplate.Height + 3;
                int w = tc.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).Sum(c => c.Width);
                return w > tc.ClientSize.Width - 2 ? h + SystemInformation.HorizontalScrollBarHeight : h;
            }
        }
    }

    public class SfDataGrid : Control, ISupportInitialize
    {
        readonly struct DisplayRow
        {
            public DisplayRow(RowType type, object data) { Type = type; Data = data; }
            public readonly RowType Type;
            public readonly object Data;
        }

        sealed class SelectionCollection : ObservableCollection<object>
        {
            protected override void InsertItem(int index, object item) { if (!Contains(item)) base.InsertItem(index, item); }
        }

        readonly List<DisplayRow> rows = new List<DisplayRow>();
        readonly List<GridColumn> map = new List<GridColumn>(); // per visual column; null for indent/expander
        readonly HashSet<object> openGroups = new HashSet<object>();
        readonly Dictionary<object, DetailsViewDataGrid> details = new Dictionary<object, DetailsViewDataGrid>(RefEq.Instance);
        readonly HashSet<object> watched = new HashSet<object>(RefEq.Instance);
        object dataSource;
        int expanderIndex = -1;
        bool syncing, pending, dirty, layingOut, comboInit;
        List<object> selectionBefore;
        ComboBox comboEditor;
        object comboRecord;
        GridComboBoxColumn comboColumn;
        IList<object> comboItems;
        ToolTip toolTip;
        AutoSizeColumnsMode autoSizeColumnsMode;
        internal SfDataGrid target, parentGrid;
        internal object parentRecord;

        public SfDataGrid()
        {
            target = this;
            TableControl = new TableControl(this);
            Controls.Add(TableControl);
            Columns = new GridColumnCollection(this);
            CurrentCell = new CurrentCellManager(TableControl);
            SelectedItems = new SelectionCollection();
            SelectedItems.CollectionChanged += SelectedItemsChanged;
            GroupColumnDescriptions.CollectionChanged += (s, e) => RebuildColumns();
            SortColumnDescriptions.CollectionChanged += (s, e) => View?.Refresh();
            DetailsViewDefinitions.CollectionChanged += (s, e) => RebuildColumns();

            var tc = TableControl;
            tc.CellValueNeeded += OnCellValueNeeded;
            tc.CellValuePushed += OnCellValuePushed;
            tc.CellFormatting += OnCellFormatting;
            tc.CellPainting += OnCellPainting;
            tc.RowPostPaint += OnRowPostPaint;
            tc.CellMouseDown += OnCellMouseDown;
            tc.CellMouseClick += OnCellMouseClick;
            tc.CellMouseDoubleClick += OnCellMouseDoubleClick;
            tc.CellBeginEdit += OnCellBeginEdit;
            tc.EditingControlShowing += (s, e) =>
            {
                e.Control.KeyDown -= OnEditorKeyDown;
                e.Control.KeyDown += OnEditorKeyDown;
            };
            tc.CellEndEdit += OnCellEndEdit;
            tc.SelectionChanged += OnTableSelectionChanged;
            tc.CellMouseEnter += OnCellMouseEnter;
            tc.ColumnHeaderMouseClick += OnColumnHeaderMouseClick;
            tc.DataError += (s, e) => e.ThrowException = false;
            tc.Scroll += (s, e) => LayoutDetails();
            tc.SizeChanged += (s, e) => LayoutDetails();
            tc.ColumnWidthChanged += (s, e) => LayoutDetails();
            tc.ColumnHeadersHeightChanged += (s, e) => LayoutDetails();
        }

        // ---- public surface -------------------------------------------------------------------------

        public TableControl TableControl { get; }
        public GridColumnCollection Columns { get; }
        public ObservableCollection<GroupColumnDescription> GroupColumnDescriptions { get; } = new ObservableCollection<GroupColumnDescription>();
        public ObservableCollection<SortColumnDescription> SortColumnDescriptions { get; } = new ObservableCollection<SortColumnDescription>();
        public ObservableCollection<GridViewDefinition> DetailsViewDefinitions { get; } = new ObservableCollection<GridViewDefinition>();
        public Dictionary<string, GridCellRendererBase> CellRenderers { get; } = new Dictionary<string, GridCellRendererBase>();
        public CurrentCellManager CurrentCell { get; }
        public ContextMenuStrip RecordContextMenu { get; set; }
        public DataGridStyle Style { get; } = new DataGridStyle();
        public ToolTipOptions ToolTipOption { get; } = new ToolTipOptions();

        /// <summary>Filter, sort order, groups and records of the bound source; Nothing while DataSource is Nothing.</summary>
        public CollectionViewAdv View { get; private set; }

        /// <summary>Selected records. Adding an item selects its row.</summary>
        public ObservableCollection<object> SelectedItems { get; }

        /// <summary>The current record if it is selected, else the first selected record.</summary>
        public object SelectedItem
        {
            get
            {
                if (SelectedItems.Count == 0) return null;
                var cur = CurrentItem;
                return cur != null && SelectedItems.Contains(cur) ? cur : SelectedItems[0];
            }
        }

        /// <summary>The record of the current cell's row.</summary>
        public object CurrentItem { get { EnsureRows(); return RecordAt(TableControl.CurrentCell?.RowIndex ?? -1); } }

        public object DataSource
        {
            get => dataSource;
            set
            {
                View?.Detach();
                dataSource = value;
                foreach (var d in details.Values) d.Dispose();
                details.Clear();
                openGroups.Clear();
                syncing = true;
                SelectedItems.Clear();
                syncing = false;
                View = value == null ? null : new CollectionViewAdv(value as IEnumerable, this, RequestRebuild);
                Rebuild();
            }
        }

        public bool AutoGenerateColumns { get; set; } = true;
        public bool AutoGenerateRelations { get; set; } = true;
        public int PreviewRowHeight { get; set; }
        public bool AllowTriStateSorting { get; set; }
        public bool ShowGroupDropArea { get; set; }
        public bool AllowFiltering { get; set; }
        public bool AllowGrouping { get; set; }
        public bool ShowBusyIndicator { get; set; }
        public EditMode EditMode { get; set; }
        public GridSelectionMode SelectionMode { get; set; }
        public bool AllowResizingColumns { get => TableControl.AllowUserToResizeColumns; set => TableControl.AllowUserToResizeColumns = value; }
        public bool ShowToolTip { get; set; }
        public bool ShowHeaderToolTip { get; set; }

        public AutoSizeColumnsMode AutoSizeColumnsMode
        {
            get => autoSizeColumnsMode;
            set { autoSizeColumnsMode = value; for (int i = 0; i < map.Count; i++) map[i]?.Apply(TableControl.Columns[i], value); }
        }

        public void BeginInit() { }
        public void EndInit() { }

        public void ClearSelection() => SelectedItems.Clear();

        public void CollapseAllGroup() { openGroups.Clear(); Rebuild(); }

        public void ExpandGroup(Group group) { if (group != null) { openGroups.Add(GroupKey(group.Key)); Rebuild(); } }

        public void ExpandDetailsViewAt(int recordIndex) { EnsureRows(); var r = RecordByIndex(recordIndex); if (r != null) ExpandDetails(r); }

        public void CollapseDetailsViewAt(int recordIndex) { EnsureRows(); var r = RecordByIndex(recordIndex); if (r != null) CollapseDetails(r); }

        public event EventHandler<CellCheckBoxClickEventArgs> CellCheckBoxClick;
        public event EventHandler<CellComboBoxSelectionChangedEventArgs> CellComboBoxSelectionChanged;
        public event EventHandler<CurrentCellBeginEditEventArgs> CurrentCellBeginEdit;
        public event EventHandler<CurrentCellEndEditEventArgs> CurrentCellEndEdit;
        public event EventHandler<ToolTipOpeningEventArgs> ToolTipOpening;
        public event EventHandler<DetailsViewExpandingEventArgs> DetailsViewExpanding;
        public event EventHandler<DetailsViewCollapsingEventArgs> DetailsViewCollapsing;
        public event EventHandler<ContextMenuOpeningEventArgs> ContextMenuOpening;
        public event EventHandler<QueryUnboundColumnInfoArgs> QueryUnboundColumnInfo;
        public event EventHandler<QueryImageCellStyleEventArgs> QueryImageCellStyle;
        public event EventHandler<SelectionChangedEventArgs> SelectionChanged;
        public event EventHandler<CellClickEventArgs> CellClick;
        public event EventHandler<DrawCellEventArgs> DrawCell;

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                View?.Detach();
                foreach (var d in details.Values) d.Dispose();
                details.Clear();
                Watch(new object[0]);
                toolTip?.Dispose();
            }
            base.Dispose(disposing);
        }

        // ---- rows and columns ----------------------------------------------------------------------


        static object GroupKey(object key) => key ?? DBNull.Value;

        /// <summary>Brings the table's rows up to date if a source or filter change is still pending.</summary>
        internal void EnsureRows() { if (dirty) Rebuild(); }

        internal object RecordAt(int tableRow) =>
            tableRow >= 0 && tableRow < rows.Count && rows[tableRow].Type == RowType.DefaultRow ? rows[tableRow].Data : null;

        internal int RowOf(object record) => rows.FindIndex(r => r.Type == RowType.DefaultRow && ReferenceEquals(r.Data, record));

        object RecordByIndex(int i) { var recs = View?.Records; return recs != null && i >= 0 && i < recs.Count ? recs[i].Data : null; }

        /// <summary>Source, filter or sort changes: one rebuild of the table on the next message-loop pass.</summary>
        void RequestRebuild()
        {
            dirty = true;
            if (pending || !IsHandleCreated) return;
            pending = true;
            BeginInvoke(new Action(() => { pending = false; EnsureRows(); }));
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            EnsureRows();
        }

        internal void RebuildColumns()
        {
            var tc = TableControl;
            syncing = true;
            try
            {
                tc.Columns.Clear();
                map.Clear();
                expanderIndex = -1;
                int indents = GroupColumnDescriptions.Count + (DetailsViewDefinitions.Count > 0 ? 1 : 0);
                for (int i = 0; i < indents; i++)
                {
                    tc.Columns.Add(new DataGridViewTextBoxColumn
                    {
                        Width = 20, MinimumWidth = 20, ReadOnly = true, Resizable = DataGridViewTriState.False,
                        SortMode = DataGridViewColumnSortMode.NotSortable, AutoSizeMode = DataGridViewAutoSizeColumnMode.None,
                    });
                    map.Add(null);
                }
                if (DetailsViewDefinitions.Count > 0) expanderIndex = indents - 1;
                foreach (var c in Columns)
                {
                    var dc = c.CreateColumn();
                    tc.Columns.Add(dc);
                    map.Add(c);
                    c.Apply(dc, autoSizeColumnsMode);
                }
            }
            finally { syncing = false; }
            int lines = Columns.Select(c => (c.HeaderText ?? "").Split('\n').Length).DefaultIfEmpty(1).Max();
            tc.ColumnHeadersHeight = lines * tc.Font.Height + 10;
            View?.Refresh();
            Rebuild();
        }

        internal void SyncColumn(GridColumn c)
        {
            int i = map.IndexOf(c);
            if (i >= 0) { c.Apply(TableControl.Columns[i], autoSizeColumnsMode); LayoutDetails(); }
        }

        void Rebuild()
        {
            dirty = false;
            if (IsDisposed) return;
            rows.Clear();
            var v = View;
            if (v?.TopLevelGroup != null)
                foreach (var g in v.TopLevelGroup.Groups)
                {
                    rows.Add(new DisplayRow(RowType.CaptionCoveredRow, g));
                    if (openGroups.Contains(GroupKey(g.Key))) rows.AddRange(g.Records.Select(r => new DisplayRow(RowType.DefaultRow, r.Data)));
                }
            else if (v != null)
                rows.AddRange(v.Records.Select(r => new DisplayRow(RowType.DefaultRow, r.Data)));

            foreach (var key in details.Keys.ToList())
                if (RowOf(key) < 0) { details[key].Dispose(); details.Remove(key); }
            Watch(v?.Source?.Cast<object>() ?? new object[0]);

            var tc = TableControl;
            syncing = true;
            try
            {
                if (tc.IsCurrentCellInEditMode) tc.EndEdit();
                EndComboEdit();
                tc.RowCount = 0;
                if (tc.ColumnCount > 0) tc.RowCount = rows.Count;
                tc.ClearSelection();
                foreach (var item in SelectedItems) { int i = RowOf(item); if (i >= 0) tc.Rows[i].Selected = true; }
                for (int i = 0; i < map.Count; i++)
                {
                    if (map[i] == null || tc.Columns[i].SortMode == DataGridViewColumnSortMode.NotSortable) continue;
                    var s = SortColumnDescriptions.FirstOrDefault(d => d.ColumnName == map[i].MappingName);
                    tc.Columns[i].HeaderCell.SortGlyphDirection = s == null ? SortOrder.None
                        : s.SortDirection == ListSortDirection.Descending ? SortOrder.Descending : SortOrder.Ascending;
                }
            }
            finally { syncing = false; }
            LayoutDetails();
            tc.Invalidate();
            parentGrid?.LayoutDetails();
        }

        /// <summary>Repaints when a bound row reports a property change.</summary>
        void Watch(IEnumerable<object> items)
        {
            var now = new HashSet<object>(items.OfType<INotifyPropertyChanged>(), RefEq.Instance);
            foreach (INotifyPropertyChanged o in watched.Where(o => !now.Contains(o)).ToList()) { o.PropertyChanged -= ItemChanged; watched.Remove(o); }
            foreach (INotifyPropertyChanged o in now) if (watched.Add(o)) o.PropertyChanged += ItemChanged;
        }

        void ItemChanged(object sender, PropertyChangedEventArgs e) => TableControl.Invalidate();

        // ---- details view --------------------------------------------------------------------------

        void ExpandDetails(object record)
        {
            if (details.ContainsKey(record) || DetailsViewDefinitions.Count == 0) return;
            var a = new DetailsViewExpandingEventArgs { Record = record, OriginalSender = this };
            target.DetailsViewExpanding?.Invoke(target, a);
            if (a.Cancel || RowOf(record) < 0) return;
            var def = DetailsViewDefinitions[0];
            var d = new DetailsViewDataGrid(this, record, def.DataGrid) { Visible = false };
            d.DataSource = Prop.Get(record, def.RelationalColumn) as IEnumerable;
            details[record] = d;
            TableControl.Controls.Add(d);
            LayoutDetails();
        }

        void CollapseDetails(object record)
        {
            if (!details.TryGetValue(record, out var d)) return;
            var a = new DetailsViewCollapsingEventArgs { Record = record, OriginalSender = this };
            target.DetailsViewCollapsing?.Invoke(target, a);
            if (a.Cancel) return;
            details.Remove(record);
            d.Dispose();
            int i = RowOf(record);
            if (i >= 0)
            {
                var row = TableControl.Rows[i];
                row.DividerHeight = 0;
                row.Height = TableControl.RowTemplate.Height;
            }
            LayoutDetails();
        }

        /// <summary>Gives each expanded record's row room below its cells and places the details grid there.</summary>
        internal void LayoutDetails()
        {
            if (layingOut || details.Count == 0) return;
            layingOut = true;
            try
            {
                var tc = TableControl;
                int x = 0;
                for (int i = 0; i <= expanderIndex; i++) x += tc.Columns[i].Width;
                for (int pass = 0; pass < 2; pass++)
                    foreach (var kv in details)
                    {
                        var d = kv.Value;
                        int i = RowOf(kv.Key);
                        if (i < 0) { d.Visible = false; continue; }
                        int want = d.DesiredHeight;
                        var row = tc.Rows[i];
                        if (row.DividerHeight != want)
                        {
                            row.Height = tc.RowTemplate.Height + want;
                            row.DividerHeight = want;
                        }
                        var r = tc.GetRowDisplayRectangle(i, false);
                        if (r.Height == 0 || i < tc.FirstDisplayedScrollingRowIndex) { d.Visible = false; continue; }
                        d.SetBounds(r.X + x, r.Bottom - want, Math.Max(0, r.Width - x), want);
                        d.Visible = true;
                    }
            }
            finally { layingOut = false; }
        }

        // ---- selection -----------------------------------------------------------------------------

        void SelectedItemsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (syncing) return;
            EnsureRows();
            var tc = TableControl;
            syncing = true;
            try
            {
                if (e.Action == NotifyCollectionChangedAction.Add)
                    foreach (var item in e.NewItems) { int i = RowOf(item); if (i >= 0) tc.Rows[i].Selected = true; }
                else
                {
                    tc.ClearSelection();
                    foreach (var item in SelectedItems) { int i = RowOf(item); if (i >= 0) tc.Rows[i].Selected = true; }
                }
            }
            finally { syncing = false; }
        }

        void OnTableSelectionChanged(object sender, EventArgs e)
        {
            if (syncing) return;
            var tc = TableControl;
            var before = SelectedItems.ToList();
            syncing = true;
            try
            {
                if (SelectionMode == GridSelectionMode.Single && tc.SelectedRows.Count > 1 && tc.CurrentCell != null)
                    foreach (DataGridViewRow row in tc.SelectedRows)
                        if (row.Index != tc.CurrentCell.RowIndex) row.Selected = false;
                SelectedItems.Clear();
                foreach (int i in tc.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).OrderBy(i => i))
                    if (RecordAt(i) != null) SelectedItems.Add(RecordAt(i));
            }
            finally { syncing = false; }
            if (parentGrid != null && SelectedItems.Count > 0) parentGrid.SelectFromDetails(parentRecord);
            // The inner grid may clear and then select within one click: report the net change once.
            if (selectionBefore != null) return;
            selectionBefore = before;
            if (IsHandleCreated) BeginInvoke(new Action(RaiseSelectionChanged)); else RaiseSelectionChanged();
        }

        void RaiseSelectionChanged()
        {
            bool same = selectionBefore.SequenceEqual(SelectedItems);
            selectionBefore = null;
            if (same || IsDisposed) return;
            var a = new SelectionChangedEventArgs { OriginalSender = this };
            target.SelectionChanged?.Invoke(target, a);
        }

        /// <summary>A selection inside a details view makes its parent record the parent's selected item.</summary>
        void SelectFromDetails(object record)
        {
            syncing = true;
            try
            {
                TableControl.ClearSelection();
                SelectedItems.Clear();
                SelectedItems.Add(record);
                int i = RowOf(record);
                if (i >= 0) TableControl.Rows[i].Selected = true;
            }
            finally { syncing = false; }
        }

        // ---- cell values ---------------------------------------------------------------------------

        object CellValue(object record, GridColumn c)
        {
            if (c is GridUnboundColumn)
            {
                var a = new QueryUnboundColumnInfoArgs { Record = record, Column = c, UnboundAction = UnboundActions.QueryData, OriginalSender = this };
                target.QueryUnboundColumnInfo?.Invoke(target, a);
                return a.Value;
            }
            var v = Prop.Get(record, c.MappingName);
            if (c is GridCheckBoxColumn) return v is bool b ? b : v != null && Convert.ToBoolean(v, CultureInfo.CurrentCulture);
            return v;
        }

        void OnCellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
        {
            var rec = RecordAt(e.RowIndex);
            var c = e.ColumnIndex < map.Count ? map[e.ColumnIndex] : null;
            if (rec != null && c != null) e.Value = CellValue(rec, c);
        }

        void OnCellValuePushed(object sender, DataGridViewCellValueEventArgs e)
        {
            var rec = RecordAt(e.RowIndex);
            var c = e.ColumnIndex < map.Count ? map[e.ColumnIndex] : null;
            if (rec != null && c != null && c.AllowEditing) Prop.Set(rec, c.MappingName, e.Value);
        }

        void OnCellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex < map.Count && map[e.ColumnIndex] is GridComboBoxColumn cc && !string.IsNullOrEmpty(cc.DisplayMember) && cc.DisplayMember != cc.ValueMember)
            {
                var item = ComboItems(RecordAt(e.RowIndex), cc).FirstOrDefault(i => Equals(Prop.ValueOf(i, cc.ValueMember), e.Value));
                if (item != null) { e.Value = Prop.Text(item, cc.DisplayMember); e.FormattingApplied = true; }
            }
            else if (e.ColumnIndex < map.Count && map[e.ColumnIndex] is GridNumericColumn n && e.Value != null && !(e.Value is string))
            {
                try
                {
                    e.Value = Convert.ToDouble(e.Value, CultureInfo.CurrentCulture).ToString("N", n.NumberFormatInfo ?? NumberFormatInfo.CurrentInfo);
                    e.FormattingApplied = true;
                }
                catch (Exception ex) when (ex is FormatException || ex is InvalidCastException) { }
            }
        }

        static IList<object> ComboItems(object record, GridComboBoxColumn c)
        {
            var src = c.IDataSourceSelector != null ? c.IDataSourceSelector.GetDataSource(record, c.DataSource) : c.DataSource as IEnumerable;
            return src?.Cast<object>().ToList() ?? new List<object>();
        }

        // ---- painting ------------------------------------------------------------------------------

        static void DrawTriangle(Graphics g, Rectangle cell, bool down, Color color)
        {
            int cx = cell.X + cell.Width / 2, cy = cell.Y + Math.Min(cell.Height, 22) / 2;
            var pts = down
                ? new[] { new Point(cx - 4, cy - 2), new Point(cx + 4, cy - 2), new Point(cx, cy + 3) }
                : new[] { new Point(cx - 2, cy - 4), new Point(cx - 2, cy + 4), new Point(cx + 3, cy) };
            using (var b = new SolidBrush(color)) g.FillPolygon(b, pts);
        }

        static void PaintBackground(DataGridViewCellPaintingEventArgs e, bool selected)
        {
            using (var b = new SolidBrush(selected ? e.CellStyle.SelectionBackColor : e.CellStyle.BackColor)) e.Graphics.FillRectangle(b, e.CellBounds);
            e.Paint(e.ClipBounds, DataGridViewPaintParts.Border);
        }

        void OnCellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex < 0 || e.RowIndex >= rows.Count || e.ColumnIndex < 0) return;
            var row = rows[e.RowIndex];
            bool selected = (e.State & DataGridViewElementStates.Selected) != 0;
            if (row.Type == RowType.CaptionCoveredRow)
            {
                using (var b = new SolidBrush(SystemColors.Control)) e.Graphics.FillRectangle(b, e.CellBounds);
                e.Handled = true;
                return;
            }
            if (e.ColumnIndex == expanderIndex)
            {
                PaintBackground(e, selected);
                DrawTriangle(e.Graphics, e.CellBounds, details.ContainsKey(row.Data), SystemColors.ControlDarkDark);
                e.Handled = true;
                return;
            }
            if (map[e.ColumnIndex] is GridComboBoxColumn && map[e.ColumnIndex].AllowEditing)
            {
                e.Paint(e.ClipBounds, DataGridViewPaintParts.All);
                DrawTriangle(e.Graphics, new Rectangle(e.CellBounds.Right - 14, e.CellBounds.Y, 10, e.CellBounds.Height), true,
                    selected ? e.CellStyle.SelectionForeColor : SystemColors.ControlDarkDark);
                e.Handled = true;
                return;
            }
            if (!(map[e.ColumnIndex] is GridImageColumn c)) return;
            var a = new QueryImageCellStyleEventArgs
            {
                Record = row.Data, Column = c, OriginalSender = this,
                DisplayText = Convert.ToString(e.Value, CultureInfo.CurrentCulture) ?? "",
            };
            target.QueryImageCellStyle?.Invoke(target, a);
            PaintBackground(e, selected);
            var r = e.CellBounds;
            r.Height = Math.Min(r.Height, TableControl.RowTemplate.Height);
            int x = r.X + 2;
            if (a.Image != null)
            {
                int h = Math.Min(a.Image.Height, r.Height - 2), w = a.Image.Height == 0 ? 0 : a.Image.Width * h / a.Image.Height;
                e.Graphics.DrawImage(a.Image, x, r.Y + (r.Height - h) / 2, w, h);
                x += w + 3;
            }
            var fore = selected ? e.CellStyle.SelectionForeColor : e.CellStyle.ForeColor;
            TextRenderer.DrawText(e.Graphics, a.DisplayText, e.CellStyle.Font, new Rectangle(x, r.Y, Math.Max(0, r.Right - x), r.Height), fore,
                TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix);
            e.Handled = true;
        }

        void OnRowPostPaint(object sender, DataGridViewRowPostPaintEventArgs e)
        {
            if (e.RowIndex >= rows.Count || rows[e.RowIndex].Type != RowType.CaptionCoveredRow) return;
            var g = (Group)rows[e.RowIndex].Data;
            var by = GroupColumnDescriptions.Count > 0 ? GroupColumnDescriptions[0].ColumnName : "";
            var header = Columns[by]?.HeaderText ?? by;
            var a = new DrawCellEventArgs
            {
                DataRow = new DataRowBase(e.RowIndex + 1, RowType.CaptionCoveredRow, g, openGroups.Contains(GroupKey(g.Key))),
                DisplayText = $"{header} : {g.Key} - {g.ItemsCount} Items",
                OriginalSender = this,
            };
            target.DrawCell?.Invoke(target, a);
            var r = e.RowBounds;
            r.X -= TableControl.HorizontalScrollingOffset;
            DrawTriangle(e.Graphics, new Rectangle(r.X, r.Y, 20, r.Height), a.DataRow.IsExpanded, SystemColors.ControlText);
            TextRenderer.DrawText(e.Graphics, a.DisplayText, TableControl.Font, new Rectangle(r.X + 22, r.Y, Math.Max(0, r.Width - 22), r.Height),
                SystemColors.ControlText, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix);
        }

        // ---- mouse, editing and tooltips ------------------------------------------------------------

        void OnCellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            // A right click selects the record under the mouse, as a left click does.
            var tc = TableControl;
            if (e.Button == MouseButtons.Right && RecordAt(e.RowIndex) != null && e.ColumnIndex >= 0 && !tc.Rows[e.RowIndex].Selected)
                tc.CurrentCell = tc[e.ColumnIndex, e.RowIndex];
        }

        void OnCellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            var tc = TableControl;
            if (e.ColumnIndex < 0) return;
            var c = map[e.ColumnIndex];
            var row = e.RowIndex >= 0 && e.RowIndex < rows.Count ? rows[e.RowIndex] : new DisplayRow(RowType.HeaderRow, null);
            var cell = tc.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false);
            var click = new CellClickEventArgs
            {
                DataRow = new DataRowBase(e.RowIndex + 1, row.Type, row.Data, row.Data != null && details.ContainsKey(row.Data)),
                DataColumn = new DataColumnBase(c),
                MouseEventArgs = new MouseEventArgs(e.Button, e.Clicks, cell.X + e.X, cell.Y + e.Y, e.Delta),
                OriginalSender = this,
            };
            target.CellClick?.Invoke(target, click);
            if (row.Type == RowType.HeaderRow || IsDisposed) return;

            if (e.Button == MouseButtons.Right)
            {
                if (row.Type != RowType.DefaultRow) return;
                var a = new ContextMenuOpeningEventArgs { ColumnIndex = e.ColumnIndex, OriginalSender = this };
                target.ContextMenuOpening?.Invoke(target, a);
                if (!a.Cancel && RecordContextMenu != null) RecordContextMenu.Show(tc, click.MouseEventArgs.Location);
                return;
            }
            if (e.Button != MouseButtons.Left) return;
            if (row.Type == RowType.CaptionCoveredRow)
            {
                var key = GroupKey(((Group)row.Data).Key);
                if (!openGroups.Remove(key)) openGroups.Add(key);
                Rebuild();
            }
            else if (e.ColumnIndex == expanderIndex)
            {
                if (details.ContainsKey(row.Data)) CollapseDetails(row.Data); else ExpandDetails(row.Data);
            }
            else if (c is GridCheckBoxColumn && c.AllowEditing)
                ToggleCheckBox(e.RowIndex, c);
            else if (EditMode == EditMode.SingleClick)
                BeginEdit(e.RowIndex, c);
        }

        void BeginEdit(int tableRow, GridColumn c)
        {
            if (c is GridComboBoxColumn cc && cc.AllowEditing) BeginComboEdit(tableRow, cc);
            else if (c != null && c.EditsInCell) TableControl.BeginEdit(true);
        }

        void OnCellMouseDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            var c = e.ColumnIndex >= 0 ? map[e.ColumnIndex] : null;
            if (e.Button == MouseButtons.Left && EditMode == EditMode.DoubleClick && RecordAt(e.RowIndex) != null)
                BeginEdit(e.RowIndex, c);
        }

        void ToggleCheckBox(int tableRow, GridColumn c)
        {
            var rec = rows[tableRow].Data;
            bool now = (bool)CellValue(rec, c);
            var a = new CellCheckBoxClickEventArgs
            {
                RowIndex = tableRow + 1, Column = c, NewValue = now ? CheckState.Unchecked : CheckState.Checked, OriginalSender = this,
            };
            target.CellCheckBoxClick?.Invoke(target, a);
            if (a.Cancel || IsDisposed) return;
            Prop.Set(rec, c.MappingName, !now);
            TableControl.Invalidate();
        }

        void OnCellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            var a = new CurrentCellBeginEditEventArgs { DataColumn = new DataColumnBase(map[e.ColumnIndex]), OriginalSender = this };
            target.CurrentCellBeginEdit?.Invoke(target, a);
            e.Cancel = a.Cancel;
        }

        void OnEditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape) TableControl.CancelEdit();
            if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Escape) { TableControl.EndEdit(); e.Handled = true; }
        }

        void OnCellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            var a = new CurrentCellEndEditEventArgs { DataColumn = new DataColumnBase(map[e.ColumnIndex]), OriginalSender = this };
            target.CurrentCellEndEdit?.Invoke(target, a);
        }

        /// <summary>Shows a drop-down list over a combo-box cell; picking an item writes its value to the row.</summary>
        void BeginComboEdit(int tableRow, GridComboBoxColumn c)
        {
            EndComboEdit();
            var tc = TableControl;
            var a = new CurrentCellBeginEditEventArgs { DataColumn = new DataColumnBase(c), OriginalSender = this };
            target.CurrentCellBeginEdit?.Invoke(target, a);
            if (a.Cancel || IsDisposed) return;
            if (comboEditor == null)
            {
                comboEditor = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Visible = false };
                comboEditor.SelectedIndexChanged += OnComboSelected;
                comboEditor.DropDownClosed += (s, e) => { if (EndComboEdit()) TableControl.Focus(); };
                comboEditor.Leave += (s, e) => EndComboEdit();
                tc.Controls.Add(comboEditor);
            }
            comboRecord = rows[tableRow].Data;
            comboColumn = c;
            comboItems = ComboItems(comboRecord, c);
            comboInit = true;
            try
            {
                comboEditor.Items.Clear();
                comboEditor.Items.AddRange(comboItems.Select(i => (object)Prop.Text(i, c.DisplayMember)).ToArray());
                var value = Prop.Get(comboRecord, c.MappingName);
                comboEditor.SelectedIndex = comboItems.ToList().FindIndex(i => Equals(Prop.ValueOf(i, c.ValueMember), value));
            }
            finally { comboInit = false; }
            var r = tc.GetCellDisplayRectangle(map.IndexOf(c), tableRow, false);
            comboEditor.SetBounds(r.X, r.Y, r.Width, Math.Min(r.Height, tc.RowTemplate.Height));
            comboEditor.Visible = true;
            comboEditor.Focus();
            comboEditor.DroppedDown = true;
        }

        void OnComboSelected(object sender, EventArgs e)
        {
            int i = comboEditor.SelectedIndex;
            if (comboInit || comboColumn == null || i < 0 || i >= comboItems.Count) return;
            var item = comboItems[i];
            var a = new CellComboBoxSelectionChangedEventArgs { SelectedItem = item, RowIndex = RowOf(comboRecord) + 1, OriginalSender = this };
            target.CellComboBoxSelectionChanged?.Invoke(target, a);
            if (comboColumn == null) return;
            Prop.Set(comboRecord, comboColumn.MappingName, Prop.ValueOf(item, comboColumn.ValueMember));
            TableControl.Invalidate();
        }

        bool EndComboEdit()
        {
            if (comboColumn == null) return false;
            var a = new CurrentCellEndEditEventArgs { DataColumn = new DataColumnBase(comboColumn), OriginalSender = this };
            comboColumn = null;
            comboRecord = null;
            comboEditor.Visible = false;
            target.CurrentCellEndEdit?.Invoke(target, a);
            return true;
        }

        void OnCellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex < 0) return;
            var c = map[e.ColumnIndex];
            var rec = RecordAt(e.RowIndex);
            string text = "";
            if (e.RowIndex < 0 && ShowHeaderToolTip && c != null) text = c.HeaderText;
            else if (ShowToolTip && rec != null && c != null)
            {
                var info = new ToolTipInfo();
                info.Items.Add(new ToolTipItem { Text = Convert.ToString(TableControl[e.ColumnIndex, e.RowIndex].FormattedValue, CultureInfo.CurrentCulture) });
                var a = new ToolTipOpeningEventArgs { ToolTipInfo = info, Record = rec, Column = c, RowIndex = e.RowIndex + 1, OriginalSender = this };
                target.ToolTipOpening?.Invoke(target, a);
                if (!a.Cancel) text = string.Join(Environment.NewLine, info.Items.Select(i => i.Text).Where(t => !string.IsNullOrEmpty(t)));
            }
            if (toolTip == null && text == "") return;
            if (toolTip == null) toolTip = new ToolTip();
            toolTip.SetToolTip(TableControl, text);
        }

        void OnColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            var c = e.ColumnIndex >= 0 ? map[e.ColumnIndex] : null;
            if (e.Button != MouseButtons.Left || c == null || !c.AllowSorting) return;
            var old = SortColumnDescriptions.FirstOrDefault(d => d.ColumnName == c.MappingName);
            var dir = old != null && old.SortDirection == ListSortDirection.Ascending ? ListSortDirection.Descending : ListSortDirection.Ascending;
            SortColumnDescriptions.Clear();
            SortColumnDescriptions.Add(new SortColumnDescription { ColumnName = c.MappingName, SortDirection = dir });
        }
    }
}
