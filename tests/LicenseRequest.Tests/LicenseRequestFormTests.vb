' The form as the program opens it (run under Xvfb). The program's types are Friend, so they are
' reached by reflection from the LicenseRequest assembly.
Public Class LicenseRequestFormTests

    ''' <summary>
    ''' The program's types are Friend, so each one is fetched by its full name from the assembly
    ''' loaded here.
    ''' </summary>
    Private Shared ReadOnly Program As Assembly = Assembly.Load("LicenseRequest")
    ''' <summary>
    ''' General's members are invoked as Shared, with Nothing as the target, in both
    ''' LoadShowsTheMachineCodeOnly and MissingLsapiw32IsReported.
    ''' </summary>
    Private Shared ReadOnly General As Type = Program.GetType("LicenseRequest.General")

    ''' <summary>
    ''' Show raises the form's Load event, and the tests read the state that Load leaves behind;
    ''' each test disposes the form itself or expects a click to do so.
    ''' </summary>
    Private Shared Function OpenForm() As Form
        Dim form = CType(Activator.CreateInstance(Program.GetType("LicenseRequest.LicenseRequestForm")), Form)
        form.Show()
        Return form
    End Function

    ''' <summary>
    ''' Find with searchAllChildren True also looks inside nested containers; indexing (0) throws
    ''' when no control has that name.
    ''' </summary>
    Private Shared Function Ctl(form As Form, name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    <Fact>
    Public Sub LoadShowsTheMachineCodeOnly()
        Dim form = OpenForm()
        Dim lockID As UInteger
        ' The code that General.LockingInfo returns for &H3010 must be the part of txtMachine
        ' after its last dash.
        Dim code = CStr(General.GetMethod("LockingInfo").Invoke(Nothing, {&H3010, lockID}))
        ' An upper-case hex prefix, one dash, then exactly 16 upper-case hex digits.
        Assert.Matches("^[0-9A-F]+-[0-9A-F]{16}$", Ctl(form, "txtMachine").Text)
        Assert.EndsWith("-" & code, Ctl(form, "txtMachine").Text)
        Assert.True(CType(Ctl(form, "rbMachine"), RadioButton).Checked)
        Assert.True(Ctl(form, "cmdWeb").Enabled)
        ' With no key found, the USB path shows this text and its radio button is disabled, so the
        ' machine code is the only choice.
        Assert.Equal("Key not attached or Key Driver not installed.", Ctl(form, "txtUSB").Text)
        Assert.False(Ctl(form, "rbUSB").Enabled)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub LoadCopiesTheCodeToTheClipboard()
        Dim form = OpenForm()
        Assert.Equal(Ctl(form, "txtMachine").Text, Clipboard.GetText())
        form.Dispose()
    End Sub

    <Fact>
    Public Sub WebFormHandsTheCodeToTheUrlOpener()
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Dim opener = Path.Combine(dir, "xdg-open")
        ' The script writes its first argument, the URL it was asked to open, to a file named url
        ' in the same temporary folder.
        File.WriteAllText(opener, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & dir & "/url""" & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & opener).WaitForExit()
        ' Putting the folder first on PATH means a lookup of xdg-open finds this script before any
        ' system copy.
        Environment.SetEnvironmentVariable("PATH", dir & ":" & Environment.GetEnvironmentVariable("PATH"))

        Dim form = OpenForm()
        Dim code = Ctl(form, "txtMachine").Text
        CType(Ctl(form, "cmdWeb"), Button).PerformClick()
        Dim url = Path.Combine(dir, "url")
        ' The script runs in another process, so this polls for up to 50 × 100 ms = 5 s; a
        ' non-empty check is needed because the file can exist before echo has written to it.
        For i = 1 To 50
            If File.Exists(url) AndAlso File.ReadAllText(url).Length > 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("http://www.licensing-vendor.example/licensing/license-request-8.5?code_type=machine&lock_code=" & code,
                     File.ReadAllText(url).Trim())
        ' Clicking cmdWeb also closes and disposes the form.
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub MissingLsapiw32IsReported()
        ' The folder is never created, and it ends in a backslash because ExecutableFilePath is
        ' joined directly to the DLL name, as the expected message shows.
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "\"
        Dim shown As String = Nothing
        ' The message box is modal, so the WinForms timer ticks inside its message loop; the tick
        ' reads Mono's private msgbox_text field and then closes the box.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.GetType().Name = "MessageBoxForm" Then
                        shown = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                        f.Close()
                        timer.Stop()
                        Exit For
                    End If
                Next
            End Sub
        timer.Start()
        General.GetField("ExecutableFilePath").SetValue(Nothing, dir)
        ' The second element is passed through the args array and must come back as 0 after
        ' starting at 7.
        Dim args As Object() = {"lsapiw32.dll", 7, False}
        Assert.False(CBool(General.GetMethod("LoadDLL").Invoke(Nothing, args)))
        Assert.Equal(0, args(1))
        Assert.Equal("File " & dir & "lsapiw32.dll Not Found!!", shown)
    End Sub

End Class
