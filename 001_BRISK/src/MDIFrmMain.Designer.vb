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
        Me.SaveBaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveBaseToolStripMenuItem, Me.RiskSimulatorToolStripMenuItem, Me.NZBCVM2ToolStripMenuItem, Me.mnuQuintiereGraph, Me.mnuConeHRR})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1000, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'SaveBaseToolStripMenuItem
        '
        Me.SaveBaseToolStripMenuItem.Name = "SaveBaseToolStripMenuItem"
        Me.SaveBaseToolStripMenuItem.Text = "Save Base Model"
        '
        'RiskSimulatorToolStripMenuItem
        '
        Me.RiskSimulatorToolStripMenuItem.Checked = True
        Me.RiskSimulatorToolStripMenuItem.CheckOnClick = True
        Me.RiskSimulatorToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RiskSimulatorToolStripMenuItem.Name = "RiskSimulatorToolStripMenuItem"
        Me.RiskSimulatorToolStripMenuItem.Text = "Risk Simulator"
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
        Me.mnuQuintiereGraph.Text = "Quintiere Graph"
        '
        'mnuConeHRR
        '
        Me.mnuConeHRR.Visible = False
        Me.mnuConeHRR.Name = "mnuConeHRR"
        Me.mnuConeHRR.Text = "Cone HRR"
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
    Friend WithEvents SaveBaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RiskSimulatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NZBCVM2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuQuintiereGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuConeHRR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
End Class
