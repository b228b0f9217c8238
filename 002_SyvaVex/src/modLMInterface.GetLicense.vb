Imports SentinelRMSCore

Partial Module modLMInterface

    ''' <summary>
    ''' Checks out one unit of the feature's licence from the given server: "no-net" for a standalone
    ''' licence, a host name from LMHost.ini, or "" to broadcast for a network licence. On success the
    ''' handle and the feature are kept for GetFeatureInfo. On failure LMLicense.ErrorNum tells why:
    ''' 4 when there is no network to search (the search stops there), 11 for any other refusal;
    ''' AllLicensesInUse is set when every unit is in use.
    ''' </summary>
    Friend Function GetLicense(ByVal Feature As String, ByVal Version As String, ByVal ServerName As String) As Boolean
        Dim handle As Integer = 0
        Dim unitsReqd As UInteger = Units

        ' ReleaseLicense drops the wrapper; a later command in the same session needs a new one.
        If Obj_RMSDKCore Is Nothing Then Obj_RMSDKCore = New RMSDKCore
        Try
            Status = Obj_RMSDKCore.LSRequest(ServerName, Publisher, Feature, Version, unitsReqd, "", handle)
        Catch ex As RMSException.RMSLicenseCoreException
            Status = ex.getErrorCode()
        End Try

        If Status = LS_SUCCESS Then
            LMHandle = handle
            FeatureName = Feature
            FeatureVersion = Version
            LMLicense.ServerName = ServerName
            LMLicense.StandaloneLicense = (LCase(ServerName) = VLS_STANDALONE)
            LMLicense.ErrorNum = 0
            Return True
        End If

        LMHandle = 0
        Select Case CUInt(Status And &HFFFFFFFFL)
            Case LS_NO_NETWORK
                LMLicense.ErrorNum = 4
            Case LS_INSUFFICIENTUNITS
                AllLicensesInUse = True
                LMLicense.ErrorNum = 11
            Case Else
                LMLicense.ErrorNum = 11
        End Select
        WriteErrorLog("Error # " & CStr(CUInt(Status And &HFFFFFFFFL)), "LSRequest", Feature, Version, ServerName)
        Return False
    End Function

End Module
