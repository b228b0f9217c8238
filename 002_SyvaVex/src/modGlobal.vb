Imports Autodesk.Revit
Imports System.IO
Imports System.Reflection
Imports System.Globalization


Module modGlobal

    Friend VendorAns As Double = 906
    Friend MP As Double = 1208

    Public Const ZENLELIX_Name As String = "Example Engineering Software"

    Public Structure MEMORYSTATUS
        Dim dwLength As Integer
        Dim dwMemoryLoad As Integer
        Dim dwTotalPhys As Integer
        Dim dwAvailPhys As Integer
        Dim dwTotalPageFile As Integer
        Dim dwAvailPageFile As Integer
        Dim dwTotalVirtual As Integer
        Dim dwAvailVirtual As Integer
    End Structure

    Public Declare Sub GlobalMemoryStatus Lib "kernel32" (ByRef lpmstMemStat As MEMORYSTATUS)
    Public Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Integer
    Public Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Integer) As Integer

    Public Const VER_PLATFORM_WIN32_NT As Integer = 2
    Public Const VER_PLATFORM_WIN32_WINDOWS As Integer = 1

    Public ExecutableFilePath As String
    Public Const LEVEL_NONLINEAR As Short = 1
    Public Const LICENSE_NONLINEAR As Short = LEVEL_NONLINEAR
    Public Const NumberProgramLevels As Short = 1
    Public ProgramLevel As Long
    ''' <summary>
    ''' Indices 0 and 1 exist; only 1 is assigned.
    ''' </summary>
    Public ProgramLevelName(NumberProgramLevels) As String

    Public FormCancelled As Boolean
    Public RevitSelectionAvailable As Boolean
    Public DoRevitSelectedItemsOnly As Boolean
    Public pApplication As Autodesk.Revit.UI.UIApplication


    Public Function GetFormCancelled() As Boolean
        Return FormCancelled
    End Function

    Public Sub SetFormCancelled(ByVal b As Boolean)
        FormCancelled = b
    End Sub


    Public Sub SetRevitApplication(ByRef pApp As Autodesk.Revit.UI.UIApplication)
        pApplication = pApp
    End Sub

    Public Sub InitializeLevel()
        'Set PathName/filename
        ExecutableFilePath = My.Application.Info.DirectoryPath
        ' The trailing backslash lets LoadDLL append a bare file name, as in "C:\Addin\" &
        ' "x.dll".
        If Right$(ExecutableFilePath, 1) <> "\" Then
            ExecutableFilePath = ExecutableFilePath & "\"
        End If

        'Set program level names
        ProgramLevelName(1) = " "


        'Check on importer/exporter license
        MainLM()

    End Sub

    ''' <summary>
    ''' Returns False with hDLL = 0 when loading fails. A nonzero handle belongs to the caller and
    ''' is released with FreeLibrary.
    ''' </summary>
    Public Function LoadDLL(ByVal DLL As String, ByRef hDLL As Integer, Optional ByVal bSilent As Boolean = False) As Boolean

        Dim FileNameDLL As String = ""
        Dim bIsLoaded = False
        'Set the filename/path
        FileNameDLL = ExecutableFilePath & DLL

        'Load the file
        hDLL = LoadLibrary(FileNameDLL)

        'Check the results
        If hDLL = 0 Then
            If (Not bSilent) Then
                MsgBox("File " & FileNameDLL & " Not Found!!", MsgBoxStyle.Critical)
            End If
        Else
            bIsLoaded = True
        End If

        Return bIsLoaded
    End Function

    Public Sub CheckOnLicense()
        ' No handle or a pending licence error leaves KeyFound and ErrorNum untouched. Any runtime
        ' error here goes on to the next statement instead of stopping the check.
        On Error Resume Next
        If (LMHandle = 0) Then Exit Sub
        If (LMLicense.LMError) Then Exit Sub

        ' Each failure branch clears KeyFound and skips the expiry warnings. A lost daemon
        ' connection (50) is checked first, so it keeps its own error number. Otherwise a day
        ' count below 0 or above 750 is treated as key not found (30).
        If (LMLicense.ErrorNum = 50) Then 'Connection with Vendor Daemon Lost
            KeyFound = False
        ElseIf (LMLicense.NumberDaysLeft < 0 Or LMLicense.NumberDaysLeft > 750) Then
            '  this is a work around!!!! new version of sentinel
            LMLicense.ErrorNum = 30 'Key Not Found
            KeyFound = False
        ElseIf ((LMLicense.TypeOfLicense <> LICENSE_NONLINEAR) And Not LMLicense.Locked) Then
            LMLicense.ErrorNum = 40 'Product Not Authorized
            KeyFound = False
        Else
            ' Trial licences show the message form on every check. Network and standalone warn
            ' under 30 days left, and commuter under 5, only while ShowMessage is set. At or above
            ' the limit the flag is set back to True, so the warning returns once the count drops.
            Select Case TypeOfLicense
                Case "Trial Standalone", "Trial Network"
                    Dim OpenNewForm As New MiscMsgForm
                    OpenNewForm.ShowDialog()
                    OpenNewForm.Dispose()
                Case "Network", "Standalone"
                    If LMLicense.NumberDaysLeft < 30 Then
                        If LMLicense.ShowMessage Then
                            Dim OpenNewForm As New MiscMsgForm
                            OpenNewForm.ShowDialog()
                            OpenNewForm.Dispose()
                        End If
                    Else
                        LMLicense.ShowMessage = True
                    End If
                Case "Commuter"
                    If LMLicense.NumberDaysLeft < 5 Then
                        If LMLicense.ShowMessage Then
                            Dim OpenNewForm As New MiscMsgForm
                            OpenNewForm.ShowDialog()
                            OpenNewForm.Dispose()
                        End If
                    Else
                        LMLicense.ShowMessage = True
                    End If

            End Select

        End If

    End Sub

    Public Function GetThisDLLPath() As String
        Return Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' Trimming first and using the invariant culture keep comparisons the same whatever the user's
    ''' locale is.
    ''' </summary>
    Friend Function UCASEX(ByVal name As String) As String
        Dim t As String
        t = Trim$(name)
        Return t.ToUpper(CultureInfo.InvariantCulture)
    End Function

    ' this is used to automatically hit the “OK” button when a Dialog box with help id -1 is encountered
    Public Sub AddDialogBoxEvent(ByVal sender As Object, ByVal e As Autodesk.Revit.UI.Events.DialogBoxShowingEventArgs)
        Dim iD As Integer
        iD = e.HelpId

        Select Case iD
            Case -1
                ' Only HelpId -1 is overridden. Every other Revit dialog is left for the user to
                ' answer.
                e.OverrideResult(1001)
        End Select

    End Sub

#Region "Form Making/Saving"

    Public Sub CenterForm(ByRef X As System.Windows.Forms.Form)
        ' Integer division on the primary screen, e.g. width 1920 and form 600 give Left 660.
        X.Left = (Screen.PrimaryScreen.Bounds.Width - X.Width) \ 2
        X.Top = (Screen.PrimaryScreen.Bounds.Height - X.Height) \ 2
    End Sub

    Public Sub DoFormOK(ByRef FormName As System.Windows.Forms.Form)
        FormName.Close()
        FormCancelled = False
    End Sub

    Public Sub LoadAboutForm()
        Dim OpenNewForm As New frmAbout
        OpenNewForm.ShowDialog()
        OpenNewForm.Dispose()
    End Sub


#End Region

#Region "Error Handling"

    Public Sub OverAllGlobalError(ByVal e As Exception, ByVal operationName As String)
        ' this is the last ditch when running a function and we get an exception.
        ' the goals is to do minimum here. a.k.a: not rely on anything that is not 
        ' present at the time of this error occuring 
        ' if code cannot run in this call, just ignore it. do not call MsgBox here 
        ' because in a test environment, you will work through a 1000 yes/no messages
        ' when running a macro. This should only being executed once. 
        ' we do not want to loose the error message. Logfile, create if not already created 

        ' at the time of error, global definitions possibly not made yet 
        ' add a message if possible 
        Try
            ' Each step has its own Try, so one failure never stops the later ones. The warning is
            ' added before the log is closed, the XML is written before its file is closed, and
            ' the licence is released last.
            AddWarning(e.Message, 0, operationName)
        Catch
        End Try

        Try
            CloseLogFile()
        Catch
        End Try

        ' xml file - create, write, close 
        Try
            WriteXMLElements()
        Catch
        End Try

        Try
            CloseXMLFile()
        Catch
        End Try

        Try
            ReleaseLicense()
        Catch
        End Try


    End Sub

#End Region

#Region "File Open/Save Dialog"

    Public Function SetExportEXRDialog(ByVal revitModelFilename As String) As String
        Dim filename As String = ""
        Dim fileDia As New System.Windows.Forms.SaveFileDialog
        If Not String.IsNullOrEmpty(revitModelFilename) Then
            fileDia.InitialDirectory = Path.GetDirectoryName(revitModelFilename)
        End If
        fileDia.FileName = GuessExrFileName(revitModelFilename)
        fileDia.DefaultExt = ""
        fileDia.Title = "Save EXR File"
        fileDia.Filter = "Etabs Revit Structure Exchange Files (*.exr)|*.exr"
        ' An empty string means the user cancelled.
        If fileDia.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            fileDia.Dispose()
            Return ""
        End If
        filename = fileDia.FileName
        fileDia.Dispose()
        Return filename

    End Function

    Private Function GuessExrFileName(ByVal revitmodelFilename As String) As String
        ' UCASEX makes the extension test case-insensitive, so "C:\m\Tower.rvt" gives
        ' "C:\m\Tower.exr". An empty or other name gives "Untitled".
        If UCASEX(Right(revitmodelFilename, 4)) = ".RVT" Then
            Return Mid(revitmodelFilename, 1, Len(revitmodelFilename) - 4) & ".exr"
        Else
            Return "Untitled"
        End If
    End Function

    Public Function ImportEXRDialog(ByVal revitModelFilename As String) As String
        Dim filename As String = ""
        Dim fileDia As New System.Windows.Forms.OpenFileDialog
        Dim result As Boolean
        fileDia.DefaultExt = ""
        fileDia.Title = "Open EXR File"
        fileDia.Filter = "Etabs Revit Structure Exchange Files (*.EXR)|*.EXR"
        If Not String.IsNullOrEmpty(revitModelFilename) Then
            fileDia.InitialDirectory = Path.GetDirectoryName(revitModelFilename)
        End If
        ' The result is kept so the dialog can be disposed before the branch.
        result = fileDia.ShowDialog() = Windows.Forms.DialogResult.OK
        fileDia.Dispose()
        If result Then
            filename = fileDia.FileName
            Return filename
        Else
            Return ""
        End If

    End Function

#End Region

End Module
