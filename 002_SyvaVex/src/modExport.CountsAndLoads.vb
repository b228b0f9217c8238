' Sizes the module-wide entity arrays, counts the Revit elements of each kind an export will
' handle, and copies load cases, point loads and line loads into those arrays one element at a
' time. FindNumberOfEntities walks an element-id collection and returns per-kind totals through
' ByRef parameters. CountStructuralMemberExportLines turns each column, beam or brace into the
' number of straight segments it will produce. The ImportOne functions write into arrays that
' InitializeForMaxNumberOfEntities allocates, each at the slot given by its running counter
' starting from 1, and each adds an XML element and reports progress on sForm.lstActivity.
Option Strict Off
Option Explicit On

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Collections.Generic
Imports System.Xml
Imports System.Math

Partial Module modExport

#Region "Vars"
    ''' <summary>
    ''' Running count of load cases copied so far. It is also the index of the last filled slot in
    ''' RevitProjectLoadCases, because it is incremented before each write.
    ''' </summary>
    Public NumberRevitProjectLoadCases As Integer
    ''' <summary>
    ''' After InitializeForMaxNumberOfEntities this holds indices 0 to MaxRevitLevels, because
    ''' ReDim(n) gives n+1 slots; records are kept in slots 1 and up.
    ''' </summary>
    Public RevitProjectLevels() As rvtLevels
    ''' <summary>
    ''' Upper bound used to size RevitProjectLevels; zero or a negative value still produces a
    ''' two-slot array.
    ''' </summary>
    Public MaxRevitLevels As Integer
#End Region

    ''' <summary>
    ''' Reallocates every per-kind array from its Max count and blanks both GUID strings in slots 1
    ''' to Max. ReDim without Preserve discards whatever the arrays held before. A Max of zero or
    ''' less gives ReDim(1), that is indices 0 and 1, so slot 1 can still be indexed. For example,
    ''' MaxRevitWalls = 3 gives indices 0 to 3, with slots 1 to 3 cleared.
    ''' </summary>
    Friend Sub InitializeForMaxNumberOfEntities()
        If MaxRevitLevels > 0 Then
            ReDim RevitProjectLevels(MaxRevitLevels)
            For i = 1 To MaxRevitLevels
                RevitProjectLevels(i).GUIDS.ETABSGUID = ""
                RevitProjectLevels(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectLevels(1)
        End If

        If MaxRevitLines > 0 Then
            ReDim RevitProjectLines(MaxRevitLines)
            For i = 1 To MaxRevitLines
                RevitProjectLines(i).GUIDS.ETABSGUID = ""
                RevitProjectLines(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectLines(1)
        End If

        If MaxRevitWalls > 0 Then
            ReDim RevitProjectWalls(MaxRevitWalls)
            For i = 1 To MaxRevitWalls
                RevitProjectWalls(i).GUIDS.ETABSGUID = ""
                RevitProjectWalls(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectWalls(1)
        End If

        If MaxRevitGrids > 0 Then
            ReDim RevitProjectGrids(MaxRevitGrids)
            For i = 1 To MaxRevitGrids
                RevitProjectGrids(i).GUIDS.ETABSGUID = ""
                RevitProjectGrids(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectGrids(1)
        End If

        If MaxRevitFloors > 0 Then
            ReDim RevitProjectFloors(MaxRevitFloors)
            For i = 1 To MaxRevitFloors
                RevitProjectFloors(i).GUIDS.ETABSGUID = ""
                RevitProjectFloors(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectFloors(1)
        End If

        If MaxRevitFootings > 0 Then
            ReDim RevitProjectFootings(MaxRevitFootings)
            For i = 1 To MaxRevitFootings
                RevitProjectFootings(i).GUIDS.ETABSGUID = ""
                RevitProjectFootings(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectFootings(1)
        End If

        ' Arc records are only reallocated; their fields are not blanked the way the other kinds
        ' are.
        If MaxRevitArcs > 0 Then
            ReDim RevitProjectArcs(MaxRevitArcs)
        Else
            ReDim RevitProjectArcs(1)
        End If

        If MaxRevitLoadCases > 0 Then
            ReDim RevitProjectLoadCases(MaxRevitLoadCases)
            For i = 1 To MaxRevitLoadCases
                RevitProjectLoadCases(i).GUIDS.ETABSGUID = ""
                RevitProjectLoadCases(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectLoadCases(1)
        End If

        If MaxRevitPointLoads > 0 Then
            ReDim RevitProjectPointLoads(MaxRevitPointLoads)
            For i = 1 To MaxRevitPointLoads
                RevitProjectPointLoads(i).GUIDS.ETABSGUID = ""
                RevitProjectPointLoads(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectPointLoads(1)
        End If

        If MaxRevitLineLoads > 0 Then
            ReDim RevitProjectLineLoads(MaxRevitLineLoads)
            For i = 1 To MaxRevitLineLoads
                RevitProjectLineLoads(i).GUIDS.ETABSGUID = ""
                RevitProjectLineLoads(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectLineLoads(1)
        End If

        If MaxRevitAreaLoads > 0 Then
            ReDim RevitProjectAreaLoads(MaxRevitAreaLoads)
            For i = 1 To MaxRevitAreaLoads
                RevitProjectAreaLoads(i).GUIDS.ETABSGUID = ""
                RevitProjectAreaLoads(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectAreaLoads(1)
        End If

        If MaxRevitLoadCombos > 0 Then
            ReDim RevitProjectLoadCombos(MaxRevitLoadCombos)
            For i = 1 To MaxRevitLoadCombos
                RevitProjectLoadCombos(i).GUIDS.ETABSGUID = ""
                RevitProjectLoadCombos(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectLoadCombos(1)
        End If

        If MaxRevitMaterials > 0 Then
            ReDim RevitProjectMaterials(MaxRevitMaterials)
            For i = 1 To MaxRevitMaterials
                RevitProjectMaterials(i).GUIDS.ETABSGUID = ""
                RevitProjectMaterials(i).GUIDS.RevitGUID = ""
            Next i
        Else
            ReDim RevitProjectMaterials(1)
        End If
    End Sub

    ''' <summary>
    ''' Counts the elements of each kind in the collection, and zeroes every ByRef total first so
    ''' totals never carry over between calls. Walls, floors and structural family instances count
    ''' only when they have an analytical model. Columns, beams and braces also add their segment
    ''' counts to NoLines, so NoLines is a segment total, not a member total. Family instances of
    ''' other structural types are ignored.
    ''' </summary>
    Friend Sub FindNumberOfEntities(ByVal elements As ICollection(Of ElementId), ByRef NoLevels As Integer, ByRef NoGrids As Integer, ByRef NoWalls As Integer, _
                          ByRef NoFloors As Integer, ByRef NoOpenings As Integer, ByRef NoLines As Integer, _
                          ByRef NoColumns As Integer, ByRef NoBeams As Integer, ByRef NoBraces As Integer, ByRef NoFootings As Integer, ByRef NoLoadCases As Integer, ByRef NoLoadCombos As Integer, ByRef NoPointLoads As Integer, ByRef NoLineLoads As Integer, ByRef NoAreaLoads As Integer, ByRef NoMaterials As Integer)
        Dim j As Integer

        NoLevels = 0
        NoWalls = 0
        NoGrids = 0
        NoFloors = 0
        NoOpenings = 0
        NoLines = 0
        NoColumns = 0
        NoBeams = 0
        NoBraces = 0
        NoFootings = 0
        NoLoadCases = 0
        NoLoadCombos = 0
        NoPointLoads = 0
        NoLineLoads = 0
        NoAreaLoads = 0
        NoMaterials = 0

        NoFootings = 0

        ' Ids in the collection are resolved against the active document, so they must belong to
        ' it.
        Dim Doc As Autodesk.Revit.DB.Document = pApplication.ActiveUIDocument.Document

        Try
            For Each currid As ElementId In elements
                Dim elem As Element = Doc.GetElement(currid)

                ' j counts every element, classified or not. The progress text is rewritten only
                ' at the first element and at every 25th (1, 25, 50, ...) to limit UI refreshes,
                ' and it is skipped when sForm is Nothing.
                j = j + 1
                If (j = 1) Or (j Mod 25 = 0) Then
                    If Not (sForm Is Nothing) Then
                        sForm.lstActivity.Items.Item(1) = "Counting entities..." & Trim(Str(j))
                        sForm.lstActivity.Refresh()
                    End If
                End If

                ' The ElseIf chain puts each element into at most one total, testing the types in
                ' this order.
                If TypeOf elem Is Level Then
                    NoLevels = NoLevels + 1
                ElseIf TypeOf elem Is Wall Then
                    Dim wallElem As Wall = elem
                    Dim buildingType As AnalyticalModel = wallElem.GetAnalyticalModel()
                    If Not buildingType Is Nothing Then
                        NoWalls = NoWalls + 1
                    End If
                ElseIf TypeOf elem Is Grid Then
                    NoGrids = NoGrids + 1
                ElseIf TypeOf elem Is Floor Then
                    Dim floorElem As Floor = elem
                    Dim buildingType As AnalyticalModel = floorElem.GetAnalyticalModel()
                    If Not buildingType Is Nothing Then
                        NoFloors = NoFloors + 1
                    End If
                ElseIf TypeOf elem Is Opening Then
                    NoOpenings = NoOpenings + 1
                ElseIf TypeOf elem Is FamilyInstance Then
                    Dim fi As FamilyInstance = elem
                    Dim buildingType As AnalyticalModel = fi.GetAnalyticalModel()
                    ' A structural family instance without an analytical model is skipped
                    ' entirely, footings included.
                    If buildingType Is Nothing Then Continue For
                    Dim tp As StructuralType = fi.StructuralType
                    If tp = StructuralType.Column Then
                        NoColumns = NoColumns + 1
                        ' NoLines grows by the number of segments, e.g. a curved beam that
                        ' tessellates into 9 points adds 8.
                        NoLines = NoLines + CountStructuralMemberExportLines(buildingType)
                    ElseIf tp = StructuralType.Beam Then
                        NoBeams = NoBeams + 1
                        NoLines = NoLines + CountStructuralMemberExportLines(buildingType)
                    ElseIf tp = StructuralType.Brace Then
                        NoBraces = NoBraces + 1
                        NoLines = NoLines + CountStructuralMemberExportLines(buildingType)
                    ElseIf tp = StructuralType.Footing Then
                        NoFootings = NoFootings + 1
                    End If
                ElseIf TypeOf elem Is LoadCase Then
                    NoLoadCases = NoLoadCases + 1
                ElseIf TypeOf elem Is LoadCombination Then
                    NoLoadCombos = NoLoadCombos + 1
                ElseIf TypeOf elem Is PointLoad Then
                    NoPointLoads = NoPointLoads + 1
                ElseIf TypeOf elem Is LineLoad Then
                    NoLineLoads = NoLineLoads + 1
                ElseIf TypeOf elem Is AreaLoad Then
                    NoAreaLoads = NoAreaLoads + 1
                ElseIf TypeOf elem Is Material Then
                    NoMaterials = NoMaterials + 1
                    Dim mat As Material = elem
                End If
            Next
        Catch ex As Exception
            ' Any exception shows its message and ends the count. Totals gathered up to the
            ' failing element stay in the ByRef parameters, and the remaining elements are never
            ' counted.
            MsgBox(ex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Returns how many straight segments a member's analytical curve becomes. The result is 0 with
    ''' no active curves and 1 for a single straight line. Otherwise it is the sum, over the curves
    ''' used, of tessellated points minus one. When the offset curves are a single Arc, that arc is
    ''' tessellated instead of the active curves.
    ''' </summary>
    Private Function CountStructuralMemberExportLines(ByVal model As AnalyticalModel) As Integer

        Dim curves As IList(Of Curve) = model.GetCurves(AnalyticalCurveType.ActiveCurves)
        Dim offset As IList(Of Curve) = model.GetCurves(AnalyticalCurveType.OffsetCurves)

        ' isArc needs exactly one offset curve, and that curve must be an Arc; several offset
        ' curves never count as an arc.
        Dim isArc As Boolean = offset IsNot Nothing AndAlso offset.Count() = 1 AndAlso TypeOf offset.ElementAt(0) Is Arc
        Dim x As Boolean = curves Is Nothing OrElse curves.Count = 0

        If x Then
            Return 0
        End If

        Dim numlines As Integer = 0

        ' Several active curves are each tessellated and summed. For example, three straight
        ' pieces of 2 points each give 1 + 1 + 1 = 3 segments.
        If curves.Count > 1 And Not isArc Then

            For Each crv As Curve In curves
                Dim points As List(Of XYZ) = New List(Of XYZ)(crv.Tessellate())
                numlines = numlines + (points.Count() - 1)
            Next

        ElseIf TypeOf curves(0) Is Line And Not isArc Then
            ' A lone straight line always gives one segment, without tessellating.
            numlines = 1
        Else
            ' This branch is also reached when isArc is set and there are several active curves;
            ' then only the offset arc is counted.
            If isArc Then
                Dim points As List(Of XYZ) = New List(Of XYZ)(offset.ElementAt(0).Tessellate())
                numlines = numlines + (points.Count() - 1)
            Else
                Dim points As List(Of XYZ) = New List(Of XYZ)(curves.ElementAt(0).Tessellate())
                numlines = numlines + (points.Count() - 1)
            End If
        End If

        Return numlines

    End Function

    ''' <summary>
    ''' Copies one load case's unique id, integer id, name and category id into the next
    ''' RevitProjectLoadCases slot and returns True. Nothing returns False before any XML is added
    ''' or the counter moves. The ETABS GUID of a load case is not filled here.
    ''' </summary>
    Private Function ImportOneLoadCase(ByRef LoadCase As LoadCase) As Boolean

        If LoadCase Is Nothing Then Return False

        ' The XML element is added and the counter advanced before the copy, so the arrays must
        ' be sized for every attempt. A case that fails inside Try gives its slot back.
        XMLMainElementAdd("LoadCase", "9", 0, Nothing, Nothing)
        NumberRevitProjectLoadCases = NumberRevitProjectLoadCases + 1

        Try
            ' The category parameter may be absent; then .Category keeps whatever value the slot
            ' already had.
            Dim par As Parameter = LoadCase.Parameter(BuiltInParameter.ELEM_CATEGORY_PARAM)

            ' An index past the array bound throws inside this Try, so it is rolled back like any
            ' other failure.
            With RevitProjectLoadCases(NumberRevitProjectLoadCases)
                .GUIDS.RevitGUID = LoadCase.UniqueId
                .ID = LoadCase.Id.IntegerValue
                .Name = LoadCase.Name
                If Not par Is Nothing Then
                    Dim ID As ElementId = par.AsElementId
                    .Category = ID.IntegerValue
                End If
            End With

        Catch ex As Exception
            AddWarning(ex.Message, LoadCase.Id.IntegerValue, "update load case")
            ' Rolling the counter back lets the next load case reuse this slot.
            NumberRevitProjectLoadCases -= 1
            Return False
        End Try

        ' Item 8 is rewritten after every successful case as processed/maximum, e.g. "(3/10)". Str
        ' puts a leading space before positive numbers, which Trim removes.
        sForm.lstActivity.Items(8) = "  Total Loads Cases Processed...(" & Trim(Str(NumberRevitProjectLoadCases)) & "/" & Trim(Str(MaxRevitLoadCases)) & ")"
        sForm.lstActivity.Refresh()

        Return True

    End Function

    ''' <summary>
    ''' Copies a point load's ids, load case name, application point, force vector and moment vector
    ''' into the next RevitProjectPointLoads slot. Its handling of Nothing, failure rollback and the
    ''' XML element match ImportOneLoadCase.
    ''' </summary>
    Private Function ImportOnePointLoad(ByRef pointLoad As PointLoad) As Boolean

        If pointLoad Is Nothing Then Return False

        XMLMainElementAdd("PointLoad", "11", 0, Nothing, Nothing)
        NumberRevitProjectPointLoads = NumberRevitProjectPointLoads + 1

        Try
            With RevitProjectPointLoads(NumberRevitProjectPointLoads)
                .GUIDS.RevitGUID = pointLoad.UniqueId
                .ID = pointLoad.Id.IntegerValue
                ' The slot's ETABS GUID field is passed to RevitDBUtils.RetrieveLoadETABSGUID.
                ' Anything that call throws lands in the Catch, like the other reads.
                RevitDBUtils.RetrieveLoadETABSGUID(pointLoad, .GUIDS.ETABSGUID)

                .LoadCaseName = pointLoad.LoadCaseName
                .X = pointLoad.Point.X
                .y = pointLoad.Point.Y
                .z = pointLoad.Point.Z
                .Fx = pointLoad.Force.X
                .Fy = pointLoad.Force.Y
                .Fz = pointLoad.Force.Z
                .mx = pointLoad.Moment.X
                .my = pointLoad.Moment.Y
                .mz = pointLoad.Moment.Z
            End With
        Catch ex As Exception
            AddWarning(ex.Message, pointLoad.Id.IntegerValue, "export point load")
            NumberRevitProjectPointLoads -= 1
            Return False
        End Try

        ' Progress is shown at the first load, at every fifth and at the last expected one. With
        ' MaxRevitPointLoads = 12 the text changes at 1, 5, 10 and 12.
        If NumberRevitProjectPointLoads = 1 Or NumberRevitProjectPointLoads Mod 5 = 0 Or NumberRevitProjectPointLoads = MaxRevitPointLoads Then
            sForm.lstActivity.Items(9) = "  Total Point Loads Processed...(" & Trim(Str(NumberRevitProjectPointLoads)) & "/" & Trim(Str(MaxRevitPointLoads)) & ")"
            sForm.lstActivity.Refresh()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Copies a line load's ids, load case name, two end points, and force and moment vectors at
    ''' each end into the next RevitProjectLineLoads slot. The return value and rollback work the
    ''' same way as for point loads.
    ''' </summary>
    Private Function ImportOneLineLoad(ByRef lineLoad As LineLoad) As Boolean

        If lineLoad Is Nothing Then Return False

        Dim isProjected As Boolean = False

        XMLMainElementAdd("LineLoad", "12", 0, Nothing, Nothing)
        NumberRevitProjectLineLoads = NumberRevitProjectLineLoads + 1

        Try
            With RevitProjectLineLoads(NumberRevitProjectLineLoads)
                .GUIDS.RevitGUID = lineLoad.UniqueId
                .ID = lineLoad.Id.IntegerValue
                RevitDBUtils.RetrieveLoadETABSGUID(lineLoad, .GUIDS.ETABSGUID)

                .LoadCaseName = lineLoad.LoadCaseName

                ' Fields ending in i come from StartPoint and fields ending in j come from
                ' EndPoint.
                .xi = lineLoad.StartPoint.X
                .yi = lineLoad.StartPoint.Y
                .zi = lineLoad.StartPoint.Z
                .xj = lineLoad.EndPoint.X
                .yj = lineLoad.EndPoint.Y
                .zj = lineLoad.EndPoint.Z

                ' Force1 and Moment1 are stored as the start-end (i) values, and Force2 and
                ' Moment2 as the end (j) values.
                .Fxi = lineLoad.Force1.X
                .Fyi = lineLoad.Force1.Y
                .Fzi = lineLoad.Force1.Z
                .Mxi = lineLoad.Moment1.X
                .Myi = lineLoad.Moment1.Y
                .Mzi = lineLoad.Moment1.Z

                .Fxj = lineLoad.Force2.X
                .Fyj = lineLoad.Force2.Y
                .Fzj = lineLoad.Force2.Z
                .Mxj = lineLoad.Moment2.X
                .Myj = lineLoad.Moment2.Y
                .Mzj = lineLoad.Moment2.Z
            End With
        Catch ex As Exception
            AddWarning(ex.Message, lineLoad.Id.IntegerValue, "export line load")
            ' Only the counter is rolled back, so the next line load overwrites this partly filled
            ' slot.
            NumberRevitProjectLineLoads -= 1
            Return False
        End Try

        ' Item 10 uses the same cadence as point loads: the first load, every fifth, and the one
        ' that reaches MaxRevitLineLoads.
        If NumberRevitProjectLineLoads = 1 Or NumberRevitProjectLineLoads Mod 5 = 0 Or NumberRevitProjectLineLoads = MaxRevitLineLoads Then
            sForm.lstActivity.Items(10) = "  Total Line Loads Processed...(" & Trim(Str(NumberRevitProjectLineLoads)) & "/" & Trim(Str(MaxRevitLineLoads)) & ")"
            sForm.lstActivity.Refresh()
        End If

        Return True

    End Function
End Module
