' Draws the expand/collapse glyph of a details-view expander cell from an icon font. OnRender uses
' reflection on non-public properties to reach the owning SfDataGrid, its expander colour and the
' cell's row. It then picks a right-pointing glyph for collapsed rows and a drop-down glyph for
' expanded ones, and centres it in the cell.
Imports System.Reflection
Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.DataGrid.Styles
Imports Syncfusion.WinForms.DataGrid.Renderers
Imports Syncfusion.WinForms.GridCommon.ScrollAxis
Imports System.Drawing.Drawing2D
Imports Syncfusion.WinForms.Core
Imports Syncfusion.WinForms.DataGrid.TableControl
Imports Syncfusion.WinForms.Core.Helpers
Imports Syncfusion.WinForms.Core.Enums
Imports Syncfusion.WinForms.DataGrid.Enums
Imports Syncfusion.WinForms.DataGrid.LevelIndent
Imports Syncfusion.WinForms.DataGrid.Events
Imports Syncfusion.WinForms.DataGrid.Helper
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Helper
Public Class DetailsViewExpanderCellRendererExt
    Inherits DetailsViewExpanderCellRenderer

    Protected Overrides Sub OnRender(paint As Graphics, cellRect As Rectangle, cellValue As String, style As CellStyleInfo, column As DataColumnBase, rowColumnIndex As RowColumnIndex)
        ' GetProperty returns Nothing if the non-public DataGrid property is absent, and the
        ' chained GetValue would then throw NullReferenceException; the same holds for the other
        ' reflection lookups in this method.
        Dim dataGrid As SfDataGrid = TryCast(TableControl.GetType().[GetProperty]("DataGrid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(TableControl), SfDataGrid)
        ' DpiAware converts this to device pixels and adds it to the Y position, so the glyph sits
        ' one logical unit below true centre.
        Dim defaultMarginFactor As Integer = 1
        ' The icon-font glyph that GetFontAsString turns into the arrow drawn below.
        Dim arrowIcon As Integer = IconFontHelper.IconFont.DropDownArrow
        Dim dropDownArrowSize As SizeF
        ' Both glyphs are measured and drawn at 8 points in the first family the icon helper
        ' provides.
        Dim IconFont As Font = New Font(IconFontHelper.FontFamilies(0), 8.0F, FontStyle.Regular)
        ' The colour comes from the grid's own style, not from the style argument, so every
        ' expander this renderer draws in the grid shares it.
        Dim expanderColor As Color = CType(dataGrid.Style.GetType().GetProperty("DetailsViewExpanderColor", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dataGrid.Style), Color)

        'Get the Current row associated with current GridColumn
        If TryCast(column.GetType().GetProperty("DataRow", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(column), DataRowBase).IsExpanded = False Then
            ' Collapsed row: right-pointing glyph.
            arrowIcon = IconFontHelper.IconFont.Right_Slider

            'Measure the Arrow Icon with The Icon font 
            dropDownArrowSize = paint.MeasureString(IconFontHelper.GetFontAsString(arrowIcon), IconFont)
            'Draw the Beaver  Arror icon with the centered position
            paint.DrawString(IconFontHelper.GetFontAsString(arrowIcon), IconFont, New SolidBrush(expanderColor), (CLng(CDbl(cellRect.Width - dropDownArrowSize.Width)) \ 2 + cellRect.X), (CLng(CDbl(cellRect.Height - dropDownArrowSize.Height)) \ 2 + cellRect.Y + DpiAware.LogicalToDeviceUnits(CSng(defaultMarginFactor))))
        Else
            ' Expanded row: drop-down glyph. Each branch centres the glyph by subtracting its
            ' measured size from the cell size, rounding with CLng and halving with integer
            ' division. For example, a 20-wide cell at X=100 with a 9-wide glyph gives (20-9)\2 =
            ' 5, so the glyph is drawn at X=105.
            arrowIcon = IconFontHelper.IconFont.DropDownArrow

            'Measure the Arrow Icon with The Icon font 
            dropDownArrowSize = paint.MeasureString(IconFontHelper.GetFontAsString(arrowIcon), IconFont)
            'Draw the Beaver  Arror icon with the centered position
            paint.DrawString(IconFontHelper.GetFontAsString(arrowIcon), IconFont, New SolidBrush(expanderColor), (CLng(CDbl(cellRect.Width - dropDownArrowSize.Width)) \ 2 + cellRect.X), (CLng(CDbl(cellRect.Height - dropDownArrowSize.Height)) \ 2 + cellRect.Y + DpiAware.LogicalToDeviceUnits(CSng(defaultMarginFactor))))
        End If
    End Sub
End Class
