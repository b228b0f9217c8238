Imports System
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes

'_____________________________________________________________________________________________________________________
<Transaction(TransactionMode.Automatic)> _
<Regeneration(RegenerationOption.Manual)> _
<System.Runtime.InteropServices.Guid("ECC8D01F-5175-4b9e-85BB-F7290E639050")> _
Public Class Class2
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Updates the project from an ETABS or SAFE model: the shared start with the licence check,
    ''' then the import that clsZENLELIXNewModel also runs, updating the project's elements.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal unused As ElementSet) As Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Return Class5.RunCommand(commandData, "update Revit Structure project", _
                                 Function() ImportFromEXR(commandData, False))
    End Function

End Class
'_____________________________________________________________________________________________________________________
