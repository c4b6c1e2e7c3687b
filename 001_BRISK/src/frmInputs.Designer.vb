Partial Class frmInputs
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Title1 As System.Windows.Forms.DataVisualization.Charting.Title = New System.Windows.Forms.DataVisualization.Charting.Title()
        Dim Title2 As System.Windows.Forms.DataVisualization.Charting.Title = New System.Windows.Forms.DataVisualization.Charting.Title()
        Dim ChartArea2 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend2 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Title3 As System.Windows.Forms.DataVisualization.Charting.Title = New System.Windows.Forms.DataVisualization.Charting.Title()
        Dim Title4 As System.Windows.Forms.DataVisualization.Charting.Title = New System.Windows.Forms.DataVisualization.Charting.Title()
        Dim Title5 As System.Windows.Forms.DataVisualization.Charting.Title = New System.Windows.Forms.DataVisualization.Charting.Title()
        Dim Title6 As System.Windows.Forms.DataVisualization.Charting.Title = New System.Windows.Forms.DataVisualization.Charting.Title()
        Dim ChartArea3 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend3 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Title7 As System.Windows.Forms.DataVisualization.Charting.Title = New System.Windows.Forms.DataVisualization.Charting.Title()
        Dim Title8 As System.Windows.Forms.DataVisualization.Charting.Title = New System.Windows.Forms.DataVisualization.Charting.Title()
        Dim Title9 As System.Windows.Forms.DataVisualization.Charting.Title = New System.Windows.Forms.DataVisualization.Charting.Title()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInputs))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenBaseModelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveBaseModelToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PopulateRoomObjectsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportFromDumpFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RateOfHeatReleaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpperLayerTemperatureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LowerLayerTemperatureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LayerHeightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FEDGasesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FEDThermalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VisibilityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FLEDActualToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NumberSprinklersActivatedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SprinklerResponseTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SmokeDetectorResponseTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FireGrowthCoefficientfittedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportOutputToCSVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SensitivityAnalysisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpperLayerTempToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseGraphsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RadialDistanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReliabilityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SuppressionProbabilityToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SprinklerCoolingCoefficientToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem21 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem22 = New System.Windows.Forms.ToolStripMenuItem()
        Me.LatentHeatOfGasificationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PowerLawDesignFireAlphaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PowerLawDesignFirePeakHRRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FLEDactualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SmokeDetectorsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RadialDistanceToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DistanceBelowCeilingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpticakDensityForAlarmToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CharacteristicLengthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReliabilityToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FansToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FlowRateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PressureLimitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SystemReliabilityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FanReliabilityToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RoomsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LengthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WidthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WallVentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpeningTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpeningDurationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem24 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem25 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem26 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem27 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem28 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem29 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem30 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem31 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoOfSprinklersOperatedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeEquivNHLCeilingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeEquivNHLWallToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeEquivNHLFloorToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeEquivVM2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem32 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem33 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem34 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem35 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem36 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem37 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem38 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem40 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem41 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem42 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem43 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem44 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem45 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem46 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem47 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReliabilityToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SuppressionProbabilityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SprinklerCoolingCoefficientToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem48 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem50 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem51 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FuelHeatOfCombustionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PowerLawToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PowerLawDesignFirePeakHRRToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ActualFLEDToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SmokeDetectorsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RadialDistanceToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DistanceBelowCeilingToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpticalDensityAtAlarmToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CharacteristicLengthToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReliabilityToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FansToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FlowRateToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PressureLimitToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartTimeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SystemReliabiityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FanReliabilityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RoomsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.LengthToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.WidthToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.WallVentsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpeningTimeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpeningDurationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem52 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem53 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem54 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem55 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem56 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem57 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem58 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem59 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem60 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoSprinklersActivatedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeEquivNHLCeilingToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeEquivNHLWallToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeEquivNHLFloorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeEquivVMToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem61 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem62 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem63 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem64 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem65 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem66 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem67 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem68 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoOfSprinklersActivatedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PercentileTimeSeriesPlotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RateOfHeatReleaseToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpperLayerTemperatureToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.LowerLayerTemperatureToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FEDGasesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SensitivityNewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SprinklersToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ItemsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseGraphToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtNumberIterations = New System.Windows.Forms.TextBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Chart1 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportDataToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Chart2 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.Chart3 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.txtOutputInterval = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDownRoom = New System.Windows.Forms.NumericUpDown()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.chkIgniteTargets = New System.Windows.Forms.CheckBox()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.StartToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.StopToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.txtSeed = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.tabcontrol = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkAutosaveXL = New System.Windows.Forms.CheckBox()
        Me.ChkAutosavePdf = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.rtb_log = New System.Windows.Forms.RichTextBox()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveLogTortfFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblSimTime = New System.Windows.Forms.Label()
        Me.txtSimTime = New System.Windows.Forms.TextBox()
        Me.chkSaveVentFlow = New System.Windows.Forms.CheckBox()
        Me.txtBaseName = New System.Windows.Forms.TextBox()
        Me.chkTerminateFlashover = New System.Windows.Forms.CheckBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtExcelInterval = New System.Windows.Forms.TextBox()
        Me.lblExcelInterval = New System.Windows.Forms.Label()
        Me.txtDisplayInterval = New System.Windows.Forms.TextBox()
        Me.lblDisplayInterval = New System.Windows.Forms.Label()
        Me.chkTerminateFuel = New System.Windows.Forms.CheckBox()
        Me.IterationUpDown = New System.Windows.Forms.NumericUpDown()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.NumericUpDown_Bins = New System.Windows.Forms.NumericUpDown()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PercentileUpDown = New System.Windows.Forms.NumericUpDown()
        Me.ToolStripContainer2 = New System.Windows.Forms.ToolStripContainer()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.NumericUpDownCounter = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.EvacTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.Chart2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Chart3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownRoom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.tabcontrol.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        CType(Me.IterationUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown_Bins, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        CType(Me.PercentileUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStripContainer2.ContentPanel.SuspendLayout()
        Me.ToolStripContainer2.SuspendLayout()
        CType(Me.NumericUpDownCounter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.AllowMerge = False
        Me.MenuStrip1.BackColor = System.Drawing.SystemColors.MenuBar
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.CloseGraphsToolStripMenuItem, Me.ToolStripMenuItem2, Me.SprinklersToolStripMenuItem2, Me.ItemsToolStripMenuItem, Me.CloseGraphToolStripMenuItem, Me.CloseToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(8, 6)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(545, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenBaseModelToolStripMenuItem, Me.SaveBaseModelToolStripMenuItem1, Me.PageToolStripMenuItem, Me.PrintPreviewToolStripMenuItem, Me.PrintToolStripMenuItem, Me.PopulateRoomObjectsToolStripMenuItem, Me.ExportOutputToolStripMenuItem, Me.ExportOutputToCSVToolStripMenuItem, Me.SensitivityAnalysisToolStripMenuItem})
        Me.FileToolStripMenuItem.Image = My.Resources.Resources.Company
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(178, 20)
        Me.FileToolStripMenuItem.Text = "Export Monte Carlo Results"
        '
        'OpenBaseModelToolStripMenuItem
        '
        Me.OpenBaseModelToolStripMenuItem.Name = "OpenBaseModelToolStripMenuItem"
        Me.OpenBaseModelToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.OpenBaseModelToolStripMenuItem.Text = "Open Base Model"
        Me.OpenBaseModelToolStripMenuItem.Visible = False
        '
        'SaveBaseModelToolStripMenuItem1
        '
        Me.SaveBaseModelToolStripMenuItem1.Name = "SaveBaseModelToolStripMenuItem1"
        Me.SaveBaseModelToolStripMenuItem1.Size = New System.Drawing.Size(199, 22)
        Me.SaveBaseModelToolStripMenuItem1.Text = "Save Base Model"
        Me.SaveBaseModelToolStripMenuItem1.Visible = False
        '
        'PageToolStripMenuItem
        '
        Me.PageToolStripMenuItem.Name = "PageToolStripMenuItem"
        Me.PageToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.PageToolStripMenuItem.Text = "Page Setup"
        Me.PageToolStripMenuItem.Visible = False
        '
        'PrintPreviewToolStripMenuItem
        '
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.PrintPreviewToolStripMenuItem.Text = "Print Preview"
        Me.PrintPreviewToolStripMenuItem.Visible = False
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.PrintToolStripMenuItem.Text = "Print"
        Me.PrintToolStripMenuItem.Visible = False
        '
        'PopulateRoomObjectsToolStripMenuItem
        '
        Me.PopulateRoomObjectsToolStripMenuItem.Name = "PopulateRoomObjectsToolStripMenuItem"
        Me.PopulateRoomObjectsToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.PopulateRoomObjectsToolStripMenuItem.Text = "Populate Room Objects"
        Me.PopulateRoomObjectsToolStripMenuItem.Visible = False
        '
        'ExportOutputToolStripMenuItem
        '
        Me.ExportOutputToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportFromDumpFileToolStripMenuItem, Me.RateOfHeatReleaseToolStripMenuItem, Me.UpperLayerTemperatureToolStripMenuItem, Me.LowerLayerTemperatureToolStripMenuItem, Me.LayerHeightToolStripMenuItem, Me.FEDGasesToolStripMenuItem, Me.FEDThermalToolStripMenuItem, Me.VisibilityToolStripMenuItem, Me.FLEDActualToolStripMenuItem1, Me.NumberSprinklersActivatedToolStripMenuItem, Me.SprinklerResponseTimeToolStripMenuItem, Me.SmokeDetectorResponseTimeToolStripMenuItem, Me.FireGrowthCoefficientfittedToolStripMenuItem})
        Me.ExportOutputToolStripMenuItem.Name = "ExportOutputToolStripMenuItem"
        Me.ExportOutputToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.ExportOutputToolStripMenuItem.Text = "Export Output to Excel"
        '
        'ExportFromDumpFileToolStripMenuItem
        '
        Me.ExportFromDumpFileToolStripMenuItem.Name = "ExportFromDumpFileToolStripMenuItem"
        Me.ExportFromDumpFileToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.ExportFromDumpFileToolStripMenuItem.Text = "Export All (from dump.dat file)"
        '
        'RateOfHeatReleaseToolStripMenuItem
        '
        Me.RateOfHeatReleaseToolStripMenuItem.Name = "RateOfHeatReleaseToolStripMenuItem"
        Me.RateOfHeatReleaseToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.RateOfHeatReleaseToolStripMenuItem.Text = "Rate of Heat Release"
        '
        'UpperLayerTemperatureToolStripMenuItem
        '
        Me.UpperLayerTemperatureToolStripMenuItem.Name = "UpperLayerTemperatureToolStripMenuItem"
        Me.UpperLayerTemperatureToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.UpperLayerTemperatureToolStripMenuItem.Text = "Upper Layer Temperature"
        '
        'LowerLayerTemperatureToolStripMenuItem
        '
        Me.LowerLayerTemperatureToolStripMenuItem.Name = "LowerLayerTemperatureToolStripMenuItem"
        Me.LowerLayerTemperatureToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.LowerLayerTemperatureToolStripMenuItem.Text = "Lower Layer Temperature"
        '
        'LayerHeightToolStripMenuItem
        '
        Me.LayerHeightToolStripMenuItem.Name = "LayerHeightToolStripMenuItem"
        Me.LayerHeightToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.LayerHeightToolStripMenuItem.Text = "Layer Height"
        '
        'FEDGasesToolStripMenuItem
        '
        Me.FEDGasesToolStripMenuItem.Name = "FEDGasesToolStripMenuItem"
        Me.FEDGasesToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.FEDGasesToolStripMenuItem.Text = "FED gases"
        '
        'FEDThermalToolStripMenuItem
        '
        Me.FEDThermalToolStripMenuItem.Name = "FEDThermalToolStripMenuItem"
        Me.FEDThermalToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.FEDThermalToolStripMenuItem.Text = "FED thermal"
        '
        'VisibilityToolStripMenuItem
        '
        Me.VisibilityToolStripMenuItem.Name = "VisibilityToolStripMenuItem"
        Me.VisibilityToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.VisibilityToolStripMenuItem.Text = "Visibility"
        '
        'FLEDActualToolStripMenuItem1
        '
        Me.FLEDActualToolStripMenuItem1.Name = "FLEDActualToolStripMenuItem1"
        Me.FLEDActualToolStripMenuItem1.Size = New System.Drawing.Size(240, 22)
        Me.FLEDActualToolStripMenuItem1.Text = "FLED (Actual)"
        '
        'NumberSprinklersActivatedToolStripMenuItem
        '
        Me.NumberSprinklersActivatedToolStripMenuItem.Name = "NumberSprinklersActivatedToolStripMenuItem"
        Me.NumberSprinklersActivatedToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.NumberSprinklersActivatedToolStripMenuItem.Text = "Number Sprinklers Activated"
        '
        'SprinklerResponseTimeToolStripMenuItem
        '
        Me.SprinklerResponseTimeToolStripMenuItem.Name = "SprinklerResponseTimeToolStripMenuItem"
        Me.SprinklerResponseTimeToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.SprinklerResponseTimeToolStripMenuItem.Text = "Sprinkler Response Time"
        '
        'SmokeDetectorResponseTimeToolStripMenuItem
        '
        Me.SmokeDetectorResponseTimeToolStripMenuItem.Name = "SmokeDetectorResponseTimeToolStripMenuItem"
        Me.SmokeDetectorResponseTimeToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.SmokeDetectorResponseTimeToolStripMenuItem.Text = "Smoke Detector Response Time"
        '
        'FireGrowthCoefficientfittedToolStripMenuItem
        '
        Me.FireGrowthCoefficientfittedToolStripMenuItem.Name = "FireGrowthCoefficientfittedToolStripMenuItem"
        Me.FireGrowthCoefficientfittedToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.FireGrowthCoefficientfittedToolStripMenuItem.Text = "Miscellaneous Outputs"
        '
        'ExportOutputToCSVToolStripMenuItem
        '
        Me.ExportOutputToCSVToolStripMenuItem.Name = "ExportOutputToCSVToolStripMenuItem"
        Me.ExportOutputToCSVToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.ExportOutputToCSVToolStripMenuItem.Text = "Export Output to CSV"
        Me.ExportOutputToCSVToolStripMenuItem.Visible = False
        '
        'SensitivityAnalysisToolStripMenuItem
        '
        Me.SensitivityAnalysisToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UpperLayerTempToolStripMenuItem})
        Me.SensitivityAnalysisToolStripMenuItem.Name = "SensitivityAnalysisToolStripMenuItem"
        Me.SensitivityAnalysisToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.SensitivityAnalysisToolStripMenuItem.Text = "Sensitivity Analysis"
        Me.SensitivityAnalysisToolStripMenuItem.Visible = False
        '
        'UpperLayerTempToolStripMenuItem
        '
        Me.UpperLayerTempToolStripMenuItem.Name = "UpperLayerTempToolStripMenuItem"
        Me.UpperLayerTempToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.UpperLayerTempToolStripMenuItem.Text = "Upper Layer Temp"
        '
        'CloseGraphsToolStripMenuItem
        '
        Me.CloseGraphsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripMenuItem32, Me.ToolStripMenuItem61, Me.PercentileTimeSeriesPlotToolStripMenuItem, Me.SensitivityNewToolStripMenuItem})
        Me.CloseGraphsToolStripMenuItem.Image = My.Resources.Resources.pic11
        Me.CloseGraphsToolStripMenuItem.Name = "CloseGraphsToolStripMenuItem"
        Me.CloseGraphsToolStripMenuItem.Size = New System.Drawing.Size(150, 20)
        Me.CloseGraphsToolStripMenuItem.Text = "Monte Carlo Graphics"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem4, Me.ToolStripMenuItem23})
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem3.Text = "Histograms"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripMenuItem8, Me.ToolStripMenuItem12, Me.ToolStripMenuItem19, Me.FLEDactualToolStripMenuItem, Me.SmokeDetectorsToolStripMenuItem, Me.FansToolStripMenuItem, Me.RoomsToolStripMenuItem, Me.WallVentsToolStripMenuItem})
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(117, 22)
        Me.ToolStripMenuItem4.Text = "Inputs"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem5.Text = "Interior Temp"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem6.Text = "Exterior Temp"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem7.Text = "Relative Humidity"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem9, Me.ToolStripMenuItem11})
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem8.Text = "Post-flashover"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(182, 22)
        Me.ToolStripMenuItem9.Text = "FLED"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(182, 22)
        Me.ToolStripMenuItem11.Text = "Heat of Combustion"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RadialDistanceToolStripMenuItem, Me.ToolStripMenuItem14, Me.ToolStripMenuItem15, Me.ToolStripMenuItem16, Me.ToolStripMenuItem17, Me.ToolStripMenuItem18, Me.ReliabilityToolStripMenuItem, Me.SuppressionProbabilityToolStripMenuItem1, Me.SprinklerCoolingCoefficientToolStripMenuItem})
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem12.Text = "Sprinklers"
        '
        'RadialDistanceToolStripMenuItem
        '
        Me.RadialDistanceToolStripMenuItem.Name = "RadialDistanceToolStripMenuItem"
        Me.RadialDistanceToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.RadialDistanceToolStripMenuItem.Text = "Radial Distance"
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        Me.ToolStripMenuItem14.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem14.Text = "Response Time Index"
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        Me.ToolStripMenuItem15.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem15.Text = "C-Factor"
        '
        'ToolStripMenuItem16
        '
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        Me.ToolStripMenuItem16.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem16.Text = "Activation Temperature"
        '
        'ToolStripMenuItem17
        '
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        Me.ToolStripMenuItem17.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem17.Text = "Distance Below Ceiling"
        '
        'ToolStripMenuItem18
        '
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        Me.ToolStripMenuItem18.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem18.Text = "Water Spray Density"
        '
        'ReliabilityToolStripMenuItem
        '
        Me.ReliabilityToolStripMenuItem.Name = "ReliabilityToolStripMenuItem"
        Me.ReliabilityToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.ReliabilityToolStripMenuItem.Text = "Reliability"
        '
        'SuppressionProbabilityToolStripMenuItem1
        '
        Me.SuppressionProbabilityToolStripMenuItem1.Name = "SuppressionProbabilityToolStripMenuItem1"
        Me.SuppressionProbabilityToolStripMenuItem1.Size = New System.Drawing.Size(226, 22)
        Me.SuppressionProbabilityToolStripMenuItem1.Text = "Suppression Probability"
        '
        'SprinklerCoolingCoefficientToolStripMenuItem
        '
        Me.SprinklerCoolingCoefficientToolStripMenuItem.Name = "SprinklerCoolingCoefficientToolStripMenuItem"
        Me.SprinklerCoolingCoefficientToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.SprinklerCoolingCoefficientToolStripMenuItem.Text = "Sprinkler Cooling Coefficient"
        '
        'ToolStripMenuItem19
        '
        Me.ToolStripMenuItem19.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem21, Me.ToolStripMenuItem22, Me.LatentHeatOfGasificationToolStripMenuItem, Me.PowerLawDesignFireAlphaToolStripMenuItem, Me.PowerLawDesignFirePeakHRRToolStripMenuItem})
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        Me.ToolStripMenuItem19.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem19.Text = "Fire"
        '
        'ToolStripMenuItem21
        '
        Me.ToolStripMenuItem21.Name = "ToolStripMenuItem21"
        Me.ToolStripMenuItem21.Size = New System.Drawing.Size(254, 22)
        Me.ToolStripMenuItem21.Text = "Preflashover Soot Yield (global)"
        '
        'ToolStripMenuItem22
        '
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        Me.ToolStripMenuItem22.Size = New System.Drawing.Size(254, 22)
        Me.ToolStripMenuItem22.Text = "Preflashover CO Yield (global)"
        '
        'LatentHeatOfGasificationToolStripMenuItem
        '
        Me.LatentHeatOfGasificationToolStripMenuItem.Name = "LatentHeatOfGasificationToolStripMenuItem"
        Me.LatentHeatOfGasificationToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.LatentHeatOfGasificationToolStripMenuItem.Text = "Fuel Heat of Gasification"
        Me.LatentHeatOfGasificationToolStripMenuItem.Visible = False
        '
        'PowerLawDesignFireAlphaToolStripMenuItem
        '
        Me.PowerLawDesignFireAlphaToolStripMenuItem.Name = "PowerLawDesignFireAlphaToolStripMenuItem"
        Me.PowerLawDesignFireAlphaToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.PowerLawDesignFireAlphaToolStripMenuItem.Text = "Power Law Design Fire - Alpha"
        '
        'PowerLawDesignFirePeakHRRToolStripMenuItem
        '
        Me.PowerLawDesignFirePeakHRRToolStripMenuItem.Name = "PowerLawDesignFirePeakHRRToolStripMenuItem"
        Me.PowerLawDesignFirePeakHRRToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.PowerLawDesignFirePeakHRRToolStripMenuItem.Text = "Power Law Design Fire - Peak HRR"
        '
        'FLEDactualToolStripMenuItem
        '
        Me.FLEDactualToolStripMenuItem.Name = "FLEDactualToolStripMenuItem"
        Me.FLEDactualToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.FLEDactualToolStripMenuItem.Text = "FLED (actual)"
        '
        'SmokeDetectorsToolStripMenuItem
        '
        Me.SmokeDetectorsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RadialDistanceToolStripMenuItem1, Me.DistanceBelowCeilingToolStripMenuItem, Me.OpticakDensityForAlarmToolStripMenuItem, Me.CharacteristicLengthToolStripMenuItem, Me.ReliabilityToolStripMenuItem2})
        Me.SmokeDetectorsToolStripMenuItem.Name = "SmokeDetectorsToolStripMenuItem"
        Me.SmokeDetectorsToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.SmokeDetectorsToolStripMenuItem.Text = "Smoke Detectors"
        '
        'RadialDistanceToolStripMenuItem1
        '
        Me.RadialDistanceToolStripMenuItem1.Name = "RadialDistanceToolStripMenuItem1"
        Me.RadialDistanceToolStripMenuItem1.Size = New System.Drawing.Size(207, 22)
        Me.RadialDistanceToolStripMenuItem1.Text = "Radial Distance"
        '
        'DistanceBelowCeilingToolStripMenuItem
        '
        Me.DistanceBelowCeilingToolStripMenuItem.Name = "DistanceBelowCeilingToolStripMenuItem"
        Me.DistanceBelowCeilingToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.DistanceBelowCeilingToolStripMenuItem.Text = "Distance Below Ceiling"
        '
        'OpticakDensityForAlarmToolStripMenuItem
        '
        Me.OpticakDensityForAlarmToolStripMenuItem.Name = "OpticakDensityForAlarmToolStripMenuItem"
        Me.OpticakDensityForAlarmToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.OpticakDensityForAlarmToolStripMenuItem.Text = "Optical Density for Alarm"
        '
        'CharacteristicLengthToolStripMenuItem
        '
        Me.CharacteristicLengthToolStripMenuItem.Name = "CharacteristicLengthToolStripMenuItem"
        Me.CharacteristicLengthToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.CharacteristicLengthToolStripMenuItem.Text = "Characteristic Length"
        '
        'ReliabilityToolStripMenuItem2
        '
        Me.ReliabilityToolStripMenuItem2.Name = "ReliabilityToolStripMenuItem2"
        Me.ReliabilityToolStripMenuItem2.Size = New System.Drawing.Size(207, 22)
        Me.ReliabilityToolStripMenuItem2.Text = "Reliability"
        '
        'FansToolStripMenuItem
        '
        Me.FansToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FlowRateToolStripMenuItem, Me.StartTimeToolStripMenuItem, Me.PressureLimitToolStripMenuItem, Me.SystemReliabilityToolStripMenuItem, Me.FanReliabilityToolStripMenuItem1})
        Me.FansToolStripMenuItem.Name = "FansToolStripMenuItem"
        Me.FansToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.FansToolStripMenuItem.Text = "Fans"
        '
        'FlowRateToolStripMenuItem
        '
        Me.FlowRateToolStripMenuItem.Name = "FlowRateToolStripMenuItem"
        Me.FlowRateToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.FlowRateToolStripMenuItem.Text = "Flow Rate"
        '
        'StartTimeToolStripMenuItem
        '
        Me.StartTimeToolStripMenuItem.Name = "StartTimeToolStripMenuItem"
        Me.StartTimeToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.StartTimeToolStripMenuItem.Text = "Start Time"
        '
        'PressureLimitToolStripMenuItem
        '
        Me.PressureLimitToolStripMenuItem.Name = "PressureLimitToolStripMenuItem"
        Me.PressureLimitToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.PressureLimitToolStripMenuItem.Text = "Pressure Limit"
        '
        'SystemReliabilityToolStripMenuItem
        '
        Me.SystemReliabilityToolStripMenuItem.Name = "SystemReliabilityToolStripMenuItem"
        Me.SystemReliabilityToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.SystemReliabilityToolStripMenuItem.Text = "System Reliability"
        '
        'FanReliabilityToolStripMenuItem1
        '
        Me.FanReliabilityToolStripMenuItem1.Name = "FanReliabilityToolStripMenuItem1"
        Me.FanReliabilityToolStripMenuItem1.Size = New System.Drawing.Size(166, 22)
        Me.FanReliabilityToolStripMenuItem1.Text = "Fan Reliability"
        '
        'RoomsToolStripMenuItem
        '
        Me.RoomsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LengthToolStripMenuItem, Me.WidthToolStripMenuItem})
        Me.RoomsToolStripMenuItem.Name = "RoomsToolStripMenuItem"
        Me.RoomsToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.RoomsToolStripMenuItem.Text = "Rooms"
        '
        'LengthToolStripMenuItem
        '
        Me.LengthToolStripMenuItem.Name = "LengthToolStripMenuItem"
        Me.LengthToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.LengthToolStripMenuItem.Text = "Length"
        '
        'WidthToolStripMenuItem
        '
        Me.WidthToolStripMenuItem.Name = "WidthToolStripMenuItem"
        Me.WidthToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.WidthToolStripMenuItem.Text = "Width"
        '
        'WallVentsToolStripMenuItem
        '
        Me.WallVentsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpeningTimeToolStripMenuItem, Me.OpeningDurationToolStripMenuItem})
        Me.WallVentsToolStripMenuItem.Name = "WallVentsToolStripMenuItem"
        Me.WallVentsToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.WallVentsToolStripMenuItem.Text = "Wall Vents"
        '
        'OpeningTimeToolStripMenuItem
        '
        Me.OpeningTimeToolStripMenuItem.Name = "OpeningTimeToolStripMenuItem"
        Me.OpeningTimeToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.OpeningTimeToolStripMenuItem.Text = "Opening Time"
        '
        'OpeningDurationToolStripMenuItem
        '
        Me.OpeningDurationToolStripMenuItem.Name = "OpeningDurationToolStripMenuItem"
        Me.OpeningDurationToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.OpeningDurationToolStripMenuItem.Text = "Opening Duration"
        '
        'ToolStripMenuItem23
        '
        Me.ToolStripMenuItem23.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem24, Me.ToolStripMenuItem25, Me.ToolStripMenuItem26, Me.ToolStripMenuItem27, Me.ToolStripMenuItem28, Me.ToolStripMenuItem29, Me.ToolStripMenuItem30, Me.ToolStripMenuItem31, Me.NoOfSprinklersOperatedToolStripMenuItem, Me.TimeEquivNHLCeilingToolStripMenuItem, Me.TimeEquivNHLWallToolStripMenuItem1, Me.TimeEquivNHLFloorToolStripMenuItem1, Me.TimeEquivVM2ToolStripMenuItem})
        Me.ToolStripMenuItem23.Name = "ToolStripMenuItem23"
        Me.ToolStripMenuItem23.Size = New System.Drawing.Size(117, 22)
        Me.ToolStripMenuItem23.Text = "Outputs"
        '
        'ToolStripMenuItem24
        '
        Me.ToolStripMenuItem24.Name = "ToolStripMenuItem24"
        Me.ToolStripMenuItem24.Size = New System.Drawing.Size(213, 22)
        Me.ToolStripMenuItem24.Text = "Upper Layer Temperature"
        '
        'ToolStripMenuItem25
        '
        Me.ToolStripMenuItem25.Name = "ToolStripMenuItem25"
        Me.ToolStripMenuItem25.Size = New System.Drawing.Size(213, 22)
        Me.ToolStripMenuItem25.Text = "Lower Layer Temperature"
        '
        'ToolStripMenuItem26
        '
        Me.ToolStripMenuItem26.Name = "ToolStripMenuItem26"
        Me.ToolStripMenuItem26.Size = New System.Drawing.Size(213, 22)
        Me.ToolStripMenuItem26.Text = "Layer Height"
        '
        'ToolStripMenuItem27
        '
        Me.ToolStripMenuItem27.Name = "ToolStripMenuItem27"
        Me.ToolStripMenuItem27.Size = New System.Drawing.Size(213, 22)
        Me.ToolStripMenuItem27.Text = "FED gases"
        '
        'ToolStripMenuItem28
        '
        Me.ToolStripMenuItem28.Name = "ToolStripMenuItem28"
        Me.ToolStripMenuItem28.Size = New System.Drawing.Size(213, 22)
        Me.ToolStripMenuItem28.Text = "FED heat"
        '
        'ToolStripMenuItem29
        '
        Me.ToolStripMenuItem29.Name = "ToolStripMenuItem29"
        Me.ToolStripMenuItem29.Size = New System.Drawing.Size(213, 22)
        Me.ToolStripMenuItem29.Text = "Visibility"
        '
        'ToolStripMenuItem30
        '
        Me.ToolStripMenuItem30.Name = "ToolStripMenuItem30"
        Me.ToolStripMenuItem30.Size = New System.Drawing.Size(213, 22)
        Me.ToolStripMenuItem30.Text = "Rate of Heat Release"
        '
        'ToolStripMenuItem31
        '
        Me.ToolStripMenuItem31.Name = "ToolStripMenuItem31"
        Me.ToolStripMenuItem31.Size = New System.Drawing.Size(213, 22)
        Me.ToolStripMenuItem31.Text = "Sprinkler Activation Time"
        '
        'NoOfSprinklersOperatedToolStripMenuItem
        '
        Me.NoOfSprinklersOperatedToolStripMenuItem.Name = "NoOfSprinklersOperatedToolStripMenuItem"
        Me.NoOfSprinklersOperatedToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.NoOfSprinklersOperatedToolStripMenuItem.Text = "No. of Sprinklers Operated"
        '
        'TimeEquivNHLCeilingToolStripMenuItem
        '
        Me.TimeEquivNHLCeilingToolStripMenuItem.Name = "TimeEquivNHLCeilingToolStripMenuItem"
        Me.TimeEquivNHLCeilingToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.TimeEquivNHLCeilingToolStripMenuItem.Text = "Time Equiv (NHL ceiling)"
        '
        'TimeEquivNHLWallToolStripMenuItem1
        '
        Me.TimeEquivNHLWallToolStripMenuItem1.Name = "TimeEquivNHLWallToolStripMenuItem1"
        Me.TimeEquivNHLWallToolStripMenuItem1.Size = New System.Drawing.Size(213, 22)
        Me.TimeEquivNHLWallToolStripMenuItem1.Text = "Time Equiv (NHL wall)"
        '
        'TimeEquivNHLFloorToolStripMenuItem1
        '
        Me.TimeEquivNHLFloorToolStripMenuItem1.Name = "TimeEquivNHLFloorToolStripMenuItem1"
        Me.TimeEquivNHLFloorToolStripMenuItem1.Size = New System.Drawing.Size(213, 22)
        Me.TimeEquivNHLFloorToolStripMenuItem1.Text = "Time Equiv (NHL floor)"
        '
        'TimeEquivVM2ToolStripMenuItem
        '
        Me.TimeEquivVM2ToolStripMenuItem.Name = "TimeEquivVM2ToolStripMenuItem"
        Me.TimeEquivVM2ToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.TimeEquivVM2ToolStripMenuItem.Text = "Time Equiv (VM2)"
        '
        'ToolStripMenuItem32
        '
        Me.ToolStripMenuItem32.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem33, Me.ToolStripMenuItem52})
        Me.ToolStripMenuItem32.Name = "ToolStripMenuItem32"
        Me.ToolStripMenuItem32.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem32.Text = "Cumulative Density Plot"
        '
        'ToolStripMenuItem33
        '
        Me.ToolStripMenuItem33.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem34, Me.ToolStripMenuItem35, Me.ToolStripMenuItem36, Me.ToolStripMenuItem37, Me.ToolStripMenuItem41, Me.ToolStripMenuItem48, Me.ActualFLEDToolStripMenuItem, Me.SmokeDetectorsToolStripMenuItem1, Me.FansToolStripMenuItem1, Me.RoomsToolStripMenuItem1, Me.WallVentsToolStripMenuItem1})
        Me.ToolStripMenuItem33.Name = "ToolStripMenuItem33"
        Me.ToolStripMenuItem33.Size = New System.Drawing.Size(117, 22)
        Me.ToolStripMenuItem33.Text = "Inputs"
        Me.ToolStripMenuItem33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripMenuItem34
        '
        Me.ToolStripMenuItem34.Name = "ToolStripMenuItem34"
        Me.ToolStripMenuItem34.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem34.Text = "Interior Temp"
        '
        'ToolStripMenuItem35
        '
        Me.ToolStripMenuItem35.Name = "ToolStripMenuItem35"
        Me.ToolStripMenuItem35.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem35.Text = "Exterior Temp"
        '
        'ToolStripMenuItem36
        '
        Me.ToolStripMenuItem36.Name = "ToolStripMenuItem36"
        Me.ToolStripMenuItem36.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem36.Text = "Relative Humidity"
        '
        'ToolStripMenuItem37
        '
        Me.ToolStripMenuItem37.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem38, Me.ToolStripMenuItem40})
        Me.ToolStripMenuItem37.Name = "ToolStripMenuItem37"
        Me.ToolStripMenuItem37.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem37.Text = "Postflashover"
        '
        'ToolStripMenuItem38
        '
        Me.ToolStripMenuItem38.Name = "ToolStripMenuItem38"
        Me.ToolStripMenuItem38.Size = New System.Drawing.Size(182, 22)
        Me.ToolStripMenuItem38.Text = "FLED"
        '
        'ToolStripMenuItem40
        '
        Me.ToolStripMenuItem40.Name = "ToolStripMenuItem40"
        Me.ToolStripMenuItem40.Size = New System.Drawing.Size(182, 22)
        Me.ToolStripMenuItem40.Text = "Heat of Combustion"
        '
        'ToolStripMenuItem41
        '
        Me.ToolStripMenuItem41.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem42, Me.ToolStripMenuItem43, Me.ToolStripMenuItem44, Me.ToolStripMenuItem45, Me.ToolStripMenuItem46, Me.ToolStripMenuItem47, Me.ReliabilityToolStripMenuItem1, Me.SuppressionProbabilityToolStripMenuItem, Me.SprinklerCoolingCoefficientToolStripMenuItem1})
        Me.ToolStripMenuItem41.Name = "ToolStripMenuItem41"
        Me.ToolStripMenuItem41.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem41.Text = "Sprinklers"
        '
        'ToolStripMenuItem42
        '
        Me.ToolStripMenuItem42.Name = "ToolStripMenuItem42"
        Me.ToolStripMenuItem42.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem42.Text = "Radial Distance"
        '
        'ToolStripMenuItem43
        '
        Me.ToolStripMenuItem43.Name = "ToolStripMenuItem43"
        Me.ToolStripMenuItem43.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem43.Text = "Response Time Index"
        '
        'ToolStripMenuItem44
        '
        Me.ToolStripMenuItem44.Name = "ToolStripMenuItem44"
        Me.ToolStripMenuItem44.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem44.Text = "C-Factor"
        '
        'ToolStripMenuItem45
        '
        Me.ToolStripMenuItem45.Name = "ToolStripMenuItem45"
        Me.ToolStripMenuItem45.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem45.Text = "Activation Temperature"
        '
        'ToolStripMenuItem46
        '
        Me.ToolStripMenuItem46.Name = "ToolStripMenuItem46"
        Me.ToolStripMenuItem46.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem46.Text = "Distance Below Ceiling"
        '
        'ToolStripMenuItem47
        '
        Me.ToolStripMenuItem47.Name = "ToolStripMenuItem47"
        Me.ToolStripMenuItem47.Size = New System.Drawing.Size(226, 22)
        Me.ToolStripMenuItem47.Text = "Water Spray Density"
        '
        'ReliabilityToolStripMenuItem1
        '
        Me.ReliabilityToolStripMenuItem1.Name = "ReliabilityToolStripMenuItem1"
        Me.ReliabilityToolStripMenuItem1.Size = New System.Drawing.Size(226, 22)
        Me.ReliabilityToolStripMenuItem1.Text = "Reliability"
        '
        'SuppressionProbabilityToolStripMenuItem
        '
        Me.SuppressionProbabilityToolStripMenuItem.Name = "SuppressionProbabilityToolStripMenuItem"
        Me.SuppressionProbabilityToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.SuppressionProbabilityToolStripMenuItem.Text = "Suppression Probability"
        '
        'SprinklerCoolingCoefficientToolStripMenuItem1
        '
        Me.SprinklerCoolingCoefficientToolStripMenuItem1.Name = "SprinklerCoolingCoefficientToolStripMenuItem1"
        Me.SprinklerCoolingCoefficientToolStripMenuItem1.Size = New System.Drawing.Size(226, 22)
        Me.SprinklerCoolingCoefficientToolStripMenuItem1.Text = "Sprinkler Cooling Coefficient"
        '
        'ToolStripMenuItem48
        '
        Me.ToolStripMenuItem48.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem50, Me.ToolStripMenuItem51, Me.FuelHeatOfCombustionToolStripMenuItem, Me.PowerLawToolStripMenuItem, Me.PowerLawDesignFirePeakHRRToolStripMenuItem1})
        Me.ToolStripMenuItem48.Name = "ToolStripMenuItem48"
        Me.ToolStripMenuItem48.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem48.Text = "Fire"
        '
        'ToolStripMenuItem50
        '
        Me.ToolStripMenuItem50.Name = "ToolStripMenuItem50"
        Me.ToolStripMenuItem50.Size = New System.Drawing.Size(254, 22)
        Me.ToolStripMenuItem50.Text = "Preflashover Soot Yield"
        '
        'ToolStripMenuItem51
        '
        Me.ToolStripMenuItem51.Name = "ToolStripMenuItem51"
        Me.ToolStripMenuItem51.Size = New System.Drawing.Size(254, 22)
        Me.ToolStripMenuItem51.Text = "Preflashover CO Yield"
        '
        'FuelHeatOfCombustionToolStripMenuItem
        '
        Me.FuelHeatOfCombustionToolStripMenuItem.Name = "FuelHeatOfCombustionToolStripMenuItem"
        Me.FuelHeatOfCombustionToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.FuelHeatOfCombustionToolStripMenuItem.Text = "Fuel Heat of Gasification"
        Me.FuelHeatOfCombustionToolStripMenuItem.Visible = False
        '
        'PowerLawToolStripMenuItem
        '
        Me.PowerLawToolStripMenuItem.Name = "PowerLawToolStripMenuItem"
        Me.PowerLawToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.PowerLawToolStripMenuItem.Text = "Power Law Design Fire - Alpha"
        '
        'PowerLawDesignFirePeakHRRToolStripMenuItem1
        '
        Me.PowerLawDesignFirePeakHRRToolStripMenuItem1.Name = "PowerLawDesignFirePeakHRRToolStripMenuItem1"
        Me.PowerLawDesignFirePeakHRRToolStripMenuItem1.Size = New System.Drawing.Size(254, 22)
        Me.PowerLawDesignFirePeakHRRToolStripMenuItem1.Text = "Power Law Design Fire - Peak HRR"
        '
        'ActualFLEDToolStripMenuItem
        '
        Me.ActualFLEDToolStripMenuItem.Name = "ActualFLEDToolStripMenuItem"
        Me.ActualFLEDToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ActualFLEDToolStripMenuItem.Text = "FLED (actual)"
        '
        'SmokeDetectorsToolStripMenuItem1
        '
        Me.SmokeDetectorsToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RadialDistanceToolStripMenuItem2, Me.DistanceBelowCeilingToolStripMenuItem1, Me.OpticalDensityAtAlarmToolStripMenuItem, Me.CharacteristicLengthToolStripMenuItem1, Me.ReliabilityToolStripMenuItem3})
        Me.SmokeDetectorsToolStripMenuItem1.Name = "SmokeDetectorsToolStripMenuItem1"
        Me.SmokeDetectorsToolStripMenuItem1.Size = New System.Drawing.Size(168, 22)
        Me.SmokeDetectorsToolStripMenuItem1.Text = "Smoke Detectors"
        '
        'RadialDistanceToolStripMenuItem2
        '
        Me.RadialDistanceToolStripMenuItem2.Name = "RadialDistanceToolStripMenuItem2"
        Me.RadialDistanceToolStripMenuItem2.Size = New System.Drawing.Size(202, 22)
        Me.RadialDistanceToolStripMenuItem2.Text = "Radial Distance"
        '
        'DistanceBelowCeilingToolStripMenuItem1
        '
        Me.DistanceBelowCeilingToolStripMenuItem1.Name = "DistanceBelowCeilingToolStripMenuItem1"
        Me.DistanceBelowCeilingToolStripMenuItem1.Size = New System.Drawing.Size(202, 22)
        Me.DistanceBelowCeilingToolStripMenuItem1.Text = "Distance Below Ceiling"
        '
        'OpticalDensityAtAlarmToolStripMenuItem
        '
        Me.OpticalDensityAtAlarmToolStripMenuItem.Name = "OpticalDensityAtAlarmToolStripMenuItem"
        Me.OpticalDensityAtAlarmToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.OpticalDensityAtAlarmToolStripMenuItem.Text = "Optical Density at Alarm"
        '
        'CharacteristicLengthToolStripMenuItem1
        '
        Me.CharacteristicLengthToolStripMenuItem1.Name = "CharacteristicLengthToolStripMenuItem1"
        Me.CharacteristicLengthToolStripMenuItem1.Size = New System.Drawing.Size(202, 22)
        Me.CharacteristicLengthToolStripMenuItem1.Text = "Characteristic Length"
        '
        'ReliabilityToolStripMenuItem3
        '
        Me.ReliabilityToolStripMenuItem3.Name = "ReliabilityToolStripMenuItem3"
        Me.ReliabilityToolStripMenuItem3.Size = New System.Drawing.Size(202, 22)
        Me.ReliabilityToolStripMenuItem3.Text = "System Reliability"
        '
        'FansToolStripMenuItem1
        '
        Me.FansToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FlowRateToolStripMenuItem1, Me.PressureLimitToolStripMenuItem1, Me.StartTimeToolStripMenuItem1, Me.SystemReliabiityToolStripMenuItem, Me.FanReliabilityToolStripMenuItem})
        Me.FansToolStripMenuItem1.Name = "FansToolStripMenuItem1"
        Me.FansToolStripMenuItem1.Size = New System.Drawing.Size(168, 22)
        Me.FansToolStripMenuItem1.Text = "Fans"
        '
        'FlowRateToolStripMenuItem1
        '
        Me.FlowRateToolStripMenuItem1.Name = "FlowRateToolStripMenuItem1"
        Me.FlowRateToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.FlowRateToolStripMenuItem1.Text = "Flow Rate"
        '
        'PressureLimitToolStripMenuItem1
        '
        Me.PressureLimitToolStripMenuItem1.Name = "PressureLimitToolStripMenuItem1"
        Me.PressureLimitToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.PressureLimitToolStripMenuItem1.Text = "Pressure Limit"
        '
        'StartTimeToolStripMenuItem1
        '
        Me.StartTimeToolStripMenuItem1.Name = "StartTimeToolStripMenuItem1"
        Me.StartTimeToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.StartTimeToolStripMenuItem1.Text = "Start Time"
        '
        'SystemReliabiityToolStripMenuItem
        '
        Me.SystemReliabiityToolStripMenuItem.Name = "SystemReliabiityToolStripMenuItem"
        Me.SystemReliabiityToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.SystemReliabiityToolStripMenuItem.Text = "System Reliabiity"
        '
        'FanReliabilityToolStripMenuItem
        '
        Me.FanReliabilityToolStripMenuItem.Name = "FanReliabilityToolStripMenuItem"
        Me.FanReliabilityToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.FanReliabilityToolStripMenuItem.Text = "Fan Reliability"
        '
        'RoomsToolStripMenuItem1
        '
        Me.RoomsToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LengthToolStripMenuItem1, Me.WidthToolStripMenuItem1})
        Me.RoomsToolStripMenuItem1.Name = "RoomsToolStripMenuItem1"
        Me.RoomsToolStripMenuItem1.Size = New System.Drawing.Size(168, 22)
        Me.RoomsToolStripMenuItem1.Text = "Rooms"
        '
        'LengthToolStripMenuItem1
        '
        Me.LengthToolStripMenuItem1.Name = "LengthToolStripMenuItem1"
        Me.LengthToolStripMenuItem1.Size = New System.Drawing.Size(111, 22)
        Me.LengthToolStripMenuItem1.Text = "Length"
        '
        'WidthToolStripMenuItem1
        '
        Me.WidthToolStripMenuItem1.Name = "WidthToolStripMenuItem1"
        Me.WidthToolStripMenuItem1.Size = New System.Drawing.Size(111, 22)
        Me.WidthToolStripMenuItem1.Text = "Width"
        '
        'WallVentsToolStripMenuItem1
        '
        Me.WallVentsToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpeningTimeToolStripMenuItem1, Me.OpeningDurationToolStripMenuItem1})
        Me.WallVentsToolStripMenuItem1.Name = "WallVentsToolStripMenuItem1"
        Me.WallVentsToolStripMenuItem1.Size = New System.Drawing.Size(168, 22)
        Me.WallVentsToolStripMenuItem1.Text = "Wall Vents"
        '
        'OpeningTimeToolStripMenuItem1
        '
        Me.OpeningTimeToolStripMenuItem1.Name = "OpeningTimeToolStripMenuItem1"
        Me.OpeningTimeToolStripMenuItem1.Size = New System.Drawing.Size(169, 22)
        Me.OpeningTimeToolStripMenuItem1.Text = "Opening Time"
        '
        'OpeningDurationToolStripMenuItem1
        '
        Me.OpeningDurationToolStripMenuItem1.Name = "OpeningDurationToolStripMenuItem1"
        Me.OpeningDurationToolStripMenuItem1.Size = New System.Drawing.Size(169, 22)
        Me.OpeningDurationToolStripMenuItem1.Text = "Opening Duration"
        '
        'ToolStripMenuItem52
        '
        Me.ToolStripMenuItem52.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem53, Me.ToolStripMenuItem54, Me.ToolStripMenuItem55, Me.ToolStripMenuItem56, Me.ToolStripMenuItem57, Me.ToolStripMenuItem58, Me.ToolStripMenuItem59, Me.ToolStripMenuItem60, Me.NoSprinklersActivatedToolStripMenuItem, Me.TimeEquivNHLCeilingToolStripMenuItem1, Me.TimeEquivNHLWallToolStripMenuItem, Me.TimeEquivNHLFloorToolStripMenuItem, Me.TimeEquivVMToolStripMenuItem})
        Me.ToolStripMenuItem52.Name = "ToolStripMenuItem52"
        Me.ToolStripMenuItem52.Size = New System.Drawing.Size(117, 22)
        Me.ToolStripMenuItem52.Text = "Outputs"
        '
        'ToolStripMenuItem53
        '
        Me.ToolStripMenuItem53.Name = "ToolStripMenuItem53"
        Me.ToolStripMenuItem53.Size = New System.Drawing.Size(206, 22)
        Me.ToolStripMenuItem53.Text = "Upper Layer Temperature"
        '
        'ToolStripMenuItem54
        '
        Me.ToolStripMenuItem54.Name = "ToolStripMenuItem54"
        Me.ToolStripMenuItem54.Size = New System.Drawing.Size(206, 22)
        Me.ToolStripMenuItem54.Text = "Lower Layer Temperature"
        '
        'ToolStripMenuItem55
        '
        Me.ToolStripMenuItem55.Name = "ToolStripMenuItem55"
        Me.ToolStripMenuItem55.Size = New System.Drawing.Size(206, 22)
        Me.ToolStripMenuItem55.Text = "Layer Height"
        '
        'ToolStripMenuItem56
        '
        Me.ToolStripMenuItem56.Name = "ToolStripMenuItem56"
        Me.ToolStripMenuItem56.Size = New System.Drawing.Size(206, 22)
        Me.ToolStripMenuItem56.Text = "FED gases"
        '
        'ToolStripMenuItem57
        '
        Me.ToolStripMenuItem57.Name = "ToolStripMenuItem57"
        Me.ToolStripMenuItem57.Size = New System.Drawing.Size(206, 22)
        Me.ToolStripMenuItem57.Text = "FED heat"
        '
        'ToolStripMenuItem58
        '
        Me.ToolStripMenuItem58.Name = "ToolStripMenuItem58"
        Me.ToolStripMenuItem58.Size = New System.Drawing.Size(206, 22)
        Me.ToolStripMenuItem58.Text = "Visibility"
        '
        'ToolStripMenuItem59
        '
        Me.ToolStripMenuItem59.Name = "ToolStripMenuItem59"
        Me.ToolStripMenuItem59.Size = New System.Drawing.Size(206, 22)
        Me.ToolStripMenuItem59.Text = "Heat Release Rate"
        '
        'ToolStripMenuItem60
        '
        Me.ToolStripMenuItem60.Name = "ToolStripMenuItem60"
        Me.ToolStripMenuItem60.Size = New System.Drawing.Size(206, 22)
        Me.ToolStripMenuItem60.Text = "Sprinkler Activation Time"
        '
        'NoSprinklersActivatedToolStripMenuItem
        '
        Me.NoSprinklersActivatedToolStripMenuItem.Name = "NoSprinklersActivatedToolStripMenuItem"
        Me.NoSprinklersActivatedToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.NoSprinklersActivatedToolStripMenuItem.Text = "No. Sprinklers Activated"
        '
        'TimeEquivNHLCeilingToolStripMenuItem1
        '
        Me.TimeEquivNHLCeilingToolStripMenuItem1.Name = "TimeEquivNHLCeilingToolStripMenuItem1"
        Me.TimeEquivNHLCeilingToolStripMenuItem1.Size = New System.Drawing.Size(206, 22)
        Me.TimeEquivNHLCeilingToolStripMenuItem1.Text = "Time Equiv (NHL ceiling)"
        '
        'TimeEquivNHLWallToolStripMenuItem
        '
        Me.TimeEquivNHLWallToolStripMenuItem.Name = "TimeEquivNHLWallToolStripMenuItem"
        Me.TimeEquivNHLWallToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.TimeEquivNHLWallToolStripMenuItem.Text = "Time Equiv (NHL wall)"
        '
        'TimeEquivNHLFloorToolStripMenuItem
        '
        Me.TimeEquivNHLFloorToolStripMenuItem.Name = "TimeEquivNHLFloorToolStripMenuItem"
        Me.TimeEquivNHLFloorToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.TimeEquivNHLFloorToolStripMenuItem.Text = "Time Equiv (NHL floor)"
        '
        'TimeEquivVMToolStripMenuItem
        '
        Me.TimeEquivVMToolStripMenuItem.Name = "TimeEquivVMToolStripMenuItem"
        Me.TimeEquivVMToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.TimeEquivVMToolStripMenuItem.Text = "Time Equiv (VM)"
        '
        'ToolStripMenuItem61
        '
        Me.ToolStripMenuItem61.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem62, Me.ToolStripMenuItem63, Me.ToolStripMenuItem64, Me.ToolStripMenuItem65, Me.ToolStripMenuItem66, Me.ToolStripMenuItem67, Me.ToolStripMenuItem68, Me.NoOfSprinklersActivatedToolStripMenuItem})
        Me.ToolStripMenuItem61.Name = "ToolStripMenuItem61"
        Me.ToolStripMenuItem61.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem61.Text = "Time-Series Plot"
        '
        'ToolStripMenuItem62
        '
        Me.ToolStripMenuItem62.Name = "ToolStripMenuItem62"
        Me.ToolStripMenuItem62.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem62.Text = "Upper Layer Temperature"
        '
        'ToolStripMenuItem63
        '
        Me.ToolStripMenuItem63.Name = "ToolStripMenuItem63"
        Me.ToolStripMenuItem63.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem63.Text = "Lower Layer Temperature"
        '
        'ToolStripMenuItem64
        '
        Me.ToolStripMenuItem64.Name = "ToolStripMenuItem64"
        Me.ToolStripMenuItem64.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem64.Text = "Layer Height"
        '
        'ToolStripMenuItem65
        '
        Me.ToolStripMenuItem65.Name = "ToolStripMenuItem65"
        Me.ToolStripMenuItem65.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem65.Text = "FED gases"
        '
        'ToolStripMenuItem66
        '
        Me.ToolStripMenuItem66.Name = "ToolStripMenuItem66"
        Me.ToolStripMenuItem66.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem66.Text = "FED thermal"
        '
        'ToolStripMenuItem67
        '
        Me.ToolStripMenuItem67.Name = "ToolStripMenuItem67"
        Me.ToolStripMenuItem67.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem67.Text = "Visibility"
        '
        'ToolStripMenuItem68
        '
        Me.ToolStripMenuItem68.Name = "ToolStripMenuItem68"
        Me.ToolStripMenuItem68.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem68.Text = "Heat Release Rate"
        '
        'NoOfSprinklersActivatedToolStripMenuItem
        '
        Me.NoOfSprinklersActivatedToolStripMenuItem.Name = "NoOfSprinklersActivatedToolStripMenuItem"
        Me.NoOfSprinklersActivatedToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.NoOfSprinklersActivatedToolStripMenuItem.Text = "No. of Sprinklers Activated"
        '
        'PercentileTimeSeriesPlotToolStripMenuItem
        '
        Me.PercentileTimeSeriesPlotToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RateOfHeatReleaseToolStripMenuItem1, Me.UpperLayerTemperatureToolStripMenuItem1, Me.LowerLayerTemperatureToolStripMenuItem1, Me.FEDGasesToolStripMenuItem1})
        Me.PercentileTimeSeriesPlotToolStripMenuItem.Name = "PercentileTimeSeriesPlotToolStripMenuItem"
        Me.PercentileTimeSeriesPlotToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.PercentileTimeSeriesPlotToolStripMenuItem.Text = "Percentile Time-Series Plot"
        '
        'RateOfHeatReleaseToolStripMenuItem1
        '
        Me.RateOfHeatReleaseToolStripMenuItem1.Name = "RateOfHeatReleaseToolStripMenuItem1"
        Me.RateOfHeatReleaseToolStripMenuItem1.Size = New System.Drawing.Size(206, 22)
        Me.RateOfHeatReleaseToolStripMenuItem1.Text = "Rate of Heat Release"
        '
        'UpperLayerTemperatureToolStripMenuItem1
        '
        Me.UpperLayerTemperatureToolStripMenuItem1.Name = "UpperLayerTemperatureToolStripMenuItem1"
        Me.UpperLayerTemperatureToolStripMenuItem1.Size = New System.Drawing.Size(206, 22)
        Me.UpperLayerTemperatureToolStripMenuItem1.Text = "Upper Layer Temperature"
        '
        'LowerLayerTemperatureToolStripMenuItem1
        '
        Me.LowerLayerTemperatureToolStripMenuItem1.Name = "LowerLayerTemperatureToolStripMenuItem1"
        Me.LowerLayerTemperatureToolStripMenuItem1.Size = New System.Drawing.Size(206, 22)
        Me.LowerLayerTemperatureToolStripMenuItem1.Text = "Lower Layer Temperature"
        '
        'FEDGasesToolStripMenuItem1
        '
        Me.FEDGasesToolStripMenuItem1.Name = "FEDGasesToolStripMenuItem1"
        Me.FEDGasesToolStripMenuItem1.Size = New System.Drawing.Size(206, 22)
        Me.FEDGasesToolStripMenuItem1.Text = "FED gases"
        '
        'SensitivityNewToolStripMenuItem
        '
        Me.SensitivityNewToolStripMenuItem.Name = "SensitivityNewToolStripMenuItem"
        Me.SensitivityNewToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.SensitivityNewToolStripMenuItem.Text = "Sensitivity Analysis Plots"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Image = My.Resources.Resources.Refresh
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(117, 20)
        Me.ToolStripMenuItem2.Text = "Populate Room"
        Me.ToolStripMenuItem2.Visible = False
        '
        'SprinklersToolStripMenuItem2
        '
        Me.SprinklersToolStripMenuItem2.Image = My.Resources.Resources.Down
        Me.SprinklersToolStripMenuItem2.Name = "SprinklersToolStripMenuItem2"
        Me.SprinklersToolStripMenuItem2.Size = New System.Drawing.Size(86, 20)
        Me.SprinklersToolStripMenuItem2.Text = "Sprinklers"
        Me.SprinklersToolStripMenuItem2.Visible = False
        '
        'ItemsToolStripMenuItem
        '
        Me.ItemsToolStripMenuItem.Image = My.Resources.Resources.Bluepin
        Me.ItemsToolStripMenuItem.Name = "ItemsToolStripMenuItem"
        Me.ItemsToolStripMenuItem.Size = New System.Drawing.Size(64, 20)
        Me.ItemsToolStripMenuItem.Text = "Items"
        Me.ItemsToolStripMenuItem.Visible = False
        '
        'CloseGraphToolStripMenuItem
        '
        Me.CloseGraphToolStripMenuItem.Image = My.Resources.Resources.Cancel
        Me.CloseGraphToolStripMenuItem.Name = "CloseGraphToolStripMenuItem"
        Me.CloseGraphToolStripMenuItem.Size = New System.Drawing.Size(99, 20)
        Me.CloseGraphToolStripMenuItem.Text = "Close Graph"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Image = My.Resources.Resources.picExit
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(110, 20)
        Me.CloseToolStripMenuItem.Text = "Close Console"
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.RestoreDirectory = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(97, 70)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(105, 13)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "Max No. of Iterations"
        '
        'txtNumberIterations
        '
        Me.HelpProvider1.SetHelpKeyword(Me.txtNumberIterations, "number of iterations")
        Me.HelpProvider1.SetHelpString(Me.txtNumberIterations, "Set the number of iterations of the model that will be run for the simulation.")
        Me.txtNumberIterations.Location = New System.Drawing.Point(215, 67)
        Me.txtNumberIterations.Name = "txtNumberIterations"
        Me.HelpProvider1.SetShowHelp(Me.txtNumberIterations, True)
        Me.txtNumberIterations.Size = New System.Drawing.Size(54, 20)
        Me.txtNumberIterations.TabIndex = 4
        Me.txtNumberIterations.Text = "10"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripProgressBar1, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 521)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(990, 22)
        Me.StatusStrip1.TabIndex = 6
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(500, 16)
        Me.ToolStripProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ToolStripProgressBar1.Visible = False
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(975, 17)
        Me.ToolStripStatusLabel3.Spring = True
        Me.ToolStripStatusLabel3.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'Chart1
        '
        Me.Chart1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        ChartArea1.Name = "ChartArea1"
        Me.Chart1.ChartAreas.Add(ChartArea1)
        Me.Chart1.ContextMenuStrip = Me.ContextMenuStrip1
        Legend1.Name = "Legend1"
        Me.Chart1.Legends.Add(Legend1)
        Me.Chart1.Location = New System.Drawing.Point(564, 295)
        Me.Chart1.Name = "Chart1"
        Series1.ChartArea = "ChartArea1"
        Series1.Legend = "Legend1"
        Series1.Name = "Series1"
        Me.Chart1.Series.Add(Series1)
        Me.Chart1.Size = New System.Drawing.Size(359, 60)
        Me.Chart1.TabIndex = 60
        Me.Chart1.Text = "Chart1"
        Title1.IsDockedInsideChartArea = False
        Title1.Name = "Title1"
        Title2.Alignment = System.Drawing.ContentAlignment.BottomRight
        Title2.Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Bottom
        Title2.Name = "Title2"
        Me.Chart1.Titles.Add(Title1)
        Me.Chart1.Titles.Add(Title2)
        Me.Chart1.Visible = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ExportDataToExcelToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(207, 48)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Image = My.Resources.Resources.Clipboard
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(206, 22)
        Me.ToolStripMenuItem1.Text = "Copy Graph to Clipboard"
        '
        'ExportDataToExcelToolStripMenuItem
        '
        Me.ExportDataToExcelToolStripMenuItem.Image = My.Resources.Resources.picExcel16
        Me.ExportDataToExcelToolStripMenuItem.Name = "ExportDataToExcelToolStripMenuItem"
        Me.ExportDataToExcelToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.ExportDataToExcelToolStripMenuItem.Text = "Export Data to Excel"
        '
        'Chart2
        '
        Me.Chart2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        ChartArea2.Name = "ChartArea1"
        Me.Chart2.ChartAreas.Add(ChartArea2)
        Me.Chart2.ContextMenuStrip = Me.ContextMenuStrip1
        Legend2.Name = "Legend1"
        Me.Chart2.Legends.Add(Legend2)
        Me.Chart2.Location = New System.Drawing.Point(294, 3)
        Me.Chart2.Name = "Chart2"
        Series2.ChartArea = "ChartArea1"
        Series2.Legend = "Legend1"
        Series2.Name = "Series1"
        Me.Chart2.Series.Add(Series2)
        Me.Chart2.Size = New System.Drawing.Size(359, 346)
        Me.Chart2.TabIndex = 65
        Me.Chart2.Text = "Chart2"
        Title3.Name = "Title1"
        Title4.Name = "Title2"
        Title5.Name = "Title3"
        Title6.Alignment = System.Drawing.ContentAlignment.BottomRight
        Title6.Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Bottom
        Title6.Name = "Title4"
        Me.Chart2.Titles.Add(Title3)
        Me.Chart2.Titles.Add(Title4)
        Me.Chart2.Titles.Add(Title5)
        Me.Chart2.Titles.Add(Title6)
        Me.Chart2.Visible = False
        '
        'Chart3
        '
        Me.Chart3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        ChartArea3.Name = "ChartArea1"
        Me.Chart3.ChartAreas.Add(ChartArea3)
        Me.Chart3.ContextMenuStrip = Me.ContextMenuStrip1
        Legend3.Name = "Legend1"
        Me.Chart3.Legends.Add(Legend3)
        Me.Chart3.Location = New System.Drawing.Point(328, 44)
        Me.Chart3.Name = "Chart3"
        Series3.ChartArea = "ChartArea1"
        Series3.Legend = "Legend1"
        Series3.Name = "Series1"
        Me.Chart3.Series.Add(Series3)
        Me.Chart3.Size = New System.Drawing.Size(487, 311)
        Me.Chart3.TabIndex = 66
        Me.Chart3.Text = "Chart3"
        Title7.Name = "Title1"
        Title8.Name = "Title2"
        Title9.Alignment = System.Drawing.ContentAlignment.BottomRight
        Title9.Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Bottom
        Title9.Name = "Title3"
        Me.Chart3.Titles.Add(Title7)
        Me.Chart3.Titles.Add(Title8)
        Me.Chart3.Titles.Add(Title9)
        Me.Chart3.Visible = False
        '
        'txtOutputInterval
        '
        Me.HelpProvider1.SetHelpKeyword(Me.txtOutputInterval, "output interval")
        Me.HelpProvider1.SetHelpString(Me.txtOutputInterval, "The results of each iteration will be saved at this interval for later recall.")
        Me.txtOutputInterval.Location = New System.Drawing.Point(215, 119)
        Me.txtOutputInterval.Name = "txtOutputInterval"
        Me.HelpProvider1.SetShowHelp(Me.txtOutputInterval, True)
        Me.txtOutputInterval.Size = New System.Drawing.Size(54, 20)
        Me.txtOutputInterval.TabIndex = 58
        Me.txtOutputInterval.Text = "30"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(80, 122)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(122, 13)
        Me.Label17.TabIndex = 59
        Me.Label17.Text = "MC Output Interval (sec)"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(908, 80)
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(80, 20)
        Me.NumericUpDown1.TabIndex = 61
        Me.NumericUpDown1.Visible = False
        '
        'NumericUpDownRoom
        '
        Me.NumericUpDownRoom.Location = New System.Drawing.Point(621, 80)
        Me.NumericUpDownRoom.Name = "NumericUpDownRoom"
        Me.NumericUpDownRoom.Size = New System.Drawing.Size(80, 20)
        Me.NumericUpDownRoom.TabIndex = 62
        Me.NumericUpDownRoom.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownRoom.Visible = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.SystemColors.MenuBar
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label18.Location = New System.Drawing.Point(846, 82)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(56, 13)
        Me.Label18.TabIndex = 63
        Me.Label18.Text = "Time (sec)"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label18.Visible = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.BackColor = System.Drawing.SystemColors.MenuBar
        Me.Label19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label19.Location = New System.Drawing.Point(580, 82)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(35, 13)
        Me.Label19.TabIndex = 64
        Me.Label19.Text = "Room"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label19.Visible = False
        '
        'chkIgniteTargets
        '
        Me.chkIgniteTargets.AutoSize = True
        Me.chkIgniteTargets.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.HelpProvider1.SetHelpKeyword(Me.chkIgniteTargets, "Ignite secondary items")
        Me.HelpProvider1.SetHelpString(Me.chkIgniteTargets, "When auto populating the room, choose this option to allow secondary objects to i" & _
                "gnite.")
        Me.chkIgniteTargets.Location = New System.Drawing.Point(134, 202)
        Me.chkIgniteTargets.Name = "chkIgniteTargets"
        Me.HelpProvider1.SetShowHelp(Me.chkIgniteTargets, True)
        Me.chkIgniteTargets.Size = New System.Drawing.Size(134, 17)
        Me.chkIgniteTargets.TabIndex = 73
        Me.chkIgniteTargets.Text = "Ignite Secondary Items"
        Me.chkIgniteTargets.UseVisualStyleBackColor = True
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.Visible = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripButton, Me.SaveToolStripButton, Me.toolStripSeparator, Me.StartToolStripLabel1, Me.StopToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(1, 11)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(236, 25)
        Me.ToolStrip1.TabIndex = 67
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'OpenToolStripButton
        '
        Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenToolStripButton.Image = CType(resources.GetObject("OpenToolStripButton.Image"), System.Drawing.Image)
        Me.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripButton.Name = "OpenToolStripButton"
        Me.OpenToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.OpenToolStripButton.Text = "&Open"
        Me.OpenToolStripButton.ToolTipText = "Open Base File"
        Me.OpenToolStripButton.Visible = False
        '
        'SaveToolStripButton
        '
        Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveToolStripButton.Image = CType(resources.GetObject("SaveToolStripButton.Image"), System.Drawing.Image)
        Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripButton.Name = "SaveToolStripButton"
        Me.SaveToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.SaveToolStripButton.Text = "&Save"
        Me.SaveToolStripButton.ToolTipText = "Save Base File"
        Me.SaveToolStripButton.Visible = False
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'StartToolStripLabel1
        '
        Me.StartToolStripLabel1.Image = My.Resources.Resources.Go
        Me.StartToolStripLabel1.Name = "StartToolStripLabel1"
        Me.StartToolStripLabel1.Size = New System.Drawing.Size(107, 22)
        Me.StartToolStripLabel1.Text = "Start Simulation"
        '
        'StopToolStripButton1
        '
        Me.StopToolStripButton1.Image = My.Resources.Resources.picStop
        Me.StopToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StopToolStripButton1.Name = "StopToolStripButton1"
        Me.StopToolStripButton1.Size = New System.Drawing.Size(111, 22)
        Me.StopToolStripButton1.Text = "Stop Simulation"
        '
        'txtSeed
        '
        Me.txtSeed.Location = New System.Drawing.Point(202, 13)
        Me.txtSeed.Name = "txtSeed"
        Me.txtSeed.Size = New System.Drawing.Size(67, 20)
        Me.txtSeed.TabIndex = 68
        Me.txtSeed.Text = "1"
        Me.txtSeed.Visible = False
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(164, 16)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(32, 13)
        Me.Label27.TabIndex = 69
        Me.Label27.Text = "Seed"
        Me.Label27.Visible = False
        '
        'tabcontrol
        '
        Me.tabcontrol.Controls.Add(Me.TabPage1)
        Me.tabcontrol.Location = New System.Drawing.Point(25, 103)
        Me.tabcontrol.Name = "tabcontrol"
        Me.tabcontrol.SelectedIndex = 0
        Me.tabcontrol.Size = New System.Drawing.Size(946, 418)
        Me.tabcontrol.TabIndex = 70
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(938, 392)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Settings"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Panel1.Controls.Add(Me.chkAutosaveXL)
        Me.Panel1.Controls.Add(Me.ChkAutosavePdf)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Chart2)
        Me.Panel1.Controls.Add(Me.Chart3)
        Me.Panel1.Controls.Add(Me.Chart1)
        Me.Panel1.Controls.Add(Me.rtb_log)
        Me.Panel1.Controls.Add(Me.lblSimTime)
        Me.Panel1.Controls.Add(Me.txtSimTime)
        Me.Panel1.Controls.Add(Me.chkSaveVentFlow)
        Me.Panel1.Controls.Add(Me.Label17)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.txtBaseName)
        Me.Panel1.Controls.Add(Me.chkIgniteTargets)
        Me.Panel1.Controls.Add(Me.Label27)
        Me.Panel1.Controls.Add(Me.txtSeed)
        Me.Panel1.Controls.Add(Me.txtNumberIterations)
        Me.Panel1.Controls.Add(Me.txtOutputInterval)
        Me.Panel1.Controls.Add(Me.chkTerminateFlashover)
        Me.Panel1.Controls.Add(Me.Label28)
        Me.Panel1.Controls.Add(Me.txtExcelInterval)
        Me.Panel1.Controls.Add(Me.lblExcelInterval)
        Me.Panel1.Controls.Add(Me.txtDisplayInterval)
        Me.Panel1.Controls.Add(Me.lblDisplayInterval)
        Me.Panel1.Controls.Add(Me.chkTerminateFuel)
        Me.Panel1.Location = New System.Drawing.Point(3, 19)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(926, 355)
        Me.Panel1.TabIndex = 76
        '
        'chkAutosaveXL
        '
        Me.chkAutosaveXL.AutoSize = True
        Me.chkAutosaveXL.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAutosaveXL.Location = New System.Drawing.Point(133, 325)
        Me.chkAutosaveXL.Name = "chkAutosaveXL"
        Me.chkAutosaveXL.Size = New System.Drawing.Size(135, 17)
        Me.chkAutosaveXL.TabIndex = 86
        Me.chkAutosaveXL.Text = "Auto-save results excel"
        Me.chkAutosaveXL.UseVisualStyleBackColor = True
        '
        'ChkAutosavePdf
        '
        Me.ChkAutosavePdf.AutoSize = True
        Me.ChkAutosavePdf.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkAutosavePdf.Location = New System.Drawing.Point(143, 302)
        Me.ChkAutosavePdf.Name = "ChkAutosavePdf"
        Me.ChkAutosavePdf.Size = New System.Drawing.Size(125, 17)
        Me.ChkAutosavePdf.TabIndex = 85
        Me.ChkAutosavePdf.Text = "Auto-save results pdf"
        Me.ChkAutosavePdf.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(305, 308)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(111, 13)
        Me.Label5.TabIndex = 83
        Me.Label5.Text = "Current project folder: "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(305, 288)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 13)
        Me.Label4.TabIndex = 82
        Me.Label4.Text = "Riskdata folder: "
        '
        'rtb_log
        '
        Me.rtb_log.BackColor = System.Drawing.SystemColors.Info
        Me.rtb_log.ContextMenuStrip = Me.ContextMenuStrip2
        Me.rtb_log.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtb_log.Location = New System.Drawing.Point(308, 13)
        Me.rtb_log.Name = "rtb_log"
        Me.rtb_log.ReadOnly = True
        Me.rtb_log.ShortcutsEnabled = False
        Me.rtb_log.Size = New System.Drawing.Size(600, 270)
        Me.rtb_log.TabIndex = 75
        Me.rtb_log.Text = "Simulation Log"
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem10, Me.SaveLogTortfFileToolStripMenuItem, Me.ClearLogToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.ContextMenuStrip2.Size = New System.Drawing.Size(192, 70)
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Image = My.Resources.Resources.Clipboard
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(191, 22)
        Me.ToolStripMenuItem10.Text = "Copy log to Clipboard"
        '
        'SaveLogTortfFileToolStripMenuItem
        '
        Me.SaveLogTortfFileToolStripMenuItem.Name = "SaveLogTortfFileToolStripMenuItem"
        Me.SaveLogTortfFileToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.SaveLogTortfFileToolStripMenuItem.Text = "Save log to .rtf file"
        '
        'ClearLogToolStripMenuItem
        '
        Me.ClearLogToolStripMenuItem.Name = "ClearLogToolStripMenuItem"
        Me.ClearLogToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.ClearLogToolStripMenuItem.Text = "Clear log"
        '
        'lblSimTime
        '
        Me.lblSimTime.BackColor = System.Drawing.Color.Transparent
        Me.lblSimTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSimTime.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSimTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSimTime.Location = New System.Drawing.Point(34, 96)
        Me.lblSimTime.Name = "lblSimTime"
        Me.lblSimTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSimTime.Size = New System.Drawing.Size(169, 25)
        Me.lblSimTime.TabIndex = 77
        Me.lblSimTime.Text = "Maximum Simulation Time (sec)"
        Me.lblSimTime.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtSimTime
        '
        Me.txtSimTime.AcceptsReturn = True
        Me.txtSimTime.BackColor = System.Drawing.SystemColors.Window
        Me.txtSimTime.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSimTime.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSimTime.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSimTime.Location = New System.Drawing.Point(215, 93)
        Me.txtSimTime.MaxLength = 0
        Me.txtSimTime.Name = "txtSimTime"
        Me.txtSimTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSimTime.Size = New System.Drawing.Size(54, 20)
        Me.txtSimTime.TabIndex = 76
        Me.txtSimTime.Text = "600"
        '
        'chkSaveVentFlow
        '
        Me.chkSaveVentFlow.BackColor = System.Drawing.Color.Transparent
        Me.chkSaveVentFlow.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSaveVentFlow.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSaveVentFlow.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSaveVentFlow.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSaveVentFlow.Location = New System.Drawing.Point(88, 271)
        Me.chkSaveVentFlow.Name = "chkSaveVentFlow"
        Me.chkSaveVentFlow.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSaveVentFlow.Size = New System.Drawing.Size(180, 25)
        Me.chkSaveVentFlow.TabIndex = 75
        Me.chkSaveVentFlow.Text = "Save Vent Flow Data in Log File"
        Me.chkSaveVentFlow.UseVisualStyleBackColor = False
        '
        'txtBaseName
        '
        Me.txtBaseName.Location = New System.Drawing.Point(134, 41)
        Me.txtBaseName.Name = "txtBaseName"
        Me.txtBaseName.Size = New System.Drawing.Size(135, 20)
        Me.txtBaseName.TabIndex = 70
        Me.txtBaseName.Text = "default"
        '
        'chkTerminateFlashover
        '
        Me.chkTerminateFlashover.AutoSize = True
        Me.chkTerminateFlashover.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkTerminateFlashover.Location = New System.Drawing.Point(88, 225)
        Me.chkTerminateFlashover.Name = "chkTerminateFlashover"
        Me.chkTerminateFlashover.Size = New System.Drawing.Size(180, 17)
        Me.chkTerminateFlashover.TabIndex = 74
        Me.chkTerminateFlashover.Text = "Terminate Iterations at Flashover"
        Me.chkTerminateFlashover.UseVisualStyleBackColor = True
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(47, 44)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(81, 13)
        Me.Label28.TabIndex = 71
        Me.Label28.Text = "Base File Name"
        '
        'txtExcelInterval
        '
        Me.txtExcelInterval.AcceptsReturn = True
        Me.txtExcelInterval.BackColor = System.Drawing.SystemColors.Window
        Me.txtExcelInterval.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtExcelInterval.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExcelInterval.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtExcelInterval.Location = New System.Drawing.Point(215, 146)
        Me.txtExcelInterval.MaxLength = 0
        Me.txtExcelInterval.Name = "txtExcelInterval"
        Me.txtExcelInterval.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtExcelInterval.Size = New System.Drawing.Size(54, 20)
        Me.txtExcelInterval.TabIndex = 78
        Me.txtExcelInterval.Text = "10"
        '
        'lblExcelInterval
        '
        Me.lblExcelInterval.BackColor = System.Drawing.Color.Transparent
        Me.lblExcelInterval.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblExcelInterval.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExcelInterval.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExcelInterval.Location = New System.Drawing.Point(44, 149)
        Me.lblExcelInterval.Name = "lblExcelInterval"
        Me.lblExcelInterval.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblExcelInterval.Size = New System.Drawing.Size(158, 18)
        Me.lblExcelInterval.TabIndex = 79
        Me.lblExcelInterval.Text = "EXCEL output interval (sec)"
        Me.lblExcelInterval.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtDisplayInterval
        '
        Me.txtDisplayInterval.AcceptsReturn = True
        Me.txtDisplayInterval.BackColor = System.Drawing.SystemColors.Window
        Me.txtDisplayInterval.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDisplayInterval.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDisplayInterval.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDisplayInterval.Location = New System.Drawing.Point(215, 172)
        Me.txtDisplayInterval.MaxLength = 0
        Me.txtDisplayInterval.Name = "txtDisplayInterval"
        Me.txtDisplayInterval.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDisplayInterval.Size = New System.Drawing.Size(54, 20)
        Me.txtDisplayInterval.TabIndex = 80
        Me.txtDisplayInterval.Text = "10"
        '
        'lblDisplayInterval
        '
        Me.lblDisplayInterval.BackColor = System.Drawing.Color.Transparent
        Me.lblDisplayInterval.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDisplayInterval.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDisplayInterval.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDisplayInterval.Location = New System.Drawing.Point(41, 175)
        Me.lblDisplayInterval.Name = "lblDisplayInterval"
        Me.lblDisplayInterval.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDisplayInterval.Size = New System.Drawing.Size(161, 27)
        Me.lblDisplayInterval.TabIndex = 81
        Me.lblDisplayInterval.Text = "Display/Print interval (sec)"
        Me.lblDisplayInterval.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chkTerminateFuel
        '
        Me.chkTerminateFuel.AutoSize = True
        Me.chkTerminateFuel.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkTerminateFuel.Location = New System.Drawing.Point(49, 248)
        Me.chkTerminateFuel.Name = "chkTerminateFuel"
        Me.chkTerminateFuel.Size = New System.Drawing.Size(219, 17)
        Me.chkTerminateFuel.TabIndex = 84
        Me.chkTerminateFuel.Text = "Terminate Iteration when Fuel Consumed"
        Me.chkTerminateFuel.UseVisualStyleBackColor = True
        '
        'IterationUpDown
        '
        Me.IterationUpDown.Location = New System.Drawing.Point(772, 80)
        Me.IterationUpDown.Name = "IterationUpDown"
        Me.IterationUpDown.Size = New System.Drawing.Size(87, 20)
        Me.IterationUpDown.TabIndex = 71
        Me.IterationUpDown.Visible = False
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.BackColor = System.Drawing.SystemColors.MenuBar
        Me.Label40.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label40.Location = New System.Drawing.Point(711, 82)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(55, 13)
        Me.Label40.TabIndex = 72
        Me.Label40.Text = "Iteration #"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label40.Visible = False
        '
        'NumericUpDown_Bins
        '
        Me.NumericUpDown_Bins.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDown_Bins.Location = New System.Drawing.Point(494, 80)
        Me.NumericUpDown_Bins.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDown_Bins.Name = "NumericUpDown_Bins"
        Me.NumericUpDown_Bins.Size = New System.Drawing.Size(61, 20)
        Me.NumericUpDown_Bins.TabIndex = 73
        Me.NumericUpDown_Bins.Value = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDown_Bins.Visible = False
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.BackColor = System.Drawing.SystemColors.MenuBar
        Me.Label45.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label45.Location = New System.Drawing.Point(452, 82)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(36, 13)
        Me.Label45.TabIndex = 74
        Me.Label45.Text = "# bins"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label45.Visible = False
        '
        'ToolStripContainer1
        '
        Me.ToolStripContainer1.BottomToolStripPanelVisible = False
        '
        'ToolStripContainer1.ContentPanel
        '
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.ToolStrip1)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.Label1)
        Me.ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(981, 36)
        Me.ToolStripContainer1.Location = New System.Drawing.Point(8, 6)
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        Me.ToolStripContainer1.RightToolStripPanelVisible = False
        Me.ToolStripContainer1.Size = New System.Drawing.Size(981, 61)
        Me.ToolStripContainer1.TabIndex = 75
        Me.ToolStripContainer1.Text = "ToolStripContainer1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.MenuBar
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(530, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(27, 13)
        Me.Label1.TabIndex = 75
        Me.Label1.Text = "Bins"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label1.Visible = False
        '
        'PercentileUpDown
        '
        Me.PercentileUpDown.Location = New System.Drawing.Point(377, 80)
        Me.PercentileUpDown.Name = "PercentileUpDown"
        Me.PercentileUpDown.Size = New System.Drawing.Size(87, 20)
        Me.PercentileUpDown.TabIndex = 76
        Me.PercentileUpDown.Visible = False
        '
        'ToolStripContainer2
        '
        Me.ToolStripContainer2.BottomToolStripPanelVisible = False
        '
        'ToolStripContainer2.ContentPanel
        '
        Me.ToolStripContainer2.ContentPanel.AutoScroll = True
        Me.ToolStripContainer2.ContentPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.Label3)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.NumericUpDownCounter)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.Label18)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.Label40)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.Label19)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.IterationUpDown)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.Label2)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.NumericUpDown1)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.PercentileUpDown)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.NumericUpDownRoom)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.tabcontrol)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.StatusStrip1)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.NumericUpDown_Bins)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.Label45)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.MenuStrip1)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.ToolStripContainer1)
        Me.ToolStripContainer2.ContentPanel.Size = New System.Drawing.Size(1007, 521)
        Me.ToolStripContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripContainer2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripContainer2.Name = "ToolStripContainer2"
        Me.ToolStripContainer2.Size = New System.Drawing.Size(1007, 546)
        Me.ToolStripContainer2.TabIndex = 77
        Me.ToolStripContainer2.Text = "ToolStripContainer2"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(571, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 79
        Me.Label3.Text = "Fan ID"
        Me.Label3.Visible = False
        '
        'NumericUpDownCounter
        '
        Me.NumericUpDownCounter.Location = New System.Drawing.Point(621, 82)
        Me.NumericUpDownCounter.Name = "NumericUpDownCounter"
        Me.NumericUpDownCounter.Size = New System.Drawing.Size(80, 20)
        Me.NumericUpDownCounter.TabIndex = 78
        Me.NumericUpDownCounter.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(255, 82)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 13)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Upper Percentile Value"
        Me.Label2.Visible = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'EvacTimer
        '
        Me.EvacTimer.Interval = 500
        '
        'frmInputs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1007, 546)
        Me.ControlBox = False
        Me.Controls.Add(Me.ToolStripContainer2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(10, 10)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "frmInputs"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "B-RISK CONSOLE"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.Chart2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Chart3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownRoom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.tabcontrol.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ContextMenuStrip2.ResumeLayout(False)
        CType(Me.IterationUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown_Bins, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.ContentPanel.PerformLayout()
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        CType(Me.PercentileUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStripContainer2.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer2.ContentPanel.PerformLayout()
        Me.ToolStripContainer2.ResumeLayout(False)
        Me.ToolStripContainer2.PerformLayout()
        CType(Me.NumericUpDownCounter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
