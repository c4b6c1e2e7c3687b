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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSprReliability = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSprSuppressProb = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSprCoolingCoeff = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.Text = "Reliability"
        Me.Label1.Name = "Label1"
        '
        'txtSprReliability
        '
        Me.txtSprReliability.Location = New System.Drawing.Point(180, 12)
        Me.txtSprReliability.Size = New System.Drawing.Size(100, 20)
        Me.txtSprReliability.TabIndex = 0
        Me.txtSprReliability.Name = "txtSprReliability"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.Text = "Suppression probability"
        Me.Label2.Name = "Label2"
        '
        'txtSprSuppressProb
        '
        Me.txtSprSuppressProb.Location = New System.Drawing.Point(180, 38)
        Me.txtSprSuppressProb.Size = New System.Drawing.Size(100, 20)
        Me.txtSprSuppressProb.TabIndex = 1
        Me.txtSprSuppressProb.Name = "txtSprSuppressProb"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 67)
        Me.Label3.Size = New System.Drawing.Size(0, 13)
        Me.Label3.Text = "Cooling coefficient"
        Me.Label3.Name = "Label3"
        '
        'txtSprCoolingCoeff
        '
        Me.txtSprCoolingCoeff.Location = New System.Drawing.Point(180, 64)
        Me.txtSprCoolingCoeff.Size = New System.Drawing.Size(100, 20)
        Me.txtSprCoolingCoeff.TabIndex = 2
        Me.txtSprCoolingCoeff.Name = "txtSprCoolingCoeff"
        '
        'frmSprinklerList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(300, 100)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtSprReliability)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtSprSuppressProb)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtSprCoolingCoeff)
        Me.Name = "frmSprinklerList"
        Me.Text = "Sprinklers"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSprReliability As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSprSuppressProb As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtSprCoolingCoeff As System.Windows.Forms.TextBox
End Class
