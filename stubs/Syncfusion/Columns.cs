// Stand-in built on System.Windows.Forms for the add-in's build and tests; it is not the real control library.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Syncfusion.WinForms.ListView.Enums;

namespace Syncfusion.WinForms.DataGrid
{
    /// <summary>Supplies the list of a combo-box cell for one row.</summary>
    public interface IDataSourceSelector
    {
        IEnumerable GetDataSource(object record, object dataSource);
    }

    public abstract class GridColumnBase
    {
        bool visible = true;
        double width;
        internal SfDataGrid owner;

        public bool Visible { get => visible; set { visible = value; Changed(); } }
        /// <summary>0 means "not set": the grid's AutoSizeColumnsMode decides.</summary>
        public double Width { get => width; set { width = value; Changed(); } }

        internal void Changed() => owner?.SyncColumn((GridColumn)this);
    }

    public class GridColumn : GridColumnBase
    {
        string headerText;
        bool? allowEditing;

        public string MappingName { get; set; }
        public string HeaderText { get => headerText; set { headerText = value; Changed(); } }
        public double MinimumWidth { get; set; }
        public double MaximumWidth { get; set; }
        public bool AllowResizing { get; set; } = true;
        public bool AllowSorting { get; set; } = true;

        /// <summary>Check-box and combo-box columns are editable unless set False; the others only when set True.</summary>
        public bool AllowEditing { get => allowEditing ?? DefaultEditing; set { allowEditing = value; Changed(); } }

        internal virtual bool DefaultEditing => false;
        /// <summary>Whether the inner DataGridView edits the cell itself (text and combo cells).</summary>
        internal virtual bool EditsInCell => AllowEditing;
        internal virtual DataGridViewColumn CreateColumn() => new DataGridViewTextBoxColumn();

        internal GridColumn Clone()
        {
            var c = (GridColumn)MemberwiseClone();
            c.owner = null;
            return c;
        }

        internal void Apply(DataGridViewColumn dc, Enums.AutoSizeColumnsMode mode)
        {
            dc.Name = MappingName;
            dc.HeaderText = HeaderText ?? MappingName;
            dc.Visible = Visible;
            dc.ReadOnly = !EditsInCell;
            dc.Resizable = AllowResizing ? DataGridViewTriState.True : DataGridViewTriState.False;
            dc.SortMode = AllowSorting ? DataGridViewColumnSortMode.Programmatic : DataGridViewColumnSortMode.NotSortable;
            dc.MinimumWidth = 5;
            if (mode == Enums.AutoSizeColumnsMode.Fill)
            {
                dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                dc.FillWeight = Width > 0 ? (float)Width : 100f;
            }
            else if (Width > 0 || mode == Enums.AutoSizeColumnsMode.None)
            {
                dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
                dc.Width = Width > 0 ? (int)Width : 100;
            }
            else
                dc.AutoSizeMode = mode == Enums.AutoSizeColumnsMode.ColumnHeader
                    ? DataGridViewAutoSizeColumnMode.ColumnHeader : DataGridViewAutoSizeColumnMode.DisplayedCells;
            if (MinimumWidth > 5) dc.MinimumWidth = (int)MinimumWidth;
        }
    }

    public class GridTextColumn : GridColumn { }

    public class GridNumericColumn : GridColumn
    {
        public NumberFormatInfo NumberFormatInfo { get; set; }
    }

    public class GridCheckBoxColumn : GridColumn
    {
        internal override bool DefaultEditing => true;
        internal override bool EditsInCell => false; // the grid toggles the value itself, after CellCheckBoxClick
        internal override DataGridViewColumn CreateColumn() => new DataGridViewCheckBoxColumn();
    }

    public class GridComboBoxColumn : GridColumn
    {
        public object DataSource { get; set; }
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public IDataSourceSelector IDataSourceSelector { get; set; }
        public DropDownStyle DropDownStyle { get; set; }

        internal override bool DefaultEditing => true;
        internal override bool EditsInCell => false; // the grid shows its own ComboBox over the cell
    }

    /// <summary>Shows an image and the text that QueryImageCellStyle supplies.</summary>
    public class GridImageColumn : GridColumn
    {
        internal override bool EditsInCell => false;
    }

    /// <summary>Values come from QueryUnboundColumnInfo.</summary>
    public class GridUnboundColumn : GridColumn
    {
        internal override bool EditsInCell => false;
    }

    public class GridColumnCollection : Collection<GridColumn>
    {
        readonly SfDataGrid grid;
        internal GridColumnCollection(SfDataGrid grid) { this.grid = grid; }

        /// <summary>The column with this MappingName, or Nothing.</summary>
        public GridColumn this[string mappingName] => this.FirstOrDefault(c => c.MappingName == mappingName);

        protected override void InsertItem(int index, GridColumn item) { base.InsertItem(index, item); item.owner = grid; grid.RebuildColumns(); }
        protected override void SetItem(int index, GridColumn item) { this[index].owner = null; base.SetItem(index, item); item.owner = grid; grid.RebuildColumns(); }
        protected override void RemoveItem(int index) { this[index].owner = null; base.RemoveItem(index); grid.RebuildColumns(); }
        protected override void ClearItems() { foreach (var c in this) c.owner = null; base.ClearItems(); grid.RebuildColumns(); }
    }
}
