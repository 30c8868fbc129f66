' Filters the resource catalogue and sets up the category grid for the LCA control. Each filter
' control stores its chosen key in a shared field: EpdFilter, MaterialFilter, CountryFilter,
' EnvironmentFilter or AssemblyFilter. It then calls ApplyFilter, which rebuilds
' ResourceCollection from allResourceCollection by applying every active field in turn. The result
' therefore depends only on the fields' current values and never on the previous result.
' closeDropdowns runs around most filter changes and on each timer tick to collapse the dropdowns,
' while PopulateCategories builds a master grid of categories with a child grid of families under
' each row.
Imports System.Collections.ObjectModel
Imports System.Globalization

Imports Syncfusion.WinForms.ListView
Imports Syncfusion.WinForms.ListView.Enums

Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.DataGrid.Enums
Imports Syncfusion.WinForms.DataGrid.Events

Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' The selection handlers call this with True, and the Leave handlers call it with False
    ''' because they close the dropdowns themselves after filtering.
    ''' </summary>
    Public Sub ApplyFilter(closeDropdownsFirst As Boolean)
        Try

            ' cbEpd's dropdown is opened just before closeDropdowns hides it along with the
            ' others, so with True the EPD list always ends up closed.
            If closeDropdownsFirst Then
                cbEpd.ShowDropDown()
                closeDropdowns()
            End If

            ' Starting from the full catalogue on every call means that clearing a field widens
            ' the result again, instead of narrowing a list that is already filtered.
            ResourceCollection = allResourceCollection

            ' The domain condition has no empty check, so it applies on every call, whatever
            ' MaptoFilter holds.
            ResourceCollection = New ObservableCollection(Of ResourceInfo)(ResourceCollection.Where(Function(item)
                                                                                                        Return item.Domains.Contains(MaptoFilter)
                                                                                                    End Function))

            ' An empty string switches the EPD condition off, and the material and environment
            ' filters below use the same convention.
            If EpdFilter <> "" Then
                ResourceCollection = New ObservableCollection(Of ResourceInfo)(ResourceCollection.Where(Function(item)
                                                                                                             Return item.Epd = EpdFilter
                                                                                                         End Function))
            End If

            If MaterialFilter <> "" Then
                ResourceCollection = New ObservableCollection(Of ResourceInfo)(ResourceCollection.Where(Function(item)
                                                                                                             Return item.SubType = MaterialFilter
                                                                                                         End Function))
            End If

            ' Each non-blank country narrows the list further, so checked countries combine with
            ' AND. With countries A and B checked, an item stays only if its Country contains both
            ' A and B. Items whose Country is Nothing are dropped as soon as one non-blank country
            ' is set.
            If CountryFilter IsNot Nothing Then
                For Each n In CountryFilter
                    If n.Trim <> "" Then
                        ' The new collection is built at once, so the lambda reads n while it
                        ' still holds the current country.
                        ResourceCollection = New ObservableCollection(Of ResourceInfo)(ResourceCollection.Where(Function(item)
                                                                                                                    If item.Country Is Nothing Then Return False
                                                                                                                    Return item.Country.Contains(n)
                                                                                                                End Function))
                    End If
                Next
            End If

            If EnvironmentFilter <> "" Then
                ResourceCollection = New ObservableCollection(Of ResourceInfo)(ResourceCollection.Where(Function(item)
                                                                                                             Return item.Environment = EnvironmentFilter
                                                                                                         End Function))
            End If

            ' The construction condition applies only while the box is checked; unchecked, no
            ' construction condition is used.
            If AssemblyFilter = True Then
                ResourceCollection = New ObservableCollection(Of ResourceInfo)(ResourceCollection.Where(Function(item)
                                                                                                             Return item.Construction = True
                                                                                                         End Function))
            End If

            ' Sorting comes last, so it runs once on the smallest list.
            ResourceCollection = New ObservableCollection(Of ResourceInfo)(ResourceCollection.OrderBy(Function(n) n.ResourceItem))

        Catch ex As Exception
            ' An exception is shown in a message box, and ResourceCollection keeps whatever
            ' filtering stage it had reached.
            MessageBox.Show(ex.Message, "ApplyFilter")
        End Try
    End Sub

    Private Sub tsbClearFilters_Click(sender As Object, e As EventArgs) Handles tsbClearFilters.Click
        ClearFilters()
    End Sub

    Public Sub ClearFilters()
        Try
            cbEpd.ShowDropDown()
            closeDropdowns()

            ' The full catalogue is restored here, and the selection resets that follow raise
            ' their own change events, which filter without the countries cleared first.
            ResourceCollection = allResourceCollection
            ' CountryFilter is emptied before the index resets below, because each reset calls
            ' ApplyFilter through its handler and would otherwise still apply the old countries.
            CountryFilter = New List(Of String)

            ' Entry 0 is the default. Its Key reaches EpdFilter through cbEpd_SelectedIndexChanged
            ' rather than being set here, so EpdFilter ends up holding entry 0's key.
            cbEpd.SelectedIndex = 0
            cbMaterial.SelectedIndex = 0
            cbCountries.SelectedItems.Clear()
            cbEnvironment.SelectedIndex = 0

            ' These fields are blanked after the resets, so the filtering those resets triggered
            ' used the entry 0 keys, and the next ApplyFilter sees empty material and environment
            ' filters.
            MaterialFilter = ""
            EnvironmentFilter = ""

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClearFilters")
        End Try
    End Sub

    Private Sub cbEpd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbEpd.SelectedIndexChanged
        Try
            ' If nothing is selected, reading Key throws, the empty Catch swallows it, and no
            ' filtering happens.
            EpdFilter = CType(cbEpd.SelectedItem, ResourceEpds).Key
            ApplyFilter(True)
            cbEpd.HideDropDown()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Leaving the box re-runs the filter with the fields' current values, which picks up an
    ''' EpdFilter cleared by cbEpd_TextChanged.
    ''' </summary>
    Private Sub cbEpd_Leave(sender As Object, e As EventArgs) Handles cbEpd.Leave
        ApplyFilter(False)
        closeDropdowns()
    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only when attached with AddHandler. It removes the
    ''' EPD condition without re-filtering; the list changes at the next ApplyFilter.
    ''' </summary>
    Private Sub cbEpd_TextChanged(sender As Object, e As EventArgs)
        EpdFilter = ""
    End Sub

    Private Sub cbMaterial_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbMaterial.SelectedIndexChanged
        Try
            MaterialFilter = CType(cbMaterial.SelectedItem, ResourceMaterials).Key
            ApplyFilter(True)
            cbMaterial.HideDropDown()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cbMaterial_Leave(sender As Object, e As EventArgs) Handles cbMaterial.Leave
        ApplyFilter(False)
        closeDropdowns()
    End Sub

    Private Sub cbMaterial_TextChanged(sender As Object, e As EventArgs)
        MaterialFilter = ""
    End Sub

    ''' <summary>
    ''' Countries are read when the control validates on losing focus, not on each check.
    ''' CountryFilter is rebuilt from the checked items every time, so unchecked countries drop out.
    ''' </summary>
    Private Sub cbCountries_Validating(sender As Object, e As EventArgs) Handles cbCountries.Validating
        Try
            CountryFilter = New List(Of String)
            For Each country As ResourceCountries In cbCountries.CheckedItems
                CountryFilter.Add(country.Key.ToString())
            Next

            ApplyFilter(True)
            cbCountries.HideDropDown()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Filtering for countries happens in Validating, so this handler only closes the dropdowns.
    ''' </summary>
    Private Sub cbCountries_Leave(sender As Object, e As EventArgs) Handles cbCountries.Leave
        closeDropdowns()
    End Sub

    Private Sub cbEnvironment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbEnvironment.SelectedIndexChanged
        Try
            EnvironmentFilter = CType(cbEnvironment.SelectedItem, ResourceEnvironment).Key
            ApplyFilter(True)
            cbEnvironment.HideDropDown()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cbEnvironment_Leave(sender As Object, e As EventArgs) Handles cbEnvironment.Leave
        ApplyFilter(False)
        closeDropdowns()
    End Sub

    Private Sub cbEnvironment_TextChanged(sender As Object, e As EventArgs)
        EnvironmentFilter = ""
    End Sub

    ''' <summary>
    ''' AssemblyFilter mirrors the check box, and the list is re-filtered at once.
    ''' </summary>
    Private Sub cbAssembly_CheckedChanged(sender As Object, e As EventArgs) Handles cbAssembly.CheckedChanged
        Try
            If cbAssembly.Checked Then
                AssemblyFilter = True
            Else
                AssemblyFilter = False
            End If

            ApplyFilter(True)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' After a cell edit in SfDataGrid2, cbVoid's dropdown is opened and closed, and then the
    ''' filter dropdowns are collapsed.
    ''' </summary>
    Private Sub SfDataGrid2_CurrentCellEndEdit(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.CurrentCellEndEditEventArgs) Handles SfDataGrid2.CurrentCellEndEdit
        cbVoid.ShowDropDown()
        cbVoid.HideDropDown()
        closeDropdowns()
    End Sub

    ''' <summary>
    ''' unitOpened gates the open-and-close of cbVoid, and resetting it means later calls, such as
    ''' each timer tick, skip that step until the flag is set again.
    ''' </summary>
    Public Sub closeDropdowns()
        If unitOpened Then
            cbVoid.ShowDropDown()
            cbVoid.HideDropDown()
            unitOpened = False
        End If

        ' The four filter dropdowns are hidden on every call, regardless of unitOpened.
        cbEpd.HideDropDown()
        cbCountries.HideDropDown()
        cbMaterial.HideDropDown()
        cbEnvironment.HideDropDown()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' On each tick where GetActiveWindow compares equal to False, all dropdowns are collapsed.
        If GetActiveWindow = False Then
            closeDropdowns()
        End If

    End Sub

    Private Function GetActiveWindowTitle() As String
        Dim WindowLength As Integer = 100
        ' The buffer is filled with NUL characters so that the first NUL marks where the copied
        ' title ends.
        Dim WindowText As String = New String(ChrW(0), WindowLength)
        GetWindowText(GetForegroundWindow(), WindowText, WindowLength)
        ' InStr is 1-based. For the title "Abc" it returns 4 and Substring(0, 3) gives "Abc"; an
        ' empty title gives 1 and an empty string.
        WindowText = WindowText.Substring(0, InStr(WindowText, ChrW(0)) - 1)
        Return WindowText
    End Function

    ''' <summary>
    ''' WithEvents lets methods of this class handle the child grid's events with Handles clauses;
    ''' the field holds the template grid built in PopulateCategories.
    ''' </summary>
    Private WithEvents childGrid As SfDataGrid

    Public Sub PopulateCategories()
        ' Zero decimal digits make both Count columns show whole numbers.
        Dim numInfo As New NumberFormatInfo()
        numInfo.NumberDecimalDigits = 0

        Try
            ' Columns are declared by hand so only the listed properties appear, with Id kept in
            ' the grid but hidden.
            SfDataGrid1.AutoGenerateColumns = False
            SfDataGrid1.Columns.Clear()
            SfDataGrid1.Columns.Add(New GridTextColumn() With {.MappingName = "Id", .HeaderText = "Id"})
            SfDataGrid1.Columns.Add(New GridTextColumn() With {.MappingName = "Name", .HeaderText = "Category", .Width = 300, .AllowEditing = False, .AllowResizing = True})

            SfDataGrid1.Columns.Add(New GridCheckBoxColumn() With {.MappingName = "Included", .HeaderText = "Included", .AllowEditing = True, .Width = 100})

            ' DisplayMember and ValueMember are both UnitItem, so the stored Unit equals the
            ' displayed text. CategoryUnitSelector supplies the unit list for each row.
            SfDataGrid1.Columns.Add(New GridComboBoxColumn() With {.MappingName = "Unit", .HeaderText = "Unit", .DisplayMember = "UnitItem", .ValueMember = "UnitItem", .DropDownStyle = DropDownStyle.DropDownList, .IDataSourceSelector = New CategoryUnitSelector(), .Width = 100})
            ' vbCrLf splits this header over two lines.
            SfDataGrid1.Columns.Add(New GridCheckBoxColumn() With {.MappingName = "Split", .HeaderText = "Split objects" & vbCrLf & "to materials", .AllowEditing = True, .Width = 150})

            SfDataGrid1.Columns.Add(New GridNumericColumn() With {.MappingName = "Count", .HeaderText = "Count", .AllowEditing = False, .NumberFormatInfo = numInfo, .Width = 100})

            SfDataGrid1.Columns("Id").Visible = False

            With SfDataGrid1
                .AllowGrouping = False
                .ShowGroupDropArea = False
                .EditMode = EditMode.SingleClick
                .AllowFiltering = False
                .SelectionMode = GridSelectionMode.Single
                .ShowHeaderToolTip = True
                .ShowToolTip = True
                .ToolTipOption.ToolTipMode = ToolTipMode.ShowForAllCells
                .AutoSizeColumnsMode = AutoSizeColumnsMode.ColumnHeader
            End With

            Dim newdata = New CategoryCollection()

            ' Setting DataSource to Nothing first makes the grid drop the old binding before the
            ' new categories are assigned.
            SfDataGrid1.DataSource = Nothing
            SfDataGrid1.DataSource = newdata.Categories

            ' Relations are not generated automatically, so the only details view is the Families
            ' one defined below.
            SfDataGrid1.AutoGenerateRelations = False

            ' Each category row expands into a child grid bound to that row's Families property,
            ' using childGrid's columns.
            Dim viewDefinition As GridViewDefinition = New GridViewDefinition()
            viewDefinition.RelationalColumn = "Families"
            childGrid = New Syncfusion.WinForms.DataGrid.SfDataGrid()
            With childGrid
                .AutoSizeColumnsMode = AutoSizeColumnsMode.ColumnHeader
                .EditMode = EditMode.SingleClick
                .ShowToolTip = False
                .ShowHeaderToolTip = False
                .ToolTipOption.ToolTipMode = ToolTipMode.None
            End With

            childGrid.AutoGenerateColumns = False
            childGrid.Columns.Add(New GridTextColumn() With {.MappingName = "Name", .HeaderText = "Type", .Width = 300, .AllowEditing = False, .AllowResizing = True})

            childGrid.Columns.Add(New GridTextColumn() With {.MappingName = "Func", .HeaderText = "Function", .Width = 100, .AllowEditing = False, .AllowResizing = True})
            childGrid.Columns.Add(New GridCheckBoxColumn() With {.MappingName = "Included", .HeaderText = "Included", .AllowEditing = True, .Width = 100})

            ' FamilyUnitSelector supplies the unit list for each family row, in the same way
            ' CategoryUnitSelector does for categories.
            childGrid.Columns.Add(New GridComboBoxColumn() With {.MappingName = "Unit", .HeaderText = "Unit", .DisplayMember = "UnitItem", .ValueMember = "UnitItem", .DropDownStyle = DropDownStyle.DropDownList, .IDataSourceSelector = New FamilyUnitSelector(), .Width = 100})
            childGrid.Columns.Add(New GridCheckBoxColumn() With {.MappingName = "Split", .HeaderText = "Split objects" & vbCrLf & "to materials", .AllowEditing = True, .Width = 150})

            childGrid.Columns.Add(New GridNumericColumn() With {.MappingName = "Count", .HeaderText = "Count", .AllowEditing = False, .NumberFormatInfo = numInfo, .Width = 100})
            ' Func is declared so it can be bound, but it is kept hidden.
            childGrid.Columns("Func").Visible = False
            viewDefinition.DataGrid = childGrid
            SfDataGrid1.DetailsViewDefinitions.Add(viewDefinition)
            ' The built-in expander renderer is removed before DetailsViewExpanderCellRendererExt
            ' is registered under the same name, so expander cells use the replacement.
            SfDataGrid1.CellRenderers.Remove("DetailsViewExpander")
            SfDataGrid1.CellRenderers.Add("DetailsViewExpander", New DetailsViewExpanderCellRendererExt())

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Accepts only CategoryInfo objects whose Unit equals "Area"; any other object, including
    ''' Nothing, returns False.
    ''' </summary>
    Function FilterRecords(ByVal o As Object) As Boolean

        Dim UnitFilter = "Area"

        Dim pd = TryCast(o, CategoryInfo)
        If pd IsNot Nothing Then
            If pd.Unit.Equals(UnitFilter) Then Return True
        End If
        Return False
    End Function

End Class
