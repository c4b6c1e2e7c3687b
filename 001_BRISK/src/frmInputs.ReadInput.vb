' Loads a saved project: the open handler asks for a base*.xml file, makes its folder the project
' folder, reads the base model and distributions, and loads results only when that folder holds
' sampledata.dat. Read_InputFile_dat fills the mc_ arrays from that binary file. The 1D arrays are
' indexed by iteration, and the 2D arrays by object and then iteration. Which fields the file
' holds depends on the version number in its header. Read_InputFile_xml reads fire-object
' positions and identifiers from an input xml file. All results land in shared module-level
' variables, and failures are shown in a message box rather than passed to the caller.
Imports System.IO
Imports System.Xml
Imports System.Math
Imports System.Windows.Forms.DataVisualization.Charting


Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles both the menu item and the toolbar button. Every step after the dialog depends on
    ''' basefile and RiskDataDirectory, which are set near the start.
    ''' </summary>
    Private Sub OpenBaseModelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenBaseModelToolStripMenuItem.Click, OpenToolStripButton.Click

        Try

            ' FilterIndex is 1-based, so 2 preselects the base*.xml filter. Clearing FileName
            ' stops the previous choice from being offered again.
            OpenFileDialog2.CheckPathExists = True
            OpenFileDialog2.InitialDirectory = RiskDataDirectory
            OpenFileDialog2.Title = "Open Base File"
            OpenFileDialog2.Filter = "All Files (*.*)|*.*|Base Files (base*.xml)|base*.xml"
            OpenFileDialog2.FilterIndex = 2
            OpenFileDialog2.FileName = ""
            OpenFileDialog2.RestoreDirectory = True

            Dim result As DialogResult = OpenFileDialog2.ShowDialog()
            If result = DialogResult.OK Then
                basefile = OpenFileDialog2.FileName
            ElseIf result = DialogResult.Cancel Then
                ' Cancel returns before anything is cleared, so the current model and log stay as
                ' they were.
                Exit Sub
            End If

            rtb_log.Clear()

            ' The trailing backslash is needed because later paths are built by plain
            ' concatenation, such as RiskDataDirectory & "sampledata.dat".
            RiskDataDirectory = Path.GetDirectoryName(basefile) & "\"
            Label5.Text = "Current project folder is: " & RiskDataDirectory
            Read_BaseFile_xml(basefile, False)

            ' Distributions are read after the base file, so that read sees the project folder and
            ' model just loaded.
            DistributionClass.Read_Distributions()       'Read distributions from database

            If My.Computer.FileSystem.DirectoryExists(RiskDataDirectory) Then
                ' Results exist only if sampledata.dat is present. The output xml is read before
                ' the sampled inputs, and both reads use the folder set above.
                If My.Computer.FileSystem.FileExists(RiskDataDirectory & "sampledata.dat") Then    'Read analysis results if output file exists
                    Read_OutputFile_xml(basefile)
                    Read_InputFile_dat()
                End If
            End If

            ProjectDirectory = RiskDataDirectory

            ToolStripStatusLabel1.Text = OpenFileDialog2.SafeFileName & " loaded"

            ' Resets the working directory to the executable's folder, so relative paths used
            ' elsewhere do not resolve against the project folder.
            ChDir(My.Application.Info.DirectoryPath)

            Exit Sub
        Catch ex As Exception
            ' A failure part-way leaves earlier assignments in place, such as a changed
            ' RiskDataDirectory, and nothing is rolled back.
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Exception in OpenBaseModelToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the sampled-input arrays from sampledata.dat, one record for each iteration. The
    ''' number of records is the number of input*.xml files in the project folder. Object counts
    ''' come first from the databases and are partly replaced by the file header.
    ''' </summary>
    Public Sub Read_InputFile_dat()
        Dim i, j, num_files As Integer
        Dim sprlist = New List(Of oSprinkler)()
        ' These database counts are starting values. Sprinkler, vent, cvent and item counts may be
        ' overwritten from the header below. Smoke detector and fan counts are never read from the
        ' file, so they must match what was written.
        sprlist = SprinklerDB.GetSprinklers2
        NumSprinklers = sprlist.Count

        Dim smokeDetList = New List(Of oSmokeDet)()
        smokeDetList = SmokeDetDB.GetSmokDets
        NumSmokeDetectors = smokeDetList.Count

        Dim fanlist = New List(Of oFan)()
        fanlist = FanDB.GetFans
        NumFans = fanlist.Count

        Dim ventlist = New List(Of oVent)()
        ventlist = VentDB.GetVents
        DFG.number_vents = ventlist.Count

        Dim cventlist = New List(Of oCVent)()
        cventlist = VentDB.GetCVents
        DFG.number_cvents = cventlist.Count

        Dim itemlist = New List(Of oItem)()
        itemlist = ItemDB.GetItemsv2
        NumItems = itemlist.Count

        Dim file As FileStream = Nothing
        Dim reader As BinaryReader = Nothing

        Try

            ' Each completed iteration leaves one input*.xml file. This count, not a value stored
            ' in the .dat file, decides how many records are read and the second dimension of
            ' every array.
            num_files = My.Computer.FileSystem.GetFiles(RiskDataDirectory, FileIO.SearchOption.SearchTopLevelOnly, "input*.xml").Count
            IterationsCompleted = num_files

            ' With no iterations the method returns before opening the file, and all mc_ arrays
            ' keep their earlier contents.
            If num_files = 0 Then
                Exit Sub
            End If

            MAIN.Number_TimeSteps()

            file = New FileStream(RiskDataDirectory & "sampledata.dat", FileMode.Open, FileAccess.Read)
            reader = New BinaryReader(file)

            ' Each ReDim discards old values. Arrays whose fields an older file lacks stay at
            ' zero.
            ReDim mc_InteriorTemp(0 To num_files - 1)
            ReDim mc_ExteriorTemp(0 To num_files - 1)
            ReDim mc_RelativeHumidity(0 To num_files - 1)
            ReDim mc_FLED(0 To num_files - 1)
            ReDim mc_FLED_actual(0 To num_files - 1)
            ReDim mc_SDReliability(0 To num_files - 1)
            ReDim mc_FanReliability(0 To num_files - 1)
            ReDim mc_SprReliability(0 To num_files - 1)
            ReDim mc_SprSuppressProb(0 To num_files - 1)
            ReDim mc_SprCooling(0 To num_files - 1)
            ReDim mc_PeakHRR(0 To num_files - 1)
            ReDim mc_AlphaT(0 To num_files - 1)
            ReDim mc_HoC_fuel(0 To num_files - 1)
            ReDim mc_presoot(0 To num_files - 1)
            ReDim mc_preCO(0 To num_files - 1)

            ' The header holds the version, then the sprinkler count, then, depending on version,
            ' counts for vents, cvents and items, all stored as doubles. Everything after the
            ' header is read in this order, so any change to the order shifts every later value.
            Dim vers As Double = reader.ReadDouble
            NumSprinklers = reader.ReadDouble
            ' Version tests are strictly greater-than. For a file at or below 2012.15 the vent
            ' count keeps its database value and the vent arrays are not resized here.
            If vers > 2012.15 Then
                DFG.number_vents = reader.ReadDouble
                If DFG.number_vents > 0 Then
                    ReDim mc_vent_height(0 To DFG.number_vents - 1, 0 To num_files - 1)
                    ReDim mc_vent_width(0 To DFG.number_vents - 1, 0 To num_files - 1)
                    ReDim mc_ventprob(0 To DFG.number_vents - 1, 0 To num_files - 1)
                    ReDim mc_HOreliability(0 To DFG.number_vents - 1, 0 To num_files - 1)
                    ReDim mc_integrity(0 To DFG.number_vents - 1, 0 To num_files - 1)
                    ReDim mc_maxopening(0 To DFG.number_vents - 1, 0 To num_files - 1)
                    ReDim mc_maxopeningtime(0 To DFG.number_vents - 1, 0 To num_files - 1)
                    ReDim mc_gastemp(0 To DFG.number_vents - 1, 0 To num_files - 1)
                    ReDim mc_vent_opentime(0 To DFG.number_vents - 1, 0 To num_files - 1)
                    ReDim mc_vent_duration(0 To DFG.number_vents - 1, 0 To num_files - 1)
                Else
                    ReDim mc_vent_height(0 To 0, 0 To num_files - 1)
                    ReDim mc_vent_width(0 To 0, 0 To num_files - 1)
                    ReDim mc_ventprob(0 To 0, 0 To num_files - 1)
                    ReDim mc_HOreliability(0 To 0, 0 To num_files - 1)
                    ReDim mc_integrity(0 To 0, 0 To num_files - 1)
                    ReDim mc_maxopening(0 To 0, 0 To num_files - 1)
                    ReDim mc_maxopeningtime(0 To 0, 0 To num_files - 1)
                    ReDim mc_gastemp(0 To 0, 0 To num_files - 1)
                    ReDim mc_vent_opentime(0 To 0, 0 To num_files - 1)
                    ReDim mc_vent_duration(0 To 0, 0 To num_files - 1)
                End If
            End If

            ' The cvent count sits in the header only for versions after 2013.21, so it must be
            ' read here, before the item count, to keep the header aligned.
            If vers > 2013.21 Then
                DFG.number_cvents = reader.ReadDouble
                If DFG.number_cvents > 0 Then
                    ReDim mc_vent_area(0 To DFG.number_cvents - 1, 0 To num_files - 1)
                    ReDim mc_integrity2(0 To DFG.number_cvents - 1, 0 To num_files - 1)
                    ReDim mc_maxopening2(0 To DFG.number_cvents - 1, 0 To num_files - 1)
                    ReDim mc_maxopeningtime2(0 To DFG.number_cvents - 1, 0 To num_files - 1)
                    ReDim mc_gastemp2(0 To DFG.number_cvents - 1, 0 To num_files - 1)

                Else
                    ReDim mc_vent_area(0 To 0, 0 To num_files - 1)
                    ReDim mc_integrity2(0 To 0, 0 To num_files - 1)
                    ReDim mc_maxopening2(0 To 0, 0 To num_files - 1)
                    ReDim mc_maxopeningtime2(0 To 0, 0 To num_files - 1)
                    ReDim mc_gastemp2(0 To 0, 0 To num_files - 1)

                End If
            End If

            If vers > 2016.02 Then
                NumItems = reader.ReadDouble
                If NumItems > 0 Then
                    ReDim mc_item_co2(0 To NumItems - 1, 0 To num_files - 1)
                    ReDim mc_item_hoc(0 To NumItems - 1, 0 To num_files - 1)
                    ReDim mc_item_hrrua(0 To NumItems - 1, 0 To num_files - 1)
                    ReDim mc_item_lhog(0 To NumItems - 1, 0 To num_files - 1)
                    ReDim mc_item_RLF(0 To NumItems - 1, 0 To num_files - 1)
                    ReDim mc_item_soot(0 To NumItems - 1, 0 To num_files - 1)
                Else
                    ReDim mc_item_co2(0 To 0, 0 To num_files - 1)
                    ReDim mc_item_hoc(0 To 0, 0 To num_files - 1)
                    ReDim mc_item_hrrua(0 To 0, 0 To num_files - 1)
                    ReDim mc_item_lhog(0 To 0, 0 To num_files - 1)
                    ReDim mc_item_RLF(0 To 0, 0 To num_files - 1)
                    ReDim mc_item_soot(0 To 0, 0 To num_files - 1)
                End If
            End If
            ' Item elevations have no count of their own and reuse NumItems. That count comes from
            ' the header when the version is above 2016.02, which is always the case for a version
            ' above 2020.02.
            If vers > 2020.02 Then
                If NumItems > 0 Then
                    ReDim mc_item_elev(0 To NumItems - 1, 0 To num_files - 1)
                Else
                    ReDim mc_item_elev(0 To 0, 0 To num_files - 1)
                End If
            End If

            ' NumberRooms is not stored in the file and must already hold the room count. When it
            ' is zero the room arrays are not resized, and the room loop below does not run.
            If NumberRooms > 0 Then
                ReDim mc_room_length(0 To NumberRooms - 1, 0 To num_files - 1)
                ReDim mc_room_width(0 To NumberRooms - 1, 0 To num_files - 1)
            End If

            ' NumSprinklers here is the header value, so these arrays match the file even if the
            ' database now lists a different number of sprinklers.
            If NumSprinklers > 0 Then
                ReDim mc_RadialDist(0 To NumSprinklers - 1, 0 To num_files - 1)
                ReDim mc_RTI(0 To NumSprinklers - 1, 0 To num_files - 1)
                ReDim mc_cfactor(0 To NumSprinklers - 1, 0 To num_files - 1)
                ReDim mc_acttemp(0 To NumSprinklers - 1, 0 To num_files - 1)
                ReDim mc_dist(0 To NumSprinklers - 1, 0 To num_files - 1)
                ReDim mc_waterdensity(0 To NumSprinklers - 1, 0 To num_files - 1)
            Else
                ReDim mc_RadialDist(0 To 0, 0 To num_files - 1)
                ReDim mc_RTI(0 To 0, 0 To num_files - 1)
                ReDim mc_cfactor(0 To 0, 0 To num_files - 1)
                ReDim mc_acttemp(0 To 0, 0 To num_files - 1)
                ReDim mc_dist(0 To 0, 0 To num_files - 1)
                ReDim mc_waterdensity(0 To 0, 0 To num_files - 1)
            End If

            ' Smoke detector arrays are resized only for versions after 2012.38. For older files
            ' they keep whatever shape they had before.
            If vers > 2012.38 Then
                If NumSmokeDetectors > 0 Then
                    ReDim mc_SDRadialDist(0 To NumSmokeDetectors - 1, 0 To num_files - 1)
                    ReDim mc_SDOD(0 To NumSmokeDetectors - 1, 0 To num_files - 1)
                    ReDim mc_SDZ(0 To NumSmokeDetectors - 1, 0 To num_files - 1)
                    ReDim mc_SDcharlength(0 To NumSmokeDetectors - 1, 0 To num_files - 1)
                Else
                    ReDim mc_SDRadialDist(0 To 0, 0 To num_files - 1)
                    ReDim mc_SDOD(0 To 0, 0 To num_files - 1)
                    ReDim mc_SDZ(0 To 0, 0 To num_files - 1)
                    ReDim mc_SDcharlength(0 To 0, 0 To num_files - 1)
                End If
            End If

            If NumFans > 0 Then
                ReDim mc_fanflowrate(0 To NumFans - 1, 0 To num_files - 1)
                ReDim mc_fanstarttime(0 To NumFans - 1, 0 To num_files - 1)
                ReDim mc_fanpressurelimit(0 To NumFans - 1, 0 To num_files - 1)
                ReDim mc_fanIDreliability(0 To NumFans - 1, 0 To num_files - 1)
            Else
                ReDim mc_fanflowrate(0 To 0, 0 To num_files - 1)
                ReDim mc_fanstarttime(0 To 0, 0 To num_files - 1)
                ReDim mc_fanpressurelimit(0 To 0, 0 To num_files - 1)
                ReDim mc_fanIDreliability(0 To 0, 0 To num_files - 1)
            End If

            ' For version 2024.3 with 2 sprinklers, 1 smoke detector, no fans, 1 vent, 1 room and
            ' no items, a record is 15 scalars + 12 sprinkler values + 4 detector values + 10 vent
            ' values + 2 room values = 43 doubles, or 344 bytes.
            For j = 1 To num_files

                mc_InteriorTemp(j - 1) = reader.ReadDouble
                mc_ExteriorTemp(j - 1) = reader.ReadDouble
                mc_RelativeHumidity(j - 1) = reader.ReadDouble
                mc_FLED(j - 1) = reader.ReadDouble
                ' For files at or below 2012.01 this field is absent, and its slot stays at the
                ' zero set by ReDim.
                If vers > 2012.01 Then
                    mc_FLED_actual(j - 1) = reader.ReadDouble
                End If

                mc_HoC_fuel(j - 1) = reader.ReadDouble
                mc_presoot(j - 1) = reader.ReadDouble
                mc_preCO(j - 1) = reader.ReadDouble

                If vers > 2012.38 Then
                    mc_SDReliability(j - 1) = reader.ReadDouble
                End If

                If vers > 2012.43 Then
                    mc_FanReliability(j - 1) = reader.ReadDouble
                End If

                mc_SprReliability(j - 1) = reader.ReadDouble

                If vers > 2011.28 Then
                    mc_SprSuppressProb(j - 1) = reader.ReadDouble
                    mc_SprCooling(j - 1) = reader.ReadDouble
                End If

                If vers > 2012.09 Then
                    mc_PeakHRR(j - 1) = reader.ReadDouble
                    mc_AlphaT(j - 1) = reader.ReadDouble
                End If

                ' Each sprinkler contributes six consecutive doubles. Row i-1 holds sprinkler i,
                ' so with 3 sprinklers rows 0 to 2 are filled for column j-1.
                For i = 1 To NumSprinklers
                    If NumSprinklers > 0 Then
                        mc_RadialDist(i - 1, j - 1) = reader.ReadDouble
                        mc_RTI(i - 1, j - 1) = reader.ReadDouble
                        mc_cfactor(i - 1, j - 1) = reader.ReadDouble
                        mc_acttemp(i - 1, j - 1) = reader.ReadDouble
                        mc_dist(i - 1, j - 1) = reader.ReadDouble
                        mc_waterdensity(i - 1, j - 1) = reader.ReadDouble
                    End If  'Number sprinklers > 0
                Next i          'Next sprinkler

                ' Detectors are read for versions above 2012.38. The characteristic length needs a
                ' version above 2012.39, so a file at exactly 2012.39 holds 3 values per detector
                ' instead of 4.
                If vers > 2012.38 Then
                    For i = 1 To NumSmokeDetectors
                        mc_SDRadialDist(i - 1, j - 1) = reader.ReadDouble
                        mc_SDOD(i - 1, j - 1) = reader.ReadDouble
                        mc_SDZ(i - 1, j - 1) = reader.ReadDouble
                        If vers > 2012.39 Then mc_SDcharlength(i - 1, j - 1) = reader.ReadDouble
                    Next
                End If

                If vers > 2012.43 Then
                    For i = 1 To NumFans
                        mc_fanflowrate(i - 1, j - 1) = reader.ReadDouble
                        mc_fanstarttime(i - 1, j - 1) = reader.ReadDouble
                        mc_fanpressurelimit(i - 1, j - 1) = reader.ReadDouble
                        mc_fanIDreliability(i - 1, j - 1) = reader.ReadDouble
                    Next
                End If

                ' Vent fields are grouped by type across all vents, not grouped by vent: every
                ' height/width pair first, then every probability, and so on. Each group is gated
                ' by its own version threshold.
                If vers > 2012.15 Then
                    If DFG.number_vents > 0 Then
                        For i = 1 To DFG.number_vents
                            mc_vent_height(i - 1, j - 1) = reader.ReadDouble            'Random variable for height
                            mc_vent_width(i - 1, j - 1) = reader.ReadDouble             'Random variable for width
                        Next
                    End If
                End If

                If vers > 2012.16 Then
                    If DFG.number_vents > 0 Then
                        For i = 1 To DFG.number_vents
                            mc_ventprob(i - 1, j - 1) = reader.ReadDouble
                        Next
                    End If
                End If

                If vers > 2012.38 Then
                    If DFG.number_vents > 0 Then
                        For i = 1 To DFG.number_vents
                            mc_HOreliability(i - 1, j - 1) = reader.ReadDouble
                        Next
                    End If
                End If

                If vers > 2013.08 Then
                    If DFG.number_vents > 0 Then
                        For i = 1 To DFG.number_vents
                            mc_integrity(i - 1, j - 1) = reader.ReadDouble
                            mc_maxopening(i - 1, j - 1) = reader.ReadDouble
                            mc_maxopeningtime(i - 1, j - 1) = reader.ReadDouble
                        Next
                    End If
                End If

                If vers > 2013.21 Then
                    If DFG.number_vents > 0 Then
                        For i = 1 To DFG.number_vents
                            mc_gastemp(i - 1, j - 1) = reader.ReadDouble
                        Next
                    End If
                End If

                ' The open time follows each vent for versions above 2020.041. For versions above
                ' 2024.2 it is paired with a duration, giving two values per vent.
                If vers > 2020.041 Then
                    If DFG.number_vents > 0 Then
                        For i = 1 To DFG.number_vents
                            mc_vent_opentime(i - 1, j - 1) = reader.ReadDouble
                            If vers > 2024.2 Then mc_vent_duration(i - 1, j - 1) = reader.ReadDouble
                        Next
                    End If
                End If

                ' Rooms contribute a length and width pair each, for versions above 2013.11.
                If vers > 2013.11 Then
                    For i = 1 To NumberRooms
                        mc_room_length(i - 1, j - 1) = reader.ReadDouble                'Random variable for room length
                        mc_room_width(i - 1, j - 1) = reader.ReadDouble                 'Random variable for room width
                    Next
                End If

                ' Each item contributes six values. All elevations come afterwards in a separate
                ' pass over the items.
                If vers > 2016.02 Then
                    For i = 1 To NumItems
                        mc_item_co2(i - 1, j - 1) = reader.ReadDouble
                        mc_item_hoc(i - 1, j - 1) = reader.ReadDouble
                        mc_item_hrrua(i - 1, j - 1) = reader.ReadDouble
                        mc_item_lhog(i - 1, j - 1) = reader.ReadDouble
                        mc_item_RLF(i - 1, j - 1) = reader.ReadDouble
                        mc_item_soot(i - 1, j - 1) = reader.ReadDouble
                    Next
                End If

                If vers > 2020.02 Then
                    For i = 1 To NumItems
                        mc_item_elev(i - 1, j - 1) = reader.ReadDouble
                    Next
                End If

            Next j

            ' Closing the BinaryReader also closes the FileStream underneath it, so only the
            ' reader is closed here.
            reader.Close()
            Exit Sub

        Catch ex As Exception
            ' On failure both objects are closed so the file is not left locked. The arrays may be
            ' partly filled.
            If reader IsNot Nothing Then reader.Close()
            If file IsNot Nothing Then file.Close()
            MsgBox(Err.Description & " Line " & Err.Erl, MsgBoxStyle.Exclamation, "Exception in Read_InputFile_dat ")
        End Try

    End Sub

    ''' <summary>
    ''' Reads the fire objects from an input xml file. Each object's centre, cosines and index go
    ''' into item_location, its item ID into ObjectItemID, and, for newer files, its description and
    ''' label. Indexes run from 1 to the object count, and index 0 is unused.
    ''' </summary>
    Public Sub Read_InputFile_xml(ByRef opendatafile As String)
        'Read input file in xml
        Dim i As Integer
        Dim vers As Double
        Dim descrip As String
        Dim item_ID As Integer

        Try
            If opendatafile <> "" Then
                Dim FN As String
                ' Dir returns an empty string when no file matches, so a missing file skips all
                ' reading.
                FN = Dir(opendatafile)
                If FN <> "" Then
                    Dim readersettings As New System.Xml.XmlReaderSettings()
                    readersettings.IgnoreComments = True
                    readersettings.IgnoreWhitespace = True
                    ' Comments and whitespace are skipped, so each ReadElementString lands
                    ' directly on the next element. The elements must therefore appear in exactly
                    ' the order read below.
                    Dim reader As XmlReader = XmlReader.Create(opendatafile, readersettings)
                    Using reader

                        ' The version is taken as the content of the first general_settings
                        ' element. It decides which optional elements are skipped later.
                        reader.ReadToDescendant("general_settings")
                        vers = reader.ReadElementString

                        reader.MoveToContent()
                        reader.ReadToDescendant("fires")

                        reader.ReadToFollowing("number_objects")
                        n_max = reader.ReadElementString    'Number of fire objects
                        ' Preserve keeps the existing values while the object dimension grows or
                        ' shrinks to n_max. The label, description and ID arrays start empty.
                        ReDim Preserve GLOBAL_Renamed.item_location(8, n_max)
                        ReDim ObjLabel(n_max)       'User defined label
                        ReDim ObjectDescription(n_max)
                        ReDim GLOBAL_Renamed.ObjectItemID(n_max)       'Item ID

                        ' After reading number_objects, the reader sits on the first fire element,
                        ' so its attributes can be read before the element is entered.
                        item_ID = reader("id")
                        GLOBAL_Renamed.ObjectItemID(1) = item_ID

                        If vers > 2012.04 Then
                            ObjectDescription(1) = reader("description")
                            ObjLabel(1) = reader("userlabel")
                        End If

                        reader.ReadStartElement("fire")

                        For i = 1 To n_max
                            ' Each object is located by seeking obj_length. The elements after it
                            ' are then read positionally: length, width, one skipped value, x and
                            ' y.
                            reader.ReadToFollowing("obj_length")
                            Dim obj_length As Single = CSng(reader.ReadElementString)
                            Dim obj_width As Single = CSng(reader.ReadElementString)
                            descrip = reader.ReadElementString
                            Dim x_loc As Single = CSng(reader.ReadElementString)
                            ' Stores the centre rather than the corner. For example, x = 2 and
                            ' length = 1 give 2.5.
                            GLOBAL_Renamed.item_location(1, i) = x_loc + obj_length / 2.0F
                            Dim y_loc As Single = CSng(reader.ReadElementString)
                            GLOBAL_Renamed.item_location(2, i) = y_loc + obj_width / 2.0F
                            descrip = reader.ReadElementString
                            descrip = reader.ReadElementString
                            If vers > 2011.01 Then
                                descrip = reader.ReadElementString  'item_ID
                            End If
                            If vers > 2011.26 Then
                                descrip = reader.ReadElementString  'material ID
                            End If

                            ' These version-dependent elements are read only to move past them,
                            ' and their values are discarded.
                            If vers > 2012.05 Then
                                descrip = reader.ReadElementString
                                descrip = reader.ReadElementString
                                If vers > 2011.23 Then
                                    descrip = reader.ReadElementString
                                End If
                                descrip = reader.ReadElementString
                            End If
                            ' Rows 3 to 6 take the next four values, and row 8 records the
                            ' object's own index. Row 7 is not set here.
                            If vers > 2011.04 Then
                                GLOBAL_Renamed.item_location(3, i) = CSng(reader.ReadElementString)   'xcos
                                GLOBAL_Renamed.item_location(4, i) = CSng(reader.ReadElementString)   'ycos
                                GLOBAL_Renamed.item_location(5, i) = CSng(reader.ReadElementString)   'zcos
                                GLOBAL_Renamed.item_location(6, i) = CSng(reader.ReadElementString)
                                GLOBAL_Renamed.item_location(8, i) = i
                            End If

                            ' Seeks HRR, then skips it and, for versions above 2012.27, two more
                            ' elements. This must leave the reader at the end tag of the fire
                            ' element.
                            reader.ReadToFollowing("HRR")
                            descrip = reader.ReadElementString
                            If vers > 2012.27 Then
                                descrip = reader.ReadElementString
                                descrip = reader.ReadElementString
                            End If

                            ' ReadEndElement throws if the reader is not at the end tag. A
                            ' mismatch between the version and the elements actually present
                            ' surfaces here.
                            reader.ReadEndElement()

                            ' The last object has no following fire element, so attributes are
                            ' read only while more objects remain.
                            If i < n_max Then
                                item_ID = reader("id")
                                GLOBAL_Renamed.ObjectItemID((i + 1)) = item_ID

                                If vers > 2012.04 Then
                                    ObjectDescription((i + 1)) = reader("description")
                                    ObjLabel((i + 1)) = reader("userlabel")
                                    reader.ReadStartElement("fire")
                                End If
                            End If

                        Next i

                    End Using   'reader
                End If
            End If
            ' Set even when no file was read, in which case it takes whatever value n_max already
            ' held.
            NumberObjects = n_max
            Exit Sub

        Catch ex As Exception
            MsgBox(Err.Description & " Line " & Err.Erl, MsgBoxStyle.Exclamation, "Exception in Read_InputFile_xml ")
        End Try
    End Sub

End Class
