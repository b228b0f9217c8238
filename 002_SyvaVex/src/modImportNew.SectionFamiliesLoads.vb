' Builds Revit structural content from imported section, load case, load and load combination
' records. For a concrete section, the code finds the family by category and name, duplicates that
' family's first symbol under the section's name, and fills the new type's dimension parameters
' from the section's parameter list. The load routines walk 1-based record arrays, update
' StatusForm as they go, and resolve each record's load case by name through FindLoadCaseFromName,
' which reads the shared m_LoadCases map. Point loads and line loads are created only when that
' map already holds their case. The point, line and combo routines catch exceptions per record and
' log them with AddWarning, so one bad record does not stop the rest.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.Exceptions

Imports Autodesk.Revit.ApplicationServices

Partial Module modImportNew

    Private Function FindSectionsFamily(ByVal familyName As String, ByVal lt As Integer) As Family

        ' The category decides the search. The column line type searches structural columns, and
        ' every other value searches structural framing.
        Dim cateID As BuiltInCategory

        If lt = LineType.Column Then
            cateID = BuiltInCategory.OST_StructuralColumns
        Else
            cateID = BuiltInCategory.OST_StructuralFraming
        End If

        ' Null entries in the returned list are skipped below instead of ending the search.
        Dim families As List(Of Family) = GetFamiliesOfCat(cateID)

        For Each f As Family In families
            If f Is Nothing Then
                Continue For
            End If
            ' The family's name goes through the same ImperialFamilyOrParameterName mapping that
            ' AddConcreteSection applies to the requested name. The case-insensitive compare then
            ' matches the two mapped forms, and the first match wins.
            Dim s As String = ImperialFamilyOrParameterName(f.Name)
            If String.Compare(s, familyName, True) = 0 Then
                Return f
            End If
        Next

        Return Nothing

    End Function

    Private Function FindIfSymbolExistsInFamily(ByVal InSectionName As String, ByVal cf As Family) As FamilySymbol

        Dim doc As Document = pApplication.ActiveUIDocument.Document
        ' Both operands of Or are evaluated, which is harmless here because each one is only a
        ' Nothing check.
        If cf Is Nothing Or doc Is Nothing Then
            Return Nothing
        End If

        Dim fsIDSet As ISet(Of ElementId) = cf.GetFamilySymbolIds
        For Each fsid As ElementId In fsIDSet
            Dim pEl As Element = doc.GetElement(fsid)
            Dim fs As FamilySymbol = TryCast(pEl, FamilySymbol)
            Dim tmp As String = Trim(fs.Name)
            ' Both names are trimmed and compared ignoring case, so " Beam 300 " matches "beam
            ' 300". The first symbol that matches is returned, and Nothing means no symbol in the
            ' family has that name.
            If String.Compare(tmp, Trim(InSectionName), True) = 0 Then
                Return fs
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns whichever symbol the family's id set yields first. That symbol serves as the
    ''' template that AddConcreteSection duplicates.
    ''' </summary>
    Private Function GetFirstFamilySymbol(ByVal cf As Family) As FamilySymbol

        Dim doc As Document = pApplication.ActiveUIDocument.Document
        If cf Is Nothing Then
            Return Nothing
        End If

        Dim fsIDSet As ISet(Of ElementId) = cf.GetFamilySymbolIds
        For Each fsid As ElementId In fsIDSet
            Dim pEl As Element = doc.GetElement(fsid)
            ' Ids that do not resolve to a FamilySymbol are passed over, so the search continues
            ' to the next id.
            Dim fs As FamilySymbol = TryCast(pEl, FamilySymbol)
            If Not fs Is Nothing Then
                Return fs
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns a new type named after the section, or Nothing when the section has no type name, no
    ''' family matches, the family has no symbol, or any step throws.
    ''' </summary>
    Private Function AddConcreteSection(ByVal Section As rvtSection, ByVal LineType As Integer) As FamilySymbol

        Try

            If Section.Type = "" Then
                Return Nothing
            End If

            ' Section.Type is mapped to a family name here. The Select Case blocks below still
            ' test the unmapped Section.Type, which is why both plain and M_-prefixed names are
            ' listed there.
            Dim sfName As String = ImperialFamilyOrParameterName(Section.Type)
            Dim cf As Family = FindSectionsFamily(sfName, LineType)
            If cf Is Nothing Then
                Return Nothing
            End If
            Dim dfs As FamilySymbol = GetFirstFamilySymbol(cf)

            If dfs Is Nothing Then
                Return Nothing
            End If

            ' Duplicate creates the new type in the document. Any exception it raises, such as one
            ' caused by a name that is already taken, goes to the Catch, which turns it into a
            ' warning and returns Nothing.
            Dim resfs As FamilySymbol = dfs.Duplicate(Section.Name)

            Dim p As Parameter
            ' Line type 1 fills column parameters, and 2 or 3 fill beam and brace parameters.
            ' Other values, and section types with empty or absent cases, return the duplicate
            ' with the values copied from the template symbol.
            Select Case LineType
                Case 1 'columns
                    Select Case Section.Type
                        Case "CONCRETE-RECTANGULAR-COLUMN", "M_CONCRETE-RECTANGULAR-COLUMN"
                            For Each p In resfs.Parameters
                                ' Parameter names are upper-cased before mapping, so the Case
                                ' labels only need upper-case forms. Each name is then routed to a
                                ' fixed position in Section.Parameters.
                                Dim tmp = ImperialFamilyOrParameterName(UCase(p.Definition.Name))
                                Select Case tmp
                                    ' With Parameters(1) = 0.5 and Parameters(2) = 0.75, the new
                                    ' column type gets B = 0.5 and H = 0.75.
                                    Case "H"
                                        p.Set(Section.Parameters(2).DValue)
                                    Case "B"
                                        p.Set(Section.Parameters(1).DValue)
                                End Select
                            Next
                        ' Round and square columns carry one dimension, so only B is set from
                        ' Parameters(1).
                        Case "CONCRETE-ROUND-COLUMN", "CONCRETE-SQUARE-COLUMN", "M_CONCRETE-ROUND-COLUMN", "M_CONCRETE-SQUARE-COLUMN"
                            For Each p In resfs.Parameters
                                Dim tmp = ImperialFamilyOrParameterName(UCase(p.Definition.Name))
                                Select Case tmp
                                    Case "B"
                                        p.Set(Section.Parameters(1).DValue)
                                End Select
                            Next
                        Case "PRECAST-RECTANGULAR COLUMN", "M_PRECAST-RECTANGULAR COLUMN"

                    End Select
                Case 2, 3 'beams and braces
                    Select Case Section.Type
                        Case "ROUND BAR", "M_ROUND BAR"
                            For Each p In resfs.Parameters
                                Dim tmp = ImperialFamilyOrParameterName(UCase(p.Definition.Name))
                                Select Case tmp
                                    Case "D"
                                        p.Set(Section.Parameters(1).DValue)
                                End Select
                            Next
                        Case "PLATE", "M_PLATE"
                            For Each p In resfs.Parameters
                                Dim tmp = ImperialFamilyOrParameterName(UCase(p.Definition.Name))
                                Select Case tmp
                                    Case "B"
                                        p.Set(Section.Parameters(1).DValue)
                                    Case "D"
                                        p.Set(Section.Parameters(2).DValue)
                                End Select
                            Next
                        Case "PRECAST-DOUBLE TEE", "M_PRECAST-DOUBLE TEE"

                        Case "PRECAST-INVERTED TEE", "M_PRECAST-INVERTED TEE"

                        Case "PRECAST-L SHAPED BEAM", "M_PRECAST-L SHAPED BEAM"
                            For Each p In resfs.Parameters
                                Dim tmp = ImperialFamilyOrParameterName(UCase(p.Definition.Name))
                                Select Case tmp
                                    Case "H1"
                                        p.Set(Section.Parameters(1).DValue)
                                    Case "H"
                                        p.Set(Section.Parameters(2).DValue)
                                    Case "B"
                                        p.Set(Section.Parameters(3).DValue)
                                    Case "SEAT"
                                        p.Set(Section.Parameters(4).DValue)
                                End Select
                            Next
                        ' Each dimension accepts two parameter names, so a family that calls it H
                        ' or DEPTH, or B or WIDTH, still receives the value. CHAMFER takes the
                        ' third section parameter.
                        Case "PRECAST-RECTANGULAR BEAM", "CONCRETE-RECTANGULAR BEAM", "M_PRECAST-RECTANGULAR BEAM", "M_CONCRETE-RECTANGULAR BEAM"
                            For Each p In resfs.Parameters
                                Dim tmp = ImperialFamilyOrParameterName(UCase(p.Definition.Name))
                                Select Case tmp
                                    Case "CHAMFER"
                                        p.Set(Section.Parameters(3).DValue)
                                    Case "H", "DEPTH"
                                        p.Set(Section.Parameters(2).DValue)
                                    Case "B", "WIDTH"
                                        p.Set(Section.Parameters(1).DValue)
                                End Select
                            Next
                        ' The single tee maps four section parameters in order: overall width,
                        ' stem width, slab depth, then total depth.
                        Case "PRECAST-SINGLE TEE", "M_PRECAST-SINGLE TEE"
                            For Each p In resfs.Parameters
                                Dim tmp = ImperialFamilyOrParameterName(UCase(p.Definition.Name))
                                Select Case tmp
                                    Case "WIDTH"
                                        p.Set(Section.Parameters(1).DValue)
                                    Case "STEM WIDTH"
                                        p.Set(Section.Parameters(2).DValue)
                                    Case "SLAB DEPTH"
                                        p.Set(Section.Parameters(3).DValue)
                                    Case "DEPTH"
                                        p.Set(Section.Parameters(4).DValue)
                                End Select
                            Next

                    End Select

            End Select

            Return resfs

        Catch ex As Exception
            AddWarning(ex.Message, 0, "create parameteric Section")
            Return Nothing
        End Try

    End Function

    Public Sub ImportAddZENLELIXLoadCase(ByVal NumberRevitLoadCases As Integer, ByVal ZENLELIXLoadCases() As rvtLoadCases)

        ' Records are read from index 1 through NumberRevitLoadCases, so index 0 of the array is
        ' not used. A count of zero adds nothing.
        For i As Integer = 1 To NumberRevitLoadCases
            StatusForm.lbl.Text = "Adding Load Case...(" & Trim(Str(i)) & "/" & Trim(Str(NumberRevitLoadCases)) & ")"
            StatusForm.Refresh()
            AddOneZENLELIXLoadCase(ZENLELIXLoadCases(i))
        Next

    End Sub

    Public Sub ImportAddZENLELIXPointLoads(ByVal NumberPointLoads As Integer, ByVal ZENLELIXPointLoads() As rvtPointLoads)

        Dim pLoad As Autodesk.Revit.DB.Structure.PointLoad
        Dim lCase As LoadCase
        Dim pointLocation As XYZ
        Dim vDirection As XYZ
        Dim vMoment As XYZ
        Dim pmLoad As Parameter

        ' Writes the element entry for this batch before any point load is created.
        XMLMainElementAdd("Add-New-PointLoad", "12", 0, Nothing, Nothing)

        ' The Try sits inside the loop, so one failing point load is logged and the rest still
        ' get created, as with line loads and combos.
        For i As Integer = 1 To NumberPointLoads
            Try

                StatusForm.lbl.Text = "Adding Point Load...(" & Trim(Str(i)) & "/" & Trim(Str(NumberPointLoads)) & ")"
                StatusForm.Refresh()

                With ZENLELIXPointLoads(i)
                    ' A record whose load case name cannot be resolved is skipped silently. No
                    ' load is created and no warning is logged for it.
                    lCase = FindLoadCaseFromName(.LoadCaseName)
                    If lCase Is Nothing Then
                        Continue For
                    End If
                    pointLocation = New XYZ(.X, .y, .z)
                    vDirection = New XYZ(.Fx, .Fy, .Fz)
                    vMoment = New XYZ(.mx, .my, .mz)
                    ' Force and moment vectors come straight from the record's components. The
                    ' Boolean flag is False, and the type and sketch plane are left Nothing.
                    pLoad = pApplication.ActiveUIDocument.Document.Create.NewPointLoad(pointLocation, vDirection, vMoment, False, Nothing, Nothing)
                    If Not lCase Is Nothing Then
                        ' The built-in parameter with this id receives the load case's ElementId,
                        ' which attaches the new load to the resolved case.
                        pLoad.Parameter(CType(-1015000, BuiltInParameter)).Set(lCase.Id)
                    End If

                    ' The record's GUID is written only when the parameter exists and the GUID
                    ' string has content. Otherwise the load is kept without it.
                    pmLoad = pLoad.Parameter(CType(-1015083, BuiltInParameter))
                    If Not pmLoad Is Nothing AndAlso Not String.IsNullOrEmpty(.GUIDS.ETABSGUID) Then
                        pmLoad.Set(.GUIDS.ETABSGUID)
                    End If

                End With
            Catch ex As Exception
                AddWarning(ex.Message, 0, "add new point load")
            End Try
        Next

    End Sub

    Public Sub ImportAddZENLELIXLineLoads(ByVal NumberLineLoads As Integer, ByVal ZENLELIXLineLoads() As rvtLineLoads)

        Dim lLoad As Autodesk.Revit.DB.Structure.LineLoad
        Dim lCase As LoadCase
        Dim startPointLocation As XYZ
        Dim vDirectioni As XYZ
        Dim vDirectionj As XYZ
        Dim pmLoad As Parameter
        Dim vMomenti, vMomentj, endPointLocation As XYZ

        XMLMainElementAdd("Add-New-LineLoad", "13", 0, Nothing, Nothing)

        For j As Integer = 1 To NumberLineLoads
            Try

                ' The loop counter is copied to i so the body reads the same way as the point load
                ' routine.
                Dim i As Integer = j

                StatusForm.lbl.Text = "Adding Line Load...(" & Trim(Str(i)) & "/" & Trim(Str(NumberLineLoads)) & ")"
                StatusForm.Refresh()

                With ZENLELIXLineLoads(i)

                    lCase = FindLoadCaseFromName(.LoadCaseName)

                    If lCase Is Nothing Then
                        Continue For
                    End If

                    ' Each end has its own position, force vector and moment vector, so the start
                    ' and end values can differ along the line.
                    startPointLocation = New XYZ(.xi, .yi, .zi)
                    vDirectioni = New XYZ(.Fxi, .Fyi, .Fzi)
                    vMomenti = New XYZ(.Mxi, .Myi, .Mzi)

                    endPointLocation = New XYZ(.xj, .yj, .zj)
                    vDirectionj = New XYZ(.Fxj, .Fyj, .Fzj)
                    vMomentj = New XYZ(.Mxj, .Myj, .Mzj)

                    ' All three Boolean flags are False, and the type and sketch plane are left
                    ' Nothing.
                    lLoad = pApplication.ActiveUIDocument.Document.Create.NewLineLoad(startPointLocation, vDirectioni, vMomenti, endPointLocation, vDirectionj, vMomentj, False, False, False, Nothing, Nothing)
                    If Not lCase Is Nothing Then
                        ' The load is assigned to its case through the same built-in parameter id
                        ' used for point loads.
                        lLoad.Parameter(CType(-1015000, BuiltInParameter)).Set(lCase.Id)
                    End If

                    pmLoad = lLoad.Parameter(CType(-1015083, BuiltInParameter))
                    If Not pmLoad Is Nothing AndAlso Not String.IsNullOrEmpty(.GUIDS.ETABSGUID) Then
                        pmLoad.Set(.GUIDS.ETABSGUID)
                    End If

                End With

            Catch ex As Exception
                AddWarning(ex.Message, 0, " add new line load")
            End Try

        Next

    End Sub

    Public Sub ImportAddZENLELIXAreaLoads(ByVal NumberAreaLoads As Integer, ByVal ZENLELIXAreaLoads() As rvtAreaLoads, ByVal csiarcs() As rvtArcs)

        Dim ct As Integer = 0

        XMLMainElementAdd("Add-New-AreaLoad", "14", 0, Nothing, Nothing)

        ' Creation is delegated to AddOneZENLELIXAreaLoad, which also receives the arc records.
        ' Only a valid returned ElementId counts as a success.
        For i As Integer = 1 To NumberAreaLoads

            ' The status counter advances only on success. With 5 records where the second fails,
            ' the label ends at "4/5".
            If AddOneZENLELIXAreaLoad(ZENLELIXAreaLoads(i), csiarcs) <> ElementId.InvalidElementId Then
                ct = ct + 1
                StatusForm.lbl.Text = "Adding Area Load...(" & Trim(Str(ct)) & "/" & Trim(Str(NumberAreaLoads)) & ")"
                StatusForm.Refresh()
            End If

        Next

    End Sub

    Public Sub ImportAddZENLELIXLoadCombo(ByVal NumberRevitLoadCombos As Integer, ByVal ZENLELIXLoadCombos() As rvtLoadCombos)

        Dim newlco As LoadCombination
        ' These arrays are created once and reused for every combination, so each iteration clears
        ' the ones it fills before adding to them. lcRevitCombos is never appended to, so each
        ' combination is built from load cases alone.
        Dim lcRevitCases As New LoadCaseArray
        Dim lcRevitCombos As New LoadCombinationArray
        Dim lcCombTypes As Integer
        Dim lcCombStates As Integer
        Dim lcFac() As Double
        Dim ClCt As Integer
        Dim lcUsageArr As New LoadUsageArray

        Dim newLg As LoadUsage
        Dim cl As LoadCase

        ClCt = 0

        For LCombCt As Integer = 1 To NumberRevitLoadCombos

            StatusForm.lbl.Text = "Adding Load Combo...(" & Trim(Str(LCombCt)) & "/" & Trim(Str(NumberRevitLoadCombos)) & ")"
            StatusForm.Refresh()

            With ZENLELIXLoadCombos(LCombCt)

                Try
                    'create the arrays that hold the load case objects and load combination objects

                    lcRevitCases.Clear()
                    ' Any positive count sizes the array to hold one factor per listed case.
                    ' Otherwise a single slot is allocated so the array is never left unassigned.
                    If .NumberLoadCases > 0 Then
                        ' lcFac starts with one slot per listed case and is trimmed below so it
                        ' holds only the factors of matched cases.
                        ReDim lcFac(.NumberLoadCases - 1)
                    Else
                        ReDim lcFac(0)
                    End If

                    ' ClCt starts at -1 so that the first matched case lands at index 0 of both
                    ' lcRevitCases and lcFac. This keeps cases and factors paired by position.
                    ClCt = -1
                    For j As Integer = 1 To .NumberLoadCases
                        cl = FindLoadCaseFromName(.LoadCases(j))
                        If Not cl Is Nothing Then
                            ClCt = ClCt + 1
                            lcRevitCases.Append(cl)
                            lcFac(ClCt) = .Factors(j)
                        End If
                    Next
                    ' Suppose 3 cases are listed and the second is unknown. ClCt ends at 1, lcFac
                    ' keeps factors 1 and 3 at indices 0 and 1, and lcRevitCases holds the two
                    ' matching cases. If no case matches, ClCt is -1 and the array becomes empty.
                    ReDim Preserve lcFac(ClCt)

                    ' Str puts a leading space before non-negative numbers, so the third combo
                    ' gets the usage name "ZENLELIX- 3". This name is not trimmed, unlike the
                    ' status text.
                    newLg = pApplication.ActiveUIDocument.Document.Create.NewLoadUsage("ZENLELIX-" & Str(LCombCt))
                    ' Each combination gets its own new load usage, and it is the only item in the
                    ' usage array.
                    lcUsageArr.Clear()
                    lcUsageArr.Append(newLg)

                    'create the new load case combination

                    newlco = pApplication.ActiveUIDocument.Document.Create.NewLoadCombination(.Name, lcCombStates, lcCombTypes, lcFac, lcRevitCases, lcRevitCombos, lcUsageArr)

                Catch ex As Exception
                    ' The warning names the failing combination, and the loop continues with the
                    ' next one.
                    AddWarning(ex.Message, 0, "add load combo '" & .Name & "'")
                End Try

            End With

        Next

    End Sub

    Public Function FindLoadCaseFromName(ByVal inName As String) As LoadCase

        ' The name is tried exactly first. If that fails, every underscore is replaced with a
        ' space and the lookup is tried again, so "DEAD_LOAD" finds a case stored as "DEAD LOAD".
        ' When neither form is a key, the result is Nothing, and callers use that to skip the
        ' record.
        If m_LoadCases.ContainsKey(inName) Then
            Return m_LoadCases(inName)
        Else
            Dim altname As String = inName.Replace("_"c, " "c)
            If m_LoadCases.ContainsKey(altname) Then
                Return m_LoadCases(altname)
            Else
                Return Nothing
            End If
        End If

    End Function

End Module
