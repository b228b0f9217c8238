Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Partial Module modVer3

#Region "S_AutoDeskModel"
    Partial Structure S_AutoDeskModel
        'Floor Functions
        ''' <summary>
        ''' determine whether a floor object was erased in the ETABS model
        ''' </summary>
        ''' <param name="index">input - index of the floor in the RevitFloors array</param>
        ''' <param name="uniqueId">input - the element unique id of the floor to check</param>
        ''' <param name="etabsGuid">input - the ETABS guid of the floor to check</param>
        ''' <returns>Boolean - whether the floor was erased</returns>
        Public Function wasFloorErased(ByVal index As Integer, ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            ' Versions 3 and 4 keep the erase state in FloorAreaObjectNo, where a negative number marks
            ' an erased floor. Index 0 means no floor was found, so it is never reported as erased.
            If (VersionNo = 3) Or (VersionNo = 4) Then
                Return index > 0 AndAlso FloorAreaObjectNo(index) < 0
            ElseIf SelectedObjectOnly Then
                ' When only selected objects are exchanged, no floor is reported as erased,
                ' whatever the deleted sets hold.
                Return False
            Else
                ' A missing or unparseable guid stays Guid.Empty. That skips the guid check, and
                ' the test falls through to the unique id and then the element id.
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                If (guid <> System.Guid.Empty) AndAlso deletedFloorsGuids.Contains(guid) Then
                    Return True
                ElseIf deletedFloorsUniqueIds.Contains(uniqueId) Then
                    Return True
                ElseIf deletedFloorsIds.Contains(id) Then
                    Return True
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' determine whether a floor object was meshed
        ''' </summary>
        ''' <param name="id">input the id of the floor to check</param>
        ''' <param name="uniqueId">input - the element unique id of the floor to check</param>
        ''' <param name="etabsGuid">input - the ETABS guid of the floor to check</param>
        ''' <returns>Boolean whether the floor was meshed</returns>
        Public Function wasFloorMeshed(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            Dim meshedFloors As List(Of Integer) = FindMeshedFloors(id, uniqueId, etabsGuid)
            ' A single match is the floor itself, so only two or more pieces count as meshed. An
            ' empty list gives False.
            Return (meshedFloors IsNot Nothing) AndAlso (meshedFloors.Count > 1)
        End Function

        ''' <summary>
        ''' find the meshed floor objects
        ''' </summary>
        ''' <param name="id">input the id of the floor to check</param>
        ''' <param name="uniqueId">input - the element unique id of the floor to check</param>
        ''' <param name="etabsGuid">input - the ETABS guid of the floor to check</param>
        ''' <returns>list of indices of the meshed floor objects</returns>
        Public Function FindMeshedFloors(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As List(Of Integer)
            Dim meshedFloors As New List(Of Integer)
            If (VersionNo = 3) Or (VersionNo = 4) Then
                For ifloor As Integer = 1 To NumberRevitFloors
                    ' In versions 3 and 4, mesh pieces share the element id, and only entries with
                    ' an area object number above zero count.
                    If RevitFloors(ifloor).ID = id AndAlso FloorAreaObjectNo(ifloor) > 0 Then
                        meshedFloors.Add(ifloor)
                    End If
                Next
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                Dim meshedGuids As List(Of System.Guid) = Nothing
                ' The lookup order is ETABS guid, unique id, element id. Only the first key found
                ' supplies the mesh list.
                If (guid <> System.Guid.Empty) And meshedFloorAreaObjectGuids.ContainsKey(guid) Then
                    meshedGuids = meshedFloorAreaObjectGuids(guid)
                ElseIf meshedFloorAreaObjectUniqueIds.ContainsKey(uniqueId) Then
                    meshedGuids = meshedFloorAreaObjectUniqueIds(uniqueId)
                ElseIf meshedFloorAreaObjectIds.ContainsKey(id) Then
                    meshedGuids = meshedFloorAreaObjectIds(id)
                End If
                If meshedGuids IsNot Nothing Then
                    For Each meshedGuid As System.Guid In meshedGuids
                        ' Mesh guids with no matching Revit floor are dropped, so the result can
                        ' be shorter than the mesh.
                        If rvtFloorsETABSGuidsToIndices.ContainsKey(meshedGuid) Then
                            meshedFloors.Add(rvtFloorsETABSGuidsToIndices(meshedGuid))
                        End If
                    Next meshedGuid
                End If
            End If

            ' The result is never Nothing; no match gives an empty list.
            Return meshedFloors
        End Function

        ''' <summary>
        ''' given a floor type id and unique id find the revit opening objects that reside in the floor
        ''' </summary>
        ''' <param name="id">input - the element id of the floor</param>
        ''' <param name="uniqueId">input - the element unique id of the floor</param>
        ''' <param name="etabsGuid">input - the ETABS Guid  of the floor </param>
        ''' <returns>list of opening indices if found otherwise Nothing</returns>
        Public Function GetRevitFloorOpeningIndices(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As List(Of Integer)
            Dim openingIndex As Integer = 0
            If (VersionNo = 3) Or (VersionNo = 4) Then
                ' Floor openings are not matched in versions 3 and 4, so callers must handle
                ' Nothing.
                Return Nothing
            Else
                ' A unique id maps to a list of openings, which is returned as is. A guid maps to
                ' a single index, which is wrapped in a new list.
                If rvtFloorOpeningUniqueIdsToIndices.ContainsKey(uniqueId) Then
                    Return rvtFloorOpeningUniqueIdsToIndices(uniqueId)
                ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        Dim guid As New Guid(etabsGuid)
                        If rvtFloorOpeningETABSGuidsToIndices.ContainsKey(guid) Then
                            openingIndex = rvtFloorOpeningETABSGuidsToIndices(guid)
                        End If
                    Catch ex As Exception

                    End Try
                    ' 0 is the not-found value. In that case Nothing is returned, never an empty
                    ' list.
                    If (openingIndex <> 0) Then
                        Dim openingIndices As New List(Of Integer)
                        openingIndices.Add(openingIndex)
                        Return openingIndices
                    End If
                End If

                Return Nothing
            End If
        End Function

        'Wall Functions
        ''' <summary>
        ''' Given an element id, element unique id and etabs guid find the corresponding revit wall
        ''' </summary>
        ''' <param name="id">input - the element id of the wall</param>
        ''' <param name="uniqueId">input - the element unique id of the wall</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the wall with the wall area object Auto Mesh set to True</param>
        ''' <param name="wasMeshed">output - Set to True if the wall was meshed otherwise False</param>
        ''' <returns> integer - the revit wall index if found otherwise 0</returns>
        ''' <remarks>In the case of a meshed wall with the wall area object Auto Mesh set to True the guid is a list. In this case,
        ''' select the first guid associated with the the wall.  It's assumed that there will be >= 2 
        ''' which can be checked by calling for wasWallMeshed before calling this function. Actually it is required in the caller to 
        ''' send the rvtObjectIndex returned by this function into wasWallMeshed and if true get the additional meshed walls</remarks>
        Public Function GetRevitWallIndex(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String, ByRef wasMeshed As Boolean) As Integer
            Dim ObjectIndex As Integer
            ' Versions 3 and 4 match walls by element id only, with WallAreaObjectNo holding the
            ' erase state.
            If (VersionNo = 3) Or (VersionNo = 4) Then
                If rvtWallsIDsToIndices.ContainsKey(id) Then
                    ObjectIndex = rvtWallsIDsToIndices(id)
                    wasMeshed = wasWallMeshed(id, uniqueId, etabsGuid)
                    Return ObjectIndex
                Else
                    Return Nothing
                End If
            End If
            ' Later versions try the unique id, then the element id, then the ETABS guid, and the
            ' first hit wins. This order differs from the floor lookups, which try the guid first.
            If rvtWallsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                ' A unique id can map to several wall indices, and the first one stands for the
                ' wall.
                ObjectIndex = rvtWallsUniqueIdsToIndices(uniqueId).First
            ElseIf rvtWallsIDsToIndices.ContainsKey(id) Then
                ObjectIndex = rvtWallsIDsToIndices(id)
            ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    Dim guid As New Guid(etabsGuid)
                    If rvtWallsETABSGuidsToIndices.ContainsKey(guid) Then
                        ObjectIndex = rvtWallsETABSGuidsToIndices(guid)
                    End If
                Catch ex As Exception

                End Try
            End If
            ' This runs even when no index was found, so wasMeshed is assigned on every path past
            ' the version 3/4 branch.
            wasMeshed = wasWallMeshed(id, uniqueId, etabsGuid)
            ' A meshed wall reports its first mesh piece instead of the index found above.
            ' wasWallMeshed being True means at least two entries, so First cannot fail here.
            If wasMeshed Then
                Dim meshedWalls As List(Of Integer) = FindMeshedWalls(id, uniqueId, etabsGuid)
                ObjectIndex = meshedWalls.First
            End If
            Return ObjectIndex
        End Function

        ''' <summary>
        ''' determine whether a wall object was erased in the ETABS model
        ''' </summary>
        ''' <param name="index">input - index of the wall in the RevitWalls array</param>
        ''' <param name="uniqueId">input - the element unique id of the wall to check</param>
        ''' <param name="etabsGuid">input - the ETABS guid of the wall to check</param>
        ''' <returns>Boolean - whether the wall was erased</returns>
        Public Function wasWallErased(ByVal index As Integer, ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            If (VersionNo = 3) Or (VersionNo = 4) Then
                Return index > 0 AndAlso WallAreaObjectNo(index) < 0
            ElseIf SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                ' This uses the same lookup order as floors: guid, unique id, element id.
                If (guid <> System.Guid.Empty) AndAlso deletedWallsGuids.Contains(guid) Then
                    Return True
                ElseIf deletedWallsUniqueIds.Contains(uniqueId) Then
                    Return True
                ElseIf deletedWallsIds.Contains(id) Then
                    Return True
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' determine whether a wall object was meshed
        ''' </summary>
        ''' <param name="id">input the id of the wall to check</param>
        ''' <param name="uniqueId">input - the element unique id of the wall to check</param>
        ''' <param name="etabsGuid">input - the ETABS guid of the wall to check</param>
        ''' <returns>Boolean whether the wall was meshed</returns>
        Public Function wasWallMeshed(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            Dim meshedWalls As List(Of Integer) = FindMeshedWalls(id, uniqueId, etabsGuid)
            ' Two or more indices count as meshed. FindMeshedWalls also returns every wall that
            ' shares the unique id, so two such pieces give True even without an ETABS mesh.
            Return (meshedWalls IsNot Nothing) AndAlso (meshedWalls.Count > 1)
        End Function

        ''' <summary>
        ''' Given a meshed wall search for additional meshed walls.  Empty list if none found
        ''' </summary>
        ''' <param name="id">input the id of the wall to check</param>
        ''' <param name="uniqueId">input - the element unique id of the wall to check</param>
        ''' <param name="etabsGuid">input - the ETABS guid of the wall to check</param>
        ''' <returns>list of indices of the meshed walls</returns>
        Public Function FindMeshedWalls(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As List(Of Integer)
            Dim meshedWalls As New List(Of Integer)
            If (VersionNo = 3) Or (VersionNo = 4) Then
                ' Versions 3 and 4 have no guids. Mesh pieces are found by scanning every wall for
                ' the same element id with an area object number above zero, so the cost grows
                ' with NumberRevitWalls.
                For iWall As Integer = 1 To NumberRevitWalls
                    If RevitWalls(iWall).ID = id AndAlso WallAreaObjectNo(iWall) > 0 Then
                        meshedWalls.Add(iWall)
                    End If
                Next
            Else
                Dim guids As New List(Of Guid)
                ' The unique id path collects the ETABS guid of every wall piece that shares the
                ' unique id. The etabsGuid argument is used only when the unique id is empty or
                ' unknown.
                If Not String.IsNullOrEmpty(uniqueId) AndAlso rvtWallsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                    For Each wallIndex As Integer In rvtWallsUniqueIdsToIndices(uniqueId)
                        Dim guid As New Guid
                        If Not String.IsNullOrEmpty(RevitWalls(wallIndex).GUIDS.ETABSGUID) Then
                            Try
                                guid = New Guid(RevitWalls(wallIndex).GUIDS.ETABSGUID)
                            Catch ex As Exception

                            End Try
                            ' A guid that fails to parse is still added as Guid.Empty. Pieces with
                            ' no guid at all are skipped.
                            guids.Add(guid)
                        End If
                    Next
                Else
                    Dim guid As New Guid
                    If Not String.IsNullOrEmpty(etabsGuid) Then
                        Try
                            guid = New Guid(etabsGuid)
                        Catch ex As Exception

                        End Try
                        guids.Add(guid)
                    End If
                End If
                Dim objectGuids As New List(Of Guid)
                ' Take a unique id shared by wall indices 3 and 4 with guids A and B, where A was
                ' meshed into A1, A2 and A3. This gives A1, A2, A3 and B, and each of these found
                ' in rvtWallsETABSGuidsToIndices adds one wall index.
                For Each guid As Guid In guids
                    If (guid <> System.Guid.Empty) And meshedWallAreaObjectGuids.ContainsKey(guid) Then
                        Dim wallGuids As List(Of System.Guid) = meshedWallAreaObjectGuids(guid)
                        objectGuids.AddRange(wallGuids)
                    ElseIf guids.Count > 0 Then
                        objectGuids.Add(guid)
                    End If
                Next guid
                If objectGuids.Count > 0 Then
                    For Each meshedGuid As System.Guid In objectGuids
                        If rvtWallsETABSGuidsToIndices.ContainsKey(meshedGuid) Then
                            meshedWalls.Add(rvtWallsETABSGuidsToIndices(meshedGuid))
                        End If
                    Next meshedGuid
                End If
            End If
            Return meshedWalls
        End Function

        ''' <summary>
        ''' Given a wall id, uniqueId and Etabs Guid find the revit opening
        ''' </summary>
        ''' <param name="id">input the id of the wall to check</param>
        ''' <param name="uniqueId">input - the element unique id of the wall to check</param>
        ''' <param name="etabsGuid">input - the ETABS guid of the wall to check</param>
        ''' <returns>opening index</returns>
        Public Function GetRevitWallOpeningIndex(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Integer
            Dim openingIndex As Integer = 0
            If (VersionNo = 3) Or (VersionNo = 4) Then
                ' Return Nothing in an Integer function yields 0, the same value as not found.
                Return Nothing
            Else
                ' The unique id is tried before the ETABS guid, and the element id is not used.
                If rvtWallOpeningUniqueIdsToIndices.ContainsKey(uniqueId) Then
                    openingIndex = rvtWallOpeningUniqueIdsToIndices(uniqueId)
                ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        Dim guid As New Guid(etabsGuid)
                        If rvtWallOpeningETABSGuidsToIndices.ContainsKey(guid) Then
                            openingIndex = rvtWallOpeningETABSGuidsToIndices(guid)
                        End If
                    Catch ex As Exception

                    End Try
                End If
                Return openingIndex
            End If
        End Function

        'Point Load Functions
        ''' <summary>
        ''' Given an element id, element unique id and etabs guid find the corresponding revit point load
        ''' </summary>
        ''' <param name="id">input - the element id of the point load</param>
        ''' <param name="uniqueId">input - the element unique id of the point load </param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the point load </param>
        ''' <returns> integer - the revit point load index if found otherwise 0</returns>
        Public Function GetRevitPointLoadIndex(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Integer
            Dim ObjectIndex As Integer
            If (VersionNo = 3) Or (VersionNo = 4) Then
                If rvtPointLoadIDsToIndices.ContainsKey(id) Then
                    ObjectIndex = rvtPointLoadIDsToIndices(id)
                    ' As with walls, -2 makes the index lookup report 0 (not found), while the
                    ' erase checks test for -1.
                    If PointLoadObjectNo(ObjectIndex) = -2 Then
                        Return Nothing
                    Else
                        Return ObjectIndex
                    End If
                Else
                    Return Nothing
                End If
            End If
            ' Later versions try the unique id and then the guid only. ObjectIndex stays 0 if
            ' neither matches or the guid does not parse.
            If rvtPointLoadsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                ObjectIndex = rvtPointLoadsUniqueIdsToIndices(uniqueId)
            ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    Dim guid As New Guid(etabsGuid)
                    If rvtPointLoadsETABSGuidsToIndices.ContainsKey(guid) Then
                        ObjectIndex = rvtPointLoadsETABSGuidsToIndices(guid)
                    End If
                Catch ex As Exception

                End Try
            End If
            Return ObjectIndex
        End Function

        ''' <summary>
        ''' determine whther a Point load object was erased in the ETABS model
        ''' </summary>
        ''' <param name="index">input - the point load index</param>
        ''' <param name="uniqueId">input - the element unique id of the point load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the point load </param>
        ''' <returns>boolean whether the point laod was erased</returns>
        Public Function wasPointLoadErased(ByVal index As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            If (VersionNo = 3) Or (VersionNo = 4) Then
                Return index > 0 AndAlso PointLoadObjectNo(index) = -1
            ElseIf SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                ' Only the guid and the unique id are checked here; there is no element id
                ' fallback for point loads.
                If (guid <> System.Guid.Empty) AndAlso deletedPointLoadsGuids.Contains(guid) Then
                    Return True
                ElseIf deletedPointLoadsUniqueIds.Contains(uniqueId) Then
                    Return True
                End If
                Return False
            End If
        End Function

        'Line Load Functions
        ''' <summary>
        ''' Given an element id, element unique id and etabs guid find the corresponding Revit line load
        ''' accounting for the possibility of muliple divisions
        ''' </summary>
        ''' <param name="id">input - the Revit element id of the line load</param>
        ''' <param name="uniqueId">input - the Revit element unique id of the line load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the line load </param>
        ''' <returns>list of integers the Revit line load indices if found otherwise Nothing</returns>
        Public Function GetRevitLineLoadIndices(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As List(Of Integer)
            Dim ObjectIndex As Integer
            If (VersionNo = 3) Or (VersionNo = 4) Then
                If rvtLineLoadIDsToIndices.ContainsKey(id) Then
                    ObjectIndex = rvtLineLoadIDsToIndices(id)
                    ' -2 gives Nothing rather than an empty list, so callers must test for
                    ' Nothing.
                    If LineLoadObjectNo(ObjectIndex) = -2 Then
                        Return Nothing
                    Else
                        Dim lineLoadIndices As New List(Of Integer)
                        lineLoadIndices.Add(ObjectIndex)
                        Return lineLoadIndices
                    End If
                Else
                    Return Nothing
                End If
            End If
            ' The unique id list holds every division of the line load, while a guid match yields
            ' a single division.
            If rvtLineLoadsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                Return rvtLineLoadsUniqueIdsToIndices(uniqueId)
            ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    Dim guid As New Guid(etabsGuid)
                    If rvtLineLoadsETABSGuidsToIndices.ContainsKey(guid) Then
                        ObjectIndex = rvtLineLoadsETABSGuidsToIndices(guid)
                        Dim lineLoadIndices As New List(Of Integer)
                        lineLoadIndices.Add(ObjectIndex)
                        Return lineLoadIndices
                    End If
                Catch ex As Exception

                End Try
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' determine whether an Etabs 9 line load was erased
        ''' </summary>
        ''' <param name="index">input -  the line load index</param>
        '''  <returns>boolean whether the line load was erased</returns>
        Public Function wasEtabs9LineLoadErased(ByVal index As Integer) As Boolean
            ' This reads LineLoadObjectNo directly without checking VersionNo. -1 means erased,
            ' and index 0 is never reported as erased.
            Return index > 0 AndAlso LineLoadObjectNo(index) = -1
        End Function

        ''' <summary>
        ''' determine whether the line load in X was erased (ETABS Only)
        ''' </summary>
        ''' <param name="uniqueId">input - the element unique id of the line load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the line load </param>
        ''' <returns>Boolean whether the line load was erased</returns>
        Public Function wasLineLoadXErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            ' The per-direction checks ignore VersionNo and rely only on the deleted sets. With
            ' SelectedObjectOnly set, they always return False.
            If SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                ' The guid is checked first, then the unique id, so a bad guid falls back to the
                ' unique id.
                If (guid <> System.Guid.Empty) AndAlso deletedLineLoadsXGuids.Contains(guid) Then
                    Return True
                ElseIf deletedLineLoadsXUniqueIds.Contains(uniqueId) Then
                    Return True
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' determine whether the line load in Y was erased (ETABS Only)
        ''' </summary>
        ''' <param name="uniqueId">input - the element unique id of the line load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the line load </param>
        ''' <returns>Boolean whether the line load was erased</returns>
        Public Function wasLineLoadYErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            If SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                If (guid <> System.Guid.Empty) AndAlso deletedLineLoadsYGuids.Contains(guid) Then
                    Return True
                ElseIf deletedLineLoadsYUniqueIds.Contains(uniqueId) Then
                    Return True
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' determine whether the line load in Z was erased (ETABS Only)
        ''' </summary>
        ''' <param name="uniqueId">input - the element unique id of the line load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the line load </param>
        ''' <returns>Boolean whether the line load was erased</returns>
        Public Function wasLineLoadZErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            If SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                If (guid <> System.Guid.Empty) AndAlso deletedLineLoadsZGuids.Contains(guid) Then
                    Return True
                ElseIf deletedLineLoadsZUniqueIds.Contains(uniqueId) Then
                    Return True
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' Determine whether a line load moment in X was erased (ETABS Only) 
        ''' </summary>
        ''' <param name="uniqueId">input - the pp extension unique id of the line load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the line load </param>
        ''' <returns>Boolean whether the line load moment in X was erased</returns>
        Public Function wasLineLoadMXErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            If SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                If (guid <> System.Guid.Empty) AndAlso deletedLineLoadsMXGuids.Contains(guid) Then
                    Return True
                ElseIf deletedLineLoadsMXUniqueIds.Contains(uniqueId) Then
                    Return True
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' determine whether a line load moment in Y was erased (ETABS Only) 
        ''' </summary>
        ''' <param name="uniqueId">input - the pp extension unique id of the line load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the line load </param>
        ''' <returns>Boolean whether the line load moment in Y was erased</returns>
        Public Function wasLineLoadMYErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            If SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                If (guid <> System.Guid.Empty) AndAlso deletedLineLoadsMYGuids.Contains(guid) Then
                    Return True
                ElseIf deletedLineLoadsMYUniqueIds.Contains(uniqueId) Then
                    Return True
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' determine whether a line load moment in Z was erased (ETABS Only) 
        ''' </summary>
        ''' <param name="uniqueId">input - the pp extension unique id of the line load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the line load </param>
        ''' <returns>Boolean whether the line load moment in Z was erased</returns>
        Public Function wasLineLoadMZErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            If SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                If (guid <> System.Guid.Empty) AndAlso deletedLineLoadsMZGuids.Contains(guid) Then
                    Return True
                ElseIf deletedLineLoadsMZUniqueIds.Contains(uniqueId) Then
                    Return True
                End If
                Return False
            End If
        End Function

#Region "Revit To ETABS Load Model Object Indices (Loads)"
        ''' <summary>
        ''' Given an element id, element unique id and etabs guid find the corresponding revit area load indices in the case
        ''' or multiple divisions (> 1 subarea).
        ''' </summary>
        ''' <param name="id">input - the id of the revit area load</param>
        ''' <param name="uniqueId">input - the element unique id of the area load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the area load </param>
        ''' <returns>list of integers the revit area load indices if found otherwise Nothing</returns>
        Public Function GetRevitAreaLoadIndices(ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As List(Of Integer)
            Dim ObjectIndex As Integer
            If (VersionNo = 3) Or (VersionNo = 4) Then
                If rvtAreaLoadIDsToIndices.ContainsKey(id) Then
                    ObjectIndex = rvtAreaLoadIDsToIndices(id)
                    If AreaLoadObjectNo(ObjectIndex) = -2 Then
                        Return Nothing
                    Else
                        Dim areaLoadedIndices As New List(Of Integer)
                        areaLoadedIndices.Add(ObjectIndex)

                        Return areaLoadedIndices
                    End If
                Else
                    Return Nothing
                End If
            End If
            ' As with line loads, a unique id gives the full list of subareas and a guid only one.
            If rvtAreaLoadsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                Return rvtAreaLoadsUniqueIdsToIndices(uniqueId)
            ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    Dim guid As New Guid(etabsGuid)
                    If rvtAreaLoadsETABSGuidsToIndices.ContainsKey(guid) Then
                        ObjectIndex = rvtAreaLoadsETABSGuidsToIndices(guid)
                        Dim areaLoadIndices As New List(Of Integer)
                        areaLoadIndices.Add(ObjectIndex)
                        Return areaLoadIndices
                    End If
                Catch ex As Exception

                End Try
            End If

            Return Nothing
        End Function
#End Region

        ''' <summary>
        ''' determine whether an Etabs 9 area load was erased
        ''' </summary>
        ''' <param name="index">input - the area load index</param>
        ''' <returns>boolean whether the area load was erased</returns>
        Public Function wasetabs9AreaLoadErased(ByVal index As Integer) As Boolean
            ' This uses the same encoding as line loads: -1 means erased, and index 0 is never
            ' reported as erased.
            Return index > 0 AndAlso AreaLoadObjectNo(index) = -1
        End Function

        ''' <summary>
        ''' determine whether the area load in X was erased (ETABS Only)
        ''' </summary>
        ''' <param name="uniqueId">input - the element unique id of the area load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the area load </param>
        ''' <returns>Boolean whether the area load was erased</returns>
        Public Function wasAreaLoadXErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            If SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                If (guid <> System.Guid.Empty) AndAlso deletedAreaLoadsXGuids.Contains(guid) Then
                    Return True
                ElseIf deletedAreaLoadsXUniqueIds.Contains(uniqueId) Then
                    Return True
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' determine whether the area load in Y was erased (ETABS Only)
        ''' </summary>
        ''' <param name="uniqueId">input - the Revit element unique id of the area load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the area load </param>
        ''' <returns>Boolean whether the area load was erased</returns>
        Public Function wasAreaLoadYErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            If SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                If (guid <> System.Guid.Empty) AndAlso deletedAreaLoadsYGuids.Contains(guid) Then
                    Return True
                ElseIf deletedAreaLoadsYUniqueIds.Contains(uniqueId) Then
                    Return True
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' Determine whether the area load in Z was erased (ETABS Only)
        ''' </summary>
        ''' <param name="uniqueId">input - the element unique id of the area load</param>
        ''' <param name="etabsGuid">input - the ETABS Guid of the area load </param>
        ''' <returns>Boolean whether the area load was erased</returns>
        Public Function wasAreaLoadZErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean
            If SelectedObjectOnly Then
                Return False
            Else
                Dim guid As New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        guid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If
                If (guid <> System.Guid.Empty) AndAlso deletedAreaLoadsZGuids.Contains(guid) Then
                    Return True
                ElseIf deletedAreaLoadsZUniqueIds.Contains(uniqueId) Then
                    Return True
                End If
                Return False
            End If
        End Function

        '''<summary>
        ''' Initializer levels
        ''' </summary>
        ''' <summary>Initialize the levels.  The Revit levels includes base and top levels.
        ''' </summary>
        ''' <param name="NoLevels" type="Integer">
        '''     <para>
        '''         Number of levels.
        '''     </para>
        ''' </param>
        ''' <param name="Levels" type="Level">
        '''     <para>
        '''         Level Array to fill
        '''     </para>
        ''' </param>
        Public Sub SetRevitLevels(ByVal NoLevels As Integer,
                                  ByVal Levels() As rvtLevels,
                                  ByVal fdut As DisplayUnitType,
                                  ByVal documentTitle As String)
            If Not (Levels Is Nothing) AndAlso NoLevels > 0 Then
                ' One extra entry is reserved for that slot. With NoLevels = 3, NumberRevitLevels
                ' is 4 and the arrays run 0..4: Levels(1) goes to 1, the extra entry to 2, and
                ' Levels(2) and Levels(3) to 3 and 4. Slot 0 stays unused.
                NumberRevitLevels = NoLevels + 1
                ReDim RevitLevels(NumberRevitLevels)
                ReDim RevitSpliceLevels(NumberRevitLevels)
                RevitLevels(1) = Levels(1)
                RevitLevels(2).Elevation = Levels(1).Elevation
                ' The second slot is not a real level. It repeats the first level's elevation and
                ' carries the display unit type in ID, the document title in Name and the
                ' application version name in ETABSGUID, so every later level sits one slot higher
                ' than in Levels.
                RevitLevels(2).ID = CInt(fdut)
                RevitLevels(2).Name = documentTitle
                RevitLevels(2).GUIDS.ETABSGUID = pApplication.Application.VersionName
                RevitLevels(2).GUIDS.RevitGUID = "2015.0"
                ' Starting at 2 is what leaves room for the extra entry. Starting at 1 would copy
                ' Levels(1) into slot 2 and overwrite it.
                For i As Integer = 2 To NoLevels
                    RevitLevels(i + 1) = Levels(i)
                Next
            Else
                ' Without levels no extra slot is added, and RevitLevels keeps only slot 0
                ' whatever NoLevels says.
                NumberRevitLevels = NoLevels
                ReDim RevitLevels(0)
                ReDim RevitSpliceLevels(0)
            End If
            ' StoryObjectNo is one-based like RevitLevels. ReDim without Preserve re-creates it
            ' zero-filled on every call.
            ReDim StoryObjectNo(NumberRevitLevels)
        End Sub

        '''<summary>
        ''' Initialize revit walls
        ''' </summary>
        ''' <summary>Intializes the walls
        ''' </summary>
        ''' <param name="NoWalls" type="Integer">
        '''     <para>
        '''         Number of walls.
        '''     </para>
        ''' </param>
        ''' <param name="Walls" type="Wall">
        '''     <para>
        '''         Wall Array to fill
        '''     </para>
        ''' </param>
        Public Sub SetRevitWalls(ByVal NoWalls As Integer, ByVal Walls() As rvtWalls)

            NumberRevitWalls = NoWalls
            If Not (Walls Is Nothing) Then
                ' The array is kept by reference, not copied, so later changes by the caller show
                ' here. The count comes from NoWalls, not from the array length.
                RevitWalls = Walls
            Else
                ReDim RevitWalls(0)
            End If
            ' WallAreaObjectNo is re-created zero-filled, which clears any -1 or -2 marks from an
            ' earlier exchange. As a Structure member, this changes only the instance it is called
            ' on.
            ReDim WallAreaObjectNo(NumberRevitWalls)
        End Sub

        '''<summary>
        ''' Initialize revit lines
        ''' </summary>
        ''' <summary>Intializes the lines
        ''' </summary>
        ''' <param name="NoLines" type="Integer">
        '''     <para>
        '''         Number of lines
        '''     </para>
        ''' </param>
        ''' <param name="Lines" type="Line">
        '''     <para>
        '''         Lines
        '''     </para>
        ''' </param>
        ''' <remarks>
        ''' <para> and lines are the same.  With the exception of identifying structural framing and pipes/ducts</para>
        ''' <para>a line is a line.</para>
        ''' </remarks>
        Public Sub SetRevitLines(ByVal NoLines As Integer, ByVal Lines() As rvtLines)
            'Objects which come in through the native API
            'Ducts and pipes revit and struct framing will all fall into lines API

            NumberRevitLines = NoLines
            If Not (Lines Is Nothing) Then
                RevitLines = Lines
            Else
                ReDim RevitLines(0)
            End If
            ' LineObjectNo is sized from the count and cleared on every call.
            ReDim LineObjectNo(NumberRevitLines)
        End Sub

        '''<summary>
        ''' Initialize grids
        ''' </summary>
        ''' <summary>Initializes the array of Grid (vertical).
        ''' </summary>
        ''' <param name="NoGrids" type="Integer">
        '''     <para>
        '''         Number of grids
        '''     </para>
        ''' </param>
        ''' <param name="Grids" type="Grid">
        '''     <para>
        '''         grids 
        '''     </para>
        ''' </param>
        Public Sub SetRevitGrids(ByVal NoGrids As Integer, ByVal Grids() As rvtGrids)
            ' No parallel object number array is kept for grids.
            NumberRevitGrids = NoGrids
            If Not (Grids Is Nothing) Then
                RevitGrids = Grids
            Else
                ReDim RevitGrids(0)
            End If
        End Sub

        '''<summary>
        ''' Initialize floors
        ''' </summary>
        ''' <summary>Intitialize Revit Floors
        ''' </summary>
        ''' <param name="NoFloors" type="Integer">
        '''     <para>
        '''         number of floors
        '''     </para>
        ''' </param>
        ''' <param name="Floors" type="Floor">
        '''     <para>
        '''         floors
        '''     </para>
        ''' </param>
        Public Sub SetRevitFloors(ByVal NoFloors As Integer, ByVal Floors() As rvtFloors)
            NumberRevitFloors = NoFloors
            If Not (Floors Is Nothing) Then
                RevitFloors = Floors
            Else
                ReDim RevitFloors(0)
            End If
            ' FloorAreaObjectNo starts zero-filled, so in versions 3 and 4 no floor counts as
            ' erased or meshed until it is filled in.
            ReDim FloorAreaObjectNo(NumberRevitFloors)
        End Sub

        ''' <summary>
        ''' Footings reuse the floor record type but get no area object number array, and the floor
        ''' erase and mesh checks never look at RevitFootings.
        ''' </summary>
        Public Sub SetRevitFootings(ByVal NoFootings As Integer, ByVal Footings() As rvtFloors)
            NumberRevitFootings = NoFootings
            If Not (Footings Is Nothing) Then
                RevitFootings = Footings
            Else
                ReDim RevitFootings(0)
            End If
        End Sub

    End Structure
#End Region
End Module
