' Sets up and collects the choices of a dialog that brings an ETABS or SAP2000 model into a Revit
' Structure project, either as a new model or as an update of an existing one. On load it counts
' elements on both sides, labels and ticks the category boxes from those counts, and sets the
' Import flags to defaults; the OK handler later overwrites those flags from the boxes and radio
' buttons. mAddingEtabsModelAsNewRevitModel steers most of the enabling logic. The column,
' beam/brace, floor and wall replacement boxes decide whether the object mapping button is
' enabled. Frame section choices are copied into the frame mapping dialog and copied back only
' when it returns OK.
Partial Friend Class frmUpdate
#Region " Public Collections "
    ''' <summary>
    ''' Element ids passed to FindNumberOfEntities on load to count the Revit elements of each kind.
    ''' </summary>
    Friend mAllElements As ICollection(Of Autodesk.Revit.DB.ElementId)
    Friend mSelectedElements As ICollection(Of Autodesk.Revit.DB.ElementId)

#End Region
#Region " Class Level Variables "
    ''' <summary>
    ''' Read during Load, so it must be set before the form is shown; True means the model is being
    ''' added as a new Revit model rather than updating one.
    ''' </summary>
    Friend mAddingEtabsModelAsNewRevitModel As Boolean
    ''' <summary>
    ''' Keyed by section name; each value's fName and tName are checked against the available Revit
    ''' types by CountUnidentifedSections.
    ''' </summary>
    Friend mSelectedColumnTypes As SortedDictionary(Of String, PairStrings)
    Friend mSelectedBeamTypes As SortedDictionary(Of String, PairStrings)
    Friend mSelectedBraceTypes As SortedDictionary(Of String, PairStrings)
#End Region
#Region " UI Event Handlers "
    Private Sub frmUpdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            CenterForm(Me)

            Dim NSCol As Integer, NSOpening As Integer, NLWall As Integer, NLFloor As Integer
            Dim NLGrid As Integer, NSCurves As Integer, NLCol As Integer, NLBeam As Integer, NLBrace As Integer
            Dim NSFloor As Integer, NSWall As Integer, NLPointLoad As Integer, NLLineLoad As Integer
            Dim NLAreaLoad As Integer, NLLoadCombos As Integer, NSBeam As Integer
            Dim NoSCols As Integer, NoSBeams As Integer, NoSBrace As Integer
            Dim NoEFloors As Integer, NoEWalls As Integer


            ' Fills the Revit-side counts (the NL and NS locals) by reference; only the column,
            ' beam, brace, floor and wall counts are shown in the labels below.
            FindNumberOfEntities(mAllElements, NSCol, NSOpening, NLWall, NLFloor, _
                                 NLGrid, NSCurves, _
                                 NLCol, NLBeam, NLBrace, NSFloor, NSWall, _
                                 NLPointLoad, NLLineLoad, NLAreaLoad, NLLoadCombos, NSBeam)

            ' Counts come back through the ByRef arguments and are used for the wall, floor and
            ' opening boxes and labels.
            AutoDeskModel.FindNumberFloorsWallsAndOpenings(NoEFloors, NoEWalls, NoEOpenings)

            AutoDeskModel.FindNumberColumnsBeamsAndBraces(NoSCols, NoSBeams, NoSBrace)

            EnableAndCheckCheckBox(chkGrids, AutoDeskModel.NumberRevitGrids, "Grid Line", mAddingEtabsModelAsNewRevitModel)
            ' For a new model the grids box is locked; its ticked state still follows the grid
            ' count set by the previous call.
            If mAddingEtabsModelAsNewRevitModel Then chkGrids.Enabled = False
            EnableAndCheckCheckBox(ChkFrames, AutoDeskModel.NumberRevitLines, "Frame", mAddingEtabsModelAsNewRevitModel)
            EnableAndCheckCheckBox(ChkWalls, NoEWalls, "Wall", mAddingEtabsModelAsNewRevitModel)
            EnableAndCheckCheckBox(ChkFloorSlabs, NoEFloors, "Floor Slab", mAddingEtabsModelAsNewRevitModel)

            ' Passing mAddingEtabsModelAsNewRevitModel as disableIfNone means that for a new
            ' model, an empty category is greyed out and unticked, while in update mode every box
            ' is enabled and ticked.
            EnableAndCheckCheckBox(ChkPointLoads, AutoDeskModel.NumberRevitPointLoads, "Point Load", mAddingEtabsModelAsNewRevitModel)
            EnableAndCheckCheckBox(chkLineLoads, AutoDeskModel.NumberRevitLineLoads, "Line Load", mAddingEtabsModelAsNewRevitModel)
            EnableAndCheckCheckBox(chkAreaLoads, AutoDeskModel.NumberRevitAreaLoads, "Area Load", mAddingEtabsModelAsNewRevitModel)
            EnableAndCheckCheckBox(chkLoadCombos, AutoDeskModel.NumberRevitLoadCombos, "Load Combo", mAddingEtabsModelAsNewRevitModel)
            EnableAndCheckCheckBox(ChkOpenings, NoEOpenings, "Opening", mAddingEtabsModelAsNewRevitModel)
            ' Keeps the load combo box usable even when the previous call disabled it because
            ' there were no combos.
            Me.chkLoadCombos.Enabled = True

            If mAddingEtabsModelAsNewRevitModel Then
                Me.lblColumn1.Text = "Columns present in ETABS/SAP2000 model = " & Trim(Str(NoSCols))
                Me.lblColumn2.Text = "Columns present in Revit Structure Project = " & Trim(Str(NLCol))
                ' Beams and braces share one label, so both sides show a sum: for example, 40
                ' beams and 6 braces read as 46.
                Me.lblBeamBrace1.Text = "Beam/Braces present in ETABS/SAP2000 model = " & Trim(Str(NoSBrace + NoSBeams))
                Me.lblBeamBrace2.Text = "Beam/Braces present in Revit Structure Project = " & Trim(Str(NLBeam + NLBrace))
                Me.lblFloor1.Text = "Floors present in ETABS/SAP2000 model = " & Trim(Str(NoEFloors))
                Me.lblFloor2.Text = "Floors present in Revit Structure Project = " & Trim(Str(NLFloor))
                Me.lblWall1.Text = "Walls present in ETABS/SAP2000 model = " & Trim(Str(NoEWalls))
                Me.lblWall2.Text = "Walls present in Revit Structure Project = " & Trim(Str(NLWall))
            Else
                Me.lblColumn1.Text = "Columns present in ETABS model = " & Trim(Str(NoSCols))
                Me.lblColumn2.Text = "Columns present in Revit Structure Project = " & Trim(Str(NLCol))
                Me.lblBeamBrace1.Text = "Beam/Braces present in ETABS model = " & Trim(Str(NoSBrace + NoSBeams))
                Me.lblBeamBrace2.Text = "Beam/Braces present in Revit Structure Project = " & Trim(Str(NLBeam + NLBrace))
                Me.lblFloor1.Text = "Floors present in ETABS model = " & Trim(Str(NoEFloors))
                Me.lblFloor2.Text = "Floors present in Revit Structure Project = " & Trim(Str(NLFloor))
                Me.lblWall1.Text = "Walls present in ETABS model = " & Trim(Str(NoEWalls))
                Me.lblWall2.Text = "Walls present in Revit Structure Project = " & Trim(Str(NLWall))
            End If

            ImportWalls = True
            ' Grids are imported by default only for a new model. These defaults hold until
            ' cmdOK_Click reads the boxes.
            ImportGrids = mAddingEtabsModelAsNewRevitModel
            ImportFrames = True
            ImportFloors = True
            ImportOpenings = True
            ImportLoadCombos = True

            ImportPointLoads = True
            ImportLineLoads = True
            ImportAreaLoads = True
            ImportGeometry = True
            ImportDesigns = True

            GetRevitAndETABSLineMappingList()
            GetRevitAndETABSFloorMappingList()
            GetRevitAndETABSWallMappingList()

            ' there are no satisfactory sections to map
            If NumberMappedColumns = 0 And NumberMappedBeams = 0 And NumberMappedBraces = 0 And NumberMappedFloors = 0 And NumberMappedWalls = 0 Then
                btnObjects.Enabled = False
            Else
                btnObjects.Enabled = True
            End If
            ' Must follow the mapping-list calls, because it reads the NumberMapped counts they
            ' produce.
            EnablechkMeshedReplacementAsAppropriate()
            ' Update-type radio buttons are locked for a new model; cmdOK_Click then forces both
            ' geometry and designs on.
            EnableInfoTuUpdateControls(Not mAddingEtabsModelAsNewRevitModel)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' Runs outside the Try so it still happens if loading throws. It runs after the
        ' replacement boxes are enabled, so it sees their final state.
        SetObjectMappingButton()
        SetFrameSectionsWarning()


    End Sub
    Private Sub EnablechkMeshedReplacementAsAppropriate()
        ' True when the geometry or both option is selected; replacement of objects only makes
        ' sense when geometry is updated.
        Dim ganUp As Boolean = UpdateGeometryRadioButton.Checked Or UpdateBothRadioButton.Checked
        ' A box is enabled only when all four conditions allow it. For example, with geometry
        ' chosen, frames ticked, update mode and 0 mapped columns, chkColumn is still disabled.
        If Not ganUp Or Not ImportFrames Or mAddingEtabsModelAsNewRevitModel Or NumberMappedColumns = 0 Then
            Me.chkColumn.Enabled = False
        Else
            Me.chkColumn.Enabled = True
        End If
        If Not ganUp Or Not ImportFrames Or mAddingEtabsModelAsNewRevitModel Or (NumberMappedBeams = 0 And NumberMappedBraces = 0) Then
            Me.chkBeamBrace.Enabled = False
        Else
            Me.chkBeamBrace.Enabled = True
        End If
        If Not ganUp Or Not ImportFloors Or mAddingEtabsModelAsNewRevitModel Or NumberMappedFloors = 0 Then
            Me.chkFloor.Enabled = False
        Else
            Me.chkFloor.Enabled = True
        End If
        If Not ganUp Or Not ImportWalls Or mAddingEtabsModelAsNewRevitModel Or NumberMappedWalls = 0 Then
            Me.chkWall.Enabled = False
        Else
            Me.chkWall.Enabled = True
        End If
    End Sub
    Private Sub EnableInfoTuUpdateControls(ByVal doIt As Boolean)
        InfotoUpdateGroupBox.Enabled = doIt
        UpdateGeometryRadioButton.Enabled = doIt
        UpdateDesignsRadioButton.Enabled = doIt
        UpdateBothRadioButton.Enabled = doIt
    End Sub
    Private Sub EnableAndCheckCheckBox(ByVal abox As CheckBox, ByVal noOfElements As Integer, ByVal legend As String, ByVal disableIfNone As Boolean)
        If disableIfNone Then
            ' Example: a count of 0 with disableIfNone True gives a disabled, unticked box; a
            ' count of 3 gives an enabled, ticked one.
            abox.Enabled = (noOfElements > 0)
        Else
            abox.Enabled = True
        End If
        If disableIfNone Then
            abox.Checked = (noOfElements > 0)
        Else
            abox.Checked = True
        End If
        SetLegend(abox, noOfElements, legend)
    End Sub
    ''' <summary>The box's legend with its count; frmOptions shows its counts the same way.</summary>
    Friend Shared Sub SetLegend(ByVal abox As CheckBox, ByVal noOfElements As Integer, ByVal legend As String)
        ' Example with legend "Wall": a count of 0 gives "Walls", 1 gives "Wall (1)" and 5 gives
        ' "Walls (5)".
        abox.Text = legend
        If noOfElements = 0 Then
            abox.Text &= "s"
        ElseIf noOfElements = 1 Then
            abox.Text &= " (1)"
        Else
            abox.Text &= "s (" & noOfElements.ToString & ")"
        End If
    End Sub
    Private Sub SetObjectMappingButton()
        ' A disabled box counts as done, so only an enabled box left unticked can enable the
        ' mapping button.
        Dim colDoneOK As Boolean = If(Not chkColumn.Enabled, True, chkColumn.CheckState = CheckState.Checked)
        Dim braceBeamDoneOK As Boolean = If(Not chkBeamBrace.Enabled, True, chkBeamBrace.CheckState = CheckState.Checked)
        Dim wallDoneOK As Boolean = If(Not chkWall.Enabled, True, chkWall.CheckState = CheckState.Checked)
        Dim floorDoneOK As Boolean = If(Not chkFloor.Enabled, True, chkFloor.CheckState = CheckState.Checked)
        ' Example: chkColumn is enabled and unticked and the others are disabled, so colDoneOK is
        ' False and the button is enabled.
        If colDoneOK And braceBeamDoneOK And wallDoneOK And floorDoneOK Then
            btnObjects.Enabled = False
        Else
            btnObjects.Enabled = True
        End If
    End Sub
    Private Sub SetFrameSectionsWarning()
        Dim warningCount As Integer = 0
        ' Columns are checked against AvailableColumnTypes, while beams and braces share
        ' AvailableFramingTypes.
        warningCount += CountUnidentifedSections(Me.mSelectedColumnTypes, AvailableColumnTypes)
        warningCount += CountUnidentifedSections(Me.mSelectedBeamTypes, AvailableFramingTypes)
        warningCount += CountUnidentifedSections(Me.mSelectedBraceTypes, AvailableFramingTypes)
        If warningCount = 0 Then
            WarningLabel.Visible = False
        Else
            WarningLabel.Visible = True
            ' The count is of dictionary entries, so a section that fails in the column, beam and
            ' brace dictionaries adds three.
            WarningLabel.Text = "WARNING: " & warningCount.ToString & " Frame Sections are unavailable in Revit Structure."
        End If
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ImportGrids = chkGrids.Checked
        ImportFrames = ChkFrames.Checked
        ImportWalls = ChkWalls.Checked
        ImportFloors = ChkFloorSlabs.Checked
        ImportPointLoads = ChkPointLoads.Checked
        ImportLineLoads = chkLineLoads.Checked
        ImportAreaLoads = chkAreaLoads.Checked
        ImportLoadCombos = chkLoadCombos.Checked
        ImportOpenings = ChkOpenings.Checked

        ' These two values are recomputed with the new-model flag further down, and the later
        ' assignment is the one that stands.
        ImportGeometry = UpdateGeometryRadioButton.Checked Or UpdateBothRadioButton.Checked
        ImportDesigns = UpdateDesignsRadioButton.Checked Or UpdateBothRadioButton.Checked
        ColumnDeleteAndCreatedETABMeshedOnes = chkColumn.Checked
        BeamBraceDeleteAndCreatedETABMeshedOnes = chkBeamBrace.Checked
        FloorDeleteAndCreatedETABMeshedOnes = chkFloor.Checked
        WallDeleteAndCreatedETABMeshedOnes = chkWall.Checked

        ' For a new model this is True whatever the radio buttons show, since they are disabled in
        ' that mode.
        ImportGeometry = mAddingEtabsModelAsNewRevitModel Or UpdateGeometryRadioButton.Checked Or UpdateBothRadioButton.Checked
        ImportDesigns = mAddingEtabsModelAsNewRevitModel Or UpdateDesignsRadioButton.Checked Or UpdateBothRadioButton.Checked

        ' When no Revit selection exists, DoRevitSelectedItemsOnly keeps whatever value it already
        ' had.
        If RevitSelectionAvailable Then DoRevitSelectedItemsOnly = chkSelection.Checked
        DoFormOK(Me)
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Set before Close so the flag is already in place when the code that showed the form
        ' resumes.
        FormCancelled = True
        Close()
    End Sub
    Private Sub btnObjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnObjects.Click
        Dim dlg As New frmObjectMapping
        ' The dialog gets a reference to this form, not a copy.
        dlg.m_frmUpdate = Me
        dlg.ShowDialog()
    End Sub
    Private Sub btnFrameSections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFrameSections.Click
        Dim dlg As New frmFrameMapping
        dlg.mAddingEtabsModelAsNewRevitModel = mAddingEtabsModelAsNewRevitModel
        ' The dialog gets new dictionary objects, so entries it adds or removes leave this form's
        ' dictionaries untouched on Cancel.
        dlg.mSelectedColumnTypes = New SortedDictionary(Of String, PairStrings)(mSelectedColumnTypes)
        dlg.mSelectedBeamTypes = New SortedDictionary(Of String, PairStrings)(mSelectedBeamTypes)
        dlg.mSelectedBraceTypes = New SortedDictionary(Of String, PairStrings)(mSelectedBraceTypes)
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' The dialog's dictionaries are copied back only on OK, and the warning label is
            ' recounted from the new contents.
            mSelectedColumnTypes = New SortedDictionary(Of String, PairStrings)(dlg.mSelectedColumnTypes)
            mSelectedBeamTypes = New SortedDictionary(Of String, PairStrings)(dlg.mSelectedBeamTypes)
            mSelectedBraceTypes = New SortedDictionary(Of String, PairStrings)(dlg.mSelectedBraceTypes)
            SetFrameSectionsWarning()
        End If
    End Sub
    Private Sub btnFloorSections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFloorSections.Click
        Dim dlg As New frmFloorMapping
        dlg.mAddingEtabsModelAsNewRevitModel = mAddingEtabsModelAsNewRevitModel
        dlg.ShowDialog()
    End Sub
    Private Sub btnWallSections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWallSections.Click
        Dim dlg As New frmWallMapping
        dlg.ShowDialog()
    End Sub
    ''' <summary>
    ''' Each replacement box click re-evaluates whether object mapping is still needed.
    ''' </summary>
    Private Sub chkColumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkColumn.Click
        SetObjectMappingButton()
    End Sub
    Private Sub chkFloor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFloor.Click
        SetObjectMappingButton()
    End Sub
    Private Sub chkBeamBrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBeamBrace.Click
        SetObjectMappingButton()
    End Sub
    Private Sub chkWall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWall.Click
        SetObjectMappingButton()
    End Sub
    Private Sub mnuAboutItm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        LoadAboutForm()
    End Sub
    ''' <summary>
    ''' This handler serves all three radio buttons, and a change fires for both the button losing
    ''' and the button gaining the check. It only recomputes Enabled states, so running twice gives
    ''' the same result.
    ''' </summary>
    Private Sub UpdateGeometryRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles UpdateGeometryRadioButton.CheckedChanged, UpdateDesignsRadioButton.CheckedChanged, UpdateBothRadioButton.CheckedChanged
        EnablechkMeshedReplacementAsAppropriate()
    End Sub
    ''' <summary>
    ''' Counts entries whose fName is empty or not a key in familyTypes, or whose tName is empty or
    ''' missing from that key's name array. Example: one entry with an empty fName and one whose
    ''' tName is absent from its list gives 2.
    ''' </summary>
    Private Function CountUnidentifedSections(ByVal zenlelixSectionRevitFamilyTypes As SortedDictionary(Of String, PairStrings), ByVal familyTypes As SortedDictionary(Of String, String())) As Integer
        Dim unidentifiedCount As Integer = 0
        For Each pairOfKeyAndPair As KeyValuePair(Of String, PairStrings) In zenlelixSectionRevitFamilyTypes
            Dim revitSection As String = pairOfKeyAndPair.Key
            Dim fname As String = pairOfKeyAndPair.Value.fName
            If String.IsNullOrEmpty(fname) OrElse Not familyTypes.ContainsKey(fname) Then
                unidentifiedCount += 1
            Else
                Dim names As String() = familyTypes(fname)
                Dim tname As String = pairOfKeyAndPair.Value.tName
                If String.IsNullOrEmpty(tname) OrElse Not names.Contains(tname) Then
                    unidentifiedCount += 1
                End If
            End If
        Next
        Return unidentifiedCount
    End Function
#End Region

    ''' <summary>
    ''' This handler serves three boxes and refreshes all three flags whichever box changed, so the
    ''' replacement boxes follow the ticks before OK is pressed.
    ''' </summary>
    Private Sub ChkFrames_CheckedChanged(sender As Object, e As EventArgs) Handles ChkFrames.CheckedChanged, ChkWalls.CheckedChanged, ChkFloorSlabs.CheckedChanged
        ImportFrames = ChkFrames.Checked
        ImportWalls = ChkWalls.Checked
        ImportFloors = ChkFloorSlabs.Checked
        EnablechkMeshedReplacementAsAppropriate()
    End Sub
End Class
