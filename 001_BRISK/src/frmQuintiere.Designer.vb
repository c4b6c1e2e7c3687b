<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQuintiere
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
        Me.optUseOneCurve = New System.Windows.Forms.RadioButton()
        Me.chkSpreadAdjacentRoom = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'optUseOneCurve
        '
        Me.optUseOneCurve.Location = New System.Drawing.Point(12, 12)
        Me.optUseOneCurve.Size = New System.Drawing.Size(290, 20)
        Me.optUseOneCurve.Text = "Use one cone curve for all heat fluxes"
        Me.optUseOneCurve.TabIndex = 0
        Me.optUseOneCurve.Name = "optUseOneCurve"
        '
        'chkSpreadAdjacentRoom
        '
        Me.chkSpreadAdjacentRoom.Location = New System.Drawing.Point(12, 38)
        Me.chkSpreadAdjacentRoom.Size = New System.Drawing.Size(290, 20)
        Me.chkSpreadAdjacentRoom.Text = "Spread to adjacent room"
        Me.chkSpreadAdjacentRoom.TabIndex = 1
        Me.chkSpreadAdjacentRoom.Name = "chkSpreadAdjacentRoom"
        '
        'frmQuintiere
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(320, 80)
        Me.Controls.Add(Me.optUseOneCurve)
        Me.Controls.Add(Me.chkSpreadAdjacentRoom)
        Me.Name = "frmQuintiere"
        Me.Text = "Flame Spread (Quintiere)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents optUseOneCurve As System.Windows.Forms.RadioButton
    Friend WithEvents chkSpreadAdjacentRoom As System.Windows.Forms.CheckBox
End Class
