' Turns imported analysis frame lines held in AutoDeskModel.RevitLines into Revit structural
' columns, beams and braces in the active document. AddOneZENLELIXFrameObject picks a family type
' from the modImportNew lookups by line type and section name. It also resolves the material and
' the story levels, then passes the work to PlaceColumn, PlaceBeam or PlaceBrace. Each of these
' builds geometry ordered from its lower end upward, creates the instance, then writes levels,
' rotation, material, shared parameters, end releases and offsets. Level lookup goes through
' GetStoryLevelForSAPImport, which uses SAP2000levelCutoffs when it is filled and otherwise
' levelsDictionary, walked as if in ascending elevation order. Element creation and parameter
' writes need a transaction already open on the active document, and these methods do not open
' one.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.ApplicationServices
Imports System.Math
Imports System.IO
Imports Autodesk.Revit.DB.ExtensibleStorage

Partial Module modImport


    ''' <summary>
    ''' Loads one named type of a framing family into the active document, finding the family file
    ''' by family name in FramingFamilyFilenames. It then registers the family's types in
    ''' ProjectFramingFamilyTypes under a (converted family name, type name) key so later section
    ''' lookups can find them.
    ''' </summary>
    Public Function LoadFamilyNameForBeam(ByVal inFamilyName As String, ByVal inSymbolName As String) As Boolean

        Dim retFlag As Boolean
        ' A family name with no known file returns False without touching the document.
        If Not modImportNew.FramingFamilyFilenames.ContainsKey(inFamilyName) Then Return False
        'Load into current project the single member type that we need
        Dim adoc As Document = pApplication.ActiveUIDocument.Document
        Try

            Dim FullFamilyInputFile As String = modImportNew.FramingFamilyFilenames(inFamilyName)
            Dim loadOptions As New continueloadingfamilyclass
            Dim newfamSymbol As FamilySymbol = Nothing

            retFlag = pApplication.ActiveUIDocument.Document.LoadFamilySymbol(FullFamilyInputFile, inSymbolName, loadOptions, newfamSymbol)
            If retFlag AndAlso newfamSymbol IsNot Nothing Then
                'now add these new types to hashtable
                For Each fsID As ElementId In newfamSymbol.Family.GetFamilySymbolIds
                    Dim el As Element = adoc.GetElement(fsID)
                    Dim symb As FamilySymbol = TryCast(el, FamilySymbol)
                    If symb Is Nothing Then Continue For
                    ' Keys use the family name after ImperialFamilyOrParameterName, so code
                    ' looking up these types must build its PairStrings from the same converted
                    ' name.
                    Dim famName As String = ImperialFamilyOrParameterName(symb.Family.Name)
                    Dim famSymbol As New modImportNew.PairStrings(famName, symb.Name)
                    modImportNew.ProjectFramingFamilyTypes(famSymbol) = symb
                Next
            End If
            ' Whatever LoadFamilySymbol returned, reaching this line gives True; only an exception
            ' inside the Try leads to False.
            Return True


        Catch ex As Exception
            AddWarning(ex.Message, 0, "load framing family '" & inFamilyName & "'")
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Creates one Revit element for a chain of model lines given by index. The first line supplies
    ''' line type, section, material, orientation and bottom elevation, and the last line supplies
    ''' the top elevation. Only columns use the whole chain; beams and braces are built from the
    ''' first line alone. Returns the new id or InvalidElementId.
    ''' </summary>
    Public Function AddOneZENLELIXFrameObject(ByVal LineNos As List(Of Integer), Optional ByVal bottomSpliceHeight As Double = 0.0#, Optional ByVal topSpliceHeight As Double = 0.0#) As ElementId

        If LineNos Is Nothing Or AutoDeskModel.RevitLines Is Nothing Then Return ElementId.InvalidElementId
        Dim firstLineNo As Integer = LineNos.First()
        Dim lastLineNo As Integer = LineNos(LineNos.Count - 1)
        ' Index 0 or below counts as invalid, so model line numbering is expected to start at 1.
        If firstLineNo <= 0 Or lastLineNo <= 0 Then Return ElementId.InvalidElementId

        ' Using Min and Max makes the span independent of drawing direction, e.g. first z1 = 30
        ' and last z2 = 0 give zMin 0 and zMax 30.
        Dim z1 As Double = AutoDeskModel.RevitLines(firstLineNo).z1
        Dim z2 As Double = AutoDeskModel.RevitLines(lastLineNo).z2
        Dim zMin As Double = Min(z1, z2)
        Dim zMax As Double = Max(z1, z2)

        ' LineType 1 is a column, 2 a beam and 3 a brace; any other value matches no branch below
        ' and ends with InvalidElementId.
        Dim lineType As Long = AutoDeskModel.RevitLines(firstLineNo).LineType
        Dim sectionName As String = Trim(AutoDeskModel.RevitLines(firstLineNo).Section.Name)
        Try
            Dim shapeType As FamilySymbol = Nothing

            'see if we have a custom section shape type for this section
            Select Case lineType
                ' The default type stays unless the user mapped this section name to a family/type
                ' pair that is also loaded in the project.
                Case 1  'this is a column line element
                    shapeType = modImportNew.defaultColumnType
                    If modImportNew.SelectedColumnTypes.ContainsKey(sectionName) Then
                        Dim famSymbol As modImportNew.PairStrings = modImportNew.SelectedColumnTypes(sectionName)
                        If modImportNew.ProjectColumnFamilyTypes.ContainsKey(famSymbol) Then shapeType = modImportNew.ProjectColumnFamilyTypes(famSymbol)
                    End If
                Case 2  'this is a framing line element
                    shapeType = modImportNew.defaultFramingType
                    If modImportNew.SelectedBeamTypes.ContainsKey(sectionName) Then
                        Dim famSymbol As modImportNew.PairStrings = modImportNew.SelectedBeamTypes(sectionName)
                        If modImportNew.ProjectFramingFamilyTypes.ContainsKey(famSymbol) Then shapeType = modImportNew.ProjectFramingFamilyTypes(famSymbol)
                    End If
                Case 3  'this is a bracing line element
                    shapeType = modImportNew.defaultFramingType
                    If modImportNew.SelectedBraceTypes.ContainsKey(sectionName) Then
                        Dim famSymbol As modImportNew.PairStrings = modImportNew.SelectedBraceTypes(sectionName)
                        If modImportNew.ProjectFramingFamilyTypes.ContainsKey(famSymbol) Then shapeType = modImportNew.ProjectFramingFamilyTypes(famSymbol)
                    End If
            End Select

            'get Revit material name if defined for this line
            Dim matName As String = ""
            Dim matNo As Integer = Max(AutoDeskModel.RevitLines(firstLineNo).MatNo, AutoDeskModel.RevitLines(firstLineNo).Section.MatNo)
            If matNo > 0 AndAlso matNo <= AutoDeskModel.NumberRevitMaterials Then
                matName = AutoDeskModel.RevitMaterials(matNo).MaterialName
            End If

            ' The base is the level at or below the lowest point, and the top (getBelow False) is
            ' the level at or above the highest point.
            Dim StoryCodeBelowBase As Level = GetStoryLevelForSAPImport(zMin)
            Dim StoryCodeBelowTop As Level = GetStoryLevelForSAPImport(zMax, False)

            If lineType = 1 Then   'add column
                ' Columns and braces need both levels; beams below only need the base level.
                If StoryCodeBelowBase Is Nothing Or StoryCodeBelowTop Is Nothing Then Return ElementId.InvalidElementId
                If shapeType Is Nothing Then shapeType = modImportNew.defaultColumnType
                If shapeType Is Nothing Then
                    ' The message box appears only the first time per flag; after that, calls fail
                    ' quietly with InvalidElementId.
                    If Not StructuralColumnWarning Then MsgBox("No structural column family is present in Revit Structure project. Unable to create new column.")
                    StructuralColumnWarning = True
                    Return ElementId.InvalidElementId
                End If
                Return PlaceColumn(LineNos, shapeType, StoryCodeBelowBase, StoryCodeBelowTop, bottomSpliceHeight, topSpliceHeight, matName)
            ElseIf lineType = 2 Then   'add framing beam
                If StoryCodeBelowBase Is Nothing Then Return ElementId.InvalidElementId
                If shapeType Is Nothing Then
                    shapeType = modImportNew.defaultFramingType
                End If
                If shapeType Is Nothing Then
                    If Not StructuralBeamWarning Then MsgBox("No structural framing family is present in Revit Structure project. Unable to create new beam.")
                    StructuralBeamWarning = True
                    Return ElementId.InvalidElementId
                End If
                ' The beam gets the original z1 and z2 of the first line; PlaceBeam reorders them
                ' if its curve was flipped.
                Return PlaceBeam(AutoDeskModel.RevitLines(firstLineNo), AutoDeskModel.RevitArcs, StoryCodeBelowBase, shapeType, z1, z2, matName)
            ElseIf lineType = 3 Then   'add framing brace
                If StoryCodeBelowBase Is Nothing Or StoryCodeBelowTop Is Nothing Then Return ElementId.InvalidElementId
                If shapeType Is Nothing Then shapeType = modImportNew.defaultFramingType
                If shapeType Is Nothing Then
                    If Not StructuralBraceWarning Then MsgBox("No structural framing family is present in Revit Structure project. Unable to create new brace.")
                    StructuralBraceWarning = True
                    Return ElementId.InvalidElementId
                End If
                Return PlaceBrace(AutoDeskModel.RevitLines(firstLineNo), AutoDeskModel.RevitArcs, StoryCodeBelowBase, StoryCodeBelowTop, shapeType, matName)
            End If

        Catch ex As Exception
            AddWarning(ex.Message, 0, " add new framing element")
        End Try

        Return ElementId.InvalidElementId

    End Function

    ''' <summary>
    ''' Maps an elevation to a Level, returning Nothing when levelsDictionary is empty or no rule
    ''' matches.
    ''' </summary>
    Public Function GetStoryLevelForSAPImport(ByVal z As Double, Optional ByVal getBelow As Boolean = True) As Level
        If levelsDictionary.Count = 0 Then Return Nothing
        ' In SAP2000 mode z is snapped to a story elevation that must match a levelsDictionary key
        ' exactly, otherwise Nothing; getBelow has no effect in this mode.
        If SAP2000levelCutoffs.Count > 0 Then  'try to match with SAP2000 story elevation lists
            Dim SAPelev As Double = GetSAP2000LevelElevation(z)
            If levelsDictionary.ContainsKey(SAPelev) Then
                Return levelsDictionary.Item(SAPelev)
            End If
            Return Nothing
        Else
            'sort levels and get matching level with or without splices
            If z < levelsDictionary.First.Key - 0.01 Then
                Return levelsDictionary.First.Value
            ElseIf z > levelsDictionary.Last.Key + 0.01 Then
                Return levelsDictionary.Last.Value
            ElseIf levelsDictionary.ContainsKey(z) Then
                Return levelsDictionary.Item(z)
            End If
            Dim prevZ As Double = levelsDictionary.First.Key
            Dim prevLevel As Level = levelsDictionary.First.Value
            ' For z strictly between two levels, getBelow picks the lower one, otherwise the upper
            ' one. With levels 0, 12 and 24, z = 15 gives 12 or 24. A z just under a level but not
            ' equal to it, such as 11.995, fails the 0.01 margin in every interval and returns
            ' Nothing.
            For Each levelPair As KeyValuePair(Of Double, Level) In levelsDictionary
                Dim thisZ As Double = levelPair.Key
                Dim thisLevel As Level = levelPair.Value
                If z > prevZ And z < thisZ - 0.01 Then
                    If getBelow Then
                        Return prevLevel
                    Else
                        Return thisLevel
                    End If
                End If
                prevZ = thisZ
                prevLevel = thisLevel
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the value of the first cutoff whose key is at least z - 0.01, or the last value when
    ''' z is above all of them. With cutoffs 10→10 and 20→20, z = 15 gives 20 and z = 25 also gives
    ''' 20. Callers check Count &gt; 0, since Last on an empty collection throws.
    ''' </summary>
    Public Function GetSAP2000LevelElevation(ByVal z As Double) As Double
        For Each levelPair As KeyValuePair(Of Double, Double) In SAP2000levelCutoffs
            Dim cut As Double = levelPair.Key
            If z <= cut + 0.01 Then Return levelPair.Value
        Next
        Return SAP2000levelCutoffs.Last.Value
    End Function


    ''' <summary>
    ''' Creates a beam along the member curve hosted on baseLevel. It then sets the reference level,
    ''' rotation, camber and studs, material, identification parameters, end releases, end offsets
    ''' and cardinal point, in that order.
    ''' </summary>
    Public Function PlaceBeam(ByVal ZenlelixLine As rvtLines, _
                              ByVal zenlelixArcs() As rvtArcs, _
                              ByVal baseLevel As Level, _
                              ByVal beamType As FamilySymbol, _
                              ByVal z1 As Double, ByVal z2 As Double, ByVal matName As String) As ElementId
        Dim result As ElementId = ElementId.InvalidElementId
        Dim origZAngle, newZAngle As Double
        Dim addedFamilyInstance As FamilyInstance

        Try
            Dim shapeTypeName As String = Trim(ZenlelixLine.Section.Name)

            'create revit line (we use modified line that avoid hard joints
            Dim reversed As Boolean
            ' reversed comes back True when the curve runs opposite to the model line, so the
            ' end-specific steps below can swap ends and mirror the rotation.
            Dim member_curve As Curve = CreateRevitMemberCurve(ZenlelixLine, zenlelixArcs, reversed)
            If member_curve Is Nothing Then Return ElementId.InvalidElementId

            'ok, we have a valid structural type selected from project types, and pre-selected by user
            Dim structType As StructuralType = StructuralType.Beam
            addedFamilyInstance = pApplication.ActiveUIDocument.Document.Create.NewFamilyInstance(member_curve, beamType, baseLevel, structType)
            If addedFamilyInstance Is Nothing Then Return ElementId.InvalidElementId
            result = addedFamilyInstance.Id
            RevitDBUtils.SetIdParameter(addedFamilyInstance, BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM, baseLevel.Id, False)


            origZAngle = ZenlelixLine.OrientationAngle
            ' Flipping the member direction mirrors the cross-section roll, so 30 degrees becomes
            ' -30 when reversed.
            newZAngle = If(reversed, -origZAngle, origZAngle)
            SetFramingMemberRotation(addedFamilyInstance, newZAngle, False)

            'camber and studs... default zero, may be over-written if defined in model
            SetBeamCamberAndStuds(addedFamilyInstance, ZenlelixLine, False)

            'set the material for all structural elements
            SetFamilyInstanceMaterial(addedFamilyInstance, matName, False)

            ' The ETABS GUID is written only when present here, while PlaceBrace writes it
            ' unconditionally.
            If Not String.IsNullOrEmpty(ZenlelixLine.GUIDS.ETABSGUID) Then
                Dim sharedParameterName As String = "ETABS GUID"
                RevitDBUtils.AssignSharedParameter2(addedFamilyInstance, sharedParameterName, ZenlelixLine.GUIDS.ETABSGUID)
            End If

            RevitDBUtils.AssignSharedParameter2(addedFamilyInstance, "SAP2000 Name", ZenlelixLine.Name)

            UpdateOneFrameEndReleases(ZenlelixLine, reversed, addedFamilyInstance, False)
            UpdateOneFrameEndOffsets(ZenlelixLine, ZenlelixLine, reversed, reversed, addedFamilyInstance)
            ' The end elevations are passed in curve order, so a reversed beam hands z2 as the
            ' start and z1 as the end.
            UpdateOneFrameCardinalPointsAndOffsetsForBeam(ZenlelixLine, addedFamilyInstance, baseLevel.Elevation, If(reversed, z2, z1), If(reversed, z1, z2), False)

        Catch ex As Exception
            AddWarning(ex.Message, 0, " add new beam")
        End Try

        ' result is set right after creation, so an exception in a later step still returns the id
        ' of a partly configured beam.
        Return result

    End Function  'end of function PlaceBeam

    ''' <summary>
    ''' Creates a brace like PlaceBeam, but also records schedule base and top levels. It sets the
    ''' cardinal point without end elevations and skips camber and studs.
    ''' </summary>
    Public Function PlaceBrace(ByVal csiline As rvtLines, _
                               ByVal zenlelixArcs() As rvtArcs, _
                               ByVal baseLevel As Level, _
                               ByVal topLevel As Level, _
                               ByVal braceType As FamilySymbol, _
                               ByVal matName As String) As ElementId

        Dim result As ElementId = ElementId.InvalidElementId
        Dim origZAngle, newZAngle As Double
        Dim addedFamilyInstance As FamilyInstance
        Try
            Dim shapeTypeName As String = Trim(csiline.Section.Name)
            Dim reversed As Boolean
            'create revit line
            Dim member_curve As Curve = CreateRevitMemberCurve(csiline, zenlelixArcs, reversed)
            If member_curve Is Nothing Then Return ElementId.InvalidElementId   'there was an error in creating the Revit Line

            Dim structtype As StructuralType = StructuralType.Brace

            addedFamilyInstance = pApplication.ActiveUIDocument.Document.Create.NewFamilyInstance(member_curve, braceType, baseLevel, structtype)
            If addedFamilyInstance Is Nothing Then Return ElementId.InvalidElementId
            result = addedFamilyInstance.Id
            RevitDBUtils.SetIdParameter(addedFamilyInstance, BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM, baseLevel.Id, False)
            RevitDBUtils.SetIdParameter(addedFamilyInstance, BuiltInParameter.SCHEDULE_BASE_LEVEL_PARAM, baseLevel.Id, False)
            ' topLevel must be non-null here; AddOneZENLELIXFrameObject checks this before
            ' calling.
            RevitDBUtils.SetIdParameter(addedFamilyInstance, BuiltInParameter.SCHEDULE_TOP_LEVEL_PARAM, topLevel.Id, False)


            'rotate the added family instance
            origZAngle = csiline.OrientationAngle
            ' As for beams, the roll angle is negated when the curve was flipped to run upward.
            newZAngle = If(reversed, -origZAngle, origZAngle)
            SetFramingMemberRotation(addedFamilyInstance, newZAngle, False)

            'set the material for all structural elements
            SetFamilyInstanceMaterial(addedFamilyInstance, matName, False)

            Dim sharedParameterName As String = "ETABS GUID"
            RevitDBUtils.AssignSharedParameter2(addedFamilyInstance, sharedParameterName, csiline.GUIDS.ETABSGUID)
            RevitDBUtils.AssignSharedParameter2(addedFamilyInstance, "SAP2000 Name", csiline.Name)
            UpdateOneFrameEndReleases(csiline, reversed, addedFamilyInstance, False)
            UpdateOneFrameEndOffsets(csiline, csiline, reversed, reversed, addedFamilyInstance)
            UpdateOneFrameCardinalPoint(csiline, addedFamilyInstance, False)

        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new brace")
        End Try

        Return result

    End Function   'end of function PlaceBrace

    ''' <summary>
    ''' ruterner the transfored line
    ''' reversed is true if the column is flipped 
    ''' </summary>
    Private Function CreateRevitMemberCurve(ByVal csiline As rvtLines, _
                                            ByVal zenlelixArcs() As rvtArcs, _
                                            ByRef reversed As Boolean) As Curve
        ' A positive ArcNo indexes zenlelixArcs and yields a three-point arc; otherwise the member
        ' is a straight line between the line's offset end points.
        If csiline.ArcNo > 0 Then   'this member has an associated continuous offset
            Dim zenlelixArc As rvtArcs = zenlelixArcs(csiline.ArcNo)

            Dim p1 As XYZ = zenlelixArc.StartPoint
            Dim p2 As XYZ = zenlelixArc.EndPoint
            Dim pMid As XYZ = zenlelixArc.IntermediatePoint
            ' Ends are swapped so the curve starts at the lower Z; equal heights keep the given
            ' order. reversed is only ever set to True, so callers pass a variable that starts
            ' False.
            If p1.Z > p2.Z Then
                Dim tmp As XYZ = p1 : p1 = p2 : p2 = tmp : reversed = True
            End If
            ' The intermediate point lies on the arc either way, so it needs no swap when the ends
            ' are exchanged.
            Return Arc.Create(p1, p2, pMid)
        End If

        Dim pt1 As XYZ = csiline.OffsetPoint1
        Dim pt2 As XYZ = csiline.OffsetPoint2
        If pt1.Z > pt2.Z Then
            Dim tmp As XYZ = pt1 : pt1 = pt2 : pt2 = tmp : reversed = True
        End If

        Return Line.CreateBound(pt1, pt2)


    End Function

    ''' <summary>
    ''' Builds one straight line from the lower offset end of the first segment to the upper offset
    ''' end of the last. For example, a first line with z1 = 10 and z2 = 0 counts as reversed, so
    ''' its start is OffsetPoint2, at z 0.
    ''' </summary>
    Private Function CreateRevitSlantedColumnCurve(ByVal csiline1 As rvtLines, _
                                                   ByVal zenlelixLine2 As rvtLines) As Curve
        Dim rev1 As Boolean = csiline1.z2 < csiline1.z1
        Dim rev2 As Boolean = zenlelixLine2.z2 < zenlelixLine2.z1
        Dim pt1 As XYZ = csiline1.NodePoint1
        Dim pt2 As XYZ = csiline1.NodePoint2
        Dim start As XYZ = If(rev1, csiline1.OffsetPoint2, csiline1.OffsetPoint1)
        Dim send As XYZ = If(rev2, zenlelixLine2.OffsetPoint1, zenlelixLine2.OffsetPoint2)
        Return Line.CreateBound(start, send)

    End Function

    ''' <summary>
    ''' Creates a single column spanning every line in LineNos. It starts as a point-based instance
    ''' on baseLevel and becomes a slanted line when the chain is not vertical.
    ''' </summary>
    Public Function PlaceColumn(ByVal LineNos As List(Of Integer), _
                                ByVal columnType As Autodesk.Revit.DB.FamilySymbol, _
                                ByVal baseLevel As Level, _
                                ByVal topLevel As Level, _
                                ByVal bottomSpliceHeight As Double, _
                                ByVal topSpliceHeight As Double, _
                                ByVal matName As String) As ElementId

        Dim adoc As Document = pApplication.ActiveUIDocument.Document
        Dim bottomOffsetFeet As Double
        Dim topOffsetFeet As Double

        If LineNos Is Nothing Or AutoDeskModel.RevitLines Is Nothing Then Return ElementId.InvalidElementId
        Dim firstLineno As Integer = LineNos.First
        Dim lastLineNo As Integer = LineNos(LineNos.Count - 1)
        If firstLineno <= 0 Or lastLineNo <= 0 Then Return ElementId.InvalidElementId

        ' Each end keeps its own reversal flag, because segments in one chain may be defined in
        ' different directions.
        Dim reversedFirst As Boolean = AutoDeskModel.RevitLines(firstLineno).z1 > AutoDeskModel.RevitLines(firstLineno).z2
        Dim reversedLast As Boolean = AutoDeskModel.RevitLines(lastLineNo).z1 > AutoDeskModel.RevitLines(lastLineNo).z2
        Dim zTopLess As Double = Math.Min(AutoDeskModel.RevitLines(firstLineno).z1, AutoDeskModel.RevitLines(firstLineno).z2)
        Dim zTopHigh As Double = Math.Max(AutoDeskModel.RevitLines(lastLineNo).z1, AutoDeskModel.RevitLines(lastLineNo).z2)

        topOffsetFeet = zTopHigh + topSpliceHeight
        bottomOffsetFeet = zTopLess + bottomSpliceHeight

        Dim result As ElementId = ElementId.InvalidElementId
        Try

            Dim pt As XYZ = AutoDeskModel.RevitLines(firstLineno).OffsetPoint1
            ' The plan position comes from the first line's start offset point, while Z is forced
            ' to the base level so the instance sits on its host level.
            Dim adjustedpt As New XYZ(pt.X, pt.Y, baseLevel.Elevation)
            Dim newFamilyInstance As FamilyInstance = adoc.Create.NewFamilyInstance(adjustedpt, columnType, baseLevel, StructuralType.Column)
            If newFamilyInstance Is Nothing Then
                AddWarning("call to doc.Create.NewFamilyInstance failed", 0, "add new column")
                Return ElementId.InvalidElementId
            End If
            result = newFamilyInstance.Id

            'if this is a slanted column then we  cannot depend just on the node points, and must spplay column ends
            Dim RotatedToGlobalX As Boolean = False
            ' For a non-vertical chain that MakeRevitColumnSlanted accepts, the location curve is
            ' replaced by a line across the whole chain, and rotation then uses the framing method
            ' instead of the vertical-column one.
            If Not isETABSVerticalColumn(AutoDeskModel.RevitLines(firstLineno)) AndAlso _
                    MakeRevitColumnSlanted(newFamilyInstance, True) Then
                RotatedToGlobalX = True
                Dim locCurve As LocationCurve = TryCast(newFamilyInstance.Location, LocationCurve)
                Dim original_curve As Curve = CreateRevitSlantedColumnCurve(AutoDeskModel.RevitLines(firstLineno), AutoDeskModel.RevitLines(lastLineNo))
                If locCurve IsNot Nothing Then locCurve.Curve = original_curve
            End If

            'now set the base and top level parameters
            SetColumnLevelandOffsetParameters(newFamilyInstance, baseLevel, topLevel, topOffsetFeet, bottomOffsetFeet)


            Dim origZAngle As Double = AutoDeskModel.RevitLines(firstLineno).OrientationAngle
            Dim newZAngle As Double = If(reversedFirst, -origZAngle, origZAngle)
            If RotatedToGlobalX Then
                SetFramingMemberRotation(newFamilyInstance, newZAngle, False)
            Else
                RotateVerticalColumn(newFamilyInstance, adjustedpt, newZAngle, 0.0#, False)
            End If
            SetFamilyInstanceMaterial(newFamilyInstance, matName, False)


            If (Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(firstLineno).GUIDS.ETABSGUID)) Then
                RevitDBUtils.AssignSharedParameter2(newFamilyInstance, "ETABS GUID", AutoDeskModel.RevitLines(firstLineno).GUIDS.ETABSGUID)
            End If

            ' The shared parameter above holds only the first line's GUID, so all non-empty GUIDs
            ' in the chain are gathered into an extensible-storage entity. Failing to store it
            ' only adds a warning and does not undo the column.
            Dim guidList As New List(Of String)
            For Each lineNo As Integer In LineNos
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(lineNo).GUIDS.ETABSGUID) Then
                    guidList.Add(AutoDeskModel.RevitLines(lineNo).GUIDS.ETABSGUID)
                End If
            Next

            If guidList.Count >= 1 Then
                Try
                    Dim guidsEntity As Entity = MakeListOfGuidsEntity(guidList)

                    If guidsEntity IsNot Nothing Then
                        newFamilyInstance.SetEntity(guidsEntity)
                    End If
                Catch ex As Exception
                    AddWarning(ex.Message, newFamilyInstance.Id.IntegerValue, "store new column ETABS Guid")
                End Try
            End If
            RevitDBUtils.AssignSharedParameter2(newFamilyInstance, "SAP2000 Name", AutoDeskModel.RevitLines(firstLineno).Name)
            ' Bottom releases and offsets come from the first line and top ones from the last,
            ' each read with that line's own reversal flag.
            UpdateOneColumnEndReleases(AutoDeskModel.RevitLines(firstLineno), AutoDeskModel.RevitLines(lastLineNo), _
                                       reversedFirst, reversedLast, newFamilyInstance, False)
            UpdateOneFrameEndOffsets(AutoDeskModel.RevitLines(firstLineno), AutoDeskModel.RevitLines(lastLineNo), _
                                     reversedFirst, reversedLast, newFamilyInstance)


        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new column")
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Converts absolute bottom and top elevations into offsets from the chosen levels, e.g. top 28
    ''' on a level at 24 gives a top offset of 4 and bottom 0 on a level at 0 gives 0.
    ''' </summary>
    Private Sub SetColumnLevelandOffsetParameters(ByVal column As FamilyInstance, _
                                                  ByVal baseLevel As Level, _
                                                  ByVal topLevel As Level, _
                                                  ByVal ElevTop As Double, _
                                                  ByVal ElevBot As Double)

        Dim locChanged As Boolean
        RevitDBUtils.SetIdParameter(column, BuiltInParameter.FAMILY_BASE_LEVEL_PARAM, baseLevel.Id, locChanged)
        Dim offBot As Double = ElevBot - baseLevel.Elevation
        RevitDBUtils.SetDoubleParameter(column, BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM, offBot, 0.01, locChanged)
        RevitDBUtils.SetIdParameter(column, BuiltInParameter.FAMILY_TOP_LEVEL_PARAM, topLevel.Id, locChanged)
        Dim offTop As Double = ElevTop - topLevel.Elevation
        RevitDBUtils.SetDoubleParameter(column, BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM, offTop, 0.01, locChanged)
    End Sub


    ''' <summary>
    ''' Recomputes splice offsets for an existing column from new extents. It keeps the column's
    ''' current levels and looks levels up only when a level parameter is missing or invalid.
    ''' </summary>
    Private Sub UpdateColumnLevelOffsetParameters(ByVal column As FamilyInstance, _
                                                  ByVal zMin As Double, _
                                                  ByVal zMax As Double, _
                                                  ByVal bottomSpliceHeight As Double, _
                                                  ByVal topSpliceHeight As Double, _
                                                  ByVal logIt As Boolean)

        ' Columns recognised as truss members are left unchanged.
        If IsATrussMember(column.Id) Then Return   'trusses seemed to be status free since we don't create them

        Dim ElevTop As Double = zMax + topSpliceHeight
        Dim elevBot As Double = zMin + bottomSpliceHeight

        'get the bottom and top default level parameter
        Dim bottomLevelID As ElementId = ElementId.InvalidElementId, topLevelID As ElementId = ElementId.InvalidElementId
        RevitDBUtils.GetIdParameter(column, BuiltInParameter.FAMILY_BASE_LEVEL_PARAM, bottomLevelID)
        RevitDBUtils.GetIdParameter(column, BuiltInParameter.FAMILY_TOP_LEVEL_PARAM, topLevelID)

        ' GetElement gives Nothing for an invalid id, so a column without level parameters falls
        ' through to the elevation lookup below.
        Dim levelObj As Element = pApplication.ActiveUIDocument.Document.GetElement(bottomLevelID)
        Dim levelObj2 As Element = pApplication.ActiveUIDocument.Document.GetElement(topLevelID)
        Dim baseLevel As Level = CType(levelObj, Level)
        Dim topLevel As Level = CType(levelObj2, Level)

        If baseLevel Is Nothing Then
            baseLevel = GetStoryLevelForSAPImport(zMin)
        End If

        If topLevel Is Nothing Then
            topLevel = GetStoryLevelForSAPImport(zMax, False)
        End If

        If baseLevel Is Nothing Or topLevel Is Nothing Then
            AddWarning("", column.Id.IntegerValue, "Set column splice location due to missing column level parameters")
            Return
        End If

        Dim offBot As Double = elevBot - baseLevel.Elevation
        Dim changed As Boolean
        ' A failed offset write is ignored when the splice height is within 0.01 of zero; only a
        ' real splice that cannot be placed raises a warning and stops further updates.
        If Not RevitDBUtils.SetDoubleParameter(column, BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM, offBot, 0.01, changed) Then
            If Abs(bottomSpliceHeight) > 0.01 Then
                AddWarning("", column.Id.IntegerValue, "Set column splice location due to missing column level parameters")
                Return
            End If
        End If

        ' Changes are logged only when logIt is set and the write reported a change.
        If logIt And changed Then
            LogChange("Changed Column base splice location", column.Id, "")
        End If

        Dim offTop As Double = ElevTop - topLevel.Elevation
        ' The top offset follows the same rule, measured against the top level, e.g. zMax 24 with
        ' a splice of 4 on a level at 24 gives 4.
        If Not RevitDBUtils.SetDoubleParameter(column, BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM, offTop, 0.01, changed) Then
            If Abs(topSpliceHeight) > 0.01 Then
                AddWarning("", column.Id.IntegerValue, "Set column splice location due to missing column level parameters")
                Return
            End If
        End If

        If logIt And changed Then
            LogChange("Changed Column top splice location", column.Id, "")
        End If

    End Sub


End Module
