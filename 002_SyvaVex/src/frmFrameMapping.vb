' Lets the user map each imported section name to a Revit family and type for columns, beams and
' braces, each shown in its own grid whose rows are built from the mSelected*Types dictionaries
' and the available family/type lists. On load, the family name arrays are copied from the
' available-type dictionaries, then FillData rebuilds all three grids. Clicking a family or type
' cell opens its combo at once, the chosen value is written back to the cell, and the
' CellValueChanged handlers update the matching dictionary entry. Family changes, and beam or
' brace type changes, start a timer whose tick calls FillData again so the type combos follow the
' chosen family.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms
Imports Autodesk.Revit.DB

Partial Friend Class frmFrameMapping

    ''' <summary>
    ''' Set by the caller before the form loads; it only decides which wording the three section
    ''' column headers get.
    ''' </summary>
    Friend mAddingEtabsModelAsNewRevitModel As Boolean
    ''' <summary>
    ''' Family names copied from the keys of AvailableColumnTypes in that dictionary's sorted order;
    ''' they are the family combo choices for the column grid.
    ''' </summary>
    Private mAvailableColumnFamilies As String()
    Private mAvailableFramingFamilies As String()
    ''' <summary>
    ''' Maps section name to chosen family (fName) and type (tName). It must be filled before Load,
    ''' since FillData builds one row per entry, and it is updated in place as the user edits, so
    ''' the caller reads the result from it. The beam and brace dictionaries work the same way.
    ''' </summary>
    Friend mSelectedColumnTypes As SortedDictionary(Of String, PairStrings)
    Friend mSelectedBeamTypes As SortedDictionary(Of String, PairStrings)
    Friend mSelectedBraceTypes As SortedDictionary(Of String, PairStrings)

    ''' <summary>
    ''' False while Load builds the grids, so the CellValueChanged handlers ignore changes made
    ''' during setup.
    ''' </summary>
    Private m_Loaded As Boolean
    ''' <summary>
    ''' Grid and column of the last clicked combo cell; ComboBox_SelectedIndexChanged writes the
    ''' chosen item into this column of that grid.
    ''' </summary>
    Private m_currentDgv As DataGridView
    Private m_currentCol As Integer

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub frmFrameMapping_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        m_Timer.Enabled = False
        m_Loaded = False
        CenterForm(Me)

        If mAddingEtabsModelAsNewRevitModel Then
            ETABS_Section.HeaderText = "ETABS/SAP2000 Section"
            ETABS_Section2.HeaderText = "ETABS/SAP2000 Section"
            ETABS_Section3.HeaderText = "ETABS/SAP2000 Section"
        Else
            ETABS_Section.HeaderText = "ETABS Section"
            ETABS_Section2.HeaderText = "ETABS Section"
            ETABS_Section3.HeaderText = "ETABS Section"
        End If

        SetAvailableColumnFamilies()
        SetAvailableFramingFramilies()

        ' Must run after both family arrays are set, since FillDgvData offers them as combo
        ' choices.
        FillData()

        m_Loaded = True
    End Sub

    Private Sub SetAvailableColumnFamilies()
        ' Array sized to the key count and filled in the dictionary's enumeration order.
        ReDim mAvailableColumnFamilies(AvailableColumnTypes.Count - 1)
        Dim i = 0
        For Each t In AvailableColumnTypes.Keys
            mAvailableColumnFamilies(i) = t
            i += 1
        Next
    End Sub

    Private Sub SetAvailableFramingFramilies()
        ReDim mAvailableFramingFamilies(AvailableFramingTypes.Count - 1)
        Dim i = 0
        For Each t In AvailableFramingTypes.Keys
            mAvailableFramingFamilies(i) = t
            i += 1
        Next
    End Sub

    Private Sub FillData()
        FillDgvData(columnSectionsDgv, mSelectedColumnTypes, mAvailableColumnFamilies, modImportNew.AvailableColumnTypes, defaultColumnType)
        FillDgvData(beamSectionsDgv, mSelectedBeamTypes, mAvailableFramingFamilies, modImportNew.AvailableFramingTypes, defaultFramingType)
        FillDgvData(braceSectionsDgv, mSelectedBraceTypes, mAvailableFramingFamilies, modImportNew.AvailableFramingTypes, defaultFramingType)
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch, one row per dictionary entry in key order. A missing or
    ''' unknown family falls back to the default type's family, named through
    ''' ImperialFamilyOrParameterName. An unknown type in a known family falls back to that family's
    ''' first type. Example: entry (F, T9) where F lists {T1, T2} shows F / T1 in red. The
    ''' dictionary itself is not changed here.
    ''' </summary>
    Private Sub FillDgvData(ByVal dg As DataGridView, ByVal zenlelixSectionRevitFamilyTypes As SortedDictionary(Of String, PairStrings), ByVal familyNames As String(), ByVal familyTypes As SortedDictionary(Of String, String()), ByVal defaultType As FamilySymbol)
        dg.Rows.Clear()
        For Each kvp In zenlelixSectionRevitFamilyTypes
            Dim zenlelixSectionName = kvp.Key : Dim familyName = kvp.Value.fName : Dim highlight_fName = String.IsNullOrEmpty(familyName) OrElse Not familyTypes.ContainsKey(familyName)
            If highlight_fName Then familyName = modExport.ImperialFamilyOrParameterName(defaultType.Family.Name)
            Dim familyTypesList = familyTypes(familyName)
            Dim typeName = kvp.Value.tName : Dim highlight_tName = String.IsNullOrEmpty(typeName) OrElse Not familyTypesList.Contains(typeName)
            ' When the family was replaced, the old type name belongs to another family, so the
            ' default type's own name is used instead of the list head.
            If highlight_tName Then typeName = If(highlight_fName, defaultType.Name, familyTypesList(0))
            AddTripleDataGridViewRowWithCombos(dg, zenlelixSectionName, familyName, typeName, familyNames, familyTypesList, highlight_fName Or highlight_tName)
        Next
    End Sub

    Private Sub AddTripleDataGridViewRowWithCombos(ByRef dg As DataGridView, ByVal val0 As String, ByVal val1 As String, ByVal val2 As String, _
                                                    ByVal comboChoices1 As String(), ByVal comboChoices2 As String(), Optional ByVal highlight As Boolean = False)

        ' If anything in the block throws, the Catch swallows it and that row is simply not added.
        Try
            Dim dgvtc1 As New DataGridViewTextBoxCell
            ' Styles are cloned from the column defaults so turning one row red does not recolor
            ' the whole column.
            dgvtc1.Style = dg.Columns(0).DefaultCellStyle.Clone
            dgvtc1.Value = val0.ToString
            Dim dgvcbc2 As New DataGridViewComboBoxCell
            dgvcbc2.Style = dg.Columns(1).DefaultCellStyle.Clone
            ' DisplayStyle Nothing hides the dropdown button until the cell is edited.
            dgvcbc2.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
            dgvcbc2.Items.AddRange(comboChoices1)
            ' A value not among the choices falls back to the first choice, so the cell value is
            ' always one the combo can show.
            dgvcbc2.Value = If(comboChoices1.Contains(val1), val1, comboChoices1(0))
            If highlight Then dgvcbc2.Style.ForeColor = System.Drawing.Color.Red
            Dim dgvcbc3 As New DataGridViewComboBoxCell
            dgvcbc3.Style = dg.Columns(2).DefaultCellStyle.Clone
            dgvcbc3.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
            dgvcbc3.Items.AddRange(comboChoices2)
            dgvcbc3.Value = If(comboChoices2.Contains(val2), val2, comboChoices2(0))
            If highlight Then dgvcbc3.Style.ForeColor = System.Drawing.Color.Red
            Dim row1 As New DataGridViewRow()
            row1.Cells.Add(dgvtc1)
            row1.Cells.Add(dgvcbc2)
            row1.Cells.Add(dgvcbc3)
            dg.Rows.Add(row1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A WinForms timer, so Tick runs on the UI thread; it is used only to run FillData after the
    ''' current grid event has finished.
    ''' </summary>
    Private WithEvents m_Timer As New Timer

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        ' Stopped first so a batch of edits produces one refill per tick.
        m_Timer.Stop()
        m_Timer.Enabled = False
        FillData()
    End Sub

    Private Sub columnSectionsDgv_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles columnSectionsDgv.CellClick, braceSectionsDgv.CellClick, beamSectionsDgv.CellClick
        ' Ignores header clicks and column 0, which holds the section name rather than a combo.
        If e.RowIndex = -1 Or e.ColumnIndex < 1 Then Exit Sub
        m_currentCol = e.ColumnIndex
        m_currentDgv = TryCast(sender, DataGridView)
        If m_currentDgv Is Nothing Then Exit Sub
        ' BeginEdit(True) creates the combo editing control so it can be fetched and dropped down
        ' on this single click.
        m_currentDgv.BeginEdit(True)
        Dim cboEditingControl = TryCast(m_currentDgv.EditingControl, DataGridViewComboBoxEditingControl)
        If cboEditingControl IsNot Nothing Then
            ' The editing control is reused across cells, so the handler is removed before it is
            ' added to keep exactly one subscription.
            RemoveHandler cboEditingControl.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
            AddHandler cboEditingControl.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
            cboEditingControl.Visible = True
            cboEditingControl.DroppedDown = True
        End If
    End Sub

    Private Sub ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim cbo = DirectCast(sender, DataGridViewComboBoxEditingControl)
        If cbo Is Nothing OrElse cbo.SelectedItem Is Nothing Then Exit Sub
        Dim newVal = cbo.SelectedItem.ToString
        ' Writing the cell value here commits the pick at once, which raises the grid's
        ' CellValueChanged handler for that row.
        If m_currentDgv IsNot Nothing Then m_currentDgv.Item(m_currentCol, cbo.EditingControlRowIndex).Value = newVal
        cbo.Visible = False
    End Sub

    Private Sub columnSectionsDgv_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles columnSectionsDgv.CellValueChanged
        If Not m_Loaded Then Exit Sub
        If Not (e.ColumnIndex = 1 OrElse e.ColumnIndex = 2) Then Exit Sub
        ' The row must fall within the dictionary, and the key is read back from column 0 because
        ' rows follow the dictionary's sorted key order.
        If e.RowIndex = -1 Or e.RowIndex >= mSelectedColumnTypes.Count Then Exit Sub
        Dim zenlelixSection = columnSectionsDgv.Item(0, e.RowIndex).Value.ToString
        If Not mSelectedColumnTypes.ContainsKey(zenlelixSection) Then Exit Sub
        If e.ColumnIndex = 1 Then ' family name
            Dim newFamilyName = columnSectionsDgv.Item(1, e.RowIndex).Value.ToString
            ' Picking a new family resets the type to that family's first type; for example, a
            ' family with types {A, B} stores (family, A), and the refill then shows the new
            ' family's type list.
            Dim newFamilyTypes = AvailableColumnTypes(newFamilyName)
            mSelectedColumnTypes(zenlelixSection) = New PairStrings(newFamilyName, newFamilyTypes(0))
            ' The refill is deferred through the timer rather than called here, so the grid is not
            ' cleared and rebuilt while it is still raising this event.
            m_Timer.Enabled = True
            m_Timer.Start()
        ElseIf e.ColumnIndex = 2 Then ' type name
            ' A type change keeps the stored family; unlike the beam and brace handlers, no refill
            ' is scheduled here.
            Dim newTypeName = columnSectionsDgv.Item(2, e.RowIndex).Value.ToString
            Dim currentSelectionValue = mSelectedColumnTypes(zenlelixSection)
            Dim currentFamilyName = currentSelectionValue.fName
            mSelectedColumnTypes(zenlelixSection) = New PairStrings(currentFamilyName, newTypeName)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the column handler but against the framing type lists and mSelectedBeamTypes;
    ''' both family and type changes schedule a refill.
    ''' </summary>
    Private Sub beamSectionsDgv_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles beamSectionsDgv.CellValueChanged
        If Not m_Loaded Then Exit Sub
        If Not (e.ColumnIndex = 1 OrElse e.ColumnIndex = 2) Then Exit Sub
        If e.RowIndex = -1 Or e.RowIndex >= mSelectedBeamTypes.Count Then Exit Sub
        Dim zenlelixSection = beamSectionsDgv.Item(0, e.RowIndex).Value.ToString
        If Not mSelectedBeamTypes.ContainsKey(zenlelixSection) Then Exit Sub
        If e.ColumnIndex = 1 Then ' family name
            Dim newFamilyName = beamSectionsDgv.Item(1, e.RowIndex).Value.ToString
            Dim newFamilyTypes = AvailableFramingTypes(newFamilyName)
            mSelectedBeamTypes(zenlelixSection) = New PairStrings(newFamilyName, newFamilyTypes(0))
            m_Timer.Enabled = True
            m_Timer.Start()
        ElseIf e.ColumnIndex = 2 Then ' type name
            Dim newTypeName = beamSectionsDgv.Item(2, e.RowIndex).Value.ToString
            Dim currentSelectionValue = mSelectedBeamTypes(zenlelixSection)
            Dim currentFamilyName = currentSelectionValue.fName
            mSelectedBeamTypes(zenlelixSection) = New PairStrings(currentFamilyName, newTypeName)
            m_Timer.Enabled = True
            m_Timer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Brace version of the same handler, sharing the framing family lists with beams but storing
    ''' into mSelectedBraceTypes.
    ''' </summary>
    Private Sub braceSectionsDgv_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles braceSectionsDgv.CellValueChanged
        If Not m_Loaded Then Exit Sub
        If Not (e.ColumnIndex = 1 OrElse e.ColumnIndex = 2) Then Exit Sub
        If e.RowIndex = -1 Or e.RowIndex >= mSelectedBraceTypes.Count Then Exit Sub
        Dim zenlelixSection = braceSectionsDgv.Item(0, e.RowIndex).Value.ToString
        If Not mSelectedBraceTypes.ContainsKey(zenlelixSection) Then Exit Sub
        If e.ColumnIndex = 1 Then ' family name
            Dim newFamilyName = braceSectionsDgv.Item(1, e.RowIndex).Value.ToString
            Dim newFamilyTypes = AvailableFramingTypes(newFamilyName)
            mSelectedBraceTypes(zenlelixSection) = New PairStrings(newFamilyName, newFamilyTypes(0))
            m_Timer.Enabled = True
            m_Timer.Start()
        ElseIf e.ColumnIndex = 2 Then ' type name
            Dim newTypeName = braceSectionsDgv.Item(2, e.RowIndex).Value.ToString
            Dim currentSelectionValue = mSelectedBraceTypes(zenlelixSection)
            Dim currentFamilyName = currentSelectionValue.fName
            mSelectedBraceTypes(zenlelixSection) = New PairStrings(currentFamilyName, newTypeName)
            m_Timer.Enabled = True
            m_Timer.Start()
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The timer is stopped so a pending refill cannot run against a form that is closing.
        m_Timer.Stop()
        m_Timer.Enabled = False
        DoFormOK(Me)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Same as OK: a pending refill is cancelled before the form closes.
        m_Timer.Stop()
        m_Timer.Enabled = False
        Me.Close()
    End Sub

End Class
