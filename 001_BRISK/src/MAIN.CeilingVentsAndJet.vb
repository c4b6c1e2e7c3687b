' Sizes the per-vent arrays for ceiling vents between room pairs and estimates the peak
' ceiling-jet temperature above the fire. Resize_CVents must run after NumberCVents is filled and
' before vent data is stored beyond the old last index. CeilingJet_MaxTemp reads the fire room,
' fire height and fire location from shared module state.
Option Strict On

Imports System.ComponentModel
Imports CenterSpace.NMath.Stats
Imports System.Math
Imports System.Data.SqlClient
Imports System.Web


Partial Module MAIN

    Sub Resize_CVents()
        Try


            MaxNumberCVents = 0
            Dim ii As Integer
            Dim j As Integer

            ' Scans every room pair up to index NumberRooms + 1, so the vent dimension fits the
            ' largest count on any connection.
            For ii = 1 To NumberRooms + 1 'NumberRooms + 1
                For j = 1 To NumberRooms + 1 'NumberRooms + 1
                    If NumberCVents(ii, j) > MaxNumberCVents Then
                        MaxNumberCVents = NumberCVents(ii, j)
                    End If
                Next
            Next

            ' ReDim Preserve can change only the last dimension, so the room dimensions stay at 13
            ' while existing vent values are kept. With no vents anywhere, the arrays keep their
            ' current size.
            If MaxNumberCVents > 0 Then
                ReDim Preserve CVentOpenTime(13, 13, MaxNumberCVents)
                ReDim Preserve CVentArea(13, 13, MaxNumberCVents)
                ReDim Preserve CVentAuto(13, 13, MaxNumberCVents)
                ReDim Preserve CVentCloseTime(13, 13, MaxNumberCVents)
                ReDim Preserve trigger_device2(6, 13, 13, MaxNumberCVents)
                ReDim Preserve FRintegrity2(13, 13, MaxNumberCVents)
                ReDim Preserve FRMaxOpening2(13, 13, MaxNumberCVents)
                ReDim Preserve FRMaxOpeningTime2(13, 13, MaxNumberCVents)
                ReDim Preserve FRgastemp2(13, 13, MaxNumberCVents)
                ReDim Preserve AutoOpenCVent(13, 13, MaxNumberCVents)
                ReDim Preserve SDtriggerroom2(13, 13, MaxNumberCVents)
                ReDim Preserve HRR_ventopenduration2(13, 13, MaxNumberCVents)
                ReDim Preserve HRR_ventopendelay2(13, 13, MaxNumberCVents)
                ReDim Preserve trigger_ventopenduration2(13, 13, MaxNumberCVents)
                ReDim Preserve HRR_threshold2(13, 13, MaxNumberCVents)
                ReDim Preserve trigger_ventopendelay2(13, 13, MaxNumberCVents)
                ReDim Preserve HRR_threshold_time2(13, 13, MaxNumberCVents)
                ReDim Preserve HRRFlag2(13, 13, MaxNumberCVents)
                ReDim Preserve CVentBreakTime(13, 13, MaxNumberCVents)
                ReDim Preserve CVentBreakTimeClose(13, 13, MaxNumberCVents)

            End If
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in Module1.vb Resize_CVents")
        End Try
    End Sub

    Function CeilingJet_MaxTemp(Q As Double) As Double
        Dim z As Single
        ' The ceiling height above the fire must be positive, because z ^ (-5/3) is infinite at
        ' zero and not a number below it.
        z = CSng(RoomHeight(fireroom) - FireHeight(1))
        ' Location 0 uses Q as given, 1 doubles it and any other value quadruples it. For example,
        ' Q = 1000 and z = 2 give 16.9 × 100 × 0.315, about 53 above InteriorTemp.
        If FireLocation(1) = 0 Then
            Return 16.9 * Q ^ (2 / 3) * z ^ (-5 / 3) + InteriorTemp
        ElseIf FireLocation(1) = 1 Then
            Return 16.9 * (2 * Q) ^ (2 / 3) * z ^ (-5 / 3) + InteriorTemp
        Else
            Return 16.9 * (4 * Q) ^ (2 / 3) * z ^ (-5 / 3) + InteriorTemp
        End If
    End Function



End Module
