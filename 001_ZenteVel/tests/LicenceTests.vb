Imports System.IO
Imports System.Reflection
Imports ZenteVel

''' <summary>
''' The licence request and release of modLMInterface against the licence SDK stand-in, which
''' refuses every request. None of these reaches LicenseError's message box.
''' </summary>
Public Class LicenceTests

    ' The stand-in's refusal: LS_NOAUTHORIZATIONAVAILABLE (&HC8001005) as the SDK's signed status.
    Private Const NoLicenceStatus As Integer = &HC8001005

    Private Shared Function Member(name As String) As MemberInfo
        Return GetType(modLMInterface).GetMember(name, BindingFlags.NonPublic Or BindingFlags.Static)(0)
    End Function

    ' SentinelLM's steps before LicenseManager, all but loading the SDK's Windows DLL; returns the
    ' log file of this run (its folder is the installer's).
    Private Shared Function StartCheck() As String
        DirectCast(Member("InitLMConstants"), MethodInfo).Invoke(Nothing, Nothing)
        DirectCast(Member("Publisher"), FieldInfo).SetValue(Nothing, "Example Engineering Ltd.")
        DirectCast(Member("Units"), FieldInfo).SetValue(Nothing, 1UI)
        DirectCast(Member("OpenSentinelLMLogFile"), MethodInfo).Invoke(Nothing, Nothing)
        LMLicense.LMError = False
        LMLicense.ErrorNum = 0
        Dim logFile As String = DirectCast(Member("LogFileName"), FieldInfo).GetValue(Nothing).ToString.Replace("\"c, Path.DirectorySeparatorChar)
        Directory.CreateDirectory(Path.GetDirectoryName(logFile))
        Return logFile
    End Function

    <Fact>
    Public Sub GetLicense_Refused_LeavesNoHandleSetsErrorAndLogsAttempt()
        Dim logFile As String = StartCheck()

        Assert.False(GetLicense("CSIxR", "2016", "no-net"))

        Assert.Equal(0, LMHandle)
        Assert.Equal(NoLicenceStatus, LMLicense.ErrorNum)
        Assert.True(LMLicense.LMError)
        Dim logLines() As String = File.ReadAllLines(logFile)
        Assert.EndsWith("LSRequest CSIxR 2016 Standalone", logLines(0))
        Assert.Contains("status &HC8001005", logLines(1))
    End Sub

    <Fact>
    Public Sub LicenseManager_EveryPlaceRefuses_EndsWithError10()
        Dim logFile As String = StartCheck()
        ExecutableFilePath = Path.Combine(Path.GetTempPath(), "LicenceTests") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(ExecutableFilePath)
        File.WriteAllText(ExecutableFilePath & "LMHost.ini", "lmserver1" & vbCrLf)

        DirectCast(Member("LicenseManager"), MethodInfo).Invoke(Nothing, Nothing)

        ' Standalone, the LMHost.ini server, then the broadcast; none gives a handle.
        Dim attempts = File.ReadAllLines(logFile).Where(Function(l) l.Contains(" LSRequest ")).ToArray()
        Assert.Equal(3, attempts.Length)
        Assert.EndsWith("Standalone", attempts(0))
        Assert.EndsWith("Network", attempts(1))
        Assert.EndsWith("Network", attempts(2))
        Assert.Equal(0, LMHandle)
        Assert.False(KeyFound)
        ' LicenseError's "general broadcast ... failed" message, not "all licenses in use".
        Assert.Equal(10, LMLicense.ErrorNum)
        Assert.False(CBool(DirectCast(Member("AllLicensesInUse"), FieldInfo).GetValue(Nothing)))
    End Sub

    <Fact>
    Public Sub GetLicense_AfterReleaseDroppedTheSdkObject_CreatesANewOne()
        StartCheck()
        Dim sdk As FieldInfo = DirectCast(Member("Obj_RMSDKCore"), FieldInfo)
        sdk.SetValue(Nothing, Nothing)

        Assert.False(GetLicense("CSIxR", "2016", ""))

        Assert.NotNull(sdk.GetValue(Nothing))
    End Sub

    <Fact>
    Public Sub ReleaseLicense_WithNoHandle_ChangesNothing()
        StartCheck()
        GetLicense("CSIxR", "2016", "no-net")
        Dim sdk As FieldInfo = DirectCast(Member("Obj_RMSDKCore"), FieldInfo)
        Dim sdkBefore As Object = sdk.GetValue(Nothing)

        ReleaseLicense()

        Assert.Equal(0, LMHandle)
        Assert.Same(sdkBefore, sdk.GetValue(Nothing))
        Assert.Equal(NoLicenceStatus, LMLicense.ErrorNum)
    End Sub

End Class
