Imports Autodesk.Revit.DB

Partial Module modImport

    ''' <summary>
    ''' The update import's driver, run by FrmStatus once it is shown: updates the project's
    ''' elements from the model that was read, following the Import* choices of frmUpdate, deletes
    ''' what the model erased or replaced, moves what it moved, and adds what is new. Rows 1 to 14
    ''' of the status list are the ones the Update routines write; the additions take a row each
    ''' after them. A cancel ends it where it stands.
    ''' </summary>
    Public Sub UpDateDataToRevitApplication()
        Dim tot As Integer = 0
        ' The fifteen fixed rows added below take indices 0 to 14, so 15 is the first free row;
        ' each addition's row is grown onto the list from there by EnsureStatusRow.
        Dim currentListIndex As Integer = 15
        Dim totalNewMembers As Integer = 0
        Dim doc As Document = pApplication.ActiveUIDocument.Document

        ' The move dictionaries are keyed by the element id's integer value. MoveRevitFrames
        ' rebuilds the ElementId from the key and takes the line number from the value, and each
        ' displacement is looked up under the same key.
        Dim wallsToMoveIds As New SortedDictionary(Of Integer, Integer), wallDisplacements As New SortedDictionary(Of Integer, XYZ)
        Dim framesToMoveIds As New SortedDictionary(Of Integer, Integer), frameDisplacements As New SortedDictionary(Of Integer, XYZ)
        ' Replacement maps are filled by the Update routines. Their values are Revit element ids,
        ' and the same id can appear under several keys.
        Dim wallsToReplaceIds As New SortedDictionary(Of Integer, ElementId), floorsToReplaceIds As New SortedDictionary(Of Integer, ElementId)
        Dim openingsToReplaceIds As New SortedDictionary(Of Integer, ElementId), framesToReplaceIds As New SortedDictionary(Of Integer, ElementId)
        Dim areaLoadsToReplaceIds As New SortedDictionary(Of Integer, ElementId)
        Dim wallIds As New List(Of ElementId), wallOpeningIds As New List(Of ElementId), floorIds As New List(Of ElementId)
        Dim floorOpeningIds As New List(Of ElementId), frameIds As New List(Of ElementId)
        Dim pointLoadIds As New List(Of ElementId), lineLoadIds As New List(Of ElementId), areaLoadIds As New List(Of ElementId)

        ' Each of these starts empty, so an addition routine below gets an empty collection, not
        ' Nothing, when its category was not updated.
        Dim etabsWallsInRevit As New SortedDictionary(Of Integer, ElementId), etabsWallOpeningsInRevit As New SortedDictionary(Of Integer, ElementId)
        Dim etabsFloorsInRevit As New SortedDictionary(Of Integer, ElementId), etabsFloorOpeningsInRevit As New SortedDictionary(Of Integer, ElementId)
        Dim etabsFramesInRevit As New SortedSet(Of Integer), etabsLoadCasesInRevit As New SortedSet(Of Integer)
        Dim etabsLoadCombosInRevit As New SortedSet(Of Integer), etabsPointLoadsInRevit As New SortedSet(Of Integer)
        Dim etabsLineLoadsInRevit As New SortedSet(Of Integer), etabsAreaLoadsInRevit As New SortedSet(Of Integer)
        ' Load cases are processed whenever any of the four load options is on, not only for
        ' combos.
        Dim doLoads As Boolean = ImportPointLoads Or ImportLineLoads Or ImportAreaLoads Or ImportLoadCombos

        tmpNumberRevitOpenings = 0
        ' Row positions are fixed and are written to by index elsewhere: row 1 shows the
        ' "Processing" line, and row 5, "Total Frames Moved", is rewritten as "(moved/total)" by
        ' MoveRevitFrames.
        With sForm.lstActivity.Items
            .Clear()
            .Add("File name = " & doc.PathName)
            .Add("Title = " & doc.Title)
            .Add("  Total Levels...(" & Trim(Str(AutoDeskModel.NumberRevitLevels)) & ")")
            .Add("  Total Grids...(" & Trim(Str(AutoDeskModel.NumberRevitGrids)) & ")")
            .Add("  Total Frames Updated...(0/" & Trim(Str(AutoDeskModel.NumberRevitLines)) & ")")
            .Add("  Total Frames Moved...(0)")
            .Add("  Total Walls Updated...(0/" & Trim(Str(AutoDeskModel.NumberRevitWalls)) & ")")
            .Add("  Total Walls Moved...(0)")
            .Add("  Total Floors Updated...(0/" & Trim(Str(AutoDeskModel.NumberRevitFloors)) & ")")
            .Add("  Total Openings Updated...(0)")
            .Add("  Total Load Cases Updated...(0/" & Trim(Str(AutoDeskModel.NumberRevitLoadCases)) & ")")
            .Add("  Total Point Loads Updated...(0/" & Trim(Str(AutoDeskModel.NumberRevitPointLoads)) & ")")
            .Add("  Total Line Loads Updated...(0/" & Trim(Str(AutoDeskModel.NumberRevitLineLoads)) & ")")
            .Add("  Total Area Loads Updated...(0/" & Trim(Str(AutoDeskModel.NumberRevitAreaLoads)) & ")")
            .Add("  Total Load Combos Updated...(0/" & Trim(Str(AutoDeskModel.NumberRevitLoadCombos)) & ")")
        End With
        ' The refresh shows the initial counts before the first Update routine starts.
        sForm.lstActivity.Refresh()

        ' Each Update routine returns Nothing when the user cancels.
        If ImportWalls Then
            ' The Update routines run in this fixed order and share tot. A Nothing from any of
            ' them returns at once, so the deletions, moves and additions below are skipped.
            etabsWallsInRevit = UpdateWallsToRevitApplication(tot, wallsToMoveIds, wallDisplacements, wallsToReplaceIds, wallIds)
            If etabsWallsInRevit Is Nothing Then Return
        End If
        If ImportOpenings Then
            etabsWallOpeningsInRevit = UpdateWallOpeningsToRevitApplication(tot, wallOpeningIds)
            If etabsWallOpeningsInRevit Is Nothing Then Return
        End If
        If ImportFloors Then
            etabsFloorsInRevit = UpdateFloorsToRevitApplication(tot, floorsToReplaceIds, floorIds)
            If etabsFloorsInRevit Is Nothing Then Return
        End If
        If ImportOpenings Then
            etabsFloorOpeningsInRevit = UpdateFloorOpeningsToRevitApplication(tot, openingsToReplaceIds, floorOpeningIds)
            If etabsFloorOpeningsInRevit Is Nothing Then Return
        End If
        If ImportFrames Then
            etabsFramesInRevit = UpdateFramesToRevitApplication(tot, framesToMoveIds, frameDisplacements, framesToReplaceIds, frameIds)
            If etabsFramesInRevit Is Nothing Then Return
        End If
        If doLoads Then
            etabsLoadCasesInRevit = UpdateLoadCasesToRevitApplication(tot, True)
            If etabsLoadCasesInRevit Is Nothing Then Return
        End If
        If ImportLoadCombos Then
            etabsLoadCombosInRevit = UpdateLoadCombosToRevitApplication(tot, True)
            If etabsLoadCombosInRevit Is Nothing Then Return
        End If
        If ImportPointLoads Then
            etabsPointLoadsInRevit = UpdatePointLoadsToRevitApplication(tot, pointLoadIds)
            If etabsPointLoadsInRevit Is Nothing Then Return
        End If
        If ImportLineLoads Then
            etabsLineLoadsInRevit = UpdateLineLoadsToRevitApplication(tot, lineLoadIds)
            If etabsLineLoadsInRevit Is Nothing Then Return
        End If
        If ImportAreaLoads Then
            etabsAreaLoadsInRevit = UpdateAreaLoadsToRevitApplication(tot, areaLoadsToReplaceIds, areaLoadIds)
            If etabsAreaLoadsInRevit Is Nothing Then Return
        End If

        ' Erased elements, and the ones that new elements replace, go before anything is added.
        pointLoadIds.AddRange(AutoDeskModel.rvtPointLoadsToErase)
        ' Distinct keeps an id from being passed twice. For example, if two keys both map to
        ' element 500, only one copy of 500 goes to the delete list.
        wallIds.AddRange(wallsToReplaceIds.Values.Distinct())
        floorIds.AddRange(floorsToReplaceIds.Values.Distinct())
        floorOpeningIds.AddRange(openingsToReplaceIds.Values.Distinct())
        frameIds.AddRange(framesToReplaceIds.Values.Distinct())
        areaLoadIds.AddRange(areaLoadsToReplaceIds.Values.Distinct())
        ' Each category is deleted in its own call. A failure in one is logged as a warning and
        ' the remaining categories are still deleted.
        DeleteAndLogElements("Walls", wallIds)
        DeleteAndLogElements("Wall Openings", wallOpeningIds)
        DeleteAndLogElements("Floors", floorIds)
        DeleteAndLogElements("Floor Openings", floorOpeningIds)
        DeleteAndLogElements("Structural Members", frameIds)
        DeleteAndLogElements("Point Loads", pointLoadIds)
        DeleteAndLogElements("Line Loads", lineLoadIds)
        DeleteAndLogElements("Area Loads", areaLoadIds)

        ' Moves run after the deletions, over the elements that the Update routines flagged to
        ' move. The moved and unmoved collections are given fresh empty instances here.
        MoveRevitWalls(wallsToMoveIds, wallDisplacements, New SortedDictionary(Of Integer, Integer))
        MoveRevitFrames(framesToMoveIds, frameDisplacements, New List(Of ElementId), New SortedDictionary(Of Integer, Integer))

        ' New stories are added before any new element.
        If ImportGeometry Then AddNewStories()
        ' EnsureStatusRow is called again before every addition, so the row at currentListIndex
        ' exists whatever the previous routine left it at.
        If ImportGeometry And ImportWalls Then
            EnsureStatusRow(currentListIndex)
            ' Passing the replacement map lets the routine recreate the walls whose old elements
            ' were deleted above.
            AddNewWalls(currentListIndex, etabsWallsInRevit, wallsToReplaceIds, totalNewMembers)
        End If
        If ImportGeometry And ImportWalls And ImportOpenings Then
            EnsureStatusRow(currentListIndex)
            AddNewWallOpenings(currentListIndex, etabsWallsInRevit, etabsWallOpeningsInRevit)
        End If
        If ImportGeometry And ImportFloors Then
            EnsureStatusRow(currentListIndex)
            AddNewFloors(currentListIndex, etabsFloorsInRevit, floorsToReplaceIds, totalNewMembers)
        End If
        If ImportGeometry And ImportFloors And ImportOpenings Then
            EnsureStatusRow(currentListIndex)
            AddNewFloorOpenings(currentListIndex, etabsFloorsInRevit, etabsFloorOpeningsInRevit, openingsToReplaceIds)
        End If
        ' Load cases are added before combos and loads, and run without ImportGeometry, like the
        ' combos.
        If doLoads Then
            EnsureStatusRow(currentListIndex)
            AddNewLoadCases(currentListIndex, etabsLoadCasesInRevit)
        End If
        If ImportLoadCombos Then
            EnsureStatusRow(currentListIndex)
            AddNewLoadCombos(currentListIndex, etabsLoadCombosInRevit)
        End If
        If ImportGeometry And ImportPointLoads Then
            EnsureStatusRow(currentListIndex)
            AddNewPointLoads(currentListIndex, etabsPointLoadsInRevit)
        End If
        If ImportGeometry And ImportLineLoads Then
            EnsureStatusRow(currentListIndex)
            AddNewLineLoads(currentListIndex, etabsLineLoadsInRevit)
        End If
        If ImportGeometry And ImportAreaLoads Then
            EnsureStatusRow(currentListIndex)
            AddNewAreaLoads(currentListIndex, etabsAreaLoadsInRevit, areaLoadsToReplaceIds)
        End If
        ' New lines go through AdjustNewBraceReleases, as in the new-model path of ImportFromEXR.
        ' The meshed columns, beams and braces follow them.
        If ImportGeometry And ImportFrames Then
            EnsureStatusRow(currentListIndex)
            AdjustNewBraceReleases(AddNewLines(currentListIndex, etabsFramesInRevit, framesToReplaceIds))
            EnsureStatusRow(currentListIndex)
            AddNewColumnsForETABSMeshedColumns(currentListIndex, totalNewMembers)
            EnsureStatusRow(currentListIndex)
            AddNewBeamsBracesForETABSMeshedBeamsBraces(currentListIndex, totalNewMembers)
        End If
        If ImportGeometry And ImportWalls Then
            EnsureStatusRow(currentListIndex)
            AddNewWallsForETABSMeshedWalls(currentListIndex, totalNewMembers)
        End If
        If ImportGeometry And ImportFloors Then
            EnsureStatusRow(currentListIndex)
            AddNewFloorsForETABSMeshedFloors(currentListIndex, totalNewMembers)
        End If
        ' Cancellation is checked only once, after all additions. A cancel leaves the final "Done"
        ' row unwritten.
        If GetFormCancelled() Then Return

        ' The closing message goes to the first row after the last addition's row.
        EnsureStatusRow(currentListIndex)
        sForm.lstActivity.Items(currentListIndex) = "Done...Press 'OK' to continue."
        sForm.lstActivity.Refresh()
    End Sub

    ''' <summary>The status list gets the row that the next addition writes its count into.</summary>
    Private Sub EnsureStatusRow(ByVal index As Integer)
        ' The list is only ever grown. For example, with 15 items and index 15, one blank row is
        ' appended so that Items(15) exists; rows already present are left as they are.
        While sForm.lstActivity.Items.Count <= index
            sForm.lstActivity.Items.Add("")
        End While
    End Sub

    Private Sub DeleteAndLogElements(ByVal nature As String, ByVal ids As List(Of ElementId))
        ' An empty list makes no Delete call and writes nothing to the log.
        If ids.Count = 0 Then Return
        Try
            ' All ids of one category are deleted in a single call. They are logged only when that
            ' call returns without an exception.
            pApplication.ActiveUIDocument.Document.Delete(ids)
            LogDeletedElements(nature, ids)
        Catch ex As Exception
            ' The warning carries element id 0 and an action such as "delete floor openings",
            ' built from the lowercased category name.
            AddWarning(ex.Message, 0, "delete " & LCase(nature))
        End Try
    End Sub

End Module
