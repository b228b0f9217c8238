' Copies Revit area loads, load combinations, levels and walls into 1-based records in the
' module's shared project arrays, one element per call. Each ImportOne function first adds an XML
' main element. It then raises the matching counter and fills the record at that index inside a
' Try. On an exception it reports a warning and lowers the counter so that the next call reuses
' the index. Area loads keep only the loop that IndexOfLargestAreaLoadLoop picks, and walls split
' their analytical curves into closed point areas while tracking their Z range. The progress lines
' in sForm's activity list are refreshed only after a record succeeds.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.Architecture

Partial Module modExport



    ''' <summary>
    ''' Returns False for a null load or when any step throws, and True once the record at the new
    ''' index is complete. The curve arrays come from the largest loop only. LoadX/Y/Z hold either a
    ''' load averaged over a linear field or the plain Force1 vector.
    ''' </summary>
    Private Function ImportOneAreaLoad(ByRef areaLoadItem As AreaLoad) As Boolean
        Dim PtAx As Double, PtAy As Double, PtAz As Double
        Dim PtBx As Double, PtBy As Double, PtBz As Double
        Dim PtCx As Double, PtCy As Double, PtCz As Double
        Dim AoffsetX As Double, AoffsetY As Double, AoffsetZ As Double
        Dim BoffsetX As Double, BoffsetY As Double, BoffsetZ As Double
        Dim CoffsetX As Double, CoffsetY As Double, CoffsetZ As Double

        Dim OffsetX As Double, OffsetY As Double, OffsetZ As Double
        Dim AverageOffsetx As Double, AverageOffsetY As Double, AverageOffsetZ As Double
        ' Force0, ForceA and ForceB carry one force component at the three reference points at a
        ' time, so they are reused for each axis.
        Dim Force0 As Double, ForceA As Double, ForceB As Double

        If areaLoadItem Is Nothing Then
            ImportOneAreaLoad = False
            Exit Function
        End If

        XMLMainElementAdd("AreaLoad", "13", 0, Nothing, Nothing)
        ' The count rises before the record is filled. A record whose export throws gives its slot
        ' back but keeps its XML element.
        NumberRevitProjectAreaLoads += 1
        Try
            ' The With block writes into the slot at the count that was just raised. The record's
            ' arrays are 1-based, and index 0 is left unused.
            With RevitProjectAreaLoads(NumberRevitProjectAreaLoads)
                .GUIDS.RevitGUID = areaLoadItem.UniqueId
                .ID = areaLoadItem.Id.IntegerValue
                .LoadCaseName = areaLoadItem.LoadCaseName
                .NumberRefPoints = areaLoadItem.NumRefPoints
                RevitDBUtils.RetrieveLoadETABSGUID(areaLoadItem, .GUIDS.ETABSGUID)

                ' the largest one in terms of area
                Dim largestLoopIndex As Integer = IndexOfLargestAreaLoadLoop(areaLoadItem)

                ' Points of every curve in the loop are appended in order. Tessellation includes
                ' each curve's end points, so a corner shared by two curves appears twice in the
                ' arrays.
                Dim loopCurves_NumberCurvePoints As Integer = 0
                For j = 0 To areaLoadItem.NumCurves(largestLoopIndex) - 1
                    Dim loopCurve As Curve = areaLoadItem.Curve(largestLoopIndex, j)
                    Dim loopCurvePoints As New List(Of XYZ)(loopCurve.Tessellate())
                    loopCurves_NumberCurvePoints = loopCurvePoints.Count

                    ' for major axis arc handling
                    Dim arcSignX As Integer = 0
                    ' Only arcs get a marker from ImportOneArc; other curve types keep 0. That
                    ' value is written into ForceX for every tessellated point of the curve, so
                    ' ForceX carries a per-point arc marker here, not a force.
                    If TypeOf (loopCurve) Is Arc Then
                        Dim arcCurve As Arc = TryCast(loopCurve, Arc)
                        arcSignX = ImportOneArc(arcCurve)
                    End If
                    ' Each ReDim Preserve grows the arrays so the new points fit after those
                    ' already held. For example, with 5 points held and a curve tessellated to 3,
                    ' the arrays become 0..8 and the new points go to 6, 7 and 8.
                    ReDim Preserve .CurvePointX(.NumberCurvePoints + loopCurves_NumberCurvePoints)
                    ReDim Preserve .CurvePointy(.NumberCurvePoints + loopCurves_NumberCurvePoints)
                    ReDim Preserve .CurvePointz(.NumberCurvePoints + loopCurves_NumberCurvePoints)
                    ReDim Preserve .ForceX(.NumberCurvePoints + loopCurves_NumberCurvePoints)
                    For m As Integer = 1 To loopCurves_NumberCurvePoints
                        .CurvePointX(.NumberCurvePoints + m) = loopCurvePoints(m - 1).X
                        .CurvePointy(.NumberCurvePoints + m) = loopCurvePoints(m - 1).Y
                        .CurvePointz(.NumberCurvePoints + m) = loopCurvePoints(m - 1).Z
                        .ForceX(.NumberCurvePoints + m) = arcSignX
                    Next
                    .NumberCurvePoints += loopCurves_NumberCurvePoints
                Next

                ' A plain ReDim, without Preserve, resets these arrays. ForceY and ForceZ are
                ' sized to the point count but are not filled in this function.
                ReDim .RefPointX(.NumberRefPoints)
                ReDim .RefPointy(.NumberRefPoints)
                ReDim .RefPointZ(.NumberRefPoints)
                ReDim .ForceY(.NumberCurvePoints)
                ReDim .ForceZ(.NumberCurvePoints)
                .Force1x = areaLoadItem.Force1.X
                .Force1y = areaLoadItem.Force1.Y
                .Force1z = areaLoadItem.Force1.Z
                .Force2x = areaLoadItem.Force2.X
                .Force2y = areaLoadItem.Force2.Y
                .Force2z = areaLoadItem.Force2.Z
                .Force3x = areaLoadItem.Force3.X
                .Force3y = areaLoadItem.Force3.Y
                .Force3z = areaLoadItem.Force3.Z

                ' reference point is used to find area load force on each point
                For i = 1 To .NumberRefPoints
                    ' Reference points are copied shifted by one, so RefPoint(0) lands at index 1.
                    .RefPointX(i) = areaLoadItem.RefPoint(i - 1).X
                    .RefPointy(i) = areaLoadItem.RefPoint(i - 1).Y
                    .RefPointZ(i) = areaLoadItem.RefPoint(i - 1).Z
                Next

                ' Exactly three reference points define a load that varies over the plane. Any
                ' other count falls back to the uniform Force1 vector.
                If .NumberRefPoints = 3 Then

                    PtAx = areaLoadItem.RefPoint(0).X
                    PtAy = areaLoadItem.RefPoint(0).Y
                    PtAz = areaLoadItem.RefPoint(0).Z
                    PtBx = areaLoadItem.RefPoint(1).X
                    PtBy = areaLoadItem.RefPoint(1).Y
                    PtBz = areaLoadItem.RefPoint(1).Z
                    PtCx = areaLoadItem.RefPoint(2).X
                    PtCy = areaLoadItem.RefPoint(2).Y
                    PtCz = areaLoadItem.RefPoint(2).Z

                    Force0 = .Force1x
                    ForceA = .Force2x
                    ForceB = .Force3x
                    ' Solved separately for each axis. The three outputs are used below as the
                    ' coefficients of x, y and z for that force component.
                    CydeRenGeom.SolveForLoadingCoeff(PtAx, PtAy, PtAz, Force0, PtBx, PtBy, PtBz, ForceA, PtCx, PtCy, PtCz, ForceB, AoffsetX, BoffsetX, CoffsetX)

                    Force0 = .Force1y
                    ForceA = .Force2y
                    ForceB = .Force3y
                    CydeRenGeom.SolveForLoadingCoeff(PtAx, PtAy, PtAz, Force0, PtBx, PtBy, PtBz, ForceA, PtCx, PtCy, PtCz, ForceB, AoffsetY, BoffsetY, CoffsetY)

                    Force0 = .Force1z
                    ForceA = .Force2z
                    ForceB = .Force3z
                    CydeRenGeom.SolveForLoadingCoeff(PtAx, PtAy, PtAz, Force0, PtBx, PtBy, PtBz, ForceA, PtCx, PtCy, PtCz, ForceB, AoffsetZ, BoffsetZ, CoffsetZ)

                    AverageOffsetx = 0.0#
                    AverageOffsetY = 0.0#
                    AverageOffsetZ = 0.0#

                    ' For each axis, the load at a curve point is x*A + y*B + z*C, with no
                    ' constant term, and the mean over all points becomes the record's load.
                    ' Example: X coefficients (1, 0, 0) with curve points at x = 0 and x = 2 give
                    ' offsets 0 and 2, so LoadX = 1.
                    For i = 1 To .NumberCurvePoints
                        OffsetX = (.CurvePointX(i) * AoffsetX + .CurvePointy(i) * BoffsetX + .CurvePointz(i) * CoffsetX)
                        OffsetY = (.CurvePointX(i) * AoffsetY + .CurvePointy(i) * BoffsetY + .CurvePointz(i) * CoffsetY)
                        OffsetZ = (.CurvePointX(i) * AoffsetZ + .CurvePointy(i) * BoffsetZ + .CurvePointz(i) * CoffsetZ)
                        AverageOffsetx = AverageOffsetx + OffsetX
                        AverageOffsetY = AverageOffsetY + OffsetY
                        AverageOffsetZ = AverageOffsetZ + OffsetZ
                    Next i
                    ' With zero curve points this is 0/0 in Double arithmetic, which yields NaN
                    ' rather than throwing. Duplicated corner points count twice in the mean.
                    AverageOffsetx = AverageOffsetx / .NumberCurvePoints
                    AverageOffsetY = AverageOffsetY / .NumberCurvePoints
                    AverageOffsetZ = AverageOffsetZ / .NumberCurvePoints
                Else

                    ' A uniform load takes the first force vector directly.
                    AverageOffsetx = .Force1x
                    AverageOffsetY = .Force1y
                    AverageOffsetZ = .Force1z

                End If

                ' The area is taken over the concatenated points, including the duplicated
                ' corners, in the order the curves were read.
                .area = CydeRenGeom.PolygonArea3D(.NumberCurvePoints, .CurvePointX, .CurvePointy, .CurvePointz)
                .LoadX = AverageOffsetx
                .LoadY = AverageOffsetY
                .LoadZ = AverageOffsetZ


            End With

        Catch ex As Exception
            ' On failure the slot is cleared and given back, and the progress line is not updated.
            AddWarning(ex.Message, areaLoadItem.Id.IntegerValue, "export area load")
            RevitProjectAreaLoads(NumberRevitProjectAreaLoads) = Nothing
            NumberRevitProjectAreaLoads -= 1
            ImportOneAreaLoad = False
            Exit Function
        End Try

        ' The refresh is throttled to the first record, every fifth one and the last one expected.
        ' For example, with MaxRevitAreaLoads = 12 it refreshes at 1, 5, 10 and 12.
        If NumberRevitProjectAreaLoads = 1 Or NumberRevitProjectAreaLoads Mod 5 = 0 Or NumberRevitProjectAreaLoads = MaxRevitAreaLoads Then
            sForm.lstActivity.Items(11) = "  Total Area Loads Processed...(" & Trim(Str(NumberRevitProjectAreaLoads)) & "/" & Trim(Str(MaxRevitAreaLoads)) & ")"
            sForm.lstActivity.Refresh()
        End If

        ImportOneAreaLoad = True

    End Function

    ''' <summary>
    ''' Find index of a loop that has the largest area in area load
    ''' </summary>
    Friend Function IndexOfLargestAreaLoadLoop(areaLoadItem As AreaLoad) As Integer
        ' Each loop is flattened into its own 1-based point arrays, the same way as in
        ' ImportOneAreaLoad, and its absolute area is kept in loopAreas. With no loops the array
        ' is empty, the body never runs, and the function returns its default of 0.
        Dim loopAreas(areaLoadItem.NumLoops - 1) As Double
        For n As Integer = 0 To areaLoadItem.NumLoops - 1
            Dim loopCurves_PolygonPointX(0) As Double
            Dim loopCurves_PolygonPointY(0) As Double
            Dim loopCurves_PolygonPointZ(0) As Double
            Dim loopCurves_NumberCurvePoints As Integer = 0
            For i As Integer = 0 To areaLoadItem.NumCurves(n) - 1
                Dim loopCurve As Curve = areaLoadItem.Curve(n, i)

                Dim loopCurvePoints As New List(Of XYZ)(loopCurve.Tessellate())

                ReDim Preserve loopCurves_PolygonPointX(loopCurves_NumberCurvePoints + loopCurvePoints.Count)
                ReDim Preserve loopCurves_PolygonPointY(loopCurves_NumberCurvePoints + loopCurvePoints.Count)
                ReDim Preserve loopCurves_PolygonPointZ(loopCurves_NumberCurvePoints + loopCurvePoints.Count)
                For m As Integer = 1 To loopCurvePoints.Count
                    loopCurves_PolygonPointX(loopCurves_NumberCurvePoints + m) = loopCurvePoints(m - 1).X
                    loopCurves_PolygonPointY(loopCurves_NumberCurvePoints + m) = loopCurvePoints(m - 1).Y
                    loopCurves_PolygonPointZ(loopCurves_NumberCurvePoints + m) = loopCurvePoints(m - 1).Z
                Next
                loopCurves_NumberCurvePoints += loopCurvePoints.Count
            Next

            loopAreas(n) = Math.Abs(CydeRenGeom.PolygonArea3D(loopCurves_NumberCurvePoints, loopCurves_PolygonPointX, loopCurves_PolygonPointY, loopCurves_PolygonPointZ)) ' CCW might change the +/- of area value, so we need to take absolute value

            If n = 0 Then
                IndexOfLargestAreaLoadLoop = n
            Else
                ' The strict greater-than keeps the earlier index on ties. For example, areas 4, 9
                ' and 9 give index 1.
                If loopAreas(n) > loopAreas(IndexOfLargestAreaLoadLoop) Then
                    IndexOfLargestAreaLoadLoop = n
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Copies the name and the paired factor and case-name lists. Unlike the area-load and wall
    ''' paths, the Catch here only lowers the counter, so the slot keeps whatever was written until
    ''' the next call overwrites it.
    ''' </summary>
    Private Function ImportOneLoadCombo(ByRef loadCombo As LoadCombination) As Boolean

        If loadCombo Is Nothing Then
            ImportOneLoadCombo = False
            Exit Function
        End If

        ' The element is added before the count rises, so it remains even when filling the record
        ' fails.
        XMLMainElementAdd("LoadCombo", "10", 0, Nothing, Nothing)
        NumberRevitProjectLoadCombos += 1
        Try
            With RevitProjectLoadCombos(NumberRevitProjectLoadCombos)
                .GUIDS.RevitGUID = loadCombo.UniqueId
                .ID = loadCombo.Id.IntegerValue
                .Name = loadCombo.Name
                .NumberLoadCases = loadCombo.NumberOfComponents

                ' Factors(i) and LoadCases(i) pair up by index from 1. A combination with two
                ' components gives arrays 0..2 with entries at 1 and 2.
                ReDim .Factors(.NumberLoadCases)
                ReDim .LoadCases(.NumberLoadCases)

                For i = 1 To .NumberLoadCases
                    .Factors(i) = loadCombo.Factor(i - 1)
                    .LoadCases(i) = loadCombo.CombinationCaseName(i - 1)
                Next i

            End With
        Catch ex As Exception
            AddWarning(ex.Message, loadCombo.Id.IntegerValue, "export load combo")
            NumberRevitProjectLoadCombos -= 1
            ImportOneLoadCombo = False
            Exit Function
        End Try

        ' Unlike areas and walls, this progress line is refreshed after every successful
        ' combination.
        sForm.lstActivity.Items(12) = "  Total Load Combos Processed...(" & Trim(Str(NumberRevitProjectLoadCombos)) & "/" & Trim(Str(MaxRevitLoadCombos)) & ")"
        sForm.lstActivity.Refresh()

        ImportOneLoadCombo = True

    End Function

    ''' <summary>
    ''' Copies the identity, name and elevation of one level. A failure lowers the counter and
    ''' returns False, and the progress line is refreshed on every success.
    ''' </summary>
    Private Function ImportOneLevel(ByRef levelItem As Level) As Boolean

        If levelItem Is Nothing Then
            ImportOneLevel = False
            Exit Function
        End If

        XMLMainElementAdd("Level", "1", 0, Nothing, Nothing)

        NumberRevitProjectLevels += 1
        Try
            With RevitProjectLevels(NumberRevitProjectLevels)
                .GUIDS.RevitGUID = levelItem.UniqueId
                .ID = levelItem.Id.IntegerValue
                .Name = levelItem.Name
                .Elevation = levelItem.Elevation
            End With
        Catch ex As Exception
            AddWarning(ex.Message, levelItem.Id.IntegerValue, "export level")
            NumberRevitProjectLevels -= 1
            ImportOneLevel = False
            Exit Function
        End Try

        sForm.lstActivity.Items(2) = "  Total Levels Processed...(" & Trim(Str(NumberRevitProjectLevels)) & "/" & Trim(Str(MaxRevitLevels)) & ")"
        sForm.lstActivity.Refresh()
        ImportOneLevel = True


    End Function

    ''' <summary>
    ''' Returns False without adding an XML element or changing the counter when the wall has no
    ''' analytical model. Otherwise it fills point arrays, closed point areas, the footing flag, the
    ''' thickness, the section name and the layers, in that order.
    ''' </summary>
    Private Function ImportOneWall(ByRef Wallx As Wall) As Boolean

        Dim IndiceCurve As Integer
        Dim ZBase As Double
        Dim ZMax As Double
        Dim arcValue As Integer

        Dim XPrev As Double
        Dim yPrev As Double
        Dim zPrev As Double

        Dim ArearPlaneNumber As Integer, Areaptnumber As Integer


        ' In Revit Wall is a physical wall, which has a thickness.
        ' As no thickness is accepted by ZenleLix, the physical wall must be translated in a Wall Layer with a thickness.
        ' Layer center will be used to draw corresponding lines in ZenleLix model. The physical wall will be represented
        ' by a structural Wall located in a selected Layer, having a suitable thickness.

        Dim wallAnalyticalModel As AnalyticalModel = Wallx.GetAnalyticalModel()
        ' The check comes before the XML element and the counter, so a wall without an analytical
        ' model leaves no trace in the output.
        If wallAnalyticalModel Is Nothing Then
            ImportOneWall = False
            Exit Function
        End If

        XMLMainElementAdd("Wall", "2", 0, Nothing, Nothing)

        NumberRevitProjectWalls += 1

        Try
            With RevitProjectWalls(NumberRevitProjectWalls)

                ArearPlaneNumber = 0
                Areaptnumber = 0

                .GUIDS.RevitGUID = Wallx.UniqueId
                .ID = Wallx.Id.IntegerValue
                .Name = Wallx.Name
                .GUIDS.ETABSGUID = RevitDBUtils.RetrieveETABSGUID(Wallx)

                ' The active analytical curves feed both the flat start-point arrays and the
                ' grouped Areas.
                Dim curvesOfSpace As IList(Of Autodesk.Revit.DB.Curve) = wallAnalyticalModel.GetCurves(AnalyticalCurveType.ActiveCurves)
                .NumberPoints = curvesOfSpace.Count
                GC.Collect()
                GC.WaitForPendingFinalizers()

                ' X, y and z hold the start point of each curve at index curve+1. The end point of
                ' the last curve is not stored here.
                ReDim .X(curvesOfSpace.Count)
                ReDim .y(curvesOfSpace.Count)
                ReDim .z(curvesOfSpace.Count)

                .Thickness = Wallx.Width

                ArearPlaneNumber = 0
                Areaptnumber = 0

                ' Areaptnumber counts points in the current area. When it is 0, the curve opens a
                ' new area and its start point is kept in XPrev/yPrev/zPrev to detect closure.
                For IndiceCurve = 0 To curvesOfSpace.Count - 1

                    Dim analyticalCurve As Curve = curvesOfSpace.Item(IndiceCurve)

                    Dim startPoint As XYZ = analyticalCurve.GetEndPoint(0)
                    .X(IndiceCurve + 1) = startPoint.X
                    .y(IndiceCurve + 1) = startPoint.Y
                    .z(IndiceCurve + 1) = startPoint.Z

                    If Areaptnumber = 0 Then
                        ArearPlaneNumber += 1
                        ReDim Preserve .Areas(ArearPlaneNumber)
                        .NumberAreas = ArearPlaneNumber
                        XPrev = startPoint.X
                        yPrev = startPoint.Y
                        zPrev = startPoint.Z
                    End If
                    Dim endPoint As XYZ = analyticalCurve.GetEndPoint(1)

                    ' Lines and arcs each take two slots. The start point is marked with
                    ' ImportOneArc's value for an arc or 0 for a line, and the end point is marked
                    ' -1. For example, a closed rectangle of four lines fills one area with 8
                    ' points.
                    If TypeOf (analyticalCurve) Is Line Or TypeOf (analyticalCurve) Is Arc Then
                        ReDim Preserve .Areas(ArearPlaneNumber).Ptx(Areaptnumber + 2)
                        ReDim Preserve .Areas(ArearPlaneNumber).Pty(Areaptnumber + 2)
                        ReDim Preserve .Areas(ArearPlaneNumber).Ptz(Areaptnumber + 2)
                        ReDim Preserve .Areas(ArearPlaneNumber).arcNo(Areaptnumber + 2)
                        .Areas(ArearPlaneNumber).NumberPoints += 2
                        Areaptnumber += 1

                        If TypeOf (analyticalCurve) Is Arc Then
                            Dim arcCurve As Arc = TryCast(analyticalCurve, Arc)
                            arcValue = ImportOneArc(arcCurve)
                            .Areas(ArearPlaneNumber).arcNo(Areaptnumber) = arcValue
                        Else
                            .Areas(ArearPlaneNumber).arcNo(Areaptnumber) = 0
                        End If

                        .Areas(ArearPlaneNumber).Ptx(Areaptnumber) = startPoint.X
                        .Areas(ArearPlaneNumber).Pty(Areaptnumber) = startPoint.Y
                        .Areas(ArearPlaneNumber).Ptz(Areaptnumber) = startPoint.Z


                        ' The very first point of the first area seeds ZBase and ZMax, and every
                        ' later point can only widen that range.
                        If ArearPlaneNumber = 1 And Areaptnumber = 1 Then
                            SetWallMinZAndMaxZ(startPoint, ZBase, ZMax)
                        Else
                            ReSetWallMinZAndMaxZ(startPoint, ZBase, ZMax)
                        End If

                        Areaptnumber += 1
                        .Areas(ArearPlaneNumber).Ptx(Areaptnumber) = endPoint.X
                        .Areas(ArearPlaneNumber).Pty(Areaptnumber) = endPoint.Y
                        .Areas(ArearPlaneNumber).Ptz(Areaptnumber) = endPoint.Z
                        .Areas(ArearPlaneNumber).arcNo(Areaptnumber) = -1
                        ReSetWallMinZAndMaxZ(endPoint, ZBase, ZMax)
                    Else
                        ' Other curve types are tessellated into the same area. Their first point
                        ' is marked 0 and the rest -1.
                        Dim arcPolyline As New List(Of XYZ)(analyticalCurve.Tessellate())
                        Dim nPoint As Integer = arcPolyline.Count
                        ReDim Preserve .Areas(ArearPlaneNumber).Ptx(Areaptnumber + nPoint)
                        ReDim Preserve .Areas(ArearPlaneNumber).Pty(Areaptnumber + nPoint)
                        ReDim Preserve .Areas(ArearPlaneNumber).Ptz(Areaptnumber + nPoint)
                        ReDim Preserve .Areas(ArearPlaneNumber).arcNo(Areaptnumber + nPoint)
                        .Areas(ArearPlaneNumber).NumberPoints += nPoint
                        For i = 0 To arcPolyline.Count - 1
                            Areaptnumber += 1
                            .Areas(ArearPlaneNumber).Ptx(Areaptnumber) = arcPolyline(i).X
                            .Areas(ArearPlaneNumber).Pty(Areaptnumber) = arcPolyline(i).Y
                            .Areas(ArearPlaneNumber).Ptz(Areaptnumber) = arcPolyline(i).Z

                            If i > 0 Then
                                .Areas(ArearPlaneNumber).arcNo(Areaptnumber) = -1
                            Else
                                .Areas(ArearPlaneNumber).arcNo(Areaptnumber) = 0
                            End If

                            If ArearPlaneNumber = 1 And Areaptnumber = 1 Then
                                SetWallMinZAndMaxZ(arcPolyline.Item(i), ZBase, ZMax)
                            Else
                                ReSetWallMinZAndMaxZ(arcPolyline.Item(i), ZBase, ZMax)
                            End If
                        Next i
                    End If

                    ' When a curve ends where the current area started, the area is closed and the
                    ' next curve opens a new one. Two separate closed loops therefore give two
                    ' areas.
                    If CydeRenGeom.SamePoints(XPrev, yPrev, zPrev, endPoint.X, endPoint.Y, endPoint.Z) Then
                        Areaptnumber = 0
                    End If

                Next IndiceCurve

                ' The Z span is multiplied by 12 and compared with 0.1. A span up to 0.1/12, about
                ' 0.0083, marks the wall as a footing, and anything taller clears the flag.
                If Math.Abs((ZMax - ZBase)) * 12.0 > 0.1 Then
                    .isFooting = False
                Else
                    .isFooting = True
                End If

                RevitProjectWalls(NumberRevitProjectWalls).Thickness = Wallx.Width

                ' The section name falls back to an empty string when the wall has no type.
                RevitProjectWalls(NumberRevitProjectWalls).Section.Name = If(Wallx.WallType IsNot Nothing, Wallx.WallType.Name, "")

                ' Layers are read after the geometry and written into the same record at the
                ' current count.
                ImportWallLayers(Wallx, RevitProjectWalls(NumberRevitProjectWalls))

            End With
        Catch ex As Exception
            AddWarning(ex.Message, Wallx.Id.IntegerValue, "export wall")
            ' On failure the slot is cleared and given back, so the next wall reuses this index.
            RevitProjectWalls(NumberRevitProjectWalls) = Nothing
            NumberRevitProjectWalls -= 1
            ImportOneWall = False
            Exit Function
        End Try

        ' Refreshed on the first wall, every fifth one and the last one expected, as for area
        ' loads.
        If (NumberRevitProjectWalls = 1 Or NumberRevitProjectWalls Mod 5 = 0 Or NumberRevitProjectWalls = MaxRevitWalls) Then
            sForm.lstActivity.Items(5) = "  Total Walls Processed...(" & Trim(Str(NumberRevitProjectWalls)) & "/" & Trim(Str(MaxRevitWalls)) & ")"
            sForm.lstActivity.Refresh()
        End If

        ImportOneWall = True

    End Function

    ''' <summary>
    ''' wall axis is the line path with the minimum Z and maxium Z
    ''' </summary>
    Private Sub SetWallMinZAndMaxZ(pt As XYZ, ByRef minz As Double, ByRef MaxZ As Double)
        ' Seeds both bounds with the same Z, so later calls to ReSetWallMinZAndMaxZ can only widen
        ' them.
        minz = pt.Z
        MaxZ = pt.Z
    End Sub

    ''' <summary>
    ''' Widens the range to include pt.Z. The result does not depend on the order in which points
    ''' arrive.
    ''' </summary>
    Private Sub ReSetWallMinZAndMaxZ(pt As XYZ, ByRef minz As Double, ByRef MaxZ As Double)
        minz = Math.Min(pt.Z, minz)
        MaxZ = Math.Max(pt.Z, MaxZ)
    End Sub


End Module
