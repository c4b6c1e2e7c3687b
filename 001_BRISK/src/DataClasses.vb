Option Strict Off
Option Explicit On

' The records that the Monte Carlo console reads and writes: sampled variables with their
' distributions, and the sprinklers, smoke detectors, fans, wall vents, ceiling vents and items
' of the base model.

''' <summary>A sampled variable: its name, distribution and parameters, and its value.</summary>
Public Class oDistribution
    Public Property id As Integer
    Public Property varname As String
    ''' <summary>"None", "Normal", "Uniform", "Triangular", "Log Normal" or "Gamma".</summary>
    Public Property distribution As String
    Public Property varvalue As Double
    Public Property mean As Double
    Public Property variance As Double
    Public Property lbound As Double
    Public Property ubound As Double
    Public Property mode As Double
    Public Property alpha As Double
    Public Property beta As Double
End Class

''' <summary>A sprinkler: its room, position and response time.</summary>
Public Class oSprinkler
    Public Property sprid As Integer
    Public Property room As Integer
    Public Property sprx As Double
    Public Property spry As Double
    Public Property sprz As Double
    Public Property responsetime As Double
    ' Base values of the sampled parameters (base file).
    Public Property rti As Double
    Public Property cfactor As Double
    Public Property acttemp As Double
    Public Property sprdensity As Double
    Public Property sprr As Double
End Class

''' <summary>A smoke detector and its response time.</summary>
Public Class oSmokeDet
    Public Property sdid As Integer
    Public Property responsetime As Double
    ' Room, position and base values of the sampled parameters (base file).
    Public Property room As Integer
    Public Property OD As Double
    Public Property sdr As Double
    Public Property sdz As Double
    Public Property sdx As Double
    Public Property sdy As Double
    Public Property charlength As Double
End Class

''' <summary>A fan.</summary>
Public Class oFan
    Public Property fanid As Integer
    ' Room and the values of fandata columns 1 to 7 (base file); fancurve and fanextract are -1
    ' for yes.
    Public Property room As Integer
    Public Property fanflowrate As Double
    Public Property fanpressurelimit As Double
    Public Property fanstarttime As Double
    Public Property fancurve As Integer
    Public Property fanelevation As Double
    Public Property fanextract As Integer
    Public Property fanreliability As Double
End Class

''' <summary>A wall vent.</summary>
Public Class oVent
    ' Position in VentDB.GetVents, the room pair and the vent number of the pair.
    Public Property id As Integer
    Public Property room1 As Integer
    Public Property room2 As Integer
    Public Property ventno As Integer
End Class

''' <summary>A ceiling vent between an upper and a lower room, with its opening triggers.</summary>
Public Class oCVent
    Public Property id As Integer
    Public Property upperroom As Integer
    Public Property lowerroom As Integer
    Public Property triggerSD As Boolean
    Public Property triggerHD As Boolean
    Public Property triggerHRR As Boolean
    Public Property triggerFO As Boolean
    Public Property triggerVL As Boolean
    Public Property triggerHO As Boolean
    Public Property triggerFR As Boolean
    Public Property sdtriggerroom As Integer
    Public Property HRRthreshold As Double
    Public Property HRRventopendelay As Double
    Public Property HRRventopenduration As Double
    Public Property triggerventopendelay As Double
    Public Property triggerventopenduration As Double
    Public Property autoopenvent As Boolean
    Public Property opentime As Double
    Public Property closetime As Double
    Public Property area As Double
    Public Property dischargecoeff As Double
    Public Property integrity As Double
    Public Property maxopening As Double
    Public Property maxopeningtime As Double
    Public Property gastemp As Double
    Public Property FRcriteria As Integer
End Class

''' <summary>An item (fire object) of the base model.</summary>
Public Class oItem
    Public Property id As Integer
    Public Property description As String
End Class
