''' <summary>
''' The export options dialog: what to export, and the selection only or the whole project. OK sets
''' the export filters and the array sizes that FillDataFromRevitApplication reads.
''' </summary>
Partial Friend Class frmOptions
    Friend mAllElements As ICollection(Of Autodesk.Revit.DB.ElementId)
    Friend mSelectedElements As ICollection(Of Autodesk.Revit.DB.ElementId)

    Private NoLevels As Integer, NoGrids As Integer, NoWalls As Integer, NoFloors As Integer, NoOpenings As Integer
    Private NoLines As Integer, NoColumns As Integer, NoBeams As Integer, NoBraces As Integer, NoFootings As Integer
    Private NoLoadCases As Integer, NoLoadCombos As Integer, NoPointLoads As Integer, NoLineLoads As Integer
    Private NoAreaLoads As Integer, NoMaterials As Integer

    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)
        CountChosenEntities()
    End Sub

    Private Sub chkSelection_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSelection.CheckedChanged
        If Me.Visible Then CountChosenEntities()
    End Sub

    ''' <summary>
    ''' Counts the elements to export (the selection or all) and shows each count on its box, as
    ''' frmUpdate does: "Walls", "Wall (1)", "Walls (5)".
    ''' </summary>
    Private Sub CountChosenEntities()
        FindNumberOfEntities(If(chkSelection.Checked, mSelectedElements, mAllElements), NoLevels, NoGrids, NoWalls, _
                             NoFloors, NoOpenings, NoLines, NoColumns, NoBeams, NoBraces, NoFootings, NoLoadCases, _
                             NoLoadCombos, NoPointLoads, NoLineLoads, NoAreaLoads, NoMaterials)
        frmUpdate.SetLegend(chkGrids, NoGrids, "Grid Line")
        frmUpdate.SetLegend(ChkFrames, NoColumns + NoBeams + NoBraces, "Frame")
        frmUpdate.SetLegend(ChkWalls, NoWalls, "Wall")
        frmUpdate.SetLegend(ChkFloorSlabs, NoFloors, "Floor Slab")
        frmUpdate.SetLegend(chkFootings, NoFootings, "Footing")
        frmUpdate.SetLegend(ChkPointLoads, NoPointLoads, "Point Load")
        frmUpdate.SetLegend(chkLineLoads, NoLineLoads, "Line Load")
        frmUpdate.SetLegend(chkAreaLoads, NoAreaLoads, "Area Load")
        frmUpdate.SetLegend(chkLoadCombos, NoLoadCombos, "Load Combo")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ExportGrids = chkGrids.Checked
        ExportFrames = ChkFrames.Checked
        ExportWalls = ChkWalls.Checked
        ExportFloors = ChkFloorSlabs.Checked
        ExportFootings = chkFootings.Checked
        ExportPointLoads = ChkPointLoads.Checked
        ExportLineLoads = chkLineLoads.Checked
        ExportAreaLoads = chkAreaLoads.Checked
        ExportLoadCombos = chkLoadCombos.Checked
        DoRevitSelectedItemsOnly = chkSelection.Checked

        ' A selection export may add every project level and load case, so those two are sized
        ' from the whole project.
        FindNumberOfEntities(mAllElements, NoLevels, NoGrids, NoWalls, NoFloors, NoOpenings, NoLines, NoColumns, NoBeams, _
                             NoBraces, NoFootings, NoLoadCases, NoLoadCombos, NoPointLoads, NoLineLoads, NoAreaLoads, NoMaterials)
        MaxRevitLevels = NoLevels
        MaxRevitLoadCases = NoLoadCases
        CountChosenEntities()
        MaxRevitGrids = NoGrids
        MaxRevitLines = NoLines
        MaxRevitWalls = NoWalls
        ' ImportOneOpening writes openings into the floor array.
        MaxRevitFloors = NoFloors + NoOpenings
        MaxRevitFootings = NoFootings
        MaxRevitPointLoads = NoPointLoads
        MaxRevitLineLoads = NoLineLoads
        MaxRevitAreaLoads = NoAreaLoads
        MaxRevitLoadCombos = NoLoadCombos
        MaxRevitMaterials = NoMaterials
        DoFormOK(Me)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        FormCancelled = True
        Close()
    End Sub
End Class
