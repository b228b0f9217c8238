' Lets the user map each wall section in the global ZENLELIXWallSections list to a Revit wall type
' through a two-column grid. On load, the grid is filled from the global cross-reference, and the
' chosen names are saved in currentList1. When OK is clicked, the grid is read again into
' finalList1. The two lists are then compared row by row, and
' ChangeZENLELIXWallSectionFamilyPointer is called only for rows whose choice changed.
#Region "Imports"
Imports System
Imports System.Windows.Forms
#End Region
Public Class frmWallMapping

#Region "Globals"
    ''' <summary>
    ''' Both lists are 1-based, with slot 0 unused, so each index lines up with the 1-based section
    ''' index passed to the change routine.
    ''' </summary>
    Private currentList1() As String
    Private finalList1() As String
#End Region

    Private Sub frmFloorMapping_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)
        InitGrid()
        FillData()
        FillCurrentList()
        Me.Refresh()
    End Sub
    Private Sub FillData()

        Dim tmpCell As DataGridViewCell

        Dim TmpArray() As String
        Dim ZenleLixSection As Integer
        Dim RevitTmp As Integer
        Dim Counter As Integer

        ZenleLixSection = 3

        TmpArray = GetWallSectionsForCboBox()

        cboRevit_Section.Items.Clear()

        cboRevit_Section.Items.AddRange(TmpArray)

        Counter = NumberETABSWallSections
        dgv.Rows.Clear()

        For ZenleLixSection = 0 To Counter - 1

            ' The cross-reference is indexed from 1. A value of 0 means no mapping, and the cell
            ' then shows entry 0, the "Create Revit Structure equivalent" placeholder.
            If ZENLELIXWallSectionXRefrence(ZenleLixSection + 1) = 0 Then
                RevitTmp = 0
            Else
                RevitTmp = GetSectionNameFromCombo(ZENLELIXWallSections(ZENLELIXWallSectionXRefrence(ZenleLixSection + 1)), TmpArray)
            End If
            'Add ETABS Section Name
            dgv.Rows.Add(ZENLELIXWallSections(ZenleLixSection + 1), cboRevit_Section.Items(RevitTmp))
            ' If the revit comparable section was NOT found then set the color of the text of the cell to red
            tmpCell = dgv.Item(1, dgv.RowCount - 1)
            ' A row turns red whenever it falls back to entry 0, whether the section is unmapped
            ' or its mapped name isn't among the project's wall types.
            If RevitTmp = 0 Then
                tmpCell.Style.ForeColor = Color.Red
            Else
                tmpCell.Style.ForeColor = Color.Black
            End If
        Next
    End Sub
    ''' <summary>
    ''' The search is a case-insensitive linear scan, and the first match wins. It returns 0 when
    ''' nothing matches, which is the same index as the placeholder.
    ''' </summary>
    Private Function GetSectionNameFromCombo(ByVal InSectionName As String, ByVal choices As String()) As Integer
        Dim i As Integer
        Dim num As Integer
        num = 0
        For i = 0 To choices.Count - 1
            If String.Compare(InSectionName, choices(i), True) = 0 Then
                num = i
                Exit For
            End If
        Next
        Return num
    End Function
    Private Sub FillCurrentList()

        Dim index As Integer

        ReDim currentList1(0)
        If dgv.Rows.Count < 1 Then Exit Sub


        ' Each list has one more slot than there are rows. For example, 3 rows give indices 0..3,
        ' and the rows are stored in 1..3.
        ReDim currentList1(dgv.Rows.Count)
        For index = 0 To dgv.Rows.Count - 1

            currentList1(index + 1) = dgv.Item("cboRevit_Section", index).Value.ToString()
        Next


    End Sub

    Private Sub FillFinalList()

        Dim index As Integer

        ReDim finalList1(0)
        If dgv.Rows.Count < 1 Then Exit Sub


        ReDim finalList1(dgv.Rows.Count)
        For index = 0 To dgv.Rows.Count - 1

            finalList1(index + 1) = dgv.Item("cboRevit_Section", index).Value.ToString()
        Next


    End Sub
    Private Sub ChangeCurrentList()

        Dim index As Integer
        FillFinalList()
        ' Both lists are built from the same unchanged grid, so finalList1 has the same upper
        ' bound as currentList1.
        For index = 1 To UBound(currentList1)
            If currentList1(index) <> finalList1(index) Then
                ChangeZENLELIXWallSectionFamilyPointer(index, currentList1(index), finalList1(index))
            End If
        Next index

    End Sub

    ''' <summary>
    ''' The changes are applied before DoFormOK. Cancel only closes the form and leaves the global
    ''' mapping as it was.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ChangeCurrentList()
        DoFormOK(Me)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    Private Sub InitGrid()

        dgv.Columns("ETABS_Section").Width = 196
        dgv.Columns("cboRevit_Section").Width = 196
        dgv.Columns("ETABS_Section").SortMode = DataGridViewColumnSortMode.NotSortable
        dgv.Columns("cboRevit_Section").SortMode = DataGridViewColumnSortMode.NotSortable
    End Sub
    Private Function GetWallSectionsForCboBox() As String()
        Dim wallSecList As List(Of String) = RevitDBUtils.RetrieveProjectWallTypeNames()
        Dim cboList As List(Of String) = New List(Of String)
        ' The placeholder goes in first so that index 0 always means "unmapped" and Revit type
        ' names start at index 1.
        cboList.Add("Create Revit Structure equivalent")
        cboList.AddRange(wallSecList)
        Return cboList.ToArray

    End Function

End Class
