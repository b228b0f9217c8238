' Initializes Sentinel RMS standalone licensing for a list of features read from a text file, and
' logs each outcome to a log file in the current directory. Main sets the shared directory and log
' path, deletes any earlier log, and loads two DLLs from that directory, stopping if either is
' missing. It then reads the list into a module-level array and calls sntlInitStandaloneSystem
' once per entry. A successful call writes a success line; an RMS initialization exception is
' turned into readable text by HandleRMSInitError. All log writes go through WriteErrorLog, which
' relies on LogFileName being set first.
Imports SentinelRMSCore
Imports SentinelRMSInit
Imports Microsoft.VisualBasic.FileIO.FileSystem
Module MainModule

    Private Const LS_INSUFFICIENTUNITS As UInt32 = &HC8000802UI
    Private Const LS_NOLICENSESAVAILABLE As UInt32 = &HC8000806UI
    Private Const LS_LICENSE_EXPIRED As UInt32 = &HC800080DUI

    'Constants used are defined in VLCompatability.h
    ' ////////////////////////////////////////////////////////////////////////////////////////////////
    ' Error Codes With LVError
    '
    ' Bit #        39                 23                  7              0
    '              |   4 bits MSB     |   8 bits MID    | 8 bits LSB   |
    '              +--------+--------+--------+--------+--------+--------+
    '              |SSSSSSSS|FFFFFFFF|FFFFFFFF|RRRRRRRR|EEEEEEEE|EEEEEEEE|
    '              +--------+--------+--------+--------+--------+--------+
    '
    ' S : 4 Bits Severity - 
    '                FAIL  - 0x0 - Function fails with Failure Code    'Failure Code Handler
    '                PASS  - 0x0 - Function is success.
    '                WARN  - 0x1 - Function returns warning -Information only.
    '                       Success returned with additional information
    '
    ' F  : 12 Bits Failure Code - With respective FAILURE & WARN Severity.  -  '12 Bit Failure
    ' R  : 8 Bits Reserved - For future use.
    ' E  : 16 Bits - (With FAIL Severity) OS ERROR CODE 
    '                               (OR)
    '                (With WARN Severity) API ERROR SUBCODE 
    '
    '=================================================================

    ' LVERROR Errors
    Private Const ERR_KEY_INFO_SUCCESS As Integer = &H0
    ''' <summary>
    ''' Each failure code below is a single distinct bit, but HandleRMSInitError compares codes by
    ''' equality, so a code with two bits set gets the exception's own message instead.
    ''' </summary>
    Private Const ERR_INVALID_INPUT As Integer = &H1
    Private Const ERR_INIT_LIB_FAIL As Integer = &H2
    Private Const ERR_INIT_INFO_EXISTS As Integer = &H8
    Private Const ERR_INIT_SEC_FAIL As Integer = &H10
    Private Const ERR_INIT_KEY_FAIL As Integer = &H20
    Private Const ERR_INIT_KEY_SEC_FAIL As Integer = &H40
    Private Const ERR_INIT_OPEN_KEY_FAIL As Integer = &H80
    Private Const ERR_INIT_SET_VALUE_FAIL As Integer = &H100
    Private Const ERR_INIT_QUERY_FAIL As Integer = &H200
    Private Const ERR_INIT_FILE_FAIL As Integer = &H400
    Private Const ERR_INIT_FILE_OPEN_FAIL As Integer = &H800
    Private Const ERR_INIT_FILE_WRITE_FAIL As Integer = &H1000
    Private Const ERR_INIT_FILE_SEC_FAIL As Integer = &H2000
    Private Const ERR_EXCEPTION_OCCURED As Integer = &H4000
    Private Const ERR_INIT_FILE_INFO_EXISTS As Integer = &H8000
    Private Const ERR_INTERNAL_FAIL As Integer = &H10000
    Private Const ERR_INSUFFICIENT_PERMISIONS As Integer = &H20000
    Private Const ERR_TAMPER_DETECTED As Integer = &H40000
    Private Const ERR_INIT_PATH_FAILED As Integer = &H80000
    Private Const ERR_INIT_FILE_READ_FAIL As Integer = &H100000
    Private Const ERR_NORESOURCES As Integer = &H200000
    Private Const ERR_LOCK_ERROR As Integer = &H400000
    Private Const ERR_INIT_CONFIG_FAIL As Integer = &H800000
    Private Const ERR_TIME_TAMPER_INIT_FAIL As Integer = &H10000000
    Private Const ERR_COMMUTER_PRS_INIT_FAIL As Integer = &H20000000
    Private Const ERR_GRACE_PRS_INIT_FAIL As Integer = &H40000000
    Private Const ERR_TRIAL_INIT_FAIL As Integer = &H80000000
    Private Const ERR_STDRVK_INIT_FAIL As Long = &HF0000000L
    Private Const ERR_CONSUME_INIT_FAIL As Integer = &H1000000
    ''' <summary>
    ''' Sum of the grace and file-creation flag values, giving 0x40000400.
    ''' </summary>
    Private Const ERR_BUT_ALLOW_THIS As Integer = &H40000000 + &H400

    Public Const VLS_OFF = 0               ' Using RMS
    Public Const VLS_ON = 1                ' Using VLS

    ''' <summary>
    ''' One parsed line of the init list, holding its three space-separated fields in file order.
    ''' </summary>
    Public Structure strInitList
        Dim Random As String
        Dim Level As String
        Dim Version As String
    End Structure

    ''' <summary>
    ''' Filled from index 1 upward, so element 0 is never set; NumberInit is the last valid index.
    ''' </summary>
    Public InitList() As strInitList

    Public NumberInit As Integer

    ''' <summary>
    ''' Set once in Main and used to build the paths of the log, the DLLs and the RMSInits file.
    ''' </summary>
    Friend CurrentDirectory As String


    ''' <summary>
    ''' Reassigned from FreeFile on every WriteErrorLog call, so it only holds the handle of the
    ''' current write.
    ''' </summary>
    Friend LogFileNumber As Integer
    Friend LogFileName As String

    ''' <summary>
    ''' Both DLL loads write their handle here, so after Main it holds the second library's handle.
    ''' </summary>
    Friend hdll As Integer
    Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Integer

    Friend Obj_RMSDKCore As New SentinelRMSCore.RMSDKCore()
    Friend Obj_RMSDKInit As New SentinelRMSInit.RMSDKInit()

    ''' <summary>
    ''' The order matters: LogFileName must be set before any LoadDLL call can log, and both DLLs
    ''' must load before the list is read and initialization runs.
    ''' </summary>
    Public Sub Main()
        Dim ret As Boolean

        CurrentDirectory = My.Computer.FileSystem.CurrentDirectory                  'for the system dir
        LogFileName = CurrentDirectory & "\InitMessage.log"

        'Delete the error last error log file
        System.IO.File.Delete(LogFileName)

        'Load Sentinel VLSAPI DLL
        ret = LoadDLL("lsapiw32.dll", hdll)
        ' LoadDLL has already logged the reason, so returning here only ends the run.
        If ret = False Then
            Exit Sub
        End If

        'Load Sentinel VLS Initialization DLL
        ret = LoadDLL("lsinit32.dll", hdll)
        If ret = False Then
            Exit Sub
        End If
        'Read the initialization list from the file
        ReadInitListFile()

        'Initialize the feature based on its version 
        InitializeFeatureVersion()

    End Sub


    ''' <summary>
    ''' Uses a space as the delimiter, so every line needs at least three fields, and the third is
    ''' taken as the version.
    ''' </summary>
    Public Sub ReadInitListFile()
        Dim inFile As String
        Dim strLine
        Dim strResult As String
        Dim strLines() As String

        'Reading the initialization list from an ini file

        inFile = CurrentDirectory & "\RMSInits"

        ' Reset so that repeated calls rebuild the list instead of appending to it.
        NumberInit = 0
        Try
            Using myReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(inFile)
                myReader.TextFieldType = FileIO.FieldType.Delimited
                myReader.SetDelimiters(" ")

                Do While Not myReader.EndOfData
                    Try
                        strLines = myReader.ReadFields()

                        NumberInit = NumberInit + 1
                        ' Growing by one per line keeps the upper bound equal to NumberInit; three
                        ' lines give NumberInit = 3 and bounds 0 to 3.
                        ReDim Preserve InitList(NumberInit)
                        InitList(NumberInit).Random = strLines(0)
                        InitList(NumberInit).Level = strLines(1)
                        InitList(NumberInit).Version = strLines(2)
                    Catch ex As FileIO.MalformedLineException
                        ' A malformed line only shows a message box; the loop keeps reading the
                        ' remaining lines.
                        MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                    End Try
                Loop
            End Using
        Catch ex As Exception
            ' Any other exception, including a missing file, ends the read here with this log
            ' line, and the entries already stored stay in the list.
            WriteErrorLog("Data File RMSInits is missing. ", "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Switches RMS error handling off for the whole loop and restores it only after cleanup, so
    ''' every call in the loop runs in the same mode.
    ''' </summary>
    Public Sub InitializeFeatureVersion()
        Dim err_bytes As UInt32 = 0

        Dim longName As String
        Dim lvstatus As UInt32

        ' Enable both the levels of errors
        lvstatus = 1
        Obj_RMSDKCore.VLSerrorHandle(VLS_OFF)       ' Using RMS

        Dim fname As String
        Dim version As String
        Dim randNo As String

        fname = ""
        version = ""


        ' Runs over the same 1-based range that ReadInitListFile filled; with NumberInit = 0, the
        ' loop body never runs.
        For i = 1 To NumberInit
            Try
                longName = InitList(i).Random
                fname = InitList(i).Level
                version = InitList(i).Version

                ' The fields are assigned to fname and version before the call, so the catch below
                ' logs the entry that failed; the returned value is stored but not examined.
                err_bytes = Obj_RMSDKInit.sntlInitStandaloneSystem(longName, fname, version)
                ' Success is recorded only when the call returns without throwing.
                WriteErrorLog("Initialization Succeeded. ", fname, version)

            Catch ex As SentinelRMSInit.RMSException.RMSLicenseInitializationException
                ' Only this exception type is caught, so any other exception leaves the loop and
                ' skips the cleanup below.
                HandleRMSInitError(ex, fname, version)
            End Try
        Next

        ' Cleanup
        Obj_RMSDKCore.VLScleanup()
        Obj_RMSDKCore.VLSerrorHandle(VLS_ON)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Turns the exception's code into log text and writes one entry for the feature that failed.
    ''' </summary>
    Public Sub HandleRMSInitError(ByVal ex As SentinelRMSInit.RMSException.RMSLicenseInitializationException, _
                                   ByVal featurename As String, ByVal featureVersion As String)
        Dim errString As String
        errString = ""
        Dim errcode As UInt32
        errcode = ex.getErrorCode()
        ' Exact matches only; an unlisted code falls through to the Else branch and uses the
        ' library's own message.
        If errcode = ERR_INVALID_INPUT Then
            errString = "Invalid Input to API."
        ElseIf errcode = ERR_INIT_LIB_FAIL Then
            errString = "Library Initialization Failure."
        ElseIf errcode = ERR_INIT_INFO_EXISTS Then
            errString = "Initilization already done."
        ElseIf errcode = ERR_INIT_SEC_FAIL Then
            errString = "Error creating registry key."
        ElseIf errcode = ERR_INIT_KEY_FAIL Then
            errString = "Error setting registry security for key."
        ElseIf errcode = ERR_INIT_KEY_SEC_FAIL Then
            errString = "Error opening registry key."
        ElseIf errcode = ERR_INIT_OPEN_KEY_FAIL Then
            errString = "Write failure on secure registry."
        ElseIf errcode = ERR_INIT_SET_VALUE_FAIL Then
            errString = "Read failure on secure registry."
        ElseIf errcode = ERR_INIT_QUERY_FAIL Then
            errString = "Error creating file or setting security."
        ElseIf errcode = ERR_INIT_FILE_FAIL Then
            errString = "File creation failure."
        ElseIf errcode = ERR_INIT_FILE_OPEN_FAIL Then
            errString = "File open failure."
        ElseIf errcode = ERR_INIT_FILE_WRITE_FAIL Then
            errString = "Write failure on secure file."
        ElseIf errcode = ERR_INIT_FILE_SEC_FAIL Then
            errString = "Permissions failure on secure file."
        ElseIf errcode = ERR_EXCEPTION_OCCURED Then
            errString = "An exception occurred during execution."
        ElseIf errcode = ERR_INIT_FILE_INFO_EXISTS Then
            errString = "Initialization file information already exists"
        ElseIf errcode = ERR_INTERNAL_FAIL Then
            errString = "An Internal error occurred"
        ElseIf errcode = ERR_INSUFFICIENT_PERMISIONS Then
            errString = "User does not have sufficient permission to do task."
        ElseIf errcode = ERR_INIT_PATH_FAILED Then
            errString = "Error retrieveing persistence database location."
        ElseIf errcode = ERR_INIT_FILE_READ_FAIL Then
            errString = "Error retrieving persistence database location."
        ElseIf errcode = ERR_NORESOURCES Then
            errString = "Failure in obtaining system resources."
        ElseIf errcode = ERR_LOCK_ERROR Then
            errString = "Not able to get resource lock."
        ElseIf errcode = ERR_INIT_CONFIG_FAIL Then
            errString = "Error setting trial persistence file location."
        Else
            ' Fallback message for codes that match none of the constants above.
            errString = ex.getErrorMessage()
        End If
        ' For example, code &H800 (2048) logs "API sntlInitStandaloneSystem call fail with
        ' Error-code: 2048", a newline, then "File open failure." followed by the feature and
        ' version suffix.
        errString = "API sntlInitStandaloneSystem call fail with Error-code: " & ex.getErrorCode() & System.Environment.NewLine & errString
        WriteErrorLog(errString, featurename, featureVersion)
    End Sub

    ''' <summary>
    ''' Appends one line per call, so the log grows across the run after Main's delete.
    ''' </summary>
    Private Sub WriteErrorLog(ByVal message As String, ByVal featurename As String, ByVal featureVersion As String)
        ' Any error in opening or printing jumps to the close label, so the method never raises to
        ' its caller.
        On Error GoTo WriteErrorLog_Error

        LogFileNumber = FreeFile()
        'open file for output
        FileOpen(LogFileNumber, LogFileName, OpenMode.Append)

        ' A feature and version both non-empty give "message  Feature f Version v."; a feature
        ' alone gives no version text; otherwise only the message is written.
        If featurename <> "" And featureVersion <> "" Then
            PrintLine(LogFileNumber, message & "  Feature " & featurename & " Version " & featureVersion & ".")
        ElseIf featurename <> "" And featureVersion = "" Then
            PrintLine(LogFileNumber, message & "  Feature " & featurename)
        Else
            PrintLine(LogFileNumber, message)
        End If

' The normal path also falls through to this label, so the file is closed after every write.
WriteErrorLog_Error:
        FileClose(LogFileNumber)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Builds the full path from CurrentDirectory, checks that the file exists, then loads it, and
    ''' returns True only for a non-zero handle.
    ''' </summary>
    Public Function LoadDLL(ByVal DLL As String, ByRef hDLL As Integer, Optional ByVal bSilent As Boolean = False) As Boolean

        Dim errString As String
        Dim errCode As Integer
        Dim RetValue As Boolean

        RetValue = False
        errString = ""

        'Load the DLL 
        Dim DLLName As String
        DLLName = CurrentDirectory & "\" & DLL

        ' Checking for the file first lets a missing file and a failed load write different log
        ' lines.
        If System.IO.File.Exists(DLLName) Then
            hDLL = LoadLibrary(DLLName)

            ' LoadLibrary returns 0 when the library cannot be loaded.
            If hDLL = 0 Then
                errString = "File " & DLLName & " Not Found!!"

                ' The feature and version arguments are single spaces, not empty strings, so
                ' WriteErrorLog takes its first branch and adds the Feature and Version words with
                ' blank values.
                WriteErrorLog(errString, " ", " ")

            Else
                RetValue = True
            End If
        Else
            WriteErrorLog(DLLName & " is missing. ", "", "")
        End If

        ' Stays False on both failure paths and is only set True after a successful load.
        LoadDLL = RetValue
    End Function

End Module
