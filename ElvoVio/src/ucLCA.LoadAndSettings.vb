' Initializes the LCA user control once, keeps its settings in step with My.Settings, and handles
' ribbon, tab and toolbar events. On first Load it stores the host process's window handle, hides
' toolbar items, builds every data-file path beside the plugin assembly, resets the cache, then
' runs a fixed sequence of Read and Populate routines before resetting the material grid, hooking
' ribbon events and starting the timer. ReadSettings and SaveSettings copy the same set of fields
' from and to My.Settings. Ribbon handlers set intEventFunction and then raise ExEvent. The find
' button uses the selectedElement and selectedMullion fields to expand and select matching
' SfDataGrid2 rows.
Imports System.IO
Imports System.Reflection
Imports Syncfusion.Data
Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.DataGrid.Enums

Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl

    Private Sub ucLCA_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Looks up processes whose name equals OriginatingSystem and takes the main window handle
        ' of the first match.
        Dim revit As Process() = Process.GetProcessesByName(OriginatingSystem)
        Dim revitHandleL As IntPtr = revit.FirstOrDefault.MainWindowHandle
        ' A zero handle means the process has no main window, so any handle already stored in
        ' revitHandle is kept.
        If Not revitHandleL = IntPtr.Zero Then
            revitHandle = revitHandleL
        End If

        ' pluginLoaded is set to True only after every step below has completed, so this block
        ' runs on the first Load and is skipped on later Load events.
        If pluginLoaded = False Then
            revitParameters = New List(Of String)()
            revitParameters2 = New List(Of String)()
            ' Marks the scope as changed, the same flag that DocumentChanged and the Categories
            ' and Materials buttons set.
            scopeChanged = True
            selectedPhase = Nothing
            ' The label's two lines show the units of the two totals.
            tslTotal.Text = "kg CO₂e/m²" & vbCrLf & "ton CO₂e"

            ' Customize some tabs and buttons
            TabControl.TabPages.Remove(TabCache)
            tsbWriteExcel.Visible = False
            tsbWriteAll.Visible = False
            tsbUpdateMaterials.Visible = False
            tsbUpdateResources.Visible = False
            tsbUpdateBenchmarks.Visible = False
            tsbUpdateBenchmarks2.Visible = False
            ToolStrip8.Visible = False
            tslhandle.Visible = False
            tsbGetResults.Visible = False
            SplitContainer1.Panel1Collapsed = False
            tsbFilterResources.Text = "Hide filters"

            ' Read settings and data
            appPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
            ' Every path sits in the plugin assembly's folder, so these files must be deployed
            ' next to it.
            tempPath = Path.Combine(appPath, "temp.json")
            materialsPath = Path.Combine(appPath, Constants.RESOURCE_DUMP)
            resourcesPath = Path.Combine(appPath, "resources.zip")
            benchmarksPath = Path.Combine(appPath, Constants.BENCHMARK_DUMP)
            iniPath = Path.Combine(appPath, "settings.ini")
            xmlPath = Path.Combine(appPath, "settings.xml")
            cachePath = Path.Combine(appPath, "cache.bin")
            Dim _lcaFunctions As New Seltator.Interface()
            ' The cache file is reset here, before PopulateCache runs further down.
            _lcaFunctions.ResetCache(cachePath)

            tsbFilterResources.Image = ImageList1.Images("Down.ico")
            tsbApplyFilter.Visible = False
            tsbClearFilters.Visible = False

            ' ReadSettings runs before PopulateSettings and the other Populate calls that follow
            ' it, so the fields it loads from My.Settings are set by the time those calls run.
            ReadResources()
            PopulateLogin()
            ReadSettings()
            PopulateCategories()
            PopulateMaterials()
            PopulateResults()
            ReadIniSettings()
            ReadCountriesAndBuildingTypes()
            Dim benchmarkExcel As New BenchmarkExcell()
            benchmarkExcel.CollectBenchmarksFromExcel()
            PopulateProject()
            PopulateSettings()
            PopulateCache()
            Modelscope()

            'Reset Material Collection
            materials = New MaterialCollection
            ' Setting DataSource to Nothing first detaches the grid from its previous source
            ' before the new, empty Materials list is bound.
            SfDataGrid2.DataSource = Nothing
            SfDataGrid2.DataSource = materials.Materials

            'Reset User mapping
            userMappings = New System.Collections.ObjectModel.ObservableCollection(Of UserMapping)()

            ' Get the current Ribbon instance
            Dim ribbon As Autodesk.Windows.RibbonControl = Autodesk.Windows.ComponentManager.Ribbon

            ' Only the "Modify" tab gets PanelEvent. Other tabs have the handler removed, and
            ' removing a handler that was never added does nothing. Because this block runs once,
            ' the handler is attached only once.
            For Each ribbonTab As Autodesk.Windows.RibbonTab In ribbon.Tabs
                If ribbonTab.Id = "Modify" Then
                    AddHandler ribbonTab.PropertyChanged, AddressOf PanelEvent
                Else
                    RemoveHandler ribbonTab.PropertyChanged, AddressOf PanelEvent
                End If
            Next

            pluginLoaded = True
            ' The timer ticks every 1000 ms.
            Timer1.Interval = 1000
            Timer1.Start()

        End If
    End Sub

    ''' <summary>
    ''' A change to the tab's Title sets request code 91 and then raises ExEvent. Any other property
    ''' change only clears selectedElement.
    ''' </summary>
    Private Sub PanelEvent(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = "Title" Then
            intEventFunction = 91
            ExEvent.Raise()
        Else
            selectedElement = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Clears the selected element, sets request code 92 and then raises ExEvent.
    ''' </summary>
    Private Sub ClearPanelEvent(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        selectedElement = Nothing
        intEventFunction = 92
        ExEvent.Raise()
    End Sub

    ''' <summary>
    ''' The three counts are not used. Any document change only sets the scopeChanged flag.
    ''' </summary>
    Public Sub DocumentChanged(added As Integer, deleted As Integer, modified As Integer)
        ' A document event is called, so the Revit scope has changed
        scopeChanged = True
    End Sub

    Private Sub TabControl_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles TabControl.Selecting

    End Sub

    ''' <summary>
    ''' The parameter lists are rebuilt each time the Revit tab is selected, and the ini defaults
    ''' are re-read each time the Defaults tab is selected. Other tabs do nothing.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        Select Case TabControl1.SelectedTab.Name
            Case "TabRevit"
                PopulateParameters()
                PopulateParameters2()
            Case "TabDefaults"
                PopulateIniSettings()
        End Select
    End Sub

    ''' <summary>
    ''' The empty Catch swallows every error. If one assignment fails, the fields after it keep
    ''' their previous values and no message is shown. My.Settings.benchmark is written by
    ''' SaveSettings but is not read here.
    ''' </summary>
    Public Sub ReadSettings()
        Try
            tsbHelp.ToolTipText = "Access SeltaDex online support library" & Environment.NewLine &
                "and contact customer support"
            tsbCloud.ToolTipText = "Send material quantities to SeltaDex" & Environment.NewLine &
                "and do run LCA easily on the cloud." & Environment.NewLine &
                "Filter, edit or disambiguate materials on the cloud." & Environment.NewLine &
                "Export quantities based on the last selected scope"
            tsbIntensity.ToolTipText = "Composite objects (that contain multiple materials) get coloured" & Environment.NewLine &
                "based on the last material layer that is coloured. The colour applied" & Environment.NewLine &
                "can therefore change based on how many materials are selected"
            tsbImpact.ToolTipText = "Composite objects (that contain multiple materials) get coloured" & Environment.NewLine &
                "based on the last material layer that is coloured. The colour applied" & Environment.NewLine &
                " can therefore change based on how many materials are selected"
            selectedCountryId = My.Settings.country
            selectedBuildingTypeId = My.Settings.buildingtype
            grossArea = My.Settings.grossarea
            compositeObjects = My.Settings.compositeobjects
            allObjects = My.Settings.allobjects
            selectedUnits = My.Settings.units
            ignore2d = My.Settings.ignore2d
            libraryUpdated = My.Settings.libraryupdated
            showfamilies = My.Settings.showfamilies
            showtypes = My.Settings.showtypes
            showstruct = My.Settings.showstruct
            showuser = My.Settings.showuser
            revitFields = My.Settings.revitfields
            revitFields2 = My.Settings.revitfields2
            unitCostField = My.Settings.unitcostfield
            userClassificationField = My.Settings.userclassificationfield
            scopeBuilding = My.Settings.scopeBuilding
            scopeMechanical = My.Settings.scopeMechanical
            scopePiping = My.Settings.scopePiping
            scopeElectrical = My.Settings.scopeElectrical
            scopeExternal = My.Settings.scopeExternal
            domain = My.Settings.domain
            ' All three grids get the same setup: columns fill the width, sorting toggles between
            ' only two states, the group drop area is hidden, and filtering is enabled.
            With SfDataGrid1
                .AutoSizeColumnsMode = AutoSizeColumnsMode.Fill
                .AllowTriStateSorting = False
                .ShowGroupDropArea = False
                .AllowFiltering = True
            End With
            With SfDataGrid2
                .AutoSizeColumnsMode = AutoSizeColumnsMode.Fill
                .AllowTriStateSorting = False
                .ShowGroupDropArea = False
                .AllowFiltering = True
            End With
            With SfDataGrid3
                .AutoSizeColumnsMode = AutoSizeColumnsMode.Fill
                .AllowTriStateSorting = False
                .ShowGroupDropArea = False
                .AllowFiltering = True
            End With
            ' Starts the chart with no series.
            Graphics.Series.Clear()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Save runs before WriteIniSettings. If Save throws, the ini file is not written and the error
    ''' is shown.
    ''' </summary>
    Public Sub SaveSettings()
        Try
            ' Write settings into project file
            My.Settings.country = selectedCountryId
            ' These assignments mirror ReadSettings field for field, plus the benchmark name.
            My.Settings.buildingtype = selectedBuildingTypeId
            My.Settings.grossarea = grossArea
            My.Settings.benchmark = selectedBenchmarkName
            My.Settings.compositeobjects = compositeObjects
            My.Settings.allobjects = allObjects
            My.Settings.units = selectedUnits
            My.Settings.ignore2d = ignore2d
            My.Settings.libraryupdated = libraryUpdated
            My.Settings.showfamilies = showfamilies
            My.Settings.showtypes = showtypes
            My.Settings.showstruct = showstruct
            My.Settings.showuser = showuser
            My.Settings.revitfields = revitFields
            My.Settings.revitfields2 = revitFields2
            My.Settings.unitcostfield = unitCostField
            My.Settings.userclassificationfield = userClassificationField
            My.Settings.scopeBuilding = scopeBuilding
            My.Settings.scopeMechanical = scopeMechanical
            My.Settings.scopePiping = scopePiping
            My.Settings.scopeElectrical = scopeElectrical
            My.Settings.scopeExternal = scopeExternal
            My.Settings.domain = domain
            My.Settings.Save()
            WriteIniSettings()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SaveSettings")
        End Try
    End Sub

    Private Sub tsbCategories_Click(sender As Object, e As EventArgs) Handles tsbCategories.Click
        scopeChanged = True
        PopulateTreeview()
        CollectCategories()
    End Sub

    Private Sub tsbMaterials_Click(sender As Object, e As EventArgs) Handles tsbMaterials.Click
        scopeChanged = True
        cbEpd.ShowDropDown()
        closeDropdowns()
        CollectMaterials()
    End Sub

    Private Sub tsbMaterialsFind_Click(sender As Object, e As EventArgs) Handles tsbMaterialsFind.Click
        Try
            ' Without a selected element there is nothing to match, so a notice is shown and the
            ' method returns.
            If selectedElement Is Nothing Then
                MessageBox.Show("Nothing selected", "Find rows matching selected object", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' Selection is cleared and every group is collapsed, so only the groups found below
            ' are open when the search ends.
            SfDataGrid2.ClearSelection()
            SfDataGrid2.CollapseAllGroup()
            ' Calculate the index of the group to expand
            Dim databaseGroup As List(Of Group) = SfDataGrid2.View.TopLevelGroup.Groups
            Dim i = 0
            Dim groupIndex As Integer = 0
            Dim mullionGroupIndex As Integer = 0
            Dim found As Boolean = False
            Dim mullionFound = False
            ' When several groups match, later matches overwrite the index, so the last one wins.
            ' For example, groups Walls, Floors, Walls with category Walls give groupIndex 2.
            ' Empty groups are skipped, but i still increases, so i stays aligned with the Groups
            ' positions.
            For Each group As Group In databaseGroup
                If group.ItemsCount > 0 Then
                    Dim item As MaterialInfo = CType(group.Records(0).Data, MaterialInfo)
                    If item.Category = selectedElementCategory Then
                        groupIndex = i
                        found = True
                    End If
                    If item.Category = selectedMullionCategory Then
                        mullionGroupIndex = i
                        mullionFound = True
                    End If
                End If
                i += 1
            Next
            If found Then
                Dim expandGroup = SfDataGrid2.View.TopLevelGroup.Groups(groupIndex)
                SfDataGrid2.ExpandGroup(expandGroup)
            End If
            ' The mullion's category is expanded on its own, so up to two groups can open. If both
            ' categories point at the same group, that group is expanded twice.
            If mullionFound Then
                Dim expandGroup = SfDataGrid2.View.TopLevelGroup.Groups(mullionGroupIndex)
                SfDataGrid2.ExpandGroup(expandGroup)
            End If

            ' Underscores are stripped so that names can also match when written without them. For
            ' example, "Concrete_C30" becomes "ConcreteC30" and matches a row named "ConcreteC30".
            Dim nameNoUnderscores = selectedElementName.Replace("_", "")
            Dim materialsToSelect As New List(Of String)
            For Each material As String In selectedElementMaterials
                materialsToSelect.Add(material.Replace("_", ""))
            Next
            ' Select the matching element(s) in the datagrid
            Dim allBaseRecords As RecordsList = SfDataGrid2.View.Records
            ' View.Records covers records in collapsed groups too. The five tests are independent,
            ' so one record can be added to SelectedItems more than once.
            For Each rec In allBaseRecords
                Dim item As MaterialInfo = TryCast(rec.Data, MaterialInfo)
                ' Element rows must match class, family and type, and then either the element name
                ' or its underscore-free form.
                If selectedElementClass = item.Class AndAlso selectedElementFamily = item.Family AndAlso selectedElementType = item.Type AndAlso (selectedElementName = item.Name Or nameNoUnderscores = item.Name) Then
                    SfDataGrid2.SelectedItems.Add(item)
                End If
                ' Matches rows named after one of the element's materials, compared exactly.
                If selectedElementClass = item.Class AndAlso selectedElementFamily = item.Family AndAlso selectedElementType = item.Type AndAlso selectedElementMaterials.Contains(item.Name) Then
                    SfDataGrid2.SelectedItems.Add(item)
                End If
                ' Same test using the material names with underscores removed.
                If selectedElementClass = item.Class AndAlso selectedElementFamily = item.Family AndAlso selectedElementType = item.Type AndAlso materialsToSelect.Contains(item.Name) Then
                    SfDataGrid2.SelectedItems.Add(item)
                End If
                ' Mullion rows need only the class and the name to match, with no family or type
                ' check.
                If selectedMullionClass = item.Class AndAlso selectedMullionName = item.Name Then
                    SfDataGrid2.SelectedItems.Add(item)
                End If
                ' Under the mullion class, rows named after the selected element's materials are
                ' also selected.
                If selectedMullionClass = item.Class AndAlso selectedElementMaterials.Contains(item.Name) Then
                    SfDataGrid2.SelectedItems.Add(item)
                End If
            Next

        Catch ex As Exception
            ' Any error during grouping or matching ends the search, and its message is shown
            ' under the title "FindRecords".
            MessageBox.Show(ex.Message, "FindRecords")
        End Try

    End Sub

End Class
