' Gathers helpers an add-in uses to work with the open Revit model: reading the running release
' and language, loading a localized-to-English name map from a text file, scanning the Revit
' content libraries for column and framing family files, and reading, writing and binding
' parameters. Most methods go through the shared pApplication handle and its active document. Some
' methods write module-level state that others read later, so GetCurrentRevitReleaseAndBuild has
' to run before the library scans pick folder names by language. Shared parameters flow from
' CreateSharedparameterFile through group, definition and category-set helpers to BindCategory.
' GUIDs are read from an extensible-storage entity, or from a text parameter when no entity is
' found. Setters share one pattern: skip when the value already matches, refuse read-only or
' wrongly typed parameters, and report through a changed flag whether a write happened.
Imports System.IO
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports System.Runtime.InteropServices

Public Module RevitDBUtils

    ''' <summary>
    ''' Full path of the shared parameter file. It must be assigned before CreateSharedparameterFile
    ''' runs, because that method creates and opens whatever file this names.
    ''' </summary>
    Public SharedParametersFileName As String
    ''' <summary>
    ''' Set by CreateSharedparameterFile, which passes it ByRef into CreateSharedFileForZENLELIX, to
    ''' record whether the shared parameter file could be created and opened. It stays False after
    ''' any failure.
    ''' </summary>
    Public SharedFileDefined As Boolean = False
    ''' <summary>
    ''' Identifies the extensible-storage schema that holds the stored GUID lists. Schema.Lookup
    ''' finds stored data only under this exact value, so changing it hides every entity written
    ''' under the previous value.
    ''' </summary>
    Private CydeRen2013GuidSchemaGuidString As String = "d4be718e-e5b6-42e4-b5a4-4f78d98d49d6"

    ''' <summary>
    ''' Warns the user and returns False when the running Revit version number does not contain the
    ''' required release text. As a side effect it also refreshes the shared release, build and
    ''' language values.
    ''' </summary>
    Public Function CheckMatchingRevitVersion(ByVal commandData As ExternalCommandData) As Boolean
        GetCurrentRevitReleaseAndBuild(commandData)
        If CurrentRevitRelease.Contains("2015") = False Then
            MsgBox("CydeRen Version 2015.0 requires Revit Structure 2015", vbExclamation)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Copies the running application's version number, build and language into module-level values
    ''' that other methods read. It must run before CheckCurrentRevitVersionAndRevitBuild and before
    ''' the library scans that choose localized folder names.
    ''' </summary>
    Public Sub GetCurrentRevitReleaseAndBuild(ByVal commandData As ExternalCommandData)

        CurrentRevitRelease = commandData.Application.Application.VersionNumber
        CurrentRevitBuild = commandData.Application.Application.VersionBuild
        CurrentRevitLanguage = commandData.Application.Application.Language


    End Sub


    ''' <summary>
    ''' Builds the map from localized family and parameter names to English ones. The built-in
    ''' resource pairs go in first, then an optional mapping file beside the add-in adds more pairs.
    ''' Returns True to continue; when the file is malformed or unreadable it returns the user's
    ''' answer instead, so False means the user chose to cancel.
    ''' </summary>
    Public Function InitializeInternationalToEnglishFamilyAndParameterDictionary() As Boolean

        'Initialize expected chinese-name'english name associations.
        InitializeIChineseToEnglishFamilyAndParameterDictionary()

        ' ExecutableFilePath is module-level and is reused elsewhere; it is set here from the
        ' directory reported by My.Application.Info.
        ExecutableFilePath = My.Application.Info.DirectoryPath

        Dim familyNameMapFilename As String = "CydeRen Family Name Mapping.txt"
        Dim familyNameMapFilePath As String = Path.Combine(ExecutableFilePath, familyNameMapFilename)

        ' With no mapping file, only the built-in pairs are used and loading counts as a success.
        If Not File.Exists(familyNameMapFilepath) Then
            Return True
        End If

        Try
            Dim fileReader As New StreamReader(familyNameMapFilepath)
            Dim lineText As String = ""
            Dim isProperlyHeaded As Boolean = False

            '  Expected header:
            '  "CydeRen Family Name Mapping File
            '  Internal ChineseToEnglish Version 1.0"
            '  Parse this as we are able
            While fileReader.Peek() <> -1 AndAlso Not isProperlyHeaded
                lineText = fileReader.ReadLine
                ' Lines before the title line are discarded. The loop stops on the first line
                ' containing the title text and leaves that line in lineText for the version check
                ' below.
                isProperlyHeaded = lineText.Contains("CydeRen Family Name Mapping File")
            End While

            ' Reached when the stream ends before the title text appears. The user then decides
            ' whether to continue with only the built-in pairs.
            If Not isProperlyHeaded Then
                Dim response As MsgBoxResult = MsgBox(familyNameMapFilepath & vbCrLf & " is not a valid family name mapping file. " & _
                                          "Proceed anyway?", vbOKCancel)
                Return response = vbOK
            End If

            ' The version marker is searched only in the title line, with a case-sensitive match.
            ' For example, "CydeRen Family Name Mapping File Internal version 1.0" leaves "
            ' 1.0", which parses to 1.
            Dim specialString As String = "Internal version"
            Dim hasInternalVersion As Boolean = lineText.Contains(specialString)
            ' Without the marker the version counts as unrecognized, and the user is asked below
            ' whether to proceed.
            Dim isRecognizedVersion As Boolean = False
            If hasInternalVersion Then
                Dim index As Integer = lineText.IndexOf(specialString)
                Dim versionString As String = lineText.Substring(index + specialString.Length)
                Dim aversion As Double
                Try
                    ' Double.Parse uses the current culture, so "1.0" can fail to parse where the
                    ' decimal separator is a comma; in that case the user is asked instead.
                    aversion = Double.Parse(versionString)
                Catch ex As Exception
                    Dim response As MsgBoxResult = MsgBox(familyNameMapFilepath & vbCrLf & " is not a recognized internal version. " & _
                                                                              "Proceed anyway?", vbOKCancel)
                    Return response = vbOK
                End Try

                ' Only a version that parses to exactly one is accepted: " 1.0" and " 1" both
                ' pass, while " 1.1" does not.
                isRecognizedVersion = (aversion = 1I)
            End If

            If Not isRecognizedVersion Then
                Dim response As MsgBoxResult = MsgBox(familyNameMapFilepath & vbCrLf & " is not a recognized internal version. " & _
                                                          "Proceed anyway?", vbOKCancel)
                Return response = vbOK
            End If

            'At this point, we have read the header of the file.  Read lines until we reach the end of the file.
            While fileReader.Peek() <> -1
                ' Each remaining line is a candidate pair, because the loops above have already
                ' consumed the header lines.
                lineText = fileReader.ReadLine()

                If String.IsNullOrEmpty(lineText) Then
                    Continue While
                End If


                Dim lineIgnored As Boolean = False
                Dim inRevitName As String = ""
                Dim inExrName As String = ""

                ' SplitFrameMappingLine fills both names through ByRef arguments. It sets
                ' lineIgnored only for lines that contain "=" but have the wrong shape.
                Dim success As Boolean = SplitFrameMappingLine(lineText, inRevitName, inExrName, lineIgnored)

                If success Then
                    ' Only the first pair for a localized name is kept. Because the built-in pairs
                    ' were added first, the file cannot replace them, and later duplicates in the
                    ' file are dropped without notice.
                    If Not InternationalToEnglishFamilyAndParameterDictionary.ContainsKey(inRevitName) Then
                        InternationalToEnglishFamilyAndParameterDictionary(inRevitName) = inExrName
                    End If
                Else
                    ' Lines without "=" and lines with an empty English side fail without
                    ' lineIgnored, so they are skipped quietly. Only malformed assignments get a
                    ' message, and its OK/Cancel answer is not used, so reading always continues.
                    If lineIgnored Then
                        MsgBox(lineText & vbCrLf & " is not a correct assignment", vbOKCancel)
                    End If
                End If
            End While

        Catch ex As Exception
            ' Any exception while opening or reading the file lands here. Pairs already read from
            ' the file stay in the dictionary.
            Dim response As MsgBoxResult = MsgBox("Unable to open " & familyNameMapFilepath & vbCrLf & _
                                                  "Proceed anyway?", vbOKCancel)

            Return response = vbOK
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Parses one mapping line of the form 'localized name' = 'English name'. Returns True only
    ''' when both names are found. lineIgnored is raised for lines that contain "=" but break the
    ''' exact format of four single quotes and one equal sign.
    ''' </summary>
    Private Function SplitFrameMappingLine(ByVal lineText As String, ByRef revitName As String, ByRef exrName As String, ByRef lineIgnored As Boolean) As Boolean
        If String.IsNullOrEmpty(lineText) OrElse Not lineText.Contains("=") Then
            Return False
        End If
        'check for valid line assignment.  expect exactly 4 single quote characters and 1 equal sign 
        If Not lineText.Contains("'") Then
            lineIgnored = True
            Return False
        End If
        ' Counts every character in the line so the quote and equal-sign totals can be checked.
        ' Both keys are sure to exist here, because the checks above required both characters.
        Dim count As New System.Collections.Generic.SortedDictionary(Of Char, Integer)
        For index As Integer = 0 To lineText.Length - 1
            If count.ContainsKey(lineText(index)) Then
                count(lineText(index)) += 1
            Else
                count(lineText(index)) = 1
            End If
        Next
        ' Example: "'A' = 'B'" has one "=" and four quotes and passes; "'A' = 'B' = 'C'" fails on
        ' both counts.
        If Not count.Item("="c) = 1 Or Not count.Item("'"c) = 4 Then
            lineIgnored = True
            Return False 'count does not fit line assignment format
        End If

        ' the line text may change so search for the single quotes
        Dim seps() As Char = New Char(0) {"'"c}
        Dim aString As String = lineText
        ' Trace for "'Name1' = 'Depth'": the first quote is at index 0, so subString becomes
        ' "Name1' = 'Depth'". The next quote is at index 5, which gives revitName "Name1" and
        ' leaves " = 'Depth'".
        Dim anIndex As Integer = aString.IndexOf("'"c)
        Dim subString As String = aString.Substring(anIndex + 1)
        anIndex = subString.IndexOf("'"c)
        revitName = Trim(subString.Substring(0, anIndex))
        subString = subString.Substring(anIndex + 1)
        ' After the "=", " 'Depth'" is trimmed to "'Depth'". Trim(seps) then strips the
        ' surrounding quotes, giving exrName "Depth".
        anIndex = subString.IndexOf("=")
        ' The line holds exactly one "=", so this branch is reached when that equal sign sat
        ' inside the first quoted name and was consumed with it.
        If anIndex = -1 Then ' found no equal sign
            lineIgnored = True
            Return False
        End If
        subString = subString.Substring(anIndex + 1)
        subString = Trim(subString)
        exrName = Trim(subString.Trim(seps))
        ' An English side made only of quotes and spaces, such as "''", ends up empty. It is
        ' rejected here without setting lineIgnored.
        If String.IsNullOrEmpty(subString) OrElse String.IsNullOrEmpty(exrName) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Seeds the map with resource strings as keys and the matching English constants as values.
    ''' The indexer is used instead of Add, so running this again rewrites the same pairs rather
    ''' than throwing on duplicates.
    ''' </summary>
    Private Sub InitializeIChineseToEnglishFamilyAndParameterDictionary()
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strCONCRETE_RECTANGULAR_COLUMN) = strCONCRETE_RECTANGULAR_COLUMN
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strCONCRETE_ROUND_COLUMN) = strCONCRETE_ROUND_COLUMN
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strCONCRETE_SQUARE_COLUMN) = strCONCRETE_SQUARE_COLUMN
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_RECTANGULAR_COLUMN) = strPRECAST_RECTANGULAR_COLUMN
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_DOUBLE_TEE) = strPRECAST_DOUBLE_TEE
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_INVERTED_TEE) = strPRECAST_INVERTED_TEE
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_L_SHAPED_BEAM) = strPRECAST_L_SHAPED_BEAM
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_RECTANGULAR_BEAM) = strPRECAST_RECTANGULAR_BEAM
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strCONCRETE_RECTANGULAR_BEAM) = strCONCRETE_RECTANGULAR_BEAM
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_SINGLE_TEE) = strPRECAST_SINGLE_TEE
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPlate) = strPlate
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strRoundBar) = strRoundBar
        'Precast Single Tee symbol paramters
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strDEPTH) = strDEPTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strWIDTH) = strWIDTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strSeat) = strSeat
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strSTEM_WIDTH) = strSTEM_WIDTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strSLAB_DEPTH) = strSLAB_DEPTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strTEE_WIDTH) = strTEE_WIDTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strLENGTH) = strLENGTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strTHICKNESS) = strTHICKNESS
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strAngle) = strAngle
    End Sub

    ''' <summary>
    ''' Prints the add-in's expected build and the running Revit release and build through
    ''' WriteLine. It then returns True without comparing them, so callers never stop on a build
    ''' mismatch.
    ''' </summary>
    Public Function CheckCurrentRevitVersionAndRevitBuild() As Boolean
        WriteLine("CydeRen Revit Structure API Version = 2015")
        WriteLine("CydeRen Revit Structure API Build = " & RevitBuild())

        WriteLine(" ")
        WriteLine("Current Revit Structure Version = " & CurrentRevitRelease)
        WriteLine("Current Revit Structure Build = " & CurrentRevitBuild)

        Return True ' Shortcircuits Build numbers.

    End Function
    ''' <summary>
    ''' Returns a fixed build string and adds the "(x64)" suffix on a 64-bit operating system. The
    ''' value does not depend on the running application.
    ''' </summary>
    Public Function RevitBuild() As String
        If Environment.Is64BitOperatingSystem Then
            Return "20130308_1515(x64)"
        End If
        Return "20130308_1515"
    End Function

    ''' <summary>
    ''' Returns the ids of elements of the given class in the active document, limited to the
    ''' current selection when GetSelectedItems is True. OfClass narrows the collector in place, so
    ''' its return value need not be kept.
    ''' </summary>
    Public Function GetElementsOfClass(ByVal targetType As Type, Optional ByVal GetSelectedItems As Boolean = False) As ICollection(Of ElementId)
        Dim uidoc As UIDocument = pApplication.ActiveUIDocument

        Dim c As FilteredElementCollector
        If GetSelectedItems Then
            Dim iDc As ICollection(Of ElementId) = uidoc.Selection.GetElementIds()
            c = New FilteredElementCollector(uidoc.Document, iDc)
        Else
            c = New FilteredElementCollector(uidoc.Document)
        End If

        c.OfClass(targetType)

        Return c.ToElementIds()

    End Function
    ''' <summary>
    ''' With GetSelectedItems, the raw selection is returned unfiltered. Otherwise every non-type
    ''' element of the active document is returned, so element types are excluded only on that
    ''' second path.
    ''' </summary>
    Public Function GetAllElements(ByVal GetSelectedItems As Boolean) As ICollection(Of ElementId)
        Dim uidoc As UIDocument = pApplication.ActiveUIDocument
        If GetSelectedItems Then ' return only those elements selected
            Return uidoc.Selection.GetElementIds()
        End If
        ' return all elements
        Dim c As New FilteredElementCollector(uidoc.Document)
        If c Is Nothing Then Return Nothing
        Return c.WhereElementIsNotElementType().ToElementIds()
    End Function
    ''' <summary>
    ''' Joins a class filter and a category filter with a logical AND, so an element must match
    ''' both. For example, FamilyInstance plus structural columns yields only column instances.
    ''' </summary>
    Public Function GetElementsOfClassAndCat(ByVal targetType As Type, _
                                             ByVal targetCategory As BuiltInCategory) As ICollection(Of ElementId)
        Dim cls_filter As New ElementClassFilter(targetType)
        Dim cat_filter As New ElementCategoryFilter(targetCategory)
        Dim clc_filter As New LogicalAndFilter(cls_filter, cat_filter)
        Dim c As New FilteredElementCollector(pApplication.ActiveUIDocument.Document)
        If c Is Nothing Then Return Nothing
        Return c.WherePasses(clc_filter).ToElementIds()
    End Function
    ''' <summary>
    ''' Scans every Family in the active document and keeps those whose family category id equals
    ''' the requested built-in category. This works because built-in categories carry ids equal to
    ''' their enumeration values. Families with no category are skipped.
    ''' </summary>
    Public Function GetFamiliesOfCat(ByVal targetCategory As BuiltInCategory) As List(Of Family)
        Dim families As New List(Of Family)()
        Dim ids As ICollection(Of ElementId) = GetElementsOfClass(GetType(Family))
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        Dim cat As BuiltInCategory
        Dim e As Element
        Dim f As Family
        For Each id As ElementId In ids
            e = doc.GetElement(id)
            f = TryCast(e, Family)
            If f Is Nothing OrElse f.FamilyCategory Is Nothing Then
                Continue For
            End If
            cat = f.FamilyCategory.Id.IntegerValue
            If cat = targetCategory Then
                families.Add(f)
            End If
        Next
        Return families
    End Function

    ''' <summary>
    ''' Returns the names of the family's symbols, sorted and compared without regard to case. Two
    ''' symbols whose names differ only in case therefore appear once. Returns Nothing when the
    ''' family or document is missing.
    ''' </summary>
    Public Function GetFamilyTypes(ByVal inFamily As Family) As SortedSet(Of String)
        Dim doc As Document = pApplication.ActiveUIDocument.Document

        If inFamily Is Nothing Or doc Is Nothing Then Return Nothing

        Dim SortedStringSet As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Dim symbolIds As ISet(Of ElementId) = inFamily.GetFamilySymbolIds
        Dim fs As FamilySymbol
        Dim e As Element
        For Each id As ElementId In symbolIds
            e = doc.GetElement(id)
            fs = TryCast(e, FamilySymbol)
            If Not (fs Is Nothing) Then
                SortedStringSet.Add(fs.Name)
            End If
        Next

        Return SortedStringSet
    End Function
    ''' <summary>
    ''' Resolves the id against the active document only, so the id must come from that document.
    ''' </summary>
    Public Function GetElementFromRevitID(ByVal inId As ElementId) As Element
        Dim thisElement As Element = pApplication.ActiveUIDocument.Document.GetElement(inId)
        Return thisElement
    End Function
    ''' <summary>
    ''' Returns only the folder paths from Revit's library table and drops the library names used as
    ''' keys. The order follows the dictionary's enumeration.
    ''' </summary>
    Public Function ImportGetLibraryPath(ByVal m_revit As Autodesk.Revit.ApplicationServices.Application) As List(Of String)
        Dim revitLibraryPaths As New List(Of String)

        Dim LibraryPaths As Dictionary(Of String, String) = m_revit.GetLibraryPaths()
        Dim libPath As String
        For Each libPath In LibraryPaths.Values
            revitLibraryPaths.Add(libPath)
        Next
        Return revitLibraryPaths
    End Function
    ''' <summary>
    ''' Rebuilds ColumnFamilyFilenames from the family files in each library's column subfolders,
    ''' visiting steel, concrete, precast and wood in that order for every library. Under simplified
    ''' Chinese, the steel, concrete and wood folder names come from resources, while the precast
    ''' folder keeps its English name.
    ''' </summary>
    Public Sub GetColumnFamilyNamesInLibrary()
        ColumnFamilyFilenames.Clear()
        If RevitLibraryPaths Is Nothing Then
            Return
        End If
        Dim steelFoldername As String
        Dim concreteFoldername As String
        Dim precastConcreteFoldername As String
        Dim woodFoldername As String

        steelFoldername = "Structural Columns\Steel\"
        concreteFoldername = "Structural Columns\Concrete\"
        precastConcreteFoldername = "Structural Columns\Precast Concrete\"
        woodFoldername = "Structural Columns\Wood\"

        ' modification for China
        If CurrentRevitLanguage = Autodesk.Revit.ApplicationServices.LanguageType.Chinese_Simplified Then
            steelFoldername = My.Resources.nameStructuralColumnsSteel
            concreteFoldername = My.Resources.nameStructuralColumnsConcrete
            woodFoldername = My.Resources.nameStructuralColumnsWood
        End If
        ' invalid libraries are listed as empty strings
        For Each revitLibrary As String In RevitLibraryPaths

            ' Any exception skips the rest of this library's folders but not the remaining
            ' libraries.
            Try

                Dim steelFixedPath As String = Path.Combine(revitLibrary, steelFoldername)

                ' The folder names end in a separator, so GetDirectoryName only drops that
                ' trailing separator and yields the folder itself, e.g. "C:\Lib\Structural
                ' Columns\Steel".
                Dim steelFoldernameOnly As String = Path.GetDirectoryName(steelFixedPath)


                ' Missing folders are skipped, so a library without a wood folder, for instance,
                ' still contributes its other folders.
                If Directory.Exists(steelFoldernameOnly) Then
                    Dim filesOfSteel() As String = Directory.GetFiles(steelFoldernameOnly)
                    AddFamilyFileNamesToDictionary(filesOfSteel, ColumnFamilyFilenames)
                End If

                Dim concreteFixedPath As String = Path.Combine(revitLibrary, concreteFoldername)

                Dim concreteFoldernameOnly As String = Path.GetDirectoryName(concreteFixedPath)

                If Directory.Exists(concreteFoldernameOnly) Then
                    Dim filesOfConcrete() As String = Directory.GetFiles(concreteFoldernameOnly)
                    AddFamilyFileNamesToDictionary(filesOfConcrete, ColumnFamilyFilenames)
                End If

                Dim precastConcreteFixedPath As String = Path.Combine(revitLibrary, precastConcreteFoldername)

                Dim precastConcreteFoldernameOnly As String = Path.GetDirectoryName(precastConcreteFixedPath)

                If Directory.Exists(precastConcreteFoldernameOnly) Then
                    Dim filesOfPrecastConcrete() As String = Directory.GetFiles(precastConcreteFoldernameOnly)
                    AddFamilyFileNamesToDictionary(filesOfPrecastConcrete, ColumnFamilyFilenames)
                End If

                Dim woodFixedPath As String = Path.Combine(revitLibrary, woodFoldername)

                Dim woodFoldernameOnly As String = Path.GetDirectoryName(woodFixedPath)

                If Directory.Exists(woodFoldernameOnly) Then
                    Dim filesOfWood() As String = Directory.GetFiles(woodFoldernameOnly)
                    AddFamilyFileNamesToDictionary(filesOfWood, ColumnFamilyFilenames)
                End If

            Catch ex As Exception
                ' Nothing needed
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Adds each .rfa file, with the extension compared without regard to case, under the name
    ''' returned by ImperialFamilyOrParameterName. Keys are assigned with the indexer, so a later
    ''' file that maps to the same key replaces the earlier path. Across a scan, the last library
    ''' and folder visited wins.
    ''' </summary>
    Private Sub AddFamilyFileNamesToDictionary(ByVal files() As String, ByVal familyFilenames As SortedDictionary(Of String, String))
        For Each filename As String In files
            If String.Compare(Path.GetExtension(filename), ".RFA", True) = 0 Then
                Dim filenameOnly As String = Path.GetFileNameWithoutExtension(filename)
                Dim mapName As String = ImperialFamilyOrParameterName(filenameOnly)
                familyFilenames(mapName) = filename
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same scan as GetColumnFamilyNamesInLibrary, but over the framing subfolders and into
    ''' FramingFamilyFilenames. Here all four folder names, precast included, switch to resource
    ''' names under simplified Chinese.
    ''' </summary>
    Public Sub GetFramingFamilyNamesInLibrary()

        FramingFamilyFilenames.Clear()

        If RevitLibraryPaths Is Nothing Then
            Return
        End If

        Dim steelFoldername As String
        Dim concreteFoldername As String
        Dim precastConcreteFoldername As String
        Dim woodFoldername As String

        steelFoldername = "Structural Framing\Steel\"
        concreteFoldername = "Structural Framing\Concrete\"
        precastConcreteFoldername = "Structural Framing\Precast Concrete\"
        woodFoldername = "Structural Framing\Wood\"
 
        ' modification for China
        If CurrentRevitLanguage = Autodesk.Revit.ApplicationServices.LanguageType.Chinese_Simplified Then
            steelFoldername = My.Resources.nameStructuralFramingSteel
            concreteFoldername = My.Resources.nameStructuralFramingConcrete
            precastConcreteFoldername = My.Resources.nameStructuralFramingPrecaseConcrete
            woodFoldername = My.Resources.nameStructuralFramingWood
        End If

        ' invalid libraries are listed as empty strings
        For Each revitLibrary As String In RevitLibraryPaths

            ' As in the column scan, a failure ends only this library's pass, not the loop over
            ' libraries.
            Try
                Dim steelTemplateFixedPath As String = Path.Combine(revitLibrary, steelFoldername)
                Dim steelTemplateFoldernameOnly As String = Path.GetDirectoryName(steelTemplateFixedPath)
                If Directory.Exists(steelTemplateFoldernameOnly) Then

                    Dim filesOfSteel() As String = Directory.GetFiles(steelTemplateFoldernameOnly)

                    AddFamilyFileNamesToDictionary(filesOfSteel, FramingFamilyFilenames)
                End If

                Dim concreteTemplateFixedPath As String = Path.Combine(revitLibrary, concreteFoldername)
                Dim concreteTemplateFoldernameOnly As String = Path.GetDirectoryName(concreteTemplateFixedPath)

                If Directory.Exists(concreteTemplateFoldernameOnly) Then

                    Dim filesOfConcrete() As String = Directory.GetFiles(concreteTemplateFoldernameOnly)

                    AddFamilyFileNamesToDictionary(filesOfConcrete, FramingFamilyFilenames)
                End If

                Dim precastConcreteTemplateFixedPath As String = Path.Combine(revitLibrary, precastConcreteFoldername)
                Dim precastConcreteTemplateFoldernameOnly As String = Path.GetDirectoryName(precastConcreteTemplateFixedPath)

                If Directory.Exists(precastConcreteTemplateFoldernameOnly) Then

                    Dim filesOfPrecastConcrete() As String = Directory.GetFiles(precastConcreteTemplateFoldernameOnly)

                    AddFamilyFileNamesToDictionary(filesOfPrecastConcrete, FramingFamilyFilenames)
                End If

                Dim woodTemplateFixedPath As String = Path.Combine(revitLibrary, woodFoldername)
                Dim woodTemplateFoldernameOnly As String = Path.GetDirectoryName(woodTemplateFixedPath)

                If Directory.Exists(woodTemplateFoldernameOnly) Then

                    Dim filesOfWood() As String = Directory.GetFiles(woodTemplateFoldernameOnly)


                    AddFamilyFileNamesToDictionary(filesOfWood, FramingFamilyFilenames)
                End If

            Catch ex As Exception
                ' nothing needed
            End Try


        Next
    End Sub
    ''' <summary>
    ''' Points Revit at SharedParametersFileName, then creates or reuses four parameter groups and
    ''' binds their parameters as instance parameters to framing, columns, floors and walls. Returns
    ''' True only when every category's pass succeeded; any exception clears SharedFileDefined and
    ''' returns False. Binding changes the document, so the caller must hold an open transaction.
    ''' </summary>
    Public Function CreateSharedparameterFile() As Boolean
        Try
            SharedFileDefined = False

            ' The ByRef flag reports a failed create or open. The returned definition file is not
            ' usable when the flag is False.
            Dim sharedFile As DefinitionFile = CreateSharedFileForZENLELIX(SharedParametersFileName, SharedFileDefined)

            If Not SharedFileDefined Then
                Return False
            End If

            Dim sessionParameterNames As New List(Of String)
            sessionParameterNames.Add("ETABS GUID")
            sessionParameterNames.Add("Start Max. Shear Reaction")
            sessionParameterNames.Add("End Max. Shear Reaction")
            sessionParameterNames.Add("SAP2000 Name")


            ' Framing gets the two reaction text parameters in addition to the identifier
            ' parameters shared with the other categories.
            Dim pte As Boolean = CreateSpecificCategoryParameters(sharedFile, BuiltInCategory.OST_StructuralFraming, "ZENLELIX_PARAMETERS", sessionParameterNames)

            Dim columnParameterNames As New List(Of String)
            columnParameterNames.Add("ETABS GUID")
            columnParameterNames.Add("SAP2000 Name")

            Dim pce As Boolean = CreateSpecificCategoryParameters(sharedFile, BuiltInCategory.OST_StructuralColumns, "ZENLELIX_PARAMETERS_COLUMNS", columnParameterNames)

            Dim floorParameterNames As New List(Of String)
            floorParameterNames.Add("ETABS GUID")
            floorParameterNames.Add("SAP2000 Name")
            floorParameterNames.Add("Computed Slope")

            ' Floors also get "Computed Slope", which CreateSpecificCategoryParameters creates as
            ' an angle rather than as text.
            Dim pfe As Boolean = CreateSpecificCategoryParameters(sharedFile, BuiltInCategory.OST_Floors, "ZENLELIX_PARAMETERS_FLOORS", floorParameterNames)

            Dim wallParameterNames As New List(Of String)
            wallParameterNames.Add("ETABS GUID")
            wallParameterNames.Add("SAP2000 Name")

            Dim pwe As Boolean = CreateSpecificCategoryParameters(sharedFile, BuiltInCategory.OST_Walls, "ZENLELIX_PARAMETERS_WALLS", wallParameterNames)

            Dim loadFamilyNames As New List(Of String)
            loadFamilyNames.Add("ETABS GUID")

            ' All four calls have already run by this point, so a failure in one category does not
            ' stop the others from being bound.
            Return pte And pce And pfe And pwe
        Catch ex As Exception
            SharedFileDefined = False
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gets or creates the named group and builds a one-category set. It then creates or reuses
    ''' each named definition and binds it, skipping blank names. An exception returns False, but
    ''' definitions and bindings made before it remain.
    ''' </summary>
    Public Function CreateSpecificCategoryParameters(ByVal sharedParametersFile As DefinitionFile, _
                                        ByVal bic As BuiltInCategory, _
                                        ByVal groupName As String, _
                                        ByVal parameterNames As List(Of String)) As Boolean
        Try
            Dim pg As DefinitionGroup = CreateGroupInSharedParameterFile(sharedParametersFile, groupName)

            Dim c As CategorySet = CreateCategorySetForCategory(bic)

            For Each parameterName As String In parameterNames
                If String.IsNullOrEmpty(parameterName) Then
                    Continue For
                End If
                Dim d As Definition = Nothing
                ' The parameter type is chosen by exact name: only "Computed Slope" becomes an
                ' angle, and every other name becomes text.
                If parameterName <> "Computed Slope" Then
                    d = CreateGroupParameter(pg, parameterName)
                Else
                    d = CreateGroupAngleParameter(pg, parameterName)
                End If
                BindCategory(c, d)
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates an empty file if none exists, sets it as the application's shared parameter file and
    ''' opens it. The setting is application-wide, so it replaces whatever file the session was
    ''' using.
    ''' </summary>
    Private Function CreateSharedFileForZENLELIX(ByVal SharedFileName As String, ByRef SharedFileDefined As Boolean) As DefinitionFile
        Try
            If Not File.Exists(SharedFileName) Then
                ' The stream is closed at once so that Revit can open the file itself afterwards.
                Dim fs As FileStream = File.Create(SharedFileName)
                fs.Close()
            End If

            pApplication.Application.SharedParametersFilename = SharedFileName

            Dim sharedParamFile As DefinitionFile = pApplication.Application.OpenSharedParameterFile
            SharedFileDefined = True
            Return sharedParamFile
        Catch ex As Exception
            SharedFileDefined = False
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reuses an existing group of that name, so repeated runs do not add duplicate groups.
    ''' </summary>
    Private Function CreateGroupInSharedParameterFile(ByVal SharedParametersFile As DefinitionFile, ByVal GroupName As String) As DefinitionGroup
        Dim group As DefinitionGroup = SharedParametersFile.Groups.Item(GroupName)
        If group Is Nothing Then
            group = SharedParametersFile.Groups.Create(GroupName)
        End If
        Return group
    End Function
    ''' <summary>
    ''' Reuses an existing definition by name without checking its type. A new definition is a
    ''' visible text parameter that users cannot edit in the interface.
    ''' </summary>
    Private Function CreateGroupParameter(ByVal sharedParameterGroup As DefinitionGroup, ByVal ParameterName As String) As Definition
        Dim theParameter As Definition = sharedParameterGroup.Definitions.Item(ParameterName)

        If theParameter Is Nothing Then
            Dim options As ExternalDefinitonCreationOptions = New ExternalDefinitonCreationOptions(ParameterName, ParameterType.Text)
            options.Visible = True
            options.UserModifiable = False
            theParameter = sharedParameterGroup.Definitions.Create(options)
        End If
        Return theParameter
    End Function
    ''' <summary>
    ''' Same get-or-create rule as CreateGroupParameter, but new definitions are angles. An existing
    ''' text definition with this name is returned unchanged.
    ''' </summary>
    Private Function CreateGroupAngleParameter(ByVal sharedParameterGroup As DefinitionGroup, ByVal ParameterName As String) As Definition
        Dim theParameter As Definition = sharedParameterGroup.Definitions.Item(ParameterName)

        If theParameter Is Nothing Then
            Dim options As ExternalDefinitonCreationOptions = New ExternalDefinitonCreationOptions(ParameterName, ParameterType.Angle)
            options.Visible = True
            options.UserModifiable = False
            theParameter = sharedParameterGroup.Definitions.Create(options)
        End If
        Return theParameter
    End Function

    ''' <summary>
    ''' Returns a set holding just the requested category, or Nothing when the document lacks it.
    ''' BindCategory then does nothing for that category.
    ''' </summary>
    Private Function CreateCategorySetForCategory(ByVal cat As BuiltInCategory) As CategorySet
        Dim theCat As Category = pApplication.ActiveUIDocument.Document.Settings.Categories.Item(cat)
        If theCat Is Nothing Then
            Return Nothing
        End If
        Dim theCategorySet As CategorySet = pApplication.Application.Create.NewCategorySet()
        If theCategorySet Is Nothing Then
            Return Nothing
        End If
        theCategorySet.Insert(theCat)
        Return theCategorySet
    End Function
    ''' <summary>
    ''' Binds the definition as an instance parameter, so it appears on each element of the given
    ''' categories rather than on their types. It returns quietly when either input is missing.
    ''' </summary>
    Private Sub BindCategory(ByVal categories As CategorySet, ByVal sharedParameterDefinition As Definition)
        If categories Is Nothing Or sharedParameterDefinition Is Nothing Then
            Return
        End If
        Dim binding As InstanceBinding = pApplication.Application.Create.NewInstanceBinding(categories)
        If binding Is Nothing Then
            Return
        End If
        pApplication.ActiveUIDocument.Document.ParameterBindings.Insert(sharedParameterDefinition, binding)
    End Sub

    ''' <summary>
    ''' Writes ParameterValue to the first parameter whose trimmed name matches without regard to
    ''' case, handling string and double storage. This method only ever sets changed to True, so
    ''' callers must clear it first. Returns True when a write succeeded or when a zero value is
    ''' kept out of a blank string. An equal value, a missing parameter, other storage types and a
    ''' parse failure all return False.
    ''' </summary>
    Public Function AssignSharedParameter(ByVal Element As Element, ByVal ParameterName As String, ByVal ParameterValue As String, ByRef changed As Boolean) As Boolean
        If Element Is Nothing Then
            Return False
        End If
        For Each param As Parameter In Element.Parameters
            If String.Compare(Trim(param.Definition.Name), ParameterName, True) = 0 Then
                Dim ColinearSet As Boolean = False
                Try
                    If param.StorageType = StorageType.String Then
                        Dim theString As String = param.AsString
                        ' A blank string parameter is left blank for a numeric zero. "0" or
                        ' "0.00005" fall within the 0.0001 tolerance and return True without
                        ' writing. "abc" fails to parse and falls through to the normal write.
                        If String.IsNullOrEmpty(theString) Then
                            Try
                                Dim stringNumber As Double = Double.Parse(ParameterValue)
                                Dim tolerance As Double = 0.0001

                                If Math.Abs(stringNumber) <= tolerance Then
                                    Return True
                                End If
                            Catch ex As Exception
                                ' This successfully skips piece if a number cannot be extracted.
                            End Try
                        End If

                        ' The comparison ignores case, so writing "abc" over "ABC" counts as
                        ' unchanged and nothing is written.
                        If String.Compare(theString, ParameterValue, True) <> 0 Then
                            ColinearSet = param.Set(ParameterValue)
                            If ColinearSet Then
                                changed = True
                            End If
                        End If
                    ElseIf param.StorageType = StorageType.Double Then
                        Dim currentValue As Double = param.AsDouble()
                        ' A non-numeric value throws here, and the catch returns False. Example:
                        ' with 2.5 stored, an incoming "2.50005" differs by less than 0.0001 and
                        ' is not written.
                        Dim stringNumber As Double = Double.Parse(ParameterValue)
                        Dim tolerance As Double = 0.0001

                        If Math.Abs(currentValue - stringNumber) > tolerance Then
                            ColinearSet = param.Set(stringNumber)
                            If ColinearSet Then
                                changed = True
                            End If
                        End If

                    End If
                Catch ex As Exception
                    Return False
                End Try
                Return ColinearSet
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same as AssignSharedParameter, for callers that need neither the result nor the changed
    ''' flag.
    ''' </summary>
    Public Sub AssignSharedParameter2(ByVal Element As Element, ByVal ParameterName As String, ByVal ParameterValue As String)
        Dim changed As Boolean
        AssignSharedParameter(Element, ParameterName, ParameterValue, changed)
    End Sub
    ''' <summary>
    ''' Looks the parameter up by name and writes the value without checking storage type or the
    ''' result of Set. A missing parameter is ignored.
    ''' </summary>
    Public Sub AssignDoubleSharedParameter(ByVal e As Element, ByVal ParameterName As String, ByVal v As Double)
        Dim p As Parameter
        Dim oldValue As Double
        p = e.LookupParameter(ParameterName)
        If p Is Nothing Then
            Return
        End If
        oldValue = p.AsDouble
        p.Set(v)
    End Sub
    ''' <summary>
    ''' Returns the string held by the GUID parameter. Returns "" when the element has no such
    ''' parameter or the read throws.
    ''' </summary>
    Public Function RetrieveETABSGUID(ByVal Elem As Element) As String
        Try
            Dim param = Elem.LookupParameter("ETABS GUID")
            If param Is Nothing Then
                Return ""
            End If
            Return param.AsString
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Prefers the GUID list stored in the extensible-storage entity, joined with commas. It falls
    ''' back to the text parameter when the schema is not registered, the element holds no entity
    ''' for it, or reading fails. The schema is looked up without being created, so reading never
    ''' registers it.
    ''' </summary>
    Public Function RetrieveFrameMemberETABSGuids(ByVal f As FamilyInstance) As String
        If f Is Nothing Then
            Return ""
        End If
        Try
            Dim GuidSchema As Schema = GetCydeRen2013GuidSchema(False)
            Dim e As Entity = If(GuidSchema IsNot Nothing, f.GetEntity(GuidSchema), Nothing)
            If e Is Nothing OrElse e.Schema Is Nothing Then
                Dim itemName As String = RetrieveETABSGUID(f)
                Return itemName
            End If

            ' Reads the array field, not the single-value field that the schema also defines.
            Dim GuidList As IList(Of String) = e.Get(Of IList(Of String))(GuidSchema.GetField("ETABSGuids"))

            Dim valueBuilder As New System.Text.StringBuilder()
            Dim index As Integer = 0
            ' Example: a stored list of "a", "b", "c" becomes "a,b,c", and an empty list gives "".
            For Each itemName As String In GuidList
                If index > 0 Then
                    valueBuilder.Append(","c)
                End If
                valueBuilder.Append(itemName)
                index += 1
            Next

            Return valueBuilder.ToString()
        Catch ex As Exception
            Dim itemName As String = RetrieveETABSGUID(f)
            Return itemName
        End Try
    End Function
    ''' <summary>
    ''' Reads the parameter the import writes a load's ETABS GUID to. ETABSGuid is left unchanged when the parameter is missing.
    ''' </summary>
    Public Sub RetrieveLoadETABSGUID(ByVal Element As Element, ByRef ETABSGuid As String)
        Dim param As Parameter
        param = Element.Parameter(CType(-1015083, BuiltInParameter))
        If Not (param Is Nothing) Then
            ETABSGuid = param.AsString
        End If
    End Sub

    ''' <summary>
    ''' Writes an integer built-in parameter only when its value differs. Returns True when the
    ''' value already matches or Set succeeded. Returns False for a missing element or a missing,
    ''' non-integer or read-only parameter. changed is True only after a successful write.
    ''' </summary>
    Public Function SetIntegerParameter(ByVal elem As Element, ByVal param_key As BuiltInParameter, ByVal newVal As Integer, ByRef changed As Boolean) As Boolean
        changed = False
        If elem Is Nothing Then Return False
        Dim par As Parameter = elem.Parameter(param_key)
        If par Is Nothing OrElse par.StorageType <> StorageType.Integer OrElse par.IsReadOnly Then
            Return False
        End If
        Dim val As Integer = par.AsInteger()
        If val = newVal Then Return True
        Dim stat As Boolean = par.Set(newVal)
        If stat Then changed = True
        Return stat
    End Function
    ''' <summary>
    ''' Returns the parameter's value after the attempt, or -1 when the parameter is missing,
    ''' read-only or not an integer. changed becomes True whenever the old value differed, whether
    ''' or not Set succeeded.
    ''' </summary>
    Friend Function SetIntParameter(ByVal param As Parameter, ByVal j As Integer, ByRef changed As Boolean) As Integer
        changed = False
        If param Is Nothing OrElse param.IsReadOnly OrElse param.StorageType <> StorageType.Integer Then
            Return -1
        End If
        Dim val As Integer = param.AsInteger()
        If val <> j Then
            changed = True
            Dim stat As Boolean = param.Set(j)
            If stat Then changed = True
        End If
        Dim currentValue As Integer = param.AsInteger()
        Return currentValue
    End Function

    ''' <summary>
    ''' Resolves the built-in parameter and delegates to the Parameter overload below.
    ''' </summary>
    Public Function SetDoubleParameter(ByVal elem As Element, ByVal param_key As BuiltInParameter, ByVal newVal As Double, _
                                       ByVal tol As Double, ByRef changed As Boolean) As Boolean
        If elem Is Nothing Then Return False
        Dim par As Parameter = elem.Parameter(param_key)
        Return SetDoubleParameter(par, newVal, tol, changed)
    End Function
    ''' <summary>
    ''' Values closer than tol count as equal, and that check returns True before the read-only
    ''' check, so a read-only parameter already at the target succeeds. Example: with 3.0 stored, a
    ''' new 3.00005 and tol 0.0001, it returns True without writing; a new 3.2 on a writable
    ''' parameter calls Set.
    ''' </summary>
    Friend Function SetDoubleParameter(ByVal param As Parameter, ByVal newval As Double, _
                                       ByVal tol As Double, ByRef changed As Boolean) As Boolean
        changed = False
        If param Is Nothing OrElse param.StorageType <> StorageType.Double Then Return False
        Dim val As Double = param.AsDouble
        If Math.Abs(val - newval) < tol Then Return True
        ' parameter value needs to be reset.
        If param.IsReadOnly Then Return False
        Dim status As Boolean = param.Set(newval)
        If status Then changed = True
        Return status
    End Function

    Public Function SetIdParameter(ByVal elem As Element, ByVal param_key As BuiltInParameter, ByVal id As ElementId, ByRef changed As Boolean) As Boolean
        If elem Is Nothing Then Return False
        Dim par As Parameter = elem.Parameter(param_key)
        Return SetIdParameter(par, id, changed)
    End Function
    ''' <summary>
    ''' Same pattern for element ids: equal ids return True without writing, read-only or wrongly
    ''' typed parameters return False, and changed reflects a successful Set.
    ''' </summary>
    Public Function SetIdParameter(ByVal param As Parameter, ByVal id As ElementId, ByRef changed As Boolean) As Boolean
        changed = False
        If param Is Nothing OrElse param.StorageType <> StorageType.ElementId Then Return False
        Dim val As ElementId = param.AsElementId
        If id = val Then
            changed = False
            Return True
        End If
        If param.IsReadOnly Then Return False
        Dim stat As Boolean = param.Set(id)
        If stat Then changed = True
        Return stat
    End Function

    Public Function SetStringParameter(ByVal elem As Element, ByVal param_key As BuiltInParameter, ByVal newVal As String, ByRef changed As Boolean) As Boolean
        If elem Is Nothing Then Return False
        Dim par As Parameter = elem.Parameter(param_key)
        Return SetStringParameter(par, newVal, changed)
    End Function
    ''' <summary>
    ''' Compares with VB string equality, under which Nothing and "" are equal. Writing "" to an
    ''' unset parameter therefore returns True without a write.
    ''' </summary>
    Public Function SetStringParameter(ByVal param As Parameter, ByVal newVal As String, ByRef changed As Boolean) As Boolean
        changed = False
        If param Is Nothing OrElse param.StorageType <> StorageType.String Then
            Return False
        End If
        Dim oldValue As String = param.AsString()
        If oldValue = newVal Then Return True
        If param.IsReadOnly Then Return False
        Dim status As Boolean = param.Set(newVal)
        If status Then changed = True
        Return status
    End Function
    ''' <summary>
    ''' Looks up the registered GUID schema and builds it only when createIt is True and it is not
    ''' yet registered. With createIt False, an unregistered schema gives Nothing.
    ''' </summary>
    Public Function GetCydeRen2013GuidSchema(ByVal createIt As Boolean) As Schema
        Dim id As New Guid(CydeRen2013GuidSchemaGuidString)
        Dim mySchema As Schema = Schema.Lookup(id)
        If mySchema Is Nothing And createIt Then
            mySchema = CreateCydeRen2013GuidSchema()
        End If
        Return mySchema
    End Function
    ''' <summary>
    ''' Defines the schema with one string field and one string array field. Anyone may read it, but
    ''' writing is limited to the vendor id set here, which must match the add-in's vendor id for
    ''' writes to be allowed.
    ''' </summary>
    Public Function CreateCydeRen2013GuidSchema() As Schema
        Try
            Dim builder As Schema
            Dim id As New Guid(CydeRen2013GuidSchemaGuidString)
            Dim schemaBuilder As New SchemaBuilder(id)
            schemaBuilder.SetReadAccessLevel(AccessLevel.Public)
            schemaBuilder.SetWriteAccessLevel(AccessLevel.Vendor)
            schemaBuilder.SetVendorId("CSIX")

            Dim singleField As FieldBuilder = schemaBuilder.AddSimpleField("ETABSGuid", GetType(String))
            singleField.SetDocumentation("A stored GUID value representing one originating ETABS GUID.")

            Dim multipleField As FieldBuilder = schemaBuilder.AddArrayField("ETABSGuids", GetType(String))
            multipleField.SetDocumentation("Several stored GUID values representing the originating ETABS GUIDs.")

            schemaBuilder.SetSchemaName("CydeRenETABSGuid")
            ' Finish throws if a schema with this GUID is already registered. The catch then
            ' returns Nothing, which is why GetCydeRen2013GuidSchema looks it up first.
            builder = schemaBuilder.Finish()
            Return builder
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' These built-in getters leave answer untouched and return False when the parameter is missing
    ''' or stored as another type. A Nothing element throws.
    ''' </summary>
    Public Function GetIntegerParameter(ByVal elem As Element, ByVal param_key As BuiltInParameter, ByRef answer As Integer) As Boolean
        Dim par As Parameter = elem.Parameter(param_key)
        If par Is Nothing OrElse par.StorageType <> StorageType.Integer Then
            Return False
        End If
        answer = par.AsInteger
        Return True
    End Function
    Public Function GetDoubleParameter(ByVal elem As Element, ByVal param_key As BuiltInParameter, ByRef answer As Double) As Boolean
        Dim par As Parameter = elem.Parameter(param_key)
        If par Is Nothing OrElse par.StorageType <> StorageType.Double Then
            Return False
        End If
        answer = par.AsDouble
        Return True
    End Function
    Public Function GetIdParameter(ByVal elem As Element, ByVal param_key As BuiltInParameter, ByRef answer As ElementId) As Boolean
        Dim par As Parameter = elem.Parameter(param_key)
        If par Is Nothing OrElse par.StorageType <> StorageType.ElementId Then
            Return False
        End If
        answer = par.AsElementId
        Return True
    End Function
    ''' <summary>
    ''' Searches the parameters by name without regard to case. The first name match decides, so a
    ''' same-named parameter with another storage type returns False even if a later parameter of
    ''' that name is a double.
    ''' </summary>
    Public Function GetDoubleParameter(ByVal elem As Element, ByVal param_name As String, ByRef answer As Double) As Boolean

        Dim elemParamsIt As ParameterSetIterator = elem.Parameters.ForwardIterator()

        elemParamsIt.Reset()
        Dim success As Boolean = elemParamsIt.MoveNext()
        While success
            Dim ob As Object = elemParamsIt.Current
            If Not TypeOf ob Is Parameter Then
                Continue While
            End If
            Dim par As Parameter = TryCast(ob, Parameter)
            If String.Compare(par.Definition.Name, param_name, True) = 0 Then
                If par.StorageType = StorageType.Double Then
                    answer = par.AsDouble
                    Return True
                End If
                Return False
            End If
            success = elemParamsIt.MoveNext()
        End While
        Return False

    End Function
    ''' <summary>
    ''' String counterpart of the built-in getters above, with the same False-and-untouched rule.
    ''' </summary>
    Public Function GetStringParameter(ByVal elem As Element, ByVal param_key As BuiltInParameter, ByRef answer As String) As Boolean
        Dim par As Parameter = elem.Parameter(param_key)
        If par Is Nothing OrElse par.StorageType <> StorageType.String Then
            Return False
        End If
        answer = par.AsString
        Return True

    End Function

    ''' <summary>
    ''' String counterpart of the name-based GetDoubleParameter, with the same first-match rule.
    ''' </summary>
    Public Function GetStringParameter(ByVal elem As Element, ByVal param_name As String, ByRef answer As String) As Boolean
        Dim elemParamsIt As ParameterSetIterator = elem.Parameters.ForwardIterator()

        elemParamsIt.Reset()
        Dim success As Boolean = elemParamsIt.MoveNext()
        While success
            Dim ob As Object = elemParamsIt.Current
            If Not TypeOf ob Is Parameter Then
                Continue While
            End If
            Dim par As Parameter = TryCast(ob, Parameter)
            If String.Compare(par.Definition.Name, param_name, True) = 0 Then
                If par.StorageType = StorageType.String Then
                    answer = par.AsString
                    Return True
                End If
                Return False
            End If
            success = elemParamsIt.MoveNext()
        End While

        Return False
    End Function
    ''' <summary>
    ''' Returns the index of the widest layer, and a tie keeps the earliest index because the
    ''' comparison is strict. Example: widths 0.1, 0.3, 0.3 give 1. An empty or missing list gives
    ''' 0, the same result as a list whose first layer is thickest.
    ''' </summary>
    Public Function GetIndexOfThickestLayer(ByVal layers As IList(Of CompoundStructureLayer)) As Integer
        If layers Is Nothing OrElse layers.Count = 0 Then
            Return 0
        End If
        Dim indexOfThickestLayer As Integer = 0

        For index As Integer = 0 To layers.Count - 1
            If layers(indexOfThickestLayer).Width < layers(index).Width Then
                indexOfThickestLayer = index
            End If
        Next

        Return indexOfThickestLayer
    End Function

    ''' <summary>
    ''' A floor type counts as composite deck only when its compound structure has both a qualifying
    ''' deck layer and a structural layer.
    ''' </summary>
    Public Function FloorTypeIsCompositeDeck(ByVal floorSymbol As FloorType) As Boolean
        If floorSymbol Is Nothing Then Return False
        Dim compoundStructure As CompoundStructure = floorSymbol.GetCompoundStructure
        If compoundStructure Is Nothing Then Return False
        Dim layers As IList(Of CompoundStructureLayer) = compoundStructure.GetLayers()

        Return (GetIndexOfDeckLayer(layers) <> -1 AndAlso GetIndexOfStructuralLayer(layers) <> -1)
    End Function

    ''' <summary>
    ''' Returns the first structural-deck layer that has a deck profile and a bound or unbound
    ''' embedding. Deck layers with an invalid embedding type are passed over. Returns -1 when no
    ''' layer qualifies.
    ''' </summary>
    Public Function GetIndexOfDeckLayer(ByVal layers As IList(Of CompoundStructureLayer)) As Integer
        If layers Is Nothing OrElse layers.Count = 0 Then
            Return -1
        End If
        For index As Integer = 0 To layers.Count - 1
            Dim layer As CompoundStructureLayer = layers.Item(index)

            If layer.Function = MaterialFunctionAssignment.StructuralDeck AndAlso layer.DeckProfileId <> ElementId.InvalidElementId Then
                Select Case layer.DeckEmbeddingType
                    Case StructDeckEmbeddingType.Invalid
                        ' continue looking
                    Case StructDeckEmbeddingType.Bound
                        Return index
                    Case StructDeckEmbeddingType.Unbound
                        Return index
                End Select
            End If

            layer = Nothing
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Returns the index of the first layer whose function is Structure, or -1 when there is none.
    ''' </summary>
    Public Function GetIndexOfStructuralLayer(ByVal layers As IList(Of CompoundStructureLayer)) As Integer
        Dim iname As Integer

        If layers Is Nothing OrElse layers.Count = 0 Then
            Return -1
        End If
        For iname = 0 To layers.Count - 1
            If layers(iname).Function() = MaterialFunctionAssignment.Structure Then
                Return iname
            End If
        Next iname
        Return -1
    End Function
    ''' <summary>
    ''' Lists the names of all floor types in the active document in collector order. The names are
    ''' neither sorted nor deduplicated.
    ''' </summary>
    Public Function RetrieveProjectFloorTypeNames() As List(Of String)
        Dim ids As ICollection(Of ElementId) = GetElementsOfClass(GetType(FloorType))
        Dim theList As New System.Collections.Generic.List(Of String)
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        Dim e As Element
        Dim ft As FloorType
        For Each id As ElementId In ids
            e = doc.GetElement(id)
            ft = TryCast(e, FloorType)
            If Not ft Is Nothing Then
                theList.Add(ft.Name)
            End If
        Next
        Return theList
    End Function
    ''' <summary>
    ''' Wall-type counterpart of RetrieveProjectFloorTypeNames, with the same ordering.
    ''' </summary>
    Public Function RetrieveProjectWallTypeNames() As List(Of String)
        Dim ids As ICollection(Of ElementId) = GetElementsOfClass(GetType(WallType))
        Dim theList As New List(Of String)
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        Dim e As Element
        Dim ww As WallType
        For Each id As ElementId In ids
            e = doc.GetElement(id)
            ww = TryCast(e, WallType)
            If Not ww Is Nothing Then
                theList.Add(ww.Name)
            End If
        Next
        Return theList
    End Function
    ''' <summary>
    ''' Returns the first floor type whose name matches without regard to case, or Nothing when none
    ''' does.
    ''' </summary>
    Public Function GetFloorTypeFromName(ByVal InName As String) As FloorType
        Dim ids As ICollection(Of ElementId) = GetElementsOfClass(GetType(FloorType))

        Dim doc As Document = pApplication.ActiveUIDocument.Document
        Dim e As Element
        Dim ft As FloorType
        For Each id As ElementId In ids
            e = doc.GetElement(id)
            ft = TryCast(e, FloorType)
            If ft Is Nothing Then
                Continue For
            End If
            If String.Compare(InName, ft.Name, True) = 0 Then
                Return ft
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Wall-type counterpart of GetFloorTypeFromName, with the same matching rule.
    ''' </summary>
    Public Function GetWallTypeFromName(ByVal InName As String) As WallType
        Dim ids As ICollection(Of ElementId) = GetElementsOfClass(GetType(WallType))

        Dim doc As Document = pApplication.ActiveUIDocument.Document
        Dim e As Element
        Dim ft As WallType
        For Each id As ElementId In ids
            e = doc.GetElement(id)
            ft = TryCast(e, WallType)
            If ft Is Nothing Then
                Continue For
            End If
            If String.Compare(InName, ft.Name, True) = 0 Then
                Return ft
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the distinct ids that resolve to elements in the active document, sorted by integer
    ''' value rather than kept in input order. For example, 305, 12, 305 gives 12, 305. With unpin
    ''' True, each pinned element is unpinned, which changes the document and needs an open
    ''' transaction.
    ''' </summary>
    Friend Function MakeListOfElementIds(ByVal idNos As IEnumerable(Of ElementId), _
                                         Optional ByVal unpin As Boolean = True) _
                                      As List(Of ElementId)
        Dim elementIds As New List(Of ElementId)
        If idNos Is Nothing Then
            Return elementIds
        End If
        Dim elIds As New SortedSet(Of Integer)
        Dim e As Element
        For Each elId As ElementId In idNos
            Try
                ' Duplicates are detected by integer value, so separate ElementId objects with the
                ' same value count once.
                If elIds.Contains(elId.IntegerValue) Then
                    Continue For
                End If
                e = pApplication.ActiveUIDocument.Document.GetElement(elId)
                If e Is Nothing Then
                    Continue For
                End If
                If unpin AndAlso e.Pinned Then
                    e.Pinned = False
                End If
                ' The id is recorded only after unpinning, so an element whose unpin throws is
                ' left out of the result.
                elIds.Add(elId.IntegerValue)
            Catch ex As Exception
                Continue For
            End Try
        Next
        For Each id As Integer In elIds
            ' New ElementId objects are built from the integers, so callers get new instances
            ' rather than the ones passed in.
            elementIds.Add(New ElementId(id))
        Next
        Return elementIds
    End Function

End Module
