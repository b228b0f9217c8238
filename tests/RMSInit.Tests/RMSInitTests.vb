' Runs RMSInit.exe as the README starts it: in a folder holding RMSInits and the stand-in DLLs,
' with its own licence persistence (XDG_DATA_HOME) so that each test starts uninitialised.
Public Class RMSInitTests

    ''' <summary>
    ''' The base directory holds RMSInit.exe and the DLLs that Run copies into the working folder.
    ''' </summary>
    Private ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own fresh folder.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    ''' <summary>
    ''' The exe stays in Bin while the working directory is Dir, so RMSInits, the DLLs and
    ''' InitMessage.log all come from or go to Dir; reading the log throws if none was written.
    ''' </summary>
    Private Function Run(ParamArray files As String()) As String
        Directory.CreateDirectory(Dir)
        For Each f In files
            File.Copy(Path.Combine(Bin, f), Path.Combine(Dir, f))
        Next
        Dim psi As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(Bin, "RMSInit.exe") & """")
        psi.UseShellExecute = False
        psi.WorkingDirectory = Dir
        ' MONO_IOMAP=all lets Mono resolve Windows-style paths and case differences against the
        ' real files.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("XDG_DATA_HOME") = Dir
        Diagnostics.Process.Start(psi).WaitForExit()
        Return File.ReadAllText(Path.Combine(Dir, "InitMessage.log"))
    End Function

    Private Sub WriteInits()
        Directory.CreateDirectory(Dir)
        ' Each line has three fields, and the second and third reappear in the log as Feature and
        ' Version.
        File.WriteAllText(Path.Combine(Dir, "RMSInits"), "8Q2 CSIxR 2015" & vbLf & "7Z1 CSIxE 2016" & vbLf)
    End Sub

    <Fact>
    Public Sub InitialisesEachListedFeature()
        WriteInits()
        Dim log = Run("lsapiw32.dll", "lsinit32.dll")
        Assert.Contains("Initialization Succeeded.   Feature CSIxR Version 2015.", log)
        Assert.Contains("Initialization Succeeded.   Feature CSIxE Version 2016.", log)
    End Sub

    <Fact>
    Public Sub SecondRunReportsAlreadyDone()
        WriteInits()
        Run("lsapiw32.dll", "lsinit32.dll")
        ' File.Copy does not overwrite, so the first run's DLLs must be removed before Run copies
        ' them again.
        File.Delete(Path.Combine(Dir, "lsapiw32.dll"))
        File.Delete(Path.Combine(Dir, "lsinit32.dll"))
        Dim log = Run("lsapiw32.dll", "lsinit32.dll")
        Assert.DoesNotContain("Succeeded", log)
        Assert.Contains("API sntlInitStandaloneSystem call fail with Error-code: 8" & Environment.NewLine &
                        "Initilization already done.  Feature CSIxE Version 2016.", log)
    End Sub

    <Fact>
    Public Sub MissingRMSInitsIsLogged()
        ' Without RMSInits, the log holds only this line, ending in CR LF.
        Assert.Equal("Data File RMSInits is missing. " & vbCrLf, Run("lsapiw32.dll", "lsinit32.dll"))
    End Sub

    <Fact>
    Public Sub MissingDllStopsTheRun()
        WriteInits()
        ' The missing library is reported by its full path, made of Dir, a backslash and the file
        ' name.
        Assert.Equal(Dir & "\lsinit32.dll is missing. " & vbCrLf, Run("lsapiw32.dll"))
    End Sub

End Class
