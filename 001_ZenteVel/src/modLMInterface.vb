' Acquires a SentinelLM licence for the program's single feature through the SentinelRMSCore
' wrapper and records the outcome in the shared LMLicense record and KeyFound flag. MainLM clears
' KeyFound and calls SentinelLM, which loads the API library for the OS bitness, deletes the old
' log and runs LicenseManager. LicenseManager tries a standalone checkout, then each server listed
' in LMHost.ini, then a general broadcast, and always ends in LicenseInfo. LicenseInfo reads the
' checked-out feature's attributes through GetFeatureInfo, then either labels the licence type or
' releases it. LicenseError turns LMLicense.ErrorNum into a message only while LMHandle is zero.
Imports ZenteVel.modGlobal
Imports System.IO
Imports System.Runtime.InteropServices
Imports SentinelRMSCore

'-----------------------------------------------------------------------------------
' Interface module for SentinelLM
'-----------------------------------------------------------------------------------
Partial Module modLMInterface
#Region "CONSTANTS"
    ''' <summary>
    ''' Compared against both API Status values and LMLicense.ErrorNum, so an ErrorNum of 0 means no
    ''' failure has been recorded.
    ''' </summary>
    Private Const LS_SUCCESS = 0
    ''' <summary>
    ''' Passing this server string to GetLicense selects a standalone checkout; an empty string is
    ''' used for the general broadcast.
    ''' </summary>
    Private Const VLS_STANDALONE = "no-net"
    Private Const LS_INSUFFICIENTUNITS As UInteger = &HC8001002&
    Private Const LS_NOLICENSESAVAILABLE As UInteger = &HC8001006&
    Private Const LS_LICENSE_EXPIRED As UInteger = &HC800100D&
    Private Const LS_NO_NETWORK As UInteger = &HC8001008&
    Private Const LS_NORESOURCES As UInteger = &HC8001007&
    Friend Const VLS_LOCK_ETHERNET = &H10 '16 dec
    Friend Const VLS_LOCK_CPU_INFO = &H1000 '4096 dec
    ''' <summary>
    ''' GetFeatureInfo compares locking_crit with CInt(Hex(&amp;H80)), that is the text "80" read
    ''' back as decimal 80, not 128.
    ''' </summary>
    Friend Const VLS_LOCK_PORTABLE_SERV = &H80 '128 dec
    Friend Const VLS_LOCK_UUID = &H2000 '8192 dec
    Friend Const VLS_DEMO_MODE = 2
    ''' <summary>
    ''' A death_day equal to this value is turned into ErrorNum 90 by GetFeatureInfo rather than
    ''' accepted.
    ''' </summary>
    Friend Const VLS_NO_EXPIRATION = -1 'from enduser.h
    ''' <summary>
    ''' Results of CheckOnLicense, kept in LMLicense.ErrorNum beside the codes LicenseManager and
    ''' GetFeatureInfo set (4, 10, 60, 70, 90, 100): no feature in the licence, a clock set back, no key.
    ''' </summary>
    Friend Const ERR_FEATURE_NOT_FOUND As Integer = 4
    Friend Const TIME_CHANGED As Integer = 30
    Friend Const KEY_NOT_FOUND As Integer = 40
    ''' <summary>
    ''' The licence type that needs no locking: a normal (non-trial, non-commuter) licence, the
    ''' LMLicense.TypeOfLicense code NormalLicense.
    ''' </summary>
    Friend Const LM_USER_LICENSE_PERPET As Integer = NormalLicense
#End Region

#Region "VARIABLES"
    ''' <summary>
    ''' Set by SentinelLM and read by ReleaseLicense, because the RMS core DLL is loaded, and so
    ''' freed, only on a 32-bit system.
    ''' </summary>
    Private OS64Flag As Boolean

    ''' <summary>
    ''' Shared by every routine here: SentinelLM and InitLMConstants reset it, the checkout stages
    ''' and GetFeatureInfo fill it, and LicenseInfo, LicenseError and GetTypeOfLicense read it.
    ''' </summary>
    Friend LMLicense As LMLicenseInfo
    ''' <summary>
    ''' True only after LicenseInfo finds ErrorNum at 0; MainLM clears it before each attempt.
    ''' </summary>
    Friend KeyFound As Boolean

    Friend LicenseVersion As String
    ''' <summary>
    ''' Text label such as "Trial Network" built by GetTypeOfLicense, distinct from the numeric
    ''' LMLicense.TypeOfLicense code it is derived from.
    ''' </summary>
    Friend TypeOfLicense As String

    ''' <summary>
    ''' Numeric licence-type codes stored in LMLicense.TypeOfLicense; GetFeatureInfo assigns 1, 2 or
    ''' 3 and compares fd.lic_type against TrialLicense.
    ''' </summary>
    Friend Const DemoLicense As Short = 0
    Friend Const TrialLicense As Short = 1
    Friend Const CommuterLicense As Short = 2
    Friend Const NormalLicense As Short = 3

    Private NumberFeatures As Long
    ''' <summary>
    ''' The feature arrays are indexed from 1 to NumberFeatures, so slot 0 left by ReDim is never
    ''' read.
    ''' </summary>
    Private FeatureNames() As String
    Private FeatureLevels() As Long
    Private LicenseVersions() As String
    Private Const NumberVersions As Short = 1
    ''' <summary>
    ''' Declared with upper bound NumberVersions, giving slots 0 and 1; InitLMConstants fills slot
    ''' 1.
    ''' </summary>
    Private VersionNumbers(NumberVersions) As String
    Private Server_List(NUMBER_OF_SERVERS) As String 'Used for LMHost.ini
    Friend LogFileNumber As Integer
    Private LogFileName As String
    Private LevelFileName As String
    Private LmHostFileName As String

    Private Const NUMBER_OF_SERVERS As Short = 10 '10 seem plenty for testing
    Private server As String 'Used for LMHost.ini

    Public Structure SYSTEM_INFO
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

#End Region

#Region "ENUMERATORS AND TYPES"

    '-----------------------------------------------------------------------------------
    'Type representing License Version and Level to look for
    '-----------------------------------------------------------------------------------
    Public Structure LMLicenseInfo

        Dim ProgramLevelName As String
        Dim ServerName As String
        Dim NumberDaysLeft As Integer
        Dim StartTime As Integer
        ''' <summary>
        ''' Holds 1 (trial), 2 (commuter) or 3 (normal) as chosen in GetFeatureInfo.
        ''' </summary>
        Dim TypeOfLicense As Integer
        ''' <summary>
        ''' Zero means success; otherwise a module code (4, 10, 60, 70, 90, 100) or a raw API status
        ''' or exception code.
        ''' </summary>
        Dim ErrorNum As Integer
        Dim LMError As Boolean
        Dim StandaloneLicense As Boolean
        Dim ShowMessage As Boolean
        Dim Locked As Boolean
        ''' <summary>
        ''' Parsed from the decimal digits before the "-" in the lock info, so it holds the hex text
        ''' of the criterion read as a decimal number.
        ''' </summary>
        Dim locking_crit As Integer
        Dim num_licenses As Integer
        Dim locking_code As String
    End Structure

#End Region

    ''' <summary>
    ''' Zero means no licence is held; LicenseInfo and LicenseError branch on it, and ReleaseLicense
    ''' resets it.
    ''' </summary>
    Friend LMHandle As Integer
    Friend FeatureName As String
    Private FeatureVersion As String
    ''' <summary>
    ''' Number of units given back by LSRelease; SentinelLM sets it to 1.
    ''' </summary>
    Private Units As UInteger
    ''' <summary>
    ''' Only read by LicenseError to pick between two messages for codes 10 and 11.
    ''' </summary>
    Private AllLicensesInUse As Boolean
    Private Publisher As String
    Private LS_DEFAULT_UNITS As Integer
    Private VLS_OFF As Integer
    Private VLS_ON As Integer

#Region "SENTINEL VARIABLES"
    Private Const STANDALONE_MODE As Short = 1 '1 = Standalone, 0 = Network
    ''' <summary>
    ''' Holds the last API return; the VM check in GetFeatureInfo relies on it still being
    ''' LS_SUCCESS from VLSgetFeatureInfo.
    ''' </summary>
    Private Status As Integer

    ''' <summary>
    ''' Library handles from LoadDLL, passed to FreeLibrary on load failure or on release.
    ''' </summary>
    Private hlSafeNetdll As Integer
    Private hlRMSdll As Integer
    ''' <summary>
    ''' Created when the module is first used; ReleaseLicense sets it to Nothing, after which
    ''' Cleanup's call throws and is swallowed.
    ''' </summary>
    Private Obj_RMSDKCore As New SentinelRMSCore.RMSDKCore
    Public LocalApplicationDataPath As String

#End Region

    '-----------------------------------------------------------------
    'Obtains LMHost.ini file.  If doesn't exist, uses General Broadcast
    'See Sentinel manual for further details on broadcasting servers
    'Return True if found a valid license
    '-----------------------------------------------------------------
    Private Function DefinedServer() As Boolean
        ' Holds the FreeFile number as text, so each file call converts it back with CInt, e.g. 1
        ' to "1" to 1.
        Dim readFileNumber As String
        Dim i As Short
        Dim Line As String

        ' An error before the read handler is armed jumps to ErrHandler at the end, leaving the
        ' result False.
        On Error GoTo ErrHandler
        DefinedServer = False

        'Need to check that LMHost.ini file exists, if not return False
        'This will trigger a General Broadcast
        LmHostFileName = ""
        ' Only the executable's folder is searched; without the file the function returns False
        ' and LicenseManager falls back to broadcasting.
        With My.Computer.FileSystem
            'PROGRAM--------------------------
            If .FileExists(ExecutableFilePath & "LMHost.ini") Then
                LmHostFileName = ExecutableFilePath & "LMHost.ini"
            End If
        End With

        If LmHostFileName = "" Then
            'Not found any LMHost.ini file
            Exit Function
        End If
        readFileNumber = FreeFile()

        FileOpen(CInt(readFileNumber), LmHostFileName, OpenMode.Input)

        'read the file line by line
        On Error GoTo ErrHandlerRead
readFile:
        ' Each trimmed non-blank line is taken as one server name and tried for every feature in
        ' turn.
        Line = Trim(LineInput(CInt(readFileNumber)))

        If Line <> "" Then
            For i = 1 To NumberFeatures
                If GetLicense(FeatureNames(i), LicenseVersions(i), Line) Then
                    ' The first server and feature pair that checks out decides the program level
                    ' and version, and the search stops.
                    ProgramLevel = FeatureLevels(i)
                    LicenseVersion = LicenseVersions(i)
                    GoTo OuttaHere
                Else
                    ' An ErrorNum of 4 after a failed attempt ends the search at once, and the
                    ' function still returns True, so LicenseManager skips the broadcast while
                    ' ErrorNum 4 later makes LicenseInfo fail.
                    If LMLicense.ErrorNum = 4 Then
                        GoTo OuttaHere
                    End If
                End If
            Next i
        End If

        ' Loops back until end of file; reaching it without success returns False.
        If Not EOF(CInt(readFileNumber)) Then GoTo readFile

        FileClose(CInt(readFileNumber))
        Exit Function

OuttaHere:
        DefinedServer = True
        FileClose(CInt(readFileNumber))
        Exit Function

' Any read error shows a message and returns False, which lets LicenseManager try a broadcast
' unless ErrorNum is 4.
ErrHandlerRead:
        MsgBox("Unable to read LMHost.ini file")
        FileClose(CInt(readFileNumber))
        Exit Function

ErrHandler:
    End Function

    '-----------------------------------------------------------------------------------
    'Gettting control with Sentinel LM using RMS command
    'Checking it with API calls.   Obtain Type and Version and Level
    '-----------------------------------------------------------------------------------
    Public Sub SentinelLM()
        ' Resets handle, error state and the feature tables before anything else, so a load
        ' failure below still leaves a clean ErrorNum of 0.
        InitLMConstants()

        Publisher = "Example Engineering Ltd."
        Units = 1

        'Needs to be False initially to use a Trial license
        AllLicensesInUse = False

        'Determines if 64 bit operating system
        If System.Environment.Is64BitOperatingSystem Then
            'Return if API call to lsapiw64 fails
            If Not LoadDLL("lsapiw64.dll", hlSafeNetdll, False) Then
                GoTo ErrHandler
            End If
            ' On 64-bit only lsapiw64 is loaded; the RMS core DLL is loaded only on the 32-bit
            ' path, and OS64Flag records which case applies.
            OS64Flag = True
        Else
            'Return if API call to lsapiw32 fails
            If Not LoadDLL("lsapiw32.dll", hlSafeNetdll, False) Then
                GoTo ErrHandler
            End If

            'Return if API call to SentinelRMSCore fails
            If Not LoadDLL("library\SentinelRMSCore.dll", hlRMSdll, False) Then
                ' When the RMS core fails to load, only its own handle is freed; the already
                ' loaded lsapiw32 handle is kept.
                GoTo ErrHandlerRMSCoredll
            End If
            OS64Flag = False
        End If

        ' Runs after the libraries load, so a load failure leaves the previous log file in place.
        OpenSentinelLMLogFile()
        ' Timer gives seconds since midnight as a Double, and CInt rounds it, e.g. 3600.6 becomes
        ' 3601.
        LMLicense.StartTime = CInt(Microsoft.VisualBasic.DateAndTime.Timer) 'Start the timer
        LMLicense.LMError = False
        LMLicense.ErrorNum = 0

        'This will check every license for every version & feature
        Call LicenseManager()

        Exit Sub

' After a load failure LicenseManager never runs, so LMHandle stays 0 and ErrorNum stays 0, and
' LicenseError then reports "Unable to get License!".
ErrHandler:
        'Sentinel API FreeLibrary
        FreeLibrary(hlSafeNetdll)

        Exit Sub
ErrHandlerRMSCoredll:
        'RMSDKcore FreeLibrary
        FreeLibrary(hlRMSdll)

    End Sub

    '-----------------------------------------------------------------------------------
    'Reset flags before calling Sentinel Initialize
    '-----------------------------------------------------------------------------------
    Public Sub MainLM()
        ' Cleared first so a previous success cannot survive a failed run.
        KeyFound = False
        SentinelLM()
    End Sub

    '-----------------------------------------------------------------------------------
    ' Initialize the constants used by Sentinel LM
    '-----------------------------------------------------------------------------------
    Private Sub InitLMConstants()
        ' VLS_OFF, VLS_ON and LS_DEFAULT_UNITS are fields rather than constants, so they get their
        ' values here on every run.
        LS_DEFAULT_UNITS = -1
        VLS_OFF = 0
        VLS_ON = 1
        LMHandle = 0              'initialize to no handle
        ' A DLL load failure exits SentinelLM before its own reset, so an earlier run's error is cleared here.
        LMLicense.ErrorNum = 0
        LMLicense.LMError = False

        ' Set on every run; no routine in this module reads or clears it.
        LMLicense.ShowMessage = True

        ' One feature is configured; the loops in LicenseManager and DefinedServer run from 1 to
        ' this count.
        NumberFeatures = 1
        ReDim FeatureNames(NumberFeatures)
        ReDim FeatureLevels(NumberFeatures)
        ReDim LicenseVersions(NumberFeatures)
        ' Feature name, level and version share index 1, so a success assigns ProgramLevel and
        ' LicenseVersion from the same slot.
        FeatureNames(1) = "CSIxR"
        FeatureLevels(1) = 1
        LicenseVersion = "2016"
        LicenseVersions(1) = LicenseVersion
        VersionNumbers(1) = "2016"

    End Sub

    '-----------------------------------------------------------------------------------
    'Manage the version/level names and numbers versus
    '#defines for the sentinel LM calls
    '-----------------------------------------------------------------------------------
    Private Sub LicenseManager()
        Dim i As Short
        Dim featureFile As String

        ' Cleared so that an ErrorNum of 4 seen later can only come from this run's checkout
        ' attempts.
        LMLicense.ErrorNum = 0

        For i = 1 To NumberFeatures
            ' First stage: a standalone checkout for each feature, with no stop on ErrorNum 4, so
            ' a 4 set here still reaches the next stage.
            featureFile = VLS_STANDALONE
            If GetLicense(FeatureNames(i), LicenseVersions(i), featureFile) Then
                ProgramLevel = FeatureLevels(i)
                LicenseVersion = LicenseVersions(i)
                GoTo OuttaHere
            End If
        Next i

        'Standalone license not found try a general broadcast
        'Cleanup from previous failed call
        Call Cleanup()

        ' Second stage, after Cleanup has cleared the failed standalone attempt; True means either
        ' a licence was found or the search stopped on ErrorNum 4.
        If DefinedServer() Then
            'Found Licenses
        Else
            ' With no LMHost.ini success and ErrorNum not 4, a broadcast is tried; if ErrorNum is
            ' already 4 it stays 4 and the broadcast is skipped.
            If LMLicense.ErrorNum <> 4 Then
                'Didn't find any Standalone Licenses and there is no LMHost.ini file
                'Resort to a General Broadcast
                Call Cleanup()
                For i = 1 To NumberFeatures
                    ' An empty server string asks for a general broadcast; if every feature fails
                    ' without ErrorNum 4, ErrorNum is overwritten with 10.
                    featureFile = ""
                    If GetLicense(FeatureNames(i), LicenseVersions(i), featureFile) Then
                        ProgramLevel = FeatureLevels(i)
                        LicenseVersion = LicenseVersions(i)
                        GoTo OuttaHere
                    Else
                        If LMLicense.ErrorNum = 4 Then
                            GoTo OuttaHere
                        End If
                    End If
                Next i
                'License not found or connection to License Server was unsuccesful
                LMLicense.ErrorNum = 10
            End If
        End If

' Every path, success or failure, ends here so LicenseInfo can evaluate ErrorNum and the handle.
OuttaHere:
        LicenseInfo()

    End Sub
    '-----------------------------------------------------------------------------------
    'Aquire the attributes of the feature that was checked out
    '-----------------------------------------------------------------------------------
    Private Sub GetFeatureInfo()

        Dim vmInfo As New SentinelRMSCore.Structs.VLSVMInfo

        Dim TimeLeftInSeconds As Integer

        Dim HandleTimeLeftInSeconds As Integer

        ' structSz must hold the marshalled size of each structure before it is passed to the API.
        vmInfo.structSz = Marshal.SizeOf(vmInfo)
        LMLicense.NumberDaysLeft = 0
        LMLicense.Locked = False

        Dim fd As New SentinelRMSCore.Structs.VLSFeatureInfo
        fd.structSz = Marshal.SizeOf(fd)

        Try
            ' Asks for the attributes of the feature named by FeatureName and FeatureVersion; any
            ' non-success status is stored directly as ErrorNum below.
            Status = Obj_RMSDKCore.VLSgetFeatureInfo(FeatureName, FeatureVersion, 1, fd)

            If Status = LS_SUCCESS Then
                'See how long the license has before it expires
                If fd.is_standalone = 1 Then
                    LMLicense.StandaloneLicense = True
                End If

                ' Trial comes first; commuter needs both a standalone licence and isCommuter equal
                ' to 2; anything else is normal, so a network licence is never marked commuter.
                If fd.lic_type = TrialLicense Then
                    LMLicense.TypeOfLicense = 1
                ElseIf LMLicense.StandaloneLicense And fd.isCommuter = 2 Then
                    LMLicense.TypeOfLicense = 2
                Else
                    LMLicense.TypeOfLicense = 3
                End If

                If LMLicense.TypeOfLicense = TrialLicense Then
                    If LS_SUCCESS = Obj_RMSDKCore.VLSgetTrialPeriodLeft(FeatureName, FeatureVersion, TimeLeftInSeconds) Then
                        ' Int truncates, so 200000 seconds (2.31 days) gives 2 days left on a
                        ' trial.
                        LMLicense.NumberDaysLeft = CInt(Int(TimeLeftInSeconds / 86400.0#)) '86400 seconds per day
                        LMLicense.num_licenses = fd.num_licenses
                    End If
                Else
                    ' Enc sums the character codes of vendor_info, and the sum must equal
                    ' VendorAns or MP, or ErrorNum becomes 60.
                    If Enc(fd.vendor_info) <> VendorAns And Enc(fd.vendor_info) <> MP Then
                        LMLicense.ErrorNum = 60 'VLS_CHECK_LICENSEFILE
                    ElseIf fd.death_day = VLS_NO_EXPIRATION Then
                        LMLicense.ErrorNum = 90 'VLS_FILE_OUTOFDATE
                    Else
                        'Get number of days left on license
                        If LS_SUCCESS = Obj_RMSDKCore.VLSgetFeatureTimeLeftFromHandle(LMHandle, HandleTimeLeftInSeconds) Then
                            ' CInt rounds instead of truncating: 200000 seconds gives 2, 230000
                            ' seconds (2.66 days) gives 3, and 216000 (2.5) rounds to even, giving
                            ' 2.
                            LMLicense.NumberDaysLeft = CInt(HandleTimeLeftInSeconds / 86400.0#)
                        End If

                        ' Only the value 2 counts as not locked; any other value is treated as
                        ' node-locked.
                        If (fd.is_node_locked = 2) Then '1 = Locked / 2 = Not Locked
                            LMLicense.Locked = False
                        Else
                            LMLicense.Locked = True
                        End If

                        If LMLicense.Locked = True Then
                            If LMLicense.StandaloneLicense Then
                                ' Parsing is skipped when the first character is NUL, leaving
                                ' locking_code and locking_crit unchanged.
                                If Asc(Mid(fd.cl_lock_info, 1, 1)) <> 0 Then
                                    ' Standalone lock info has the form criterion-code, e.g.
                                    ' "10-XYZ" gives code "XYZ" and, below, criterion 10.
                                    LMLicense.locking_code = Trim(Mid(fd.cl_lock_info, InStr(1, fd.cl_lock_info, "-") + 1))
                                    LMLicense.locking_crit = CInt(Mid(fd.cl_lock_info, 1, InStr(1, fd.cl_lock_info, "-") - 1))
                                End If
                            Else
                                ' Server lock info is cut at the first "$" and then split at "-",
                                ' e.g. "10-XYZ$more" gives "10-XYZ", then criterion 10 and code
                                ' "XYZ".
                                LMLicense.locking_code = Trim(Mid(fd.server_locking_info, 1, InStr(1, fd.server_locking_info, "$") - 1))
                                LMLicense.locking_crit = CInt(Mid(LMLicense.locking_code, 1, InStr(1, LMLicense.locking_code, "-") - 1))
                                LMLicense.locking_code = Mid(LMLicense.locking_code, InStr(1, LMLicense.locking_code, "-") + 1)
                                LMLicense.num_licenses = fd.num_licenses
                            End If

                            If LMLicense.TypeOfLicense <> CommuterLicense Then
                                ' Status is still LS_SUCCESS at this point, so this tests whether
                                ' VLSisVirtualMachine succeeded; on failure no VM check is made.
                                If Status = Obj_RMSDKCore.VLSisVirtualMachine(vmInfo) Then
                                    If vmInfo.isVirtualMachine = 1 Then
                                        ' Hex(&H2010) is "2010" and CInt reads it as decimal 2010,
                                        ' matching criteria parsed from lock-info text such as
                                        ' "2010-..."; on a virtual machine only 2010 or 3010 avoid
                                        ' ErrorNum 70.
                                        If LMLicense.locking_crit <> CInt(Hex(&H2010)) Then 'VLS_LOCK_PROCESSOR_APPLIES_ID_1
                                            If LMLicense.locking_crit <> CInt(Hex(&H3010)) Then 'VLS_LOCK_DISK_APPLIES_ID_1
                                                LMLicense.ErrorNum = 70 'VLS_NO_VIRTUAL_MACHINE
                                            End If
                                        End If
                                    Else
                                        ' On a physical machine criteria 2010, 3010 and 80 are
                                        ' accepted; any other value sets ErrorNum 100.
                                        If LMLicense.locking_crit <> CInt(Hex(&H2010)) Then 'VLS_LOCK_PROCESSOR_APPLIES_ID_1
                                            If LMLicense.locking_crit <> CInt(Hex(&H3010)) Then 'VLS_LOCK_DISK_APPLIES_ID_1
                                                If LMLicense.locking_crit <> CInt(Hex(VLS_LOCK_PORTABLE_SERV)) Then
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

            Else
                ' A failed VLSgetFeatureInfo keeps the handle but makes LicenseInfo release it,
                ' because ErrorNum is no longer 0.
                LMLicense.LMError = True
                LMLicense.ErrorNum = Status

            End If
        Catch ex As SentinelRMSCore.RMSException.RMSLicenseCoreException
            ' The exception's error code goes through a string and is converted back to the
            ' Integer ErrorNum.
            LMLicense.ErrorNum = CStr(ex.getErrorCode)
            LMLicense.LMError = True
        End Try
    End Sub

    '-----------------------------------------------------------------------------------
    'Used for locking code
    '-----------------------------------------------------------------------------------
    Private Function Enc(s As String) As Double
        Dim z As Integer
        Dim c As Double = 0

        ' Adds up character codes, so order does not matter: "AB" and "BA" both give 65 + 66 =
        ' 131.
        For z = 1 To Len(s)
            c = c + Asc(Mid(s, z, 1))
        Next z

        Enc = c
    End Function

    '-----------------------------------------------------------------------------------
    ' Check for errors in the license
    '-----------------------------------------------------------------------------------
    Public Sub LicenseInfo()
        ' With no handle, ErrorNum keeps whatever the checkout stages left, such as 4 or 10.
        If LMHandle <> 0 Then
            Call GetFeatureInfo()
        End If

        'Check errors in the license
        If LMLicense.ErrorNum = LS_SUCCESS Then
            ' Success sets KeyFound and the text label; failure releases the licence, which zeroes
            ' LMHandle so LicenseError will report it.
            KeyFound = True
            GetTypeOfLicense()
        Else
            KeyFound = False
            ReleaseLicense()
        End If
    End Sub

    '-----------------------------------------------------------------------------------
    'Check for license errors
    'Note:  Any errors in this program will cause the code to terminate
    '-----------------------------------------------------------------------------------
    Public Function LicenseError() As Boolean
        ' An empty severity at the end means no error; any text is shown and True is returned.
        Dim severity As String = ""
        Dim functionName As String = ""

        If LMLicense.LMError Then
            functionName = "SentinelLM "
        End If

        ' Messages are built only when no licence handle is held; with a handle this returns False
        ' whatever ErrorNum holds.
        If LMHandle = 0 Then
            Select Case LMLicense.ErrorNum
                ' ErrorNum 0 with no handle means nothing was checked out, for example after a DLL
                ' load failure in SentinelLM.
                Case LS_SUCCESS
                    severity = "Licensing Error!" & vbCrLf & functionName & "Unable to get License!"
                Case 4
                    severity = "Unable to find a license.  Please check that you have a valid " & vbCrLf & _
                               "Standalone license or that a valid Network license is available." & _
                               vbCrLf & "To help find a network license add LMHost.ini file with server " & _
                               vbCrLf & "name to application folder or set system environment variable " & vbCrLf & _
                               "to server name."

                ' Code 10 is set by LicenseManager when the general broadcast fails for every
                ' feature.
                Case 10
                    If AllLicensesInUse Then
                        severity = "License Not Found! " & vbCrLf & "All Network licenses are in use."
                    Else
                        severity = "Standalone license not found and general broadcast for a Network license failed."
                    End If

                ' When not all licences are in use, code 11 falls back to a bare "Error # 11"
                ' text.
                Case 11
                    If AllLicensesInUse Then
                        severity = "License Not Found! " & vbCrLf & "All Network licenses are in use."
                    Else
                        severity = severity & "Error # " & LMLicense.ErrorNum
                    End If

                Case 20 'vls_update_failed
                    severity = "License Update Failed!" & vbCrLf & functionName & _
                        "Error # " & LMLicense.ErrorNum & vbCrLf & "Program will terminate."

                Case 70 'vls_no_virtual_machine
                    severity = "This License is not supported on a virtual machine." & _
                               "  Please contact license@vendor.example for a virtual machine License."
                Case Else
                    severity = "License Not Recognized!" & vbCrLf & functionName & _
                        "Error # " & LMLicense.ErrorNum & vbCrLf & "Program will terminate."
            End Select
        End If

        ' Returns True after showing the message so the caller can decide whether to stop.
        If severity = "" Then
            LicenseError = False
        Else
            LicenseError = True
            MsgBox(severity, MsgBoxStyle.Exclamation)
        End If

    End Function

    '-----------------------------------------------------------------------------------
    'Release the license...Used even when not in use
    '-----------------------------------------------------------------------------------
    Public Sub ReleaseLicense()
        ' Without a handle nothing is released and no library is freed; LMHandle is still set to
        ' 0.
        If LMHandle <> 0 Then
            Try
                ' Gives back Units, ends the API session and frees the libraries loaded in
                ' SentinelLM; any exception is swallowed.
                Status = Obj_RMSDKCore.LSRelease(LMHandle, Units, Nothing)
                Status = Obj_RMSDKCore.VLScleanup()
                'Sentinel API FreeLibrary
                FreeLibrary(hlSafeNetdll)
                'RMSDKCore FreeLibrary
                If Not OS64Flag Then
                    ' The RMS core handle is only freed on 32-bit, matching SentinelLM, which
                    ' loads that DLL only there.
                    FreeLibrary(hlRMSdll)
                End If
                ' Drops the wrapper object and forces collection and finalizers so it is finalized
                ' here rather than at some later collection.
                Obj_RMSDKCore = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()

            Catch
                'Do nothing
            End Try
        End If
        LMHandle = 0
    End Sub

    '-----------------------------------------------------------------------------------
    'Return reflected string
    '-----------------------------------------------------------------------------------
    Public Function GetS(ByVal Feature As String) As String
        Dim retStr As String
        retStr = """"
        GetS = retStr
    End Function

    '-----------------------------------------------------------------------------------
    'Open Log File
    '-----------------------------------------------------------------------------------
    Private Sub OpenSentinelLMLogFile()
        ' The log goes in a vendor folder under the user's local application data.
        LocalApplicationDataPath = System.Environment.GetFolderPath _
                                    (System.Environment.SpecialFolder.LocalApplicationData)
        LocalApplicationDataPath &= "\Example Engineering"
        'Delete any previous logfile 
        LogFileName = LocalApplicationDataPath & "\" & "ZENLELIX_SentinelLM.log"
        ' Deleted at the start of each run so the log holds only the current attempt.
        KillFile(LogFileName)
    End Sub

    '-----------------------------------------------------------------------------------
    'Write Error Message to Log File
    '-----------------------------------------------------------------------------------
    Private Sub WriteErrorLog(ByVal message As String, _
                              ByVal api As String, _
                              ByVal Feature As String, _
                              ByVal version As String, _
                              ByVal server As String)

        On Error GoTo FileErrHandler
        LogFileNumber = FreeFile()
        FileOpen(LogFileNumber, LogFileName, OpenMode.Append)

        Dim licCase As String

        If LCase(server) = VLS_STANDALONE Then
            licCase = "Standalone"
        Else
            licCase = "Network"
        End If

        PrintLine(LogFileNumber, Today & " " & TimeOfDay & " " & api & " " & Feature & " " & version & " " & licCase)
        PrintLine(LogFileNumber, "      " & message & vbCrLf)
FileErrHandler:
        FileClose(LogFileNumber)
    End Sub

#Region "MISC CALLS"
    '-----------------------------------------------------------------------------------
    'Clean up from VLS procedures
    '-----------------------------------------------------------------------------------
    Public Sub Cleanup()
        ' Exceptions are ignored, including when Obj_RMSDKCore is already Nothing after
        ' ReleaseLicense.
        Try
            Status = Obj_RMSDKCore.VLScleanup()
        Catch
            'Do nothing
        End Try
    End Sub

    '-----------------------------------------------------------------------------------
    'Squeeze spaces from the input string
    '-----------------------------------------------------------------------------------
    Public Function Squeeze(ByVal s As String) As String
        Dim i As Integer
        Squeeze = ""

        ' Drops only the space character; tabs and other whitespace stay, e.g. "A B  C" becomes
        ' "ABC".
        For i = 1 To Len(s)
            If Mid(s, i, 1) <> " " Then Squeeze = Squeeze & Mid(s, i, 1)
        Next
    End Function

    '-----------------------------------------------------------------------------------
    'Delete unwanted log file
    '-----------------------------------------------------------------------------------
    Public Sub KillFile(ByRef fileName As String)
        Dim checkFile As String

        Try
            ' Dir returns an empty string when no file matches, so Kill runs only for an existing
            ' file; any error is swallowed.
            checkFile = Dir(fileName)

            If checkFile <> "" Then
                Kill(fileName)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns the numeric LMLicense.TypeOfLicense and the standalone flag into the TypeOfLicense
    ''' text; LicenseInfo calls it after a successful checkout.
    ''' </summary>
    Public Sub GetTypeOfLicense()
        If LMLicense.StandaloneLicense Then
            If LMLicense.TypeOfLicense = TrialLicense Then
                TypeOfLicense = "Trial Standalone"
            ElseIf LMLicense.TypeOfLicense = CommuterLicense Then
                TypeOfLicense = "Commuter"
            Else
                TypeOfLicense = "Standalone"
            End If
        Else
            ' Network licences have no commuter label because GetFeatureInfo sets the commuter
            ' code only for standalone licences.
            If LMLicense.TypeOfLicense = TrialLicense Then
                TypeOfLicense = "Trial Network"
            Else
                TypeOfLicense = "Network"
            End If
        End If


    End Sub

#End Region
End Module
