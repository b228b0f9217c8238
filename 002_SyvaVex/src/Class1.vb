Imports System
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes

'_____________________________________________________________________________________________________________________
<Transaction(TransactionMode.Automatic)> _
<Regeneration(RegenerationOption.Manual)> _
<System.Runtime.InteropServices.Guid("CB874490-D764-4B85-8A5F-D5C5B9D1107A")> _
Public Class Class1
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Exports to create a new model: the shared start with the licence check, then the export
    ''' that Class5 runs, not updating, so that a selection also carries every level and the load
    ''' cases its loads need.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal unused As ElementSet) As Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Return Class5.RunCommand(commandData, "create new ETABS model", _
                                 Function() Class5.ExportToETABS(commandData, False, "Export to Create New ETABS SAFE or SAP2000 Model", "exported to create new ETABS model", "create new ETABS model"))
    End Function

End Class
'_____________________________________________________________________________________________________________________
