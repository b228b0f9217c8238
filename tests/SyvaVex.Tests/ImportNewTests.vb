Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports SyvaVex
Imports SyvaVex.modVer3

''' <summary>
''' The import to a new project (clsZENLELIXNewModel), through the routine its Execute runs once the
''' licence is held.
''' </summary>
<Collection("SyvaVex")>
Public Class ImportNewTests
    ' Internal units (kg, ft, s) per kip and per kip/ft alike.
    Private Const K As Double = 1000 * 4.44822162 * 3.28084
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test gets its own folder, project
    ''' and EXR path.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "import-" & Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' Fields are set up in declaration order; folder must exist before the project is built in it.
    ''' </summary>
    Private ReadOnly data As ExternalCommandData = ImportProject(folder)
    Private ReadOnly doc As Document = data.Application.ActiveUIDocument.Document
    Private ReadOnly exr As String = Path.Combine(folder, "Model.EXR")

    ''' <summary>
    ''' Runs the same steps as the command does after its licence check, while Answering answers the
    ''' dialogs. With no steps given, the default is a single OK press on frmUpdate.
    ''' </summary>
    Private Function Import(ByVal exrName As String, ByRef result As Result, ParamArray steps() As KeyValuePair(Of String, Func(Of Form, Boolean))) As List(Of String)
        ' A ByRef parameter cannot be used inside a lambda, so the result goes through a local and
        ' is copied out after Answering returns.
        Dim r As Result
        Dim texts = Answering(Sub()
                                  SetRevitApplication(data.Application)
                                  CheckMatchingRevitVersion(data)
                                  InitializeInternationalToEnglishFamilyAndParameterDictionary()
                                  SetFormCancelled(False)
                                  r = modImport.ImportFromEXR(data, True)
                              End Sub, exrName, If(steps.Length = 0, {Press("frmUpdate")}, steps))
        result = r
        Return texts
    End Function

    Private Function Instances(ByVal type As StructuralType) As List(Of FamilyInstance)
        Return OfClass(Of FamilyInstance)(doc).Where(Function(f) f.StructuralType = type).ToList()
    End Function

    <Fact>
    Public Sub ImportsTheModelIntoANewProject()
        ' The model has to be filled and written before Import, since Import only opens the file
        ' the dialog is given.
        FillExrModel()
        WriteExr(exr)
        Dim result As Result
        Import(exr, result)

        Assert.Equal(Result.Succeeded, result)
        ' Levels are ordered by elevation and compared with their names and elevations, so a wrong
        ' height fails the test as surely as a wrong name.
        Assert.Equal({"Base 0", "Story1 12"}, OfClass(Of Level)(doc).OrderBy(Function(l) l.Elevation).Select(Function(l) l.Name & " " & l.Elevation))
        Assert.Equal({"A", "B"}, OfClass(Of Grid)(doc).Select(Function(g) g.Name).OrderBy(Function(n) n))
        Dim columns = Instances(StructuralType.Column)
        Dim story1 = OfClass(Of Level)(doc).Single(Function(l) l.Name = "Story1").Id
        ' Both columns go from 0 to 12, and both must end at Story1 rather than merely be placed
        ' below it.
        Assert.All(columns, Sub(c) Assert.Equal(story1, c.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM).AsElementId()))
        Assert.Equal({"(0, 0) W10X49", "(20, 0) C12X18"}, columns.Select(Function(c) String.Format("({0}, {1}) {2}", CType(c.Location, LocationPoint).Point.X, CType(c.Location, LocationPoint).Point.Y, c.Symbol.Name)).OrderBy(Function(s) s))
        Dim concrete = columns.Single(Function(c) c.Symbol.Name = "C12X18").Symbol
        ' h comes from the EXR's 1.5, not from the 1.0 of the 12 x 12 type.
        Assert.Equal(1.5, concrete.LookupParameter("h").AsDouble())
        ' The beam's section name comes padded; it is matched trimmed.
        Dim beam = Instances(StructuralType.Beam).Single()
        Assert.Equal("W12X26", beam.Symbol.Name)
        ' Points are compared through ToString, which compares them as text rather than to a
        ' tolerance.
        Assert.Equal(New XYZ(20, 0, 12).ToString(), CType(beam.Location, LocationCurve).Curve.GetEndPoint(1).ToString())
        ' The brace's section is in the library's catalog only.
        Dim brace = Instances(StructuralType.Brace).Single()
        Assert.Equal("W-Wide Flange:W14X30", brace.Symbol.Family.Name & ":" & brace.Symbol.Name)
        Assert.Equal({"WALL6", "WALL6"}, OfClass(Of Wall)(doc).Select(Function(w) w.WallType.Name))
        Dim floor = OfClass(Of Floor)(doc).Single()
        ' Two openings are expected, one from W1's opening and one from F1's, and at least one of
        ' them must have a four-curve boundary.
        Assert.Equal(2, OfClass(Of Opening)(doc).Count)
        Assert.Contains(OfClass(Of Opening)(doc), Function(o) o.BoundaryCurves IsNot Nothing AndAlso o.BoundaryCurves.Size = 4)
        Assert.Contains("A992Fy50", OfClass(Of Material)(doc).Select(Function(m) m.Name))
        Assert.Contains("4000Psi", OfClass(Of Material)(doc).Select(Function(m) m.Name))
        Assert.Equal({"DEAD", "LIVE"}, OfClass(Of LoadCase)(doc).Select(Function(c) c.Name).OrderBy(Function(n) n))
        ' K converts kip to internal units: 1000 × 4.44822162 × 3.28084 ≈ 14593.9, so -10 kip is
        ' about -145939, checked to 3 decimals.
        Assert.Equal(-10 * K, OfClass(Of PointLoad)(doc).Single().Force.Z, 3)
        Assert.Equal(-1 * K, OfClass(Of LineLoad)(doc).Single().Force1.Z, 3)
        Assert.Equal(-0.05 * K, OfClass(Of AreaLoad)(doc).Single().Force1.Z, 3)
        Dim combo = OfClass(Of LoadCombination)(doc).Single()
        Assert.Equal("1.2D+1.6L", combo.Name)
        Assert.Equal({1.2, 1.6}, combo.Factor)
        ' Grids, releases, the columns' top levels and the floor's span are all written: the log warns of nothing.
        Dim log = File.ReadAllText(Path.Combine(folder, "Project1.EXRlog"))
        Assert.Contains("imported to create new Revit Structure project", log)
        Assert.DoesNotContain("Warning", log)
        Assert.Contains("<AddNewFrame>", File.ReadAllText(Path.Combine(folder, "Project1.xml")))
    End Sub

    <Theory>
    <InlineData(0, Nothing)>
    <InlineData(2, "older version")>
    <InlineData(6, "newer version")>
    Public Sub RejectsVersionsItCannotRead(ByVal version As Integer, ByVal said As String)
        FillExrModel()
        AutoDeskModel.VersionNo = version
        WriteExr(exr)
        Dim before = OfClass(Of Element)(doc).Count
        Dim result As Result
        Dim texts = Import(exr, result)

        Assert.Equal(Result.Failed, result)
        If said Is Nothing Then Assert.Empty(texts) Else Assert.Contains(said, Assert.Single(texts))
        Assert.Equal(before, OfClass(Of Element)(doc).Count)
        Assert.False(File.Exists(Path.Combine(folder, "Project1.EXRlog")))
    End Sub

    ''' <summary>A version 4 file keeps a beam's release flags from slot 0: moments released at both ends is pinned.</summary>
    <Fact>
    Public Sub AVersion4BeamWithMomentsReleasedIsPinned()
        FillExrModel()
        AutoDeskModel.VersionNo = 4
        ' Thirteen flags, 0 to 12; in a version 4 file, entries 3 to 5 are set to 3, and the test
        ' expects both ends of the beam to come out with release type 1.
        AutoDeskModel.RevitLines(3).IR = {0, 0, 0, 3, 3, 3, 0, 0, 0, 0, 0, 0, 0}
        WriteExr(exr)
        Dim result As Result
        Import(exr, result)

        Dim model = Instances(StructuralType.Beam).Single().GetAnalyticalModel()
        Assert.Equal({1, 1}, {model.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).AsInteger(), model.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE).AsInteger()})
    End Sub

    ''' <summary>A curved wall or beam is built through its arc's middle point.</summary>
    <Fact>
    Public Sub AnArcOfThreeQuartersHasItsMiddleOnTheArc()
        ' Radius 1 from (1, 0) to (0, -1) about +Z runs counterclockwise through 270°, so its
        ' middle is at 135°: (-√0.5, √0.5).
        Dim arc As New rvtArcs With {.radius = 1, .startPtX = 1, .endPtY = -1, .normalZ = 1}
        Assert.Equal(-Math.Sqrt(0.5), arc.IntermediatePoint.X, 9)
        Assert.Equal(Math.Sqrt(0.5), arc.IntermediatePoint.Y, 9)
    End Sub

    <Fact>
    Public Sub CancelInTheOpenDialogImportsNothing()
        Dim before = OfClass(Of Element)(doc).Count
        Dim result As Result
        ' Nothing as the file name makes Answering close the open dialog.
        Import(Nothing, result)

        Assert.Equal(Result.Cancelled, result)
        Assert.Equal(before, OfClass(Of Element)(doc).Count)
        Assert.False(File.Exists(Path.Combine(folder, "Project1.EXRlog")))
    End Sub

    ''' <summary>A type chosen for a section in frmFrameMapping is the one its frames get.</summary>
    <Fact>
    Public Sub TheFrameMappingChoiceIsCreated()
        FillExrModel()
        WriteExr(exr)
        Dim result As Result
        ' The steps run in order: the frame-sections button on frmUpdate opens frmFrameMapping,
        ' the mapping is edited and confirmed, and then frmUpdate's OK starts the import.
        Import(exr, result,
               Press("frmUpdate", "Frame Sections ..."),
               AnswerWith("frmFrameMapping", Function(f)
                                                 Dim grid = CType(f, frmFrameMapping).beamSectionsDgv
                                                 ' Column 0 holds the EXR section and column 2 the
                                                 ' chosen type; the row is found by W12X26, which is
                                                 ' B1's trimmed name.
                                                 grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "W12X26").Cells(2).Value = "W14X30"
                                                 Return ClickOn(f, "OK")
                                             End Function),
               Press("frmUpdate"))

        Assert.Equal(Result.Succeeded, result)
        Assert.Equal("W14X30", Instances(StructuralType.Beam).Single().Symbol.Name)
    End Sub

    ''' <summary>The XML report keeps a warning's text as the log has it.</summary>
    <Fact>
    Public Sub TheReportKeepsAWarningsText()
        FillExrModel()
        ' The ampersand and angle brackets must come through the XML report unchanged from the
        ' log.
        AutoDeskModel.RevitLines(3).Section.Name = "B&W <1>"
        WriteExr(exr)
        Dim result As Result
        Import(exr, result)

        Dim issue = Xml.Linq.XDocument.Load(Path.Combine(folder, "Project1.xml")).Descendants("Issue").Single()
        Assert.StartsWith("Replacing unavailable 'B&W <1>' with", issue.Value)
    End Sub

    ''' <summary>A mapping line out of form is reported and skipped, and the lines after it are read.</summary>
    <Fact>
    Public Sub AMappingLineOutOfFormIsSkipped()
        ' The mapping file sits beside the SyvaVex assembly; its first line is a header, the
        ' second lacks closing quotes and the third is well formed.
        Dim map = Path.Combine(Path.GetDirectoryName(GetType(Class5).Assembly.Location), "CydeRen Family Name Mapping.txt")
        File.WriteAllLines(map, {"CydeRen Family Name Mapping File Internal version 1.0", "'Poteau = Column", "'Poutre' = 'Beam'"})
        Try
            ' No EXR name is given because no open dialog is expected; only the message box about
            ' the bad line should appear.
            Dim texts = Answering(Sub() InitializeInternationalToEnglishFamilyAndParameterDictionary(), Nothing)
            Assert.Contains("'Poteau = Column", Assert.Single(texts))
            Assert.Equal("Beam", InternationalToEnglishFamilyAndParameterDictionary("Poutre"))
        Finally
            ' The file is removed even when an assertion fails, so later tests do not read this
            ' mapping.
            File.Delete(map)
        End Try
    End Sub
End Class
