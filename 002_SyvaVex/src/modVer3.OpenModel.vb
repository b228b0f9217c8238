' Loads a saved model from an open file into the module-wide AutoDeskModel record, then indexes
' what it read for later lookups. Reading is strictly sequential: a version number, a version
' string, four flags, one count per element kind, and then each kind's records in a fixed order.
' Every read therefore depends on all earlier reads having consumed exactly what was written.
' While each section is read, dictionaries are filled that map Revit unique IDs, parsed ETABSGUID
' strings, positive integer IDs or names back to 1-based array positions. Version 5 files carry a
' further tail of GUID maps and deleted or meshed object sets, which are then translated into
' Revit identifiers.
Option Explicit On

Imports System.Math
Imports System.IO
Imports System.Windows.Forms

Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB

Partial Module modVer3
#Region "    "
    ''' <summary>
    ''' Returns True once the body for an accepted version has been read. Returns False for a
    ''' version of zero or below, 1, 2 or above 5, and shows a message box in the last two cases. fn
    ''' is the number of a file the caller has already opened for FileGet. Reading starts at the
    ''' file's current position and leaves it just past the last value read, so opening and closing
    ''' the file stay with the caller.
    ''' </summary>
    Public Function OpenAutoDeskModel(ByRef fn As Integer) As Boolean
        Dim x As strString
        Dim pType As Boolean
        Dim ckString As strString
        Dim tRevitLevel As rvtLevels
        Dim tRevitLine As rvtLines
        Dim tRevitWall As rvtWalls
        Dim tRevitGrid As rvtGrids
        Dim tRevitFloor As rvtFloors
        Dim tRevitArc As rvtArcs
        Dim tRevitMaterial As rvtMaterials
        Dim tRevitLoadCase As rvtLoadCases
        Dim tRevitLoadCombo As rvtLoadCombos
        Dim tRevitPointLoad As rvtPointLoads
        Dim tRevitLineLoad As rvtLineLoads
        Dim tRevitAreaLoad As rvtAreaLoads
        Dim tRevitLevelSpliceInfo As rvtLevelSpliceInfo
        Dim tRevitETABSColumnSpliceInfo As rvtETABSColumnSlpiceInfo
        ' Filled during the footing and grid sections so that the integer written after each of
        ' those records is consumed. Neither array is kept on AutoDeskModel.
        Dim footingObjectNo() As Integer
        Dim columnObjectNo() As Integer

        ' Initialize is called before the first read. Arrays whose count turns out to be zero are
        ' not re-dimensioned below, so they keep whatever state this call leaves.
        AutoDeskModel.Initialize()

        ' The first value in the file is the format number, and only 3, 4 and 5 lead to the record
        ' sections. A value of 0 or less returns False with no message. 1, 2 and anything above 5
        ' show a message and then return False.
        FileGet(fn, AutoDeskModel.VersionNo)
        '   This is a bug fix:
        If (AutoDeskModel.VersionNo <= 0) Then
            Return False
        ElseIf (AutoDeskModel.VersionNo = 1) Or (AutoDeskModel.VersionNo = 2) Then
            MsgBox("This .EXR file was created by an older version of ETABS or CydeRen, and is not compatible with the present version of these programs. Please export a new .EXR file from the current version of ETABS or CydeRen.")
            Return False
        ElseIf (AutoDeskModel.VersionNo > 5) Then
            MsgBox("This .EXR file was created by a newer version of ETABS, SAP2000, or CydeRen, and is not compatible with the present version of this program.")
            Return False
        ElseIf (AutoDeskModel.VersionNo = 3) Or (AutoDeskModel.VersionNo = 4) Or (AutoDeskModel.VersionNo = 5) Then
            ' The global is set before the section loops because each of them checks it to decide
            ' whether ETABSGUID strings are parsed. AutoDeskModel.VersionNo is checked again after
            ' the loops to decide whether the version-5 tail is read.
            EXRFileVersionNumber = AutoDeskModel.VersionNo
            x.textValue = ""
            ' The version text is read through the strString structure, and only its textValue is
            ' kept on the model.
            FileGet(fn, x)
            AutoDeskModel.Version = x.textValue
            ' Four flags are read in the order they were written. They are stored but not acted on
            ' in this function.
            FileGet(fn, AutoDeskModel.ModelAvailable)
            FileGet(fn, AutoDeskModel.IsRevitModelAvailable)
            FileGet(fn, AutoDeskModel.IsUpdatingETABSModel)
            FileGet(fn, AutoDeskModel.SelectedObjectOnly)
            ' All thirteen counts must be read before any record, since each one sizes an array
            ' below and bounds its read loop. Their order matches the order of the sections that
            ' follow: levels, lines, walls, grids, floors, footings, arcs, materials, load cases,
            ' load combos, point loads, line loads and area loads.
            FileGet(fn, AutoDeskModel.NumberRevitLevels)
            FileGet(fn, AutoDeskModel.NumberRevitLines)
            FileGet(fn, AutoDeskModel.NumberRevitWalls)
            FileGet(fn, AutoDeskModel.NumberRevitGrids)
            FileGet(fn, AutoDeskModel.NumberRevitFloors)
            FileGet(fn, AutoDeskModel.NumberRevitFootings)
            FileGet(fn, AutoDeskModel.NumberRevitArcs)
            FileGet(fn, AutoDeskModel.NumberRevitMaterials)
            FileGet(fn, AutoDeskModel.NumberRevitLoadCases)
            FileGet(fn, AutoDeskModel.NumberRevitLoadCombos)
            FileGet(fn, AutoDeskModel.NumberRevitPointLoads)
            FileGet(fn, AutoDeskModel.NumberRevitLineLoads)
            FileGet(fn, AutoDeskModel.NumberRevitAreaLoads)

            ' ReDim with a count gives bounds 0 to count, and the loops fill 1 to count, so index
            ' 0 stays unused and every map below stores 1-based positions. For 3 levels,
            ' RevitLevels, StoryObjectNo and RevitSpliceLevels each get indices 0 to 3. A count of
            ' 0 or less skips the ReDim, and the matching For loop then runs no iterations.
            If (AutoDeskModel.NumberRevitLevels > 0) Then
                ReDim AutoDeskModel.RevitLevels(AutoDeskModel.NumberRevitLevels)
                ReDim AutoDeskModel.StoryObjectNo(AutoDeskModel.NumberRevitLevels)
                ' RevitSpliceLevels is sized here but is only filled near the end, in the
                ' version-5 tail.
                ReDim AutoDeskModel.RevitSpliceLevels(AutoDeskModel.NumberRevitLevels)
            End If
            If (AutoDeskModel.NumberRevitLines > 0) Then
                ReDim AutoDeskModel.RevitLines(AutoDeskModel.NumberRevitLines)
                ReDim AutoDeskModel.LineObjectNo(AutoDeskModel.NumberRevitLines)
                ' RevitETABSColumnSplices is sized by the line count here and is filled only in
                ' the version-5 tail.
                ReDim AutoDeskModel.RevitETABSColumnSplices(AutoDeskModel.NumberRevitLines)
            End If
            If (AutoDeskModel.NumberRevitWalls > 0) Then
                ReDim AutoDeskModel.RevitWalls(AutoDeskModel.NumberRevitWalls)
                ReDim AutoDeskModel.WallAreaObjectNo(AutoDeskModel.NumberRevitWalls)
            End If
            If (AutoDeskModel.NumberRevitGrids > 0) Then
                ReDim AutoDeskModel.RevitGrids(AutoDeskModel.NumberRevitGrids)
            End If
            If (AutoDeskModel.NumberRevitFloors > 0) Then
                ReDim AutoDeskModel.RevitFloors(AutoDeskModel.NumberRevitFloors)
                ReDim AutoDeskModel.FloorAreaObjectNo(AutoDeskModel.NumberRevitFloors)
            End If
            If (AutoDeskModel.NumberRevitFootings > 0) Then
                ' Footings get no object-number array on the model; their trailing numbers go into
                ' the local footingObjectNo.
                ReDim AutoDeskModel.RevitFootings(AutoDeskModel.NumberRevitFootings)
            End If
            If (AutoDeskModel.NumberRevitArcs > 0) Then
                ReDim AutoDeskModel.RevitArcs(AutoDeskModel.NumberRevitArcs)
            End If
            If (AutoDeskModel.NumberRevitMaterials > 0) Then
                ReDim AutoDeskModel.RevitMaterials(AutoDeskModel.NumberRevitMaterials)
                ReDim AutoDeskModel.MaterialObjectNo(AutoDeskModel.NumberRevitMaterials)
            End If
            If (AutoDeskModel.NumberRevitLoadCases > 0) Then
                ReDim AutoDeskModel.RevitLoadCases(AutoDeskModel.NumberRevitLoadCases)
                ReDim AutoDeskModel.LoadCaseObjectNo(AutoDeskModel.NumberRevitLoadCases)
            End If
            If (AutoDeskModel.NumberRevitLoadCombos > 0) Then
                ReDim AutoDeskModel.RevitLoadCombos(AutoDeskModel.NumberRevitLoadCombos)
                ReDim AutoDeskModel.LoadComboObjectNo(AutoDeskModel.NumberRevitLoadCombos)
            End If
            If (AutoDeskModel.NumberRevitPointLoads > 0) Then
                ReDim AutoDeskModel.RevitPointLoads(AutoDeskModel.NumberRevitPointLoads)
                ReDim AutoDeskModel.PointLoadObjectNo(AutoDeskModel.NumberRevitPointLoads)
            End If
            If (AutoDeskModel.NumberRevitLineLoads > 0) Then
                ReDim AutoDeskModel.RevitLineLoads(AutoDeskModel.NumberRevitLineLoads)
                ReDim AutoDeskModel.LineLoadObjectNo(AutoDeskModel.NumberRevitLineLoads)
            End If
            If (AutoDeskModel.NumberRevitAreaLoads > 0) Then
                ReDim AutoDeskModel.RevitAreaLoads(AutoDeskModel.NumberRevitAreaLoads)
                ReDim AutoDeskModel.AreaLoadObjectNo(AutoDeskModel.NumberRevitAreaLoads)
            End If

            ' set up dictionary for level-by-elevation lookups
            AutoDeskModel.levelIndicesByElevation = New SortedDictionary(Of Double, Integer)(New CydeRenGeom.cLevelElevCompare())

            ' Each level record is followed by its story object number, so the two reads
            ' alternate. Only the first level seen at an elevation is indexed. With levels 1 and 2
            ' both at elevation 10, the map keeps 10 → 1 and ignores level 2. Whether two
            ' elevations count as equal is decided by cLevelElevCompare, not by plain Double
            ' equality.
            For i As Integer = 1 To AutoDeskModel.NumberRevitLevels
                FileGet(fn, AutoDeskModel.RevitLevels(i))
                If Not AutoDeskModel.levelIndicesByElevation.ContainsKey(AutoDeskModel.RevitLevels(i).Elevation) Then
                    AutoDeskModel.levelIndicesByElevation(AutoDeskModel.RevitLevels(i).Elevation) = i
                End If
                FileGet(fn, AutoDeskModel.StoryObjectNo(i))
            Next

            ' set up unique ID lookups for lines:
            AutoDeskModel.rvtLinesIDsToIndices = New SortedDictionary(Of Integer, Integer)
            AutoDeskModel.rvtLinesUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            AutoDeskModel.rvtLinesETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            ' Each line record is followed by its object number. The unique-ID map is filled by
            ' index assignment, so if two lines share a RevitGUID, the later index replaces the
            ' earlier one. Empty strings are skipped and never become keys.
            For i As Integer = 1 To AutoDeskModel.NumberRevitLines
                FileGet(fn, AutoDeskModel.RevitLines(i))
                FileGet(fn, AutoDeskModel.LineObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(i).GUIDS.RevitGUID) Then
                    AutoDeskModel.rvtLinesUniqueIdsToIndices(AutoDeskModel.RevitLines(i).GUIDS.RevitGUID) = i
                End If

                ' The ETABSGUID string is parsed only for version 5 files. New Guid throws on text
                ' that is not in a GUID format. The catch swallows that error, so the line is
                ' simply absent from rvtLinesETABSGuidsToIndices and loading carries on. Duplicate
                ' GUIDs behave like duplicate unique IDs: the last index wins.
                If (EXRFileVersionNumber >= 5) And (Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(i).GUIDS.ETABSGUID)) Then
                    Try
                        Dim thisEtabsGuid As New Guid(AutoDeskModel.RevitLines(i).GUIDS.ETABSGUID)
                        AutoDeskModel.rvtLinesETABSGuidsToIndices(thisEtabsGuid) = i
                    Catch ex As Exception
                        ' do nothing
                        System.Diagnostics.Debug.Print("conversion from guid string to guid failed")
                    End Try
                End If

                ' Columns are grouped by their 2D location in columnStacks. Each location holds a
                ' map from bottom elevation to line index, ordered by cLevelElevCompare. A column
                ' running from z1 = 12 down to z2 = 0 is stored under bottomZ 0. Two columns at
                ' the same location and bottom elevation leave only the later index. columnStacks
                ' is not created in this function, so it must already exist when this runs.
                If (AutoDeskModel.RevitLines(i).LineType = eLineType.linetypeColumn) Then
                    Dim columnLocation As Autodesk.Revit.DB.XYZ = AutoDeskModel.RevitLines(i).NodePoint1_2D
                    If Not AutoDeskModel.columnStacks.ContainsKey(columnLocation) Then
                        AutoDeskModel.columnStacks(columnLocation) = New SortedDictionary(Of Double, Integer)(New CydeRenGeom.cLevelElevCompare())
                    End If
                    Dim bottomZ As Double = Min(AutoDeskModel.RevitLines(i).z1, AutoDeskModel.RevitLines(i).z2)
                    AutoDeskModel.columnStacks(columnLocation)(bottomZ) = i
                End If

                ' keep track of lines by ETABS' unique IDs:
                ' deprecated code for EXR v <4:
                Dim thisLineId As Integer = AutoDeskModel.RevitLines(i).ID
                ' Only positive IDs are mapped, so a zero or negative ID leaves no entry. A
                ' repeated ID keeps the last index.
                If (thisLineId > 0) Then
                    AutoDeskModel.rvtLinesIDsToIndices(thisLineId) = i
                End If
                ' unique GUIDs are enough to identify lines
            Next

            ' set up unique ID lookups for walls:
            AutoDeskModel.rvtWallsIDsToIndices = New SortedDictionary(Of Integer, Integer)
            AutoDeskModel.rvtWallsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            AutoDeskModel.rvtWallsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            AutoDeskModel.rvtWallOpeningUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            AutoDeskModel.rvtWallOpeningETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            ' Walls and wall openings share one array and are told apart by isOpeningProp.
            ' Openings go only to the two opening maps and never to the integer-ID map. Plain
            ' walls go to the three wall maps.
            For i As Integer = 1 To AutoDeskModel.NumberRevitWalls

                FileGet(fn, AutoDeskModel.RevitWalls(i))
                FileGet(fn, AutoDeskModel.WallAreaObjectNo(i))

                ' keep track of openings:
                If AutoDeskModel.RevitWalls(i).isOpeningProp Then
                    ' An opening's unique ID maps to a single index, so a later opening with the
                    ' same RevitGUID replaces the earlier one. Plain walls below keep lists
                    ' instead.
                    If Not String.IsNullOrEmpty(AutoDeskModel.RevitWalls(i).GUIDS.RevitGUID) Then
                        AutoDeskModel.rvtWallOpeningUniqueIdsToIndices(AutoDeskModel.RevitWalls(i).GUIDS.RevitGUID) = i
                    End If
                    If (EXRFileVersionNumber >= 5) And (Not String.IsNullOrEmpty(AutoDeskModel.RevitWalls(i).GUIDS.ETABSGUID)) Then
                        Try
                            Dim thisEtabsGuid As New Guid(AutoDeskModel.RevitWalls(i).GUIDS.ETABSGUID)
                            AutoDeskModel.rvtWallOpeningETABSGuidsToIndices(thisEtabsGuid) = i
                        Catch ex As Exception
                            ' do nothing
                            System.Diagnostics.Debug.Print("conversion from guid string to guid failed")
                        End Try
                    End If
                Else
                    ' Plain walls keep a list per unique ID because several wall records may carry
                    ' the same RevitGUID. Indices are appended in file order. For example, records
                    ' 2 and 5 with the same unique ID give the list {2, 5}.
                    Dim thisUniqueId As String = AutoDeskModel.RevitWalls(i).GUIDS.RevitGUID
                    If Not String.IsNullOrEmpty(thisUniqueId) Then
                        If AutoDeskModel.rvtWallsUniqueIdsToIndices.ContainsKey(thisUniqueId) Then
                            AutoDeskModel.rvtWallsUniqueIdsToIndices(thisUniqueId).Add(i)
                        Else
                            AutoDeskModel.rvtWallsUniqueIdsToIndices(thisUniqueId) = New List(Of Integer)({i})
                        End If
                    End If
                    ' keep track of walls by ETABS' unique GUIDs:
                    If (EXRFileVersionNumber >= 5) And (Not String.IsNullOrEmpty(AutoDeskModel.RevitWalls(i).GUIDS.ETABSGUID)) Then
                        ' A parse failure is swallowed as it is for lines, which leaves that wall
                        ' out of rvtWallsETABSGuidsToIndices.
                        Try
                            Dim thisEtabsGuid As New Guid(AutoDeskModel.RevitWalls(i).GUIDS.ETABSGUID)
                            AutoDeskModel.rvtWallsETABSGuidsToIndices(thisEtabsGuid) = i
                        Catch ex As Exception
                            ' do nothing
                            System.Diagnostics.Debug.Print("conversion from guid string to guid failed")
                        End Try

                    End If

                    ' keep track of walls by ETABS' unique IDs:
                    ' deprecated code for EXR v <4:
                    Dim thisWallId As Integer = AutoDeskModel.RevitWalls(i).ID
                    ' Wall IDs follow the same rule as line IDs: only positive values are mapped,
                    ' and the last index wins.
                    If (thisWallId > 0) Then
                        AutoDeskModel.rvtWallsIDsToIndices(thisWallId) = i
                    End If
                End If

            Next

            ' Each grid record is followed by an integer, which lands in the local columnObjectNo.
            ' That array is sized by the grid count so that indices 1 to NumberRevitGrids exist.
            ReDim columnObjectNo(AutoDeskModel.NumberRevitGrids)

            ' set up unique ID lookups for grids:
            AutoDeskModel.rvtGridsUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            AutoDeskModel.rvtGridsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            ' Grid unique IDs and parsed ETABSGUID values each map to a single index, and the last
            ' one wins on duplicates. Grids have no integer-ID map.
            For i As Integer = 1 To AutoDeskModel.NumberRevitGrids
                FileGet(fn, AutoDeskModel.RevitGrids(i))
                FileGet(fn, columnObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitGrids(i).GUIDS.RevitGUID) Then
                    AutoDeskModel.rvtGridsUniqueIdsToIndices(AutoDeskModel.RevitGrids(i).GUIDS.RevitGUID) = i
                End If
                If (EXRFileVersionNumber >= 5) And (Not String.IsNullOrEmpty(AutoDeskModel.RevitGrids(i).GUIDS.ETABSGUID)) Then
                    Try
                        Dim thisEtabsGuid As New Guid(AutoDeskModel.RevitGrids(i).GUIDS.ETABSGUID)
                        AutoDeskModel.rvtGridsETABSGuidsToIndices(thisEtabsGuid) = i
                    Catch ex As Exception
                        ' do nothing
                        System.Diagnostics.Debug.Print("conversion from guid string to guid failed")
                    End Try
                End If
            Next

            ' set up unique ID lookups for floors:
            AutoDeskModel.rvtFloorsIDsToIndices = New SortedDictionary(Of Integer, Integer)
            AutoDeskModel.rvtFloorsUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            AutoDeskModel.rvtFloorsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            AutoDeskModel.rvtFloorOpeningUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            AutoDeskModel.rvtFloorOpeningETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            ' Floors and floor openings share the floor array and are split by IsOpening. Here it
            ' is the opening map that holds lists, so several opening records can share a
            ' RevitGUID. Plain floors map each unique ID to a single index.
            For i As Integer = 1 To AutoDeskModel.NumberRevitFloors
                FileGet(fn, AutoDeskModel.RevitFloors(i))
                FileGet(fn, AutoDeskModel.FloorAreaObjectNo(i))
                ' keep track of openings:
                If AutoDeskModel.RevitFloors(i).IsOpening Then
                    If Not String.IsNullOrEmpty(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID) Then
                        If AutoDeskModel.rvtFloorOpeningUniqueIdsToIndices.ContainsKey(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID) Then
                            AutoDeskModel.rvtFloorOpeningUniqueIdsToIndices(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID).Add(i)
                        Else
                            AutoDeskModel.rvtFloorOpeningUniqueIdsToIndices(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID) = New List(Of Integer)({i})
                        End If
                    End If
                    If (EXRFileVersionNumber >= 5) And (Not String.IsNullOrEmpty(AutoDeskModel.RevitFloors(i).GUIDS.ETABSGUID)) Then
                        Try
                            Dim thisEtabsGuid As New Guid(AutoDeskModel.RevitFloors(i).GUIDS.ETABSGUID)
                            AutoDeskModel.rvtFloorOpeningETABSGuidsToIndices(thisEtabsGuid) = i
                        Catch ex As Exception
                            ' do nothing
                            System.Diagnostics.Debug.Print("conversion from guid string to guid failed")
                        End Try
                    End If
                Else
                    If Not String.IsNullOrEmpty(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID) Then
                        AutoDeskModel.rvtFloorsUniqueIdsToIndices(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID) = i
                    End If
                    If (EXRFileVersionNumber >= 5) And (Not String.IsNullOrEmpty(AutoDeskModel.RevitFloors(i).GUIDS.ETABSGUID)) Then
                        Try
                            Dim thisEtabsGuid As New Guid(AutoDeskModel.RevitFloors(i).GUIDS.ETABSGUID)
                            AutoDeskModel.rvtFloorsETABSGuidsToIndices(thisEtabsGuid) = i
                        Catch ex As Exception
                            ' do nothing
                            System.Diagnostics.Debug.Print("conversion from guid string to guid failed")
                        End Try
                    End If

                    Dim thisFloorId As Integer = AutoDeskModel.RevitFloors(i).ID
                    ' Besides non-positive IDs, the values 1000, 9998 and 9999 are never entered
                    ' in rvtFloorsIDsToIndices. Lookups by those IDs therefore find nothing, even
                    ' if a floor carries them.
                    If (thisFloorId > 0) And (thisFloorId <> 9998) And (thisFloorId <> 9999) And (thisFloorId <> 1000) Then
                        AutoDeskModel.rvtFloorsIDsToIndices(thisFloorId) = i
                    End If

                    ' unique GUIDs are enough to identify floors
                End If
            Next

            ' Each footing record is followed by an integer, read into the local array. Nothing is
            ' indexed for footings.
            ReDim footingObjectNo(AutoDeskModel.NumberRevitFootings)
            For i As Integer = 1 To AutoDeskModel.NumberRevitFootings
                FileGet(fn, AutoDeskModel.RevitFootings(i))
                FileGet(fn, footingObjectNo(i))
            Next
            ' Arc records are read back to back with no trailing object number and no lookup map.
            For i As Integer = 1 To AutoDeskModel.NumberRevitArcs
                FileGet(fn, AutoDeskModel.RevitArcs(i))
            Next

            ' set up material name lookups:
            AutoDeskModel.rvtMaterialNameToIndices = New SortedDictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            ' Material names are matched ignoring case through OrdinalIgnoreCase. "Concrete" and
            ' "CONCRETE" land on the same key, and the later index replaces the earlier one. Empty
            ' names are not indexed.
            For i As Integer = 1 To AutoDeskModel.NumberRevitMaterials
                FileGet(fn, AutoDeskModel.RevitMaterials(i))
                FileGet(fn, AutoDeskModel.MaterialObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitMaterials(i).MaterialName) Then
                    AutoDeskModel.rvtMaterialNameToIndices(AutoDeskModel.RevitMaterials(i).MaterialName) = i
                End If
            Next

            ' set up load case name lookups:
            AutoDeskModel.rvtLoadCaseNamesToIndices = New SortedDictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            ' Load case names follow the same case-insensitive, last-wins rule as materials, and
            ' each record is followed by its object number.
            For i As Integer = 1 To AutoDeskModel.NumberRevitLoadCases
                FileGet(fn, AutoDeskModel.RevitLoadCases(i))
                FileGet(fn, AutoDeskModel.LoadCaseObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitLoadCases(i).Name) Then
                    AutoDeskModel.rvtLoadCaseNamesToIndices(AutoDeskModel.RevitLoadCases(i).Name) = i
                End If
            Next

            ' set up load combo name lookups:
            AutoDeskModel.rvtLoadComboNamesToIndices = New SortedDictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            ' Load combo names use the same case-insensitive, last-wins rule as load cases.
            For i As Integer = 1 To AutoDeskModel.NumberRevitLoadCombos
                FileGet(fn, AutoDeskModel.RevitLoadCombos(i))
                FileGet(fn, AutoDeskModel.LoadComboObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitLoadCombos(i).Name) Then
                    AutoDeskModel.rvtLoadComboNamesToIndices(AutoDeskModel.RevitLoadCombos(i).Name) = i
                End If
            Next

            ' set up unique ID lookups for point loads:
            AutoDeskModel.rvtPointLoadsUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            AutoDeskModel.rvtPointLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            AutoDeskModel.rvtPointLoadIDsToIndices = New SortedDictionary(Of Integer, Integer)

            ' Point loads map each unique ID, each parsed GUID and each positive ID to a single
            ' index, with the last one winning in all three maps.
            For i As Integer = 1 To AutoDeskModel.NumberRevitPointLoads
                FileGet(fn, AutoDeskModel.RevitPointLoads(i))
                FileGet(fn, AutoDeskModel.PointLoadObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitPointLoads(i).GUIDS.RevitGUID) Then
                    AutoDeskModel.rvtPointLoadsUniqueIdsToIndices(AutoDeskModel.RevitPointLoads(i).GUIDS.RevitGUID) = i
                End If
                If (EXRFileVersionNumber >= 5) And (Not String.IsNullOrEmpty(AutoDeskModel.RevitPointLoads(i).GUIDS.ETABSGUID)) Then
                    Try
                        Dim thisEtabsGuid As New Guid(AutoDeskModel.RevitPointLoads(i).GUIDS.ETABSGUID)
                        AutoDeskModel.rvtPointLoadsETABSGuidsToIndices(thisEtabsGuid) = i
                    Catch ex As Exception
                        ' do nothing
                        System.Diagnostics.Debug.Print("conversion from guid string to guid failed")
                    End Try
                End If

                Dim thisPointLoadId As Integer = AutoDeskModel.RevitPointLoads(i).ID
                If (thisPointLoadId > 0) Then
                    AutoDeskModel.rvtPointLoadIDsToIndices(thisPointLoadId) = i
                End If

            Next

            ' set up unique ID lookups for line loads:
            AutoDeskModel.rvtLineLoadIDsToIndices = New SortedDictionary(Of Integer, Integer)
            AutoDeskModel.rvtLineLoadsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            AutoDeskModel.rvtLineLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            ' Line loads keep a list of indices per unique ID, as plain walls do, so several
            ' line-load records may share one RevitGUID. Their GUID and ID maps still hold one
            ' index each.
            For i As Integer = 1 To AutoDeskModel.NumberRevitLineLoads
                FileGet(fn, AutoDeskModel.RevitLineLoads(i))
                FileGet(fn, AutoDeskModel.LineLoadObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitLineLoads(i).GUIDS.RevitGUID) Then

                    If AutoDeskModel.rvtLineLoadsUniqueIdsToIndices.ContainsKey(AutoDeskModel.RevitLineLoads(i).GUIDS.RevitGUID) Then
                        AutoDeskModel.rvtLineLoadsUniqueIdsToIndices(AutoDeskModel.RevitLineLoads(i).GUIDS.RevitGUID).Add(i)
                    Else
                        AutoDeskModel.rvtLineLoadsUniqueIdsToIndices(AutoDeskModel.RevitLineLoads(i).GUIDS.RevitGUID) = New List(Of Integer)({i})
                    End If

                End If
                If (EXRFileVersionNumber >= 5) And (Not String.IsNullOrEmpty(AutoDeskModel.RevitLineLoads(i).GUIDS.ETABSGUID)) Then
                    Try
                        Dim thisEtabsGuid As New Guid(AutoDeskModel.RevitLineLoads(i).GUIDS.ETABSGUID)
                        AutoDeskModel.rvtLineLoadsETABSGuidsToIndices(thisEtabsGuid) = i
                    Catch ex As Exception
                        ' do nothing
                        System.Diagnostics.Debug.Print("conversion from guid string to guid failed")
                    End Try
                End If

                Dim thisLineLoadId As Integer = AutoDeskModel.RevitLineLoads(i).ID
                If (thisLineLoadId > 0) Then
                    AutoDeskModel.rvtLineLoadIDsToIndices(thisLineLoadId) = i
                End If
            Next

            ' set up unique ID lookups for area loads:
            AutoDeskModel.rvtAreaLoadIDsToIndices = New SortedDictionary(Of Integer, Integer)
            AutoDeskModel.rvtAreaLoadsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            AutoDeskModel.rvtAreaLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            ' Area loads follow the same pattern as line loads: a list per unique ID, and single
            ' indices for parsed GUIDs and positive IDs.
            For i As Integer = 1 To AutoDeskModel.NumberRevitAreaLoads
                FileGet(fn, AutoDeskModel.RevitAreaLoads(i))
                FileGet(fn, AutoDeskModel.AreaLoadObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitAreaLoads(i).GUIDS.RevitGUID) Then
                    If AutoDeskModel.rvtAreaLoadsUniqueIdsToIndices.ContainsKey(AutoDeskModel.RevitAreaLoads(i).GUIDS.RevitGUID) Then
                        AutoDeskModel.rvtAreaLoadsUniqueIdsToIndices(AutoDeskModel.RevitAreaLoads(i).GUIDS.RevitGUID).Add(i)
                    Else
                        AutoDeskModel.rvtAreaLoadsUniqueIdsToIndices(AutoDeskModel.RevitAreaLoads(i).GUIDS.RevitGUID) = New List(Of Integer)({i})
                    End If
                End If
                If (EXRFileVersionNumber >= 5) And (Not String.IsNullOrEmpty(AutoDeskModel.RevitAreaLoads(i).GUIDS.ETABSGUID)) Then
                    Try
                        Dim thisEtabsGuid As New Guid(AutoDeskModel.RevitAreaLoads(i).GUIDS.ETABSGUID)
                        AutoDeskModel.rvtAreaLoadsETABSGuidsToIndices(thisEtabsGuid) = i
                    Catch ex As Exception
                        ' do nothing
                        System.Diagnostics.Debug.Print("conversion from guid string to guid failed")
                    End Try
                End If

                Dim thisAreaLoadId As Integer = AutoDeskModel.RevitAreaLoads(i).ID
                If (thisAreaLoadId > 0) Then
                    AutoDeskModel.rvtAreaLoadIDsToIndices(thisAreaLoadId) = i
                End If
            Next
        End If

        ' The tail exists only for version 5. For 3 and 4, control goes straight to the return,
        ' and the maps and sets named below keep whatever Initialize left. These reads must stay
        ' in this exact order, since each helper consumes its own stretch of the file.
        If (AutoDeskModel.VersionNo = 5) Then
            ' Two strings come first and are stored in originatingProgramName and
            ' originatingProgramVersion.
            AutoDeskModel.originatingProgramName = ReadAutodeskModelString(fn)
            AutoDeskModel.originatingProgramVersion = ReadAutodeskModelString(fn)
            ' pType, and logicalZero below, consume values written at these positions; their
            ' contents are not used afterwards.
            FileGet(fn, pType)
            ' The GUID-to-unique-ID and GUID-to-ID maps are filled here. They are the lookup
            ' sources for the conversion calls further down, so they must be read before those
            ' calls.
            ReadGuidStringDictionary(fn, AutoDeskModel.storyGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.storyGuidsToRevitIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.gridGuidsToRevitUniqueIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.lineGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.lineGuidsToRevitIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.floorAreaGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.floorAreaGuidsToRevitIds)
            Dim logicalZero As Integer = 0
            FileGet(fn, logicalZero)
            ReadGuidStringDictionary(fn, AutoDeskModel.wallAreaGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.wallAreaGuidsToRevitIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.wallOpeningGuidsToRevitUniqueIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.loadCaseGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.loadCaseGuidsToRevitIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.loadComboGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.loadComboGuidsToRevitIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.PointLoadGuidsToRevitUniqueIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.AreaLoadGuidsToRevitUniqueIds)
            ' One deleted-GUID set is read per kind. Line loads and area loads get separate sets
            ' for each component (X, Y, Z, and for line loads also MX, MY, MZ).
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLevelsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedGridsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLinesGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedFloorsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedWallsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLoadCasesGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLoadCombosGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedPointLoadsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsXGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsYGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsZGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsMXGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsMYGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsMZGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedAreaLoadsXGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedAreaLoadsYGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedAreaLoadsZGuids)
            ' in EXR v5, there used to be two empty sets...
            Dim emptySet1 As New SortedSet(Of Guid)
            Dim emptySet2 As New SortedSet(Of Guid)
            ' Both sets are read into locals that are then dropped, only to move the file position
            ' past them.
            ReadGuidSortedSet(fn, emptySet1)
            ReadGuidSortedSet(fn, emptySet2)
            ' Among the meshed-object maps, columns, beams and braces are read with the
            ' string-valued reader, while walls and floors use the GUID-valued one. That split
            ' decides which conversion helper applies to each of them below.
            ReadGuidToStringsSortedDictionary(fn, AutoDeskModel.meshedColumnObjectGuids)
            ReadGuidToStringsSortedDictionary(fn, AutoDeskModel.meshedBeamObjectGuids)
            ReadGuidToStringsSortedDictionary(fn, AutoDeskModel.meshedBraceObjectGuids)
            ReadGuidToGuidsSortedDictionary(fn, AutoDeskModel.meshedWallAreaObjectGuids)
            ReadGuidToGuidsSortedDictionary(fn, AutoDeskModel.meshedFloorAreaObjectGuids)
            ' Opening deletions and the two opening GUID maps come after the meshed maps in the
            ' file. The conversions still use them alongside the other deleted sets.
            ReadGuidSortedSet(fn, AutoDeskModel.deletedFloorOpeningsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedWallOpeningsGuids)

            ReadGuidStringDictionary(fn, AutoDeskModel.floorOpeningGuidsToRevitUniqueIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.wallOpeningGuidsToRevitUniqueIds)

            ' Splice records come last and reuse the level and line counts read at the start. The
            ' arrays were sized then, so with a count of 0 nothing is read here.
            For i As Integer = 1 To AutoDeskModel.NumberRevitLevels
                FileGet(fn, AutoDeskModel.RevitSpliceLevels(i))
            Next
            For i As Integer = 1 To AutoDeskModel.NumberRevitLines
                FileGet(fn, AutoDeskModel.RevitETABSColumnSplices(i))
            Next
            ' in EXR v5, there used to be two empty dictionaries at the end...
            FileGet(fn, logicalZero)
            ' Two integers are consumed into logicalZero to step past the final entries; nothing
            ' after them is read.
            FileGet(fn, logicalZero)

            ' Every read is finished before conversion starts. Each deleted-GUID set is paired
            ' with the GUID map of the same kind read above. All six line-load sets share
            ' LineLoadGuidsToRevitUniqueIds, and all three area-load sets share
            ' AreaLoadGuidsToRevitUniqueIds. Only levels, lines, floors, walls, load cases and
            ' load combos also get an integer-ID form.
            AutoDeskModel.deletedLevelsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLevelsGuids, AutoDeskModel.storyGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLevelsIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedLevelsGuids, AutoDeskModel.storyGuidsToRevitIds)
            AutoDeskModel.deletedGridsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedGridsGuids, AutoDeskModel.gridGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLinesUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLinesGuids, AutoDeskModel.lineGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLinesIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedLinesGuids, AutoDeskModel.lineGuidsToRevitIds)
            AutoDeskModel.deletedFloorsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedFloorsGuids, AutoDeskModel.floorAreaGuidsToRevitUniqueIds)
            AutoDeskModel.deletedFloorsIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedFloorsGuids, AutoDeskModel.floorAreaGuidsToRevitIds)
            AutoDeskModel.deletedFloorOpeningsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedFloorOpeningsGuids, AutoDeskModel.floorOpeningGuidsToRevitUniqueIds)
            AutoDeskModel.deletedWallsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedWallsGuids, AutoDeskModel.wallAreaGuidsToRevitUniqueIds)
            AutoDeskModel.deletedWallsIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedWallsGuids, AutoDeskModel.wallAreaGuidsToRevitIds)
            AutoDeskModel.deletedWallOpeningsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedWallOpeningsGuids, AutoDeskModel.wallOpeningGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLoadCaseUniquesIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLoadCasesGuids, AutoDeskModel.loadCaseGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLoadCaseIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedLoadCasesGuids, AutoDeskModel.loadCaseGuidsToRevitIds)
            AutoDeskModel.deletedLoadCombosUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLoadCombosGuids, AutoDeskModel.loadComboGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLoadCombosIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedLoadCombosGuids, AutoDeskModel.loadComboGuidsToRevitIds)
            AutoDeskModel.deletedPointLoadsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedPointLoadsGuids, AutoDeskModel.PointLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsXUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsXGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsYUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsYGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsZUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsZGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsMXUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsMXGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsMYUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsMYGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsMZUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsMZGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedAreaLoadsXUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedAreaLoadsXGuids, AutoDeskModel.AreaLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedAreaLoadsYUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedAreaLoadsYGuids, AutoDeskModel.AreaLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedAreaLoadsZUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedAreaLoadsZGuids, AutoDeskModel.AreaLoadGuidsToRevitUniqueIds)

            ' Column, beam and brace meshes are converted with the string-based helpers against
            ' the line maps. Floor meshes use the GUID-based helpers against the floor-area maps.
            ' Wall meshes get no unique-ID or integer-ID conversion here.
            AutoDeskModel.meshedColumnObjectUniqueIds = ConvertETABSGuidStringsToListOfUniqueIdsDict(AutoDeskModel.meshedColumnObjectGuids, AutoDeskModel.lineGuidsToRevitUniqueIds)
            AutoDeskModel.meshedColumnObjectIds = ConvertETABSGuidStringsToListOfIdsDict(AutoDeskModel.meshedColumnObjectGuids, AutoDeskModel.lineGuidsToRevitIds)
            AutoDeskModel.meshedBeamObjectUniqueIds = ConvertETABSGuidStringsToListOfUniqueIdsDict(AutoDeskModel.meshedBeamObjectGuids, AutoDeskModel.lineGuidsToRevitUniqueIds)
            AutoDeskModel.meshedBeamObjectIds = ConvertETABSGuidStringsToListOfIdsDict(AutoDeskModel.meshedBeamObjectGuids, AutoDeskModel.lineGuidsToRevitIds)
            AutoDeskModel.meshedBraceObjectUniqueIds = ConvertETABSGuidStringsToListOfUniqueIdsDict(AutoDeskModel.meshedBraceObjectGuids, AutoDeskModel.lineGuidsToRevitUniqueIds)
            AutoDeskModel.meshedBraceObjectIds = ConvertETABSGuidStringsToListOfIdsDict(AutoDeskModel.meshedBraceObjectGuids, AutoDeskModel.lineGuidsToRevitIds)
            AutoDeskModel.meshedFloorAreaObjectUniqueIds = ConvertETABSGuidsToListOfUniqueIdsDict(AutoDeskModel.meshedFloorAreaObjectGuids, AutoDeskModel.floorAreaGuidsToRevitUniqueIds)
            AutoDeskModel.meshedFloorAreaObjectIds = ConvertETABSGuidsToListOfIdsDict(AutoDeskModel.meshedFloorAreaObjectGuids, AutoDeskModel.floorAreaGuidsToRevitIds)

            ' Replacement GUIDs are derived from the meshed maps themselves for all five kinds,
            ' including walls. The string variant is used for columns, beams and braces, and the
            ' GUID variant for floors and walls.
            AutoDeskModel.meshedColumnReplacementGuids = SetMeshedReplacementGuidStrings(AutoDeskModel.meshedColumnObjectGuids)
            AutoDeskModel.meshedBeamReplacementGuids = SetMeshedReplacementGuidStrings(AutoDeskModel.meshedBeamObjectGuids)
            AutoDeskModel.meshedBraceReplacementGuids = SetMeshedReplacementGuidStrings(AutoDeskModel.meshedBraceObjectGuids)
            AutoDeskModel.meshedFloorReplacementGuids = SetMeshedReplacementGuids(AutoDeskModel.meshedFloorAreaObjectGuids)
            AutoDeskModel.meshedWallReplacementGuids = SetMeshedReplacementGuids(AutoDeskModel.meshedWallAreaObjectGuids)
        End If
        ' Reaching this line means no early return fired. GUIDs that failed to parse earlier are
        ' simply missing from their maps, and no error is reported for them.
        Return True
    End Function
#End Region

End Module
