' Runs update passes over the active Revit document's walls, rectangular wall openings, floors,
' openings, family instances and load cases. The first five passes hand each element to a
' per-element routine (UpdateOneRevitWall, UpdateOneFrameModel and the like) and sort the outcome
' into collections the caller owns: ids to delete go into IDSet, elements to replace or move go
' into the replace, move and displacement dictionaries, and kept elements come back keyed by
' zenleLixX number. The load case pass instead writes a category onto each load case whose name it
' recognises. The ByRef counter tot is shared by every pass and keeps growing from one pass to the
' next, and it drives the progress text in sForm.lstActivity and the periodic DoEvents calls. Each
' loop checks GetFormCancelled before every element and returns Nothing on cancel, while anything
' already written into the caller's collections stays; an exception for one element becomes a
' warning and the loop goes on.
Imports Autodesk.Revit.DB

Partial Module modImport
    ''' <summary>
    ''' Returns zenleLixX line numbers mapped to the id of the Revit wall that is kept, whether moved
    ''' or unchanged. Replaced walls go to wallsToReplaceIds and deleted walls to IDSet. tot is a
    ''' running total shared across all update passes.
    ''' </summary>
    Private Function UpdateWallsToRevitApplication(ByRef tot As Integer,
                                                   ByVal wallsToMoveIds As SortedDictionary(Of Integer, Integer),
                                                   ByVal wallDisplacements As SortedDictionary(Of Integer, XYZ),
                                                   ByVal wallsToReplaceIds As SortedDictionary(Of Integer, ElementId),
                                                   ByVal IDSet As List(Of Autodesk.Revit.DB.ElementId)) As SortedDictionary(Of Integer, ElementId)
        ' Ids are collected by class, then fetched and cast one by one below, so any element that
        ' is not a Wall is skipped rather than failing.
        Dim revitWallIds As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Wall),
                                                         DoRevitSelectedItemsOnly)
        Dim rvtdoc As Document = pApplication.ActiveUIDocument.Document

        Dim wallCount As Integer = 0
        ' Assigning to the function name builds the result in place; a cancel discards this map,
        ' but entries already added to wallsToMoveIds, wallDisplacements, wallsToReplaceIds and
        ' IDSet remain.
        UpdateWallsToRevitApplication = New SortedDictionary(Of Integer, ElementId)
        For Each elementId As ElementId In revitWallIds
            ' Cancellation is checked once per element, so the wall already being processed always
            ' finishes first.
            If GetFormCancelled() Then Return Nothing
            Dim element As Element = rvtdoc.GetElement(elementId)
            Dim wall As Wall = TryCast(element, Wall)
            If wall Is Nothing Then Continue For
            Try
                tot += 1
                ' Because tot is shared with the other passes, the Processing line is rewritten on
                ' the first element overall and then on every fifth; e.g. if an earlier pass left
                ' tot at 7, this pass writes at 10, 15, 20.
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items(1) = "Processing " & wall.Name & "..." &
                                                 Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                ' Every 25th element the form gets a chance to process pending input during the
                ' long loop.
                If tot Mod 25 = 0 Then Windows.Forms.Application.DoEvents()

                ' One Update-Wall entry is written for each wall that reaches this point, before
                ' the wall is examined.
                XMLMainElementAdd("Update-Wall", "5", 0, Nothing, Nothing)
                Dim move As Boolean = False
                Dim replace As Boolean = False
                Dim delete As Boolean = False
                Dim dlta As New XYZ(0, 0, 0)
                ' The flags and dlta start as no action and zero displacement and are read after
                ' the call; a Nothing list with delete still False leaves the wall out of every
                ' collection.
                Dim zenleLixXLines As List(Of Integer) = UpdateOneRevitWall(wall, move, replace, delete, dlta)
                ' Delete wins: a deleted wall is only queued in IDSet and never mapped, even if
                ' replace or move was also set.
                If delete Then
                    IDSet.Add(wall.Id)
                ElseIf zenleLixXLines IsNot Nothing Then
                    ' Every zenleLixX line points at the same wall, and the wall is left out of the
                    ' returned map.
                    If replace Then
                        'update the Revit wall's zenleLixXLines with the Revit Wall Id
                        'do not move the Revit wall
                        For Each zenleLixXLine As Integer In zenleLixXLines
                            ' Indexer assignment overwrites any earlier wall for the same line, so
                            ' the last wall seen claims it.
                            wallsToReplaceIds(zenleLixXLine) = wall.Id
                        Next
                    Else
                        If move Then
                            'move the Revit wall but don't replace it with a new Revit Wall
                            wallsToMoveIds(wall.Id.IntegerValue) = zenleLixXLines.First
                            ' Both move dictionaries are keyed by the Revit wall's integer id and
                            ' store only its first zenleLixX line; e.g. lines {12, 15} give
                            ' wallsToMoveIds(id) = 12, with dlta as the displacement.
                            wallDisplacements(wall.Id.IntegerValue) = dlta
                        End If
                        'update the Revit wall's zenleLixXLines with the Revit Wall Id
                        For Each zenleLixXLine As Integer In zenleLixXLines
                            ' A moved wall is also recorded here. If a zenleLixX line number
                            ' repeats, the later wall overwrites the earlier one instead of
                            ' raising an error.
                            UpdateWallsToRevitApplication.Item(zenleLixXLine) = wall.Id
                        Next
                    End If
                End If

                ' wallCount is local to this pass and counts only walls that got this far without
                ' an exception, so it can trail tot.
                wallCount += 1
                If sForm IsNot Nothing Then
                    ' The total line is rewritten only while the count has not passed
                    ' NumberRevitWalls; beyond that it stays at its last text, although Refresh
                    ' still runs.
                    If wallCount <= AutoDeskModel.NumberRevitWalls Then
                        sForm.lstActivity.Items(6) = "  Total Walls Updated...(" &
                                                     Trim(Str(wallCount)) & "/" &
                                                     Trim(Str(Math.Max(wallCount, AutoDeskModel.NumberRevitWalls))) & ")"
                    End If
                    sForm.lstActivity.Refresh()
                End If
            Catch ex As Exception
                ' A failing wall becomes a warning tagged with its id and the loop continues;
                ' anything it already added to the collections stays.
                AddWarning(ex.Message, wall.Id.IntegerValue, "update wall")
            End Try
        Next
    End Function
    ''' <summary>
    ''' Only rectangular wall openings are handled. Returns zenleLixX wall numbers mapped to opening
    ''' ids.
    ''' </summary>
    Private Function UpdateWallOpeningsToRevitApplication(ByRef tot As Integer,
                                                          ByRef IDSet As List(Of Autodesk.Revit.DB.ElementId)) As SortedDictionary(Of Integer, ElementId)
        ' Openings of every kind are collected; the category test below keeps rectangular wall
        ' openings only.
        Dim revitWallOpeningIds As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Opening),
                                                               DoRevitSelectedItemsOnly)
        UpdateWallOpeningsToRevitApplication = New SortedDictionary(Of Integer, ElementId)
        Dim rvtdoc As Document = pApplication.ActiveUIDocument.Document
        For Each elementId As ElementId In revitWallOpeningIds
            If GetFormCancelled() Then Return Nothing
            Dim element As Element = rvtdoc.GetElement(elementId)
            Dim opening As Opening = TryCast(element, Opening)
            If opening Is Nothing Then Continue For
            ' A missing Category yields -1 through the null-conditional and If, which is not the
            ' rectangular wall opening category, so such openings are skipped before tot is
            ' counted.
            Dim categoryId As BuiltInCategory = CType(If(opening.Category?.Id.IntegerValue, -1), BuiltInCategory)
            If categoryId <> BuiltInCategory.OST_SWallRectOpening Then Continue For
            Try
                tot += 1
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items(1) = "Processing " & opening.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If tot Mod 25 = 0 Then Windows.Forms.Application.DoEvents()


                ' Openings are logged under the same Update-Wall tag and code as walls.
                XMLMainElementAdd("Update-Wall", "5", 0, Nothing, Nothing)

                Dim delete As Boolean = False
                ' Unlike a wall, an opening maps to a single zenleLixX wall number; zero or less
                ' means no match, and the opening is then neither mapped nor deleted.
                Dim zenleLixXWall As Integer = UpdateOneRevitWallOpening(opening, delete)
                If delete Then
                    IDSet.Add(opening.Id)
                ElseIf zenleLixXWall > 0 Then
                    ' Keyed by wall number, so when two openings match the same wall only the
                    ' later one remains.
                    UpdateWallOpeningsToRevitApplication.Item(zenleLixXWall) = opening.Id
                End If

                ' tmpNumberRevitOpenings is not local: the floor opening pass increments it too,
                ' so the count shown in item 9 carries on across both passes.
                tmpNumberRevitOpenings += 1
                If sForm IsNot Nothing Then
                    If tmpNumberRevitOpenings <= NoEOpenings Then
                        sForm.lstActivity.Items(9) = "  Total Openings Updated...(" &
                                                     Trim(Str(tmpNumberRevitOpenings)) & "/" &
                                                     Trim(Str(NoEOpenings)) & ")"
                    End If
                    sForm.lstActivity.Refresh()
                End If
            Catch ex As Exception
                AddWarning(ex.Message, opening.Id.IntegerValue, "update wall opening")
            End Try
        Next
    End Function
    ''' <summary>
    ''' Returns zenleLixX floor numbers mapped to the kept Revit floor ids. Replaced floors go to
    ''' floorsToReplaceIds and deleted floors to IDSet.
    ''' </summary>
    Private Function UpdateFloorsToRevitApplication(ByRef tot As Integer,
                               ByRef floorsToReplaceIds As SortedDictionary(Of Integer, ElementId),
                               ByRef IDSet As List(Of Autodesk.Revit.DB.ElementId)) As SortedDictionary(Of Integer, ElementId)
        'Get the Revit floors
        Dim revitFloorIds As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Floor),
                                                         DoRevitSelectedItemsOnly)
        Dim rvtdoc As Document = pApplication.ActiveUIDocument.Document

        Dim floorCount As Integer = 0
        ' On cancel only the returned map is lost; replacements and deletions already recorded in
        ' the ByRef collections remain.
        UpdateFloorsToRevitApplication = New SortedDictionary(Of Integer, ElementId)
        For Each elementId As ElementId In revitFloorIds
            If GetFormCancelled() Then Return Nothing
            Dim element As Element = rvtdoc.GetElement(elementId)
            Dim floor As Floor = TryCast(element, Floor)
            If floor Is Nothing Then Continue For
            Try
                tot += 1
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items(1) = "Processing " & floor.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If tot Mod 25 = 0 Then Windows.Forms.Application.DoEvents()
                ' A floor without an analytical model is skipped after tot is incremented, so it
                ' advances the progress number but gets no XML entry and is not counted in
                ' floorCount.
                If floor.GetAnalyticalModel Is Nothing Then Continue For

                'Update the Revit floors
                'Modify the Revit Floor to have the exact zenleLixX floors
                XMLMainElementAdd("Update-Floor", "6", 0, Nothing, Nothing)
                Dim replace As Boolean = False
                Dim delete As Boolean = False
                ' Floors have no move case: the call signals only replace or delete, and any other
                ' non-Nothing result keeps the floor as it is.
                Dim zenleLixXFloors As List(Of Integer) = UpdateOneRevitFloor(floor, replace, delete)

                If delete Then
                    IDSet.Add(floor.Id)
                ElseIf zenleLixXFloors IsNot Nothing Then
                    If replace Then
                        'update the Revit floor's zenleLixXFloors with the Revit Floor Id
                        For Each zenleLixXFloor As Integer In zenleLixXFloors
                            floorsToReplaceIds(zenleLixXFloor) = floor.Id
                        Next
                    Else
                        'update the Revit floor's zenleLixXFloors with the Revit Floor Id
                        For Each zenleLixXFloor As Integer In zenleLixXFloors
                            ' If several floors claim one zenleLixX floor number, the last one
                            ' stays in the map.
                            UpdateFloorsToRevitApplication.Item(zenleLixXFloor) = floor.Id
                        Next
                    End If
                End If

                floorCount += 1
                ' The Count check guards the write to item 8; unlike the wall total, floorCount is
                ' not capped against NumberRevitFloors.
                If sForm IsNot Nothing AndAlso sForm.lstActivity.Items.Count > 8 Then
                    sForm.lstActivity.Items(8) = "  Total Floors Updated...(" &
                                                 Trim(Str(floorCount)) & "/" &
                                                 Trim(Str(AutoDeskModel.NumberRevitFloors)) & ")"
                    sForm.lstActivity.Refresh()
                End If
            Catch ex As Exception
                AddWarning(ex.Message, floor.Id.IntegerValue, "update floor")
            End Try
        Next
    End Function
    Private Function UpdateFloorOpeningsToRevitApplication(ByRef tot As Integer,
                                                           ByRef openingsToReplaceIds As SortedDictionary(Of Integer, ElementId),
                                                           ByRef IDSet As List(Of Autodesk.Revit.DB.ElementId)) As SortedDictionary(Of Integer, ElementId)
        Dim revitFloorOpeningIds As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Opening),
                                                                DoRevitSelectedItemsOnly)
        UpdateFloorOpeningsToRevitApplication = New SortedDictionary(Of Integer, ElementId)
        Dim rvtdoc As Document = pApplication.ActiveUIDocument.Document
        For Each elementId As ElementId In revitFloorOpeningIds
            If GetFormCancelled() Then Return Nothing
            Dim element As Element = rvtdoc.GetElement(elementId)
            Dim opening As Opening = TryCast(element, Opening)
            If opening Is Nothing Then Continue For
            Dim categoryId As BuiltInCategory = CType(If(opening.Category?.Id.IntegerValue, -1), BuiltInCategory)
            Try
                tot += 1
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items(1) = "Processing " & opening.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If tot Mod 25 = 0 Then Windows.Forms.Application.DoEvents()

                XMLMainElementAdd("Update-Floor", "6", 0, Nothing, Nothing)
                Dim replace As Boolean = False
                Dim delete As Boolean = False
                ' Floor openings follow the same replace and delete protocol as floors; a
                ' non-Nothing list with neither flag set maps each listed zenleLixX floor to this
                ' opening.
                Dim zenleLixXFloors As List(Of Integer) = UpdateOneRevitFloorOpening(opening, replace, delete)
                If delete Then
                    IDSet.Add(opening.Id)
                ElseIf zenleLixXFloors IsNot Nothing Then
                    If replace Then
                        'update the Revit floor's zenleLixXFloors with the Revit Floor Id
                        For Each zenleLixXFloor As Integer In zenleLixXFloors
                            ' Keyed by zenleLixX floor number, so a later opening for the same
                            ' floor replaces an earlier one.
                            openingsToReplaceIds(zenleLixXFloor) = opening.Id
                        Next
                    Else
                        'update the Revit floor's zenleLixXFloors with the Revit Floor Id
                        For Each zenleLixXFloor As Integer In zenleLixXFloors
                            UpdateFloorOpeningsToRevitApplication.Item(zenleLixXFloor) = opening.Id
                        Next
                    End If
                End If

                ' The count continues from the wall opening pass; e.g. after 3 wall openings, the
                ' first floor opening shows 4.
                tmpNumberRevitOpenings += 1
                If sForm IsNot Nothing Then
                    If tmpNumberRevitOpenings <= NoEOpenings Then
                        sForm.lstActivity.Items(9) = "  Total Openings Updated...(" &
                                                     Trim(Str(tmpNumberRevitOpenings)) & "/" &
                                                     Trim(Str(NoEOpenings)) & ")"
                    End If
                    sForm.lstActivity.Refresh()
                End If
            Catch ex As Exception
                AddWarning(ex.Message, opening.Id.IntegerValue, "update floor opening")
            End Try
        Next
    End Function
    ''' <summary>
    ''' Every FamilyInstance is read, not only framing, and UpdateOneFrameModel decides what each
    ''' one means. Returns the zenleLixX line numbers of frames that were not replaced.
    ''' </summary>
    Private Function UpdateFramesToRevitApplication(ByRef tot As Integer,
                             framesToMoveIds As SortedDictionary(Of Integer, Integer),
                             frameDisplacements As SortedDictionary(Of Integer, XYZ),
                             framesToReplaceIds As SortedDictionary(Of Integer, ElementId),
                             IDSet As List(Of Autodesk.Revit.DB.ElementId)) As SortedSet(Of Integer)
        Dim revitFrameIds As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(FamilyInstance),
                                                   DoRevitSelectedItemsOnly)
        Dim rvtdoc As Document = pApplication.ActiveUIDocument.Document

        Dim frameCount As Integer = 0
        UpdateFramesToRevitApplication = New SortedSet(Of Integer)
        ' A single Update-Frame entry is written for the whole pass, before the loop, whereas the
        ' wall and floor passes write one per element.
        XMLMainElementAdd("Update-Frame", "7", 0, Nothing, Nothing)

        For Each elementId As ElementId In revitFrameIds

            If GetFormCancelled() Then Return Nothing
            Dim element As Element = rvtdoc.GetElement(elementId)
            Dim famInstance As FamilyInstance = TryCast(element, FamilyInstance)
            If famInstance Is Nothing Then Continue For
            ' If reading the id throws, the instance is skipped before tot is touched, so it
            ' affects neither the progress text nor the result.
            Dim tmpId As Integer
            Try
                tmpId = element.Id.IntegerValue
            Catch ex As Exception
                Continue For
            End Try

            Try
                tot += 1
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items(1) = "Processing " & element.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If tot Mod 25 = 0 Then Windows.Forms.Application.DoEvents()


                'Update the Revit frames
                'Modify the Revit Frame to have the exact zenleLixX lines
                Dim move As Boolean = False
                Dim replace As Boolean = False
                Dim delete As Boolean = False
                Dim dlta As New XYZ(0, 0, 0)
                ' Same flag protocol as walls, but a moved or unchanged frame is not put into a
                ' map of kept ids; its lines go into the returned set instead.
                Dim zenleLixXLines As List(Of Integer) = UpdateOneFrameModel(famInstance, move, replace, delete, dlta)

                If delete Then
                    IDSet.Add(element.Id)
                ElseIf zenleLixXLines IsNot Nothing Then
                    ' Delete takes priority, then replace; move is considered only when neither
                    ' applies.
                    If replace Then
                        'update the Revit frame's zenleLixXLine with the Revit line id
                        For Each zenleLixXLine As Integer In zenleLixXLines
                            framesToReplaceIds(zenleLixXLine) = element.Id
                        Next
                    ElseIf move Then
                        'move the Revit Frame but don't replace it with a new Revit Frame
                        framesToMoveIds(element.Id.IntegerValue) = zenleLixXLines.First
                        ' Keyed by the frame's integer element id with only its first zenleLixX
                        ' line; e.g. lines {4, 9} record framesToMoveIds(id) = 4.
                        frameDisplacements(element.Id.IntegerValue) = dlta
                    End If

                End If


                ' This test does not look at delete, so the set collects the lines of moved,
                ' unchanged and deleted frames alike whenever the call returned a list and replace
                ' is False; the SortedSet drops repeated numbers.
                If Not replace And zenleLixXLines IsNot Nothing Then UpdateFramesToRevitApplication.UnionWith(zenleLixXLines)


                frameCount = frameCount + 1
                ' The frame total is rewritten only while frameCount is within NumberRevitLines.
                If frameCount <= AutoDeskModel.NumberRevitLines Then
                    sForm.lstActivity.Items(4) = "  Total Frames Updated...(" &
                                                 Trim(Str(frameCount)) & "/" &
                                                Trim(Str(AutoDeskModel.NumberRevitLines)) & ")"
                    sForm.lstActivity.Refresh()
                End If
            Catch ex As Exception
                AddWarning(ex.Message, element.Id.IntegerValue, "update frame")
            End Try
        Next

    End Function
    Friend Function UpdateLoadCasesToRevitApplication(ByRef tot As Integer,
                                                      ByVal update As Boolean) As SortedSet(Of Integer)
        UpdateLoadCasesToRevitApplication = New SortedSet(Of Integer)
        ' False is passed where the other passes pass DoRevitSelectedItemsOnly, so the collected
        ' set does not depend on that setting.
        Dim revitLoadCaseIds As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Autodesk.Revit.DB.Structure.LoadCase),
                                                                               False)
        Dim rvtdoc As Document = pApplication.ActiveUIDocument.Document
        XMLMainElementAdd("Update-Load-Case", "8", 0, Nothing, Nothing)

        Dim LoadCaseCount As Integer = 0
        For Each elementId As ElementId In revitLoadCaseIds
            If GetFormCancelled() Then Return Nothing
            Dim element As Element = rvtdoc.GetElement(elementId)
            Dim loadcase As Autodesk.Revit.DB.Structure.LoadCase = TryCast(element, Autodesk.Revit.DB.Structure.LoadCase)
            If loadcase Is Nothing Then Continue For
            Try
                tot += 1
                ' update only decides whether the Processing line is rewritten, on every element
                ' rather than every fifth; the load cases are changed either way.
                If update Then
                    sForm.lstActivity.Items(1) = "Processing " & element.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If tot Mod 25 = 0 Then Windows.Forms.Application.DoEvents()

                Dim index As Integer = 0
                Dim setAScalar As Boolean = False
                ' Load cases are matched by element name; a name missing from
                ' rvtLoadCaseNamesToIndices still advances tot but leaves the load case unchanged.
                If AutoDeskModel.rvtLoadCaseNamesToIndices.ContainsKey(element.Name) Then
                    index = AutoDeskModel.rvtLoadCaseNamesToIndices(element.Name)
                    ' Index 0 counts as no match and is skipped inside the Try, so it is neither
                    ' added to the result nor counted in LoadCaseCount.
                    If index = 0 Then Continue For
                    ' The category stored in the matching RevitLoadCases entry is wrapped in an
                    ' ElementId and written to LOAD_CASE_CATEGORY.
                    Dim tmpId As New ElementId(AutoDeskModel.RevitLoadCases(index).Category)
                    RevitDBUtils.SetIdParameter(element, BuiltInParameter.LOAD_CASE_CATEGORY, tmpId, setAScalar)

                    ' Two Revit load cases with the same name produce one entry in the set, but
                    ' both are counted in LoadCaseCount.
                    UpdateLoadCasesToRevitApplication.Add(index)
                    LoadCaseCount += 1
                    If sForm IsNot Nothing And LoadCaseCount <= AutoDeskModel.NumberRevitLoadCases Then
                        sForm.lstActivity.Items(10) = "  Total Load Cases Updated...(" &
                                                      Trim(Str(LoadCaseCount)) & "/" &
                                                      Trim(Str(AutoDeskModel.NumberRevitLoadCases)) & ")"
                        sForm.lstActivity.Refresh()
                    End If
                End If
            Catch ex As Exception
                AddWarning(ex.Message, element.Id.IntegerValue, "update load case")
            End Try
        Next
    End Function
End Module
