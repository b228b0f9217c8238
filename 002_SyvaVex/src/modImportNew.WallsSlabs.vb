' Creates Revit walls, floors, sloped slabs and their openings in the active document from arrays
' of imported wall and floor records, indexed from 1. ImportAddZENLELIXWall and
' ImportAddZENLELIXFloor each work in two passes. The first pass records the extents of every
' entry, creates the solid elements and stores each new id in a SortedDictionary keyed by source
' index. The second pass runs only when ImportOpenings is set: it finds each opening's parent from
' those extents and looks the parent's id up in that dictionary, so it must come after the first.
' Wall heights are tied to levels or left unconnected by comparing elevations within a 0.01
' tolerance, and ETABS GUIDs are stored as shared parameters or extensible-storage entities.
Imports VB = Microsoft.VisualBasic
Imports Autodesk.Revit
Imports System.Math
Imports Autodesk.Revit.DB
Imports RDB = Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports System.Runtime.InteropServices
Imports SyvaVex.Utils


Partial Module modImportNew

  ''' <summary>
  ''' Returns False only when the wall type list is Nothing or empty; otherwise True, even if single
  ''' walls fail, because each failure becomes a warning. Index 0 of the arrays is never read.
  ''' </summary>
  Public Function ImportAddZENLELIXWall(NumberRevitWalls As Integer, ZENLELIXWalls() As modVer3.rvtWalls, zenlelixArcs() As modVer3.rvtArcs) As Boolean
    modXMLWriter.XMLMainElementAdd("Add-New-Wall", "9", 0, Nothing, Nothing)
    Dim i, j, k As Integer
    ' VB sizes this array NumberRevitWalls + 1, so indices 1..NumberRevitWalls line up with the
    ' wall array. Extents are kept for openings too, because FindOpeningParentArea compares an
    ' opening's extents with the others to find its host.
    Dim wlsStart(NumberRevitWalls) As udtObjectLimit
    For i = 1 To NumberRevitWalls
      wlsStart(i) = FillLimit(ZENLELIXWalls(i).NumberPoints, ZENLELIXWalls(i).X, ZENLELIXWalls(i).y, ZENLELIXWalls(i).z)
    Next i
    Dim wallTypeNew As WallType
    wallTypeNew = Nothing
    If Not m_WallTypesList Is Nothing AndAlso m_WallTypesList.Count > 0 Then
      wallTypeNew = m_WallTypesList.Last
    End If
    If wallTypeNew Is Nothing Then Return False
    ' Only walls that were created get an entry, so an opening whose parent wall failed is skipped
    ' in the second pass.
    Dim newWalls As New SortedDictionary(Of Integer, ElementId)
    ' k counts walls created; j is the progress counter shared by both passes.
    k = 0
    j = 0
    For i = 1 To NumberRevitWalls
      If Not ZENLELIXWalls(i).isOpeningProp Then
        j = j + 1
        StatusForm.lbl.Text = "Adding Wall...(" & Trim(Str(j)) & "/" & Trim(Str(NumberRevitWalls)) & ")"
        StatusForm.Refresh()
        Try
          Dim newWallId As ElementId = AddOneZENLELIXWall(ZENLELIXWalls(i), zenlelixArcs, i)
          If newWallId <> ElementId.InvalidElementId Then
            newWalls(i) = newWallId
            k = k + 1
            If Not sForm Is Nothing Then
              If k <= NumberRevitWalls Then
                ' Overwrites the sixth activity entry in place. Since k never exceeds
                ' NumberRevitWalls here, the denominator is always NumberRevitWalls.
                sForm.lstActivity.Items(5) = "  Total Walls Updated...(" & Trim(Str(k)) & "/" & Trim(Str(Max(k, NumberRevitWalls))) & ")"
              End If
              sForm.lstActivity.Refresh()
            End If
          End If
        Catch ex As Exception
          AddWarning(ex.Message, 0, "add new wall")
        End Try
      End If
    Next i
    ' Without opening import the function stops here, after the solid walls.
    If Not Global.SyvaVex.ImportOpenings Then Return True
    For i = 1 To NumberRevitWalls
      If ZENLELIXWalls(i).isOpeningProp Then
        ' The returned opening id is discarded; failures are reported as warnings inside the call.
        AddOneZENLELIXWallOpening(ZENLELIXWalls(i), i, NumberRevitWalls, newWalls, wlsStart)
        j = j + 1
        StatusForm.lbl.Text = "Adding Wall ...(" & Trim(Str(j)) & "/" & Trim(Str(NumberRevitWalls)) & ")"
        StatusForm.Refresh()
      End If
    Next i
    GC.Collect()
    GC.WaitForPendingFinalizers()
    Return True
  End Function
  ''' <summary>
  ''' Builds one wall and returns its id, or InvalidElementId when the record has fewer than 3
  ''' points, no level matches, no base geometry fits or any step throws. The wall type list only
  ''' has to be non-empty; the chosen type is not passed on.
  ''' </summary>
  Public Function AddOneZENLELIXWall(ByVal ZENLELIXWall As modVer3.rvtWalls,
                                ByVal zenlelixArcs() As modVer3.rvtArcs, ByVal i As Integer) As ElementId
    Try
      If ZENLELIXWall.NumberPoints < 3 Then Return ElementId.InvalidElementId
      Dim wallTypeNew As WallType
      wallTypeNew = Nothing
      If Not m_WallTypesList Is Nothing AndAlso m_WallTypesList.Count > 0 Then
        wallTypeNew = m_WallTypesList.First
      End If
      If wallTypeNew Is Nothing Then
        Return ElementId.InvalidElementId
      End If
      Dim zNew As Double
      Dim zNewMin As Double
      Dim zSearchMinimum As Double
      Dim zSearchMaximum As Double
      ' The four values fill by reference. The two search elevations pick the levels, and all four
      ' go to the base and top offset routines below.
      ZENLELIXWall.GetMinMaxElevations(zSearchMinimum, zSearchMaximum, zNewMin, zNew)
      Dim lowerLevel, upperLevel As Level
      ' Both ends are looked up with the same flag, and a missing level at either end aborts the
      ' wall.
      lowerLevel = GetStoryLevelForSAPImport(zSearchMinimum, True)
      upperLevel = GetStoryLevelForSAPImport(zSearchMaximum, True)
      If lowerLevel Is Nothing Or upperLevel Is Nothing Then Return ElementId.InvalidElementId
      Dim newWall As Wall
      newWall = Nothing
      ' Branch order matters: rectangular walls use a line, arc walls need file version 5 or
      ' later, and non-vertical walls are skipped with a warning. Remaining vertical walls get a
      ' profile if they have 4 points and no arc, or if the file version is 4 or later. Any other
      ' case leaves newWall as Nothing.
      If ZENLELIXWall.isRectangularWall Then
        Dim pLine As Line = CreateRectangularWallBaseLine(ZENLELIXWall)
        If Not (pLine Is Nothing) Then
          ' The True argument creates a structural wall on the lower level with the document's
          ' default wall type.
          newWall = Wall.Create(pApplication.ActiveUIDocument.Document, pLine, lowerLevel.Id, True)
        End If
      ElseIf (EXRFileVersionNumber >= 5) And (ZENLELIXWall.isArcWall) Then
        Dim pArc As Arc = CreateWallBaseArc(ZENLELIXWall, zenlelixArcs)
        If Not (pArc Is Nothing) Then
          newWall = Wall.Create(pApplication.ActiveUIDocument.Document, pArc, lowerLevel.Id, True)
        End If
      ElseIf Not ZENLELIXWall.isVerticalWall Then
        AddWarning("", 0, "Slanted wall(s) not imported")
      ElseIf (ZENLELIXWall.NumberPoints = 4 And Not ZENLELIXWall.isArcWall) Or (EXRFileVersionNumber >= 4) Then
        Dim curves As List(Of Curve) = CreatePolygonalWallCurves(ZENLELIXWall)
        ' The profile overload builds the wall from a closed loop of curves, so the curves must
        ' close and lie in one vertical plane.
        newWall = Wall.Create(pApplication.ActiveUIDocument.Document, curves, True)
      End If
      If newWall Is Nothing Then Return ElementId.InvalidElementId

      ' The base is set before the top, because the top routine's unconnected height is measured
      ' from zSearchMinimum.
      SetNewWallBaseOffset(newWall, lowerLevel, zSearchMinimum, zNewMin)
      SetNewWallTopOffset(newWall, upperLevel, zSearchMinimum, zSearchMaximum, zNew)
      UpdateWallThicknessAndSection(i, newWall, ZENLELIXWall, False)
      ' The ETABS GUID is written only when present; the SAP2000 name is always written.
      If Not String.IsNullOrEmpty(ZENLELIXWall.GUIDS.ETABSGUID) Then
        RevitDBUtils.AssignSharedParameter2(newWall, "ETABS GUID", ZENLELIXWall.GUIDS.ETABSGUID)
      End If
      RevitDBUtils.AssignSharedParameter2(newWall, "SAP2000 Name", ZENLELIXWall.Name)

      Return newWall.Id

    Catch ex As Exception

      AddWarning(ex.Message, 0, "add new wall")
      Return ElementId.InvalidElementId

    End Try

  End Function
  ''' <summary>
  ''' Returns Nothing when the two ends lie within 0.01 of each other, since Line.CreateBound throws
  ''' for curves that are too short.
  ''' </summary>
  Public Function CreateRectangularWallBaseLine(ByVal ZENLELIXWall As modVer3.rvtWalls) As Line
    Dim startPoint As XYZ = ZENLELIXWall.rectangularWallStartPoint
    Dim endPoint As XYZ = ZENLELIXWall.rectangularWallEndPoint

    If CydeRenGeom.SameDBXYZs(startPoint, endPoint, 0.01) Then Return Nothing
    Return Line.CreateBound(startPoint, endPoint)
  End Function
  Public Function CreateWallBaseArc(ByVal ZENLELIXWall As modVer3.rvtWalls, ByVal zenlelixArcs() As modVer3.rvtArcs) As Arc
    Dim arcNumber As Integer
    Dim zenlelixArc As modVer3.rvtArcs

    arcNumber = ZENLELIXWall.lowestArcNo
    ' lowestArcNo of 0 means the wall has no arc record; other values index zenlelixArcs directly.
    If arcNumber = 0 Then Return Nothing

    zenlelixArc = zenlelixArcs(arcNumber)
    Dim startPoint As XYZ = zenlelixArc.StartPoint
    Dim endPoint As XYZ = zenlelixArc.EndPoint
    Dim IntermediatePoint As XYZ = zenlelixArc.IntermediatePoint

    ' Arc.Create takes the two ends first and then a point on the arc, which fixes the curvature.
    Return Arc.Create(startPoint, endPoint, IntermediatePoint)
  End Function
  ''' <summary>
  ''' Builds a closed loop from points 1..n. When i1 is 0, i2 wraps to n, so for n = 4 the edges are
  ''' 4→1, 1→2, 2→3 and 3→4. An edge whose ends lie within 0.01 is dropped; its ends coincide, so
  ''' the loop still closes.
  ''' </summary>
  Private Function CreatePolygonalWallCurves(ByVal ZENLELIXWall As modVer3.rvtWalls) As List(Of Curve)
    Dim curves As New List(Of Curve)

    Dim n As Integer = ZENLELIXWall.NumberPoints
    For i1 As Integer = 0 To (n - 1)
      Dim i2 As Integer = If(i1 = 0, n, i1)
      Dim i3 As Integer = i1 + 1

      Dim p1 As New XYZ(ZENLELIXWall.X(i2), ZENLELIXWall.y(i2), ZENLELIXWall.z(i2))
      Dim p2 As New XYZ(ZENLELIXWall.X(i3), ZENLELIXWall.y(i3), ZENLELIXWall.z(i3))
      If CydeRenGeom.SameDBXYZs(p1, p2, 0.01) Then Continue For

      Dim newLine As Line = Line.CreateBound(p1, p2)
      curves.Add(newLine)
    Next

    Return curves
  End Function
  ''' <summary>
  ''' Ties the wall base to lowerLevel when the two minimum elevations agree or either one sits on
  ''' the level. The offset is then zMin minus the level elevation: level at 10 and zMin 12 give an
  ''' offset of 2. Otherwise the base constraint is cleared to InvalidElementId.
  ''' </summary>
  Private Sub SetNewWallBaseOffset(ByVal newWall As Wall, ByVal lowerLevel As Level, ByVal zMin As Double, ByVal zClosestToMin As Double)
    Dim zOldRead As Double = zMin - lowerLevel.Elevation
    Dim zNewRead As Double = zClosestToMin - lowerLevel.Elevation
    Dim baseLevelAssocParam As Parameter = newWall.Parameter(BuiltInParameter.WALL_BASE_CONSTRAINT)
    ' Or evaluates all three tests; any one within 0.01 is enough.
    If Abs(zMin - zClosestToMin) < 0.01 Or Abs(zOldRead) < 0.01 Or Abs(zNewRead) < 0.01 Then
      If Not (baseLevelAssocParam Is Nothing) Then
        Dim baseLevelId As ElementId = baseLevelAssocParam.AsElementId
        If baseLevelId <> lowerLevel.Id Then baseLevelAssocParam.Set(lowerLevel.Id)
      End If
      Dim baseOffsetParam As Parameter = newWall.Parameter(BuiltInParameter.WALL_BASE_OFFSET)
      If Not (baseOffsetParam Is Nothing) Then
        Dim baseOffset As Double = baseOffsetParam.AsDouble
        ' The offset is written only when it differs by more than the tolerance, which avoids
        ' needless parameter changes.
        If Abs(baseOffset - zOldRead) > 0.01 Then baseOffsetParam.Set(zOldRead)
      End If
    Else
      If Not (baseLevelAssocParam Is Nothing) Then
        Dim baseLevelId As ElementId = baseLevelAssocParam.AsElementId
        If baseLevelId <> ElementId.InvalidElementId Then baseLevelAssocParam.Set(ElementId.InvalidElementId)
      End If
    End If
  End Sub
  ''' <summary>
  ''' WALL_HEIGHT_TYPE holds the top constraint. zNewRead has the opposite sign to the base routine,
  ''' but only its absolute value is used. With upper level 20 and zMax 19.5, zOldRead is -0.5 and
  ''' becomes the top offset when constrained.
  ''' </summary>
  Private Sub SetNewWallTopOffset(ByVal newWall As Wall, ByVal upperLevel As Level, ByVal zMin As Double, ByVal zMax As Double, ByVal zClosestToMax As Double)
    Dim zOldRead As Double = zMax - upperLevel.Elevation
    Dim zNewRead As Double = upperLevel.Elevation - zClosestToMax
    Dim topLevelAssocParam As Parameter = newWall.Parameter(BuiltInParameter.WALL_HEIGHT_TYPE)
    If Abs(zMax - zClosestToMax) < 0.01 Or Abs(zOldRead) < 0.01 Or Abs(zNewRead) < 0.01 Then
      If Not (topLevelAssocParam Is Nothing) Then
        Dim topLevelId As ElementId = topLevelAssocParam.AsElementId
        If topLevelId <> upperLevel.Id Then topLevelAssocParam.Set(upperLevel.Id)
      End If
      Dim unconnectedHeightParam As Parameter = newWall.Parameter(BuiltInParameter.WALL_TOP_OFFSET)
      If Not (unconnectedHeightParam Is Nothing) Then
        Dim heightOffsetToTop As Double = unconnectedHeightParam.AsDouble
        If Abs(heightOffsetToTop - zOldRead) > 0.01 Then unconnectedHeightParam.Set(zOldRead)
      End If
    Else
      ' When the top is not tied to the level, the constraint is cleared and the wall gets an
      ' unconnected height of zMax - zMin (zMin 2 and zMax 14.3 give 12.3).
      If Not (topLevelAssocParam Is Nothing) Then
        Dim topLevelId As ElementId = topLevelAssocParam.AsElementId
        ' The height is adjusted only if a top constraint existed before this call.
        If topLevelId <> ElementId.InvalidElementId Then
          topLevelAssocParam.Set(ElementId.InvalidElementId)
          Dim unconnectedHeightParam As Parameter = newWall.Parameter(BuiltInParameter.WALL_USER_HEIGHT_PARAM)
          If Not (unconnectedHeightParam Is Nothing) Then
            Dim unconnectedHeight As Double = unconnectedHeightParam.AsDouble
            If Abs(unconnectedHeight - (zMax - zMin)) > 0.01 Then unconnectedHeightParam.Set(zMax - zMin)
          End If
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' Cuts a rectangular opening into its parent wall from two diagonal corners. Only 4-point
  ''' records qualify, and FindOpeningParentArea returning 0 means no host was found.
  ''' </summary>
  Public Function AddOneZENLELIXWallOpening(ByVal ZENLELIXWall As modVer3.rvtWalls, ByVal i As Integer, _
                 ByVal NumberRevitWalls As Integer, ByVal walls As SortedDictionary(Of Integer, ElementId), ByVal WallLimits() As udtObjectLimit) As ElementId
    Try
      If (ZENLELIXWall.NumberPoints <> 4) Then Return ElementId.InvalidElementId
      Dim ParentIndex As Integer = FindOpeningParentArea(i, NumberRevitWalls, WallLimits)
      If ParentIndex = 0 OrElse (Not walls.ContainsKey(ParentIndex)) Then Return ElementId.InvalidElementId
      ' The zMajor values hold X coordinates and the zMinor values hold Y coordinates.
      Dim zMajor1 As Double = ZENLELIXWall.X(1)
      Dim zMajor2 As Double = ZENLELIXWall.X(2)
      Dim zMajor3 As Double = ZENLELIXWall.X(3)
      Dim zMajor4 As Double = ZENLELIXWall.X(4)
      Dim zMinor1 As Double = ZENLELIXWall.y(1)
      Dim zMinor2 As Double = ZENLELIXWall.y(2)
      Dim zMinor3 As Double = ZENLELIXWall.y(3)
      Dim zMinor4 As Double = ZENLELIXWall.y(4)
      Dim z1 As Double = ZENLELIXWall.z(1)
      Dim z2 As Double = ZENLELIXWall.z(2)
      Dim z3 As Double = ZENLELIXWall.z(3)
      Dim z4 As Double = ZENLELIXWall.z(4)
      Dim zSecondMajor As Double = 0
      Dim zSecondMinor As Double = 0
      Dim zSecondZ As Double = 0
      ' Finds the corner diagonal to point 1: the first of points 2, 3 and 4 that differs from it
      ' in Z and in X or Y by more than 0.0083. With p1 (0,0,0), p2 (0,0,3) and p3 (4,0,3), p2
      ' fails the plan test, so p3 is used.
      If Abs(z1 - z2) > 0.008333333333333333 And (Abs(zMajor1 - zMajor2) > 0.008333333333333333 Or Abs(zMinor1 - zMinor2) > 0.008333333333333333) Then
        zSecondMajor = zMajor2
        zSecondMinor = zMinor2
        zSecondZ = z2
      ElseIf Abs(z1 - z3) > 0.008333333333333333 And (Abs(zMajor1 - zMajor3) > 0.008333333333333333 Or Abs(zMinor1 - zMinor3) > 0.008333333333333333) Then
        zSecondMajor = zMajor3
        zSecondMinor = zMinor3
        zSecondZ = z3
      ElseIf Abs(z1 - z4) > 0.008333333333333333 And (Abs(zMajor1 - zMajor4) > 0.008333333333333333 Or Abs(zMinor1 - zMinor4) > 0.008333333333333333) Then
        zSecondMajor = zMajor4
        zSecondMinor = zMinor4
        zSecondZ = z4
      Else
        Return ElementId.InvalidElementId
      End If
      Dim startPoint As XYZ = New XYZ(zMajor1, zMinor1, z1)
      Dim endPoint As XYZ = New XYZ(zSecondMajor, zSecondMinor, zSecondZ)
      Dim parentWall As Wall = TryCast(
                          pApplication.ActiveUIDocument.Document.GetElement(walls(ParentIndex)),
                          Wall)
      ' NewOpening with a wall and two points creates a rectangular wall opening spanned by those
      ' opposite corners.
      Dim newOpening As Opening = pApplication.ActiveUIDocument.Document.Create.NewOpening(parentWall, startPoint, endPoint)
      ' Opening GUIDs go into extensible storage rather than a shared parameter. A failure there
      ' is only a warning, and the opening id is still returned.
      If Not (newOpening Is Nothing) AndAlso
         Not String.IsNullOrEmpty(ZENLELIXWall.GUIDS.ETABSGUID) Then
        Try
          Dim ent As Entity = MakeGuidEntity(ZENLELIXWall.GUIDS.ETABSGUID)
          If Not (ent Is Nothing) Then
            newOpening.SetEntity(ent)
          End If
        Catch ex As Exception
          AddWarning(ex.Message, 0, "store new wall opening ETABS Guid")
        End Try
      End If
      Return newOpening.Id
    Catch ex As Exception
      AddWarning(ex.Message, 0, "create new wall opening")
      Return ElementId.InvalidElementId
    End Try
  End Function
  ''' <summary>
  ''' Returns Nothing if the schema or its "ETABSGuid" field cannot be obtained; otherwise an entity
  ''' holding the single GUID string.
  ''' </summary>
  Private Function MakeGuidEntity(g As String) As Entity
    Dim guidSchema As Schema = RevitDBUtils.GetCydeRen2013GuidSchema(True)
    If guidSchema Is Nothing Then
      Return Nothing
    End If
    Dim ent As Entity = New Entity(guidSchema)
    If ent Is Nothing Then
      Return Nothing
    End If
    Dim fldETABSGuid As Field = guidSchema.GetField("ETABSGuid")
    If fldETABSGuid Is Nothing Then
      Return Nothing
    End If
    ent.Set(Of String)(fldETABSGuid, g)
    Return ent
  End Function
  ''' <summary>
  ''' Uses the same schema as MakeGuidEntity but fills the "ETABSGuids" field with a list of
  ''' strings.
  ''' </summary>
  Friend Function MakeListOfGuidsEntity(gs As IList(Of String)) As Entity
    Dim guidSchema As Schema = RevitDBUtils.GetCydeRen2013GuidSchema(True)
    If guidSchema Is Nothing Then
      Return Nothing
    End If
    Dim ent As Entity = New Entity(guidSchema)
    If ent Is Nothing Then
      Return Nothing
    End If
    Dim fld As Field = guidSchema.GetField("ETABSGuids")
    If fld Is Nothing Then
      Return Nothing
    End If
    ent.Set(Of IList(Of String))(fld, gs)
    Return ent
  End Function
  ''' <summary>
  ''' Returns False only when no floor types are loaded. Each floor's extents are computed first,
  ''' for the opening pass. A failure there is a warning and leaves the limit as initialize() set
  ''' it.
  ''' </summary>
  Public Function ImportAddZENLELIXFloor(NumberRevitFloors As Integer, ZENLELIXFloors() As modVer3.rvtFloors, zenlelixArcs() As modVer3.rvtArcs) As Boolean
    If m_FloorTypesList Is Nothing OrElse m_FloorTypesList.Count = 0 Then Return False

    Dim j As Integer = 0
    Dim floorType1 As FloorType = m_FloorTypesList(0)
    Dim i, k As Integer
    Dim NewFloorId As ElementId
    Dim FloorLimits(NumberRevitFloors) As udtObjectLimit
    Dim Floors As New SortedDictionary(Of Integer, ElementId)
    modXMLWriter.XMLMainElementAdd("Add-New-Floor", "8", 0, Nothing, Nothing)
    For k = 1 To NumberRevitFloors
      FloorLimits(k).initialize()
      Try
        FloorLimits(k) = FillLimit(ZENLELIXFloors(k).NumberPoints, ZENLELIXFloors(k).X, ZENLELIXFloors(k).y, ZENLELIXFloors(k).z)
      Catch ex As Exception
        AddWarning(ex.Message, 0, "retrieve ZenleLix object extents")
      End Try
    Next k
    Dim m As Integer = 0
    For i = 1 To NumberRevitFloors
      Try
        ' j rises for every entry in this pass, openings included, and again for each opening in
        ' the second pass.
        j = j + 1
        StatusForm.lbl.Text = "Adding Floor...(" & Trim(Str(j)) & "/" & Trim(Str(NumberRevitFloors)) & ")"
        StatusForm.Refresh()
        ' Openings and records with 2 or fewer points produce no floor here.
        If ZENLELIXFloors(i).IsOpening Or ZENLELIXFloors(i).NumberPoints <= 2 Then Continue For
        NewFloorId = ElementId.InvalidElementId
        ' Sloped records become slabs with a slope arrow; the rest go to AddOneZENLELIXFloor.
        If ZENLELIXFloors(i).IsSloped Then
          NewFloorId = AddOneZENLELIXSlab(ZENLELIXFloors(i), i, zenlelixArcs)
        Else
          NewFloorId = AddOneZENLELIXFloor(ZENLELIXFloors(i), i, zenlelixArcs)
        End If
        If NewFloorId <> ElementId.InvalidElementId Then
          Floors(i) = NewFloorId
          m = m + 1
          ' The seventh activity entry is updated only if the list has more than 6 items.
          If Not (sForm Is Nothing) AndAlso sForm.lstActivity.Items.Count > 6 Then
            sForm.lstActivity.Items(6) = "  Total Floors Updated...(" & Trim(Str(m)) & "/" & Trim(Str(NumberRevitFloors)) & ")"
            sForm.lstActivity.Refresh()
          End If
        End If
      Catch ex As Exception
        AddWarning(ex.Message, 0, "add new floor")
      End Try
    Next
    If Not ImportOpenings Then Return True
    For i = 1 To NumberRevitFloors
      Try
        If Not ZENLELIXFloors(i).IsOpening Then Continue For
        j = j + 1
        StatusForm.lbl.Text = "Adding Floor...(" & Trim(Str(j)) & "/" & Trim(Str(NumberRevitFloors)) & ")"
        StatusForm.Refresh()
        ' Floors holds only floors that were created, so openings whose parent failed find no
        ' host.
        AddOneZENLELIXFloorOpening(ZENLELIXFloors(i), i, NumberRevitFloors, Floors, FloorLimits)
      Catch ex As Exception
        AddWarning(ex.Message, 0, "add new floor opening")
      End Try
    Next
    GC.Collect()
    GC.WaitForPendingFinalizers()

    Return True

  End Function
  ''' <summary>
  ''' Picks a floor type by the section's parameter count. With 6 parameters it takes the first
  ''' composite-deck type, otherwise the first type that is not a deck. For a list [deck, generic]
  ''' and a 4-parameter section, generic is chosen, with the first type as fallback.
  ''' </summary>
  Public Function AddOneZENLELIXSlab(ByVal ZENLELIXFloor As modVer3.rvtFloors, ByVal i As Integer, zenlelixArcs() As modVer3.rvtArcs) As ElementId
    Try
      Dim floorType1 As FloorType = Nothing
      Dim n As Integer = m_FloorTypesList.Count - 1
      For d As Integer = 0 To n
        If ZENLELIXFloor.Section.NumberParameters = 6 Then
          If RevitDBUtils.FloorTypeIsCompositeDeck(m_FloorTypesList(d)) Then
            floorType1 = m_FloorTypesList(d)
            Exit For
          End If
        Else
          If Not RevitDBUtils.FloorTypeIsCompositeDeck(m_FloorTypesList(d)) Then
            floorType1 = m_FloorTypesList(d)
            Exit For
          End If
        End If
      Next
      If floorType1 Is Nothing AndAlso m_FloorTypesList.Count > 0 Then
        floorType1 = m_FloorTypesList(0)
      End If
      If floorType1 Is Nothing Then Return ElementId.InvalidElementId
      If ZENLELIXFloor.NumberPoints < 3 Then Return ElementId.InvalidElementId
      Dim isSlab As Boolean = True
      Dim baseOffset As Boolean = False
      Dim zMin As Double
      ' With isSlab set True, the boundary is built as a slab profile. zMin comes back from the
      ' call and picks the slab's level.
      Dim curves As CurveArray = CreateRevitFloorCurves(ZENLELIXFloor.NumberPoints, ZENLELIXFloor.FirstArea,
                                 ZENLELIXFloor.X, ZENLELIXFloor.y, ZENLELIXFloor.z, zenlelixArcs, isSlab, zMin, baseOffset)
      Dim floorLevel As Level = GetStoryLevelForSAPImport(zMin, True)
      If floorLevel Is Nothing Then Return ElementId.InvalidElementId
      Dim slope As Double = 0
      ' CreateRevitFloorSlope returns the slope arrow and sets slope, which NewSlab then uses to
      ' tilt the slab along that line.
      Dim slopeLine As Line = CreateRevitFloorSlope(ZENLELIXFloor, slope)
      Dim newFloor As Floor = pApplication.ActiveUIDocument.Document.Create.NewSlab(curves, floorLevel, slopeLine, slope, True)
      newFloor.FloorType = floorType1
      If newFloor Is Nothing Then Return ElementId.InvalidElementId
      UpdateFloorDirectionThicknessAndSection(i, newFloor, ZENLELIXFloor, False)
      ' The slope is read back and written again only when it differs exactly from the computed
      ' value.
      Dim slabSlopeParameter As Parameter = newFloor.Parameter(BuiltInParameter.ROOF_SLOPE)
      If Not (slabSlopeParameter Is Nothing) Then
        Dim slabSlope As Double = slabSlopeParameter.AsDouble
        If slabSlope <> slope Then slabSlopeParameter.Set(slope)
      End If
      If Not String.IsNullOrEmpty(ZENLELIXFloor.GUIDS.ETABSGUID) Then
        RevitDBUtils.AssignSharedParameter2(newFloor, "ETABS GUID", ZENLELIXFloor.GUIDS.ETABSGUID)
      End If
      RevitDBUtils.AssignSharedParameter2(newFloor, "SAP2000 Name", ZENLELIXFloor.Name)
      ' The computed slope is also stored as a shared number parameter next to the GUID and name.
      RevitDBUtils.AssignDoubleSharedParameter(newFloor, "Computed Slope", slope)
      Return newFloor.Id
    Catch ex As Exception
      AddWarning(ex.Message, 0, " add new ramp")
      Return ElementId.InvalidElementId
    End Try
  End Function

End Module
