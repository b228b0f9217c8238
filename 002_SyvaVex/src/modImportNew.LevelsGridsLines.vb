' Imports ZENLELIX model data into the active Revit document. Levels are matched, moved, renamed
' and created. Grids and frame members are added, brace end releases are adjusted, and load values
' are rescaled before the loads are made. UpdateLevelsToRevitApplication first reduces the
' ZENLELIX levels to a name-to-elevation map through SortZENLELIXLevels and records cutoff
' elevations through SetSAPLevelCutoffs. It then works against the shared levelsDictionary, which
' maps elevations to Revit Level objects and must stay in step with every elevation change.
' ImportAddZENLELIXLines returns a map from RevitLines index to created element, which
' AdjustNewBraceReleases takes as its input, so it must run afterwards.
Option Explicit On

Imports System.Collections.Generic
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports CydeRenGeom

Partial Module modImportNew

    ''' <summary>
    ''' Bounds of an object given as the minimum and maximum coordinate on each axis.
    ''' </summary>
    Public Structure udtObjectLimit
        Public xmin, ymin, zmin, xmax, ymax, zmax As Double
        ''' <summary>
        ''' Sets every minimum to 1E32 and every maximum to -1E32, an inverted box, so the first
        ''' real coordinate folded in by a min or max comparison replaces both bounds.
        ''' </summary>
        Sub initialize()
            xmin = 1.0E+32
            ymin = 1.0E+32
            zmin = 1.0E+32
            xmax = -1.0E+32
            ymax = -1.0E+32
            zmax = -1.0E+32
        End Sub
    End Structure

    ''' <summary>
    ''' Reconciles Revit levels with the ZENLELIX levels in four passes over one shared match
    ''' result: match, move, rename, then create. ZENLELIXLevels is read from index 1 to
    ''' NumberLevels. Any error outside the per-level Try blocks ends the whole update with a single
    ''' "update levels" warning.
    ''' </summary>
    Public Sub UpdateLevelsToRevitApplication(NumberLevels As Integer, _
                                              ByVal ZENLELIXLevels() As rvtLevels)

        XMLMainElementAdd("Update-Levels", "12", 0, Nothing, Nothing)

        Try
            Dim zenlelixSorted As Integer
            ' Placeholders only. SortZENLELIXLevels receives these ByRef and ReDims them.
            Dim newElev() As Double = {0}
            Dim newNames(0) As String
            ' Name-to-elevation map of the ZENLELIX levels kept after de-duplication. Names
            ' compare case-insensitively, so "L1" and "l1" count as one level.
            Dim levelsMap As New SortedDictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
            zenlelixSorted = SortZENLELIXLevels(NumberLevels, _
                                                   ZENLELIXLevels, _
                                                   newElev, _
                                                   newNames, _
                                                   levelsMap)
            'Update the cutoffs so I can compare the Revit modifications with the CIS design model
            SetSAPLevelCutoffs(NumberLevels, ZENLELIXLevels, levelsMap)


            'build an index for the levels from the app
            Dim appLevelsMap As New SortedDictionary(Of String, Level)(StringComparer.OrdinalIgnoreCase)
            Dim elevKey As Double
            Dim revitName, nLevelName As String
            Dim lvl As Level

            ' Index of the current Revit levels by name. If two levels differ only by case, the
            ' last one read wins.
            For Each lvl In levelsDictionary.Values
                appLevelsMap(lvl.Name) = lvl
            Next

            ' ElevSortedLevels holds the matched Revit levels, keyed by elevation through
            ' cLevelElevCompare. revitNameSorted is keyed by ZENLELIX name and marks which names
            ' already have a Revit level. zenlelixNameSorted maps a Revit level name to the
            ' ZENLELIX name it should take.
            Dim ElevSortedLevels As New SortedDictionary(Of Double, Level)(New cLevelElevCompare)
            Dim revitNameSorted As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim zenlelixNameSorted As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

            Dim nlvlnameElev As KeyValuePair(Of String, Double)
            Dim nNewElev As Double

            ' A ZENLELIX level first claims the Revit level of the same name. Otherwise it claims
            ' the Revit level already at its elevation, but only if that level's name is not
            ' itself a ZENLELIX name that would claim it by name.
            For Each nlvlnameElev In levelsMap
                nLevelName = nlvlnameElev.Key
                nNewElev = nlvlnameElev.Value
                If String.IsNullOrEmpty(nLevelName) Then
                ElseIf appLevelsMap.ContainsKey(nLevelName) Then
                    elevKey = appLevelsMap(nLevelName).Elevation
                    ElevSortedLevels(elevKey) = appLevelsMap(nLevelName)
                    revitNameSorted.Item(nLevelName) = appLevelsMap(nLevelName).Name
                    zenlelixNameSorted.Item(nLevelName) = nLevelName
                ElseIf levelsDictionary.ContainsKey(nNewElev) AndAlso _
                       Not levelsMap.ContainsKey(levelsDictionary(nNewElev).Name) Then
                    lvl = levelsDictionary(nNewElev)
                    ElevSortedLevels(nNewElev) = lvl
                    revitNameSorted.Item(nLevelName) = lvl.Name
                    ' The level was found by elevation, so it is keyed by its current Revit name
                    ' here. The move and rename loops look up by lvl.Name and will then rename it
                    ' to the ZENLELIX name.
                    zenlelixNameSorted.Item(lvl.Name) = nLevelName
                End If
            Next

            ' Moves each matched level to its ZENLELIX elevation and updates levelsDictionary
            ' alongside, so it still maps elevation to level. The loop reads lvl.Elevation fresh,
            ' so a level that an earlier swap already moved is moved again from its new position.
            For Each lvl In ElevSortedLevels.Values
                revitName = lvl.Name
                Try
                    ' Item throws when the Revit level has no ZENLELIX name mapped. The catch
                    ' reports a warning and leaves that level unmoved.
                    nLevelName = zenlelixNameSorted.Item(revitName)
                    nNewElev = levelsMap.Item(nLevelName)
                    Dim oldElev As Double = lvl.Elevation
                    ' Differences within cLevelElevCompare.mergeTolerance are left alone, so small
                    ' drift does not trigger a move.
                    If Math.Abs(oldElev - nNewElev) > cLevelElevCompare.mergeTolerance Then
                        ' When another level already sits at the target, the two trade elevations.
                        ' Example: lvl at 10.0 must go to 20.0 and lvl2 is at 20.0, so lvl2
                        ' becomes 10.0 and lvl becomes 20.0. Both dictionary entries are swapped
                        ' rather than one being overwritten.
                        If levelsDictionary.ContainsKey(nNewElev) Then
                            Dim lvl2 As Level = levelsDictionary(nNewElev)
                            lvl2.Elevation = oldElev
                            lvl.Elevation = nNewElev
                            levelsDictionary(oldElev) = lvl2
                            levelsDictionary(nNewElev) = lvl
                        Else
                            ' With the target free, the level moves and its dictionary entry is
                            ' re-keyed from the old elevation to the new one.
                            lvl.Elevation = nNewElev
                            levelsDictionary(nNewElev) = lvl
                            If levelsDictionary.ContainsKey(oldElev) Then
                                levelsDictionary.Remove(oldElev)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    AddWarning("", lvl.Id.IntegerValue, "Unable to move Revit level '" & revitName & "'")
                End Try
            Next
            'rename any levels that need to
            For Each lvl In ElevSortedLevels.Values
                ' Renaming runs only after every move. A level whose ZENLELIX name is "Base" keeps
                ' its Revit name. Names that differ only in case are not changed, because the
                ' comparison ignores case.
                revitName = lvl.Name
                Try
                    nLevelName = zenlelixNameSorted.Item(revitName)
                    If String.Compare(nLevelName, "Base", True) = 0 Then
                        Continue For
                    End If
                    If String.Compare(revitName, nLevelName, True) <> 0 Then
                        lvl.Name = nLevelName
                    End If
                Catch ex As Exception
                    AddWarning(ex.Message, lvl.Id.IntegerValue, "rename Revit level '" & revitName & "'")
                End Try
            Next

            'now process any new levels
            For Each nlvlnameElev In levelsMap
                ' Every ZENLELIX name not matched above gets a new level at its elevation, except
                ' "Top", which is never created here. A failed creation is reported and the
                ' remaining names still proceed.
                nLevelName = nlvlnameElev.Key
                nNewElev = nlvlnameElev.Value
                'If its already in the sort list, it doesn't need to be added
                If revitNameSorted.ContainsKey(nLevelName) Then
                    Continue For
                End If
                If String.Compare(nLevelName, "Top", True) = 0 Then
                    Continue For
                End If

                Try
                    ' The new level is recorded in levelsDictionary under its ZENLELIX elevation,
                    ' replacing any entry already at that key.
                    lvl = pApplication.ActiveUIDocument.Document.Create.NewLevel(nNewElev)
                    lvl.Name = nLevelName
                    ' record this info
                    levelsDictionary.Item(nNewElev) = lvl

                Catch ex As Exception
                    AddWarning(ex.Message, 0, "create new level '" & nLevelName & "'")
                End Try

            Next
            GetProjectLevels()
        Catch ex As Exception
            AddWarning(ex.Message, 0, "update levels")
        End Try

    End Sub

    ''' <summary>
    ''' Reduces the ZENLELIX levels to levelsMap. Entries with ID 9999 or an empty name are
    ''' excluded. The rest are scanned from NumberLevels down to 1, and an entry is kept only if
    ''' both its name and its elevation are new. The return value is the count of distinct
    ''' elevations from the first pass, which also sizes newElev and newNames. Example: entries 1..3
    ''' are (A,10), (B,10) and (C,20). Scanning from 3 keeps C at 20 and B at 10, drops A because 10
    ''' is taken, and returns 2.
    ''' </summary>
    Private Function SortZENLELIXLevels(ByVal NumberLevels As Integer, _
                                        ByVal ZENLELIXLevels() As rvtLevels, _
                                        ByRef newElev() As Double, _
                                        ByRef newNames() As String, _
                                        ByRef levelsMap As SortedDictionary(Of String, Double)) As Integer

        Dim zenlelixSorted As Integer = 0
        Dim ncsiLevelsSelected As Integer
        Dim levelElevationSort As New SortedSet(Of Double)(New cLevelElevCompare)
        Dim i As Integer

        'Has to be in reverse order?
        For i = NumberLevels To 1 Step -1

            ' The first pass only counts distinct elevations, with duplicates decided by
            ' cLevelElevCompare.
            If ZENLELIXLevels(i).ID = 9999 Or String.IsNullOrEmpty(ZENLELIXLevels(i).Name) Then
            ElseIf levelElevationSort.Contains(ZENLELIXLevels(i).Elevation) Then
            Else
                levelElevationSort.Add(ZENLELIXLevels(i).Elevation)
                zenlelixSorted = zenlelixSorted + 1
            End If
        Next i

        'sort these levels based on their elevations i.e into an array.  Put base level at the end of the
        'collection(or beginning depending on j terminus
        'This code reverses the top to bottom ordering of the modVer3.zenlelixLevels cover to get 
        'a bottom to top sorting
        ReDim newElev(zenlelixSorted)
        ' The arrays hold zenlelixSorted+1 slots; slot 0 is left unused and filling starts at 1.
        ' The second pass cannot select more elevations than the first counted, because it also
        ' keeps them distinct.
        ReDim newNames(zenlelixSorted)

        ncsiLevelsSelected = 0
        levelElevationSort.Clear()
        Dim levelNameSort As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' The second pass de-duplicates by name first. A repeated name is skipped even if its
        ' elevation differs, and the entry nearest NumberLevels wins.
        For i = NumberLevels To 1 Step -1
            If ZENLELIXLevels(i).ID = 9999 OrElse String.IsNullOrEmpty(ZENLELIXLevels(i).Name) Then
            ElseIf levelNameSort.Contains(ZENLELIXLevels(i).Name) Then
            Else
                'keeps track of levels that have already been accounted for
                levelNameSort.Add(ZENLELIXLevels(i).Name)
                ' A new name at an elevation already taken is dropped entirely and never reaches
                ' levelsMap.
                If Not levelElevationSort.Contains(ZENLELIXLevels(i).Elevation) Then
                    levelElevationSort.Add(ZENLELIXLevels(i).Elevation)
                    ' Any error while storing an entry is swallowed, leaving that entry out
                    ' without a warning.
                    Try
                        ncsiLevelsSelected = ncsiLevelsSelected + 1
                        newElev(ncsiLevelsSelected) = ZENLELIXLevels(i).Elevation
                        newNames(ncsiLevelsSelected) = ZENLELIXLevels(i).Name
                        levelsMap(ZENLELIXLevels(i).Name) = ZENLELIXLevels(i).Elevation
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next i
        Return zenlelixSorted
    End Function

    ''' <summary>
    ''' For each entry with ID 9999 whose name also appears in levelsMap, records a cutoff in the
    ''' shared SAP2000levelCutoffs from that entry's own elevation to the mapped elevation. Example:
    ''' an ID 9999 entry "L2" at 12.5 with levelsMap("L2") = 12.0 sets SAP2000levelCutoffs(12.5) =
    ''' 12.0. Errors on one entry are swallowed and the scan continues.
    ''' </summary>
    Private Sub SetSAPLevelCutoffs(ByVal NumberLevels As Integer, _
                                        ByVal ZENLELIXLevels() As rvtLevels, _
                                        ByVal levelsMap As SortedDictionary(Of String, Double))
        Dim i As Integer
        Dim LevelElev, MoveElev As Double
        For i = NumberLevels To 1 Step -1
            ' get name of level
            Try
                If ZENLELIXLevels(i).ID = 9999 AndAlso levelsMap.ContainsKey(ZENLELIXLevels(i).Name) Then
                    LevelElev = ZENLELIXLevels(i).Elevation
                    MoveElev = levelsMap(ZENLELIXLevels(i).Name)
                    SAP2000levelCutoffs.Item(LevelElev) = MoveElev
                End If
            Catch ex As Exception
            End Try
        Next i
    End Sub

    ''' <summary>
    ''' Creates one Revit grid per entry from 1 to NumberGrids, along the line from its start point
    ''' to its end point and named with the trimmed ZENLELIX name. A failure on one grid is reported
    ''' as a warning and the loop moves on to the next.
    ''' </summary>
    Public Sub ImportAddZENLELIXGrid(NumberGrids As Integer, _
                                ByVal ZENLELIXGrids() As rvtGrids)

        Dim gst As Grid = Nothing
        Dim pl As Autodesk.Revit.DB.Line = Nothing
        Dim i As Integer
        XMLMainElementAdd("Add-New-Grid", "6", 0, Nothing, Nothing)

        'first get number of grids and failure limits
        For i = 1 To NumberGrids
            ' Update statusbar
            Try
                ' Str puts a leading space before positive numbers, which Trim removes, giving
                ' text such as "Adding Grid...(3/12)".
                StatusForm.lbl.Text = "Adding Grid...(" & Trim(Str(i)) & "/" & Trim(Str(NumberGrids)) & ")"
                StatusForm.Refresh()

                Dim BasePoint As XYZ
                Dim TopPoint As XYZ
                BasePoint = New XYZ(ZENLELIXGrids(i).StartPointX, ZENLELIXGrids(i).StartPointY, ZENLELIXGrids(i).StartPointZ)
                TopPoint = New XYZ(ZENLELIXGrids(i).EndPointX, ZENLELIXGrids(i).EndPointY, ZENLELIXGrids(i).EndPointZ)

                ' CreateBound throws when the two points coincide or lie too close together, and
                ' the catch below reports it for this grid.
                pl = Autodesk.Revit.DB.Line.CreateBound(BasePoint, TopPoint)

                gst = pApplication.ActiveUIDocument.Document.Create.NewGrid(pl)

                gst.Name = Trim(ZENLELIXGrids(i).Name)

                If gst Is Nothing Then
                    AddWarning("", 0, " Unable to create grid line'" & ZENLELIXGrids(i).Name & "'")
                    Continue For
                End If

                ' rotate grid so it reads well in a plan view
                ' just need to rotate right end, so use Unbound line to force it to your specified length
                Dim unbd_pl As Autodesk.Revit.DB.Line = Autodesk.Revit.DB.Line.CreateUnbound(BasePoint, Autodesk.Revit.DB.XYZ.BasisZ)
                ' Rotates the grid location about a vertical unbounded line through its start
                ' point, by the angle 0.0 given here. A false return only adds a warning and the
                ' grid is kept.
                Dim success As Boolean = gst.Location.Rotate(unbd_pl, 0.0)
                If Not (success) Then
                    AddWarning("", gst.Id.IntegerValue, "Unable to rotate grid line'" & ZENLELIXGrids(i).Name & "'")
                End If

                ' The ETABS GUID shared parameter is written only when a GUID is present.
                If Not String.IsNullOrEmpty(ZENLELIXGrids(i).GUIDS.ETABSGUID) Then
                    RevitDBUtils.AssignSharedParameter2(gst, _
                                                            "ETABS GUID", _
                                                            ZENLELIXGrids(i).GUIDS.ETABSGUID)
                End If


            Catch ex As Exception
                AddWarning(ex.Message, 0, " create grid line'" & ZENLELIXGrids(i).Name & "'")
            End Try
        Next i

    End Sub

    ''' <summary>
    ''' Adds one frame element per RevitLines entry of type 1, 2 or 3 and returns the created
    ''' ElementIds keyed by RevitLines index. Other types get no entry, and neither do type 1 lines
    ''' for which GetPhysicalColumn returns Nothing. A failure on one line is reported and the loop
    ''' continues.
    ''' </summary>
    Public Function ImportAddZENLELIXLines() As SortedDictionary(Of Integer, ElementId)
        XMLMainElementAdd("Add-New-Frame", "7", 0, Nothing, Nothing)

        ImportAddZENLELIXLines = New SortedDictionary(Of Integer, ElementId)

        For i As Integer = 1 To modVer3.AutoDeskModel.NumberRevitLines
            Try
                ' Update statusbar
                If i = 1 Or (i Mod 5) = 0 Or i = AutoDeskModel.NumberRevitLines Then
                    ' The label updates on the first, the last and every fifth line. DoEvents runs
                    ' on the first, the last and every 25th, keeping the form responsive without
                    ' refreshing on every member.
                    StatusForm.lbl.Text = "Adding Frame Member...(" & Trim(Str(i)) & "/" & Trim(Str(modVer3.AutoDeskModel.NumberRevitLines)) & ")"
                    StatusForm.lbl.Refresh()
                End If
                If i = 1 Or (i Mod 25) = 0 Or i = AutoDeskModel.NumberRevitLines Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                Select Case modVer3.AutoDeskModel.RevitLines(i).LineType
                    Case 1
                        Dim lineOffset As Double = 0
                        Dim levelOffset As Double = 0
                        ' GetPhysicalColumn returns the RevitLines indices that make up one column
                        ' and sets lineOffset and levelOffset through its ByRef arguments. The
                        ' resulting element is keyed by the current index i only.
                        Dim colObjs As List(Of Integer) = modVer3.AutoDeskModel.GetPhysicalColumn(i, lineOffset, levelOffset)
                        If Not (colObjs Is Nothing) Then
                            Dim eid As ElementId
                            eid = AddOneZENLELIXFrameObject(colObjs, lineOffset, levelOffset)
                            ImportAddZENLELIXLines.Item(i) = eid
                        End If
                    ' A type 2 or 3 line becomes one element on its own, with zero offsets.
                    Case 2, 3
                        ' Brace and Beam
                        Dim mbrList As New List(Of Integer)
                        mbrList.Add(i)
                        Dim eid As ElementId = AddOneZENLELIXFrameObject(mbrList, 0, 0)
                        ImportAddZENLELIXLines.Item(i) = eid
                End Select

            Catch ex As Exception
                AddWarning(ex.Message, 0, "add frames")
            End Try
        Next i

    End Function

    ''' <summary>
    ''' Takes the map from ImportAddZENLELIXLines and, for entries whose RevitLines type is 3,
    ''' updates end releases on the created family instance. Elements are skipped without a warning
    ''' if they are not family instances, have no analytical model, or have an analytical location
    ''' that SameFrameModelLocation rejects.
    ''' </summary>
    Public Sub AdjustNewBraceReleases(ByVal elementIds As SortedDictionary(Of Integer, ElementId))
        For Each kvp As KeyValuePair(Of Integer, ElementId) In elementIds
            Dim idx As Integer = kvp.Key
            Dim elem As Element = pApplication.ActiveUIDocument.Document.GetElement(kvp.Value)
            Dim fi As FamilyInstance = TryCast(elem, FamilyInstance)
            If fi Is Nothing Then Continue For

            ' Keys are RevitLines indices from ImportAddZENLELIXLines, so the line type is read
            ' from the analysis model rather than from the element.
            If modVer3.AutoDeskModel.RevitLines(idx).LineType = 3 Then
                Dim anModel As AnalyticalModel = Nothing
                Try
                    anModel = fi.GetAnalyticalModel()
                Catch
                    Continue For
                End Try
                If anModel Is Nothing Then
                    Continue For
                End If
                Dim rvsdDirxn As Boolean = False
                Dim locn As New XYZ(0.0, 0.0, 0.0)
                ' The same index is passed as both line indices, with zero offsets. rvsdDirxn and
                ' locn come back through ByRef arguments, and rvsdDirxn is handed on to
                ' UpdateOneFrameEndReleases.
                If Not SameFrameModelLocation(idx, _
                                                  idx, _
                                                  0.0, _
                                                  0.0, _
                                                  anModel, _
                                                  rvsdDirxn, _
                                                  locn) Then
                    Continue For
                End If
                UpdateOneFrameEndReleases(modVer3.AutoDeskModel.RevitLines(idx), _
                                                             rvsdDirxn, _
                                                             fi, _
                                                             False)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Scales every force and moment component of the point, line and area loads in place, through
    ''' the ByRef arrays. All use the single factor 3.28084 × 4.44822162 × 1000, about 14593.9, so
    ''' forces and moments get the same factor. Example: Fx = 2.0 becomes about 29187.8. Arrays are
    ''' read from index 1, and calling this twice scales the loads twice.
    ''' </summary>
    Public Sub AdjustLoadsBeforeCreationInRevit(ByVal NumberRevitPointLoads As Integer, _
                                                ByRef RevitPointLoads() As rvtPointLoads, _
                                                ByVal NumberRevitLineLoads As Integer, _
                                                ByRef RevitLineLoads() As rvtLineLoads, _
                                                ByVal NumberRevitAreaLoads As Integer, _
                                                ByRef RevitAreaLoads() As rvtAreaLoads)
        Dim i As Integer

        'pt load from ZenleLix are in x,y,z global coordinate system. Some revit pointload capabilities 
        'do not allow force operation on host objects
        'So change x,y,z to y,u and v is column objects local coordinate system. x = long direction
        For i = 1 To NumberRevitPointLoads
            With RevitPointLoads(i)
                .Fx = .Fx * 3.28084 * 4.44822162 * 1000.0
                .Fy = .Fy * 3.28084 * 4.44822162 * 1000.0
                .Fz = .Fz * 3.28084 * 4.44822162 * 1000.0
                .mx = .mx * 3.28084 * 4.44822162 * 1000.0
                .my = .my * 3.28084 * 4.44822162 * 1000.0
                .mz = .mz * 3.28084 * 4.44822162 * 1000.0
            End With
        Next i

        'Load ZenleLix load coord system is the same as Revit Element x,y,z system. LCS = GCS always
        For i = 1 To NumberRevitLineLoads
            ' Both the i-end and the j-end values are scaled by the same factor, so the load keeps
            ' its distribution along the member.
            With RevitLineLoads(i)
                .Fxi = .Fxi * 3.28084 * 4.44822162 * 1000.0
                .Fyi = .Fyi * 3.28084 * 4.44822162 * 1000.0
                .Fzi = .Fzi * 3.28084 * 4.44822162 * 1000.0
                .Mxi = .Mxi * 3.28084 * 4.44822162 * 1000.0
                .Myi = .Myi * 3.28084 * 4.44822162 * 1000.0
                .Mzi = .Mzi * 3.28084 * 4.44822162 * 1000.0

                .Fxj = .Fxj * 3.28084 * 4.44822162 * 1000.0
                .Fyj = .Fyj * 3.28084 * 4.44822162 * 1000.0
                .Fzj = .Fzj * 3.28084 * 4.44822162 * 1000.0
                .Mxj = .Mxj * 3.28084 * 4.44822162 * 1000.0
                .Myj = .Myj * 3.28084 * 4.44822162 * 1000.0
                .Mzj = .Mzj * 3.28084 * 4.44822162 * 1000.0
            End With
        Next i


        ' Area loads have only three components, each scaled by the same factor.
        For i = 1 To NumberRevitAreaLoads
            With RevitAreaLoads(i)
                .LoadX = .LoadX * 3.28084 * 4.44822162 * 1000.0
                .LoadY = .LoadY * 3.28084 * 4.44822162 * 1000.0
                .LoadZ = .LoadZ * 3.28084 * 4.44822162 * 1000.0
            End With
        Next i


    End Sub

    ''' <summary>
    ''' A pair of names, fName and tName, ordered by PairStringsCompare.
    ''' </summary>
    Friend Structure PairStrings
        Public fName As String
        Public tName As String
        Public Sub New(ByVal fn As String, ByVal tn As String)
            fName = fn
            tName = tn
        End Sub
    End Structure

    Public Class PairStringsCompare : Inherits Comparer(Of PairStrings)
        Public Overrides Function Compare(ByVal ps1 As PairStrings, ByVal ps2 As PairStrings) As Integer

            ' Orders by fName ignoring case, then by tName only when the fName values are equal.
            ' Example: ("A","x") against ("a","y") ties on fName and sorts first, because "x"
            ' precedes "y".
            Compare = String.Compare(ps1.fName, ps2.fName, True)
            ' A nonzero Integer converts to True, so any difference in fName ends the comparison
            ' with that result.
            If Compare Then Exit Function
            Compare = String.Compare(ps1.tName, ps2.tName, True)
        End Function
    End Class


End Module
