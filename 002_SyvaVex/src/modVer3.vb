' Writes the module-wide AutoDeskModel structure to an already open file number as one fixed-order
' stream: the version number, the version text, four flag fields, thirteen collection counts, and
' then each collection's records in that same order. Nothing in the stream marks where a field
' begins, so a reader must take the fields back in exactly this order and with the same types.
' Most blocks pair each record with an object number kept in a parallel array.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module modVer3

    ''' <summary>
    ''' Module-wide model state that SaveAutoDeskModel serialises. Its arrays are read from index 1
    ''' up to the matching Number count, so each array must be dimensioned at least that large or
    ''' the loops will go out of bounds.
    ''' </summary>
    Public AutoDeskModel As S_AutoDeskModel

    Public Sub SaveAutoDeskModel(ByRef fn As Integer)

        ' The version text is copied into this structure and written as that record, rather than
        ' as a bare string.
        Dim strRecord As strString
        Dim n As Integer

        FilePut(fn, AutoDeskModel.VersionNo)
        strRecord.textValue = AutoDeskModel.Version
        FilePut(fn, strRecord)
        FilePut(fn, AutoDeskModel.ModelAvailable)
        FilePut(fn, AutoDeskModel.IsRevitModelAvailable)
        FilePut(fn, AutoDeskModel.IsUpdatingETABSModel)
        FilePut(fn, AutoDeskModel.SelectedObjectOnly)
        ' All thirteen counts go out before any records, so a reader knows how many records each
        ' later block holds. A count of 0 makes its loop below run no times, so that block writes
        ' nothing.
        FilePut(fn, AutoDeskModel.NumberRevitLevels)
        FilePut(fn, AutoDeskModel.NumberRevitLines)
        FilePut(fn, AutoDeskModel.NumberRevitWalls)
        FilePut(fn, AutoDeskModel.NumberRevitGrids)
        FilePut(fn, AutoDeskModel.NumberRevitFloors)
        FilePut(fn, AutoDeskModel.NumberRevitFootings)
        FilePut(fn, AutoDeskModel.NumberRevitArcs)
        FilePut(fn, AutoDeskModel.NumberRevitMaterials)
        FilePut(fn, AutoDeskModel.NumberRevitLoadCases)
        FilePut(fn, AutoDeskModel.NumberRevitLoadCombos)
        FilePut(fn, AutoDeskModel.NumberRevitPointLoads)
        FilePut(fn, AutoDeskModel.NumberRevitLineLoads)
        FilePut(fn, AutoDeskModel.NumberRevitAreaLoads)

        For n = 1 To AutoDeskModel.NumberRevitLevels
            FilePut(fn, AutoDeskModel.RevitLevels(n))
            FilePut(fn, AutoDeskModel.StoryObjectNo(n))
        Next n

        For n = 1 To AutoDeskModel.NumberRevitLines
            FilePut(fn, AutoDeskModel.RevitLines(n))
            ' Each record is followed by its object number (0 from the host's side), as walls
            ' through area loads are; grids and footings get a 0.
            FilePut(fn, AutoDeskModel.LineObjectNo(n))
        Next n

        For n = 1 To AutoDeskModel.NumberRevitWalls
            FilePut(fn, AutoDeskModel.RevitWalls(n))
            FilePut(fn, AutoDeskModel.WallAreaObjectNo(n))
        Next n

        For n = 1 To AutoDeskModel.NumberRevitGrids
            FilePut(fn, AutoDeskModel.RevitGrids(n))
            ' The literal 0 goes out as an Integer, so each grid takes the same record-then-number
            ' shape as the blocks around it.
            FilePut(fn, 0)
        Next n

        For n = 1 To AutoDeskModel.NumberRevitFloors
            FilePut(fn, AutoDeskModel.RevitFloors(n))
            FilePut(fn, AutoDeskModel.FloorAreaObjectNo(n))
        Next n

        For n = 1 To AutoDeskModel.NumberRevitFootings
            FilePut(fn, AutoDeskModel.RevitFootings(n))
            FilePut(fn, 0)
        Next n

        ' Arcs are the only block written without a trailing number, so this block is just the arc
        ' records back to back.
        For n = 1 To AutoDeskModel.NumberRevitArcs
            FilePut(fn, AutoDeskModel.RevitArcs(n))
        Next n

        For n = 1 To AutoDeskModel.NumberRevitMaterials
            FilePut(fn, AutoDeskModel.RevitMaterials(n))
            FilePut(fn, AutoDeskModel.MaterialObjectNo(n))
        Next n

        For n = 1 To AutoDeskModel.NumberRevitLoadCases
            FilePut(fn, AutoDeskModel.RevitLoadCases(n))
            FilePut(fn, AutoDeskModel.LoadCaseObjectNo(n))
        Next n

        For n = 1 To AutoDeskModel.NumberRevitLoadCombos
            FilePut(fn, AutoDeskModel.RevitLoadCombos(n))
            FilePut(fn, AutoDeskModel.LoadComboObjectNo(n))
        Next n

        For n = 1 To AutoDeskModel.NumberRevitPointLoads
            FilePut(fn, AutoDeskModel.RevitPointLoads(n))
            FilePut(fn, AutoDeskModel.PointLoadObjectNo(n))
        Next n

        For n = 1 To AutoDeskModel.NumberRevitLineLoads
            FilePut(fn, AutoDeskModel.RevitLineLoads(n))
            FilePut(fn, AutoDeskModel.LineLoadObjectNo(n))
        Next n

        For n = 1 To AutoDeskModel.NumberRevitAreaLoads
            FilePut(fn, AutoDeskModel.RevitAreaLoads(n))
            FilePut(fn, AutoDeskModel.AreaLoadObjectNo(n))
        Next n

    End Sub

End Module
