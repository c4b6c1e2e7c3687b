<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPopulate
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
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtGridSize = New System.Windows.Forms.TextBox()
        Me.txtVentClearance = New System.Windows.Forms.TextBox()
        Me.updown_itcounter = New System.Windows.Forms.NumericUpDown()
        Me.cmdPopulate = New System.Windows.Forms.Button()
        CType(Me.updown_itcounter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(12, 12)
        Me.RadioButton1.Size = New System.Drawing.Size(290, 20)
        Me.RadioButton1.Text = "Populate automatically"
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.Name = "RadioButton1"
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(12, 35)
        Me.RadioButton2.Size = New System.Drawing.Size(290, 20)
        Me.RadioButton2.Text = "Do not populate automatically"
        Me.RadioButton2.Checked = True
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.Name = "RadioButton2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 67)
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.Text = "Grid size"
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 93)
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.Text = "Vent clearance"
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 119)
        Me.Label3.Size = New System.Drawing.Size(0, 13)
        Me.Label3.Text = "Iteration"
        Me.Label3.Name = "Label3"
        '
        'txtGridSize
        '
        Me.txtGridSize.Location = New System.Drawing.Point(140, 64)
        Me.txtGridSize.Size = New System.Drawing.Size(100, 20)
        Me.txtGridSize.TabIndex = 2
        Me.txtGridSize.Name = "txtGridSize"
        '
        'txtVentClearance
        '
        Me.txtVentClearance.Location = New System.Drawing.Point(140, 90)
        Me.txtVentClearance.Size = New System.Drawing.Size(100, 20)
        Me.txtVentClearance.TabIndex = 3
        Me.txtVentClearance.Name = "txtVentClearance"
        '
        'updown_itcounter
        '
        Me.updown_itcounter.Location = New System.Drawing.Point(140, 116)
        Me.updown_itcounter.Size = New System.Drawing.Size(100, 20)
        Me.updown_itcounter.TabIndex = 4
        Me.updown_itcounter.Name = "updown_itcounter"
        '
        'cmdPopulate
        '
        Me.cmdPopulate.Location = New System.Drawing.Point(12, 150)
        Me.cmdPopulate.Size = New System.Drawing.Size(100, 25)
        Me.cmdPopulate.Text = "Populate"
        Me.cmdPopulate.UseVisualStyleBackColor = True
        Me.cmdPopulate.TabIndex = 5
        Me.cmdPopulate.Name = "cmdPopulate"
        '
        'frmPopulate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(320, 200)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtGridSize)
        Me.Controls.Add(Me.txtVentClearance)
        Me.Controls.Add(Me.updown_itcounter)
        Me.Controls.Add(Me.cmdPopulate)
        Me.Name = "frmPopulate"
        Me.Text = "Populate Rooms and Objects"
        CType(Me.updown_itcounter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtGridSize As System.Windows.Forms.TextBox
    Friend WithEvents txtVentClearance As System.Windows.Forms.TextBox
    Friend WithEvents updown_itcounter As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmdPopulate As System.Windows.Forms.Button
End Class
