' Shows a form that pairs each ETABS floor section with a Revit floor type picked from a combo
' column, and applies changed pairings when OK is pressed. On load it fills the grid from the
' shared section arrays, takes a snapshot of the chosen names, then sizes the columns. On OK it
' takes a second snapshot and calls ChangeZENLELIXFloorSectionFamilyPointer for each row whose
' choice differs. Both snapshots are 1-based so their indices match the section numbers.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Autodesk.Revit
Imports System.Collections.Generic
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Microsoft.VisualBasic
Public Class frmFloorMapping

    ''' <summary>
    ''' Set before the form is shown; it only changes the first column's header text.
    ''' </summary>
    Friend mAddingEtabsModelAsNewRevitModel As Boolean

    Private Sub frmFloorMapping_Load(sender As System.Object,
                              e As System.EventArgs) Handles Me.Load
        CenterForm(Me)
        If mAddingEtabsModelAsNewRevitModel Then
            Me.ETABS_Section.HeaderText = "ETABS/SAP2000 Section"
        Else
            Me.ETABS_Section.HeaderText = "ETABS Section"
        End If

        ' FillCurrentList must follow FillData, because it reads the combo values FillData has
        ' just put in the grid.
        FillData()
        FillCurrentList()

        InitGrid()
        Me.Refresh()
    End Sub

    Private Sub FillData()
        Dim i As Integer
        Dim RevitSectionIndex As Integer
        Dim choices As String()

        Const SECTION_NAME_RED_INDEX As Integer = 3

        ' Index 0 of choices is always the placeholder entry, so it doubles as the fallback when
        ' no name matches.
        choices = GetFloorSectionsForCboBox()
        cboRevit_Section.Items.Clear()
        cboRevit_Section.Items.AddRange(choices)

        dgv.Rows.Clear()
        For i = 0 To NumberETABSFloorSections - 1

            ' A cross-reference of 0 means the section has no linked Revit type, so the row gets
            ' the placeholder entry.
            If 0 = ZENLELIXFloorSectionXRefrence(i + 1) Then
                RevitSectionIndex = 0
            Else
                ' The cross-reference selects a name from ZENLELIXFloorSections, and that name's
                ' position in choices picks the combo item.
                RevitSectionIndex = GetSectionNameFromCombo(ZENLELIXFloorSections(ZENLELIXFloorSectionXRefrence(i + 1)), choices)
            End If

            dgv.Rows.Add(ZENLELIXFloorSections(i + 1), cboRevit_Section.Items(RevitSectionIndex))

            Dim cell As DataGridViewCell = dgv(1, dgv.RowCount - 1)
            ' Red marks every row left on the placeholder, whether it was unlinked or its linked
            ' name was not found.
            If RevitSectionIndex = 0 Then
                cell.Style.ForeColor = System.Drawing.Color.Red
            Else
                cell.Style.ForeColor = System.Drawing.Color.Black
            End If

        Next i

    End Sub

    Private Function GetSectionNameFromCombo(ByVal InSectionName As String,
                                     ByVal choices As String()) As Integer
        Dim i As Integer

        For i = 0 To choices.Count - 1
            ' Case-insensitive, first match wins: "slab 6" matches "Slab 6".
            If 0 = String.Compare(InSectionName, choices(i), True) Then
                Return i
            End If
        Next i

        Return 0
    End Function

    Private currentList1() As String
    Private Sub FillCurrentList()
        ' An empty grid leaves one unused slot, so ChangeCurrentList's loop from 1 to UBound runs
        ' zero times.
        ReDim currentList1(0)

        If dgv.Rows.Count < 1 Then
            Exit Sub
        End If
        ' Slot 0 is unused, and grid row i is stored at i+1. For example, 3 rows give slots 0 to
        ' 3.
        ReDim currentList1(dgv.Rows.Count)

        For i = 0 To dgv.Rows.Count - 1
            currentList1(i + 1) = dgv("cboRevit_Section", i).Value.ToString
        Next
    End Sub

    Private finalList1() As String
    Private Sub FillFinalList()
        ReDim finalList1(0)

        If dgv.Rows.Count < 1 Then
            Exit Sub
        End If
        ReDim finalList1(dgv.Rows.Count)

        For i = 0 To dgv.Rows.Count - 1
            finalList1(i + 1) = dgv("cboRevit_Section", i).Value.ToString
        Next
    End Sub

    Private Sub ChangeCurrentList()
        Dim i As Integer

        FillFinalList()

        ' i is the 1-based section number passed on, so grid row 0 is compared at i = 1.
        For i = 1 To UBound(currentList1)
            If currentList1(i) <> finalList1(i) Then
                ChangeZENLELIXFloorSectionFamilyPointer(i, currentList1(i), finalList1(i))
            End If
        Next

    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object,
                           ByVal e As System.EventArgs) Handles cmdOK.Click
        ChangeCurrentList()
        ' Changes are applied before DoFormOK so that they take effect before the form is
        ' dismissed.
        DoFormOK(Me)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object,
                               ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closing here skips ChangeCurrentList, so the grid edits are discarded.
        Me.Close()
    End Sub

    Private Sub InitGrid()

        dgv.Columns("ETABS_Section").Width = 196
        dgv.Columns("cboRevit_Section").Width = 196

        dgv.Columns("ETABS_Section").SortMode = DataGridViewColumnSortMode.NotSortable
        dgv.Columns("cboRevit_Section").SortMode = DataGridViewColumnSortMode.NotSortable

    End Sub

    ''' <summary>
    ''' The fixed placeholder comes first, followed by the project's floor type names, and FillData
    ''' relies on the placeholder being at index 0.
    ''' </summary>
    Private Function GetFloorSectionsForCboBox() As String()
        Dim tempFloorSections As New List(Of String)
        tempFloorSections.Add("Create Revit Structure equivalent")
        tempFloorSections.AddRange(RevitDBUtils.RetrieveProjectFloorTypeNames)

        GetFloorSectionsForCboBox = tempFloorSections.ToArray
    End Function

End Class
