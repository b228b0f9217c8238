Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>The export command from the host: it stops at the licence check.</summary>
<Collection("SyvaVex")>
Public Class Class5Tests

    <Fact>
    Public Sub ExecuteShowsTheLicenceErrorAndOpensNothing()
        ' A unique folder lets the final GetFiles check see only what this run wrote beside
        ' Model.rvt.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "syvavex-c5-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim host As New Autodesk.Revit.ApplicationServices.Application("2015", "2015", "stand-in", Autodesk.Revit.ApplicationServices.LanguageType.English_USA)
        Dim document As New Document("Model", Path.Combine(folder, "Model.rvt"))
        document.Create.NewLevel(10.0)
        Dim uiApplication As New UIApplication(host) With {.ActiveUIDocument = New UIDocument(document)}

        Dim result As Result = Result.Failed
        Dim message As String = ""
        ' Execute runs inside AnswerMessageBoxes, which presses OK on each box and collects their
        ' texts; result and message are set inside the lambda.
        Dim texts = Dialogs.AnswerMessageBoxes(Sub() result = New SyvaVex.Class5().Execute(New ExternalCommandData(uiApplication), message, New ElementSet()))

        ' Execute reports Succeeded even though the licence check fails, and it shows exactly one
        ' message.
        Assert.Equal(Result.Succeeded, result)
        Assert.Equal({"Standalone license not found and general broadcast for a Network license failed."}, texts)
        Assert.Empty(Directory.GetFiles(folder))
        ' No licence handle is held after the failed check.
        Assert.Equal(0, SyvaVex.LMHandle)
        Directory.Delete(folder, True)
    End Sub
End Class
