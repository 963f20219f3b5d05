' Keeps a per-session text log that is opened for appending in UTF-8, gets a header, collects
' warnings and element changes, and writes a grouped change summary when it is closed.
' SetLogFileName must run before OpenLogFile, which resets the counters and the change store.
' AddWarning, LogMove, LogChange and LogDeletedElements do nothing to the log until it is open.
' CloseLogFile writes the collected changes through the same writer before closing it, then
' reports the warning count. When the file cannot be opened, warnings go to message boxes and
' changes are dropped.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture


Module modLogFile

    Friend LogFileName As String ' Full path name

    Dim LogWriter As StreamWriter

    Dim TotalWarnings As Long
    ''' <summary>
    ''' Gate for every write. It stays False when the user cancels the save dialog or every attempt
    ''' to open the file fails.
    ''' </summary>
    Dim LogFileOpened As Boolean
    ''' <summary>
    ''' Maps a change description to a map of element id to detail text. Both levels are sorted, so
    ''' the summary comes out in key order.
    ''' </summary>
    Private mChanges As SortedDictionary(Of String, SortedDictionary(Of Integer, String))

    Friend Sub WrapUpEXRImport()

        If StatusForm IsNot Nothing Then
            StatusForm.Close()
        End If

        ' The log is closed before the XML calls, so the change summary and the warning message
        ' come first.
        CloseLogFile()
        WriteXMLElements()
        CloseXMLFile()
        ReleaseLicense()

    End Sub


    'prepares a .LOG text file for writing
    Friend Sub OpenLogFile(ByVal AutoDeskModel As modVer3.S_AutoDeskModel?, ByVal aFilename As String, ByVal importOrExport As String)
        TotalWarnings = 0
        LogFileOpened = False

        mChanges = New SortedDictionary(Of String, SortedDictionary(Of Integer, String))

        Dim dt As DateTime = DateTime.Now
        Dim strlocaldate As String = dt.ToString("yyyy-MM-dd HH\:mm\:ss")

        LogWriter = CreateLogStreamWriter()
        ' If no file could be opened, the header is not written and the Revit version check below
        ' is skipped. mChanges is still reset, but LogChange ignores it while the log is closed.
        If Not LogFileOpened Then Return

        LogWriter.WriteLine()

        Dim fileName As String = Path.GetFileName(aFilename)
        Dim firstLineInLog As String = "File """ & fileName & """ " & importOrExport & " at " & strlocaldate
        WriteLogFileLine(firstLineInLog)

        LogWriter.WriteLine()

        If AutoDeskModel.HasValue Then
            'For example: File written by AutoCAD Architecture version 2010 Beta 1 for selected objects.
            firstLineInLog = "File written by " & AutoDeskModel.Value.originatingProgramName & " version " &
             AutoDeskModel.Value.originatingProgramVersion
            ' The double negative means the suffix is added only when SelectedObjectOnly is True.
            If Not AutoDeskModel.Value.SelectedObjectOnly = False Then
                firstLineInLog += " for selected objects"
            End If
            WriteLogFileLine(firstLineInLog)
        End If

        Call RevitDBUtils.CheckCurrentRevitVersionAndRevitBuild()
    End Sub

    Private Function CreateLogStreamWriter() As StreamWriter

        Dim aLogFileWriter As StreamWriter = Nothing

        Try
            ' The True argument appends, so earlier sessions' entries stay above the blank line
            ' that OpenLogFile writes.
            aLogFileWriter = New StreamWriter(LogFileName, True,
            New UTF8Encoding())
            LogFileOpened = True
            Return aLogFileWriter

            ' Attempt to open file failed, offer save file dialog.
        Catch ex As Exception
            MessageBox.Show("The file " & LogFileName & " cannot be written out. " & vbNewLine &
            "Please select a diferent location.")
        End Try

        Dim ok As Boolean = False
        Dim i As Integer = 0

        ' Allows five dialog attempts at most: i reaches 5 after the fifth try and ends the loop.
        ' Cancel returns Nothing at once, and LogFileOpened stays False.
        Do
            i += 1
            Dim dlg As SaveFileDialog = New SaveFileDialog()
            ' No overwrite prompt is needed because the chosen file is appended to, not replaced.
            dlg.OverwritePrompt = False
            dlg.FileName = LogFileName
            dlg.InitialDirectory = Path.GetDirectoryName(LogFileName)
            dlg.Filter = ".EXRlog files (*.EXRlog)|*.EXRlog|All files (*.*)|*.*"
            dlg.RestoreDirectory = True

            If dlg.ShowDialog() <> DialogResult.OK Then
                Return Nothing
            End If

            Try
                ' LogFileName takes the chosen path even if opening it then fails, so the next
                ' dialog starts there.
                LogFileName = dlg.FileName
                aLogFileWriter = New StreamWriter(LogFileName, True,
                New UTF8Encoding())
                ok = True
            Catch ex As Exception
                MessageBox.Show("The file " & LogFileName & " cannot be written out." & vbNewLine &
                "Please select a diferent location.")
            End Try
        Loop Until ok Or i > 4

        LogFileOpened = ok
        Return aLogFileWriter

    End Function

    'wrap things up
    Friend Sub CloseLogFile()
        If Not LogFileOpened Then Return
        ' WriteChanges needs the writer and LogFileOpened still valid, so it must run before
        ' Close.
        WriteChanges()
        LogWriter.Close()
        LogFileOpened = False
        ShowWarningMessage()
    End Sub

    Friend Sub WriteLogFileLine(ByVal InString As String)
        If Not LogFileOpened Then Return
        LogWriter.WriteLine(InString)
    End Sub

    Friend Sub SetLogFileName(ByVal inString As String)
        LogFileName = inString
    End Sub

    Friend Sub AddWarning(ByVal ExMsg As String, ByVal elementIDNo As Integer, ByVal OperationName As String)
        Try
            ' The number is TotalWarnings + 1, but TotalWarnings rises only while the log is open,
            ' so message-box warnings all show the same number.
            Dim Prefix As String = "Warning (" & Trim(Str(TotalWarnings + 1)) & ") "

            If Not String.IsNullOrEmpty(ExMsg) Then
                Prefix = Prefix & "Unable to " & OperationName
            Else
                Prefix = Prefix & OperationName
            End If

            ' Example: ExMsg "locked", OperationName "create wall", id 42 gives "Warning (1)
            ' Unable to create wall due to: locked while processing element 42". With an empty
            ' ExMsg it gives "Warning (1) create wall while processing element 42".
            If Not String.IsNullOrEmpty(ExMsg) Then Prefix = Prefix & " due to: " & ExMsg
            ' Ids of zero or below are left out of the text.
            If elementIDNo > 0 Then Prefix = Prefix & " while processing element " & elementIDNo.ToString

            If Not LogFileOpened Then
                MsgBox(Prefix)
            Else
                WriteLogFileLine(Prefix)
                TotalWarnings += 1
                If Not String.IsNullOrEmpty(ExMsg) Then
                    XMLAddChildNode("Message", "Unable to " & OperationName & " due to: " & ExMsg, elementIDNo)
                Else
                    XMLAddChildNode("Issue", OperationName, elementIDNo)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Friend Sub LogMove(ByVal what As String, ByVal movedId As ElementId, ByVal displacement As XYZ)
        Dim moveDescription As String = ""
        If displacement IsNot Nothing Then
            ' Anything within 0.01 ft counts as no movement. For (0.5, 0, 0.005) the text is "by
            ' 0.50 ft, 0.00ft" with Z omitted. For (0, 0, -0.2) it is "down 0.20ft".
            If (Math.Abs(displacement.X) > 0.01 Or Math.Abs(displacement.Y) > 0.01) Then
                moveDescription = String.Format("by {0:F2} ft, {1:F2}ft", displacement.X, displacement.Y)

                If (Math.Abs(displacement.Z) > 0.01) Then
                    moveDescription += String.Format(", {0:F2}ft", displacement.Z)
                End If
            ElseIf displacement.Z > 0.01 Then
                moveDescription = String.Format("up {0:F2}ft", displacement.Z)
            ElseIf displacement.Z < -0.01 Then
                moveDescription = String.Format("down {0:F2}ft", Math.Abs(displacement.Z))
            End If

        End If
        ' The change is logged even when the description stays empty, for example when
        ' displacement is Nothing or too small.
        Call LogChange("Moved " & what, movedId, moveDescription)
    End Sub

    Friend Sub LogChange(ByVal description As String, ByVal eId As ElementId, ByVal changeValue As String)
        If Not LogFileOpened Or mChanges Is Nothing Then Return
        If Not mChanges.ContainsKey(description) Then
            mChanges(description) = New SortedDictionary(Of Integer, String)
        End If
        Dim changes As SortedDictionary(Of Integer, String) = mChanges(description)
        ' Logging the same element again under the same description replaces its earlier detail.
        changes(eId.IntegerValue) = changeValue
    End Sub

    Private Sub WriteChanges()
        For Each entry As KeyValuePair(Of String, SortedDictionary(Of Integer, String)) In mChanges
            Dim description As String = entry.Key
            Dim Changes As SortedDictionary(Of Integer, String) = entry.Value

            If Changes.Count = 0 Then Continue For

            LogWriter.WriteLine()

            Dim atLine As String = description
            ' A single element goes on one line, for example "Moved wall for element 42 by 0.50
            ' ft, 0.00ft". Larger groups get a header line, then one "id detail" line for each
            ' element.
            If Changes.Count = 1 Then
                Dim elId As Integer = Changes.First.Key
                Dim desc As String = Changes.First.Value
                atLine += " for element " & elId.ToString & " " & desc
                WriteLogFileLine(atLine)
            Else
                atLine += " for the following elements:"
                WriteLogFileLine(atLine)
                For Each change As KeyValuePair(Of Integer, String) In Changes
                    Dim elId As Integer = change.Key
                    Dim desc As String = change.Value
                    atLine = elId.ToString & " " & desc
                    WriteLogFileLine(atLine)
                Next
            End If
        Next
    End Sub

    Friend Sub LogDeletedElements(ByVal nature As String, ByVal elementIds As List(Of ElementId))

        If Not LogFileOpened Or mChanges Is Nothing Then Return
        If elementIds Is Nothing Then Return
        If elementIds.Count = 0 Then Return

        Dim description As String = "Deleted " & nature
        If Not mChanges.ContainsKey(description) Then mChanges(description) = New SortedDictionary(Of Integer, String)
        Dim deletedElements As SortedDictionary(Of Integer, String) = mChanges(description)
        For Each eId As ElementId In elementIds
            ' Deletions carry empty detail, so a single deleted element is written as "Deleted
            ' doors for element 42 " with a trailing space.
            deletedElements(eId.IntegerValue) = ""
        Next
    End Sub

    Private Sub ShowWarningMessage()
        ' The count comes from the XML side, not from TotalWarnings, and the box is shown only
        ' when that count is above zero.
        Dim warningCount As Integer = GetTotalWarningsInXML()
        Dim msg As String = If(warningCount = 1, "There is a warning." & vbNewLine, "There are " & Trim(Str(warningCount)) & " warnings." & vbNewLine)
        If warningCount > 0 Then
            msg = msg & "Please check XML file(" & Trim(XMLFileName) & ") for details."
            MsgBox(msg)
        End If
    End Sub

End Module
