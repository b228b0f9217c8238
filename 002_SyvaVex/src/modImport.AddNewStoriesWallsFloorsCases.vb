' Creates Revit levels, walls, wall openings, floors or sloped slabs, floor openings, load cases
' and load combinations from the 1-based arrays in AutoDeskModel, and reconciles an existing
' floor's type with its source floor data. Each AddNew routine makes two passes: the first counts
' the entries to add and the second creates them, logs each one, rewrites the progress row at
' currentListIndex and yields to the message loop every 25 additions. Whether an entry is new is
' decided by its ID when EXRFileVersionNumber is below 5, and otherwise by its index being absent
' from a dictionary or set passed in. Walls and floors that are created are written back into
' those dictionaries, and the same dictionaries are what the opening routines hand on to their
' creators. currentListIndex moves to the next row only when something was added, and failures are
' caught and recorded as warnings rather than ending the run.
Option Explicit On
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports System.Linq

Partial Module modImport

#Region "ETAB to Revit conversion"
    ''' <summary>
    ''' Updates the span direction first, then decides whether the floor needs another type. It
    ''' returns False when the source thickness is not positive, when the current type has no
    ''' compound layers, or on an exception. It returns the span-update result when the thickness
    ''' already matches and no rename is needed. In every other case it assigns a cached or
    ''' duplicated type and returns True. The span change made at the start stays in place even when
    ''' the function later returns False.
    ''' </summary>
    Public Function UpdateFloorDirectionThicknessAndSection( _
            ByVal FloorNumber As Integer, _
            ByVal floor As Floor, _
            ByVal ZENLELIXFloor As rvtFloors, _
            ByVal logIt As Boolean) As Boolean
        Dim ok As Boolean
        Try
            Dim changed As Boolean
            Dim updatedSpan As Boolean

            updatedSpan = UpdateFloorSpanDirection(floor, ZENLELIXFloor, logIt)

            If ZENLELIXFloor.Thickness <= 0 Or floor.FloorType.GetCompoundStructure.GetLayers.Count <= 0 Then
                UpdateFloorDirectionThicknessAndSection = False
                Exit Function
            End If
            ' examine thickness of ZENLELIXFloor versus existing floor structure
            Dim sect_name As String
            ' A name is taken from the section's first parameter only when the section has
            ' parameters and EXRFileVersionNumber is exactly 3. Otherwise it is empty, and the
            ' empty value means "no parameter-based name".
            Dim sSectionName As String = If(ZENLELIXFloor.Section.NumberParameters > 0 And EXRFileVersionNumber = 3, ZENLELIXFloor.Section.Parameters(1).SValue, "")

            sect_name = floor.FloorType.Name
            Dim targetName As String = ZENLELIXFloor.Section.Name

            Dim assignNewFloorType As Boolean = False
            Dim newname As String = sect_name

            Dim strDummy As String = ""

            ' Example: floor type "S200" with source section "S250" gives names that differ, so
            ' the target section name becomes the new type name. When the names match, a new type
            ' is wanted only if a parameter name was found, and that parameter name is then used.
            If sect_name = targetName Then
                If sSectionName <> "" Then assignNewFloorType = True
            Else
                sSectionName = targetName
                assignNewFloorType = True
            End If

            If assignNewFloorType Then
                newname = sSectionName
            Else
            End If

            Dim indx As Integer
            ' Only the thickest layer of the existing compound structure is compared against the
            ' source TotalThickness. Thinner finish layers do not affect the match.
            indx = GetIndexOfThickestLayer(floor.FloorType.GetCompoundStructure.GetLayers)
            Dim etab_member_thickness As Double = ZENLELIXFloor.TotalThickness
            Dim tol_thick As Double = 0.010416666666666666
            ' thickness tolerance in feet
            Dim layerWidth As Double
            layerWidth = floor.FloorType.GetCompoundStructure.GetLayers.Item(indx).Width

            ' Example: a layer width of 0.500 ft against a total thickness of 0.505 ft differs by
            ' 0.005, which is below the tolerance. Without a rename, the floor keeps its type and
            ' only the span result is returned.
            If (Math.Abs(layerWidth - etab_member_thickness) < tol_thick And assignNewFloorType = False) Then
                UpdateFloorDirectionThicknessAndSection = updatedSpan
                Exit Function
            End If

            ' now see if one of the Floor types in Revit is the same
            If FloorNumber > 0 Then
                ' FloorNumber is mapped through ZENLELIXFloorFamilySymbolPointer to a source floor
                ' type, then through ZENLELIXFloorSectionXRefrence to a section index. That
                ' section index keys the cache of Revit types built at the end of this function.
                Dim iEtabs_Floor_type As Integer = ZENLELIXFloorFamilySymbolPointer(FloorNumber)
                Dim oRevit_Floor_type As FloorType = Nothing

                Dim sect As Integer = ZENLELIXFloorSectionXRefrence(iEtabs_Floor_type)
                If sect > 0 Then oRevit_Floor_type = ZENLELIXFloorFamilySymbol(sect)


                ' A cached type is reused instead of duplicating again. The function returns True
                ' even when the floor already had that type.
                If oRevit_Floor_type IsNot Nothing Then
                    If (oRevit_Floor_type.Id <> floor.FloorType.Id) Then
                        floor.FloorType = oRevit_Floor_type
                        If logIt Then LogChange("Changed Floor type", floor.Id, "to " & oRevit_Floor_type.Name)
                        If ZENLELIXFloor.isDeck Then
                            SetDoubleParameter(floor, BuiltInParameter.FLOOR_ATTR_DEFAULT_THICKNESS_PARAM, ZENLELIXFloor.TotalThickness, tol_thick, changed)
                        End If
                    End If
                    UpdateFloorDirectionThicknessAndSection = True
                    Exit Function
                ElseIf sect > 0 Then
                    ' No type is cached yet for this section, so the duplicate is named from
                    ' ZENLELIXFloorSections for that same section index.
                    newname = ZENLELIXFloorSections(ZENLELIXFloorSectionXRefrence(ZENLELIXFloorFamilySymbolPointer(FloorNumber)))
                End If
            End If

            ' make a list of project floor type names
            Dim flTypes As List(Of String) = RetrieveProjectFloorTypeNames()
            ' newname is replaced by the value CheckIfNamePresentInList returns through strDummy,
            ' checked against the project's floor type names. Duplicate fails on a name already in
            ' use.
            CheckIfNamePresentInList(newname, flTypes, strDummy)
            newname = strDummy
            ' New FloorType name
            Dim oNew_Family_type As FloorType
            ' The current type is duplicated so the new type starts from the floor's existing
            ' compound structure. UpdateOneFloorSection then reshapes that structure.
            oNew_Family_type = floor.FloorType.Duplicate(newname)

            Dim matnum As Integer
            ' The larger of the section's and the floor's material numbers is used, so a nonzero
            ' value from either source wins.
            matnum = Math.Max(ZENLELIXFloor.Section.MatNo, ZENLELIXFloor.MatNo)
            If ZENLELIXFloor.Thickness > 0 Then ok = UpdateOneFloorSection(oNew_Family_type, ZENLELIXFloor.Section, matnum, ZENLELIXFloor.Thickness, logIt)
            ' assign newly created or existing Floor type
            floor.FloorType = oNew_Family_type
            If logIt Then LogChange("Changed Floor type", floor.Id, "to " & oNew_Family_type.Name)

            ' For deck floors, the floor's default thickness parameter is also set to
            ' TotalThickness, using the same tolerance as the layer comparison.
            If ZENLELIXFloor.isDeck Then
                SetDoubleParameter(floor, BuiltInParameter.FLOOR_ATTR_DEFAULT_THICKNESS_PARAM, ZENLELIXFloor.TotalThickness, tol_thick, changed)
            End If

            ' The new type is stored under its section index so that later floors with the same
            ' section take the reuse branch above instead of creating another duplicate.
            If FloorNumber > 0 Then
                If (ZENLELIXFloorSectionXRefrence(ZENLELIXFloorFamilySymbolPointer(FloorNumber)) > 0) Then ZENLELIXFloorFamilySymbol(ZENLELIXFloorSectionXRefrence(ZENLELIXFloorFamilySymbolPointer(FloorNumber))) = floor.FloorType
            End If

            UpdateFloorDirectionThicknessAndSection = True
        Catch ex As Exception
            ' Any Revit API failure is reduced to a warning carrying the floor's id, and the
            ' function reports no update.
            AddWarning(ex.Message, floor.Id.IntegerValue, "update floor")
            UpdateFloorDirectionThicknessAndSection = False
        End Try

    End Function
    ''' <summary>
    ''' Creates a Revit level for every entry whose ID is -1, gives it the source name and registers
    ''' it in levelsDictionary by elevation. A single Try wraps the whole loop, so the first
    ''' failure, such as a duplicate level name, also skips all later levels.
    ''' </summary>
    Private Sub AddNewStories()
        XMLMainElementAdd("Add-New-Level", "12", 0, Nothing, Nothing)
        Try
            Dim zElevation As Double
            Dim sName As String
            Dim lvl As Level
            ' add levels
            For i As Integer = 1 To AutoDeskModel.NumberRevitLevels
                If AutoDeskModel.RevitLevels(i).ID = -1 Then
                    sName = AutoDeskModel.RevitLevels(i).Name
                    zElevation = AutoDeskModel.RevitLevels(i).Elevation

                    ' Document.Create.NewLevel modifies the document, so the caller must have a
                    ' transaction open.
                    lvl = pApplication.ActiveUIDocument.Document.Create.NewLevel(zElevation)
                    lvl.Name = sName
                    ' The key is the elevation read back from the new level, and assigning by key
                    ' overwrites any level already stored at that elevation.
                    levelsDictionary.Item(lvl.Elevation) = lvl
                End If
            Next i
        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new levels")
        End Try
    End Sub
    ''' <summary>
    ''' Adds every wall entry not flagged as an opening property that is judged new, and reports the
    ''' number planned through totalNewMembers. New element ids are stored into etabsWallsInRevit
    ''' under the source index.
    ''' </summary>
    Private Sub AddNewWalls(ByRef currentListIndex As Integer, ByVal etabsWallsInRevit As SortedDictionary(Of Integer, ElementId), _
        ByVal wallsToReplaceIds As SortedDictionary(Of Integer, ElementId), ByRef totalNewMembers As Integer)

        ' With no wall types loaded, the routine leaves at once and totalNewMembers keeps whatever
        ' value the caller passed in.
        Dim noTypes As Integer = If(m_WallTypesList Is Nothing OrElse m_WallTypesList.Count = 0, 1, 0)

        If noTypes Then Exit Sub

        totalNewMembers = 0
        For i As Integer = 1 To AutoDeskModel.NumberRevitWalls
            If AutoDeskModel.RevitWalls(i).isOpeningProp Then
                'do nothing
            Else
                Dim addNewWall As Boolean
                ' Files older than version 5 mark new walls with the ID -10000. Later files rely
                ' on the dictionary instead, e.g. with keys 1 and 3 present, walls 2 and 4 are
                ' added.
                addNewWall = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitWalls(i).ID = -10000, Not etabsWallsInRevit.ContainsKey(i))
                If addNewWall Then
                    totalNewMembers += 1
                End If
            End If
        Next i

        ' walls
        Dim noWallsAdded As Integer
        noWallsAdded = 0
        Dim newWallId As ElementId
        XMLMainElementAdd("Add-New-Wall", "15", 0, Nothing, Nothing)
        For i As Integer = 1 To AutoDeskModel.NumberRevitWalls
            ' Cancelling returns immediately, so currentListIndex is not advanced even if some
            ' walls were already added.
            If GetFormCancelled() = True Then
                Exit Sub
            End If
            If AutoDeskModel.RevitWalls(i).isOpeningProp Then
                'do nothing
            Else
                Dim addNewWall As Boolean
                addNewWall = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitWalls(i).ID = -10000, Not etabsWallsInRevit.ContainsKey(i))
                If addNewWall Then
                    Try
                        ' InvalidElementId means the wall was not created, so it is not counted,
                        ' logged or recorded.
                        newWallId = AddOneZENLELIXWall(AutoDeskModel.RevitWalls(i), AutoDeskModel.RevitArcs, i)
                        If (newWallId <> ElementId.InvalidElementId) Then
                            Dim logMsg As String = ""
                            ' When the source index also appears in wallsToReplaceIds, the log
                            ' entry names the element the new wall replaces.
                            If wallsToReplaceIds.ContainsKey(i) Then logMsg = "to replace " & wallsToReplaceIds(i).ToString
                            LogChange("Added Wall", newWallId, logMsg)
                            etabsWallsInRevit(i) = newWallId
                            noWallsAdded += 1
                            sForm.lstActivity.Items(currentListIndex) = "  Total Walls Added...(" & Trim(Str(noWallsAdded)) & "/" & Trim(Str(totalNewMembers)) & ")"
                            sForm.lstActivity.Refresh()
                            ' Pumping the Windows message queue every 25 walls keeps the progress
                            ' list repainting and lets the cancel flag be set during long runs.
                            If noWallsAdded Mod 25 = 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                        End If
                    Catch ex As Exception
                        AddWarning(ex.Message, 0, "add new walls")
                    End Try
                End If
            End If
        Next i
        If noWallsAdded > 0 Then
            currentListIndex += 1
        End If

    End Sub
    ''' <summary>
    ''' Adds wall openings, which are wall entries flagged isOpeningProp with exactly four points.
    ''' Their new-test is ID &lt; 0 for older files, not the -10000 marker used for walls. Created
    ''' opening ids are logged but not written into etabsWallOpeningsInRevit.
    ''' </summary>
    Private Sub AddNewWallOpenings(ByRef currentListIndex As Integer, ByVal etabsWallsInRevit As SortedDictionary(Of Integer, ElementId), _
        ByVal etabsWallOpeningsInRevit As SortedDictionary(Of Integer, ElementId))
        'wall openings
        Dim totalNewMembers As Integer
        totalNewMembers = 0
        For i As Integer = 1 To AutoDeskModel.NumberRevitWalls
            If Not AutoDeskModel.RevitWalls(i).isOpeningProp Or AutoDeskModel.RevitWalls(i).NumberPoints <> 4 Then
                'do nothing
            Else
                Dim addNewWallOpening As Boolean
                addNewWallOpening = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitWalls(i).ID < 0, Not etabsWallOpeningsInRevit.ContainsKey(i))
                If addNewWallOpening Then
                    totalNewMembers += 1
                End If
            End If
        Next i

        Dim noWallOpeningsAdded As Integer
        noWallOpeningsAdded = 0
        Dim newWallOpeningId As ElementId
        ' Both arrays are sized by the wall count and indexed from 1, leaving slot 0 unused.
        Dim Lims(0 To AutoDeskModel.NumberRevitWalls) As udtObjectLimit
        Dim WallOpeningIds(0 To AutoDeskModel.NumberRevitWalls) As ElementId

        XMLMainElementAdd("Add-New-Wall", "15", 0, Nothing, Nothing)

        ' Extents of every entry, walls and openings alike, are computed before any opening is
        ' added, then passed to AddOneZENLELIXWallOpening.
        For i As Integer = 1 To AutoDeskModel.NumberRevitWalls
            Lims(i) = FillLimit(AutoDeskModel.RevitWalls(i).NumberPoints, _
                AutoDeskModel.RevitWalls(i).X, AutoDeskModel.RevitWalls(i).y, AutoDeskModel.RevitWalls(i).z)
        Next i

        For i As Integer = 1 To AutoDeskModel.NumberRevitWalls
            If GetFormCancelled() = True Then
                Exit Sub
            End If
            If Not AutoDeskModel.RevitWalls(i).isOpeningProp Or AutoDeskModel.RevitWalls(i).NumberPoints <> 4 Then
                'do nothing
            Else
                Try
                    Dim addNewWallOpening As Boolean
                    addNewWallOpening = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitWalls(i).ID < 0, Not etabsWallOpeningsInRevit.ContainsKey(i))
                    If addNewWallOpening Then
                        ' The whole extents array and the wall dictionary filled by AddNewWalls
                        ' are passed so that the host wall for this opening can be located.
                        newWallOpeningId = AddOneZENLELIXWallOpening(AutoDeskModel.RevitWalls(i), i, AutoDeskModel.NumberRevitWalls, etabsWallsInRevit, Lims)

                        If (newWallOpeningId <> ElementId.InvalidElementId) Then
                            noWallOpeningsAdded += 1
                            LogChange("Added Wall Opening", newWallOpeningId, "")
                            sForm.lstActivity.Items(currentListIndex) = "  Total Wall Openings Added...(" & Trim(Str(noWallOpeningsAdded)) & "/" & Trim(Str(totalNewMembers)) & ")"
                            sForm.lstActivity.Refresh()
                        End If
                        ' This test sits outside the success check. While the count stays at a
                        ' multiple of 25, including 0, each further attempt also calls DoEvents.
                        If noWallOpeningsAdded Mod 25 = 0 Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    End If
                Catch ex As Exception
                    AddWarning(ex.Message, 0, "add new wall openings")
                End Try
            End If
        Next i
        If noWallOpeningsAdded > 0 Then
            currentListIndex += 1
        End If
    End Sub
    ''' <summary>
    ''' Returns the first index in 1..tot, other than Index itself, whose box encloses the box at
    ''' Index on x, y and z. It returns 0 when none does. Every bound is rounded to 3 decimals
    ''' first, so 2.99996 and 3.0 compare equal. Because z must also fall within, a flat opening at
    ''' z 3.0 can only match a flat area at that same rounded elevation.
    ''' </summary>
    Public Function FindOpeningParentArea(ByVal Index As Integer, ByVal tot As Integer, ByVal Limits() As udtObjectLimit) As Integer
        ' determine the floor this opening belongs to, it will have same origin and be the smallest in area enclosing it
        FindOpeningParentArea = 0
        For i As Integer = 1 To tot
            If i = Index Then GoTo nextone
            If Math.Round(Limits(Index).zmin, 3) >= Math.Round(Limits(i).zmin, 3) Then
                If Math.Round(Limits(Index).zmax, 3) <= Math.Round(Limits(i).zmax, 3) Then
                    If Math.Round(Limits(Index).xmin, 3) >= Math.Round(Limits(i).xmin, 3) Then
                        If Math.Round(Limits(Index).xmax, 3) <= Math.Round(Limits(i).xmax, 3) Then
                            If Math.Round(Limits(Index).ymin, 3) >= Math.Round(Limits(i).ymin, 3) Then
                                If Math.Round(Limits(Index).ymax, 3) <= Math.Round(Limits(i).ymax, 3) Then
                                    'opening is within this floor area
                                    Return i
                                End If
                            End If
                        End If
                    End If
                End If
            End If
nextone:
        Next i
    End Function
    ''' <summary>
    ''' Adds floor entries that are not openings and have more than two boundary points. Sloped
    ''' entries go to AddOneZENLELIXSlab and the rest to AddOneZENLELIXFloor. New ids are recorded
    ''' in etabsFloorsInRevit for the opening routine.
    ''' </summary>
    Private Sub AddNewFloors(ByRef currentListIndex As Integer, ByVal etabsFloorsInRevit As SortedDictionary(Of Integer, ElementId), _
        ByVal floorsToReplaceIds As SortedDictionary(Of Integer, ElementId), ByRef totalNewMembers As Integer)

        ' As with walls, having no floor types loaded ends the routine before totalNewMembers is
        ' reset.
        Dim noTypes As Integer = If(m_FloorTypesList IsNot Nothing AndAlso m_FloorTypesList.Count <> 0, 0, 1)

        If noTypes Then Exit Sub

        Dim floor_Type As FloorType = Nothing
        floor_Type = m_FloorTypesList.Item(0)
        If floor_Type Is Nothing Then Exit Sub

        totalNewMembers = 0
        For i As Integer = 1 To AutoDeskModel.NumberRevitFloors
            ' Two points or fewer cannot bound an area, so such entries are skipped, both here and
            ' in the creation pass.
            If AutoDeskModel.RevitFloors(i).IsOpening Or AutoDeskModel.RevitFloors(i).NumberPoints <= 2 Then
                'do nothing
            Else
                Dim addNewFloorslab As Boolean
                addNewFloorslab = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitFloors(i).ID < 0, Not etabsFloorsInRevit.ContainsKey(i))
                If addNewFloorslab Then
                    totalNewMembers += 1
                End If
            End If
        Next i

        ' Nothing is added, and no XML header is written, when every floor already exists in
        ' Revit.
        If totalNewMembers = 0 Then Exit Sub

        Dim noFloorSlabsAdded As Integer

        XMLMainElementAdd("Add-New-Floor", "14", 0, Nothing, Nothing)

        Dim Lims(0 To AutoDeskModel.NumberRevitFloors) As udtObjectLimit

        For i As Integer = 1 To AutoDeskModel.NumberRevitFloors
            ' A failure on one entry's extents is warned about, and that slot is left as
            ' initialised while the loop continues.
            Try
                Lims(i).initialize()
                Dim airfs As rvtFloors() = AutoDeskModel.RevitFloors
                Lims(i) = FillLimit(airfs(i).NumberPoints, _
                    airfs(i).X, airfs(i).y, airfs(i).z)
            Catch ex As Exception
                AddWarning(ex.Message, 0, "compute ETABS floor extents")
            End Try
        Next i

        ' now add the floors and slabs
        Dim newFloorslabId As ElementId
        noFloorSlabsAdded = 0

        For i As Integer = 1 To AutoDeskModel.NumberRevitFloors
            If GetFormCancelled() = True Then
                Exit Sub
            End If
            If AutoDeskModel.RevitFloors(i).IsOpening Or AutoDeskModel.RevitFloors(i).NumberPoints <= 2 Then
                'do nothing
            Else
                Dim addNewFloorslab As Boolean
                addNewFloorslab = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitFloors(i).ID < 0, Not etabsFloorsInRevit.ContainsKey(i))
                If addNewFloorslab Then
                    newFloorslabId = ElementId.InvalidElementId
                    ' The IsSloped flag alone selects the creator, and both creators receive the
                    ' shared arc data for curved edges.
                    If AutoDeskModel.RevitFloors(i).IsSloped Then
                        newFloorslabId = AddOneZENLELIXSlab(AutoDeskModel.RevitFloors(i), i, AutoDeskModel.RevitArcs)
                    Else
                        newFloorslabId = AddOneZENLELIXFloor(AutoDeskModel.RevitFloors(i), i, AutoDeskModel.RevitArcs)
                    End If

                    If (newFloorslabId <> ElementId.InvalidElementId) Then
                        ' Recording the new id under the source index lets AddNewFloorOpenings
                        ' find the host floor through this same dictionary.
                        etabsFloorsInRevit(i) = newFloorslabId
                        noFloorSlabsAdded += 1
                        Dim logMsg As String = ""
                        If floorsToReplaceIds.ContainsKey(i) Then logMsg = "to replace " & floorsToReplaceIds(i).ToString
                        LogChange("Added Floor", newFloorslabId, logMsg)
                        sForm.lstActivity.Items(currentListIndex) = "  Total Floors Added...(" & Trim(Str(noFloorSlabsAdded)) & "/" & Trim(Str(totalNewMembers)) & ")"
                        sForm.lstActivity.Refresh()
                        If noFloorSlabsAdded Mod 25 = 0 Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    End If
                End If
            End If
        Next i

        If noFloorSlabsAdded > 0 Then
            currentListIndex += 1
        End If
    End Sub

    ''' <summary>
    ''' Adds floor openings, which are floor entries flagged IsOpening with more than two points.
    ''' Each is placed through AddOneZENLELIXFloorOpening using the extents of all floor entries and
    ''' the floors already known in Revit.
    ''' </summary>
    Private Sub AddNewFloorOpenings(ByRef currentListIndex As Integer, ByVal etabsFloorsInRevit As SortedDictionary(Of Integer, ElementId), _
        ByVal etabsFloorOpeningsInRevit As SortedDictionary(Of Integer, ElementId), ByVal openingsToReplaceIds As SortedDictionary(Of Integer, ElementId))
        Dim ZENLELIXFloorLims(0 To AutoDeskModel.NumberRevitFloors) As udtObjectLimit

        ' add floor holes (openings)
        Dim totalNewMembers As Integer
        Dim newFloorHoleId As ElementId

        totalNewMembers = 0
        For i As Integer = 1 To AutoDeskModel.NumberRevitFloors
            If Not AutoDeskModel.RevitFloors(i).IsOpening Or AutoDeskModel.RevitFloors(i).NumberPoints <= 2 Then
                'do nothing
            Else
                Dim addNewFloorOpening As Boolean
                addNewFloorOpening = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitFloors(i).ID < 0, Not etabsFloorOpeningsInRevit.ContainsKey(i))
                If addNewFloorOpening Then
                    totalNewMembers += 1
                End If
            End If
        Next i

        Dim noFloorHolesAdded As Integer
        noFloorHolesAdded = 0

        ' The extents pass and the XML header are skipped when there are no new openings.
        If totalNewMembers = 0 Then Exit Sub
        ' first save the boundary data so that those that are being moved in the slab do not overwrite wrong information
        ' it is possible that a hole is moved off or onto another floor
        For i As Integer = 1 To AutoDeskModel.NumberRevitFloors
            ZENLELIXFloorLims(i) = FillLimit(AutoDeskModel.RevitFloors(i).NumberPoints, _
                AutoDeskModel.RevitFloors(i).X, AutoDeskModel.RevitFloors(i).y, AutoDeskModel.RevitFloors(i).z)
        Next i

        XMLMainElementAdd("Add-New-Floor", "14", 0, Nothing, Nothing)

        For i As Integer = 1 To AutoDeskModel.NumberRevitFloors
            If GetFormCancelled() = True Then
                Exit Sub
            End If
            If Not AutoDeskModel.RevitFloors(i).IsOpening Or AutoDeskModel.RevitFloors(i).NumberPoints <= 2 Then
                'do nothing
            Else
                Try
                    Dim addNewFloorOpening As Boolean
                    addNewFloorOpening = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitFloors(i).ID < 0, Not etabsFloorOpeningsInRevit.ContainsKey(i))
                    If addNewFloorOpening Then
                        ' etabsFloorsInRevit must already hold the floors added by AddNewFloors
                        ' for a new opening to find its host.
                        newFloorHoleId = AddOneZENLELIXFloorOpening( _
                            AutoDeskModel.RevitFloors(i), i, AutoDeskModel.NumberRevitFloors, etabsFloorsInRevit, ZENLELIXFloorLims)

                        If (newFloorHoleId <> ElementId.InvalidElementId) Then
                            noFloorHolesAdded += 1
                            Dim logMsg As String = ""
                            ' The replaced element's id is added to the log only when this opening
                            ' index appears in openingsToReplaceIds.
                            If openingsToReplaceIds.ContainsKey(i) Then logMsg = "to replace " & openingsToReplaceIds(i).ToString
                            LogChange("Added Floor Opening", newFloorHoleId, logMsg)
                            sForm.lstActivity.Items(currentListIndex) = "  Total Floor Openings Added...(" & Trim(Str(noFloorHolesAdded)) & "/" & Trim(Str(totalNewMembers)) & ")"
                            sForm.lstActivity.Refresh()
                        End If
                        ' As with wall openings, this sits outside the success test, so failed
                        ' attempts at a count that is a multiple of 25 still call DoEvents.
                        If noFloorHolesAdded Mod 25 = 0 Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    End If
                Catch ex As Exception
                    AddWarning(ex.Message, 0, "add new floor openings")
                End Try
            End If
        Next i

        If noFloorHolesAdded > 0 Then
            currentListIndex += 1
        End If

    End Sub
    ''' <summary>
    ''' Adds every load case whose index is missing from etabsLoadCasesInRevit.
    ''' AddOneZENLELIXLoadCase returns nothing here, so each attempt counts as added.
    ''' </summary>
    Public Sub AddNewLoadCases(ByRef currentListIndex As Integer, ByVal etabsLoadCasesInRevit As SortedSet(Of Integer))
        Dim FormCancelled As Boolean
        Dim totalNewMembers As Integer
        totalNewMembers = 0
        For i As Integer = 1 To AutoDeskModel.NumberRevitLoadCases
            If Not etabsLoadCasesInRevit.Contains(i) Then
                totalNewMembers += 1
            End If
        Next i

        Dim noLoadCasesAdded As Integer
        noLoadCasesAdded = 0
        If totalNewMembers = 0 Then Exit Sub

        For i As Integer = 1 To AutoDeskModel.NumberRevitLoadCases
            FormCancelled = GetFormCancelled()
            If FormCancelled = True Then
                Exit Sub
            End If
            If Not etabsLoadCasesInRevit.Contains(i) Then
                AddOneZENLELIXLoadCase(AutoDeskModel.RevitLoadCases(i))
                noLoadCasesAdded += 1
                ' A currentListIndex of -1 suppresses progress writes. It still advances to 0 at
                ' the end when cases were added.
                If currentListIndex > -1 Then
                    sForm.lstActivity.Items(currentListIndex) = "  Total Load Cases Added...(" & Trim(Str(noLoadCasesAdded)) & "/" & Trim(Str(totalNewMembers)) & ")"
                    sForm.lstActivity.Refresh()
                End If
                If noLoadCasesAdded Mod 25 = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
        Next i

        If noLoadCasesAdded > 0 Then
            currentListIndex += 1
        End If
    End Sub
    ''' <summary>
    ''' Follows the same pattern as AddNewLoadCases for load combinations, and also writes an XML
    ''' header before the first addition.
    ''' </summary>
    Public Sub AddNewLoadCombos(ByRef currentListIndex As Integer, ByVal etabsLoadCombosInRevit As SortedSet(Of Integer))
        Dim FormCancelled As Boolean

        Dim totalNewMembers As Integer
        totalNewMembers = 0
        For i As Integer = 1 To AutoDeskModel.NumberRevitLoadCombos
            If Not etabsLoadCombosInRevit.Contains(i) Then
                totalNewMembers += 1
            End If
        Next i

        Dim noLoadCombosAdded As Integer
        noLoadCombosAdded = 0
        If totalNewMembers = 0 Then Exit Sub
        XMLMainElementAdd("Add-New-LoadCombo", "21", 0, Nothing, Nothing)

        For i As Integer = 1 To AutoDeskModel.NumberRevitLoadCombos
            FormCancelled = GetFormCancelled()
            If FormCancelled = True Then
                Exit Sub
            End If
            If Not etabsLoadCombosInRevit.Contains(i) Then
                ' Each combination's source index is passed along with it.
                AddOneZENLELIXLoadCombo(AutoDeskModel.RevitLoadCombos(i), i)
                noLoadCombosAdded += 1
                If currentListIndex > -1 Then
                    sForm.lstActivity.Items(currentListIndex) = "  Total Load Combos Added...(" & Trim(Str(noLoadCombosAdded)) & "/" & Trim(Str(totalNewMembers)) & ")"
                    sForm.lstActivity.Refresh()
                End If
                If noLoadCombosAdded Mod 25 = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
        Next i
        If noLoadCombosAdded > 0 Then
            currentListIndex += 1
        End If
    End Sub

#End Region

End Module
