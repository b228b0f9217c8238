' Turns Revit element and family-type parameters into export data: end-release codes for column
' tops and for both ends of framing members, a cardinal point with geometry offsets for framing
' members, and section type names with their dimensions. Each release list function reads a
' detailing integer and returns either a preset six-entry list or one built from six separate
' parameters. On bad input it logs a warning and returns Nothing. The Sub wrappers add those
' entries, weighted, into a caller-owned 1-based IR array. Section import first normalizes family
' and parameter names through ImperialFamilyOrParameterName, then dispatches on the family name to
' routines that fill numbered slots in Section.Parameters.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports System.Math
Imports System.Double

Partial Module modExport

    Friend Function GetColumnTopReleasesList(ByVal elem As Element) As List(Of Integer)
        ' The preset lists are Static, so each call that picks a preset returns the same list
        ' object. A caller that modifies the returned list changes what later calls return for
        ' that preset.
        Static rFree As New List(Of Integer) From {0, 0, 0, 0, 0, 0}  'vert translations and rotations are free
        Static rFixed As New List(Of Integer) From {0, 0, 0, 1, 1, 1}  'assume fixed fixed by default
        Static rPinned As New List(Of Integer) From {0, 0, 0, 0, 1, 1}  'allow rotation about one axis

        Try
            ' LookupParameter returns Nothing when the element lacks the parameter, so .AsInteger
            ' then throws; the Catch below turns that into a warning and a Nothing result.
            Select Case elem.LookupParameter("Column Top Detailing").AsInteger
                Case 0 : Return rFree
                Case 1 : Return rFixed
                Case 2 : Return rPinned
                Case 3
                    ' Custom detailing: entries are read in the fixed order Fx, Fy, Fz, Mx, My,
                    ' Mz, matching the positions of the preset lists.
                    Dim releaseCode As New List(Of Integer)(6)

                    releaseCode.Add(elem.LookupParameter("Column Top Fx").AsInteger)
                    releaseCode.Add(elem.LookupParameter("Column Top Fy").AsInteger)
                    releaseCode.Add(elem.LookupParameter("Column Top Fz").AsInteger)
                    releaseCode.Add(elem.LookupParameter("Column Top Mx").AsInteger)
                    releaseCode.Add(elem.LookupParameter("Column Top My").AsInteger)
                    releaseCode.Add(elem.LookupParameter("Column Top Mz").AsInteger)

                    Return releaseCode

                Case Else
                    ' Detailing values outside 0 to 3 produce no list, so the caller's IR array is
                    ' left unchanged.
                    AddWarning("release code out of range", elem.Id.IntegerValue, "retrieve Revit column releases")
                    Return Nothing
            End Select
        Catch ex As Exception
            ' Any failure, such as a missing custom parameter, discards the partly built list
            ' rather than returning fewer than six entries.
            AddWarning(ex.Message, elem.Id.IntegerValue, "retrieve Revit column releases")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds the column-top release code into IR(1) to IR(6), each doubled. IR is indexed from 1 and
    ''' must have an upper bound of at least 6.
    ''' </summary>
    Private Sub GetColumnTopReleases(ByVal elem As Element, ByRef IR() As Integer)

        Dim release As List(Of Integer) = GetColumnTopReleasesList(elem)

        ' A warning was already logged by the list function, so the only effect here is to skip
        ' the addition.
        If release Is Nothing Then
            Return
        End If

        ' IR(i) pairs with list entry i - 1: IR(4) receives the Mx entry times 2.
        For i = 1 To 6
            IR(i) += (release(i - 1) * 2)
        Next
    End Sub

    ''' <summary>
    ''' Same selection rules as the column-top version, reading the "Start Frame" parameters and
    ''' logging under the framing-member context.
    ''' </summary>
    Friend Function GetStartFrameReleasesList(ByVal elem As Element) As List(Of Integer)
        Static rFree As New List(Of Integer) From {0, 0, 0, 0, 0, 0}  'vert translations and rotations are free
        Static rFixed As New List(Of Integer) From {0, 0, 0, 1, 1, 1}  'assume fixed fixed by default
        Static rPinned As New List(Of Integer) From {0, 0, 0, 0, 1, 1}  'allow rotation about one axis


        Try
            Select Case elem.LookupParameter("Start Frame Detailing").AsInteger
                Case 0 : Return rFree
                Case 1 : Return rFixed
                Case 2 : Return rPinned
                Case 3
                    Dim releaseCode As New List(Of Integer)(6)

                    releaseCode.Add(elem.LookupParameter("Start Frame Fx").AsInteger)
                    releaseCode.Add(elem.LookupParameter("Start Frame Fy").AsInteger)
                    releaseCode.Add(elem.LookupParameter("Start Frame Fz").AsInteger)
                    releaseCode.Add(elem.LookupParameter("Start Frame Mx").AsInteger)
                    releaseCode.Add(elem.LookupParameter("Start Frame My").AsInteger)
                    releaseCode.Add(elem.LookupParameter("Start Frame Mz").AsInteger)

                    Return releaseCode

                Case Else
                    AddWarning("release code out of range", elem.Id.IntegerValue, "retrieve Revit framing member releases")
                    Return Nothing
            End Select
        Catch ex As Exception
            AddWarning(ex.Message, elem.Id.IntegerValue, "retrieve Revit framing member releases")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Start-end codes are added with weight 1 and end codes with weight 2, so one IR array can
    ''' hold both ends. For example, from zeros, start pinned {0,0,0,0,1,1} and then end fixed
    ''' {0,0,0,1,1,1} give IR(4..6) = 2, 3, 3.
    ''' </summary>
    Private Sub GetStartFrameReleases(ByVal elem As Element, ByRef IR() As Integer)

        Dim release As List(Of Integer) = GetStartFrameReleasesList(elem)

        If release Is Nothing Then
            Return
        End If

        ' IR is accumulated, not assigned, so it must hold the intended starting values before the
        ' first call.
        For i = 1 To 6
            IR(i) += release(i - 1)
        Next
    End Sub

    ''' <summary>
    ''' Same selection rules again, reading the "End Frame" parameters.
    ''' </summary>
    Friend Function GetEndFrameReleaseslist(ByVal elem As Element) As List(Of Integer)
        Static rFree As New List(Of Integer) From {0, 0, 0, 0, 0, 0}  'vert translations and rotations are free
        Static rFixed As New List(Of Integer) From {0, 0, 0, 1, 1, 1}  'assume fixed fixed by default
        Static rPinned As New List(Of Integer) From {0, 0, 0, 0, 1, 1}  'allow rotation about one axis


        Try
            Select Case elem.LookupParameter("End Frame Detailing").AsInteger
                Case 0 : Return rFree
                Case 1 : Return rFixed
                Case 2 : Return rPinned
                Case 3
                    Dim releaseCode As New List(Of Integer)(6)

                    releaseCode.Add(elem.LookupParameter("End Frame Fx").AsInteger)
                    releaseCode.Add(elem.LookupParameter("End Frame Fy").AsInteger)
                    releaseCode.Add(elem.LookupParameter("End Frame Fz").AsInteger)
                    releaseCode.Add(elem.LookupParameter("End Frame Mx").AsInteger)
                    releaseCode.Add(elem.LookupParameter("End Frame My").AsInteger)
                    releaseCode.Add(elem.LookupParameter("End Frame Mz").AsInteger)

                    Return releaseCode

                Case Else
                    AddWarning("release code out of range", elem.Id.IntegerValue, "retrieve Revit framing member releases")
                    Return Nothing
            End Select
        Catch ex As Exception
            AddWarning(ex.Message, elem.Id.IntegerValue, "retrieve Revit framing member releases")
            Return Nothing
        End Try

    End Function

    Private Sub GetEndFrameReleases(ByVal elem As Element, ByRef IR() As Integer)

        Dim release As List(Of Integer) = GetEndFrameReleaseslist(elem)

        If release Is Nothing Then
            Return
        End If

        For i = 1 To 6
            ' The doubling keeps end-frame codes distinguishable from the start-frame codes added
            ' with weight 1.
            IR(i) += release(i - 1) * 2
        Next
    End Sub

    ''' <summary>
    ''' Works out the cardinal point from Z and Y justification parameters. The four offsets are
    ''' ByRef: each one keeps the caller's incoming value when its parameter is absent.
    ''' </summary>
    Private Function GetFrameCardinalPoint(ByVal fam As FamilyInstance, ByRef startGeometryOffsetZ As Double, ByRef startGeometryOffsetY As Double, ByRef endGeometryOffsetZ As Double, ByRef endGeometryOffsetY As Double) As Integer
        'returns cardinal point as defined below

        '   TOP     1 2 3
        '   CENTER  4 5 6
        '   BOTTOM  7 8 9

        Dim famType As StructuralType
        Dim justificationZ As Integer
        Dim justificationY As Integer
        Dim p As Parameter
        Dim defineStartCardinalPoint As Boolean = True

        famType = fam.StructuralType


        ' When "Use Attached Girder Justification" is 1, the justification and start-offset
        ' lookups switch to the attached-end parameter names.
        p = fam.LookupParameter("Use Attached Girder Justification")
        If Not p Is Nothing AndAlso p.AsInteger = 1 Then defineStartCardinalPoint = False

        ' Fallback Z justification when the parameter is missing: 1 (center row) for beams and 0
        ' (bottom row) for every other structural type.
        If famType = StructuralType.Beam Then
            justificationZ = 1    'default for framing members
        Else
            justificationZ = 0    'default for columns
        End If
        p = fam.LookupParameter(If(defineStartCardinalPoint, "Z Justification", "Attached End Z Justification"))
        If Not p Is Nothing Then justificationZ = p.AsInteger

        p = fam.LookupParameter(If(defineStartCardinalPoint, "z offset value", "Attach End Z Offset value"))
        If Not p Is Nothing Then startGeometryOffsetZ = p.AsDouble
        p = fam.LookupParameter(If(defineStartCardinalPoint, "y offset value", "Attach End Y Offset value"))
        If Not p Is Nothing Then startGeometryOffsetY = p.AsDouble

        ' End offsets start out equal to the start offsets. Only in attached mode can their own
        ' parameters replace them.
        endGeometryOffsetZ = startGeometryOffsetZ
        endGeometryOffsetY = startGeometryOffsetY

        If Not defineStartCardinalPoint Then
            p = fam.LookupParameter("Attached End Z Offset value")
            If Not p Is Nothing Then endGeometryOffsetZ = p.AsDouble
            p = fam.LookupParameter("Attached End Y Offset value")
            If Not p Is Nothing Then endGeometryOffsetY = p.AsDouble
        End If

        ' Y justification falls back to 1, which selects the middle column of the grid.
        justificationY = 1
        p = fam.LookupParameter(If(defineStartCardinalPoint, "Y Justification", "Attached End Y Justification"))
        If Not p Is Nothing Then justificationY = p.AsInteger

        ' Stays 0 when either justification value is outside 0 to 3.
        GetFrameCardinalPoint = 0

        ' Z picks the grid row (0 bottom, 1 or 2 center, 3 top) and Y picks the column (0 first, 1
        ' or 2 middle, 3 last). A beam with neither parameter gives Z = 1 and Y = 1, so 5. A
        ' column with Y = 3 gives Z = 0, so 9.
        Select Case justificationZ
            Case 0    ' columns/braces 
                Select Case justificationY
                    Case 0 : GetFrameCardinalPoint = 7
                    Case 1, 2 : GetFrameCardinalPoint = 8
                    Case 3 : GetFrameCardinalPoint = 9
                End Select
            Case 1, 2  'framing
                Select Case justificationY
                    Case 0 : GetFrameCardinalPoint = 4
                    Case 1, 2 : GetFrameCardinalPoint = 5
                    Case 3 : GetFrameCardinalPoint = 6
                End Select
            Case 3  'walls
                Select Case justificationY
                    Case 0 : GetFrameCardinalPoint = 1
                    Case 1, 2 : GetFrameCardinalPoint = 2
                    Case 3 : GetFrameCardinalPoint = 3
                End Select
        End Select


    End Function

    ''' <summary>
    ''' Normalizes a family or parameter name. It trims the name, drops a leading "M_" and maps the
    ''' result through InternationalToEnglishFamilyAndParameterDictionary when a matching key
    ''' exists.
    ''' </summary>
    Friend Function ImperialFamilyOrParameterName(ByVal InName As String) As String  'removes "M_" from start of type names created by Imperial Template

        InName = Trim(InName)

        ' The prefix check ignores case and needs more than two characters: "M_B" becomes "B", but
        ' "M_" alone is kept as is.
        If Len(InName) > 2 AndAlso UCase(Left(InName, 2)) = "M_" Then
            InName = Mid(InName, 3, Len(InName) - 2)
        End If

        ' Callers in this file pass upper-cased names, so the dictionary is looked up with
        ' upper-cased, prefix-stripped text. Names without an entry pass through unchanged.
        If InternationalToEnglishFamilyAndParameterDictionary.ContainsKey(InName) Then
            Return InternationalToEnglishFamilyAndParameterDictionary(InName)
        Else
            Return InName
        End If

    End Function

    ''' <summary>
    ''' Fills the section's name and normalized upper-case type, then picks a dimension reader by
    ''' family type.
    ''' </summary>
    Private Sub ImportOneSectionParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)  'read parameters for one section

        Section.Name = famSym.Name
        Dim strType As String = ImperialFamilyOrParameterName(UCase(famSym.Family.Name))
        Section.Type = strType

        Select Case strType
            Case "CONCRETE-RECTANGULAR-COLUMN" : ImportOneSectionConcreteRectangularParameters(Section, famSym)
            Case "CONCRETE-ROUND-COLUMN" : ImportOneSectionConcreteRoundParameters(Section, famSym)
            Case "CONCRETE-SQUARE-COLUMN", "PRECAST-SQUARE COLUMN" : ImportOneSectionConcreteSquareParameters(Section, famSym)
            Case "PRECAST-RECTANGULAR COLUMN" : ImportOneSectionPrecastRectangularParameters(Section, famSym)
            Case "ROUND BAR" : ImportOneSectionRoundBarParameters(Section, famSym)
            Case "PLATE" : ImportOneSectionPlateParameters(Section, famSym)
            Case "PRECAST-DOUBLE TEE" : ImportOneSectionPrecastDoubleTeeParameters(Section, famSym)
            Case "PRECAST-INVERTED TEE" : ImportOneSectionPrecastInvertedTeeParameters(Section, famSym)
            Case "PRECAST-L SHAPED BEAM" : ImportOneSectionPrecastLShapedBeamParameters(Section, famSym)
            ' Rectangular precast and concrete beams reuse the column reader because both are
            ' described by B and H alone.
            Case "PRECAST-RECTANGULAR BEAM", "CONCRETE-RECTANGULAR BEAM" : ImportOneSectionConcreteRectangularParameters(Section, famSym)
            Case "PRECAST-SINGLE TEE" : ImportOneSectionPrecastSingleTeeParameters(Section, famSym)
            Case "DIMENSION LUMBER-COLUMN", "GLULAM-SOUTHERN PINE-COLUMN", "GLULAM-WESTERN SPECIES-COLUMN", "PSL-PARALLEL STRAND LUMBER-COLUMN", "TIMBER-COLUMN" : ImportOneSectionWoodParameters(Section, famSym)
            Case "DIMENSION LUMBER", "GLULAM-SOUTHERN PINE", "GLULAM-WESTERN SPECIES", "LVL-LAMINATED VENEER LUMBER", "TIMBER" : ImportOneSectionWoodParameters(Section, famSym)
            Case "OPEN WEB JOIST", "PLYWOOD WEB JOIST" : ImportOneSectionWoodOpenWebJoistParameters(Section, famSym)
            ' Unrecognized family types get a Name and Type but no dimension data from this
            ' routine.
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Reads only width B and depth H for open-web and plywood-web joists. All other parameters of
    ''' the type are ignored.
    ''' </summary>
    Private Sub ImportOneSectionWoodOpenWebJoistParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)  'read parameters for Open Web Wood Joists

        Dim param As Parameter

        Section.NumberParameters = 2
        ' ReDim (2) creates slots 0 to 2. Slot 0 is unused, so the slot numbers line up with
        ' NumberParameters.
        ReDim Section.Parameters(2)
        Section.Parameters(1).Name = "B"
        Section.Parameters(2).Name = "H"

        ' Parameter names are upper-cased and normalized before matching, so a metric
        ' "M_"-prefixed or dictionary-mapped name still lands in its slot. If two parameters
        ' normalize to the same name, the last one read wins.
        For Each param In famSym.Parameters
            Dim Name As String = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case Name
                Case "H" : Section.Parameters(2).DValue = param.AsDouble
                Case "B" : Section.Parameters(1).DValue = param.AsDouble
                Case Else

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Used for concrete and precast rectangular columns and beams. B goes to slot 1 and H to slot
    ''' 2.
    ''' </summary>
    Private Sub ImportOneSectionConcreteRectangularParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)  'read parameters for concrete rectangular sections
        Dim param As Parameter

        Section.NumberParameters = 2
        ReDim Section.Parameters(2)
        Section.Parameters(1).Name = "B"
        Section.Parameters(2).Name = "H"

        For Each param In famSym.Parameters
            Dim Name As String = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case Name
                Case "H" : Section.Parameters(2).DValue = param.AsDouble
                Case "B" : Section.Parameters(1).DValue = param.AsDouble
                Case Else

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Fills five slots in the fixed order WIDTH, TEE WIDTH, STEM WIDTH, SLAB DEPTH, DEPTH. Any
    ''' slot with no matching parameter keeps the value ReDim gave it.
    ''' </summary>
    Private Sub ImportOneSectionPrecastDoubleTeeParameters(ByRef Section As rvtSection, ByVal famSym As FamilySymbol)  'read parameters for precast double tee sections
        Dim param As Parameter

        Section.NumberParameters = 5
        ReDim Section.Parameters(5)
        Section.Parameters(1).Name = "WIDTH"
        Section.Parameters(2).Name = "TEE WIDTH"
        Section.Parameters(3).Name = "STEM WIDTH"
        Section.Parameters(4).Name = "SLAB DEPTH"
        Section.Parameters(5).Name = "DEPTH"

        ' Matching uses exact normalized names, so "DEPTH" and "SLAB DEPTH" go to separate slots,
        ' and neither matches the other.
        For Each param In famSym.Parameters
            Dim Name As String = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case Name
                Case "WIDTH" : Section.Parameters(1).DValue = param.AsDouble
                Case "TEE WIDTH" : Section.Parameters(2).DValue = param.AsDouble
                Case "STEM WIDTH" : Section.Parameters(3).DValue = param.AsDouble
                Case "SLAB DEPTH" : Section.Parameters(4).DValue = param.AsDouble
                Case "DEPTH" : Section.Parameters(5).DValue = param.AsDouble
                Case Else

            End Select
        Next
    End Sub

End Module
