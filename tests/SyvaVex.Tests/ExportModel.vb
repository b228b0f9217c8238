Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports SyvaVex
Imports DB = Autodesk.Revit.DB

''' <summary>
''' The host's side of the export tests: a saved project built through the host stand-in with two or
''' more of each kind, and a user who answers the export's dialogs through their own controls.
''' </summary>
NotInheritable Class ExportModel
    ' Internal units (kg, ft, s) per kip, kip/ft, kip/ft² and kip-ft alike.
    Public Const K As Double = 1000 * 4.44822162 * 3.28084
    ''' <summary>
    ''' Doc is shared state: NewProject sets it, and NewSymbol, NewFamily and Build all add to it,
    ''' so NewProject must run first.
    ''' </summary>
    Public Shared Doc As Document
    ''' <summary>
    ''' Picked holds what a selection export uses: both columns, plus the first point load and the
    ''' first line load.
    ''' </summary>
    Public Shared Picked As New List(Of ElementId)

    Shared Function P(ByVal x As Double, ByVal y As Double, ByVal z As Double) As XYZ
        Return New XYZ(x, y, z)
    End Function

    ''' <summary>
    ''' The last point joins back to the first through Mod; for example, four corners give four
    ''' lines, with the last running from point 3 to point 0.
    ''' </summary>
    Shared Function Lines(ByVal ParamArray pts() As XYZ) As CurveArray
        Dim a As New CurveArray
        For i = 0 To pts.Length - 1
            a.Append(Line.CreateBound(pts(i), pts((i + 1) Mod pts.Length)))
        Next
        Return a
    End Function

    ''' <summary>Opens the project in a new folder and starts the command's routine behind the licence check.</summary>
    Shared Function NewProject() As UIApplication
        Dim dir = Path.Combine(Path.GetTempPath(), "export-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Doc = New Document("Tower", Path.Combine(dir, "Tower.rvt"))
        Doc.GetUnits().SetFormatOptions(UnitType.UT_Force, New FormatOptions(DisplayUnitType.DUT_KIPS))
        Dim app As New UIApplication(New Autodesk.Revit.ApplicationServices.Application("2015", "2015", "stand-in", Autodesk.Revit.ApplicationServices.LanguageType.English_USA))
        app.ActiveUIDocument = New UIDocument(Doc)
        ' The model is built first, and then these three SyvaVex routines run with the same
        ' application; the command's own Execute stops at the licence check.
        Build()
        SetRevitApplication(app)
        CheckMatchingRevitVersion(New ExternalCommandData(app))
        InitializeInternationalToEnglishFamilyAndParameterDictionary()
        Return app
    End Function

    ''' <summary>
    ''' Sizes are set in feet, so "12 x 24" is b = 1.0 and h = 2.0.
    ''' </summary>
    Shared Function NewSymbol(ByVal f As Family, ByVal name As String, ByVal b As Double, ByVal h As Double) As FamilySymbol
        Dim s = Doc.Add(New FamilySymbol(f) With {.Name = name})
        s("b").Set(b)
        s("h").Set(h)
        Return s
    End Function

    Shared Function NewFamily(ByVal name As String) As Family
        Return Doc.Add(New Family With {.Name = name})
    End Function

    Private Shared Sub Build()
        Dim c = Doc.Create
        Picked.Clear()
        ' Three levels at 0, 12 and 24 ft, named Level 1 to Level 3.
        Dim lv(2) As DB.Level
        For i = 0 To 2
            lv(i) = c.NewLevel(12.0 * i)
            lv(i).Name = "Level " & (i + 1)
        Next
        c.NewGrid(Line.CreateBound(P(0, -5, 0), P(0, 35, 0))).Name = "A"
        c.NewGrid(Line.CreateBound(P(-5, 0, 0), P(35, 0, 0))).Name = "1"
        Dim concrete = Doc.Add(New Material With {.Name = "Concrete 4000"})
        Dim asset As New StructuralAsset("Concrete 4000", StructuralAssetClass.Concrete)
        asset.SetYoungModulus(3000.0)
        concrete.SetMaterialAspectByPropertySet(MaterialAspect.Structural, PropertySetElement.Create(Doc, asset).Id)
        ' The steel carries its values in the material's own parameters, with no structural asset.
        Dim steel = Doc.Add(New Material With {.Name = "Steel A992"})
        steel(BuiltInParameter.ELEM_STRUCTURAL_MATERIAL_CLASS_PARAM).Set(CInt(StructuralAssetClass.Metal))
        steel(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM_YOUNGS_MODULUS).Set(29000.0)

        ' Only "12 x 24" is placed; the second symbol gives the family two types.
        Dim colFamily = NewFamily("Concrete-Rectangular-Column"), col = NewSymbol(colFamily, "12 x 24", 1.0, 2.0)
        NewSymbol(colFamily, "18 x 18", 1.5, 1.5)
        For Each x In {0.0, 20.0}
            ' Columns stand at x = 0 and x = 20, rising from Level 1 to Level 2, in concrete.
            Dim fi = c.NewFamilyInstance(P(x, 0, 0), col, lv(0), StructuralType.Column)
            fi(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM).Set(lv(1).Id)
            fi(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM).Set(concrete.Id)
            Picked.Add(fi.Id)
        Next
        ' The beam is 16/12 ≈ 1.33 ft wide and 2.5 ft deep, and it spans x = 0 to 20 at z = 12,
        ' along y = 0 and y = 10.
        Dim beam = NewSymbol(NewFamily("Concrete-Rectangular Beam"), "16 x 30", 16 / 12.0, 2.5)
        For Each y In {0.0, 10.0}
            Dim fi = c.NewFamilyInstance(Line.CreateBound(P(0, y, 12), P(20, y, 12)), beam, lv(1), StructuralType.Beam)
            fi(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM).Set(concrete.Id)
            fi("z offset value").Set(0.25)
            fi("y offset value").Set(0.5)
            Dim am = fi.GetAnalyticalModel()
            am("Start Frame Detailing").Set(2)
            am("End Frame Detailing").Set(3)
            For Each d In {"Fx", "Fy", "Fz", "Mx", "My", "Mz"}
                ' Of the six end releases, only Mz is set to 1, and the start and end detailing
                ' differ (2 and 3).
                am("End Frame " & d).Set(If(d = "Mz", 1, 0))
            Next
        Next
        Dim brace = NewSymbol(NewFamily("HSS-Hollow Structural Section"), "HSS6X6X1/2", 0.5, 0.5)
        For Each x In {0.0, 20.0}
            ' Braces run diagonally from (x, 0, 0) to (x, 10, 12) and use the steel material.
            c.NewFamilyInstance(Line.CreateBound(P(x, 0, 0), P(x, 10, 12)), brace, lv(0), StructuralType.Brace)(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM).Set(steel.Id)
        Next

        Dim wt = Doc.Add(New WallType With {.Name = "Concrete 8"""})
        ' The layers are 0.5 ft of concrete and 1/6 ft of steel, which gives 0.5 + 0.167 = 0.667
        ' ft = 8 in, matching the type name.
        wt.SetCompoundStructure(CompoundStructure.CreateSimpleCompoundStructure(New List(Of CompoundStructureLayer) From {
            New CompoundStructureLayer(0.5, MaterialFunctionAssignment.Structure, concrete.Id),
            New CompoundStructureLayer(1 / 6.0, MaterialFunctionAssignment.Finish1, steel.Id)}))
        For Each x In {30.0, 40.0}
            ' Two 20 ft walls run along y at x = 30 and x = 40, up to Level 2; only the x = 30
            ' wall gets an opening from (5, 2) to (8, 9).
            Dim w = DB.Wall.Create(Doc, Line.CreateBound(P(x, 0, 0), P(x, 20, 0)), lv(0).Id, True)
            w(BuiltInParameter.WALL_HEIGHT_TYPE).Set(lv(1).Id)
            If x = 30 Then c.NewOpening(w, P(x, 5, 2), P(x, 8, 9))
        Next

        Dim ft = Doc.Add(New FloorType With {.Name = "Slab 6"""})
        ft.SetCompoundStructure(CompoundStructure.CreateSimpleCompoundStructure(New List(Of CompoundStructureLayer) From {
            New CompoundStructureLayer(0.5, MaterialFunctionAssignment.Structure, concrete.Id)}))
        For Each z In {12.0, 24.0}
            ' The slabs are 20 × 10 ft, at z = 12 on Level 2 and z = 24 on Level 3; only the lower
            ' one has a 2 × 2 ft opening.
            Dim f = c.NewFloor(Lines(P(0, 0, z), P(20, 0, z), P(20, 10, z), P(0, 10, z)), ft, If(z = 12, lv(1), lv(2)), True, XYZ.BasisZ)
            f(BuiltInParameter.FLOOR_ATTR_THICKNESS_PARAM).Set(0.5)
            If z = 12 Then c.NewOpening(f, Lines(P(2, 2, z), P(4, 2, z), P(4, 4, z), P(2, 4, z)), True)
        Next
        ' b and h are 0 here; the footing's size comes from Width, Length and Thickness: 6, 4 and
        ' 1.5 ft, that is 72 × 48 × 18 in.
        Dim footing = NewSymbol(NewFamily("Footing-Rectangular"), "72 x 48 x 18", 0, 0)
        footing("Width").Set(6.0)
        footing("Length").Set(4.0)
        footing("Thickness").Set(1.5)
        For Each x In {0.0, 20.0}
            c.NewFamilyInstance(P(x, 0, 0), footing, lv(0), StructuralType.Footing)
        Next

        Dim cases As New List(Of DB.Structure.LoadCase)
        For Each n In {"Dead", "Live"}
            ' Dead and Live each get their own load nature, and cases(0) is Dead, cases(1) is
            ' Live.
            cases.Add(c.NewLoadCase(n, c.NewLoadNature(n), Doc.Settings.Categories(BuiltInCategory.OST_Floors)))
        Next
        For i = 0 To 1
            ' At the column tops (x = 0 and 20, z = 12), a 10 kip downward force and a 5 kip-ft
            ' moment about x act; K turns kip values into internal units.
            Dim pl = c.NewPointLoad(P(20 * i, 0, 12), P(0, 0, -10 * K), P(5 * K, 0, 0), False, Nothing, Nothing)
            pl(BuiltInParameter.LOAD_CASE_ID).Set(cases(i).Id)
            pl(CType(-1015083, BuiltInParameter)).Set("P" & i) ' where the import keeps a load's ETABS GUID
            ' The line load runs along y = 0 or y = 10 and rises from 2 to 3 kip/ft downward.
            Dim ll = c.NewLineLoad(P(0, 10 * i, 12), P(0, 0, -2 * K), P(0, 0, 0), P(20, 10 * i, 12), P(0, 0, -3 * K), P(0, 0, 0), False, False, False, Nothing, Nothing)
            ll(BuiltInParameter.LOAD_CASE_ID).Set(cases(i).Id)
            ' The area load is 0.05 kip/ft², at z = 12 for Dead and z = 24 for Live.
            Dim al = c.NewAreaLoad(New List(Of XYZ) From {P(0, 0, 12 * (i + 1)), P(20, 0, 12 * (i + 1)), P(20, 10, 12 * (i + 1)), P(0, 10, 12 * (i + 1))}, P(0, 0, -0.05 * K), False, Nothing)
            al(BuiltInParameter.LOAD_CASE_ID).Set(cases(i).Id)
            ' In a single-line If, both statements after the colon are conditional, so only the
            ' Dead point load and line load are picked.
            If i = 0 Then Picked.Add(pl.Id) : Picked.Add(ll.Id)
        Next
        Dim arr As New LoadCaseArray
        arr.Append(cases(0))
        arr.Append(cases(1))
        ' The factors pair with arr in order: 1.2 with Dead and 1.6 with Live, then 1.4 and 1.0 in
        ' the second combination.
        c.NewLoadCombination("1.2D+1.6L", 0, 0, {1.2, 1.6}, arr, New LoadCombinationArray, New LoadUsageArray)
        c.NewLoadCombination("1.4D+L", 0, 0, {1.4, 1.0}, arr, New LoadCombinationArray, New LoadUsageArray)
    End Sub

    ''' <summary>
    ''' Runs the routine while a user answers: the options dialog (selection as given, or Cancel),
    ''' the status dialog (OK, or Cancel), the save dialog (the file name, or Cancel), and OK to
    ''' every message box. cancelIn names the dialog to cancel: "options", "status" or "save".
    ''' </summary>
    Shared Function RunExport(ByVal app As UIApplication, ByVal updating As Boolean, ByVal selection As Boolean, ByVal exr As String, Optional ByVal cancelIn As String = "") As Result
        app.ActiveUIDocument.Selection.SetElementIds(If(selection, Picked, New List(Of ElementId)))
        ' ExportToETABS shows its dialogs modally, so the timer ticks inside their message loops;
        ' Using disposes the timer once the export returns.
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub() Answer(selection, exr, cancelIn)
            timer.Start()
            Return Class5.ExportToETABS(New ExternalCommandData(app), updating, "Export", "exported", "export")
        End Using
    End Function

    Private Shared Sub Answer(ByVal selection As Boolean, ByVal exr As String, ByVal cancelIn As String)
        ' ToArray takes a snapshot, because closing a form changes OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            Dim buttons = AllControls(f).OfType(Of Button)().ToList()
            ' The "&" mnemonic marker is ignored when matching a button's text; First throws if no
            ' button has that text.
            Dim click = Sub(text As String) buttons.First(Function(b) b.Text.Replace("&", "") = text).PerformClick()
            If TypeOf f Is frmOptions Then
                CType(f, frmOptions).chkSelection.Checked = selection
                click(If(cancelIn = "options", "Cancel", "OK"))
            ElseIf TypeOf f Is FrmStatus Then
                ' Until cmdOK is enabled, each tick skips the status dialog, so the answer waits
                ' for that state.
                If CType(f, FrmStatus).cmdOK.Enabled Then click(If(cancelIn = "status", "Cancel", "OK"))
            ElseIf f.Text = "Save EXR File" Then
                ' The file name goes into the last control whose type is exactly ComboBox, which
                ' excludes any derived combo types.
                AllControls(f).OfType(Of ComboBox)().Last(Function(b) b.GetType() Is GetType(ComboBox)).Text = exr
                click(If(cancelIn = "save", "Cancel", "Save"))
            ElseIf f.GetType().Name = "MessageBoxForm" Then
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Flattens the control tree depth-first, listing each control before its children.
    ''' </summary>
    Private Shared Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function
End Class
