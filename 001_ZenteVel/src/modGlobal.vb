' Holds the add-in's shared state and helpers: the Revit UIApplication reference, the form-cancel
' flag, the program folder and program-level names, and kernel32 declarations for memory status
' and DLL loading. SetRevitApplication must run before any code that reads the active document,
' and it also hooks assembly resolution. InitializeLevel sets ExecutableFilePath, which LoadDLL
' then relies on, and it starts licensing through MainLM, whose result CheckOnLicense inspects.
' The remaining routines show the exchange-file dialogs, answer Revit dialog events and run
' cleanup after a global error.
Option Strict On
Option Explicit On
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.REX.Framework
Friend Module modGlobal
    'a module for taking care of global variables and constants

    Friend Const ZENLELIX_Name As String = "Sample Engineering Inc" 'used for registry stuff
    Friend Const VER_PLATFORM_WIN32_NT As Integer = 2
    Friend Const VER_PLATFORM_WIN32_WINDOWS As Integer = 1

    ''' <summary>
    ''' Always ends in a backslash once InitializeLevel has run, so file names can be appended
    ''' directly.
    ''' </summary>
    Friend ExecutableFilePath As String 'path where the main program is located

    ''' <summary>
    ''' Fields mirror the kernel32 memory-status structure in order and width, because
    ''' GlobalMemoryStatus fills it by reference; reordering them would scramble the values.
    ''' </summary>
    Public Structure MEMORYSTATUS
        Public dwLength As Integer
        Public dwMemoryLoad As Integer
        Public dwTotalPhys As Integer
        Public dwAvailPhys As Integer
        Public dwTotalPageFile As Integer
        Public dwAvailPageFile As Integer
        Public dwTotalVirtual As Integer
        Public dwAvailVirtual As Integer
    End Structure

    Declare Sub GlobalMemoryStatus Lib "kernel32" (ByRef lpmstMemStat As MEMORYSTATUS)
    ''' <summary>
    ''' Uses the ANSI entry point and returns 0 on failure, which is the value LoadDLL tests.
    ''' </summary>
    Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Integer
    Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Integer) As Integer

    'For programming level
    Friend Const LEVEL_NONLINEAR As Short = 1
    Friend Const NumberProgramLevels As Short = 1
    Friend ProgramLevel As Long
    ''' <summary>
    ''' The upper bound is NumberProgramLevels (1), so the valid indices are 0 and 1, and
    ''' LEVEL_NONLINEAR addresses slot 1.
    ''' </summary>
    Friend ProgramLevelName(NumberProgramLevels) As String

    Friend VendorAns As Double = 906
    Friend MP As Double = 1208
    'DatFile Related
    Friend globXAxis As New XYZ(1, 0, 0)
    Friend globYAxis As New XYZ(0, 1, 0)
    Friend globZAxis As New XYZ(0, 0, 1)
    Friend FormCancelled As Boolean 'Form is cancelled if clicked on Cancel Button
    Friend DoRevitSelectedItemsOnly As Boolean
    ''' <summary>
    ''' Shared by the export code, which resolves elements through
    ''' pApplication.ActiveUIDocument.Document.
    ''' </summary>
    Friend pApplication As UIApplication 'Pointer to Revit Application

    Friend Function GetFormCancelled() As Boolean
        GetFormCancelled = FormCancelled
    End Function
    Friend Sub SetFormCancelled(ByVal b As Boolean)
        FormCancelled = b
    End Sub
    ''' <summary>
    ''' Each call attaches another AssemblyResolve handler, so calling it more than once leaves
    ''' several handlers registered.
    ''' </summary>
    Friend Sub SetRevitApplication(ByRef pApp As UIApplication)
        pApplication = pApp

        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf OnAssemblyResolve
    End Sub
    ''' <summary>
    ''' Passes every unresolved assembly request to REXAssemblies.Resolve, together with the
    ''' executing assembly as the reference point.
    ''' </summary>
    Friend Function OnAssemblyResolve(sender As Object, args As ResolveEventArgs) As Reflection.Assembly

        Dim execAssembly As System.Reflection.Assembly
        execAssembly = System.Reflection.Assembly.GetExecutingAssembly()

        Return REXAssemblies.Resolve(sender, args, "2016", execAssembly)

    End Function

    Friend Sub InitializeLevel()
        ExecutableFilePath = My.Application.Info.DirectoryPath
        ' For example, a folder path given without a trailing backslash gets one added here; one
        ' that already ends in a backslash is left as it is.
        If Right(ExecutableFilePath, 1) <> "\" Then ExecutableFilePath = ExecutableFilePath & "\"
        ProgramLevelName(LEVEL_NONLINEAR) = " "
        Call MainLM()
    End Sub
    ''' <summary>
    ''' Loads DLL from ExecutableFilePath and returns its handle through hDLL, which is 0 on
    ''' failure. It returns True on success. bSilent suppresses the error box but not the False
    ''' result.
    ''' </summary>
    Friend Function LoadDLL(ByVal DLL As String, ByRef hDLL As Integer, Optional ByVal bSilent As Boolean = False) As Boolean
        ' Serious problem if DLL is not found
        Dim FullDLL As String : FullDLL = ""
        LoadDLL = False
        FullDLL = ExecutableFilePath & DLL
        hDLL = LoadLibrary(FullDLL)
        If hDLL = 0 Then
            If Not bSilent Then
                MsgBox("File " & FullDLL & " Not Found!!", MsgBoxStyle.Critical)
            End If
        Else
            LoadDLL = True
        End If
    End Function
    Friend Sub CheckOnLicense()
        ' On Error Resume Next makes any failing statement continue with the next one, so an error
        ' inside a check does not stop the routine.
        On Error Resume Next
        If LMHandle = 0 Then Exit Sub 'Licensing is not enabled.
        If LMLicense.LMError Then Exit Sub
        If LMLicense.ErrorNum = ERR_FEATURE_NOT_FOUND Then
            KeyFound = False
            Exit Sub 'CodeMeter-REX Protection Key Not Found
        End If
        ' Days left must lie between 0 and 750 inclusive; for example, -1 or 751 sets TIME_CHANGED
        ' and clears KeyFound.
        If LMLicense.NumberDaysLeft < 0 Or LMLicense.NumberDaysLeft > 750 Then
            LMLicense.ErrorNum = TIME_CHANGED
            KeyFound = False
            Exit Sub 'Time has been changed to an unrealistic value
        End If
        If LMLicense.TypeOfLicense <> LM_USER_LICENSE_PERPET Then
            If Not LMLicense.Locked Then
                LMLicense.ErrorNum = KEY_NOT_FOUND
                KeyFound = False
                Exit Sub 'Time has been changed!
            End If
        End If
        ' This branches on the module-level TypeOfLicense string, not on LMLicense.TypeOfLicense.
        ' Trial licenses always show the message form. Network and Standalone show it under 30
        ' days, and Commuter under 5 days, and only while ShowMessage is True; reaching or passing
        ' the threshold sets ShowMessage back to True.
        Select Case TypeOfLicense
            Case "Trial Standalone", "Trial Network"
                Dim frm As New MiscMsgForm
                frm.ShowDialog()
                frm.Dispose()
            Case "Network", "Standalone"
                If LMLicense.NumberDaysLeft < 30 Then
                    If LMLicense.ShowMessage Then
                        Dim myForm As New MiscMsgForm
                        myForm.ShowDialog()
                        myForm.Dispose()
                    End If
                Else
                    LMLicense.ShowMessage = True
                End If
            Case "Commuter"
                If LMLicense.NumberDaysLeft < 5 Then
                    If LMLicense.ShowMessage Then
                        Dim frmMsg As New MiscMsgForm
                        frmMsg.ShowDialog()
                        frmMsg.Dispose()
                    End If
                Else
                    LMLicense.ShowMessage = True
                End If
        End Select
    End Sub
    Friend Function GetThisDLLPath() As String
        Return System.IO.Path.GetDirectoryName( _
            System.Reflection.Assembly.GetExecutingAssembly.Location)
    End Function
    ''' <summary>
    ''' Returns the system temp folder, or, if reading it throws, shows a message and returns the
    ''' folder of this assembly instead.
    ''' </summary>
    Friend Function GetTempPath() As String
        ' get path of current executable
        Try

            Return System.IO.Path.GetTempPath()
        Catch ex As Exception
            MsgBox("Unable to get path to the temporary folder. " _
                    & "The caller does not have the required permissions.")
        End Try
        Return System.IO.Path.GetDirectoryName( _
       System.Reflection.Assembly.GetExecutingAssembly.Location)

    End Function
    ''' <summary>
    ''' Trims, then upper-cases with the invariant culture, so the result does not depend on the
    ''' user's locale; for example, " rvt " becomes "RVT".
    ''' </summary>
    Friend Function UCASEX(ByVal name As String) As String
        Dim s1 As String : s1 = Trim(name)
        UCASEX = s1.ToUpper(Globalization.CultureInfo.InvariantCulture())
    End Function
    ''' <summary>
    ''' Only dialogs whose HelpId is -1 are answered automatically; every other dialog is left to
    ''' show normally.
    ''' </summary>
    Public Sub AddDialogBoxEvent(ByVal sender As Object, ByVal e As Autodesk.Revit.UI.Events.DialogBoxShowingEventArgs)
        Select Case e.HelpId
            Case -1
                e.OverrideResult(1001)  ' default value
        End Select
    End Sub

    Friend Sub CenterForm(ByRef X As Form)
        ' Integer division centres the form on the primary screen; for example, a 1920-wide screen
        ' and an 800-wide form give Left = 560.
        X.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - X.Width) \ 2
        X.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - X.Height) \ 2
    End Sub
    ''' <summary>
    ''' Closes the form, then marks it as not cancelled; callers read the result later through
    ''' GetFormCancelled.
    ''' </summary>
    Friend Sub DoFormOK(ByRef FormName As Form)
        FormName.Close()
        FormCancelled = False
    End Sub
    Friend Sub LoadAboutForm()
        Dim aboutForm As New frmAbout
        aboutForm.ShowDialog()
        aboutForm.Dispose()
    End Sub
    ''' <summary>
    ''' Each cleanup step has its own empty Catch, so a failure in one still lets the later steps
    ''' run. The XML elements are written before the XML file is closed, and the license is released
    ''' last.
    ''' </summary>
    Friend Sub OverAllGlobalError(ByVal e As Exception, ByVal operationName As String)
        Try
            AddWarning(e.Message, 0, operationName)
        Catch
        End Try
        Try
            Call CloseLogFile()
        Catch
        End Try
        Try
            Call WriteXMLElements()
        Catch
        End Try
        Try
            Call CloseXMLFile()
        Catch
        End Try
        Try
            Call ReleaseLicense()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Returns the chosen path, or "" when the user cancels. With a project file name, the dialog
    ''' opens in that file's folder and suggests a matching exchange-file name.
    ''' </summary>
    Friend Function SetExportEXRDialog(ByVal revitProjectFilename As String) As String
        SetExportEXRDialog = ""
        Dim myDialog As SaveFileDialog
        myDialog = New SaveFileDialog

        If Not String.IsNullOrEmpty(revitProjectFilename) Then
            myDialog.InitialDirectory = IO.Path.GetDirectoryName(revitProjectFilename)
            myDialog.FileName = GuessExrFileName(revitProjectFilename)
        End If

        myDialog.DefaultExt = ""
        myDialog.Title = "Save EXR File"
        myDialog.Filter = "Etabs Revit Structure Exchange Files (*.exr)|*.exr"

        ' show save file dialog

        If myDialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            myDialog.Dispose()
            SetExportEXRDialog = ""
            Exit Function
        End If

        ' retrieve file name

        SetExportEXRDialog = myDialog.FileName
        myDialog.Dispose()
    End Function
    ''' <summary>If the RevitModel is named "Model.rvt", then suggest "Model.exr" for export</summary>
    Private Function GuessExrFileName(ByVal revitmodelFilename As String) As String
        ' UCASEX makes the extension test case-insensitive, so ".RVT" and ".rvt" both qualify. The
        ' returned name keeps the directory part of the input, and any other extension yields
        ' "Untitled".
        If UCASEX(Right(revitmodelFilename, 4)) = ".RVT" Then
            Return Mid(revitmodelFilename, 1, Len(revitmodelFilename) - 4) & ".exr"
        Else
            Return "Untitled"
        End If
    End Function
    ''' <summary>
    ''' Returns the selected file's path, or "" when the dialog is not confirmed with OK. The
    ''' starting folder is the model's folder when a model file name is given.
    ''' </summary>
    Friend Function ImportEXRDialog(ByVal revitModelFilename As String) As String
        Dim myDialog As OpenFileDialog
        Dim fileSelected As Boolean

        myDialog = New OpenFileDialog
        myDialog.DefaultExt = ""
        myDialog.Title = "Open EXR File"
        myDialog.Filter = "Etabs Revit Structure Exchange Files (*.EXR)|*.EXR"
        If Not String.IsNullOrEmpty(revitModelFilename) Then
            myDialog.InitialDirectory = IO.Path.GetDirectoryName(revitModelFilename)
        End If
        ' show open file dialog

        fileSelected = (myDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK)
        myDialog.Dispose()

        ' check for user cancel

        If fileSelected Then
            ImportEXRDialog = myDialog.FileName
        Else
            ImportEXRDialog = ""
            Exit Function
        End If
    End Function
End Module
