Partial Class frmInputs
    Inherits System.Windows.Forms.Form

    Friend WithEvents CharacteristicLengthToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FansToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FlowRateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartTimeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PressureLimitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SystemReliabilityToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FansToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FlowRateToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PressureLimitToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartTimeToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SystemReliabiityToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NumericUpDownCounter As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FanReliabilityToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FanReliabilityToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearLogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RoomsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LengthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WidthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RoomsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LengthToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WidthToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TimeEquivNHLCeilingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeEquivNHLCeilingToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeEquivNHLWallToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeEquivNHLFloorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeEquivNHLWallToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeEquivNHLFloorToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeEquivVM2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeEquivVMToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkTerminateFuel As System.Windows.Forms.CheckBox
    Public WithEvents EvacTimer As System.Windows.Forms.Timer
    Friend WithEvents SensitivityAnalysisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpperLayerTempToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SensitivityNewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChkAutosavePdf As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutosaveXL As System.Windows.Forms.CheckBox
    Friend WithEvents SprinklerResponseTimeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SmokeDetectorResponseTimeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WallVentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpeningTimeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpeningDurationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
