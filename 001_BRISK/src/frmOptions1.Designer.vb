<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions1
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
        Me.txtNodes = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray()
        Me.grpFlashover = New System.Windows.Forms.GroupBox()
        Me.optPostFlashover = New System.Windows.Forms.RadioButton()
        Me.OptPreFlashover = New System.Windows.Forms.RadioButton()
        Me.grpFlameSpread = New System.Windows.Forms.GroupBox()
        Me.optKarlsson = New System.Windows.Forms.RadioButton()
        Me.optQuintiere = New System.Windows.Forms.RadioButton()
        Me.optRCNone = New System.Windows.Forms.RadioButton()
        Me.grpActivity = New System.Windows.Forms.GroupBox()
        Me.optAtRest = New System.Windows.Forms.RadioButton()
        Me.optLightWork = New System.Windows.Forms.RadioButton()
        Me.optHeavyWork = New System.Windows.Forms.RadioButton()
        Me.grpSign = New System.Windows.Forms.GroupBox()
        Me.optIlluminatedSign = New System.Windows.Forms.RadioButton()
        Me.optReflectiveSign = New System.Windows.Forms.RadioButton()
        Me.grpPlume = New System.Windows.Forms.GroupBox()
        Me.optMcCaffrey = New System.Windows.Forms.RadioButton()
        Me.optStrongPlume = New System.Windows.Forms.RadioButton()
        Me.grpSolver = New System.Windows.Forms.GroupBox()
        Me.optLUdecom = New System.Windows.Forms.RadioButton()
        Me.optGaussJor = New System.Windows.Forms.RadioButton()
        Me.grpEnhance = New System.Windows.Forms.GroupBox()
        Me.optEnhanceOn = New System.Windows.Forms.RadioButton()
        Me.optEnhanceOff = New System.Windows.Forms.RadioButton()
        Me.grpCO = New System.Windows.Forms.GroupBox()
        Me.optCOman = New System.Windows.Forms.RadioButton()
        Me.grpSoot = New System.Windows.Forms.GroupBox()
        Me.optSootman = New System.Windows.Forms.RadioButton()
        Me.chkHCNcalc = New System.Windows.Forms.CheckBox()
        Me.chkWallFlowDisable = New System.Windows.Forms.CheckBox()
        Me.cboABSCoeff = New System.Windows.Forms.ComboBox()
        Me.txtInteriorTemp = New System.Windows.Forms.TextBox()
        Me.txtExteriorTemp = New System.Windows.Forms.TextBox()
        Me.txtnC = New System.Windows.Forms.TextBox()
        Me.txtnH = New System.Windows.Forms.TextBox()
        Me.txtnO = New System.Windows.Forms.TextBox()
        Me.txtnN = New System.Windows.Forms.TextBox()
        Me.txtStoich = New System.Windows.Forms.TextBox()
        Me.txtFuelThickness = New System.Windows.Forms.TextBox()
        Me.txtStickSpacing = New System.Windows.Forms.TextBox()
        Me.txtCribheight = New System.Windows.Forms.TextBox()
        Me.txtExcessFuelFactor = New System.Windows.Forms.TextBox()
        Me.txtErrorControl = New System.Windows.Forms.TextBox()
        Me.txtErrorControlVentFlow = New System.Windows.Forms.TextBox()
        Me.txtFlameLengthPower = New System.Windows.Forms.TextBox()
        Me.txtBurnerWidth = New System.Windows.Forms.TextBox()
        Me.txtFlameAreaConstant = New System.Windows.Forms.TextBox()
        Me.txtCeilingHeatFlux = New System.Windows.Forms.TextBox()
        Me.txtWallHeatFlux = New System.Windows.Forms.TextBox()
        Me.txtEmissionCoefficient = New System.Windows.Forms.TextBox()
        Me.txtpreCO = New System.Windows.Forms.TextBox()
        Me.txtpostCO = New System.Windows.Forms.TextBox()
        Me.txtpreSoot = New System.Windows.Forms.TextBox()
        Me.txtPostSoot = New System.Windows.Forms.TextBox()
        Me.txtSootAlpha = New System.Windows.Forms.TextBox()
        Me.txtSootEps = New System.Windows.Forms.TextBox()
        Me._txtNodes_0 = New System.Windows.Forms.TextBox()
        Me._txtNodes_1 = New System.Windows.Forms.TextBox()
        Me._txtNodes_2 = New System.Windows.Forms.TextBox()
        Me.grpFlashover.SuspendLayout()
        Me.grpFlameSpread.SuspendLayout()
        Me.grpActivity.SuspendLayout()
        Me.grpSign.SuspendLayout()
        Me.grpPlume.SuspendLayout()
        Me.grpSolver.SuspendLayout()
        Me.grpEnhance.SuspendLayout()
        Me.grpCO.SuspendLayout()
        Me.grpSoot.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpFlashover
        '
        Me.grpFlashover.Controls.Add(Me.optPostFlashover)
        Me.grpFlashover.Controls.Add(Me.OptPreFlashover)
        Me.grpFlashover.Location = New System.Drawing.Point(12, 12)
        Me.grpFlashover.Name = "grpFlashover"
        Me.grpFlashover.Size = New System.Drawing.Size(240, 70)
        Me.grpFlashover.TabIndex = 0
        Me.grpFlashover.TabStop = False
        Me.grpFlashover.Text = "Burning objects"
        '
        'optPostFlashover
        '
        Me.optPostFlashover.Location = New System.Drawing.Point(8, 18)
        Me.optPostFlashover.Size = New System.Drawing.Size(224, 20)
        Me.optPostFlashover.Text = "Post-flashover"
        Me.optPostFlashover.TabIndex = 0
        Me.optPostFlashover.Name = "optPostFlashover"
        '
        'OptPreFlashover
        '
        Me.OptPreFlashover.Location = New System.Drawing.Point(8, 41)
        Me.OptPreFlashover.Size = New System.Drawing.Size(224, 20)
        Me.OptPreFlashover.Text = "Pre-flashover"
        Me.OptPreFlashover.Checked = True
        Me.OptPreFlashover.TabIndex = 1
        Me.OptPreFlashover.Name = "OptPreFlashover"
        '
        'grpFlameSpread
        '
        Me.grpFlameSpread.Controls.Add(Me.optKarlsson)
        Me.grpFlameSpread.Controls.Add(Me.optQuintiere)
        Me.grpFlameSpread.Controls.Add(Me.optRCNone)
        Me.grpFlameSpread.Location = New System.Drawing.Point(12, 88)
        Me.grpFlameSpread.Name = "grpFlameSpread"
        Me.grpFlameSpread.Size = New System.Drawing.Size(240, 93)
        Me.grpFlameSpread.TabIndex = 1
        Me.grpFlameSpread.TabStop = False
        Me.grpFlameSpread.Text = "Wall and ceiling flame spread"
        '
        'optKarlsson
        '
        Me.optKarlsson.Location = New System.Drawing.Point(8, 18)
        Me.optKarlsson.Size = New System.Drawing.Size(224, 20)
        Me.optKarlsson.Text = "Karlsson"
        Me.optKarlsson.TabIndex = 0
        Me.optKarlsson.Name = "optKarlsson"
        '
        'optQuintiere
        '
        Me.optQuintiere.Location = New System.Drawing.Point(8, 41)
        Me.optQuintiere.Size = New System.Drawing.Size(224, 20)
        Me.optQuintiere.Text = "Quintiere"
        Me.optQuintiere.TabIndex = 1
        Me.optQuintiere.Name = "optQuintiere"
        '
        'optRCNone
        '
        Me.optRCNone.Location = New System.Drawing.Point(8, 64)
        Me.optRCNone.Size = New System.Drawing.Size(224, 20)
        Me.optRCNone.Text = "None"
        Me.optRCNone.Checked = True
        Me.optRCNone.TabIndex = 2
        Me.optRCNone.Name = "optRCNone"
        '
        'grpActivity
        '
        Me.grpActivity.Controls.Add(Me.optAtRest)
        Me.grpActivity.Controls.Add(Me.optLightWork)
        Me.grpActivity.Controls.Add(Me.optHeavyWork)
        Me.grpActivity.Location = New System.Drawing.Point(12, 187)
        Me.grpActivity.Name = "grpActivity"
        Me.grpActivity.Size = New System.Drawing.Size(240, 93)
        Me.grpActivity.TabIndex = 2
        Me.grpActivity.TabStop = False
        Me.grpActivity.Text = "Occupant activity (FED)"
        '
        'optAtRest
        '
        Me.optAtRest.Location = New System.Drawing.Point(8, 18)
        Me.optAtRest.Size = New System.Drawing.Size(224, 20)
        Me.optAtRest.Text = "At rest"
        Me.optAtRest.TabIndex = 0
        Me.optAtRest.Name = "optAtRest"
        '
        'optLightWork
        '
        Me.optLightWork.Location = New System.Drawing.Point(8, 41)
        Me.optLightWork.Size = New System.Drawing.Size(224, 20)
        Me.optLightWork.Text = "Light work"
        Me.optLightWork.Checked = True
        Me.optLightWork.TabIndex = 1
        Me.optLightWork.Name = "optLightWork"
        '
        'optHeavyWork
        '
        Me.optHeavyWork.Location = New System.Drawing.Point(8, 64)
        Me.optHeavyWork.Size = New System.Drawing.Size(224, 20)
        Me.optHeavyWork.Text = "Heavy work"
        Me.optHeavyWork.TabIndex = 2
        Me.optHeavyWork.Name = "optHeavyWork"
        '
        'grpSign
        '
        Me.grpSign.Controls.Add(Me.optIlluminatedSign)
        Me.grpSign.Controls.Add(Me.optReflectiveSign)
        Me.grpSign.Location = New System.Drawing.Point(12, 286)
        Me.grpSign.Name = "grpSign"
        Me.grpSign.Size = New System.Drawing.Size(240, 70)
        Me.grpSign.TabIndex = 3
        Me.grpSign.TabStop = False
        Me.grpSign.Text = "Exit sign (visibility)"
        '
        'optIlluminatedSign
        '
        Me.optIlluminatedSign.Location = New System.Drawing.Point(8, 18)
        Me.optIlluminatedSign.Size = New System.Drawing.Size(224, 20)
        Me.optIlluminatedSign.Text = "Illuminated"
        Me.optIlluminatedSign.TabIndex = 0
        Me.optIlluminatedSign.Name = "optIlluminatedSign"
        '
        'optReflectiveSign
        '
        Me.optReflectiveSign.Location = New System.Drawing.Point(8, 41)
        Me.optReflectiveSign.Size = New System.Drawing.Size(224, 20)
        Me.optReflectiveSign.Text = "Reflective"
        Me.optReflectiveSign.Checked = True
        Me.optReflectiveSign.TabIndex = 1
        Me.optReflectiveSign.Name = "optReflectiveSign"
        '
        'grpPlume
        '
        Me.grpPlume.Controls.Add(Me.optMcCaffrey)
        Me.grpPlume.Controls.Add(Me.optStrongPlume)
        Me.grpPlume.Location = New System.Drawing.Point(12, 362)
        Me.grpPlume.Name = "grpPlume"
        Me.grpPlume.Size = New System.Drawing.Size(240, 70)
        Me.grpPlume.TabIndex = 4
        Me.grpPlume.TabStop = False
        Me.grpPlume.Text = "Plume"
        '
        'optMcCaffrey
        '
        Me.optMcCaffrey.Location = New System.Drawing.Point(8, 18)
        Me.optMcCaffrey.Size = New System.Drawing.Size(224, 20)
        Me.optMcCaffrey.Text = "McCaffrey"
        Me.optMcCaffrey.Checked = True
        Me.optMcCaffrey.TabIndex = 0
        Me.optMcCaffrey.Name = "optMcCaffrey"
        '
        'optStrongPlume
        '
        Me.optStrongPlume.Location = New System.Drawing.Point(8, 41)
        Me.optStrongPlume.Size = New System.Drawing.Size(224, 20)
        Me.optStrongPlume.Text = "Strong plume"
        Me.optStrongPlume.TabIndex = 1
        Me.optStrongPlume.Name = "optStrongPlume"
        '
        'grpSolver
        '
        Me.grpSolver.Controls.Add(Me.optLUdecom)
        Me.grpSolver.Controls.Add(Me.optGaussJor)
        Me.grpSolver.Location = New System.Drawing.Point(12, 438)
        Me.grpSolver.Name = "grpSolver"
        Me.grpSolver.Size = New System.Drawing.Size(240, 70)
        Me.grpSolver.TabIndex = 5
        Me.grpSolver.TabStop = False
        Me.grpSolver.Text = "Matrix inversion"
        '
        'optLUdecom
        '
        Me.optLUdecom.Location = New System.Drawing.Point(8, 18)
        Me.optLUdecom.Size = New System.Drawing.Size(224, 20)
        Me.optLUdecom.Text = "LU decomposition"
        Me.optLUdecom.Checked = True
        Me.optLUdecom.TabIndex = 0
        Me.optLUdecom.Name = "optLUdecom"
        '
        'optGaussJor
        '
        Me.optGaussJor.Location = New System.Drawing.Point(8, 41)
        Me.optGaussJor.Size = New System.Drawing.Size(224, 20)
        Me.optGaussJor.Text = "Gauss-Jordan"
        Me.optGaussJor.TabIndex = 1
        Me.optGaussJor.Name = "optGaussJor"
        '
        'grpEnhance
        '
        Me.grpEnhance.Controls.Add(Me.optEnhanceOn)
        Me.grpEnhance.Controls.Add(Me.optEnhanceOff)
        Me.grpEnhance.Location = New System.Drawing.Point(262, 12)
        Me.grpEnhance.Name = "grpEnhance"
        Me.grpEnhance.Size = New System.Drawing.Size(240, 70)
        Me.grpEnhance.TabIndex = 6
        Me.grpEnhance.TabStop = False
        Me.grpEnhance.Text = "Enhanced flame spread"
        '
        'optEnhanceOn
        '
        Me.optEnhanceOn.Location = New System.Drawing.Point(8, 18)
        Me.optEnhanceOn.Size = New System.Drawing.Size(224, 20)
        Me.optEnhanceOn.Text = "On"
        Me.optEnhanceOn.TabIndex = 0
        Me.optEnhanceOn.Name = "optEnhanceOn"
        '
        'optEnhanceOff
        '
        Me.optEnhanceOff.Location = New System.Drawing.Point(8, 41)
        Me.optEnhanceOff.Size = New System.Drawing.Size(224, 20)
        Me.optEnhanceOff.Text = "Off"
        Me.optEnhanceOff.Checked = True
        Me.optEnhanceOff.TabIndex = 1
        Me.optEnhanceOff.Name = "optEnhanceOff"
        '
        'grpCO
        '
        Me.grpCO.Controls.Add(Me.optCOman)
        Me.grpCO.Location = New System.Drawing.Point(262, 88)
        Me.grpCO.Name = "grpCO"
        Me.grpCO.Size = New System.Drawing.Size(240, 47)
        Me.grpCO.TabIndex = 7
        Me.grpCO.TabStop = False
        Me.grpCO.Text = "CO yield"
        '
        'optCOman
        '
        Me.optCOman.Location = New System.Drawing.Point(8, 18)
        Me.optCOman.Size = New System.Drawing.Size(224, 20)
        Me.optCOman.Text = "Pre/post-flashover yields set by user"
        Me.optCOman.TabIndex = 0
        Me.optCOman.Name = "optCOman"
        '
        'grpSoot
        '
        Me.grpSoot.Controls.Add(Me.optSootman)
        Me.grpSoot.Location = New System.Drawing.Point(262, 141)
        Me.grpSoot.Name = "grpSoot"
        Me.grpSoot.Size = New System.Drawing.Size(240, 47)
        Me.grpSoot.TabIndex = 8
        Me.grpSoot.TabStop = False
        Me.grpSoot.Text = "Soot yield"
        '
        'optSootman
        '
        Me.optSootman.Location = New System.Drawing.Point(8, 18)
        Me.optSootman.Size = New System.Drawing.Size(224, 20)
        Me.optSootman.Text = "Pre/post-flashover yields set by user"
        Me.optSootman.TabIndex = 0
        Me.optSootman.Name = "optSootman"
        '
        'chkHCNcalc
        '
        Me.chkHCNcalc.Location = New System.Drawing.Point(262, 194)
        Me.chkHCNcalc.Size = New System.Drawing.Size(240, 20)
        Me.chkHCNcalc.Text = "Calculate HCN"
        Me.chkHCNcalc.TabIndex = 9
        Me.chkHCNcalc.Name = "chkHCNcalc"
        '
        'chkWallFlowDisable
        '
        Me.chkWallFlowDisable.Location = New System.Drawing.Point(262, 218)
        Me.chkWallFlowDisable.Size = New System.Drawing.Size(240, 20)
        Me.chkWallFlowDisable.Text = "Disable wall flow"
        Me.chkWallFlowDisable.TabIndex = 10
        Me.chkWallFlowDisable.Name = "chkWallFlowDisable"
        '
        'cboABSCoeff
        '
        Me.cboABSCoeff.Location = New System.Drawing.Point(262, 242)
        Me.cboABSCoeff.Size = New System.Drawing.Size(240, 21)
        Me.cboABSCoeff.TabIndex = 11
        Me.cboABSCoeff.Name = "cboABSCoeff"
        '
        'txtInteriorTemp
        '
        Me.txtInteriorTemp.Location = New System.Drawing.Point(520, 12)
        Me.txtInteriorTemp.Size = New System.Drawing.Size(100, 20)
        Me.txtInteriorTemp.TabIndex = 12
        Me.txtInteriorTemp.Name = "txtInteriorTemp"
        '
        'txtExteriorTemp
        '
        Me.txtExteriorTemp.Location = New System.Drawing.Point(520, 33)
        Me.txtExteriorTemp.Size = New System.Drawing.Size(100, 20)
        Me.txtExteriorTemp.TabIndex = 13
        Me.txtExteriorTemp.Name = "txtExteriorTemp"
        '
        'txtnC
        '
        Me.txtnC.Location = New System.Drawing.Point(520, 54)
        Me.txtnC.Size = New System.Drawing.Size(100, 20)
        Me.txtnC.TabIndex = 14
        Me.txtnC.Name = "txtnC"
        '
        'txtnH
        '
        Me.txtnH.Location = New System.Drawing.Point(520, 75)
        Me.txtnH.Size = New System.Drawing.Size(100, 20)
        Me.txtnH.TabIndex = 15
        Me.txtnH.Name = "txtnH"
        '
        'txtnO
        '
        Me.txtnO.Location = New System.Drawing.Point(520, 96)
        Me.txtnO.Size = New System.Drawing.Size(100, 20)
        Me.txtnO.TabIndex = 16
        Me.txtnO.Name = "txtnO"
        '
        'txtnN
        '
        Me.txtnN.Location = New System.Drawing.Point(520, 117)
        Me.txtnN.Size = New System.Drawing.Size(100, 20)
        Me.txtnN.TabIndex = 17
        Me.txtnN.Name = "txtnN"
        '
        'txtStoich
        '
        Me.txtStoich.Location = New System.Drawing.Point(520, 138)
        Me.txtStoich.Size = New System.Drawing.Size(100, 20)
        Me.txtStoich.TabIndex = 18
        Me.txtStoich.Name = "txtStoich"
        '
        'txtFuelThickness
        '
        Me.txtFuelThickness.Location = New System.Drawing.Point(520, 159)
        Me.txtFuelThickness.Size = New System.Drawing.Size(100, 20)
        Me.txtFuelThickness.TabIndex = 19
        Me.txtFuelThickness.Name = "txtFuelThickness"
        '
        'txtStickSpacing
        '
        Me.txtStickSpacing.Location = New System.Drawing.Point(520, 180)
        Me.txtStickSpacing.Size = New System.Drawing.Size(100, 20)
        Me.txtStickSpacing.TabIndex = 20
        Me.txtStickSpacing.Name = "txtStickSpacing"
        '
        'txtCribheight
        '
        Me.txtCribheight.Location = New System.Drawing.Point(520, 201)
        Me.txtCribheight.Size = New System.Drawing.Size(100, 20)
        Me.txtCribheight.TabIndex = 21
        Me.txtCribheight.Name = "txtCribheight"
        '
        'txtExcessFuelFactor
        '
        Me.txtExcessFuelFactor.Location = New System.Drawing.Point(520, 222)
        Me.txtExcessFuelFactor.Size = New System.Drawing.Size(100, 20)
        Me.txtExcessFuelFactor.TabIndex = 22
        Me.txtExcessFuelFactor.Name = "txtExcessFuelFactor"
        '
        'txtErrorControl
        '
        Me.txtErrorControl.Location = New System.Drawing.Point(520, 243)
        Me.txtErrorControl.Size = New System.Drawing.Size(100, 20)
        Me.txtErrorControl.TabIndex = 23
        Me.txtErrorControl.Name = "txtErrorControl"
        '
        'txtErrorControlVentFlow
        '
        Me.txtErrorControlVentFlow.Location = New System.Drawing.Point(520, 264)
        Me.txtErrorControlVentFlow.Size = New System.Drawing.Size(100, 20)
        Me.txtErrorControlVentFlow.TabIndex = 24
        Me.txtErrorControlVentFlow.Name = "txtErrorControlVentFlow"
        '
        'txtFlameLengthPower
        '
        Me.txtFlameLengthPower.Location = New System.Drawing.Point(520, 285)
        Me.txtFlameLengthPower.Size = New System.Drawing.Size(100, 20)
        Me.txtFlameLengthPower.TabIndex = 25
        Me.txtFlameLengthPower.Name = "txtFlameLengthPower"
        '
        'txtBurnerWidth
        '
        Me.txtBurnerWidth.Location = New System.Drawing.Point(520, 306)
        Me.txtBurnerWidth.Size = New System.Drawing.Size(100, 20)
        Me.txtBurnerWidth.TabIndex = 26
        Me.txtBurnerWidth.Name = "txtBurnerWidth"
        '
        'txtFlameAreaConstant
        '
        Me.txtFlameAreaConstant.Location = New System.Drawing.Point(520, 327)
        Me.txtFlameAreaConstant.Size = New System.Drawing.Size(100, 20)
        Me.txtFlameAreaConstant.TabIndex = 27
        Me.txtFlameAreaConstant.Name = "txtFlameAreaConstant"
        '
        'txtCeilingHeatFlux
        '
        Me.txtCeilingHeatFlux.Location = New System.Drawing.Point(520, 348)
        Me.txtCeilingHeatFlux.Size = New System.Drawing.Size(100, 20)
        Me.txtCeilingHeatFlux.TabIndex = 28
        Me.txtCeilingHeatFlux.Name = "txtCeilingHeatFlux"
        '
        'txtWallHeatFlux
        '
        Me.txtWallHeatFlux.Location = New System.Drawing.Point(520, 369)
        Me.txtWallHeatFlux.Size = New System.Drawing.Size(100, 20)
        Me.txtWallHeatFlux.TabIndex = 29
        Me.txtWallHeatFlux.Name = "txtWallHeatFlux"
        '
        'txtEmissionCoefficient
        '
        Me.txtEmissionCoefficient.Location = New System.Drawing.Point(520, 390)
        Me.txtEmissionCoefficient.Size = New System.Drawing.Size(100, 20)
        Me.txtEmissionCoefficient.TabIndex = 30
        Me.txtEmissionCoefficient.Name = "txtEmissionCoefficient"
        '
        'txtpreCO
        '
        Me.txtpreCO.Location = New System.Drawing.Point(520, 411)
        Me.txtpreCO.Size = New System.Drawing.Size(100, 20)
        Me.txtpreCO.TabIndex = 31
        Me.txtpreCO.Name = "txtpreCO"
        '
        'txtpostCO
        '
        Me.txtpostCO.Location = New System.Drawing.Point(520, 432)
        Me.txtpostCO.Size = New System.Drawing.Size(100, 20)
        Me.txtpostCO.TabIndex = 32
        Me.txtpostCO.Name = "txtpostCO"
        '
        'txtpreSoot
        '
        Me.txtpreSoot.Location = New System.Drawing.Point(520, 453)
        Me.txtpreSoot.Size = New System.Drawing.Size(100, 20)
        Me.txtpreSoot.TabIndex = 33
        Me.txtpreSoot.Name = "txtpreSoot"
        '
        'txtPostSoot
        '
        Me.txtPostSoot.Location = New System.Drawing.Point(520, 474)
        Me.txtPostSoot.Size = New System.Drawing.Size(100, 20)
        Me.txtPostSoot.TabIndex = 34
        Me.txtPostSoot.Name = "txtPostSoot"
        '
        'txtSootAlpha
        '
        Me.txtSootAlpha.Location = New System.Drawing.Point(520, 495)
        Me.txtSootAlpha.Size = New System.Drawing.Size(100, 20)
        Me.txtSootAlpha.TabIndex = 35
        Me.txtSootAlpha.Name = "txtSootAlpha"
        '
        'txtSootEps
        '
        Me.txtSootEps.Location = New System.Drawing.Point(520, 516)
        Me.txtSootEps.Size = New System.Drawing.Size(100, 20)
        Me.txtSootEps.TabIndex = 36
        Me.txtSootEps.Name = "txtSootEps"
        '
        '_txtNodes_0
        '
        Me._txtNodes_0.Location = New System.Drawing.Point(630, 12)
        Me._txtNodes_0.Size = New System.Drawing.Size(100, 20)
        Me._txtNodes_0.TabIndex = 37
        Me._txtNodes_0.Name = "_txtNodes_0"
        Me.txtNodes.SetIndex(Me._txtNodes_0, CType(0, Short))
        '
        '_txtNodes_1
        '
        Me._txtNodes_1.Location = New System.Drawing.Point(630, 33)
        Me._txtNodes_1.Size = New System.Drawing.Size(100, 20)
        Me._txtNodes_1.TabIndex = 38
        Me._txtNodes_1.Name = "_txtNodes_1"
        Me.txtNodes.SetIndex(Me._txtNodes_1, CType(1, Short))
        '
        '_txtNodes_2
        '
        Me._txtNodes_2.Location = New System.Drawing.Point(630, 54)
        Me._txtNodes_2.Size = New System.Drawing.Size(100, 20)
        Me._txtNodes_2.TabIndex = 39
        Me._txtNodes_2.Name = "_txtNodes_2"
        Me.txtNodes.SetIndex(Me._txtNodes_2, CType(2, Short))
        '
        'frmOptions1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 560)
        Me.Controls.Add(Me.grpFlashover)
        Me.Controls.Add(Me.grpFlameSpread)
        Me.Controls.Add(Me.grpActivity)
        Me.Controls.Add(Me.grpSign)
        Me.Controls.Add(Me.grpPlume)
        Me.Controls.Add(Me.grpSolver)
        Me.Controls.Add(Me.grpEnhance)
        Me.Controls.Add(Me.grpCO)
        Me.Controls.Add(Me.grpSoot)
        Me.Controls.Add(Me.chkHCNcalc)
        Me.Controls.Add(Me.chkWallFlowDisable)
        Me.Controls.Add(Me.cboABSCoeff)
        Me.Controls.Add(Me.txtInteriorTemp)
        Me.Controls.Add(Me.txtExteriorTemp)
        Me.Controls.Add(Me.txtnC)
        Me.Controls.Add(Me.txtnH)
        Me.Controls.Add(Me.txtnO)
        Me.Controls.Add(Me.txtnN)
        Me.Controls.Add(Me.txtStoich)
        Me.Controls.Add(Me.txtFuelThickness)
        Me.Controls.Add(Me.txtStickSpacing)
        Me.Controls.Add(Me.txtCribheight)
        Me.Controls.Add(Me.txtExcessFuelFactor)
        Me.Controls.Add(Me.txtErrorControl)
        Me.Controls.Add(Me.txtErrorControlVentFlow)
        Me.Controls.Add(Me.txtFlameLengthPower)
        Me.Controls.Add(Me.txtBurnerWidth)
        Me.Controls.Add(Me.txtFlameAreaConstant)
        Me.Controls.Add(Me.txtCeilingHeatFlux)
        Me.Controls.Add(Me.txtWallHeatFlux)
        Me.Controls.Add(Me.txtEmissionCoefficient)
        Me.Controls.Add(Me.txtpreCO)
        Me.Controls.Add(Me.txtpostCO)
        Me.Controls.Add(Me.txtpreSoot)
        Me.Controls.Add(Me.txtPostSoot)
        Me.Controls.Add(Me.txtSootAlpha)
        Me.Controls.Add(Me.txtSootEps)
        Me.Controls.Add(Me._txtNodes_0)
        Me.Controls.Add(Me._txtNodes_1)
        Me.Controls.Add(Me._txtNodes_2)
        Me.Name = "frmOptions1"
        Me.Text = "Model Options"
        Me.grpFlashover.ResumeLayout(False)
        Me.grpFlashover.PerformLayout()
        Me.grpFlameSpread.ResumeLayout(False)
        Me.grpFlameSpread.PerformLayout()
        Me.grpActivity.ResumeLayout(False)
        Me.grpActivity.PerformLayout()
        Me.grpSign.ResumeLayout(False)
        Me.grpSign.PerformLayout()
        Me.grpPlume.ResumeLayout(False)
        Me.grpPlume.PerformLayout()
        Me.grpSolver.ResumeLayout(False)
        Me.grpSolver.PerformLayout()
        Me.grpEnhance.ResumeLayout(False)
        Me.grpEnhance.PerformLayout()
        Me.grpCO.ResumeLayout(False)
        Me.grpCO.PerformLayout()
        Me.grpSoot.ResumeLayout(False)
        Me.grpSoot.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grpFlashover As System.Windows.Forms.GroupBox
    Friend WithEvents optPostFlashover As System.Windows.Forms.RadioButton
    Friend WithEvents OptPreFlashover As System.Windows.Forms.RadioButton
    Friend WithEvents grpFlameSpread As System.Windows.Forms.GroupBox
    Friend WithEvents optKarlsson As System.Windows.Forms.RadioButton
    Friend WithEvents optQuintiere As System.Windows.Forms.RadioButton
    Friend WithEvents optRCNone As System.Windows.Forms.RadioButton
    Friend WithEvents grpActivity As System.Windows.Forms.GroupBox
    Friend WithEvents optAtRest As System.Windows.Forms.RadioButton
    Friend WithEvents optLightWork As System.Windows.Forms.RadioButton
    Friend WithEvents optHeavyWork As System.Windows.Forms.RadioButton
    Friend WithEvents grpSign As System.Windows.Forms.GroupBox
    Friend WithEvents optIlluminatedSign As System.Windows.Forms.RadioButton
    Friend WithEvents optReflectiveSign As System.Windows.Forms.RadioButton
    Friend WithEvents grpPlume As System.Windows.Forms.GroupBox
    Friend WithEvents optMcCaffrey As System.Windows.Forms.RadioButton
    Friend WithEvents optStrongPlume As System.Windows.Forms.RadioButton
    Friend WithEvents grpSolver As System.Windows.Forms.GroupBox
    Friend WithEvents optLUdecom As System.Windows.Forms.RadioButton
    Friend WithEvents optGaussJor As System.Windows.Forms.RadioButton
    Friend WithEvents grpEnhance As System.Windows.Forms.GroupBox
    Friend WithEvents optEnhanceOn As System.Windows.Forms.RadioButton
    Friend WithEvents optEnhanceOff As System.Windows.Forms.RadioButton
    Friend WithEvents grpCO As System.Windows.Forms.GroupBox
    Friend WithEvents optCOman As System.Windows.Forms.RadioButton
    Friend WithEvents grpSoot As System.Windows.Forms.GroupBox
    Friend WithEvents optSootman As System.Windows.Forms.RadioButton
    Friend WithEvents chkHCNcalc As System.Windows.Forms.CheckBox
    Friend WithEvents chkWallFlowDisable As System.Windows.Forms.CheckBox
    Friend WithEvents cboABSCoeff As System.Windows.Forms.ComboBox
    Friend WithEvents txtInteriorTemp As System.Windows.Forms.TextBox
    Friend WithEvents txtExteriorTemp As System.Windows.Forms.TextBox
    Friend WithEvents txtnC As System.Windows.Forms.TextBox
    Friend WithEvents txtnH As System.Windows.Forms.TextBox
    Friend WithEvents txtnO As System.Windows.Forms.TextBox
    Friend WithEvents txtnN As System.Windows.Forms.TextBox
    Friend WithEvents txtStoich As System.Windows.Forms.TextBox
    Friend WithEvents txtFuelThickness As System.Windows.Forms.TextBox
    Friend WithEvents txtStickSpacing As System.Windows.Forms.TextBox
    Friend WithEvents txtCribheight As System.Windows.Forms.TextBox
    Friend WithEvents txtExcessFuelFactor As System.Windows.Forms.TextBox
    Friend WithEvents txtErrorControl As System.Windows.Forms.TextBox
    Friend WithEvents txtErrorControlVentFlow As System.Windows.Forms.TextBox
    Friend WithEvents txtFlameLengthPower As System.Windows.Forms.TextBox
    Friend WithEvents txtBurnerWidth As System.Windows.Forms.TextBox
    Friend WithEvents txtFlameAreaConstant As System.Windows.Forms.TextBox
    Friend WithEvents txtCeilingHeatFlux As System.Windows.Forms.TextBox
    Friend WithEvents txtWallHeatFlux As System.Windows.Forms.TextBox
    Friend WithEvents txtEmissionCoefficient As System.Windows.Forms.TextBox
    Friend WithEvents txtpreCO As System.Windows.Forms.TextBox
    Friend WithEvents txtpostCO As System.Windows.Forms.TextBox
    Friend WithEvents txtpreSoot As System.Windows.Forms.TextBox
    Friend WithEvents txtPostSoot As System.Windows.Forms.TextBox
    Friend WithEvents txtSootAlpha As System.Windows.Forms.TextBox
    Friend WithEvents txtSootEps As System.Windows.Forms.TextBox
    Friend WithEvents txtNodes As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    Friend WithEvents _txtNodes_0 As System.Windows.Forms.TextBox
    Friend WithEvents _txtNodes_1 As System.Windows.Forms.TextBox
    Friend WithEvents _txtNodes_2 As System.Windows.Forms.TextBox
End Class
