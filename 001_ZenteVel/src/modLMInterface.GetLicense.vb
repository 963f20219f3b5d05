'-----------------------------------------------------------------------------------
' Interface module for SentinelLM: the license request
'-----------------------------------------------------------------------------------
Partial Module modLMInterface

    '-----------------------------------------------------------------------------------
    'Request a license for the feature and version from one place:
    '"no-net" = standalone, "" = general broadcast, else a server named in LMHost.ini
    'Return True if a license was checked out; LMHandle then holds it
    '-----------------------------------------------------------------------------------
    Friend Function GetLicense(ByVal Feature As String, ByVal version As String, ByVal server As String) As Boolean
        Dim api As String
        Dim lsStatus As UInteger

        GetLicense = False
        LMHandle = 0
        'Read by GetFeatureInfo once the license is held
        FeatureName = Feature
        FeatureVersion = version

        'ReleaseLicense drops the SDK object, so a later command in the session needs a new one
        If Obj_RMSDKCore Is Nothing Then
            Obj_RMSDKCore = New SentinelRMSCore.RMSDKCore
        End If

        api = "VLSsetContactServer"
        Try
            Status = Obj_RMSDKCore.VLSsetContactServer(server)
            If Status = LS_SUCCESS Then
                api = "LSRequest"
                Status = Obj_RMSDKCore.LSRequest(Publisher, Feature, version, Units, "", LMHandle)
            End If
        Catch ex As SentinelRMSCore.RMSException.RMSLicenseCoreException
            LMHandle = 0
            LMLicense.ErrorNum = ex.getErrorCode
            LMLicense.LMError = True
            WriteErrorLog(ex.Message, api, Feature, version, server)
            Exit Function
        End Try

        'The SDK's status codes are unsigned; Status holds them as a signed Integer
        lsStatus = CUInt(Status And &HFFFFFFFFL)

        If lsStatus = LS_SUCCESS Then
            'Clear what an earlier failed request left, so the license counts as found
            LMLicense.ErrorNum = 0
            LMLicense.LMError = False
            WriteErrorLog("License granted", api, Feature, version, server)
            GetLicense = True
        Else
            LMHandle = 0
            'No units free: every license is in use
            If lsStatus = LS_INSUFFICIENTUNITS Or lsStatus = LS_NOLICENSESAVAILABLE Then
                AllLicensesInUse = True
            End If
            ' LMError makes LicenseError prefix messages with "SentinelLM ".
            LMLicense.ErrorNum = Status
            LMLicense.LMError = True
            WriteErrorLog("License not granted, status &H" & Hex(lsStatus), api, Feature, version, server)
        End If
    End Function

End Module
