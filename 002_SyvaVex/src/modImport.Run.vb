Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Partial Module modImport

    ''' <summary>
    ''' The import once the licence is held, shared by the two import commands: reads the .EXR that
    ''' the user picks, gets its sections mapped in frmUpdate, then either builds the model into the
    ''' project (addingNewModel) or updates the project's elements from it through FrmStatus. Every
    ''' exit after the file is read closes the log and XML and releases the licence.
    ''' </summary>
    Friend Function ImportFromEXR(ByVal commandData As ExternalCommandData, ByVal addingNewModel As Boolean) As Result
        Dim FileName As String
        Dim EdbDirectory As String
        Dim operationName As String = If(addingNewModel, "create new Revit Structure project", "update Revit Structure project")

        Try
            EdbDirectory = commandData.Application.ActiveUIDocument.Document.PathName
            FileName = ImportEXRDialog(EdbDirectory)
            ' An empty name means the open dialog was dismissed, so nothing is read.
            If FileName = "" Then
                ReleaseLicense()
                Return Result.Cancelled
            End If
            ' A rejected version has had its message shown already.
            If Not ReadEXRFile(FileName) Then
                ReleaseLicense()
                Return Result.Failed
            End If

            ' Scales the loads in place, so it runs once per file read.
            AdjustLoadsBeforeCreationInRevit(AutoDeskModel.NumberRevitPointLoads, AutoDeskModel.RevitPointLoads, _
                                             AutoDeskModel.NumberRevitLineLoads, AutoDeskModel.RevitLineLoads, _
                                             AutoDeskModel.NumberRevitAreaLoads, AutoDeskModel.RevitAreaLoads)

            SetLogAndXMLFileNames(EdbDirectory)
            ' The log is opened after the file is read, so that it can name the originating program.
            OpenLogFile(FileName, "imported to " & operationName, True)
            CheckCurrentRevitVersionAndRevitBuild()
            OpenXMLFile()
            InitializeXMLElements()
            XMLAddControlNode()

            SetRequiredParametricFamilyNames(AutoDeskModel.NumberRevitLines, AutoDeskModel.RevitLines)
            If Not ImportInitialize() Then
                CloseLogXMLAndLicense()
                Return Result.Failed
            End If
            ImportGetZENLELIXSections(AutoDeskModel.NumberRevitLines, AutoDeskModel.RevitLines)
            ImportGetZENLELIXFloorSections(AutoDeskModel.NumberRevitFloors, AutoDeskModel.RevitFloors, Not addingNewModel)
            ImportGetZENLELIXWallSections(AutoDeskModel.NumberRevitWalls, AutoDeskModel.RevitWalls, Not addingNewModel)
            For i As Integer = 1 To AutoDeskModel.NumberRevitFloors
                If AutoDeskModel.RevitFloors(i).isDeck Then
                    ImportGetZENLELIXFloorCompositeDecks()
                    Exit For
                End If
            Next

            Dim AllElementIds As ICollection(Of ElementId) = GetAllElements(False)
            Dim SelectedElementIds As ICollection(Of ElementId) = GetAllElements(True)
            ' As in the export, "selected objects only" defaults on only when something is selected.
            RevitSelectionAvailable = SelectedElementIds.Count > 0
            DoRevitSelectedItemsOnly = RevitSelectionAvailable

            Dim uForm As New frmUpdate
            uForm.mAddingEtabsModelAsNewRevitModel = addingNewModel
            uForm.mAllElements = AllElementIds
            uForm.mSelectedElements = SelectedElementIds
            uForm.chkSelection.Checked = DoRevitSelectedItemsOnly
            uForm.chkSelection.Enabled = RevitSelectionAvailable
            uForm.mSelectedColumnTypes = New SortedDictionary(Of String, PairStrings)(SelectedColumnTypes)
            uForm.mSelectedBeamTypes = New SortedDictionary(Of String, PairStrings)(SelectedBeamTypes)
            uForm.mSelectedBraceTypes = New SortedDictionary(Of String, PairStrings)(SelectedBraceTypes)
            uForm.ShowDialog()
            ' The creation reads the frame-mapping choices from Selected*Types only.
            If Not FormCancelled Then
                CopySectionChoices(uForm.mSelectedColumnTypes, SelectedColumnTypes)
                CopySectionChoices(uForm.mSelectedBeamTypes, SelectedBeamTypes)
                CopySectionChoices(uForm.mSelectedBraceTypes, SelectedBraceTypes)
            End If
            uForm.Dispose()
            If FormCancelled Then
                CloseLogXMLAndLicense()
                Return Result.Cancelled
            End If

            If addingNewModel Then
                ' The update's status form is not shown here; a stale one must not be written to.
                sForm = Nothing
                StatusForm = New ETABsExportNewModelForm
                StatusForm.Show()
                ImportAddZENLELIXMaterial(AutoDeskModel.NumberRevitMaterials, AutoDeskModel.RevitMaterials, True)
                ' Levels go before the frames: they fill SAP2000levelCutoffs.
                ImportAddZENLELIXLevel(AutoDeskModel.NumberRevitLevels, AutoDeskModel.RevitLevels)
                If ImportGrids Then ImportAddZENLELIXGrid(AutoDeskModel.NumberRevitGrids, AutoDeskModel.RevitGrids)
                If ImportFrames Then
                    ImportAddZENLELIXSections()
                    AdjustNewBraceReleases(ImportAddZENLELIXLines())
                End If
                If ImportWalls Then ImportAddZENLELIXWall(AutoDeskModel.NumberRevitWalls, AutoDeskModel.RevitWalls, AutoDeskModel.RevitArcs)
                If ImportFloors Then ImportAddZENLELIXFloor(AutoDeskModel.NumberRevitFloors, AutoDeskModel.RevitFloors, AutoDeskModel.RevitArcs)
                If ImportPointLoads Or ImportLineLoads Or ImportAreaLoads Or ImportLoadCombos Then
                    ImportAddZENLELIXLoadCase(AutoDeskModel.NumberRevitLoadCases, AutoDeskModel.RevitLoadCases)
                End If
                If ImportPointLoads Then ImportAddZENLELIXPointLoads(AutoDeskModel.NumberRevitPointLoads, AutoDeskModel.RevitPointLoads)
                If ImportLineLoads Then ImportAddZENLELIXLineLoads(AutoDeskModel.NumberRevitLineLoads, AutoDeskModel.RevitLineLoads)
                If ImportAreaLoads Then ImportAddZENLELIXAreaLoads(AutoDeskModel.NumberRevitAreaLoads, AutoDeskModel.RevitAreaLoads, AutoDeskModel.RevitArcs)
                If ImportLoadCombos Then ImportAddZENLELIXLoadCombo(AutoDeskModel.NumberRevitLoadCombos, AutoDeskModel.RevitLoadCombos)
                StatusForm.Close()
                StatusForm = Nothing
            Else
                ' The only place the project's column and framing types are gathered for an update.
                ImportAddZENLELIXSections()
                sForm = New FrmStatus
                sForm.mDoingImport = True
                sForm.ShowDialog()
                sForm.Dispose()
                If FormCancelled Then
                    CloseLogXMLAndLicense()
                    Return Result.Cancelled
                End If
            End If
            CloseLogXMLAndLicense()
            Return Result.Succeeded
        Catch ex As Exception
            ' Any error is reported, and the command still returns Succeeded, as in the export.
            If StatusForm IsNot Nothing Then StatusForm.Close()
            StatusForm = Nothing
            OverAllGlobalError(ex, operationName)
            Return Result.Succeeded
        End Try
    End Function

    ''' <summary>
    ''' Reads an .EXR into AutoDeskModel. False for a version that OpenAutoDeskModel rejects.
    ''' </summary>
    Friend Function ReadEXRFile(ByVal FileName As String) As Boolean
        Dim FileNumber As Integer = FreeFile()
        FileOpen(FileNumber, FileName, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        Try
            Return OpenAutoDeskModel(FileNumber)
        Finally
            FileClose(FileNumber)
        End Try
    End Function

    Private Sub CopySectionChoices(ByVal chosen As SortedDictionary(Of String, PairStrings), ByVal into As SortedDictionary(Of String, PairStrings))
        into.Clear()
        For Each kvp As KeyValuePair(Of String, PairStrings) In chosen
            into(kvp.Key) = kvp.Value
        Next
    End Sub

End Module
