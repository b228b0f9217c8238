' Updates existing Revit structural line loads, area loads, wall types and floor span values from
' imported records held in AutoDeskModel. Each load update first decides whether the Revit element
' should be erased, then finds the matching imported records by index, sums them and writes the
' totals back, returning those indices to the caller. ImportDesigns controls the magnitude and
' load-case writes, and ImportGeometry controls erasure of unmatched elements and geometry checks.
' Area loads whose outline no longer matches are flagged for replacement instead of being edited.
' Wall updates reuse a wall type cached for the same section or duplicate a new one and cache it.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports System.Math

Partial Module modImport


#Region "LineLoad"
    ''' <summary>
    ''' Returns the indices of the matched imported records, or Nothing when the load should be
    ''' erased or has no match. eraseIt is assigned only on the paths that decide erasure; on other
    ''' paths the caller's value is left as passed in.
    ''' </summary>
    Private Function UpdateOneRevitLineLoad(ByRef aLineLoad As LineLoad, _
                                            ByRef eraseIt As Boolean, _
                                            ByVal logIt As Boolean) As List(Of Integer)

        Dim CISLine As String = "" ' The Line Object name as given by ZenleLix
        ' The stored object name is read from the element itself; when the parameter is absent the
        ' name stays empty and the lookups below get an empty string.
        Dim lineTypeParam As Parameter = aLineLoad.Parameter(CType(-1015083, BuiltInParameter))
        If lineTypeParam IsNot Nothing Then CISLine = lineTypeParam.AsString
        Dim changesDesign As Boolean = False
        ' Any component whose absolute value is at or below this threshold counts as zero, both
        ' here and in the uniform check further down.
        Dim smallNumber As Double = 6.852177964766101E-07
        If ImportDesigns Then
            ' A direction counts as loaded when either end exceeds the threshold. For example,
            ' Force1.X = 0 and Force2.X = 0.5 give forcesX = True.
            Dim forcesX As [Boolean] = [Math].Abs(aLineLoad.Force1.X) > smallNumber Or [Math].Abs(aLineLoad.Force2.X) > smallNumber
            Dim forcesY As [Boolean] = [Math].Abs(aLineLoad.Force1.Y) > smallNumber Or [Math].Abs(aLineLoad.Force2.Y) > smallNumber
            Dim forcesZ As [Boolean] = [Math].Abs(aLineLoad.Force1.Z) > smallNumber Or [Math].Abs(aLineLoad.Force2.Z) > smallNumber
            Dim momentsX As [Boolean] = [Math].Abs(aLineLoad.Moment1.X) > smallNumber Or [Math].Abs(aLineLoad.Moment2.X) > smallNumber
            Dim momentsY As [Boolean] = [Math].Abs(aLineLoad.Moment1.Y) > smallNumber Or [Math].Abs(aLineLoad.Moment2.Y) > smallNumber
            Dim momentsZ As [Boolean] = [Math].Abs(aLineLoad.Moment1.Z) > smallNumber Or [Math].Abs(aLineLoad.Moment2.Z) > smallNumber

            ' A direction counts as erased when Revit carries no load in it or the model reports
            ' it erased. Or evaluates both sides, so each model query runs even for a zero
            ' component.
            Dim wasErased As [Boolean] = (Not forcesX) Or AutoDeskModel.wasLineLoadXErased(aLineLoad.UniqueId, CISLine)
            Dim wasErasedy As [Boolean] = (Not forcesY) Or AutoDeskModel.wasLineLoadYErased(aLineLoad.UniqueId, CISLine)
            Dim wasErasedz As [Boolean] = (Not forcesZ) Or AutoDeskModel.wasLineLoadZErased(aLineLoad.UniqueId, CISLine)
            Dim wasErasedXX As [Boolean] = (Not momentsX) Or AutoDeskModel.wasLineLoadMXErased(aLineLoad.UniqueId, CISLine)
            Dim wasErasedYY As [Boolean] = (Not momentsY) Or AutoDeskModel.wasLineLoadMYErased(aLineLoad.UniqueId, CISLine)
            Dim wasErasedZZ As [Boolean] = (Not momentsZ) Or AutoDeskModel.wasLineLoadMZErased(aLineLoad.UniqueId, CISLine)

            ' Erasure needs all six directions erased. A load carrying only Fz that the model
            ' reports as Z-erased gives six True values, so the method returns Nothing with
            ' eraseIt set.
            eraseIt = wasErased And wasErasedy And wasErasedz And _
                      wasErasedXX And wasErasedYY And wasErasedZZ
            If eraseIt Then Return Nothing
        End If

        ' The matching records are looked up by the element's integer id, unique id and stored
        ' name. Nothing means no record matches.
        Dim CIsobjects As List(Of Integer) = AutoDeskModel.GetRevitLineLoadIndices(aLineLoad.Id.IntegerValue, _
                                                                           aLineLoad.UniqueId, CISLine)
        If CIsobjects Is Nothing Then
            ' An unmatched load is flagged for erasure only under geometry import; otherwise it is
            ' left untouched.
            If ImportGeometry Then eraseIt = True
            Return Nothing
        End If

        ' For file versions 3 and 4, eraseIt is overwritten here, so it ends False whenever
        ' geometry import is off. The check looks only at the first matched record.
        If EXRFileVersionNumber = 3 Or _
           EXRFileVersionNumber = 4 Then
            eraseIt = ImportGeometry And AutoDeskModel.wasEtabs9LineLoadErased(CIsobjects.First)
            If eraseIt Then Return Nothing
        End If

        ' The i values accumulate the start of the load and the j values the end, each summed over
        ' every matched record.
        Dim Fxi As Double = 0
        Dim Fxj As Double = 0
        Dim Fyi As Double = 0
        Dim Fyj As Double = 0
        Dim Fzi As Double = 0
        Dim Fzj As Double = 0
        Dim Mxi As Double = 0
        Dim Mxj As Double = 0
        Dim Myi As Double = 0
        Dim Myj As Double = 0
        Dim Mzi As Double = 0
        Dim Mzj As Double = 0
        Dim ZenleLixLoadCase As LoadCase = Nothing

        Dim startPoint As XYZ = New XYZ()
        Dim endPoint As XYZ = New XYZ()

        ' Each record adds its twelve end values. The load case comes from the first record whose
        ' name resolves. The points are overwritten on each pass, so the last record's coordinates
        ' win. Two records with Fzi of -2 and -3 give Fzi = -5.
        For Each csicount As Integer In CIsobjects
            With AutoDeskModel.RevitLineLoads(csicount)
                If ZenleLixLoadCase Is Nothing Then ZenleLixLoadCase = FindLoadCaseFromName(.LoadCaseName)
                Fxi += .Fxi
                Fxj += .Fxj
                Fyi += .Fyi
                Fyj += .Fyj
                Fzi += .Fzi
                Fzj += .Fzj
                Mxi += .Mxi
                Mxj += .Mxj
                Myi += .Myi
                Myj += .Myj
                Mzi += .Mzi
                Mzj += .Mzj
                startPoint = New XYZ(.xi, .yi, .zi)
                endPoint = New XYZ(.xj, .yj, .zj)
            End With
        Next

        ' The geometry and parameter writes share one Try. An exception stops the remaining writes
        ' and becomes a warning, but the matched indices are still returned.
        Try
            Dim locationGeom = aLineLoad.Location
            Dim switchEnds As Boolean = False
            If ImportGeometry And TypeOf locationGeom Is LocationCurve Then
                Dim originFromTest As XYZ = New XYZ(0.0, 0.0, 0.0)
                Dim locationCurv As LocationCurve = TryCast(locationGeom, LocationCurve)
                ' The curve is replaced only when it differs from the imported points. switchEnds,
                ' filled in by this call, decides below whether the i and j values trade places.
                ' originFromTest is passed on to the move log.
                If Not (CydeRenGeom.SameCurveLocation(locationCurv.Curve,
                                                        startPoint, endPoint,
                                                        0, switchEnds, originFromTest)) Then
                    ' The load is unpinned before its curve is replaced with a straight line
                    ' between the imported start and end points.
                    If aLineLoad.Pinned Then aLineLoad.Pinned = False
                    If Not aLineLoad.Pinned Then
                        ' Line.CreateBound throws for points that are too close together; the
                        ' Catch below turns that into a warning.
                        Dim newline As Line = Line.CreateBound(startPoint, endPoint)
                        locationCurv.Curve = newline
                        LogMove("Line Load", aLineLoad.Id, originFromTest)
                    Else
                        AddWarning("its being pinned", aLineLoad.Id.IntegerValue, "move line load")
                    End If
                End If
            End If

            If ImportDesigns Then
                Dim changedUniform As Boolean
                Dim changedForceBeginX, changedForceBeginY, changedForceBeginZ As Boolean
                Dim changedMomentBeginX, changedMomentBeginY, changedMomentBeginZ As Boolean
                Dim changedForceEndX, changedForceEndY, changedForceEndZ As Boolean
                Dim changedMomentEndX, changedMomentEndY, changedMomentEndZ As Boolean
                Dim changedLoadCase As Boolean
                ' Cleared before the twelve end values are written. It is set again below only
                ' when the imported values are equal at both ends.
                RevitDBUtils.SetIntegerParameter(aLineLoad, CType(-1015003, BuiltInParameter),
                                                 0, changedUniform)
                ' With switchEnds set, the start parameters take the j values and the end
                ' parameters take the i values. For example, Fxi = 1, Fxj = 4 and switchEnds =
                ' True give FX1 = 4 and FX2 = 1. Each write uses a 0.01 tolerance and sets its own
                ' change flag.
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_FORCE_FX1,
                                                If(switchEnds, Fxj, Fxi), 0.01, changedForceBeginX)
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_FORCE_FY1,
                                                If(switchEnds, Fyj, Fyi), 0.01, changedForceBeginY)
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_FORCE_FZ1,
                                                If(switchEnds, Fzj, Fzi), 0.01, changedForceBeginZ)

                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_MOMENT_MX1,
                                                If(switchEnds, Mxj, Mxi), 0.01, changedMomentBeginX)
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_MOMENT_MY1,
                                                If(switchEnds, Myj, Myi), 0.01, changedMomentBeginY)
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_MOMENT_MZ1,
                                                If(switchEnds, Mzj, Mzi), 0.01, changedMomentBeginZ)
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_FORCE_FX2,
                                                If(switchEnds, Fxi, Fxj), 0.01, changedForceEndX)
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_FORCE_FY2,
                                                If(switchEnds, Fyi, Fyj), 0.01, changedForceEndY)
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_FORCE_FZ2,
                                                If(switchEnds, Fzi, Fzj), 0.01, changedForceEndZ)
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_MOMENT_MX2,
                                                If(switchEnds, Mxi, Mxj), 0.01, changedMomentEndX)
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_MOMENT_MY2,
                                                If(switchEnds, Myi, Myj), 0.01, changedMomentEndY)
                RevitDBUtils.SetDoubleParameter(aLineLoad, BuiltInParameter.LOAD_LINEAR_MOMENT_MZ2,
                                                If(switchEnds, Mzi, Mzj), 0.01, changedMomentEndZ)
                ' Uniform only when the imported values are equal at both ends.
                changesDesign = [Math].Abs(Fxi - Fxj) < smallNumber And [Math].Abs(Fyi - Fyj) < smallNumber And _
                                [Math].Abs(Fzi - Fzj) < smallNumber And [Math].Abs(Mxi - Mxj) < smallNumber And _
                                [Math].Abs(Myi - Myj) < smallNumber And [Math].Abs(Mzi - Mzj) < smallNumber
                If changesDesign Then _
                    RevitDBUtils.SetIntegerParameter(aLineLoad, CType(-1015003, BuiltInParameter),
                                                     changesDesign, changedUniform)

                ' A single magnitude change is logged when any one of the twelve writes reported a
                ' change.
                If changedForceBeginX Or changedForceBeginY Or changedForceBeginZ Or _
                   changedMomentBeginX Or changedMomentBeginY Or changedMomentBeginZ Or _
                   changedForceEndX Or changedForceEndY Or changedForceEndZ Or _
                   changedMomentEndX Or changedMomentEndY Or changedMomentEndZ Then _
                   LogChange("Changed Line Load  Magnitude", aLineLoad.Id, "")

                ' The load case is written only when a record's case name resolved; otherwise the
                ' element keeps its current case.
                If ZenleLixLoadCase IsNot Nothing Then
                    RevitDBUtils.SetIdParameter(aLineLoad, BuiltInParameter.LOAD_CASE_ID, _
                                               ZenleLixLoadCase.Id, changedLoadCase)
                    If changedLoadCase Then _
                        LogChange("Changed Line Load load case", aLineLoad.Id, "to " & ZenleLixLoadCase.Name)
                End If

            End If

        Catch ex As Exception
            AddWarning(ex.Message, aLineLoad.Id.IntegerValue, "update line load")
        End Try

        ' The indices let the caller know which imported records this element consumed.
        Return CIsobjects
    End Function
#End Region

#Region "AreaLoad"

    ''' <summary>
    ''' The steps run in this order: record lookup, design erase check, geometry replacement check,
    ''' version 3 or 4 erase check, then the writes. When replaceIt is set, the indices come back
    ''' without any writes, so replacing the load is left to the caller.
    ''' </summary>
    Private Function UpdateOneRevitAreaLoad(ByRef anAreaLoad As AreaLoad, _
                                            ByRef replaceIt As Boolean, _
                                            ByRef eraseIt As Boolean, _
                                            ByVal logIt As Boolean) As List(Of Integer)
        Dim CISObjLoad As String = "" ' The Area Load Object name as given by ZenleLix
        Dim objLoadParam As Parameter = anAreaLoad.Parameter(CType(-1015083, BuiltInParameter))
        If objLoadParam IsNot Nothing Then CISObjLoad = objLoadParam.AsString
        Dim CIsobjects As List(Of Integer) = AutoDeskModel.GetRevitAreaLoadIndices(anAreaLoad.Id.IntegerValue, _
                                                                           anAreaLoad.UniqueId, CISObjLoad)
        ' Unlike the line load, the lookup runs before the erase check, so a load with no match
        ' returns here whatever its forces are.
        If CIsobjects Is Nothing Then
            If ImportGeometry Then eraseIt = True
            Return Nothing
        End If

        If ImportDesigns Then
            Dim smallNumber As Double = 6.852177964766101E-07
            Dim forcesX As [Boolean] = [Math].Abs(anAreaLoad.Force1.X) > smallNumber Or [Math].Abs(anAreaLoad.Force2.X) > smallNumber Or [Math].Abs(anAreaLoad.Force3.X) > smallNumber
            Dim forcesY As [Boolean] = [Math].Abs(anAreaLoad.Force1.Y) > smallNumber Or [Math].Abs(anAreaLoad.Force2.Y) > smallNumber Or [Math].Abs(anAreaLoad.Force3.Y) > smallNumber
            Dim forcesZ As [Boolean] = [Math].Abs(anAreaLoad.Force1.Z) > smallNumber Or [Math].Abs(anAreaLoad.Force2.Z) > smallNumber Or [Math].Abs(anAreaLoad.Force3.Z) > smallNumber
            ' Not (forces AndAlso Not erased) equals (Not forces) Or erased, but AndAlso skips the
            ' model query when the direction carries no force.
            Dim wasErased As [Boolean] = Not (forcesX AndAlso (Not AutoDeskModel.wasAreaLoadXErased(anAreaLoad.UniqueId, CISObjLoad)))
            Dim wasErasedY As [Boolean] = Not (forcesY AndAlso (Not AutoDeskModel.wasAreaLoadYErased(anAreaLoad.UniqueId, CISObjLoad)))
            Dim wasErasedZ As [Boolean] = Not (forcesZ AndAlso (Not AutoDeskModel.wasAreaLoadZErased(anAreaLoad.UniqueId, CISObjLoad)))
            eraseIt = wasErased And wasErasedY And wasErasedZ
            If eraseIt Then Return Nothing
        End If

        If ImportGeometry Then
            ' Only the first matched record's outline is compared with the Revit load.
            replaceIt = Not (SameAreaLoadLocation(AutoDeskModel.RevitAreaLoads(CIsobjects.First), anAreaLoad))
            If replaceIt Then Return CIsobjects
        End If

        If EXRFileVersionNumber = 3 Or _
           EXRFileVersionNumber = 4 Then
            ' AndAlso skips the model query when geometry import is off, and eraseIt then becomes
            ' False.
            eraseIt = ImportGeometry AndAlso _
                      AutoDeskModel.wasetabs9AreaLoadErased(CIsobjects.First)
            If eraseIt Then Return Nothing
        End If

        If ImportDesigns Then
            Dim ZenleLixLoadCase As LoadCase = Nothing
            Dim Fx As Double = 0.0
            Dim Fy As Double = 0.0
            Dim Fz As Double = 0.0
            Dim changedLoadCase As Boolean
            Dim changedReaction As Boolean
            Dim changedForce1X, changedForce1Y, changedForce1Z As Boolean
            Dim changedForce2X, changedForce2Y, changedForce2Z As Boolean
            Dim changedForce3X, changedForce3Y, changedForce3Z As Boolean
            ' The record loads are summed per axis, and the same total is written to all three
            ' force points. For example, records with LoadZ of -1 and -0.5 set FZ1, FZ2 and FZ3 to
            ' -1.5.
            For Each count As Integer In CIsobjects
                With AutoDeskModel.RevitAreaLoads(count)
                    If ZenleLixLoadCase Is Nothing Then ZenleLixLoadCase = FindLoadCaseFromName(.LoadCaseName)
                    Fx += .LoadX
                    Fy += .LoadY
                    Fz += .LoadZ
                End With
            Next
            If ZenleLixLoadCase IsNot Nothing Then
                RevitDBUtils.SetIdParameter(anAreaLoad, BuiltInParameter.LOAD_CASE_ID, _
                                            ZenleLixLoadCase.Id, changedLoadCase)
                If changedLoadCase Then _
                    LogChange("Changed Area Load load case", anAreaLoad.Id, "to " & ZenleLixLoadCase.Name)
            End If
            ' This integer parameter is set to 0 before the nine force values are written.
            RevitDBUtils.SetIntegerParameter(anAreaLoad, CType(-1015001, BuiltInParameter), _
                                             0, changedReaction)
            RevitDBUtils.SetDoubleParameter(anAreaLoad, BuiltInParameter.LOAD_AREA_FORCE_FX1, Fx, _
                                            0.01, changedForce1X)
            RevitDBUtils.SetDoubleParameter(anAreaLoad, BuiltInParameter.LOAD_AREA_FORCE_FY1, Fy, _
                                            0.01, changedForce1Y)
            RevitDBUtils.SetDoubleParameter(anAreaLoad, BuiltInParameter.LOAD_AREA_FORCE_FZ1, Fz, _
                                            0.01, changedForce1Z)
            RevitDBUtils.SetDoubleParameter(anAreaLoad, BuiltInParameter.LOAD_AREA_FORCE_FX2, Fx, _
                                            0.01, changedForce2X)
            RevitDBUtils.SetDoubleParameter(anAreaLoad, BuiltInParameter.LOAD_AREA_FORCE_FY2, Fy, _
                                            0.01, changedForce2Y)
            RevitDBUtils.SetDoubleParameter(anAreaLoad, BuiltInParameter.LOAD_AREA_FORCE_FZ2, Fz, _
                                            0.01, changedForce2Z)
            RevitDBUtils.SetDoubleParameter(anAreaLoad, BuiltInParameter.LOAD_AREA_FORCE_FX3, Fx, _
                                            0.01, changedForce3X)
            RevitDBUtils.SetDoubleParameter(anAreaLoad, BuiltInParameter.LOAD_AREA_FORCE_FY3, Fy, _
                                            0.01, changedForce3Y)
            RevitDBUtils.SetDoubleParameter(anAreaLoad, BuiltInParameter.LOAD_AREA_FORCE_FZ3, Fz, _
                                            0.01, changedForce3Z)
            ' A single magnitude change is logged when any one of the nine force writes reported a
            ' change.
            If changedForce1X Or changedForce1Y Or changedForce1Z Or _
                changedForce2X Or changedForce2Y Or changedForce2Z Or _
                changedForce3X Or changedForce3Y Or changedForce3Z Then _
                   LogChange("Changed Area Load load magnitude", anAreaLoad.Id, "")
        End If
        Return CIsobjects
    End Function

    ''' <summary>
    ''' Compares the imported outline with the largest loop of the Revit load as sets of points.
    ''' Order and repeated vertices do not matter, and any other loops are not compared.
    ''' </summary>
    Private Function SameAreaLoadLocation(ByVal CISLoad As rvtAreaLoads, _
                                            ByVal areaLoad As AreaLoad) As Boolean

        Dim zenlelixArea As rvtPlaneArea = GetAreaLoadPlaneArea(CISLoad)
        Dim zenlelixPlanePoints As SortedSet(Of XYZ) = rvtAreaCharacteristicDBXYZs(0, zenlelixArea, Nothing, Nothing, Nothing, AutoDeskModel.RevitArcs)
        ' The Revit set uses the same comparer and 0.01 tolerance as the imported set, so
        ' SetEquals compares points on equal terms.
        Dim revitPlanePoints As New SortedSet(Of XYZ)(New CydeRenGeom.DBXYZCompare(0.01))

        Dim LoopNo As Integer = IndexOfLargestAreaLoadLoop(areaLoad)
        Dim lastCurve As Integer = areaLoad.NumCurves(LoopNo) - 1
        Dim curvePt As Integer = 0

        For curveno = 0 To lastCurve
            Dim vCurve As Curve = areaLoad.Curve(LoopNo, curveno)
            ' Both endpoints of every curve are added, and shared corners between neighbouring
            ' curves collapse into one set entry. Arc centres are added to mirror the imported
            ' side, which also adds arc centre points.
            revitPlanePoints.Add(vCurve.GetEndPoint(0))
            revitPlanePoints.Add(vCurve.GetEndPoint(1))
            If TypeOf vCurve Is Arc Then
                Dim vArc As Arc = TryCast(vCurve, Arc)
                revitPlanePoints.Add(vArc.Center)
            End If
        Next

        Return revitPlanePoints.SetEquals(zenlelixPlanePoints)

    End Function
    ''' <summary>
    ''' Builds a point set from the area's own points when it has any; otherwise it uses numPnts
    ''' entries of the 1-based x, y and z arrays. With numPnts 0 and Nothing arrays, as in
    ''' SameAreaLoadLocation, an area with no points gives an empty set.
    ''' </summary>
    Friend Function rvtAreaCharacteristicDBXYZs(ByVal numPnts As Integer, ByVal area As rvtPlaneArea, ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, ByVal zenlelixArcs() As rvtArcs) As SortedSet(Of XYZ)

        Dim rvtAreaPnts As New SortedSet(Of XYZ)(New CydeRenGeom.DBXYZCompare(0.01))


        If area.NumberPoints > 0 Then
            For pntno = 1 To area.NumberPoints
                Dim vXYZ As XYZ
                ' A point tied to an arc contributes that arc's end point and centre point instead
                ' of its own coordinates.
                If area.arcNo(pntno) > 0 Then
                    Dim vArc As rvtArcs = zenlelixArcs(area.arcNo(pntno))
                    vXYZ = vArc.EndPoint
                    rvtAreaPnts.Add(vXYZ)
                    rvtAreaPnts.Add(vArc.CenterPoint)
                Else
                    ' The index wraps as pntno Mod N + 1, so for N = 4 the order visited is 2, 3,
                    ' 4, 1. Every point is still added once.
                    Dim zenlelixIndex As Integer = ((pntno) Mod area.NumberPoints) + 1
                    vXYZ = New XYZ(area.Ptx(zenlelixIndex), area.Pty(zenlelixIndex), area.Ptz(zenlelixIndex))
                    rvtAreaPnts.Add(vXYZ)
                End If
            Next
        Else
            For pntno = 1 To numPnts
                ' The same wrap is used here, so the arrays must hold indices 1 through numPnts.
                Dim zenlelixIndex As Integer = ((pntno) Mod numPnts) + 1
                Dim vXYZ As New XYZ(x(zenlelixIndex), y(zenlelixIndex), z(zenlelixIndex))
                rvtAreaPnts.Add(vXYZ)
            Next
        End If

        Return rvtAreaPnts

    End Function

#End Region


    ''' <summary>
    ''' Returns early when the imported thickness is not positive, when the thickest layer, name and
    ''' material already agree, or when a cached type for the section is applied. Otherwise it
    ''' duplicates the current type with rebuilt layers and caches the result. Any exception becomes
    ''' a warning.
    ''' </summary>
    Public Sub UpdateWallThicknessAndSection(ByVal WallNumber As Integer, _
        ByVal wall As Wall, ByVal ZENLELIXWall As rvtWalls, ByVal logIt As Boolean)
        Try
            If ZENLELIXWall.Thickness <= 0 Then Exit Sub
            'next check for type parameters
            ' at this point we must make a field-by-field check.
            ' if the friendly name of the revit wall type is changed
            ' but the dimensions stay the same
            ' the command fails to update the wallTypes.
            Dim wallTypeNames As List(Of String) = RevitDBUtils.RetrieveProjectWallTypeNames
            Dim oldType As String = wall.WallType.Name
            Dim zenlelixSectTypename As String = ZENLELIXWall.Section.Name
            ' The design name is the first section parameter's string value, or empty when the
            ' section has none.
            Dim zenlelixSectDesignName = If(ZENLELIXWall.Section.NumberParameters > 0, ZENLELIXWall.Section.Parameters(1).SValue, "")
            Dim updatedName As Boolean = False
            ' A type already named after the section is renamed only when a design name exists. So
            ' a non-empty design name always gets past the early exit below. When the names
            ' differ, for example type W200 against section W250, the section name is used and
            ' updatedName is set.
            If oldType = zenlelixSectTypename Then
                If Not zenlelixSectDesignName = "" Then updatedName = True
            Else
                zenlelixSectDesignName = zenlelixSectTypename
                updatedName = True
            End If
            ' A number of 0 or out of range gives InvalidElementId, which counts as matching in
            ' the thickness check below.
            Dim thickMatNo As Integer = Math.Max(ZENLELIXWall.MatNo, ZENLELIXWall.Section.MatNo)
            Dim matName = ""
            ' matName is filled in here and later passed to the layer rebuild.
            Dim materialId As ElementId = GetRevitMaterialIdFromMatNo(thickMatNo, matName)

            'or if the thickness is changed.
            Dim structWall As HostObjAttributes = wall.WallType
            Dim listOfLayersWall As IList(Of CompoundStructureLayer) = _
                structWall.GetCompoundStructure().GetLayers()
            If listOfLayersWall Is Nothing OrElse listOfLayersWall.Count <= 0 Then _
                Exit Sub
            ' The method exits when the thickest layer is within 0.01 of the imported thickness,
            ' no rename is pending, and the material is unset or already on that layer. A layer of
            ' 0.6562 against 0.66 differs by 0.0038, so the thickness counts as matching.
            Dim iLayerWithLargestWidth = RevitDBUtils.GetIndexOfThickestLayer(listOfLayersWall)
            If [Math].Abs(listOfLayersWall.Item(iLayerWithLargestWidth).Width - ZENLELIXWall.Thickness) <= 0.01 _
                And (Not updatedName) _
                And (materialId = ElementId.InvalidElementId Or materialId = listOfLayersWall.Item(iLayerWithLargestWidth).MaterialId) Then _
                Exit Sub
            'dims are different so at this point we have to change the wall type to something.
            Dim zenlelixID As Integer = wall.Id.IntegerValue
            Dim wallTypeName As String = wall.WallType.Name
            If updatedName Then wallTypeName = zenlelixSectDesignName

            ' A type already cached for this section is reused, and no new type is made. A cached
            ' Nothing duplicates under the section's name; a wall with no section keeps the name
            ' chosen above.
            If WallNumber > 0 AndAlso ZENLELIXWallSectionXRefrence(ZENLELIXWallFamilySymbolPointer(WallNumber)) > 0 Then
                ' The cache is reached through the wall's pointer entry and then the section
                ' cross-reference.
                Dim vWallType As WallType = ZENLELIXWallFamilySymbol(ZENLELIXWallSectionXRefrence(ZENLELIXWallFamilySymbolPointer(WallNumber)))
                If vWallType IsNot Nothing Then
                    If wall.WallType.Id <> vWallType.Id Then
                        wall.WallType = vWallType
                        If logIt Then LogChange("Changed Wall type", wall.Id, "to " & vWallType.Name)
                    End If
                    Exit Sub
                End If
                wallTypeName = ZENLELIXWallSections(ZENLELIXWallSectionXRefrence(ZENLELIXWallFamilySymbolPointer(WallNumber)))
            End If
            Dim nameWithDesign As String = ""
            ' The name is checked against the project's existing wall type names, and the returned
            ' nameWithDesign is the one used for the duplicate.
            CydeRenStrings.CheckIfNamePresentInList(wallTypeName, wallTypeNames, nameWithDesign)
            wallTypeName = nameWithDesign

            ' The duplicate starts as a copy of the wall's current type; its layers are then
            ' rebuilt to the imported thickness and material name.
            Dim newWallType As WallType = CType(wall.WallType.Duplicate(wallTypeName), WallType)
            UpdateCompoundStructureLayers(newWallType, ZENLELIXWall.Thickness, matName, False, Nothing, False)
            wall.WallType = newWallType
            If logIt Then LogChange("Changed Wall type", wall.Id, "to " & newWallType.Name)

            ' Caches the new type so later walls with the same section can reuse it.
            If WallNumber > 0 AndAlso _
                    ZENLELIXWallSectionXRefrence(ZENLELIXWallFamilySymbolPointer(WallNumber)) > 0 Then
                ' The cache holds the type now assigned to the wall, so later walls with the same
                ' section take the reuse branch above.
                ZENLELIXWallFamilySymbol(ZENLELIXWallSectionXRefrence(ZENLELIXWallFamilySymbolPointer(WallNumber))) = wall.WallType
            End If
        Catch ex As Exception
            AddWarning(ex.Message, wall.Id.IntegerValue, "update wall type")
        End Try

    End Sub

    ''' <summary>
    ''' matNo is 1-based. When it is out of range, both the id and matName are left as they were, so
    ''' the id stays InvalidElementId. When it is in range, matName is set even if the map has no
    ''' entry for it.
    ''' </summary>
    Private Function GetRevitMaterialIdFromMatNo(ByVal matNo As Integer, ByRef matName As String) As ElementId
        Dim resultId As ElementId = ElementId.InvalidElementId
        If matNo > 0 AndAlso matNo <= AutoDeskModel.NumberRevitMaterials Then
            matName = AutoDeskModel.RevitMaterials(matNo).MaterialName
            If Not String.IsNullOrEmpty(matName) AndAlso _
                    m_materialsMap.ContainsKey(matName) Then _
                resultId = m_materialsMap(matName).Id
        End If
        Return resultId
    End Function

    ''' <summary>
    ''' Writes ZENLELIXFloor.Length with a 0.001 tolerance. Returns False and adds a warning when the
    ''' write fails. The change is logged only when logIt is set.
    ''' </summary>
    Private Function UpdateFloorSpanDirection(ByRef floor As Floor, _
         ByVal ZENLELIXFloor As rvtFloors, _
         ByVal logIt As Boolean) As Boolean
        Dim changedAngle As [Boolean] = False
        ' This tolerance is tighter than the 0.01 used for the load and wall values.
        Dim smallNumber As Double = 0.001
        Dim bOK As Boolean = RevitDBUtils.SetDoubleParameter(floor, CType(-1001955, BuiltInParameter), ZENLELIXFloor.Length, _
            smallNumber, changedAngle)
        ' The change is logged only when logIt is set and the write actually changed the value.
        If logIt And changedAngle Then LogChange("Changed floor span direction", floor.Id, "")
        If Not bOK Then AddWarning("", floor.Id.IntegerValue, "Unable to update floor span")
        Return bOK
    End Function

End Module
