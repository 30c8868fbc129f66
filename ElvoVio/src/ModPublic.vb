' Holds the add-in's module-level state, which every module reads and writes without passing it as
' arguments: the current selection, search filters, file paths, settings, parameter lookups and
' the Revit external-event objects. ModParameters writes unitCostValue and userClassificationValue
' and adds to revitParameters and revitParameters2. ModPhases fills dictPhases, and
' ModSharedParameters reads the curParameter fields. Apart from mapto and a few flags and strings
' with initial values, every reference here starts as Nothing, so code that uses one of these
' lists or dictionaries must create it first.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Seltator
Imports System.Windows.Forms
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Module ModPublic
    Public dpid As DockablePaneId
    Public revitHandle As IntPtr
    Public idling As Boolean
    Public RevitUIApplication As UIApplication
    Public pluginLoaded As Boolean = False
    Public scopeChanged As Boolean = False
    Public unitOpened As Boolean = False
    Public MaptoFilter As String = ""
    Public EpdFilter As String = ""
    Public MaterialFilter As String = ""
    ''' <summary>
    ''' Unlike the string filters, which start empty, the country filter starts as Nothing rather
    ''' than as an empty list.
    ''' </summary>
    Public CountryFilter As List(Of String) = Nothing
    Public EnvironmentFilter As String = ""
    Public AssemblyFilter As Boolean = False
    ''' <summary>
    ''' The only collection created when the module loads; the other lists and dictionaries below
    ''' stay Nothing until assigned.
    ''' </summary>
    Public mapto As New List(Of ResourceDomains)

    Public curModel As String
    Public ElementId As ElementId
    Public selectedElement As Element
    Public selectedElementId As String
    Public selectedElementName As String
    Public selectedElementClass As String
    Public selectedElementCategory As String
    Public selectedElementFamily As String
    Public selectedElementMaterials As List(Of String)
    Public selectedElementType As String
    Public selectedElementUnit As String
    Public selectedElementThickness As Double
    Public selectedMullionName As String
    Public selectedMullionClass As String
    Public selectedMullionCategory As String
    ''' <summary>
    ''' An ExternalEvent runs its handler inside Revit's API context, where document changes are
    ''' allowed; raising it only queues the request.
    ''' </summary>
    Public ExEvent As ExternalEvent
    Public handler As IExternalEventHandler
    Public intEventFunction As Integer
    Public intEventExecuted As Boolean

    Public collParameters As Dictionary(Of String, ModElements.ClsItems)
    Public ParameterList As List(of parameter)
    ''' <summary>
    ''' Inputs to AddParameter and DelParameter: the shared parameter file path, the category to
    ''' bind, and the group and definition names to look up. They must be set before those calls.
    ''' </summary>
    Public curParameterFile As String
    Public curParameterCategory As Category
    Public curParameterGroup As String
    Public curParameter As String
    Public curParameterType As ParameterType
    Public curTable As String
    Public collColumns As System.Collections.Specialized.StringCollection
    Public username As String
    Public password As String
    Public PluginVisible As Boolean
    ' One Click LCA

    Public appPath As String
    Public tempPath As String
    Public materialsPath As String
    Public resourcesPath As String
    Public benchmarksPath As String
    Public iniPath As String
    Public xmlPath As String
    Public cachePath As String
    Public bypassIni As Boolean = False
    Public resetOverrides As Boolean = True
    Public matFound As Boolean = False
    Public categories As CategoryCollection
    Public materials As MaterialCollection
    Public results As ResultCollection
    Public total As Double
    Public grossArea As Double
    Public materialgroups As MaterialsCollection
    Public ResourceCollection As ObservableCollection(Of ResourceInfo)
    Public allResourceCollection As ObservableCollection(Of ResourceInfo)
    Public domain As String
    Public dictCountries As Dictionary(Of String, String)
    Public dictBuildingTypes As Dictionary(Of String, String)
    Public colCountries As Collection
    Public colBuildingTypes As Collection
    Public colBenchmarks As Collection
    Public Benchmarks As List(Of Benchmark)
    Public selectedBenchmark As Benchmark
    Public ProjectInfo As Project
    Public selectedCountry As String
    Public selectedBuildingType As String
    Public selectedBenchmarkName As String
    Public selectedCountryId As String
    Public selectedBuildingTypeId As String

    Public SettingsInfo As Settings
    Public compositeObjects As Boolean
    Public allObjects As Boolean
    Public selectedUnits As String
    Public ignore2d As Boolean
    Public libraryUpdated As DateTime
    Public showfamilies As Boolean
    Public showtypes As Boolean
    Public showstruct As Boolean
    Public showuser As Boolean
    Public scopeBuilding As Boolean
    Public scopeMechanical As Boolean
    Public scopePiping As Boolean
    Public scopeElectrical As Boolean
    Public scopeExternal As Boolean
    Public ini As IniFile
    Public iniCollection As ObservableCollection(Of IniInfo)
    Public curAvailableUnits As String
    Public LoginInfo As Login
    Public dictLinkedDocuments As Dictionary(Of String, Document)
    Public selectedLinkedDocuments As List(Of Document)
    ''' <summary>
    ''' Filled by FindPhases, where the "Consider all" entry holds Nothing rather than a Phase.
    ''' </summary>
    Public dictPhases As Dictionary(Of String, Phase)
    Public selectedPhase As Phase
    Public phaseCreated As Phase

    Public selectedElements As List(Of Element)

    Public comment As String
    ''' <summary>
    ''' unitCostField and userClassificationField name the parameter or material label to read. The
    ''' matching value fields are reset and refilled on each GetElementParameters or
    ''' GetMaterialParameters call, and unitCostValue holds the raw stored double.
    ''' </summary>
    Public unitCostField As String
    Public unitCostValue As Double
    Public userClassificationField As String
    Public userClassificationValue As String
    ''' <summary>
    ''' This group serves element parameters; revitParameters accumulates names from
    ''' GetRevitParameters across elements.
    ''' </summary>
    Public revitParameters As List(Of String)
    Public additionalFields As List(Of String)
    Public unbounds As List(Of Syncfusion.WinForms.DataGrid.GridColumn)
    Public revitFields As System.Collections.Specialized.StringCollection

    ''' <summary>
    ''' The parallel group for materials; revitParameters2 receives the fixed material labels from
    ''' GetRevitParameters2.
    ''' </summary>
    Public revitParameters2 As List(Of String)
    Public additionalFields2 As List(Of String)
    Public unbounds2 As List(Of Syncfusion.WinForms.DataGrid.GridColumn)
    Public revitFields2 As System.Collections.Specialized.StringCollection
    Public lcaUrl As String
    Public lcaId As String = ""
    Public lcaName As String = ""
    Public apimaterials As List(Of Seltator.MaterialInfo)
    ''' <summary>
    ''' WithEvents lets Handles clauses bind to this TreeView's events, and assigning a different
    ''' TreeView moves those handlers to the new control.
    ''' </summary>
    Public WithEvents modelTree As System.Windows.Forms.TreeView
    Public curMaterialInfo As MaterialInfo
    Public bypassCache As Boolean = False
    Public scopeCollection As ObservableCollection(Of ScopeInfo)
    Public userMappings As ObservableCollection(Of UserMapping)
End Module
