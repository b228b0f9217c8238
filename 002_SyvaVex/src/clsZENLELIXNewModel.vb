Imports System
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes

'_____________________________________________________________________________________________________________________
<Transaction(TransactionMode.Automatic)> _
<Regeneration(RegenerationOption.Manual)> _
<System.Runtime.InteropServices.Guid("89F7AB6D-05AB-4b3e-97BD-6BB96030E96D")> _
Public Class clsZENLELIXNewModel
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Imports an ETABS, SAFE or SAP2000 model into the project as new: the shared start with the
    ''' licence check, then the import that Class2 also runs, adding the model's elements.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal unused As ElementSet) As Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Return Class5.RunCommand(commandData, "create new Revit Structure project", _
                                 Function() ImportFromEXR(commandData, True))
    End Function

End Class
'_____________________________________________________________________________________________________________________
