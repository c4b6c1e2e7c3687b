<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEndPoints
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
        Me.lblFED = New System.Windows.Forms.Label()
        Me.lblTarget = New System.Windows.Forms.Label()
        Me.lblTemp = New System.Windows.Forms.Label()
        Me.lblVisibility = New System.Windows.Forms.Label()
        Me.lblConvect = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblFED
        '
        Me.lblFED.AutoSize = True
        Me.lblFED.Location = New System.Drawing.Point(12, 12)
        Me.lblFED.Size = New System.Drawing.Size(0, 13)
        Me.lblFED.TabIndex = 0
        Me.lblFED.Name = "lblFED"
        '
        'lblTarget
        '
        Me.lblTarget.AutoSize = True
        Me.lblTarget.Location = New System.Drawing.Point(12, 38)
        Me.lblTarget.Size = New System.Drawing.Size(0, 13)
        Me.lblTarget.TabIndex = 1
        Me.lblTarget.Name = "lblTarget"
        '
        'lblTemp
        '
        Me.lblTemp.AutoSize = True
        Me.lblTemp.Location = New System.Drawing.Point(12, 64)
        Me.lblTemp.Size = New System.Drawing.Size(0, 13)
        Me.lblTemp.TabIndex = 2
        Me.lblTemp.Name = "lblTemp"
        '
        'lblVisibility
        '
        Me.lblVisibility.AutoSize = True
        Me.lblVisibility.Location = New System.Drawing.Point(12, 90)
        Me.lblVisibility.Size = New System.Drawing.Size(0, 13)
        Me.lblVisibility.TabIndex = 3
        Me.lblVisibility.Name = "lblVisibility"
        '
        'lblConvect
        '
        Me.lblConvect.AutoSize = True
        Me.lblConvect.Location = New System.Drawing.Point(12, 116)
        Me.lblConvect.Size = New System.Drawing.Size(0, 13)
        Me.lblConvect.TabIndex = 4
        Me.lblConvect.Name = "lblConvect"
        '
        'frmEndPoints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 160)
        Me.Controls.Add(Me.lblFED)
        Me.Controls.Add(Me.lblTarget)
        Me.Controls.Add(Me.lblTemp)
        Me.Controls.Add(Me.lblVisibility)
        Me.Controls.Add(Me.lblConvect)
        Me.Name = "frmEndPoints"
        Me.Text = "Tenability End Points"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblFED As System.Windows.Forms.Label
    Friend WithEvents lblTarget As System.Windows.Forms.Label
    Friend WithEvents lblTemp As System.Windows.Forms.Label
    Friend WithEvents lblVisibility As System.Windows.Forms.Label
    Friend WithEvents lblConvect As System.Windows.Forms.Label
End Class
