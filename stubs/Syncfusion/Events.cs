// Stand-in built on System.Windows.Forms for the add-in's build and tests; it is not the real control library.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Data;
using Syncfusion.WinForms.Controls;

namespace Syncfusion.WinForms.DataGrid.Events
{
    public class GridEventArgs : EventArgs
    {
        /// <summary>The grid the event happened in: the grid itself, or a DetailsViewDataGrid for rows of a details view.</summary>
        public object OriginalSender { get; internal set; }
    }

    public class GridCancelEventArgs : CancelEventArgs
    {
        public object OriginalSender { get; internal set; }
    }

    /// <summary>Raised before the clicked check box's new value is written to the row; Cancel keeps the old value.</summary>
    public class CellCheckBoxClickEventArgs : GridCancelEventArgs
    {
        public int RowIndex { get; internal set; }
        public GridColumn Column { get; internal set; }
        public CheckState NewValue { get; internal set; }
    }

    public class CellComboBoxSelectionChangedEventArgs : GridEventArgs
    {
        public object SelectedItem { get; internal set; }
        public int RowIndex { get; internal set; }
    }

    public class CurrentCellBeginEditEventArgs : GridCancelEventArgs
    {
        public DataColumnBase DataColumn { get; internal set; }
    }

    public class CurrentCellEndEditEventArgs : GridEventArgs
    {
        public DataColumnBase DataColumn { get; internal set; }
    }

    public class ToolTipOpeningEventArgs : GridCancelEventArgs
    {
        public ToolTipInfo ToolTipInfo { get; internal set; }
        public object Record { get; internal set; }
        public GridColumn Column { get; internal set; }
        public int RowIndex { get; internal set; }
    }

    public class DetailsViewExpandingEventArgs : GridCancelEventArgs
    {
        public object Record { get; internal set; }
    }

    public class DetailsViewCollapsingEventArgs : GridCancelEventArgs
    {
        public object Record { get; internal set; }
    }

    public class ContextMenuOpeningEventArgs : GridCancelEventArgs
    {
        /// <summary>Visual column index: leading group-indent and expander columns count.</summary>
        public int ColumnIndex { get; internal set; }
    }

    public class QueryUnboundColumnInfoArgs : GridEventArgs
    {
        public object Record { get; internal set; }
        public GridColumn Column { get; internal set; }
        public UnboundActions UnboundAction { get; internal set; }
        public object Value { get; set; }
    }

    public class QueryImageCellStyleEventArgs : GridEventArgs
    {
        public object Record { get; internal set; }
        public GridColumn Column { get; internal set; }
        public ImageLayout ImageLayout { get; set; }
        public TextImageRelation TextImageRelation { get; set; }
        public Image Image { get; set; }
        public string DisplayText { get; set; }
    }

    public class SelectionChangedEventArgs : GridEventArgs { }

    public class CellClickEventArgs : GridCancelEventArgs
    {
        public DataRowBase DataRow { get; internal set; }
        public DataColumnBase DataColumn { get; internal set; }
        public MouseEventArgs MouseEventArgs { get; internal set; }
    }

    public class DrawCellEventArgs : GridEventArgs
    {
        public DataRowBase DataRow { get; internal set; }
        public string DisplayText { get; set; }
    }
}

namespace Syncfusion.WinForms.ListView.Events
{
    public class DropDownClosingEventArgs : CancelEventArgs { }
}

namespace Syncfusion.Windows.Forms.Chart
{
    public class ChartFormatAxisLabelEventArgs : EventArgs
    {
        public ChartOrientation AxisOrientation { get; internal set; }
        public string Label { get; set; }
        public bool Handled { get; set; }
    }
}
