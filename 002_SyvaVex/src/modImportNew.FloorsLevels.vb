' Turns imported floor, opening and level records into Revit elements in the active document. A
' floor gets a type picked from m_FloorTypesList. Its outline comes from CreateRevitFloorCurves,
' which works out the outline's winding, reverses the edge order when needed and flattens every
' edge to the lowest z. Openings find their host through the floors dictionary of area index to
' created floor id, so the floors must be created first. Level import moves existing levels that
' share an imported name, reuses the other existing levels for the remaining elevations and
' creates new levels only for what is left, keeping levelsDictionary keyed by elevation.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports System.Math
Imports Autodesk.Revit
Imports Autodesk.Revit.DB.ExtensibleStorage

Partial Module modImportNew

    ''' <summary>
    ''' Returns the new floor's id, or InvalidElementId when there are fewer than three points, no
    ''' floor type exists, creation returns Nothing or any step throws.
    ''' </summary>
    Public Function AddOneZENLELIXFloor(ByVal ZENLELIXFloor As rvtFloors, ByVal i As Integer, ByVal zenlelixArcs() As rvtArcs) As ElementId
        Try
            If ZENLELIXFloor.NumberPoints <= 2 Then Return ElementId.InvalidElementId
            Dim newFloorType As FloorType = Nothing
            ' A section with six parameters takes the first composite-deck type and any other
            ' section takes the first non-deck type; with list [deck, plain], six parameters gives
            ' deck and five gives plain.
            For j As Integer = 0 To m_FloorTypesList.Count - 1
                If ZENLELIXFloor.Section.NumberParameters = 6 Then
                    If FloorTypeIsCompositeDeck(m_FloorTypesList(j)) Then
                        newFloorType = m_FloorTypesList(j)
                        Exit For
                    End If
                Else
                    If Not FloorTypeIsCompositeDeck(m_FloorTypesList(j)) Then
                        newFloorType = m_FloorTypesList(j)
                        Exit For
                    End If
                End If
            Next
            ' Falls back to the first type when nothing matches, for example a non-deck section
            ' when the list holds only deck types.
            If newFloorType Is Nothing AndAlso m_FloorTypesList.Count > 0 Then
                newFloorType = m_FloorTypesList(0)
            End If
            If newFloorType Is Nothing Then Return ElementId.InvalidElementId
            ' reverse is passed as forceCcw, so with False the outline direction follows the arc
            ' majority or the outline's own winding.
            Dim reverse As Boolean = False
            Dim minz As Double
            Dim ccw As Boolean = True
            ' minz and ccw come back ByRef, and ccw drives the orientation normal below.
            Dim newFloorCurves As CurveArray = CreateRevitFloorCurves(ZENLELIXFloor.NumberPoints, ZENLELIXFloor.FirstArea, ZENLELIXFloor.X, ZENLELIXFloor.Y, ZENLELIXFloor.Z, zenlelixArcs, reverse, minz, ccw)
            Dim floorLevel As Level = modImport.GetStoryLevelForSAPImport(ZENLELIXFloor.Z(1), True) 'floor is at a story level
            Dim offset As Double = If(floorLevel Is Nothing, 0.0, (ZENLELIXFloor.Z(1) - floorLevel.Elevation))
            ' The normal points up for a counterclockwise profile and down otherwise, so it
            ' matches the winding of the curves actually built.
            Dim orientation As XYZ = If(ccw, XYZ.BasisZ, -XYZ.BasisZ)
            ' The True argument creates the floor as structural.
            Dim newFloor As Floor = pApplication.ActiveUIDocument.Document.Create.NewFloor(newFloorCurves, newFloorType, floorLevel, True, orientation)
            If newFloor Is Nothing Then Return ElementId.InvalidElementId
            ' Runs only after creation because it works on the new floor element.
            modImport.UpdateFloorDirectionThicknessAndSection(i, newFloor, ZENLELIXFloor, False)

            ' Deck floors get FLOOR_ATTR_THICKNESS_PARAM set from TotalThickness, and the
            ' parameterChanged flag is not checked afterwards.
            If ZENLELIXFloor.isDeck Then
                Dim newDoubleValue As Double = 1 / 96
                Dim parameterChanged As Boolean
                SetDoubleParameter(newFloor, BuiltInParameter.FLOOR_ATTR_THICKNESS_PARAM, ZENLELIXFloor.TotalThickness, newDoubleValue, parameterChanged)
            End If
            ' The ETABS GUID is written only when present, while the SAP2000 Name is written for
            ' every floor.
            If (Not String.IsNullOrEmpty(ZENLELIXFloor.GUIDS.ETABSGUID)) Then
                AssignSharedParameter2(newFloor, "ETABS GUID", ZENLELIXFloor.GUIDS.ETABSGUID)
            End If
            AssignSharedParameter2(newFloor, "SAP2000 Name", ZENLELIXFloor.Name)
            Return newFloor.Id
        Catch ex As Exception
            ' Any exception becomes a warning plus InvalidElementId, so a caller looping over many
            ' floors keeps going.
            AddWarning(ex.Message, 0, "add new floor")
            Return ElementId.InvalidElementId
        End Try
    End Function

    ''' <summary>
    ''' The host comes from FindOpeningParentArea using floorLimits, and floors must already map
    ''' that area index to a created floor.
    ''' </summary>
    Public Function AddOneZENLELIXFloorOpening(ByVal ZENLELIXFloor As rvtFloors, ByVal i As Integer, ByVal NumberRevitFloors As Integer, ByVal floors As SortedDictionary(Of Integer, ElementId), ByVal floorLimits As udtObjectLimit()) As ElementId
        Try
            If ZENLELIXFloor.NumberPoints = 0 Then Return ElementId.InvalidElementId
            'find out the parent floor
            Dim hostFloorIndex As Integer = FindOpeningParentArea(i, NumberRevitFloors, floorLimits)
            ' A non-positive index or one missing from floors means no host, so no opening is
            ' made.
            If hostFloorIndex <= 0 OrElse Not floors.ContainsKey(hostFloorIndex) Then Return ElementId.InvalidElementId
            'now add a new opening
            Dim curves As CurveArray = pApplication.Application.Create.NewCurveArray()
            ' Edge j runs from point j to point j+1 and the last one closes back to point 1, so 4
            ' points give 1-2, 2-3, 3-4, 4-1, all at the height of point 1.
            For j As Integer = 1 To ZENLELIXFloor.NumberPoints
                'Insert one curve
                Dim startX As XYZ = New XYZ(ZENLELIXFloor.X(j), ZENLELIXFloor.Y(j), ZENLELIXFloor.Z(1))
                Dim endX As XYZ
                If j = ZENLELIXFloor.NumberPoints Then
                    endX = New XYZ(ZENLELIXFloor.X(1), ZENLELIXFloor.Y(1), ZENLELIXFloor.Z(1))
                Else
                    endX = New XYZ(ZENLELIXFloor.X(j + 1), ZENLELIXFloor.Y(j + 1), ZENLELIXFloor.Z(1))
                End If
                ' Edges whose ends lie within 0.01 are dropped rather than passed to
                ' Line.CreateBound.
                If Not SameDBXYZs(startX, endX, 0.01) Then 'a tiny line in sap is useless
                    Dim newCurve As Curve = Line.CreateBound(startX, endX)
                    curves.Append(newCurve)
                End If
            Next
            Dim newFloor As Floor = TryCast(pApplication.ActiveUIDocument.Document.GetElement(floors.Item(hostFloorIndex)), Floor)
            ' The True argument cuts the opening perpendicular to the floor face.
            Dim FO As Opening = pApplication.ActiveUIDocument.Document.Create.NewOpening(newFloor, curves, True)
            If FO IsNot Nothing AndAlso Not String.IsNullOrEmpty(ZENLELIXFloor.GUIDS.ETABSGUID) Then
                Try
                    ' The GUID goes into an extensible storage entity rather than a shared
                    ' parameter, and a failure here only warns while the opening is still
                    ' returned.
                    Dim newEntity As Entity = MakeGuidEntity(ZENLELIXFloor.GUIDS.ETABSGUID)
                    If newEntity IsNot Nothing Then
                        FO.SetEntity(newEntity)
                    End If
                Catch ex As Exception
                    AddWarning(ex.Message, 0, "store new floor opening ETABS Guid")
                End Try
            End If
            Return FO.Id
        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new floor opening")
            Return ElementId.InvalidElementId
        End Try
    End Function

    ''' <summary>
    ''' The target direction is counterclockwise when forceCcw is set, else the majority arc
    ''' direction when arcs exist (a tie counts as clockwise), else the outline's own winding. For
    ''' example, a clockwise outline with two counterclockwise arcs and one clockwise arc gets a
    ''' counterclockwise target, so reverse is True and the edges are emitted last to first with
    ''' their ends swapped.
    ''' </summary>
    Friend Function CreateRevitFloorCurves(ByVal numPnts As Integer, ByVal area As rvtPlaneArea, ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, ByVal zenlelixArcs As rvtArcs(), ByVal forceCcw As Boolean, ByRef minz As Double, ByRef CounterClockwiseCurve As Boolean) As CurveArray
        'sap and Revit orientation might not match; in that case, must reverse curve array
        Dim counterclockwise As Boolean = IsPlaneAreaCounterClockwise(numPnts, area, x, y, z, zenlelixArcs)
        CounterClockwiseCurve = counterclockwise
        Dim numSapCcwArcs As Integer, numSapClockwiseArcs As Integer
        ' Returns 0 for no arcs, an empty area or an older file version, in which case only the
        ' outline winding decides.
        Dim maxSapArc As Integer = CountAreaArcs(area, zenlelixArcs, numSapCcwArcs, numSapClockwiseArcs)
        If forceCcw Then
            CounterClockwiseCurve = True
        ElseIf maxSapArc > 0 Then
            CounterClockwiseCurve = numSapCcwArcs > numSapClockwiseArcs
        End If

        Dim reverse As Boolean = CounterClockwiseCurve <> counterclockwise

        ' Area data with points yields lines and arcs, and otherwise the plain x, y, z arrays
        ' yield lines only.
        Dim newFloorCurves As CurveArray = New CurveArray()
        If area.NumberPoints > 0 Then
            ' Every curve is placed at the lowest z so the profile is horizontal; z values 10, 12
            ' and 11 all become 10.
            minz = area.Ptz(1)
            For j As Integer = 2 To area.NumberPoints
                minz = Math.Min(area.Ptz(j), minz)
            Next
            If reverse Then  'must create curves in reverse order
                ' Reversed order with swapped ends: for 4 points this gives 1→4, 4→3, 3→2, 2→1.
                For j As Integer = area.NumberPoints To 1 Step -1
                    If area.arcNo(j) > 0 Then
                        Dim zenlelixArc As rvtArcs = zenlelixArcs(area.arcNo(j))
                        ' An arc stays a true arc only when forceCcw is False and its ClockWise
                        ' flag differs from CounterClockwiseCurve; otherwise it is replaced by
                        ' straight chords.
                        Dim rev As Boolean = zenlelixArc.ClockWise <> CounterClockwiseCurve
                        Dim tess As Boolean = forceCcw Or Not rev
                        AppendHorArc(zenlelixArc, minz, True, tess, newFloorCurves)
                    Else
                        ' The index wraps from the last vertex to the first, so with 5 points j=5
                        ' gives 5 Mod 5 + 1 = 1.
                        Dim j2 As Integer = j Mod area.NumberPoints + 1
                        AppendHorLine(area.Ptx(j2), area.Pty(j2), area.Ptx(j), area.Pty(j), minz, newFloorCurves)
                    End If
                Next
            Else
                For j As Integer = 1 To area.NumberPoints
                    If area.arcNo(j) > 0 Then
                        Dim zenlelixArc As rvtArcs = zenlelixArcs(area.arcNo(j))
                        Dim rev As Boolean = zenlelixArc.ClockWise <> CounterClockwiseCurve
                        Dim tess As Boolean = forceCcw Or Not rev
                        AppendHorArc(zenlelixArc, minz, False, tess, newFloorCurves)
                    Else
                        Dim j2 As Integer = j Mod area.NumberPoints + 1
                        AppendHorLine(area.Ptx(j), area.Pty(j), area.Ptx(j2), area.Pty(j2), minz, newFloorCurves)
                    End If
                Next
            End If
        Else
            ' The fallback path reads numPnts entries from the arrays starting at index 1.
            minz = z(1)
            For j As Integer = 2 To numPnts
                minz = Math.Min(z(j), minz)
            Next
            If reverse Then
                For j As Integer = numPnts To 1 Step -1
                    Dim j2 As Integer = j Mod numPnts + 1
                    AppendHorLine(x(j2), y(j2), x(j), y(j), minz, newFloorCurves)
                Next
            Else
                For j As Integer = 1 To numPnts
                    Dim j2 As Integer = j Mod numPnts + 1
                    AppendHorLine(x(j), y(j), x(j2), y(j2), minz, newFloorCurves)
                Next
            End If

        End If
        Return newFloorCurves
    End Function
    ''' <summary>
    ''' Collects one point per edge, the end of that edge: an arc's EndPoint or the next vertex, so
    ''' the plain-array list starts at point 2 and ends at point 1. Arcs count only through their
    ''' end points, so the winding is judged on the polygon of edge ends.
    ''' </summary>
    Private Function GetPlaneAreaOutline(ByVal numPnts As Integer, ByVal area As rvtPlaneArea, ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, ByVal zenlelixArcs As rvtArcs()) As List(Of XYZ)
        Dim answer As New List(Of XYZ)
        Dim pnt As XYZ
        If area.NumberPoints > 0 Then
            For j As Integer = 1 To area.NumberPoints
                If area.arcNo(j) > 0 Then
                    Dim zenlelixArc As rvtArcs = zenlelixArcs(area.arcNo(j))
                    pnt = zenlelixArc.EndPoint
                    answer.Add(pnt)
                Else
                    Dim j2 As Integer = j Mod area.NumberPoints + 1
                    pnt = New XYZ(area.Ptx(j2), area.Pty(j2), area.Ptz(j2))
                    answer.Add(pnt)
                End If
            Next
        Else
            For j As Integer = 1 To numPnts
                Dim j2 As Integer = j Mod numPnts + 1
                pnt = New XYZ(x(j2), y(j2), z(j2))
                answer.Add(pnt)
            Next

        End If
        Return answer
    End Function
    Private Function IsPlaneAreaCounterClockwise(ByVal numPnts As Integer, ByVal area As rvtPlaneArea, ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, ByVal zenlelixArcs As rvtArcs()) As Boolean
        Dim points As List(Of XYZ) = GetPlaneAreaOutline(numPnts, area, x, y, z, zenlelixArcs)
        ' A positive oriented area about +Z is taken as counterclockwise, and a zero area counts
        ' as clockwise.
        Dim answer As Boolean = OrientedArea(points, XYZ.BasisZ) > 0
        Return answer
    End Function

    ''' <summary>
    ''' Returns the number of arc edges and counts them by their ClockWise flag, leaving ccw and
    ''' clockwise untouched when it exits early.
    ''' </summary>
    Friend Function CountAreaArcs(ByVal area As rvtPlaneArea, ByVal zenlelixArcs As rvtArcs(), ByRef ccw As Integer, ByRef clockwise As Integer) As Integer
        If area.NumberPoints = 0 Or EXRFileVersionNumber < 5 Then Return 0
        CountAreaArcs = 0
        clockwise = 0
        ccw = 0
        For j As Integer = 1 To area.NumberPoints
            If area.arcNo(j) = 0 Then
                Continue For
            End If
            Dim zenlelixArc As rvtArcs = zenlelixArcs(area.arcNo(j))
            CountAreaArcs += 1
            If zenlelixArc.ClockWise Then
                clockwise += 1
            Else
                ccw += 1
            End If
        Next
        Return CountAreaArcs
    End Function

    ''' <summary>
    ''' The three arc points are projected to height z. Reversing swaps start and end but keeps the
    ''' middle point, so the geometry stays the same and only the direction flips.
    ''' </summary>
    Private Sub AppendHorArc(ByVal zenlelixArc As rvtArcs, ByVal z As Double, ByVal reverse As Boolean, ByVal tessellate As Boolean, ByRef answer As CurveArray)
        Dim start As XYZ = zenlelixArc.StartPoint
        Dim startPnt As XYZ = New XYZ(start.X, start.Y, z)
        Dim endPoint As XYZ = zenlelixArc.EndPoint
        Dim endPnt As XYZ = New XYZ(endPoint.X, endPoint.Y, z)
        Dim middle As XYZ = zenlelixArc.IntermediatePoint
        Dim middlePnt As XYZ = New XYZ(middle.X, middle.Y, z)
        Dim revitArc As Arc = Nothing
        If reverse Then
            revitArc = Arc.Create(endPnt, startPnt, middlePnt)
        Else
            revitArc = Arc.Create(startPnt, endPnt, middlePnt)
        End If
        ' Tessellated points are joined pairwise by lines, and AppendHorLine drops any chord
        ' shorter than 0.01.
        If tessellate Then
            Dim segments As IList(Of XYZ) = revitArc.Tessellate
            Dim numSeg As Integer = segments.Count
            For i As Integer = 0 To numSeg - 2
                AppendHorLine(segments(i).X, segments(i).Y, segments(i + 1).X, segments(i + 1).Y, z, answer)
            Next
        Else
            answer.Append(revitArc)
        End If
    End Sub

    ''' <summary>
    ''' Appends a horizontal line at height z unless its ends are within 0.01.
    ''' </summary>
    Private Sub AppendHorLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z As Double, ByRef answer As CurveArray)
        Dim p1 As XYZ = New XYZ(x1, y1, z)
        Dim p2 As XYZ = New XYZ(x2, y2, z)
        If SameDBXYZs(p1, p2, 0.01) Then 'a tiny line in sap is useless
            Return
        End If

        Dim l As Line = Line.CreateBound(p1, p2)
        answer.Append(l)
    End Sub

    ''' <summary>
    ''' Averages the two lowest and the two highest vertices and returns the line between those
    ''' midpoints at the minimum z. Points (0,0,0), (10,0,0), (10,4,3) and (0,4,3) give midpoints
    ''' (5,0,0) and (5,4,3), a length of 4 and a rise of 3 passed to CalCulateAngle, and the line
    ''' runs from (5,0,0) to (5,4,0).
    ''' </summary>
    Private Function CreateRevitFloorSlope(ByVal ZENLELIXFloor As rvtFloors, ByRef angle As Double) As Line
        ' Sized NumberPoints+1 so that slots 1..n hold vertex numbers and slot 0 stays 0 through
        ' the sort.
        Dim Indexpoints(ZENLELIXFloor.NumberPoints) As Integer
        Dim minzvalue As Double = ZENLELIXFloor.z(1)
        For i As Integer = 1 To ZENLELIXFloor.NumberPoints
            Indexpoints(i) = i
            minzvalue = Math.Min(ZENLELIXFloor.z(i), minzvalue)
        Next

        RearrangeZCoordinates(Indexpoints, ZENLELIXFloor.z)
        Dim P1Index As Integer = Indexpoints(1)
        Dim P2Index As Integer = Indexpoints(2)
        Dim P3Index As Integer = Indexpoints(ZENLELIXFloor.NumberPoints - 1)
        Dim P4Index As Integer = Indexpoints(ZENLELIXFloor.NumberPoints)

        Dim MidpointsP1P2X As Double = 0.5 * (ZENLELIXFloor.X(P1Index) + ZENLELIXFloor.X(P2Index))
        Dim MidpointsP3P4X As Double = 0.5 * (ZENLELIXFloor.X(P3Index) + ZENLELIXFloor.X(P4Index))
        Dim MidpointsP1P2Y As Double = 0.5 * (ZENLELIXFloor.y(P1Index) + ZENLELIXFloor.y(P2Index))
        Dim MidpointsP3P4Y As Double = 0.5 * (ZENLELIXFloor.y(P3Index) + ZENLELIXFloor.y(P4Index))
        Dim MidpointsP1P2Z As Double = 0.5 * (ZENLELIXFloor.z(P1Index) + ZENLELIXFloor.z(P2Index))
        Dim MidpointsP3P4Z As Double = 0.5 * (ZENLELIXFloor.z(P3Index) + ZENLELIXFloor.z(P4Index))
        Dim linelength As Double = Sqrt((MidpointsP3P4X - MidpointsP1P2X) ^ 2 + (MidpointsP3P4Y - MidpointsP1P2Y) ^ 2)
        angle = CalCulateAngle(linelength, (MidpointsP3P4Z - MidpointsP1P2Z))
        Dim PointStart As XYZ = New XYZ(MidpointsP1P2X, MidpointsP1P2Y, minzvalue)
        Dim PointEnd As XYZ = New XYZ(MidpointsP3P4X, MidpointsP3P4Y, minzvalue)
        Dim FloorSlope As Line = Line.CreateBound(PointStart, PointEnd)
        Return FloorSlope
    End Function

    ''' <summary>
    ''' Selection sort of slots 1 to Count-1 by ascending z, leaving slot 0 alone; indices {0,1,2,3}
    ''' with z(1)=5, z(2)=1 and z(3)=3 become {0,2,3,1}.
    ''' </summary>
    Public Sub RearrangeZCoordinates(ByRef indices() As Integer, ByVal z() As Double)
        For j As Integer = 1 To indices.Count - 2
            Dim m1 As Integer = indices(j)
            For k As Integer = j + 1 To indices.Count - 1
                If z(indices(k)) < z(m1) Then
                    'swap
                    indices(j) = indices(k)
                    indices(k) = m1
                    m1 = indices(j)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Bounding box of points 1..Tot, seeded by point 1; with Tot of zero the initialize values
    ''' remain, and an exception logs a warning and returns whatever extents were reached.
    ''' </summary>
    Public Function FillLimit(ByVal Tot As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double) As udtObjectLimit
        FillLimit.initialize()
        Try
            For i As Integer = 1 To Tot
                If i = 1 Then
                    FillLimit.xmax = X(i)
                    FillLimit.xmin = X(i)
                    FillLimit.ymax = Y(i)
                    FillLimit.ymin = Y(i)
                    FillLimit.zmax = Z(i)
                    FillLimit.zmin = Z(i)
                Else
                    If FillLimit.xmin > X(i) Then FillLimit.xmin = X(i)
                    If FillLimit.xmax < X(i) Then FillLimit.xmax = X(i)
                    If FillLimit.ymin > Y(i) Then FillLimit.ymin = Y(i)
                    If FillLimit.ymax < Y(i) Then FillLimit.ymax = Y(i)
                    If FillLimit.zmin > Z(i) Then FillLimit.zmin = Z(i)
                    If FillLimit.zmax < Z(i) Then FillLimit.zmax = Z(i)
                End If
            Next
        Catch ex As Exception
            AddWarning(ex.Message, 0, "retrieve ZenleLix object extents")
        End Try
    End Function

    Public Sub ImportAddZENLELIXLevel(ByVal NumberLevels As Integer, ByVal ZENLELIXLevels() As rvtLevels)
        XMLMainElementAdd("Add-New-Level", "5", 0, Nothing, Nothing)
        Dim i As Integer
        Dim newLevel As Level
        ' SortZENLELIXLevels fills these arrays, and the code reads them from index 1 up to
        ' numUniqueRevitLevels.
        Dim newElev() As Double = New Double() {0}
        Dim newName() As String = New String(0) {}

        Dim sapElevationsDictionary As SortedDictionary(Of String, Double) = New SortedDictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        Try
            'then sort array by increasing level
            Dim numUniqueRevitLevels As Integer = SortZENLELIXLevels(NumberLevels, ZENLELIXLevels, newElev, newName, sapElevationsDictionary)

            'now match levels in the same story
            SetSAPLevelCutoffs(NumberLevels, ZENLELIXLevels, sapElevationsDictionary)

            'retrieve out unique name from the dictionary
            Dim existingRevitLevelNames As New SortedDictionary(Of String, Level)(StringComparer.OrdinalIgnoreCase)
            ' Name lookup is case-insensitive, so when two levels share a name the last one seen
            ' wins.
            For Each level1 As Level In levelsDictionary.Values
                existingRevitLevelNames(level1.Name) = level1
            Next

            Dim newLevelNewElevationIndex As New List(Of Integer)(numUniqueRevitLevels)
            Dim processedLevelNames As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
            ' Each imported name missing from Revit is queued for a level. A name that matches is
            ' moved to the imported elevation unless it is already within 0.01, and its name is
            ' recorded so that level is not reused below.
            For i = 1 To numUniqueRevitLevels
                Dim sapLevelName As String = newName(i)
                If String.IsNullOrEmpty(sapLevelName) Then
                    Continue For
                End If
                'ZenleLix name must be unique
                If Not existingRevitLevelNames.ContainsKey(sapLevelName) Then 'no name conflict
                    newLevelNewElevationIndex.Add(i)
                    Continue For
                End If
                processedLevelNames.Add(sapLevelName)
                Dim existingRevitLevel As Level = existingRevitLevelNames.Item(sapLevelName)
                Dim revitOldElevation As Double = existingRevitLevel.Elevation
                Dim sapNewElevation As Double = newElev(i)
                If Math.Abs(revitOldElevation - sapNewElevation) < 0.01 Then
                    Continue For
                End If
                ' Swap example: existing L2 at 10 is imported at 12 while another level sits at
                ' 12, so the other level moves to 10, L2 moves to 12 and both dictionary entries
                ' are swapped.
                If levelsDictionary.ContainsKey(sapNewElevation) Then
                    Dim levelAtNewElevation As Level = levelsDictionary.Item(sapNewElevation)
                    levelAtNewElevation.Elevation = revitOldElevation
                    existingRevitLevel.Elevation = sapNewElevation
                    levelsDictionary.Item(revitOldElevation) = levelAtNewElevation
                    levelsDictionary.Item(sapNewElevation) = existingRevitLevel
                Else
                    existingRevitLevel.Elevation = sapNewElevation
                    levelsDictionary.Item(sapNewElevation) = existingRevitLevel
                    If levelsDictionary.ContainsKey(revitOldElevation) Then
                        levelsDictionary.Remove(revitOldElevation)
                    End If
                End If
            Next

            i = 1
            ' Existing levels not matched by name take the queued elevations and names in order
            ' until the queue runs out, and i counts how many were used plus one.
            For Each level1 As Level In levelsDictionary.Values
                If processedLevelNames.Contains(level1.Name) OrElse i > newLevelNewElevationIndex.Count Then
                    Continue For
                End If
                If Not StatusForm Is Nothing Then
                    StatusForm.lbl.Text = "Adding Story Level...(" & Trim(Str(i)) & "/" & Trim(Str(NumberLevels)) & ")"
                    StatusForm.Refresh()
                End If
                ' i starts at 1 while the list is zero-based, hence i - 1.
                Dim iNew As Integer = newLevelNewElevationIndex.Item(i - 1) 'new is 1 based
                level1.Elevation = newElev(iNew)
                If Not String.IsNullOrEmpty(newName(iNew)) Then
                    level1.Name = newName(iNew)
                End If
                i += 1
            Next

            ' Queue entries left over after reuse get new levels; with 5 queued and 3 reused, i is
            ' 4 and entries 4 and 5 are created.
            For j As Integer = i To newLevelNewElevationIndex.Count
                Dim index As Integer = newLevelNewElevationIndex.Item(j - 1)
                Dim elev As Double = newElev(index)
                newLevel = pApplication.ActiveUIDocument.Document.Create.NewLevel(newElev(index))
                newLevel.Name = newName(index)
                levelsDictionary(elev) = newLevel
            Next
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new level")
        End Try
        ' Runs even when the Try block failed partway.
        GetProjectLevels()
    End Sub

End Module
