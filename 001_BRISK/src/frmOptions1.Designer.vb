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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboABSCoeff = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtInteriorTemp = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtExteriorTemp = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtnC = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtnH = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtnO = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtnN = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtStoich = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtFuelThickness = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtStickSpacing = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtCribheight = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtExcessFuelFactor = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtErrorControl = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtErrorControlVentFlow = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtFlameLengthPower = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtBurnerWidth = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtFlameAreaConstant = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtCeilingHeatFlux = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtWallHeatFlux = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtEmissionCoefficient = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtpreCO = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtpostCO = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtpreSoot = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtPostSoot = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtSootAlpha = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtSootEps = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me._txtNodes_0 = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me._txtNodes_1 = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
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
        Me.grpEnhance.Location = New System.Drawing.Point(12, 514)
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
        Me.grpCO.Location = New System.Drawing.Point(262, 12)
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
        Me.grpSoot.Location = New System.Drawing.Point(262, 65)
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
        Me.chkHCNcalc.Location = New System.Drawing.Point(262, 118)
        Me.chkHCNcalc.Size = New System.Drawing.Size(240, 20)
        Me.chkHCNcalc.Text = "Calculate HCN"
        Me.chkHCNcalc.TabIndex = 9
        Me.chkHCNcalc.Name = "chkHCNcalc"
        '
        'chkWallFlowDisable
        '
        Me.chkWallFlowDisable.Location = New System.Drawing.Point(262, 142)
        Me.chkWallFlowDisable.Size = New System.Drawing.Size(240, 20)
        Me.chkWallFlowDisable.Text = "Disable wall flow"
        Me.chkWallFlowDisable.TabIndex = 10
        Me.chkWallFlowDisable.Name = "chkWallFlowDisable"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(262, 169)
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.Text = "Fuel type (absorption coefficient)"
        Me.Label1.Name = "Label1"
        '
        'cboABSCoeff
        '
        Me.cboABSCoeff.Location = New System.Drawing.Point(262, 186)
        Me.cboABSCoeff.Size = New System.Drawing.Size(240, 21)
        Me.cboABSCoeff.TabIndex = 11
        Me.cboABSCoeff.Name = "cboABSCoeff"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(520, 15)
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.Text = "Interior temperature (C)"
        Me.Label2.Name = "Label2"
        '
        'txtInteriorTemp
        '
        Me.txtInteriorTemp.Location = New System.Drawing.Point(700, 12)
        Me.txtInteriorTemp.Size = New System.Drawing.Size(100, 20)
        Me.txtInteriorTemp.TabIndex = 12
        Me.txtInteriorTemp.Name = "txtInteriorTemp"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(520, 36)
        Me.Label3.Size = New System.Drawing.Size(0, 13)
        Me.Label3.Text = "Exterior temperature (C)"
        Me.Label3.Name = "Label3"
        '
        'txtExteriorTemp
        '
        Me.txtExteriorTemp.Location = New System.Drawing.Point(700, 33)
        Me.txtExteriorTemp.Size = New System.Drawing.Size(100, 20)
        Me.txtExteriorTemp.TabIndex = 13
        Me.txtExteriorTemp.Name = "txtExteriorTemp"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(520, 57)
        Me.Label4.Size = New System.Drawing.Size(0, 13)
        Me.Label4.Text = "Fuel C atoms"
        Me.Label4.Name = "Label4"
        '
        'txtnC
        '
        Me.txtnC.Location = New System.Drawing.Point(700, 54)
        Me.txtnC.Size = New System.Drawing.Size(100, 20)
        Me.txtnC.TabIndex = 14
        Me.txtnC.Name = "txtnC"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(520, 78)
        Me.Label5.Size = New System.Drawing.Size(0, 13)
        Me.Label5.Text = "Fuel H atoms"
        Me.Label5.Name = "Label5"
        '
        'txtnH
        '
        Me.txtnH.Location = New System.Drawing.Point(700, 75)
        Me.txtnH.Size = New System.Drawing.Size(100, 20)
        Me.txtnH.TabIndex = 15
        Me.txtnH.Name = "txtnH"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(520, 99)
        Me.Label6.Size = New System.Drawing.Size(0, 13)
        Me.Label6.Text = "Fuel O atoms"
        Me.Label6.Name = "Label6"
        '
        'txtnO
        '
        Me.txtnO.Location = New System.Drawing.Point(700, 96)
        Me.txtnO.Size = New System.Drawing.Size(100, 20)
        Me.txtnO.TabIndex = 16
        Me.txtnO.Name = "txtnO"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(520, 120)
        Me.Label7.Size = New System.Drawing.Size(0, 13)
        Me.Label7.Text = "Fuel N atoms"
        Me.Label7.Name = "Label7"
        '
        'txtnN
        '
        Me.txtnN.Location = New System.Drawing.Point(700, 117)
        Me.txtnN.Size = New System.Drawing.Size(100, 20)
        Me.txtnN.TabIndex = 17
        Me.txtnN.Name = "txtnN"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(520, 141)
        Me.Label8.Size = New System.Drawing.Size(0, 13)
        Me.Label8.Text = "Stoichiometric air/fuel ratio"
        Me.Label8.Name = "Label8"
        '
        'txtStoich
        '
        Me.txtStoich.Location = New System.Drawing.Point(700, 138)
        Me.txtStoich.Size = New System.Drawing.Size(100, 20)
        Me.txtStoich.TabIndex = 18
        Me.txtStoich.Name = "txtStoich"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(520, 162)
        Me.Label9.Size = New System.Drawing.Size(0, 13)
        Me.Label9.Text = "Fuel thickness"
        Me.Label9.Name = "Label9"
        '
        'txtFuelThickness
        '
        Me.txtFuelThickness.Location = New System.Drawing.Point(700, 159)
        Me.txtFuelThickness.Size = New System.Drawing.Size(100, 20)
        Me.txtFuelThickness.TabIndex = 19
        Me.txtFuelThickness.Name = "txtFuelThickness"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(520, 183)
        Me.Label10.Size = New System.Drawing.Size(0, 13)
        Me.Label10.Text = "Stick spacing"
        Me.Label10.Name = "Label10"
        '
        'txtStickSpacing
        '
        Me.txtStickSpacing.Location = New System.Drawing.Point(700, 180)
        Me.txtStickSpacing.Size = New System.Drawing.Size(100, 20)
        Me.txtStickSpacing.TabIndex = 20
        Me.txtStickSpacing.Name = "txtStickSpacing"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(520, 204)
        Me.Label11.Size = New System.Drawing.Size(0, 13)
        Me.Label11.Text = "Crib height"
        Me.Label11.Name = "Label11"
        '
        'txtCribheight
        '
        Me.txtCribheight.Location = New System.Drawing.Point(700, 201)
        Me.txtCribheight.Size = New System.Drawing.Size(100, 20)
        Me.txtCribheight.TabIndex = 21
        Me.txtCribheight.Name = "txtCribheight"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(520, 225)
        Me.Label12.Size = New System.Drawing.Size(0, 13)
        Me.Label12.Text = "Excess fuel factor"
        Me.Label12.Name = "Label12"
        '
        'txtExcessFuelFactor
        '
        Me.txtExcessFuelFactor.Location = New System.Drawing.Point(700, 222)
        Me.txtExcessFuelFactor.Size = New System.Drawing.Size(100, 20)
        Me.txtExcessFuelFactor.TabIndex = 22
        Me.txtExcessFuelFactor.Name = "txtExcessFuelFactor"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(520, 246)
        Me.Label13.Size = New System.Drawing.Size(0, 13)
        Me.Label13.Text = "Error control"
        Me.Label13.Name = "Label13"
        '
        'txtErrorControl
        '
        Me.txtErrorControl.Location = New System.Drawing.Point(700, 243)
        Me.txtErrorControl.Size = New System.Drawing.Size(100, 20)
        Me.txtErrorControl.TabIndex = 23
        Me.txtErrorControl.Name = "txtErrorControl"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(520, 267)
        Me.Label14.Size = New System.Drawing.Size(0, 13)
        Me.Label14.Text = "Error control, vent flow"
        Me.Label14.Name = "Label14"
        '
        'txtErrorControlVentFlow
        '
        Me.txtErrorControlVentFlow.Location = New System.Drawing.Point(700, 264)
        Me.txtErrorControlVentFlow.Size = New System.Drawing.Size(100, 20)
        Me.txtErrorControlVentFlow.TabIndex = 24
        Me.txtErrorControlVentFlow.Name = "txtErrorControlVentFlow"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(520, 288)
        Me.Label15.Size = New System.Drawing.Size(0, 13)
        Me.Label15.Text = "Flame length power"
        Me.Label15.Name = "Label15"
        '
        'txtFlameLengthPower
        '
        Me.txtFlameLengthPower.Location = New System.Drawing.Point(700, 285)
        Me.txtFlameLengthPower.Size = New System.Drawing.Size(100, 20)
        Me.txtFlameLengthPower.TabIndex = 25
        Me.txtFlameLengthPower.Name = "txtFlameLengthPower"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(520, 309)
        Me.Label16.Size = New System.Drawing.Size(0, 13)
        Me.Label16.Text = "Burner width"
        Me.Label16.Name = "Label16"
        '
        'txtBurnerWidth
        '
        Me.txtBurnerWidth.Location = New System.Drawing.Point(700, 306)
        Me.txtBurnerWidth.Size = New System.Drawing.Size(100, 20)
        Me.txtBurnerWidth.TabIndex = 26
        Me.txtBurnerWidth.Name = "txtBurnerWidth"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(520, 330)
        Me.Label17.Size = New System.Drawing.Size(0, 13)
        Me.Label17.Text = "Flame area constant"
        Me.Label17.Name = "Label17"
        '
        'txtFlameAreaConstant
        '
        Me.txtFlameAreaConstant.Location = New System.Drawing.Point(700, 327)
        Me.txtFlameAreaConstant.Size = New System.Drawing.Size(100, 20)
        Me.txtFlameAreaConstant.TabIndex = 27
        Me.txtFlameAreaConstant.Name = "txtFlameAreaConstant"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(520, 351)
        Me.Label18.Size = New System.Drawing.Size(0, 13)
        Me.Label18.Text = "Ceiling heat flux"
        Me.Label18.Name = "Label18"
        '
        'txtCeilingHeatFlux
        '
        Me.txtCeilingHeatFlux.Location = New System.Drawing.Point(700, 348)
        Me.txtCeilingHeatFlux.Size = New System.Drawing.Size(100, 20)
        Me.txtCeilingHeatFlux.TabIndex = 28
        Me.txtCeilingHeatFlux.Name = "txtCeilingHeatFlux"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(520, 372)
        Me.Label19.Size = New System.Drawing.Size(0, 13)
        Me.Label19.Text = "Wall heat flux"
        Me.Label19.Name = "Label19"
        '
        'txtWallHeatFlux
        '
        Me.txtWallHeatFlux.Location = New System.Drawing.Point(700, 369)
        Me.txtWallHeatFlux.Size = New System.Drawing.Size(100, 20)
        Me.txtWallHeatFlux.TabIndex = 29
        Me.txtWallHeatFlux.Name = "txtWallHeatFlux"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(520, 393)
        Me.Label20.Size = New System.Drawing.Size(0, 13)
        Me.Label20.Text = "Emission coefficient"
        Me.Label20.Name = "Label20"
        '
        'txtEmissionCoefficient
        '
        Me.txtEmissionCoefficient.Location = New System.Drawing.Point(700, 390)
        Me.txtEmissionCoefficient.Size = New System.Drawing.Size(100, 20)
        Me.txtEmissionCoefficient.TabIndex = 30
        Me.txtEmissionCoefficient.Name = "txtEmissionCoefficient"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(520, 414)
        Me.Label21.Size = New System.Drawing.Size(0, 13)
        Me.Label21.Text = "Pre-flashover CO yield"
        Me.Label21.Name = "Label21"
        '
        'txtpreCO
        '
        Me.txtpreCO.Location = New System.Drawing.Point(700, 411)
        Me.txtpreCO.Size = New System.Drawing.Size(100, 20)
        Me.txtpreCO.TabIndex = 31
        Me.txtpreCO.Name = "txtpreCO"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(520, 435)
        Me.Label22.Size = New System.Drawing.Size(0, 13)
        Me.Label22.Text = "Post-flashover CO yield"
        Me.Label22.Name = "Label22"
        '
        'txtpostCO
        '
        Me.txtpostCO.Location = New System.Drawing.Point(700, 432)
        Me.txtpostCO.Size = New System.Drawing.Size(100, 20)
        Me.txtpostCO.TabIndex = 32
        Me.txtpostCO.Name = "txtpostCO"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(520, 456)
        Me.Label23.Size = New System.Drawing.Size(0, 13)
        Me.Label23.Text = "Pre-flashover soot yield"
        Me.Label23.Name = "Label23"
        '
        'txtpreSoot
        '
        Me.txtpreSoot.Location = New System.Drawing.Point(700, 453)
        Me.txtpreSoot.Size = New System.Drawing.Size(100, 20)
        Me.txtpreSoot.TabIndex = 33
        Me.txtpreSoot.Name = "txtpreSoot"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(520, 477)
        Me.Label24.Size = New System.Drawing.Size(0, 13)
        Me.Label24.Text = "Post-flashover soot yield"
        Me.Label24.Name = "Label24"
        '
        'txtPostSoot
        '
        Me.txtPostSoot.Location = New System.Drawing.Point(700, 474)
        Me.txtPostSoot.Size = New System.Drawing.Size(100, 20)
        Me.txtPostSoot.TabIndex = 34
        Me.txtPostSoot.Name = "txtPostSoot"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(520, 498)
        Me.Label25.Size = New System.Drawing.Size(0, 13)
        Me.Label25.Text = "Soot alpha"
        Me.Label25.Name = "Label25"
        '
        'txtSootAlpha
        '
        Me.txtSootAlpha.Location = New System.Drawing.Point(700, 495)
        Me.txtSootAlpha.Size = New System.Drawing.Size(100, 20)
        Me.txtSootAlpha.TabIndex = 35
        Me.txtSootAlpha.Name = "txtSootAlpha"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(520, 519)
        Me.Label26.Size = New System.Drawing.Size(0, 13)
        Me.Label26.Text = "Soot epsilon"
        Me.Label26.Name = "Label26"
        '
        'txtSootEps
        '
        Me.txtSootEps.Location = New System.Drawing.Point(700, 516)
        Me.txtSootEps.Size = New System.Drawing.Size(100, 20)
        Me.txtSootEps.TabIndex = 36
        Me.txtSootEps.Name = "txtSootEps"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(520, 540)
        Me.Label27.Size = New System.Drawing.Size(0, 13)
        Me.Label27.Text = "Ceiling nodes"
        Me.Label27.Name = "Label27"
        '
        '_txtNodes_0
        '
        Me._txtNodes_0.Location = New System.Drawing.Point(700, 537)
        Me._txtNodes_0.Size = New System.Drawing.Size(100, 20)
        Me._txtNodes_0.TabIndex = 37
        Me._txtNodes_0.Name = "_txtNodes_0"
        Me.txtNodes.SetIndex(Me._txtNodes_0, CType(0, Short))
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(520, 561)
        Me.Label28.Size = New System.Drawing.Size(0, 13)
        Me.Label28.Text = "Wall nodes"
        Me.Label28.Name = "Label28"
        '
        '_txtNodes_1
        '
        Me._txtNodes_1.Location = New System.Drawing.Point(700, 558)
        Me._txtNodes_1.Size = New System.Drawing.Size(100, 20)
        Me._txtNodes_1.TabIndex = 38
        Me._txtNodes_1.Name = "_txtNodes_1"
        Me.txtNodes.SetIndex(Me._txtNodes_1, CType(1, Short))
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(520, 582)
        Me.Label29.Size = New System.Drawing.Size(0, 13)
        Me.Label29.Text = "Floor nodes"
        Me.Label29.Name = "Label29"
        '
        '_txtNodes_2
        '
        Me._txtNodes_2.Location = New System.Drawing.Point(700, 579)
        Me._txtNodes_2.Size = New System.Drawing.Size(100, 20)
        Me._txtNodes_2.TabIndex = 39
        Me._txtNodes_2.Name = "_txtNodes_2"
        Me.txtNodes.SetIndex(Me._txtNodes_2, CType(2, Short))
        '
        'frmOptions1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(820, 620)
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
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboABSCoeff)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtInteriorTemp)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtExteriorTemp)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtnC)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtnH)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtnO)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtnN)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtStoich)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtFuelThickness)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtStickSpacing)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtCribheight)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtExcessFuelFactor)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.txtErrorControl)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.txtErrorControlVentFlow)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.txtFlameLengthPower)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.txtBurnerWidth)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.txtFlameAreaConstant)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.txtCeilingHeatFlux)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.txtWallHeatFlux)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.txtEmissionCoefficient)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.txtpreCO)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.txtpostCO)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.txtpreSoot)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.txtPostSoot)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.txtSootAlpha)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.txtSootEps)
        Me.Controls.Add(Me.Label27)
        Me.Controls.Add(Me._txtNodes_0)
        Me.Controls.Add(Me.Label28)
        Me.Controls.Add(Me._txtNodes_1)
        Me.Controls.Add(Me.Label29)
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
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboABSCoeff As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtInteriorTemp As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtExteriorTemp As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtnC As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtnH As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtnO As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtnN As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtStoich As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtFuelThickness As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtStickSpacing As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtCribheight As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtExcessFuelFactor As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtErrorControl As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtErrorControlVentFlow As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtFlameLengthPower As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtBurnerWidth As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtFlameAreaConstant As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtCeilingHeatFlux As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtWallHeatFlux As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtEmissionCoefficient As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtpreCO As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtpostCO As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtpreSoot As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtPostSoot As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents txtSootAlpha As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents txtSootEps As System.Windows.Forms.TextBox
    Friend WithEvents txtNodes As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents _txtNodes_0 As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents _txtNodes_1 As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents _txtNodes_2 As System.Windows.Forms.TextBox
End Class
