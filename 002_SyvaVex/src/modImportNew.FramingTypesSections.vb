Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports CydeRenGeom
Partial Module modImportNew
#Region "Framing Family Info"

#End Region

#Region "Etabs Section Info"
#End Region
#Region "Project Section Info"

#End Region

#Region "Framing Families"
    Private Function GetAllFramingFamilyNamesAndTypes() As Boolean

        ' The dictionary must already exist. It is rebuilt from scratch on each call.
        AvailableFramingTypes.Clear()

        'get the framing types in the project first
        InitialFramingTypes = GetProjectSectionTypes(BuiltInCategory.OST_StructuralFraming)
        'next get the framing types in the project family library that are in use
        Dim ProjectFramingTypeNames As New SortedDictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        For Each kvp In InitialFramingTypes.Keys
            Dim fName As String = kvp.fName
            'A project might not have any of the Custom_XX framing families so begin by checking for the family name.
            If ProjectFramingTypeNames.ContainsKey(fName) Then
                ProjectFramingTypeNames(fName).Add(kvp.tName)
            Else
                ProjectFramingTypeNames(fName) = New List(Of String) From {kvp.tName}
            End If
        Next

        For Each kvp In ProjectFramingTypeNames
            Dim fname As String = kvp.Key
            AvailableFramingTypes(fname) = kvp.Value.ToArray()
        Next

        RevitDBUtils.GetFramingFamilyNamesInLibrary()
        'At this point we want to fetch all the type names from the ones that haven't been loaded into the project
        'They're not likely to have section priorities (maybe if the companyProfilesXX have section names? doesn't check like that now but could be added)
        For Each kvp In FramingFamilyFilenames
            Dim fname As String = kvp.Key
            Dim rfaName As String = kvp.Value
            Dim txtName As String = System.IO.Path.ChangeExtension(rfaName, ".txt")
            ' The type catalog is the .txt file with the same name beside the RFA. Families whose
            ' catalog yields no types are not added here.
            Dim Typelist As String() = ParseCatalog(txtName)
            If Typelist IsNot Nothing AndAlso Typelist.Count > 0 Then
                If Not AvailableFramingTypes.ContainsKey(fname) Then
                    AvailableFramingTypes(fname) = Typelist
                Else
                    'It's possible that a parametric type could exist in both the project and the catalog. Project Types should take priority though.
                    Dim AvailT As New SortedSet(Of String)(AvailableFramingTypes(fname), StringComparer.OrdinalIgnoreCase)
                    For Each t As String In Typelist
                        AvailT.Add(t)
                    Next
                    Dim l As List(Of String) = New List(Of String)(AvailT)
                    AvailableFramingTypes(fname) = l.ToArray()
                End If
            End If
        Next

        'check if we haven't loaded the available Parametric Framing family types (from the project) and load them
        For Each kvp In ParametricFramingFamilyNamesInUse
            Dim fname As String = kvp.Key
            Dim inUse As Boolean = kvp.Value
            If Not inUse Then Continue For
            If AvailableFramingTypes.ContainsKey(fname) Then Continue For
            If Not FramingFamilyFilenames.ContainsKey(fname) Then Continue For
            Dim rfaFilename As String = FramingFamilyFilenames(fname)
            Dim typenames() As String = LoadEntireFamilyAndGetTypes(rfaFilename)
            If typenames Is Nothing Then Continue For
            AvailableFramingTypes(fname) = typenames
        Next
        'Add the framing types which currently support parametric geometry
        Dim parametricName As String = ParametricFramingFamilyNames(0)
        If AvailableFramingTypes.Count = 0 And FramingFamilyFilenames.ContainsKey(parametricName) Then
            Dim filename As String = FramingFamilyFilenames(parametricName)
            Dim typenames() As String = LoadEntireFamilyAndGetTypes(filename)
            If typenames IsNot Nothing Then
                AvailableFramingTypes(parametricName) = typenames
            End If
        End If


        ' The default is the first project framing type in PairStrings key order.
        If InitialFramingTypes.Count > 0 Then
            'grab the first framing type in the project if there are any
            Dim kvp As KeyValuePair(Of PairStrings, FamilySymbol) = InitialFramingTypes.First
            defaultFramingType = kvp.Value
        Else
            'It's really rare to find a framing type that's a not from a Structural Framing category so we'll get everything (that can be used for framing) in the project
            ProjectFramingFamilyTypes = GetProjectSectionTypes(BuiltInCategory.OST_StructuralFraming)
            If ProjectFramingFamilyTypes.Count > 0 Then
                Dim kvp As KeyValuePair(Of PairStrings, FamilySymbol) = ProjectFramingFamilyTypes.First
                defaultFramingType = kvp.Value
            End If
        End If
        ' This is the only False return. The caller gets a message box rather than an exception.
        If defaultFramingType Is Nothing Then
            MsgBox("Unable to import because there are no framing types in the project or the libraries.")
            Return False
        End If
        Return True
    End Function
#End Region
    Private Sub GetProjectDeckProfiles()

        Dim doc As Document = pApplication.ActiveUIDocument.Document
        If doc Is Nothing Then Exit Sub
        m_deckProfilesMap.Clear()
        'find the deck profile family
        Dim FamiliesInProject As List(Of Family) = RevitDBUtils.GetFamiliesOfCat(BuiltInCategory.OST_ProfileFamilies)
        ' Two passes are needed: the first decides whether any composite family exists, and the
        ' second uses that to choose which families contribute symbols.
        Dim foundComposite As Boolean = False
        Dim foundForm_Deck_Composite As Boolean = False
        For Each fam As Family In FamiliesInProject
            If fam Is Nothing Then Continue For

            Dim fName As String = fam.Name

            'there is a special case named "Form Deck_Composite"
            'also, other deck families may also be named "XXX_Composite", so search for this case first
            If String.Compare(fName, "Form Deck_Composite", True) = 0 Then
                'yep, this is it 
                foundComposite = True
                foundForm_Deck_Composite = True
                Exit For
            End If

            ' A name counts as composite when it contains "Composite" but not "Non", so names like
            ' "Non-Composite" stay out.
            If fName.IndexOf("Composite", StringComparison.CurrentCultureIgnoreCase) <> -1 AndAlso fName.IndexOf("Non", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                foundComposite = True
            End If
        Next
        For Each fam As Family In FamiliesInProject
            If fam Is Nothing Then Continue For
            Dim fName As String = fam.Name

            ' Once "Form Deck_Composite" is present, every other profile family is skipped,
            ' including other composite ones.
            If foundForm_Deck_Composite AndAlso String.Compare(fName, "Form Deck_Composite", True) <> 0 Then
                'we found a composite form deck family, so skip non-composite ones
                Continue For
            End If

            ' If no composite family exists at all, every profile family falls through here and
            ' contributes its symbols.
            If fName.IndexOf("Composite", StringComparison.CurrentCultureIgnoreCase) <> -1 AndAlso fName.IndexOf("Non", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                ' this family represents composite deck
            ElseIf foundComposite Then
                Continue For
            End If

            Dim symbSet As ISet(Of ElementId) = fam.GetFamilySymbolIds
            For Each symbId As ElementId In symbSet
                'get the symbol itself
                Dim elemType As Element = doc.GetElement(symbId)
                Dim symb As FamilySymbol = TryCast(elemType, FamilySymbol)
                If symb IsNot Nothing Then
                    'fetch the shape parameters from the family
                    Dim parameters As New DeckProfileParameters(0.0, 0.0, 0.0, 0.0)
                    Dim success As Boolean = GetDeckProfileParameters(symb, parameters)
                    If success Then
                        ' Only symbols whose profile parameters could be read are kept. Symbols
                        ' with equal parameters share a key, and the later one replaces the
                        ' earlier.
                        m_deckProfilesMap(parameters) = symb
                    End If
                End If
            Next
        Next


    End Sub
#Region "Load Cases and Combinations"
    Private Sub GetProjectLoadCases()
        m_LoadCases.Clear()
        Dim doc As Document = Nothing
        Dim loadcases As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(LoadCase), False)
        doc = pApplication.ActiveUIDocument.Document
        For Each lcid As ElementId In loadcases
            Dim elem As Element = doc.GetElement(lcid)
            Dim loadcase As LoadCase = TryCast(elem, LoadCase)
            ' Load cases are keyed by name. Unnamed ones are skipped, and a repeated name keeps
            ' the last case found.
            If loadcase IsNot Nothing AndAlso Not String.IsNullOrEmpty(loadcase.Name) Then
                m_LoadCases(loadcase.Name) = loadcase
            End If
        Next

    End Sub
    Private Sub GetProjectLoadCombinations()
        m_LoadCombinations.Clear()
        Dim doc As Document = Nothing
        Dim loadcombinations As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(LoadCombination), False)
        doc = pApplication.ActiveUIDocument.Document
        For Each lccid As ElementId In loadcombinations
            Dim elem As Element = doc.GetElement(lccid)
            Dim loadcombination As LoadCombination = TryCast(elem, LoadCombination)
            ' Same rule for combinations: unnamed ones are skipped, and the last of a repeated
            ' name wins.
            If loadcombination IsNot Nothing AndAlso Not String.IsNullOrEmpty(loadcombination.Name) Then
                m_LoadCombinations(loadcombination.Name) = loadcombination
            End If
        Next

    End Sub
#End Region

    Private Sub GetProjectTrusses()
        AllTrussesList.Clear()
        Dim doc As Document = Nothing
        Dim trusses As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Truss), False)
        doc = pApplication.ActiveUIDocument.Document
        For Each trid As ElementId In trusses
            Dim elem As Element = doc.GetElement(trid)
            Dim truss As Truss = TryCast(elem, Truss)
            If truss IsNot Nothing Then
                AllTrussesList.Add(truss)

            End If
        Next
    End Sub
    Friend Function IsATrussMember(elemId As ElementId) As Boolean
        ' Before GetProjectTrusses has filled the list, no element counts as a truss member.
        If AllTrussesList Is Nothing Then
            Return False
        End If
        For Each tr As Truss In AllTrussesList
            Dim memberInfo As TrussMemberInfo = tr.GetTrussMemberInfo(elemId)
            If memberInfo Is Nothing Then Continue For


            ' A valid host truss id means the element belongs to a truss already in the model.
            If memberInfo.hostTrussId <> ElementId.InvalidElementId Then
                'it's a truss in the revit model, so don't delete or modify it 
                Return True
            End If
        Next
        Return False
    End Function

#Region "Importing Cross Sections"
    Public Sub SetRequiredParametricFamilyNames(NumberZENLELIXLines As Integer, ZENLELIXLines() As rvtLines)
        'initialize the flags for parametric families in use
        For Each FamName As String In ParametricColumnFamilyNames
            ParametricColumnFamilyNamesInUse(FamName) = False
        Next
        For Each FamName As String In ParametricFramingFamilyNames
            ParametricFramingFamilyNamesInUse(FamName) = False
        Next

        ' ZENLELIXLines is read from index 1 to NumberZENLELIXLines, so element 0 is never used.
        For L1 As Integer = 1 To NumberZENLELIXLines
            ' A line that throws is skipped silently, and the remaining lines are still flagged.
            Try
                Dim ft As String = ImperialFamilyOrParameterName(ZENLELIXLines(L1).Section.Type)
                Dim hasParameters As Boolean = ZENLELIXLines(L1).Section.NumberParameters > 0 AndAlso Not String.IsNullOrEmpty(ft)
                ' LineType 1 is a column and every other value is framing. Family names not
                ' already in the flag dictionaries are ignored.
                Select Case ZENLELIXLines(L1).LineType
                    Case 1
                        If ParametricColumnFamilyNamesInUse.ContainsKey(ft) Then
                            ParametricColumnFamilyNamesInUse(ft) = True
                        End If
                    Case Else
                        If ParametricFramingFamilyNamesInUse.ContainsKey(ft) Then
                            ParametricFramingFamilyNamesInUse(ft) = True
                        End If
                End Select
            Catch ex As Exception

            End Try
        Next

    End Sub
    Public Sub ImportGetZENLELIXSections(NumberZENLELIXLines As Integer, ZENLELIXLines() As rvtLines)
        'empty the lists
        ZENLELIXColumnSections.Clear()
        ZENLELIXBeamSections.Clear()
        ZENLELIXBraceSections.Clear()
        'we've already read the section names, so now create the list of types that we will use on import (first use only)
        SelectedColumnTypes.Clear()
        SelectedBeamTypes.Clear()
        SelectedBraceTypes.Clear()

        ' Same 1-based indexing. A line that throws adds a warning, and the loop goes on with the
        ' next line.
        For L1 = 1 To NumberZENLELIXLines
            Try

                Dim SectionName As String = Trim(ZENLELIXLines(L1).Section.Name)
                Dim ft As String = ImperialFamilyOrParameterName(ZENLELIXLines(L1).Section.Type)
                Dim hasParameters As Boolean = ZENLELIXLines(L1).Section.NumberParameters > 0 AndAlso Not String.IsNullOrEmpty(ft)
                Dim ltype As Integer = ZENLELIXLines(L1).LineType

                ' A line matching an existing Revit truss member is treated as a brace (3)
                ' whatever its LineType, so it gets a brace type.
                If IsReimportedRevitTrussMember(ZENLELIXLines(L1).GUIDS.RevitGUID) Then
                    ltype = 3 'brace
                End If
                ' LineType values other than 1, 2 and 3 add nothing. A stored pair of ("","")
                ' means no family type was found for that section name.
                Select Case ltype
                    Case 1
                        'only grab types that aren't already in the list
                        If Not ZENLELIXColumnSections.ContainsKey(SectionName) Then
                            ' The first line carrying a section name decides its type. Later lines
                            ' with the same name reuse it.
                            ZENLELIXColumnSections(SectionName) = ZENLELIXLines(L1).Section
                            'grab a default family type for this section
                            If hasParameters Then
                                'the name needs to be capitalized as it is in the library
                                Dim captialized_ft As String = GetParametricTypeCapitalization(ft, AvailableColumnTypes)

                                'Column type == ft
                                Dim success As Boolean = AddParametricTypeToAvailableTypes(captialized_ft, SectionName, 1, AvailableColumnTypes)
                                ' On success the section name itself becomes the type name inside
                                ' the parametric family, and it is added to AvailableColumnTypes.
                                If success Then
                                    SelectedColumnTypes(SectionName) = New PairStrings(captialized_ft, SectionName)
                                Else
                                    'the load failed, so revert to default
                                    SelectedColumnTypes(SectionName) = New PairStrings("", "")
                                End If
                            Else
                                'Column type == fam + ":" + tName
                                Dim tn As String = Nothing
                                ' An exact match across all families is tried before the looser
                                ' contains match. This matters because the contains match could
                                ' pick a different family first.
                                Dim fam As String = GetFamilyFromSectionName(AvailableColumnTypes, SectionName, True, tn)
                                If fam IsNot Nothing Then
                                    'yes, it's already loaded into the project
                                    SelectedColumnTypes(SectionName) = New PairStrings(fam, tn)
                                Else
                                    'not in the project
                                    'load a family based on the section name given to me by ZenleLix.  This is trusting that a framing family with that name includes the appropriate Type
                                    fam = GetFamilyFromSectionName(AvailableColumnTypes, SectionName, False, tn)
                                    If fam IsNot Nothing Then
                                        SelectedColumnTypes(SectionName) = New PairStrings(fam, tn)
                                    Else
                                        'the load failed, so revert to default
                                        SelectedColumnTypes(SectionName) = New PairStrings("", "")
                                    End If
                                End If

                            End If
                        End If
                    Case 2
                        'only grab types that aren't already in the list
                        If Not ZENLELIXBeamSections.ContainsKey(SectionName) Then
                            ZENLELIXBeamSections(SectionName) = ZENLELIXLines(L1).Section
                            'grab a default family type for this section
                            If hasParameters Then
                                'the name needs to be capitalized as it is in the library
                                Dim captialized_ft As String = GetParametricTypeCapitalization(ft, AvailableFramingTypes)

                                'Beam type == ft
                                Dim success As Boolean = AddParametricTypeToAvailableTypes(captialized_ft, SectionName, 2, AvailableFramingTypes)
                                ' Same rule as for columns, with the type added to
                                ' AvailableFramingTypes.
                                If success Then
                                    SelectedBeamTypes(SectionName) = New PairStrings(captialized_ft, SectionName)
                                Else
                                    'the load failed, so revert to default
                                    SelectedBeamTypes(SectionName) = New PairStrings("", "")
                                End If
                            Else
                                'Beam type == fam + ":" + tName
                                Dim tn As String = Nothing
                                Dim fam As String = GetFamilyFromSectionName(AvailableFramingTypes, SectionName, True, tn)
                                If fam IsNot Nothing Then
                                    'yes, it's already loaded into the project
                                    SelectedBeamTypes(SectionName) = New PairStrings(fam, tn)
                                Else
                                    'not in the project
                                    'load a family based on the section name given to me by ZenleLix.  This is trusting that a framing family with that name includes the appropriate Type
                                    fam = GetFamilyFromSectionName(AvailableFramingTypes, SectionName, False, tn)
                                    If fam IsNot Nothing Then
                                        SelectedBeamTypes(SectionName) = New PairStrings(fam, tn)
                                    Else
                                        'the load failed, so revert to default
                                        SelectedBeamTypes(SectionName) = New PairStrings("", "")
                                    End If
                                End If

                            End If
                        End If
                    Case 3
                        'only grab types that aren't already in the list
                        If Not ZENLELIXBraceSections.ContainsKey(SectionName) Then
                            ZENLELIXBraceSections(SectionName) = ZENLELIXLines(L1).Section
                            'grab a default family type for this section
                            If hasParameters Then
                                'the name needs to be capitalized as it is in the library
                                Dim captialized_ft As String = GetParametricTypeCapitalization(ft, AvailableFramingTypes)


                                'Brace type == ft
                                Dim success As Boolean = AddParametricTypeToAvailableTypes(captialized_ft, SectionName, 3, AvailableFramingTypes)
                                ' Braces share AvailableFramingTypes with beams, so a parametric
                                ' type added for a beam is also visible here.
                                If success Then
                                    SelectedBraceTypes(SectionName) = New PairStrings(captialized_ft, SectionName)
                                Else
                                    'the load failed, so revert to default
                                    SelectedBraceTypes(SectionName) = New PairStrings("", "")
                                End If
                            Else
                                'Brace type == fam + ":" + tName
                                Dim tn As String = Nothing
                                Dim fam As String = GetFamilyFromSectionName(AvailableFramingTypes, SectionName, True, tn)
                                If fam IsNot Nothing Then
                                    'yes, it's already loaded into the project
                                    SelectedBraceTypes(SectionName) = New PairStrings(fam, tn)
                                Else
                                    'not in the project
                                    'load a family based on the section name given to me by ZenleLix.  This is trusting that a framing family with that name includes the appropriate Type
                                    fam = GetFamilyFromSectionName(AvailableFramingTypes, SectionName, False, tn)
                                    If fam IsNot Nothing Then
                                        SelectedBraceTypes(SectionName) = New PairStrings(fam, tn)
                                    Else
                                        'the load failed, so revert to default
                                        SelectedBraceTypes(SectionName) = New PairStrings("", "")
                                    End If
                                End If

                            End If
                        End If

                End Select
            Catch ex As Exception
                AddWarning(ex.Message, 0, " identify Revit Structure families for ZenleLix section names")
            End Try
        Next L1

    End Sub
    Private Function IsReimportedRevitTrussMember(revitUniqueId As String) As Boolean
        ' RevitGUID is looked up as an element UniqueId. An empty id or an element missing from
        ' the document gives False.
        If String.IsNullOrEmpty(revitUniqueId) Then
            Return False
        End If
        Dim elem As Element = pApplication.ActiveUIDocument.Document.GetElement(revitUniqueId)
        If elem Is Nothing Then
            Return False
        End If
        Return IsATrussMember(elem.Id)
    End Function
    Private Function AddParametricTypeToAvailableTypes(familyName As String, t As String, lt As Integer, availabletypes As SortedDictionary(Of String, String())) As Boolean
        ' The family is loaded from file only when it is not yet known. lt 1 looks in
        ' ColumnFamilyFilenames, and 2 or 3 in FramingFamilyFilenames. Any other lt, or an
        ' unlisted family, leaves filename as Nothing.
        If Not availabletypes.ContainsKey(familyName) Then
            'load the family and get the symbols
            'modImport throws an exception if false is returned
            Dim filename As String = Nothing
            If lt = 1 AndAlso ColumnFamilyFilenames.ContainsKey(familyName) Then
                filename = ColumnFamilyFilenames(familyName)
            ElseIf (lt = 2 OrElse lt = 3) AndAlso FramingFamilyFilenames.ContainsKey(familyName) Then
                filename = FramingFamilyFilenames(familyName)
            End If

            Dim typenames() As String = LoadEntireFamilyAndGetTypes(filename)
            If typenames Is Nothing Then Return False
            availabletypes(familyName) = typenames
        End If
        'add the type string to the list in availableTypes
        'this assumes availableTypes[ ] is already sorted and at the end we'll write it to an array as array is required in the global format
        Dim oldTypes As String() = availabletypes(familyName)
        ' The set ignores case, so adding "w12x26" next to "W12X26" changes nothing. Otherwise the
        ' array is rebuilt in sorted order.
        Dim newList As SortedSet(Of String) = New SortedSet(Of String)(oldTypes, StringComparer.OrdinalIgnoreCase)
        If Not newList.Contains(t) Then
            newList.Add(t)
            availabletypes(familyName) = newList.ToArray
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns the dictionary's spelling of a family name that matches ignoring case. An unmatched
    ''' name comes back unchanged.
    ''' </summary>
    Private Function GetParametricTypeCapitalization(zenlelixType As String, availabletypes As SortedDictionary(Of String, String())) As String
        For Each fname As String In availabletypes.Keys
            If String.Compare(fname, zenlelixType, True) = 0 Then
                'found it
                Return fname
            End If
        Next
        Return zenlelixType
    End Function
    ''' <summary>
    ''' Returns the family name and sets actualName to the matching type. It returns Nothing and
    ''' leaves actualName untouched when nothing matches.
    ''' </summary>
    Private Function GetFamilyFromSectionName(availabletypes As SortedDictionary(Of String, String()), selectedName As String, exact As Boolean, ByRef actualName As String) As String
        ' Families are visited in dictionary key order and types in array order. When several
        ' types qualify, the first one reached is returned, whether in the exact pass or the
        ' contains pass.
        For Each kvp As KeyValuePair(Of String, String()) In availabletypes
            Dim family As String = kvp.Key
            Dim typevalues() As String = kvp.Value

            For j As Integer = 0 To typevalues.Count - 1
                If exact Then
                    If String.Compare(typevalues(j), selectedName, True) = 0 Then
                        actualName = typevalues(j)
                        Return family
                    End If

                    ' Only a section name starting with "UB" or "UC" gets this second try, and
                    ' only against type names that contain the same suffix. The prefix is moved to
                    ' the end, so "UB305x165x40" is also compared, ignoring case, with
                    ' "305x165x40UB".
                    If selectedName.Length > 2 AndAlso selectedName.Substring(0, 2) = "UB" AndAlso typevalues(j).Contains("UB") Then
                        'also need to check adding $xxUB where $ is a size, to the end of the existing type name
                        Dim t As String = selectedName.Substring(2) + "UB"
                        If String.Compare(typevalues(j), t, True) = 0 Then
                            actualName = typevalues(j)
                            Return family
                        End If
                    ElseIf selectedName.Length > 2 AndAlso selectedName.Substring(0, 2) = "UC" AndAlso typevalues(j).Contains("UC") Then
                        'also need to check adding $xxUC where $ is a size, to the end of the existing type name
                        Dim t As String = selectedName.Substring(2) + "UC"
                        If String.Compare(typevalues(j), t, True) = 0 Then
                            actualName = typevalues(j)
                            Return family
                        End If

                    End If
                Else
                    ' In many cases the Revit name has the EtabsName above & to the right of it inside a box. At other times its parentheses contain a completely different name.
                    If RevitSectionNameContainsETABSName(typevalues(j), selectedName) Then
                        'this finds the first one, but should be the best and the most commonly used is probably selected first
                        actualName = typevalues(j)
                        Return family
                    End If
                End If
            Next j

        Next

        Return Nothing 'failed
    End Function
    Private Function RevitSectionNameContainsETABSName(revitName As String, etabsName As String) As Boolean
        If String.IsNullOrEmpty(revitName) Or String.IsNullOrEmpty(etabsName) Then
            Return False
        End If
        If Not revitName.Contains(etabsName) Then
            Return False
        End If

        ' Only the first occurrence of the section name is tested. In "W12X26 (W310X39)" the name
        ' "W12X26" ends at index 6, where the character is a space, so it matches. "W12X2" is
        ' followed by "6" there and is rejected, which keeps a shorter size from matching a longer
        ' one.
        Dim index As Integer = revitName.IndexOf(etabsName)
        index = index + etabsName.Length
        ' A section name that ends exactly at the end of the Revit name counts as a match.
        If index = revitName.Length Then
            Return True
        End If
        Dim c As Char = revitName(index)
        Return Not IsNumeric(c)
    End Function
    Public Function UpdateOneFloorSection(RevitFloorSymbol As FloorType, EtabsSection As rvtSection, matNo As Integer, Thickness As Double, logIt As Boolean) As Boolean
        Try

            Dim matName As String = ""
            ' matNo is 1-based up to NumberRevitMaterials. Zero or out-of-range values leave the
            ' material name empty.
            If matNo > 0 AndAlso matNo <= AutoDeskModel.NumberRevitMaterials Then
                matName = AutoDeskModel.RevitMaterials(matNo).MaterialName
            End If
            ' Parameters are passed on as usable only when the section has exactly six of them.
            Dim hasParameters As Boolean = EtabsSection.NumberParameters = 6
            Return UpdateCompoundStructureLayers(RevitFloorSymbol, Thickness, matName, hasParameters, EtabsSection.Parameters, logIt)

        Catch ex As Exception
            ' The warning carries the floor type id, and the call returns False instead of
            ' throwing.
            AddWarning(ex.Message, RevitFloorSymbol.Id.IntegerValue, "update floor type")
            Return False
        End Try
    End Function

#End Region
End Module
