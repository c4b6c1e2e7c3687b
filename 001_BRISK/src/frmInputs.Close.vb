Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Closing only hides the form, so the instance and the values typed into its boxes remain for
    ''' the next time it is shown.
    ''' </summary>
    Private Sub CloseToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CloseToolStripMenuItem.Click

        Chart1.Visible = False
        Chart2.Visible = False
        Chart3.Visible = False
        ' Sending the panel to the back of the z-order keeps it from covering other controls once
        ' the charts are hidden.
        Panel1.SendToBack()

        ToolStrip1.Show()
        MenuStrip1.Show()
        Label19.Visible = False '# of runs for histograms
        Label40.Visible = False 'numericupdown1 label
        Label45.Visible = False 'room runs
        Label18.Visible = False 'iterations
        NumericUpDown1.Visible = False 'events
        NumericUpDownRoom.Visible = False 'runs
        NumericUpDown_Bins.Visible = False 'bins
        IterationUpDown.Visible = False 'iterations
        NumericUpDownCounter.Visible = False 'Counter Textbox
        Label3.Visible = False 'Counter Textbox Label
        PageToolStripMenuItem.Visible = False
        PrintPreviewToolStripMenuItem.Visible = False
        PrintToolStripMenuItem.Visible = False
        ToolStrip1.Visible = True

        ' The settings are copied after the display is reset and before hiding. If any conversion
        ' of this text throws, for example empty text into a numeric setting, the charts are
        ' already hidden but the form stays open.
        SimTime = txtSimTime.Text
        NumberIterations = txtNumberIterations.Text
        seed = txtSeed.Text

        ' Copy Inputs from Integration tab into Global
        ExcelInterval = txtExcelInterval.Text
        DisplayInterval = txtDisplayInterval.Text

        ' Hide does not dispose the form, unlike Close.
        Me.Hide()
    End Sub

End Class
