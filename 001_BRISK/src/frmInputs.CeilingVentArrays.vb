Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Windows.Forms
Imports System.Windows
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing.Printing
Imports BRISK.GLOBAL_Renamed

Partial Public Class frmInputs
    ''' <summary>
    ''' Fills the ceiling vent arrays, indexed by (upper room, lower room, vent slot), from
    ''' every vent in ocVents. When itcounter is above zero and mc_vent_area is set, the area
    ''' and failure values come from the previous iteration instead.
    ''' </summary>
    Public Sub ceilingventarrays(ByRef ocVents As Object, ByRef ocVentDistributions As Object, ByVal itcounter As Object)
        'pass in ceiling vent object collection
        Try
            ' Counts restart from zero on every call. Room numbers must lie in 0 to 13. One
            ' outside that range throws, which ends the loop in the handler below.
            ReDim NumberCVents(13, 13)
            Dim maxventsroom As Integer = 0
            For Each singlevent In ocVents
                Dim ventid As Integer = singlevent.id
                Dim ur As Integer = singlevent.upperroom
                ' Slots are 1-based because the count is raised before it is used as the
                ' index, so slot 0 is never filled. For example, two vents from room 2 to room
                ' 1 take slots 1 and 2 and leave maxventsroom at 2.
                Dim lr As Integer = singlevent.lowerroom
                'need to redim according to max number of vents k
                NumberCVents(ur, lr) += 1
                'If the current max number of vents per room is greater than max then make the maxventsroom = current max number of vents per room
                If maxventsroom < NumberCVents(ur, lr) Then maxventsroom = NumberCVents(ur, lr)
                'redim performed here since total number of vents is not obtained until k= max number of vents per room
                ReDim Preserve CVentOpenTime(13, 13, maxventsroom)
                ' Preserve lets only the last dimension change, so the vent slot is the last
                ' index of every array. All of them must grow here, before the assignments
                ' below use the new slot.
                ReDim Preserve CVentCloseTime(13, 13, maxventsroom)
                ReDim Preserve CVentArea(13, 13, maxventsroom)
                ReDim Preserve CVentAuto(13, 13, maxventsroom)
                ReDim Preserve CVentDC(13, 13, maxventsroom)
                ReDim Preserve trigger_device2(6, 13, 13, maxventsroom)
                ReDim Preserve FRintegrity2(13, 13, maxventsroom)
                ReDim Preserve FRMaxOpening2(13, 13, maxventsroom)
                ReDim Preserve FRMaxOpeningTime2(13, 13, maxventsroom)
                ReDim Preserve FRgastemp2(13, 13, maxventsroom)
                ReDim Preserve FRcriteria2(13, 13, maxventsroom)
                ReDim Preserve FRfaildata2(13, 13, maxventsroom)
                ReDim Preserve SDtriggerroom2(13, 13, maxventsroom)
                ReDim Preserve HRR_threshold2(13, 13, maxventsroom)
                ReDim Preserve HRR_ventopendelay2(13, 13, maxventsroom)
                ReDim Preserve HRR_ventopenduration2(13, 13, maxventsroom)
                ReDim Preserve trigger_ventopendelay2(13, 13, maxventsroom)
                ReDim Preserve trigger_ventopenduration2(13, 13, maxventsroom)
                ReDim Preserve AutoOpenCVent(13, 13, maxventsroom)

                'General trigger for CVent opening as in user specified
                'trigger_device2(k, operator) array indicates in an OR configuration whether the trigger for vent k, is by SD, HD, HRR, FR or floor velocity condition
                trigger_device2(0, ur, lr, NumberCVents(ur, lr)) = singlevent.triggerSD
                trigger_device2(1, ur, lr, NumberCVents(ur, lr)) = singlevent.triggerHD
                trigger_device2(2, ur, lr, NumberCVents(ur, lr)) = singlevent.triggerHRR
                'For CVENTS it can be either FR MAX or Glass failure based solely on gas temps..........Although will be changed to HRR FLUX
                trigger_device2(3, ur, lr, NumberCVents(ur, lr)) = singlevent.triggerFO
                trigger_device2(4, ur, lr, NumberCVents(ur, lr)) = singlevent.triggerVL
                'Upper Layer Gas Temp trigger
                trigger_device2(5, ur, lr, NumberCVents(ur, lr)) = singlevent.triggerHO
                'FR max Criteria trigger
                trigger_device2(6, ur, lr, NumberCVents(ur, lr)) = singlevent.triggerFR
                'SD trigger room for use with wall dampers
                SDtriggerroom2(ur, lr, NumberCVents(ur, lr)) = singlevent.sdtriggerroom
                HRR_threshold2(ur, lr, NumberCVents(ur, lr)) = singlevent.HRRthreshold
                HRR_ventopendelay2(ur, lr, NumberCVents(ur, lr)) = singlevent.HRRventopendelay
                HRR_ventopenduration2(ur, lr, NumberCVents(ur, lr)) = singlevent.HRRventopenduration
                trigger_ventopendelay2(ur, lr, NumberCVents(ur, lr)) = singlevent.triggerventopendelay
                trigger_ventopenduration2(ur, lr, NumberCVents(ur, lr)) = singlevent.triggerventopenduration
                CVentAuto(ur, lr, NumberCVents(ur, lr)) = singlevent.autoopenvent
                CVentOpenTime(ur, lr, NumberCVents(ur, lr)) = singlevent.opentime
                CVentCloseTime(ur, lr, NumberCVents(ur, lr)) = singlevent.closetime
                CVentArea(ur, lr, NumberCVents(ur, lr)) = singlevent.area
                CVentDC(ur, lr, NumberCVents(ur, lr)) = singlevent.dischargecoeff

                FRintegrity2(ur, lr, NumberCVents(ur, lr)) = singlevent.integrity
                FRMaxOpening2(ur, lr, NumberCVents(ur, lr)) = singlevent.maxopening
                FRMaxOpeningTime2(ur, lr, NumberCVents(ur, lr)) = singlevent.maxopeningtime
                FRgastemp2(ur, lr, NumberCVents(ur, lr)) = singlevent.gastemp
                trigger_device2(6, ur, lr, NumberCVents(ur, lr)) = singlevent.triggerFR
                FRcriteria2(ur, lr, NumberCVents(ur, lr)) = singlevent.FRcriteria
                'Uses the last time step values for vent area/DC/integrity
                If Not mc_vent_area Is Nothing Then
                    'determines if this is an iterative run
                    If itcounter > 0 Then
                        ' The mc arrays are 0-based by vent id and by iteration, hence ventid
                        ' - 1 and itcounter - 1. ventid must therefore be 1 or more. Only the
                        ' values set in this block are replaced; the discharge coefficient and
                        ' trigger data stay as read from the vent.
                        FRintegrity2(ur, lr, NumberCVents(ur, lr)) = mc_integrity2(ventid - 1, itcounter - 1)
                        FRMaxOpening2(ur, lr, NumberCVents(ur, lr)) = mc_maxopening2(ventid - 1, itcounter - 1)
                        FRMaxOpeningTime2(ur, lr, NumberCVents(ur, lr)) = mc_maxopeningtime2(ventid - 1, itcounter - 1)
                        FRgastemp2(ur, lr, NumberCVents(ur, lr)) = mc_gastemp2(ventid - 1, itcounter - 1)
                        CVentArea(ur, lr, NumberCVents(ur, lr)) = mc_vent_area(ventid - 1, itcounter - 1)
                    End If
                End If
            Next
        Catch ex As Exception
            ' An error only shows a message. Vents handled before the failing one stay in the
            ' arrays, and later vents are not read.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in frmInputs.vb ceilingventarrays, line - " & Err.Erl)
        End Try
    End Sub
End Class
