''' <summary>
''' Dialog for choosing, for each mapped element of one kind (column, beam, brace, floor or wall),
''' which of its matched objects supplies the section name. The option buttons pick the kind.
''' FillData lists that kind's mapped records in lstRevit, and lstRevitClick lists the section names
''' of the selected record's matched objects in the checked list lstETABS. Checking the selected
''' lstETABS row writes its 1-based position into the shared record's ETABSSelectedindex, and
''' DisplayDiscription then rebuilds the summary in txt. Because Load reads m_frmUpdate whenever a
''' kind has mapped records, that field must be set before the form is shown.
''' </summary>
Public Class frmObjectMapping

    ''' <summary>
    ''' Owning form whose chkColumn, chkBeamBrace, chkFloor and chkWall check states decide in Load
    ''' which kinds become selectable here.
    ''' </summary>
    Friend m_frmUpdate As frmUpdate

    ''' <summary>
    ''' Rebuilds txt from the current lstETABS contents and the selected record.
    ''' FindDifferentSections runs before txt is touched, so the counts reflect the list that
    ''' lstRevitClick has just filled.
    ''' </summary>
    Private Sub DisplayDiscription()
        Dim temp As String
        Dim SelectedSect As String
        Dim strLine As String = ""
        Dim nDisSect As Integer

        nDisSect = FindDifferentSections()
        SelectedSect = getCurrentSelectedSection()
        txt.Text = "Description:"

        If optColumn.Checked = True Then
            strLine = "Column"
        ElseIf optBeam.Checked = True Then
            strLine = "Beam"
        ElseIf optBrace.Checked = True Then
            strLine = "Brace"
        ElseIf optFloor.Checked = True Then
            strLine = "Floor"
        ElseIf optWall.Checked = True Then
            strLine = "Wall"
        End If
        ' Str puts a leading space before a non-negative number, so Trim is needed to avoid a
        ' double space. Chr(13) & Chr(10) ends each sentence with a CR/LF line break in the text
        ' box.
        txt.Text = txt.Text & " " & CStr(lstRevit.SelectedItem) & " was broken into " & Trim(Str(lstETABS.Items.Count)) & " line objects." & Chr(13) & Chr(10)
        ' For example, rows W10, W12, W10 give "broken into 3 line objects" and then "2 different
        ' sections".
        If nDisSect = 1 Then
            txt.Text = txt.Text & "These line objects have one section." & Chr(13) & Chr(10)
        Else
            txt.Text = txt.Text & "These line objects have " & Trim(Str(nDisSect)) & " different sections." & Chr(13) & Chr(10)
        End If
        ' The quoted name comes from ETABSSelectedindex through getCurrentSelectedSection, not
        ' from whichever lstETABS row is checked on screen, so it reflects the stored choice.
        txt.Text = txt.Text & "'" & Trim(SelectedSect) & "' section will be used to upate " & CStr(lstRevit.SelectedItem) & "."

    End Sub

    ''' <summary>
    ''' Counts the distinct row strings in lstETABS by comparing each row against the distinct
    ''' values collected so far. For rows A, B, A the count goes 1, 2, then A matches slot 1, so the
    ''' result is 2. An empty list returns 0.
    ''' </summary>
    Private Function FindDifferentSections() As Integer
        Dim s As Boolean = Nothing
        ' The array spans 0 to Count. Slot 0 is never used and at most Count distinct values are
        ' stored, so slots 1 to Count always suffice.
        Dim SecArray(lstETABS.Items.Count) As String
        Dim IndexAmount As Integer = 0
        Dim i As Integer, i1 As Integer

        For i = 1 To lstETABS.Items.Count
            s = False
            For i1 = 1 To IndexAmount
                If lstETABS.Items(i - 1).ToString = SecArray(i1) Then
                    s = True
                    Exit For
                End If
            Next i1
            If s = False Then
                IndexAmount = IndexAmount + 1
                SecArray(IndexAmount) = lstETABS.Items(i - 1).ToString
            End If
        Next i
        FindDifferentSections = IndexAmount
    End Function

    ''' <summary>
    ''' Centers the form, then enables each kind that has mapped records and whose checkbox on
    ''' m_frmUpdate is unchecked. When that checkbox is checked, the option's Enabled and Checked
    ''' state is left as it already was.
    ''' </summary>
    Private Sub frmObjectMapping_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim bAlreadySelected As Boolean

        CenterForm(Me)
        ' With single selection, GetSelected in the ItemCheck handler can identify the one row the
        ' user is working on.
        lstETABS.SelectionMode = SelectionMode.One
        bAlreadySelected = False

        If NumberMappedColumns = 0 Then
            optColumn.Checked = False
            optColumn.Enabled = False
        Else
            ' This branch enables optColumn and marks the slot as taken, but it does not check
            ' optColumn. Later kinds are auto-checked only if no earlier kind has claimed the
            ' slot.
            If m_frmUpdate.chkColumn.CheckState = CheckState.Unchecked Then
                bAlreadySelected = True
                optColumn.Enabled = True
            End If
        End If
        If NumberMappedBeams = 0 Then
            optBeam.Checked = False
            optBeam.Enabled = False
        Else
            ' Beams and braces share one checkbox on m_frmUpdate, so both are enabled or left
            ' alone together. The beam comes first in order and is the one that gets auto-checked.
            If m_frmUpdate.chkBeamBrace.CheckState = CheckState.Unchecked Then
                If bAlreadySelected = False Then optBeam.Checked = True
                bAlreadySelected = True
                optBeam.Enabled = True
            End If
        End If
        If NumberMappedBraces = 0 Then
            optBrace.Checked = False
            optBrace.Enabled = False
        Else
            If m_frmUpdate.chkBeamBrace.CheckState = CheckState.Unchecked Then
                If bAlreadySelected = False Then optBrace.Checked = True
                bAlreadySelected = True
                optBrace.Enabled = True
            End If
        End If
        If NumberMappedFloors = 0 Then
            optFloor.Checked = False
            optFloor.Enabled = False
        Else
            If m_frmUpdate.chkFloor.CheckState = CheckState.Unchecked Then
                If bAlreadySelected = False Then optFloor.Checked = True
                bAlreadySelected = True
                optFloor.Enabled = True
            End If
        End If
        If NumberMappedWalls = 0 Then
            optWall.Checked = False
            optWall.Enabled = False
        Else
            If m_frmUpdate.chkWall.CheckState = CheckState.Unchecked Then
                If bAlreadySelected = False Then optWall.Checked = True
                bAlreadySelected = True
                optWall.Enabled = True
            End If
        End If
        ' The list is filled only after the option states are settled, because FillData picks its
        ' branch from whichever option is checked.
        FillData()

    End Sub

    ''' <summary>
    ''' Selections are written into the shared Mapped records as soon as they are checked, so
    ''' closing with Cancel leaves those changes in place.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        DoFormOK(Me)
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lists the mapped records of the checked kind as "Kind ID(n)". The loop treats each Mapped
    ''' array as 1-based, so list row i-1 is record i. If no option is checked, lstRevit is not
    ''' cleared.
    ''' </summary>
    Private Sub FillData()

        Dim i, nColumnCount, nBeamCount, nBraceCount, nWallCount, nFloorCount As Integer
        If optColumn.Checked = True Then
            lstRevit.Items.Clear()
            For i = 1 To NumberMappedColumns
                lstRevit.Items.Add("Column ID(" & MappedColumns(i).RevitID & ")")
            Next i
        ElseIf optBeam.Checked = True Then
            lstRevit.Items.Clear()
            For i = 1 To NumberMappedBeams
                lstRevit.Items.Add("Beam ID(" & MappedBeams(i).RevitID & ")")
            Next i
        ElseIf optBrace.Checked = True Then
            lstRevit.Items.Clear()
            For i = 1 To NumberMappedBraces
                lstRevit.Items.Add("Brace ID(" & MappedBraces(i).RevitID & ")")
            Next i
        ElseIf optFloor.Checked = True Then
            lstRevit.Items.Clear()
            For i = 1 To NumberMappedFloors
                lstRevit.Items.Add("Floor ID(" & MappedFloors(i).RevitID & ")")
            Next i
        ElseIf optWall.Checked = True Then
            lstRevit.Items.Clear()
            For i = 1 To NumberMappedWalls
                lstRevit.Items.Add("Wall ID(" & MappedWalls(i).RevitID & ")")
            Next i
        End If

        ' Clear resets SelectedIndex to -1, so after a refill row 0 becomes selected, matching the
        ' record that lstRevitClick(0) then shows.
        If lstRevit.Items.Count > 0 Then
            If lstRevit.SelectedIndex = -1 Then lstRevit.SelectedItem = lstRevit.Items(0)
        End If
        If lstRevit.Items.Count > 0 Then
            lstRevitClick(0)
        End If


    End Sub

    ''' <summary>
    ''' Maps the lstRevit selection to its record (row + 1), with no selection treated as the first
    ''' record. It then resolves the stored chosen object through the section lookup for that kind.
    ''' The result is an empty string when no option is checked.
    ''' </summary>
    Private Function getCurrentSelectedSection() As String
        Dim index As Integer = lstRevit.SelectedIndex
        getCurrentSelectedSection = ""
        If index = -1 Then
            index = 0
        End If

        If optColumn.Checked = True Then
            getCurrentSelectedSection = GetRevitLineSectionName(MappedColumns(index + 1).ETABSObjectIndex(MappedColumns(index + 1).ETABSSelectedindex))
        ElseIf optBeam.Checked = True Then
            getCurrentSelectedSection = GetRevitLineSectionName(MappedBeams(index + 1).ETABSObjectIndex(MappedBeams(index + 1).ETABSSelectedindex))
        ElseIf optBrace.Checked = True Then
            getCurrentSelectedSection = GetRevitLineSectionName(MappedBraces(index + 1).ETABSObjectIndex(MappedBraces(index + 1).ETABSSelectedindex))
        ElseIf optFloor.Checked = True Then
            getCurrentSelectedSection = GetRevitFloorSectionName(MappedFloors(index + 1).ETABSObjectIndex(MappedFloors(index + 1).ETABSSelectedindex))
        ElseIf optWall.Checked = True Then
            getCurrentSelectedSection = GetRevitWallSectionName(MappedWalls(index + 1).ETABSObjectIndex(MappedWalls(index + 1).ETABSSelectedindex))
        End If
    End Function

    ''' <summary>
    ''' The index is an object number as taken from a record's ETABSObjectIndex.
    ''' </summary>
    Private Function GetRevitLineSectionName(ByVal index As Integer) As String
        GetRevitLineSectionName = AutoDeskModel.RevitLines(index).Section.Name
    End Function

    ''' <summary>
    ''' Two-step lookup: the family-symbol pointer of object index selects an entry in the
    ''' cross-reference table. A positive value there indexes ZENLELIXWallSections, and zero or less
    ''' yields the fixed placeholder text. The floor lookup below follows the same scheme with the
    ''' floor tables.
    ''' </summary>
    Private Function GetRevitWallSectionName(ByVal index As Integer) As String
        If ZENLELIXWallSectionXRefrence(ZENLELIXWallFamilySymbolPointer(index)) > 0 Then
            GetRevitWallSectionName = ZENLELIXWallSections(ZENLELIXWallSectionXRefrence(ZENLELIXWallFamilySymbolPointer(index)))
        Else
            GetRevitWallSectionName = "Create Revit Structure equivalent"
        End If
    End Function

    Private Function GetRevitFloorSectionName(ByVal index As Integer) As String
        If ZENLELIXFloorSectionXRefrence(ZENLELIXFloorFamilySymbolPointer(index)) > 0 Then
            GetRevitFloorSectionName = ZENLELIXFloorSections(ZENLELIXFloorSectionXRefrence(ZENLELIXFloorFamilySymbolPointer(index)))
        Else
            GetRevitFloorSectionName = "Create Revit Structure equivalent"
        End If

    End Function

    ''' <summary>
    ''' Index is the 0-based lstRevit row, so the record used is Index + 1. Each matched object
    ''' becomes one lstETABS row, and the row whose 1-based position equals ETABSSelectedindex is
    ''' added checked.
    ''' </summary>
    Private Sub lstRevitClick(ByVal Index As Integer)
        Dim i As Integer
        If optColumn.Checked = True Then
            lstETABS.Items.Clear()
            For i = 1 To MappedColumns(Index + 1).NumberETABSObjects
                If i = MappedColumns(Index + 1).ETABSSelectedindex Then
                    lstETABS.Items.Add(GetRevitLineSectionName(MappedColumns(Index + 1).ETABSObjectIndex(i)), True)
                Else
                    lstETABS.Items.Add(GetRevitLineSectionName(MappedColumns(Index + 1).ETABSObjectIndex(i)), False)
                End If
            Next i
            ' Only with two or more rows is the stored choice also selected, at its 0-based
            ' position ETABSSelectedindex - 1. A single row is left unselected.
            If lstETABS.Items.Count > 1 Then
                i = MappedColumns(Index + 1).ETABSSelectedindex - 1
                lstETABS.SelectedIndex = i
            End If
        ElseIf optBeam.Checked = True Then
            lstETABS.Items.Clear()
            For i = 1 To MappedBeams(Index + 1).NumberETABSObjects
                If i = MappedBeams(Index + 1).ETABSSelectedindex Then
                    lstETABS.Items.Add(GetRevitLineSectionName(MappedBeams(Index + 1).ETABSObjectIndex(i)), True)
                Else
                    lstETABS.Items.Add(GetRevitLineSectionName(MappedBeams(Index + 1).ETABSObjectIndex(i)), False)
                End If
            Next i
            If lstETABS.Items.Count > 1 Then
                i = MappedBeams(Index + 1).ETABSSelectedindex - 1
                lstETABS.SelectedIndex = i
            End If
        ElseIf optBrace.Checked = True Then
            lstETABS.Items.Clear()
            For i = 1 To MappedBraces(Index + 1).NumberETABSObjects
                If i = MappedBraces(Index + 1).ETABSSelectedindex Then
                    lstETABS.Items.Add(GetRevitLineSectionName(MappedBraces(Index + 1).ETABSObjectIndex(i)), True)
                Else
                    lstETABS.Items.Add(GetRevitLineSectionName(MappedBraces(Index + 1).ETABSObjectIndex(i)), False)
                End If
            Next i
            If lstETABS.Items.Count > 1 Then
                i = MappedBraces(Index + 1).ETABSSelectedindex - 1
                lstETABS.SelectedIndex = i
            End If
        ElseIf optFloor.Checked = True Then
            lstETABS.Items.Clear()
            For i = 1 To MappedFloors(Index + 1).NumberETABSObjects
                If i = MappedFloors(Index + 1).ETABSSelectedindex Then
                    lstETABS.Items.Add(GetRevitFloorSectionName(MappedFloors(Index + 1).ETABSObjectIndex(i)), True)
                Else
                    lstETABS.Items.Add(GetRevitFloorSectionName(MappedFloors(Index + 1).ETABSObjectIndex(i)), False)
                End If
            Next i
            If lstETABS.Items.Count > 1 Then
                i = MappedFloors(Index + 1).ETABSSelectedindex - 1
                lstETABS.SelectedIndex = i
            End If
        ElseIf optWall.Checked = True Then
            lstETABS.Items.Clear()
            For i = 1 To MappedWalls(Index + 1).NumberETABSObjects
                If i = MappedWalls(Index + 1).ETABSSelectedindex Then
                    lstETABS.Items.Add(GetRevitWallSectionName(MappedWalls(Index + 1).ETABSObjectIndex(i)), True)
                Else
                    lstETABS.Items.Add(GetRevitWallSectionName(MappedWalls(Index + 1).ETABSObjectIndex(i)), False)
                End If
            Next i
            If lstETABS.Items.Count > 1 Then
                i = MappedWalls(Index + 1).ETABSSelectedindex - 1
                lstETABS.SelectedIndex = i
            End If
        End If
        ' Runs after the list is rebuilt, because the section count reads lstETABS.
        DisplayDiscription()

    End Sub

    ''' <summary>
    ''' A mouse click raises both Click and MouseClick, so the list is rebuilt twice per click.
    ''' Changing the selection with the keyboard triggers neither handler.
    ''' </summary>
    Private Sub lstRevit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRevit.Click
        If lstRevit.Items.Count > 0 Then
            lstRevitClick(lstRevit.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the check state changes, and e.NewValue holds the pending state. Only
    ''' the selected row is acted on; this stores Index + 1 into the record that matches the
    ''' lstRevit row, whether the row is being checked or unchecked.
    ''' </summary>
    Private Sub lstETABS2_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstETABS.ItemCheck
        Dim i, Index As Integer
        Index = e.Index
        Dim selindex As Integer = lstRevit.SelectedIndex


        If selindex > -1 Then
            If lstETABS.GetSelected(Index) = True Then
                If optColumn.Checked = True Then
                    MappedColumns(selindex + 1).ETABSSelectedindex = Index + 1
                ElseIf optBeam.Checked = True Then
                    MappedBeams(selindex + 1).ETABSSelectedindex = Index + 1
                ElseIf optBrace.Checked = True Then
                    MappedBraces(selindex + 1).ETABSSelectedindex = Index + 1
                ElseIf optFloor.Checked = True Then
                    MappedFloors(selindex + 1).ETABSSelectedindex = Index + 1
                ElseIf optWall.Checked = True Then
                    MappedWalls(selindex + 1).ETABSSelectedindex = Index + 1
                End If
                ' The description reads the record, which has already been updated, so it can be
                ' refreshed before the check state actually changes.
                DisplayDiscription()
            End If
        End If

        If lstETABS.GetSelected(Index) = True Then
            Select Case e.NewValue
                ' Unchecking every other row keeps at most one row checked. Each SetItemChecked
                ' raises ItemCheck again for a row that is not selected, so those nested calls
                ' change nothing.
                Case System.Windows.Forms.CheckState.Checked
                    For i = 0 To lstETABS.Items.Count - 1
                        If i <> e.Index Then
                            lstETABS.SetItemChecked(i, False)
                        End If
                    Next i
                Case System.Windows.Forms.CheckState.Unchecked

            End Select
        End If


    End Sub

    ''' <summary>
    ''' Switching kind refills lstRevit and shows the first record's matched objects.
    ''' </summary>
    Private Sub optColumn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optColumn.Click
        FillData()
    End Sub

    Private Sub optBeam_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optBeam.Click
        FillData()
    End Sub

    Private Sub optBrace_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optBrace.Click
        FillData()
    End Sub

    Private Sub optWall_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optWall.Click
        FillData()
    End Sub

    Private Sub optFloor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optFloor.Click
        FillData()
    End Sub

    Private Sub lstRevit_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstRevit.MouseClick
        If lstRevit.Items.Count > 0 Then
            lstRevitClick(lstRevit.SelectedIndex)
        End If

    End Sub
End Class
