' Brings the floor and wall sections of the imported model into Revit types. Floor and wall
' objects are first reduced to lists of unique section labels, each with a material number and a
' thickness. Each label is matched by name to an existing Revit type, and that type's
' compound-structure layers are adjusted. Every object then gets a 1-based pointer into the label
' list, or 0 when it has none. UpdateCompoundStructureLayers resizes and re-materials the thickest
' layer and, for composite decks, swaps in a deck profile from m_deckProfilesMap.
' ImportGetZENLELIXFloorCompositeDecks fills that map with duplicated profiles, so it must run
' first for those swaps to find them.
Option Explicit On
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Windows.Forms
Imports CydeRenGeom
Partial Module modImportNew

    '
    '  Rpplicate existing types to add new layers
    '

    Public Function UpdateCompoundStructureLayers(ByVal RevitFloorSymbol As HostObjAttributes, _
                                                  ByVal Thickness As Double, ByVal matName As String, _
                                                  ByVal composite As Boolean, ByVal deckParameters() As rvtParameter, _
                                                  ByVal logIt As Boolean) As Boolean
        ' Everything sits in one Try, so any Revit exception becomes a warning against the type's
        ' id and a False result.
        Try
            Dim matId As ElementId = Autodesk.Revit.DB.ElementId.InvalidElementId
            ' An empty or unknown material name leaves matId invalid. Further down, that means the
            ' layer material is left as it is.
            If Not String.IsNullOrEmpty(matName) AndAlso m_materialsMap.ContainsKey(matName) Then
                matId = m_materialsMap(matName).Id
            End If

            Dim cs = RevitFloorSymbol.GetCompoundStructure()
            Dim layers As IList(Of CompoundStructureLayer) = cs.GetLayers()
            ' A type with no layers gets a single structural layer of the requested thickness and
            ' material. The composite flag and deck parameters are ignored on this path.
            If layers Is Nothing Then
                Dim layer As New CompoundStructureLayer()
                layer.[Function] = MaterialFunctionAssignment.Structure
                layer.Width = Thickness
                layer.MaterialId = matId

                layers = New List(Of CompoundStructureLayer)(1)
                layers.Add(layer)
                cs.SetLayers(layers)
                RevitFloorSymbol.SetCompoundStructure(cs)

                Return True
            End If

            ' Only the thickest layer is resized and re-materialed; every other layer keeps its
            ' width and material.
            Dim idxThickest As Integer = GetIndexOfThickestLayer(layers)
            Dim updteThickness As Boolean = False
            
            ' For composite decks the target width is the slab Thickness plus deck parameter 2,
            ' the value passed as hr. Example: Thickness 0.3 and parameter 0.15 give 0.45. A
            ' current width of 0.455 is within the 0.01 tolerance and is kept, while 0.5 is
            ' rewritten to 0.45.
            If composite Then
                If Math.Abs(layers(idxThickest).Width - (Thickness + deckParameters(2).DValue)) > 0.01 Then
                    layers(idxThickest).Width = Thickness + deckParameters(2).DValue
                    updteThickness = True
                End If
            Else
                If Math.Abs(layers(idxThickest).Width - Thickness) > 0.01 Then
                    layers(idxThickest).Width = Thickness
                    updteThickness = True
                End If
            End If

            Dim updateMaterial As Boolean = False
            ' The material is replaced only when a valid id was resolved and it differs from the
            ' layer's current one.
            If matId <> Autodesk.Revit.DB.ElementId.InvalidElementId AndAlso _
                layers(idxThickest).MaterialId <> matId Then
                layers(idxThickest).MaterialId = matId
                updateMaterial = True
            End If

            ' The deck layer is searched for only on composite calls. Non-composite calls
            ' therefore never read deckParameters, and callers may pass Nothing.
            Dim deckLayerIdx As Integer = If(composite, GetIndexOfDeckLayer(layers), -1)

            Dim valid As Boolean = True

            Dim updtDeckProfile As Boolean = False
            If deckLayerIdx <> -1 Then
                ' The argument order is wr, Sr, hr, rr, taken from deck parameters 3, 5, 2, 4.
                ' ImportGetZENLELIXFloorCompositeDecks builds its keys in the same order, so the
                ' map lookups agree.
                Dim requiredDParmaeters As New DeckProfileParameters(
                    deckParameters(3).DValue,
                    deckParameters(5).DValue,
                    deckParameters(2).DValue,
                    deckParameters(4).DValue)

                ' The current profile's values are read back from its parameters. isSame is False
                ' when GetDeckProfileParameters fails, so a profile that cannot be read is treated
                ' as different.
                Dim ds As FamilySymbol = DirectCast(GetElementFromRevitID(layers(deckLayerIdx).DeckProfileId), FamilySymbol)
                Dim dp As New DeckProfileParameters()

                Dim isSame As Boolean = GetDeckProfileParameters(ds, dp) AndAlso requiredDParmaeters = dp

                ' A swap happens only when the map holds a profile with exactly the required
                ' values. Otherwise the current profile stays, with no warning.
                If Not isSame AndAlso m_deckProfilesMap.ContainsKey(requiredDParmaeters) Then
                    Dim foundDp As FamilySymbol = m_deckProfilesMap(requiredDParmaeters)
                    ' A failed assignment is swallowed, and updtDeckProfile stays False, so
                    ' nothing is logged for it.
                    Try
                        layers(deckLayerIdx).DeckProfileId = foundDp.Id

                        updtDeckProfile = True
                    Catch ex As Exception

                    End Try

                    valid = cs.IsLayerValid(deckLayerIdx, layers(deckLayerIdx))
                End If
            End If

            ' Returning here skips SetLayers and validation, so an unchanged type is neither
            ' rewritten nor logged.
            If Not updteThickness And Not updateMaterial And Not updtDeckProfile Then
                Return True
            End If

            ' The edits so far live on the local layer list. They reach the type only through
            ' SetLayers here and SetCompoundStructure below.
            cs.SetLayers(layers)

            Dim errs As IDictionary(Of Integer, CompoundStructureError) = Nothing
            Dim hints As IDictionary(Of Integer, Integer) = Nothing
            ' The whole structure is validated against the active document, and the type is only
            ' updated when it passes.
            valid = cs.IsValid(pApplication.ActiveUIDocument.Document, errs, hints)

            If valid Then
                RevitFloorSymbol.SetCompoundStructure(cs)
            Else
                ' Only the first reported error becomes a message. DuplicateFunction,
                ' InvalidMaterial and InvalidSimpleWrapping leave errStr empty, so their warning
                ' carries only its heading.
                If errs.Count > 0 Then
                    Dim errStr As String = ""
                    Dim err As KeyValuePair(Of Integer, CompoundStructureError) = errs.First()

                    Select Case err.Value
                        Case CompoundStructureError.CoreThickness
                            errStr = "because the core is too thin"
                        Case CompoundStructureError.DuplicateFunction

                        Case CompoundStructureError.InvalidMaterial

                        Case CompoundStructureError.InvalidMaterialId
                            errStr = "due to invalid material id"
                        Case CompoundStructureError.InvalidProfileId
                            errStr = "due to invalid deck profile id"
                        Case CompoundStructureError.MembraneThick
                            errStr = "due to membrane too thick"
                        Case CompoundStructureError.MembraneToThin
                            errStr = "because a layer too thin"
                        Case CompoundStructureError.NoMembraneThick
                            errStr = "because a non membrane too thin"
                        Case CompoundStructureError.NoMembraneToThin
                            errStr = "because the outer layer is too thin"
                        Case CompoundStructureError.ZeroThickness
                            errStr = "because layer thickness can't be zero"
                        Case CompoundStructureError.InvalidSimpleWrapping

                    End Select

                    AddWarning(errStr, RevitFloorSymbol.Id.IntegerValue, "Unable to set compound object layers ")
                    Return False
                End If
            End If

            ' Each kind of change writes its own log entry, so a type changed in both thickness
            ' and material gets two entries.
            If logIt Then
                If updateMaterial Then
                    LogChange("Redefined layers material for " + RevitFloorSymbol.Name, RevitFloorSymbol.Id, "")
                End If

                If updtDeckProfile Then
                    LogChange("Redefined layers deck profile for " + RevitFloorSymbol.Name, RevitFloorSymbol.Id, "")
                End If

                If updteThickness Then
                    LogChange("Redefined layers thickness for " + RevitFloorSymbol.Name, RevitFloorSymbol.Id, "")
                End If
            End If
        Catch ex As Exception
            AddWarning(ex.Message, RevitFloorSymbol.Id.IntegerValue, "Unable to set compound object layers ")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Copies the hr, rr, wr and Sr parameters, by name, into h, r, w and s. A field with no
    ''' matching parameter keeps whatever value answer already held. A parameter that throws when
    ''' read as a double is skipped.
    ''' </summary>
    Public Function GetDeckProfileParameters(ByVal deckProfile As FamilySymbol, ByRef answer As DeckProfileParameters) As Boolean
        For Each param As Parameter In deckProfile.Parameters
            Dim pName As String = param.Definition.Name

            Try

                Select Case pName
                    Case "hr"
                        answer.h = param.AsDouble()

                    Case "rr"
                        answer.r = param.AsDouble()

                    Case "wr"
                        answer.w = param.AsDouble()

                    Case "Sr"
                        answer.s = param.AsDouble()

                    Case Else

                End Select

            Catch ex As Exception
                '' just skip it
            End Try
        Next

        ' Success needs h, w and s to be non-zero. r may stay zero, so a profile without an rr
        ' parameter still counts as read.
        Return answer.h <> 0.0 AndAlso answer.w <> 0.0 AndAlso answer.s <> 0.0
    End Function


    ''' <summary>
    ''' Builds the floor section list, updates the matching floor types, and then points each floor
    ''' at its section.
    ''' </summary>
    Public Sub ImportGetZENLELIXFloorSections(ByVal NumberZENLELIXFloors As Integer, ByVal ZENLELIXFloors() As rvtFloors, ByVal logIt As Boolean)
        Try
            Dim i, J As Integer
            Dim FloorName As String

            Dim TotEtabsSectionNames As Integer
            Dim EtabsSectionNames() As String = Nothing
            Dim matNos() As Integer = Nothing
            Dim Thicknesses() As Double = Nothing

            Dim ETABSSections() As rvtSection = Nothing

            ' Returns parallel 1-based arrays with one entry per unique label; element 0 is never
            ' filled.
            FillETABSSectionNameFloor(TotEtabsSectionNames, EtabsSectionNames, ETABSSections, matNos, Thicknesses)

            NumberZENLELIXFloorSections = TotEtabsSectionNames
            NumberETABSFloorSections = TotEtabsSectionNames

            ' Each array is sized to the section count, so indices 1 to N are valid and element 0
            ' stays empty.
            ReDim ZENLELIXFloorSections(NumberZENLELIXFloorSections)
            ReDim ZENLELIXFloorSectionXRefrence(NumberZENLELIXFloorSections)
            ReDim ZENLELIXFloorFamilySymbol(NumberZENLELIXFloorSections)

            For i = 1 To TotEtabsSectionNames
                ZENLELIXFloorSections(i) = EtabsSectionNames(i)
                ZENLELIXFloorSectionXRefrence(i) = i
                ZENLELIXFloorFamilySymbol(i) = Nothing
                ' Finds an existing floor type by label. It is Nothing when no type has that name,
                ' and that section is then left untouched.
                ZENLELIXFloorFamilySymbol(i) = GetFloorTypeFromName(ZENLELIXFloorSections(i))

                ' Sections with zero or negative thickness are not updated.
                If Thicknesses(i) > 0 Then
                    If Not ZENLELIXFloorFamilySymbol(i) Is Nothing Then
                        UpdateOneFloorSection(ZENLELIXFloorFamilySymbol(i), ETABSSections(i), matNos(i), Thicknesses(i), logIt)
                    End If
                End If
            Next i
            ' Each floor gets the index of its section in ZENLELIXFloorSections, or 0 when it is an
            ' opening, has no name parameter, or matches nothing.
            ReDim ZENLELIXFloorFamilySymbolPointer(NumberZENLELIXFloors)

            Dim match As Boolean

            For i = 1 To NumberZENLELIXFloors
                ' Openings keep the pointer 0 that the ReDim above set.
                If ZENLELIXFloors(i).IsOpening = False Then
                    match = False
                    ' Same labelling rule as FillETABSSectionNameFloor: the first section
                    ' parameter's text when it is non-blank, otherwise the section name. Here the
                    ' label is also trimmed before comparing.
                    FloorName = Trim(ZENLELIXFloors(i).Section.Name)
                    ' A section whose Parameters upper bound is 0 is never searched, so its
                    ' pointer stays 0 even when its name is in the list.
                    If UBound(ZENLELIXFloors(i).Section.Parameters) > 0 Then
                        If Trim(ZENLELIXFloors(i).Section.Parameters(1).SValue) <> vbNullString Then

                            FloorName = Trim(ZENLELIXFloors(i).Section.Parameters(1).SValue)

                        End If
                        ZENLELIXFloorFamilySymbolPointer(i) = 0
                        ' A linear search that stops at the first hit. Labels are unique, so at
                        ' most one index can match.
                        For J = 1 To NumberZENLELIXFloorSections
                            If ZENLELIXFloorSections(J) = FloorName Then
                                match = True
                                ZENLELIXFloorFamilySymbolPointer(i) = J
                                Exit For
                            End If
                        Next J
                    End If
                End If

            Next i
            ReDim Preserve ZENLELIXFloorSections(NumberZENLELIXFloorSections)
            ReDim Preserve ZENLELIXFloorSectionXRefrence(NumberZENLELIXFloorSections)
            ReDim Preserve ZENLELIXFloorFamilySymbol(NumberZENLELIXFloorSections)

            Exit Sub

        Catch ex As Exception
            ' Any exception abandons the remaining mapping, leaving the arrays partly filled, and
            ' it is reported as one warning with id 0.
            AddWarning(ex.Message, 0, "identify Revit Structure families for ZenleLix floor section names")
        End Try
    End Sub

    Public Sub ImportGetZENLELIXFloorCompositeDecks()
        ' The map's first profile is the template for every new profile, so nothing can be created
        ' from an empty map.
        If m_deckProfilesMap.Count = 0 Then
            Exit Sub
        End If

        For ZENLELIXFloorPtr As Integer = 1 To AutoDeskModel.NumberRevitFloors
            Try
                Dim Label As String
                ' The label is the first parameter's text, else the section name, else "Untitled".
                ' It is used only to name a new profile.
                Dim s As String = If(AutoDeskModel.RevitFloors(ZENLELIXFloorPtr).Section.NumberParameters >= 1, AutoDeskModel.RevitFloors(ZENLELIXFloorPtr).Section.Parameters(1).SValue, "")
                Dim bName As String = AutoDeskModel.RevitFloors(ZENLELIXFloorPtr).Section.Name
                Label = If(String.IsNullOrEmpty(s), bName, s)

                If String.IsNullOrEmpty(Label) Then
                    Label = "Untitled"
                End If

                With AutoDeskModel.RevitFloors(ZENLELIXFloorPtr)
                    ' Only sections with exactly six parameters are treated as composite decks.
                    If .Section.NumberParameters = 6 Then
                        ' The key is built in the same 3, 5, 2, 4 order as in
                        ' UpdateCompoundStructureLayers, so equal deck values give equal keys.
                        Dim requiredDParmaeters As New DeckProfileParameters(
                            .Section.Parameters(3).DValue,
                            .Section.Parameters(5).DValue,
                            .Section.Parameters(2).DValue,
                            .Section.Parameters(4).DValue)

                        ' An existing profile with the same four values is reused. A new one is
                        ' made only for a value combination not yet in the map.
                        If Not m_deckProfilesMap.ContainsKey(requiredDParmaeters) Then
                            Dim op_FamSym As FamilySymbol = m_deckProfilesMap.Values.First()
                            Dim mustMatchName As String = op_FamSym.Name
                            Dim newName As String = Label & " DECK"

                            ' Any exception from Duplicate is caught below and reported for this
                            ' floor only; the loop moves on to the next floor.
                            Dim ns As FamilySymbol = DirectCast(op_FamSym.Duplicate(newName), FamilySymbol)

                            If ns Is Nothing Then
                                Continue For
                            End If

                            ' Each named parameter is set from its section value. A parameter that
                            ' cannot be set keeps the template's value, and the profile is still
                            ' stored.
                            For Each param As Parameter In ns.Parameters
                                Dim pName As String = param.Definition.Name

                                Try
                                    Select Case pName
                                        Case "hr"
                                            param.Set(.Section.Parameters(2).DValue)

                                        Case "rr"
                                            param.Set(.Section.Parameters(4).DValue)

                                        Case "wr"
                                            param.Set(.Section.Parameters(3).DValue)

                                        Case "Sr"
                                            param.Set(.Section.Parameters(5).DValue)

                                    End Select
                                Catch ex As Exception
                                    '' do nothing on errors
                                End Try
                            Next

                            ' Storing the new profile under its key lets later floors with the
                            ' same values reuse it instead of duplicating again.
                            m_deckProfilesMap(requiredDParmaeters) = ns
                        End If
                    End If
                End With
            Catch ex As Exception
                AddWarning(ex.Message, 0, "create Revit Structure deck profiles for ZenleLix decks sections")
            End Try
        Next

        ' Regenerates once, after all floors, so the new parameter values are applied before
        ' profiles are compared or assigned.
        pApplication.ActiveUIDocument.Document.Regenerate()
    End Sub

    ''' <summary>
    ''' Collects one entry per distinct wall label, skipping openings. The arrays start with room
    ''' for 100 entries and grow through AddInList.
    ''' </summary>
    Private Sub FillETABSSectionNameWalls(ByRef TotEtabsSectionNames As Integer, ByRef EtabsSectionNames() As String, _
                               ByRef ETABSSections() As rvtSection, ByRef etabsMatNos() As Integer, ByRef Thicknesses() As Double)
        Dim i As Integer
        Dim Label As String
        Dim matNo As Integer

        TotEtabsSectionNames = 0
        ReDim EtabsSectionNames(100)
        ReDim ETABSSections(100)
        ReDim etabsMatNos(100)
        ReDim Thicknesses(100)

        Dim s, bName As String
        For i = 1 To AutoDeskModel.NumberRevitWalls
            If AutoDeskModel.RevitWalls(i).isOpeningProp Then
                GoTo NextLooop
            End If

            s = ""
            If AutoDeskModel.RevitWalls(i).Section.NumberParameters >= 1 Then
                s = AutoDeskModel.RevitWalls(i).Section.Parameters(1).SValue
            End If

            bName = AutoDeskModel.RevitWalls(i).Section.Name

            ' In VB, comparing Nothing with "" is True, so a Nothing parameter text also falls
            ' back to the section name.
            If s = "" Then
                Label = bName
            Else
                Label = s
            End If

            ' "Unnamed" is used only when the section name is Nothing as well.
            If Label Is Nothing Then Label = "Unnamed"

            ' Takes the larger of the object's and the section's material numbers. A result
            ' outside 1 to NumberRevitMaterials later yields no material name.
            matNo = Math.Max(AutoDeskModel.RevitWalls(i).MatNo, AutoDeskModel.RevitWalls(i).Section.MatNo)

            ' AddInList discards repeated labels, so the first wall with a given label decides its
            ' section, material and thickness.
            AddInList(Label, AutoDeskModel.RevitWalls(i).Section, matNo, AutoDeskModel.RevitWalls(i).Thickness,
                      TotEtabsSectionNames, EtabsSectionNames, ETABSSections, etabsMatNos, Thicknesses)

NextLooop:
        Next i
    End Sub
    ''' <summary>
    ''' Floor counterpart of FillETABSSectionNameWalls, with an extra rule for choosing the label.
    ''' </summary>
    Private Sub FillETABSSectionNameFloor(ByRef TotEtabsSectionNames As Integer, ByRef EtabsSectionNames() As String, _
                               ByRef ETABSSections() As rvtSection, ByRef matNos() As Integer, ByRef Thicknesses() As Double)
        Dim i As Integer
        Dim Label As String
        Dim matNo As Integer

        TotEtabsSectionNames = 0
        ReDim EtabsSectionNames(100)
        ReDim ETABSSections(100)
        ReDim matNos(100)
        ReDim Thicknesses(100)

        Dim s, bName As String
        For i = 1 To AutoDeskModel.NumberRevitFloors
            If AutoDeskModel.RevitFloors(i).IsOpening Then
                GoTo NextLooop
            End If

            matNo = Math.Max(AutoDeskModel.RevitFloors(i).MatNo, AutoDeskModel.RevitFloors(i).Section.MatNo)

            ' Newer files, and floors tied to an area object, use the parameter-based label; other
            ' floors use only the section name. Or evaluates both sides, so FloorAreaObjectNo(i)
            ' is read even when the version test already holds.
            If EXRFileVersionNumber > 3 Or AutoDeskModel.FloorAreaObjectNo(i) > 0 Then
                s = ""

                If AutoDeskModel.RevitFloors(i).Section.NumberParameters >= 1 Then
                    s = AutoDeskModel.RevitFloors(i).Section.Parameters(1).SValue
                End If

                bName = AutoDeskModel.RevitFloors(i).Section.Name

                If s = "" Then
                    Label = bName
                Else
                    Label = s
                End If

                If Label Is Nothing Then Label = "Unnamed"
                AddInList(Label, AutoDeskModel.RevitFloors(i).Section, matNo, AutoDeskModel.RevitFloors(i).Thickness,
                          TotEtabsSectionNames, EtabsSectionNames, ETABSSections, matNos, Thicknesses)

            Else
                '' deleted sections can not be identified by area section name
                Label = AutoDeskModel.RevitFloors(i).Section.Name
                ' This branch falls back to "Untitled", while the labelled branch falls back to
                ' "Unnamed".
                If Label Is Nothing Then Label = "Untitled"

                AddInList(Label, AutoDeskModel.RevitFloors(i).Section, matNo, AutoDeskModel.RevitFloors(i).Thickness,
                         TotEtabsSectionNames, EtabsSectionNames, ETABSSections, matNos, Thicknesses)
            End If


NextLooop:
        Next i
    End Sub


    ''' <summary>
    ''' Appends a name and its data only when the name is not already among entries 1 to Tot. A
    ''' repeat returns with nothing changed, so the first values are kept.
    ''' </summary>
    Private Sub AddInList(ByVal InName As String, ByVal InSection As rvtSection, ByVal matNo As Integer, _
                          ByVal InThickness As Double, ByRef Tot As Integer, _
                          ByRef List() As String, ByRef Sections() As rvtSection, _
                          ByRef matNos() As Integer, ByRef Thicknesses() As Double)
        Dim i As Integer

        For i = 1 To Tot
            If InName = List(i) Then Exit Sub
        Next
        Tot = Tot + 1
        ' All four arrays grow together, by 100 spare slots, so they stay parallel. Example: if
        ' Tot becomes 101 while UBound is 100, every array is resized to 201.
        If UBound(List) < Tot Then
            ReDim Preserve List(Tot + 100)
            ReDim Preserve Sections(Tot + 100)
            ReDim Preserve matNos(Tot + 100)
            ReDim Preserve Thicknesses(Tot + 100)
        End If
        List(Tot) = InName
        Sections(Tot) = InSection
        matNos(Tot) = matNo
        Thicknesses(Tot) = InThickness
    End Sub


    ''' <summary>
    ''' Wall counterpart of ImportGetZENLELIXFloorSections; it updates the layers directly instead
    ''' of going through a floor-specific routine.
    ''' </summary>
    Public Sub ImportGetZENLELIXWallSections(ByVal NumberZENLELIXWalls As Integer, ByVal ZENLELIXWalls() As rvtWalls, ByVal logIt As Boolean)
        Try
            Dim i As Integer
            Dim J As Integer
            Dim WallFamily As String

            Dim TotEtabsSectionNames As Integer
            Dim EtabsSectionNames() As String = Nothing
            Dim matNos() As Integer = Nothing
            Dim Thicknesses() As Double = Nothing

            Dim ETABSSections() As rvtSection = Nothing

            FillETABSSectionNameWalls(TotEtabsSectionNames, EtabsSectionNames, ETABSSections, matNos, Thicknesses)

            NumberZENLELIXWallSections = TotEtabsSectionNames
            NumberETABSWallSections = TotEtabsSectionNames

            ReDim ZENLELIXWallSections(NumberZENLELIXWallSections)
            ReDim ZENLELIXWallSectionXRefrence(NumberZENLELIXWallSections)
            ReDim ZENLELIXWallFamilySymbol(NumberZENLELIXWallSections)

            For i = 1 To TotEtabsSectionNames
                ZENLELIXWallSections(i) = EtabsSectionNames(i)
                ZENLELIXWallSectionXRefrence(i) = i
                ZENLELIXWallFamilySymbol(i) = Nothing
                ZENLELIXWallFamilySymbol(i) = GetWallTypeFromName(ZENLELIXWallSections(i))
                Dim materialName As String = ""

                ' A material number outside 1 to NumberRevitMaterials gives an empty name, which
                ' UpdateCompoundStructureLayers treats as no material change.
                If (matNos(i) > 0 AndAlso matNos(i) <= AutoDeskModel.NumberRevitMaterials) Then
                    materialName = AutoDeskModel.RevitMaterials(matNos(i)).MaterialName
                End If

                ' Walls are updated whatever their thickness, as non-composite and with no deck
                ' parameters. The Boolean result is ignored, so failures show up only as warnings.
                If Not ZENLELIXWallFamilySymbol(i) Is Nothing Then
                    UpdateCompoundStructureLayers(ZENLELIXWallFamilySymbol(i), Thicknesses(i), materialName, False, Nothing, logIt)
                End If

            Next i

            ReDim ZENLELIXWallFamilySymbolPointer(NumberZENLELIXWalls)

            Dim match As Boolean

            For i = 1 To NumberZENLELIXWalls
                ' Openings jump past the search and keep the pointer 0 that the ReDim above set.
                If ZENLELIXWalls(i).isOpeningProp = True Then
                    GoTo NextWall
                End If
                match = False
                WallFamily = Trim(ZENLELIXWalls(i).Section.Name)
                ' As with floors, a section whose Parameters upper bound is 0 is never matched and
                ' keeps pointer 0.
                If UBound(ZENLELIXWalls(i).Section.Parameters) > 0 Then
                    If Trim(ZENLELIXWalls(i).Section.Parameters(1).SValue) <> vbNullString Then

                        WallFamily = Trim(ZENLELIXWalls(i).Section.Parameters(1).SValue)

                    End If
                    ZENLELIXWallFamilySymbolPointer(i) = 0
                    For J = 1 To NumberZENLELIXWallSections
                        If ZENLELIXWallSections(J) = WallFamily Then
                            match = True
                            ZENLELIXWallFamilySymbolPointer(i) = J
                            Exit For
                        End If
                    Next J
                End If
NextWall:
            Next
            ReDim Preserve ZENLELIXWallSections(NumberZENLELIXWallSections)
            ReDim Preserve ZENLELIXWallSectionXRefrence(NumberZENLELIXWallSections)
            ReDim Preserve ZENLELIXWallFamilySymbol(NumberZENLELIXWallSections)
            Exit Sub

        Catch ex As Exception
            ' One exception stops the whole wall mapping and is reported once, with id 0.
            AddWarning(ex.Message, 0, "identify Revit Structure wall types for ZenleLix wall section names")
        End Try
    End Sub

End Module
