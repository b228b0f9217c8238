' Creates Revit structural elements from the records in AutoDeskModel: point, line and area loads,
' load cases, load combinations and framing members. Each public "AddNew..." routine first counts
' the records that need a new element and exits early when there are none. It then writes an XML
' main element, walks the records again, calls the matching "AddOne..." helper for each new record
' and logs every element that comes back valid. Whether a record is new depends on
' EXRFileVersionNumber: below 5 it is a record Id of -1, otherwise it is the record index missing
' from a set passed in by the caller. Progress is written into the sForm.lstActivity row at
' currentListIndex, which is passed ByRef and advanced only when something was created. The
' element-returning helpers catch their own exceptions, report them through AddWarning and return
' ElementId.InvalidElementId, so one bad record does not stop the rest.
Imports System.Math
Imports CydeRenGeom
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI

Partial Module modImport

#Region "Add New Loads"

    '********************************************************************************************************
    '********************************************************************************************************
    Public Sub AddNewPointLoads(ByRef currentListIndex As Integer, ByVal etabsPointLoadsInRevit As SortedSet(Of Integer))
        ' Counts the point load records that need new Revit loads, then creates them one by one
        ' while updating a created/total counter in the activity list. The record index j starts
        ' at 1, so AutoDeskModel.RevitPointLoads is read 1-based.
        Dim I As Integer
        Dim newPointLoadsToAdd As Boolean
        Dim j As Integer
        Dim NewPointLoads As Integer = 0
        Dim ed As ElementId

        'Count number of new point loads to create
        For j = 1 To AutoDeskModel.NumberRevitPointLoads
            ' For files below version 5 a record is new when its Id is -1; from version 5 on it is
            ' new when its index j is not in etabsPointLoadsInRevit. The creation loop repeats
            ' this test, so the two must stay in step or the shown total will not match the work
            ' done.
            If If(EXRFileVersionNumber < 5, _
                  AutoDeskModel.RevitPointLoads(j).Id = -1, _
                  Not etabsPointLoadsInRevit.Contains(j)) Then

                NewPointLoads = NewPointLoads + 1
            End If
        Next

        ' Returning before the XML element is written means a run with no new point loads leaves
        ' no "Add-New-PointLoad" entry.
        If NewPointLoads = 0 Then Exit Sub
        XMLMainElementAdd("Add-New-PointLoad", "17", 0, Nothing, Nothing)

        Dim createdPointLoads As Integer = 0

        For j = 1 To AutoDeskModel.NumberRevitPointLoads
            ' Cancelling keeps the loads made so far and does not advance currentListIndex.
            If GetFormCancelled() Then Exit Sub

            newPointLoadsToAdd = If(EXRFileVersionNumber < 5, _
                                    AutoDeskModel.RevitPointLoads(j).Id = -1, _
                                    Not etabsPointLoadsInRevit.Contains(j))
            If newPointLoadsToAdd Then
                ed = AddOneZENLELIXPointLoad(AutoDeskModel.RevitPointLoads(j))
                ' Only loads that were actually created are counted and logged; failed ones were
                ' already reported by the helper through AddWarning.
                If ed <> ElementId.InvalidElementId Then
                    createdPointLoads = createdPointLoads + 1
                    LogChange("Added Point Load", ed, "")
                    ' Trim removes the leading space that Str puts before non-negative numbers, so
                    ' the row reads, for example, "(25/40)".
                    sForm.lstActivity.Items(currentListIndex) = "  Total Point Loads Added...(" & Trim(Str(createdPointLoads)) & "/" & Trim(Str(NewPointLoads)) & ")"
                    sForm.lstActivity.Refresh()
                    ' Calling DoEvents on every 25th creation lets the form repaint and register a
                    ' cancel without paying that cost on every load.
                    If createdPointLoads Mod 25 = 0 Then Application.DoEvents()
                End If
            End If
        Next
        ' Moving to the next row only after a creation keeps the finished count on screen; when
        ' nothing was made, the next step reuses the same row.
        If createdPointLoads > 0 Then currentListIndex = currentListIndex + 1

    End Sub

    '********************************************************************************************************
    '********************************************************************************************************
    Private Function AddOneZENLELIXPointLoad(ByVal ZENLELIXPointLoad As rvtPointLoads) As ElementId

        Try
            ' Builds one Revit point load from a record; the location, force and moment each
            ' become an XYZ from the record's components. FindLoadCaseFromName can return Nothing,
            ' and in that case the load is still created but no case is assigned to it here.
            Dim revitLoadCase As LoadCase = FindLoadCaseFromName(ZENLELIXPointLoad.LoadCaseName)
            Dim pt As New XYZ(ZENLELIXPointLoad.X, ZENLELIXPointLoad.y, ZENLELIXPointLoad.z)
            Dim vLoad As New XYZ(ZENLELIXPointLoad.Fx, ZENLELIXPointLoad.Fy, ZENLELIXPointLoad.Fz)
            Dim vMoment As New XYZ(ZENLELIXPointLoad.mx, ZENLELIXPointLoad.my, ZENLELIXPointLoad.mz)

            Dim newPointLoad As PointLoad
            ' The False flag marks the load as not a reaction, and the two Nothing arguments pass
            ' no load type and no sketch plane.
            newPointLoad = pApplication.ActiveUIDocument.Document.Create.NewPointLoad(pt, vLoad, vMoment, False, Nothing, Nothing)
            If revitLoadCase IsNot Nothing Then
                newPointLoad.Parameter(CType(-1015000, BuiltInParameter)).Set(revitLoadCase.Id)
            End If

            'Save the ETABS GUID of the point load in the new point load
            Dim gParam As Parameter = newPointLoad.Parameter(CType(-1015083, BuiltInParameter))
            ' The GUID is stored only when the parameter exists and the record carries a non-empty
            ' value, so loads without one are still created.
            If gParam IsNot Nothing AndAlso Not String.IsNullOrEmpty(ZENLELIXPointLoad.GUIDS.ETABSGUID) Then gParam.Set(ZENLELIXPointLoad.GUIDS.ETABSGUID)

            Return newPointLoad.Id

        Catch ex As Exception
            ' Any failure, including one after the load was created, returns InvalidElementId, so
            ' the caller neither counts nor logs it.
            AddWarning(ex.Message, 0, "add point load")
            Return ElementId.InvalidElementId
        End Try

    End Function

    '********************************************************************************************************
    '********************************************************************************************************
    Public Sub AddOneZENLELIXLoadCase(ByVal ZENLELIXLoadCase As rvtLoadCases)

        ' Creates one Revit load case from a record whose Category holds a BuiltInCategory value;
        ' each call also creates a new load nature named after that category.
        Dim cats As Categories = pApplication.ActiveUIDocument.Document.Settings.Categories
        Try
            Dim bic As BuiltInCategory = ZENLELIXLoadCase.Category
            Dim cat As Category = cats(bic)
            'Make a new load nature for the new case
            Dim NewNature As LoadNature = pApplication.ActiveUIDocument.Document.Create.NewLoadNature(cat.Name)
            Dim retval As Boolean
            Dim NewCase As LoadCase = pApplication.ActiveUIDocument.Document.Create.NewLoadCase(ZENLELIXLoadCase.Name, NewNature, cat)
            ' The same category number is also written to the new case as an integer parameter.
            RevitDBUtils.SetIntegerParameter(NewCase, CType(-1015253, BuiltInParameter), ZENLELIXLoadCase.Category, retval)
            ' Recording the case in m_LoadCases under its name lets later lookups by name reach
            ' it; when creation throws, the catch skips this line and nothing is recorded.
            m_LoadCases(ZENLELIXLoadCase.Name) = NewCase
        Catch ex As Exception
            AddWarning(ex.Message, 0, "add load case '" & ZENLELIXLoadCase.Name & "'.")
        End Try

    End Sub

    '****************************************************************************************************************************
    '****************************************************************************************************************************
    Private Function AddOneZENLELIXLoadCombo(ByVal ZENLELIXLoadCombo As rvtLoadCombos, ByVal ComboNumber As Integer) As Boolean

        ' Builds one load combination from the named cases and factors in the record and creates a
        ' new load usage for it. The function returns True whether or not creation succeeded,
        ' because the catch only reports a warning.
        Try
            Dim loadCaseArray As New LoadCaseArray
            Dim loadCombinationArray As New LoadCombinationArray
            Dim LT As Integer
            Dim ST As Integer
            Dim nmb As Integer = 0
            loadCaseArray.Clear()
            Dim factors As Double()
            ' Case names and factors in the record are read 1-based, from 1 to NumberLoadCases.
            If ZENLELIXLoadCombo.NumberLoadCases > 0 Then
                ' factors has one slot for each listed case, and is trimmed below to the cases
                ' found. With no cases it still gets a single element at index 0 before the trim.
                ReDim factors(ZENLELIXLoadCombo.NumberLoadCases - 1)
            Else
                ReDim factors(0)
            End If

            Dim n As Integer = -1
            ' n counts only the cases that were found, so each factor stays beside its case in
            ' loadCaseArray. For example, with three cases and the second missing, loadCaseArray
            ' holds cases 1 and 3 and factors is {F1, F3}.
            For i As Integer = 1 To ZENLELIXLoadCombo.NumberLoadCases
                Dim newCase As LoadCase = FindLoadCaseFromName(ZENLELIXLoadCombo.LoadCases(i))
                If newCase IsNot Nothing Then
                    n += 1
                    loadCaseArray.Append(newCase)
                    factors(n) = ZENLELIXLoadCombo.Factors(i)
                End If
            Next
            ' After the loop n is the last filled index, so this cuts factors down to the cases
            ' found; with none found n stays -1 and factors becomes an empty array.
            ReDim Preserve factors(n)

            ' Str puts a leading space before a non-negative number, so combo 3 gets the usage
            ' name "ZENLELIX- 3". Every call creates a new usage named from ComboNumber.
            Dim newLoadUsage As LoadUsage = pApplication.ActiveUIDocument.Document.Create.NewLoadUsage("ZENLELIX-" & Str(ComboNumber))
            Dim loadUsageArray As New LoadUsageArray
            loadUsageArray.Clear()
            loadUsageArray.Append(newLoadUsage)
            ' ST and LT are passed with the Integer default of 0, and loadCombinationArray is
            ' empty, so the combination is built only from the cases collected above.
            Dim NewCombo As LoadCombination = pApplication.ActiveUIDocument.Document.Create.NewLoadCombination(ZENLELIXLoadCombo.Name, _
                                                                                                                 ST, _
                                                                                                                 LT, _
                                                                                                                 factors, _
                                                                                                                 loadCaseArray, _
                                                                                                                 loadCombinationArray, _
                                                                                                                 loadUsageArray)
        Catch ex As Exception
            AddWarning(ex.Message, 0, " add load combo '" & ZENLELIXLoadCombo.Name & "'.")
        End Try

        Return True

    End Function

    '****************************************************************************************************************************
    '****************************************************************************************************************************
    Public Sub AddNewLineLoads(ByRef currentListIndex As Integer, ByVal etabsLineLoadsInRevit As SortedSet(Of Integer))
        ' Follows the same count-then-create pattern as AddNewPointLoads, applied to
        ' AutoDeskModel.RevitLineLoads and etabsLineLoadsInRevit.
        Dim I As Integer
        Dim newLineLoad As Boolean
        Dim j As Integer
        Dim NewLineLoads As Integer = 0
        Dim ed As ElementId

        'Count number of new line loads to create
        For j = 1 To AutoDeskModel.NumberRevitLineLoads
            ' A record is new when its Id is -1 before version 5, and otherwise when index j is
            ' absent from etabsLineLoadsInRevit; the creation loop repeats this test.
            If If(EXRFileVersionNumber < 5, _
                  AutoDeskModel.RevitLineLoads(j).Id = -1, _
                  Not etabsLineLoadsInRevit.Contains(j)) Then

                NewLineLoads = NewLineLoads + 1
            End If
        Next

        If NewLineLoads = 0 Then Exit Sub
        XMLMainElementAdd("Add-New-LineLoad", "18", 0, Nothing, Nothing)

        Dim createdLineLoads As Integer = 0

        For j = 1 To AutoDeskModel.NumberRevitLineLoads
            If GetFormCancelled() Then Exit Sub

            newLineLoad = If(EXRFileVersionNumber < 5, _
                             AutoDeskModel.RevitLineLoads(j).Id = -1, _
                             Not etabsLineLoadsInRevit.Contains(j))
            If newLineLoad Then
                ed = AddOneZENLELIXLineLoad(AutoDeskModel.RevitLineLoads(j))
                If ed <> ElementId.InvalidElementId Then
                    createdLineLoads = createdLineLoads + 1
                    LogChange("Added Line Load", ed, "")
                    sForm.lstActivity.Items(currentListIndex) = "  Total Line Loads Added...(" & Trim(Str(createdLineLoads)) & "/" & Trim(Str(NewLineLoads)) & ")"
                    sForm.lstActivity.Refresh()
                    If createdLineLoads Mod 25 = 0 Then Application.DoEvents()
                End If
            End If
        Next
        ' The activity row advances only when at least one line load was made.
        If createdLineLoads > 0 Then currentListIndex = currentListIndex + 1

    End Sub

    '****************************************************************************************************************************
    '****************************************************************************************************************************
    Private Function AddOneZENLELIXLineLoad(ByVal ZENLELIXLineLoad As rvtLineLoads) As ElementId

        Try
            ' Builds a line load between two end points, with separate force and moment vectors at
            ' the i end and the j end, so a varying load keeps both end values.
            Dim revitLoadCase As LoadCase = FindLoadCaseFromName(ZENLELIXLineLoad.LoadCaseName)
            Dim pti As New XYZ(ZENLELIXLineLoad.xi, ZENLELIXLineLoad.yi, ZENLELIXLineLoad.zi)
            Dim vLoadi As New XYZ(ZENLELIXLineLoad.Fxi, ZENLELIXLineLoad.Fyi, ZENLELIXLineLoad.Fzi)
            Dim vMomenti As New XYZ(ZENLELIXLineLoad.Mxi, ZENLELIXLineLoad.Myi, ZENLELIXLineLoad.Mzi)

            Dim ptj As New XYZ(ZENLELIXLineLoad.xj, ZENLELIXLineLoad.yj, ZENLELIXLineLoad.zj)
            Dim vLoadj As New XYZ(ZENLELIXLineLoad.Fxj, ZENLELIXLineLoad.Fyj, ZENLELIXLineLoad.Fzj)
            Dim vMomentj As New XYZ(ZENLELIXLineLoad.Mxj, ZENLELIXLineLoad.Myj, ZENLELIXLineLoad.Mzj)

            Dim newLineLoad As LineLoad
            ' In API order, the three False flags are uniform, projected and reaction, and the two
            ' Nothing arguments pass no load type and no sketch plane.
            newLineLoad = pApplication.ActiveUIDocument.Document.Create.NewLineLoad(pti, vLoadi, vMomenti, ptj, vLoadj, vMomentj, False, False, False, Nothing, Nothing)
            If revitLoadCase IsNot Nothing Then
                newLineLoad.Parameter(CType(-1015000, BuiltInParameter)).Set(revitLoadCase.Id)
            End If

            'Save the ETABS GUID of the line load in the new line load
            Dim gParam As Parameter = newLineLoad.Parameter(CType(-1015083, BuiltInParameter))
            ' As with point loads, the GUID is written only when both the parameter and a
            ' non-empty value exist.
            If gParam IsNot Nothing AndAlso Not String.IsNullOrEmpty(ZENLELIXLineLoad.GUIDS.ETABSGUID) Then gParam.Set(ZENLELIXLineLoad.GUIDS.ETABSGUID)

            Return newLineLoad.Id

        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new line load")
            Return ElementId.InvalidElementId
        End Try

    End Function

    '****************************************************************************************************************************
    '****************************************************************************************************************************
    Public Sub AddNewAreaLoads(ByRef currentListIndex As Integer, _
                               ByVal etabsAreaLoadsInRevit As SortedSet(Of Integer), _
                               ByVal areaLoadsToReplaceIds As SortedDictionary(Of Integer, ElementId))
        ' Creates the new area loads; when a record's index is a key in areaLoadsToReplaceIds, the
        ' change log also notes the Id of the element it replaces. AutoDeskModel.RevitArcs is
        ' passed along so that curved edges can be rebuilt.
        Dim I As Integer
        Dim isNewAreaLoad As Boolean
        Dim j As Integer
        Dim NewAreaLoads As Integer = 0
        Dim ed As ElementId
        Dim retmsg As String

        'Count number of new area loads to create
        For j = 1 To AutoDeskModel.NumberRevitAreaLoads
            ' Before version 5 a record is new when its Id is -1; from version 5 on it is new when
            ' index j is missing from etabsAreaLoadsInRevit.
            If If(EXRFileVersionNumber < 5, _
                  AutoDeskModel.RevitAreaLoads(j).Id = -1, _
                  Not etabsAreaLoadsInRevit.Contains(j)) Then

                NewAreaLoads = NewAreaLoads + 1
            End If
        Next

        If NewAreaLoads = 0 Then Exit Sub
        XMLMainElementAdd("Add-New-AreaLoad", "19", 0, Nothing, Nothing)

        Dim createdAreaLoads As Integer = 0

        For j = 1 To AutoDeskModel.NumberRevitAreaLoads
            If GetFormCancelled() Then Exit Sub

            isNewAreaLoad = If(EXRFileVersionNumber < 5, _
                               AutoDeskModel.RevitAreaLoads(j).Id = -1, _
                               Not etabsAreaLoadsInRevit.Contains(j))

            ' Continue For skips records that already have a Revit load. Unlike point and line
            ' loads, the progress row below is refreshed for every new record, whether or not
            ' creation succeeded.
            If Not isNewAreaLoad Then Continue For

            ed = AddOneZENLELIXAreaLoad(AutoDeskModel.RevitAreaLoads(j), AutoDeskModel.RevitArcs)
            If ed <> ElementId.InvalidElementId Then
                createdAreaLoads = createdAreaLoads + 1
                retmsg = ""
                ' The replacement note is added only for records listed in areaLoadsToReplaceIds;
                ' it holds "to replace " followed by that element Id's text.
                If areaLoadsToReplaceIds.ContainsKey(j) Then
                    retmsg = "to replace " & areaLoadsToReplaceIds.Item(j).ToString()
                End If
                LogChange("Added Area Load", ed, retmsg)
            End If
            sForm.lstActivity.Items(currentListIndex) = "  Total Area Loads Added...(" & Trim(Str(createdAreaLoads)) & "/" & Trim(Str(NewAreaLoads)) & ")"
            sForm.lstActivity.Refresh()
            ' While createdAreaLoads is still 0 the Mod test is true, so DoEvents runs on each
            ' pass until the first load is created.
            If createdAreaLoads Mod 25 = 0 Then Application.DoEvents()
        Next
        If createdAreaLoads > 0 Then currentListIndex = currentListIndex + 1

    End Sub

    '****************************************************************************************************************************
    '****************************************************************************************************************************
    Friend Function AddOneZENLELIXAreaLoad(ByVal ZENLELIXAreaLoad As rvtAreaLoads, ByVal zenlelixArcs As rvtArcs()) As ElementId
        Dim ii As Integer
        Try
            ' A boundary with two points or fewer cannot enclose an area, so no load is attempted
            ' and the caller gets InvalidElementId with no warning.
            If ZENLELIXAreaLoad.NumberCurvePoints <= 2 Then Return ElementId.InvalidElementId

            Dim revitLoadCase As LoadCase = FindLoadCaseFromName(ZENLELIXAreaLoad.LoadCaseName)
            Dim newAreaLoad As AreaLoad = Nothing
            Dim vLoadZ As Double = ZENLELIXAreaLoad.LoadZ

            ' horizontal is true when the absolute value of RefPointZ(1) is within 0.01 of 1, so
            ' both 0.995 and -1.0 count.
            Dim horizontal As Boolean = (Abs(Abs(ZENLELIXAreaLoad.RefPointZ(1)) - 1) < 0.01)

            'kepp track if the Revit plane is flipped or not
            Dim notFlipped As Boolean = True

            ' A value within 0.01 of -1 marks a flipped plane, so the Z load is negated and
            ' notFlipped is cleared. For example, LoadZ = -2.0 with RefPointZ(1) = -1.0 gives
            ' vLoadZ = 2.0.
            If Abs(ZENLELIXAreaLoad.RefPointZ(1) + 1) <= 0.01 Then
                vLoadZ = -vLoadZ
                notFlipped = False
            End If

            Dim ptLoad As New XYZ(ZENLELIXAreaLoad.LoadX, ZENLELIXAreaLoad.LoadY, vLoadZ)

            Dim mPlanea As rvtPlaneArea = GetAreaLoadPlaneArea(ZENLELIXAreaLoad)
            Dim row, col As Integer
            ' CountAreaArcs reports how many arcs lie on the boundary; a count of zero sends the
            ' load down the straight polygon branch.
            Dim numberArcs As Integer = CountAreaArcs(mPlanea, zenlelixArcs, row, col)
            Dim elevation As Double

            'If there are any arcs in the Revit area load, get the line array to account for the arcs
            If numberArcs > 0 And horizontal Then

                ' Only horizontal boundaries with arcs go through CreateRevitFloorCurves; every
                ' other case, including sloped boundaries with arcs, uses the vertex-list branch
                ' below.
                Dim notFlippedLines As Boolean = True
                ' CreateRevitFloorCurves returns the curve loop and, through its ByRef arguments,
                ' an elevation and whether its own plane came out flipped.
                Dim newCurveArray As CurveArray = CreateRevitFloorCurves(ZENLELIXAreaLoad.NumberCurvePoints, mPlanea, _
                                                                         ZENLELIXAreaLoad.CurvePointX, ZENLELIXAreaLoad.CurvePointY, _
                                                                         ZENLELIXAreaLoad.CurvePointz, zenlelixArcs, False, _
                                                                         elevation, notFlippedLines)
                'Check flipped status of the area load plane versus the lines plane
                If horizontal AndAlso (notFlipped <> notFlippedLines) Then vLoadZ = -vLoadZ : ptLoad = New XYZ(ZENLELIXAreaLoad.LoadX, ZENLELIXAreaLoad.LoadY, vLoadZ)

                ' The line above negates the Z load again whenever the curve plane's flip state
                ' differs from notFlipped, so the sign follows the plane of the curves. For
                ' example, notFlipped False with notFlippedLines True turns 2.0 back into -2.0.
                Dim pointIndexes() As Integer = {0, 1, 2}
                Dim explicitAxisForXY() As Integer = {0, 0, 0}
                ' The same force vector is given at all three reference points chosen by
                ' pointIndexes, so the load has one value over the whole area.
                newAreaLoad = pApplication.ActiveUIDocument.Document.Create.NewAreaLoad(newCurveArray, _
                                                                                        pointIndexes, explicitAxisForXY, _
                                                                                        ptLoad, ptLoad, ptLoad, _
                                                                                        False, Nothing)

            Else
                ' Without arcs, or when the boundary is not horizontal, the record's 1-based curve
                ' points become a plain vertex list for the polygon overload of NewAreaLoad.
                Dim ptl As New List(Of XYZ)
                For i As Integer = 1 To ZENLELIXAreaLoad.NumberCurvePoints
                    ptl.Add(New XYZ(ZENLELIXAreaLoad.CurvePointX(i), ZENLELIXAreaLoad.CurvePointY(i), ZENLELIXAreaLoad.CurvePointz(i)))
                Next
                newAreaLoad = pApplication.ActiveUIDocument.Document.Create.NewAreaLoad(ptl, ptLoad, False, Nothing)
            End If

            Dim retval As Boolean
            ' This integer parameter is set to 0 on every new area load before the load case is
            ' assigned.
            RevitDBUtils.SetIntegerParameter(newAreaLoad, CType(-1015001, BuiltInParameter), 0, retval)
            If revitLoadCase IsNot Nothing Then
                ' Unlike point and line loads, the load case here is written through
                ' RevitDBUtils.SetIdParameter instead of Parameter.Set.
                RevitDBUtils.SetIdParameter(newAreaLoad, CType(-1015000, BuiltInParameter), revitLoadCase.Id, retval)
            End If

            'Save the ETABS GUID of the area load in the new area load
            Dim gParam As Parameter = newAreaLoad.Parameter(CType(-1015083, BuiltInParameter))
            If gParam IsNot Nothing AndAlso Not String.IsNullOrEmpty(ZENLELIXAreaLoad.GUIDS.ETABSGUID) Then gParam.Set(ZENLELIXAreaLoad.GUIDS.ETABSGUID)

            Return newAreaLoad.Id

        Catch ex As Exception
            ' If either creation call throws, the exception is reported here and InvalidElementId
            ' is returned before any parameter is touched.
            AddWarning(ex.Message, 0, "add new area load")
            Return ElementId.InvalidElementId
        End Try

    End Function

    '****************************************************************************************************************************
    '****************************************************************************************************************************
    Private Function GetAreaLoadPlaneArea(ByVal ZENLELIXAreaLoad As rvtAreaLoads) As rvtPlaneArea

        ' Copies the area load's boundary into a rvtPlaneArea for CountAreaArcs and
        ' CreateRevitFloorCurves. Cloning the coordinate arrays keeps later changes to the plane
        ' out of the record's own arrays.
        Dim mPlane As New rvtPlaneArea
        mPlane.NumberPoints = ZENLELIXAreaLoad.NumberCurvePoints
        mPlane.Ptx = ZENLELIXAreaLoad.CurvePointX.Clone()
        mPlane.Pty = ZENLELIXAreaLoad.CurvePointY.Clone()
        mPlane.Ptz = ZENLELIXAreaLoad.CurvePointz.Clone()
        ' arcNo is sized NumberPoints + 1 so that it can be read 1-based, like the point arrays.
        ReDim mPlane.arcNo(mPlane.NumberPoints)
        For n As Integer = 1 To mPlane.NumberPoints
            ' Each point's arc number comes from ForceX and is converted with CInt, which rounds
            ' to the nearest integer and sends halves to the even value.
            mPlane.arcNo(n) = CInt(ZENLELIXAreaLoad.ForceX(n))
        Next

        Return mPlane

    End Function

    '****************************************************************************************************************************
    '****************************************************************************************************************************
    Private Function AddNewLines(ByRef currentListIndex As Integer, _
                                 ByVal etabsFramesInRevit As SortedSet(Of Integer), _
                                 ByVal framesToReplaceIds As SortedDictionary(Of Integer, ElementId)) As SortedDictionary(Of Integer, ElementId)
        ' Creates new framing for each line record that needs it and returns a dictionary from
        ' record index to the new element Id. Beams and braces whose creation failed are stored
        ' with InvalidElementId.
        Dim I As Integer
        Dim newLine As Boolean
        Dim j As Integer
        Dim NewLines As Integer = 0
        Dim newRevitLines As SortedDictionary(Of Integer, ElementId)
        Dim newColumns As SortedDictionary(Of XYZ, SortedDictionary(Of Double, Integer))

        ' Resetting these shared flags before the loop keeps earlier runs from carrying over into
        ' this one.
        StructuralColumnWarning = False
        StructuralBeamWarning = False
        StructuralBraceWarning = False

        'Count number of new lines/columns to create
        For j = 1 To AutoDeskModel.NumberRevitLines
            ' Before version 5 a record is new when its Id is -1; otherwise it is new when index j
            ' is absent from etabsFramesInRevit.
            If If(EXRFileVersionNumber < 5, _
                  AutoDeskModel.RevitLines(j).Id = -1, _
                  Not etabsFramesInRevit.Contains(j)) Then

                NewLines = NewLines + 1
            End If
        Next
        newRevitLines = New SortedDictionary(Of Integer, ElementId)()
        ' An empty dictionary is returned instead of Nothing, so callers can iterate the result
        ' without a null check.
        If NewLines = 0 Then Return newRevitLines
        XMLMainElementAdd("Add-New-Frame", "13", 0, Nothing, Nothing)

        newColumns = New SortedDictionary(Of XYZ, SortedDictionary(Of Double, Integer))(New DBXYZCompare(0.01))

        Dim createdLines As Integer = 0

        For j = 1 To AutoDeskModel.NumberRevitLines
            ' On cancel, the frames made so far are returned.
            If GetFormCancelled() Then Return newRevitLines
            ' The Try sits inside the loop, so a failing record is reported and the next one is
            ' still processed.
            Try
                newLine = If(EXRFileVersionNumber < 5, _
                             AutoDeskModel.RevitLines(j).Id = -1, _
                             Not etabsFramesInRevit.Contains(j))
                If newLine Then
                    Dim frameLineType As Integer = AutoDeskModel.RevitLines(j).LineType
                    If frameLineType = LineType.Column Then
                        Dim iPt As XYZ = AutoDeskModel.RevitLines(j).NodePoint1
                        Dim colBaseOffset As Double = 0
                        Dim colTopOffset As Double = 0
                        ' GetPhysicalColumn returns the indices of the line records that make up
                        ' one physical column, along with base and top offsets. The whole list
                        ' becomes a single Revit element stored under index j.
                        Dim ilines As List(Of Integer) = AutoDeskModel.GetPhysicalColumn(j, colBaseOffset, colTopOffset)
                        If ilines IsNot Nothing Then
                            newRevitLines(j) = AddOneZENLELIXFrameObject(ilines, colBaseOffset, colTopOffset)
                            ' The counter rises by the number of records in the column, not by
                            ' one; a column built from three segments adds 3 even if creation
                            ' returned InvalidElementId.
                            createdLines += ilines.Count
                            Dim retmsg As String = ""
                            If framesToReplaceIds.ContainsKey(j) Then
                                retmsg = "to replace " & framesToReplaceIds(j).ToString()
                            End If
                            ' Only valid Ids are logged, but InvalidElementId is still kept in
                            ' newRevitLines(j).
                            If newRevitLines(j) <> ElementId.InvalidElementId Then LogChange("Added Column", newRevitLines(j), retmsg)
                        End If
                    ElseIf frameLineType = LineType.Beam Or frameLineType = LineType.Brace Then
                        ' Beams and braces are passed as a one-item list with zero offsets.
                        Dim tempList As New List(Of Integer)
                        tempList.Add(j)
                        newRevitLines(j) = AddOneZENLELIXFrameObject(tempList, 0, 0)
                        Dim retmsg As String = ""
                        If framesToReplaceIds.ContainsKey(j) Then
                            retmsg = "to replace " & framesToReplaceIds(j).ToString()
                        End If
                        If newRevitLines(j) <> ElementId.InvalidElementId Then LogChange(If(frameLineType = LineType.Beam, "Added Beam", "Added Brace"), newRevitLines(j), retmsg)
                        ' Beams and braces add 1 whatever AddOneZENLELIXFrameObject returned.
                        createdLines = createdLines + 1
                    End If
                    ' Line types other than column, beam and brace create nothing but still
                    ' refresh the progress row.
                    sForm.lstActivity.Items(currentListIndex) = "  Total Frames Added...(" & Trim(Str(createdLines)) & "/" & Trim(Str(NewLines)) & ")"
                    sForm.lstActivity.Refresh()
                    If createdLines Mod 25 = 0 Then Application.DoEvents()
                End If
            Catch ex As Exception
                AddWarning(ex.Message, 0, "add new structural framing")
            End Try
        Next
        Return newRevitLines

    End Function

    '****************************************************************************************************************************
    '****************************************************************************************************************************
    Private Sub AddNewColumnsForETABSMeshedColumns(ByRef currentListIndex As Integer, _
                                                    ByRef totalNewMembers As Integer)

        ' When ColumnDeleteAndCreatedETABMeshedOnes is set, creates a separate Revit column for
        ' each meshed segment of every column line. Each success adds to totalNewMembers, which is
        ' ByRef, so the caller's count grows.
        Dim i As Integer
        Dim arr As Integer()
        Dim j As Integer
        Dim processedLines As Boolean()
        Dim createdLines As Integer
        Dim ed As ElementId

        If Not ColumnDeleteAndCreatedETABMeshedOnes Then Exit Sub
        StructuralColumnWarning = False
        ' processedLines is sized NumberRevitLines + 1 so it can be indexed 1-based; a segment
        ' marked here is skipped when the outer loop reaches it.
        ReDim processedLines(AutoDeskModel.NumberRevitLines)

        XMLMainElementAdd("Add-New-Frame", "13", 0, Nothing, Nothing)
        ' createdLines starts at totalNewMembers and the two grow together, so the two numbers in
        ' the progress row stay equal.
        createdLines = totalNewMembers

        For i = 1 To AutoDeskModel.NumberRevitLines
            If GetFormCancelled() Then Exit Sub

            Try
                If AutoDeskModel.RevitLines(i).LineType = LineType.Column Then

                    If Not processedLines(i) Then
                        ' A one-item array gives arr.Count = 1 when there is no Revit GUID, so the
                        ' test below creates nothing for that line.
                        ReDim arr(0)
                        If Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(i).GUIDS.RevitGUID) Then
                            arr = FindMeshedLines(AutoDeskModel.RevitLines(i).GUIDS.RevitGUID)
                        End If
                        If arr.Count > 2 Then
                            For j = 1 To arr.Count - 1
                                processedLines(arr(j)) = True
                                Dim theList As New List(Of Integer)
                                theList.Add(arr(j))
                                ' Each segment gets its own element with zero offsets, unlike
                                ' AddNewLines, which merges a physical column into one element.
                                ed = AddOneZENLELIXFrameObject(theList, 0, 0)
                                If ed <> ElementId.InvalidElementId Then
                                    createdLines = createdLines + 1
                                    totalNewMembers = totalNewMembers + 1
                                    LogChange("Added Column", ed, "")
                                End If
                            Next
                        End If

                        ' The line itself is marked as processed even when no meshed segments were
                        ' found.
                        processedLines(i) = True
                        sForm.lstActivity.Items(currentListIndex) = "  Total Frames Added...(" & Trim(Str(createdLines)) & "/" & Trim(Str(totalNewMembers)) & ")"
                        sForm.lstActivity.Refresh()
                        If createdLines Mod 25 = 0 Then Application.DoEvents()
                    End If

                End If
            Catch ex As Exception
                ' A failure on one line is reported and the loop moves on to the next.
                AddWarning(ex.Message, 0, " add new columns to replace meshed coluns")
            End Try
        Next
    End Sub


#End Region

End Module
