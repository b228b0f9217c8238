' Applies imported analysis line data (rvtLines) to existing Revit structural columns and framing:
' location and levels, section type, cardinal-point justification, level offsets, end releases,
' rotation and rigid end offsets, and it loads column family types. Each Update routine works on
' one family instance. Where a member spans two lines, the first line supplies bottom or start
' data and the last line supplies top or end data, and the reversed or upsideDown flags pick which
' end of each line applies. The release routines share one pattern: compute a release type code,
' compare it with the stored value, set the type, and write six individual components only when
' the code is 3. Failures are mostly caught and reported through modLogFile.AddWarning with the
' element id, while LogChange runs only when logIt is set and a parameter actually changed; all
' edits change the document, so they need an open Revit transaction.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Partial Module modImport
    ''' <summary>
    ''' Moves a column so it spans from the bottom of ZENLELIXLine1 to the top of zenlelixLine2,
    ''' then resets its base and top levels and offsets. Returns False if the column stays pinned,
    ''' either level is not found, it has no location, or an exception occurs; otherwise it returns
    ''' True.
    ''' </summary>
    Private Function UpdateOneColumnLocation(fam As FamilyInstance, ZENLELIXLine1 As rvtLines, zenlelixLine2 As rvtLines, bottomSpliceHeight As Double, topSpliceHeight As Double) As Boolean
        Try
            ' A pinned element cannot be moved, so the column is unpinned first. The second check
            ' catches an unpin that did not take effect, and the column is then left as it is.
            If fam.Pinned Then
                fam.Pinned = False
            End If
            If fam.Pinned Then
                Return False
            End If

            Dim VerticalColumn As Boolean = isETABSVerticalColumn(ZENLELIXLine1)
            Dim ColSlanted As Boolean = MakeRevitColumnSlanted(fam, Not VerticalColumn)
            ' Inverted means the first line runs downward. For example, if line1 has z 12→0 and
            ' line2 has z 12→24, then SAPMinZ is 0, SAPMaxZ is 24 and inverted is True. The bottom
            ' comes only from the first line and the top only from the last line.
            Dim SAPSect1LocationInverted = ZENLELIXLine1.z1 > ZENLELIXLine1.z2
            Dim SAPMinZ = Math.Min(ZENLELIXLine1.z1, ZENLELIXLine1.z2)
            Dim SAPMaxZ = Math.Max(zenlelixLine2.z1, zenlelixLine2.z2)

            Dim newbaseLevel As Level = GetStoryLevelForSAPImport(SAPMinZ, True)
            Dim newTopLevel As Level = GetStoryLevelForSAPImport(SAPMaxZ, False)

            ' Splice heights shift the member ends away from the line ends. For example, SAPMinZ 0
            ' with bottomSpliceHeight 0.5 gives bottomElevation 0.5. These elevations are used
            ' only after the location has been written.
            Dim bottomElevation As Double = SAPMinZ + bottomSpliceHeight
            Dim topElevation As Double = SAPMaxZ + topSpliceHeight
            ' This check runs before the location is edited, so a missing level leaves the
            ' column's position unchanged.
            If newbaseLevel Is Nothing Or newTopLevel Is Nothing Then
                Return False
            End If
            Dim loc = fam.Location
            If loc Is Nothing Then
                Return False
            ElseIf TypeOf (loc) Is LocationPoint Then
                ' A point-based column is placed at the lower end of the first line: OffsetPoint2
                ' when that line is inverted, otherwise OffsetPoint1.
                Dim pt As XYZ = If(SAPSect1LocationInverted, ZENLELIXLine1.OffsetPoint2, ZENLELIXLine1.OffsetPoint1)
                Dim locPoint = TryCast(loc, LocationPoint)

                locPoint.Point = pt
            ElseIf TypeOf (loc) Is LocationCurve Then
                Dim locCurve = TryCast(fam.Location, LocationCurve)

                ' A curve-based column gets one curve built from both lines, so a member split
                ' across two lines becomes a single Revit member.
                Dim c As Curve = CreateRevitSlantedColumnCurve(ZENLELIXLine1, zenlelixLine2)

                locCurve.Curve = c
            End If

            ' Levels and offsets are set after the location, so they apply to the moved element.
            SetColumnLevelandOffsetParameters(fam, newbaseLevel, newTopLevel, topElevation, bottomElevation)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Routes section assignment by ltype: 1 goes to the column setter, 2 to the beam setter and 3
    ''' to the brace setter, and any other value does nothing. Exceptions are logged together with
    ''' the section name.
    ''' </summary>
    Private Sub UpdateOneFrameSection(ZENLELIXSectionName As String, ltype As Integer, memb As FamilyInstance, logIt As Boolean)
        Try
            ' Members that IsATrussMember reports are sent to the brace setter, whatever ltype was
            ' passed.
            If IsATrussMember(memb.Id) Then
                ltype = 3  'don't do anything with braces/beams that ZENLELIX has modeled as truss
            End If
            Select Case ltype
                Case 1 ' Column
                    SetOneColumnSection(memb, ZENLELIXSectionName, logIt)
                Case 2 ' Beam
                    SetOneBeamSection(memb, ZENLELIXSectionName, logIt)
                Case 3 ' Brace
                    SetOneBraceSection(memb, ZENLELIXSectionName, logIt)
                Case Else
            End Select
        Catch ex As Exception
            modLogFile.AddWarning(ex.Message, memb.Id.IntegerValue, "assign '" & ZENLELIXSectionName & "'.")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the cardinal point from parameter 1 of the line's first auto section and converts it
    ''' into Revit Z and Y justification. It acts only when that section has at least three
    ''' parameters and parameter 1 is named "Cardinal Point"; otherwise nothing changes. An empty
    ''' AutoSections collection throws, and the exception is caught and logged below.
    ''' </summary>
    Private Sub UpdateOneFrameCardinalPoint(OneLine As rvtLines, ByRef famInstance As FamilyInstance, logIt As Boolean)
        Dim zDir As Integer = 0
        Dim latDir As Integer = 0
        Dim isBeam As Boolean = True

        Dim famParam As Parameter = famInstance.Parameter(BuiltInParameter.YZ_JUSTIFICATION)
        Dim allowJoin As Integer = If(famParam Is Nothing OrElse famParam.AsInteger() <> 1, 0, 1)
        If allowJoin Then
            isBeam = False
        End If
        Try
            With OneLine.AutoSections(0)
                If .NumberParameters >= 3 Then
                    If .Parameters(1).Name = "Cardinal Point" Then

                        ' Revit does not allow automatic sloped columns, but allows slopped beams
                        ' in Revt 2015, columns can have vertical and horizonal join (positioning) but beams can also have perpindicular (left-right) and parallel (Start-end)
                        ' so retrieve ZENLELIX cardinal pt number and convert to vertical justification and horizontal justification for columns, or vert justification and join orientation (perpend/Parallel)
                        GetFrameZDirAndlatDirFromCardinalPoint(.Parameters(1).LValue, zDir, latDir)

                        ' vertical justification: Top(0), Origin(1), Bottom(3), center(5)
                        Dim currentValue As Integer = 0
                        ' Z justification is overwritten with zDir only when its current value is
                        ' not 3, so a member already at 3 keeps it. Y justification is written in
                        ' every case that reaches this point.
                        RevitDBUtils.GetIntegerParameter(famInstance, BuiltInParameter.Z_JUSTIFICATION, currentValue)
                        Dim updated As Boolean
                        If currentValue <> 3 Then
                            RevitDBUtils.SetIntegerParameter(famInstance, BuiltInParameter.Z_JUSTIFICATION, zDir, updated)
                            If logIt And updated Then
                                modLogFile.LogChange("Changed Beam vertical justification", famInstance.Id, "")
                            End If
                        End If

                        Dim updated2 As Boolean
                        RevitDBUtils.SetIntegerParameter(famInstance, BuiltInParameter.Y_JUSTIFICATION, latDir, updated2)
                        If logIt And updated2 Then
                            modLogFile.LogChange("Changed Beam horizontal justification", famInstance.Id, "")
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            modLogFile.AddWarning(ex.Message, famInstance.Id.IntegerValue, "set cardinal point or member offsets")
        End Try
    End Sub

    ''' <summary>
    ''' Sets a beam's start and end level offsets from its end elevations measured against
    ''' BottomLevelElevation, then applies cardinal-point justification. A Nothing element returns
    ''' at once.
    ''' </summary>
    Sub UpdateOneFrameCardinalPointsAndOffsetsForBeam(OneLine As rvtLines, ByRef Elem As FamilyInstance, BottomLevelElevation As Double, z0 As Double, z1 As Double, logIt As Boolean)
        If Elem Is Nothing Then
            Return
        End If

        Dim zDir As Integer = 0
        Dim latDir As Integer = 0
        ' 1/10/12 = 1/120 ≈ 0.0083 ft, which is a tenth of an inch in Revit's internal feet.
        ' Smaller differences count as zero, and the offset parameter is then left as it is rather
        ' than being reset to 0.
        Dim zeroThreshhold = 1 / 10 / 12

        ' if beam and points are different than levels, update instance parameters to match
        If Math.Abs(z0 - BottomLevelElevation) > zeroThreshhold Then
            ' For example, z0 10.5 with BottomLevelElevation 10 differs by 0.5, which is above the
            ' threshold, so the start offset is set to 0.5. A missing parameter is skipped
            ' silently, and a read-only one is logged.
            Dim tParam As Parameter = Elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_ELEVATION)
            If tParam Is Nothing Then
            ElseIf tParam.IsReadOnly Then
                modLogFile.AddWarning("Parameter is read only ", Elem.Id.IntegerValue, "set 'Start Level Offset'")
            Else
                tParam.Set(z0 - BottomLevelElevation)
            End If

        End If

        ' The end is handled the same way using z1, and both offsets are measured from the same
        ' bottom level.
        If Math.Abs(z1 - BottomLevelElevation) > zeroThreshhold Then
            Dim tParam As Parameter = Elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END1_ELEVATION)
            If tParam Is Nothing Then
            ElseIf tParam.IsReadOnly Then
                modLogFile.AddWarning("Parameter is read only ", Elem.Id.IntegerValue, "set 'End Level Offset'")
            Else
                tParam.Set(z1 - BottomLevelElevation)
            End If
        End If

        ' Justification is applied after the offsets, and it runs even when neither offset was
        ' changed.
        UpdateOneFrameCardinalPoint(OneLine, Elem, logIt)

    End Sub
    ''' <summary>
    ''' Cardinal points 1–9 form a 3×3 grid. Points 1–3 give zDir 3, points 4–6 give zDir 1 and
    ''' points 7–9 give zDir 0, and within each row latDir steps through 0, 1 and 3. For example, 6
    ''' gives latDir 3 and zDir 1. Point 10 gives 2 and 2, and any other value, including 0, gives 1
    ''' and 1.
    ''' </summary>
    Private Sub GetFrameZDirAndlatDirFromCardinalPoint(InCardinalPoint As Integer, ByRef zDir As Integer, ByRef latDir As Integer)
        Select Case InCardinalPoint
            Case 1
                latDir = 0
                zDir = 3
            Case 2
                latDir = 1
                zDir = 3
            Case 3
                latDir = 3
                zDir = 3
            Case 4
                latDir = 0
                zDir = 1
            Case 5
                latDir = 1
                zDir = 1
            Case 6
                latDir = 3
                zDir = 1
            Case 7
                latDir = 0
                zDir = 0
            Case 8
                latDir = 1
                zDir = 0
            Case 9
                latDir = 3
                zDir = 0
            Case 10 ' centroid is defined as 5,5 so change to 1,1 = centroid
                latDir = 2
                zDir = 2
            Case Else
                latDir = 1
                zDir = 1
        End Select
    End Sub
    ''' <summary>
    ''' Column version of the release update. Bottom releases come from FirstLine and top releases
    ''' from lastLine, and truss members are skipped entirely.
    ''' </summary>
    Sub UpdateOneColumnEndReleases(FirstLine As rvtLines, lastLine As rvtLines, upsideDown1 As Boolean, upsideDown2 As Boolean, Elem As FamilyInstance, logIt As Boolean)
        If IsATrussMember(Elem.Id) Then
            Return
        End If


        Dim myStartLevelZOffset As Integer = 0
        Dim startRel As List(Of Integer)
        ' When upsideDown1 is set, the first line's EndReleases become the column bottom. When
        ' upsideDown2 is set, the last line's StartReleases become the top.
        startRel = If(upsideDown1, FirstLine.EndReleases, FirstLine.StartReleases)
        Dim endRel As List(Of Integer)
        endRel = If(upsideDown2, lastLine.StartReleases, lastLine.EndReleases)

        Dim lineType As Integer = FirstLine.LineType
        ' Release parameters are written to the analytical model when one exists, and to the
        ' family instance otherwise.
        Dim analyticalModel As AnalyticalModel = Elem.GetAnalyticalModel()
        Dim setOn As Element = Elem
        If Not analyticalModel Is Nothing Then
            setOn = analyticalModel
        End If

        Try
            ' If the parameter is missing, calling AsInteger on Nothing throws, and the Catch
            ' below logs it as a warning.
            Dim startCol = setOn.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE).AsInteger
            Dim startReleasesRvt = ComputeReleasesRevitType(startRel)
            ' When the stored type is already 3 and the stored components equal the wanted list,
            ' the code is kept at 3 instead of being recomputed. For example, {0,0,0,1,1,1} would
            ' give 1, but it stays at 3, so the type is not switched away from user-defined.
            If startCol = 3 Then
                Dim rels = GetColumnBottomReleasesList(setOn)
                If rels.SequenceEqual(startRel) Then
                    startReleasesRvt = 3
                End If
            End If
            ' The type is written only when it differs. Re-reading it afterwards makes the check
            ' below use the value Revit actually stored.
            If Not startCol = startReleasesRvt Then

                Dim updated1 As Boolean
                If Not RevitDBUtils.SetIntegerParameter(setOn, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE, startReleasesRvt, updated1) Then
                    modLogFile.AddWarning("", Elem.Id.IntegerValue, "Unable to set column bottom releases")
                Else
                    startCol = setOn.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE).AsInteger
                    If logIt And updated1 Then
                        modLogFile.LogChange("Changed Column bottom releases", Elem.Id, "")
                    End If
                End If
            End If

            ' Individual components are written only when both the wanted code and the stored code
            ' are 3. If the type write failed, startCol keeps its old value, and this step is
            ' skipped unless that old value was 3.
            If startReleasesRvt = 3 And startCol = 3 Then
                If Not SetRevitUserBottomReleases(setOn, startRel, logIt) Then
                    modLogFile.AddWarning("", Elem.Id.IntegerValue, "Unable to set column bottom releases")
                End If
            End If
            'DEAL WITH END
            Dim c = setOn.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE).AsInteger
            Dim releasetype As Integer
            'were previous release commands user defined
            releasetype = ComputeReleasesRevitType(endRel)
            ' The top end follows the same keep-if-unchanged rule as the bottom, using the stored
            ' top components.
            If c = 3 Then
                'is this different from last time? if not, just leave it alone to benefit from shortcuts
                Dim endrelsLast = GetColumnTopReleasesList(setOn)
                If endrelsLast.SequenceEqual(endRel) Then
                    releasetype = 3
                End If
            End If
            If Not c = releasetype Then
                'set the main parameter
                Dim updated2 As Boolean
                If Not RevitDBUtils.SetIntegerParameter(setOn, BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE, releasetype, updated2) Then
                    modLogFile.AddWarning("", Elem.Id.IntegerValue, "Unable to set column top releases")
                Else
                    'recompute this parameter
                    c = setOn.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE).AsInteger
                    If logIt And updated2 Then
                        modLogFile.LogChange("Changed Column top releases", Elem.Id, "")
                    End If
                End If

            End If
            'release type need not be 3, only importance is that both ends are 3, meaning that both were user entered
            If releasetype = 3 And c = 3 Then
                If Not SetRevitUserTopReleases(setOn, endRel, logIt) Then
                    modLogFile.AddWarning("", Elem.Id.IntegerValue, "Unable to set column top releases")
                End If
            End If
        Catch ex As Exception
            modLogFile.AddWarning(ex.Message, Elem.Id.IntegerValue, "set member releases ")
        End Try

    End Sub
    ''' <summary>
    ''' Framing-member version of the release update, driven by one line. The reversed flag swaps
    ''' both ends together: start takes EndReleases and end takes StartReleases.
    ''' </summary>
    Sub UpdateOneFrameEndReleases(ZenlelixLine As rvtLines, reversed As Boolean, ByRef Elem As FamilyInstance, logIt As Boolean)
        If IsATrussMember(Elem.Id) Then
            Return
        End If
        Dim myStartLevelZOffset As Integer = 0
        Dim startRel As List(Of Integer)
        startRel = If(reversed, ZenlelixLine.EndReleases, ZenlelixLine.StartReleases)
        Dim endRel As List(Of Integer)
        endRel = If(reversed, ZenlelixLine.StartReleases, ZenlelixLine.EndReleases)

        Dim lineType As Integer = ZenlelixLine.LineType
        Dim analyticalModel As AnalyticalModel = Elem.GetAnalyticalModel()
        Dim setOn As Element = Elem
        If Not analyticalModel Is Nothing Then
            setOn = analyticalModel
        End If

        Try
            ' Same sequence as for columns, but using the start and end release parameters. A
            ' missing parameter throws, and the exception is caught and logged.
            Dim startCol = setOn.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).AsInteger
            Dim startReleasesRvt = ComputeReleasesRevitType(startRel)
            ' If the stored type is 3 and its components already match startRel, it stays 3, and
            ' the components are rewritten without changing the type.
            If startCol = 3 Then
                Dim rels = GetStartFrameReleasesList(setOn)
                If rels.SequenceEqual(startRel) Then
                    startReleasesRvt = 3
                End If
            End If
            If Not startCol = startReleasesRvt Then
                Dim updated1 As Boolean
                If Not RevitDBUtils.SetIntegerParameter(setOn, BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE, startReleasesRvt, updated1) Then
                    modLogFile.AddWarning("", Elem.Id.IntegerValue, "Unable to set framing member start releases")
                Else
                    startCol = setOn.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).AsInteger
                    If logIt And updated1 Then
                        modLogFile.LogChange("Changed Framing member start releases", Elem.Id, "")
                    End If
                End If
            End If

            If startReleasesRvt = 3 And startCol = 3 Then
                If Not SetRevitUserStartReleases(setOn, startRel, logIt) Then
                    modLogFile.AddWarning("", Elem.Id.IntegerValue, "Unable to set framing member start releases")
                End If
            End If
            'DEAL WITH END
            Dim c = setOn.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE).AsInteger
            Dim releasetype As Integer
            'were previous release commands USER defined (this behavior assumes that the first time a user model import, the main beam is rewritten, maybe this is not good?)
            releasetype = ComputeReleasesRevitType(endRel)
            ' The end follows the same rule, comparing the stored end components with endRel.
            If c = 3 Then
                'is this different from last time? if not, just leave it alone to benefit from shortcuts
                Dim endrelsLast = GetEndFrameReleaseslist(setOn)
                If endrelsLast.SequenceEqual(endRel) Then
                    releasetype = 3
                End If
            End If
            If Not c = releasetype Then
                'set the main parameter
                Dim updated2 As Boolean
                If Not RevitDBUtils.SetIntegerParameter(setOn, BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE, releasetype, updated2) Then
                    modLogFile.AddWarning("", Elem.Id.IntegerValue, "Unable to set framing member end releases")
                Else
                    'recompute this parameter
                    c = setOn.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE).AsInteger
                    If logIt And updated2 Then
                        modLogFile.LogChange("Changed Framing member end releases", Elem.Id, "")
                    End If
                End If

            End If
            If releasetype = 3 And c = 3 Then
                If Not SetRevitUserEndReleases(setOn, endRel, logIt) Then
                    modLogFile.AddWarning("", Elem.Id.IntegerValue, "Unable to set framing member end releases")
                End If
            End If
        Catch ex As Exception
            modLogFile.AddWarning(ex.Message, Elem.Id.IntegerValue, "set member releases ")
        End Try

    End Sub
    Private Function ComputeReleasesRevitType(someRel As List(Of Integer)) As Integer
        ' Static locals are built once and reused on later calls. They are only compared through
        ' SequenceEqual and are never modified.
        Static _zallFree As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 1, 1, 1}
        Static _zallFixed As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 0, 1, 1}

        ' Unless the file version is 3, an all-zero release list yields 0 (fixed). Any list with a
        ' nonzero entry, or any list in a version 3 file, is compared
        ' with two fixed patterns: {0,0,0,1,1,1} gives 1, {0,0,0,0,1,1} gives 2, and anything else
        ' gives 3. For example, in a version 3 file an all-zero list matches neither pattern and
        ' gives 3, so it is then written component by component. An empty list also reaches 3 in a
        ' version 3 file, and the component writers then fail when indexing it.
        If Not (EXRFileVersionNumber = 3) AndAlso someRel.All(Function(x) x = 0) Then
            Return 0
        ElseIf someRel.SequenceEqual(_zallFree) Then
            Return 1
        ElseIf someRel.SequenceEqual(_zallFixed) Then
            Return 2
        End If
        Return 3
    End Function
    ''' <summary>
    ''' Forces the bottom release type to 3, then writes list entries 0–5 to FX, FY, FZ, MX, MY and
    ''' MZ in that order. AndAlso stops at the first failed write, so later components keep their
    ''' old values and the result is False. A list shorter than six entries throws, which the
    ''' callers catch.
    ''' </summary>
    Private Function SetRevitUserBottomReleases(ByRef elem As Element, startRel As List(Of Integer), logIt As Boolean) As Boolean

        'set flag to start as user then set the individual release flags
        Dim x As Integer = elem.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE).AsInteger

        If Not x = 3 Then
            Dim updatezz As Boolean
            If Not RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE, 3, updatezz) Then
                Return False
            End If
        End If


        Dim updateYZ As Boolean
        Dim updateZY As Boolean
        Dim updateYY As Boolean
        Dim updateXZ As Boolean
        Dim updateXY As Boolean
        Dim updateXX As Boolean
        If Not (RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_FX, startRel(0), updateYZ) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_FY, startRel(1), updateZY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_FZ, startRel(2), updateYY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_MX, startRel(3), updateXZ) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_MY, startRel(4), updateXY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_MZ, startRel(5), updateXX)) Then
            Return False
        Else
            ' Only component changes count toward logging; switching the type to 3 on its own is
            ' not logged here.
            Dim updatedzz As Boolean = updateYZ Or updateZY Or updateYY Or updateXZ Or updateXY Or updateXX
            If logIt And updatedzz Then
                modLogFile.LogChange("Changed Column bottom releases", elem.Id, "")
            End If

            Return True
        End If

    End Function
    ''' <summary>
    ''' Top-end counterpart of SetRevitUserBottomReleases, with the same order, the same
    ''' stop-at-first-failure rule and the same six-entry requirement.
    ''' </summary>
    Private Function SetRevitUserTopReleases(ByRef elem As Element, endRel As List(Of Integer), logIt As Boolean) As Boolean
        Dim x As Integer = elem.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE).AsInteger

        If Not x = 3 Then
            Dim updatezz As Boolean
            If Not RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE, 3, updatezz) Then
                Return False
            End If
        End If

        Dim updateYZ As Boolean
        Dim updateZY As Boolean
        Dim updateYY As Boolean
        Dim updateXZ As Boolean
        Dim updateXY As Boolean
        Dim updateXX As Boolean
        If Not (RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_FX, endRel(0), updateYZ) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_FY, endRel(1), updateZY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_FZ, endRel(2), updateYY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_MX, endRel(3), updateXZ) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_MY, endRel(4), updateXY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_MZ, endRel(5), updateXX)) Then
            Return False
        Else

            Dim updated As Boolean = updateYZ Or updateZY Or updateYY Or updateXZ Or updateXY Or updateXX
            If logIt And updated Then
                modLogFile.LogChange("Changed Column top releases", elem.Id, "")
            End If
            Return True
        End If

    End Function
    ''' <summary>
    ''' Framing start counterpart, writing the STRUCTURAL_START_RELEASE components in the FX to MZ
    ''' order.
    ''' </summary>
    Private Function SetRevitUserStartReleases(ByRef elem As Element, startRel As List(Of Integer), logIt As Boolean) As Boolean

        Dim x As Integer = elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).AsInteger

        If Not x = 3 Then
            Dim updatezz As Boolean
            If Not RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE, 3, updatezz) Then
                Return False
            End If
        End If

        Dim updateYZ As Boolean
        Dim updateZY As Boolean
        Dim updateYY As Boolean
        Dim updateXZ As Boolean
        Dim updateXY As Boolean
        Dim updateXX As Boolean
        If Not (RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_FX, startRel(0), updateYZ) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_FY, startRel(1), updateZY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_FZ, startRel(2), updateYY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_MX, startRel(3), updateXZ) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_MY, startRel(4), updateXY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_MZ, startRel(5), updateXX)) Then
            Return False
        Else
            Dim updated2 As Boolean = updateYZ Or updateZY Or updateYY Or updateXZ Or updateXY Or updateXX
            If logIt And updated2 Then
                modLogFile.LogChange("Changed Framing member start releases", elem.Id, "")
            End If
            Return True
        End If

    End Function
    ''' <summary>
    ''' Framing end counterpart, writing the STRUCTURAL_END_RELEASE components in the FX to MZ
    ''' order.
    ''' </summary>
    Private Function SetRevitUserEndReleases(ByRef elem As Element, endRel As List(Of Integer), logIt As Boolean) As Boolean
        Dim x As Integer = elem.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE).AsInteger

        If Not x = 3 Then
            Dim updatezz As Boolean
            If Not RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE, 3, updatezz) Then
                Return False
            End If
        End If
        Dim updateYZ As Boolean
        Dim updateZY As Boolean
        Dim updateYY As Boolean
        Dim updateXZ As Boolean
        Dim updateXY As Boolean
        Dim updateXX As Boolean
        If Not (RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_FX, endRel(0), updateYZ) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_FY, endRel(1), updateZY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_FZ, endRel(2), updateYY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_MX, endRel(3), updateXZ) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_MY, endRel(4), updateXY) AndAlso
                RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_MZ, endRel(5), updateXX)) Then
            Return False
        Else
            Dim updated2 As Boolean = updateYZ Or updateZY Or updateYY Or updateXZ Or updateXY Or updateXX
            If logIt And updated2 Then
                modLogFile.LogChange("Changed Framing member end releases", elem.Id, "")
            End If
            Return True
        End If

    End Function
    ''' <summary>
    ''' Applies the line's orientation angle, negated when the member runs opposite to the line.
    ''' Returns False only when an exception is logged.
    ''' </summary>
    Private Function UpdateOneFrameRotation(OneLine As rvtLines, reversed As Boolean, ByRef Elem As FamilyInstance, logIt As Boolean) As Boolean
        'get line ang
        Dim orAng As Double = If(reversed, -OneLine.OrientationAngle, OneLine.OrientationAngle)

        Try
            ' A vertical column is rotated about its location point, and its current rotation is
            ' passed in as well. A vertical column without a LocationPoint is left unchanged and
            ' still returns True. Other members go through SetFramingMemberRotation.
            Dim VerticalColumn As Boolean = isETABSVerticalColumn(OneLine)
            If VerticalColumn Then
                Dim locPoint = TryCast(Elem.Location, LocationPoint)
                If Not locPoint Is Nothing Then
                    RotateVerticalColumn(Elem, locPoint.Point, orAng, locPoint.Rotation, logIt)
                End If
            Else
                SetFramingMemberRotation(Elem, orAng, logIt)
            End If
        Catch ex As Exception
            modLogFile.AddWarning(ex.Message, Elem.Id.IntegerValue, "set member rotation")
            Return False
        End Try
        Return True
    End Function

    Private Function UpdateOneFrameEndOffsets(firstLine As rvtLines, lastLine As rvtLines, reversed1 As Boolean, reversed2 As Boolean, ByRef Elem As FamilyInstance) As Boolean

        Try

            Dim End1 As XYZ = If(reversed1, firstLine.RigidLinkJ.Offset, firstLine.RigidLinkI.Offset)
            Dim End2 As XYZ = If(reversed2, lastLine.RigidLinkI.Offset, lastLine.RigidLinkJ.Offset)

            ' When both offsets are zero, the method returns True without touching the analytical
            ' model, so members without one do not log a warning.
            If End1.IsZeroLength And End2.IsZeroLength Then
                Return True 'no failure to assign 0 length offset to best of my knowledge
            End If
            ' Offsets are negated before being written. For example, a link offset of (0,0,0.5) is
            ' set as (0,0,-0.5).
            Dim ProminentNegEnd1 As XYZ = End1.Negate
            Dim ProminentNegEnd2 As XYZ = End2.Negate

            Dim analyticalModel As AnalyticalModel = Elem.GetAnalyticalModel
            ' A missing analytical model is treated as a failure only when some offset is
            ' non-zero.
            If analyticalModel Is Nothing Then
                modLogFile.AddWarning("analytical model not found", Elem.Id.IntegerValue, "set member end offsets")
                Return False
            End If

            'adjust for rigid link backwards relationship from ZenleLix to Revit
            If Not End1.IsZeroLength Then
                ' Each end is written only when its own offset is non-zero, so a zero end keeps
                ' its existing offset.
                analyticalModel.SetOffset(AnalyticalElementSelector.StartOrBase, ProminentNegEnd1)
            End If

            If Not End2.IsZeroLength Then
                analyticalModel.SetOffset(AnalyticalElementSelector.EndOrTop, ProminentNegEnd2)
            End If
        Catch ex As Exception
            modLogFile.AddWarning(ex.Message, Elem.Id.IntegerValue, "set member end offsets")
            Return False
        End Try

        Return True

    End Function
    '========================== this code related to creating sections and loading familys ======================
    Public Function LoadFamilyNameForColumn(inFamilyName As String, inSectionName As String) As Boolean
        ' load the family type with this type name from this family filename
        ' in most cases, especially for AISC and ConcreteSections, if the family is notloaded it will get loaded to the project
        If Not ColumnFamilyFilenames.ContainsKey(inFamilyName) Then
            ' Family names without a filename entry in ColumnFamilyFilenames return False before
            ' any load is tried.
            Return False
        End If
        Dim success As Boolean
        Try
            Dim strPath As String = ColumnFamilyFilenames(inFamilyName)
            Dim symbolFound As FamilySymbol = Nothing
            ' The result is whatever LoadFamilySymbol returns for this section name. symbolFound
            ' receives the loaded symbol but is not returned to the caller.
            success = pApplication.ActiveUIDocument.Document.LoadFamilySymbol(strPath, inSectionName, New ContinueLoadingFamilyClass(), symbolFound)


        Catch ex As Exception
            ' No element exists yet, so the warning uses id 0 and names the family.
            modLogFile.AddWarning(ex.Message, 0, " load column family '" & inFamilyName & "'")
            Return False
        End Try

        Return success
    End Function
End Module
