Imports System.IO
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Structure
Imports System.Math
Imports System.Windows.Forms

Partial Module modImport

    Private Sub SetFamilyInstanceMaterial(ByVal member As FamilyInstance, ByVal matName As String, ByVal logIt As Boolean)
        ' A name that is missing from m_materialsMap is ignored without a warning.
        If String.IsNullOrEmpty(matName) OrElse Not m_materialsMap.ContainsKey(matName) Then Exit Sub
        Dim id As ElementId = m_materialsMap(matName).Id
        If id = ElementId.InvalidElementId Then Exit Sub

        ' When the built-in structural material parameter exists, only it is set and the other
        ' parameters are not scanned.
        Dim para As Parameter = member.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM)
        If Not para Is Nothing Then
            Dim flag As Boolean
            RevitDBUtils.SetIdParameter(para, id, flag)
            If logIt And flag Then modLogFile.LogChange("Changed Member material ", member.Id, "to " & matName)
            Exit Sub
        End If

        ' Otherwise every material-group ElementId parameter and any parameter named "Column
        ' Material" or "Beam Material" is set. Each one that changes writes its own log entry.
        For Each para In member.Parameters
            Dim tempString As String = para.Definition.Name
            Dim paraDef As Definition = para.Definition
            If para.StorageType = StorageType.ElementId AndAlso paraDef.ParameterGroup = BuiltInParameterGroup.PG_MATERIALS AndAlso paraDef.ParameterType = ParameterType.Material Then
                Dim flag As Boolean
                RevitDBUtils.SetIdParameter(para, id, flag)
                If logIt And flag Then modLogFile.LogChange("Changed Member material ", member.Id, "to " & matName)
            ElseIf tempString = "Column Material" Or tempString = "Beam Material" Then
                Dim flag As Boolean
                RevitDBUtils.SetIdParameter(para, id, flag)
                If logIt And flag Then modLogFile.LogChange("Changed Member material ", member.Id, "to " & matName)

            End If
        Next


    End Sub

    'This is the function that changes the section of a column from the names used in ZenleLix to the names used in Revit
    Private Sub SetOneColumnSection(ByVal col As FamilyInstance, ByVal ZENLELIXSectionName As String, ByVal logIt As Boolean)
        Dim NewFamilySymbol As FamilySymbol
        'if Section not found in our hash table just exit (can happen with General sections)
        If Not SelectedColumnTypes.ContainsKey(ZENLELIXSectionName) Then Exit Sub
        Dim namePair As PairStrings = SelectedColumnTypes(ZENLELIXSectionName)
        Dim OldTypeName As String = col.Symbol.Name
        NewFamilySymbol = Nothing
        'Determine of the needed section type is already loaded in project
        'if it is we are done and can use that section family type and exit the function
        If ProjectColumnFamilyTypes.ContainsKey(namePair) AndAlso ProjectColumnFamilyTypes(namePair) IsNot Nothing Then
            NewFamilySymbol = ProjectColumnFamilyTypes(namePair)
            ' Family and type names are compared case-insensitively, so the symbol is reassigned
            ' and logged only when either one differs.
            If String.Compare(col.Symbol.Family.Name, NewFamilySymbol.Family.Name, True) <> 0 Or String.Compare(OldTypeName, NewFamilySymbol.Name, True) <> 0 Then
                col.Symbol = NewFamilySymbol
                ' The log records the analysis section name, not the Revit type name.
                If logIt Then modLogFile.LogChange("Changed Column section", col.Id, "from " + OldTypeName + " to " + ZENLELIXSectionName)

            End If
            Exit Sub
        End If
        'Next we check if the family which contains the needed section type is already loaded into the current project
        'that does not mean the needed family type is in the project but one of the family types in the family is.
        'Because we already checked that the type is not in the project, we should have to load the family from the 
        'file the first time that happens.
        If Not LoadFamilyNameForColumn(namePair.fName, namePair.tName) Then
            modLogFile.AddWarning("'" & Trim(namePair.tName) & "' unavailable in the Revit Structure database.", col.Id.IntegerValue, "update column type")
            Exit Sub
        End If
        'Call the function that searches all family instances in the current project and returns the desired Family Symbol
        'if no instances exist of it return Nothing
        NewFamilySymbol = FindIfSectionExistsInProject(namePair.fName, namePair.tName, LineType.Column)
        If NewFamilySymbol IsNot Nothing Then
            col.Symbol = NewFamilySymbol 'Change the column section type
            If logIt Then modLogFile.LogChange("Changed Column section", col.Id, "from " + OldTypeName + " to " + ZENLELIXSectionName)

            Exit Sub
        End If
        modLogFile.AddWarning("'" & Trim(namePair.tName) & "' unavailable in the Revit Structure database.", col.Id.IntegerValue, "update column type")
    End Sub

    'This is the function that changes the section of a beam from the names used in ZenleLix to the names used in Revit
    Private Sub SetOneBeamSection(ByVal beam As FamilyInstance, ByVal ZENLELIXSectionName As String, ByVal logIt As Boolean)
        Dim NewFamilySymbol As FamilySymbol
        'if Section not found in our hash table just exit (can happen with General sections)
        If Not SelectedBeamTypes.ContainsKey(ZENLELIXSectionName) Then Exit Sub
        Dim namePair As PairStrings = SelectedBeamTypes(ZENLELIXSectionName)
        'Determine of the needed section type is already loaded in project
        'if it is we are done and can use that section family type and exit the function
        Dim OldTypeName As String = beam.Symbol.Name
        NewFamilySymbol = Nothing
        ' Braces and beams share the ProjectFramingFamilyTypes cache.
        If ProjectFramingFamilyTypes.ContainsKey(namePair) AndAlso ProjectFramingFamilyTypes(namePair) IsNot Nothing Then
            NewFamilySymbol = ProjectFramingFamilyTypes(namePair)
            If String.Compare(beam.Symbol.Family.Name, NewFamilySymbol.Family.Name, True) <> 0 Or
                String.Compare(OldTypeName, NewFamilySymbol.Name, True) <> 0 Then

                beam.Symbol = NewFamilySymbol
                If logIt Then modLogFile.LogChange("Changed Beam section", beam.Id, "from " + OldTypeName + " to " + ZENLELIXSectionName)

            End If
            Exit Sub
        End If
        'Next we check if the family which contains the needed section type is already loaded into the current project
        'that does not mean the needed family type is in the project but one of the family types in the family is.
        'Because we already checked that the type is not in the project, we should have to load the family from the 
        'file the first time that happens.
        If Not LoadFamilyNameForBeam(namePair.fName, namePair.tName) Then
            ' Beam warnings carry element id 0, not the beam's id.
            modLogFile.AddWarning("'" & Trim(ZENLELIXSectionName) & "' unavailable in the Revit Structure database", 0, "update beam type")
            Exit Sub
        End If

        'Call the function that searches all family instances in the current project and returns the desired Family Symbol
        'if no instances exist of it return Nothing
        NewFamilySymbol = FindIfSectionExistsInProject(namePair.fName, namePair.tName, LineType.Beam)
        If NewFamilySymbol IsNot Nothing Then
            beam.Symbol = NewFamilySymbol 'Change the beam section type
            If logIt Then modLogFile.LogChange("Changed Beam section", beam.Id, "from " + OldTypeName + " to " + ZENLELIXSectionName)

            Exit Sub
        End If
        modLogFile.AddWarning("'" & Trim(ZENLELIXSectionName) & "' unavailable in the Revit Structure database", 0, "update beam type")

    End Sub

    Private Sub SetOneBraceSection(ByVal brace As FamilyInstance, ByVal ZENLELIXSectionName As String, ByVal logIt As Boolean)
        Dim NewFamilySymbol As FamilySymbol
        'if Section not found in our hash table just exit (can happen with General sections)
        If Not SelectedBraceTypes.ContainsKey(ZENLELIXSectionName) Then Exit Sub
        Dim namePair As PairStrings = SelectedBraceTypes(ZENLELIXSectionName)
        Dim OldTypeName As String = brace.Symbol.Name
        'Determine of the needed section type is already loaded in project
        'if it is we are done and can use that section family type and exit the function
        NewFamilySymbol = Nothing
        If ProjectFramingFamilyTypes.ContainsKey(namePair) AndAlso ProjectFramingFamilyTypes(namePair) IsNot Nothing Then
            NewFamilySymbol = ProjectFramingFamilyTypes(namePair)
            If String.Compare(brace.Symbol.Family.Name, NewFamilySymbol.Family.Name, True) <> 0 Or
                String.Compare(brace.Symbol.Name, NewFamilySymbol.Name, True) <> 0 Then

                brace.Symbol = NewFamilySymbol
                If logIt Then modLogFile.LogChange("Changed Brace section", brace.Id, "from " + OldTypeName + " to " + ZENLELIXSectionName)

            End If
            Exit Sub
        End If
        'Next we check if the family which contains the needed section type is already loaded into the current project
        'that does not mean the needed family type is in the project but one of the family types in the family is.
        'Because we already checked that the type is not in the project, we should have to load the family from the 
        'file the first time that happens.
        If Not LoadFamilyNameForBeam(namePair.fName, namePair.tName) Then
            modLogFile.AddWarning("'" & Trim(ZENLELIXSectionName) & " unvailable in the Revit Structure database.", 0, "update brace type")
            Exit Sub
        End If
        'Call the function that searches all family instances in the current project and returns the desired Family Symbol
        'if no instances exist of it return Nothing
        NewFamilySymbol = FindIfSectionExistsInProject(namePair.fName, namePair.tName, LineType.Brace)
        If NewFamilySymbol IsNot Nothing Then
            brace.Symbol = NewFamilySymbol 'Change the beam section type
            If logIt Then modLogFile.LogChange("Changed Brace section", brace.Id, "from " + OldTypeName + " to " + ZENLELIXSectionName)
            Exit Sub
        End If
        modLogFile.AddWarning("'" & Trim(ZENLELIXSectionName) & "'  unavailable in the Revit Structure database", 0, "update brace type")
    End Sub

    Private Sub RotateVerticalColumn(ByRef column As FamilyInstance, ByVal point As XYZ, ByVal angle As Double,
         ByVal currentRotation As Double, ByVal logIt As Boolean)
        ' The rotation is relative: with angle 0.5 and currentRotation 0.2 the column turns by 0.3
        ' rad, which is logged as about 17.19 degrees.
        Dim delta As Double = angle - currentRotation
        Const TOL As Double = 0.0001
        ' The angle is in radians, and a turn within 0.0001 of zero or of one full turn (2π) is
        ' skipped, so a column already at its angle is not rotated or logged.
        If Abs(delta) <= TOL Or Abs(delta - 2 * PI) <= TOL Or Abs(delta + 2 * PI) <= TOL Then Exit Sub

        Dim vertVector As New XYZ(0, 0, 1)
        ' The axis is vertical through the given point, so the column spins in plan about that
        ' point.
        Dim vertAxis As Line = Line.CreateUnbound(point, vertVector)
        Dim bRet As Boolean

        If column Is Nothing OrElse Not TypeOf column.Location Is LocationPoint Then
            modLogFile.AddWarning("location point not found", column.Id.IntegerValue, "rotate column")
        Else
            Dim locPoint As LocationPoint = column.Location
            bRet = locPoint.Rotate(vertAxis, delta)
            If Not bRet Then
                modLogFile.AddWarning("", column.Id.IntegerValue, "rotate column")
            ElseIf logIt Then
                Dim deg As Double = delta * 180.0 / PI
                If logIt Then modLogFile.LogChange("Rotated Column", column.Id, "by " & deg.ToString)
            End If
        End If
    End Sub

    Private Sub SetBeamCamberAndStuds(ByVal beam As FamilyInstance, ByVal csiline As modVer3.rvtLines, ByVal logIt As Boolean)
        ' Only structural framing is changed. Other categories return before any parameter is
        ' written.
        If beam.Category.Id.IntegerValue <> CInt(BuiltInCategory.OST_StructuralFraming) Then Exit Sub

        ' A camber size of zero or less writes an empty string, which clears any camber already on
        ' the beam.
        Dim camber As String = ""
        If csiline.CamberSize > 0 Then
            camber = "C=" + ConvertToArchitectUnits(csiline.CamberSize)
        End If
        Dim bRet As Boolean

        RevitDBUtils.SetStringParameter(beam, BuiltInParameter.BEAM_CAMBER_PARAM, camber, bRet)
        If logIt And bRet Then
            ' An empty value is logged as "" so that a cleared value stays visible in the log.
            Dim tempS As String = If(String.IsNullOrEmpty(camber), """""", camber)
            modLogFile.LogChange("Changed Beam camber", beam.Id, "to " & tempS)
        End If

        Dim strNumStuds As String = ""
        If csiline.NumberOfstuds > 0 Then
            ' Twelve studs are written as "(12)". A count of zero clears the value.
            strNumStuds = "(" & csiline.NumberOfstuds.ToString & ")"
        End If
        RevitDBUtils.SetStringParameter(beam, BuiltInParameter.BEAM_STUDS_PARAM, strNumStuds, bRet)
        If logIt And bRet Then
            Dim tempS As String = If(String.IsNullOrEmpty(strNumStuds), """""", strNumStuds)
            modLogFile.LogChange("Changed Beam shear studs", beam.Id, "to " & tempS)
        End If

        Dim bSt As Boolean, bEnd As Boolean
        ' Reactions are rounded to one decimal (12.345 becomes "12.3"). CStr formats them with the
        ' current culture.
        RevitDBUtils.AssignSharedParameter(beam, "Start Max. Shear Reaction", CStr(Math.Round(csiline.MaximumShearI, 1)), bSt)
        RevitDBUtils.AssignSharedParameter(beam, "End Max. Shear Reaction", CStr(Math.Round(csiline.MaximumShearJ, 1)), bEnd)
        ' One log line covers both reactions if either one changed.
        If logIt And (bSt Or bEnd) Then modLogFile.LogChange("Changed Beam end reactions", beam.Id, "")

    End Sub

    'This is the function that manages all the details for changing the section of a CSIFLOOR from the names used in ZenleLix to namesd used in Revit
    Public Function ChangeZENLELIXFloorSectionFamilyPointer(ByVal CurrentIndex As Integer, ByVal CurrentName As String, ByVal NewName As String) As Boolean
        Dim i As Integer
        Dim aFloorTyp As FloorType = Nothing

        Dim matchIndex As Integer = 0
        Dim createIndex As Integer = 0
        ' The section tables are 1-based. The scan stops early only once both names have been
        ' found.
        For i = 1 To NumberZENLELIXFloorSections
            If ZENLELIXFloorSections(i) = CurrentName Then matchIndex = i
            If ZENLELIXFloorSections(i) = NewName Then createIndex = i
            If matchIndex > 0 And createIndex > 0 Then Exit For
        Next
        ' If the new name is already in the table, the current entry simply points at it and
        ' nothing is added.
        If createIndex > 0 Then
            ZENLELIXFloorSectionXRefrence(CurrentIndex) = createIndex 'the base Revit section already exists in the table
        ElseIf matchIndex >= 0 And createIndex = 0 Then
            'This is the first time we fail to find a match, create and add this Revit section to the list
            If NewName = "Create Revit Structure equivalent" Then
                ' A cross-reference of 0 marks an entry that should get a newly created Revit
                ' equivalent.
                ZENLELIXFloorSectionXRefrence(CurrentIndex) = createIndex 'the base Revit section already exists in the table
            Else
                ' Otherwise the name is appended. With 5 sections, the count becomes 6, entry 6
                ' points to itself and CurrentIndex points to 6. ReDim Preserve keeps the earlier
                ' entries in all three arrays.
                NumberZENLELIXFloorSections = NumberZENLELIXFloorSections + 1
                ReDim Preserve ZENLELIXFloorSections(NumberZENLELIXFloorSections)
                ReDim Preserve ZENLELIXFloorSectionXRefrence(NumberZENLELIXFloorSections)
                ReDim Preserve ZENLELIXFloorFamilySymbol(NumberZENLELIXFloorSections)
                createIndex = NumberZENLELIXFloorSections
                ZENLELIXFloorSections(NumberZENLELIXFloorSections) = NewName
                ZENLELIXFloorSectionXRefrence(NumberZENLELIXFloorSections) = NumberZENLELIXFloorSections
                ZENLELIXFloorSectionXRefrence(CurrentIndex) = createIndex
                ' The stored floor type can be Nothing when no type has that name.
                aFloorTyp = RevitDBUtils.GetFloorTypeFromName(NewName)

                If aFloorTyp IsNot Nothing Then
                    ZENLELIXFloorFamilySymbol(NumberZENLELIXFloorSections) = aFloorTyp
                Else
                    ZENLELIXFloorFamilySymbol(NumberZENLELIXFloorSections) = aFloorTyp
                End If
            End If
        End If
        ' This always returns True.
        Return True
    End Function

    'This is the function that manages all the details for changing the section of a CSIWALL from the names used in ZenleLix to namesd used in Revit
    Public Function ChangeZENLELIXWallSectionFamilyPointer(ByVal CurrentIndex As Integer, ByVal CurrentName As String, ByVal NewName As String) As Boolean
        Dim i As Integer
        Dim aWallTyp As WallType = Nothing

        Dim matchIndex As Integer = 0
        Dim createIndex As Integer = 0
        For i = 1 To NumberZENLELIXWallSections
            If ZENLELIXWallSections(i) = CurrentName Then matchIndex = i
            If ZENLELIXWallSections(i) = NewName Then createIndex = i
            If matchIndex > 0 And createIndex > 0 Then Exit For
        Next
        ' Same table rules as the floor version: an existing name is reused, the marker name gives
        ' 0, and any other name is appended at the end.
        If createIndex > 0 Then
            ZENLELIXWallSectionXRefrence(CurrentIndex) = createIndex 'the base Revit section already exists in the table
        ElseIf matchIndex >= 0 And createIndex = 0 Then
            'This is the first time we fail to find a match, create and add this Revit section to the list
            If NewName = "Create Revit Structure equivalent" Then
                ZENLELIXWallSectionXRefrence(CurrentIndex) = createIndex 'the base Revit section already exists in the table
            Else
                NumberZENLELIXWallSections = NumberZENLELIXWallSections + 1
                ReDim Preserve ZENLELIXWallSections(NumberZENLELIXWallSections)
                ReDim Preserve ZENLELIXWallSectionXRefrence(NumberZENLELIXWallSections)
                ReDim Preserve ZENLELIXWallFamilySymbol(NumberZENLELIXWallSections)
                createIndex = NumberZENLELIXWallSections
                ZENLELIXWallSections(NumberZENLELIXWallSections) = NewName
                ZENLELIXWallSectionXRefrence(NumberZENLELIXWallSections) = NumberZENLELIXWallSections
                ZENLELIXWallSectionXRefrence(CurrentIndex) = createIndex
                ' The stored wall type can be Nothing when no type has that name.
                aWallTyp = RevitDBUtils.GetWallTypeFromName(NewName)

                If aWallTyp IsNot Nothing Then
                    ZENLELIXWallFamilySymbol(NumberZENLELIXWallSections) = aWallTyp
                Else
                    ZENLELIXWallFamilySymbol(NumberZENLELIXWallSections) = aWallTyp
                End If
            End If
        End If
        Return True
    End Function

    ''Suppresses all the warnings that may pop up when importing the ZenleLix model data...
    Public Class continueloadingfamilyclass
        Implements Autodesk.Revit.DB.IFamilyLoadOptions

        ''' <summary>
        ''' Returning True lets a family that is already in the project load again without a prompt.
        ''' overwriteParameterValues is left as passed.
        ''' </summary>
        Public Function OnFamilyFound(ByVal familyInUse As Boolean, ByRef overwriteParameterValues As Boolean) As Boolean Implements Autodesk.Revit.DB.IFamilyLoadOptions.OnFamilyFound
            Return True
        End Function

        ''' <summary>
        ''' Shared families found during loading are also accepted without a prompt.
        ''' </summary>
        Public Function OnSharedFamilyFound(ByVal sharedFamily As Family, ByVal familyInUse As Boolean, ByRef source As FamilySource, ByRef overwriteParameterValues As Boolean) As Boolean Implements Autodesk.Revit.DB.IFamilyLoadOptions.OnSharedFamilyFound
            Return True
        End Function
    End Class

    Private Sub UpdateOneLoadCombo(ByRef LoadCombo As LoadCombination, ByVal OneLoadCombo As modVer3.rvtLoadCombos, ByVal CurrentComboNumber As Integer)
        Dim typeInd As Integer, stateInd As Integer
        Try
            Dim newCases As New LoadCaseArray
            Dim newCombos As New LoadCombinationArray
            Dim newFactors() As Double
            Dim newUsages As New LoadUsageArray
            Dim NewUsage As LoadUsage
            Dim foundCase As LoadCase
            Dim i As Integer
            Dim j As Integer = 0
            newCases.Clear()

            ' The factor array is sized for every listed case (at least one slot) and then trimmed to
            ' the cases found. If 3 cases are listed and the second is not found, the cases are
            ' [c1, c3] and the factors are [f1, f3].
            If OneLoadCombo.NumberLoadCases > 0 Then
                ReDim newFactors(0 To OneLoadCombo.NumberLoadCases - 1)
            Else
                ReDim newFactors(0 To 0)
            End If
            ' j starts at -1 and advances only for cases that are found, so each factor stays
            ' aligned with its appended case.
            j = -1
            For i = 1 To OneLoadCombo.NumberLoadCases
                'make sure that only cases that have been associated with analysis cases are added.
                foundCase = FindLoadCaseFromName(OneLoadCombo.LoadCases(i))
                If foundCase IsNot Nothing Then
                    'Load case is in SAP Member
                    j = j + 1
                    newCases.Append(foundCase)
                    newFactors(j) = OneLoadCombo.Factors(i)

                End If
            Next
            ReDim Preserve newFactors(j)

            ' Str puts a leading space before a non-negative number, so combo 3 gives the usage
            ' name "ZENLELIX- 3". A new usage is created on every call.
            NewUsage = pApplication.ActiveUIDocument.Document.Create.NewLoadUsage("ZENLELIX-" & Str(CurrentComboNumber))
            newUsages.Clear()
            newUsages.Append(NewUsage)
            ' typeInd and stateInd are never assigned here, so both pass 0. newCombos stays empty,
            ' so the combination is built only from load cases. The ByRef LoadCombo is replaced
            ' with the new element.
            LoadCombo = pApplication.ActiveUIDocument.Document.Create.NewLoadCombination(OneLoadCombo.Name,
                typeInd, stateInd,
                newFactors, newCases, newCombos, newUsages)
        Catch ex As Exception
            ' If creation throws, LoadCombo still refers to whatever the caller passed in, so the
            ' logged id is that element's.
            AddWarning(ex.Message, LoadCombo.Id.IntegerValue, "create load combo '" & OneLoadCombo.Name & "'")
        End Try

    End Sub

End Module
