// Stand-in built on System.Windows.Forms for the add-in's build and tests; it is not the real control library.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Syncfusion.WinForms.DataGrid;
using Syncfusion.WinForms.DataGrid.Styles;
using Syncfusion.WinForms.GridCommon.ScrollAxis;

namespace Syncfusion.WinForms.Controls
{
    public class ToolTipItem
    {
        public string Text { get; set; }
        public ToolTipItemStyle Style { get; } = new ToolTipItemStyle();
    }

    public class ToolTipItemStyle
    {
        public Font Font { get; set; }
    }

    /// <summary>Tooltip content: one item holding the cell text to begin with; handlers add or change items.</summary>
    public class ToolTipInfo
    {
        public List<ToolTipItem> Items { get; } = new List<ToolTipItem>();
    }
}

namespace Syncfusion.WinForms.DataGrid.Interactivity
{
    public class ToolTipOptions
    {
        public Syncfusion.WinForms.DataGrid.Enums.ToolTipMode ToolTipMode { get; set; }
    }

    public static class SelectionHelper
    {
        public static SfDataGrid GetTopLevelParentDataGrid(DetailsViewDataGrid dataGrid)
        {
            SfDataGrid g = dataGrid;
            while (g?.parentGrid != null) g = g.parentGrid;
            return g;
        }
    }
}

namespace Syncfusion.WinForms.DataGrid.Styles
{
    public class DataGridStyle
    {
        public BorderStyle BorderStyle { get; set; }
        public ButtonStyleInfo ButtonStyle { get; } = new ButtonStyleInfo();
    }

    public class ButtonStyleInfo
    {
        public Color BackColor { get; set; }
        public Color PressedBackColor { get; set; }
    }

    public class CellStyleInfo { }
}

namespace Syncfusion.WinForms.DataGrid.Renderers
{
    /// <summary>Base of the cell renderers; the current cell's renderer reads the editor's value.</summary>
    public class GridCellRendererBase
    {
        public TableControl TableControl { get; internal set; }

        public object GetControlValue()
        {
            var tc = TableControl;
            if (tc?.CurrentCell == null) return null;
            if (tc.IsCurrentCellInEditMode && tc.EditingControl != null) return tc.EditingControl.Text;
            return tc.CurrentCell.FormattedValue;
        }
    }

    /// <summary>Kept in CellRenderers only; the stand-in draws its own expander glyph.</summary>
    public class DetailsViewExpanderCellRenderer : GridCellRendererBase
    {
        /// <summary>
        /// The empty body draws nothing, unlike the Syncfusion renderer, which paints the expander
        /// glyph in details-view rows; an override that calls this base method gets no glyph from
        /// it.
        /// </summary>
        protected virtual void OnRender(Graphics paint, Rectangle cellRect, string cellValue, CellStyleInfo style, DataColumnBase column, RowColumnIndex rowColumnIndex) { }
    }
}

namespace Syncfusion.WinForms.GridCommon.ScrollAxis
{
    public struct RowColumnIndex
    {
        public RowColumnIndex(int rowIndex, int columnIndex) { RowIndex = rowIndex; ColumnIndex = columnIndex; }
        public int RowIndex { get; set; }
        public int ColumnIndex { get; set; }
    }
}

namespace Syncfusion.WinForms.Core
{
    public static class DpiAware
    {
        /// <summary>
        /// This returns the value unchanged, so this stub does no DPI scaling, unlike Syncfusion,
        /// which converts logical units to device units for the current DPI.
        /// </summary>
        public static float LogicalToDeviceUnits(float value) => value;
    }
}

namespace Syncfusion.Windows.Forms.Helper
{
    public static class IconFontHelper
    {
        public enum IconFont { DropDownArrow = 0x25BE, Right_Slider = 0x25B8 }

        public static FontFamily[] FontFamilies => new[] { FontFamily.GenericSansSerif };

        public static string GetFontAsString(IconFont icon) => ((char)(int)icon).ToString();
    }
}

namespace Syncfusion.Drawing
{
    public class BrushInfo
    {
        public BrushInfo(Color color) { BackColor = color; }
        internal Color BackColor { get; }
    }
}

namespace Syncfusion.Data
{
    /// <summary>Property access by name, shared by the grid, the combo box and the views.</summary>
    internal static class Prop
    {
        static readonly Dictionary<(Type, string), PropertyDescriptor> cache = new Dictionary<(Type, string), PropertyDescriptor>();

        static PropertyDescriptor Find(object o, string name)
        {
            var key = (o.GetType(), name);
            if (!cache.TryGetValue(key, out var p)) cache[key] = p = TypeDescriptor.GetProperties(o).Find(name, false);
            return p;
        }

        public static object Get(object o, string name) =>
            o == null || string.IsNullOrEmpty(name) ? null : Find(o, name)?.GetValue(o);

        /// <summary>The member's value, or the item itself when no member is named.</summary>
        public static object ValueOf(object o, string member) => string.IsNullOrEmpty(member) ? o : Get(o, member);

        public static string Text(object o, string member) => Convert.ToString(ValueOf(o, member), CultureInfo.CurrentCulture) ?? "";

        public static void Set(object o, string name, object value)
        {
            if (o == null || string.IsNullOrEmpty(name)) return;
            var p = Find(o, name);
            if (p == null || p.IsReadOnly) return;
            var t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
            if (value != null && !t.IsInstanceOfType(value))
            {
                var conv = TypeDescriptor.GetConverter(t);
                value = conv.CanConvertFrom(value.GetType())
                    ? conv.ConvertFrom(null, CultureInfo.CurrentCulture, value)
                    : Convert.ChangeType(value, t, CultureInfo.CurrentCulture);
            }
            p.SetValue(o, value);
        }

        public static int Compare(object a, object b)
        {
            if (a == null) return b == null ? 0 : -1;
            if (b == null) return 1;
            if (a.GetType() == b.GetType() && a is IComparable c) return c.CompareTo(b);
            return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
        }
    }

    internal sealed class RefEq : IEqualityComparer<object>
    {
        public static readonly RefEq Instance = new RefEq();
        public new bool Equals(object a, object b) => ReferenceEquals(a, b);
        public int GetHashCode(object o) => RuntimeHelpers.GetHashCode(o);
    }
}
