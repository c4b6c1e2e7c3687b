Partial Class frmInputs
    Inherits System.Windows.Forms.Form

    Friend WithEvents WallVentsToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents OpeningTimeToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents OpeningDurationToolStripMenuItem1 As ToolStripMenuItem
End Class
