Partial Class ucLCA
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucLCA))
        Dim ChartSeries1 As Syncfusion.Windows.Forms.Chart.ChartSeries = New Syncfusion.Windows.Forms.Chart.ChartSeries()
        Dim ChartCustomShapeInfo1 As Syncfusion.Windows.Forms.Chart.ChartCustomShapeInfo = New Syncfusion.Windows.Forms.Chart.ChartCustomShapeInfo()
        Dim ChartLineInfo1 As Syncfusion.Windows.Forms.Chart.ChartLineInfo = New Syncfusion.Windows.Forms.Chart.ChartLineInfo()
        Dim ChartSeries2 As Syncfusion.Windows.Forms.Chart.ChartSeries = New Syncfusion.Windows.Forms.Chart.ChartSeries()
        Dim ChartCustomShapeInfo2 As Syncfusion.Windows.Forms.Chart.ChartCustomShapeInfo = New Syncfusion.Windows.Forms.Chart.ChartCustomShapeInfo()
        Me.SfDataGrid2 = New Syncfusion.WinForms.DataGrid.SfDataGrid()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabSettings = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabOptions = New System.Windows.Forms.TabPage()
        Me.PropertyGridSettings = New System.Windows.Forms.PropertyGrid()
        Me.TabRevit = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lbRevit2 = New System.Windows.Forms.ListBox()
        Me.lbAdditional2 = New System.Windows.Forms.ListBox()
        Me.lbAdditional = New System.Windows.Forms.ListBox()
        Me.lbRevit = New System.Windows.Forms.ListBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabDefaults = New System.Windows.Forms.TabPage()
        Me.SfDataGrid5 = New Syncfusion.WinForms.DataGrid.SfDataGrid()
        Me.ToolStrip8 = New System.Windows.Forms.ToolStrip()
        Me.tsbUpdateBenchmarks = New System.Windows.Forms.ToolStripButton()
        Me.tsbUpdateBenchmarks2 = New System.Windows.Forms.ToolStripButton()
        Me.tsbUpdateMaterials = New System.Windows.Forms.ToolStripButton()
        Me.tsbUpdateResources = New System.Windows.Forms.ToolStripButton()
        Me.TabModel = New System.Windows.Forms.TabPage()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.TabCategories = New System.Windows.Forms.TabPage()
        Me.SfDataGrid1 = New Syncfusion.WinForms.DataGrid.SfDataGrid()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbCategories = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbIni = New System.Windows.Forms.ToolStripButton()
        Me.TabMaterials = New System.Windows.Forms.TabPage()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.cbVoid = New Syncfusion.WinForms.ListView.SfComboBox()
        Me.cbAssembly = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbEnvironment = New Syncfusion.WinForms.ListView.SfComboBox()
        Me.cbCountries = New Syncfusion.WinForms.ListView.SfComboBox()
        Me.cbEpd = New Syncfusion.WinForms.ListView.SfComboBox()
        Me.cbMaterial = New Syncfusion.WinForms.ListView.SfComboBox()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.tsbMaterials = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbDatabase = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbLCAProfile = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbMaterialsFind = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbIsolateMaterials = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbFilterResources = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbApplyFilter = New System.Windows.Forms.ToolStripButton()
        Me.tsbClearFilters = New System.Windows.Forms.ToolStripButton()
        Me.TabResults = New System.Windows.Forms.TabPage()
        Me.SfDataGrid3 = New Syncfusion.WinForms.DataGrid.SfDataGrid()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.tsbResults = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbLCAProfileResults = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbResultsFind = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbIsolate = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbImpact = New System.Windows.Forms.ToolStripButton()
        Me.tsbIntensity = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.TabGraphics = New System.Windows.Forms.TabPage()
        Me.Graphics = New Syncfusion.Windows.Forms.Chart.ChartControl()
        Me.ToolStrip6 = New System.Windows.Forms.ToolStrip()
        Me.tsbPopulateChart = New System.Windows.Forms.ToolStripButton()
        Me.TabLogin = New System.Windows.Forms.TabPage()
        Me.PropertyGridLogin = New System.Windows.Forms.PropertyGrid()
        Me.ToolStrip5 = New System.Windows.Forms.ToolStrip()
        Me.tsbLogin = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tslLogged = New System.Windows.Forms.ToolStripLabel()
        Me.TabProject = New System.Windows.Forms.TabPage()
        Me.PropertyGridProject = New System.Windows.Forms.PropertyGrid()
        Me.TabCache = New System.Windows.Forms.TabPage()
        Me.SfDataGrid4 = New Syncfusion.WinForms.DataGrid.SfDataGrid()
        Me.ToolStrip7 = New System.Windows.Forms.ToolStrip()
        Me.tsbSerializeCache = New System.Windows.Forms.ToolStripButton()
        Me.tsbDeserializeCache = New System.Windows.Forms.ToolStripButton()
        Me.tsbResetCache = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbUpdateResults = New System.Windows.Forms.ToolStripButton()
        Me.tsbModelScope = New System.Windows.Forms.ToolStripButton()
        Me.tsbRoundtrip = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip()
        Me.tsbWriteAll = New System.Windows.Forms.ToolStripButton()
        Me.tsbWriteExcel = New System.Windows.Forms.ToolStripButton()
        Me.tslTotal = New System.Windows.Forms.ToolStripLabel()
        Me.tsbBenchmark = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbCloud = New System.Windows.Forms.ToolStripButton()
        Me.tsbHelp = New System.Windows.Forms.ToolStripButton()
        Me.tsbRefresh = New System.Windows.Forms.ToolStripButton()
        Me.tsbGetResults = New System.Windows.Forms.ToolStripButton()
        Me.tslhandle = New System.Windows.Forms.ToolStripLabel()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        CType(Me.SfDataGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl.SuspendLayout()
        Me.TabSettings.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabOptions.SuspendLayout()
        Me.TabRevit.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabDefaults.SuspendLayout()
        CType(Me.SfDataGrid5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip8.SuspendLayout()
        Me.TabModel.SuspendLayout()
        Me.TabCategories.SuspendLayout()
        CType(Me.SfDataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.TabMaterials.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.cbVoid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbEnvironment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbCountries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbEpd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbMaterial, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        Me.TabResults.SuspendLayout()
        CType(Me.SfDataGrid3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip3.SuspendLayout()
        Me.TabGraphics.SuspendLayout()
        Me.ToolStrip6.SuspendLayout()
        Me.TabLogin.SuspendLayout()
        Me.ToolStrip5.SuspendLayout()
        Me.TabProject.SuspendLayout()
        Me.TabCache.SuspendLayout()
        CType(Me.SfDataGrid4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip7.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.SuspendLayout()
        '
        'SfDataGrid2
        '
        Me.SfDataGrid2.AccessibleName = "Table"
        Me.SfDataGrid2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SfDataGrid2.Location = New System.Drawing.Point(0, 0)
        Me.SfDataGrid2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SfDataGrid2.Name = "SfDataGrid2"
        Me.SfDataGrid2.PreviewRowHeight = 35
        Me.SfDataGrid2.Size = New System.Drawing.Size(939, 387)
        Me.SfDataGrid2.Style.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SfDataGrid2.TabIndex = 2
        Me.SfDataGrid2.Text = "SfDataGrid1"
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabSettings)
        Me.TabControl.Controls.Add(Me.TabModel)
        Me.TabControl.Controls.Add(Me.TabCategories)
        Me.TabControl.Controls.Add(Me.TabMaterials)
        Me.TabControl.Controls.Add(Me.TabResults)
        Me.TabControl.Controls.Add(Me.TabGraphics)
        Me.TabControl.Controls.Add(Me.TabLogin)
        Me.TabControl.Controls.Add(Me.TabProject)
        Me.TabControl.Controls.Add(Me.TabCache)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl.Location = New System.Drawing.Point(0, 50)
        Me.TabControl.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(947, 531)
        Me.TabControl.TabIndex = 5
        '
        'TabSettings
        '
        Me.TabSettings.Controls.Add(Me.TabControl1)
        Me.TabSettings.Location = New System.Drawing.Point(4, 29)
        Me.TabSettings.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabSettings.Name = "TabSettings"
        Me.TabSettings.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabSettings.Size = New System.Drawing.Size(939, 498)
        Me.TabSettings.TabIndex = 1
        Me.TabSettings.Text = "Settings"
        Me.TabSettings.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabOptions)
        Me.TabControl1.Controls.Add(Me.TabRevit)
        Me.TabControl1.Controls.Add(Me.TabDefaults)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 2)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(933, 494)
        Me.TabControl1.TabIndex = 1
        '
        'TabOptions
        '
        Me.TabOptions.Controls.Add(Me.PropertyGridSettings)
        Me.TabOptions.Location = New System.Drawing.Point(4, 29)
        Me.TabOptions.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabOptions.Name = "TabOptions"
        Me.TabOptions.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabOptions.Size = New System.Drawing.Size(925, 461)
        Me.TabOptions.TabIndex = 0
        Me.TabOptions.Text = "Options"
        Me.TabOptions.UseVisualStyleBackColor = True
        '
        'PropertyGridSettings
        '
        Me.PropertyGridSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGridSettings.Location = New System.Drawing.Point(3, 2)
        Me.PropertyGridSettings.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PropertyGridSettings.Name = "PropertyGridSettings"
        Me.PropertyGridSettings.Size = New System.Drawing.Size(919, 457)
        Me.PropertyGridSettings.TabIndex = 0
        Me.PropertyGridSettings.ToolbarVisible = False
        '
        'TabRevit
        '
        Me.TabRevit.Controls.Add(Me.Panel1)
        Me.TabRevit.Location = New System.Drawing.Point(4, 29)
        Me.TabRevit.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabRevit.Name = "TabRevit"
        Me.TabRevit.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabRevit.Size = New System.Drawing.Size(925, 461)
        Me.TabRevit.TabIndex = 1
        Me.TabRevit.Text = "Revit Parameters sent to cloud"
        Me.TabRevit.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TableLayoutPanel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 2)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(919, 457)
        Me.Panel1.TabIndex = 1
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel1, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label5, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(919, 457)
        Me.TableLayoutPanel2.TabIndex = 3
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lbRevit2, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lbAdditional2, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lbAdditional, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lbRevit, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 52)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(913, 403)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'lbRevit2
        '
        Me.lbRevit2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lbRevit2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbRevit2.FormattingEnabled = True
        Me.lbRevit2.ItemHeight = 20
        Me.lbRevit2.Location = New System.Drawing.Point(3, 224)
        Me.lbRevit2.Name = "lbRevit2"
        Me.lbRevit2.Size = New System.Drawing.Size(450, 176)
        Me.lbRevit2.TabIndex = 1
        '
        'lbAdditional2
        '
        Me.lbAdditional2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbAdditional2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbAdditional2.FormattingEnabled = True
        Me.lbAdditional2.ItemHeight = 20
        Me.lbAdditional2.Location = New System.Drawing.Point(459, 224)
        Me.lbAdditional2.Name = "lbAdditional2"
        Me.lbAdditional2.Size = New System.Drawing.Size(451, 176)
        Me.lbAdditional2.TabIndex = 2
        '
        'lbAdditional
        '
        Me.lbAdditional.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbAdditional.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbAdditional.FormattingEnabled = True
        Me.lbAdditional.ItemHeight = 20
        Me.lbAdditional.Location = New System.Drawing.Point(459, 22)
        Me.lbAdditional.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lbAdditional.Name = "lbAdditional"
        Me.lbAdditional.Size = New System.Drawing.Size(451, 177)
        Me.lbAdditional.TabIndex = 0
        '
        'lbRevit
        '
        Me.lbRevit.AllowDrop = True
        Me.lbRevit.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lbRevit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbRevit.FormattingEnabled = True
        Me.lbRevit.ItemHeight = 20
        Me.lbRevit.Location = New System.Drawing.Point(3, 22)
        Me.lbRevit.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lbRevit.Name = "lbRevit"
        Me.lbRevit.Size = New System.Drawing.Size(450, 177)
        Me.lbRevit.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(138, 20)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Object parameters"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(3, 201)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(151, 20)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Material parameters"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(902, 40)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "You can choose here which Revit model parameters are sent to the cloud. Drag and d" &
    "rop from the left listbox. Mouse double click item to remove it"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'TabDefaults
        '
        Me.TabDefaults.Controls.Add(Me.SfDataGrid5)
        Me.TabDefaults.Controls.Add(Me.ToolStrip8)
        Me.TabDefaults.Location = New System.Drawing.Point(4, 29)
        Me.TabDefaults.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabDefaults.Name = "TabDefaults"
        Me.TabDefaults.Size = New System.Drawing.Size(925, 461)
        Me.TabDefaults.TabIndex = 2
        Me.TabDefaults.Text = "Grouping Revit Families"
        Me.TabDefaults.UseVisualStyleBackColor = True
        '
        'SfDataGrid5
        '
        Me.SfDataGrid5.AccessibleName = "Table"
        Me.SfDataGrid5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SfDataGrid5.Location = New System.Drawing.Point(0, 30)
        Me.SfDataGrid5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SfDataGrid5.Name = "SfDataGrid5"
        Me.SfDataGrid5.PreviewRowHeight = 35
        Me.SfDataGrid5.Size = New System.Drawing.Size(925, 431)
        Me.SfDataGrid5.Style.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SfDataGrid5.TabIndex = 4
        Me.SfDataGrid5.Text = "SfDataGrid1"
        '
        'ToolStrip8
        '
        Me.ToolStrip8.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip8.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbUpdateBenchmarks, Me.tsbUpdateBenchmarks2, Me.tsbUpdateMaterials, Me.tsbUpdateResources})
        Me.ToolStrip8.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip8.Name = "ToolStrip8"
        Me.ToolStrip8.Size = New System.Drawing.Size(925, 30)
        Me.ToolStrip8.TabIndex = 0
        Me.ToolStrip8.Text = "ToolStrip8"
        '
        'tsbUpdateBenchmarks
        '
        Me.tsbUpdateBenchmarks.AutoSize = False
        Me.tsbUpdateBenchmarks.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbUpdateBenchmarks.Image = CType(resources.GetObject("tsbUpdateBenchmarks.Image"), System.Drawing.Image)
        Me.tsbUpdateBenchmarks.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUpdateBenchmarks.Name = "tsbUpdateBenchmarks"
        Me.tsbUpdateBenchmarks.Size = New System.Drawing.Size(29, 27)
        Me.tsbUpdateBenchmarks.Text = "ToolStripButton1"
        Me.tsbUpdateBenchmarks.ToolTipText = "Update benchmarks"
        '
        'tsbUpdateBenchmarks2
        '
        Me.tsbUpdateBenchmarks2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbUpdateBenchmarks2.Image = CType(resources.GetObject("tsbUpdateBenchmarks2.Image"), System.Drawing.Image)
        Me.tsbUpdateBenchmarks2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUpdateBenchmarks2.Name = "tsbUpdateBenchmarks2"
        Me.tsbUpdateBenchmarks2.Size = New System.Drawing.Size(29, 27)
        Me.tsbUpdateBenchmarks2.Text = "ToolStripButton1"
        Me.tsbUpdateBenchmarks2.ToolTipText = "Update benchmarks"
        '
        'tsbUpdateMaterials
        '
        Me.tsbUpdateMaterials.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbUpdateMaterials.Image = CType(resources.GetObject("tsbUpdateMaterials.Image"), System.Drawing.Image)
        Me.tsbUpdateMaterials.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUpdateMaterials.Name = "tsbUpdateMaterials"
        Me.tsbUpdateMaterials.Size = New System.Drawing.Size(29, 27)
        Me.tsbUpdateMaterials.Text = "ToolStripButton1"
        Me.tsbUpdateMaterials.ToolTipText = "Update materials"
        '
        'tsbUpdateResources
        '
        Me.tsbUpdateResources.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbUpdateResources.Image = CType(resources.GetObject("tsbUpdateResources.Image"), System.Drawing.Image)
        Me.tsbUpdateResources.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUpdateResources.Name = "tsbUpdateResources"
        Me.tsbUpdateResources.Size = New System.Drawing.Size(29, 27)
        Me.tsbUpdateResources.Text = "Update resources"
        '
        'TabModel
        '
        Me.TabModel.Controls.Add(Me.TreeView1)
        Me.TabModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabModel.Location = New System.Drawing.Point(4, 29)
        Me.TabModel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabModel.Name = "TabModel"
        Me.TabModel.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabModel.Size = New System.Drawing.Size(939, 498)
        Me.TabModel.TabIndex = 0
        Me.TabModel.Text = "Model"
        Me.TabModel.UseVisualStyleBackColor = True
        '
        'TreeView1
        '
        Me.TreeView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeView1.Location = New System.Drawing.Point(3, 2)
        Me.TreeView1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(933, 494)
        Me.TreeView1.TabIndex = 1
        '
        'TabCategories
        '
        Me.TabCategories.Controls.Add(Me.SfDataGrid1)
        Me.TabCategories.Controls.Add(Me.ToolStrip1)
        Me.TabCategories.Location = New System.Drawing.Point(4, 29)
        Me.TabCategories.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabCategories.Name = "TabCategories"
        Me.TabCategories.Size = New System.Drawing.Size(939, 498)
        Me.TabCategories.TabIndex = 6
        Me.TabCategories.Text = "Categories"
        Me.TabCategories.UseVisualStyleBackColor = True
        '
        'SfDataGrid1
        '
        Me.SfDataGrid1.AccessibleName = "Table"
        Me.SfDataGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SfDataGrid1.Location = New System.Drawing.Point(0, 27)
        Me.SfDataGrid1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SfDataGrid1.Name = "SfDataGrid1"
        Me.SfDataGrid1.PreviewRowHeight = 35
        Me.SfDataGrid1.Size = New System.Drawing.Size(939, 471)
        Me.SfDataGrid1.Style.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SfDataGrid1.TabIndex = 1
        Me.SfDataGrid1.Text = "SfDataGrid1"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbCategories, Me.ToolStripSeparator7, Me.tsbIni})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(939, 27)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbCategories
        '
        Me.tsbCategories.Image = CType(resources.GetObject("tsbCategories.Image"), System.Drawing.Image)
        Me.tsbCategories.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCategories.Name = "tsbCategories"
        Me.tsbCategories.Size = New System.Drawing.Size(86, 24)
        Me.tsbCategories.Text = "Refresh "
        Me.tsbCategories.ToolTipText = "Refresh"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 27)
        '
        'tsbIni
        '
        Me.tsbIni.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbIni.Image = CType(resources.GetObject("tsbIni.Image"), System.Drawing.Image)
        Me.tsbIni.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbIni.Name = "tsbIni"
        Me.tsbIni.Size = New System.Drawing.Size(29, 24)
        Me.tsbIni.Text = "Save"
        Me.tsbIni.Visible = False
        '
        'TabMaterials
        '
        Me.TabMaterials.Controls.Add(Me.SplitContainer1)
        Me.TabMaterials.Controls.Add(Me.ToolStrip2)
        Me.TabMaterials.Location = New System.Drawing.Point(4, 29)
        Me.TabMaterials.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabMaterials.Name = "TabMaterials"
        Me.TabMaterials.Size = New System.Drawing.Size(939, 498)
        Me.TabMaterials.TabIndex = 3
        Me.TabMaterials.Text = "Materials"
        Me.TabMaterials.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 27)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbVoid)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbAssembly)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label4)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label3)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbEnvironment)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbCountries)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbEpd)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbMaterial)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SfDataGrid2)
        Me.SplitContainer1.Size = New System.Drawing.Size(939, 471)
        Me.SplitContainer1.SplitterDistance = 80
        Me.SplitContainer1.TabIndex = 3
        '
        'cbVoid
        '
        Me.cbVoid.Location = New System.Drawing.Point(625, 34)
        Me.cbVoid.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cbVoid.Name = "cbVoid"
        Me.cbVoid.ShowToolTip = True
        Me.cbVoid.Size = New System.Drawing.Size(16, 20)
        Me.cbVoid.Style.TokenStyle.CloseButtonBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cbVoid.TabIndex = 12
        Me.cbVoid.Visible = False
        '
        'cbAssembly
        '
        Me.cbAssembly.AutoSize = True
        Me.cbAssembly.Location = New System.Drawing.Point(625, 2)
        Me.cbAssembly.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cbAssembly.Name = "cbAssembly"
        Me.cbAssembly.Size = New System.Drawing.Size(94, 24)
        Me.cbAssembly.TabIndex = 11
        Me.cbAssembly.Text = "Assembly"
        Me.cbAssembly.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(400, 34)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 20)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Type"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(400, 2)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(60, 20)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Country"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 20)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Material"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 20)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Data source"
        '
        'cbEnvironment
        '
        Me.cbEnvironment.Location = New System.Drawing.Point(465, 34)
        Me.cbEnvironment.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cbEnvironment.Name = "cbEnvironment"
        Me.cbEnvironment.ShowToolTip = True
        Me.cbEnvironment.Size = New System.Drawing.Size(149, 25)
        Me.cbEnvironment.Style.TokenStyle.CloseButtonBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cbEnvironment.TabIndex = 5
        '
        'cbCountries
        '
        Me.cbCountries.Location = New System.Drawing.Point(465, 2)
        Me.cbCountries.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cbCountries.Name = "cbCountries"
        Me.cbCountries.ShowToolTip = True
        Me.cbCountries.Size = New System.Drawing.Size(149, 25)
        Me.cbCountries.Style.TokenStyle.CloseButtonBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cbCountries.TabIndex = 3
        '
        'cbEpd
        '
        Me.cbEpd.Location = New System.Drawing.Point(97, 2)
        Me.cbEpd.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cbEpd.MaxDropDownItems = 20
        Me.cbEpd.Name = "cbEpd"
        Me.cbEpd.ShowToolTip = True
        Me.cbEpd.Size = New System.Drawing.Size(298, 25)
        Me.cbEpd.Style.TokenStyle.CloseButtonBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cbEpd.TabIndex = 0
        '
        'cbMaterial
        '
        Me.cbMaterial.Location = New System.Drawing.Point(95, 34)
        Me.cbMaterial.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cbMaterial.Name = "cbMaterial"
        Me.cbMaterial.ShowToolTip = True
        Me.cbMaterial.Size = New System.Drawing.Size(300, 25)
        Me.cbMaterial.Style.TokenStyle.CloseButtonBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cbMaterial.TabIndex = 4
        '
        'ToolStrip2
        '
        Me.ToolStrip2.AutoSize = False
        Me.ToolStrip2.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbMaterials, Me.ToolStripSeparator5, Me.tsbDatabase, Me.ToolStripSeparator6, Me.tsbLCAProfile, Me.ToolStripSeparator3, Me.tsbMaterialsFind, Me.ToolStripSeparator15, Me.tsbIsolateMaterials, Me.ToolStripSeparator9, Me.tsbFilterResources, Me.ToolStripSeparator2, Me.tsbApplyFilter, Me.tsbClearFilters})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(939, 27)
        Me.ToolStrip2.TabIndex = 0
        Me.ToolStrip2.Text = "ToolStrip5"
        '
        'tsbMaterials
        '
        Me.tsbMaterials.Image = CType(resources.GetObject("tsbMaterials.Image"), System.Drawing.Image)
        Me.tsbMaterials.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMaterials.Name = "tsbMaterials"
        Me.tsbMaterials.Size = New System.Drawing.Size(147, 24)
        Me.tsbMaterials.Text = "Refresh materials"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 27)
        '
        'tsbDatabase
        '
        Me.tsbDatabase.Image = CType(resources.GetObject("tsbDatabase.Image"), System.Drawing.Image)
        Me.tsbDatabase.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDatabase.Name = "tsbDatabase"
        Me.tsbDatabase.Size = New System.Drawing.Size(147, 24)
        Me.tsbDatabase.Text = "Refresh database"
        Me.tsbDatabase.ToolTipText = "Refresh database in background"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 27)
        '
        'tsbLCAProfile
        '
        Me.tsbLCAProfile.Image = CType(resources.GetObject("tsbLCAProfile.Image"), System.Drawing.Image)
        Me.tsbLCAProfile.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbLCAProfile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLCAProfile.Name = "tsbLCAProfile"
        Me.tsbLCAProfile.RightToLeftAutoMirrorImage = True
        Me.tsbLCAProfile.Size = New System.Drawing.Size(101, 24)
        Me.tsbLCAProfile.Text = "LCA Profile"
        Me.tsbLCAProfile.ToolTipText = "LCA Profile"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 27)
        '
        'tsbMaterialsFind
        '
        Me.tsbMaterialsFind.Image = CType(resources.GetObject("tsbMaterialsFind.Image"), System.Drawing.Image)
        Me.tsbMaterialsFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMaterialsFind.Name = "tsbMaterialsFind"
        Me.tsbMaterialsFind.Size = New System.Drawing.Size(162, 24)
        Me.tsbMaterialsFind.Text = "Find matching rows"
        Me.tsbMaterialsFind.ToolTipText = "Find rows matching selected object"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(6, 27)
        '
        'tsbIsolateMaterials
        '
        Me.tsbIsolateMaterials.CheckOnClick = True
        Me.tsbIsolateMaterials.Image = CType(resources.GetObject("tsbIsolateMaterials.Image"), System.Drawing.Image)
        Me.tsbIsolateMaterials.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbIsolateMaterials.Name = "tsbIsolateMaterials"
        Me.tsbIsolateMaterials.Size = New System.Drawing.Size(142, 24)
        Me.tsbIsolateMaterials.Text = "Isolate materials"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 27)
        '
        'tsbFilterResources
        '
        Me.tsbFilterResources.Image = CType(resources.GetObject("tsbFilterResources.Image"), System.Drawing.Image)
        Me.tsbFilterResources.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbFilterResources.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFilterResources.Name = "tsbFilterResources"
        Me.tsbFilterResources.Size = New System.Drawing.Size(76, 24)
        Me.tsbFilterResources.Text = "Filters"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'tsbApplyFilter
        '
        Me.tsbApplyFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbApplyFilter.Image = CType(resources.GetObject("tsbApplyFilter.Image"), System.Drawing.Image)
        Me.tsbApplyFilter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbApplyFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbApplyFilter.Name = "tsbApplyFilter"
        Me.tsbApplyFilter.Size = New System.Drawing.Size(29, 24)
        Me.tsbApplyFilter.Text = "Apply resource filter"
        Me.tsbApplyFilter.Visible = False
        '
        'tsbClearFilters
        '
        Me.tsbClearFilters.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbClearFilters.Image = CType(resources.GetObject("tsbClearFilters.Image"), System.Drawing.Image)
        Me.tsbClearFilters.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbClearFilters.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbClearFilters.Name = "tsbClearFilters"
        Me.tsbClearFilters.Size = New System.Drawing.Size(29, 24)
        Me.tsbClearFilters.Text = "Clear Filters"
        Me.tsbClearFilters.Visible = False
        '
        'TabResults
        '
        Me.TabResults.Controls.Add(Me.SfDataGrid3)
        Me.TabResults.Controls.Add(Me.ToolStrip3)
        Me.TabResults.Location = New System.Drawing.Point(4, 29)
        Me.TabResults.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabResults.Name = "TabResults"
        Me.TabResults.Size = New System.Drawing.Size(939, 498)
        Me.TabResults.TabIndex = 7
        Me.TabResults.Text = "Results"
        Me.TabResults.UseVisualStyleBackColor = True
        '
        'SfDataGrid3
        '
        Me.SfDataGrid3.AccessibleName = "Table"
        Me.SfDataGrid3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SfDataGrid3.Location = New System.Drawing.Point(0, 31)
        Me.SfDataGrid3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SfDataGrid3.Name = "SfDataGrid3"
        Me.SfDataGrid3.PreviewRowHeight = 35
        Me.SfDataGrid3.Size = New System.Drawing.Size(939, 467)
        Me.SfDataGrid3.Style.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SfDataGrid3.TabIndex = 1
        Me.SfDataGrid3.Text = "SfDataGrid3"
        '
        'ToolStrip3
        '
        Me.ToolStrip3.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbResults, Me.ToolStripSeparator8, Me.tsbLCAProfileResults, Me.ToolStripSeparator14, Me.tsbResultsFind, Me.ToolStripSeparator12, Me.tsbIsolate, Me.ToolStripSeparator10, Me.tsbImpact, Me.tsbIntensity, Me.ToolStripSeparator13})
        Me.ToolStrip3.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(939, 31)
        Me.ToolStrip3.TabIndex = 0
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'tsbResults
        '
        Me.tsbResults.Image = CType(resources.GetObject("tsbResults.Image"), System.Drawing.Image)
        Me.tsbResults.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbResults.Name = "tsbResults"
        Me.tsbResults.Size = New System.Drawing.Size(82, 28)
        Me.tsbResults.Text = "Refresh"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 31)
        '
        'tsbLCAProfileResults
        '
        Me.tsbLCAProfileResults.Image = CType(resources.GetObject("tsbLCAProfileResults.Image"), System.Drawing.Image)
        Me.tsbLCAProfileResults.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbLCAProfileResults.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLCAProfileResults.Name = "tsbLCAProfileResults"
        Me.tsbLCAProfileResults.Size = New System.Drawing.Size(101, 28)
        Me.tsbLCAProfileResults.Text = "LCA Profile"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(6, 31)
        '
        'tsbResultsFind
        '
        Me.tsbResultsFind.Image = CType(resources.GetObject("tsbResultsFind.Image"), System.Drawing.Image)
        Me.tsbResultsFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbResultsFind.Name = "tsbResultsFind"
        Me.tsbResultsFind.Size = New System.Drawing.Size(162, 28)
        Me.tsbResultsFind.Text = "Find matching rows"
        Me.tsbResultsFind.ToolTipText = "Find row matching selected object"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(6, 31)
        '
        'tsbIsolate
        '
        Me.tsbIsolate.CheckOnClick = True
        Me.tsbIsolate.Image = CType(resources.GetObject("tsbIsolate.Image"), System.Drawing.Image)
        Me.tsbIsolate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbIsolate.Name = "tsbIsolate"
        Me.tsbIsolate.Size = New System.Drawing.Size(142, 28)
        Me.tsbIsolate.Text = "Isolate materials"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 31)
        '
        'tsbImpact
        '
        Me.tsbImpact.CheckOnClick = True
        Me.tsbImpact.Image = CType(resources.GetObject("tsbImpact.Image"), System.Drawing.Image)
        Me.tsbImpact.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbImpact.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbImpact.Name = "tsbImpact"
        Me.tsbImpact.Size = New System.Drawing.Size(137, 28)
        Me.tsbImpact.Text = "Impact quintile"
        Me.tsbImpact.ToolTipText = "Composite objects (that contain multiple materials) get coloured based on the las" &
    "t material layer that is coloured. The colour applied can therefore change based" &
    " on how many materials are selected."""
        '
        'tsbIntensity
        '
        Me.tsbIntensity.CheckOnClick = True
        Me.tsbIntensity.Image = CType(resources.GetObject("tsbIntensity.Image"), System.Drawing.Image)
        Me.tsbIntensity.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbIntensity.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbIntensity.Name = "tsbIntensity"
        Me.tsbIntensity.Size = New System.Drawing.Size(146, 28)
        Me.tsbIntensity.Text = "Intensity quintile"
        Me.tsbIntensity.ToolTipText = "Composite objects (that contain multiple materials) get coloured based on the las" &
    "t material layer that is coloured. The colour applied can therefore change based" &
    " on how many materials are selected."
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(6, 31)
        '
        'TabGraphics
        '
        Me.TabGraphics.Controls.Add(Me.Graphics)
        Me.TabGraphics.Controls.Add(Me.ToolStrip6)
        Me.TabGraphics.Location = New System.Drawing.Point(4, 29)
        Me.TabGraphics.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabGraphics.Name = "TabGraphics"
        Me.TabGraphics.Size = New System.Drawing.Size(939, 498)
        Me.TabGraphics.TabIndex = 8
        Me.TabGraphics.Text = "Graphics"
        Me.TabGraphics.UseVisualStyleBackColor = True
        '
        'Graphics
        '
        Me.Graphics.BackInterior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Transparent)
        Me.Graphics.ChartArea.BackInterior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Transparent)
        Me.Graphics.ChartArea.CursorLocation = New System.Drawing.Point(0, 0)
        Me.Graphics.ChartArea.CursorReDraw = False
        Me.Graphics.ChartInterior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(CType(CType(209, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(235, Byte), Integer)))
        Me.Graphics.CustomPalette = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(164, Byte), Integer), CType(CType(51, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(136, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(187, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(31, Byte), Integer), CType(CType(96, Byte), Integer), CType(CType(48, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(207, Byte), Integer), CType(CType(83, Byte), Integer), CType(CType(54, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(106, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(138, Byte), Integer), CType(CType(107, Byte), Integer), CType(CType(66, Byte), Integer))}
        Me.Graphics.DataSourceName = "[none]"
        Me.Graphics.DataSourceType = "ElvoVio.ResultCollection"
        Me.Graphics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Graphics.IsWindowLess = False
        Me.Graphics.Legend.Location = New System.Drawing.Point(816, 81)
        Me.Graphics.Legend.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Graphics.Legend.Visible = False
        Me.Graphics.Localize = Nothing
        Me.Graphics.Location = New System.Drawing.Point(0, 25)
        Me.Graphics.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Graphics.Name = "Graphics"
        Me.Graphics.PrimaryXAxis.DrawGrid = False
        Me.Graphics.PrimaryXAxis.LabelRotate = True
        Me.Graphics.PrimaryXAxis.LabelRotateAngle = 30
        Me.Graphics.PrimaryXAxis.LogLabelsDisplayMode = Syncfusion.Windows.Forms.Chart.LogLabelsDisplayMode.Default
        Me.Graphics.PrimaryXAxis.Margin = True
        Me.Graphics.PrimaryXAxis.TitleColor = System.Drawing.SystemColors.ControlText
        Me.Graphics.PrimaryYAxis.ForceZero = True
        Me.Graphics.PrimaryYAxis.LogLabelsDisplayMode = Syncfusion.Windows.Forms.Chart.LogLabelsDisplayMode.Default
        Me.Graphics.PrimaryYAxis.Margin = True
        Me.Graphics.PrimaryYAxis.TitleColor = System.Drawing.SystemColors.ControlText
        ChartSeries1.FancyToolTip.ResizeInsideSymbol = True
        ChartSeries1.Name = "Default0"
        ChartSeries1.Resolution = 0R
        ChartSeries1.StackingGroup = "Default Group"
        ChartSeries1.Style.AltTagFormat = ""
        ChartSeries1.Style.DrawTextShape = False
        ChartSeries1.Style.Font.Facename = "Microsoft Sans Serif"
        ChartSeries1.Style.Font.Orientation = 30
        ChartSeries1.Style.TextOrientation = CType(1, Syncfusion.Windows.Forms.Chart.ChartTextOrientation)
        ChartLineInfo1.Alignment = System.Drawing.Drawing2D.PenAlignment.Center
        ChartLineInfo1.Color = System.Drawing.SystemColors.ControlText
        ChartLineInfo1.DashPattern = Nothing
        ChartLineInfo1.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
        ChartLineInfo1.Width = 1.0!
        ChartCustomShapeInfo1.Border = ChartLineInfo1
        ChartCustomShapeInfo1.Color = System.Drawing.SystemColors.HighlightText
        ChartCustomShapeInfo1.Type = CType(1, Syncfusion.Windows.Forms.Chart.ChartCustomShape)
        ChartSeries1.Style.TextShape = ChartCustomShapeInfo1
        ChartSeries1.Text = "Default0"
        ChartSeries2.FancyToolTip.ResizeInsideSymbol = True
        ChartSeries2.Name = "Default1"
        ChartSeries2.Resolution = 0R
        ChartSeries2.StackingGroup = "Default Group"
        ChartSeries2.Style.AltTagFormat = ""
        ChartSeries2.Style.DrawTextShape = False
        ChartSeries2.Style.Font.Facename = "Microsoft Sans Serif"
        ChartSeries2.Style.Font.Orientation = 30
        ChartSeries2.Style.TextOrientation = CType(1, Syncfusion.Windows.Forms.Chart.ChartTextOrientation)
        ChartCustomShapeInfo2.Border = ChartLineInfo1
        ChartCustomShapeInfo2.Color = System.Drawing.SystemColors.HighlightText
        ChartCustomShapeInfo2.Type = CType(1, Syncfusion.Windows.Forms.Chart.ChartCustomShape)
        ChartSeries2.Style.TextShape = ChartCustomShapeInfo2
        ChartSeries2.Text = "Default1"
        Me.Graphics.Series.Add(ChartSeries1)
        Me.Graphics.Series.Add(ChartSeries2)
        Me.Graphics.Size = New System.Drawing.Size(939, 473)
        Me.Graphics.TabIndex = 1
        Me.Graphics.Text = "Embodied carbon tons CO₂e"
        Me.Graphics.Title.Name = "Default"
        Me.Graphics.Titles.Add(Me.Graphics.Title)
        Me.Graphics.VisualTheme = ""
        '
        'ToolStrip6
        '
        Me.ToolStrip6.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip6.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbPopulateChart})
        Me.ToolStrip6.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip6.Name = "ToolStrip6"
        Me.ToolStrip6.Size = New System.Drawing.Size(939, 25)
        Me.ToolStrip6.TabIndex = 0
        Me.ToolStrip6.Text = "ToolStrip6"
        '
        'tsbPopulateChart
        '
        Me.tsbPopulateChart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPopulateChart.Image = CType(resources.GetObject("tsbPopulateChart.Image"), System.Drawing.Image)
        Me.tsbPopulateChart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPopulateChart.Name = "tsbPopulateChart"
        Me.tsbPopulateChart.Size = New System.Drawing.Size(29, 24)
        Me.tsbPopulateChart.Text = "Populate Chart"
        Me.tsbPopulateChart.Visible = False
        '
        'TabLogin
        '
        Me.TabLogin.Controls.Add(Me.PropertyGridLogin)
        Me.TabLogin.Controls.Add(Me.ToolStrip5)
        Me.TabLogin.Location = New System.Drawing.Point(4, 29)
        Me.TabLogin.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabLogin.Name = "TabLogin"
        Me.TabLogin.Size = New System.Drawing.Size(939, 498)
        Me.TabLogin.TabIndex = 4
        Me.TabLogin.Text = "Login"
        Me.TabLogin.UseVisualStyleBackColor = True
        '
        'PropertyGridLogin
        '
        Me.PropertyGridLogin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGridLogin.Location = New System.Drawing.Point(0, 31)
        Me.PropertyGridLogin.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PropertyGridLogin.Name = "PropertyGridLogin"
        Me.PropertyGridLogin.Size = New System.Drawing.Size(939, 467)
        Me.PropertyGridLogin.TabIndex = 2
        Me.PropertyGridLogin.ToolbarVisible = False
        '
        'ToolStrip5
        '
        Me.ToolStrip5.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip5.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbLogin, Me.ToolStripSeparator4, Me.tslLogged})
        Me.ToolStrip5.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip5.Name = "ToolStrip5"
        Me.ToolStrip5.Size = New System.Drawing.Size(939, 31)
        Me.ToolStrip5.TabIndex = 1
        Me.ToolStrip5.Text = "ToolStrip5"
        '
        'tsbLogin
        '
        Me.tsbLogin.Image = CType(resources.GetObject("tsbLogin.Image"), System.Drawing.Image)
        Me.tsbLogin.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbLogin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLogin.Name = "tsbLogin"
        Me.tsbLogin.Size = New System.Drawing.Size(74, 28)
        Me.tsbLogin.Text = "Login"
        Me.tsbLogin.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 31)
        '
        'tslLogged
        '
        Me.tslLogged.Name = "tslLogged"
        Me.tslLogged.Size = New System.Drawing.Size(13, 28)
        Me.tslLogged.Text = " "
        '
        'TabProject
        '
        Me.TabProject.Controls.Add(Me.PropertyGridProject)
        Me.TabProject.Location = New System.Drawing.Point(4, 29)
        Me.TabProject.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabProject.Name = "TabProject"
        Me.TabProject.Size = New System.Drawing.Size(939, 498)
        Me.TabProject.TabIndex = 2
        Me.TabProject.Text = "Benchmark"
        Me.TabProject.UseVisualStyleBackColor = True
        '
        'PropertyGridProject
        '
        Me.PropertyGridProject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGridProject.Location = New System.Drawing.Point(0, 0)
        Me.PropertyGridProject.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PropertyGridProject.Name = "PropertyGridProject"
        Me.PropertyGridProject.Size = New System.Drawing.Size(939, 498)
        Me.PropertyGridProject.TabIndex = 0
        Me.PropertyGridProject.ToolbarVisible = False
        Me.PropertyGridProject.UseCompatibleTextRendering = True
        '
        'TabCache
        '
        Me.TabCache.Controls.Add(Me.SfDataGrid4)
        Me.TabCache.Controls.Add(Me.ToolStrip7)
        Me.TabCache.Location = New System.Drawing.Point(4, 29)
        Me.TabCache.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabCache.Name = "TabCache"
        Me.TabCache.Size = New System.Drawing.Size(939, 498)
        Me.TabCache.TabIndex = 9
        Me.TabCache.Text = "Cache"
        Me.TabCache.UseVisualStyleBackColor = True
        '
        'SfDataGrid4
        '
        Me.SfDataGrid4.AccessibleName = "Table"
        Me.SfDataGrid4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SfDataGrid4.Location = New System.Drawing.Point(0, 39)
        Me.SfDataGrid4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SfDataGrid4.Name = "SfDataGrid4"
        Me.SfDataGrid4.PreviewRowHeight = 35
        Me.SfDataGrid4.Size = New System.Drawing.Size(939, 459)
        Me.SfDataGrid4.Style.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SfDataGrid4.TabIndex = 3
        Me.SfDataGrid4.Text = "SfDataGrid1"
        '
        'ToolStrip7
        '
        Me.ToolStrip7.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip7.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbSerializeCache, Me.tsbDeserializeCache, Me.tsbResetCache, Me.ToolStripSeparator11, Me.tsbUpdateResults})
        Me.ToolStrip7.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip7.Name = "ToolStrip7"
        Me.ToolStrip7.Size = New System.Drawing.Size(939, 39)
        Me.ToolStrip7.TabIndex = 0
        Me.ToolStrip7.Text = "ToolStrip7"
        '
        'tsbSerializeCache
        '
        Me.tsbSerializeCache.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSerializeCache.Image = CType(resources.GetObject("tsbSerializeCache.Image"), System.Drawing.Image)
        Me.tsbSerializeCache.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSerializeCache.Name = "tsbSerializeCache"
        Me.tsbSerializeCache.Size = New System.Drawing.Size(29, 36)
        Me.tsbSerializeCache.ToolTipText = "Serialize cache"
        '
        'tsbDeserializeCache
        '
        Me.tsbDeserializeCache.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDeserializeCache.Image = CType(resources.GetObject("tsbDeserializeCache.Image"), System.Drawing.Image)
        Me.tsbDeserializeCache.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbDeserializeCache.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDeserializeCache.Name = "tsbDeserializeCache"
        Me.tsbDeserializeCache.Size = New System.Drawing.Size(36, 36)
        Me.tsbDeserializeCache.Text = "ToolStripButton1"
        Me.tsbDeserializeCache.ToolTipText = "Deserialize cache"
        '
        'tsbResetCache
        '
        Me.tsbResetCache.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbResetCache.Image = CType(resources.GetObject("tsbResetCache.Image"), System.Drawing.Image)
        Me.tsbResetCache.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbResetCache.Name = "tsbResetCache"
        Me.tsbResetCache.Size = New System.Drawing.Size(29, 36)
        Me.tsbResetCache.Text = "ToolStripButton1"
        Me.tsbResetCache.ToolTipText = "Reset cache"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 39)
        '
        'tsbUpdateResults
        '
        Me.tsbUpdateResults.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbUpdateResults.Image = CType(resources.GetObject("tsbUpdateResults.Image"), System.Drawing.Image)
        Me.tsbUpdateResults.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUpdateResults.Name = "tsbUpdateResults"
        Me.tsbUpdateResults.Size = New System.Drawing.Size(29, 36)
        Me.tsbUpdateResults.Text = "Update results"
        '
        'tsbModelScope
        '
        Me.tsbModelScope.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbModelScope.Image = CType(resources.GetObject("tsbModelScope.Image"), System.Drawing.Image)
        Me.tsbModelScope.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbModelScope.Name = "tsbModelScope"
        Me.tsbModelScope.Size = New System.Drawing.Size(29, 47)
        Me.tsbModelScope.Text = "Model scope"
        Me.tsbModelScope.Visible = False
        '
        'tsbRoundtrip
        '
        Me.tsbRoundtrip.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbRoundtrip.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRoundtrip.Image = CType(resources.GetObject("tsbRoundtrip.Image"), System.Drawing.Image)
        Me.tsbRoundtrip.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRoundtrip.Name = "tsbRoundtrip"
        Me.tsbRoundtrip.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tsbRoundtrip.Size = New System.Drawing.Size(29, 47)
        Me.tsbRoundtrip.Text = "Get Results"
        Me.tsbRoundtrip.Visible = False
        '
        'ToolStrip4
        '
        Me.ToolStrip4.AutoSize = False
        Me.ToolStrip4.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbModelScope, Me.tsbWriteAll, Me.tsbWriteExcel, Me.tsbRoundtrip, Me.tslTotal, Me.tsbBenchmark, Me.ToolStripSeparator1, Me.tsbCloud, Me.tsbHelp, Me.tsbRefresh, Me.tsbGetResults, Me.tslhandle})
        Me.ToolStrip4.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip4.Name = "ToolStrip4"
        Me.ToolStrip4.Size = New System.Drawing.Size(947, 50)
        Me.ToolStrip4.TabIndex = 4
        Me.ToolStrip4.Text = "ToolStrip4"
        '
        'tsbWriteAll
        '
        Me.tsbWriteAll.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbWriteAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbWriteAll.Image = CType(resources.GetObject("tsbWriteAll.Image"), System.Drawing.Image)
        Me.tsbWriteAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbWriteAll.Name = "tsbWriteAll"
        Me.tsbWriteAll.Size = New System.Drawing.Size(29, 47)
        Me.tsbWriteAll.Text = "tsbWriteAll"
        Me.tsbWriteAll.ToolTipText = "Write all"
        Me.tsbWriteAll.Visible = False
        '
        'tsbWriteExcel
        '
        Me.tsbWriteExcel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbWriteExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbWriteExcel.Image = CType(resources.GetObject("tsbWriteExcel.Image"), System.Drawing.Image)
        Me.tsbWriteExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbWriteExcel.Name = "tsbWriteExcel"
        Me.tsbWriteExcel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tsbWriteExcel.Size = New System.Drawing.Size(29, 47)
        Me.tsbWriteExcel.Text = "Read and write Excel"
        Me.tsbWriteExcel.Visible = False
        '
        'tslTotal
        '
        Me.tslTotal.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tslTotal.Name = "tslTotal"
        Me.tslTotal.Size = New System.Drawing.Size(88, 47)
        Me.tslTotal.Text = "kg CO₂e/m²"
        '
        'tsbBenchmark
        '
        Me.tsbBenchmark.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbBenchmark.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbBenchmark.Image = CType(resources.GetObject("tsbBenchmark.Image"), System.Drawing.Image)
        Me.tsbBenchmark.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbBenchmark.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbBenchmark.Name = "tsbBenchmark"
        Me.tsbBenchmark.Size = New System.Drawing.Size(36, 47)
        Me.tsbBenchmark.Text = "Benchmark"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 50)
        Me.ToolStripSeparator1.Visible = False
        '
        'tsbCloud
        '
        Me.tsbCloud.Image = CType(resources.GetObject("tsbCloud.Image"), System.Drawing.Image)
        Me.tsbCloud.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbCloud.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCloud.Name = "tsbCloud"
        Me.tsbCloud.Size = New System.Drawing.Size(129, 47)
        Me.tsbCloud.Text = "LCA in Cloud"
        Me.tsbCloud.ToolTipText = "Export quantities based on the last selected scope"
        '
        'tsbHelp
        '
        Me.tsbHelp.Image = My.Resources.Resources.help
        Me.tsbHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHelp.Name = "tsbHelp"
        Me.tsbHelp.Size = New System.Drawing.Size(77, 47)
        Me.tsbHelp.Text = "Help"
        '
        'tsbRefresh
        '
        Me.tsbRefresh.Image = CType(resources.GetObject("tsbRefresh.Image"), System.Drawing.Image)
        Me.tsbRefresh.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRefresh.Name = "tsbRefresh"
        Me.tsbRefresh.Size = New System.Drawing.Size(94, 47)
        Me.tsbRefresh.Text = "Refresh"
        '
        'tsbGetResults
        '
        Me.tsbGetResults.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbGetResults.Image = CType(resources.GetObject("tsbGetResults.Image"), System.Drawing.Image)
        Me.tsbGetResults.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbGetResults.Name = "tsbGetResults"
        Me.tsbGetResults.Size = New System.Drawing.Size(29, 47)
        Me.tsbGetResults.Text = "ToolStripButton1"
        Me.tsbGetResults.ToolTipText = "Get calculation result"
        '
        'tslhandle
        '
        Me.tslhandle.Name = "tslhandle"
        Me.tslhandle.Size = New System.Drawing.Size(54, 47)
        Me.tslhandle.Text = "handle"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "A.png")
        Me.ImageList1.Images.SetKeyName(1, "B.png")
        Me.ImageList1.Images.SetKeyName(2, "C.png")
        Me.ImageList1.Images.SetKeyName(3, "D.png")
        Me.ImageList1.Images.SetKeyName(4, "E.png")
        Me.ImageList1.Images.SetKeyName(5, "F.png")
        Me.ImageList1.Images.SetKeyName(6, "G.png")
        Me.ImageList1.Images.SetKeyName(7, "NA.png")
        Me.ImageList1.Images.SetKeyName(8, "largeQuick.png")
        Me.ImageList1.Images.SetKeyName(9, "largeQuestion.png")
        Me.ImageList1.Images.SetKeyName(10, "verylow.ico")
        Me.ImageList1.Images.SetKeyName(11, "low.ico")
        Me.ImageList1.Images.SetKeyName(12, "average.ico")
        Me.ImageList1.Images.SetKeyName(13, "high.ico")
        Me.ImageList1.Images.SetKeyName(14, "veryhigh.ico")
        Me.ImageList1.Images.SetKeyName(15, "Up.ico")
        Me.ImageList1.Images.SetKeyName(16, "Down.ico")
        Me.ImageList1.Images.SetKeyName(17, "generic.png")
        Me.ImageList1.Images.SetKeyName(18, "structure.png")
        Me.ImageList1.Images.SetKeyName(19, "warning.png")
        Me.ImageList1.Images.SetKeyName(20, "infosign.png")
        Me.ImageList1.Images.SetKeyName(21, "genericstructure.ico")
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "infosign.ico")
        Me.ImageList2.Images.SetKeyName(1, "generic.ico")
        Me.ImageList2.Images.SetKeyName(2, "structure.ico")
        Me.ImageList2.Images.SetKeyName(3, "warning.ico")
        Me.ImageList2.Images.SetKeyName(4, "search.ico")
        '
        'ucLCA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.ToolStrip4)
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "ucLCA"
        Me.Size = New System.Drawing.Size(947, 581)
        CType(Me.SfDataGrid2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl.ResumeLayout(False)
        Me.TabSettings.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabOptions.ResumeLayout(False)
        Me.TabRevit.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TabDefaults.ResumeLayout(False)
        Me.TabDefaults.PerformLayout()
        CType(Me.SfDataGrid5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip8.ResumeLayout(False)
        Me.ToolStrip8.PerformLayout()
        Me.TabModel.ResumeLayout(False)
        Me.TabCategories.ResumeLayout(False)
        Me.TabCategories.PerformLayout()
        CType(Me.SfDataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TabMaterials.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.cbVoid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbEnvironment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbCountries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbEpd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbMaterial, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.TabResults.ResumeLayout(False)
        Me.TabResults.PerformLayout()
        CType(Me.SfDataGrid3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.TabGraphics.ResumeLayout(False)
        Me.TabGraphics.PerformLayout()
        Me.ToolStrip6.ResumeLayout(False)
        Me.ToolStrip6.PerformLayout()
        Me.TabLogin.ResumeLayout(False)
        Me.TabLogin.PerformLayout()
        Me.ToolStrip5.ResumeLayout(False)
        Me.ToolStrip5.PerformLayout()
        Me.TabProject.ResumeLayout(False)
        Me.TabCache.ResumeLayout(False)
        Me.TabCache.PerformLayout()
        CType(Me.SfDataGrid4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip7.ResumeLayout(False)
        Me.ToolStrip7.PerformLayout()
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
