Partial Class frmInputs
    Inherits System.Windows.Forms.Form

    Friend WithEvents SaveLogTortfFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportOutputToCSVToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SprinklerCoolingCoefficientToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SprinklerCoolingCoefficientToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FLEDactualToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ActualFLEDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LatentHeatOfGasificationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FuelHeatOfCombustionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FLEDActualToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PercentileUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PercentileTimeSeriesPlotToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RateOfHeatReleaseToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpperLayerTemperatureToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LowerLayerTemperatureToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FEDGasesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PowerLawDesignFireAlphaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PowerLawDesignFirePeakHRRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PowerLawToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PowerLawDesignFirePeakHRRToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FireGrowthCoefficientfittedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents chkSaveVentFlow As System.Windows.Forms.CheckBox
    Public WithEvents txtSimTime As System.Windows.Forms.TextBox
    Public WithEvents lblSimTime As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Public WithEvents txtExcelInterval As System.Windows.Forms.TextBox
    Public WithEvents lblExcelInterval As System.Windows.Forms.Label
    Public WithEvents txtDisplayInterval As System.Windows.Forms.TextBox
    Public WithEvents lblDisplayInterval As System.Windows.Forms.Label
    Friend WithEvents SmokeDetectorsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RadialDistanceToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DistanceBelowCeilingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpticakDensityForAlarmToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReliabilityToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SmokeDetectorsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RadialDistanceToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DistanceBelowCeilingToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpticalDensityAtAlarmToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReliabilityToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CharacteristicLengthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
