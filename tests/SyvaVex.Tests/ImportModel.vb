Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports SyvaVex
Imports SyvaVex.modVer3

''' <summary>
''' The host's side of the import tests: a new project as a template gives it (types, materials,
''' no model elements), a family library folder, an .EXR written with the project's own
''' SaveAutoDeskModel, and the open dialog answered as a user would.
''' </summary>
Module ImportModel

    ''' <summary>
    ''' Builds the project the import runs into and returns the command data that hands it to the
    ''' import. The project gets kip force display, a concrete and a steel material with structural
    ''' assets, four framing and column types, and a wall type and a floor type. It also gets a
    ''' library folder that holds an empty W-Wide Flange family and its type catalog. W12X26 is both
    ''' a project type and a catalog row, while W14X30 exists only in the catalog, which is what
    ''' lets the tests tell a project match from a catalog load.
    ''' </summary>
    Function ImportProject(ByVal folder As String) As ExternalCommandData
        Dim doc As New Document("Project1", Path.Combine(folder, "Project1.rvt"))
        ' Only the force display unit is changed; every other unit keeps the document's own
        ' setting.
        doc.GetUnits().SetFormatOptions(UnitType.UT_Force, New FormatOptions(DisplayUnitType.DUT_KIPS))
        ' The concrete material is kept because its Id is the material of the single layer that
        ' the wall and floor types share below.
        Dim concrete As Material = AddImportMaterial(doc, "Concrete - Cast-in-Place", New StructuralAsset("Concrete", StructuralAssetClass.Concrete) With {.ConcreteCompression = 4000})
        AddImportMaterial(doc, "Metal - Steel", New StructuralAsset("Steel", StructuralAssetClass.Metal) With {.MinimumYieldStress = 50000})
        Dim concCol As FamilySymbol = AddImportType(doc, "Concrete-Rectangular-Column", "12 x 12", BuiltInCategory.OST_StructuralColumns)
        ' The 12 x 12 type gets b and h of 1 ft; the EXR's C2 asks for C12X18 with h 1.5, and the
        ' test reads 1.5 back, so the import cannot just reuse this type's sizes.
        concCol.Parameter("b").Set(1.0)
        concCol.Parameter("h").Set(1.0)
        AddImportType(doc, "W-Wide Flange-Column", "W10X49", BuiltInCategory.OST_StructuralColumns)
        ' W12X26 is a project type, so the padded "W12X26   " of B1 can match it once trimmed;
        ' W14X30 is deliberately absent.
        AddImportType(doc, "Concrete-Rectangular Beam", "12 x 24", BuiltInCategory.OST_StructuralFraming)
        AddImportType(doc, "W-Wide Flange", "W12X26", BuiltInCategory.OST_StructuralFraming)
        ' One 0.5 ft structural layer of concrete; both compound structures below are built from
        ' this same list.
        Dim layer As New List(Of CompoundStructureLayer) From {New CompoundStructureLayer(0.5, MaterialFunctionAssignment.Structure, concrete.Id)}
        ' Document.Add returns the added type, so its compound structure is set on the same line.
        doc.Add(New WallType With {.Name = "Generic - 6"""}).SetCompoundStructure(CompoundStructure.CreateSimpleCompoundStructure(layer))
        doc.Add(New FloorType With {.Name = "Generic 6"""}).SetCompoundStructure(CompoundStructure.CreateSimpleCompoundStructure(layer))

        ' The library: a steel framing family with a type catalog that lists a type the project lacks.
        Dim app As New Autodesk.Revit.ApplicationServices.Application("2015", "2015", "stand-in", Autodesk.Revit.ApplicationServices.LanguageType.English_USA)
        ' The folder path Library\Structural Framing\Steel is created below the test folder, and
        ' that library root is what gets registered further down.
        Dim steel As String = Path.Combine(folder, "Library", "Structural Framing", "Steel")
        Directory.CreateDirectory(steel)
        File.WriteAllText(Path.Combine(steel, "W-Wide Flange.rfa"), "")
        ' A Revit type catalog: a header row naming parameter d as a length in feet, then one row
        ' per type. Its second row, W14X30, is the only source of the brace's section.
        File.WriteAllText(Path.Combine(steel, "W-Wide Flange.txt"), ",d##length##feet" & vbLf & "W12X26,1.03" & vbLf & "W14X30,1.15" & vbLf)
        ' The library is registered under the name "Imperial Library"; the family and catalog must
        ' already be on disk before the import looks for them.
        app.SetLibraryPaths(New Dictionary(Of String, String) From {{"Imperial Library", Path.Combine(folder, "Library")}})
        ' The UIApplication's active document is the project built above, so the import reads and
        ' writes this document.
        Return New ExternalCommandData(New UIApplication(app) With {.ActiveUIDocument = New UIDocument(doc)})
    End Function

    ''' <summary>
    ''' Adds a named material and gives it a structural aspect by wrapping the asset in a new
    ''' property set element, whose Id is what the material stores.
    ''' </summary>
    Private Function AddImportMaterial(ByVal doc As Document, ByVal name As String, ByVal asset As StructuralAsset) As Material
        Dim m As Material = doc.Add(New Material With {.Name = name})
        m.SetMaterialAspectByPropertySet(MaterialAspect.Structural, PropertySetElement.Create(doc, asset).Id)
        Return m
    End Function

    ''' <summary>
    ''' Creates a family in the category taken from the document's settings, then one named type of
    ''' that family, and returns the type.
    ''' </summary>
    Private Function AddImportType(ByVal doc As Document, ByVal family As String, ByVal type As String, ByVal cat As BuiltInCategory) As FamilySymbol
        Dim f As Family = doc.Add(New Family With {.Name = family, .FamilyCategory = doc.Settings.Categories.Item(cat)})
        Return doc.Add(New FamilySymbol(f) With {.Name = type})
    End Function

    ''' <summary>
    ''' The model of the job: two levels, two grids, a steel and a concrete column, a beam (its
    ''' section name padded as the analysis program writes it), a brace, two walls (one with an opening), a
    ''' floor with an opening, two materials, two load cases, a point, a line and an area load and a
    ''' combination. Lengths in ft, forces in kip.
    ''' </summary>
    Sub FillExrModel()
        ' Builds the EXR data from scratch. Every array is redimensioned to its count, so it runs
        ' from 0 to the count, and entries start at index 1 with slot 0 left empty. The matching
        ' object-number arrays are sized the same way in the same ReDim.
        With AutoDeskModel
            ' Initialize runs first so that nothing left over from an earlier fill or read stays
            ' in the shared model.
            .Initialize()
            .VersionNo = 3
            .Version = "2015.0"
            .NumberRevitLevels = 2
            ReDim .RevitLevels(2), .StoryObjectNo(2)
            .RevitLevels(1) = ExrLevel("Base", 0)
            .RevitLevels(2) = ExrLevel("Story1", 12)
            .NumberRevitGrids = 2
            ReDim .RevitGrids(2)
            .RevitGrids(1) = ExrGrid("A", 0, -5, 0, 15)
            .RevitGrids(2) = ExrGrid("B", 20, -5, 20, 15)
            .NumberRevitMaterials = 2
            ReDim .RevitMaterials(2), .MaterialObjectNo(2)
            ' The moduli are passed on unconverted; 576 and 7200 are the 4 ksi and 50 ksi named in
            ' the material names, times 144 in²/ft², in kip/ft².
            .RevitMaterials(1) = ExrMat("4000Psi", 1, 519119.5)
            .RevitMaterials(1).ConcreteCompression = 576
            .RevitMaterials(2) = ExrMat("A992Fy50", 2, 4176000)
            .RevitMaterials(2).SteelMinimumYieldStress = 7200
            .NumberRevitLines = 4
            ReDim .RevitLines(4), .LineObjectNo(4)
            .RevitLines(1) = ExrFrame("C1", 0, 0, 0, 0, 0, 12, "W10X49", "", 2)
            ' C12X18 is not a project type; its type string and b and h parameters are what the
            ' import has to build it from.
            .RevitLines(2) = ExrFrame("C2", 20, 0, 0, 20, 0, 12, "C12X18", "CONCRETE-RECTANGULAR-COLUMN", 1)
            .RevitLines(2).Section.NumberParameters = 2
            ReDim .RevitLines(2).Section.Parameters(2)
            .RevitLines(2).Section.Parameters(1) = ExrParam("b", 1.0)
            .RevitLines(2).Section.Parameters(2) = ExrParam("h", 1.5)
            ' The trailing blanks are kept on purpose; the test expects the beam to end up as
            ' W12X26.
            .RevitLines(3) = ExrFrame("B1", 0, 0, 12, 20, 0, 12, "W12X26   ", "", 2)
            ' The brace runs diagonally from (0, 0, 0) to (20, 0, 12), and its section W14X30 can
            ' only be found through the library catalog.
            .RevitLines(4) = ExrFrame("D1", 0, 0, 0, 20, 0, 12, "W14X30", "", 2)
            .NumberRevitWalls = 3
            ReDim .RevitWalls(3), .WallAreaObjectNo(3)
            ' Slot 3 is filled before slots 1 and 2; only the index matters, not the order of
            ' assignment.
            .RevitWalls(3) = ExrWall("W2", 2, {30, 30, 30, 30}, {0, 10, 10, 0}, {0, 0, 12, 12})
            .RevitWalls(1) = ExrWall("W1", 1, {0, 20, 20, 0}, {10, 10, 10, 10}, {0, 0, 12, 12})
            ' The opening's four points lie inside W1's face at y = 10, and the test expects two
            ' Opening elements in all, one of which has four boundary curves.
            .RevitWalls(2) = ExrWall("W1 opening", -9999, {8, 12, 12, 8}, {10, 10, 10, 10}, {2, 2, 8, 8})
            .NumberRevitFloors = 2
            ReDim .RevitFloors(2), .FloorAreaObjectNo(2)
            .RevitFloors(1) = ExrFloor("F1", 1, {0, 20, 20, 0}, {0, 0, 10, 10})
            ' The floor opening's square from (5, 3) to (8, 6) lies inside F1's 20 by 10 outline.
            .RevitFloors(2) = ExrFloor("F1 opening", 9998, {5, 8, 8, 5}, {3, 3, 6, 6})
            .NumberRevitLoadCases = 2
            ReDim .RevitLoadCases(2), .LoadCaseObjectNo(2)
            .RevitLoadCases(1) = ExrCase("DEAD", 1)
            .RevitLoadCases(2) = ExrCase("LIVE", 3)
            .NumberRevitPointLoads = 1
            ReDim .RevitPointLoads(1), .PointLoadObjectNo(1)
            ' A 10 kip downward load at the top of C2 (20, 0, 12), in case 1, which is DEAD.
            .RevitPointLoads(1) = New rvtPointLoads With {.GUIDS = ExrGuids(), .LoadCaseName = "DEAD", .LoadCaseNo = 1, .X = 20, .y = 0, .z = 12, .Fz = -10}
            .NumberRevitLineLoads = 1
            ReDim .RevitLineLoads(1), .LineLoadObjectNo(1)
            ' y is left at its default of 0 at both ends, so the load runs along B1 at z 12; -1
            ' kip/ft at each end.
            .RevitLineLoads(1) = New rvtLineLoads With {.GUIDS = ExrGuids(), .LoadCaseName = "LIVE", .LoadCaseNo = 2, .xi = 0, .zi = 12, .xj = 20, .zj = 12, .Fzi = -1, .Fzj = -1}
            .NumberRevitAreaLoads = 1
            ReDim .RevitAreaLoads(1), .AreaLoadObjectNo(1)
            ' The area load is spread over F1's outline at z 12, at -0.05 kip/ft².
            .RevitAreaLoads(1) = ExrAreaLoad("LIVE", 2, {0, 20, 20, 0}, {0, 0, 10, 10}, 12, -0.05)
            .NumberRevitLoadCombos = 1
            ReDim .RevitLoadCombos(1), .LoadComboObjectNo(1)
            ' Slot 0 of each array is a placeholder; entries 1 and 2 pair DEAD with 1.2 and LIVE
            ' with 1.6, and the case numbers are stored as strings.
            .RevitLoadCombos(1) = New rvtLoadCombos With {.GUIDS = ExrGuids(), .Name = "1.2D+1.6L", .NumberLoadCases = 2,
                .LoadCases = {"", "DEAD", "LIVE"}, .LoadCaseNos = {"", "1", "2"}, .Factors = {0, 1.2, 1.6}}
        End With
    End Sub

    ''' <summary>
    ''' Writes AutoDeskModel with the project's SaveAutoDeskModel. Visual Basic's file numbers belong
    ''' to the assembly that opened them, so the open file is handed to SyvaVex's table for the call.
    ''' </summary>
    Sub WriteExr(ByVal fileName As String)
        ' FileOpen in Binary mode opens an existing file without truncating it, so deleting it
        ' first keeps a longer old file from leaving bytes past the new end; File.Delete does
        ' nothing when the file is missing.
        File.Delete(fileName)
        ' FreeFile and FileOpen register the number in this test assembly's file table, which
        ' SyvaVex's SaveAutoDeskModel cannot see.
        Dim fn = FreeFile()
        FileOpen(fn, fileName, OpenMode.Binary, OpenAccess.Write)
        ' ProjectData and its per-assembly data are internal to Microsoft.VisualBasic, so they can
        ' only be reached by reflection.
        Dim pd = GetType(FileSystem).Assembly.GetType("Microsoft.VisualBasic.CompilerServices.ProjectData")
        Dim project = pd.GetMethod("GetProjectData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
        ' For a given assembly, this returns the ArrayList that maps its open VB file numbers to
        ' their file objects.
        Dim files = Function(a As Reflection.Assembly)
                        Dim d = pd.GetMethod("GetAssemblyData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(project, {a})
                        Return CType(d.GetType().GetField("m_Files").GetValue(d), ArrayList)
                    End Function
        Dim theirs = files(GetType(Class5).Assembly)
        ' The file object opened here is placed at the same number in SyvaVex's table, so Put
        ' calls inside SaveAutoDeskModel write to this open file.
        theirs(fn) = files(GetType(ImportModel).Assembly)(fn)
        Try
            SaveAutoDeskModel(fn)
        Finally
            ' The borrowed entry is removed before closing, so the file object is closed only
            ' once, through this assembly's own table.
            theirs(fn) = Nothing
            FileClose(fn)
        End Try
    End Sub

    Function ExrGuids() As StrGUIDS
        Return New StrGUIDS With {.RevitGUID = "", .ETABSGUID = ""}
    End Function

    Private Function ExrLevel(ByVal name As String, ByVal z As Double) As rvtLevels
        Return New rvtLevels With {.GUIDS = ExrGuids(), .Name = name, .Elevation = z}
    End Function

    Private Function ExrGrid(ByVal name As String, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As rvtGrids
        ' normalZ of 1 makes each grid a line in a horizontal plane.
        Return New rvtGrids With {.GUIDS = ExrGuids(), .Name = name, .StartPointX = x1, .StartPointY = y1, .EndPointX = x2, .EndPointY = y2, .normalZ = 1}
    End Function

    ''' <summary>
    ''' Initialize must come before the writes to index 1, which need the arrays it sets up; only
    ''' entry 1 of the modulus arrays is filled.
    ''' </summary>
    Private Function ExrMat(ByVal name As String, ByVal type As Integer, ByVal e As Double) As rvtMaterials
        Dim m As New rvtMaterials
        m.Initialize()
        m.GUIDS = ExrGuids()
        m.MaterialName = name
        m.MaterialType = type
        m.YoungsModulus(1) = e
        m.PoissonModulus(1) = 0.2
        m.UnitWeight = 0.15
        Return m
    End Function

    Private Function ExrParam(ByVal name As String, ByVal value As Double) As rvtParameter
        Return New rvtParameter With {.Name = name, .DValue = value, .SValue = ""}
    End Function

    ''' <summary>
    ''' The parameter and layer arrays get one placeholder in slot 0 each, and NumberParameters is
    ''' left at 0.
    ''' </summary>
    Private Function ExrSection(ByVal name As String, ByVal type As String, ByVal matNo As Integer) As rvtSection
        Return New rvtSection With {.Name = name, .Type = type, .MatNo = matNo, .Parameters = {ExrParam("", 0)}, .LayerThickness = {0.0}, .LayerMaterialID = {0}}
    End Function

    ' Walls and floors carry a design name as their first parameter (empty: the section name serves).
    Function Named(ByVal s As rvtSection) As rvtSection
        ' Slot 1 becomes a Name parameter with no text, and the count is raised to 1 to match.
        s.NumberParameters = 1
        s.Parameters = {ExrParam("", 0), ExrParam("Name", 0)}
        Return s
    End Function

    Function ExrFrame(ByVal name As String, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double,
                   ByVal sectionName As String, ByVal sectionType As String, ByVal matNo As Integer) As rvtLines
        ' IR has 13 zeros, indices 0 to 12, so every release flag starts fixed; the auto-section
        ' arrays hold only a placeholder, and the material number is set on both the line and its
        ' section.
        Return New rvtLines With {.GUIDS = ExrGuids(), .Name = name, .x1 = x1, .y1 = y1, .z1 = z1, .x2 = x2, .Y2 = y2, .z2 = z2,
            .IR = New Integer(12) {}, .AutoSectionNames = {""}, .AutoSections = {ExrSection("", "", 0)}, .Section = ExrSection(sectionName, sectionType, matNo), .MatNo = matNo}
    End Function

    ''' <summary>
    ''' The four given points become entries 1 to 4 behind an empty slot 0, so each input array must
    ''' have exactly four values. Every wall gets section WALL6 in material 1, which is why the test
    ''' expects both walls to be of a WALL6 type.
    ''' </summary>
    Function ExrWall(ByVal name As String, ByVal id As Integer, ByVal x As Double(), ByVal y As Double(), ByVal z As Double()) As rvtWalls
        Return New rvtWalls With {.GUIDS = ExrGuids(), .Name = name, .ID = id, .NumberPoints = 4, .X = {0, x(0), x(1), x(2), x(3)}, .y = {0, y(0), y(1), y(2), y(3)},
            .z = {0, z(0), z(1), z(2), z(3)}, .Thickness = 0.5, .Section = Named(ExrSection("WALL6", "", 1)), .Areas = {New rvtPlaneArea With {.Ptx = {0.0}, .Pty = {0.0}, .Ptz = {0.0}, .arcNo = {0}}}, .MatNo = 1}
    End Function

    ''' <summary>
    ''' Floors always get z = 12 at all four points, so every floor lies on Story1; their section is
    ''' SLAB6 in material 1.
    ''' </summary>
    Function ExrFloor(ByVal name As String, ByVal id As Integer, ByVal x As Double(), ByVal y As Double()) As rvtFloors
        Return New rvtFloors With {.GUIDS = ExrGuids(), .Name = name, .ID = id, .NumberPoints = 4, .X = {0, x(0), x(1), x(2), x(3)}, .y = {0, y(0), y(1), y(2), y(3)},
            .z = {0, 12, 12, 12, 12}, .Thickness = 0.5, .Section = Named(ExrSection("SLAB6", "", 1)), .Areas = {New rvtPlaneArea With {.Ptx = {0.0}, .Pty = {0.0}, .Ptz = {0.0}, .arcNo = {0}}}, .MatNo = 1}
    End Function

    ''' <summary>
    ''' The category number is passed through unchanged; DEAD gets 1 and LIVE gets 3.
    ''' </summary>
    Private Function ExrCase(ByVal name As String, ByVal category As Integer) As rvtLoadCases
        Return New rvtLoadCases With {.GUIDS = ExrGuids(), .Name = name, .Category = category}
    End Function

    Private Function ExrAreaLoad(ByVal caseName As String, ByVal caseNo As Integer, ByVal x As Double(), ByVal y As Double(), ByVal z As Double, ByVal load As Double) As rvtAreaLoads
        ' There is one reference point, at (0, 0, 1) in slot 1; the per-point force arrays stay
        ' zero, and the magnitude travels in LoadZ.
        Return New rvtAreaLoads With {.GUIDS = ExrGuids(), .LoadCaseName = caseName, .LoadCaseNo = caseNo, .NumberCurvePoints = 4, .NumberRefPoints = 1,
            .CurvePointX = {0, x(0), x(1), x(2), x(3)}, .CurvePointY = {0, y(0), y(1), y(2), y(3)}, .CurvePointz = {0, z, z, z, z},
            .RefPointX = {0, 0}, .RefPointY = {0, 0}, .RefPointZ = {0, 1}, .ForceX = New Double(4) {}, .ForceY = New Double(4) {}, .ForceZ = New Double(4) {}, .LoadZ = load}
    End Function

    ''' <summary>
    ''' Runs the action while a timer answers, as a user would: the open-file dialog with the given
    ''' name (Nothing cancels it), then each step in turn, once its form is the topmost one shown
    ''' (a step is done when it returns True). Message boxes are answered and their texts given back.
    ''' </summary>
    Function Answering(ByVal action As Action, ByVal exrName As String, ParamArray steps() As KeyValuePair(Of String, Func(Of Form, Boolean))) As List(Of String)
        ' Message box texts are collected in the order the boxes appear.
        Dim texts As New List(Of String)
        Dim pending As New Queue(Of KeyValuePair(Of String, Func(Of Form, Boolean)))(steps)
        ' A Windows Forms timer ticks on this thread's message loop, so it only runs while the
        ' action is pumping messages, as a modal dialog does.
        Dim timer As New Timer With {.Interval = 150}
        AddHandler timer.Tick, Sub()
                                   ' OpenForms lists forms in the order they were opened, so the
                                   ' last visible one is taken as the one on top.
                                   Dim shown = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
                                   If shown.Count = 0 Then Return
                                   Dim top As Form = shown.Last()
                                   ' Message boxes are matched by the type name of their form;
                                   ' their text is recorded and each one is closed, whatever step
                                   ' is pending.
                                   If top.GetType().Name = "MessageBoxForm" Then
                                       texts.Add(MessageText(top))
                                       top.Close()
                                   ElseIf top.Text = "Open EXR File" Then
                                       If exrName Is Nothing Then
                                           top.Close()
                                       Else
                                           ' The exact ComboBox type with the DropDown style is
                                           ' the file name box; derived combo types are skipped.
                                           AllControls(top).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = exrName
                                           ClickOn(top, "Open")
                                       End If
                                   ElseIf pending.Count > 0 AndAlso top.GetType().Name = pending.Peek().Key Then
                                       ' A step that returns False, for example because its button
                                       ' is still disabled, stays at the head of the queue and is
                                       ' retried on the next tick.
                                       If pending.Peek().Value(top) Then pending.Dequeue()
                                   End If
                               End Sub
        timer.Start()
        Try
            ' Finally stops the timer even when the action throws, so no tick fires against a
            ' later test's forms.
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return texts
    End Function

    ''' <summary>A step that presses the form's button once it is enabled.</summary>
    Function Press(ByVal formType As String, Optional ByVal button As String = "OK") As KeyValuePair(Of String, Func(Of Form, Boolean))
        Return New KeyValuePair(Of String, Func(Of Form, Boolean))(formType, Function(f) ClickOn(f, button))
    End Function

    Function AnswerWith(ByVal formType As String, ByVal action As Func(Of Form, Boolean)) As KeyValuePair(Of String, Func(Of Form, Boolean))
        Return New KeyValuePair(Of String, Func(Of Form, Boolean))(formType, action)
    End Function

    Function ClickOn(ByVal f As Form, ByVal text As String) As Boolean
        ' The button text is compared with its mnemonic ampersands removed, and only enabled
        ' buttons count; when none matches, False is returned so the step is retried.
        Dim b As Button = AllControls(f).OfType(Of Button)().FirstOrDefault(Function(x) x.Text.Replace("&", "") = text AndAlso x.Enabled)
        If b Is Nothing Then Return False
        ' The click is posted rather than made directly, so a dialog it opens runs after the Tick
        ' handler has returned, not inside it; True means the click was posted, not that it has
        ' run.
        f.BeginInvoke(New MethodInvoker(AddressOf b.PerformClick))
        Return True
    End Function

    Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        ' Depth first: each control is followed by all of its descendants.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Function OfClass(Of T As Element)(ByVal doc As Document) As List(Of T)
        ' Collects the Ids of elements of class T in the document and returns the elements, cast
        ' to T.
        Return New FilteredElementCollector(doc).OfClass(GetType(T)).ToElementIds().Select(Function(i) CType(doc.GetElement(i), T)).ToList()
    End Function

End Module
