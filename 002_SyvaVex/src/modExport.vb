' Gathers structural model data from the active Revit document into module-level arrays and
' counters, choosing what to take by the public export flags, and reports progress in the form's
' activity list. FillDataFromRevitApplication resets the counters, sizes the collections, and
' registers the XML main element names. It then walks the given element ids and hands each element
' to an ImportOne routine chosen by its Revit class. When only selected items are exported and it
' is not updating, a final pass adds all levels, and all load cases when loads are present, if the
' selection gave none of them. The flags must be set before the call.
Option Strict Off
Option Explicit On

Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Structure
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Module modExport

    ' filters and options
    Public ExportWalls As Boolean
    Public ExportGrids As Boolean
    Public ExportFrames As Boolean
    Public ExportFloors As Boolean
    Public ExportFootings As Boolean

    ''' <summary>
    ''' Any of these four flags also turns on import of LoadCase elements, through doLoads in the
    ''' fill routine.
    ''' </summary>
    Public ExportLoadCombos As Boolean
    Public ExportPointLoads As Boolean
    Public ExportLineLoads As Boolean
    Public ExportAreaLoads As Boolean

    ''' <summary>
    ''' Every fill resets these counters to zero. Afterwards the fill reads the level, load case and
    ''' load counters to decide whether to add all levels or load cases from the document.
    ''' </summary>
    Public NumberRevitProjectLevels As Integer
    Public NumberRevitProjectLines As Integer
    Public NumberRevitProjectWalls As Integer
    Public NumberRevitProjectGrids As Integer
    Public NumberRevitProjectFloors As Integer
    Public NumberRevitProjectFootings As Integer
    Public NumberRevitProjectArcs As Integer
    Public NumberRevitProjectLoadCombos As Integer
    Public NumberRevitProjectPointLoads As Integer
    Public NumberRevitProjectLineLoads As Integer
    Public NumberRevitProjectAreaLoads As Integer
    Public NumberRevitProjectMaterials As Integer

    Public RevitProjectLines() As rvtLines
    Public RevitProjectWalls() As rvtWalls
    Public RevitProjectGrids() As rvtGrids
    Public RevitProjectFloors() As rvtFloors
    ''' <summary>
    ''' Footings are held in the same rvtFloors structure that floors use.
    ''' </summary>
    Public RevitProjectFootings() As rvtFloors
    Public RevitProjectArcs() As rvtArcs
    Public RevitProjectLoadCases() As rvtLoadCases
    Public RevitProjectLoadCombos() As rvtLoadCombos
    Public RevitProjectPointLoads() As rvtPointLoads
    Public RevitProjectLineLoads() As rvtLineLoads
    Public RevitProjectAreaLoads() As rvtAreaLoads
    Public RevitProjectMaterials() As rvtMaterials

    ''' <summary>
    ''' These limits appear as the denominators in the progress summary lines. They are read after
    ''' InitializeForMaxNumberOfEntities has run.
    ''' </summary>
    Public MaxRevitLines As Integer
    Public MaxRevitWalls As Integer
    Public MaxRevitGrids As Integer
    Public MaxRevitFloors As Integer
    Public MaxRevitFootings As Integer
    Public MaxRevitArcs As Integer

    Public MaxRevitLoadCases As Integer
    Public MaxRevitLoadCombos As Integer
    Public MaxRevitPointLoads As Integer
    Public MaxRevitLineLoads As Integer
    Public MaxRevitAreaLoads As Integer

    Public MaxRevitMaterials As Integer

    ''' <summary>
    ''' Walks elements and imports each one the flags allow. updating = True skips the final pass
    ''' that adds levels and load cases. An exception inside the loop is shown in a message box and
    ''' ends the loop, but the final pass still runs.
    ''' </summary>
    Public Sub FillDataFromRevitApplication(ByVal elements As ICollection(Of ElementId), ByVal updating As Boolean)
        Dim oB() As String, oA() As String
        Dim idoc As Document
        Dim doLoads As Boolean
        Dim J As Integer

        InitializeForMaxNumberOfEntities()

        J = 0
        ReDim oB(0), oA(0)

        NumberRevitProjectArcs = 0
        NumberRevitProjectLevels = 0
        NumberRevitProjectLines = 0
        NumberRevitProjectWalls = 0
        NumberRevitProjectGrids = 0
        NumberRevitProjectFloors = 0
        NumberRevitProjectFootings = 0
        NumberRevitProjectMaterials = 0
        NumberRevitProjectLoadCases = 0
        NumberRevitProjectPointLoads = 0
        NumberRevitProjectLineLoads = 0
        NumberRevitProjectAreaLoads = 0
        NumberRevitProjectLoadCombos = 0

        ' The list is cleared and the two header lines are written twice, with a Refresh in
        ' between to force a repaint. The second line, the title, is later overwritten by the
        ' running "Processing" text through Items(1).
        sForm.lstActivity.Items.Clear()
        sForm.lstActivity.Items.Add("File name = " & pApplication.ActiveUIDocument.Document.PathName)
        sForm.lstActivity.Items.Add("Title = " & pApplication.ActiveUIDocument.Document.Title)
        sForm.lstActivity.Refresh()
        sForm.lstActivity.Items.Clear()
        sForm.lstActivity.Items.Add("File name = " & pApplication.ActiveUIDocument.Document.PathName)
        sForm.lstActivity.Items.Add("Title = " & pApplication.ActiveUIDocument.Document.Title)

        ' The counters were just reset, so each summary line shows zero against its limit at this
        ' point, for example "(0/limit)".
        With sForm.lstActivity.Items
            .Add("  Total Levels Processed...(" & Trim(Str(NumberRevitProjectLevels)) & "/" & Trim(Str(MaxRevitLevels)) & ")")
            .Add("  Total Grids Processed...(" & Trim(Str(NumberRevitProjectGrids)) & "/" & Trim(Str(MaxRevitGrids)) & ")")
            .Add("  Total Frames Processed...(" & Trim(Str(NumberRevitProjectLines)) & "/" & Trim(Str(MaxRevitLines)) & ")")
            .Add("  Total Walls Processed...(" & Trim(Str(NumberRevitProjectWalls)) & "/" & Trim(Str(MaxRevitWalls)) & ")")
            .Add("  Total Floors Processed...(" & Trim(Str(NumberRevitProjectFloors)) & "/" & Trim(Str(MaxRevitFloors)) & ")")
            .Add("  Total Footings Processed...(" & Trim(Str(NumberRevitProjectFootings)) & "/" & Trim(Str(MaxRevitFootings)) & ")")
            .Add("  Total Load Cases Processed...(" & Trim(Str(NumberRevitProjectLoadCases)) & "/" & Trim(Str(MaxRevitLoadCases)) & ")")
            .Add("  Total Point Loads Processed...(" & Trim(Str(NumberRevitProjectPointLoads)) & "/" & Trim(Str(MaxRevitPointLoads)) & ")")
            .Add("  Total Line Loads Processed...(" & Trim(Str(NumberRevitProjectLineLoads)) & "/" & Trim(Str(MaxRevitLineLoads)) & ")")
            .Add("  Total Area Loads Processed...(" & Trim(Str(NumberRevitProjectAreaLoads)) & "/" & Trim(Str(MaxRevitAreaLoads)) & ")")
            .Add("  Total Load Combos Processed...(" & Trim(Str(NumberRevitProjectLoadCombos)) & "/" & Trim(Str(MaxRevitLoadCombos)) & ")")
        End With
        sForm.lstActivity.Refresh()

        ' Thirteen main element names with ids "1" to "13" are registered before any element is
        ' imported. InPlaceFamily and Opening are registered even though no flag controls them
        ' here.
        XMLMainElementAdd("Level", "1", 0, Nothing, Nothing)
        XMLMainElementAdd("Wall", "2", 0, Nothing, Nothing)
        XMLMainElementAdd("Grid", "3", 0, Nothing, Nothing)
        XMLMainElementAdd("Floor", "4", 0, Nothing, Nothing)
        XMLMainElementAdd("Frame", "5", 0, Nothing, Nothing)
        XMLMainElementAdd("Footing", "6", 0, Nothing, Nothing)
        XMLMainElementAdd("InPlaceFamily", "7", 0, Nothing, Nothing)
        XMLMainElementAdd("Opening", "8", 0, Nothing, Nothing)
        XMLMainElementAdd("LoadCase", "9", 0, Nothing, Nothing)
        XMLMainElementAdd("LoadCombo", "10", 0, Nothing, Nothing)
        XMLMainElementAdd("PointLoad", "11", 0, Nothing, Nothing)
        XMLMainElementAdd("LineLoad", "12", 0, Nothing, Nothing)
        XMLMainElementAdd("AreaLoad", "13", 0, Nothing, Nothing)

        idoc = pApplication.ActiveUIDocument.Document
        ' Load cases are needed by point, line and area loads and by combos, so any one of those
        ' flags is enough to import them.
        doLoads = (ExportPointLoads Or (ExportLineLoads Or (ExportAreaLoads Or ExportLoadCombos)))

        Try
            Dim processedCnt = 0
            Dim totElems = elements.Count
            For Each elid In elements
                ' Cancellation is checked before each element. Exiting keeps the data gathered so
                ' far, still adds the "Done" line, and still runs the final pass.
                If GetFormCancelled() Then Exit For

                Dim oel = idoc.GetElement(elid)
                processedCnt += 1
                ' Progress is written on the first element, on every 25th, and on the last. For
                ' example, with 60 elements it is written at 1, 25, 50 and 60.
                If processedCnt = 1 Or processedCnt Mod 25 = 0 Or processedCnt = totElems Then
                    sForm.lstActivity.Items(1) = "Processing...(" & Trim(Str(processedCnt)) & "/" & Trim(Str(totElems)) & ")"
                    sForm.lstActivity.Refresh()
                End If

                ' If GetElement returned Nothing, reading Id throws here, and the Catch ends the
                ' whole loop.
                Dim oid = oel.Id.IntegerValue
                Dim cat = oel.Category
                ' An element with no category gets -1 before the cast to BuiltInCategory.
                Dim tid = CType(If(cat Is Nothing, -1, cat.Id.IntegerValue), BuiltInCategory)

                ' Levels are imported without checking any export flag.
                If TypeOf oel Is Level Then
                    Dim orel = TryCast(oel, Level)
                    ImportOneLevel(orel)
                ElseIf TypeOf oel Is Wall Then
                    If ExportWalls Then
                        Dim orel = TryCast(oel, Wall)
                        ImportOneWall(orel)
                    End If
                ElseIf TypeOf oel Is Grid Then
                    If ExportGrids Then
                        Dim orel = TryCast(oel, Grid)
                        ImportOneGrid(orel)
                    End If
                ElseIf TypeOf oel Is Floor Then
                    If ExportFloors Then
                        Dim orel = TryCast(oel, Floor)
                        ImportOneFloor(orel)
                    End If
                ElseIf TypeOf oel Is FamilyInstance Then
                    ' Only family instances go on to the structural-type test. Column, beam and
                    ' brace instances count as frames, footing instances go to footings, and all
                    ' other structural types are skipped.
                    Dim orel = TryCast(oel, FamilyInstance)
                    If Nothing Is orel Then
                        Continue For
                    End If

                    Dim rstruct = orel.StructuralType
                    If rstruct = StructuralType.Column Or rstruct = StructuralType.Beam Or rstruct = StructuralType.Brace Then
                        If ExportFrames Then
                            ImportOneFrameModel(orel)
                        End If
                    ElseIf rstruct = StructuralType.Footing Then
                        If ExportFootings Then
                            ImportOneFootingModel(orel)
                        End If
                    End If
                ElseIf TypeOf oel Is Opening Then
                    ' Openings belong to both walls and floors, so either flag is enough to import
                    ' them.
                    If ExportFloors Or ExportWalls Then
                        Dim orel = TryCast(oel, Opening)
                        ImportOneOpening(orel)
                    End If

                ElseIf TypeOf oel Is LoadCase Then
                    If doLoads Then
                        Dim orel = TryCast(oel, LoadCase)
                        ImportOneLoadCase(orel)
                    End If

                ElseIf TypeOf oel Is LoadCombination Then
                    If ExportLoadCombos Then
                        Dim orel = TryCast(oel, LoadCombination)
                        ImportOneLoadCombo(orel)
                    End If

                ElseIf TypeOf oel Is AreaLoad Then
                    If ExportAreaLoads Then
                        Dim orel = TryCast(oel, AreaLoad)
                        ImportOneAreaLoad(orel)
                    End If

                ElseIf TypeOf oel Is LineLoad Then
                    If ExportLineLoads Then
                        Dim orel = TryCast(oel, LineLoad)
                        ImportOneLineLoad(orel)
                    End If
                ElseIf TypeOf oel Is PointLoad Then
                    If ExportPointLoads Then
                        Dim orel = TryCast(oel, PointLoad)
                        ImportOnePointLoad(orel)
                    End If
                End If
                ' Every 25 elements the form gets to handle pending messages, such as a click that
                ' sets the cancelled state, which keeps the list responsive.
                If processedCnt Mod 25 = 0 Then System.Windows.Forms.Application.DoEvents()
            Next elid

            ' This line is skipped when an exception ends the loop, because the Catch jumps past
            ' it.
            sForm.lstActivity.Items.Add("Done...Press 'OK' to continue.")
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try

        ' This pass runs only for a selection-only export that is not an update. It fills in
        ' whole-document levels and load cases that the selection may not have contained.
        If DoRevitSelectedItemsOnly And Not updating Then
            ' A zero level count after the loop means the selection had no levels, so every level
            ' in the document is imported.
            If NumberRevitProjectLevels = 0 Then
                Dim elids = RevitDBUtils.GetElementsOfClass(GetType(Level), False)
                For Each elid In elids
                    Dim oel = idoc.GetElement(elid)

                    Dim orel = TryCast(oel, Level)
                    If Nothing Is orel Then
                        Continue For
                    End If

                    ImportOneLevel(orel)
                Next elid
            End If

            ' Point loads, line loads, area loads and combos all count as loads. For example, a
            ' selection with two point loads and no load case leads to every load case in the
            ' document being imported.
            Dim hasloads = (NumberRevitProjectPointLoads > 0 Or (NumberRevitProjectLineLoads > 0 Or NumberRevitProjectAreaLoads > 0 Or NumberRevitProjectLoadCombos > 0))
            If hasloads And NumberRevitProjectLoadCases = 0 Then
                Dim elids = RevitDBUtils.GetElementsOfClass(GetType(LoadCase), False)
                For Each elid In elids
                    Dim oel = idoc.GetElement(elid)

                    Dim orel = TryCast(oel, LoadCase)
                    If Nothing Is orel Then
                        Continue For
                    End If

                    ImportOneLoadCase(orel)
                Next elid
            End If
        End If
    End Sub

End Module
