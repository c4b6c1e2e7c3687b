<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmprintvar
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
        Me.chkHRR = New System.Windows.Forms.CheckBox()
        Me.chkHRR_input = New System.Windows.Forms.CheckBox()
        Me.chkQstar = New System.Windows.Forms.CheckBox()
        Me.chkMassLoss = New System.Windows.Forms.CheckBox()
        Me.chkFuelMassRemaining = New System.Windows.Forms.CheckBox()
        Me.chkLH = New System.Windows.Forms.CheckBox()
        Me.chkUT = New System.Windows.Forms.CheckBox()
        Me.chkLT = New System.Windows.Forms.CheckBox()
        Me.chkUWST = New System.Windows.Forms.CheckBox()
        Me.chkLWST = New System.Windows.Forms.CheckBox()
        Me.chkCST = New System.Windows.Forms.CheckBox()
        Me.chkFST = New System.Windows.Forms.CheckBox()
        Me.chkAST = New System.Windows.Forms.CheckBox()
        Me.chkPressure = New System.Windows.Forms.CheckBox()
        Me.chkPlume = New System.Windows.Forms.CheckBox()
        Me.chkVentOut = New System.Windows.Forms.CheckBox()
        Me.chkVentUL = New System.Windows.Forms.CheckBox()
        Me.chkVentLL = New System.Windows.Forms.CheckBox()
        Me.chkVentFire = New System.Windows.Forms.CheckBox()
        Me.chkSPR = New System.Windows.Forms.CheckBox()
        Me.chkUO = New System.Windows.Forms.CheckBox()
        Me.chkLO = New System.Windows.Forms.CheckBox()
        Me.chkUCO = New System.Windows.Forms.CheckBox()
        Me.chkLCO = New System.Windows.Forms.CheckBox()
        Me.chkUCO2 = New System.Windows.Forms.CheckBox()
        Me.chkLCO2 = New System.Windows.Forms.CheckBox()
        Me.chkUH2O = New System.Windows.Forms.CheckBox()
        Me.chkLH2O = New System.Windows.Forms.CheckBox()
        Me.chkUhcn = New System.Windows.Forms.CheckBox()
        Me.chkLhcn = New System.Windows.Forms.CheckBox()
        Me.chk_U_tuhc = New System.Windows.Forms.CheckBox()
        Me.chk_L_tuhc = New System.Windows.Forms.CheckBox()
        Me.chkCOYield = New System.Windows.Forms.CheckBox()
        Me.chkGER = New System.Windows.Forms.CheckBox()
        Me.chkODupper = New System.Windows.Forms.CheckBox()
        Me.chkODlower = New System.Windows.Forms.CheckBox()
        Me.chkVisi = New System.Windows.Forms.CheckBox()
        Me.chkFED = New System.Windows.Forms.CheckBox()
        Me.chkTar = New System.Windows.Forms.CheckBox()
        Me.chkTargetRad = New System.Windows.Forms.CheckBox()
        Me.chkExtUpper = New System.Windows.Forms.CheckBox()
        Me.chkExtLower = New System.Windows.Forms.CheckBox()
        Me.chkTotalLosses = New System.Windows.Forms.CheckBox()
        Me.chkLink = New System.Windows.Forms.CheckBox()
        Me.ChkCJtemp = New System.Windows.Forms.CheckBox()
        Me.chkCJVel = New System.Windows.Forms.CheckBox()
        Me.chkCJmax = New System.Windows.Forms.CheckBox()
        Me.chkXPyrol = New System.Windows.Forms.CheckBox()
        Me.chkYPyrol = New System.Windows.Forms.CheckBox()
        Me.chkZPyrol = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'chkHRR
        '
        Me.chkHRR.Location = New System.Drawing.Point(12, 12)
        Me.chkHRR.Size = New System.Drawing.Size(225, 20)
        Me.chkHRR.Text = "Heat release rate"
        Me.chkHRR.Checked = True
        Me.chkHRR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHRR.TabIndex = 0
        Me.chkHRR.Name = "chkHRR"
        '
        'chkHRR_input
        '
        Me.chkHRR_input.Location = New System.Drawing.Point(12, 37)
        Me.chkHRR_input.Size = New System.Drawing.Size(225, 20)
        Me.chkHRR_input.Text = "Input heat release rate"
        Me.chkHRR_input.Checked = True
        Me.chkHRR_input.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHRR_input.TabIndex = 1
        Me.chkHRR_input.Name = "chkHRR_input"
        '
        'chkQstar
        '
        Me.chkQstar.Location = New System.Drawing.Point(12, 62)
        Me.chkQstar.Size = New System.Drawing.Size(225, 20)
        Me.chkQstar.Text = "Q*"
        Me.chkQstar.Checked = True
        Me.chkQstar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkQstar.TabIndex = 2
        Me.chkQstar.Name = "chkQstar"
        '
        'chkMassLoss
        '
        Me.chkMassLoss.Location = New System.Drawing.Point(12, 87)
        Me.chkMassLoss.Size = New System.Drawing.Size(225, 20)
        Me.chkMassLoss.Text = "Mass loss rate"
        Me.chkMassLoss.Checked = True
        Me.chkMassLoss.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMassLoss.TabIndex = 3
        Me.chkMassLoss.Name = "chkMassLoss"
        '
        'chkFuelMassRemaining
        '
        Me.chkFuelMassRemaining.Location = New System.Drawing.Point(12, 112)
        Me.chkFuelMassRemaining.Size = New System.Drawing.Size(225, 20)
        Me.chkFuelMassRemaining.Text = "Fuel mass remaining"
        Me.chkFuelMassRemaining.Checked = True
        Me.chkFuelMassRemaining.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFuelMassRemaining.TabIndex = 4
        Me.chkFuelMassRemaining.Name = "chkFuelMassRemaining"
        '
        'chkLH
        '
        Me.chkLH.Location = New System.Drawing.Point(12, 137)
        Me.chkLH.Size = New System.Drawing.Size(225, 20)
        Me.chkLH.Text = "Layer height"
        Me.chkLH.Checked = True
        Me.chkLH.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLH.TabIndex = 5
        Me.chkLH.Name = "chkLH"
        '
        'chkUT
        '
        Me.chkUT.Location = New System.Drawing.Point(12, 162)
        Me.chkUT.Size = New System.Drawing.Size(225, 20)
        Me.chkUT.Text = "Upper layer temperature"
        Me.chkUT.Checked = True
        Me.chkUT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUT.TabIndex = 6
        Me.chkUT.Name = "chkUT"
        '
        'chkLT
        '
        Me.chkLT.Location = New System.Drawing.Point(12, 187)
        Me.chkLT.Size = New System.Drawing.Size(225, 20)
        Me.chkLT.Text = "Lower layer temperature"
        Me.chkLT.Checked = True
        Me.chkLT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLT.TabIndex = 7
        Me.chkLT.Name = "chkLT"
        '
        'chkUWST
        '
        Me.chkUWST.Location = New System.Drawing.Point(12, 212)
        Me.chkUWST.Size = New System.Drawing.Size(225, 20)
        Me.chkUWST.Text = "Upper wall temperature"
        Me.chkUWST.Checked = True
        Me.chkUWST.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUWST.TabIndex = 8
        Me.chkUWST.Name = "chkUWST"
        '
        'chkLWST
        '
        Me.chkLWST.Location = New System.Drawing.Point(12, 237)
        Me.chkLWST.Size = New System.Drawing.Size(225, 20)
        Me.chkLWST.Text = "Lower wall temperature"
        Me.chkLWST.Checked = True
        Me.chkLWST.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLWST.TabIndex = 9
        Me.chkLWST.Name = "chkLWST"
        '
        'chkCST
        '
        Me.chkCST.Location = New System.Drawing.Point(12, 262)
        Me.chkCST.Size = New System.Drawing.Size(225, 20)
        Me.chkCST.Text = "Ceiling temperature"
        Me.chkCST.Checked = True
        Me.chkCST.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCST.TabIndex = 10
        Me.chkCST.Name = "chkCST"
        '
        'chkFST
        '
        Me.chkFST.Location = New System.Drawing.Point(12, 287)
        Me.chkFST.Size = New System.Drawing.Size(225, 20)
        Me.chkFST.Text = "Floor temperature"
        Me.chkFST.Checked = True
        Me.chkFST.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFST.TabIndex = 11
        Me.chkFST.Name = "chkFST"
        '
        'chkAST
        '
        Me.chkAST.Location = New System.Drawing.Point(12, 312)
        Me.chkAST.Size = New System.Drawing.Size(225, 20)
        Me.chkAST.Text = "Adiabatic surface temperatures"
        Me.chkAST.Checked = True
        Me.chkAST.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAST.TabIndex = 12
        Me.chkAST.Name = "chkAST"
        '
        'chkPressure
        '
        Me.chkPressure.Location = New System.Drawing.Point(12, 337)
        Me.chkPressure.Size = New System.Drawing.Size(225, 20)
        Me.chkPressure.Text = "Room pressure"
        Me.chkPressure.Checked = True
        Me.chkPressure.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPressure.TabIndex = 13
        Me.chkPressure.Name = "chkPressure"
        '
        'chkPlume
        '
        Me.chkPlume.Location = New System.Drawing.Point(12, 362)
        Me.chkPlume.Size = New System.Drawing.Size(225, 20)
        Me.chkPlume.Text = "Plume flow"
        Me.chkPlume.Checked = True
        Me.chkPlume.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPlume.TabIndex = 14
        Me.chkPlume.Name = "chkPlume"
        '
        'chkVentOut
        '
        Me.chkVentOut.Location = New System.Drawing.Point(12, 387)
        Me.chkVentOut.Size = New System.Drawing.Size(225, 20)
        Me.chkVentOut.Text = "Vent flow to outside"
        Me.chkVentOut.Checked = True
        Me.chkVentOut.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVentOut.TabIndex = 15
        Me.chkVentOut.Name = "chkVentOut"
        '
        'chkVentUL
        '
        Me.chkVentUL.Location = New System.Drawing.Point(12, 412)
        Me.chkVentUL.Size = New System.Drawing.Size(225, 20)
        Me.chkVentUL.Text = "Vent flow to upper layer"
        Me.chkVentUL.Checked = True
        Me.chkVentUL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVentUL.TabIndex = 16
        Me.chkVentUL.Name = "chkVentUL"
        '
        'chkVentLL
        '
        Me.chkVentLL.Location = New System.Drawing.Point(247, 12)
        Me.chkVentLL.Size = New System.Drawing.Size(225, 20)
        Me.chkVentLL.Text = "Vent flow to lower layer"
        Me.chkVentLL.Checked = True
        Me.chkVentLL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVentLL.TabIndex = 17
        Me.chkVentLL.Name = "chkVentLL"
        '
        'chkVentFire
        '
        Me.chkVentFire.Location = New System.Drawing.Point(247, 37)
        Me.chkVentFire.Size = New System.Drawing.Size(225, 20)
        Me.chkVentFire.Text = "Vent fire"
        Me.chkVentFire.Checked = True
        Me.chkVentFire.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVentFire.TabIndex = 18
        Me.chkVentFire.Name = "chkVentFire"
        '
        'chkSPR
        '
        Me.chkSPR.Location = New System.Drawing.Point(247, 62)
        Me.chkSPR.Size = New System.Drawing.Size(225, 20)
        Me.chkSPR.Text = "Sprinkler"
        Me.chkSPR.Checked = True
        Me.chkSPR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSPR.TabIndex = 19
        Me.chkSPR.Name = "chkSPR"
        '
        'chkUO
        '
        Me.chkUO.Location = New System.Drawing.Point(247, 87)
        Me.chkUO.Size = New System.Drawing.Size(225, 20)
        Me.chkUO.Text = "Upper O2"
        Me.chkUO.Checked = True
        Me.chkUO.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUO.TabIndex = 20
        Me.chkUO.Name = "chkUO"
        '
        'chkLO
        '
        Me.chkLO.Location = New System.Drawing.Point(247, 112)
        Me.chkLO.Size = New System.Drawing.Size(225, 20)
        Me.chkLO.Text = "Lower O2"
        Me.chkLO.Checked = True
        Me.chkLO.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLO.TabIndex = 21
        Me.chkLO.Name = "chkLO"
        '
        'chkUCO
        '
        Me.chkUCO.Location = New System.Drawing.Point(247, 137)
        Me.chkUCO.Size = New System.Drawing.Size(225, 20)
        Me.chkUCO.Text = "Upper CO"
        Me.chkUCO.Checked = True
        Me.chkUCO.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUCO.TabIndex = 22
        Me.chkUCO.Name = "chkUCO"
        '
        'chkLCO
        '
        Me.chkLCO.Location = New System.Drawing.Point(247, 162)
        Me.chkLCO.Size = New System.Drawing.Size(225, 20)
        Me.chkLCO.Text = "Lower CO"
        Me.chkLCO.Checked = True
        Me.chkLCO.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLCO.TabIndex = 23
        Me.chkLCO.Name = "chkLCO"
        '
        'chkUCO2
        '
        Me.chkUCO2.Location = New System.Drawing.Point(247, 187)
        Me.chkUCO2.Size = New System.Drawing.Size(225, 20)
        Me.chkUCO2.Text = "Upper CO2"
        Me.chkUCO2.Checked = True
        Me.chkUCO2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUCO2.TabIndex = 24
        Me.chkUCO2.Name = "chkUCO2"
        '
        'chkLCO2
        '
        Me.chkLCO2.Location = New System.Drawing.Point(247, 212)
        Me.chkLCO2.Size = New System.Drawing.Size(225, 20)
        Me.chkLCO2.Text = "Lower CO2"
        Me.chkLCO2.Checked = True
        Me.chkLCO2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLCO2.TabIndex = 25
        Me.chkLCO2.Name = "chkLCO2"
        '
        'chkUH2O
        '
        Me.chkUH2O.Location = New System.Drawing.Point(247, 237)
        Me.chkUH2O.Size = New System.Drawing.Size(225, 20)
        Me.chkUH2O.Text = "Upper H2O"
        Me.chkUH2O.Checked = True
        Me.chkUH2O.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUH2O.TabIndex = 26
        Me.chkUH2O.Name = "chkUH2O"
        '
        'chkLH2O
        '
        Me.chkLH2O.Location = New System.Drawing.Point(247, 262)
        Me.chkLH2O.Size = New System.Drawing.Size(225, 20)
        Me.chkLH2O.Text = "Lower H2O"
        Me.chkLH2O.Checked = True
        Me.chkLH2O.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLH2O.TabIndex = 27
        Me.chkLH2O.Name = "chkLH2O"
        '
        'chkUhcn
        '
        Me.chkUhcn.Location = New System.Drawing.Point(247, 287)
        Me.chkUhcn.Size = New System.Drawing.Size(225, 20)
        Me.chkUhcn.Text = "Upper HCN"
        Me.chkUhcn.Checked = True
        Me.chkUhcn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUhcn.TabIndex = 28
        Me.chkUhcn.Name = "chkUhcn"
        '
        'chkLhcn
        '
        Me.chkLhcn.Location = New System.Drawing.Point(247, 312)
        Me.chkLhcn.Size = New System.Drawing.Size(225, 20)
        Me.chkLhcn.Text = "Lower HCN"
        Me.chkLhcn.Checked = True
        Me.chkLhcn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLhcn.TabIndex = 29
        Me.chkLhcn.Name = "chkLhcn"
        '
        'chk_U_tuhc
        '
        Me.chk_U_tuhc.Location = New System.Drawing.Point(247, 337)
        Me.chk_U_tuhc.Size = New System.Drawing.Size(225, 20)
        Me.chk_U_tuhc.Text = "Upper unburned fuel"
        Me.chk_U_tuhc.Checked = True
        Me.chk_U_tuhc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_U_tuhc.TabIndex = 30
        Me.chk_U_tuhc.Name = "chk_U_tuhc"
        '
        'chk_L_tuhc
        '
        Me.chk_L_tuhc.Location = New System.Drawing.Point(247, 362)
        Me.chk_L_tuhc.Size = New System.Drawing.Size(225, 20)
        Me.chk_L_tuhc.Text = "Lower unburned fuel"
        Me.chk_L_tuhc.Checked = True
        Me.chk_L_tuhc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_L_tuhc.TabIndex = 31
        Me.chk_L_tuhc.Name = "chk_L_tuhc"
        '
        'chkCOYield
        '
        Me.chkCOYield.Location = New System.Drawing.Point(247, 387)
        Me.chkCOYield.Size = New System.Drawing.Size(225, 20)
        Me.chkCOYield.Text = "CO yield"
        Me.chkCOYield.Checked = True
        Me.chkCOYield.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCOYield.TabIndex = 32
        Me.chkCOYield.Name = "chkCOYield"
        '
        'chkGER
        '
        Me.chkGER.Location = New System.Drawing.Point(247, 412)
        Me.chkGER.Size = New System.Drawing.Size(225, 20)
        Me.chkGER.Text = "Global equivalence ratio"
        Me.chkGER.Checked = True
        Me.chkGER.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGER.TabIndex = 33
        Me.chkGER.Name = "chkGER"
        '
        'chkODupper
        '
        Me.chkODupper.Location = New System.Drawing.Point(482, 12)
        Me.chkODupper.Size = New System.Drawing.Size(225, 20)
        Me.chkODupper.Text = "Upper optical density"
        Me.chkODupper.Checked = True
        Me.chkODupper.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkODupper.TabIndex = 34
        Me.chkODupper.Name = "chkODupper"
        '
        'chkODlower
        '
        Me.chkODlower.Location = New System.Drawing.Point(482, 37)
        Me.chkODlower.Size = New System.Drawing.Size(225, 20)
        Me.chkODlower.Text = "Lower optical density"
        Me.chkODlower.Checked = True
        Me.chkODlower.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkODlower.TabIndex = 35
        Me.chkODlower.Name = "chkODlower"
        '
        'chkVisi
        '
        Me.chkVisi.Location = New System.Drawing.Point(482, 62)
        Me.chkVisi.Size = New System.Drawing.Size(225, 20)
        Me.chkVisi.Text = "Visibility"
        Me.chkVisi.Checked = True
        Me.chkVisi.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVisi.TabIndex = 36
        Me.chkVisi.Name = "chkVisi"
        '
        'chkFED
        '
        Me.chkFED.Location = New System.Drawing.Point(482, 87)
        Me.chkFED.Size = New System.Drawing.Size(225, 20)
        Me.chkFED.Text = "FED"
        Me.chkFED.Checked = True
        Me.chkFED.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFED.TabIndex = 37
        Me.chkFED.Name = "chkFED"
        '
        'chkTar
        '
        Me.chkTar.Location = New System.Drawing.Point(482, 112)
        Me.chkTar.Size = New System.Drawing.Size(225, 20)
        Me.chkTar.Text = "Target flux"
        Me.chkTar.Checked = True
        Me.chkTar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTar.TabIndex = 38
        Me.chkTar.Name = "chkTar"
        '
        'chkTargetRad
        '
        Me.chkTargetRad.Location = New System.Drawing.Point(482, 137)
        Me.chkTargetRad.Size = New System.Drawing.Size(225, 20)
        Me.chkTargetRad.Text = "Target radiation"
        Me.chkTargetRad.Checked = True
        Me.chkTargetRad.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTargetRad.TabIndex = 39
        Me.chkTargetRad.Name = "chkTargetRad"
        '
        'chkExtUpper
        '
        Me.chkExtUpper.Location = New System.Drawing.Point(482, 162)
        Me.chkExtUpper.Size = New System.Drawing.Size(225, 20)
        Me.chkExtUpper.Text = "Extract from upper layer"
        Me.chkExtUpper.Checked = True
        Me.chkExtUpper.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkExtUpper.TabIndex = 40
        Me.chkExtUpper.Name = "chkExtUpper"
        '
        'chkExtLower
        '
        Me.chkExtLower.Location = New System.Drawing.Point(482, 187)
        Me.chkExtLower.Size = New System.Drawing.Size(225, 20)
        Me.chkExtLower.Text = "Extract from lower layer"
        Me.chkExtLower.Checked = True
        Me.chkExtLower.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkExtLower.TabIndex = 41
        Me.chkExtLower.Name = "chkExtLower"
        '
        'chkTotalLosses
        '
        Me.chkTotalLosses.Location = New System.Drawing.Point(482, 212)
        Me.chkTotalLosses.Size = New System.Drawing.Size(225, 20)
        Me.chkTotalLosses.Text = "Total heat losses"
        Me.chkTotalLosses.Checked = True
        Me.chkTotalLosses.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTotalLosses.TabIndex = 42
        Me.chkTotalLosses.Name = "chkTotalLosses"
        '
        'chkLink
        '
        Me.chkLink.Location = New System.Drawing.Point(482, 237)
        Me.chkLink.Size = New System.Drawing.Size(225, 20)
        Me.chkLink.Text = "Link temperature"
        Me.chkLink.Checked = True
        Me.chkLink.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLink.TabIndex = 43
        Me.chkLink.Name = "chkLink"
        '
        'ChkCJtemp
        '
        Me.ChkCJtemp.Location = New System.Drawing.Point(482, 262)
        Me.ChkCJtemp.Size = New System.Drawing.Size(225, 20)
        Me.ChkCJtemp.Text = "Ceiling jet temperature"
        Me.ChkCJtemp.Checked = True
        Me.ChkCJtemp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkCJtemp.TabIndex = 44
        Me.ChkCJtemp.Name = "ChkCJtemp"
        '
        'chkCJVel
        '
        Me.chkCJVel.Location = New System.Drawing.Point(482, 287)
        Me.chkCJVel.Size = New System.Drawing.Size(225, 20)
        Me.chkCJVel.Text = "Ceiling jet velocity"
        Me.chkCJVel.Checked = True
        Me.chkCJVel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCJVel.TabIndex = 45
        Me.chkCJVel.Name = "chkCJVel"
        '
        'chkCJmax
        '
        Me.chkCJmax.Location = New System.Drawing.Point(482, 312)
        Me.chkCJmax.Size = New System.Drawing.Size(225, 20)
        Me.chkCJmax.Text = "Ceiling jet maximum temperature"
        Me.chkCJmax.Checked = True
        Me.chkCJmax.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCJmax.TabIndex = 46
        Me.chkCJmax.Name = "chkCJmax"
        '
        'chkXPyrol
        '
        Me.chkXPyrol.Location = New System.Drawing.Point(482, 337)
        Me.chkXPyrol.Size = New System.Drawing.Size(225, 20)
        Me.chkXPyrol.Text = "X pyrolysis front"
        Me.chkXPyrol.Checked = True
        Me.chkXPyrol.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkXPyrol.TabIndex = 47
        Me.chkXPyrol.Name = "chkXPyrol"
        '
        'chkYPyrol
        '
        Me.chkYPyrol.Location = New System.Drawing.Point(482, 362)
        Me.chkYPyrol.Size = New System.Drawing.Size(225, 20)
        Me.chkYPyrol.Text = "Y pyrolysis front"
        Me.chkYPyrol.Checked = True
        Me.chkYPyrol.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkYPyrol.TabIndex = 48
        Me.chkYPyrol.Name = "chkYPyrol"
        '
        'chkZPyrol
        '
        Me.chkZPyrol.Location = New System.Drawing.Point(482, 387)
        Me.chkZPyrol.Size = New System.Drawing.Size(225, 20)
        Me.chkZPyrol.Text = "Z pyrolysis front"
        Me.chkZPyrol.Checked = True
        Me.chkZPyrol.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkZPyrol.TabIndex = 49
        Me.chkZPyrol.Name = "chkZPyrol"
        '
        'frmprintvar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 460)
        Me.Controls.Add(Me.chkHRR)
        Me.Controls.Add(Me.chkHRR_input)
        Me.Controls.Add(Me.chkQstar)
        Me.Controls.Add(Me.chkMassLoss)
        Me.Controls.Add(Me.chkFuelMassRemaining)
        Me.Controls.Add(Me.chkLH)
        Me.Controls.Add(Me.chkUT)
        Me.Controls.Add(Me.chkLT)
        Me.Controls.Add(Me.chkUWST)
        Me.Controls.Add(Me.chkLWST)
        Me.Controls.Add(Me.chkCST)
        Me.Controls.Add(Me.chkFST)
        Me.Controls.Add(Me.chkAST)
        Me.Controls.Add(Me.chkPressure)
        Me.Controls.Add(Me.chkPlume)
        Me.Controls.Add(Me.chkVentOut)
        Me.Controls.Add(Me.chkVentUL)
        Me.Controls.Add(Me.chkVentLL)
        Me.Controls.Add(Me.chkVentFire)
        Me.Controls.Add(Me.chkSPR)
        Me.Controls.Add(Me.chkUO)
        Me.Controls.Add(Me.chkLO)
        Me.Controls.Add(Me.chkUCO)
        Me.Controls.Add(Me.chkLCO)
        Me.Controls.Add(Me.chkUCO2)
        Me.Controls.Add(Me.chkLCO2)
        Me.Controls.Add(Me.chkUH2O)
        Me.Controls.Add(Me.chkLH2O)
        Me.Controls.Add(Me.chkUhcn)
        Me.Controls.Add(Me.chkLhcn)
        Me.Controls.Add(Me.chk_U_tuhc)
        Me.Controls.Add(Me.chk_L_tuhc)
        Me.Controls.Add(Me.chkCOYield)
        Me.Controls.Add(Me.chkGER)
        Me.Controls.Add(Me.chkODupper)
        Me.Controls.Add(Me.chkODlower)
        Me.Controls.Add(Me.chkVisi)
        Me.Controls.Add(Me.chkFED)
        Me.Controls.Add(Me.chkTar)
        Me.Controls.Add(Me.chkTargetRad)
        Me.Controls.Add(Me.chkExtUpper)
        Me.Controls.Add(Me.chkExtLower)
        Me.Controls.Add(Me.chkTotalLosses)
        Me.Controls.Add(Me.chkLink)
        Me.Controls.Add(Me.ChkCJtemp)
        Me.Controls.Add(Me.chkCJVel)
        Me.Controls.Add(Me.chkCJmax)
        Me.Controls.Add(Me.chkXPyrol)
        Me.Controls.Add(Me.chkYPyrol)
        Me.Controls.Add(Me.chkZPyrol)
        Me.Name = "frmprintvar"
        Me.Text = "Print Variables"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents chkHRR As System.Windows.Forms.CheckBox
    Friend WithEvents chkHRR_input As System.Windows.Forms.CheckBox
    Friend WithEvents chkQstar As System.Windows.Forms.CheckBox
    Friend WithEvents chkMassLoss As System.Windows.Forms.CheckBox
    Friend WithEvents chkFuelMassRemaining As System.Windows.Forms.CheckBox
    Friend WithEvents chkLH As System.Windows.Forms.CheckBox
    Friend WithEvents chkUT As System.Windows.Forms.CheckBox
    Friend WithEvents chkLT As System.Windows.Forms.CheckBox
    Friend WithEvents chkUWST As System.Windows.Forms.CheckBox
    Friend WithEvents chkLWST As System.Windows.Forms.CheckBox
    Friend WithEvents chkCST As System.Windows.Forms.CheckBox
    Friend WithEvents chkFST As System.Windows.Forms.CheckBox
    Friend WithEvents chkAST As System.Windows.Forms.CheckBox
    Friend WithEvents chkPressure As System.Windows.Forms.CheckBox
    Friend WithEvents chkPlume As System.Windows.Forms.CheckBox
    Friend WithEvents chkVentOut As System.Windows.Forms.CheckBox
    Friend WithEvents chkVentUL As System.Windows.Forms.CheckBox
    Friend WithEvents chkVentLL As System.Windows.Forms.CheckBox
    Friend WithEvents chkVentFire As System.Windows.Forms.CheckBox
    Friend WithEvents chkSPR As System.Windows.Forms.CheckBox
    Friend WithEvents chkUO As System.Windows.Forms.CheckBox
    Friend WithEvents chkLO As System.Windows.Forms.CheckBox
    Friend WithEvents chkUCO As System.Windows.Forms.CheckBox
    Friend WithEvents chkLCO As System.Windows.Forms.CheckBox
    Friend WithEvents chkUCO2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkLCO2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkUH2O As System.Windows.Forms.CheckBox
    Friend WithEvents chkLH2O As System.Windows.Forms.CheckBox
    Friend WithEvents chkUhcn As System.Windows.Forms.CheckBox
    Friend WithEvents chkLhcn As System.Windows.Forms.CheckBox
    Friend WithEvents chk_U_tuhc As System.Windows.Forms.CheckBox
    Friend WithEvents chk_L_tuhc As System.Windows.Forms.CheckBox
    Friend WithEvents chkCOYield As System.Windows.Forms.CheckBox
    Friend WithEvents chkGER As System.Windows.Forms.CheckBox
    Friend WithEvents chkODupper As System.Windows.Forms.CheckBox
    Friend WithEvents chkODlower As System.Windows.Forms.CheckBox
    Friend WithEvents chkVisi As System.Windows.Forms.CheckBox
    Friend WithEvents chkFED As System.Windows.Forms.CheckBox
    Friend WithEvents chkTar As System.Windows.Forms.CheckBox
    Friend WithEvents chkTargetRad As System.Windows.Forms.CheckBox
    Friend WithEvents chkExtUpper As System.Windows.Forms.CheckBox
    Friend WithEvents chkExtLower As System.Windows.Forms.CheckBox
    Friend WithEvents chkTotalLosses As System.Windows.Forms.CheckBox
    Friend WithEvents chkLink As System.Windows.Forms.CheckBox
    Friend WithEvents ChkCJtemp As System.Windows.Forms.CheckBox
    Friend WithEvents chkCJVel As System.Windows.Forms.CheckBox
    Friend WithEvents chkCJmax As System.Windows.Forms.CheckBox
    Friend WithEvents chkXPyrol As System.Windows.Forms.CheckBox
    Friend WithEvents chkYPyrol As System.Windows.Forms.CheckBox
    Friend WithEvents chkZPyrol As System.Windows.Forms.CheckBox
End Class
