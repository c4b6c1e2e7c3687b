<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSprinklerList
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
        Me.txtSprReliability = New System.Windows.Forms.TextBox()
        Me.txtSprSuppressProb = New System.Windows.Forms.TextBox()
        Me.txtSprCoolingCoeff = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtSprReliability
        '
        Me.txtSprReliability.Location = New System.Drawing.Point(12, 12)
        Me.txtSprReliability.Size = New System.Drawing.Size(100, 20)
        Me.txtSprReliability.TabIndex = 0
        Me.txtSprReliability.Name = "txtSprReliability"
        '
        'txtSprSuppressProb
        '
        Me.txtSprSuppressProb.Location = New System.Drawing.Point(12, 38)
        Me.txtSprSuppressProb.Size = New System.Drawing.Size(100, 20)
        Me.txtSprSuppressProb.TabIndex = 1
        Me.txtSprSuppressProb.Name = "txtSprSuppressProb"
        '
        'txtSprCoolingCoeff
        '
        Me.txtSprCoolingCoeff.Location = New System.Drawing.Point(12, 64)
        Me.txtSprCoolingCoeff.Size = New System.Drawing.Size(100, 20)
        Me.txtSprCoolingCoeff.TabIndex = 2
        Me.txtSprCoolingCoeff.Name = "txtSprCoolingCoeff"
        '
        'frmSprinklerList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(260, 100)
        Me.Controls.Add(Me.txtSprReliability)
        Me.Controls.Add(Me.txtSprSuppressProb)
        Me.Controls.Add(Me.txtSprCoolingCoeff)
        Me.Name = "frmSprinklerList"
        Me.Text = "Sprinklers"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtSprReliability As System.Windows.Forms.TextBox
    Friend WithEvents txtSprSuppressProb As System.Windows.Forms.TextBox
    Friend WithEvents txtSprCoolingCoeff As System.Windows.Forms.TextBox
End Class
