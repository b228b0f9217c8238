' Holds the bookkeeping for a Revit/ETABS model exchange. Initialize resets the counts, the
' 1-based element arrays and every lookup dictionary and deleted-object set that the other members
' read. Line and floor lookups resolve an incoming element by Revit unique id, then numeric id,
' then ETABS guid; versions 3 and 4 use only the id. A meshed element is redirected to the index
' of its first segment. Erasure and meshing checks search the deleted sets and the meshed-guid
' dictionaries in guid, unique id, id order. GetPhysicalColumn joins stacked steel column segments
' into one physical column by walking the elevation stack at their plan point, stopping at splices
' or property changes.
Imports XYZ = Autodesk.Revit.DB.XYZ
Imports CydeRenGeom

Partial Module modVer3

Partial Public Structure S_AutoDeskModel

   ''' <summary>
   ''' Call this before any lookup here, because those members use the dictionaries and arrays
   ''' without null checks. Arrays are read from index 1 up to their Number count, so slot 0 is
   ''' never used. A count of 0 means no live entries even though slot 1 exists.
   ''' </summary>
   Public Sub Initialize()

      Me.ModelAvailable = False
      Me.IsRevitModelAvailable = False
      Me.IsUpdatingETABSModel = False
      Me.SelectedObjectOnly = False
      Me.NumberRevitArcs = 0
      Me.NumberRevitLevels = 0
      Me.NumberRevitLines = 0
      Me.NumberRevitWalls = 0
      Me.NumberRevitGrids = 0
      Me.NumberRevitFloors = 0
      Me.NumberRevitFootings = 0
      Me.NumberRevitLoadCases = 0
      Me.NumberRevitLoadCombos = 0
      Me.NumberRevitPointLoads = 0
      Me.NumberRevitLineLoads = 0
      Me.NumberRevitAreaLoads = 0
      Me.NumberRevitMaterials = 0

      ReDim Me.RevitArcs(1)
      ReDim Me.RevitLevels(1)
      ReDim Me.RevitSpliceLevels(1)
      ReDim Me.RevitLines(1)
      ReDim Me.RevitETABSColumnSplices(1)
      ReDim Me.RevitWalls(1)
      ReDim Me.RevitGrids(1)
      ReDim Me.RevitFloors(1)
      ReDim Me.RevitFootings(1)
      ReDim Me.RevitLoadCases(1)
      ReDim Me.RevitLoadCombos(1)
      ReDim Me.RevitPointLoads(1)
      ReDim Me.RevitLineLoads(1)
      ReDim Me.RevitAreaLoads(1)
      ReDim Me.RevitMaterials(1)

      ' Only material slot 1 is initialized explicitly; slot 0 keeps default values.
      Me.RevitMaterials(1).Initialize()

      ReDim Me.StoryObjectNo(1)
      ReDim Me.LoadCaseObjectNo(1)
      ReDim Me.LoadComboObjectNo(1)
      ReDim Me.PointLoadObjectNo(1)
      ReDim Me.LineLoadObjectNo(1)
      ReDim Me.AreaLoadObjectNo(1)

      ' Maps each story elevation to its index in RevitSpliceLevels. ContainsKey matches keys as
      ' cLevelElevCompare decides, which is how ElevationofStoryatorAbove and isLevelSpliced test
      ' for an existing level.
      Me.levelIndicesByElevation = New SortedDictionary(Of Double, Int32)(New cLevelElevCompare)
      Me.storyGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
      Me.storyGuidsToRevitIds = New SortedDictionary(Of Guid, Int32)

      Me.gridGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)

      Me.lineGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
      Me.lineGuidsToRevitIds = New SortedDictionary(Of Guid, Int32)
      ' Groups column segments by plan point, with points compared by DBXYZCompare(0.01). Each
      ' inner dictionary maps a segment's lower elevation to its line index; GetPhysicalColumn
      ' relies on that key.
      Me.columnStacks = New SortedDictionary(Of XYZ, SortedDictionary(Of Double, Int32))(New DBXYZCompare(0.01))

      Me.floorAreaGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
      Me.floorAreaGuidsToRevitIds = New SortedDictionary(Of Guid, Int32)
      Me.floorOpeningGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)

      Me.wallAreaGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
      Me.wallAreaGuidsToRevitIds = New SortedDictionary(Of Guid, Int32)
      Me.wallOpeningGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)

      Me.loadCaseGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
      Me.loadCaseGuidsToRevitIds = New SortedDictionary(Of Guid, Int32)

      Me.loadComboGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
      Me.loadComboGuidsToRevitIds = New SortedDictionary(Of Guid, Int32)

      Me.PointLoadGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)

      Me.LineLoadGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)

      Me.AreaLoadGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)

      Me.deletedLevelsGuids = New SortedSet(Of Guid)
      Me.deletedLevelsUniqueIds = New SortedSet(Of String)
      Me.deletedLevelsIds = New SortedSet(Of Int32)

      Me.deletedGridsGuids = New SortedSet(Of Guid)
      Me.deletedGridsUniqueIds = New SortedSet(Of String)

      Me.deletedLinesGuids = New SortedSet(Of Guid)
      Me.deletedLinesUniqueIds = New SortedSet(Of String)
      Me.deletedLinesIds = New SortedSet(Of Int32)

      Me.deletedFloorsGuids = New SortedSet(Of Guid)
      Me.deletedFloorsUniqueIds = New SortedSet(Of String)
      Me.deletedFloorsIds = New SortedSet(Of Int32)
      Me.deletedFloorOpeningsGuids = New SortedSet(Of Guid)
      Me.deletedFloorOpeningsUniqueIds = New SortedSet(Of String)

      Me.deletedWallsGuids = New SortedSet(Of Guid)
      Me.deletedWallsUniqueIds = New SortedSet(Of String)
      Me.deletedWallsIds = New SortedSet(Of Int32)
      Me.deletedWallOpeningsGuids = New SortedSet(Of Guid)
      Me.deletedWallOpeningsUniqueIds = New SortedSet(Of String)

      Me.deletedLoadCasesGuids = New SortedSet(Of Guid)
      Me.deletedLoadCaseUniquesIds = New SortedSet(Of String)
      Me.deletedLoadCaseIds = New SortedSet(Of Int32)

      Me.deletedLoadCombosGuids = New SortedSet(Of Guid)
      Me.deletedLoadCombosUniqueIds = New SortedSet(Of String)
      Me.deletedLoadCombosIds = New SortedSet(Of Int32)

      Me.deletedPointLoadsGuids = New SortedSet(Of Guid)
      Me.deletedPointLoadsUniqueIds = New SortedSet(Of String)

      Me.deletedLineLoadsXGuids = New SortedSet(Of Guid)
      Me.deletedLineLoadsXUniqueIds = New SortedSet(Of String)
      Me.deletedLineLoadsYGuids = New SortedSet(Of Guid)
      Me.deletedLineLoadsYUniqueIds = New SortedSet(Of String)
      Me.deletedLineLoadsZGuids = New SortedSet(Of Guid)
      Me.deletedLineLoadsZUniqueIds = New SortedSet(Of String)
      Me.deletedLineLoadsMXGuids = New SortedSet(Of Guid)
      Me.deletedLineLoadsMXUniqueIds = New SortedSet(Of String)
      Me.deletedLineLoadsMYGuids = New SortedSet(Of Guid)
      Me.deletedLineLoadsMYUniqueIds = New SortedSet(Of String)
      Me.deletedLineLoadsMZGuids = New SortedSet(Of Guid)
      Me.deletedLineLoadsMZUniqueIds = New SortedSet(Of String)

      Me.deletedAreaLoadsXGuids = New SortedSet(Of Guid)
      Me.deletedAreaLoadsXUniqueIds = New SortedSet(Of String)
      Me.deletedAreaLoadsYGuids = New SortedSet(Of Guid)
      Me.deletedAreaLoadsYUniqueIds = New SortedSet(Of String)
      Me.deletedAreaLoadsZGuids = New SortedSet(Of Guid)
      Me.deletedAreaLoadsZUniqueIds = New SortedSet(Of String)
      Me.rvtPointLoadsToErase = New List(Of Autodesk.Revit.DB.ElementId)

      ' Each entry maps an original ETABS object guid to the guids of its mesh segments. Line
      ' members store the guids as strings, floors and walls as Guid values.
      Me.meshedColumnObjectGuids = New SortedDictionary(Of Guid, List(Of String))
      Me.meshedBeamObjectGuids = New SortedDictionary(Of Guid, List(Of String))
      Me.meshedBraceObjectGuids = New SortedDictionary(Of Guid, List(Of String))
      Me.meshedFloorAreaObjectGuids = New SortedDictionary(Of Guid, List(Of Guid))
      Me.meshedWallAreaObjectGuids = New SortedDictionary(Of Guid, List(Of Guid))

      ' These map Revit ids, unique ids, ETABS guids or names to indices in the 1-based arrays. A
      ' unique-id key maps to a list where one unique id can own several entries.
      Me.rvtGridsUniqueIdsToIndices = New SortedDictionary(Of String, Int32)
      Me.rvtGridsETABSGuidsToIndices = New SortedDictionary(Of Guid, Int32)

      Me.rvtLinesIDsToIndices = New SortedDictionary(Of Int32, Int32)
      Me.rvtLinesUniqueIdsToIndices = New SortedDictionary(Of String, Int32)
      Me.rvtLinesETABSGuidsToIndices = New SortedDictionary(Of Guid, Int32)

      Me.rvtWallsIDsToIndices = New SortedDictionary(Of Int32, Int32)
      Me.rvtWallsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Int32))
      Me.rvtWallsETABSGuidsToIndices = New SortedDictionary(Of Guid, Int32)
      Me.rvtWallOpeningUniqueIdsToIndices = New SortedDictionary(Of String, Int32)
      Me.rvtWallOpeningETABSGuidsToIndices = New SortedDictionary(Of Guid, Int32)

      Me.rvtFloorsIDsToIndices = New SortedDictionary(Of Int32, Int32)
      Me.rvtFloorsUniqueIdsToIndices = New SortedDictionary(Of String, Int32)
      Me.rvtFloorsETABSGuidsToIndices = New SortedDictionary(Of Guid, Int32)
      Me.rvtFloorOpeningUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Int32))
      Me.rvtFloorOpeningETABSGuidsToIndices = New SortedDictionary(Of Guid, Int32)

      Me.rvtMaterialNameToIndices = New SortedDictionary(Of String, Int32)
      Me.rvtLoadCaseNamesToIndices = New SortedDictionary(Of String, Int32)
      Me.rvtLoadComboNamesToIndices = New SortedDictionary(Of String, Int32)
      Me.rvtPointLoadIDsToIndices = New SortedDictionary(Of Int32, Int32)
      Me.rvtPointLoadsUniqueIdsToIndices = New SortedDictionary(Of String, Int32)
      Me.rvtPointLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Int32)

      Me.rvtLineLoadIDsToIndices = New SortedDictionary(Of Int32, Int32)
      Me.rvtLineLoadsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Int32))
      Me.rvtLineLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Int32)

      Me.rvtAreaLoadIDsToIndices = New SortedDictionary(Of Int32, Int32)
      Me.rvtAreaLoadsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Int32))
      Me.rvtAreaLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Int32)

      Me.meshedColumnReplacementGuids = New SortedSet(Of String)
      Me.meshedBeamReplacementGuids = New SortedSet(Of String)
      Me.meshedBraceReplacementGuids = New SortedSet(Of String)

      Me.meshedFloorReplacementGuids = New SortedSet(Of Guid)
      Me.meshedWallReplacementGuids = New SortedSet(Of Guid)

   End Sub

   ''' <summary>
   ''' Returns z if it is a level, the first level at or above it otherwise, and the top level if z
   ''' is above all levels. Example with levels 0, 3.5 and 7: z=3.5 gives 3.5, z=5 gives 7, z=9
   ''' gives 7.
   ''' </summary>
   Public Function ElevationofStoryatorAbove(ByVal z As Double) As Double
      If levelIndicesByElevation.ContainsKey(z) Then Return z

      Dim Keys = levelIndicesByElevation.Keys
      ' At least one level must be stored, because Last and First throw on an empty key
      ' collection.
      If z > Keys.Last Then Return Keys.Last
      Return Keys.First(Function(zz As Double) zz >= z)

   End Function

   Public Function isLevelSpliced(ByVal z As Double, ByRef spliceHeight As Double) As Boolean

      ' Files older than version 5 have no splice data, so every level counts as spliced and
      ' spliceHeight is left unchanged.
      If EXRFileVersionNumber < 5 Then Return True
      ' An elevation that is not a stored level is never spliced; spliceHeight is again left as
      ' the caller passed it.
      If Not levelIndicesByElevation.ContainsKey(z) Then Return False
      Dim index = levelIndicesByElevation(z)
      spliceHeight = RevitSpliceLevels(index).SpliceHeight
      Return RevitSpliceLevels(index).isSplice

   End Function


   ''' <summary>
   ''' Floor and wall openings are added into the single noOpenings counter. Each floor or wall
   ''' entry adds to exactly one of the three outputs.
   ''' </summary>
   Public Sub FindNumberFloorsWallsAndOpenings(ByRef noNoFloors As Integer, ByRef noWalls As Integer, ByRef noOpenings As Integer)

      noNoFloors = 0
      noWalls = 0
      noOpenings = 0
      For i = 1 To Me.NumberRevitFloors
         If Me.RevitFloors(i).IsOpening Then noOpenings += 1 Else noNoFloors += 1
      Next

      For i = 1 To Me.NumberRevitWalls
         If Me.RevitWalls(i).isOpeningProp Then noOpenings += 1 Else noWalls += 1
      Next

   End Sub

   ''' <summary>
   ''' Only LineType 1, 2 and 3 are counted, as columns, beams and braces; any other code adds to
   ''' none of the outputs.
   ''' </summary>
   Public Sub FindNumberColumnsBeamsAndBraces(ByRef NoColumns As Integer, ByRef NoBeams As Integer, ByRef noBraces As Integer)

      NoColumns = 0
      NoBeams = 0
      noBraces = 0
      For i = 1 To NumberRevitLines
         Select Case RevitLines(i).LineType
            Case 1
               NoColumns += 1
            Case 2
               NoBeams += 1
            Case 3
               noBraces += 1
         End Select
      Next i

   End Sub


   ''' <summary>
   ''' Returns the 1-based line index, or 0 when nothing matches. If the line was meshed, it returns
   ''' the index of its first segment instead.
   ''' </summary>
   Public Function GetRevitLineIndex(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String, ByRef wasMeshed As Boolean) As Integer

      Dim index As Integer = 0
      Dim lt As Integer = 0
      ' Versions 3 and 4 match by id only.
      If VersionNo = 3 Or VersionNo = 4 Then
         If rvtLinesIDsToIndices.ContainsKey(id) Then
            index = rvtLinesIDsToIndices(id)
            lt = RevitLines(index).LineType
            ' In this branch wasMeshed is always set whenever an index is returned.
            wasMeshed = wasLineMeshed(id, uniqueId, etabsGuid, lt)
            Return index
         Else
            Return 0
         End If

      Else

         ' The unique id takes priority, then the numeric id, then the ETABS guid. The first
         ' dictionary that contains the key decides the index.
         If Me.rvtLinesUniqueIdsToIndices.ContainsKey(uniqueId) Then
            index = rvtLinesUniqueIdsToIndices(uniqueId)
         ElseIf Me.rvtLinesIDsToIndices.ContainsKey(id) Then
            index = rvtLinesIDsToIndices(id)
         ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
            ' A malformed guid throws inside the Guid constructor; the exception is swallowed and
            ' index stays 0.
            Try
               Dim parsedGuid As New Guid(etabsGuid)
               If Me.rvtLinesETABSGuidsToIndices.ContainsKey(parsedGuid) Then index = rvtLinesETABSGuidsToIndices(parsedGuid)
            Catch ex As Exception
            End Try
         End If

         ' wasMeshed is written only when a line was found, so on a miss it keeps the value the
         ' caller passed in.
         If index > 0 Then
            lt = RevitLines(index).LineType
            wasMeshed = wasLineMeshed(id, uniqueId, etabsGuid, lt)
         End If

         ' A true result from wasLineMeshed means FindMeshedLines returned at least two indices,
         ' so First has an element. The caller then gets the first segment rather than the
         ' original line.
         If wasMeshed Then
            Dim ls = Me.FindMeshedLines(id, uniqueId, etabsGuid, lt)
            index = ls.First
         End If
         Return index
      End If

   End Function

   ''' <summary>
   ''' Reports whether the line was deleted. Versions 3 and 4 check the object number; later
   ''' versions check the deleted guid, unique id and id sets.
   ''' </summary>
   Public Function wasLineErased(ByVal index As Integer, ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

      If VersionNo = 3 Or VersionNo = 4 Then
         ' Versions 3 and 4 mark an erased line by a negative object number (-2 when erased in ETABS).
         Return index > 0 AndAlso LineObjectNo(index) < 0
      End If

      ' When only selected objects are exchanged, no line is ever reported as erased.
      If SelectedObjectOnly Then Return False

      ' Guid.Empty marks a missing or unparsable guid, and it skips the guid-set test below.
      Dim parsedGuid As Guid = New Guid
      If Not String.IsNullOrEmpty(etabsGuid) Then
         Try
            parsedGuid = New Guid(etabsGuid)
         Catch ex As Exception
         End Try

      End If

      ' Any one of the three identifiers found in its deleted set is enough to report the line
      ' erased.
      If parsedGuid <> Guid.Empty AndAlso Me.deletedLinesGuids.Contains(parsedGuid) Then Return True
      If deletedLinesUniqueIds.Contains(uniqueId) Then Return True
      If deletedLinesIds.Contains(id) Then Return True

      Return False
   End Function

   ''' <summary>
   ''' Only a split into more than one segment counts as meshed. A single-entry list, an empty list
   ''' or Nothing all give False.
   ''' </summary>
   Public Function wasLineMeshed(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String, ByVal lt As Integer) As Boolean

      Dim lguids As List(Of Int32) = FindMeshedLines(id, uniqueId, etabsGuid, lt)
      Return lguids IsNot Nothing AndAlso lguids.Count > 1

   End Function
   ''' <summary>
   ''' Returns the segment guids recorded for a meshed column, beam or brace, or Nothing. Versions 3
   ''' and 4, an unparsable guid, an unknown lt, or no match all give Nothing.
   ''' </summary>
   Public Function FindMeshedLineGuids(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String, ByVal lt As Integer) As List(Of String)

      If VersionNo = 3 Or VersionNo = 4 Then Return Nothing

      ' An empty or null etabsGuid leaves Guid.Empty, so only the unique id and id dictionaries
      ' are searched. Text that fails to parse returns Nothing at once instead.
      Dim parsedGuid As Guid = New Guid
      If Not String.IsNullOrEmpty(etabsGuid) Then
         Try
            parsedGuid = New Guid(etabsGuid)
         Catch ex As Exception
            Return Nothing
         End Try
      End If

      ' lt selects the dictionary family: 1 for columns, 2 for beams, 3 for braces. Within a
      ' family the lookup order is guid, then unique id, then id.
      Select Case lt
         Case 1
            If parsedGuid <> Guid.Empty And Me.meshedColumnObjectGuids.ContainsKey(parsedGuid) Then
               Return meshedColumnObjectGuids(parsedGuid)
            End If
            If meshedColumnObjectUniqueIds.ContainsKey(uniqueId) Then
               Return meshedColumnObjectUniqueIds(uniqueId)
            End If
            If meshedColumnObjectIds.ContainsKey(id) Then
               Return meshedColumnObjectIds(id)
            End If
         Case 2
            If parsedGuid <> Guid.Empty And Me.meshedBeamObjectGuids.ContainsKey(parsedGuid) Then
               Return meshedBeamObjectGuids(parsedGuid)
            End If
            If meshedBeamObjectUniqueIds.ContainsKey(uniqueId) Then
               Return meshedBeamObjectUniqueIds(uniqueId)
            End If
            If meshedBeamObjectIds.ContainsKey(id) Then
               Return meshedBeamObjectIds(id)
            End If
         Case 3
            If parsedGuid <> Guid.Empty And Me.meshedBraceObjectGuids.ContainsKey(parsedGuid) Then
               Return meshedBraceObjectGuids(parsedGuid)
            End If
            If meshedBraceObjectUniqueIds.ContainsKey(uniqueId) Then
               Return meshedBraceObjectUniqueIds(uniqueId)
            End If
            If meshedBraceObjectIds.ContainsKey(id) Then
               Return meshedBraceObjectIds(id)
            End If
      End Select
      Return Nothing
   End Function

   ''' <summary>
   ''' Always returns a list, possibly empty, never Nothing. Entries are in the order of the stored
   ''' segment guids, or in array order for versions 3 and 4.
   ''' </summary>
   Public Function FindMeshedLines(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String, ByVal lt As Integer) As List(Of Int32)

      Dim indices As List(Of Int32) = New List(Of Int32)

      ' In versions 3 and 4, segments of a meshed line share the Revit ID. Every line with that ID
      ' and a positive object number is taken as a segment.
      If VersionNo = 3 Or VersionNo = 4 Then
         For i = 1 To NumberRevitLines
            If RevitLines(i).ID <> id Then Continue For
            If LineObjectNo(i) > 0 Then indices.Add(i)
         Next
      Else
         Dim guids As List(Of String) = FindMeshedLineGuids(id, uniqueId, etabsGuid, lt)
         If guids IsNot Nothing Then
            For Each guidText In guids
               ' This Guid constructor is outside any Try, so a malformed stored guid string
               ' throws to the caller. Guids with no line index are skipped.
               Dim m_guid = New Guid(guidText)
               If rvtLinesETABSGuidsToIndices.ContainsKey(m_guid) Then indices.Add(rvtLinesETABSGuidsToIndices(m_guid))
            Next
         End If
      End If

      Return indices

   End Function


   ''' <summary>
   ''' Returns the segment indices of the physical column that starts at segment i, from bottom to
   ''' top. It returns Nothing when i does not start one. Example: steel segments 0–3, 3–6 and 6–9
   ''' with the same section and no splices give all three indices for the 0–3 segment, but Nothing
   ''' for the 3–6 segment. With a splice at the 6–9 segment, the 0–3 call stops after two indices.
   ''' </summary>
   Public Function GetPhysicalColumn(ByVal i As Integer, ByRef bottomSpliceHeight As Double, ByRef topSpliceHeight As Double) As List(Of Int32)

      ' Non-steel members, including those with an out-of-range material number, are never joined
      ' and form a column on their own.
      If Not isSteelMember(i) Then Return New List(Of Int32)({i})

      Dim pt As XYZ = RevitLines(i).NodePoint1_2D

      ' A steel segment whose plan point has no recorded stack cannot be grouped, so the result is
      ' Nothing.
      If Not columnStacks.ContainsKey(pt) Then Return Nothing

      Dim stack As SortedDictionary(Of Double, System.Int32) = columnStacks(pt)

      Dim zmin As Double = Math.Min(RevitLines(i).z1, RevitLines(i).z2)
      ' The stack must list i at i's lower elevation. Otherwise i is not the recorded segment at
      ' that height and no column is built.
      If Not (stack.ContainsKey(zmin) AndAlso stack(zmin) = i) Then Return Nothing

      Dim iStart As Int32 = i
      ' SortedDictionary values come in ascending key order, so this list runs from the lowest
      ' segment to the highest. The neighbour helpers depend on that order.
      Dim indices_stack As List(Of Int32) = New List(Of Int32)(stack.Values)
      Dim iBelow As Int32 = ColumnIndexBefore(iStart, indices_stack, zmin)
      Dim noProblems As Boolean

      ' Segment i starts a physical column if nothing touches it from below or it is spliced at
      ' its base. It also starts one if its properties differ from the segment below. Otherwise it
      ' continues the column below, and the result is Nothing. bottomSpliceHeight is written only
      ' by the base-splice check.
      If iBelow = -1 Then
         noProblems = True
      ElseIf isColumnSplicedAtBase(iStart, bottomSpliceHeight) Then
         noProblems = True
      Else
         noProblems = Not Me.ConsistentColumnProperties(iBelow, iStart)

      End If

      If Not noProblems Then Return Nothing

      Dim zmax As Double = Math.Max(RevitLines(iStart).z1, RevitLines(iStart).z2)

      Dim iAbove = ColumnIndexAfter(iStart, indices_stack, zmax)

      Dim indices As List(Of Int32) = New List(Of Int32)
      indices.Add(iStart)

      Dim iTop As Int32 = iStart
      ' The loop climbs while the next segment touches, is not spliced at its base, and matches
      ' the current top's properties. Because And does not short-circuit, both tests run, so
      ' topSpliceHeight holds the value from the last splice check evaluated.
      Do While iAbove <> -1 AndAlso (Not isColumnSplicedAtBase(iAbove, topSpliceHeight) And Me.ConsistentColumnProperties(iTop, iAbove))

         iTop = iAbove
         indices.Add(iTop)
         ' The next lookup uses the z2 end of the newly added top segment as its top elevation.
         zmax = RevitLines(iTop).z2
         iAbove = ColumnIndexAfter(iTop, indices_stack, zmax)

      Loop

      Return indices

   End Function


   ''' <summary>
   ''' Returns the stack neighbour just below index only if its z2 lies within 0.01 of z1. For
   ''' example, 2.995 against 3.0 counts as touching, while a gap of 0.02 gives -1. -1 also covers
   ''' index being missing or lowest.
   ''' </summary>
   Private Function ColumnIndexBefore(ByVal index As Int32, ByVal stackIndices As List(Of Int32), ByVal z1 As Double) As Int32

      Dim i1 As Int32 = stackIndices.IndexOf(index)

      If i1 = -1 Then Return -1
      If i1 = 0 Then Return -1

      Dim index_before As Int32 = stackIndices(i1 - 1)
      If Math.Abs(RevitLines(index_before).z2 - z1) > 0.01 Then Return -1
      Return index_before

   End Function

   ''' <summary>
   ''' This mirrors ColumnIndexBefore: the neighbour above must have z1 within 0.01 of z2. The
   ''' topmost or missing index gives -1.
   ''' </summary>
   Private Function ColumnIndexAfter(ByVal index As Int32, ByVal stackIndices As List(Of Int32), ByVal z2 As Double) As Int32

      Dim i1 As Int32 = stackIndices.IndexOf(index)

      If i1 = -1 Then Return -1
      If i1 = stackIndices.Count - 1 Then Return -1

      Dim index_above As Int32 = stackIndices(i1 + 1)
      If Math.Abs(RevitLines(index_above).z1 - z2) > 0.01 Then Return -1
      Return index_above

   End Function

   ''' <summary>
   ''' A material number outside 1 to NumberRevitMaterials gives False, so no material is read for
   ''' it.
   ''' </summary>
   Private Function isConcreteMember(ByVal i As Integer) As Boolean
      Dim MatNo = RevitLines(i).MatNo
      If MatNo < 1 Or MatNo > NumberRevitMaterials Then Return False
      Return RevitMaterials(MatNo).MaterialType = 1
   End Function

   ''' <summary>
   ''' This is true only for an in-range material whose MaterialType is 2; GetPhysicalColumn uses it
   ''' to decide whether to stack segments.
   ''' </summary>
   Private Function isSteelMember(ByVal i As Integer) As Boolean
      Dim MatNo = RevitLines(i).MatNo
      If MatNo < 1 Or MatNo > NumberRevitMaterials Then Return False
      Return RevitMaterials(MatNo).MaterialType = 2
   End Function

   Private Function ConsistentColumnProperties(ByVal i1 As Integer, ByVal i2 As Integer) As Boolean
      Return ConsistentColumnProperties(RevitLines(i1), RevitLines(i2))
   End Function

   ''' <summary>
   ''' Segments match only with the same material number, non-empty section names equal ignoring
   ''' case, and equal NumberLayers. Their orientations must also agree.
   ''' </summary>
   Private Shared Function ConsistentColumnProperties(ByVal c1 As rvtLines, ByVal c2 As rvtLines) As Boolean
      If c1.MatNo <> c2.MatNo Then Return False
      If String.IsNullOrEmpty(c1.Section.Name) Or String.IsNullOrEmpty(c2.Section.Name) Then Return False
      If String.Compare(c1.Section.Name, c2.Section.Name, True) <> 0 Then Return False
      If c1.Section.NumberLayers <> c2.Section.NumberLayers Then Return False

      ' A NumberLayers value of 9 sets isCircular, which makes any orientation difference
      ' acceptable. isSquare is always passed as False here.
      Dim isCircular = c1.Section.NumberLayers = 9
      Return ConsistentColumnOrientations(Math.Abs(c1.OrientationAngle - c2.OrientationAngle), isCircular, False)

   End Function

   ''' <summary>
   ''' Non-square sections accept an angle difference near a multiple of pi, and square ones a
   ''' multiple of pi/2. The tolerance is 0.01 of that unit, about 0.031 rad for pi. Example: a
   ''' difference of pi gives 1, rounds to 1, remainder 0, so True. A difference of pi/2 gives 0.5,
   ''' and CInt rounds it to 0, leaving a remainder of 0.5, so False.
   ''' </summary>
   Private Shared Function ConsistentColumnOrientations(ByVal angDiff As Double, ByVal isCircular As Boolean, ByVal isSquare As Boolean) As Boolean

      If isCircular Then Return True 'rotational symmetry
      If isSquare Then
         Dim piover2 As Double = Math.PI / 2
         Dim numPiHalf As Double = angDiff / piover2
         ' CInt rounds to the nearest integer, with halves going to the even one. The remainder
         ' therefore falls between -0.5 and 0.5.
         Dim diffNum As Double = numPiHalf - CInt(numPiHalf)
         Return Math.Abs(diffNum) < 0.01 Or Math.Abs(diffNum - 1) < 0.01
      Else
         Dim numPi As Double = angDiff / Math.PI
         Dim diffNum As Double = numPi - CInt(numPi)
         Return Math.Abs(diffNum) < 0.01 Or Math.Abs(diffNum - 1) < 0.01
      End If

   End Function

   ''' <summary>
   ''' -1 means no segment and counts as spliced, which lets GetPhysicalColumn stop its walk. Files
   ''' before version 5 also treat every column as spliced.
   ''' </summary>
   Public Function isColumnSplicedAtBase(ByVal i As Int32, ByRef spliceHeight As Double) As Boolean

      If i = -1 Or EXRFileVersionNumber < 5 Then Return True
      Select Case RevitETABSColumnSplices(i).mIsCustom
         ' A mIsCustom value of 0 takes the splice setting of the story at or above the segment's
         ' z2 end. 1 means not spliced, 2 means spliced at the stored height, and any other value
         ' means not spliced with height 0.
         Case 0 'column is default - look at spliced levels
            Dim z2 As Double = RevitLines(i).z2
            Return isLevelSpliced(ElevationofStoryatorAbove(z2), spliceHeight)
         Case 1
            spliceHeight = 0
            Return False
         Case 2
            spliceHeight = RevitETABSColumnSplices(i).mSpliceHeight
            Return True
         Case Else
            spliceHeight = 0
            Return False
      End Select

   End Function

   ''' <summary>
   ''' This follows the same search order and meshed redirection as GetRevitLineIndex and returns 0
   ''' when no floor matches.
   ''' </summary>
   Public Function GetRevitFloorIndex(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String, ByRef wasMeshed As Boolean) As Integer

      Dim index As Integer

      If VersionNo = 3 Or VersionNo = 4 Then
         If rvtFloorsIDsToIndices.ContainsKey(id) Then
            index = rvtFloorsIDsToIndices(id)
            ' Versions 3 and 4 match floors by id only.
            wasMeshed = wasFloorMeshed(id, uniqueId, etabsGuid)
            Return index
         Else
            Return 0
         End If

      Else

         If Me.rvtFloorsUniqueIdsToIndices.ContainsKey(uniqueId) Then
            index = rvtFloorsUniqueIdsToIndices(uniqueId)
         ElseIf Me.rvtFloorsIDsToIndices.ContainsKey(id) Then
            index = rvtFloorsIDsToIndices(id)
         ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
            Try
               Dim parsedGuid As New Guid(etabsGuid)
               If Me.rvtFloorsETABSGuidsToIndices.ContainsKey(parsedGuid) Then index = rvtFloorsETABSGuidsToIndices(parsedGuid)
            Catch ex As Exception
            End Try
         End If

         ' Unlike the line lookup, wasMeshed is always recomputed here, even when no index was
         ' found.
         wasMeshed = wasFloorMeshed(id, uniqueId, etabsGuid)

         If wasMeshed Then
            Dim fs = Me.FindMeshedFloors(id, uniqueId, etabsGuid)
            ' A meshed floor resolves to the first index from FindMeshedFloors, replacing any
            ' index found above.
            index = fs.First
         End If
         Return index
      End If

   End Function

End Structure


End Module
