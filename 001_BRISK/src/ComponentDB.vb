Option Strict Off
Option Explicit On

Imports System.Xml.Linq

' The base model's records as the console reads them: the sampled variables' distributions and
' the lists of sprinklers, smoke detectors, fans, vents and items. Read_BaseFile_xml fills them
' from the base file and Save_BaseFile_xml writes them back; each Get function returns a new list
' of the records loaded.

''' <summary>
''' The distributions of the sampled variables, grouped as in the base file's distributions
''' element: "global" (the model-wide variables, id 1, 2, ... in their order), "room", "sprinkler",
''' "smoke_detector", "fan", "vent", "cvent" and "item" (id = the room's or component's id).
''' </summary>
Public Class DistributionClass
    Friend Shared ReadOnly Groups() As String = {"global", "room", "sprinkler", "smoke_detector", "fan", "vent", "cvent", "item"}
    Friend Shared ReadOnly Lists As New Dictionary(Of String, List(Of oDistribution))

    Shared Sub New()
        For Each g As String In Groups
            Lists(g) = New List(Of oDistribution)
        Next
    End Sub

    Public Shared Function GetDistributions() As List(Of oDistribution)
        Return GetGroup("global")
    End Function

    ''' <summary>The rooms' length and width distributions (SampleRoomData_LHS).</summary>
    Public Shared Function GetRoomDistributions() As List(Of oDistribution)
        Return GetGroup("room")
    End Function

    ''' <summary>Reads the distributions of the base file in basefile.</summary>
    Public Shared Sub Read_Distributions()
        Read_Distributions(XDocument.Load(basefile).Root)
    End Sub

    Friend Shared Sub Read_Distributions(ByVal root As XElement)
        For Each g As String In Groups
            Lists(g).Clear()
        Next
        For Each el As XElement In root.<distributions>.<distribution>
            Lists(el.@group).Add(New oDistribution With {.id = el.@id, .varname = el.@varname,
                .distribution = el.@distribution, .varvalue = el.@varvalue, .mean = el.@mean,
                .variance = el.@variance, .lbound = el.@lbound, .ubound = el.@ubound, .mode = el.@mode,
                .alpha = el.@alpha, .beta = el.@beta})
        Next
    End Sub

    Friend Shared Function Distributions_xml() As XElement
        Return <distributions>
                   <%= From g In Groups From d In Lists(g)
                       Select <distribution group=<%= g %> id=<%= d.id %> varname=<%= d.varname %>
                                  distribution=<%= d.distribution %> varvalue=<%= d.varvalue %> mean=<%= d.mean %>
                                  variance=<%= d.variance %> lbound=<%= d.lbound %> ubound=<%= d.ubound %>
                                  mode=<%= d.mode %> alpha=<%= d.alpha %> beta=<%= d.beta %>/> %>
               </distributions>
    End Function

    Friend Shared Function GetGroup(ByVal group As String) As List(Of oDistribution)
        Return New List(Of oDistribution)(Lists(group))
    End Function
End Class

Public Class SprinklerDB
    Friend Shared sprinklers As New List(Of oSprinkler)

    Public Shared Function GetSprinklers2() As List(Of oSprinkler)
        Return New List(Of oSprinkler)(sprinklers)
    End Function

    ''' <summary>Distributions of rti, cfactor, acttemp, sprdensity, sprr and sprz (id = sprinkler id).</summary>
    Public Shared Function GetSprDistributions() As List(Of oDistribution)
        Return DistributionClass.GetGroup("sprinkler")
    End Function
End Class

Public Class SmokeDetDB
    Friend Shared smokedets As New List(Of oSmokeDet)

    Public Shared Function GetSmokDets() As List(Of oSmokeDet)
        Return New List(Of oSmokeDet)(smokedets)
    End Function

    ''' <summary>Distributions of OD, sdr, sdz and charlength (id = detector id).</summary>
    Public Shared Function GetSDDistributions() As List(Of oDistribution)
        Return DistributionClass.GetGroup("smoke_detector")
    End Function
End Class

Public Class FanDB
    Friend Shared fans As New List(Of oFan)

    Public Shared Function GetFans() As List(Of oFan)
        Return New List(Of oFan)(fans)
    End Function

    ''' <summary>Distributions of fanflowrate, fanstarttime, fanpressurelimit and fanreliability (id = fan id).</summary>
    Public Shared Function GetFanDistributions() As List(Of oDistribution)
        Return DistributionClass.GetGroup("fan")
    End Function
End Class

Public Class VentDB
    Friend Shared cvents As New List(Of oCVent)

    ''' <summary>
    ''' The wall vents of the model, id 1, 2, ... in the order of the base file: by lower room,
    ''' then higher room (NumberRooms + 1 is outside), then vent number.
    ''' </summary>
    Public Shared Function GetVents() As List(Of oVent)
        Dim vents As New List(Of oVent)
        For r As Integer = 1 To NumberRooms
            For o As Integer = r + 1 To NumberRooms + 1
                For k As Integer = 1 To NumberVents(r, o)
                    vents.Add(New oVent With {.id = vents.Count + 1, .room1 = r, .room2 = o, .ventno = k})
                Next k
            Next o
        Next r
        Return vents
    End Function

    Public Shared Function GetCVents() As List(Of oCVent)
        Return New List(Of oCVent)(cvents)
    End Function

    ''' <summary>Distributions of the wall vents' sampled variables (id = vent id).</summary>
    Public Shared Function GetVentDistributions() As List(Of oDistribution)
        Return DistributionClass.GetGroup("vent")
    End Function

    ''' <summary>Distributions of the ceiling vents' sampled variables (id = ceiling vent id).</summary>
    Public Shared Function GetCVentDistributions() As List(Of oDistribution)
        Return DistributionClass.GetGroup("cvent")
    End Function
End Class

Public Class ItemDB
    ''' <summary>The items (fire objects) of the model, id 1, 2, ... in their order.</summary>
    Public Shared Function GetItemsv2() As List(Of oItem)
        Return (From i In Enumerable.Range(1, NumberObjects)
                Select New oItem With {.id = i, .description = ObjectDescription(i)}).ToList()
    End Function

    ''' <summary>Distributions of the items' sampled variables (id = item id).</summary>
    Public Shared Function GetItemDistributions() As List(Of oDistribution)
        Return DistributionClass.GetGroup("item")
    End Function
End Class
