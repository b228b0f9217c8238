' Checks Revit floor openings and structural frame elements against the imported line and area
' records in AutoDeskModel, then tells the caller through ByRef flags whether each element should
' be replaced, erased or moved. It also pushes section, material, releases, offsets, rotation and
' cardinal point data onto matched frames. Geometry is compared as sets of characteristic points
' built with a 0.01 tolerance comparer, so two shapes match when their vertex and arc-centre sets
' are equal. Frames flagged for moving are later passed to MoveRevitFrames, which sends each one
' either to a column location update or to UpdateOneFrameLocation, which swaps the LocationCurve.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Structure

Partial Module modImport

#Region "Update Floor Openings"

    ''' <summary>
    ''' Returns the start point of every curve in the first connected area, plus the centre of every
    ''' arc in it. When ConnectAreaCurves yields no area, the result is an empty set rather than
    ''' Nothing.
    ''' </summary>
    Private Function GetAnalyticalModelCharacteristicXYZs(aModel As AnalyticalModel) As SortedSet(Of XYZ)
        Dim aCurves As IList(Of Curve) =
            aModel.GetCurves(AnalyticalCurveType.ActiveCurves)
        Dim allAreas As List(Of List(Of CurveAndStartPoint)) = ConnectAreaCurves(aCurves)
        ' The comparer treats points closer than 0.01 as equal, so a vertex shared by two curves
        ' ends up in the set only once.
        Dim charPoints As New SortedSet(Of XYZ)(New CydeRenGeom.DBXYZCompare(0.01))
        If (allAreas Is Nothing OrElse allAreas.Count = 0) Then Return charPoints
        'assume the first closed area is the boundary
        Dim anArea As List(Of CurveAndStartPoint) = allAreas(0)

        For Each cSP As CurveAndStartPoint In anArea
            ' Only start points are taken, because in a closed loop each curve's end point is the
            ' next curve's start point.
            charPoints.Add(cSP.mStartPoint)
            If (TypeOf cSP.mCurve Is Arc) Then
                Dim anArc As Arc = TryCast(cSP.mCurve, Arc)
                charPoints.Add(anArc.Center)
            End If
        Next
        Return charPoints
    End Function

    ''' <summary>
    ''' Returns the imported floor indices that host the opening, or Nothing when there is no match,
    ''' no boundary, or an exception. replaceIt becomes True when any matched floor's point set
    ''' differs from the opening's. replaceIt is only assigned after the boundary checks, so an
    ''' early return leaves it as the caller passed it. eraseIt is not assigned here.
    ''' </summary>
    Private Function UpdateOneRevitFloorOpening(op As Opening, ByRef replaceIt As Boolean, ByRef eraseIt As Boolean) As List(Of Integer)
        Dim revitFloorIndices As List(Of Integer) = Nothing
        Try
            Dim openingETABSGuid As String = RetrieveOpeningETABSGuid(op)
            revitFloorIndices = AutoDeskModel.GetRevitFloorOpeningIndices(op.Id.IntegerValue, op.UniqueId, openingETABSGuid)
            If (revitFloorIndices Is Nothing OrElse revitFloorIndices.Count = 0) Then Return Nothing

            Dim revitOpeningCurves As CurveArray = op.BoundaryCurves
            ' Both boundary sources are absent, so there is nothing to compare. The opening is
            ' logged and skipped.
            If (revitOpeningCurves Is Nothing AndAlso op.BoundaryRect Is Nothing) Then
                'need to delete the etabs surfaces that host this opening
                modLogFile.AddWarning("Opening boundary curves are not available", op.Id.IntegerValue, "move floor opening")
                Return Nothing
            End If
            Dim revitOpeningPoints As SortedSet(Of XYZ)
            ' BoundaryRect is used only when BoundaryCurves is missing, and supplies its corner
            ' points directly.
            If (revitOpeningCurves Is Nothing) Then
                revitOpeningPoints = GetBoundaryRectSpecificXYZs(op.BoundaryRect)
            Else
                revitOpeningPoints = GetCurvesSpecificXYZs(revitOpeningCurves) 'get the extents of the opening to use functions in CydeRenGeom
            End If
            ' When the opening spans several floors, Z is dropped from both sides so that only the
            ' plan outline is compared. For example, an opening point (3,4,10) and a floor point
            ' (3,4,12) both become (3,4,0) and match.
            If (revitFloorIndices.Count > 1) Then '2015.0918
                revitOpeningPoints = FlattenSetOfXYZs(revitOpeningPoints)
            End If
            replaceIt = False
            For Each rvtFloor As Integer In revitFloorIndices
                Dim rvtPoints As SortedSet(Of XYZ) =
                rvtAreaCharacteristicDBXYZs(AutoDeskModel.RevitFloors(rvtFloor).NumberPoints,
                                            New modVer3.rvtPlaneArea,
                                            AutoDeskModel.RevitFloors(rvtFloor).X, AutoDeskModel.RevitFloors(rvtFloor).y,
                                            AutoDeskModel.RevitFloors(rvtFloor).z, AutoDeskModel.RevitArcs)
                If (revitFloorIndices.Count > 1) Then '2015.0918
                    rvtPoints = FlattenSetOfXYZs(rvtPoints)
                End If
                ' SetEquals uses the tolerance comparer. The first floor that does not match stops
                ' the loop and returns the full index list with replaceIt set.
                If (Not revitOpeningPoints.SetEquals(rvtPoints)) Then
                    replaceIt = True
                    Return revitFloorIndices
                End If
            Next
            ' Every matched floor has the same outline, so replaceIt stays False and the indices
            ' are returned for the caller.
            Return revitFloorIndices
        Catch excep As Exception
            modLogFile.AddWarning(excep.Message, op.Id.IntegerValue, "move floor opening")
            Return Nothing
        End Try
    End Function

#End Region 'Update Floor Openings

#Region "Update Frame"

    ''' <summary>
    ''' Finds the imported line for a Revit frame by element id, unique id and the "ETABS GUID"
    ''' parameter. It sets moveIt, replaceIt or eraseIt for the caller, writes the displacement, and
    ''' applies design and geometry properties. The return value is the list of imported line
    ''' indices tied to the element. It is Nothing when there is no match, when erasing, or after an
    ''' error.
    ''' </summary>
    Private Function UpdateOneFrameModel(ByVal anElement As FamilyInstance, ByRef moveIt As Boolean, ByRef replaceIt As Boolean, ByRef eraseIt As Boolean, ByRef displacement As XYZ) As List(Of Integer)
        Dim aModel As Autodesk.Revit.DB.Structure.AnalyticalModel = Nothing

        ' An element whose analytical model cannot be read is reported as a warning and kept.
        Try
            aModel = anElement.GetAnalyticalModel()
        Catch
            AddWarning("Analytical model not available", anElement.Id.IntegerValue, "Update Revit Frame location")
            Return Nothing
        End Try

        ' With no analytical model the element is left as it is, and none of the flags are
        ' touched.
        If (aModel Is Nothing) Then
            'let's delete element and its etabs guids (parameter) can be removed
            'eraseIt would be equivalent to the case when the csiline does not exist
            'For now it is assumed that nothing has to be done
            Return Nothing
        End If

        Try
            Dim columnEtabsGuid As String = ""
            RevitDBUtils.GetStringParameter(anElement, "ETABS GUID", columnEtabsGuid)
            Dim updateETABSModificationInformation As Boolean = False
            Dim lineNo As Integer = AutoDeskModel.GetRevitLineIndex(anElement.Id.IntegerValue, anElement.UniqueId, columnEtabsGuid, updateETABSModificationInformation)

            ' lineNo greater than 0 means a match was found. The material number is the larger of
            ' the line's and the section's, so a line MatNo of 0 with a section MatNo of 3 gives
            ' 3.
            Dim revitSectionName As String = If(lineNo > 0, AutoDeskModel.RevitLines(lineNo).Section.Name, "")
            Dim revitMatNo As Integer = If(lineNo > 0, Math.Max(AutoDeskModel.RevitLines(lineNo).MatNo, AutoDeskModel.RevitLines(lineNo).Section.MatNo), 0)
            Dim revitLineType As Integer = If(lineNo > 0, AutoDeskModel.RevitLines(lineNo).LineType, 0)
            Dim revitColumnLineIndices As List(Of Integer) = Nothing
            ' When the lookup reports modification information, FindMeshedLines collects every
            ' meshed piece of the element. If the delete-and-recreate option for that member kind
            ' is on, the element is flagged for replacement and the pieces are returned at once.
            If (updateETABSModificationInformation) Then
                Select Case revitLineType
                    Case 1 'returns revit column elements according to Revit View
                        revitColumnLineIndices = AutoDeskModel.FindMeshedLines(anElement.Id.IntegerValue, anElement.UniqueId, columnEtabsGuid, revitLineType)
                        If (ImportGeometry And ColumnDeleteAndCreatedETABMeshedOnes) Then
                            replaceIt = True
                            Return revitColumnLineIndices
                        End If
                        Dim newlyCreatedColumnLineNo As Integer = 1
                        ' Scans the 1-based mapped-column table for this Revit id. The entry's
                        ' selected ETABS index then replaces lineNo, and section and material are
                        ' re-read from that line.
                        For idx As Integer = newlyCreatedColumnLineNo To modImportNew.NumberMappedColumns
                            If (anElement.Id.IntegerValue = modImportNew.MappedColumns(idx).RevitID) Then
                                lineNo = modImportNew.MappedColumns(idx).ETABSObjectIndex(modImportNew.MappedColumns(idx).ETABSSelectedindex)
                                revitSectionName = AutoDeskModel.RevitLines(lineNo).Section.Name
                                revitMatNo = Math.Max(AutoDeskModel.RevitLines(lineNo).MatNo, AutoDeskModel.RevitLines(lineNo).Section.MatNo)
                                Exit For
                            End If
                        Next
                    Case 2
                        revitColumnLineIndices = AutoDeskModel.FindMeshedLines(anElement.Id.IntegerValue, anElement.UniqueId, columnEtabsGuid, revitLineType)
                        If (ImportGeometry And BeamBraceDeleteAndCreatedETABMeshedOnes) Then
                            replaceIt = True
                            Return revitColumnLineIndices
                        End If
                        Dim newlyCreatedBeamLineNo As Integer = 1
                        ' Same remapping as for columns, using the mapped-beam table for line type
                        ' 2.
                        For idx As Integer = newlyCreatedBeamLineNo To modImportNew.NumberMappedBeams
                            If (anElement.Id.IntegerValue = modImportNew.MappedBeams(idx).RevitID) Then
                                lineNo = modImportNew.MappedBeams(idx).ETABSObjectIndex(modImportNew.MappedBeams(idx).ETABSSelectedindex)
                                revitSectionName = AutoDeskModel.RevitLines(lineNo).Section.Name
                                revitMatNo = Math.Max(AutoDeskModel.RevitLines(lineNo).MatNo, AutoDeskModel.RevitLines(lineNo).Section.MatNo)
                                Exit For
                            End If
                        Next
                    Case 3
                        revitColumnLineIndices = AutoDeskModel.FindMeshedLines(anElement.Id.IntegerValue, anElement.UniqueId, columnEtabsGuid, revitLineType)
                        If (ImportGeometry And BeamBraceDeleteAndCreatedETABMeshedOnes) Then
                            replaceIt = True
                            Return revitColumnLineIndices
                        End If
                        Dim newlyCreatedBraceLineNo As Integer = 1
                        ' Same remapping again, using the mapped-brace table for line type 3.
                        For idx As Integer = newlyCreatedBraceLineNo To modImportNew.NumberMappedBraces
                            If (anElement.Id.IntegerValue = modImportNew.MappedBraces(idx).RevitID) Then
                                lineNo = modImportNew.MappedBraces(idx).ETABSObjectIndex(modImportNew.MappedBraces(idx).ETABSSelectedindex)
                                revitSectionName = AutoDeskModel.RevitLines(lineNo).Section.Name
                                revitMatNo = Math.Max(AutoDeskModel.RevitLines(lineNo).MatNo, AutoDeskModel.RevitLines(lineNo).Section.MatNo)
                                Exit For
                            End If
                        Next
                End Select
            ElseIf (ImportGeometry AndAlso AutoDeskModel.wasLineErased(lineNo, anElement.Id.IntegerValue, anElement.UniqueId, columnEtabsGuid)) Then
                eraseIt = True
                Return Nothing
            End If

            ' lineNo 0 means no imported line corresponds to this element, so nothing is updated.
            If (lineNo = 0) Then Return Nothing 'do nothing
            'analytically does not exist carry on
            Dim firstColumnLineNo As Integer = lineNo
            Dim columnLineIndices As List(Of Integer) = Nothing
            Dim displaceBottomPhysicalPoint As Double = 0.0
            Dim displaceTopPhysicalPoint As Double = 0.0
            ' For columns, GetPhysicalColumn returns the stacked line indices that make up one
            ' physical column, plus the splice displacements at its bottom and top. Its last entry
            ' becomes firstColumnLineNo. A column that cannot be assembled is flagged for erasure.
            If (revitLineType = 1) Then 'these are etabs columns
                Dim bottomNodePoint As XYZ = AutoDeskModel.RevitLines(lineNo).NodePoint1
                columnLineIndices = AutoDeskModel.GetPhysicalColumn(lineNo, displaceBottomPhysicalPoint, displaceTopPhysicalPoint)
                If (columnLineIndices Is Nothing) Then
                    eraseIt = True
                    Return Nothing
                End If
                firstColumnLineNo = columnLineIndices(columnLineIndices.Count - 1)
            End If

            ' reversed is filled in by SameFrameModelLocation and later steers releases, offsets
            ' and rotation for non-column frames.
            Dim reversed As Boolean = False
            'assume that the line is horizontal for now and the structural framing
            If (ImportGeometry AndAlso
                Not updateETABSModificationInformation AndAlso
                Not SameFrameModelLocation(lineNo,
                                           firstColumnLineNo,
                                           displaceBottomPhysicalPoint,
                                           displaceTopPhysicalPoint,
                                           aModel,
                                           reversed,
                                           displacement)) Then
                ' Moving is only considered when geometry is imported and the element was not
                ' matched through modification information. It is requested when the analytical
                ' curve differs from the imported line.
                moveIt = True
            End If

            ' If FindMeshedLines did not supply the list, columns return their physical column
            ' stack and every other frame returns a one-item list holding lineNo.
            If (revitColumnLineIndices Is Nothing) Then
                If (revitLineType = 1) Then
                    revitColumnLineIndices = columnLineIndices
                Else
                    Dim aNewList As New List(Of Integer)
                    aNewList.Add(lineNo)
                    revitColumnLineIndices = aNewList
                End If
            End If

            ' The section is always updated, but the material is applied only when revitMatNo
            ' falls in 1..NumberRevitMaterials.
            If (ImportDesigns) Then
                UpdateOneFrameSection(revitSectionName, revitLineType, anElement, True)

                Dim revitMaterialName As String = ""
                If (revitMatNo > 0 AndAlso revitMatNo <= AutoDeskModel.NumberRevitMaterials) Then
                    revitMaterialName = AutoDeskModel.RevitMaterials(revitMatNo).MaterialName
                    SetFamilyInstanceMaterial(anElement, revitMaterialName, True)
                End If
            End If

            ' Writes the imported ETABS GUID onto the element so that later lookups can match it
            ' by GUID.
            If (Not updateETABSModificationInformation AndAlso Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(lineNo).GUIDS.ETABSGUID)) Then
                RevitDBUtils.AssignSharedParameter2(anElement, "ETABS GUID", AutoDeskModel.RevitLines(lineNo).GUIDS.ETABSGUID)
            End If

            If (ImportDesigns And Not updateETABSModificationInformation And lineNo > 0) Then
                SetBeamCamberAndStuds(anElement, AutoDeskModel.RevitLines(lineNo), True)
            End If

            ' Releases and offsets are written only for elements that are staying in place and
            ' were not matched through modification information.
            If (ImportGeometry And Not updateETABSModificationInformation And lineNo > 0 And Not moveIt) Then 'keep going with the code
                If (revitLineType = 1) Then '?2015.0922
                    ' A line whose z2 is below z1 runs downward. For example, z1=12 and z2=0 gives
                    ' reverse=True, so the end data is swapped to match the Revit column's
                    ' bottom-to-top direction.
                    Dim reverseTop As Boolean = AutoDeskModel.RevitLines(lineNo).z2 < AutoDeskModel.RevitLines(lineNo).z1
                    Dim reverseBottom As Boolean = AutoDeskModel.RevitLines(firstColumnLineNo).z2 < AutoDeskModel.RevitLines(firstColumnLineNo).z1
                    UpdateOneColumnEndReleases(AutoDeskModel.RevitLines(lineNo),
                                               AutoDeskModel.RevitLines(firstColumnLineNo),
                                               reverseTop, reverseBottom,
                                               anElement, True)
                    UpdateOneFrameEndOffsets(AutoDeskModel.RevitLines(lineNo),
                                             AutoDeskModel.RevitLines(firstColumnLineNo),
                                             reverseTop, reverseBottom,
                                             anElement)

                    ' The bottom of the range is the lowest z of lineNo's line and the top is the
                    ' highest z of firstColumnLineNo's line. These feed the column's level offset
                    ' parameters together with the splice displacements.
                    Dim mincustz As Double = Math.Min(AutoDeskModel.RevitLines(lineNo).z1, AutoDeskModel.RevitLines(lineNo).z2)
                    Dim maxcustz As Double = Math.Max(AutoDeskModel.RevitLines(firstColumnLineNo).z1, AutoDeskModel.RevitLines(firstColumnLineNo).z2)
                    UpdateColumnLevelOffsetParameters(anElement,
                                                      mincustz,
                                                      maxcustz,
                                                      displaceBottomPhysicalPoint,
                                                      displaceTopPhysicalPoint, True)
                Else
                    ' Non-column frames map to one line, so that same line supplies both ends,
                    ' using the reversed flag from the location check.
                    UpdateOneFrameEndReleases(AutoDeskModel.RevitLines(lineNo), reversed, anElement, True)
                    UpdateOneFrameEndOffsets(AutoDeskModel.RevitLines(lineNo),
                                             AutoDeskModel.RevitLines(lineNo),
                                             reversed, reversed, anElement)
                End If
            End If

            If (ImportGeometry And lineNo > 0) Then
                ' Rotation is applied to every matched frame when geometry is imported, even one
                ' that is about to move or was matched through modification information.
                UpdateOneFrameRotation(AutoDeskModel.RevitLines(lineNo), reversed, anElement, True)
            End If

            ' The cardinal point is set only for line types above 1, so columns never receive it.
            If (ImportGeometry And Not updateETABSModificationInformation And lineNo > 0 And revitLineType > 1) Then
                UpdateOneFrameCardinalPoint(AutoDeskModel.RevitLines(lineNo), anElement, True)
            End If
            Return revitColumnLineIndices
        Catch excep As Exception
            modLogFile.AddWarning(excep.Message, anElement.Id.IntegerValue, " update framing")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Zeroes every Z. Points that differ only in Z collapse into one through the tolerance
    ''' comparer. Nothing in gives Nothing out.
    ''' </summary>
    Private Function FlattenSetOfXYZs(points As SortedSet(Of XYZ)) As SortedSet(Of XYZ)
        If (points Is Nothing) Then Return Nothing
        Dim newPoints As New SortedSet(Of XYZ)(New CydeRenGeom.DBXYZCompare(0.01))
        For Each point As XYZ In points
            newPoints.Add(New XYZ(point.X, point.Y, 0))
        Next
        Return newPoints
    End Function

    ''' <summary>
    ''' Copies the boundary rectangle points into a tolerance set, so corners closer than 0.01 count
    ''' as one.
    ''' </summary>
    Private Function GetBoundaryRectSpecificXYZs(br As IList(Of XYZ)) As SortedSet(Of XYZ)
        Dim charPoints As New SortedSet(Of XYZ)(New CydeRenGeom.DBXYZCompare(0.01))
        For idx As Integer = 0 To br.Count - 1
            charPoints.Add(br(idx))
        Next
        Return charPoints
    End Function

    ''' <summary>
    ''' Adds both end points and any arc centre for each curve. End points shared by adjoining
    ''' curves are merged by the comparer.
    ''' </summary>
    Private Function GetCurvesSpecificXYZs(curves As CurveArray) As SortedSet(Of XYZ)
        Dim charPoints As New SortedSet(Of XYZ)(New CydeRenGeom.DBXYZCompare(0.01))
        For Each curve As Curve In curves
            charPoints.Add(curve.GetEndPoint(0))
            charPoints.Add(curve.GetEndPoint(1))
            If (TypeOf curve Is Arc) Then
                Dim anArc As Arc = TryCast(curve, Arc)
                charPoints.Add(anArc.Center)
            End If
        Next
        Return charPoints
    End Function

    ''' <summary>
    ''' The line counts as vertical when its end points lie within 0.01 in both X and Y, whatever
    ''' their Z. For example, (0,0,0) to (0.005,0,12) returns True.
    ''' </summary>
    Public Function isETABSVerticalColumn(csiline As modVer3.rvtLines) As Boolean
        Dim ptBottom As XYZ = csiline.NodePoint1
        Dim ptTop As XYZ = csiline.NodePoint2
        Return (Math.Abs(ptBottom.X - ptTop.X) < 0.01 AndAlso
                Math.Abs(ptBottom.Y - ptTop.Y) < 0.01
               )
    End Function

    ''' <summary>
    ''' A parameter value of 0 means vertical and 1 or 2 means slanted. If the parameter cannot be
    ''' read, the result is False.
    ''' </summary>
    Public Function isRevitSlantedColumn(anElement As FamilyInstance) As Boolean
        Dim didWork As Integer = 0
        If (Not RevitDBUtils.GetIntegerParameter(anElement, BuiltInParameter.SLANTED_COLUMN_TYPE_PARAM, didWork)) Then Return False
        Return (didWork = 1 Or didWork = 2) '0 means vertical 1 or 2 means slanted
    End Function

    ''' <summary>
    ''' Sets the slant parameter to 2 or 0. Success is then judged by the element's location kind: a
    ''' slanted column must now have a LocationCurve and a vertical one a LocationPoint.
    ''' </summary>
    Public Function MakeRevitColumnSlanted(anElement As FamilyInstance, doIt As Boolean) As Boolean
        Dim userValue As Integer = 0
        Dim didIt As Boolean
        If (doIt) Then
            userValue = 2 'since 1 does not work
        End If
        If (Not RevitDBUtils.SetIntegerParameter(anElement, BuiltInParameter.SLANTED_COLUMN_TYPE_PARAM, userValue, didIt)) Then Return False
        If (doIt) Then
            Dim lc As LocationCurve = TryCast(anElement.Location, LocationCurve)
            Return (lc IsNot Nothing)
        Else
            Dim lp As LocationPoint = TryCast(anElement.Location, LocationPoint)
            Return (lp IsNot Nothing)
        End If
    End Function

    ''' <summary>
    ''' Builds the expected end points from the first line's start and the last line's end, each
    ''' raised by its splice height. It then checks whether the element's analytical curve matches
    ''' them, filling in reversed and displacement. The result is False when there are no curves,
    ''' when there are several curves without a single arc, or on any exception.
    ''' </summary>
    Friend Function SameFrameModelLocation(firstLineNo As Integer,
                                       lastLineNo As Integer,
                                       bottomSpliceHeight As Double,
                                       topSpliceHeight As Double,
                                       aModel As AnalyticalModel,
                                       ByRef reversed As Boolean,
                                       ByRef displacement As XYZ) As Boolean
        Dim StartPoint As XYZ = AutoDeskModel.RevitLines(firstLineNo).NodePoint1
        Dim EndPoint As XYZ = AutoDeskModel.RevitLines(lastLineNo).NodePoint2
        Dim DispStart As XYZ = New XYZ(0, 0, bottomSpliceHeight) 'need to displace feet
        Dim DispFinal As XYZ = New XYZ(0, 0, topSpliceHeight)

        StartPoint = StartPoint.Add(DispStart)
        EndPoint = EndPoint.Add(DispFinal)
        Dim startPointOffset As XYZ
        Dim endPointOffset As XYZ
        Dim lineType As Integer = AutoDeskModel.RevitLines(firstLineNo).LineType
        ' Line type 2 compares against plan offset points, and every other type uses plain offset
        ' points. In both cases the start comes from firstLineNo and the end from lastLineNo.
        If (lineType = 2) Then
            startPointOffset = AutoDeskModel.RevitLines(firstLineNo).PlanOffsetPoint1
            endPointOffset = AutoDeskModel.RevitLines(lastLineNo).PlanOffsetPoint2
        Else

            startPointOffset = AutoDeskModel.RevitLines(firstLineNo).OffsetPoint1
            endPointOffset = AutoDeskModel.RevitLines(lastLineNo).OffsetPoint2
        End If
        Dim arcNo As Integer = AutoDeskModel.RevitLines(firstLineNo).ArcNo

        Try
            Dim etabsFrameCurves As IList(Of Curve) = aModel.GetCurves(AnalyticalCurveType.ActiveCurves)
            Dim etabsFrameArcs As IList(Of Curve) = aModel.GetCurves(AnalyticalCurveType.RigidLinkTail)
            ' The model counts as an arc only when exactly one RigidLinkTail curve exists and it
            ' is an Arc. In that case the arc replaces the active curve in the comparison.
            Dim isArcModel As Boolean = (etabsFrameArcs IsNot Nothing AndAlso etabsFrameArcs.Count = 1 AndAlso TypeOf (etabsFrameArcs(0)) Is Arc)

            If (etabsFrameCurves Is Nothing OrElse etabsFrameCurves.Count = 0) Then Return False
            If (etabsFrameCurves.Count > 1 And Not isArcModel) Then Return False 'we assume etabsmodifications would have created one element (Rebar notwithstanding...)

            Dim etabsFrameCurve As Curve = If(isArcModel, etabsFrameArcs(0), etabsFrameCurves(0))
            If (isArcModel) Then
                ' An arc is compared against the offset points only, with no node-point attempt.
                Return CydeRenGeom.SameCurveLocation(etabsFrameCurve, startPointOffset, endPointOffset, arcNo, reversed, displacement)
            End If
            ' The node points, shifted by the splice heights, are tried first. If they fail, the
            ' offset points are tried next.
            Dim sameLocation As Boolean = CydeRenGeom.SameCurveLocation(etabsFrameCurve, StartPoint, EndPoint, arcNo, reversed, displacement)
            If (sameLocation) Then Return True

            etabsFrameCurve = etabsFrameCurves(0)
            Dim newDisplacement As New XYZ
            ' The retry passes its own local XYZ, so displacement keeps whatever the node-point
            ' comparison wrote. reversed, however, can still be changed by the retry.
            Return CydeRenGeom.SameCurveLocation(etabsFrameCurve, startPointOffset, endPointOffset, arcNo, reversed, newDisplacement)
        Catch e As Exception
            Return False
        End Try
    End Function

#End Region 'Update Frame

#Region "Move Frame"
    Public Sub MoveRevitFrames(frameToMoveIds As SortedDictionary(Of Integer, Integer), frameDisplacements As SortedDictionary(Of Integer, XYZ), movedFrames As List(Of ElementId), framesWontMove As SortedDictionary(Of Integer, Integer))
        If (frameToMoveIds Is Nothing OrElse frameToMoveIds.Count = 0) Then Exit Sub
        Dim tot As Integer = 0
        Dim i As Integer = 0
        Dim n As Integer = frameToMoveIds.Count
        Dim sortedFrameIds As List(Of Integer) = New List(Of Integer)(frameToMoveIds.Keys)
        sortedFrameIds.Reverse()

        For Each frameId As Integer In sortedFrameIds
            ' i is incremented before use, so the first frame is passed as 1. DoEvents runs every
            ' 25 frames to keep the status window responsive.
            i += 1
            If (i Mod 25 = 0) Then System.Windows.Forms.Application.DoEvents()
            Dim elementId As New ElementId(frameId)
            Dim linenumber As Integer = frameToMoveIds(frameId)
            Dim bRet As Boolean = False
            ' i is passed as the running position, which lets MoveRevitFrame decide when to
            ' refresh its progress line.
            If (Not MoveRevitFrame(elementId, linenumber, i, n)) Then
                framesWontMove(frameId) = linenumber
            Else
                movedFrames.Add(elementId)
                Dim displacement As New XYZ 'need to find out by how much to displace the element
                If (frameDisplacements.ContainsKey(frameId)) Then
                    displacement = frameDisplacements(frameId)
                End If
                modLogFile.LogMove("Structural Member", elementId, displacement)
                tot = tot + 1
                If (tot <= n) Then
                    sForm.lstActivity.Items.Item(5) = "  Total Frames Moved..." + "(" _
                                                        + Trim(Str(tot)) + "/" _
                                                        + Trim(Str(n)) _
                                                        + ")"
                    sForm.lstActivity.Refresh()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False when the id does not resolve to a FamilyInstance or lineNo is not positive.
    ''' Columns that are not truss members move through their physical column stack and splice
    ''' heights. Every other frame gets a new curve built from its single line.
    ''' </summary>
    Public Function MoveRevitFrame(elementId As ElementId, lineNo As Integer, tot As Integer, n As Integer) As Boolean
        Dim element As Element = pApplication.ActiveUIDocument.Document.GetElement(elementId)
        Dim anElement As FamilyInstance = TryCast(element, FamilyInstance)
        If (anElement Is Nothing OrElse lineNo <= 0) Then Return False
        ' The processing message is refreshed for the first frame and then every fifth.
        If ((tot = 1) Or (tot Mod 5 = 0)) Then
            sForm.lstActivity.Items(1) = "Processing " + anElement.Name + "..." + Trim(Str(n))
            sForm.lstActivity.Refresh()
        End If
        Dim lineType As Integer = AutoDeskModel.RevitLines(lineNo).LineType

        'now do the line and arcs for this job
        If (lineType = 1 And Not IsATrussMember(elementId)) Then 'face only one end of the column moves
            Dim bottomSpliceHeight As Double = 0
            Dim topSpliceHeight As Double = 0
            Dim columnLineIndices As List(Of Integer) = AutoDeskModel.GetPhysicalColumn(lineNo, bottomSpliceHeight, topSpliceHeight)
            If (columnLineIndices Is Nothing) Then Return False
            ' The last index of the stack is passed as the column's other end, in the same order
            ' UpdateOneFrameModel uses for firstColumnLineNo.
            Dim firstLineNo As Integer = columnLineIndices(columnLineIndices.Count - 1)
            Return UpdateOneColumnLocation(anElement, AutoDeskModel.RevitLines(lineNo), AutoDeskModel.RevitLines(firstLineNo), bottomSpliceHeight, topSpliceHeight)
        Else
            Return UpdateOneFrameLocation(anElement, AutoDeskModel.RevitLines(lineNo))
        End If
    End Function

    ''' <summary>
    ''' Unpins the element and gives up if it stays pinned. Only an element whose location is
    ''' exactly a LocationCurve is handled, and its curve is replaced with one built from the
    ''' imported line. Any exception returns False, leaving the element in its current state as far
    ''' as this method goes.
    ''' </summary>
    Private Function UpdateOneFrameLocation(fam As FamilyInstance, ByVal ZENLELIXLine As modVer3.rvtLines) As Boolean
        Try
            If (fam.Pinned) Then fam.Pinned = False
            If (fam.Pinned) Then Return False

            Dim oldLocation As Location = fam.Location
            If (oldLocation Is Nothing) Then Return False
            Dim typ As System.Type = oldLocation.GetType
            ' The exact-type test rejects LocationPoint elements, such as vertical columns, which
            ' have no curve to replace.
            If (typ <> GetType(LocationCurve)) Then Return False

            Dim forCoincidence As Boolean = False
            Dim LC As Curve = _
                CreateRevitMemberCurve(ZENLELIXLine, AutoDeskModel.RevitArcs, forCoincidence)
            ' A line that cannot be turned into a Revit curve leaves the location unchanged and
            ' reports failure.
            If (LC Is Nothing) Then Return False
            Dim position As LocationCurve = TryCast(oldLocation, LocationCurve)
            position.Curve = LC

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region 'Move Frame

End Module
