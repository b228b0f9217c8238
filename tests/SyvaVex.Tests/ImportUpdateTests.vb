Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports SyvaVex
Imports SyvaVex.modVer3

''' <summary>
''' The import that updates a project (Class2), through the routine its Execute runs once the
''' licence is held: the export tests' stand-in model is exported with the export job, the .EXR is
''' changed as the analysis program would, and imported into the same project.
''' </summary>
<Collection("SyvaVex")>
Public Class ImportUpdateTests
    ''' <summary>
    ''' Factor the test expects between a point load's Fz in the .EXR and the Revit force,
    ''' converting kips to Revit's internal force unit: 1000 lb per kip × 4.44822162 N per lbf ×
    ''' 3.28084 ft per m, about 14,593.9, so the Fz of -12 set below becomes a Force.Z of about
    ''' -175,127.
    ''' </summary>
    Private Const K As Double = 1000 * 4.44822162 * 3.28084
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test starts from a freshly
    ''' built project and makes its own export.
    ''' </summary>
    Private ReadOnly app As UIApplication = ExportModel.NewProject()
    Private ReadOnly doc As Document = app.ActiveUIDocument.Document
    ''' <summary>
    ''' The export, its log and Changed.EXR all sit beside the project file.
    ''' </summary>
    Private ReadOnly folder As String = Path.GetDirectoryName(doc.PathName)
    Private ReadOnly exr As String = Path.Combine(folder, "Changed.EXR")
    ''' <summary>
    ''' Every element id present before the export. Tests compare against it to show that an update
    ''' keeps ids and that a cancelled import adds or removes nothing.
    ''' </summary>
    Private ReadOnly ids As List(Of Integer)

    ''' <summary>
    ''' Sets up the round trip: families get categories from their names, the ids are recorded, then
    ''' the project is exported to Tower.exr and read back. Each test edits AutoDeskModel from that
    ''' state.
    ''' </summary>
    Public Sub New()
        ' The families the host's project holds belong to their categories.
        For Each f In OfClass(Of Family)(doc)
            ' A name ending in "Column" gives structural columns, one starting with "Footing"
            ' gives foundations, and any other name gives framing. For example, "Footing Column"
            ' becomes a column, because that check comes first.
            f.FamilyCategory = doc.Settings.Categories.Item(If(f.Name.EndsWith("Column"), BuiltInCategory.OST_StructuralColumns,
                                                               If(f.Name.StartsWith("Footing"), BuiltInCategory.OST_StructuralFoundation, BuiltInCategory.OST_StructuralFraming)))
        Next
        ids = OfClass(Of Element)(doc).Select(Function(e) e.Id.IntegerValue).ToList()
        ' The export's save dialog keeps its proposed name, the project's.
        Assert.Equal(Result.Succeeded, ExportModel.RunExport(app, False, False, Path.Combine(folder, "Tower.exr")))
        ' A failed read fails every test here before any edit to the model.
        Assert.True(modImport.ReadEXRFile(Path.Combine(folder, "Tower.exr")))
    End Sub

    ''' <summary>
    ''' Writes the edited model to Changed.EXR and runs the import on it. Each step answers, in
    ''' order, the dialog named by its key, and the function returns the import's Result.
    ''' </summary>
    Private Function Run(ParamArray steps() As KeyValuePair(Of String, Func(Of Form, Boolean))) As Result
        WriteExr(exr)
        Dim data As New ExternalCommandData(app)
        Dim r As Result
        Answering(Sub()
                      ' The application and the cancelled flag are set inside the answered call,
                      ' just before the import, so a cancel left by an earlier test does not carry
                      ' over.
                      SetRevitApplication(app)
                      SetFormCancelled(False)
                      r = modImport.ImportFromEXR(data, False)
                  End Sub, exr, steps)
        Return r
    End Function

    ''' <summary>
    ''' Returns the index (from 1 to NumberRevitLines) of the one model line of the given type whose
    ''' start lies within 0.01 of (x, y). Single throws when none or several match. In these tests,
    ''' type 1 finds a column and type 2 a beam.
    ''' </summary>
    Private Function LineAt(ByVal x As Double, ByVal y As Double, ByVal type As Integer) As Integer
        Return Enumerable.Range(1, AutoDeskModel.NumberRevitLines).Single(Function(i) AutoDeskModel.RevitLines(i).LineType = type AndAlso Math.Abs(AutoDeskModel.RevitLines(i).x1 - x) < 0.01 AndAlso Math.Abs(AutoDeskModel.RevitLines(i).y1 - y) < 0.01)
    End Function

    ''' <summary>
    ''' Openings are excluded, so an opening that starts at the same x is never taken for the wall.
    ''' </summary>
    Private Function WallAt(ByVal x As Double) As Integer
        Return Enumerable.Range(1, AutoDeskModel.NumberRevitWalls).Single(Function(i) Not AutoDeskModel.RevitWalls(i).isOpeningProp AndAlso Math.Abs(AutoDeskModel.RevitWalls(i).X(1) - x) < 0.01)
    End Function

    ''' <summary>
    ''' Returns a snapshot list, so instances the import creates later are not in it; callers query
    ''' again after Run.
    ''' </summary>
    Private Function Instances(ByVal type As StructuralType) As List(Of FamilyInstance)
        Return OfClass(Of FamilyInstance)(doc).Where(Function(f) f.StructuralType = type).ToList()
    End Function

    ''' <summary>
    ''' Looks the wall up in the Revit project rather than in the model, by the X of its location
    ''' curve's start.
    ''' </summary>
    Private Function WallIdAt(ByVal x As Double) As ElementId
        Return OfClass(Of Wall)(doc).Single(Function(w) Math.Abs(CType(w.Location, LocationCurve).Curve.GetEndPoint(0).X - x) < 0.01).Id
    End Function

    ' In the model, the column at x = 20 moves 2 ft and the wall at x = 40 is erased.
    Private Function MoveTheColumnAndEraseTheWall() As FamilyInstance
        ' Both ends move, so the column stays vertical, now at x = 22.
        Dim c = LineAt(20, 0, 1)
        AutoDeskModel.RevitLines(c).x1 += 2
        AutoDeskModel.RevitLines(c).x2 += 2
        ' -2 as an object number is the value these tests use for an erased wall.
        AutoDeskModel.WallAreaObjectNo(WallAt(40)) = -2
        ' Found before the import, while the column still stands at x = 20; the same object is
        ' checked afterwards.
        Return Instances(StructuralType.Column).Single(Function(f) CType(f.Location, LocationPoint).Point.X > 10)
    End Function

    <Fact>
    Public Sub UpdatesTheProjectFromTheChangedModel()
        ' These handles are taken before the import and read again afterwards, which works only
        ' because an update keeps element ids.
        Dim column = Instances(StructuralType.Column).Single(Function(c) CType(c.Location, LocationPoint).Point.X > 10)
        ' This is the beam starting at y = 0, whose model line LineAt(0, 0, 2) renames below.
        Dim beam = Instances(StructuralType.Beam).Single(Function(b) CType(b.Location, LocationCurve).Curve.GetEndPoint(0).Y < 1)
        Dim w30 = CType(doc.GetElement(WallIdAt(30)), Wall)
        ' Only the id is kept, since the import erases the wall itself.
        Dim w40 = WallIdAt(40)
        ' The point load near x = 0; its model entry is found below by matching this id.
        Dim load = OfClass(Of PointLoad)(doc).Single(Function(l) l.Point.X < 1)
        With AutoDeskModel
            Dim c = LineAt(20, 0, 1)
            .RevitLines(c).x1 += 2
            .RevitLines(c).x2 += 2
            ' Changing the section name changes the beam's family symbol, which is checked by
            ' Symbol.Name.
            .RevitLines(LineAt(0, 0, 2)).Section.Name = "HSS6X6X1/2"
            ' 1 ft, later expected as the widest layer of the wall's type.
            .RevitWalls(WallAt(30)).Thickness = 1
            .WallAreaObjectNo(WallAt(40)) = -2
            Dim p = Enumerable.Range(1, .NumberRevitPointLoads).Single(Function(i) .RevitPointLoads(i).ID = load.Id.IntegerValue)
            .RevitPointLoads(p).Fz = -12
            .RevitPointLoads(p).LoadCaseName = "Live"
            ' Setting Fzj equal to Fzi makes the line load uniform. Afterwards, built-in parameter
            ' -1015003 of that load must read nonzero.
            .RevitLineLoads(1).Fzj = .RevitLineLoads(1).Fzi ' now uniform
            .NumberRevitLines += 1
            ' Both arrays grow together, so the new line and its object number share an index.
            ' Preserve keeps the earlier entries.
            ReDim Preserve .RevitLines(.NumberRevitLines), .LineObjectNo(.NumberRevitLines)
            ' A beam from (0, 5, 12) to (20, 5, 12); after the import, a beam starting at y = 5
            ' must exist.
            .RevitLines(.NumberRevitLines) = ExrFrame("B3", 0, 5, 12, 20, 5, 12, "16 x 30", "", 0)
            ' An id of -1 marks the line as one the project does not yet hold.
            .RevitLines(.NumberRevitLines).ID = -1 ' new in the analysis program
            .NumberRevitLoadCombos += 1
            ReDim Preserve .RevitLoadCombos(.NumberRevitLoadCombos), .LoadComboObjectNo(.NumberRevitLoadCombos)
            ' Index 0 of each array holds a blank entry, matching the arrays' use from 1. The
            ' combination adds Dead and Live at a factor of 1 each.
            .RevitLoadCombos(.NumberRevitLoadCombos) = New rvtLoadCombos With {.GUIDS = ExrGuids(), .Name = "D+L", .NumberLoadCases = 2,
                .LoadCases = {"", "Dead", "Live"}, .LoadCaseNos = {"", "1", "2"}, .Factors = {0, 1, 1}}
        End With

        ' frmUpdate is answered with UpdateBothRadioButton checked and OK, then the status form is
        ' closed.
        Assert.Equal(Result.Succeeded, Run(AnswerWith("frmUpdate", Function(f)
                                                                        CType(f, frmUpdate).UpdateBothRadioButton.Checked = True
                                                                        Return ClickOn(f, "OK")
                                                                    End Function), Press("FrmStatus")))

        ' Moved and changed elements keep their ids; the erased wall is gone, the new beam added.
        Assert.Equal(New XYZ(22, 0, 0).ToString(), CType(column.Location, LocationPoint).Point.ToString())
        Assert.Equal("HSS6X6X1/2", beam.Symbol.Name)
        Assert.Equal(1.0, w30.WallType.GetCompoundStructure().GetLayers().Max(Function(l) l.Width), 3)
        ' Every id recorded before the export still resolves except the erased wall's. The new
        ' beam's id is not in the list, so it does not affect this check.
        Assert.Equal(ids.Where(Function(i) i <> w40.IntegerValue), ids.Where(Function(i) doc.GetElement(New ElementId(i)) IsNot Nothing))
        ' The model's Fz of -12 times K, compared to 3 decimal places.
        Assert.Equal(-12 * K, load.Force.Z, 3)
        Assert.Equal("Live", load.LoadCaseName)
        ' The load is found by the id the model holds for line load 1.
        Assert.NotEqual(0, OfClass(Of LineLoad)(doc).Single(Function(l) l.Id.IntegerValue = AutoDeskModel.RevitLineLoads(1).ID).Parameter(CType(-1015003, BuiltInParameter)).AsInteger())
        Assert.Contains(Instances(StructuralType.Beam), Function(b) CType(b.Location, LocationCurve).Curve.GetEndPoint(0).Y = 5)
        Assert.Contains("D+L", OfClass(Of LoadCombination)(doc).Select(Function(l) l.Name))
        Dim log = File.ReadAllText(Path.Combine(folder, "Tower.EXRlog"))
        Assert.Contains("Deleted Walls for element " & w40.IntegerValue, log)
        Assert.Contains("Moved", log)
        ' The trailing space stops a longer id that begins with the same digits from matching.
        Assert.Contains("Changed Point Load magnitude for element " & load.Id.IntegerValue & " ", log)
    End Sub

    ''' <summary>
    ''' A wall whose thickness changed takes the type chosen for its section in frmWallMapping; the
    ''' dialog, opened again, lists the model's sections only. The other dialogs of frmUpdate open.
    ''' </summary>
    <Fact>
    Public Sub TheWallMappingChoiceIsTheChangedWallsType()
        ' Single requires the project to hold exactly one wall type; frmWallMapping lists it as
        ' Concrete 8".
        Dim concrete8 = OfClass(Of WallType)(doc).Single()
        ' The duplicate gives the mapping a second type to choose.
        concrete8.Duplicate("Shear 12""")
        Dim w30 = CType(doc.GetElement(WallIdAt(30)), Wall)
        ' The wall at x = 30 gets section W12 and a 1 ft thickness, so the update treats it as
        ' changed.
        AutoDeskModel.RevitWalls(WallAt(30)).Section = Named(AutoDeskModel.RevitWalls(WallAt(30)).Section)
        AutoDeskModel.RevitWalls(WallAt(30)).Section.Name = "W12"
        AutoDeskModel.RevitWalls(WallAt(30)).Thickness = 1
        Dim rows As New List(Of String)
        ' Each opening of frmWallMapping appends the names in the grid's first column to rows.
        ' Only on the first opening (at most two rows) does it map W12 to Shear 12", so the second
        ' opening shows whether that choice added rows.
        Dim choose = Function(f As Form)
                         Dim grid = CType(f, frmWallMapping).dgv
                         rows.AddRange(grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)))
                         If rows.Count <= 2 Then grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "W12").Cells(1).Value = "Shear 12"""
                         Return ClickOn(f, "OK")
                     End Function

        ' The steps in order: open the wall mapping twice and the floor mapping once, open and
        ' close About from frmUpdate's menu, press frmUpdate with no named button, then close the
        ' status form.
        Assert.Equal(Result.Succeeded, Run(Press("frmUpdate", "Wall Sections ..."), AnswerWith("frmWallMapping", choose),
                                           Press("frmUpdate", "Wall Sections ..."), AnswerWith("frmWallMapping", choose),
                                           Press("frmUpdate", "Floor Sections ..."), Press("frmFloorMapping"),
                                           AnswerWith("frmUpdate", Function(f)
                                                                       ' BeginInvoke posts the menu click, so this answer
                                                                       ' returns first; the About dialog then opens and the
                                                                       ' next step answers it.
                                                                       f.BeginInvoke(New MethodInvoker(AddressOf CType(f, frmUpdate).AboutToolStripMenuItem.PerformClick))
                                                                       Return True
                                                                   End Function), Press("frmAbout"),
                                           Press("frmUpdate"), Press("FrmStatus")))

        ' Two openings of two rows each, W12 and Concrete 8", with no Shear 12" row even after it
        ' was chosen.
        Assert.Equal({"W12", "Concrete 8""", "W12", "Concrete 8"""}, rows)
        Assert.Equal("Shear 12""", w30.WallType.Name)
    End Sub

    ''' <summary>With "selected objects only", the elements left out of the selection stay as they are.</summary>
    <Fact>
    Public Sub OnlyTheSelectionIsTouched()
        Dim column = MoveTheColumnAndEraseTheWall()
        ' Only the column is selected, so the erased wall lies outside the selection.
        app.ActiveUIDocument.Selection.SetElementIds({column.Id})

        ' frmUpdate is pressed as it opens. The column still moves to x = 22, while the wall at x
        ' = 40 survives.
        Assert.Equal(Result.Succeeded, Run(Press("frmUpdate"), Press("FrmStatus")))

        Assert.Equal(22.0, CType(column.Location, LocationPoint).Point.X, 3)
        Assert.NotNull(doc.GetElement(WallIdAt(40)))
    End Sub

    <Fact>
    Public Sub CancelInFrmUpdateChangesNothing()
        Dim column = MoveTheColumnAndEraseTheWall()

        ' Cancel in frmUpdate makes the import return Cancelled.
        Assert.Equal(Result.Cancelled, Run(Press("frmUpdate", "Cancel")))

        Assert.Equal(20.0, CType(column.Location, LocationPoint).Point.X, 3)
        ' The same ids appear in the same order as before, so nothing was added or removed.
        Assert.Equal(ids, OfClass(Of Element)(doc).Select(Function(e) e.Id.IntegerValue))
    End Sub

    ''' <summary>
    ''' A beam the analysis program meshed into two pieces: the Objects dialog lists it, and with
    ''' "delete and create the meshed ones" the beam is replaced by its pieces.
    ''' </summary>
    <Fact>
    Public Sub AMeshedBeamIsReplacedByItsPieces()
        ' The beam starting beyond y = 5 runs along y = 10 from x = 0 to x = 20.
        Dim beam = Instances(StructuralType.Beam).Single(Function(b) CType(b.Location, LocationCurve).Curve.GetEndPoint(0).Y > 5)
        With AutoDeskModel
            Dim b = LineAt(0, 10, 2)
            .NumberRevitLines += 1
            ReDim Preserve .RevitLines(.NumberRevitLines), .LineObjectNo(.NumberRevitLines)
            ' The model line is duplicated into the new slot and then split at x = 10: the
            ' original keeps 0 to 10, and the new entry takes 10 to 20.
            .RevitLines(.NumberRevitLines) = .RevitLines(b)
            .RevitLines(b).x2 = 10
            .RevitLines(.NumberRevitLines).x1 = 10
            .LineObjectNo(b) = 1
            .LineObjectNo(.NumberRevitLines) = 2
        End With

        Assert.Equal(Result.Succeeded, Run(Press("frmUpdate", "Objects ..."), Press("frmObjectMapping"),
                                           AnswerWith("frmUpdate", Function(f)
                                                                       ' With chkBeamBrace checked, the import deletes the
                                                                       ' beam and creates its meshed pieces.
                                                                       CType(f, frmUpdate).chkBeamBrace.Checked = True
                                                                       Return ClickOn(f, "OK")
                                                                   End Function), Press("FrmStatus")))

        ' The original beam's id no longer resolves.
        Assert.Null(doc.GetElement(beam.Id))
        ' Each piece is formatted as its two endpoints and the results are sorted, so the order in
        ' which the import creates them does not matter.
        Assert.Equal({"(0, 10, 12)-(10, 10, 12)", "(10, 10, 12)-(20, 10, 12)"}, Instances(StructuralType.Beam).Select(Function(x) CType(x.Location, LocationCurve).Curve).
                     Where(Function(c) c.GetEndPoint(0).Y > 5).Select(Function(c) String.Format("({0}, {1}, {2})-({3}, {4}, {5})", c.GetEndPoint(0).X, c.GetEndPoint(0).Y, c.GetEndPoint(0).Z, c.GetEndPoint(1).X, c.GetEndPoint(1).Y, c.GetEndPoint(1).Z)).OrderBy(Function(t) t))
    End Sub
End Class
