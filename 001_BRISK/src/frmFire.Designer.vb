<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFire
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
        Me.lstObjectLocation = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'lstObjectLocation
        '
        Me.lstObjectLocation.FormattingEnabled = True
        Me.lstObjectLocation.Items.AddRange(New Object() {"Centre", "Wall", "Corner"})
        Me.lstObjectLocation.Location = New System.Drawing.Point(12, 12)
        Me.lstObjectLocation.Size = New System.Drawing.Size(120, 43)
        Me.lstObjectLocation.TabIndex = 0
        Me.lstObjectLocation.Name = "lstObjectLocation"
        '
        'frmFire
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(260, 100)
        Me.Controls.Add(Me.lstObjectLocation)
        Me.Name = "frmFire"
        Me.Text = "Fire"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lstObjectLocation As System.Windows.Forms.ListBox
End Class
