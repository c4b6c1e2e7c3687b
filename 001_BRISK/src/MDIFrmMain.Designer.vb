<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDIFrmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.components = New System.ComponentModel.Container()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenBaseModelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveBaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenInputFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResultsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TextReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GraphsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlumeFlowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VentFireToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CeilingJetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NHLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NHLSurfacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OutputXMLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SmokeviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelOptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FlameSpreadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EndPointsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OutputVariablesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.RunTimer = New System.Windows.Forms.Timer(Me.components)
        Me.RiskSimulatorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NZBCVM2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuQuintiereGraph = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConeHRR = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.RiskSimulatorToolStripMenuItem, Me.RunToolStripMenuItem, Me.ResultsToolStripMenuItem, Me.OptionsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1000, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenBaseModelToolStripMenuItem, Me.SaveBaseToolStripMenuItem, Me.OpenInputFileToolStripMenuItem, Me.ToolStripSeparator1, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'OpenBaseModelToolStripMenuItem
        '
        Me.OpenBaseModelToolStripMenuItem.Name = "OpenBaseModelToolStripMenuItem"
        Me.OpenBaseModelToolStripMenuItem.Text = "Open Base Model..."
        '
        'SaveBaseToolStripMenuItem
        '
        Me.SaveBaseToolStripMenuItem.Name = "SaveBaseToolStripMenuItem"
        Me.SaveBaseToolStripMenuItem.Text = "Save Base Model"
        '
        'OpenInputFileToolStripMenuItem
        '
        Me.OpenInputFileToolStripMenuItem.Name = "OpenInputFileToolStripMenuItem"
        Me.OpenInputFileToolStripMenuItem.Text = "Open Input File..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'RiskSimulatorToolStripMenuItem
        '
        Me.RiskSimulatorToolStripMenuItem.Checked = True
        Me.RiskSimulatorToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RiskSimulatorToolStripMenuItem.Name = "RiskSimulatorToolStripMenuItem"
        Me.RiskSimulatorToolStripMenuItem.Text = "Risk Simulator"
        '
        'RunToolStripMenuItem
        '
        Me.RunToolStripMenuItem.Name = "RunToolStripMenuItem"
        Me.RunToolStripMenuItem.Text = "&Run"
        '
        'ResultsToolStripMenuItem
        '
        Me.ResultsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TextReportToolStripMenuItem, Me.GraphsToolStripMenuItem, Me.ExcelToolStripMenuItem, Me.OutputXMLToolStripMenuItem, Me.SmokeviewToolStripMenuItem})
        Me.ResultsToolStripMenuItem.Enabled = False
        Me.ResultsToolStripMenuItem.Name = "ResultsToolStripMenuItem"
        Me.ResultsToolStripMenuItem.Text = "Re&sults"
        '
        'TextReportToolStripMenuItem
        '
        Me.TextReportToolStripMenuItem.Name = "TextReportToolStripMenuItem"
        Me.TextReportToolStripMenuItem.Text = "Text Report"
        '
        'GraphsToolStripMenuItem
        '
        Me.GraphsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PlumeFlowToolStripMenuItem, Me.VentFireToolStripMenuItem, Me.CeilingJetToolStripMenuItem, Me.NHLToolStripMenuItem, Me.NHLSurfacesToolStripMenuItem, Me.mnuQuintiereGraph, Me.mnuConeHRR})
        Me.GraphsToolStripMenuItem.Name = "GraphsToolStripMenuItem"
        Me.GraphsToolStripMenuItem.Text = "Graphs"
        '
        'PlumeFlowToolStripMenuItem
        '
        Me.PlumeFlowToolStripMenuItem.Name = "PlumeFlowToolStripMenuItem"
        Me.PlumeFlowToolStripMenuItem.Text = "Plume Mass Flow"
        '
        'VentFireToolStripMenuItem
        '
        Me.VentFireToolStripMenuItem.Name = "VentFireToolStripMenuItem"
        Me.VentFireToolStripMenuItem.Text = "Vent Fire HRR"
        '
        'CeilingJetToolStripMenuItem
        '
        Me.CeilingJetToolStripMenuItem.Name = "CeilingJetToolStripMenuItem"
        Me.CeilingJetToolStripMenuItem.Text = "Ceiling Jet Temperature at Sprinklers"
        '
        'NHLToolStripMenuItem
        '
        Me.NHLToolStripMenuItem.Name = "NHLToolStripMenuItem"
        Me.NHLToolStripMenuItem.Text = "Normalised Heat Load"
        '
        'NHLSurfacesToolStripMenuItem
        '
        Me.NHLSurfacesToolStripMenuItem.Name = "NHLSurfacesToolStripMenuItem"
        Me.NHLSurfacesToolStripMenuItem.Text = "Normalised Heat Load (Fire Room Surfaces)"
        '
        'NZBCVM2ToolStripMenuItem
        '
        Me.NZBCVM2ToolStripMenuItem.CheckOnClick = True
        Me.NZBCVM2ToolStripMenuItem.Name = "NZBCVM2ToolStripMenuItem"
        Me.NZBCVM2ToolStripMenuItem.Text = "NZBC VM2"
        '
        'mnuQuintiereGraph
        '
        Me.mnuQuintiereGraph.Visible = False
        Me.mnuQuintiereGraph.Name = "mnuQuintiereGraph"
        Me.mnuQuintiereGraph.Text = "Flame Spread (Pyrolysis Area)"
        '
        'mnuConeHRR
        '
        Me.mnuConeHRR.Visible = False
        Me.mnuConeHRR.Name = "mnuConeHRR"
        Me.mnuConeHRR.Text = "Cone Data (Ignition)"
        '
        'ExcelToolStripMenuItem
        '
        Me.ExcelToolStripMenuItem.Name = "ExcelToolStripMenuItem"
        Me.ExcelToolStripMenuItem.Text = "Results to Excel"
        '
        'OutputXMLToolStripMenuItem
        '
        Me.OutputXMLToolStripMenuItem.Name = "OutputXMLToolStripMenuItem"
        Me.OutputXMLToolStripMenuItem.Text = "Save Output XML"
        '
        'SmokeviewToolStripMenuItem
        '
        Me.SmokeviewToolStripMenuItem.Name = "SmokeviewToolStripMenuItem"
        Me.SmokeviewToolStripMenuItem.Text = "Smokeview Files"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ModelOptionsToolStripMenuItem, Me.FlameSpreadToolStripMenuItem, Me.EndPointsToolStripMenuItem, Me.OutputVariablesToolStripMenuItem, Me.NZBCVM2ToolStripMenuItem})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Text = "&Options"
        '
        'ModelOptionsToolStripMenuItem
        '
        Me.ModelOptionsToolStripMenuItem.Name = "ModelOptionsToolStripMenuItem"
        Me.ModelOptionsToolStripMenuItem.Text = "Model Options"
        '
        'FlameSpreadToolStripMenuItem
        '
        Me.FlameSpreadToolStripMenuItem.Name = "FlameSpreadToolStripMenuItem"
        Me.FlameSpreadToolStripMenuItem.Text = "Flame Spread (Quintiere)"
        '
        'EndPointsToolStripMenuItem
        '
        Me.EndPointsToolStripMenuItem.Name = "EndPointsToolStripMenuItem"
        Me.EndPointsToolStripMenuItem.Text = "Tenability End Points"
        '
        'OutputVariablesToolStripMenuItem
        '
        Me.OutputVariablesToolStripMenuItem.Name = "OutputVariablesToolStripMenuItem"
        Me.OutputVariablesToolStripMenuItem.Text = "Report Variables"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Input Files (*.xml)|*.xml|All Files (*.*)|*.*"
        Me.OpenFileDialog1.Title = "Open Input File"
        '
        'RunTimer
        '
        Me.RunTimer.Interval = 500
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel3, Me.ToolStripStatusLabel4})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 678)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1000, 22)
        Me.StatusStrip1.TabIndex = 1
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(0, 17)
        '
        'MDIFrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MDIFrmMain"
        Me.Text = "B-RISK"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenBaseModelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveBaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenInputFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResultsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TextReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GraphsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PlumeFlowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VentFireToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CeilingJetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NHLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NHLSurfacesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OutputXMLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SmokeviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ModelOptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FlameSpreadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EndPointsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OutputVariablesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents RunTimer As System.Windows.Forms.Timer
    Friend WithEvents RiskSimulatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NZBCVM2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuQuintiereGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuConeHRR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
End Class
