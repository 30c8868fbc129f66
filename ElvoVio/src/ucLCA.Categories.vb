' Code-behind for the category and material grids of the ucLCA control. CollectCategories gathers
' the checked linked documents from the tree and raises the external event, and the other entry
' points call it before pushing values onto the categories. The grid event handlers copy edits
' made on a category row down to its families, then collapse and re-expand that row so the detail
' grid shows the new values. PopulateMaterials builds the material grid's columns by hand, and its
' context menu leads to OnClearClicked, which removes a material's mapping. The shared fields
' categories, curMaterialInfo, userMappings and unitOpened link these steps together.
Imports Autodesk.Revit.DB
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows.Forms
Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.DataGrid.Events
Imports Syncfusion.WinForms.ListView.Enums
Imports Autodesk.Revit.UI
Imports Newtonsoft.Json
Imports SeltaDexAPI.Api
Imports SeltaDexAPI.Models
Imports SeltaDexAPI.ApiClient
Imports Revit.Async

Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl

    Sub CollectCategories()
        ' A new CategoryCollection is created on every call, so any earlier edits to categories
        ' are dropped here.
        categories = New CategoryCollection
        'Filtering categories based on module selection
        selectedLinkedDocuments = New List(Of Document)
        Try
            If (TreeView1.Nodes.Count > 0) Then
                ' Linked documents are read from the child nodes of the second root node. Each
                ' node's Text must be a key of dictLinkedDocuments, because a missing key throws
                ' and ends up in the message box below.
                Dim tnc As TreeNodeCollection = TreeView1.Nodes(1).Nodes
                For Each tn As TreeNode In tnc
                    If tn.Checked = True Then
                        Dim dc As Document = dictLinkedDocuments(tn.Text)
                        selectedLinkedDocuments.Add(dc)
                    End If
                Next
            End If

            ' intEventFunction tells the external event handler which job to run, so it must be
            ' set before Raise. The grid is only rebound when intEventExecuted is True at the
            ' moment it is checked.
            intEventFunction = 2
            ExEvent.Raise()

            'Display information in DataGrid
            If intEventExecuted = True Then
                ' Setting DataSource to Nothing first makes the grid rebind even when the same
                ' collection reference is assigned again.
                SfDataGrid1.DataSource = Nothing ' Required the refill grid with new Categories
                SfDataGrid1.DataSource = categories.Categories

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CollectCategories")
        End Try
    End Sub

    'Select all categories
    Sub SelectCategories()
        Try
            ' CollectCategories catches its own exceptions, so this Catch only handles errors
            ' thrown by the rebind that follows.
            CollectCategories()
            SfDataGrid1.DataSource = categories.Categories
        Catch ex As Exception
            bypassIni = False
            MessageBox.Show(ex.Message, "SelectCategories")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Split flag on every freshly collected category. For example, composite = True gives
    ''' Split = False on all rows.
    ''' </summary>
    Sub ChangeCategoriesComposite(composite As Boolean)

        Try
            CollectCategories()
            For Each c As CategoryInfo In categories.Categories
                c.Split = Not composite
            Next

            SfDataGrid1.DataSource = categories.Categories

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ChangeCategoriesComposite")
        End Try
    End Sub

    ''' <summary>
    ''' Copies a category-level checkbox or unit value down to each family of the selected category,
    ''' so child rows follow their parent. The category comes from SelectedItem, not from the
    ''' clicked row index, so it relies on the clicked row being the selected one.
    ''' </summary>
    Private Sub SfDataGrid1_CellCheckBoxClick(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.CellCheckBoxClickEventArgs) Handles SfDataGrid1.CellCheckBoxClick
        Dim u As String = ""
        Dim s As Boolean = False
        Dim h As Boolean = False
        Dim ci As CategoryInfo = CType(e.OriginalSender, SfDataGrid).SelectedItem
        Dim rowIndex As Integer = e.RowIndex
        ' The row index from the event counts header and detail rows, so it is converted to a
        ' record index before it is used with Collapse/ExpandDetailsViewAt.
        Dim recordIndex As Integer = Syncfusion.WinForms.DataGrid.DataGridIndexResolver.ResolveToRecordIndex(SfDataGrid1.TableControl, rowIndex)
        Try

            If e.Column.MappingName = "Split" Then
                s = CBool(e.NewValue)

                For Each f As FamilyInfo In ci.Families
                    f.Split = s
                Next
            End If

            If e.Column.MappingName = "Included" Then
                h = CBool(e.NewValue)

                For Each f As FamilyInfo In ci.Families
                    f.Included = h
                Next
            End If

            If e.Column.MappingName = "Unit" Then
                u = CInt(e.NewValue)

                For Each f As FamilyInfo In ci.Families
                    f.Unit = u
                Next
            End If

            ' Collapsing and then expanding the same record rebuilds its detail view so the
            ' families show the values just copied to them.
            SfDataGrid1.CollapseDetailsViewAt(recordIndex)
            SfDataGrid1.ExpandDetailsViewAt(recordIndex)

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Blocks checkbox edits on family rows while the parent category is not included. The parent
    ''' is found through the selected item of the top-level grid that owns this detail grid.
    ''' </summary>
    Private Sub childGrid_CellCheckBoxClick(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.CellCheckBoxClickEventArgs) Handles childGrid.CellCheckBoxClick
        Dim ci As CategoryInfo = DirectCast(Syncfusion.WinForms.DataGrid.Interactivity.SelectionHelper.GetTopLevelParentDataGrid(DirectCast(e.OriginalSender, DetailsViewDataGrid)).SelectedItem, CategoryInfo)
        'If parent category not included, cancel
        If ci.Included = False Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the chosen UnitItem string to every family of the selected category, then refreshes
    ''' the detail view the same way the checkbox handler does.
    ''' </summary>
    Private Sub SfDataGrid1_CellComboBoxSelectionChanged(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.CellComboBoxSelectionChangedEventArgs) Handles SfDataGrid1.CellComboBoxSelectionChanged


        Dim ci As CategoryInfo = CType(e.OriginalSender, SfDataGrid).SelectedItem
        Dim unit As String = DirectCast(e.SelectedItem, UnitInfo).UnitItem
        Dim rowIndex As Integer = e.RowIndex
        Dim recordIndex As Integer = Syncfusion.WinForms.DataGrid.DataGridIndexResolver.ResolveToRecordIndex(SfDataGrid1.TableControl, rowIndex)
        Try

            For Each fc As FamilyInfo In ci.Families
                fc.Unit = unit
            Next

            SfDataGrid1.CollapseDetailsViewAt(recordIndex)
            SfDataGrid1.ExpandDetailsViewAt(recordIndex)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The unitOpened flag stays True while a cell of either grid is being edited.
    ''' </summary>
    Private Sub SfDataGrid1_CurrentCellBeginEdit(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.CurrentCellBeginEditEventArgs) Handles SfDataGrid1.CurrentCellBeginEdit
        'prevent crash on open unit dropdown
        unitOpened = True
    End Sub
    Private Sub childGrid_CurrentCellBeginEdit(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.CurrentCellBeginEditEventArgs) Handles childGrid.CurrentCellBeginEdit
        'prevent crash on open unit dropdown
        unitOpened = True
    End Sub

    Private Sub SfDataGrid1_CurrentCellEndEdit(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.CurrentCellEndEditEventArgs) Handles SfDataGrid1.CurrentCellEndEdit
        'prevent crash on open unit dropdown
        cbEpd.ShowDropDown()
        unitOpened = False
        closeDropdowns()
    End Sub
    Private Sub childGrid_CurrentCellEndEdit(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.CurrentCellEndEditEventArgs) Handles childGrid.CurrentCellEndEdit
        'prevent crash on open unit dropdown
        cbEpd.ShowDropDown()
        unitOpened = False
        closeDropdowns()
    End Sub

    'Tooltips
    Private Sub SfDataGrid1_ToolTipOpening(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.ToolTipOpeningEventArgs) Handles SfDataGrid1.ToolTipOpening
        Try
            ' Only the first tooltip item gets the font. If the tooltip has no items, the
            ' exception is swallowed.
            e.ToolTipInfo.Items(0).Style.Font = New Drawing.Font("Segoe UI", 9!)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub childGrid_ToolTipOpening(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.ToolTipOpeningEventArgs) Handles childGrid.ToolTipOpening
        Try
            ' Resolves the hovered family's row index but does nothing with it.
            Dim f As FamilyInfo = e.Record
            Dim rowIndex As Integer = Syncfusion.WinForms.DataGrid.DataGridIndexResolver.ResolveToRowIndex(childGrid.TableControl, f)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub SfDataGrid1_DetailsViewExpanding(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.DetailsViewExpandingEventArgs) Handles SfDataGrid1.DetailsViewExpanding

        Try
            ' The Func column of the detail grid is shown only when a Walls category is expanded.
            ' Count is set to width 100 in both branches.
            If CType(e.Record, CategoryInfo).Name = "Walls" Then
                childGrid.Columns("Func").Visible = True
                SfDataGrid1.Columns("Count").Width = 100
            Else
                childGrid.Columns("Func").Visible = False
                SfDataGrid1.Columns("Count").Width = 100
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SfDataGrid1_DetailsViewCollapsing(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.DetailsViewCollapsingEventArgs) Handles SfDataGrid1.DetailsViewCollapsing

        Try
            ' On collapse, both branches hide Func, so it is hidden again whichever category
            ' closes.
            If CType(e.Record, CategoryInfo).Name = "Walls" Then
                childGrid.Columns("Func").Visible = False
                SfDataGrid1.Columns("Count").Width = 100
            Else
                childGrid.Columns("Func").Visible = False
                SfDataGrid1.Columns("Count").Width = 100
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the material grid from scratch, with fixed columns, grouping, a context menu and a
    ''' new MaterialsCollection as the source. The order of the Columns.Add calls sets the column
    ''' indexes that the context-menu check relies on.
    ''' </summary>
    Sub PopulateMaterials()

        'Set 0 decimals in datagrid
        Dim myNumberFormatInfo As New NumberFormatInfo
        myNumberFormatInfo.NumberDecimalDigits = 0
        ' The unit combo uses UnitItem for both display and value, so a material's Unit holds one
        ' of these five strings, for example "Pieces".
        Dim unitList As New ObservableCollection(Of UnitInfo)
        unitList.Add(New UnitInfo("Volume"))
        unitList.Add(New UnitInfo("Area"))
        unitList.Add(New UnitInfo("Length"))
        unitList.Add(New UnitInfo("Pieces"))
        unitList.Add(New UnitInfo("Skip"))

        Try
            SfDataGrid2.AutoGenerateColumns = False
            ' AutoGenerateColumns is turned off and existing columns are cleared, so repeated
            ' calls do not add duplicate columns.
            SfDataGrid2.Columns.Clear()

            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridTextColumn With {.MappingName = "Id", .HeaderText = "Id"})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridTextColumn With {.MappingName = "Category", .HeaderText = "Category", .AllowEditing = False})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridTextColumn With {.MappingName = "Family", .HeaderText = "Family", .Width = 150, .AllowEditing = False, .AllowResizing = True})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridTextColumn With {.MappingName = "Type", .HeaderText = "Type", .Width = 150, .AllowEditing = False, .AllowResizing = True})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridTextColumn With {.MappingName = "StructuralMaterial", .HeaderText = "Structural material type", .AllowEditing = False, .AllowResizing = True, .MaximumWidth = 100})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridTextColumn With {.MappingName = "Class", .HeaderText = "Class", .Width = 50, .AllowEditing = False})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridImageColumn With {.MappingName = "Icon", .HeaderText = "", .Width = 35, .AllowEditing = False})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridTextColumn With {.MappingName = "Name", .HeaderText = "Material", .Width = 200, .AllowEditing = True, .AllowResizing = True})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridImageColumn With {.MappingName = "Count", .HeaderText = "Count", .MaximumWidth = 100, .AllowEditing = False})

            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridComboBoxColumn With {.MappingName = "Unit", .HeaderText = "Unit", .DisplayMember = "UnitItem", .ValueMember = "UnitItem", .DropDownStyle = DropDownStyle.DropDownList, .DataSource = unitList})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridImageColumn With {.MappingName = "Map", .HeaderText = "Map", .Width = 60, .AllowEditing = False})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridImageColumn With {.MappingName = "MappedIcon", .HeaderText = "", .Width = 35, .AllowEditing = False})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridTextColumn With {.MappingName = "MappedMaterial", .HeaderText = "Mapped", .Width = 150, .AllowEditing = False, .AllowResizing = True})
            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridImageColumn With {.MappingName = "Mapped", .HeaderText = "Warning", .AllowEditing = False, .Width = 120, .AllowSorting = True, .AllowResizing = True})

            SfDataGrid2.Columns.Add(New Syncfusion.WinForms.DataGrid.GridTextColumn With {.MappingName = "UserClassification", .HeaderText = "User classification", .AllowEditing = False, .MaximumWidth = 100})

            SfDataGrid2.Columns("Id").Visible = False
            SfDataGrid2.Columns("MappedMaterial").Visible = True
            SfDataGrid2.Columns("Category").Visible = False
            ' Visibility of the Family, Type, structural material and user classification columns
            ' follows the showfamilies, showtypes, showstruct and showuser fields at the time of
            ' the call. A later change to those fields needs another call to take effect.
            SfDataGrid2.Columns("Family").Visible = showfamilies
            SfDataGrid2.Columns("Type").Visible = showtypes
            SfDataGrid2.Columns("Class").Visible = False
            SfDataGrid2.Columns("StructuralMaterial").Visible = showstruct
            SfDataGrid2.Columns("UserClassification").Visible = showuser

            With SfDataGrid2
                .SelectionMode = Syncfusion.WinForms.DataGrid.Enums.GridSelectionMode.Single
                .AutoSizeColumnsMode =
                    Syncfusion.WinForms.DataGrid.Enums.AutoSizeColumnsMode.Fill
                .EditMode =
                    Syncfusion.WinForms.DataGrid.Enums.EditMode.SingleClick
                .ShowHeaderToolTip = True
                .ShowToolTip = True
                .ToolTipOption.ToolTipMode =
                    Syncfusion.WinForms.DataGrid.Enums.ToolTipMode.ShowAllTime
                .Style.ButtonStyle.BackColor = Drawing.Color.White
                .Style.ButtonStyle.PressedBackColor = Drawing.Color.White
                .AllowFiltering = False
                .AllowGrouping = True
                .ShowGroupDropArea = False
                .Dock = DockStyle.Fill

            End With
            SfDataGrid2.RecordContextMenu = New ContextMenuStrip
            ' The single context-menu entry runs OnClearClicked, which acts on curMaterialInfo
            ' rather than on the right-clicked row.
            SfDataGrid2.RecordContextMenu.Items.Add("Remove mapping", Nothing, AddressOf OnClearClicked)
            ' Rows are grouped by Category even though that column is hidden, so each category
            ' appears as a group header.
            SfDataGrid2.GroupColumnDescriptions.Add(New Syncfusion.WinForms.DataGrid.GroupColumnDescription With {.ColumnName = "Category"})

            Dim mc As MaterialsCollection = New MaterialsCollection
            SfDataGrid2.DataSource = Nothing
            SfDataGrid2.DataSource = mc.Materials

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The menu is cancelled for every column index except 13. Adding, removing or reordering
    ''' columns in PopulateMaterials changes which column that index points to.
    ''' </summary>
    Private Sub SfDataGrid2_ContextMenuOpening(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.ContextMenuOpeningEventArgs) Handles SfDataGrid2.ContextMenuOpening
        'Context menu only on the mapped material column
        If e.ColumnIndex <> 13 Then
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Clears the mapping on curMaterialInfo and sets bypassCache. It then removes the first user
    ''' mapping whose six key fields all equal the material's, with Thickness compared as an exact
    ''' Double. If no mapping matches, nothing is removed, and if two match, the second one stays.
    ''' </summary>
    Private Sub OnClearClicked(sender As Object, e As EventArgs)
        curMaterialInfo.ResourceId = ""
        curMaterialInfo.MappedMaterial = ""
        bypassCache = True
        Dim category As String = curMaterialInfo.Category
        Dim cls As String = curMaterialInfo.Class
        Dim name As String = curMaterialInfo.Name
        Dim type As String = curMaterialInfo.Type
        Dim unit As String = curMaterialInfo.Unit
        Dim thickness As Double = curMaterialInfo.Thickness
        ' The fields are copied into locals first so the lambda compares against fixed values.
        Dim userMapping As UserMapping = userMappings.FirstOrDefault(Function(um) um.Category = category AndAlso
                                           um.Class = cls AndAlso
                                           um.Name = name AndAlso
                                           um.Type = type AndAlso
                                           um.Unit = unit AndAlso
                                           um.Thickness = thickness)
        If userMapping IsNot Nothing Then userMappings.Remove(userMapping)
    End Sub

    ''' <summary>
    ''' Filter predicate that keeps materials with a positive thickness and all Railings materials.
    ''' For example, a Walls material with Thickness 0 returns False, a Railings material with
    ''' Thickness 0 returns True, and Nothing or any object that is not a MaterialInfo returns
    ''' False.
    ''' </summary>
    Function ignore2dFilter(o As Object) As Boolean
        Dim mt As MaterialInfo = TryCast(o, MaterialInfo)
        If mt IsNot Nothing AndAlso (mt.Thickness > 0 Or mt.Category = "Railings") Then
            Return True
        Else
            Return False
        End If
    End Function


End Class
