''' <summary>
''' Holds shared helpers for centering forms, loading native libraries from the executable's folder
''' and producing a machine locking code through the Sentinel RMS core object. Initialize must run
''' before LoadDLL, because LoadDLL builds the full path by prefixing ExecutableFilePath, which
''' Initialize fills with a trailing backslash. LockingInfo runs two RMS calls in turn, passing the
''' machine ID and lock mask from the first into the second. Each result is kept in the module-wide
''' Status field.
''' </summary>
Module General
    Structure SYSTEM_INFO
        Dim dwOemID As Integer
        Dim dwPageSize As Integer
        Dim lpMinimumApplicationAddress As Integer
        Dim lpMaximumApplicationAddress As Integer
        Dim dwActiveProcessorMask As Integer
        Dim dwNumberOrfProcessors As Integer
        Dim dwProcessorType As Integer
        Dim dwAllocationGranularity As Integer
        Dim dwReserved As Integer
    End Structure

    Private Const LS_SUCCESS As Integer = 0
    Private Const VLS_STANDALONE As String = "no-net"

    ' Lock values
    Friend Const VLS_LOCK_ETHERNET As Integer = &H10
    Friend Const VLS_LOCK_CPU_INFO As Integer = &H1000
    Friend Const VLS_LOCK_UUID As Integer = &H2000
    Friend Const VLS_LOCK_PORTABLE_SERV As Integer = &H80

    Public Declare Sub GetNativeSystemInfo Lib "kernel32" (ByRef lpSystemInfo As SYSTEM_INFO)
    Public Declare Function LoadLibrary Lib "kernel32" _
   Alias "LoadLibraryA" _
   (ByVal lpLibFileName As String) As Integer
    Public Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Integer) As Integer
    Private Obj_RMSDKCore As New SentinelRMSCore.RMSDKCore
    Private Status As Integer
    Public ExecutableFilePath As String
    Public OS64Flag As Boolean
    Public hlSafeNetdll As Integer
    Public hlRMSdll As Integer

    Public Sub CenterForm(ByRef x As Form, Optional ByVal KeepInvisible As Boolean = False)
        ' Hiding the form first keeps it from being drawn at its old spot while Left and Top
        ' change.
        x.Visible = False
        ' The division gives a Double that is rounded into the Integer property; for a 1920-wide
        ' area and an 801-wide form, 559.5 becomes 560.
        x.Left = (Screen.PrimaryScreen.WorkingArea.Width - x.Width) / 2
        x.Top = (Screen.PrimaryScreen.WorkingArea.Height - x.Height) / 2
        If Not KeepInvisible Then x.Visible = True
    End Sub

    Public Function LoadDLL(ByVal DLL As String, ByRef hDLL As Integer, Optional ByVal bSilent As Boolean = False) As Boolean
        Dim Filename As String = ""
        Dim bReturn As Boolean = False

        Filename = ExecutableFilePath & DLL
        hDLL = LoadLibrary(Filename)
        ' A zero handle means LoadLibrary failed; the message is skipped when bSilent is True, and
        ' False is returned either way.
        If (hDLL = 0) Then
            If bSilent = False Then
                MsgBox("File " & Filename & " Not Found!!", vbCritical)
            End If
        Else
            bReturn = True
        End If
        LoadDLL = bReturn

    End Function

    ''' <summary>
    ''' Returns this machine's locking code for the criteria in lLockCriteria (for example &H3010,
    ''' or &H80 for a USB key) and sets lLockID to the criteria the code was made from. Returns ""
    ''' when no such code can be had.
    ''' </summary>
    Public Function LockingInfo(ByVal lLockCriteria As Integer, ByRef lLockID As UInt32) As String
        Dim machineID As New SentinelRMSCore.Structs.VLSmachineID
        Dim lockUsed As Integer
        Dim lockCode As String = ""

        LockingInfo = ""
        Status = Obj_RMSDKCore.VLSgetMachineID(lLockCriteria, machineID, lockUsed)
        If Status <> LS_SUCCESS Then Exit Function
        Status = Obj_RMSDKCore.VLSmachineIDToLockCode(machineID, lockUsed, lockCode)
        If Status <> LS_SUCCESS Then Exit Function
        ' lLockID is only written here, so on either failure the caller's earlier value stays as
        ' it was.
        lLockID = lockUsed
        LockingInfo = lockCode
    End Function

    Public Sub Initialize()
        ExecutableFilePath = My.Application.Info.DirectoryPath
        ' A root folder such as C:\ already ends in a backslash, so the separator is added only
        ' when missing.
        If (Right(ExecutableFilePath, 1) <> "\") Then
            ExecutableFilePath = ExecutableFilePath & "\"
        End If
    End Sub

End Module
