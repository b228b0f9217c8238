' Exports the open Revit structural project to an ETABS binary file, here to update an existing
' ETABS model. Execute hands RunCommand a deferred call to ExportToETABS, so the export runs only
' after the shared start has passed the version check and taken the licence. ExportToETABS gathers
' element ids, shows the options dialog and then the status dialog, which share state with it
' through flags such as FormCancelled and DoRevitSelectedItemsOnly. It then passes the
' module-level project collections to AutoDeskModel and writes the model to the chosen file. The
' log and XML must be open before the status dialog runs, and AutoDeskModel.Initialize comes
' before any of its setters.
Imports System
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.Attributes

'_____________________________________________________________________________________________________________________
<Transaction(TransactionMode.Automatic)> _
<Regeneration(RegenerationOption.Manual)> _
<System.Runtime.InteropServices.Guid("C3BC807D-0BEA-4971-B69B-B49796120995")> _
Public Class Class5
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Runs the export: the shared start with the licence check, then ExportToETABS.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal unused As ElementSet) As Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        ' The lambda defers the export, so RunCommand can stop before it on a version, mapping or
        ' licence failure.
        Return RunCommand(commandData, "update ETABS model", _
                          Function() ExportToETABS(commandData, True, "Export to Update Existing ETABS Model", "exported to update ETABS model", "update ETABS model"))
    End Function

    ''' <summary>
    ''' The start that every command shares: version check, family-name mapping and licence. Once
    ''' the licence is held it runs the command's own work; otherwise it returns what the start
    ''' gives. An error in the start is reported under operationName, and ends as Succeeded.
    ''' </summary>
    Friend Shared Function RunCommand(ByVal commandData As ExternalCommandData, ByVal operationName As String, ByVal work As Func(Of Result)) As Result
        Try
            ' Shared flags are reset on every run so that a cancel or shared-file state left from
            ' an earlier command does not carry into this one.
            SharedFileDefined = False
            FormCancelled = False
            SetRevitApplication(commandData.Application)
            If Not CheckMatchingRevitVersion(commandData) Then
                Return Result.Failed
            End If

            If Not InitializeInternationalToEnglishFamilyAndParameterDictionary() Then
                Return Result.Failed
            End If

            InitializeLevel()
            CheckOnLicense()
            ' On a licence error the licence is released and the command still reports Succeeded
            ' rather than Failed.
            If LicenseError() Then
                ReleaseLicense()
                Return Result.Succeeded
            End If
        Catch ex As Exception
            OverAllGlobalError(ex, operationName)
            Return Result.Succeeded
        End Try
        ' Called outside the Try, so errors in the work are not reported here; ExportToETABS has
        ' its own handler.
        Return work()
    End Function

    ''' <summary>
    ''' The export once the licence is held (Class5 updates an existing model, Class1 creates a new
    ''' one): options dialog, status dialog, then the binary save. Every exit after the log opens
    ''' closes the log and XML and releases the licence.
    ''' </summary>
    Friend Shared Function ExportToETABS(ByVal commandData As ExternalCommandData, ByVal updating As Boolean, ByVal title As String, ByVal logText As String, ByVal operationName As String) As Result

        Dim AllElementIds As ICollection(Of ElementId)
        Dim SelectedElementIds As ICollection(Of ElementId)
        Dim DefaultFileName As String
        Dim FileNumber As Integer
        Dim EdbDirectory As String
        Dim RevitTitle As String
        Dim oUnits As Autodesk.Revit.DB.Units
        Dim BaseUnits As Autodesk.Revit.DB.DisplayUnitType
        Dim oFormatOptions As Autodesk.Revit.DB.FormatOptions

        Try
            AutoDeskModel.Initialize()

            EdbDirectory = commandData.Application.ActiveUIDocument.Document.PathName

            ' False asks for every element and True for the current selection; Nothing from either
            ' is treated as a retrieval failure.
            AllElementIds = GetAllElements(False)

            If AllElementIds Is Nothing Then
                MsgBox("Unable to retrieve Revit Structure project elements.", vbOKOnly)
                Return Result.Failed
            End If

            SelectedElementIds = GetAllElements(True)
            If SelectedElementIds Is Nothing Then
                MsgBox("Unable to retrieve Revit Structure project elements.", vbOKOnly)
                Return Result.Failed
            End If
            ' A non-empty selection both enables the checkbox and makes "selected only" the
            ' default; with nothing selected the whole project is exported.
            RevitSelectionAvailable = SelectedElementIds.Count > 0
            DoRevitSelectedItemsOnly = RevitSelectionAvailable

            oForm = New frmOptions

            oForm.Text = title
            oForm.mAllElements = AllElementIds
            oForm.mSelectedElements = SelectedElementIds
            oForm.chkSelection.Checked = DoRevitSelectedItemsOnly
            oForm.chkSelection.Enabled = RevitSelectionAvailable
            oForm.ShowDialog()
            oForm.Dispose()
            ' FormCancelled is set by the dialog; at this point only the licence is held, so only
            ' it is released.
            If FormCancelled Then
                ReleaseLicense()
                Return Result.Cancelled
            End If

            ' The log and XML file names are derived from the project path, so this must come
            ' before OpenLogFile and OpenXMLFile.
            SetLogAndXMLFileNames(EdbDirectory)

            OpenLogFile(EdbDirectory, _
                          logText, False)

            CheckCurrentRevitVersionAndRevitBuild()

            OpenXMLFile()
            InitializeXMLElements()
            XMLAddControlNode()

            sForm = New FrmStatus

            sForm.mDoingImport = False
            sForm.mUpdateEtabsModel = updating
            ' Example: with three elements selected and the box left checked, the status dialog
            ' gets only those three ids.
            sForm.mElements = If(DoRevitSelectedItemsOnly, SelectedElementIds, AllElementIds)
            sForm.Text = title
            sForm.ShowDialog()
            sForm.Dispose()
            If FormCancelled Then
                CloseLogXMLAndLicense()
                Return Result.Cancelled
            End If
            ConvertForceUnitsToKipAndFt()
            DefaultFileName = SetExportEXRDialog(EdbDirectory)
            ' An empty name from the save dialog is treated as a cancel, and nothing is written.
            If DefaultFileName = "" Then
                CloseLogXMLAndLicense()
                Return Result.Cancelled
            End If
            AutoDeskModel.VersionNo = 3
            AutoDeskModel.Version = "2015.0"
            AutoDeskModel.IsRevitModelAvailable = -1
            AutoDeskModel.ModelAvailable = -1
            ' CInt of a Boolean gives -1 for True and 0 for False, matching the -1 flags above;
            ' updating = True stores -1.
            AutoDeskModel.IsUpdatingETABSModel = CInt(updating)
            AutoDeskModel.SelectedObjectOnly = CInt(DoRevitSelectedItemsOnly)

            oUnits = pApplication.ActiveUIDocument.Document.GetUnits
            ' Kips is the fallback when the document returns no units; otherwise the project's
            ' display unit for force is used.
            BaseUnits = Autodesk.Revit.DB.DisplayUnitType.DUT_KIPS
            If Not (oUnits Is Nothing) Then
                oFormatOptions = oUnits.GetFormatOptions(Autodesk.Revit.DB.UnitType.UT_Force)
                BaseUnits = oFormatOptions.DisplayUnits
            End If

            RevitTitle = commandData.Application.ActiveUIDocument.Document.Title

            ' The level setter also receives the force unit and project title along with the level
            ' data.
            AutoDeskModel.SetRevitLevels(NumberRevitProjectLevels, RevitProjectLevels, BaseUnits, RevitTitle)
            AutoDeskModel.SetRevitLines(NumberRevitProjectLines, RevitProjectLines)
            AutoDeskModel.SetRevitWalls(NumberRevitProjectWalls, RevitProjectWalls)
            AutoDeskModel.SetRevitGrids(NumberRevitProjectGrids, RevitProjectGrids)
            AutoDeskModel.SetRevitFloors(NumberRevitProjectFloors, RevitProjectFloors)
            AutoDeskModel.SetRevitFootings(NumberRevitProjectFootings, RevitProjectFootings)
            AutoDeskModel.SetRevitArcs(NumberRevitProjectArcs, RevitProjectArcs)
            AutoDeskModel.SetRevitMaterials(NumberRevitProjectMaterials, RevitProjectMaterials)
            AutoDeskModel.SetRevitLoadCases(NumberRevitProjectLoadCases, RevitProjectLoadCases)
            AutoDeskModel.SetRevitLoadCombos(NumberRevitProjectLoadCombos, RevitProjectLoadCombos)
            AutoDeskModel.SetRevitPointLoads(NumberRevitProjectPointLoads, RevitProjectPointLoads)
            AutoDeskModel.SetRevitLineLoads(NumberRevitProjectLineLoads, RevitProjectLineLoads)
            AutoDeskModel.SetRevitAreaLoads(NumberRevitProjectAreaLoads, RevitProjectAreaLoads)

            FileNumber = FreeFile()
            FileOpen(FileNumber, DefaultFileName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockWrite)
            ' The inner Finally closes the file handle even if the save throws; the outer Catch
            ' then reports the error.
            Try
                SaveAutoDeskModel(FileNumber)
            Finally
                FileClose(FileNumber)
            End Try
            CloseLogXMLAndLicense()
            Return Result.Succeeded
        Catch ex As Exception
            OverAllGlobalError(ex, operationName)
            Return Result.Succeeded
        Finally

        End Try

    End Function

End Class
'_____________________________________________________________________________________________________________________
