Imports System.IO

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure

Imports CydeRenExt
Imports CydeRenGeom


Partial Module modImportNew

#Region "Available Families/Types/Materials/Properties"
    ' available column/framing families and types, plus their loaded Family Symbol, if loaded
    ' sorted by ToString so we don't have to again
    Friend AvailableColumnTypes As New SortedDictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Holds the same {family name, type names} shape as AvailableColumnTypes.
    ''' </summary>
    Friend AvailableFramingTypes As New SortedDictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
    ' sorted by {FamilyName, TypeName}
    Friend InitialColumnTypes As New SortedDictionary(Of PairStrings, FamilySymbol)(New PairStringsCompare)
    Friend InitialFramingTypes As New SortedDictionary(Of PairStrings, FamilySymbol)(New PairStringsCompare)

    Friend defaultColumnType As FamilySymbol = Nothing
    Friend defaultFramingType As FamilySymbol = Nothing

    ' a list of all the concrete deck profiles multidimension array as a list of structure object
    Public m_deckProfilesMap As New SortedDictionary(Of DeckProfileParameters, FamilySymbol)(New FourDoublesCompare)

    ' a list of all the floorTypes in the project
    Public m_FloorTypesList As New List(Of FloorType)
    ' a list of all the wallTypes in the project
    Public m_WallTypesList As New List(Of WallType)
    ' a list of all the materials in the project
    Public m_materialsMap As New SortedDictionary(Of String, Material)(StringComparer.OrdinalIgnoreCase)
    ' a list of all the structural materials in the project
    ' map = {material name, structural material}
    Public m_structuralMaterialsMap As New SortedDictionary(Of String, Material)(StringComparer.OrdinalIgnoreCase)
    ' a list of all the concrete materials by grade in the project
    ' map = {material grade, structural material}
    Public m_concreteMaterialsByGradeMap As New SortedDictionary(Of Double, Material)(New cMaterialGradeCompare)
    Public m_steelMaterialsByGradeMap As New SortedDictionary(Of Double, Material)(New cMaterialGradeCompare)
    Public m_woodMaterialsByEMap As New SortedDictionary(Of Double, Material)(New cMaterialGradeCompare)
    Public m_otherMaterialsByEMap As New SortedDictionary(Of Double, Material)(New cMaterialGradeCompare)

    ' a list of all the material physical and thermal properties in the project
    Public m_materialPropertySets As New SortedDictionary(Of String, PropertySetElement)(StringComparer.OrdinalIgnoreCase)
    ' a list of all levels in the project
    ' map = {Elevation,level}
    Public levelsDictionary As New SortedDictionary(Of Double, Level)(New cLevelElevCompare)

    Public SAP2000levelCutoffs As New SortedDictionary(Of Double, Double)(New cLevelElevCompare)

    Public m_LoadCases As New SortedDictionary(Of String, LoadCase)(StringComparer.OrdinalIgnoreCase)
    Public m_LoadCombinations As New SortedDictionary(Of String, LoadCombination)(StringComparer.OrdinalIgnoreCase)
#End Region

#Region "Parametric Column and Framing Families in Project"
    ''' <summary>
    ''' Set on each ImportInitialize call from the application's library paths.
    ''' </summary>
    Public RevitLibraryPaths As List(Of String)
    ' available parametric column family files, key = column family, string = filename
    Public ColumnFamilyFilenames As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ' available framing family files, key = framing family, string = filename
    Public FramingFamilyFilenames As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The first entry is the family loaded when the project has no column types at all.
    ''' </summary>
    Private ParametricColumnFamilyNames As List(Of String) = New List(Of String)({"Concrete-Rectangular-Column", "Concrete-Round-Column", "Concrete-Square-Column"})
    Private ParametricFramingFamilyNames As List(Of String) = New List(Of String)({"Concrete-Rectangular Beam", "Precast-L Shaped Beam", "Precast-Single Tee", "Plate", "Round Bar"})

    ''' <summary>
    ''' True marks a parametric family to load if it is not already available. False entries are
    ''' skipped.
    ''' </summary>
    Private ParametricColumnFamilyNamesInUse As New SortedDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
    Private ParametricFramingFamilyNamesInUse As New SortedDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Public StatusForm As ETABsExportNewModelForm
#End Region


#Region "ZENLELIX sections in the Model"
    ' key = section name, 
    ' returns parameters set if parametric section
    ' so we don't have to recompute for each frame element
    ' built while reading the frame connectivity/section assignments tables
    Public ZENLELIXColumnSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)
    Public ZENLELIXBeamSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)
    Public ZENLELIXBraceSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)

    ' Dictionaries to hold the column / beam sections selected for input to the model
    ' key = ZenleLix section name
    ' value = FamilyType, Section as a rvtSection object
    ' built from the UI on the Associations Tab
    Friend SelectedColumnTypes As New SortedDictionary(Of String, PairStrings)(StringComparer.OrdinalIgnoreCase)
    Friend SelectedBeamTypes As New SortedDictionary(Of String, PairStrings)(StringComparer.OrdinalIgnoreCase)
    Friend SelectedBraceTypes As New SortedDictionary(Of String, PairStrings)(StringComparer.OrdinalIgnoreCase)
#End Region

#Region "Parameterized Families in Project"

    ' column types available to the project
    ' key = {Column family, passType}
    Public ProjectColumnFamilyTypes As New SortedDictionary(Of PairStrings, FamilySymbol)(New PairStringsCompare)
    ' framing types available to the project
    Public ProjectFramingFamilyTypes As New SortedDictionary(Of PairStrings, FamilySymbol)(New PairStringsCompare)
#End Region

#Region "Mapping of Sections in Model to sections in the project"
    ' arrays built during the ETABs Import process
    ' at least one section got mapped to the project

    Public NumberZENLELIXFloorSections As Integer
    Public NumberETABSFloorSections As Integer ' the model's own; a mapping change appends Revit names after them
    Public ZENLELIXFloorSections() As String
    Public ZENLELIXFloorSectionXRefrence() As Integer
    ''' <summary>
    ''' Indices stay valid only while m_FloorTypesList is not rebuilt by GetProjectFloorTypes.
    ''' </summary>
    Public ZENLELIXFloorFamilySymbolPointer() As Integer ' points into m_FloorTypesList
    Public ZENLELIXFloorFamilySymbol() As FloorType

    Public NumberZENLELIXWallSections As Integer
    Public NumberETABSWallSections As Integer ' the model's own; a mapping change appends Revit names after them
    Public ZENLELIXWallSections() As String
    Public ZENLELIXWallSectionXRefrence() As Integer
    ''' <summary>
    ''' Points into m_WallTypesList. Indices stay valid only while that list is not rebuilt by
    ''' GetProjectWallTypes.
    ''' </summary>
    Public ZENLELIXWallFamilySymbolPointer() As Integer ' points into m_WallTypesList
    Public ZENLELIXWallFamilySymbol() As WallType

    ' all the mapped columns in the ETABs model
    Public NumberMappedColumns As Integer
    Public MappedColumns() As strMappingObject
    ' all the mapped beams in the ETABs model
    Public NumberMappedBeams As Integer
    Public MappedBeams() As strMappingObject
    ' all the mapped braces in the ETABs model
    Public NumberMappedBraces As Integer
    Public MappedBraces() As strMappingObject

    ' all the mapped slabs in the ETABs model
    Public NumberMappedFloors As Integer
    Public MappedFloors() As strMappingObject
    ' all the mapped walls in the ETABs model
    Public NumberMappedWalls As Integer
    Public MappedWalls() As strMappingObject

#End Region


#Region "Project Elements"
    ' all trusses in the ETABs model as Revit trusses
    Private AllTrussesList As New List(Of Truss)
#End Region

#Region "Initialize for ETABs Import"
    ''' <summary>
    ''' collect all the project families and types
    ''' preload the parametric column family types
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ImportInitialize() As Boolean

        Dim defaultType As FamilySymbol = Nothing

        ' get all the loadable active families in the project
        ' modify this list to rename Family names so can be used to create filenames to search 
        RevitLibraryPaths = RevitDBUtils.ImportGetLibraryPath(pApplication.Application)


        ' levels in the project
        GetProjectLevels()

        ImportGetRevitMaterials() ' get all the materials in the project

        GetProjectFloorTypes()

        GetProjectWallTypes()

        ' Levels, materials, floor and wall types are already collected by this point. A False
        ' return here leaves them filled.
        If Not GetAllColumnFamilyNamesAndTypes() Then
            Return False
        End If

        If Not GetAllFramingFamilyNamesAndTypes() Then
            Return False
        End If

        ' preload the concrete deck profiles available to the project
        GetProjectDeckProfiles()

        ' LOAD CASES
        GetProjectLoadCases()

        ' LOAD COMBINATIONS
        GetProjectLoadCombinations()

        ' get all the existing trusses in the project
        GetProjectTrusses()

        Return True

    End Function
#End Region


#Region "Levels"
    ' build a sorted dictionary of levels in the project
    ' mapped to the Z coordinate
    Private Sub GetProjectLevels()

        ' Cleared first so a repeated import does not mix in levels from an earlier run.
        levelsDictionary.Clear()

        Dim LevelIds = RevitDBUtils.GetElementsOfClass(GetType(Level), False)

        Dim doc = pApplication.ActiveUIDocument.Document

        For Each LevelId In LevelIds
            Dim ele = doc.GetElement(LevelId)
            Dim level = TryCast(ele, Level)

            If level IsNot Nothing Then
                Dim Elevation As Double = level.Elevation
                ' Keyed by elevation, so levels that cLevelElevCompare treats as equal keep only
                ' the last one enumerated.
                levelsDictionary(Elevation) = level
            End If
        Next

    End Sub
#End Region

#Region "Floors"
    ' a lst of all the floor types in the project
    Private Sub GetProjectFloorTypes()

        ' Cleared first, which invalidates any index held in ZENLELIXFloorFamilySymbolPointer from
        ' an earlier run.
        m_FloorTypesList.Clear()


        Dim SysTypeIDsList = RevitDBUtils.GetElementsOfClass(GetType(FloorType), False)

        Dim doc = pApplication.ActiveUIDocument.Document

        For Each SysTypeId In SysTypeIDsList
            Dim ele = doc.GetElement(SysTypeId)
            Dim sysType = TryCast(ele, FloorType)

            If sysType IsNot Nothing Then
                m_FloorTypesList.Add(sysType)
            End If
        Next

    End Sub
#End Region

#Region "Walls"
    ' a lst of all the wall types in the project
    Private Sub GetProjectWallTypes()

        ' Cleared first, which invalidates any index held in ZENLELIXWallFamilySymbolPointer from
        ' an earlier run.
        m_WallTypesList.Clear()


        Dim SysTypeIDsList = RevitDBUtils.GetElementsOfClass(GetType(WallType), False)
        Dim doc = pApplication.ActiveUIDocument.Document

        For Each SysTypeId In SysTypeIDsList
            Dim ele = doc.GetElement(SysTypeId)
            Dim sysType = TryCast(ele, WallType)

            If sysType IsNot Nothing Then
                m_WallTypesList.Add(sysType)
            End If
        Next

    End Sub
#End Region

#Region "Columns and Framing"
    ''' <summary>
    ''' Get all the Column and Framing Family Names and Types in the project
    ''' built dictionarys to map type string to type itself
    ''' pre-read the types of the parametric families if not in the project
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetAllColumnFamilyNamesAndTypes() As Boolean

        ' populate InitialColumnTypes with all currently loaded types to project
        ' and AvailableColumnTypes with all currently loaded families
        AvailableColumnTypes.Clear()

        ' Snapshot taken before any family is loaded below. Types loaded later in this function
        ' are not in it.
        InitialColumnTypes = GetProjectSectionTypes(BuiltInCategory.OST_StructuralColumns)

        Dim Family2Types As New SortedDictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        Dim ParametricFamilyToOpen As String = ParametricColumnFamilyNames(0)

        ' Groups the loaded type names by family. Each list follows the order of
        ' InitialColumnTypes keys.
        For Each ptLtype As PairStrings In InitialColumnTypes.Keys
            Dim familyName As String = ptLtype.fName
            If Family2Types.ContainsKey(familyName) Then
                Family2Types(familyName).Add(ptLtype.tName)
            Else
                Family2Types(familyName) = New List(Of String) From {ptLtype.tName}
            End If
        Next

        ' add to AvailableColumnTypes too
        For Each kvp As KeyValuePair(Of String, List(Of String)) In Family2Types
            Dim FamilyName As String = kvp.Key
            ' Overwrites any earlier entry, because AvailableColumnTypes was cleared at the start
            ' of this function.
            AvailableColumnTypes(FamilyName) = kvp.Value.ToArray()
        Next


        ' discover the types available to the column family, but don's load them

        RevitDBUtils.GetColumnFamilyNamesInLibrary() ' have to do this again as Part 2's botton does same thing

        ' look for txt files and read the type names from them
        For Each kvp As KeyValuePair(Of String, String) In ColumnFamilyFilenames
            Dim FamName As String = kvp.Key
            Dim catalogFile As String = kvp.Value
            ' The catalog is expected beside the family file, with the same base name and a .txt
            ' extension. For example, "Concrete-Round-Column.rfa" is read as
            ' "Concrete-Round-Column.txt".
            Dim catFilename As String = IO.Path.ChangeExtension(catalogFile, ".txt")

            Dim colTypes As String() = ParseCatalog(catFilename)
            ' ParseCatalog never returns an empty array, so the Nothing test is what filters
            ' missing or unusable catalogs.
            If colTypes IsNot Nothing AndAlso colTypes.Count > 0 Then
                If Not AvailableColumnTypes.ContainsKey(FamName) Then
                    AvailableColumnTypes(FamName) = colTypes
                Else
                    ' Merges catalog names with the types already loaded. Case-insensitive, so
                    ' "C1" and "c1" count as one. SortedSet keeps the first spelling added, which
                    ' is the loaded type's spelling, and the result comes out sorted.
                    Dim defaultSet As New SortedSet(Of String)(AvailableColumnTypes(FamName), StringComparer.OrdinalIgnoreCase)
                    For Each ty In colTypes
                        defaultSet.Add(ty)
                    Next
                    Dim defaultList As New List(Of String)(defaultSet)
                    AvailableColumnTypes(FamName) = defaultList.ToArray

                End If
            End If
        Next

        ' LOAD THE ENTIRE FAMILY HERE ONLY IF WE"RE PLANNING TO USE THE PARAMETRIC FAMILY AND IT ISN'T ALREADY LOADED TO THE PROJECT

        For Each kvp As KeyValuePair(Of String, Boolean) In ParametricColumnFamilyNamesInUse
            Dim FamName As String = kvp.Key
            ' Only families flagged True are loaded here. False entries stay unloaded.
            If Not kvp.Value Then
                Continue For 'used previously in the ETABsImport Module
            End If

            ' was the parametric column family set already loaded to the project
            If AvailableColumnTypes.ContainsKey(FamName) OrElse Not ColumnFamilyFilenames.ContainsKey(FamName) Then
                Continue For
            End If
            Dim FilenameToLoad = ColumnFamilyFilenames(FamName)
            Dim colTypes As String() = LoadEntireFamilyAndGetTypes(FilenameToLoad)
            If colTypes IsNot Nothing Then
                AvailableColumnTypes(FamName) = colTypes
            End If
        Next

        ' Fallback used only when no column family produced any types. It loads the first
        ' parametric family so a default column type can exist.
        If AvailableColumnTypes.Count = 0 And ColumnFamilyFilenames.ContainsKey(ParametricFamilyToOpen) Then
            ' need default column type
            Dim FilenameToLoad = ColumnFamilyFilenames(ParametricFamilyToOpen)
            Dim colTypes As String() = LoadEntireFamilyAndGetTypes(FilenameToLoad)
            If colTypes IsNot Nothing Then
                AvailableColumnTypes(ParametricFamilyToOpen) = colTypes
            End If
        End If


        ' get default column type
        If InitialColumnTypes.Count > 0 Then
            ' use First type
            Dim kvp = InitialColumnTypes.First
            defaultColumnType = kvp.Value ' .tName
        Else
            ' establish default column type
            ProjectColumnFamilyTypes = GetProjectSectionTypes(BuiltInCategory.OST_StructuralColumns)
            ' get the first type for the default if any
            If ProjectColumnFamilyTypes.Count > 0 Then
                Dim kvp = ProjectColumnFamilyTypes.First
                defaultColumnType = kvp.Value ' .tName
            End If
        End If

        ' Returning False makes ImportInitialize stop before framing types, deck profiles, load
        ' cases and trusses are collected.
        If defaultColumnType Is Nothing Then
            MsgBox("Unable to import because there are no column types in the project.")
            Return False
        End If
        Return True

    End Function


    Private Function ParseCatalog(catalogFilename As String) As String()
        If Not File.Exists(catalogFilename) Then
            Return Nothing
        End If
        Dim bDONE As Boolean = False
        Dim F As System.IO.StreamReader
        Try
            F = My.Computer.FileSystem.OpenTextFileReader(catalogFilename)
        Catch ex As Exception
            Return Nothing
        End Try

        Dim geomTypes As New List(Of String)

        Dim OneLine As String = ""
        Dim lNum As Integer = 1
        ' Peek returns -1 at end of stream, so the loop ends there. It also stops early if the
        ' next character is a NUL, because Peek then returns 0.
        While F.Peek > 0
            OneLine = F.ReadLine
            If lNum > 1 AndAlso Not String.IsNullOrEmpty(OneLine) Then
                Dim posComma As Integer = OneLine.IndexOf(","c)
                ' A line needs a comma after at least one character. "Type A,12,24" yields "Type
                ' A". A line starting with a comma or with no comma adds nothing.
                If posComma >= 1 Then
                    Dim typeName As String = OneLine.Substring(0, posComma)
                    ' skip the rest
                    geomTypes.Add(typeName)
                End If
            End If
            lNum += 1
        End While
        F.Close()
        ' Returns Nothing instead of an empty array, so callers need only test for Nothing.
        Return If(geomTypes.Count = 0, Nothing, geomTypes.ToArray)

    End Function


    ' get the types in the project symbols in the project currently for a {filename, typename}
    Private Function GatherInitialTypes(ByVal shortFilename As String, ByVal initialTypes As SortedDictionary(Of PairStrings, FamilySymbol)) As String()
        Dim TypesList As New List(Of String)
        For Each kvp In initialTypes.Keys
            ' The family name match ignores case. Returns Nothing when no type matches.
            If String.Compare(kvp.fName, shortFilename, True) = 0 Then
                TypesList.Add(kvp.tName)
            End If
        Next
        Return If(TypesList.Count = 0, Nothing, TypesList.ToArray)

    End Function


    Private Function GetProjectSectionTypes(cat As BuiltInCategory) As SortedDictionary(Of PairStrings, FamilySymbol)
        Dim doc = pApplication.ActiveUIDocument.Document

        ' Returns Nothing, not an empty dictionary, when there is no document or no family list.
        If doc Is Nothing Then
            Return Nothing
        End If


        Dim foundTypes As SortedDictionary(Of PairStrings, FamilySymbol) = New SortedDictionary(Of PairStrings, FamilySymbol)(New PairStringsCompare)
        Dim sectionFams As List(Of Family) = RevitDBUtils.GetFamiliesOfCat(cat)
        If sectionFams Is Nothing Then
            Return Nothing
        End If

        For Each famf As Family In sectionFams
            If famf Is Nothing Then
                Continue For
            End If
            Dim famN As String = famf.Name
            ' Keys use the converted family name, not Family.Name. Lookups must pass names through
            ' ImperialFamilyOrParameterName the same way.
            famN = ImperialFamilyOrParameterName(famN)

            Dim sectionTypes As ISet(Of ElementId) = famf.GetFamilySymbolIds

            ' get the types for this family that are in the model
            For Each Dbid In sectionTypes

                Dim ele As Element = doc.GetElement(Dbid)

                Dim DBsectionSymbol As FamilySymbol = TryCast(ele, FamilySymbol)
                If DBsectionSymbol Is Nothing Then
                    Continue For
                End If
                ' Type names are trimmed, so "W10x49 " and "W10x49" map to the same key.
                Dim t_name As String = Trim(DBsectionSymbol.Name)
                Dim cPair As New PairStrings(famN, t_name)
                ' The first symbol found for a {family, type} pair wins. This matters when two
                ' families convert to the same name.
                If Not foundTypes.ContainsKey(cPair) Then
                    foundTypes(cPair) = DBsectionSymbol
                End If

            Next
        Next
        Return foundTypes
    End Function


    Private Function LoadEntireFamilyAndGetTypes(filename As String) As String()
        If filename Is Nothing OrElse Not IO.File.Exists(filename) Then
            Return Nothing
        End If
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        If doc Is Nothing Then
            Return Nothing
        End If
        Dim loadedFamily As Family = Nothing
        ' LoadFamily changes the document, so the caller must hold an open transaction. It returns
        ' False when the family is already in the document, and that case yields Nothing here.
        If Not doc.LoadFamily(filename, loadedFamily) OrElse loadedFamily Is Nothing Then
            Return Nothing
        End If

        Dim availableTypes As New List(Of String)
        Dim sectionTypes As ISet(Of ElementId) = loadedFamily.GetFamilySymbolIds

        ' get the types for this family that are in the model
        For Each Dbid In sectionTypes

            Dim ele As Element = doc.GetElement(Dbid)

            Dim DBsectionSymbol As FamilySymbol = TryCast(ele, FamilySymbol)

            If DBsectionSymbol IsNot Nothing Then
                availableTypes.Add(Trim(DBsectionSymbol.Name))
            End If
        Next
        ' Nothing means no types, matching ParseCatalog, so callers can treat both results the
        ' same way.
        Return If(availableTypes.Count = 0, Nothing, availableTypes.ToArray)
    End Function

#End Region

End Module
