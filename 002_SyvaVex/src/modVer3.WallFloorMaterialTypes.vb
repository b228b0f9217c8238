' Wall and floor records in this partial module carry plan and elevation geometry as parallel
' 1-based X, y and z arrays. The wall members rebuild those arrays into Revit XYZ points through
' corners, and then answer geometric questions about them. isVerticalWall tests whether the plan
' projection collapses to a line. The rectangular start and end points pair the extreme plan
' corners with the lowest elevation from GetMinMaxElevations. The floor, material and
' S_AutoDeskModel structures hold exchange data: element counts, arrays of records, and
' dictionaries and sets that map GUIDs, unique ids, integer ids and names to array indices.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports System.Math
Imports CydeRenGeom

Partial Module modVer3

    Public Partial Structure rvtWalls
        'Added for Revit 2016 :---------------------------------------------------------
        'Number of breaks in the area.

        ReadOnly Property isVerticalWall As Boolean
            Get
                ' Holds the largest planar distance from the first corner found so far; the value
                ' comes from GetLength, not from a squared length.
                Dim maxLengthSquared As Double = 0
                Dim maxLengthIndex As Integer = -1
                Dim corners As List(Of XYZ) = Me.corners
                ' Fewer than three corners cannot describe a wall face, so such input is rejected
                ' before any arithmetic.
                If corners.Count <= 2 Then Return False
                Dim cornerIndex As Integer = 0
                Dim cornerPoint As XYZ
                ' The first corner, dropped to z = 0, is the plan origin for every offset below,
                ' so only X and Y decide the result.
                Dim testPoint As New XYZ(corners(0).X, corners(0).Y, 0.0)
                For Each Cn As XYZ In corners
                    cornerPoint = New XYZ(Cn.X - testPoint.X, Cn.Y - testPoint.Y, 0.0)
                    Dim cornerPointLengthSquared As Double = cornerPoint.GetLength
                    ' A corner replaces the current farthest one only when it is farther by more
                    ' than the merge tolerance, so ties keep the earlier index.
                    If cornerPointLengthSquared > maxLengthSquared + cPoint2dCompare.mergeTolerance Then
                        maxLengthSquared = cornerPointLengthSquared
                        maxLengthIndex = cornerIndex
                    End If
                    cornerIndex += 1
                Next
                ' Every corner sits within tolerance of the first one in plan, so no direction
                ' exists to test against.
                If maxLengthIndex = -1 Then Return False
                ' Rotates the offset (dx, dy) of the farthest corner a quarter turn to (dy, -dx),
                ' giving the normal of the line through the first and farthest corners. Corners
                ' (0,0),(10,0),(10,0),(0,0) at heights 0 and 3 give farthest index 1 and a normal
                ' of (0,-10).
                Dim cornerDirection As XYZ = New XYZ(corners(maxLengthIndex).Y - testPoint.Y, testPoint.X - corners(maxLengthIndex).X, 0)
                cornerDirection = cornerDirection.Normalize
                For Each Cn As XYZ In corners
                    cornerPoint = New XYZ(Cn.X - testPoint.X, Cn.Y - testPoint.Y, 0.0)
                    Dim cornerDistance As Double = cornerPoint.DotProduct(cornerDirection)
                    ' Each corner's offset dotted with the unit normal is its perpendicular
                    ' distance from that line. In the example every dot product is 0, so the wall
                    ' is vertical; one corner at (5,2) would give 2 and return False.
                    If Math.Abs(cornerDistance) > cPoint2dCompare.mergeTolerance Then
                        Return False
                    End If
                Next
                ' All corners lie on one plan line, so the face projects to a segment and stands
                ' vertical.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Takes the plan point that sorts first under cPoint2dCompare and places it at the wall's
        ''' lowest elevation.
        ''' </summary>
        ReadOnly Property rectangularWallStartPoint As XYZ
            Get
                Dim zMin As Double, zMax As Double, zClosestToMin As Double, zClosestToMax As Double
                Me.GetMinMaxElevations(zMin, zMax, zClosestToMin, zClosestToMax)
                ' The comparer decides both the order and which corners count as equal; SortedSet
                ' keeps only one of any points the comparer treats as equal.
                Dim ptSet As New SortedSet(Of XYZ)(New cPoint2dCompare)
                For Each cn As XYZ In corners
                    ptSet.Add(cn)
                Next
                ' ptSet.First throws when the wall has no corners, so NumberPoints must be at
                ' least 1.
                Return New XYZ(ptSet.First.X, ptSet.First.Y, zMin)
            End Get
        End Property

        ''' <summary>
        ''' Mirrors rectangularWallStartPoint but takes the last point in cPoint2dCompare order,
        ''' also at the lowest elevation.
        ''' </summary>
        ReadOnly Property rectangularWallEndPoint As XYZ
            Get
                Dim zMin As Double, zMax As Double, zClosestToMin As Double, zClosestToMax As Double
                Me.GetMinMaxElevations(zMin, zMax, zClosestToMin, zClosestToMax)
                Dim ptSet As New SortedSet(Of XYZ)(New cPoint2dCompare)
                For Each cn As XYZ In corners
                    ptSet.Add(cn)
                Next
                Return New XYZ(ptSet.Last.X, ptSet.Last.Y, zMin)
            End Get
        End Property

        ''' <summary>
        ''' Returns the arc number attached to the lowest corner that has one, or 0 when no corner
        ''' has a positive arc number.
        ''' </summary>
        ReadOnly Property lowestArcNo As Integer
            Get
                Dim s_arcNoByElevation As New SortedDictionary(Of Double, Integer)
                For i As Integer = 1 To Me.NumberPoints
                    ' Arc numbers come only from Areas(1), and only when HasFirstArea is nonzero;
                    ' otherwise every corner yields 0 and is skipped.
                    Dim arcNo As Integer = If(HasFirstArea <> 0, Me.Areas(1).arcNo(i), 0)
                    If arcNo > 0 Then
                        ' Keyed by elevation, so a later corner at the same z overwrites an
                        ' earlier one. With z = 0,0,3 and arc numbers 4,7,0, the key 0 holds 7.
                        s_arcNoByElevation(z(i)) = arcNo
                    End If
                Next
                ' SortedDictionary orders its keys ascending, so First is the smallest elevation.
                Return If(s_arcNoByElevation.Count > 0, _
                    s_arcNoByElevation.First.Value, _
                    0)
            End Get
        End Property

        ''' <summary>
        ''' Builds a new set on each call; elevations that cLevelElevCompare treats as equal are
        ''' stored once.
        ''' </summary>
        ReadOnly Property elevations As SortedSet(Of Double)
            Get
                Dim elevationSet As New SortedSet(Of Double)(New cLevelElevCompare)
                For i As Integer = 1 To Me.NumberPoints
                    elevationSet.Add(z(i))
                Next
                Return elevationSet
            End Get
        End Property

        'Results in a list of points in the the order as defined by the values of x, y, and z.
        ReadOnly Property corners As List(Of XYZ)
            Get
                ' Assigning to the property name sets the Get return value, so each read builds a
                ' fresh list. Callers such as isVerticalWall pay that cost on every access.
                corners = New List(Of XYZ)
                Dim point As XYZ
                For i As Integer = 1 To Me.NumberPoints
                    ' The arrays are read from index 1 to NumberPoints; index 0 is never used
                    ' here.
                    point = New XYZ(Me.X(i), Me.y(i), Me.z(i))
                    corners.Add(point)
                Next
            End Get
        End Property

        ''' <summary>
        ''' Finds the lowest and highest corner elevations, plus the nearer neighbour elevation of
        ''' each extreme corner, treating the corners as a closed loop.
        ''' </summary>
        Sub GetMinMaxElevations(ByRef zMin As Double, ByRef zMax As Double, ByRef zClosestToMin As Double, ByRef zClosestToMax As Double)
            ' Seeding from z(1) needs at least one point; the loop below re-checks index 1
            ' harmlessly.
            zMin = z(1)
            zMax = z(1)
            Dim IndexToMin As Integer = 1
            Dim IndexToMax As Integer = 1
            zClosestToMin = Me.z(1)
            zClosestToMax = Me.z(1)
            For i As Integer = 1 To Me.NumberPoints

                ' Strict comparisons keep the first index that reaches each extreme, which fixes
                ' whose neighbours are examined below.
                If Me.z(i) < zMin Then
                    zMin = z(i)
                    IndexToMin = i
                End If

                If Me.z(i) > zMax Then
                    zMax = z(i)
                    IndexToMax = i
                End If
            Next

            ' Neighbours wrap around: the one before index 1 is NumberPoints, and the one after
            ' NumberPoints is 1.
            Dim PreviousIndexToMin As Integer = If(IndexToMin = 1, Me.NumberPoints, IndexToMin - 1)
            Dim NextIndexToMin As Integer = If(IndexToMin = Me.NumberPoints, 1, IndexToMin + 1)
            ' Takes the lower of the min corner's two neighbours. For z = 0,0,3,3, the min is at
            ' index 1, its neighbours are index 4 (3) and index 2 (0), so zClosestToMin = 0.
            zClosestToMin = If(Me.z(PreviousIndexToMin) < Me.z(NextIndexToMin), Me.z(PreviousIndexToMin), Me.z(NextIndexToMin))
            Dim PreviousIndexToMax As Integer = If(IndexToMax = 1, Me.NumberPoints, IndexToMax - 1)
            Dim NextIndexToMax As Integer = If(IndexToMax = Me.NumberPoints, 1, IndexToMax + 1)
            ' Takes the higher of the max corner's two neighbours. In the same example the max is
            ' at index 3, its neighbours are index 2 (0) and index 4 (3), so zClosestToMax = 3.
            zClosestToMax = If(Me.z(PreviousIndexToMax) > Me.z(NextIndexToMax), Me.z(PreviousIndexToMax), Me.z(NextIndexToMax))
        End Sub

    End Structure

    ''' <summary>
    ''' Plain data record for a slab, deck section or footing. Flags are derived from ID, X(0) and
    ''' the section's parameter count.
    ''' </summary>
    Public Structure rvtFloors    '36 (Slabs and Deck Sections)
        'Added for Revit 2016 -------------------------
        Dim GUIDS As StrGUIDS
        Dim ID As Integer ' (Revit.ElementID.IntegerValue)
        Dim Name As String

        'Number of breaks in the area.
        Dim NumberPoints As Integer
        ''' <summary>
        ''' Like the wall arrays, these hold NumberPoints coordinates from index 1; IsOpening and
        ''' IsSloped also read X(0), so X must be allocated.
        ''' </summary>
        Dim X() As Double
        Dim y() As Double
        Dim z() As Double
        '----------------------------------------------

        Dim Thickness As Double
        Dim Section As rvtSection

        Dim NumberAreas As Integer
        ''' <summary>
        ''' Read through FirstArea, which uses index 1 and ignores index 0.
        ''' </summary>
        Dim Areas() As rvtPlaneArea

        'Not passed by Revit, used in ZenleLixX
        Dim Width As Double
        Dim Length As Double
        Dim Depth As Double
        Dim MatNo As Integer

        ReadOnly Property IsOpening As Boolean
            Get
                ' Or does not short-circuit, so X(0) is read even when ID already matches; X being
                ' Nothing throws here.
                Return ID = 9998 Or ID = -9998 Or X(0) = 9998.0
            End Get
        End Property

        ReadOnly Property IsSloped As Boolean
            Get
                ' Same test as IsOpening with 9999 in place of 9998, and the same need for an
                ' allocated X.
                Return ID = 9999 Or ID = -9999 Or X(0) = 9999.0
            End Get
        End Property

        ReadOnly Property Ver3NotPreviouslyInRevit As Boolean
            Get
                ' Any negative ID counts, including -9998 and -9999, so an opening or sloped
                ' marker can also report true here.
                Return ID < 0
            End Get
        End Property

        ReadOnly Property FirstArea As rvtPlaneArea
            Get
                ' Length must exceed 1 for index 1 to exist. A missing or one-element array yields
                ' a new rvtPlaneArea instead of throwing.
                If Me.Areas IsNot Nothing AndAlso Me.Areas.Length > 1 Then
                    Return Me.Areas(1)
                Else
                    Return New rvtPlaneArea
                End If
            End Get
        End Property

        ReadOnly Property isDeck As Boolean
            Get
                ' A section with exactly six parameters is treated as a deck; TotalThickness uses
                ' the same test.
                Return Me.Section.NumberParameters = 6
            End Get
        End Property

        ReadOnly Property TotalThickness As Double
            Get
                Dim total As Double = Me.Thickness
                If Me.Section.NumberParameters = 6 Then
                    ' For decks, the section's third parameter is added. Thickness 0.5 with
                    ' Parameters(2).DValue 0.25 gives 0.75; other sections return Thickness
                    ' unchanged.
                    total += Me.Section.Parameters(2).DValue
                End If
                Return total
            End Get
        End Property

    End Structure

    'Material Types in Revit
    Public Structure rvtMaterials 'Material (24)
        'Added for Revit 2016
        Dim GUIDS As StrGUIDS
        Dim ID As Integer
        Public MaterialName As String

        Dim MaterialType As Integer 'Added for Revit 2016
        ''' <summary>
        ''' Initialize allocates these four arrays with indices 0 to 3. Until it runs they are
        ''' Nothing, as structure fields get no initializers.
        ''' </summary>
        Dim YoungsModulus() As Double 'Index 1 = X, 2 = Y, 3 = Z  Added for Revit 2016
        Dim PoissonModulus() As Double
        Dim ShearModulus() As Double
        Dim ThermalExpCoeff() As Double


        Public UnitWeight As Double '                                             'xokParams_UnitWeight                    1)
        Public DampingRatio As Double '                                           'xokParams_DampingRatio                      2)
        Public BendingReinforcement As Double '                                   'xokParams_BendingReinforcement        3)
        Public ShearReinforcement As Double '                                     'xokParams_ShearReinforcement             4)
        Public ResistanceCalcStrength As Double '                                 'xokParams_ResistanceCalcStrength         5)
        Public Behaviour As Integer '                                             '{## One material ID = statis = 1 = Rigid}                         6)
        Public ConcreteCompression As Double '                                    'xokParams_ConcreteCompression                 
        Public ConcreteLightWeight As Double '                                    'xokParams_ConcreteLightWeight                 
        Public ConcreteShearStrengthReduction As Double '                         'xokParams_ConcreteShearStrengthReduction                 
        Public SteelMinimumYieldStress As Double '                                'xokParams_SteelMinimumYieldStress                 
        Public SteelMinimumTensileStrength As Double '                            'xokParams_SteelMinimumTensileStrength                 
        Public SteelReductionFactor As Double '                                   'xokParams_SteelReductionFactor                 
        ''' <summary>
        ''' Resets every field except GUIDS. It must run before the modulus arrays are indexed.
        ''' </summary>
        Public Sub Initialize()
            ID = 0
            MaterialName = ""
            MaterialType = 0

            ' ReDim (3) creates four elements, so indices 1 to 3 can hold the X, Y and Z values
            ' while index 0 goes unused.
            ReDim YoungsModulus(3)
            ReDim PoissonModulus(3)
            ReDim ShearModulus(3)
            ReDim ThermalExpCoeff(3)

            UnitWeight = 0.0
            DampingRatio = 0.0
            BendingReinforcement = 0.0
            ShearReinforcement = 0.0
            ResistanceCalcStrength = 0.0
            Behaviour = 0

            ConcreteCompression = 0.0
            ConcreteLightWeight = 0.0
            ConcreteShearStrengthReduction = 0.0
            SteelMinimumYieldStress = 0.0
            SteelMinimumTensileStrength = 0.0
            SteelReductionFactor = 0.0

        End Sub
    End Structure

    'Created in ActiveServerADSK for communication fromm Server (this app) to ActiveClientADSK which calls several Revit commands..
    Public Partial Structure S_AutoDeskModel
        ''' <summary>
        ''' Each Number... count records how many entries are filled in the matching Revit... array
        ''' below.
        ''' </summary>
        Dim VersionNo As Integer
        Dim Version As String
        Dim ModelAvailable As Integer
        Dim IsRevitModelAvailable As Integer
        Dim IsUpdatingETABSModel As Integer 'added for Revit 2016
        Dim SelectedObjectOnly As Integer 'added for Revit 2016

        Dim NumberRevitLevels As Integer 'added for Revit 2016
        Dim NumberRevitLines As Integer 'added for Revit 2016
        Dim NumberRevitWalls As Integer 'added for Revit 2016
        Dim NumberRevitGrids As Integer 'added for Revit 2016
        Dim NumberRevitFloors As Integer 'added for Revit 2016
        Dim NumberRevitFootings As Integer 'added for Revit 2016
        Dim NumberRevitArcs As Integer 'added for Revit 2016
        Dim NumberRevitMaterials As Integer 'added for Revit 2016

        Dim NumberRevitLoadCases As Integer 'added for Revit 2016
        Dim NumberRevitLoadCombos As Integer 'added for Revit 2016
        Dim NumberRevitPointLoads As Integer 'added for Revit 2016
        Dim NumberRevitLineLoads As Integer 'added for Revit 2016
        Dim NumberRevitAreaLoads As Integer 'added for Revit 2016

        ''' <summary>
        ''' Record arrays for each element kind. Floors and footings share the rvtFloors layout.
        ''' </summary>
        Dim RevitLevels() As rvtLevels
        Dim RevitSpliceLevels() As rvtLevelSpliceInfo

        Dim RevitLines() As rvtLines
        Dim RevitETABSColumnSplices() As rvtETABSColumnSlpiceInfo
        Dim RevitWalls() As rvtWalls
        Dim RevitGrids() As rvtGrids
        Dim RevitFloors() As rvtFloors 'Includes slabs with openings and deck sections.
        Dim RevitFootings() As rvtFloors
        Dim RevitArcs() As rvtArcs
        Dim RevitMaterials() As rvtMaterials

        Dim RevitLoadCases() As rvtLoadCases
        Dim RevitLoadCombos() As rvtLoadCombos
        Dim RevitPointLoads() As rvtPointLoads
        Dim RevitLineLoads() As rvtLineLoads
        Dim RevitAreaLoads() As rvtAreaLoads

        ''' <summary>
        ''' Object numbers kept per category alongside the record arrays.
        ''' </summary>
        Dim StoryObjectNo() As Integer 'This is the ObjectID
        Dim LineObjectNo() As Integer
        Dim FloorAreaObjectNo() As Integer
        Dim WallAreaObjectNo() As Integer
        Dim LoadCaseObjectNo() As Integer
        Dim LoadComboObjectNo() As Integer
        Dim PointLoadObjectNo() As Integer
        Dim LineLoadObjectNo() As Integer
        Dim AreaLoadObjectNo() As Integer
        Dim MaterialObjectNo() As Integer

        Dim originatingProgramName As String
        Dim originatingProgramVersion As String
        Dim originatingProgramVersionNo As Double
        ''' <summary>
        ''' Maps a level elevation to the index of that level.
        ''' </summary>
        Dim levelIndicesByElevation As SortedDictionary(Of Double, Integer)

        ''' <summary>
        ''' Cross-reference dictionaries pair each external GUID with a Revit UniqueId string and,
        ''' for some kinds, an integer element id. All of them are Nothing until created, and
        ''' copying the structure shares the same dictionary instances.
        ''' </summary>
        Dim storyGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim storyGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        Dim gridGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim lineGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim lineGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        ''' <summary>
        ''' Groups column data by plan point, and within each point by elevation, to an integer
        ''' index.
        ''' </summary>
        Dim columnStacks As SortedDictionary(Of XYZ, SortedDictionary(Of Double, Integer))
        Dim floorAreaGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim floorAreaGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        Dim floorOpeningGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim wallAreaGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim wallAreaGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        Dim wallOpeningGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim loadCaseGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim loadCaseGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        Dim loadComboGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim loadComboGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        Dim PointLoadGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim LineLoadGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim AreaLoadGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)


        ''' <summary>
        ''' Deletion sets, one per element kind and id form. Line loads and area loads are split by
        ''' load component, so each component's GUIDs and unique ids are tracked separately.
        ''' </summary>
        Dim deletedLevelsGuids As SortedSet(Of Guid)
        Dim deletedLevelsUniqueIds As SortedSet(Of String)
        Dim deletedLevelsIds As SortedSet(Of Integer)
        Dim deletedGridsGuids As SortedSet(Of Guid)
        Dim deletedGridsUniqueIds As SortedSet(Of String)
        Dim deletedLinesGuids As SortedSet(Of Guid)
        Dim deletedLinesUniqueIds As SortedSet(Of String)
        Dim deletedLinesIds As SortedSet(Of Integer)
        Dim deletedWallsGuids As SortedSet(Of Guid)
        Dim deletedWallsUniqueIds As SortedSet(Of String)
        Dim deletedWallsIds As SortedSet(Of Integer)
        Dim deletedWallOpeningsGuids As SortedSet(Of Guid)
        Dim deletedWallOpeningsUniqueIds As SortedSet(Of String)
        Dim deletedFloorsGuids As SortedSet(Of Guid)
        Dim deletedFloorsUniqueIds As SortedSet(Of String)
        Dim deletedFloorsIds As SortedSet(Of Integer)
        Dim deletedFloorOpeningsGuids As SortedSet(Of Guid)
        Dim deletedFloorOpeningsUniqueIds As SortedSet(Of String)
        Dim deletedLoadCasesGuids As SortedSet(Of Guid)
        Dim deletedLoadCaseUniquesIds As SortedSet(Of String)
        Dim deletedLoadCaseIds As SortedSet(Of Integer)
        Dim deletedLoadCombosGuids As SortedSet(Of Guid)
        Dim deletedLoadCombosUniqueIds As SortedSet(Of String)
        Dim deletedLoadCombosIds As SortedSet(Of Integer)
        Dim deletedPointLoadsGuids As SortedSet(Of Guid)
        Dim deletedPointLoadsUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsXGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsXUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsYGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsYUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsZGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsZUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsMXGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsMXUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsMYGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsMYUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsMZGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsMZUniqueIds As SortedSet(Of String)
        Dim deletedAreaLoadsXGuids As SortedSet(Of Guid)
        Dim deletedAreaLoadsXUniqueIds As SortedSet(Of String)
        Dim deletedAreaLoadsYGuids As SortedSet(Of Guid)
        Dim deletedAreaLoadsYUniqueIds As SortedSet(Of String)
        Dim deletedAreaLoadsZGuids As SortedSet(Of Guid)
        Dim deletedAreaLoadsZUniqueIds As SortedSet(Of String)
        ''' <summary>
        ''' Revit ElementIds of point loads collected for erasure.
        ''' </summary>
        Dim rvtPointLoadsToErase As List(Of ElementId)


        ''' <summary>
        ''' Meshed-object maps link one source object, keyed by GUID, UniqueId or integer id, to a
        ''' list of replacement identifiers. Columns, beams and braces use string lists, while floor
        ''' and wall areas use GUID lists.
        ''' </summary>
        Dim meshedColumnObjectGuids As SortedDictionary(Of Guid, List(Of String))
        Dim meshedColumnObjectUniqueIds As SortedDictionary(Of String, List(Of String))
        Dim meshedColumnObjectIds As SortedDictionary(Of Integer, List(Of String))
        Dim meshedColumnReplacementGuids As SortedSet(Of String)
        Dim meshedBeamObjectGuids As SortedDictionary(Of Guid, List(Of String))
        Dim meshedBeamObjectUniqueIds As SortedDictionary(Of String, List(Of String))
        Dim meshedBeamObjectIds As SortedDictionary(Of Integer, List(Of String))
        Dim meshedBeamReplacementGuids As SortedSet(Of String)
        Dim meshedBraceObjectGuids As SortedDictionary(Of Guid, List(Of String))
        Dim meshedBraceObjectUniqueIds As SortedDictionary(Of String, List(Of String))
        Dim meshedBraceObjectIds As SortedDictionary(Of Integer, List(Of String))
        Dim meshedBraceReplacementGuids As SortedSet(Of String)
        Dim meshedFloorAreaObjectGuids As SortedDictionary(Of Guid, List(Of Guid))
        Dim meshedFloorAreaObjectUniqueIds As SortedDictionary(Of String, List(Of Guid))
        Dim meshedFloorAreaObjectIds As SortedDictionary(Of Integer, List(Of Guid))
        Dim meshedFloorReplacementGuids As SortedSet(Of Guid)
        Dim meshedWallAreaObjectGuids As SortedDictionary(Of Guid, List(Of Guid))
        Dim meshedWallReplacementGuids As SortedSet(Of Guid)

        ''' <summary>
        ''' Index lookups from an identifier to the position of the record in the matching Revit...
        ''' array.
        ''' </summary>
        Dim rvtGridsUniqueIdsToIndices As SortedDictionary(Of String, Integer)
        Dim rvtGridsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)
        Dim rvtLinesIDsToIndices As SortedDictionary(Of Integer, Integer)
        Dim rvtLinesUniqueIdsToIndices As SortedDictionary(Of String, Integer)
        Dim rvtLinesETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)
        Dim rvtWallsIDsToIndices As SortedDictionary(Of Integer, Integer)
        ''' <summary>
        ''' Wall unique ids map to a list of indices, so one Revit wall can own several records.
        ''' Floor openings, line loads and area loads follow the same pattern.
        ''' </summary>
        Dim rvtWallsUniqueIdsToIndices As SortedDictionary(Of String, List(Of Integer))
        Dim rvtWallsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)
        Dim rvtWallOpeningUniqueIdsToIndices As SortedDictionary(Of String, Integer)
        Dim rvtWallOpeningETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)
        Dim rvtFloorsIDsToIndices As SortedDictionary(Of Integer, Integer)
        Dim rvtFloorsUniqueIdsToIndices As SortedDictionary(Of String, Integer)
        Dim rvtFloorsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)
        Dim rvtFloorOpeningUniqueIdsToIndices As SortedDictionary(Of String, List(Of Integer))
        Dim rvtFloorOpeningETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)

        ''' <summary>
        ''' Materials, load cases and load combinations are looked up by name rather than by id.
        ''' </summary>
        Dim rvtMaterialNameToIndices As SortedDictionary(Of String, Integer)
        Dim rvtLoadCaseNamesToIndices As SortedDictionary(Of String, Integer)
        Dim rvtLoadComboNamesToIndices As SortedDictionary(Of String, Integer)
        Dim rvtPointLoadIDsToIndices As SortedDictionary(Of Integer, Integer)
        Dim rvtPointLoadsUniqueIdsToIndices As SortedDictionary(Of String, Integer)
        Dim rvtPointLoadsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)
        Dim rvtLineLoadIDsToIndices As SortedDictionary(Of Integer, Integer)
        Dim rvtLineLoadsUniqueIdsToIndices As SortedDictionary(Of String, List(Of Integer))
        Dim rvtLineLoadsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)
        Dim rvtAreaLoadIDsToIndices As SortedDictionary(Of Integer, Integer)
        Dim rvtAreaLoadsUniqueIdsToIndices As SortedDictionary(Of String, List(Of Integer))
        Dim rvtAreaLoadsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)

    End Structure

End Module
