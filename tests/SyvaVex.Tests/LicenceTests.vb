Imports SyvaVex

''' <summary>The licence search and its messages. The licence stand-in refuses every request.</summary>
<Collection("SyvaVex")>
Public Class LicenceTests

    ''' <summary>
    ''' The error number the log must record for a refused request.
    ''' </summary>
    Private Const Refused As Long = 3355447302

    <Fact>
    Public Sub EachStageOfTheSearchIsRefused()
        ' A new folder for each run, named with a GUID, keeps this run's library and LMHost.ini
        ' apart from any other.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "syvavex-lm-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' ExecutableFilePath is pointed at this folder below, so the library and LMHost.ini must
        ' sit in it.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "lsapiw64.dll"), Path.Combine(folder, "lsapiw64.dll"))
        ' Two server names, a blank line and padding. The four requests checked below are one
        ' standalone, one per named server and one broadcast, so the blank line adds no request.
        File.WriteAllText(Path.Combine(folder, "LMHost.ini"), "licence-server-1" & vbCrLf & vbCrLf & "  licence-server-2  " & vbCrLf)
        Dim logFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Orbital Design Labs"
        ' Windows accepts forward slashes, so this creates the same folder.
        Directory.CreateDirectory(logFolder.Replace("\", "/"))
        ExecutableFilePath = folder & "\"

        ' Standalone: refused, no handle.
        Assert.False(GetLicense("CSIxR", "2015", "no-net"))
        ' 11 is the error number the standalone stage leaves.
        Assert.Equal(11, LMLicense.ErrorNum)
        Assert.Equal(0, LMHandle)

        ' The whole search: standalone, each server named in LMHost.ini, then broadcast.
        Dim texts = Dialogs.AnswerMessageBoxes(Sub() MainLM())
        Assert.Empty(texts)
        ' After the full search the error number is 10, whose message reports that both standalone
        ' and broadcast failed.
        Assert.Equal(10, LMLicense.ErrorNum)
        Assert.False(KeyFound)
        Assert.Equal(0, LMHandle)

        Dim log As String = File.ReadAllText((logFolder & "\ZENLELIX_SentinelLM.log").Replace("\", "/"))
        Dim tries = log.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.Contains("LSRequest")).ToArray()
        Assert.Equal(4, tries.Length)
        Assert.EndsWith("LSRequest CSIxR 2015 Standalone", tries(0))
        Assert.All(tries.Skip(1), Sub(l) Assert.EndsWith("LSRequest CSIxR 2015 Network", l))
        Assert.Contains("Error # " & Refused, log)

        ' LicenseError shows exactly that message and returns True.
        Assert.Equal({"Standalone license not found and general broadcast for a Network license failed."}, Dialogs.AnswerMessageBoxes(Sub() Assert.True(LicenseError())))
        Directory.Delete(folder, True)
    End Sub

    <Theory>
    <InlineData(0, "Licensing Error!" & vbCrLf & "Unable to get License!")>
    <InlineData(4, "Unable to find a license.  Please check that you have a valid ")>
    <InlineData(10, "Standalone license not found and general broadcast for a Network license failed.")>
    <InlineData(11, "Error # 11")>
    <InlineData(20, "License Update Failed!" & vbCrLf & "Error # 20" & vbCrLf & "Program will terminate.")>
    <InlineData(70, "This License is not supported on a virtual machine.")>
    <InlineData(60, "License Not Recognized!" & vbCrLf & "Error # 60" & vbCrLf & "Program will terminate.")>
    Public Sub LicenseErrorShowsTheMessageOfItsErrorNumber(ByVal errorNum As Integer, ByVal message As String)
        ' The handle, flag and number are set directly, so each case depends only on its error
        ' number.
        LMHandle = 0
        LMLicense.LMError = False
        LMLicense.ErrorNum = errorNum
        Dim shown As Boolean
        Dim texts = Dialogs.AnswerMessageBoxes(Sub() shown = LicenseError())
        Assert.True(shown)
        ' StartsWith is used because some messages continue past the given text, as the one for
        ' error 4 does.
        Assert.StartsWith(message, Assert.Single(texts))
    End Sub
End Class
