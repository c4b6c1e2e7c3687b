' Writes the results of a finished run, held in module-level arrays, to an indented XML file under
' RiskDataDirectory. The output name is derived from DataFile so that the input file is kept. The
' file holds one run element, and that element holds one room element per room. Each room holds an
' items element, which wraps an ignition record for each object after the first and then one time
' element per stored step with that room's measurements, plus extra measurements for the fire room
' only. The arrays, the counts and fireroom must already be filled before this is called, and
' nothing here changes them.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.String
Imports Extensions

Partial Module MAIN
    ''' <summary>
    ''' Builds the whole document in one pass with a forward-only XmlWriter, so the open and close
    ''' calls must stay paired and in this order. Any exception is caught and shown in a message box
    ''' instead of being raised to the caller.
    ''' </summary>
    Sub Save_output_xml()
        'save typical key values in xml output file -- fdsrun

        Dim settings As System.Xml.XmlWriterSettings = New System.Xml.XmlWriterSettings
        ' Holds first the bare output file name derived from DataFile, then the full path once
        ' RiskDataDirectory is put in front of it.
        Dim fname As String
        ' Room index, from 1 to NumberRooms; it is also compared with fireroom to decide whether
        ' the fire-room-only block is written.
        Dim rm As Integer
        ' Used by two loops in turn: first as an object index starting at 2 for the ignition
        ' records, then as the time-step index starting at 1.
        Dim ts As Integer
        ' Replace swaps every case-sensitive occurrence of "input". A name without it gets
        ' "_output" before its extension, so the output never overwrites the input it ran from.
        fname = DataFile.Replace("input", "output")
        ' For example, a DataFile of "room.xml" holds no "input", so Replace changes nothing and
        ' the name becomes "room_output.xml", while "fire_input.xml" has already become
        ' "fire_output.xml" through Replace.
        If fname = DataFile Then fname = Path.GetFileNameWithoutExtension(DataFile) & "_output" & Path.GetExtension(DataFile)
        Try
            ' Indentation and one attribute per line change only the whitespace in the file, not
            ' its elements or values.
            settings.Indent = True
            settings.NewLineOnAttributes = True
            ' The name is joined straight onto RiskDataDirectory with no separator added, so that
            ' string must already end with one; a bad or missing directory makes Create throw, and
            ' the Catch handles it.
            fname = RiskDataDirectory & fname
            ' Create replaces any existing file of the same name. The Using block disposes the
            ' writer when it ends, which flushes and closes the file even when a later write
            ' throws.
            Using writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(fname, settings)
                writer.WriteComment("Created by B-RISK Version 2024.2")
                ' Root element; it is closed after the room loop, so a run with no time steps
                ' still gives a well-formed file holding only this element and its two attributes.
                writer.WriteStartElement("run")
                ' id holds the whole DataFile value, not the derived output name, so the output
                ' points back to the input it came from.
                writer.WriteAttributeString("id", DataFile)
                ' Numbers become text through Visual Basic's implicit conversion, which follows
                ' the current culture, so decimal separators in the file can differ between
                ' machines.
                writer.WriteAttributeString("runtime", runtime)
                'ntspro+1 time intervals for values between each time step   11/1/2010
                If NumberTimeSteps > 0 Then
                    ' Each room is written in full before the next, and every room repeats all
                    ' time steps, so the file holds NumberRooms times (NumberTimeSteps + 1) time
                    ' elements.
                    For rm = 1 To NumberRooms
                        writer.WriteStartElement("room")
                        writer.WriteAttributeString("id", rm)
                        writer.WriteStartElement("items")
                        ' The count includes object 1, although only objects 2 onward get an
                        ' ignition record below; items stays open until after the time loop, so
                        ' the time elements are its children too.
                        writer.WriteAttributeString("value", NumberObjects)
                        'add new xml elements to specify object name and mechanism of secondary object ignition (tim, time, secondary (item) ignition time, description, value)   12/5/2010
                        For ts = 2 To NumberObjects
                            ' With NumberObjects of 1 or less the enclosing loop runs zero times
                            ' and no records are written; each record gives one object's ignition
                            ' time in seconds and its mode as stored.
                            writer.WriteStartElement("secondary_item_ignition_time")
                            writer.WriteAttributeString("id", ObjectItemID(ts))
                            writer.WriteAttributeString("description", ObjectDescription(ts))
                            writer.WriteAttributeString("value", ObjectIgnTime(ts))
                            writer.WriteAttributeString("units", "sec")
                            writer.WriteAttributeString("mode", ObjectIgnMode(ts))
                            writer.WriteEndElement()
                        Next
                        ' Steps run from 1 to NumberTimeSteps + 1, so 10 steps give 11 time
                        ' elements per room; each is opened here and closed only after its last
                        ' measurement, so every element below sits inside it.
                        For ts = 1 To NumberTimeSteps + 1
                            writer.WriteStartElement("time")
                            ' tim and FuelMassLossRate take the step but no room index, so every
                            ' room's element for the same step repeats the same time and the same
                            ' fuel mass loss value.
                            writer.WriteAttributeString("value", tim(ts, 1))
                            writer.WriteAttributeString("units", "sec")
                            writer.WriteStartElement("HeatRelease")
                            ' Only index 2 of the third dimension of HeatRelease is written; other
                            ' values along that dimension do not appear in the file.
                            writer.WriteAttributeString("value", HeatRelease(rm, ts, 2))
                            writer.WriteAttributeString("units", "kW")
                            writer.WriteEndElement()
                            writer.WriteStartElement("layerheight")
                            ' layerheight is written in metres as stored, with no conversion, as
                            ' are the pyrolysis extents and the visibility further down.
                            writer.WriteAttributeString("value", layerheight(rm, ts))
                            writer.WriteAttributeString("units", "m")
                            writer.WriteEndElement()
                            writer.WriteStartElement("uppertemp")
                            ' Temperatures are stored in kelvin and shifted by 273 to give
                            ' Celsius, so 573 K is written as 300; every later "- 273" does the
                            ' same.
                            writer.WriteAttributeString("value", uppertemp(rm, ts) - 273)
                            writer.WriteAttributeString("units", "C")
                            writer.WriteEndElement()
                            writer.WriteStartElement("lowertemp")
                            writer.WriteAttributeString("value", lowertemp(rm, ts) - 273)
                            writer.WriteAttributeString("units", "C")
                            writer.WriteEndElement()
                            writer.WriteStartElement("FuelMassLossRate")
                            writer.WriteAttributeString("value", FuelMassLossRate(ts, 1))
                            writer.WriteAttributeString("units", "kg/s")
                            writer.WriteEndElement()
                            writer.WriteStartElement("massplumeflow")
                            ' massplumeflow is indexed by time step first and room second, the
                            ' reverse of most arrays here; swapping the order would read another
                            ' room's data or go past the array bounds.
                            writer.WriteAttributeString("value", massplumeflow(ts, rm))
                            writer.WriteAttributeString("units", "kg/s")
                            writer.WriteEndElement()
                            writer.WriteStartElement("ventfire")
                            writer.WriteAttributeString("value", ventfire(rm, ts))
                            writer.WriteAttributeString("units", "kW")
                            writer.WriteEndElement()
                            'CO2VolumeFraction(rm,1) is CO2 volume fraction of the upper layer
                            writer.WriteStartElement("CO2VolumeFraction-u")
                            ' Volume fractions are scaled to percent here, so 0.21 is written as
                            ' 21.
                            writer.WriteAttributeString("value", CO2VolumeFraction(rm, ts, 1) * 100)
                            writer.WriteAttributeString("units", "%")
                            writer.WriteEndElement()
                            'COVolumeFraction(rm,1) is CO volume fraction of the upper layer
                            writer.WriteStartElement("COVolumeFraction-u")
                            ' For parts per million the fraction is multiplied by one million, so
                            ' 0.0005 is written as 500.
                            writer.WriteAttributeString("value", COVolumeFraction(rm, ts, 1) * 1000000)
                            writer.WriteAttributeString("units", "ppm")
                            writer.WriteEndElement()
                            'O2VolumeFraction(rm,1) is O2 volume fraction of the upper layer
                            writer.WriteStartElement("O2VolumeFraction-u")
                            writer.WriteAttributeString("value", O2VolumeFraction(rm, ts, 1) * 100)
                            writer.WriteAttributeString("units", "%")
                            writer.WriteEndElement()
                            'CO2VolumeFraction(rm,2) is CO2 volume fraction of the lower layer
                            writer.WriteStartElement("CO2VolumeFraction-l")
                            writer.WriteAttributeString("value", CO2VolumeFraction(rm, ts, 2) * 100)
                            writer.WriteAttributeString("units", "%")
                            writer.WriteEndElement()
                            'COVolumeFraction(rm,2) is CO volume fraction of the lower layer
                            writer.WriteStartElement("COVolumeFraction-l")
                            writer.WriteAttributeString("value", COVolumeFraction(rm, ts, 2) * 1000000)
                            writer.WriteAttributeString("units", "ppm")
                            writer.WriteEndElement()
                            'O2VolumeFraction(rm,2) is O2 volume fraction of the lower layer
                            writer.WriteStartElement("O2VolumeFraction-l")
                            writer.WriteAttributeString("value", O2VolumeFraction(rm, ts, 2) * 100)
                            writer.WriteAttributeString("units", "%")
                            writer.WriteEndElement()
                            'FEDSum is Sum of Fractional Effective Dosage
                            writer.WriteStartElement("FEDSum")
                            ' FEDSum and FEDRadSum are written as stored, and the units "-" mark a
                            ' dimensionless value.
                            writer.WriteAttributeString("value", FEDSum(rm, ts))
                            writer.WriteAttributeString("units", "-")
                            writer.WriteEndElement()
                            'add Average Temperature of upper layer of the Upperwall (Upperwalltemp(rm,ts)) and lower layer of the Lowerwall (Lowerwalltemp(rm,ts))    11/26/2010
                            'add Average Temperature of upper layer of the Ceiling (CeilingTemp(rm,ts)) and lower layer of the Floor (FloorTemp(rm,ts))                  12/6/2010
                            writer.WriteStartElement("Upperwalltemp")                        '1/24/08
                            ' Element names here differ in case ("Upperwalltemp" but
                            ' "lowerwalltemp"), and a reader that matches names exactly must use
                            ' these spellings.
                            writer.WriteAttributeString("value", Upperwalltemp(rm, ts) - 273) '1/24/08
                            writer.WriteAttributeString("units", "C")                        '1/24/08
                            writer.WriteEndElement()                                         '1/24/08
                            writer.WriteStartElement("lowerwalltemp")                        '1/24/08
                            writer.WriteAttributeString("value", LowerWallTemp(rm, ts) - 273) '1/24/08
                            writer.WriteAttributeString("units", "C")                        '1/24/08
                            writer.WriteEndElement()                                         '1/24/08
                            writer.WriteStartElement("CeilingTemp")                        '12/6/10
                            writer.WriteAttributeString("value", CeilingTemp(rm, ts) - 273) '12/6/10
                            writer.WriteAttributeString("units", "C")                        '12/6/10
                            writer.WriteEndElement()                                         '12/6/10
                            writer.WriteStartElement("FloorTemp")                        '12/6/10
                            writer.WriteAttributeString("value", FloorTemp(rm, ts) - 273) '12/6/10
                            writer.WriteAttributeString("units", "C")                        '12/6/10
                            writer.WriteEndElement()                                         '12/6/10

                            writer.WriteStartElement("target")
                            writer.WriteAttributeString("value", Target(rm, ts))
                            writer.WriteAttributeString("units", "kW")
                            writer.WriteEndElement()
                            writer.WriteStartElement("Y_pyrolysis")
                            writer.WriteAttributeString("value", Y_pyrolysis(rm, ts))
                            writer.WriteAttributeString("units", "m")
                            writer.WriteEndElement()
                            writer.WriteStartElement("X_pyrolysis")
                            writer.WriteAttributeString("value", X_pyrolysis(rm, ts))
                            writer.WriteAttributeString("units", "m")
                            writer.WriteEndElement()
                            writer.WriteStartElement("Z_pyrolysis")
                            writer.WriteAttributeString("value", Z_pyrolysis(rm, ts))
                            writer.WriteAttributeString("units", "m")
                            writer.WriteEndElement()
                            writer.WriteStartElement("UpwardFlameVelocity")
                            ' The middle index picks the direction: 1 for the upward value here
                            ' and 2 for the lateral value in the next element.
                            writer.WriteAttributeString("value", FlameVelocity(rm, 1, ts))
                            writer.WriteAttributeString("units", "m/s")
                            writer.WriteEndElement()
                            writer.WriteStartElement("LateralFlameVelocity")
                            writer.WriteAttributeString("value", FlameVelocity(rm, 2, ts))
                            writer.WriteAttributeString("units", "m/s")
                            writer.WriteEndElement()
                            writer.WriteStartElement("RoomPressure")
                            writer.WriteAttributeString("value", RoomPressure(rm, ts))
                            writer.WriteAttributeString("units", "Pa")
                            writer.WriteEndElement()
                            writer.WriteStartElement("Visibility")
                            writer.WriteAttributeString("value", Visibility(rm, ts))
                            writer.WriteAttributeString("units", "m")
                            writer.WriteEndElement()
                            'add Mass Flow Rate to Upper Layer (FlowToUpper(rm,ts)) and Lower Layer (FlowToLower(rm,ts))  12/9/10
                            writer.WriteStartElement("FlowToUpper")
                            writer.WriteAttributeString("value", FlowToUpper(rm, ts))
                            writer.WriteAttributeString("units", "kg/s")
                            writer.WriteEndElement()
                            writer.WriteStartElement("FlowToLower")
                            writer.WriteAttributeString("value", FlowToLower(rm, ts))
                            writer.WriteAttributeString("units", "kg/s")
                            writer.WriteEndElement()
                            writer.WriteStartElement("SurfaceRad")
                            writer.WriteAttributeString("value", SurfaceRad(rm, ts))
                            writer.WriteAttributeString("units", "kW")
                            writer.WriteEndElement()
                            'add FEDRadSum is sum of individual FED&Rad Dose                                                                           11/29/10
                            writer.WriteStartElement("FEDRadSum")
                            writer.WriteAttributeString("value", FEDRadSum(rm, ts))
                            writer.WriteAttributeString("units", "-")
                            writer.WriteEndElement()
                            'add optical density in upper layer (OD_upper(rm,ts)) and lower layer (OD_lower(rm,ts))                             11/29/10
                            writer.WriteStartElement("OD_upper")
                            writer.WriteAttributeString("value", OD_upper(rm, ts))
                            writer.WriteAttributeString("units", "1/m")
                            writer.WriteEndElement()
                            writer.WriteStartElement("OD_lower")
                            writer.WriteAttributeString("value", OD_lower(rm, ts))
                            writer.WriteAttributeString("units", "1/m")
                            writer.WriteEndElement()
                            writer.WriteStartElement("k_upper")            'corrected Atst 5/2010
                            ' The k values are derived, not stored: the optical density is scaled
                            ' by 2.3, so an OD_upper of 0.5 1/m is written as 1.15 1/m.
                            writer.WriteAttributeString("value", 2.3 * OD_upper(rm, ts))
                            writer.WriteAttributeString("units", "1/m")
                            writer.WriteEndElement()
                            writer.WriteStartElement("k_lower")           'corrected Atst 5/2010
                            writer.WriteAttributeString("value", 2.3 * OD_lower(rm, ts))
                            writer.WriteAttributeString("units", "1/m")
                            writer.WriteEndElement()
                            writer.WriteStartElement("UFlowToOutside")
                            ' UFlowToOutside is written in m3/s, a volume flow, unlike the kg/s
                            ' mass flows above.
                            writer.WriteAttributeString("value", UFlowToOutside(rm, ts))
                            writer.WriteAttributeString("units", "m3/s")
                            writer.WriteEndElement()
                            writer.WriteStartElement("HCNVolumeFraction-u")
                            writer.WriteAttributeString("value", HCNVolumeFraction(rm, ts, 1) * 1000000)
                            writer.WriteAttributeString("units", "ppm")
                            writer.WriteEndElement()
                            writer.WriteStartElement("HCNVolumeFraction-l")
                            writer.WriteAttributeString("value", HCNVolumeFraction(rm, ts, 2) * 1000000)
                            writer.WriteAttributeString("units", "ppm")
                            writer.WriteEndElement()
                            writer.WriteStartElement("SPR")
                            writer.WriteAttributeString("value", SPR(rm, ts))
                            writer.WriteAttributeString("units", "m2/s")
                            writer.WriteEndElement()
                            writer.WriteStartElement("UnexposedUpperwalltemp")
                            writer.WriteAttributeString("value", UnexposedUpperwalltemp(rm, ts) - 273)
                            writer.WriteAttributeString("units", "C")
                            writer.WriteEndElement()
                            writer.WriteStartElement("UnexposedLowerwalltemp")
                            writer.WriteAttributeString("value", UnexposedLowerwalltemp(rm, ts) - 273)
                            writer.WriteAttributeString("units", "C")
                            writer.WriteEndElement()
                            writer.WriteStartElement("UnexposedCeilingtemp")
                            writer.WriteAttributeString("value", UnexposedCeilingtemp(rm, ts) - 273)
                            writer.WriteAttributeString("units", "C")
                            writer.WriteEndElement()
                            writer.WriteStartElement("UnexposedFloortemp")
                            writer.WriteAttributeString("value", UnexposedFloortemp(rm, ts) - 273)
                            writer.WriteAttributeString("units", "C")
                            writer.WriteEndElement()
                            ' These elements appear only in the fire room's time steps, so
                            ' anything that reads other rooms must treat them as absent; CJetTemp
                            ' and GlobalER take no room index.
                            If rm = fireroom Then
                                writer.WriteStartElement("CJetVel")
                                ' The middle index of CJetTemp picks the quantity: 0 here for the
                                ' velocity element, 1 for the jet temperature and 2 for its
                                ' maximum, and the last two are converted from kelvin.
                                writer.WriteAttributeString("value", CJetTemp(ts, 0, 0))
                                writer.WriteAttributeString("units", "m/s")
                                writer.WriteEndElement()
                                writer.WriteStartElement("CJetTemp")
                                writer.WriteAttributeString("value", CJetTemp(ts, 1, 0) - 273)
                                writer.WriteAttributeString("units", "C")
                                writer.WriteEndElement()
                                writer.WriteStartElement("MaxCJetTemp")
                                writer.WriteAttributeString("value", CJetTemp(ts, 2, 0) - 273)
                                writer.WriteAttributeString("units", "C")
                                writer.WriteEndElement()
                                writer.WriteStartElement("GlobalER")
                                writer.WriteAttributeString("value", GlobalER(ts))
                                writer.WriteAttributeString("units", "-")
                                writer.WriteEndElement()
                                'write optical density of each object outside and inside the firecompartment  5/30/2017
                                writer.WriteStartElement("OD_outside")
                                writer.WriteAttributeString("value", OD_outside(rm, ts))
                                writer.WriteAttributeString("units", "1/m")
                                writer.WriteEndElement()
                                writer.WriteStartElement("OD_inside")
                                writer.WriteAttributeString("value", OD_inside(rm, ts))
                                writer.WriteAttributeString("units", "1/m")
                                writer.WriteEndElement()
                                'write the calculated link temperature
                                writer.WriteStartElement("LinkTemp")
                                writer.WriteAttributeString("value", LinkTemp(rm, ts) - 273)
                                writer.WriteAttributeString("units", "C")
                                writer.WriteEndElement()
                            End If
                            writer.WriteEndElement() ' for each parameter at each time step

                        Next ts
                        ' Closes items, which stayed open across both inner loops; the room
                        ' element is closed right after it.
                        writer.WriteEndElement()
                        ' Closes the room element.
                        writer.WriteEndElement()
                    Next rm
                End If
                ' Closes run; with every open call matched, leaving the Using block completes the
                ' file.
                writer.WriteEndElement()
            End Using
        Catch e As Exception
            ' Err.Description holds the message of the caught exception here; the sub then returns
            ' normally, so the caller gets no sign that the file is missing or incomplete.
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Exception in MODULE1.vb save_output_xml")
        End Try
    End Sub
End Module
