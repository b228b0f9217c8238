' Wraps the Sentinel RMS licensing runtime to find, check and release a license for one configured
' feature, and keeps the outcome in module-level state. MainLM clears KeyFound and calls
' SentinelLM, which sets defaults, loads the Sentinel DLLs for the OS bitness, deletes the old log
' and runs LicenseManager. LicenseManager tries a standalone license, then server names from
' LMHost.ini, then a request with an empty server name. It then hands over to LicenseInfo, which
' validates the checked-out feature through GetFeatureInfo and either classifies or releases it.
' LicenseError reads the resulting LMLicense.ErrorNum and LMHandle to show a message box.
Imports SentinelRMSCore
Imports SentinelRMSCore.Structs
Imports System.Runtime.InteropServices

Module modLMInterface

    ' Visual Basic Wrapper for SentinelLM Runtime

    Private Const LS_SUCCESS As Integer = 0

    ' LMHost File Macros
    Private Const VLS_STANDALONE = "no-net"

    ' Error Macros
    Private Const LS_INSUFFICIENTUNITS As UInteger = 3355447298
    Private Const LS_NOLICENSESAVAILABLE As UInteger = 3355447302
    Private Const LS_LICENSE_EXPIRED As UInteger = 3355447309
    Private Const LS_NO_NETWORK As UInteger = 3355447304
    Private Const LS_NORESOURCES As UInteger = 3355447303

    ' Macros used to get lock information
    'Macros used to indicate the lock criterion.
    Friend Const VLS_LOCK_ETHERNET As Integer = &H10S ' ethernet address.
    Friend Const VLS_LOCK_CPU_INFO As Integer = &H1000S ' User Fingerprint.
    ''' <summary>
    ''' GetFeatureInfo matches the parsed locking criterion against
    ''' CInt(Hex$(VLS_LOCK_PORTABLE_SERV)): Hex$ gives "80" and CInt turns that into 80.
    ''' </summary>
    Friend Const VLS_LOCK_PORTABLE_SERV As Integer = &H80S ' USB Node lock.
    Friend Const VLS_LOCK_UUID As Integer = &H2000S ' To support UUID (bootable Linux).

    Friend Const VLS_DEMO_MODE As Integer = 2
    ''' <summary>
    ''' Compared with the feature's death_day; a match makes GetFeatureInfo reject a non-trial
    ''' license with error 90.
    ''' </summary>
    Friend Const VLS_NO_EXPIRATION As Integer = -1

    'OS 64-Bit Flag
    Private OS64Flag As Boolean

    ' License info
    Friend LMLicense As LMLicenseInfo
    ''' <summary>
    ''' LicenseInfo sets this True when ErrorNum ends at 0 and False otherwise; MainLM clears it
    ''' before a run.
    ''' </summary>
    Friend KeyFound As Boolean

    Friend LicenseVersion As String
    Friend TypeOfLicense As String

    ''' <summary>
    ''' Codes stored in LMLicense.TypeOfLicense; GetTypeOfLicense maps them to the display text kept
    ''' in TypeOfLicense.
    ''' </summary>
    Friend Const DemoLicense As Short = 0
    Friend Const TrialLicense As Short = 1
    Friend Const CommuterLicense As Short = 2
    Friend Const NormalLicense As Short = 3

    ' LIST OF AVAILABLE FEATURE LICENSES
    Private NumberFeatures As Long
    ''' <summary>
    ''' Parallel 1-based arrays: index i of FeatureNames, FeatureLevels and LicenseVersions
    ''' describes the same feature, and InitLMConstants leaves slot 0 empty.
    ''' </summary>
    Private FeatureNames() As String
    Private FeatureLevels() As Long  ' Any number can be used to represent a feature
    Private LicenseVersions() As String

    Private VersionNumbers(1) As String

    Private Const NumberVersions As Short = 1

    ' OUTPUT FILE
    Friend LogFileNumber As Integer
    ''' <summary>
    ''' Built by OpenSentinelLMLogFile and appended to by WriteErrorLog.
    ''' </summary>
    Private LogFileName As String
    Private LevelFileName As String
    ''' <summary>
    ''' DefinedServer sets this to the LMHost.ini path when that file exists beside the executable;
    ''' otherwise it is empty.
    ''' </summary>
    Private LmHostFileName As String

    ' NETWORK SERVER
    Private Const NUMBER_OF_SERVERS As Short = 10
    Private Server_List(10) As String
    Private server As String

    ' HANDLE
    Friend LMHandle As Integer

    ' PROGRAM
    Friend FeatureName As String
    Private FeatureVersion As String
    Private Units As UInt32
    Private AllLicensesInUse As Boolean

    ' DEFAULTS
    Private Publisher As String
    Private LS_DEFAULT_UNITS As Integer
    Private VLS_OFF As Integer
    Private VLS_ON As Integer

    ' MODES OF USE
    Private Const STANDALONE_MODE As Short = 1

    ' FUNCTION EXECUTION STATUS
    Private Status As Integer

    ' DLL HINSTANCE
    Private hlSafeNetdll As Integer
    ''' <summary>
    ''' Single core object used for every RMS call; ReleaseLicense sets it to Nothing, after which
    ''' Cleanup's Try absorbs the failing call.
    ''' </summary>
    Private Obj_RMSDKCore As New RMSDKCore

    ' Local Application Data path variable to store log file path
    Public LocalApplicationDataPath As String

    ' Win32 API Structures & Functions
    Public Structure SYSTEM_INFO
        Public dwOemID As Integer
        Public dwPageSize As Integer
        Public lpMinimumApplicationAddress As Integer
        Public lpMaximumApplicationAddress As Integer
        Public dwActiveProcessorMask As Integer
        Public dwNumberOrfProcessors As Integer
        Public dwProcessorType As Integer
        Public dwAllocationGranularity As Integer
        Public dwReserved As Integer
    End Structure

    ''' <summary>
    ''' Outcome of the license search, shared across the module: ErrorNum holds 0 on success, codes
    ''' this module sets (10, 60, 70, 90, 100) or codes from the RMS core. LMError marks that the
    ''' core was reached, and the locking fields are filled only for node-locked licenses.
    ''' </summary>
    Public Structure LMLicenseInfo
        Public ProgramLevelName As String
        Public ServerName As String
        Public NumberDaysLeft As Integer
        Public StartTime As Integer
        Public TypeOfLicense As Integer
        Public ErrorNum As Integer
        Public LMError As Boolean
        Public StandaloneLicense As Boolean
        Public ShowMessage As Boolean
        Public Locked As Boolean
        Public locking_crit As Integer
        Public num_licenses As Integer
        Public locking_code As String
    End Structure


    Private hlRMSdll As Integer
    ''' <summary>
    ''' Returns True when LMHost.ini names a server from which GetLicense obtains any configured
    ''' feature, or when a request leaves ErrorNum at 4. It returns False when the file is absent,
    ''' no line succeeds or reading fails.
    ''' </summary>
    Private Function DefinedServer() As Boolean


        Dim FreeFileNum As String
        Dim i As Short
        Dim textIn As String

        ' An error before the file is open jumps to fail, which returns the False set below.
        On Error GoTo fail

        DefinedServer = False
        LmHostFileName = ""
        With My.Computer.FileSystem
            If .FileExists(ExecutableFilePath + "LMHost.ini") Then
                LmHostFileName = ExecutableFilePath + "LMHost.ini"
            End If
        End With
        If LmHostFileName = "" Then Exit Function

        FreeFileNum = FreeFile()
        FileOpen(CInt(FreeFileNum), LmHostFileName, OpenMode.Input)
        On Error GoTo fail2 ' in case LINEINPUT can't read write file

        Do
            ' Each trimmed, non-blank line is taken as a server name and tried against every
            ' feature in index order.
            textIn = Trim(LineInput(CInt(FreeFileNum)))
            If textIn <> "" Then
                For i = 1 To NumberFeatures
                    If GetLicense(FeatureNames(i), LicenseVersions(i), textIn) Then
                        ProgramLevel = FeatureLevels(i)
                        LicenseVersion = LicenseVersions(i)
                        GoTo got
                    Else
                        ' ErrorNum 4 also stops the scan and reports True, so LicenseManager skips
                        ' its remaining attempts and LicenseError later explains the 4.
                        If LMLicense.ErrorNum = 4 Then
                            GoTo got
                        End If
                    End If
                Next i
            End If
        Loop Until EOF(CInt(FreeFileNum))
        FileClose(CInt(FreeFileNum))
        Exit Function

got:
        DefinedServer = True
        FileClose(CInt(FreeFileNum))
        Exit Function

' Reached when LineInput fails, including for an empty file, because the Do loop reads once before
' it tests EOF.
fail2:
        MsgBox("Unable to read LMHost.ini file")
        FileClose(CInt(FreeFileNum))
        Exit Function

fail:
        Return DefinedServer
    End Function


    ''' <summary>
    ''' Sets up state, loads the runtime DLLs and runs the license search; a failed DLL load frees
    ''' the handle and skips the search, leaving KeyFound as the caller set it.
    ''' </summary>
    Public Sub SentinelLM()

        ' initialize constants
        Call InitLMConstants()

        ' initialize feature names and number of feature
        Publisher = "Orbital Design Labs, Inc."
        Units = 1
        AllLicensesInUse = False

        ' On 64-bit Windows only lsapiw64.dll is loaded, while the 32-bit path also loads the RMS
        ' core DLL from the library folder; this is why ReleaseLicense frees hlRMSdll only when
        ' OS64Flag is False.
        If Environment.Is64BitOperatingSystem = True Then
            If Not LoadDLL("lsapiw64.dll", hlSafeNetdll, False) Then
                GoTo Fail
            Else
                OS64Flag = True
            End If
        Else
            If Not LoadDLL("lsapiw32.dll", hlSafeNetdll, False) Then
                GoTo Fail
            End If
            If Not LoadDLL("library\SentinelRMSCore.dll", hlRMSdll, False) Then
                GoTo Fail2
            Else
                OS64Flag = False
            End If
        End If


        ' write logic file to provide a history of execution
        OpenSentinelLMLogFile()

        ' get start time
        LMLicense.StartTime = CInt(DateAndTime.Timer)
        ' Cleared before the search so that LicenseManager and GetFeatureInfo start from a clean
        ' error state.
        LMLicense.LMError = False
        LMLicense.ErrorNum = 0

        ' obtain license key name & level
        Call LicenseManager()

        Exit Sub

Fail:
        FreeLibrary(hlSafeNetdll)
        Exit Sub
Fail2:
        FreeLibrary(hlRMSdll)

    End Sub

    Public Sub MainLM()


        KeyFound = False
        Call SentinelLM()


    End Sub

    ''' <summary>
    ''' Resets the defaults and the one-entry feature table, so a second run of SentinelLM starts
    ''' with LMHandle 0 and the same feature list.
    ''' </summary>
    Private Sub InitLMConstants()

        ' default constants
        LS_DEFAULT_UNITS = -1
        VLS_OFF = 0
        VLS_ON = 1
        LMHandle = 0

        ' license structure
        LMLicense.ShowMessage = True

        ' initialize number of features and names
        NumberFeatures = 1
        ' With NumberFeatures at 1, ReDim gives indices 0 and 1, and only index 1 is filled.
        ReDim FeatureNames(CInt(NumberFeatures))
        ReDim FeatureLevels(CInt(NumberFeatures))
        ReDim LicenseVersions(CInt(NumberFeatures))
        FeatureNames(1) = "CSIxR"
        FeatureLevels(1) = 1
        LicenseVersion = "2015"
        LicenseVersions(1) = LicenseVersion
        VersionNumbers(1) = "2015"

    End Sub

    ''' <summary>
    ''' The search runs in stages: standalone first, then servers from LMHost.ini, then an empty
    ''' server name. The first success or an ErrorNum of 4 jumps to got, and Cleanup runs between
    ''' stages so the next stage starts without the previous attempt's checkouts and connections.
    ''' </summary>
    Private Sub LicenseManager()


        Dim i As Short
        LMLicense.ErrorNum = 0

        ' look for a standalone license first
        For i = 1 To NumberFeatures
            ' VLS_STANDALONE ("no-net") asks GetLicense for a local license; on success that
            ' feature's level and version become the program's.
            If GetLicense(FeatureNames(i), LicenseVersions(i), VLS_STANDALONE) Then
                ProgramLevel = FeatureLevels(i)
                LicenseVersion = LicenseVersions(i)
                GoTo got
            End If
        Next i

        Cleanup()

        If DefinedServer() Then
            GoTo got
        End If
        If LMLicense.ErrorNum = 4 Then
            GoTo got
        End If

        Cleanup()

        For i = 1 To NumberFeatures
            If GetLicense(FeatureNames(i), LicenseVersions(i), "") Then
                ProgramLevel = FeatureLevels(i)
                LicenseVersion = LicenseVersions(i)
                GoTo got
            End If
            If LMLicense.ErrorNum = 4 Then
                GoTo got
            End If
        Next i

        ' Reached only when every stage failed without error 4; LicenseError reports 10 as no
        ' standalone license and no network license.
        LMLicense.ErrorNum = 10
got:
        ' LicenseInfo runs for every outcome, including failure, so a failed search still releases
        ' any handle.
        Call LicenseInfo()

    End Sub

    ''' <summary>
    ''' Reads the checked-out feature's details and validates them, writing a nonzero
    ''' LMLicense.ErrorNum when the license is unusable; LicenseInfo calls it only while LMHandle is
    ''' nonzero.
    ''' </summary>
    Private Sub GetFeatureInfo()

        Dim FeatInfo As New VLSFeatureInfo
        Dim num_secs_left As Integer
        Dim VmInfo As New VLSVMInfo

        ' structSz must hold each structure's marshalled size before the calls that fill the
        ' structure.
        VmInfo.structSz = Marshal.SizeOf(VmInfo)
        LMLicense.NumberDaysLeft = 0
        LMLicense.Locked = False
        FeatInfo.structSz = Marshal.SizeOf(FeatInfo)


        Try
            ' A nonzero Status skips every check below and leaves ErrorNum and LMError unchanged.
            Status = Obj_RMSDKCore.VLSgetFeatureInfo(FeatureName, FeatureVersion, 1, FeatInfo)
            If 0 = Status Then
                LMLicense.ErrorNum = 0

                ' Is this a stand alone license?
                If FeatInfo.is_standalone = 1 Then LMLicense.StandaloneLicense = True

                ' Initialize the type of license information
                If FeatInfo.lic_type = 1 Then
                    ' lic_type 1 marks a trial; otherwise isCommuter 2 counts as commuter only for
                    ' a standalone license, and everything else is Normal.
                    LMLicense.TypeOfLicense = TrialLicense
                Else
                    If LMLicense.StandaloneLicense And FeatInfo.isCommuter = 2 Then
                        LMLicense.TypeOfLicense = CommuterLicense
                    Else
                        LMLicense.TypeOfLicense = NormalLicense
                    End If
                End If

                ' get the number of days left for evaluation licenses
                If LMLicense.TypeOfLicense = TrialLicense Then
                    If 0 = Obj_RMSDKCore.VLSgetTrialPeriodLeft(FeatureName, FeatureVersion, num_secs_left) Then
                        ' Int floors the seconds to whole days, e.g. 150000 seconds gives 1.74 and
                        ' then 1.
                        LMLicense.NumberDaysLeft = Int(num_secs_left / 86400)
                        LMLicense.num_licenses = FeatInfo.num_licenses
                    End If
                Else
                    ' Enc sums the character codes of vendor_info; the sum must equal VendorAns or
                    ' MP, or the license is rejected with 60.
                    If (Enc(FeatInfo.vendor_info) <> VendorAns) And (Enc(FeatInfo.vendor_info) <> MP) Then
                        LMLicense.ErrorNum = 60
                    ElseIf FeatInfo.death_day = VLS_NO_EXPIRATION Then
                        ' A non-trial license with no expiry date is rejected with 90.
                        LMLicense.ErrorNum = 90
                    Else
                        ' get the number of days left of feature usage
                        If 0 = Obj_RMSDKCore.VLSgetFeatureTimeLeftFromHandle(LMHandle, num_secs_left) Then
                            ' Storing the quotient in an Integer rounds to the nearest whole
                            ' number, e.g. 150000 seconds gives 1.74 and then 2.
                            LMLicense.NumberDaysLeft = num_secs_left / 86400
                        End If

                        ' is_node_locked 2 means not locked; any other value makes the locking
                        ' checks below run.
                        If FeatInfo.is_node_locked = 2 Then
                            LMLicense.Locked = False
                        Else
                            LMLicense.Locked = True
                        End If


                        If LMLicense.Locked = True Then
                            ' get the locking criterion.
                            If LMLicense.StandaloneLicense Then
                                ' A leading NUL means the client lock buffer is empty, and the
                                ' locking fields then keep their previous values.
                                If Asc(Mid(FeatInfo.cl_lock_info, 1, 1)) <> 0 Then
                                    ' cl_lock_info is read as criterion, hyphen, code: for
                                    ' "10-ABCD" the code is "ABCD" and the criterion "10", which
                                    ' becomes an Integer on assignment.
                                    LMLicense.locking_code = Trim(Mid(FeatInfo.cl_lock_info, InStr(1, FeatInfo.cl_lock_info, "-") + 1))
                                    LMLicense.locking_crit = Mid(FeatInfo.cl_lock_info, 1, InStr(1, FeatInfo.cl_lock_info, "-") - 1)
                                End If
                            Else
                                ' server_locking_info is cut at its first "$" before the same
                                ' hyphen split, e.g. "80-XYZ$rest" gives criterion 80 and code
                                ' "XYZ".
                                LMLicense.locking_code = Trim(Mid(FeatInfo.server_locking_info, 1, InStr(1, FeatInfo.server_locking_info, "$") - 1))
                                LMLicense.locking_crit = Mid(LMLicense.locking_code, 1, InStr(1, LMLicense.locking_code, "-") - 1)
                                LMLicense.locking_code = Mid(LMLicense.locking_code, InStr(1, LMLicense.locking_code, "-") + 1)
                                LMLicense.num_licenses = FeatInfo.num_licenses
                            End If

                            If LMLicense.TypeOfLicense = CommuterLicense Then
                                ' allow people to use commuter lic on odd machines
                            Else
                                ' check whether this client supports the licensing criterion
                                If Status = Obj_RMSDKCore.VLSisVirtualMachine(VmInfo) Then
                                    ' This machine is indeed a virtual machine.
                                    If VmInfo.isVirtualMachine = 1 Then
                                        ' Reached only when VLSisVirtualMachine returned 0, the
                                        ' value Status still holds here. The criterion is hex text
                                        ' read as a decimal number, so it is matched against
                                        ' CInt(Hex$(n)); a VM client needs one of these two values
                                        ' or error 70 is set.
                                        If LMLicense.locking_crit <> CInt(Hex$(8208S)) Then
                                            If LMLicense.locking_crit <> CInt(Hex$(12304S)) Then
                                                ' The client does not support the license for this virtual machine
                                                LMLicense.ErrorNum = 70
                                            End If
                                        End If
                                    Else
                                        ' This machine is not a virtual machine. Check if the system supports other locking criteria.
                                        If LMLicense.locking_crit <> CInt(Hex$(8208S)) Then
                                            If LMLicense.locking_crit <> CInt(Hex$(12304S)) Then
                                                ' Check if the portable server is supported, as it was specified in the lock criterion.
                                                If LMLicense.locking_crit <> CInt(Hex$(VLS_LOCK_PORTABLE_SERV)) Then
                                                    ' On a physical client, a criterion other than the
                                                    ' two accepted values and the portable-server value
                                                    ' gives error 100.
                                                    LMLicense.ErrorNum = 100
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' successful feature info
                LMLicense.LMError = True
                ' LMError makes LicenseError add the "SentinelLM " prefix; Status is 0 in this
                ' branch, so a 0 ErrorNum stays 0.
                If LMLicense.ErrorNum = 0 Then LMLicense.ErrorNum = Status

            End If
        Catch ex As RMSException.RMSLicenseCoreException
            ' The exception supplies its own error code, which then sends LicenseInfo down its
            ' failure path unless the code is 0.
            LMLicense.ErrorNum = CInt(CStr(ex.getErrorCode()))
            LMLicense.LMError = True
        End Try


    End Sub

    ''' <summary>
    ''' Sums the character codes of s, e.g. "AB" gives 65 + 66 = 131; an empty string gives 0, and
    ''' different strings with the same total compare equal.
    ''' </summary>
    Private Function Enc(ByVal s As String) As Double
        Dim total As Double
        Dim i As Integer
        total = 0.0#
        For i = 1 To Len(s)
            total = total + Asc(Mid(s, i, 1))
        Next i
        Enc = total

    End Function

    ''' <summary>
    ''' Any nonzero ErrorNum, whether from the search or from GetFeatureInfo, clears KeyFound and
    ''' releases the license, which also sets LMHandle to 0 so that LicenseError describes the
    ''' failure.
    ''' </summary>
    Public Sub LicenseInfo()

        ' get feature information
        If LMHandle Then Call GetFeatureInfo()

        ' process error msg if any
        If LMLicense.ErrorNum = 0 Then
            KeyFound = True
            GetTypeOfLicense()
        Else
            KeyFound = False
            Call ReleaseLicense()
        End If


    End Sub

    ''' <summary>
    ''' Returns True and shows a message box when a failure is recorded; a message is built only
    ''' when LMHandle is 0, so while a license is held the result is False.
    ''' </summary>
    Public Function LicenseError() As Boolean

        Dim lmsg As String

        lmsg = ""

        ' check for any LM errors
        Dim sLm As String
        sLm = ""
        If LMLicense.LMError Then sLm = "SentinelLM "

        If LMHandle = 0 Then
            Select Case LMLicense.ErrorNum

                Case 0
                    ' ErrorNum 0 with no handle means the search ended without a license and
                    ' without an error code.
                    lmsg = "Licensing Error!" & vbCrLf & sLm & "Unable to get License!"

                Case 4 ' Failed to find a standalone license and no server name was given in the ini file.
                    lmsg = "Unable to find a license.  Please check that you have a valid " & _
                        vbCrLf & "Standalone license or that a valid Network license is available." & _
                        vbCrLf & "To help find a network license add LMHost.ini file with server " & _
                        vbCrLf & "name to application folder or set system environment variable " & _
                               vbCrLf & "to server name."

                    ' Failed to find a network lic using broadcast and no server names were provided in the ini file.
                Case 10
                    If AllLicensesInUse Then lmsg = "License Not Found! " + vbCrLf + "All Network licenses are in use." Else lmsg = "Standalone license not found and general broadcast for a Network license failed."

                Case 11
                    ' With AllLicensesInUse False, lmsg is still empty here, so the message is
                    ' just "Error # 11".
                    If AllLicensesInUse Then lmsg = "License Not Found! " + vbCrLf + "All Network licenses are in use." Else lmsg = lmsg & "Error # " & CStr(LMLicense.ErrorNum)

                Case 20
                    lmsg = "License Update Failed!" & vbCrLf & sLm & "Error # " & CStr(LMLicense.ErrorNum) & vbCrLf & "Program will terminate."

                Case 70
                    lmsg = "This License is not supported on a virtual machine.  Please contact license@orbitaldesignlabs.example for a virtual machine License."

                Case Else
                    lmsg = "License Not Recognized!" & vbCrLf & sLm & "Error # " & CStr(LMLicense.ErrorNum) & vbCrLf & "Program will terminate."

            End Select
        End If

        ' if no errors then return true else false
        If lmsg = "" Then
            LicenseError = False
        Else
            ' An error was found so display the error message and return true
            LicenseError = True
            MsgBox(lmsg, MsgBoxStyle.Exclamation)
        End If

    End Function

    ''' <summary>
    ''' Returns the units, cleans up the core, frees the DLLs and drops the core object, swallowing
    ''' any error. LMHandle is zeroed even when nothing was held.
    ''' </summary>
    Public Sub ReleaseLicense()

        If LMHandle <> Nothing Then
            Try
                'License has been obtained, release it from SentinelLM
                Status = Obj_RMSDKCore.LSRelease(LMHandle, Units, Nothing)

                ' cleanup, check in any checkouts then close all handles and socket connections
                Status = Obj_RMSDKCore.VLScleanup()

                ' free diskspace.dll and rmsdksupport.dll libraries from memory
                FreeLibrary(hlSafeNetdll)
                If Not OS64Flag Then FreeLibrary(hlRMSdll)
                Obj_RMSDKCore = Nothing
                ' Collecting and then waiting for finalizers after dropping the core object lets
                ' its finalizers run now instead of at some later collection.
                GC.Collect()
                GC.WaitForPendingFinalizers()
            Catch ex As Exception

            End Try

        End If
        LMHandle = Nothing

    End Sub

    ''' <summary>
    ''' Returns a string holding one double-quote character, whatever Feature is.
    ''' </summary>
    Public Function GetS(ByVal Feature As String) As String
        GetS = """"
    End Function

    ''' <summary>
    ''' Builds the log path under the user's local application data and deletes any existing log, so
    ''' WriteErrorLog's appends hold only the current run.
    ''' </summary>
    Private Sub OpenSentinelLMLogFile()

        LocalApplicationDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        LocalApplicationDataPath += "\Orbital Design Labs"

        LogFileName = LocalApplicationDataPath & "\ZENLELIX_SentinelLM.log"

        ' kill LMError log file
        Call KillFile(LogFileName)

    End Sub

    Private Sub WriteErrorLog(ByVal message As String, ByVal api As String, ByVal Feature As String, ByVal version As String, ByVal server As String)
        Dim vls_type As String

        On Error GoTo fail

        LogFileNumber = FreeFile()
        FileOpen(LogFileNumber, LogFileName, OpenMode.Append)

        ' The entry is labelled Standalone only for the "no-net" server name, compared without
        ' regard to case.
        If LCase(server) = VLS_STANDALONE Then vls_type = "Standalone" Else vls_type = "Network"
        PrintLine(LogFileNumber, (Today & " " & TimeOfDay & " " & api & " " & Feature & " " & version & " " & vls_type))
        PrintLine(LogFileNumber, ("      " & message & vbCrLf))

' A successful write also falls through to this label, so the file is closed on both paths.
fail:
        FileClose(LogFileNumber)

    End Sub

    ' cleanup, check in any checkouts then close all handles and socket connections
    Public Sub Cleanup()

        ' The Try matters once ReleaseLicense has set Obj_RMSDKCore to Nothing, because the call
        ' then fails and is ignored.
        Try
            Status = Obj_RMSDKCore.VLScleanup()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Removes only space characters, e.g. " a b c " gives "abc"; tabs and other whitespace remain.
    ''' </summary>
    Public Function Squeeze(ByVal s As String) As String

        Dim chr As Integer
        Squeeze = ""
        For chr = 1 To Len(s)
            If (Mid(s, chr, 1) <> " ") Then Squeeze = Squeeze & (Mid(s, chr, 1))
        Next chr
    End Function

    Public Sub KillFile(ByRef fileName As String)

        ' check if file exists and then delete it

        Dim temp As String
        Try
            ' Dir returns an empty string when nothing matches, so Kill runs only for an existing
            ' file; any error, such as a missing folder, is ignored.
            temp = Dir(fileName)
            If temp <> "" Then Kill(fileName)
        Catch ex As Exception
        End Try

    End Sub

    ' get the type of licence
    Public Sub GetTypeOfLicense()
        ' Standalone licenses map to Trial Standalone, Commuter or Standalone, and the rest to
        ' Trial Network or Network, since GetFeatureInfo assigns Commuter only to standalone
        ' licenses.
        If LMLicense.StandaloneLicense Then
            If LMLicense.TypeOfLicense = TrialLicense Then
                TypeOfLicense = "Trial Standalone"
            ElseIf LMLicense.TypeOfLicense = CommuterLicense Then
                TypeOfLicense = "Commuter"
            Else
                TypeOfLicense = "Standalone"
            End If
        Else
            If LMLicense.TypeOfLicense = TrialLicense Then
                TypeOfLicense = "Trial Network"
            Else
                TypeOfLicense = "Network"
            End If
        End If
    End Sub

End Module
