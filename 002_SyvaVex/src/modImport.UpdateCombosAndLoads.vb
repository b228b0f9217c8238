' Pushes values from the imported model in modVer3.AutoDeskModel back onto the load combinations
' and the point, line and area loads already in the active Revit document. Each
' UpdateXxxToRevitApplication method collects elements of one class, matches each to an imported
' record, updates it, and returns the sorted set of record indices it handled. All of them share
' the ByRef counter tot, which drives the sForm progress list and periodic DoEvents calls, and
' they return Nothing once GetFormCancelled reports a cancel. Loads found to need deleting or
' recreating are only added to caller-owned collections and are never deleted here.
Option Strict Off
Option Explicit On
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Partial Module modImport

    ''' <summary>
    ''' Matches combinations to records by name alone, through rvtLoadComboNamesToIndices; a
    ''' combination whose name is absent is skipped and does not count toward cnt. When update is
    ''' False the per-item Processing line is not written.
    ''' </summary>
    Friend Function UpdateLoadCombosToRevitApplication(ByRef tot As Integer, ByVal update As Boolean) As SortedSet(Of Integer)
        Dim aUpdateLoadComboIndices As New SortedSet(Of Integer)

        Dim ICollection As ICollection(Of ElementId)
        ' Passing False reads every LoadCombination in the document whatever is selected, unlike
        ' the load methods, which honour DoRevitSelectedItemsOnly.
        ICollection = RevitDBUtils.GetElementsOfClass(GetType(LoadCombination), False)  'load combos never selected

        Dim RevitDoc As Document
        RevitDoc = pApplication.ActiveUIDocument.Document

        XMLMainElementAdd("Update-Load-Combo", "12", 0, Nothing, Nothing)
        Dim cnt As Integer = 0

        Dim anElem As Element
        Dim id As ElementId
        Dim aLC As LoadCombination
        Dim indx As Integer
        For Each id In ICollection
            ' A cancel returns Nothing rather than the partial set, so callers must test for
            ' Nothing before using the result.
            If GetFormCancelled() Then Return Nothing
            anElem = RevitDoc.GetElement(id)
            aLC = TryCast(anElem, LoadCombination)
            If aLC Is Nothing Then Continue For
            ' An exception on one element becomes a warning tagged with its element id, and the
            ' loop carries on with the next element.
            Try
                tot += 1
                If update Then
                    sForm.lstActivity.Items(1) = "Processing " & aLC.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                ' Yielding every 25th element (tot = 25, 50, 75...) keeps the form responsive and
                ' lets a cancel click reach GetFormCancelled; because tot is ByRef and shared, the
                ' cadence continues from where the previous call left it.
                If ((tot Mod 25) = 0) Then
                    System.Windows.Forms.Application.DoEvents()
                End If
                indx = 0
                If modVer3.AutoDeskModel.rvtLoadComboNamesToIndices.ContainsKey(aLC.Name) Then
                    indx = modVer3.AutoDeskModel.rvtLoadComboNamesToIndices.Item(aLC.Name) 'here is a little fast dictionary
                    ' Adding an index already in the set leaves the set unchanged, but
                    ' UpdateOneLoadCombo still runs again for that record.
                    aUpdateLoadComboIndices.Add(indx)
                    UpdateOneLoadCombo(aLC, modVer3.AutoDeskModel.RevitLoadCombos(indx), indx)
                    cnt += 1
                    ' Once cnt passes the imported count, the progress line stops changing.
                    If cnt <= modVer3.AutoDeskModel.NumberRevitLoadCombos Then
                        sForm.lstActivity.Items(14) = "  Total Load Combos Updated...(" & Trim(Str(cnt)) & "/" & Trim(Str(modVer3.AutoDeskModel.NumberRevitLoadCombos)) & ")"
                        sForm.lstActivity.Refresh()
                    End If
                End If
            Catch ex As Exception
                Call AddWarning(ex.Message, aLC.Id.IntegerValue, "update load combo")
                'keep going
            End Try
        Next id

        Return aUpdateLoadComboIndices
    End Function

    ''' <summary>
    ''' Each point load goes through UpdateOneRevitPointLoad; a load it flags with eraseIt has its
    ''' id appended to IDSet for the caller to act on, otherwise the returned record index is kept.
    ''' </summary>
    Private Function UpdatePointLoadsToRevitApplication(ByRef tot As Integer, ByRef IDSet As List(Of ElementId)) As SortedSet(Of Integer)
        Dim ICollection As ICollection(Of ElementId)
        ' With DoRevitSelectedItemsOnly set, only point loads in the current selection are read.
        ICollection = RevitDBUtils.GetElementsOfClass(GetType(PointLoad), DoRevitSelectedItemsOnly)

        Dim RevitDoc As Document
        RevitDoc = pApplication.ActiveUIDocument.Document

        'For Pt Load objects.
        XMLMainElementAdd("Update-Point-Load", "9", 0, Nothing, Nothing)

        Dim aUpdatePointLoadsIndices As New SortedSet(Of Integer)
        Dim indx As Integer
        Dim cnt As Integer = 0

        Dim anElem As Element
        Dim id As ElementId

        Dim aPtLoad As PointLoad
        For Each id In ICollection
            If GetFormCancelled() Then Return Nothing
            anElem = RevitDoc.GetElement(id)
            aPtLoad = TryCast(anElem, PointLoad)
            If aPtLoad Is Nothing Then Continue For
            Try
                tot += 1
                ' The status line is written on the first element and then every fifth one, e.g.
                ' tot = 1, 5, 10, 15.
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items(1) = "Processing " & aPtLoad.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If ((tot Mod 25) = 0) Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                Dim eraseIt As Boolean = False
                indx = UpdateOneRevitPointLoad(aPtLoad, eraseIt, True)
                If eraseIt = True Then
                    IDSet.Add(aPtLoad.Id)
                Else
                    ' For an unmatched load UpdateOneRevitPointLoad returns 0, so 0 can appear in
                    ' the set alongside real indices.
                    aUpdatePointLoadsIndices.Add(indx)
                End If
                ' cnt counts every point load reached, whether it was flagged for erasing or not.
                cnt += 1
                If cnt <= modVer3.AutoDeskModel.NumberRevitPointLoads Then
                    sForm.lstActivity.Items(11) = "  Total Point Loads Updated...(" & Trim(Str(cnt)) & "/" & Trim(Str(modVer3.AutoDeskModel.NumberRevitPointLoads)) & ")"
                    sForm.lstActivity.Refresh()
                End If
            Catch ex As Exception
                Call AddWarning(ex.Message, aPtLoad.Id.IntegerValue, "update point load")
                'keep going
            End Try
        Next id

        Return aUpdatePointLoadsIndices
    End Function

    ''' <summary>
    ''' Same pattern as the point loads, except UpdateOneRevitLineLoad can yield several record
    ''' indices per element, which are merged with UnionWith.
    ''' </summary>
    Private Function UpdateLineLoadsToRevitApplication(ByRef tot As Integer, ByRef IDSet As List(Of ElementId)) As SortedSet(Of Integer)
        Dim ICollection As ICollection(Of ElementId)
        ICollection = RevitDBUtils.GetElementsOfClass(GetType(LineLoad), DoRevitSelectedItemsOnly)

        Dim RevitDoc As Document
        RevitDoc = pApplication.ActiveUIDocument.Document

        Dim aUpdateLineLoadsIndices As New SortedSet(Of Integer)

        'For Line Load objects.
        XMLMainElementAdd("Update-Line-Load", "10", 0, Nothing, Nothing)

        Dim cnt As Integer = 0 ' now let's process them
        Dim anElem As Element
        Dim id As ElementId
        Dim aLine As LineLoad
        For Each id In ICollection
            If GetFormCancelled() Then Return Nothing
            anElem = RevitDoc.GetElement(id)
            aLine = TryCast(anElem, LineLoad)
            If aLine Is Nothing Then Continue For
            Try
                tot += 1
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items(1) = "Processing " & aLine.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If ((tot Mod 25) = 0) Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                Dim eraseIt As Boolean = False
                Dim lineLoadsToDo As List(Of Integer) = UpdateOneRevitLineLoad(aLine, eraseIt, True)
                If eraseIt = True Then
                    IDSet.Add(aLine.Id)
                Else
                    ' A Nothing list adds no indices, yet the element still counts toward cnt.
                    If lineLoadsToDo IsNot Nothing Then
                        aUpdateLineLoadsIndices.UnionWith(lineLoadsToDo)
                    End If
                End If
                cnt += 1
                If cnt <= modVer3.AutoDeskModel.NumberRevitLineLoads Then
                    sForm.lstActivity.Items(12) = "  Total Line Loads Updated...(" & Trim(Str(cnt)) & "/" & Trim(Str(modVer3.AutoDeskModel.NumberRevitLineLoads)) & ")"
                    sForm.lstActivity.Refresh()
                End If

            Catch ex As Exception
                Call AddWarning(ex.Message, aLine.Id.IntegerValue, "update line load")
                'keep going
            End Try
        Next id

        Return aUpdateLineLoadsIndices
    End Function

    ''' <summary>
    ''' Area loads have three outcomes: doCreate sends the element id to IDSet; eraseIt with a list
    ''' maps each listed record index to this element in areaLoadsToReplace; otherwise the indices
    ''' are merged into the returned set.
    ''' </summary>
    Private Function UpdateAreaLoadsToRevitApplication(ByRef tot As Integer, ByVal areaLoadsToReplace As SortedDictionary(Of Integer, ElementId), ByRef IDSet As List(Of ElementId)) As SortedSet(Of Integer)
        'could be a problem if there are many thousands.

        Dim ICollection As ICollection(Of ElementId)
        ICollection = RevitDBUtils.GetElementsOfClass(GetType(AreaLoad), DoRevitSelectedItemsOnly)

        Dim RevitDoc As Document
        RevitDoc = pApplication.ActiveUIDocument.Document

        Dim aUpdateAreaLoadsIndices As New SortedSet(Of Integer)

        'For Area Load objects.
        XMLMainElementAdd("Update-Area-Load", "11", 0, Nothing, Nothing)

        Dim cnt As Integer = 0 ' now let's process them
        Dim anElem As Element
        Dim id As ElementId
        Dim aAreaLoad As AreaLoad
        For Each id In ICollection
            If GetFormCancelled() Then Return Nothing
            anElem = RevitDoc.GetElement(id)
            aAreaLoad = TryCast(anElem, AreaLoad)
            If aAreaLoad Is Nothing Then Continue For
            Try
                tot += 1
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items(1) = "Processing " & aAreaLoad.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If ((tot Mod 25) = 0) Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                Dim eraseIt As Boolean = False
                Dim doCreate As Boolean = False

                Dim areaLoadsToDo As List(Of Integer) = UpdateOneRevitAreaLoad(aAreaLoad, eraseIt, doCreate, True)
                ' doCreate is tested first, so when both flags are set the element goes only to
                ' IDSet and its indices are neither mapped nor recorded.
                If doCreate = True Then
                    IDSet.Add(aAreaLoad.Id)
                Else
                    If areaLoadsToDo IsNot Nothing Then ' continue
                        If eraseIt Then
                            'here we just need to make a list to create ID for it
                            'this works for ZenleLix areas in Revit load designs whether erase Revit ID or not.
                            'create a list to re-do and to store the ID
                            For Each indx As Integer In areaLoadsToDo
                                ' Indexer assignment overwrites an id already stored for the same
                                ' index by an earlier area load, so the last one seen wins,
                                ' instead of throwing as Add would.
                                areaLoadsToReplace(indx) = aAreaLoad.Id
                            Next indx
                        Else
                            aUpdateAreaLoadsIndices.UnionWith(areaLoadsToDo)
                        End If
                    End If
                End If
                cnt += 1
                If cnt <= modVer3.AutoDeskModel.NumberRevitAreaLoads Then
                    sForm.lstActivity.Items(13) = "  Total Area Loads Updated...(" & Trim(Str(cnt)) & "/" & Trim(Str(modVer3.AutoDeskModel.NumberRevitAreaLoads)) & ")"
                    sForm.lstActivity.Refresh()
                End If
            Catch ex As Exception
                Call AddWarning(ex.Message, aAreaLoad.Id.IntegerValue, "update area load")
                'keep going
            End Try
        Next id

        Return aUpdateAreaLoadsIndices
    End Function

    ''' <summary>
    ''' Returns the matching record index, or 0 when the load is flagged as erased or has no
    ''' matching record. The index is still returned after a failure in the geometry step, so the
    ''' caller counts the load as handled.
    ''' </summary>
    Private Function UpdateOneRevitPointLoad(ByVal aPointLoad As Autodesk.Revit.DB.Structure.PointLoad, ByRef eraseIt As Boolean, ByVal logIt As Boolean) As Integer
        Dim logStr As String = ""
        ' The tag text is passed to both lookups alongside the element ids; it stays empty when
        ' the parameter is missing.
        Dim mrk As Parameter = aPointLoad.Parameter(CType(BuiltInParameterPointLoad.STRUCTURAL_LOAD_TAG_PARAM, BuiltInParameter))
        If mrk IsNot Nothing Then logStr = mrk.AsString

        Dim aPointLoadIndx As Integer = AutoDeskModel.GetRevitPointLoadIndex(aPointLoad.Id.IntegerValue, aPointLoad.UniqueId, logStr)
        ' Under ImportGeometry, a load the model marks as erased sets eraseIt and returns before
        ' any parameter is written.
        If ImportGeometry AndAlso AutoDeskModel.wasPointLoadErased(aPointLoadIndx, aPointLoad.UniqueId, logStr) Then
            eraseIt = True
            Return 0
        End If
        ' Index 0 means no record matched; under ImportGeometry the element is queued in
        ' rvtPointLoadsToErase, otherwise it is left as it is.
        If aPointLoadIndx = 0 Then
            If ImportGeometry Then AutoDeskModel.rvtPointLoadsToErase.Add(aPointLoad.Id)
            Return 0 'it didn't come from Revit.  may be error or a user created one.
        End If
        With AutoDeskModel.RevitPointLoads(aPointLoadIndx)
            Dim changedMagnitude As Boolean = False
            Dim fx As Boolean, fy As Boolean, fz As Boolean, mx As Boolean, my As Boolean, mz As Boolean

            If ImportDesigns Then
                ' The load case is looked up by name; when none is found, the usage parameter
                ' keeps its current value.
                Dim revLC As LoadCase = FindLoadCaseFromName(.LoadCaseName)
                ' Each call writes one component with a tolerance of 0.01 and reports through its
                ' last argument whether the value changed; the six flags are ORed so a single log
                ' entry covers any change.
                RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameterPointLoad.STRUCTURAL_LOAD_FORCE_X, .Fx, 0.01, fx)
                RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameterPointLoad.STRUCTURAL_LOAD_FORCE_Y, .Fy, 0.01, fy)
                RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameterPointLoad.STRUCTURAL_LOAD_FORCE_Z, .Fz, 0.01, fz)
                RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameterPointLoad.STRUCTURAL_LOAD_MOMENT_X, .mx, 0.01, mx)
                RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameterPointLoad.STRUCTURAL_LOAD_MOMENT_Y, .my, 0.01, my)
                RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameterPointLoad.STRUCTURAL_LOAD_MOMENT_Z, .mz, 0.01, mz)
                If revLC IsNot Nothing Then
                    Dim lcChanged As Boolean = False ' for now changing the load case on some elements.
                    RevitDBUtils.SetIdParameter(aPointLoad, BuiltInParameterPointLoad.INSTANCE_STRUCT_USAGE_PARAM, revLC.Id, lcChanged)
                    If lcChanged Then LogChange("Changed Point Load load case", aPointLoad.Id, "to " & revLC.Name)
                End If
                changedMagnitude = fx Or fy Or fz Or mx Or my Or mz
                If changedMagnitude Then LogChange("Changed Point Load magnitude", aPointLoad.Id, "")
            End If

            Try
                If ImportGeometry Then
                    Dim XYZ As XYZ = aPointLoad.Point
                    Dim rvtXYZ As New XYZ(.x, .y, .z)
                    ' The load moves only when the stored and current points differ by more than
                    ' 0.01 and EXRFileVersionNumber is at least 5.
                    If (Not CydeRenGeom.SameDBXYZs(XYZ, rvtXYZ, 0.01)) AndAlso (EXRFileVersionNumber >= 5) Then
                        ' The pin is cleared first so that Move can act on the element.
                        If aPointLoad.Pinned Then aPointLoad.Pinned = False  '7-20-2015 6.0.4.7
                        If Not aPointLoad.Pinned Then '7-20-2015 6.0.4.7
                            ' LocationPoint.Move takes a displacement, not a target, so the offset
                            ' is stored point minus current point; e.g. current (1,2,0) and stored
                            ' (1,2,3) give a move of (0,0,3).
                            Dim spot As New XYZ(rvtXYZ.X - XYZ.X, rvtXYZ.Y - XYZ.Y, rvtXYZ.Z - XYZ.Z)
                            Dim locn As LocationPoint = CType(aPointLoad.Location, LocationPoint)
                            locn.Move(spot)
                            LogMove("Point Load", aPointLoad.Id, rvtXYZ - XYZ)
                        Else
                            AddWarning("its being pinned", aPointLoad.Id.IntegerValue, "move point load")
                        End If
                    End If
                End If
            Catch ex As Exception
                ' A failure while moving becomes a warning and does not stop the caller's loop.
                AddWarning(ex.Message, aPointLoad.Id.IntegerValue, "update point load")
            End Try
        End With
        Return aPointLoadIndx
    End Function

End Module
