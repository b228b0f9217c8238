Option Strict Off
Option Explicit On


Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI
Imports SentinelSoft.Sentinel.RMS

Partial Module modExport

    ''' <summary>
    ''' Returns False when there is no instance, no analytical model, no curve points or any
    ''' exception, and each of the last two also adds a warning; True means every segment of the
    ''' member was stored.
    ''' </summary>
    Private Function ImportOneFrameModel(ByRef familyInstance As FamilyInstance) As Boolean
        If familyInstance Is Nothing Then
            Return False
        End If

        Dim model As AnalyticalModel = familyInstance.GetAnalyticalModel()
        If model Is Nothing Then
            Return False
        End If

        modXMLWriter.XMLMainElementAdd("Frame", "5", 0, Nothing, Nothing)

        Dim loc As Location = familyInstance.Location
        Dim t = loc.GetType()

        Dim frStart As Autodesk.Revit.DB.XYZ = Nothing
        Dim frEnd As Autodesk.Revit.DB.XYZ = Nothing
        Dim ell As Curve = Nothing
        If loc IsNot Nothing Then
            If (t = GetType(LocationPoint)) Then
                Dim locationPoint As LocationPoint = TryCast(loc, LocationPoint)

                frStart = If((locationPoint Is Nothing), Nothing, locationPoint.Point)
            ElseIf (t = GetType(LocationCurve)) Then
                Dim locationCurve As LocationCurve = TryCast(loc, LocationCurve)

                ell = If((locationCurve Is Nothing), Nothing, locationCurve.Curve)

                frStart = If((ell Is Nothing), Nothing, ell.GetEndPoint(0))
                frEnd = If((ell Is Nothing), Nothing, ell.GetEndPoint(1))

            End If
        End If
        Dim firstRevitProjectLine As Integer
        Dim lastRevitProjectLine As Integer
        Try
            Dim arcNo As Integer = 0
            ' arcNo is filled ByRef and stays 0 unless the analytical model is a single arc, in
            ' which case it holds the number ImportOneArc gave that arc.
            Dim pts As List(Of XYZ) = GetFamilyInstancePoints(model, arcNo)
            If pts Is Nothing Then
                AddWarning("analytical model points cannot be retrieved", familyInstance.Id.IntegerValue, "export frame element")
                Return False
            End If
            Dim mbrETABSGuids As String = RevitDBUtils.RetrieveFrameMemberETABSGuids(familyInstance)
            Dim mbrOrientationAngle As Double = GetFramingMemberRotation(familyInstance)

            Dim material As Integer = ImportOneMaterialFromFamilyInstance(familyInstance)

            ' n points give n-1 segments. Example: an arc tessellated into 9 points adds 8 lines,
            ' with firstRevitProjectLine set on j=1 and lastRevitProjectLine on j=8; a straight
            ' line gives only j=1, so first and last are the same entry.
            For j As Integer = 1 To pts.Count() - 1
                NumberRevitProjectLines = NumberRevitProjectLines + 1
                If j = 1 Then firstRevitProjectLine = NumberRevitProjectLines
                If j = pts.Count() - 1 Then lastRevitProjectLine = NumberRevitProjectLines
                SetRvtLineEndPoints(RevitProjectLines(NumberRevitProjectLines), pts(j - 1), pts(j), j = 1, j = pts.Count() - 1)
                With RevitProjectLines(NumberRevitProjectLines)
                    .GUIDS.RevitGUID = familyInstance.UniqueId
                    .ID = familyInstance.Id.IntegerValue
                    .Name = familyInstance.Symbol.Name

                    .GUIDS.ETABSGUID = mbrETABSGuids
                    .OrientationAngle = mbrOrientationAngle

                    ' Seven slots, 0 to 6: slot 0 carries 100 times the arc number (0 for a
                    ' non-arc member), and slots 1 to 6 later receive the six release flags.
                    .IR = New Integer(6) {}
                    .IR(0) = 100 * arcNo 'ArcNo
                End With

                ' Only the first segment reads the family's types from the document; later ones
                ' copy its arrays, which relies on the j=1 pass having already filled
                ' firstRevitProjectLine.
                If j = 1 Then
                    ExportFamilyTypesAsSectionAndAutoSections(familyInstance, RevitProjectLines(NumberRevitProjectLines))
                Else
                    DuplicateSectionAndAutoSections(RevitProjectLines(firstRevitProjectLine), RevitProjectLines(NumberRevitProjectLines))
                End If

                ' Set after the section step, because both section routines replace Section and
                ' would overwrite an earlier MatNo.
                RevitProjectLines(NumberRevitProjectLines).Section.MatNo = material

                Dim iOffset As Double = 0
                Dim jOffset As Double = 0
                Dim iOffsetY As Double = 0
                Dim jOffsetY As Double = 0
                ' GetFrameCardinalPoint returns the cardinal point and fills the four offsets
                ' ByRef; it depends only on the instance, so every segment gets the same values.
                Dim cardPoint As Integer = GetFrameCardinalPoint(familyInstance, iOffset, iOffsetY, jOffset, jOffsetY)

                With RevitProjectLines(NumberRevitProjectLines).AutoSections(0)

                    .NumberParameters = 5

                    ' Indices 0 to 5 exist but only 1 to 5 are named, matching NumberParameters =
                    ' 5; these go into AutoSections(0), the slot whose name holds the family name
                    ' rather than a type.
                    .Parameters = New rvtParameter(5) {}

                    .Parameters(1).Name = "Cardinal Point"
                    .Parameters(1).LValue = cardPoint

                    .Parameters(2).Name = "Offset I"
                    .Parameters(2).DValue = iOffset

                    .Parameters(3).Name = "Offset J"
                    .Parameters(3).DValue = jOffset

                    .Parameters(4).Name = "OffsetY I"
                    .Parameters(4).DValue = iOffsetY

                    .Parameters(5).Name = "OffsetY J"
                    .Parameters(5).DValue = jOffsetY

                End With
            Next

            ' Camber and stud count are stored only when the member became a single segment; Val
            ' takes the leading number of the string, giving 0 when there is none.
            If (firstRevitProjectLine = lastRevitProjectLine) Then
                ' only one revit project line
                Dim param As Parameter = familyInstance.Parameter(BuiltInParameter.STRUCTURAL_CAMBER)
                If (param IsNot Nothing) Then
                    RevitProjectLines(firstRevitProjectLine).CamberSize = Val(param.AsString)
                End If
                param = familyInstance.Parameter(BuiltInParameter.STRUCTURAL_NUMBER_OF_STUDS)
                If param IsNot Nothing Then
                    RevitProjectLines(firstRevitProjectLine).NumberOfstuds = Val(param.AsString)
                End If
            End If
            ' Start or bottom releases go into the first segment's IR and end or top releases into
            ' the last one's; for a one-segment member both land in the same array. Other
            ' structural types get no releases, so slots 1 to 6 stay 0.
            Select Case familyInstance.StructuralType
                Case StructuralType.Column
                    ' LHS = bottom end of the framing member
                    Call GetColumnBottomReleases(model, RevitProjectLines(firstRevitProjectLine).IR)
                    Call GetColumnTopReleases(model, RevitProjectLines(lastRevitProjectLine).IR)
                Case StructuralType.Beam, StructuralType.Brace
                    ' LHS = I end of the framing member
                    Call GetStartFrameReleases(model, RevitProjectLines(firstRevitProjectLine).IR)
                    Call GetEndFrameReleases(model, RevitProjectLines(lastRevitProjectLine).IR)
                Case Else
            End Select

            ' A head or tail curve is used only when exactly one is reported. The generic
            ' RigidLink list is a fallback for an end not yet linked, and only when it holds
            ' exactly two curves, taking element 0 for the start and element 1 for the end.
            Dim startLinkCreated As Boolean = False
            Dim startRigidLink = model.GetCurves(AnalyticalCurveType.RigidLinkHead)
            If startRigidLink IsNot Nothing AndAlso startRigidLink.Count = 1 Then
                startLinkCreated = ExportStartRigidLink(RevitProjectLines(firstRevitProjectLine), startRigidLink(0))
            End If

            Dim endLinkCreated As Boolean = False
            Dim endLinkPresent = model.GetCurves(AnalyticalCurveType.RigidLinkTail)
            If endLinkPresent IsNot Nothing AndAlso endLinkPresent.Count = 1 Then
                endLinkCreated = ExportEndRigidLink(RevitProjectLines(lastRevitProjectLine), endLinkPresent(0))
            End If

            Dim links = model.GetCurves(AnalyticalCurveType.RigidLink)
            If links.Count = 2 Then
                If Not startLinkCreated Then startLinkCreated = ExportStartRigidLink(RevitProjectLines(firstRevitProjectLine), links(0))
                If Not endLinkCreated Then endLinkCreated = ExportEndRigidLink(RevitProjectLines(lastRevitProjectLine), links(1))

            End If

        Catch ex As Exception
            AddWarning(ex.Message, familyInstance.Id.IntegerValue, "export framing member")
            Return False
        End Try

        If NumberRevitProjectLines = 1 Or NumberRevitProjectLines Mod 5 = 0 Or NumberRevitProjectLines = MaxRevitLines Then
            sForm.lstActivity.Items.Item(4) = "  Total Frames Processed...(" & Trim(Str(NumberRevitProjectLines)) & "/" & Trim(Str(MaxRevitLines)) & ")"
            sForm.lstActivity.Refresh()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the ordered points whose consecutive pairs become segments, or Nothing when the
    ''' model has no active curves. Arc handling takes precedence over the active-curve count.
    ''' </summary>
    Private Function GetFamilyInstancePoints(ByVal model As AnalyticalModel, ByRef arcNo As Integer) As List(Of XYZ)
        If model Is Nothing Then Return Nothing

        Dim modelCurves As IList(Of Curve) = model.GetCurves(AnalyticalCurveType.ActiveCurves)
        If (modelCurves Is Nothing) OrElse (modelCurves.Count = 0) Then
            Return Nothing
        End If

        Dim nonLinearCurves As IList(Of Curve) = model.GetCurves(AnalyticalCurveType.NonLinearCurves)


        ' True only when the non-linear curve list holds exactly one curve and that curve is an
        ' Arc.
        Dim oneArcPresent = If(nonLinearCurves IsNot Nothing AndAlso nonLinearCurves.Count = 1 AndAlso TypeOf nonLinearCurves(0) Is Arc, True, False)

        Dim pts As List(Of XYZ)
        ' With several active curves and no single arc, each curve is tessellated and its points
        ' appended in list order.
        If (modelCurves.Count > 1) And Not oneArcPresent Then
            pts = New List(Of XYZ)()
            For Each modelCurve As Curve In modelCurves
                pts.AddRange(modelCurve.Tessellate())
            Next modelCurve

        Else
            Dim modelCurve As Curve = modelCurves(0)
            ' A single straight line yields just its two end points, so the member becomes one
            ' segment.
            If (TypeOf modelCurve Is Line) And Not oneArcPresent Then
                Dim pt1 = modelCurve.GetEndPoint(0)
                Dim pt2 = modelCurve.GetEndPoint(1)
                pts = New List(Of XYZ) From {pt1, pt2}
            Else
                ' A single arc is replaced by its tessellated points and registered through
                ' ImportOneArc, whose number is passed back in arcNo.
                If oneArcPresent Then
                    pts = New List(Of XYZ)(nonLinearCurves(0).Tessellate())
                    Dim arc As Arc = TryCast(nonLinearCurves(0), Arc)
                    arcNo = ImportOneArc(arc)

                Else
                    ' Any other single curve is approximated by its tessellation with no arc
                    ' number, so arcNo stays 0.
                    pts = New List(Of XYZ)(modelCurve.Tessellate())
                End If

            End If
        End If

        Return pts
    End Function

    Private Sub SetRvtLineEndPoints(ByRef rline As rvtLines, ByVal pt1 As Autodesk.Revit.DB.XYZ, ByVal pt2 As Autodesk.Revit.DB.XYZ, ByVal isStart As Boolean, ByVal isEnd As Boolean)
        rline.x1 = pt1.X
        rline.y1 = pt1.Y
        rline.z1 = pt1.Z
        rline.x2 = pt2.X
        rline.Y2 = pt2.Y
        rline.z2 = pt2.Z
    End Sub

    ''' <summary>
    ''' Tries, in order, a point-based location's rotation, the bend-direction angle, a parameter
    ''' found by name, and the instance rotation, and returns 0 if none is found.
    ''' </summary>
    Private Function GetFramingMemberRotation(ByVal famInstance As FamilyInstance) As Double
        Dim lp = TryCast(famInstance.Location, LocationPoint)
        If (lp IsNot Nothing) Then
            Return lp.Rotation
        End If

        Dim rotationParameter As Autodesk.Revit.DB.Parameter = famInstance.Parameter(BuiltInParameter.STRUCTURAL_BEND_DIR_ANGLE)
        If (rotationParameter IsNot Nothing) Then
            Return rotationParameter.AsDouble()
        End If

        ' either we did not find a rotation parameter or we need to look for a string match
        Dim param As String = strAngle
        ' For a Simplified Chinese Revit session the parameter name is taken from the resource
        ' file instead of strAngle.
        If (CurrentRevitLanguage = LanguageType.Chinese_Simplified) Then
            param = My.Resources.strAngle
        End If

        rotationParameter = famInstance.LookupParameter(param)
        If (rotationParameter IsNot Nothing) Then
            Return rotationParameter.AsDouble()
        End If

        rotationParameter = famInstance.Parameter(BuiltInParameter.INSTANCE_ROTATION_PARAM)
        If (rotationParameter IsNot Nothing) Then
            Return rotationParameter.AsDouble()
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Truss members are left untouched. Otherwise the three rotation sources are tried in a
    ''' different order from GetFramingMemberRotation: bend-direction angle, instance rotation, then
    ''' the named parameter.
    ''' </summary>
    Friend Sub SetFramingMemberRotation(ByVal famInstance As FamilyInstance, ByVal rot As Double, ByVal logIt As Boolean)
        If IsATrussMember(famInstance.Id) Then
        Else
            Dim eps As Double = 0.001
            Dim gotIt = False
            Dim rotationParameter As Autodesk.Revit.DB.Parameter = famInstance.Parameter(BuiltInParameter.STRUCTURAL_BEND_DIR_ANGLE)
            Dim oldVal As Double = 0

            If (rotationParameter IsNot Nothing) Then
                oldVal = rotationParameter.AsDouble()
                ' A parameter is accepted if it is writable, or if it is a Double that already
                ' equals rot within eps, because a read-only value that needs no change can still
                ' end the search.
                gotIt = Not rotationParameter.IsReadOnly Or ((rotationParameter.StorageType = StorageType.Double) And Math.Abs(oldVal - rot) < eps)
            End If

            If Not gotIt Then
                ' but no parameter was found
                rotationParameter = famInstance.Parameter(BuiltInParameter.INSTANCE_ROTATION_PARAM)
                If (rotationParameter IsNot Nothing) Then
                    oldVal = rotationParameter.AsDouble()
                    gotIt = Not rotationParameter.IsReadOnly Or ((rotationParameter.StorageType = StorageType.Double) And Math.Abs(oldVal - rot) < eps)
                End If

            End If
            If Not gotIt Then
                Dim pStr As String = strAngle
                If (CurrentRevitLanguage = LanguageType.Chinese_Simplified) Then
                    pStr = My.Resources.strAngle
                End If
                rotationParameter = famInstance.LookupParameter(pStr)
                If rotationParameter IsNot Nothing Then
                    oldVal = rotationParameter.AsDouble()
                    gotIt = Not rotationParameter.IsReadOnly Or ((rotationParameter.StorageType = StorageType.Double) And Math.Abs(oldVal - rot) < eps)
                End If

            End If

            ' Reached when none of the three sources exists or qualifies; a warning is added and
            ' nothing is changed.
            If Not gotIt Then
                ' we have failed so catch it now (to give someone the opportuniy to fix it
                AddWarning("", famInstance.Id.IntegerValue, "Unable to set member rotation")
                Return
            End If

            Dim doneStuff As Boolean = False
            oldVal = rotationParameter.AsDouble()
            ' Angles that differ by a full turn count as equal. Example: oldVal 6.2832 and rot 0
            ' differ by about 2π, so the method returns without writing.
            If (Math.Abs(oldVal - rot) < eps) Or (Math.Abs(oldVal - rot - 2 * Math.PI) < eps) Or (Math.Abs(oldVal - rot + 2 * Math.PI) < eps) Then
                Return
            End If


            ' doneStuff is passed ByRef to SetDoubleParameter; a False result adds a warning and
            ' stops before anything is logged.
            If Not RevitDBUtils.SetDoubleParameter(rotationParameter, rot, eps, doneStuff) Then
                ' meaning that it cannot be set
                AddWarning("", famInstance.Id.IntegerValue, "Unable to set member rotation")
                Return
            End If

            ' The logged change is in degrees. Example: oldVal 0 and rot π/2 give v = 90.
            Dim v As Double = (rot - oldVal) * 180.0 / Math.PI
            If (logIt) Then
                LogChange("Rotated Framing member", famInstance.Id, "by " & v.ToString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the current line's AutoSections with every type of the instance's family and sets
    ''' Section to the type the instance uses. It writes RevitProjectLines(NumberRevitProjectLines)
    ''' directly, so the caller must pass that entry.
    ''' </summary>
    Private Sub ExportFamilyTypesAsSectionAndAutoSections(ByVal familyInstance As FamilyInstance, ByRef rLine As rvtLines)
        Dim ad As Document = pApplication.ActiveUIDocument.Document
        Dim fa As Family = familyInstance.Symbol.Family
        Dim hasStruSection As Boolean = fa.HasStructuralSection()

        Dim idc As ICollection(Of ElementId) = fa.GetFamilySymbolIds()
        Dim entNo As Integer = idc.Count

        ' Arrays hold count+1 entries: slot 0 is named after the family and slots 1 to count hold
        ' the types in collection order.
        RevitProjectLines(NumberRevitProjectLines).AutoSectionNames = New String(entNo) {}
        RevitProjectLines(NumberRevitProjectLines).AutoSections = New rvtSection(entNo) {}
        RevitProjectLines(NumberRevitProjectLines).NumberAutoSections = entNo

        RevitProjectLines(NumberRevitProjectLines).AutoSectionNames(0) = ImperialFamilyOrParameterName(fa.Name)
        entNo = 1
        For Each symbolId As ElementId In idc
            Dim ele As Element = ad.GetElement(symbolId)
            Dim member As FamilySymbol = TryCast(ele, FamilySymbol)
            ' skip an element which is not a FamilySymbol of this family
            If (member Is Nothing) Then Continue For
            RevitProjectLines(NumberRevitProjectLines).AutoSectionNames(entNo) = Trim(member.Name)
            RevitProjectLines(NumberRevitProjectLines).AutoSections(entNo).Name = Trim(member.Name)
            RevitProjectLines(NumberRevitProjectLines).AutoSections(entNo).ID = member.Id.IntegerValue
            ImportOneSectionParameters(RevitProjectLines(NumberRevitProjectLines).AutoSections(entNo), member)

            ' The used type is matched by trimmed name; if no name matches, Section is left
            ' unchanged.
            If Trim(member.Name) = familyInstance.Symbol.Name Then
                RevitProjectLines(NumberRevitProjectLines).Section = RevitProjectLines(NumberRevitProjectLines).AutoSections(entNo)
            End If
            entNo += 1
        Next
    End Sub

    ''' <summary>
    ''' Copies the first segment's section arrays into another segment's new arrays of the same
    ''' size. The loop runs 0 to high inclusive because the arrays were declared with high as their
    ''' upper bound.
    ''' </summary>
    Private Sub DuplicateSectionAndAutoSections(ByVal rlineSource As rvtLines, ByRef rlineTarget As rvtLines)
        Dim high As Integer = rlineSource.NumberAutoSections
        rlineTarget.NumberAutoSections = rlineSource.NumberAutoSections

        rlineTarget.AutoSectionNames = New String(high) {}
        rlineTarget.AutoSections = New rvtSection(high) {}
        Dim i As Integer
        For i = 0 To high
            rlineTarget.AutoSectionNames(i) = rlineSource.AutoSectionNames(i)
            rlineTarget.AutoSections(i) = rlineSource.AutoSections(i)
        Next i
        rlineTarget.Section = rlineSource.Section
    End Sub

    Private Function ExportStartRigidLink(ByRef revitLine As rvtLines, ByVal rigidLink As Curve) As Boolean
        If rigidLink Is Nothing Then
            Return False
        End If

        ' create the start and end rigid link for this member
        Dim tolerance As Double = 0.008333333333333333
        Dim ptS As XYZ = rigidLink.GetEndPoint(0)
        Dim ptE As XYZ = rigidLink.GetEndPoint(1)
        Dim dist1 As Double
        Dim dist2 As Double
        Dim x1 = revitLine.x1
        Dim y1 = revitLine.y1
        Dim z1 = revitLine.z1
        dist1 = Math.Sqrt(Math.Pow(x1 - ptS.X, 2) + Math.Pow(y1 - ptS.Y, 2) + Math.Pow(z1 - ptS.Z, 2))
        dist2 = Math.Sqrt(Math.Pow(x1 - ptE.X, 2) + Math.Pow(y1 - ptE.Y, 2) + Math.Pow(z1 - ptE.Z, 2))
        If dist1 < tolerance And dist2 < tolerance Then
            ' if both points are already coincident - do nothing
            Return False
        End If

        ' else - do a rigd link
        revitLine.RigidLinkI.alive = True
        If dist1 < dist2 Then
            revitLine.x1 = ptE.X
            revitLine.y1 = ptE.Y
            revitLine.z1 = ptE.Z
            revitLine.RigidLinkI.x1 = ptE.X
            revitLine.RigidLinkI.y1 = ptE.Y
            revitLine.RigidLinkI.z1 = ptE.Z

            revitLine.RigidLinkI.x2 = ptS.X
            revitLine.RigidLinkI.y2 = ptS.Y
            revitLine.RigidLinkI.z2 = ptS.Z
        Else
            revitLine.x1 = ptS.X
            revitLine.y1 = ptS.Y
            revitLine.z1 = ptS.Z
            revitLine.RigidLinkI.x1 = ptS.X
            revitLine.RigidLinkI.y1 = ptS.Y
            revitLine.RigidLinkI.z1 = ptS.Z

            revitLine.RigidLinkI.x2 = ptE.X
            revitLine.RigidLinkI.y2 = ptE.Y
            revitLine.RigidLinkI.z2 = ptE.Z
        End If
        Return True


    End Function

    ''' <summary>
    ''' Mirrors ExportStartRigidLink at the J end: it measures from (x2, Y2, z2), writes RigidLinkJ,
    ''' and moves the J end to the link end farther from it.
    ''' </summary>
    Private Function ExportEndRigidLink(ByRef revitLine As rvtLines, ByVal rigidLink As Curve) As Boolean
        If rigidLink Is Nothing Then
            Return False
        End If
        ' create the start and end rigid link for this member
        Dim tolerance As Double = 0.008333333333333333
        Dim ptS As XYZ = rigidLink.GetEndPoint(0)
        Dim ptE As XYZ = rigidLink.GetEndPoint(1)
        Dim dist1 As Double
        Dim dist2 As Double
        Dim x2 = revitLine.x2
        Dim y2 = revitLine.Y2
        Dim z2 = revitLine.z2
        dist1 = Math.Sqrt(Math.Pow(x2 - ptS.X, 2) + Math.Pow(y2 - ptS.Y, 2) + Math.Pow(z2 - ptS.Z, 2))
        dist2 = Math.Sqrt(Math.Pow(x2 - ptE.X, 2) + Math.Pow(y2 - ptE.Y, 2) + Math.Pow(z2 - ptE.Z, 2))
        If dist1 < tolerance And dist2 < tolerance Then
            ' if both points are already coincident - do nothing
            Return False
        End If

        ' else - do a rigid link
        revitLine.RigidLinkJ.alive = True
        If dist1 < dist2 Then
            revitLine.x2 = ptE.X
            revitLine.Y2 = ptE.Y
            revitLine.z2 = ptE.Z
            revitLine.RigidLinkJ.x1 = ptE.X
            revitLine.RigidLinkJ.y1 = ptE.Y
            revitLine.RigidLinkJ.z1 = ptE.Z

            revitLine.RigidLinkJ.x2 = ptS.X
            revitLine.RigidLinkJ.y2 = ptS.Y
            revitLine.RigidLinkJ.z2 = ptS.Z
        Else
            revitLine.x2 = ptS.X
            revitLine.Y2 = ptS.Y
            revitLine.z2 = ptS.Z
            revitLine.RigidLinkJ.x1 = ptS.X
            revitLine.RigidLinkJ.y1 = ptS.Y
            revitLine.RigidLinkJ.z1 = ptS.Z

            revitLine.RigidLinkJ.x2 = ptE.X
            revitLine.RigidLinkJ.y2 = ptE.Y
            revitLine.RigidLinkJ.z2 = ptE.Z
        End If
        Return True
    End Function

#Region "column releases"
    ''' <summary>
    ''' Maps the start-release type to six flags, three force and three moment, in FX, FY, FZ, MX,
    ''' MY, MZ order: 0 gives all zeros, 1 frees the three moments, 2 frees MY and MZ, and 3 reads
    ''' each flag from its own parameter.
    ''' </summary>
    Friend Function GetColumnBottomReleasesList(ByVal elem As Element) As List(Of Integer)
        ' Static lists are created once and the same instances are returned on every call, so
        ' callers must only read them.
        Static restrained As New List(Of Integer) From {0, 0, 0, 0, 0, 0}
        Static pinnedAbout2 As New List(Of Integer) From {0, 0, 0, 1, 1, 1}
        Static freeAbout2 As New List(Of Integer) From {0, 0, 0, 0, 1, 1}
        Try
            Select Case elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).AsInteger
                Case 0 'rigid
                    Return restrained
                Case 1 'Pinned
                    Return pinnedAbout2
                Case 2 'Move about axis
                    Return freeAbout2
                Case 3
                    Dim rList = New List(Of Integer)(6)
                    rList.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_FX).AsInteger)
                    rList.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_FY).AsInteger)
                    rList.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_FZ).AsInteger)
                    rList.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MX).AsInteger)
                    rList.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MY).AsInteger)
                    rList.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MZ).AsInteger)
                    Return rList
                ' Any other release type adds a warning and returns Nothing, which
                ' GetColumnBottomReleases treats as no releases.
                Case Else
                    AddWarning("release code out of range", elem.Id.IntegerValue, "retrieve Revit column releases")
                    Return Nothing
            End Select
        Catch ex As Exception
            AddWarning(ex.Message, elem.Id.IntegerValue, "retrieve Revit column releases")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds the six flags into IR slots 1 to 6, leaving slot 0 for the arc number. Because it adds
    ''' rather than assigns, values already in those slots are kept and summed.
    ''' </summary>
    Private Sub GetColumnBottomReleases(ByVal elem As Element, ByRef IR As Integer())
        Dim restrained As List(Of Integer) = GetColumnBottomReleasesList(elem)
        If restrained Is Nothing Then
            Return
        End If
        Dim i As Integer
        For i = 1 To 6
            IR(i) += restrained(i - 1)
        Next

    End Sub
#End Region

End Module
