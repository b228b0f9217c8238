' Gathers wall layer data, grids and floors from the active Revit document into the module's
' project record arrays and XML elements, and turns floor boundary and opening curves into point
' lists. Grids and floors advance a shared 1-based counter before their record is filled, and take
' the index back if filling throws. Layer arrays are 1-based, and only the thickest layer gets a
' real material id; every other layer gets -1. Floor outlines are walked curve by curve into
' closed loops, with arc shapes carried by numbers from ImportOneArc. Progress is written to fixed
' rows of the activity list on sForm.
Option Explicit On

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.Creation

Partial Module modExport


#Region "Import"
    ''' <summary>
    ''' Fills aRvtWall.Section with per-layer thickness and material id at indices 1..n, leaving
    ''' index 0 unused. For example, three layers give arrays ReDim'd to 3, with layer 0 stored at
    ''' index 1.
    ''' </summary>
    Private Sub ImportWallLayers(ByVal Wallx As Autodesk.Revit.DB.Wall, ByRef aRvtWall As rvtWalls)
        Dim wtyp As WallType = Wallx.WallType
        Dim cmpStruct As CompoundStructure = Nothing
        Dim idaddparamnr As Integer
        If Not Wallx Is Nothing Then cmpStruct = wtyp.GetCompoundStructure()
        Dim nlayers As IList(Of Autodesk.Revit.DB.CompoundStructureLayer) = Nothing
        If Not cmpStruct Is Nothing Then nlayers = cmpStruct.GetLayers()

        ' With no compound structure or no layers, the count is 0 but both arrays are still
        ' allocated with slots 0 and 1.
        If nlayers Is Nothing OrElse nlayers.Count = 0 Then
            aRvtWall.Section.NumberLayers = 0
            ReDim aRvtWall.Section.LayerMaterialID(1)
            ReDim aRvtWall.Section.LayerThickness(1)
        Else
            Dim i As Integer
            ' The thickest layer is treated as the structural one, and it alone receives a
            ' material id below.
            Dim thickestLayerIndex As Integer = RevitDBUtils.GetIndexOfThickestLayer(nlayers)
            Dim nbl As Int32 = nlayers.Count
            aRvtWall.Section.NumberLayers = nbl
            ' ReDim(n) gives indices 0..n, so layer i fits at i + 1.
            ReDim aRvtWall.Section.LayerMaterialID(nbl)
            ReDim aRvtWall.Section.LayerThickness(nbl)
            For i = 0 To nbl - 1
                Dim layer As Autodesk.Revit.DB.CompoundStructureLayer = nlayers(i)
                aRvtWall.Section.LayerThickness(i + 1) = layer.Width
                Dim found As Boolean = False
                Dim matId As Int32 = layer.MaterialId.IntegerValue
                ' Setting found here keeps non-structural layers out of the fallback lookup
                ' further down.
                If i <> thickestLayerIndex Then ' not the structural layer
                    aRvtWall.Section.LayerMaterialID(i + 1) = -1 ' turn off structural property
                    found = True
                ElseIf layer.MaterialId.IntegerValue > -1 Then
                    ' The id is written before the Try, so it stays even if the material import
                    ' below throws. Found then stays False, and the fallback may overwrite it.
                    aRvtWall.Section.LayerMaterialID(i + 1) = layer.MaterialId.IntegerValue

                    Try
                        Dim el As Autodesk.Revit.DB.Element = pApplication.ActiveUIDocument.Document.GetElement(layer.MaterialId)
                        Dim aRevitMaterial As Autodesk.Revit.DB.Material = TryCast(el, Autodesk.Revit.DB.Material)

                        idaddparamnr = ImportOneMaterialFromFloor(aRevitMaterial)
                        found = True
                    Catch ex As Exception

                    End Try
                End If

                ' Runs only for the structural layer, when its own id was -1 or its import threw.
                ' It falls back to the wall's material ids and then to the category material.
                If Not found And i = thickestLayerIndex Then ' it is structural layer has no material ID in layer
                    Try
                        Dim idset As ICollection(Of ElementId) = Wallx.GetMaterialIds(False) ' get structural material id of wall
                        ' The material id at the same position as the layer is used. If the wall
                        ' reports fewer ids than that index (say the thickest index is 2 with only
                        ' two ids), nothing is written and found stays False.
                        If Not idset Is Nothing AndAlso i < idset.Count Then
                            Dim nId As ElementId = idset.ElementAt(i)
                            Dim el As Autodesk.Revit.DB.Element = pApplication.ActiveUIDocument.Document.GetElement(nId)
                            Dim aRevitMaterial As Autodesk.Revit.DB.Material = TryCast(el, Autodesk.Revit.DB.Material)

                            Dim aType As StructuralAssetClass = StructuralAssetClass.Undefined
                            If Not aRevitMaterial Is Nothing Then aType = GetMaterialType(aRevitMaterial)
                            ' Generic or undefined structural classes are replaced by the wall
                            ' category's material.
                            If aType = StructuralAssetClass.Generic Or aType = StructuralAssetClass.Undefined Then
                                aRevitMaterial = Wallx.Category.Material
                                aType = GetMaterialType(aRevitMaterial)
                            End If

                            ' The warning is raised only when the category material is also
                            ' generic or undefined. That material is still exported.
                            If aType = StructuralAssetClass.Generic Or aType = StructuralAssetClass.Undefined Then
                                AddWarning("", Wallx.Id.IntegerValue, "Other material (by category) is assigned to wall")
                            End If

                            aRvtWall.Section.LayerMaterialID(i + 1) = aRevitMaterial.Id.IntegerValue

                            idaddparamnr = ImportOneMaterialFromFloor(aRevitMaterial)
                            found = True
                        End If

                    Catch ex As Exception
                        ' Any exception in the fallback becomes a warning, and the slot keeps
                        ' whatever it held before: the id from above, or 0 from the ReDim.
                        AddWarning(ex.Message, Wallx.Id.IntegerValue, "export wall structural material")
                    End Try
                End If

            Next

        End If

    End Sub
    ''' <summary>
    ''' Returns False for Nothing or when reading the grid throws. Otherwise it stores one grid
    ''' record at the next counter index and updates the progress row.
    ''' </summary>
    Private Function ImportOneGrid(ByRef gridx As Autodesk.Revit.DB.Grid) As Boolean
        If gridx Is Nothing Then
            ImportOneGrid = False
            Exit Function
        End If

        XMLMainElementAdd("Grid", "3", 0, Nothing, Nothing)
        ' The counter advances before the record is filled, and a grid that fails in the Try block
        ' gives its index back.
        NumberRevitProjectGrids += 1

        Try
            ' Records are 1-based: the first grid processed lands in index 1.
            With RevitProjectGrids(NumberRevitProjectGrids)
                .GUIDS.RevitGUID = gridx.UniqueId
                .ID = gridx.Id.IntegerValue
                .Name = gridx.Name
                ' In VB, CByte of True is 255 and of False is 0.
                .IsCurved = CByte(gridx.IsCurved)

                ' For a curved grid these are only the arc's two ends. The curvature travels
                ' separately through arcNo.
                .StartPointX = gridx.Curve.GetEndPoint(0).X
                .StartPointY = gridx.Curve.GetEndPoint(0).Y
                .StartPointZ = gridx.Curve.GetEndPoint(0).Z

                .EndPointX = gridx.Curve.GetEndPoint(1).X
                .EndPointY = gridx.Curve.GetEndPoint(1).Y
                .EndPointZ = gridx.Curve.GetEndPoint(1).Z

                Dim crv As Autodesk.Revit.DB.Curve = gridx.Curve
                ' arcNo 0 marks a straight grid, and any other value is the number returned by
                ' ImportOneArc.
                If TypeOf crv Is Arc Then
                    Dim arcCurve As Arc = crv
                    .arcNo = ImportOneArc(arcCurve)
                Else
                    .arcNo = 0
                End If
            End With
        Catch ex As Exception
            AddWarning(ex.Message, gridx.Id.IntegerValue, "export grid line")
            ' Decrementing reuses the index for the next grid, so successful records stay
            ' contiguous.
            NumberRevitProjectGrids -= 1
            ImportOneGrid = False
            Exit Function
        End Try

        ' Row 3 of the activity list shows processed over maximum, e.g. "(4/10)".
        modImport.sForm.lstActivity.Items(3) = "  Total Grids Processed...(" &
              Trim(Str(NumberRevitProjectGrids)) & "/" & Trim(Str(MaxRevitGrids)) & ")"

        modImport.sForm.lstActivity.Refresh()

        ImportOneGrid = True
    End Function

    ''' <summary>
    ''' Skips floors without an analytical model. It then stores the outline, the section layers and
    ''' the thickness at the next floor index, returning False on any failure.
    ''' </summary>
    Private Function ImportOneFloor(ByRef Floor As Autodesk.Revit.DB.Floor) As Boolean

        If Floor Is Nothing OrElse Floor.GetAnalyticalModel Is Nothing Then
            ImportOneFloor = False
            Exit Function
        End If

        XMLMainElementAdd("Floor", "4", 0, Nothing, Nothing)

        Dim analytModel As [Structure].AnalyticalModel = Floor.GetAnalyticalModel

        ' As with grids, a floor that fails later gives this index back.
        NumberRevitProjectFloors += 1

        Dim idaddparamnr As Integer = 0

        Try
            ' Any exception from here on, including one from reading the layers, is caught at the
            ' end and discards the whole floor record.
            Dim nlayers As IList(Of Autodesk.Revit.DB.CompoundStructureLayer) = Floor.FloorType.GetCompoundStructure().GetLayers()
            Dim nbl As Int32 = nlayers.Count
            Dim i As Integer

            With RevitProjectFloors(NumberRevitProjectFloors)
                .GUIDS.RevitGUID = Floor.UniqueId
                .ID = Floor.Id.IntegerValue
                .Name = Floor.Name

                .GUIDS.ETABSGUID = RevitDBUtils.RetrieveETABSGUID(Floor)

                ' The outline comes from the analytical model's active curves, not from the
                ' physical slab edges.
                Dim analytCurves As IList(Of Autodesk.Revit.DB.Curve) = analytModel.GetCurves([Structure].AnalyticalCurveType.ActiveCurves)
                SetFloorArea(RevitProjectFloors(NumberRevitProjectFloors), analytCurves)

                .Section.Name = Floor.FloorType.Name
                .Section.ID = Floor.FloorType.Id.IntegerValue
                .Section.NumberLayers = nbl

                ' A floor type with zero layers still gets arrays with slots 0 and 1.
                If .Section.NumberLayers > 0 Then
                    ReDim .Section.LayerMaterialID(nbl)
                    ReDim .Section.LayerThickness(nbl)
                Else
                    ReDim .Section.LayerMaterialID(1)
                    ReDim .Section.LayerThickness(1)
                End If

                Dim structurLayerIndex As Int32 = RevitDBUtils.GetIndexOfThickestLayer(nlayers)

                For i = 0 To nbl - 1
                    Dim layer As Autodesk.Revit.DB.CompoundStructureLayer = nlayers(i)
                    ' A missing layer is stored as zero thickness with no material, so indices
                    ' stay aligned.
                    If layer Is Nothing Then
                        .Section.LayerThickness(i + 1) = 0.0#
                        .Section.LayerMaterialID(i + 1) = -1
                    Else
                        ' Receives the same 1-based index that the thickness and material use.
                        ImportOneFloorLayerParameters(i + 1, layer, .Section)

                        .Section.LayerThickness(i + 1) = layer.Width
                        Dim found As Boolean = False
                        Dim matId As Int32 = layer.MaterialId.IntegerValue

                        ' Same structural-material selection as in ImportWallLayers: only the
                        ' thickest layer gets a material id.
                        If i <> structurLayerIndex Then ' not the structural layer
                            .Section.LayerMaterialID(i + 1) = -1 ' turn off structural property
                            found = True
                        ElseIf layer.MaterialId.IntegerValue > -1 Then
                            .Section.LayerMaterialID(i + 1) = layer.MaterialId.IntegerValue

                            Try
                                Dim el As Autodesk.Revit.DB.Element = pApplication.ActiveUIDocument.Document.GetElement(layer.MaterialId)
                                Dim aRevitMaterial As Autodesk.Revit.DB.Material = TryCast(el, Autodesk.Revit.DB.Material)

                                idaddparamnr = ImportOneMaterialFromFloor(aRevitMaterial)
                                found = True
                            Catch ex As Exception

                            End Try
                        End If

                        ' Fallback to the floor's material ids and then to the category material,
                        ' as done for walls.
                        If Not found And i = structurLayerIndex Then ' it is structural layer has no material ID in layer
                            Try
                                Dim idset As ICollection(Of ElementId) = Floor.GetMaterialIds(False) ' get structural material id of floor
                                If Not idset Is Nothing AndAlso i < idset.Count Then
                                    Dim nId As ElementId = idset.ElementAt(i)
                                    Dim el As Autodesk.Revit.DB.Element = pApplication.ActiveUIDocument.Document.GetElement(nId)
                                    Dim aRevitMaterial As Autodesk.Revit.DB.Material = TryCast(el, Autodesk.Revit.DB.Material)

                                    Dim aType As StructuralAssetClass = StructuralAssetClass.Undefined
                                    If Not aRevitMaterial Is Nothing Then aType = GetMaterialType(aRevitMaterial)
                                    If aType = StructuralAssetClass.Generic Or aType = StructuralAssetClass.Undefined Then
                                        aRevitMaterial = Floor.Category.Material
                                        aType = GetMaterialType(aRevitMaterial)
                                    End If

                                    If aType = StructuralAssetClass.Generic Or aType = StructuralAssetClass.Undefined Then
                                        AddWarning("", Floor.Id.IntegerValue, "Other material (by category) is assigned to floor")
                                    End If

                                    .Section.LayerMaterialID(i + 1) = aRevitMaterial.Id.IntegerValue

                                    idaddparamnr = ImportOneMaterialFromFloor(aRevitMaterial)
                                    found = True
                                End If

                            Catch ex As Exception
                                AddWarning(ex.Message, Floor.Id.IntegerValue, "export floor structural material")
                            End Try
                        End If

                    End If

                Next

                ' Thickness keeps its earlier value when the floor has no thickness parameter.
                Dim lengthparam As Parameter = Floor.Parameter(BuiltInParameter.FLOOR_ATTR_THICKNESS_PARAM)
                ' Without this parameter, Thickness keeps the value from before the call.
                If Not lengthparam Is Nothing Then
                    .Thickness = lengthparam.AsDouble()
                End If

            End With

        Catch ex As Exception
            AddWarning(ex.Message, Floor.Id.IntegerValue, "export floor")
            ' Clearing the record before decrementing leaves no partial data at the index that the
            ' next floor will reuse.
            RevitProjectFloors(NumberRevitProjectFloors) = Nothing
            NumberRevitProjectFloors -= 1
            ImportOneFloor = False
            Exit Function
        End Try

        ' The progress row is updated only while the count stays within MaxRevitFloors.
        If NumberRevitProjectFloors <= MaxRevitFloors Then
            modImport.sForm.lstActivity.Items(6) = "  Total Floors Processed...(" &
                   Trim(Str(NumberRevitProjectFloors)) & "/" & Trim(Str(MaxRevitFloors)) & ")"
            modImport.sForm.lstActivity.Refresh()

        End If

        ImportOneFloor = True
    End Function
    ' connect curves in 2-dimensional list usable for export
    ' each of lists consists of curves forming one area
    Friend Function ConnectAreaCurves(ByVal curves As IList(Of Autodesk.Revit.DB.Curve)) As List(Of List(Of CurveAndStartPoint))
        ' Each loop starts at a curve whose direction is fixed by the end it shares with the
        ' following curve. Later curves are flipped to continue from otherPoint, and the loop
        ' closes when otherPoint returns to areaStartPt within 0.01. Square example: A (0,0)-(1,0)
        ' meets B (1,0)-(1,1) at A's end 1, so the start is (0,0) and otherPoint is (1,0). B and C
        ' continue the chain, and D ends at (0,0), which starts the next loop.
        Dim areaStartPt As New Autodesk.Revit.DB.XYZ(0, 0, 0)

        Dim newcurvenr As Integer = 0
        Dim otherPoint As New Autodesk.Revit.DB.XYZ(0, 0, 0)
        Dim startPoint As New Autodesk.Revit.DB.XYZ(0, 0, 0)

        Dim areaCurvesList As New List(Of List(Of CurveAndStartPoint))
        Dim currentList As New List(Of CurveAndStartPoint)
        For i As Int32 = 0 To curves.Count - 1
            Dim currentCurve As Autodesk.Revit.DB.Curve = curves(i)
            ' next curve can belong to next area, do not connect
            If newcurvenr = 0 Then

                Dim nextCurve As Autodesk.Revit.DB.Curve = If(i < curves.Count - 1, curves(i + 1), Nothing)

                Dim iStart As Int32 = 0
                Dim iEnd As Int32 = 0
                ' A loop-opening curve with no shared end, including the last curve in the list,
                ' is skipped and never added to any list.
                If CurvesCommonEnds(currentCurve, nextCurve, iStart, iEnd) Then
                    startPoint = currentCurve.GetEndPoint((iStart + 1) Mod 2)
                    otherPoint = currentCurve.GetEndPoint(iStart)
                Else
                    Continue For ' next curve of Loop
                End If

            Else ' try to check if the next element connects the previous
                ' When end 0 does not match, the curve is taken reversed without checking that end
                ' 1 matches.
                If CydeRenGeom.SameDBXYZs(currentCurve.GetEndPoint(0), otherPoint, 0.01) Then
                    startPoint = currentCurve.GetEndPoint(0)
                    otherPoint = currentCurve.GetEndPoint(1)
                Else
                    startPoint = currentCurve.GetEndPoint(1)
                    otherPoint = currentCurve.GetEndPoint(0)
                End If

            End If

            If newcurvenr = 0 Then ' create new list
                currentList = New List(Of CurveAndStartPoint)()
                areaCurvesList.Add(currentList) ' will contain new loop
                areaStartPt = startPoint
            End If

            Dim toAdd As New CurveAndStartPoint(currentCurve, startPoint)
            currentList.Add(toAdd)  ' add to current list

            newcurvenr += 1

            ' Returning to the loop's first point resets the counter, so the next curve opens a
            ' new list.
            If CydeRenGeom.SameDBXYZs(areaStartPt, otherPoint, 0.01) Then newcurvenr = 0 ' indicate new loop

        Next

        Return areaCurvesList

    End Function

    ''' <summary>
    ''' Writes each curve's walking start point into X/y/z at index i, and builds a point list per
    ''' closed loop in Areas. Skipped curves leave zeros in X/y/z. Consecutive curves both store
    ''' their shared point. For example, a four-line square gives eight area points.
    ''' </summary>
    Private Sub SetFloorArea(ByRef aFloor As rvtFloors, ByVal curves As IList(Of Autodesk.Revit.DB.Curve))
        aFloor.NumberPoints = curves.Count

        ' There is one slot per curve, indexed 1..Count, matching the loop variable i.
        ReDim aFloor.X(aFloor.NumberPoints)
        ReDim aFloor.y(aFloor.NumberPoints)
        ReDim aFloor.z(aFloor.NumberPoints)

        Dim areaStartPt As New Autodesk.Revit.DB.XYZ(0, 0, 0)
        Dim areaNr As Integer = 0
        Dim arcno As Integer

        Dim newcurvenr As Integer = 0
        Dim otherPoint As New Autodesk.Revit.DB.XYZ(0, 0, 0)
        Dim startPoint As New Autodesk.Revit.DB.XYZ(0, 0, 0)

        For i As Int32 = 1 To curves.Count
            Dim currentCurve As Autodesk.Revit.DB.Curve = curves(i - 1)

            ' Loop detection and orientation follow the same rules as ConnectAreaCurves.
            If newcurvenr = 0 Then ' has no points from previous
                Dim nextCurve As Autodesk.Revit.DB.Curve = If(i < curves.Count, curves(i), Nothing)

                Dim iStart As Int32 = 0
                Dim iEnd As Int32 = 0
                If CurvesCommonEnds(currentCurve, nextCurve, iStart, iEnd) Then
                    startPoint = currentCurve.GetEndPoint((iStart + 1) Mod 2)
                    otherPoint = currentCurve.GetEndPoint(iStart)
                Else
                    Continue For ' next curve of Loop
                End If

            Else ' try to check if the next element connects the previous
                If CydeRenGeom.SameDBXYZs(currentCurve.GetEndPoint(0), otherPoint, 0.01) Then
                    startPoint = currentCurve.GetEndPoint(0)
                    otherPoint = currentCurve.GetEndPoint(1)
                Else
                    startPoint = currentCurve.GetEndPoint(1)
                    otherPoint = currentCurve.GetEndPoint(0)
                End If

            End If

            aFloor.X(i) = startPoint.X
            aFloor.y(i) = startPoint.Y
            aFloor.z(i) = startPoint.Z

            If newcurvenr = 0 Then ' has no points from previous
                'save start new area
                areaNr += 1
                ' Areas are 1-based, and ReDim Preserve keeps the loops already filled.
                ReDim Preserve aFloor.Areas(areaNr)
                aFloor.NumberAreas = areaNr
                areaStartPt = startPoint
            End If
            arcno = 0 ' this is default

            Dim tessPoints As List(Of XYZ)

            ' ImportOneArc is called once per arc, and its number goes on the arc's first point
            ' only.
            If TypeOf currentCurve Is Arc Then
                Dim arcCurve As Arc = TryCast(currentCurve, Arc)
                arcno = ImportOneArc(arcCurve)

                ' create new list with start and end point
                ' arcno will be set to zero for the last one because this is arc end
                ' and expect the start point of new element

                Dim lst As New List(Of XYZ)
                ' An arc contributes only its two endpoints; the check below puts them in walking
                ' order.
                ' The arc shape is carried by the number from ImportOneArc.
                lst.Add(currentCurve.GetEndPoint(0))
                lst.Add(currentCurve.GetEndPoint(1))
                tessPoints = lst
            Else ' line curve
                ' Non-arc curves are sampled by Tessellate, so curved non-arc edges give several
                ' points each.
                tessPoints = New List(Of XYZ)(currentCurve.Tessellate())
            End If
            ' Reversal compares only the first point with startPoint, using the same 0.01
            ' tolerance.
            If Not CydeRenGeom.SameDBXYZs(tessPoints(0), startPoint, 0.01) Then tessPoints.Reverse()

            For j As Int32 = 0 To tessPoints.Count - 1

                ' newcurvenr doubles as the running point count of the current area. Here it also
                ' keeps counting across the curves of one loop.
                newcurvenr += 1
                aFloor.Areas(areaNr).NumberPoints = newcurvenr
                ReDim Preserve aFloor.Areas(areaNr).Ptx(newcurvenr)
                ReDim Preserve aFloor.Areas(areaNr).Pty(newcurvenr)
                ReDim Preserve aFloor.Areas(areaNr).Ptz(newcurvenr)

                ReDim Preserve aFloor.Areas(areaNr).arcNo(newcurvenr)

                With aFloor.Areas(areaNr)
                    .Ptx(newcurvenr) = tessPoints(j).X
                    .Pty(newcurvenr) = tessPoints(j).Y
                    .Ptz(newcurvenr) = tessPoints(j).Z

                    If j > 0 Then
                        ' Tags: the first point of a curve gets arcno (0 for lines), interior
                        ' tessellation points get -1, and the last point gets 0. An arc therefore
                        ' yields [n, 0], and a line yields [0, 0].
                        .arcNo(newcurvenr) = If(j = tessPoints.Count - 1, 0, -1)
                    Else ' The order of importing conforms the order of description in String of boundary points
                        .arcNo(newcurvenr) = arcno
                    End If

                End With
            Next
            ' Closing the loop makes the next curve start a new area.
            If CydeRenGeom.SameDBXYZs(areaStartPt, otherPoint, 0.01) Then newcurvenr = 0 ' indicate new loop

        Next

    End Sub
    ''' <summary>
    ''' Builds a single area from an unordered CurveArray. Each chained curve contributes one point,
    ''' its start in walking order, to both X/y/z and Areas(1). The closing point is not repeated.
    ''' </summary>
    Private Sub SetFloorOpenArea(ByRef aFloor As rvtFloors, ByVal openCurves As Autodesk.Revit.DB.CurveArray)
        ' openCurves ==> returns list of curves arranged in sequence and mark their reversed order
        Dim reversals As New List(Of Boolean)
        Dim curves As List(Of Autodesk.Revit.DB.Curve) = ArrangeCurvesInSequence(openCurves, reversals)

        ' Preserve keeps any existing first area data, while NumberAreas is forced to 1 and extra
        ' areas are dropped from the count.
        ReDim Preserve aFloor.Areas(1)

        aFloor.NumberAreas = 1 ' only one hole allowed in the floor, but holes can have complex shapes

        aFloor.NumberPoints = curves.Count
        ' One extra slot past the last point is zeroed at the end as a separator.
        ReDim aFloor.X(aFloor.NumberPoints + 1)
        ReDim aFloor.y(aFloor.NumberPoints + 1)
        ReDim aFloor.z(aFloor.NumberPoints + 1)

        aFloor.Areas(1).NumberPoints = aFloor.NumberPoints ' NumberPoints doesn't count last point including start point
        ReDim Preserve aFloor.Areas(1).Ptx(aFloor.NumberPoints)
        ReDim Preserve aFloor.Areas(1).Pty(aFloor.NumberPoints)
        ReDim Preserve aFloor.Areas(1).Ptz(aFloor.NumberPoints)
        ' allocate space for arcs
        ReDim Preserve aFloor.Areas(1).arcNo(aFloor.NumberPoints)

        ' export the first floor with holes
        For i As Int32 = 0 To curves.Count - 1
            Dim aCurve As Autodesk.Revit.DB.Curve = curves(i)

            ' A reversed curve is walked from end 1, so that end becomes its start point.
            Dim newPt As XYZ = If(reversals(i), aCurve.GetEndPoint(1), aCurve.GetEndPoint(0))

            aFloor.X(i + 1) = newPt.X
            aFloor.y(i + 1) = newPt.Y
            aFloor.z(i + 1) = newPt.Z

            aFloor.Areas(1).Ptx(i + 1) = newPt.X
            aFloor.Areas(1).Pty(i + 1) = newPt.Y
            aFloor.Areas(1).Ptz(i + 1) = newPt.Z

            If TypeOf aCurve Is Arc Then
                Dim arcCurve As Arc = aCurve
                ' The arc number sits on the arc's start point, and straight edges get 0.
                aFloor.Areas(1).arcNo(i + 1) = ImportOneArc(arcCurve)
            Else
                aFloor.Areas(1).arcNo(i + 1) = 0
            End If

        Next

        ' last points of all floors must be separator with zero in it
        aFloor.X(aFloor.NumberPoints + 1) = 0.0
        aFloor.y(aFloor.NumberPoints + 1) = 0.0
        aFloor.z(aFloor.NumberPoints + 1) = 0.0

    End Sub

    ''' <summary>
    ''' Greedy chaining: it starts from the first curve unreversed, and repeatedly takes the first
    ''' remaining curve that touches the current leading end. Curves never reached are left out.
    ''' reversals gets one flag per returned curve, True when the curve is walked from end 1.
    ''' </summary>
    Private Function ArrangeCurvesInSequence(ByVal openCurves As Autodesk.Revit.DB.CurveArray, ByVal reversals As List(Of Boolean)) As List(Of Autodesk.Revit.DB.Curve)

        Dim RetCurves As New List(Of Autodesk.Revit.DB.Curve)

        reversals.Clear()
        ' return List of curves arranged in sequence and mark their reversed order
        ' reversals identifies curves with startpoint = Curve.GetEndPoint(1)
        Dim curves As New List(Of Autodesk.Revit.DB.Curve)
        For idx As Integer = 0 To openCurves.Size - 1
            curves.Add(openCurves.Item(idx))
        Next

        ' An empty array makes this index throw.
        Dim aCurve As Autodesk.Revit.DB.Curve = curves(0)
        Dim reversed As Boolean = False

        Do While curves.Count >= 1
            ' Despite its name, startPoint is the leading end the next curve must touch: end 1 for
            ' a forward curve, end 0 for a reversed one.
            Dim startPoint As Autodesk.Revit.DB.XYZ = If(reversed, aCurve.GetEndPoint(0), aCurve.GetEndPoint(1))
            ' The curve is removed before searching, so it cannot match itself.
            curves.Remove(aCurve)
            ' get next curve in sequence
            Dim b1 As Boolean = False

            Dim i1 As Integer = 0

            Dim bGo As Boolean = False
            ' is index of next element which seems to connect
            For i As Integer = 0 To curves.Count - 1
                Dim currCurve As Autodesk.Revit.DB.Curve = curves(i)
                Dim stPoint As Autodesk.Revit.DB.XYZ = currCurve.GetEndPoint(0)
                Dim otherPoint As Autodesk.Revit.DB.XYZ = currCurve.GetEndPoint(1)
                ' A match at end 0 keeps the next curve forward, and a match at end 1 marks it
                ' reversed.
                If CydeRenGeom.SameDBXYZs(stPoint, startPoint, 0.01) Then
                    bGo = True
                    b1 = False
                    Exit For
                ElseIf CydeRenGeom.SameDBXYZs(otherPoint, startPoint, 0.01) Then
                    bGo = True
                    b1 = True
                    Exit For
                End If
                ' i1 counts the non-matching curves before the match, so it ends equal to the
                ' matched index.
                i1 += 1
            Next

            RetCurves.Add(aCurve)
            reversals.Add(reversed)
            ' This exits when no remaining curve touches the leading end, including when the list
            ' has just been emptied.
            If Not bGo Then Exit Do ' error finding the next curve
            aCurve = curves(i1)
            reversed = b1
        Loop

        Return RetCurves

    End Function
    ''' <summary>
    ''' Tests the four end pairs in a fixed order, and the first match within 0.01 wins. For
    ''' example, (0,0)-(1,0) against (1,0)-(1,1) fails cases 1 and 2 and returns i1 = 1, i2 = 0.
    ''' Callers then take end (1+1) Mod 2 = 0 as the start. On False, i1 and i2 keep their incoming
    ''' values.
    ''' </summary>
    Friend Function CurvesCommonEnds(ByVal curve1 As Curve, ByVal curve2 As Curve, ByRef i1 As Integer, ByRef i2 As Integer) As Boolean
        ' if curves have one common end, this function returns two index values indicating
        ' the end index values they have in common ends
        If curve1 Is Nothing Or curve2 Is Nothing Then
            ' A missing curve, such as the nonexistent successor of the last curve, counts as
            ' having no common end.
            Return False
        Else
            ' find if there are common ends Or, if not, return False
            Dim start1 As Autodesk.Revit.DB.XYZ = curve1.GetEndPoint(0)
            Dim end1 As Autodesk.Revit.DB.XYZ = curve1.GetEndPoint(1)
            Dim start2 As Autodesk.Revit.DB.XYZ = curve2.GetEndPoint(0)
            Dim end2 As Autodesk.Revit.DB.XYZ = curve2.GetEndPoint(1)
            ' check possible cases (4)
            ' case 1 - curve1(0) = curve2(0)
            If CydeRenGeom.SameDBXYZs(start1, start2, 0.01) Then
                i1 = 0 : i2 = 0 : Return True
            End If

            ' case 2 - curve1(0) = curve2(1)
            If CydeRenGeom.SameDBXYZs(start1, end2, 0.01) Then
                i1 = 0 : i2 = 1 : Return True
            End If

            ' case 3 - curve1(1) = curve2(0)
            If CydeRenGeom.SameDBXYZs(end1, start2, 0.01) Then
                i1 = 1 : i2 = 0 : Return True
            End If

            ' case 4 - curve1(1) = curve2(1)
            If CydeRenGeom.SameDBXYZs(end1, end2, 0.01) Then
                i1 = 1 : i2 = 1 : Return True
            End If
            Return False
        End If
    End Function

#End Region

End Module
