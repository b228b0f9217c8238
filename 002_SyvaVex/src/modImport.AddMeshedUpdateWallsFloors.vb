' Rebuilds and updates Revit walls, floors, wall openings and framing from the imported model held
' in AutoDeskModel. The three AddNew routines walk the imported walls, floors or lines and look up
' the meshed pieces that replace each original. They create one Revit element per piece and flag
' every piece index so it is never built twice, sharing ByRef progress counters with the caller
' and rewriting one activity-list row. UpdateOneRevitWall, UpdateOneRevitFloor and
' UpdateOneRevitWallOpening each inspect one existing Revit element, report through ByRef flags
' whether it must be moved, replaced or erased, and return the imported indexes it maps to.
' MoveRevitWalls applies queued wall moves through MoveRevitWall, and wasAreaMoved compares
' analytical points against imported coordinates.
#Region "Imports"
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.Exceptions
Imports Autodesk.Revit.ApplicationServices

#End Region 'Imports

Partial Module modImport
#Region "Declarations"

#End Region 'Declarations

#Region "Member Functions"

    ''' <summary>
    ''' Creates one Revit wall per meshed piece that replaces an imported wall, and only when
    ''' WallDeleteAndCreatedETABMeshedOnes is set. currentListIndex selects the activity-list row to
    ''' overwrite. totalNewMembers is a running total shared with the other AddNew routines and
    ''' grows by one for each wall actually created.
    ''' </summary>
    Private Sub AddNewWallsForETABSMeshedWalls(ByRef currentListIndex As Integer, ByRef totalNewMembers As Integer)

        Dim i As Integer
        Dim replacementRevitIds() As Integer
        Dim ii As Integer

        ' Returning here also skips the XML element, so nothing is recorded when replacement is
        ' turned off.
        If (Not WallDeleteAndCreatedETABMeshedOnes) Then Return

        ' One flag per imported wall, indexed 1 to NumberRevitWalls with slot 0 unused. A wall is
        ' flagged once handled, either as an original or as a piece, so a piece that the outer
        ' loop reaches later is not looked up again.
        Dim etabsMadeSomeNewWalls(AutoDeskModel.NumberRevitWalls) As Boolean

        ' The displayed wall count starts from the running total passed in, not from zero, and
        ' rises with each wall created.
        Dim walls As Integer = totalNewMembers

        XMLMainElementAdd("Add-New-Wall", "15", 0, Nothing, Nothing)

        For i = 1 To AutoDeskModel.NumberRevitWalls
            ' Cancelling stops the loop at once; walls already created stay in the model.
            If GetFormCancelled() Then Return
            If (Not etabsMadeSomeNewWalls(i)) Then
                Try
                    ' Starts from a one-slot array, so an original with no positive ID, or with no
                    ' pieces, fails the Count > 2 test and creates nothing.
                    ReDim replacementRevitIds(0)
                    If AutoDeskModel.RevitWalls(i).ID > 0 Then
                        replacementRevitIds = FindMeshedWalls(AutoDeskModel.RevitWalls(i).GUIDS.RevitGUID)
                    End If
                    ' Slot 0 is never used as a piece, so at least three slots are required. For
                    ' example, a result of length 4 creates walls for the indexes held in slots 1,
                    ' 2 and 3.
                    If replacementRevitIds.Count > 2 Then
                        For ii = 1 To replacementRevitIds.Count - 1
                            ' The piece is flagged before the add, so a failing add still keeps it
                            ' from being tried again when the outer loop reaches its index.
                            etabsMadeSomeNewWalls(replacementRevitIds(ii)) = True
                            Dim objId As ElementId = AddOneZENLELIXWall(AutoDeskModel.RevitWalls(replacementRevitIds(ii)), Nothing, replacementRevitIds(ii))
                            ' An invalid id means the add produced no element; only real elements
                            ' are counted and logged.
                            If objId <> ElementId.InvalidElementId Then
                                walls += 1
                                totalNewMembers += 1
                                LogChange("Added Wall", objId, "")
                            End If
                        Next ii
                    End If
                    ' The original is flagged even when it had no pieces, which marks it as
                    ' handled.
                    etabsMadeSomeNewWalls(i) = True
                    sForm.lstActivity.Items(currentListIndex) = _
                            "  Total Walls Added...(" & Trim(Str(walls)) & _
                            "/" & Trim(Str(totalNewMembers)) & ")"
                    sForm.lstActivity.Refresh()
                    ' Pumps pending window messages whenever the count is a multiple of 25, so the
                    ' form can repaint during long runs.
                    If walls Mod 25 = 0 Then System.Windows.Forms.Application.DoEvents()
                Catch ex As Exception
                    ' A failure on one wall becomes a warning, and the loop moves on to the next
                    ' wall.
                    AddWarning(ex.Message, 0, "add new walls to replace meshed walls")
                End Try
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Same pattern as the wall routine, applied to floors. Here the XML element is written before
    ''' the flag array is sized, and AddOneZENLELIXFloor takes the piece index as its second
    ''' argument.
    ''' </summary>
    Private Sub AddNewFloorsForETABSMeshedFloors(ByRef currentListIndex As Integer, ByRef totalNewMembers As Integer)

        Dim i As Integer
        Dim replacementRevitIds() As Integer
        Dim ii As Integer

        If (Not FloorDeleteAndCreatedETABMeshedOnes) Then Return

        XMLMainElementAdd("Add-New-Floor", "14", 0, Nothing, Nothing)

        ' Indexed 1 to NumberRevitFloors; it keeps pieces from being built twice when the loop
        ' reaches their own index.
        Dim etabsMadeSomeNewFloors(AutoDeskModel.NumberRevitFloors) As Boolean

        Dim floors As Integer = totalNewMembers
        For i = 1 To AutoDeskModel.NumberRevitFloors
            If GetFormCancelled() Then Return
            If etabsMadeSomeNewFloors(i) = False Then
                Try
                    ReDim replacementRevitIds(0)
                    If AutoDeskModel.RevitFloors(i).ID > 0 Then
                        replacementRevitIds = FindMeshedFloors(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID)
                    End If
                    ' At least two pieces, in slots 1 and up, are needed; slot 0 is skipped.
                    If replacementRevitIds.Count > 2 Then
                        For ii = 1 To replacementRevitIds.Count - 1
                            ' Flagged before the add, so a piece whose add throws or fails is
                            ' still not retried.
                            etabsMadeSomeNewFloors(replacementRevitIds(ii)) = True
                            Dim objId As ElementId = AddOneZENLELIXFloor(AutoDeskModel.RevitFloors(replacementRevitIds(ii)), replacementRevitIds(ii), Nothing)

                            If objId <> ElementId.InvalidElementId Then
                                floors += 1
                                totalNewMembers += 1
                                LogChange("Added Floor", objId, "")
                            End If
                        Next ii
                    End If

                    ' Marks the original as handled whether or not it produced pieces.
                    etabsMadeSomeNewFloors(i) = True
                    sForm.lstActivity.Items(currentListIndex) = _
                            "  Total Floors Added...(" & Trim(Str(floors)) & _
                            "/" & Trim(Str(totalNewMembers)) & ")"
                    sForm.lstActivity.Refresh()
                    ' Periodic message pump keeps the form responsive; it fires whenever the floor
                    ' count is a multiple of 25.
                    If floors Mod 25 = 0 Then System.Windows.Forms.Application.DoEvents()
                Catch ex As Exception
                    ' A failure on one floor is logged as a warning, and the remaining floors are
                    ' still processed.
                    AddWarning(ex.Message, 0, " add new floors to replace meshed floors")
                End Try
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Only lines whose LineType is 2 or 3 are replaced. LogChange labels type 2 as a beam and type
    ''' 3 as a brace.
    ''' </summary>
    Private Sub AddNewBeamsBracesForETABSMeshedBeamsBraces(ByRef currentListIndex As Integer, ByRef totalNewMembers As Integer)

        Dim i As Integer
        Dim replacementRevitIds() As Integer
        Dim lineType As Integer
        Dim ii As Integer
        Dim oneEtabsObjectIdsList As List(Of Integer)  ' All the zenlelix ids of the ETABS member
        Dim revitAddedFrame As ElementId ' A revit frame added by program ( not used as an id ).

        ' Frames ( line members go from line1 to line2 all the elements in that range )
        ' Points ( point member just step that index )

        If (Not BeamBraceDeleteAndCreatedETABMeshedOnes) Then Return

        ' Create a frame Add-N<XXxx> element in the XML file
        XMLMainElementAdd("Add-New-Frame", "13", 0, Nothing, Nothing)
        ' Reset to False at the start of every frame pass.
        StructuralColumnWarning = False

        ' Flags cover every imported line, including types that are skipped, so any piece index
        ' can be marked.
        Dim etabsMadeSomeNewFrames(AutoDeskModel.NumberRevitLines) As Boolean
        Dim frames As Integer = totalNewMembers
        For i = 1 To AutoDeskModel.NumberRevitLines
            If GetFormCancelled() Then Return
            Try
                lineType = AutoDeskModel.RevitLines(i).LineType
                ' Lines of other types are neither replaced nor flagged.
                If lineType = 2 Or lineType = 3 Then
                    If Not etabsMadeSomeNewFrames(i) Then ' If we have added some new elements for this position, do not do it again
                        ReDim replacementRevitIds(0)
                        ' Lines are matched by their GUID string. A null or empty GUID leaves the
                        ' one-slot array, and no frame is created.
                        If Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(i).GUIDS.RevitGUID) Then
                            replacementRevitIds = FindMeshedLines(AutoDeskModel.RevitLines(i).GUIDS.RevitGUID)
                        End If
                        ' The minimum array size must be 3 in order to create new beam or brace elements
                        If replacementRevitIds.Count > 2 Then
                            ' Slot 0 is skipped, as for walls and floors.
                            For ii = 1 To replacementRevitIds.Count - 1
                                etabsMadeSomeNewFrames(replacementRevitIds(ii)) = True
                                ' Add the frame to the model
                                oneEtabsObjectIdsList = New List(Of Integer)
                                ' Each piece is passed as its own one-element list, so the result
                                ' is one Revit frame per piece rather than one frame spanning
                                ' several pieces.
                                oneEtabsObjectIdsList.Add(replacementRevitIds(ii))
                                revitAddedFrame = AddOneZENLELIXFrameObject(oneEtabsObjectIdsList, 0, 0)
                                ' Only a valid returned id counts toward the totals and gets
                                ' logged.
                                If revitAddedFrame <> ElementId.InvalidElementId Then
                                    frames += 1
                                    totalNewMembers += 1
                                    LogChange(If(lineType = 2, "Added Beam", "Added Brace"), revitAddedFrame, "")
                                End If
                            Next ii
                        End If
                        ' The original line is flagged after its pieces are handled.
                        etabsMadeSomeNewFrames(i) = True
                        sForm.lstActivity.Items(currentListIndex) = _
                                "  Total Frames Added...(" & Trim(Str(frames)) & _
                                "/" & Trim(Str(totalNewMembers)) & ")"
                        sForm.lstActivity.Refresh()
                        ' Same every-25 message pump as for walls and floors.
                        If frames Mod 25 = 0 Then System.Windows.Forms.Application.DoEvents()
                    End If
                End If
            Catch ex As Exception
                ' A failing line becomes a warning without stopping the pass.
                AddWarning(ex.Message, 0, " add new framing to replace meshed line objects")
            End Try
        Next i

    End Sub

    ''' <summary>
    ''' Decides what to do with one existing Revit wall. Results come back through moveIt,
    ''' replaceIt, eraseIt and displacement, which are only ever set here, never cleared, so the
    ''' caller must reset them. The return value is the list of imported wall indexes, or Nothing
    ''' when the wall is erased, unmatched or raises an error.
    ''' </summary>
    Private Function UpdateOneRevitWall(ByVal w As Wall, ByRef moveIt As Boolean, ByRef replaceIt As Boolean, ByRef eraseIt As Boolean, ByRef displacement As XYZ) As List(Of Integer)

        Try

            Dim rvtWallName As String = "" ' saved in the wall metal element
            ' The "ETABS GUID" parameter is one of three keys, with the element id and unique id,
            ' used to match the wall to an imported wall.
            GetStringParameter(w, "ETABS GUID", rvtWallName)

            Dim wallIsMeshed As Boolean = False

            ' An index of 0 means no match. wallIsMeshed is filled in ByRef by the lookup.
            Dim zenlelixWallIndex As Integer = AutoDeskModel.GetRevitWallIndex(w.Id.IntegerValue, w.UniqueId, rvtWallName, wallIsMeshed)

            ' If the wall has not been erased, then
            Dim replacementIndexes As List(Of Integer) = Nothing
            ' A meshed wall returns its pieces at once for replacement only when geometry is
            ' imported and replacement is on. Otherwise it goes on to the design update.
            If wallIsMeshed Then
                replacementIndexes = AutoDeskModel.FindMeshedWalls(w.Id.IntegerValue, w.UniqueId, rvtWallName)
                If ImportGeometry And WallDeleteAndCreatedETABMeshedOnes Then
                    replaceIt = True
                    Return replacementIndexes
                End If
            Else
                ' Erasure is tested only for unmeshed walls, and only when geometry is imported.
                If ImportGeometry AndAlso AutoDeskModel.wasWallErased(zenlelixWallIndex, w.Id.IntegerValue, w.UniqueId, rvtWallName) Then
                    eraseIt = True  ' code above handles erasure
                    Return Nothing
                End If
            End If

            ' This test comes after the meshed branch, so a meshed wall that is not replaced still
            ' returns Nothing when its own index is 0.
            If CBool(zenlelixWallIndex = 0) Then
                Return Nothing
            End If

            If CBool(replacementIndexes Is Nothing) Then
                ' An unmeshed wall maps to a single imported index.
                replacementIndexes = New List(Of Integer) From {zenlelixWallIndex}
            End If

            ' Location is checked only for unmeshed walls; meshed walls are never moved here.
            If CBool(ImportGeometry) And CBool(Not wallIsMeshed) Then
                Try
                    If AutoDeskModel.RevitWalls(zenlelixWallIndex).isRectangularWall Then
                        Dim startPoint As XYZ = AutoDeskModel.RevitWalls(zenlelixWallIndex).rectangularWallStartPoint
                        Dim endPoint As XYZ = AutoDeskModel.RevitWalls(zenlelixWallIndex).rectangularWallEndPoint
                        Dim location As Location = w.Location
                        If TypeOf location Is LocationCurve Then
                            Dim curve As LocationCurve = CType(location, LocationCurve)
                            Dim isOrientationFlipped As Boolean
                            ' SameCurveLocation compares the wall's location curve with the stored
                            ' endpoints and fills displacement. A mismatch sets moveIt, and
                            ' MoveRevitWall can later rebuild the curve from the same endpoints.
                            If Not SameCurveLocation(curve.Curve, _
                                                     startPoint, _
                                                     endPoint, _
                                                     0, _
                                                     isOrientationFlipped, _
                                                     displacement) Then
                                moveIt = True
                            End If
                        End If
                    ElseIf AutoDeskModel.RevitWalls(zenlelixWallIndex).isArcWall Then
                        Dim arcNo As Integer = AutoDeskModel.RevitWalls(zenlelixWallIndex).lowestArcNo
                        Dim location As Location = w.Location
                        If TypeOf location Is LocationCurve Then
                            Dim curve As LocationCurve = CType(location, LocationCurve)

                            ' Arc walls are compared against the arc numbered lowestArcNo.
                            If Not SameArcLocation(curve.Curve, arcNo, displacement) Then
                                moveIt = True
                            End If
                        End If
                    Else
                        ' A vertical wall that is neither rectangular nor arc cannot be fixed by
                        ' editing its curve. Its analytical points are compared instead, and any
                        ' difference leads to replacement.
                        If AutoDeskModel.RevitWalls(zenlelixWallIndex).isVerticalWall Then
                            Try
                                Dim analyticalModel = w.GetAnalyticalModel

                                If analyticalModel Is Nothing Then
                                    ' A missing model only warns. wasAreaMoved then returns False,
                                    ' so the wall is kept.
                                    AddWarning("Analytical model not available", w.Id.IntegerValue, "Update Revit Wall location")
                                End If

                                With AutoDeskModel.RevitWalls(zenlelixWallIndex)
                                    ' Walls pass Nothing for the area argument, while floors pass
                                    ' FirstArea.
                                    If wasAreaMoved(analyticalModel, .NumberPoints, Nothing, .X, .y, .z) Then
                                        replaceIt = True
                                        Return replacementIndexes
                                    End If
                                End With

                            Catch ex As Exception
                                AddWarning("Analytical model not available", w.Id.IntegerValue, "Update Revit Wall location")
                            End Try
                        Else
                            ' A slanted wall keeps its current location, and a warning says so.
                            AddWarning("", w.Id.IntegerValue, "Location of slanted wall not updated")
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception in the location check is reported as a warning and the wall is
                    ' kept.
                    AddWarning(ex.Message, w.Id.IntegerValue, "Update Revit Wall location")
                End Try
            End If

            ' Design data is applied to walls that reach this point, whether or not geometry was
            ' checked.
            If CBool(ImportDesigns) Then

                If Not wallIsMeshed Then
                    UpdateWallThicknessAndSection(zenlelixWallIndex, w, AutoDeskModel.RevitWalls(zenlelixWallIndex), True)
                Else
                    ' A meshed wall may appear in several mapping entries. Each entry with this
                    ' Revit id applies its selected imported index, so one wall can be updated
                    ' more than once.
                    For i As Integer = 1 To NumberMappedWalls
                        If CBool(MappedWalls(i).RevitID <> w.Id.IntegerValue) Then
                            Continue For
                        End If
                        Dim etabsIndex As Integer = MappedWalls(i).ETABSObjectIndex(MappedWalls(i).ETABSSelectedindex)
                        UpdateWallThicknessAndSection(etabsIndex, w, AutoDeskModel.RevitWalls(etabsIndex), True)
                    Next i
                End If

            End If

            Return replacementIndexes

        Catch ex As Exception

            ' Any failure gives a warning and Nothing; flags set before the failure keep their
            ' values.
            AddWarning(ex.Message, w.Id.IntegerValue, "update wall")
            Return Nothing

        End Try

    End Function
    '
    ' update location of etabs wall (bottom left hand corner )
    '
    Public Sub MoveRevitWalls(ByVal wallsToMoveIds As SortedDictionary(Of Integer, Integer), ByVal WallDisplacements As SortedDictionary(Of Integer, XYZ), ByVal wallsWontMove As SortedDictionary(Of Integer, Integer))

        ' Keys are Revit element id integers and values are imported wall numbers. A Nothing or
        ' empty dictionary does nothing.
        If CBool(wallsToMoveIds Is Nothing) OrElse CBool(wallsToMoveIds.Count = 0) Then Return

        Dim loopCount As Integer = 0
        Dim ntotal As Integer = wallsToMoveIds.Count()

        For Each wallKi As KeyValuePair(Of Integer, Integer) In wallsToMoveIds

            Dim xtKey As Integer = wallKi.Key   ' element id
            Dim elementId As ElementId = New ElementId(xtKey)
            Dim xtValue As Integer = wallKi.Value ' wall # in ETABS model

            ' Walls that fail to move are copied into wallsWontMove with the same key and value,
            ' so the caller gets them back.
            If Not MoveRevitWall(elementId, xtValue) Then
                wallsWontMove(xtKey) = xtValue
            Else
                ' Defaults to a zero vector when no displacement was recorded for this wall.
                Dim displacement As XYZ = New XYZ
                If WallDisplacements.ContainsKey(xtKey) Then
                    displacement = WallDisplacements(xtKey)
                End If
                LogMove("Wall", elementId, displacement)
                loopCount += 1
                If sForm IsNot Nothing Then
                    If loopCount <= ntotal Then
                        ' Overwrites activity row 7. The denominator is the larger of the moves
                        ' done and the imported wall count.
                        sForm.lstActivity.Items(7) = "  Total Walls Moved...(" & Trim(Str(loopCount)) & "/" & Trim(Str((Math.Max(loopCount, AutoDeskModel.NumberRevitWalls)))) & ")"
                    End If
                    sForm.lstActivity.Refresh()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True when the wall is treated as moved. It returns False when the element is not a
    ''' wall, wallNo is not positive, the pin cannot be cleared or an exception occurs. Setting
    ''' Pinned and the location curve modifies the document, which Revit allows only inside an open
    ''' transaction.
    ''' </summary>
    Public Function MoveRevitWall(ByVal elementId As ElementId, ByVal wallNo As Integer) As Boolean

        Try
            Dim rvtElem As Element = pApplication.ActiveUIDocument.Document.GetElement(elementId)
            ' Pinned elements cannot be relocated, so unpinning is attempted first. The second
            ' check catches the case where the unpin did not take effect.
            If rvtElem.Pinned Then
                rvtElem.Pinned = False
            End If
            If rvtElem.Pinned Then
                Return False
            End If
            ' move this wall
            ' could be a rectangular or an arc wall
            Dim wall As Wall = TryCast(rvtElem, Wall)
            If wall Is Nothing OrElse wallNo <= 0 Then
                Return False
            End If
            ' A rectangular wall's curve is replaced by a straight line between the stored start
            ' and end points.
            If AutoDeskModel.RevitWalls(wallNo).isRectangularWall Then
                Dim startPoint As XYZ = AutoDeskModel.RevitWalls(wallNo).rectangularWallStartPoint
                Dim endPoint As XYZ = AutoDeskModel.RevitWalls(wallNo).rectangularWallEndPoint

                Dim location As Location = wall.Location
                If TypeOf location Is LocationCurve Then
                    Dim Curve As LocationCurve = CType(location, LocationCurve)
                    Dim line As Line
                    line = Line.CreateBound(startPoint, endPoint)
                    Curve.Curve = line
                End If

            ElseIf AutoDeskModel.RevitWalls(wallNo).isArcWall Then
                Dim arcNo As Integer = AutoDeskModel.RevitWalls(wallNo).lowestArcNo
                Dim location As Location = wall.Location

                If TypeOf location Is LocationCurve Then
                    Dim Curve As LocationCurve = CType(location, LocationCurve)
                    Dim arc As Arc
                    ' An arc wall's base arc is rebuilt from the wall record and the shared arc
                    ' table.
                    arc = modImportNew.CreateWallBaseArc(AutoDeskModel.RevitWalls(wallNo), AutoDeskModel.RevitArcs)
                    Curve.Curve = arc
                End If
            End If
            ' A wall that is neither rectangular nor arc, or whose location is not a curve, is
            ' also reported as moved, with no change made.
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Checks one wall opening against the imported walls. It returns the matched index, or 0 when
    ''' the opening is erased, unmatched or raises an error, and it sets eraseIt for erased
    ''' openings.
    ''' </summary>
    Private Function UpdateOneRevitWallOpening(ByVal op As Opening, ByRef eraseIt As Boolean) As Integer

        Try

            Dim revitID As Integer = op.Id.IntegerValue

            Dim openingETABSGuid As String = RetrieveOpeningETABSGuid(op)

            Dim openingIndex As Integer = AutoDeskModel.GetRevitWallOpeningIndex(revitID, op.UniqueId, openingETABSGuid)

            ' If the wall has not been erased
            If AutoDeskModel.wasWallErased(openingIndex, revitID, op.UniqueId, openingETABSGuid) Then
                eraseIt = True  ' code above handles erasure
                Return 0
            End If

            If CBool(openingIndex = 0) Then
                Return 0
            End If

            ' The endpoints are read from RevitWalls at the opening's index.
            Dim startPoint As XYZ = AutoDeskModel.RevitWalls(openingIndex).rectangularWallStartPoint
            Dim endPoint As XYZ = AutoDeskModel.RevitWalls(openingIndex).rectangularWallEndPoint

            Dim location As Location = op.Location
            If TypeOf location Is LocationCurve Then
                Dim Curve As LocationCurve = CType(location, LocationCurve)
                Dim isOrientationFlipped As Boolean
                Dim displacement As XYZ = New XYZ(0, 0, 0) ' don't want display of move
                If Not SameCurveLocation(Curve.Curve, _
                                         startPoint, _
                                         endPoint, _
                                         0, _
                                         isOrientationFlipped, _
                                         displacement) Then
                    ' Uses the same unpin-then-recheck step as MoveRevitWall. An opening that
                    ' stays pinned is left in place with a warning.
                    If op.Pinned Then
                        op.Pinned = False
                    End If
                    If Not op.Pinned Then
                        Dim line As Line
                        line = Line.CreateBound(startPoint, endPoint)
                        Curve.Curve = line
                    Else
                        AddWarning("its being pinned", op.Id.IntegerValue, "move wall opening")
                    End If
                End If
            End If

            Return openingIndex

        Catch ex As Exception
            AddWarning(ex.Message, op.Id.IntegerValue, " move wall opening")
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Reads the ETABSGuid string field from the opening's extensible-storage entity, using the
    ''' schema from GetCydeRen2013GuidSchema(False). It returns an empty string when the schema is
    ''' missing or when any step throws.
    ''' </summary>
    Public Function RetrieveOpeningETABSGuid(ByVal op As Opening) As String
        Try

            Dim rvtOpeningName As String = ""
            ' saved in the metal guid element
            Dim schema As Schema = GetCydeRen2013GuidSchema(False)
            Dim meshedOpeningESEnt As Entity = If(schema Is Nothing, Nothing, op.GetEntity(schema))
            If meshedOpeningESEnt IsNot Nothing Then
                rvtOpeningName = meshedOpeningESEnt.Get(Of String)(schema.GetField("ETABSGuid"))
            End If
            Return rvtOpeningName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Floor counterpart of UpdateOneRevitWall with the same flags and return rules. Floors are
    ''' never moved in place, so there is no moveIt.
    ''' </summary>
    Private Function UpdateOneRevitFloor(ByVal f As Floor, ByRef replaceIt As Boolean, ByRef eraseIt As Boolean) As List(Of Integer)
        Try

            Dim rvtFloorName As String = ""
            GetStringParameter(f, "ETABS GUID", rvtFloorName)

            Dim floorIsMeshed As Boolean = False

            Dim zenlelixFloorIndex As Integer = AutoDeskModel.GetRevitFloorIndex(f.Id.IntegerValue, f.UniqueId, rvtFloorName, floorIsMeshed)

            ' If the floor has not been erased, then
            Dim replacementIndexes As List(Of Integer) = Nothing
            If floorIsMeshed Then
                replacementIndexes = AutoDeskModel.FindMeshedFloors(f.Id.IntegerValue, f.UniqueId, rvtFloorName)
                ' A meshed floor is handed back for replacement only when geometry is imported and
                ' floor replacement is on.
                If ImportGeometry And FloorDeleteAndCreatedETABMeshedOnes Then
                    replaceIt = True
                    Return replacementIndexes
                End If
            Else
                ' Erasure applies only to unmeshed floors and only during a geometry import.
                If ImportGeometry AndAlso AutoDeskModel.wasFloorErased(zenlelixFloorIndex, f.Id.IntegerValue, f.UniqueId, rvtFloorName) Then
                    eraseIt = True  ' code above handles erasure
                    Return Nothing
                End If
            End If

            ' As for walls, a meshed floor that is not replaced still needs a non-zero index of
            ' its own to continue.
            If CBool(zenlelixFloorIndex = 0) Then
                Return Nothing
            End If

            If replacementIndexes Is Nothing Then
                replacementIndexes = New List(Of Integer) From {zenlelixFloorIndex}
            End If

            ' Unlike walls, this check is not limited to unmeshed floors. Any difference in
            ' analytical points means replacement rather than a move.
            If CBool(ImportGeometry) Then
                Try
                    Dim analyticalModel = f.GetAnalyticalModel

                    If analyticalModel Is Nothing Then
                        AddWarning("Analytical model not available", f.Id.IntegerValue, "Update Revit Floor location")
                    End If


                    With AutoDeskModel.RevitFloors(zenlelixFloorIndex)
                        ' The floor's FirstArea is passed through to wasAreaMoved.
                        If wasAreaMoved(analyticalModel, .NumberPoints, .FirstArea, .X, .y, .z) Then
                            replaceIt = True
                            Return replacementIndexes
                        End If

                    End With
                Catch ex As Exception
                    ' An exception in the check gives a warning, and the floor is kept.
                    AddWarning("Analytical model not available", f.Id.IntegerValue, "Update Revit Floor location")
                End Try
            End If

            If CBool(ImportDesigns) Then

                If Not floorIsMeshed Then
                    UpdateFloorDirectionThicknessAndSection(zenlelixFloorIndex, f, AutoDeskModel.RevitFloors(zenlelixFloorIndex), True)
                Else
                    ' Each mapping entry for this Revit floor applies its own selected imported
                    ' index.
                    For i As Integer = 1 To NumberMappedFloors
                        If CBool(MappedFloors(i).RevitID <> f.Id.IntegerValue) Then
                            Continue For
                        End If
                        Dim etabsIndex As Integer = MappedFloors(i).ETABSObjectIndex(MappedFloors(i).ETABSSelectedindex)
                        UpdateFloorDirectionThicknessAndSection(etabsIndex, f, AutoDeskModel.RevitFloors(etabsIndex), True)
                    Next i
                End If

            End If

            Return replacementIndexes

        Catch ex As Exception

            ' Any failure gives a warning and returns Nothing.
            AddWarning(ex.Message, f.Id.IntegerValue, "update floor")
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Compares the analytical model's characteristic points with those built from the imported
    ''' coordinates, the area and the shared arc table. As sets they ignore order, so the same four
    ''' corners listed from a different starting corner compare equal and give False. A Nothing
    ''' model or any exception also gives False, so the element is treated as unmoved.
    ''' </summary>
    Private Function wasAreaMoved(ByVal am As Autodesk.Revit.DB.Structure.AnalyticalModel, ByVal numPnts As Integer, ByVal area As modVer3.rvtPlaneArea, ByVal x() As Double, ByVal y() As Double, ByVal z() As Double) As Boolean
        Try
            If CBool(am Is Nothing) Then
                Return False
            End If
            Dim pntsModel As SortedSet(Of XYZ) = GetAnalyticalModelCharacteristicXYZs(am)
            Dim pntsETABS As SortedSet(Of XYZ) = rvtAreaCharacteristicDBXYZs(numPnts, area, x, y, z, AutoDeskModel.RevitArcs)
            Return CBool(Not pntsModel.SetEquals(pntsETABS))
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region 'Member Functions

End Module
