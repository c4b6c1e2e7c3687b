' Declares the state behind an input form: its menus, tool strip containers, check boxes, label,
' rich text log, and a set of public arrays that other code fills and reads. Nothing here runs by
' itself. Every control field, the list and the arrays hold Nothing until some code assigns or
' ReDims them, so a caller must allocate each one before indexing it. The Imports line brings the
' project's charting namespace into scope for members that refer to chart types.
Imports BRISK.Branzfire.System.Windows.Forms.DataVisualization.Charting

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend WithEvents lets methods bind to these controls through Handles clauses. Assigning a
    ''' different control to any of these fields detaches those handlers from the old instance and
    ''' attaches them to the new one. Because they are Friend, other code in the same assembly can
    ''' reach them.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem5 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As ToolStripMenuItem
    Friend WithEvents RadialDistanceToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem14 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem15 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem16 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem17 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem18 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem19 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem21 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem22 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem23 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem24 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem25 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem26 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem27 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem28 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem29 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem30 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem31 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem32 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem33 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem34 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem35 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem36 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem37 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem38 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem40 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem41 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem42 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem43 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem44 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem45 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem46 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem47 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem48 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem50 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem51 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem52 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem53 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem54 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem55 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem56 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem57 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem58 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem59 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem60 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem61 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem62 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem63 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem64 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem65 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem66 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem67 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem68 As ToolStripMenuItem
    Friend WithEvents ItemsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CloseGraphToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripContainer1 As ToolStripContainer
    Friend WithEvents Panel1 As Panel
    Friend WithEvents chkIgniteTargets As CheckBox
    Friend WithEvents NoOfSprinklersOperatedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NoSprinklersActivatedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NoOfSprinklersActivatedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExportOutputToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExportDataToExcelToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RateOfHeatReleaseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UpperLayerTemperatureToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LowerLayerTemperatureToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LayerHeightToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FEDGasesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FEDThermalToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VisibilityToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NumberSprinklersActivatedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReliabilityToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReliabilityToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ExportFromDumpFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents chkTerminateFlashover As CheckBox
    Friend WithEvents ToolStripContainer2 As ToolStripContainer
    ''' <summary>
    ''' A RichTextBox whose Friend access lets code anywhere in the assembly append text to it, not
    ''' just methods of this form.
    ''' </summary>
    Friend WithEvents rtb_log As RichTextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents SuppressionProbabilityToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SuppressionProbabilityToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ContextMenuStrip2 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem10 As ToolStripMenuItem

    ''' <summary>
    ''' Public and not constructed in this declaration, so any call through it before something
    ''' assigns it throws NullReferenceException.
    ''' </summary>
    Public histogramHelper As Utilities.HistogramChartHelper
    Public DistType As String
    ''' <summary>
    ''' Dim at class level makes these fields Private, so unlike the Public arrays below they are
    ''' visible only inside this class. The Integer fields start at 0 and the String fields at
    ''' Nothing.
    ''' </summary>
    Dim var As Integer
    Dim room As Integer
    Dim counter As Integer
    Dim xtitle As String
    Dim ytitle As String
    ''' <summary>
    ''' Declared but not created, so Add or For Each on it before a New List is assigned throws
    ''' NullReferenceException.
    ''' </summary>
    Dim oDistributions As List(Of oDistribution)
    ''' <summary>
    ''' This rank-three array has no bounds until a ReDim gives it some, and ReDim without Preserve
    ''' drops any earlier contents. Visual Basic upper bounds are inclusive: ReDim out_data(2, 4, 9)
    ''' yields 3 × 5 × 10 = 150 elements.
    ''' </summary>
    Public out_data(,,) As Double
    Public tempdata(,,) As Double
    Public tempdata_SPR(,) As Double
    Public cdftempdata(,,) As Double
    Public cdftempdata2(,,) As Double
    Public tempdatain() As Double
    ''' <summary>
    ''' These are one-dimensional arrays held by reference in Public fields. If any code replaces
    ''' one, every later reader of the form sees the new array, while a caller that kept the old
    ''' reference keeps the old data.
    ''' </summary>
    Public mc_SprReliability() As Double
    Public mc_SDReliability() As Double
    Public mc_FanReliability() As Double
    Public mc_SprSuppressProb() As Double
    Public mc_SprCooling() As Double
    ''' <summary>
    ''' Unlike its neighbours this array is Integer, so stored values are whole numbers. Assigning a
    ''' Double needs CInt under Option Strict On, and CInt rounds halves to the nearest even number,
    ''' so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public mc_NumOperatingSpr() As Integer
    Public mc_InteriorTemp() As Double
    Public mc_ExteriorTemp() As Double
    Public mc_RelativeHumidity() As Double
    Public mc_FLED() As Double
    Public mc_FLED_actual() As Double
    Public mc_PeakHRR() As Double
    Public mc_AlphaT() As Double
    Public mc_HoC_fuel() As Double
    Public mc_presoot() As Double
    Public mc_preCO() As Double
    Public mc_RLF() As Double
    ''' <summary>
    ''' Ranks differ here: mc_Time, mc_HRR, mc_LLTemp and mc_sprnum take three indices, while mc_sat
    ''' and mc_sdat take two. Loops over them should use GetUpperBound for each dimension, because
    ''' Length counts every element across all dimensions.
    ''' </summary>
    Public mc_Time(,,) As Double
    Public mc_HRR(,,) As Double
    Public mc_LLTemp(,,) As Double
    Public mc_sat(,) As Double
    Public mc_sprnum(,,) As Integer
    Public mc_sdat(,) As Double
End Class
