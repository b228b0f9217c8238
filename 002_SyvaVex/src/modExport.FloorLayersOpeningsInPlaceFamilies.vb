' Converts Revit openings, shafts and in-place family analytical models into entries in the
' module's shared export arrays. Openings become floor records in RevitProjectFloors. Their
' outline comes from boundary curves or from a boundary rectangle handled by
' SetFloorAreaFromBoundaryRect, and shafts also get a vertical range from
' ImportOneShaftParameters. In-place families become one line record per tessellated segment in
' RevitProjectLines, with the family's types attached as sections and a material applied last.
' Each import reserves slots by raising the shared counters NumberRevitProjectFloors or
' NumberRevitProjectLines, and refreshes the progress list on SForm at intervals.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure

Partial Module modExport

    ''' <summary>
    ''' Fills a floor record's point list and area loops from boundary points, using 1-based arrays
    ''' with index 0 unused. Two points are treated as opposite corners of a rectangle, and any
    ''' other count is read as a sequence of closed loops.
    ''' </summary>
    Private Sub SetFloorAreaFromBoundaryRect(ByRef aFloor As rvtFloors, br As IList(Of XYZ))
        If br.Count = 2 Then
            aFloor.NumberPoints = 4
            ReDim aFloor.X(aFloor.NumberPoints)
            ReDim aFloor.Y(aFloor.NumberPoints)
            ReDim aFloor.Z(aFloor.NumberPoints)

            Dim NumberAreas = 1
            Dim NumberOpeningPoints = 4
            ReDim Preserve aFloor.Areas(NumberAreas)
            aFloor.NumberAreas = NumberAreas
            aFloor.Areas(NumberAreas).NumberPoints = 4
            ReDim Preserve aFloor.Areas(NumberAreas).Ptx(NumberOpeningPoints)
            ReDim Preserve aFloor.Areas(NumberAreas).Pty(NumberOpeningPoints)
            ReDim Preserve aFloor.Areas(NumberAreas).Ptz(NumberOpeningPoints)
            ReDim Preserve aFloor.Areas(NumberAreas).arcNo(NumberOpeningPoints)

            ' When the heights differ, the two corners span a vertical face. For example, br =
            ' (0,0,3) and (5,0,10) gives (0,0,3), (0,0,10), (5,0,10), (5,0,3), walking bottom, up,
            ' across, then down.
            If br(0).Z <> br(1).Z Then
                Dim floorHeight = Math.Max(br(0).Z, br(1).Z)
                Dim floorDepth = Math.Min(br(0).Z, br(1).Z)
                aFloor.X(1) = br(0).X
                aFloor.Y(1) = br(0).Y
                aFloor.Z(1) = floorDepth
                aFloor.X(2) = br(0).X
                aFloor.Y(2) = br(0).Y
                aFloor.Z(2) = floorHeight
                aFloor.X(3) = br(1).X
                aFloor.Y(3) = br(1).Y
                aFloor.Z(3) = floorHeight
                aFloor.X(4) = br(1).X
                aFloor.Y(4) = br(1).Y
                aFloor.Z(4) = floorDepth

                For i = 1 To 4
                    aFloor.Areas(NumberAreas).Ptx(i) = aFloor.X(i)
                    aFloor.Areas(NumberAreas).Pty(i) = aFloor.Y(i)
                    aFloor.Areas(NumberAreas).Ptz(i) = aFloor.Z(i)
                    aFloor.Areas(NumberAreas).arcNo(i) = 0
                Next
                aFloor.Section.NumberLayers = -1
            Else
                ' When both corners share a height, the record gets no points and one empty area,
                ' and its section is reset to no layers with one-slot layer arrays.
                aFloor.NumberPoints = 0
                ReDim aFloor.X(aFloor.NumberPoints)
                ReDim aFloor.Y(aFloor.NumberPoints)
                ReDim aFloor.Z(aFloor.NumberPoints)

                NumberAreas = 1
                NumberOpeningPoints = 0
                ReDim Preserve aFloor.Areas(NumberAreas)
                aFloor.NumberAreas = NumberAreas
                ReDim Preserve aFloor.Areas(NumberAreas).Ptx(NumberOpeningPoints)
                ReDim Preserve aFloor.Areas(NumberAreas).Pty(NumberOpeningPoints)
                ReDim Preserve aFloor.Areas(NumberAreas).Ptz(NumberOpeningPoints)
                ReDim Preserve aFloor.Areas(NumberAreas).arcNo(NumberOpeningPoints)
                aFloor.Section.NumberLayers = 0
                ReDim aFloor.Section.LayerMaterialID(1)
                ReDim aFloor.Section.LayerThickness(1)
            End If
        Else
            ' lastPoint holds the first point of the loop being collected, and a loop closes once
            ' the following point matches it.
            Dim lastPoint As New XYZ(0, 0, 0)
            aFloor.NumberPoints = br.Count
            ReDim aFloor.X(aFloor.NumberPoints)
            ReDim aFloor.Y(aFloor.NumberPoints)
            ReDim aFloor.Z(aFloor.NumberPoints)

            Dim NumberAreas = 0
            Dim NumberOpeningPoints = 0
            For i = 1 To br.Count
                Dim currentPoint As XYZ = br(i - 1)

                aFloor.X(i) = currentPoint.X
                aFloor.Y(i) = currentPoint.Y
                aFloor.Z(i) = currentPoint.Z

                ' A zero count means the previous loop has closed or this is the first point, so a
                ' new area is opened and its start remembered. For example, a square A,B,C,D gives
                ' one area: at D the wrapped next point is br(0)=A, which equals the start, so the
                ' area closes with 4 points.
                If NumberOpeningPoints = 0 Then
                    NumberAreas = NumberAreas + 1
                    ReDim Preserve aFloor.Areas(NumberAreas)
                    aFloor.NumberAreas = NumberAreas

                    lastPoint = currentPoint
                End If
                NumberOpeningPoints = NumberOpeningPoints + 1
                aFloor.Areas(NumberAreas).NumberPoints = NumberOpeningPoints

                ReDim Preserve aFloor.Areas(NumberAreas).Ptx(NumberOpeningPoints)
                ReDim Preserve aFloor.Areas(NumberAreas).Pty(NumberOpeningPoints)
                ReDim Preserve aFloor.Areas(NumberAreas).Ptz(NumberOpeningPoints)
                ReDim Preserve aFloor.Areas(NumberAreas).arcNo(NumberOpeningPoints)
                aFloor.Areas(NumberAreas).Ptx(NumberOpeningPoints) = aFloor.X(i)
                aFloor.Areas(NumberAreas).Pty(NumberOpeningPoints) = aFloor.Y(i)
                aFloor.Areas(NumberAreas).Ptz(NumberOpeningPoints) = aFloor.Z(i)
                aFloor.Areas(NumberAreas).arcNo(NumberOpeningPoints) = 0

                ' For the last point the comparison wraps to br(0), the start of the first loop. A
                ' final loop that never closes keeps the points gathered so far. An empty br
                ' produces no points and leaves NumberAreas untouched.
                Dim nextPoint As XYZ = If(i = br.Count, br(0), br(i))
                ' loop back to point 0
                If SameDBXYZs(lastPoint, nextPoint, 0.01) Then
                    NumberOpeningPoints = 0
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the deck profile dimensions of one compound layer into Section.Parameters. It returns
    ''' False only when the layer has no deck profile (id -1), and True otherwise, whether or not
    ''' any parameters were written.
    ''' </summary>
    Private Function ImportOneFloorLayerParameters(layerNumber As Integer, m_slabLayer As CompoundStructureLayer, ByRef Section As rvtSection) As Boolean
        If m_slabLayer.DeckProfileId.IntegerValue = -1 Then
            Return False
        End If
        Dim element As Element = pApplication.ActiveUIDocument.Document.GetElement(m_slabLayer.DeckProfileId)
        Dim famSymbol = TryCast(element, FamilySymbol)
        Dim hr As Double
        Dim WR As Double
        Dim rr As Double
        Dim sr As Double
        Dim thickness As Double
        Dim hrExists = False
        Dim WRExists = False
        Dim rrExists = False
        Dim srExists = False
        Dim thicknessExists = False
        ' Only Bound and Embedded decks are scanned, so for Invalid nothing is found and Section
        ' stays unchanged. Names are matched exactly, including case, as in "wr" and "Sr".
        Select Case m_slabLayer.DeckEmbeddingType
            Case StructDeckEmbeddingType.Invalid
            Case StructDeckEmbeddingType.Bound, StructDeckEmbeddingType.Embedded
                For Each famParameter As Autodesk.Revit.DB.Parameter In famSymbol.Parameters
                    Dim strParameterName As String = famParameter.Definition.Name
                    Select Case strParameterName
                        Case "hr"
                            hrExists = True
                            hr = famParameter.AsDouble()
                        Case "rr"
                            rrExists = True
                            rr = famParameter.AsDouble()
                        Case "wr"
                            WRExists = True
                            WR = famParameter.AsDouble()
                        Case "Sr"
                            srExists = True
                            sr = famParameter.AsDouble()
                        Case "Thickness"
                            thicknessExists = True
                            thickness = famParameter.AsDouble()
                    End Select
                Next
        End Select
        ' All five values must be present before anything is written. Parameters is then
        ' re-dimensioned to 6, replacing any earlier list, with the layer number first and the
        ' dimensions in fixed order.
        If thicknessExists And rrExists And WRExists And hrExists And srExists Then
            Section.NumberParameters = 6
            ReDim Section.Parameters(Section.NumberParameters)
            Section.Parameters(1).Name = "Layer Number"
            Section.Parameters(1).DValue = layerNumber
            Section.Parameters(2).Name = "HR"
            Section.Parameters(2).DValue = hr
            Section.Parameters(3).Name = "WR"
            Section.Parameters(3).DValue = WR
            Section.Parameters(4).Name = "RR"
            Section.Parameters(4).DValue = rr
            Section.Parameters(5).Name = "SR"
            Section.Parameters(5).DValue = sr
            Section.Parameters(6).Name = "THICKNESS"
            Section.Parameters(6).DValue = thickness
        End If
        Return True
    End Function

    ''' <summary>
    ''' Exports one opening as a floor record in the next slot of RevitProjectFloors. It returns
    ''' False for a missing opening, for one with neither boundary curves nor a boundary rectangle,
    ''' or for any error while filling the record.
    ''' </summary>
    Private Function ImportOneOpening(ByRef Open As Opening) As Boolean
        XMLMainElementAdd("Opening", "8", 0, Nothing, Nothing) 'Must be before

        ' The XML element above is added even when the checks below reject the opening, and
        ' accepted openings pass through a second call after the boundary check.
        If Open Is Nothing Then Return False
        Dim category As Category = Open.Category
        ' Openings without a category get -1, which matches none of the category tests below.
        Dim categoryId As BuiltInCategory = CType(If(category IsNot Nothing, category.Id.IntegerValue, -1), BuiltInCategory)

        Dim aCurveArray As CurveArray = Open.BoundaryCurves
        If (aCurveArray Is Nothing) AndAlso (Open.BoundaryRect Is Nothing) Then
            Return False
        End If

        XMLMainElementAdd("Opening", "8", 0, Nothing, Nothing)

        ' The counter is raised first so the With block writes into the new slot, and the Catch
        ' undoes this.
        NumberRevitProjectFloors = NumberRevitProjectFloors + 1
        Dim DepthTop As Double
        Dim DepthBottom As Double
        Try
            Dim N As Integer = 0
            With RevitProjectFloors(NumberRevitProjectFloors)
                .GUIDS.RevitGUID = Open.UniqueId
                .GUIDS.ETABSGUID = RetrieveOpeningETABSGuid(Open)
                .ID = Open.Id.IntegerValue
                .Name = Open.Name
                .Depth = 0
                .Width = 0

                ' For shafts, Depth holds the bottom elevation and Width the height span, so a
                ' bottom of 12 and a top of 24 give Depth 12 and Width 12. The helper's return
                ' value is not checked, so on failure both values stay as it left them.
                If categoryId = BuiltInCategory.OST_ShaftOpening Then
                    ImportOneShaftParameters(Open, DepthBottom, DepthTop)
                    .Depth = DepthBottom
                    .Width = DepthTop - DepthBottom
                End If

                ' Openings carry no layers, and the layer arrays are given one slot.
                .Section.NumberLayers = 0
                ReDim .Section.LayerMaterialID(1)
                ReDim .Section.LayerThickness(1)
            End With


            ' The curve outline is used when it exists; otherwise the boundary rectangle is used,
            ' and the earlier check guarantees one of the two is present.
            If (aCurveArray Is Nothing) Then
                SetFloorAreaFromBoundaryRect(RevitProjectFloors(NumberRevitProjectFloors), Open.BoundaryRect)
            Else
                SetFloorOpenArea(RevitProjectFloors(NumberRevitProjectFloors), aCurveArray)
            End If

        Catch ex As Exception
            ' On failure the slot is cleared and the counter decremented, so the next opening
            ' reuses the slot.
            AddWarning(ex.Message, Open.Id.IntegerValue, "export floor opening")
            RevitProjectFloors(NumberRevitProjectFloors) = Nothing
            NumberRevitProjectFloors -= 1
            Return False
        End Try
        ' Progress is shown for the first record, for every fifth, and for the last expected one,
        ' which limits list refreshes.
        If (NumberRevitProjectFloors = 1) Or (NumberRevitProjectFloors Mod 5 = 0) Or (NumberRevitProjectFloors = MaxRevitFloors) Then
            SForm.lstActivity.Items(6) = "  Total Floor Processed...(" & Trim(Str(NumberRevitProjectFloors)) & "/" & Trim(Str(MaxRevitFloors)) & ")"
            SForm.lstActivity.Refresh()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Computes a shaft opening's vertical extent from its level and instance parameters. For
    ''' example, a level at 10 with Base Offset 2 and Unconnected Height 12 gives bottomElev 12 and
    ''' topElev 24.
    ''' </summary>
    Private Function ImportOneShaftParameters(Open As Opening, ByRef bottomElev As Double, ByRef topElev As Double) As Boolean
        Dim baseOffsetValue As Double
        Try

            Dim Constraint As Integer = 0
            Dim A_Height, a_topoffset, A_Elev As Double
            Dim topOffsetValue As Double
            Dim LevelId As ElementId
            Dim Element As Element
            Dim Level As Level
            A_Height = 1.0E-32
            a_topoffset = 1.0E-32
            A_Elev = 0

            LevelId = Open.LevelId
            Element = pApplication.ActiveUIDocument.Document.GetElement(LevelId)
            Level = TryCast(Element, Level)
            ' Without a resolvable level, bottomElev and topElev keep the caller's values, and the
            ' offsets are added to those.
            If Level IsNot Nothing Then
                bottomElev = Level.Elevation
                topElev = Level.Elevation
            End If
            ' Parameter names are matched exactly as listed, and a missing Base Offset or
            ' Unconnected Height counts as 0.
            For Each famParameter As Autodesk.Revit.DB.Parameter In Open.Parameters
                Constraint = famParameter.AsElementId().IntegerValue
                Dim strParameterName As String = famParameter.Definition.Name
                If (strParameterName = "Base Constraint") Then
                    If Constraint > 0 Then A_Height = famParameter.AsDouble()
                End If
                If strParameterName = "Top Constraint" Then
                    If Constraint > 0 Then a_topoffset = famParameter.AsDouble()
                End If
                If (strParameterName = "Top Offset") Then topOffsetValue = famParameter.AsDouble()
                If (strParameterName = "Base Offset") Then baseOffsetValue = famParameter.AsDouble()
                If (strParameterName = "Unconnected Height") Then A_Elev = famParameter.AsDouble()
            Next
            ' The result depends only on the level elevation, Base Offset and Unconnected Height.
            bottomElev = bottomElev + baseOffsetValue
            topElev = bottomElev + A_Elev
        Catch ex As Exception
            ' On error both outputs may hold partly computed values, and the caller receives only
            ' False.
            AddWarning(ex.Message, Open.Id.IntegerValue, "export shaft opening")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Exports the active analytical curves of an in-place family instance as line records, one per
    ''' segment of each tessellated curve, so a curve tessellated into n points yields n-1 records.
    ''' It returns False when there is no instance or no analytical model.
    ''' </summary>
    Private Function ImportOneInPlaceFamilyModel(ByRef familyInstance As FamilyInstance) As Boolean
        Dim FirstLineNumber As Integer
        Dim LastLineNumber As Integer

        XMLMainElementAdd("InPlaceFamily", "7", 0, Nothing, Nothing) 'Must be before
        If familyInstance Is Nothing OrElse (familyInstance.GetAnalyticalModel()) Is Nothing Then
            Return False
        End If

        Dim analyticalModel = familyInstance.GetAnalyticalModel()
        ' This is the first slot the instance will use, and the material loop at the end starts
        ' here.
        Dim ModelFirstLineNumber As Integer = NumberRevitProjectLines + 1

        For Each curve In analyticalModel.GetCurves(AnalyticalCurveType.ActiveCurves)
            Dim points As IList(Of XYZ) = curve.Tessellate()
            ' FirstLineNumber and LastLineNumber track the current curve. After the loops,
            ' LastLineNumber is the final segment of the last curve that produced one.
            For i = 1 To (points.Count - 1)
                NumberRevitProjectLines = NumberRevitProjectLines + 1
                If i = 1 Then
                    FirstLineNumber = NumberRevitProjectLines
                End If
                If i = points.Count - 1 Then
                    LastLineNumber = NumberRevitProjectLines
                End If
                ' A failure here only logs a warning, and the slot is kept and still receives
                ' sections below.
                Try
                    XMLMainElementAdd("InPlaceFamily", "7", 0, Nothing, Nothing) 'Must be before
                    With RevitProjectLines(NumberRevitProjectLines)
                        .GUIDS.RevitGUID = familyInstance.UniqueId
                        .ID = familyInstance.Id.IntegerValue
                        .GUIDS.ETABSGUID = RevitDBUtils.RetrieveFrameMemberETABSGuids(familyInstance)
                        .Name = familyInstance.Name
                        .x1 = points.Item(i - 1).X
                        .y1 = points.Item(i - 1).Y
                        .z1 = points.Item(i - 1).Z
                        .x2 = points.Item(i).X
                        .Y2 = points.Item(i).Y
                        .z2 = points.Item(i).Z
                        ' Name is replaced by the type name, which the section matching below
                        ' compares against.
                        .Name = familyInstance.Symbol.Name
                        Dim ThisLocation As LocationPoint = If(TypeOf familyInstance.Location Is LocationPoint, CType(familyInstance.Location, LocationPoint), Nothing)
                        If ThisLocation IsNot Nothing Then
                            .OrientationAngle = -ThisLocation.Rotation
                        End If
                        ReDim .IR(6)
                    End With
                Catch ex As Exception
                    AddWarning(ex.Message, familyInstance.Id.IntegerValue, "export in place family model")
                End Try
                RevitProjectLines(NumberRevitProjectLines).NumberAutoSections = 0
                Dim document = pApplication.ActiveUIDocument.Document
                ' Only the first segment of each curve scans the family's types. Every type
                ' becomes an auto-section, and the one whose name equals the instance's type name
                ' becomes the active Section.
                If i = 1 Then
                    Dim ids = familyInstance.Symbol.Family.GetFamilySymbolIds
                    For Each elementId As ElementId In ids
                        Dim element As Element = document.GetElement(elementId)
                        Dim famSymbol = TryCast(element, FamilySymbol)
                        If famSymbol Is Nothing Then
                            Continue For
                        End If
                        With RevitProjectLines(NumberRevitProjectLines)
                            Dim NumberAutoSections As Integer = .NumberAutoSections
                            NumberAutoSections = NumberAutoSections + 1
                            .NumberAutoSections = NumberAutoSections
                            ReDim Preserve .AutoSectionNames(NumberAutoSections)
                            .AutoSectionNames(NumberAutoSections) = Trim(famSymbol.Name)
                            ReDim Preserve .AutoSections(NumberAutoSections)
                            .AutoSections(NumberAutoSections).ID = famSymbol.Id.IntegerValue
                            ImportOneSectionParameters(.AutoSections(NumberAutoSections), famSymbol)
                            If famSymbol.Name = .Name Then
                                .Section = .AutoSections(NumberAutoSections)
                            End If
                        End With
                    Next
                Else
                    ' Later segments take the section list and active section from the curve's
                    ' first segment instead of rescanning the family.
                    With RevitProjectLines(NumberRevitProjectLines)
                        Dim NumberAutoSections As Integer = RevitProjectLines(FirstLineNumber).NumberAutoSections
                        .NumberAutoSections = NumberAutoSections
                        ReDim Preserve .AutoSectionNames(NumberAutoSections)
                        ReDim Preserve .AutoSections(NumberAutoSections)

                        For j = 1 To NumberAutoSections
                            .AutoSectionNames(j) = RevitProjectLines(FirstLineNumber).AutoSectionNames(j)
                            .AutoSections(j) = RevitProjectLines(FirstLineNumber).AutoSections(j)
                        Next
                        .Section = RevitProjectLines(FirstLineNumber).Section
                    End With
                End If
            Next
        Next

        ' The material is applied only after sections are chosen, because assigning Section
        ' replaces the whole value, MatNo included.
        Dim materialNumber = ImportOneMaterialFromFamilyInstance(familyInstance)
        ' Every line made for this instance, across all curves, receives the material. If no line
        ' was made, no slot receives it.
        For i = ModelFirstLineNumber To LastLineNumber
            RevitProjectLines(i).Section.MatNo = materialNumber
        Next
        ' The check runs once after all segments, so multiples of 5 passed over within one
        ' instance are not shown. For example, a count going from 3 to 7 shows nothing.
        If (NumberRevitProjectLines = 1) Or (NumberRevitProjectLines Mod 5 = 0) Or (NumberRevitProjectLines = MaxRevitLines) Then
            SForm.lstActivity.Items(4) = "  Total Frames Processed...(" & Trim(Str(NumberRevitProjectLines)) & "/" & Trim(Str(MaxRevitLines)) & ")"
            SForm.lstActivity.Refresh()
        End If
        Return True
    End Function

End Module
