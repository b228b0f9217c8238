Imports Autodesk.Revit.UI
Imports SyvaVex

''' <summary>
''' The export commands' routine behind the licence check (Class5 updates, Class1 creates), run on a
''' stand-in project with the dialogs answered; the .EXR is read back with the project's reader.
''' </summary>
Public Class ExportTests
    ' The name typed into the save dialog, not the one it offers.
    Private Shared ReadOnly Property Exr As String
        Get
            Return Path.Combine(Path.GetDirectoryName(ExportModel.Doc.PathName), "Exchange.exr")
        End Get
    End Property

    Private Shared Function Beside(ByVal ext As String) As String
        Return Path.ChangeExtension(ExportModel.Doc.PathName, ext)
    End Function

    <Fact>
    Public Sub Class5ExportsTheWholeModelToUpdate()
        Dim app = ExportModel.NewProject()
        ' A footing placed on a line has no analytical point, so it is left out. A floor whose
        ' second edge is drawn backwards goes out in the order its outline is walked.
        Dim c = ExportModel.Doc.Create, level = OfClass(Of Autodesk.Revit.DB.Level)(ExportModel.Doc).Last()
        c.NewFamilyInstance(Autodesk.Revit.DB.Line.CreateBound(ExportModel.P(40, 0, 0), ExportModel.P(45, 0, 0)), OfClass(Of Autodesk.Revit.DB.FamilySymbol)(ExportModel.Doc).Single(Function(s) s.Name = "72 x 48 x 18"), level, Autodesk.Revit.DB.Structure.StructuralType.Footing)
        Dim edges As New Autodesk.Revit.DB.CurveArray
        For Each e In {({0, 0, 20, 0}), ({20, 10, 20, 0}), ({20, 10, 0, 10}), ({0, 10, 0, 0})}
            edges.Append(Autodesk.Revit.DB.Line.CreateBound(ExportModel.P(e(0), e(1), 36), ExportModel.P(e(2), e(3), 36)))
        Next
        c.NewFloor(edges, OfClass(Of Autodesk.Revit.DB.FloorType)(ExportModel.Doc).Single(), level, True, Autodesk.Revit.DB.XYZ.BasisZ)
        Assert.Equal(Result.Succeeded, ExportModel.RunExport(app, True, False, Exr))
        Assert.True(File.Exists(Beside(".EXRlog")) AndAlso File.Exists(Beside(".xml")))
        Assert.True(modImport.ReadEXRFile(Exr))
        With AutoDeskModel
            Assert.Equal({3, -1, -1, -1, 0}, {.VersionNo, .ModelAvailable, .IsRevitModelAvailable, .IsUpdatingETABSModel, .SelectedObjectOnly})
            Assert.Equal("2015.0", .Version)
            ' Three levels and the header slot (display unit, title, version) after the first.
            Assert.Equal({4, 6, 2, 2, 5, 2, 2, 2, 2, 2, 2, 2}, {.NumberRevitLevels, .NumberRevitLines, .NumberRevitWalls, .NumberRevitGrids, .NumberRevitFloors, .NumberRevitFootings,
                                                              .NumberRevitMaterials, .NumberRevitLoadCases, .NumberRevitLoadCombos, .NumberRevitPointLoads, .NumberRevitLineLoads, .NumberRevitAreaLoads})
            Assert.Equal({"Level 1", "Tower", "Level 2", "Level 3"}, .RevitLevels.Skip(1).Select(Function(l) l.Name))
            Assert.Equal("2015.0", .RevitLevels(2).GUIDS.RevitGUID)
            Assert.Equal(24.0, .RevitLevels(4).Elevation)
            ' A column, a beam (offsets and releases: pinned start, Mz released at the end), a brace; in ft.
            Dim col = .RevitLines(2), beam = .RevitLines(4), brace = .RevitLines(6)
            Assert.Equal({20.0, 0, 0, 20, 0, 12}, {col.x1, col.y1, col.z1, col.x2, col.Y2, col.z2})
            Assert.Equal({"12 x 24", "CONCRETE-RECTANGULAR-COLUMN", "B", "H"}, {col.Section.Name, col.Section.Type, col.Section.Parameters(1).Name, col.Section.Parameters(2).Name})
            Assert.Equal({1.0, 2.0}, {col.Section.Parameters(1).DValue, col.Section.Parameters(2).DValue})
            Assert.Equal(2, col.NumberAutoSections)
            Assert.Equal({0.0, 10, 12, 20, 10, 12}, {beam.x1, beam.y1, beam.z1, beam.x2, beam.Y2, beam.z2})
            Assert.Equal({5.0, 0.25, 0.25, 0.5, 0.5}, beam.AutoSections(0).Parameters.Skip(1).Select(Function(q) If(q.Name = "Cardinal Point", q.LValue, q.DValue)))
            Assert.Equal({0, 0, 0, 0, 0, 1, 3}, beam.IR)
            Assert.Equal({"Concrete 4000", "Steel A992"}, {.RevitMaterials(col.Section.MatNo).MaterialName, .RevitMaterials(brace.Section.MatNo).MaterialName})
            Assert.Equal({1, 2}, {.RevitMaterials(1).MaterialType, .RevitMaterials(2).MaterialType})
            Assert.Equal({"Concrete 8""", "Slab 6"""}, {.RevitWalls(1).Section.Name, .RevitFloors(2).Section.Name})
            Assert.Equal(0.5, .RevitFloors(2).Thickness)
            Assert.Equal({0.0, 30, 30, 30, 30}, .RevitWalls(1).X)
            Assert.Equal({0.0, 2, 4, 4, 2, 0}, .RevitFloors(3).X)
            Assert.Equal({0.0, 0, 0, 0, 10, 10, 10, 10, 0}, .RevitFloors.Single(Function(f) f.z IsNot Nothing AndAlso f.z(1) = 36).Areas(1).Pty)
            Assert.Equal({"1.2D+1.6L", "Dead", "Live"}, {.RevitLoadCombos(1).Name, .RevitLoadCombos(1).LoadCases(1), .RevitLoadCombos(1).LoadCases(2)})
            Assert.Equal(CInt(Autodesk.Revit.DB.BuiltInCategory.OST_Floors), .RevitLoadCases(2).Category)
            ' Forces leave in kip and ft: kip, kip-ft, kip/ft and kip/ft².
            Assert.Equal({-10.0, 5.0, -2.0, -3.0, -0.05}, {.RevitPointLoads(2).Fz, .RevitPointLoads(2).mx, .RevitLineLoads(1).Fzi, .RevitLineLoads(1).Fzj, .RevitAreaLoads(1).LoadZ}.Select(Function(v) Math.Round(v, 9)))
            Assert.Equal({"Live", "P1"}, {.RevitPointLoads(2).LoadCaseName, .RevitPointLoads(2).GUIDS.ETABSGUID})
        End With
    End Sub

    ''' <summary>
    ''' A selection of two columns, a point load and a line load. Creating a new model (Class1) also
    ''' carries every level and the load cases the loads need; updating (Class5) keeps the selection.
    ''' </summary>
    <Theory>
    <InlineData(False, 4, 2, 0)>
    <InlineData(True, 0, 0, -1)>
    Public Sub ASelectionCarriesLevelsAndLoadCasesOnlyForANewModel(ByVal updating As Boolean, ByVal levels As Integer, ByVal cases As Integer, ByVal updateFlag As Integer)
        Dim app = ExportModel.NewProject()
        Assert.Equal(Result.Succeeded, ExportModel.RunExport(app, updating, True, Exr))
        Assert.True(modImport.ReadEXRFile(Exr))
        With AutoDeskModel
            Assert.Equal({updateFlag, -1}, {.IsUpdatingETABSModel, .SelectedObjectOnly})
            Assert.Equal({levels, 2, 0, 0, cases, 0, 1, 1, 0}, {.NumberRevitLevels, .NumberRevitLines, .NumberRevitWalls, .NumberRevitFloors, .NumberRevitLoadCases, .NumberRevitLoadCombos,
                                                             .NumberRevitPointLoads, .NumberRevitLineLoads, .NumberRevitAreaLoads})
            Assert.Equal(-10.0, Math.Round(.RevitPointLoads(1).Fz, 9))
        End With
    End Sub

    ''' <summary>Cancel in a dialog ends the routine as Cancelled, with no exchange file; the log is closed.</summary>
    <Theory>
    <InlineData("options")>
    <InlineData("status")>
    <InlineData("save")>
    Public Sub CancelInADialogEndsCancelled(ByVal dialog As String)
        Dim app = ExportModel.NewProject()
        Assert.Equal(Result.Cancelled, ExportModel.RunExport(app, True, False, Exr, dialog))
        Assert.False(File.Exists(Exr))
        Assert.Equal(dialog <> "options", File.Exists(Beside(".EXRlog")))
        If dialog <> "options" Then File.Delete(Beside(".EXRlog"))
    End Sub
End Class
