' Loads fire simulation results from XML files into arrays that the rest of the form shares, with
' type conversions left to run-time coercion. Retrieve_ign_times fills arrays supplied by the
' caller with the ignition times and modes of secondary items from a single input file.
' Read_OutputFile_xml first reads the general settings of a base file, chiefly the version and the
' output interval. It then sizes every Monte Carlo result array from SimTime, OutputInterval,
' NumberRooms and the count of output*.xml files in RiskDataDirectory. Finally it reads each
' numbered output file into the iteration slot that matches its number. Any exception is shown in
' a message box and the method returns, leaving the arrays partly filled.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Xml
Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills itime and ignmode at indices 2 through n_max, so both arrays need an upper bound of at
    ''' least n_max; index 1 is not written. An empty path or a missing file leaves both arrays
    ''' unchanged without any message.
    ''' </summary>
    Public Sub Retrieve_ign_times(ByVal opendatafile As String, ByVal itime() As Single, ByVal ignmode() As String)
        'gets the ignition times of the secondary items from the input file
        Dim filtest As String
        Dim i As Integer
        Dim units As String

        Try
            If opendatafile <> "" Then
                ' Dir returns an empty string when nothing matches, which is how a missing file is
                ' detected.
                filtest = Dir(opendatafile, FileAttribute.Normal)
                If filtest <> "" Then
                    'read from input file
                    Dim settings As New XmlReaderSettings()
                    settings.IgnoreComments = True
                    settings.IgnoreWhitespace = True
                    Dim reader As XmlReader
                    reader = Xml.XmlReader.Create(opendatafile, settings)
                    'Read the XML file...
                    Using reader
                        reader.MoveToContent()
                        reader.ReadToDescendant("items")
                        ' Positions the reader on the first ignition element inside items. Each
                        ' ReadStartElement below consumes that empty element and lands on the next
                        ' sibling, so the attributes are read before it is called.
                        reader.ReadToDescendant("secondary_item_ignition_time")
                        For i = 2 To n_max
                            units = reader.Item("id")
                            itime(i) = CSng(reader.Item("value"))
                            units = reader.Item("units")
                            ignmode(i) = reader.Item("ignmode")
                            ' If the file holds fewer than n_max-1 of these elements, this call
                            ' throws, and the catch below reports the error after the earlier
                            ' entries have already been stored.
                            reader.ReadStartElement("secondary_item_ignition_time")
                        Next
                    End Using
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description & " Line " & Err.Erl, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Exception in Retrieve_ign_times ")
            Return
        End Try
    End Sub

    ''' <summary>
    ''' The output file's version is compared against fixed thresholds to decide which run
    ''' attributes exist. The arrays are reallocated on every call, which discards results from any
    ''' earlier call.
    ''' </summary>
    Public Sub Read_OutputFile_xml(ByRef basefile As String)
        Dim filtest As String
        Dim iteration As String
        Dim temp_str As String
        Dim version As String = ""
        Dim runtime As Double
        Dim iter As Integer
        Dim units As String
        Dim responsetime As String

        Try

            Dim nexti As Integer
            Dim i As Integer
            Dim j As Integer
            Dim r As Integer

            Dim temp As String
            Dim maxpt As Integer
            Dim maxiter As Integer

            Dim j_sp As Integer

            temp_str = "output.xml"

            If basefile <> "" Then
            'read from input file
            Dim settings As New XmlReaderSettings()
            settings.IgnoreComments = True
            settings.IgnoreWhitespace = True
            Using reader = Xml.XmlReader.Create(basefile, settings)

                'Read the XML file...
                    reader.Read()
                    ' The children of general_settings are read by position, not by name, in this
                    ' order: version, VM2, TalkToEVACNZ, units, Description, NumberIterations and
                    ' OutputInterval. Reordering them in the file would assign values to the wrong
                    ' fields.
                    reader.ReadStartElement("simulation")
                    reader.ReadStartElement("general_settings")
                    ' version is converted with CSng for every output file below, so it must hold
                    ' a number.
                    version = reader.ReadElementString
                    VM2 = reader.ReadElementContentAsString
                    TalkToEVACNZ = reader.ReadElementContentAsString

                    units = reader.ReadElementString
                    Description = reader.ReadElementString
                    NumberIterations = reader.ReadElementString
                    OutputInterval = reader.ReadElementString
            End Using
            End If

            ' Number of output steps; for example, a SimTime of 1200 and an interval of 30 give
            ' 40. The time dimension of the arrays below has an upper bound of maxpt+1. When the
            ' interval is not positive, maxpt stays 0.
            If IsNumeric(OutputInterval) And OutputInterval > 0 Then
                maxpt = Ceiling(SimTime / OutputInterval)
            End If

            ' Counts only files in the top level of the folder, which gives one iteration slot per
            ' output file in the last dimension of each array.
            maxiter = My.Computer.FileSystem.GetFiles(RiskDataDirectory, FileIO.SearchOption.SearchTopLevelOnly, "output*.xml").Count

            ReDim tempdatain(maxiter - 1)

            ReDim out_data(7, maxpt + 1, maxiter - 1)
            ReDim tempdata(NumberRooms, maxpt + 1, maxiter - 1)
            ReDim cdftempdata(NumberRooms, maxpt, maxiter - 1)
            ReDim cdftempdata2(NumberRooms, maxpt, 100)

            ReDim mc_ULTemp(NumberRooms, maxpt + 1, maxiter - 1)
            ReDim mc_HRR(NumberRooms, maxpt + 1, maxiter - 1)
            ReDim mc_Time(NumberRooms, maxpt + 1, maxiter - 1)
            ReDim mc_LLTemp(NumberRooms, maxpt + 1, maxiter - 1)
            ReDim mc_LayerHeight(NumberRooms, maxpt + 1, maxiter - 1)
            ReDim mc_FEDgas(NumberRooms, maxpt + 1, maxiter - 1)
            ReDim mc_FEDheat(NumberRooms, maxpt + 1, maxiter - 1)
            ReDim mc_visi(NumberRooms, maxpt + 1, maxiter - 1)

            ReDim mc_FLED(maxiter - 1)
            ReDim mc_FLED_actual(maxiter - 1)
            ReDim alphaTfitted(4, maxiter - 1)
            ReDim timeequiv(4, maxiter - 1)

            ReDim mc_sprnum(NumberRooms, maxpt + 1, maxiter - 1)

            Dim outputFiles(maxiter) As String
            Dim fileNumber As String
            iter = 0


            ' Each file goes to the slot given by the number in its name; for example,
            ' output12.xml is stored at index 11. A name whose remaining part is not a number
            ' makes CInt throw. A number above maxiter+1 falls outside outputFiles.
            For Each foundFile As String In My.Computer.FileSystem.GetFiles(RiskDataDirectory, FileIO.SearchOption.SearchTopLevelOnly, "output*.xml")
                fileNumber = My.Computer.FileSystem.GetName(foundFile)
                fileNumber = fileNumber.Replace(".xml", "")
                fileNumber = fileNumber.Replace("output", "")
                outputFiles(CInt(fileNumber) - 1) = foundFile
                iter = iter + 1
            Next

            iter = 0
            ' The loop stops at the first empty slot. outputFiles has one more slot than there are
            ' files, so that last slot stays Nothing and ends the loop. A gap in the file
            ' numbering also ends reading at that gap.
            While outputFiles(iter) <> Nothing

                temp_str = outputFiles(iter)

                If temp_str <> "" Then
                filtest = Dir(temp_str, FileAttribute.Normal)
                If filtest <> "" Then
                    'read from input file

                    Dim settings As New XmlReaderSettings()
                    settings.IgnoreComments = True
                    settings.IgnoreWhitespace = True

                    Dim reader As XmlReader
                    reader = Xml.XmlReader.Create(temp_str, settings)
                    'Read the XML file...
                    Using reader

                        reader.Read()
                        ' After the output start tag the reader sits on the run element, so the
                        ' attribute reads up to the next ReadStartElement come from run.
                        reader.ReadStartElement("output")
                        iteration = reader.Item("id")
                        runtime = reader.Item("runtime")
                        ' For example, a version of 2013.05 reads the FLED, fitted_alpha and
                        ' flashover attributes but not the time-equivalence ones, whose threshold
                        ' is 2014.15.
                        If CSng(version) > 2012.01 Then
                            mc_FLED(iter) = reader.Item("sampled_FLED")
                            mc_FLED_actual(iter) = reader.Item("actual_FLED")
                        End If
                        If CSng(version) > 2014.15 Then
                            timeequiv(0, iter) = reader.Item("time_equiv_vm")
                            timeequiv(1, iter) = reader.Item("time_equiv_c")
                            timeequiv(2, iter) = reader.Item("time_equiv_uw")
                            timeequiv(4, iter) = reader.Item("time_equiv_f")
                        End If
                        If CSng(version) > 2012.12 Then
                            alphaTfitted(0, iter) = reader.Item("fitted_alpha")
                        End If
                        If CSng(version) > 2012.13 Then
                            alphaTfitted(1, iter) = reader.Item("HRR_at_FO")
                            alphaTfitted(2, iter) = reader.Item("time_at_FO")
                            alphaTfitted(3, iter) = reader.Item("HRR_at_VL")
                            alphaTfitted(4, iter) = reader.Item("time_at_VL")
                        End If

                        If CSng(version) > 2012.51 Then
                            ' The detector and activation-count attributes are read into units and
                            ' discarded, and reading them does not move the reader.
                            units = reader.Item("heat_detector_activation_time")
                        End If

                        units = reader.Item("sprinkler_activation_time")
                        If CSng(version) > 2021.2 Then
                            units = reader.Item("num_smokedet_activated")
                        End If
                        units = reader.Item("num_sprinklers_activated")

                        reader.ReadStartElement("run")
                        ' The sprinkler count comes from the number attribute of responsetime and
                        ' sizes sresptm. A count of 0 gives an empty array.
                        NumSprinklers = reader.Item("number")
                        reader.ReadStartElement("responsetime")
                        Dim sresptm(NumSprinklers - 1) As Single

                        ' Reallocated for every file, so its contents never carry over from one
                        ' iteration to the next.
                        ReDim tempdata_SPR(NumSprinklers - 1, maxiter - 1)

                        If mc_sat IsNot Nothing Then
                            ' The array is kept only when its element count already equals
                            ' NumSprinklers*maxiter; for example, 3 sprinklers and 5 files give
                            ' 15. Any other size reallocates it and clears the earlier iterations.
                            If mc_sat.Length = NumSprinklers * maxiter Then
                                ReDim Preserve mc_sat(NumSprinklers - 1, maxiter - 1)
                            Else
                                ReDim mc_sat(NumSprinklers - 1, maxiter - 1)
                            End If
                        Else
                            ReDim mc_sat(NumSprinklers - 1, maxiter - 1)
                        End If

                        'sprinkler response time
                        For r = 1 To NumSprinklers
                            units = reader.Item("id")
                            sresptm(r - 1) = reader.Item("value")
                            units = reader.Item("units")
                            reader.ReadStartElement("sprinkler")
                        Next
                        ' An empty responsetime element has no end tag, and ReadStartElement has
                        ' already moved past it, so the end tag is read only when sprinkler
                        ' children exist.
                        If NumSprinklers > 0 Then
                            reader.ReadEndElement() 'responsetime
                        End If
                        ' The sort orders activation times, and zeros for sprinklers that never
                        ' activated come first. For example, {45, 0, 30} becomes {0, 30, 45},
                        ' which is stored as {SimTime, 30, 45}.
                        Array.Sort(sresptm)
                        For j_sp = 1 To NumSprinklers
                            If sresptm(j_sp - 1) = 0 Then
                                'nothing activated, sprinkler time missing or zero 
                                mc_sat(j_sp - 1, iter) = SimTime
                            Else
                                mc_sat(j_sp - 1, iter) = sresptm(j_sp - 1)
                            End If
                        Next

                        If mc_sdat IsNot Nothing Then
                            ' NumSmokeDetectors is not read in this method; its current value
                            ' sizes the array under the same keep-or-reallocate rule used for
                            ' mc_sat.
                            If mc_sdat.Length = NumSmokeDetectors * maxiter Then
                                ReDim Preserve mc_sdat(NumSmokeDetectors - 1, maxiter - 1)
                            Else
                                ReDim mc_sdat(NumSmokeDetectors - 1, maxiter - 1)
                            End If
                        Else
                            ReDim mc_sdat(NumSmokeDetectors - 1, maxiter - 1)
                        End If
                        'smoke dets

                        If reader.Name = "smoke_detectors" Then
                            reader.ReadStartElement("smoke_detectors")
                            If reader.Name = "smoke_detector" Then
                                While reader.Name = "smoke_detector"
                                    temp = reader.Item("id")
                                    units = reader.Item("units")
                                    responsetime = reader.Item("responsetime")
                                    reader.ReadStartElement("smoke_detector")
                                    ' Detector ids start at 1 and map to row id-1. The response
                                    ' time string is converted to the element type when it is
                                    ' assigned.
                                    mc_sdat(CInt(temp) - 1, iter) = responsetime
                                End While
                                reader.ReadEndElement() 'smoke_detectors
                            End If
                        End If

                        ' Fan entries are read only to move the reader past them; none of their
                        ' values is stored.
                        If reader.Name = "fans" Then
                            reader.ReadStartElement("fans")
                            If reader.Name = "fan" Then
                                While reader.Name = "fan"
                                    units = reader.Item("id")
                                    units = reader.Item("units")
                                    units = reader.Item("responsetime")
                                    reader.ReadStartElement("fan")
                                End While
                                reader.ReadEndElement() 'fans
                            End If
                        End If


                        ' The count is taken from the value attribute of items before the reader
                        ' enters that element.
                        NumberObjects = reader.Item("value")

                        reader.ReadStartElement("items")

                        nexti = NumberObjects
                        ' There are NumberObjects-1 ignition entries, one for each item from 2
                        ' onward. A description is read only when the element carries exactly four
                        ' attributes.
                        For i = 2 To nexti

                            units = reader.Item("id")
                            If reader.AttributeCount = 4 Then
                                units = reader.Item("description")
                            End If
                            units = reader.Item("value")
                            units = reader.Item("units")
                            units = reader.Item("ignmode")

                            reader.ReadStartElement("secondary_item_ignition_time")
                        Next

                        ' With one object the items element has no children and no end tag, so the
                        ' end tag is read only when the element had children.
                        If NumberObjects > 1 Then
                            reader.ReadEndElement() 'items
                        End If

                        ' Rooms fill indices 1 through NumberRooms of the first dimension; index 0
                        ' is not written here.
                        For r = 1 To NumberRooms
                            j = reader.Item("id")
                            reader.ReadStartElement("room")
                            'read each time in the room until "room" read to the end of the room
                            j = 0
                            While reader.Name = "time"
                                ' When a room has more time points than the time dimension holds,
                                ' the method returns at once, leaving the remaining rooms and
                                ' files unread.
                                If mc_Time.GetUpperBound(1) < j Then
                                    Return
                                End If
                                ' The children of time are consumed in a fixed order: HeatRelease,
                                ' layerheight, uppertemp, lowertemp, FEDSum, Visibility and
                                ' FEDRadSum. Each value is read before its empty element is
                                ' consumed.
                                mc_Time(r, j, iter) = reader.Item("value")
                                units = reader.Item("units")
                                reader.ReadStartElement("time")
                                mc_HRR(r, j, iter) = reader.Item("value")
                                units = reader.Item("units")
                                reader.ReadStartElement("HeatRelease")
                                mc_LayerHeight(r, j, iter) = reader.Item("value")
                                units = reader.Item("units")
                                reader.ReadStartElement("layerheight")
                                mc_ULTemp(r, j, iter) = reader.Item("value")
                                units = reader.Item("units")
                                reader.ReadStartElement("uppertemp")
                                mc_LLTemp(r, j, iter) = reader.Item("value")
                                units = reader.Item("units")
                                reader.ReadStartElement("lowertemp")
                                mc_FEDgas(r, j, iter) = reader.Item("value")
                                units = reader.Item("units")
                                reader.ReadStartElement("FEDSum")
                                mc_visi(r, j, iter) = reader.Item("value")
                                units = reader.Item("units")
                                reader.ReadStartElement("Visibility")
                                mc_FEDheat(r, j, iter) = reader.Item("value")
                                units = reader.Item("units")
                                reader.ReadStartElement("FEDRadSum")

                                reader.ReadEndElement() 'time

                                'count how many sprinklers are activated at this time
                                For n As Integer = 1 To NumSprinklers
                                    ' Step j stands for time j*OutputInterval, and a zero response
                                    ' time counts as not activated. For example, with an interval
                                    ' of 30 and times of 0, 45 and 90, step 2 (60 s) counts 1
                                    ' sprinkler and step 3 (90 s) counts 2.
                                    If sresptm(n - 1) <> 0 AndAlso (j * OutputInterval >= sresptm(n - 1)) Then
                                        mc_sprnum(r, j, iter) = mc_sprnum(r, j, iter) + 1
                                    End If
                                Next

                                j = j + 1

                            End While
                            ' Closes the room so that the reader rests on the next room element.
                            reader.ReadEndElement() 'room
                        Next
                    End Using
                End If
                End If

                ' The iteration index stays equal to the file number minus one, because the slots
                ' were filled by file number.
                iter = iter + 1

            End While


        Catch ex As Exception
            ' Any failure abandons every remaining file, and the arrays keep whatever had already
            ' been read.
            MsgBox(Err.Description & " Line " & Err.Erl, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Exception in Read_OutputFile_xml ")
            Return
        End Try
    End Sub

End Class
