Option Strict Off
Option Explicit On

''' <summary>
''' Settings of the Monte Carlo sampling (the Latin hypercube samplers in frmInputs): the random
''' seed, the numbers of wall and ceiling vents sampled, and the populate grid size and vent
''' clearance shown on frmPopulate.
''' </summary>
Public Module DFG
    Public seed As Integer
    Public number_vents As Integer
    Public number_cvents As Integer
    Public gridsize As Double
    Public ventclearance As Double
End Module
