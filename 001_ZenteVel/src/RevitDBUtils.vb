Imports System.IO
Imports Autodesk.Revit.DB

Module RevitDBUtils

    ''' <summary>
    ''' Folder paths from Revit's library map. Until ImportSetLibraryPath runs this is Nothing, and
    ''' both library scans then exit with empty results.
    ''' </summary>
    Private RevitLibraryPaths As List(Of String)

    ''' <summary>
    ''' Path of the shared parameter file. It must be set before CreateSharedparameterFile runs, and
    ''' that routine creates the file when it is missing.
    ''' </summary>
    Friend SharedParametersFileName As String

    ''' <summary>
    ''' Localized-to-English names, filled from the resources and from the mapping file. Keys ignore
    ''' case.
    ''' </summary>
    Private InternationalToEnglishFamilyAndParameterDictionary As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' English-to-localized names, filled only from the mapping file. Keys also ignore case.
    ''' </summary>
    Private EnglishToInternationalFamilyAndParameterDictionary As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' True once the shared parameter file was opened without an exception. It is reset to False at
    ''' the start of CreateSharedparameterFile and whenever that routine fails.
    ''' </summary>
    Friend SharedFileDefined As Boolean = False

    ''' <summary>
    ''' Identifies the extensible storage schema for both lookup and creation. Data already stored
    ''' under this GUID is only found while the value stays the same.
    ''' </summary>
    Private ZenleLixXRevit2013GuidSchemaGuidString As String = "d4be718e-e5b6-42e4-b5a4-4f78d98d49d6"

    ''' <summary>
    ''' Refreshes the current release, build and language, then rejects a release that doesn't
    ''' match. Callers should stop the command when this returns False.
    ''' </summary>
    Friend Function CheckMatchingRevitVersion(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData) As Boolean

        ' first set the module variables CurrentRevitRelease and CurrentRevitBuild
        ' and set
        GetCurrentRevitReleaseAndBuild(commandData)

        ' This is a substring test rather than equality, so any reported release text that
        ' contains RevitRelease passes. On failure the user is told and the caller gets False.
        If CurrentRevitRelease.Contains(RevitRelease) = False Then
            MsgBox("ZenleLixXRevit Version 2016.1 requires Revit Structure 2016", MsgBoxStyle.Exclamation)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Fills the module-wide release, build and language values from the running Revit session.
    ''' Both library scans read the language, so this must run before them for the localized folder
    ''' names to be used.
    ''' </summary>
    Friend Sub GetCurrentRevitReleaseAndBuild(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData)

        CurrentRevitRelease = commandData.Application.Application.VersionNumber ' eg. 2008
        CurrentRevitBuild = commandData.Application.Application.VersionBuild ' eg  20080320_1830(x68)
        CurrentRevitLanguage = commandData.Application.Application.Language ' probably Autodesk.Revit.ApplicationServices.LanguageType.English_USA

    End Sub

    ''' <summary>
    ''' Loads name translations from the resources and then from "ZenleLixXRevit Family Name
    ''' Mapping.txt" beside the add-in assembly. Returns False only when the user cancels after a
    ''' problem with the file. The dictionaries are never cleared, so file entries from an earlier
    ''' call remain and keep priority.
    ''' </summary>
    Friend Function InitializeInternationalToEnglishFamilyAndParameterDictionary() As Boolean

        ' Add Chinese to English names to the Dictionary
        InitializeIChineseToEnglishFamilyAndParameterDictionary()

        ' See if ZenleLixXRevit Family Name Mapping.txt exists in the ExecutableFilePath directory
        ExecutableFilePath = My.Application.Info.DirectoryPath
        Dim exrFileSpec As String
        Dim exrFileName As String = "ZenleLixXRevit Family Name Mapping.txt"
        ' The mapping file is looked for only in the folder the add-in assembly runs from.
        exrFileSpec = Path.Combine(ExecutableFilePath, exrFileName)

        ' If it doesn't exists in this directory,  no big deal.
        If Not File.Exists(exrFileSpec) Then
            ' A missing file is normal; the resource names loaded above are then the only
            ' translations.
            Return True
        End If

        ' If the file is there,  open and try to read it
        Dim sReader As StreamReader = Nothing
        ' Any error below, including one raised while opening, lands in the outer Catch. That
        ' Catch asks the user and returns their choice.
        Try
            ' Add the dictionary file data to the one in Memory
            sReader = New StreamReader(exrFileSpec)

            Dim line As String = ""
            Dim nextLineExists As Boolean
            Dim haveFirstLine As Boolean = False
            Dim isVersionOne As Boolean


            ' is this a family name mapping file 
            haveFirstLine = False
            ' Reads forward until a line holds the header text, and lines before it are discarded.
            ' If the file ends first, haveFirstLine stays False.
            While sReader.Peek <> -1 AndAlso haveFirstLine = False
                line = sReader.ReadLine()
                haveFirstLine = line.Contains("ZenleLixXRevit Family Name Mapping File")
            End While

            ' When no header is found, nothing from the file is loaded. OK lets the caller
            ' continue with the resource names only.
            If haveFirstLine = False Then
                Dim mboxresponse As MsgBoxResult
                mboxresponse = MsgBox(exrFileSpec & vbCrLf & " is not a valid family name mapping file. Proceed anyway?", MsgBoxStyle.OkCancel)
                Return mboxresponse = MsgBoxResult.Ok
            End If

            ' are we reading Version 1?
            Dim versionStringId As String = "Internal version"
            ' The version is read from the same line as the header text, so both must share one
            ' line, e.g. "ZenleLixXRevit Family Name Mapping File Internal version 1.0". Lines
            ' before the header are skipped.
            nextLineExists = line.Contains(versionStringId)


            If nextLineExists Then
                Dim idx As Integer
                Dim versionSting As String
                idx = line.IndexOf(versionStringId)
                ' Everything after the marker is the version text. A header ending in "Internal
                ' version 1.0" gives " 1.0", which Double.Parse accepts despite the leading space.
                versionSting = line.Substring(idx + versionStringId.Length)
                Dim versionNumber As Double
                Try
                    ' Text that doesn't parse as a number, such as "one", leaves the file unread
                    ' and hands the choice to the user.
                    versionNumber = Double.Parse(versionSting)
                Catch ex As Exception
                    Dim mboxresponse As MsgBoxResult
                    mboxresponse = MsgBox(exrFileSpec & vbCrLf & " is not a recognized internal version. Proceed anyway?", MsgBoxStyle.OkCancel)
                    Return mboxresponse = MsgBoxResult.Ok
                End Try

                ' Only exactly 1.0 is accepted. Values such as "1.01" or "2" parse fine but fall
                ' through to the version prompt below.
                isVersionOne = versionNumber = 1.0
            End If

            ' isVersionOne is also False when the header line has no version marker at all, so
            ' such files get the same prompt.
            If isVersionOne = False Then
                Dim mboxresponse As MsgBoxResult
                mboxresponse = MsgBox(exrFileSpec & vbCrLf & " is not a recognized internal version. Proceed anyway?", MsgBoxStyle.OkCancel)
                Return mboxresponse = MsgBoxResult.Ok
            End If

            ' read all the other lines
            While sReader.Peek <> -1
                line = sReader.ReadLine()

                ' Blank lines between mappings are skipped without a message.
                If String.IsNullOrEmpty(line) Then Continue While

                Dim lineIgnored As Boolean = False
                Dim internationalName As String = ""
                Dim englishName As String = ""

                ' Some lines come back False with lineIgnored still False and are dropped
                ' silently. These are lines without an equal sign and lines whose second name
                ' comes out empty. Other malformed lines set lineIgnored and are reported.
                Dim lineValid As Boolean = SplitFrameMappingLine(line, internationalName, englishName, lineIgnored)

                If lineValid Then
                    ' The first mapping for a key wins. A key already present, whether from the
                    ' resources or from an earlier line, keeps its value, and case is ignored when
                    ' keys are compared.
                    If Not InternationalToEnglishFamilyAndParameterDictionary.ContainsKey(internationalName) Then
                        InternationalToEnglishFamilyAndParameterDictionary(internationalName) = englishName
                    End If
                    ' The reverse direction is filled only from this file, so
                    ' InternationalFamilyOrParameterName never sees the resource names. If two
                    ' lines map to the same English name, the first line's localized name is kept.
                    If Not EnglishToInternationalFamilyAndParameterDictionary.ContainsKey(englishName) Then
                        EnglishToInternationalFamilyAndParameterDictionary(englishName) = internationalName
                    End If
                ElseIf lineIgnored Then
                    ' This only informs the user. The OK or Cancel answer is not read, and reading
                    ' goes on with the next line.
                    MsgBox(line & vbCrLf & " is not a correct assignment", MsgBoxStyle.OkCancel)
                End If

            End While

        Catch ex As Exception
            ' Entries added before the failure stay in the dictionaries.
            Dim mboxresponse As MsgBoxResult
            mboxresponse = MsgBox("Unable to open " & exrFileSpec & vbCrLf & "Proceed anyway?", MsgBoxStyle.OkCancel)
            Return mboxresponse = MsgBoxResult.Ok
        Finally
            ' Closes the reader on every exit path, including the early Returns after the user
            ' prompts.
            If sReader IsNot Nothing Then sReader.Close()
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Splits one mapping line into its two quoted names, and uses lineIgnored to flag a line that
    ''' looked like a mapping but failed. revitName and exrName hold meaningful values only when the
    ''' result is True. Example: " 'Poutre A' = 'Beam A' " has one equal sign and four quotes. It
    ''' gives revitName "Poutre A", leaves " 'Beam A' " after the equal sign, and that trims to
    ''' "Beam A".
    ''' </summary>
    Private Function SplitFrameMappingLine(ByVal lineText As String, ByRef revitName As String, ByRef exrName As String, ByRef lineIgnored As Boolean) As Boolean
        ' a well formed mapping line should look like this
        ' 'Miami' = 'Saint Helens'
        ' We're looking for first quoted name, then the value associated with this value, which should be separated by an equal sign
        ' and the value should be quoted.

        If String.IsNullOrEmpty(lineText) OrElse Not lineText.Contains("=") Then
            ' A line without an equal sign is not treated as a mapping at all. lineIgnored keeps
            ' the caller's value, so no warning is shown.
            Return False
        End If

        ' there should be four ' for each line:  two for the first name and two for the second name
        If Not lineText.Contains("'") Then
            ' An equal sign without any quote is taken as a broken mapping, which the caller
            ' reports.
            lineIgnored = True
            Return False
        End If

        ' count the occurrences of each character in the line
        Dim charCounts As New SortedDictionary(Of Char, Integer)
        ' Counts every character so the exact totals of equal signs and quotes can be checked.
        ' Both keys exist by now, because the tests above found at least one of each.
        For idx As Integer = 0 To lineText.Length - 1
            If charCounts.ContainsKey(lineText(idx)) Then
                charCounts(lineText(idx)) += 1
            Else
                charCounts(lineText(idx)) = 1
            End If
        Next

        ' Exactly one equal sign and four quotes are required, so neither name can contain those
        ' characters. "'a=b' = 'c'" has two equal signs and is rejected.
        If Not (charCounts("="c) = 1) Or Not (charCounts("'"c) = 4) Then
            lineIgnored = True
            Return False
        End If

        ' remove all characters before the first '
        Dim firstQuoteIdx As Integer
        ' Drops everything up to and including the first quote, so leading spaces or text before
        ' the first name are discarded.
        firstQuoteIdx = lineText.IndexOf("'"c)
        Dim trimmedLine As String
        trimmedLine = lineText.Substring(firstQuoteIdx + 1)

        ' next find the end of the revit name
        firstQuoteIdx = trimmedLine.IndexOf("'"c)

        If firstQuoteIdx = -1 Then
            lineIgnored = True
            Return False
        End If

        ' Only the ends are trimmed and inner spaces stay, so "' Beam A '" yields "Beam A".
        revitName = Trim(trimmedLine.Substring(0, firstQuoteIdx))

        ' remove all up to this first quote
        trimmedLine = trimmedLine.Substring(firstQuoteIdx + 1)

        ' ditch any thing up to and including the equal sign
        Dim equal As Integer
        ' The equal sign must follow the first name. "'a=' 'b'" passes the counts, but its only
        ' equal sign lies inside the first name, so none is found here and the line is rejected.
        equal = trimmedLine.IndexOf("=")

        If equal = -1 Then
            lineIgnored = True
            Return False
        End If

        trimmedLine = trimmedLine.Substring(equal + 1)

        ' ditch leading whitespace
        trimmedLine = Trim(trimmedLine)

        ' strip the surrounding quotes
        Dim firstQuote(0) As Char
        firstQuote(0) = "'"c
        ' Trimming with the quote array strips quotes only at the very ends, and then spaces are
        ' trimmed. Text after the closing quote stays attached: "'Beam A' x" yields "Beam A' x".
        exrName = Trim(trimmedLine.Trim(firstQuote))

        ' An empty second name, as in "'Beam A' = ''", returns False without setting lineIgnored,
        ' so the caller skips it silently.
        If String.IsNullOrEmpty(trimmedLine) OrElse String.IsNullOrEmpty(exrName) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Loads the built-in translations, mapping each localized resource string to the like-named
    ''' English value. Indexer assignment overwrites, so a repeat call replaces any entry with the
    ''' same key, including one read earlier from the mapping file. Only the localized-to-English
    ''' dictionary is filled here.
    ''' </summary>
    Private Sub InitializeIChineseToEnglishFamilyAndParameterDictionary()
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strCONCRETE_RECTANGULAR_COLUMN) = strCONCRETE_RECTANGULAR_COLUMN
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strCONCRETE_ROUND_COLUMN) = strCONCRETE_ROUND_COLUMN
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strCONCRETE_SQUARE_COLUMN) = strCONCRETE_SQUARE_COLUMN
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_RECTANGULAR_COLUMN) = strPRECAST_RECTANGULAR_COLUMN

        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_DOUBLE_TEE) = strPRECAST_DOUBLE_TEE
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_INVERTED_TEE) = strPRECAST_INVERTED_TEE
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_L_SHAPED_BEAM) = strPRECAST_L_SHAPED_BEAM
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_RECTANGULAR_BEAM) = strPRECAST_RECTANGULAR_BEAM
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strCONCRETE_RECTANGULAR_BEAM) = strCONCRETE_RECTANGULAR_BEAM
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPRECAST_SINGLE_TEE) = strPRECAST_SINGLE_TEE
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strPlate) = strPlate
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strRoundBar) = strRoundBar
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strDEPTH) = strDEPTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strWIDTH) = strWIDTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strSeat) = strSeat
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strSTEM_WIDTH) = strSTEM_WIDTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strSLAB_DEPTH) = strSLAB_DEPTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strTEE_WIDTH) = strTEE_WIDTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strLENGTH) = strLENGTH
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strTHICKNESS) = strTHICKNESS
        InternationalToEnglishFamilyAndParameterDictionary(My.Resources.strAngle) = strAngle
    End Sub

    ''' <summary>
    ''' Turns a family or parameter name into its English form. A leading "M_" in any case is
    ''' stripped first, so "m_Concrete-Round-Column" becomes "Concrete-Round-Column", but a name of
    ''' two characters or fewer is left whole. Dictionary lookups try the trimmed original before
    ''' the stripped form. Then two fixed spellings are rewritten, and any other name comes back
    ''' stripped but otherwise unchanged.
    ''' </summary>
    Friend Function ImperialFamilyOrParameterName(ByVal InName As String) As String

        ' Trimming first means " DEPTH " and "DEPTH" find the same entry.
        InName = Trim(InName)
        Dim correspondingEnglishName As String = InName

        ' the first priority is already-defined mappings
        ' mapping takes precedence for family anme checking

        If Len(InName) > 2 AndAlso UCase(Left(InName, 2)) = "M_" Then
            ' remove any leading M_ like metric family prefix
            correspondingEnglishName = Mid(InName, 3, Len(InName) - 2)
        End If

        ' A mapping for the full name, prefix included, wins over one for the stripped name, so a
        ' mapping file can give an "M_" family its own translation.
        If InternationalToEnglishFamilyAndParameterDictionary.ContainsKey(InName) Then
            Return InternationalToEnglishFamilyAndParameterDictionary(InName)
        ElseIf InternationalToEnglishFamilyAndParameterDictionary.ContainsKey(correspondingEnglishName) Then
            Return InternationalToEnglishFamilyAndParameterDictionary(correspondingEnglishName)
        End If

        ' The First set exlusively Chinese Revit names
        If String.Compare(correspondingEnglishName, "CHS-CIRCULAR HOLLOW SECTION-COLUMN", True) = 0 Then
            Return "HSS-ROUND HOLLOW STRUCTURAL"
        ElseIf String.Compare(correspondingEnglishName, "L-ANGLEL-COLUMN", True) = 0 Then
            Return "L-ANGLE-COLUMN"
        End If

        ' Unmapped names still lose the metric prefix, so "M_Beam" and "Beam" end up as the same
        ' key in the family file maps.
        Return correspondingEnglishName

    End Function

    ''' <summary>
    ''' Reverse lookup from English to the localized name. It ignores case, does no trimming or
    ''' prefix handling, and returns names absent from the mapping file as given.
    ''' </summary>
    Friend Function InternationalFamilyOrParameterName(ByVal InName As String) As String

        If EnglishToInternationalFamilyAndParameterDictionary.ContainsKey(InName) Then
            Return EnglishToInternationalFamilyAndParameterDictionary(InName)
        End If

        Return InName

    End Function

    ''' <summary>
    ''' Only writes the expected and running versions to the log. It has no failing path, so the
    ''' True result carries no check.
    ''' </summary>
    Friend Function CheckCurrentRevitVersionAndRevitBuild() As Boolean

        WriteLogFileLine("CSixRevit Revit Structure API Build Version = 2016")
        WriteLogFileLine("CSixRevit Build = " & RevitBuild())
        WriteLogFileLine(" ")
        WriteLogFileLine("Current Revit Structure Version = " & CurrentRevitRelease)
        WriteLogFileLine("Current Revit Structure Build = " & CurrentRevitBuild)
        Return True
    End Function

    ''' <summary>
    ''' Adds the "(x64)" suffix on a 64-bit system, so the logged build text carries a platform
    ''' marker like the build string Revit reports.
    ''' </summary>
    Friend Function RevitBuild() As String
        If Environment.Is64BitOperatingSystem Then
            Return ConstRevitBuild & "(x64)"
        Else
            Return ConstRevitBuild
        End If
    End Function

    ''' <summary>
    ''' Ids of elements of the given class, taken from the whole active document or, when
    ''' GetSelectedItems is True, from the current selection only.
    ''' </summary>
    Friend Function GetElementsOfClass(ByVal targetType As Type, Optional ByVal GetSelectedItems As Boolean = False) As Generic.ICollection(Of Autodesk.Revit.DB.ElementId)
        Dim uidoc As Autodesk.Revit.UI.UIDocument = pApplication.ActiveUIDocument

        Dim collector As Autodesk.Revit.DB.FilteredElementCollector
        If GetSelectedItems Then
            Dim idarray = uidoc.Selection.GetElementIds
            collector = New Autodesk.Revit.DB.FilteredElementCollector(uidoc.Document, idarray)
        Else
            collector = New Autodesk.Revit.DB.FilteredElementCollector(uidoc.Document)
        End If
        ' OfClass narrows this collector in place, so its return value is not needed before
        ' ToElementIds.
        collector.OfClass(targetType)

        Return collector.ToElementIds
    End Function

    ''' <summary>
    ''' With a selection request, returns the selected ids unfiltered. Otherwise it returns every
    ''' non-type element in the active document, so element types can appear only in the first case.
    ''' </summary>
    Friend Function GetAllElements(ByVal GetSelectedItems As Boolean) As Generic.ICollection(Of Autodesk.Revit.DB.ElementId)
        Dim uidoc As Autodesk.Revit.UI.UIDocument = pApplication.ActiveUIDocument

        If GetSelectedItems Then
            Return uidoc.Selection.GetElementIds
        Else
            Dim collector As Autodesk.Revit.DB.FilteredElementCollector
            collector = New Autodesk.Revit.DB.FilteredElementCollector(uidoc.Document)
            If collector Is Nothing Then Return Nothing
            Return collector.WhereElementIsNotElementType.ToElementIds
        End If

    End Function

    ''' <summary>
    ''' Ids of elements in the active document that are both of the given class and in the given
    ''' category. Both tests run in one pass through a logical AND filter, and the selection is not
    ''' considered.
    ''' </summary>
    Friend Function GetElementsOfClassAndCat(ByVal targetType As Type, ByVal targetCategory As Autodesk.Revit.DB.BuiltInCategory) As Generic.ICollection(Of Autodesk.Revit.DB.ElementId)
        Dim classfilter As Autodesk.Revit.DB.ElementClassFilter = New Autodesk.Revit.DB.ElementClassFilter(targetType)
        Dim categoryFilter As Autodesk.Revit.DB.ElementCategoryFilter = New Autodesk.Revit.DB.ElementCategoryFilter(targetCategory)
        Dim logicandfilter As Autodesk.Revit.DB.LogicalAndFilter = New Autodesk.Revit.DB.LogicalAndFilter(classfilter, categoryFilter)

        Dim collector As Autodesk.Revit.DB.FilteredElementCollector
        collector = New Autodesk.Revit.DB.FilteredElementCollector(pApplication.ActiveUIDocument.Document)
        If collector Is Nothing Then Return Nothing
        Return collector.WherePasses(logicandfilter).ToElementIds

    End Function

    ''' <summary>
    ''' Families in the active document whose family category is the given built-in category.
    ''' Families without a category are skipped.
    ''' </summary>
    Friend Function GetFamiliesOfCat(ByVal targetCategory As Autodesk.Revit.DB.BuiltInCategory) As Generic.List(Of Autodesk.Revit.DB.Family)
        Dim answer As New Generic.List(Of Autodesk.Revit.DB.Family)
        Dim idSet As ICollection(Of ElementId) = GetElementsOfClass(GetType(Autodesk.Revit.DB.Family))
        Dim doc As Document = pApplication.ActiveUIDocument.Document

        For Each id As ElementId In idSet
            Dim elem As Element = doc.GetElement(id)
            Dim fam As Family = TryCast(elem, Family)
            If fam IsNot Nothing Then
                If fam.FamilyCategory Is Nothing Then
                    Continue For
                End If
                Dim bic As BuiltInCategory
                ' The integer value of the category id is cast to BuiltInCategory so it can be
                ' compared with the enum.
                bic = CType(fam.FamilyCategory.Id.IntegerValue, BuiltInCategory)
                If bic = targetCategory Then
                    answer.Add(fam)
                End If
            End If
        Next

        Return answer
    End Function

    ''' <summary>
    ''' Same scan as GetFamiliesOfCat, but it stops at the first family whose name matches
    ''' regardless of case. Returns Nothing when none matches.
    ''' </summary>
    Friend Function GetNamedFamilyOfCat(ByVal targetName As String, ByVal targetCategory As Autodesk.Revit.DB.BuiltInCategory) As Autodesk.Revit.DB.Family
        Dim idSet As ICollection(Of ElementId) = GetElementsOfClass(GetType(Autodesk.Revit.DB.Family))
        Dim doc As Document = pApplication.ActiveUIDocument.Document

        For Each id As ElementId In idSet
            Dim elem As Element = doc.GetElement(id)
            Dim fam As Family = TryCast(elem, Family)
            If fam IsNot Nothing Then
                If fam.FamilyCategory Is Nothing Then
                    Continue For
                End If
                Dim bic As BuiltInCategory
                bic = CType(fam.FamilyCategory.Id.IntegerValue, BuiltInCategory)
                If bic = targetCategory AndAlso String.Compare(fam.Name, targetName, True) = 0 Then
                    Return fam
                End If
            End If
        Next

        Return Nothing


    End Function

    ''' <summary>
    ''' Names of the family's types, read from the active document. Returns Nothing for a missing
    ''' family or document.
    ''' </summary>
    Friend Function GetFamilyTypes(ByVal inFamily As Family) As SortedSet(Of String)
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        If inFamily Is Nothing Or doc Is Nothing Then
            Return Nothing
        End If

        Dim answer As SortedSet(Of String)
        ' This set ignores case, so types named "300x600" and "300X600" count once.
        answer = New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each id As ElementId In inFamily.GetFamilySymbolIds
            Dim elem As Element = doc.GetElement(id)
            Dim fsym As FamilySymbol = TryCast(elem, FamilySymbol)
            If fsym IsNot Nothing Then
                answer.Add(fsym.Name)
            End If
        Next

        Return answer

    End Function

    ''' <summary>
    ''' Replaces the stored path list with the folder values of Revit's library path map, dropping
    ''' the library names used as keys. Both library scans return empty until this has run.
    ''' </summary>
    Friend Sub ImportSetLibraryPath(ByVal m_revit As Autodesk.Revit.ApplicationServices.Application)

        ' to begin with,  find the structural Family libraries so we can set the import


        RevitLibraryPaths = New List(Of String)

        Dim map As Dictionary(Of String, String) = CType(m_revit.GetLibraryPaths(), Dictionary(Of String, String))

        Dim aLibraryPath As String
        ' Paths keep the map's enumeration order, and that order decides which copy of a family
        ' file the scans keep.
        For Each aLibraryPath In map.Values
            RevitLibraryPaths.Add(aLibraryPath)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds ColumnFamilyFilenames from the steel, concrete, precast concrete and wood column
    ''' folders of each library path. Keys are English family names as produced by
    ''' ImperialFamilyOrParameterName.
    ''' </summary>
    Friend Sub GetColumnFamilyNamesInLibrary()

        ' The map is cleared before the Nothing check, so calling this before ImportSetLibraryPath
        ' leaves it empty rather than stale.
        ColumnFamilyFilenames.Clear()

        If RevitLibraryPaths Is Nothing Then
            Exit Sub
        End If
        ' to begin with,  find the structural Family libraries so we can set the import

        Dim StructuralColumnsSteel As String = "Structural Columns\Steel\"
        Dim StructuralColumnsConcrete As String = "Structural Columns\Concrete\"
        Dim StructuralColumnsPrecastConcrete As String = "Structural Columns\Precast Concrete\"
        Dim StructuralColumnsWood As String = "Structural Columns\Wood\"

        ' In a Simplified Chinese session the steel, concrete and wood folder names come from the
        ' resources. The precast concrete folder keeps its English name.
        If CurrentRevitLanguage = Autodesk.Revit.ApplicationServices.LanguageType.Chinese_Simplified Then
            StructuralColumnsSteel = My.Resources.nameStructuralColumnsSteel
            StructuralColumnsConcrete = My.Resources.nameStructuralColumnsConcrete
            StructuralColumnsWood = My.Resources.nameStructuralColumnsWood
        End If

        Dim aLibraryPath As String
        Dim structuralColumnSteelDirectory As String
        Dim structuralColumnConcreteDirectory As String
        Dim structuralColumnPrecastConcreteDirectory As String
        Dim structuralColumnWoodDirectory As String

        For Each aLibraryPath In RevitLibraryPaths

            ' An error in one library path abandons the remaining folders of that path only, and
            ' the loop goes on to the next path.
            Try
                Dim structuralColumnSteelFileSpec As String
                structuralColumnSteelFileSpec = Path.Combine(aLibraryPath, StructuralColumnsSteel)
                ' Path.Combine keeps the trailing separator, and GetDirectoryName removes only
                ' that. "Lib" combined with "Structural Columns\Steel\" gives "Lib\Structural
                ' Columns\Steel\", then "Lib\Structural Columns\Steel".
                structuralColumnSteelDirectory = Path.GetDirectoryName(structuralColumnSteelFileSpec)
                AddFamilyFileNamesToDictionary(structuralColumnSteelDirectory, ColumnFamilyFilenames)


                ' Concrete,  Precast Concrete and wood are constrained in the import dialog
                ' we will select all of those plus all the sub directories
                Dim structuralColumnConcreteFileSpec As String
                structuralColumnConcreteFileSpec = Path.Combine(aLibraryPath, StructuralColumnsConcrete)
                structuralColumnConcreteDirectory = Path.GetDirectoryName(structuralColumnConcreteFileSpec)
                AddFamilyFileNamesToDictionary(structuralColumnConcreteDirectory, ColumnFamilyFilenames)

                Dim structuralColumnPrecastConcreteFileSpec As String
                structuralColumnPrecastConcreteFileSpec = Path.Combine(aLibraryPath, StructuralColumnsPrecastConcrete)
                structuralColumnPrecastConcreteDirectory = Path.GetDirectoryName(structuralColumnPrecastConcreteFileSpec)
                AddFamilyFileNamesToDictionary(structuralColumnPrecastConcreteDirectory, ColumnFamilyFilenames)

                Dim structuralColumnWoodFileSpec As String
                structuralColumnWoodFileSpec = Path.Combine(aLibraryPath, StructuralColumnsWood)
                structuralColumnWoodDirectory = Path.GetDirectoryName(structuralColumnWoodFileSpec)
                AddFamilyFileNamesToDictionary(structuralColumnWoodDirectory, ColumnFamilyFilenames)

            Catch ex As Exception

            End Try

        Next aLibraryPath

    End Sub

    ''' <summary>
    ''' Adds each .rfa file under aLibraryDir and its subfolders to familyFilenames, keyed by the
    ''' English form of the file name. The first path found for a key is kept, and missing folders
    ''' are skipped silently.
    ''' </summary>
    Private Sub AddFamilyFileNamesToDictionary(ByVal aLibraryDir As String, ByVal familyFilenames As SortedDictionary(Of String, String))
        ' Static, so one depth count is shared by every call and every recursion level. It rises
        ' before descending and falls back afterwards.
        Static nDepth As Integer = 0


        If Not Directory.Exists(aLibraryDir) Then
            Exit Sub
        ElseIf nDepth = 10 Then
            ' Folders ten levels below the start are not read. The start runs at depth 0 and its
            ' children at 1, so levels 0 through 9 are scanned.
            Exit Sub
        End If

        Dim allFilespecs() As String
        allFilespecs = Directory.GetFiles(aLibraryDir)

        Dim specificFilespec As String
        For Each specificFilespec In allFilespecs
            ' The extension test ignores case, so "Beam.rfa" and "BEAM.RFA" both count.
            If String.Compare(Path.GetExtension(specificFilespec), ".RFA", True) = 0 Then
                Dim name As String
                Dim Fname As String
                name = Path.GetFileNameWithoutExtension(specificFilespec)
                ' Mapping the file name puts a localized or "M_"-prefixed file under the English
                ' key the rest of the add-in looks up.
                Fname = ImperialFamilyOrParameterName(name)

                ' A folder's own files are added before its subfolders are visited, so they win
                ' over same-named files deeper down. Earlier calls also win, such as steel before
                ' concrete.
                If Not familyFilenames.ContainsKey(Fname) Then
                    familyFilenames(Fname) = specificFilespec
                End If
            End If
        Next

        nDepth = nDepth + 1
        Dim subDirectories() As String
        Dim subDirectory As String
        subDirectories = Directory.GetDirectories(aLibraryDir)
        For Each subDirectory In subDirectories
            AddFamilyFileNamesToDictionary(subDirectory, familyFilenames)
        Next
        nDepth = nDepth - 1

    End Sub


    ''' <summary>
    ''' Framing counterpart of GetColumnFamilyNamesInLibrary, filling FramingFamilyFilenames. Here
    ''' the English folder paths first pass through InternationalFamilyOrParameterName, so a
    ''' mapping-file line whose English side is "Structural Framing\Steel\" redirects that folder.
    ''' In a Simplified Chinese session, the resources then override all four folders.
    ''' </summary>
    Friend Sub GetFramingFamilyNamesInLibrary()

        FramingFamilyFilenames.Clear()

        If RevitLibraryPaths Is Nothing Then
            Exit Sub
        End If
        ' to begin with,  find the structural Family libraries so we can set the import

        Dim StructuralFramingSteel As String = InternationalFamilyOrParameterName("Structural Framing\Steel\")
        Dim StructuralFramingConcrete As String = InternationalFamilyOrParameterName("Structural Framing\Concrete\")
        Dim StructuralFramingPrecastConcrete As String = InternationalFamilyOrParameterName("Structural Framing\Precast Concrete\")
        Dim StructuralFramingWood As String = InternationalFamilyOrParameterName("Structural Framing\Wood\")

        If CurrentRevitLanguage = Autodesk.Revit.ApplicationServices.LanguageType.Chinese_Simplified Then
            StructuralFramingSteel = My.Resources.nameStructuralFramingSteel
            StructuralFramingConcrete = My.Resources.nameStructuralFramingConcrete
            StructuralFramingPrecastConcrete = My.Resources.nameStructuralFramingPrecaseConcrete
            StructuralFramingWood = My.Resources.nameStructuralFramingWood
        End If

        Dim aLibraryPath As String
        Dim structuralFramingSteelDirectory As String
        Dim structuralFramingConcreteDirectory As String
        Dim structuralFramingPrecastConcreteDirectory As String
        Dim structuralFramingWoodDirectory As String

        For Each aLibraryPath In RevitLibraryPaths

            Try
                Dim structuralFramingSteelFileSpec As String
                structuralFramingSteelFileSpec = Path.Combine(aLibraryPath, StructuralFramingSteel)
                structuralFramingSteelDirectory = Path.GetDirectoryName(structuralFramingSteelFileSpec)
                AddFamilyFileNamesToDictionary(structuralFramingSteelDirectory, FramingFamilyFilenames)

                ' Concrete,  Precast Concrete and wood are constrained in the import dialog
                ' we will select all of those plus all the sub directories
                Dim structuralFramingConcreteFileSpec As String
                structuralFramingConcreteFileSpec = Path.Combine(aLibraryPath, StructuralFramingConcrete)
                structuralFramingConcreteDirectory = Path.GetDirectoryName(structuralFramingConcreteFileSpec)
                AddFamilyFileNamesToDictionary(structuralFramingConcreteDirectory, FramingFamilyFilenames)

                Dim structuralFramingPrecastConcreteFileSpec As String
                structuralFramingPrecastConcreteFileSpec = Path.Combine(aLibraryPath, StructuralFramingPrecastConcrete)
                structuralFramingPrecastConcreteDirectory = Path.GetDirectoryName(structuralFramingPrecastConcreteFileSpec)
                AddFamilyFileNamesToDictionary(structuralFramingPrecastConcreteDirectory, FramingFamilyFilenames)

                Dim structuralFramingWoodFileSpec As String
                structuralFramingWoodFileSpec = Path.Combine(aLibraryPath, StructuralFramingWood)
                structuralFramingWoodDirectory = Path.GetDirectoryName(structuralFramingWoodFileSpec)
                AddFamilyFileNamesToDictionary(structuralFramingWoodDirectory, FramingFamilyFilenames)

            Catch ex As Exception

            End Try

        Next aLibraryPath

    End Sub

    ''' <summary>
    ''' Points Revit at the shared parameter file, then makes sure four groups exist, for structural
    ''' framing, columns, floors and walls. Each group's definitions are bound to that category as
    ''' instance parameters. Returns True only when every group succeeded, and the bindings change
    ''' the document, so a transaction must be open around this call.
    ''' </summary>
    Friend Function CreateSharedparameterFile() As Boolean

        Try
            ' Resetting first leaves the flag False after any failure. CreateSharedFileForZENLELIX
            ' sets it through its ByRef argument.
            SharedFileDefined = False
            Dim sharedParametersFile As DefinitionFile
            sharedParametersFile = CreateSharedFileForZENLELIX(SharedParametersFileName, SharedFileDefined)
            If Not SharedFileDefined Then
                Return False
            End If

            ' Framing
            Dim CSICURVEOpeningsParameterNames As New List(Of String) From {"ETABS GUID",
                                                                            "Start Max. Shear Reaction",
                                                                            "End Max. Shear Reaction",
                                                                            "SAP2000 Name"}

            Dim ZENLELIXStructuralFramingOpeningsEntityOK As Boolean
            ' The same parameter name appears in several groups. Definitions are looked up per
            ' group, so each group gets its own definition of that name.
            ZENLELIXStructuralFramingOpeningsEntityOK = CreateSpecificCategoryParameters(sharedParametersFile,
                                                                                    BuiltInCategory.OST_StructuralFraming,
                                                                                    "ZENLELIX_PARAMETERS",
                                                                                    CSICURVEOpeningsParameterNames)

            ' Columns
            Dim ZENLELIXColumnsParameterNames As New List(Of String) From {"ETABS GUID",
                                                                      "SAP2000 Name"}

            Dim ZENLELIXColumnsEntityOK As Boolean
            ZENLELIXColumnsEntityOK = CreateSpecificCategoryParameters(sharedParametersFile,
                                                                                    BuiltInCategory.OST_StructuralColumns,
                                                                                    "ZENLELIX_PARAMETERS_COLUMNS",
                                                                                    ZENLELIXColumnsParameterNames)

            ' ETABS Slabs
            Dim etabsSlabParameterNames As New List(Of String) From {"ETABS GUID",
                                                                     "SAP2000 Name",
                                                                     "Computed Slope"}

            Dim StructuralFloorsEntityOK As Boolean
            ' Floors get an extra "Computed Slope" entry, the only name
            ' CreateSpecificCategoryParameters creates as an angle instead of text.
            StructuralFloorsEntityOK = CreateSpecificCategoryParameters(sharedParametersFile,
                                                                                    BuiltInCategory.OST_Floors,
                                                                                    "ZENLELIX_PARAMETERS_FLOORS",
                                                                                    etabsSlabParameterNames)

            ' Walls
            Dim ZENLELIXWallsParameterNames As New List(Of String) From {"ETABS GUID",
                                                                    "SAP2000 Name"}

            Dim ZENLELIXWallsEntityOK As Boolean
            ZENLELIXWallsEntityOK = CreateSpecificCategoryParameters(sharedParametersFile,
                                                                                    BuiltInCategory.OST_Walls,
                                                                                    "ZENLELIX_PARAMETERS_WALLS",
                                                                                    ZENLELIXWallsParameterNames)

            Dim ETABSDemoParameterNames As New List(Of String) From {"ETABS GUID"}

            ' return true if we successfully added all the parameters
            Return ZENLELIXStructuralFramingOpeningsEntityOK And ZENLELIXColumnsEntityOK And StructuralFloorsEntityOK And ZENLELIXWallsEntityOK

        Catch ex As Exception
            SharedFileDefined = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds or creates the group, then finds or creates a definition for each non-empty name and
    ''' binds it to the one category. Any exception stops the loop and returns False, leaving
    ''' earlier definitions and bindings in place.
    ''' </summary>
    Private Function CreateSpecificCategoryParameters(ByVal sharedParametersFile As DefinitionFile, ByVal bic As BuiltInCategory, ByVal groupName As String, ByVal parameterNames As List(Of String)) As Boolean

        Try

            Dim paramGroup As DefinitionGroup
            paramGroup = CreateGroupInSharedParameterFile(sharedParametersFile, groupName)

            Dim categorySet As CategorySet
            ' This may be Nothing when the document's settings lack the category. BindCategory
            ' then does nothing, yet the definitions are still created and the result stays True.
            categorySet = CreateCategorySetForCategory(bic)


            For Each parameterName As String In parameterNames

                If String.IsNullOrEmpty(parameterName) Then Continue For


                Dim sharedParamDef As Definition = Nothing
                ' Every name other than this one becomes a text parameter.
                If parameterName <> "Computed Slope" Then
                    sharedParamDef = CreateGroupParameter(paramGroup, parameterName)
                Else
                    ' the slope is an angle value
                    sharedParamDef = CreateGroupAngleParameter(paramGroup, parameterName)
                End If
                ' BindCategory returns no result, so a failed binding doesn't change this method's
                ' True.
                BindCategory(categorySet, sharedParamDef)

            Next parameterName

            Return True

        Catch ex As Exception
            Return False
        End Try


    End Function


    ''' <summary>
    ''' Creates an empty file when none exists, makes it Revit's shared parameter file for the
    ''' session, and opens it. The ByRef flag reports whether that ran without an exception; on an
    ''' exception it is False and the result is Nothing.
    ''' </summary>
    Private Function CreateSharedFileForZENLELIX(ByVal SharedFileName As String, ByRef SharedFileDefined As Boolean) As DefinitionFile

        Try

            ' If the file doesn't exist, create it
            Dim sFile As FileStream
            ' File.Create returns an open stream, so it is closed at once to leave the empty file
            ' free for Revit to open.
            If File.Exists(SharedFileName) = False Then
                sFile = File.Create(SharedFileName)
                sFile.Close()
            End If

            ' Now set the file in Revit
            pApplication.Application.SharedParametersFilename = SharedFileName

            Dim DefFile As DefinitionFile
            ' The application-level file name set just above replaces whatever shared parameter
            ' file was selected before.
            DefFile = pApplication.Application.OpenSharedParameterFile()

            ' The flag reports only that no exception occurred, not that a definition file came
            ' back.
            SharedFileDefined = True

            Return DefFile

        Catch ex As Exception
            SharedFileDefined = False
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reuses an existing group of that name, so repeated runs don't add duplicates. Groups.Item
    ''' gives Nothing when the name is absent.
    ''' </summary>
    Private Function CreateGroupInSharedParameterFile(ByVal SharedParametersFile As DefinitionFile, ByVal GroupName As String) As DefinitionGroup
        Dim ETABSCurveData As DefinitionGroup = SharedParametersFile.Groups.Item(GroupName)
        If ETABSCurveData Is Nothing Then
            ETABSCurveData = SharedParametersFile.Groups.Create(GroupName)
        End If

        Return ETABSCurveData
    End Function

    ''' <summary>
    ''' Finds the named definition in the group or creates it as text, visible and not
    ''' user-editable. An existing definition is returned as found, even if its type or flags
    ''' differ.
    ''' </summary>
    Private Function CreateGroupParameter(ByVal sharedParameterGroup As DefinitionGroup, ByVal ParameterName As String) As Definition

        Dim Answer As Definition

        Dim ETABSGuid As Definition
        ETABSGuid = sharedParameterGroup.Definitions.Item(ParameterName)
        If ETABSGuid Is Nothing Then
            Dim ExternalDefCreationOptions1 As New ExternalDefinitionCreationOptions(ParameterName, ParameterType.Text)
            ExternalDefCreationOptions1.Visible = True
            ' make it read-only
            ExternalDefCreationOptions1.UserModifiable = False
            ETABSGuid = sharedParameterGroup.Definitions.Create(ExternalDefCreationOptions1)
        End If
        Answer = ETABSGuid

        Return Answer

    End Function

    ''' <summary>
    ''' Angle counterpart of CreateGroupParameter with the same reuse rule, so a name already
    ''' defined as text in the group stays text.
    ''' </summary>
    Private Function CreateGroupAngleParameter(ByVal sharedParameterGroup As DefinitionGroup, ByVal ParameterName As String) As Definition

        Dim ETABSGuid As Definition
        ETABSGuid = sharedParameterGroup.Definitions.Item(ParameterName)
        If ETABSGuid Is Nothing Then
            Dim ExternalDefCreationOptions1 As New ExternalDefinitionCreationOptions(ParameterName, ParameterType.Angle)
            ExternalDefCreationOptions1.Visible = True
            ' make it read-only
            ExternalDefCreationOptions1.UserModifiable = False
            ETABSGuid = sharedParameterGroup.Definitions.Create(ExternalDefCreationOptions1)
        End If

        Return ETABSGuid

    End Function

    ''' <summary>
    ''' Wraps one built-in category in a new CategorySet for binding. Returns Nothing when the
    ''' active document has no such category.
    ''' </summary>
    Private Function CreateCategorySetForCategory(ByVal cat As BuiltInCategory) As Autodesk.Revit.DB.CategorySet

        Dim cat2 As Autodesk.Revit.DB.Category = pApplication.ActiveUIDocument.Document.Settings.Categories.Item(cat)
        If cat2 Is Nothing Then Return Nothing

        Dim newCategorySet1 As Autodesk.Revit.DB.CategorySet = pApplication.Application.Create.NewCategorySet

        If newCategorySet1 Is Nothing Then
            Return Nothing
        End If

        newCategorySet1.Insert(cat2)

        Return newCategorySet1
    End Function

    ''' <summary>
    ''' Binds the definition as an instance parameter to the given categories in the active
    ''' document. It returns quietly when either input is Nothing.
    ''' </summary>
    Private Sub BindCategory(ByVal categories As CategorySet, ByVal sharedParameterDefinition As Definition)

        If categories Is Nothing Or sharedParameterDefinition Is Nothing Then
            Exit Sub
        End If

        ' create a new instance binding for the categories
        Dim aInstanceBinding As InstanceBinding = pApplication.Application.Create.NewInstanceBinding(categories)
        If aInstanceBinding Is Nothing Then
            Exit Sub
        End If

        ' Insert's Boolean result is ignored. Revit returns False when the definition is already
        ' bound, so a second run leaves existing bindings as they are.
        pApplication.ActiveUIDocument.Document.ParameterBindings.Insert(sharedParameterDefinition, aInstanceBinding)

    End Sub

    ''' <summary>
    ''' Writes ParameterString into the first parameter whose trimmed name matches ParameterName
    ''' regardless of case. String parameters get the text and double parameters get it parsed as a
    ''' number. Returns True only when Revit accepted a write or when old and new text are both
    ''' empty. changed is only ever set to True, never cleared, so callers should start it at False.
    ''' </summary>
    Friend Function AssignStringSharedParameter(ByVal Element As Autodesk.Revit.DB.Element, ByVal ParameterName As String, ByVal ParameterString As String, Optional ByRef changed As Boolean = False) As Boolean
        If Element Is Nothing Then Return False

        For Each tparam As Autodesk.Revit.DB.Parameter In Element.Parameters
            If String.Compare(Trim(tparam.Definition.Name), ParameterName, True) = 0 Then
                Dim paramSet As Boolean = False
                Try
                    If tparam.StorageType = StorageType.String Then
                        Dim OldName As String
                        OldName = tparam.AsString
                        ' Nothing and "" count as the same, so an unset parameter is not
                        ' overwritten with empty text.
                        If String.IsNullOrEmpty(OldName) AndAlso String.IsNullOrEmpty(ParameterString) Then
                            Return True
                        End If

                        ' The comparison ignores case, so "Beam a" over "Beam A" is not written,
                        ' and the result is then False because paramSet stays False.
                        If String.Compare(OldName, ParameterString, True) <> 0 Then
                            paramSet = tparam.Set(ParameterString)
                            If paramSet Then changed = True
                        End If

                    ElseIf tparam.StorageType = StorageType.Double Then
                        Dim oldval As Double
                        oldval = tparam.AsDouble
                        Dim newval As Double
                        ' Double.Parse follows the current culture and raises on non-numeric text,
                        ' which the Catch turns into False.
                        newval = Double.Parse(ParameterString)
                        Dim tol As Double
                        tol = 0.0001
                        ' Differences up to 0.0001 in Revit's internal units are ignored. Old
                        ' 2.50004 and new "2.5" differ by 0.00004, so nothing is written and the
                        ' result is False.
                        If Math.Abs(oldval - newval) > tol Then
                            paramSet = tparam.Set(newval)
                            If paramSet Then changed = True
                        End If
                    End If

                Catch ex As Exception
                    Return False
                End Try

                ' The first name match decides the result, and later parameters with the same name
                ' are not tried. Storage types other than string and double give False.
                Return paramSet

            End If
        Next tparam
        Return False

    End Function

    ''' <summary>
    ''' Same write as AssignStringSharedParameter, with both the result and the changed flag
    ''' discarded.
    ''' </summary>
    Friend Sub AssignSharedParameter2(ByVal Element As Autodesk.Revit.DB.Element, ByVal ParameterName As String, ByVal ParameterString As String)
        Dim changed As Boolean
        AssignStringSharedParameter(Element, ParameterName, ParameterString, changed)
    End Sub

    ''' <summary>
    ''' Writes v to the parameter found by name without comparing first or checking the storage
    ''' type. A missing parameter is skipped, and the result of the write is not reported.
    ''' </summary>
    Friend Sub AssignDoubleSharedParameter(ByVal e As Autodesk.Revit.DB.Element, ByVal ParameterName As String, ByVal v As Double)
        Dim P As Autodesk.Revit.DB.Parameter
        P = e.LookupParameter(ParameterName)
        If P Is Nothing Then Exit Sub

        Dim oldval As Double
        oldval = P.AsDouble
        P.Set(v)

    End Sub

    ''' <summary>
    ''' Sets an integer built-in parameter, returning False when the element or parameter is
    ''' missing, not integer or read-only. Read-only is tested before the values are compared. So,
    ''' unlike the double, id and string setters, a read-only parameter that already holds newVal
    ''' gives False.
    ''' </summary>
    Friend Function SetIntegerParameter(ByVal elem As Autodesk.Revit.DB.Element, ByVal param_key As Autodesk.Revit.DB.BuiltInParameter, _
                                      ByVal newVal As Integer, ByRef changed As Boolean) As Boolean

        changed = False

        If elem Is Nothing Then Return False
        Dim param As Autodesk.Revit.DB.Parameter

        param = elem.Parameter(param_key)

        If param Is Nothing OrElse param.StorageType <> StorageType.Integer OrElse param.IsReadOnly Then
            Return False
        End If

        Dim oldval As Integer
        oldval = param.AsInteger
        ' An equal value counts as success, with changed left False.
        If oldval = newVal Then
            Return True
        End If

        Dim paramset As Boolean
        paramset = param.Set(newVal)

        If paramset Then changed = True

        Return paramset

    End Function

    ''' <summary>
    ''' Sets an integer parameter and returns the value it holds afterwards, or -1 when the
    ''' parameter is missing, read-only or not integer. A parameter that really holds -1 reads the
    ''' same as that failure.
    ''' </summary>
    Friend Function SetIntParameter(ByVal param As Autodesk.Revit.DB.Parameter, ByVal j As Integer, ByRef changed As Boolean) As Integer
        changed = False

        If param Is Nothing OrElse param.IsReadOnly OrElse param.StorageType <> StorageType.Integer Then
            Return -1
        End If

        Dim oldval As Integer

        oldval = param.AsInteger
        If oldval <> j Then
            changed = True
            Dim paramset As Boolean
            paramset = param.Set(j)
            If paramset Then changed = True
        End If
        Return param.AsInteger
    End Function


    ''' <summary>
    ''' Fetches the built-in parameter and hands it to the Parameter overload, which compares and
    ''' writes. A missing element returns False, with changed left as passed in.
    ''' </summary>
    Friend Function SetDoubleParameter(ByVal elem As Autodesk.Revit.DB.Element, ByVal param_key As Autodesk.Revit.DB.BuiltInParameter, _
                                         ByVal newVal As Double, ByVal tol As Double, ByRef changed As Boolean) As Boolean


        If elem Is Nothing Then Return False
        Dim param As Autodesk.Revit.DB.Parameter
        param = elem.Parameter(param_key)
        Return SetDoubleParameter(param, newVal, tol, changed)
    End Function

    ''' <summary>
    ''' Finds the first parameter whose name matches paramName regardless of case, after that name
    ''' is upper-cased and run through ImperialFamilyOrParameterName. paramName is therefore
    ''' expected in English form, and a localized parameter whose name is mapped to that English
    ''' name matches.
    ''' </summary>
    Friend Function LookupParamByName(elem As Autodesk.Revit.DB.Element, paramName As String) As Parameter

        If elem Is Nothing Then Return Nothing

        For Each param As Parameter In elem.Parameters
            Dim name As String
            name = ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            If String.Compare(name, paramName, True) = 0 Then
                Return param
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Writes newval unless it is already within tol of the stored value. The tolerance check runs
    ''' before the read-only check, so a read-only parameter already near newval still returns True.
    ''' </summary>
    Friend Function SetDoubleParameter(ByVal param As Autodesk.Revit.DB.Parameter, ByVal newval As Double, _
                                        ByVal tol As Double, ByRef changed As Boolean) As Boolean

        changed = False

        If param Is Nothing OrElse param.StorageType <> StorageType.Double Then
            Return False
        End If

        Dim oldval As Double
        oldval = param.AsDouble
        ' The test is strictly less than tol. With tol 0.001 and old 10.0, a new value of 10.0005
        ' counts as a match, but 10.002 is written.
        If Math.Abs(oldval - newval) < tol Then
            Return True
        End If

        If param.IsReadOnly Then
            Return False
        End If

        Dim paramset As Boolean
        paramset = param.Set(newval)
        If paramset Then changed = True
        Return paramset

    End Function

    ''' <summary>
    ''' Fetches the built-in parameter and defers to the Parameter overload. A missing element
    ''' returns False without touching changed.
    ''' </summary>
    Friend Function SetIdParameter(ByVal elem As Autodesk.Revit.DB.Element, ByVal param_key As Autodesk.Revit.DB.BuiltInParameter, _
                                   ByVal id As Autodesk.Revit.DB.ElementId, ByRef changed As Boolean) As Boolean

        If elem Is Nothing Then Return False

        Dim param As Autodesk.Revit.DB.Parameter
        param = elem.Parameter(param_key)
        Return SetIdParameter(param, id, changed)
    End Function

    Friend Function SetIdParameter(ByVal param As Autodesk.Revit.DB.Parameter, ByVal id As Autodesk.Revit.DB.ElementId, ByRef changed As Boolean) As Boolean

        changed = False

        If param Is Nothing OrElse param.StorageType <> StorageType.ElementId Then
            Return False
        End If

        Dim oldid As Autodesk.Revit.DB.ElementId
        oldid = param.AsElementId

        ' ElementId equality compares the id values, so an equal id is reported as success without
        ' a write.
        If id = oldid Then
            changed = False
            Return True
        End If

        If param.IsReadOnly Then
            Return False
        End If

        Dim paramset As Boolean
        paramset = param.Set(id)
        If paramset Then changed = True
        Return paramset

    End Function

    Friend Function SetStringParameter(ByVal elem As Autodesk.Revit.DB.Element, ByVal param_key As Autodesk.Revit.DB.BuiltInParameter, _
                                       ByVal newVal As String, ByRef changed As Boolean) As Boolean

        If elem Is Nothing Then Return False

        Dim param As Autodesk.Revit.DB.Parameter
        param = elem.Parameter(param_key)
        Return SetStringParameter(param, newVal, changed)

    End Function

    ''' <summary>
    ''' Writes newVal unless the stored text already equals it. VB's = treats Nothing and "" as
    ''' equal, so an empty request over an unset parameter returns True without writing.
    ''' </summary>
    Friend Function SetStringParameter(ByVal param As Autodesk.Revit.DB.Parameter, _
                                       ByVal newVal As String, ByRef changed As Boolean) As Boolean


        changed = False
        If param Is Nothing OrElse param.StorageType <> StorageType.String Then
            Return False
        End If

        Dim oldval As String
        oldval = param.AsString
        If oldval = newVal Then
            Return True
        End If

        ' Read-only is checked only when a real change is needed.
        If param.IsReadOnly Then
            Return False
        End If

        Dim paramset As Boolean
        paramset = param.Set(newVal)
        If paramset Then changed = True
        Return paramset
    End Function

    ''' <summary>
    ''' Looks up the schema by its fixed GUID and, when it is absent and createIt is True, builds
    ''' and registers it. The function name serves as the result variable, so Nothing comes back if
    ''' the lookup fails and createIt is False.
    ''' </summary>
    Friend Function GetZenleLixXRevit2013GuidSchema(ByVal createIt As Boolean) As Autodesk.Revit.DB.ExtensibleStorage.Schema
        Dim ZenleLixXRevit2013GuidSchemaGuid As Guid
        ZenleLixXRevit2013GuidSchemaGuid = New Guid(ZenleLixXRevit2013GuidSchemaGuidString)
        GetZenleLixXRevit2013GuidSchema = Autodesk.Revit.DB.ExtensibleStorage.Schema.Lookup(ZenleLixXRevit2013GuidSchemaGuid)
        If GetZenleLixXRevit2013GuidSchema Is Nothing And createIt Then
            GetZenleLixXRevit2013GuidSchema = CreateZenleLixXRevit2013GuidSchema()
        End If
    End Function

    ''' <summary>
    ''' Builds the schema with public read access, vendor-only write access, one string field for a
    ''' single id and one string array field for several. Revit checks vendor-restricted writes
    ''' against the add-in's vendor id, so the value set here must match it. Any failure returns
    ''' Nothing.
    ''' </summary>
    Private Function CreateZenleLixXRevit2013GuidSchema() As Autodesk.Revit.DB.ExtensibleStorage.Schema
        Try
            Dim ZenleLixXRevit2013GuidSchemaGuid As Guid
            ZenleLixXRevit2013GuidSchemaGuid = New Guid(ZenleLixXRevit2013GuidSchemaGuidString)

            Dim schemaBuilder As Autodesk.Revit.DB.ExtensibleStorage.SchemaBuilder
            schemaBuilder = New Autodesk.Revit.DB.ExtensibleStorage.SchemaBuilder(ZenleLixXRevit2013GuidSchemaGuid)

            'allow anyone to read the object
            schemaBuilder.SetReadAccessLevel(Autodesk.Revit.DB.ExtensibleStorage.AccessLevel.Public)

            'restrict writing to this vendor only
            schemaBuilder.SetWriteAccessLevel(Autodesk.Revit.DB.ExtensibleStorage.AccessLevel.Vendor)

            'required because of restricted write-access; applies to all
            'fields in this schema
            schemaBuilder.SetVendorId("CSIX")

            Dim GuidField As Autodesk.Revit.DB.ExtensibleStorage.FieldBuilder
            ' MakeGuidEntity and MakeListOfGuidsEntity look field names up as text, so renaming a
            ' field here means changing those calls too.
            GuidField = schemaBuilder.AddSimpleField("ETABSGuid", GetType(String))
            GuidField.SetDocumentation("A stored GUID value representing one originating ETABS GUID.")

            Dim GuidArrayField As Autodesk.Revit.DB.ExtensibleStorage.FieldBuilder
            GuidArrayField = schemaBuilder.AddArrayField("ETABSGuids", GetType(String))
            GuidArrayField.SetDocumentation("Several stored GUID values representing the originating ETABS GUIDs.")

            'name the schema for later lookup

            schemaBuilder.SetSchemaName("ZenleLixXRevitETABSGuid")

            'register the schema with the database

            Return schemaBuilder.Finish()
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a detached entity holding g in the single-value field, creating the schema if needed.
    ''' The entity reaches an element only when the caller passes it to that element's SetEntity.
    ''' Returns Nothing if the schema or field is unavailable.
    ''' </summary>
    Friend Function MakeGuidEntity(ByVal g As String) As Autodesk.Revit.DB.ExtensibleStorage.Entity
        Dim myEntSchema As Autodesk.Revit.DB.ExtensibleStorage.Schema
        myEntSchema = GetZenleLixXRevit2013GuidSchema(True)
        If myEntSchema Is Nothing Then Return Nothing
        Dim Ent As Autodesk.Revit.DB.ExtensibleStorage.Entity
        Ent = New Autodesk.Revit.DB.ExtensibleStorage.Entity(myEntSchema)
        If Ent Is Nothing Then Return Nothing
        Dim efield As Autodesk.Revit.DB.ExtensibleStorage.Field
        efield = myEntSchema.GetField("ETABSGuid")
        If efield Is Nothing Then Return Nothing
        ' The type argument must be String to match the field's declared type.
        Ent.[Set](Of String)(efield, g)
        Return Ent
    End Function

    ''' <summary>
    ''' Array counterpart of MakeGuidEntity, storing the whole list in the array field.
    ''' </summary>
    Friend Function MakeListOfGuidsEntity(ByVal gs As Collections.Generic.IList(Of String)) As Autodesk.Revit.DB.ExtensibleStorage.Entity
        Dim myEntSchema As Autodesk.Revit.DB.ExtensibleStorage.Schema
        myEntSchema = GetZenleLixXRevit2013GuidSchema(True)
        If myEntSchema Is Nothing Then Return Nothing
        Dim Ent As Autodesk.Revit.DB.ExtensibleStorage.Entity
        Ent = New Autodesk.Revit.DB.ExtensibleStorage.Entity(myEntSchema)
        If Ent Is Nothing Then Return Nothing
        Dim efield As Autodesk.Revit.DB.ExtensibleStorage.Field
        efield = myEntSchema.GetField("ETABSGuids")
        If efield Is Nothing Then Return Nothing
        ' Array fields are set through IList(Of T), so the list is passed with that type.
        Ent.[Set](Of System.Collections.Generic.IList(Of String))(efield, gs)
        Return Ent
    End Function

    ''' <summary>
    ''' The built-in parameter of that name (as the enum spells it, e.g. "ALL_MODEL_COMMENTS"), or
    ''' INVALID when Revit has none, so that Element.Parameter gives Nothing for it.
    ''' </summary>
    Friend Function FindParameterBuiltInId(ByVal paramName As String) As Autodesk.Revit.DB.BuiltInParameter

        Dim bip As Autodesk.Revit.DB.BuiltInParameter
        ' With ignoreCase False the match is case-sensitive, so "all_model_comments" fails.
        ' TryParse also accepts numeric text, and IsDefined then rejects a number that names no
        ' member.
        If [Enum].TryParse(paramName, False, bip) AndAlso [Enum].IsDefined(GetType(Autodesk.Revit.DB.BuiltInParameter), bip) Then
            Return bip
        End If
        Return Autodesk.Revit.DB.BuiltInParameter.INVALID

    End Function

    ''' <summary>
    ''' Reads an integer built-in parameter into answer. Returns False, with answer unchanged, when
    ''' the parameter is missing or not integer; elem must not be Nothing.
    ''' </summary>
    Friend Function GetIntegerParameter(ByVal elem As Autodesk.Revit.DB.Element, ByVal param_key As Autodesk.Revit.DB.BuiltInParameter, ByRef answer As Integer) As Boolean

        Dim param As Autodesk.Revit.DB.Parameter

        param = elem.Parameter(param_key)
        If param Is Nothing OrElse param.StorageType <> StorageType.Integer Then
            Return False
        End If

        answer = param.AsInteger
        Return True

    End Function

    ''' <summary>
    ''' Double counterpart of GetIntegerParameter. The value is in Revit's internal units, and elem
    ''' must not be Nothing.
    ''' </summary>
    Friend Function GetDoubleParameter(ByVal elem As Autodesk.Revit.DB.Element, ByVal param_key As Autodesk.Revit.DB.BuiltInParameter, ByRef answer As Double) As Boolean


        Dim param As Autodesk.Revit.DB.Parameter
        param = elem.Parameter(param_key)

        If param Is Nothing OrElse param.StorageType <> StorageType.Double Then
            Return False
        End If

        answer = param.AsDouble
        Return True

    End Function

    ''' <summary>
    ''' ElementId counterpart of GetIntegerParameter. answer is left unchanged on False.
    ''' </summary>
    Friend Function GetIdParameter(ByVal elem As Autodesk.Revit.DB.Element, ByVal param_key As Autodesk.Revit.DB.BuiltInParameter, ByRef answer As Autodesk.Revit.DB.ElementId) As Boolean

        Dim param As Autodesk.Revit.DB.Parameter
        param = elem.Parameter(param_key)

        If param Is Nothing OrElse param.StorageType <> StorageType.ElementId Then
            Return False
        End If

        answer = param.AsElementId
        Return True

    End Function

    ''' <summary>
    ''' Finds the first parameter with the requested name, comparing case-insensitively after the
    ''' request is mapped through ImperialFamilyOrParameterName. Definition names are compared as
    ''' stored.
    ''' </summary>
    Friend Function GetDoubleParameter(ByVal elem As Autodesk.Revit.DB.Element, ByVal param_name As String, ByRef answer As Double) As Boolean

        Dim pit As Autodesk.Revit.DB.ParameterSetIterator
        pit = elem.Parameters.ForwardIterator

        pit.Reset()

        param_name = ImperialFamilyOrParameterName(param_name)

        Dim haveNext As Boolean
        haveNext = pit.MoveNext
        While haveNext
            Dim o As Object
            o = pit.Current

            If TypeOf o Is Autodesk.Revit.DB.Parameter Then
                Dim param As Autodesk.Revit.DB.Parameter
                param = DirectCast(o, Autodesk.Revit.DB.Parameter)

                If String.Compare(param.Definition.Name, param_name, True) = 0 Then
                    If param.StorageType = StorageType.Double Then
                        answer = param.AsDouble
                        Return True
                    Else
                        ' The first name match decides. A non-double parameter with this name
                        ' gives False, even if a later parameter with the same name holds a
                        ' double.
                        Return False
                    End If
                End If
            End If

            haveNext = pit.MoveNext

        End While

        Return False

    End Function

    ''' <summary>
    ''' String counterpart of GetIntegerParameter. answer is left unchanged on False.
    ''' </summary>
    Friend Function GetStringParameter(ByVal elem As Autodesk.Revit.DB.Element, ByVal param_key As Autodesk.Revit.DB.BuiltInParameter, ByRef answer As String) As Boolean

        Dim param As Autodesk.Revit.DB.Parameter
        param = elem.Parameter(param_key)
        If param Is Nothing OrElse param.StorageType <> StorageType.String Then
            Return False
        End If

        answer = param.AsString
        Return True

    End Function

    ''' <summary>
    ''' Reads a string parameter by name. Unlike the double version, the requested name is not
    ''' translated, so it must match the stored definition name apart from case, and the first match
    ''' decides.
    ''' </summary>
    Friend Function GetStringParameter(ByVal elem As Autodesk.Revit.DB.Element, ByVal param_name As String, ByRef answer As String) As Boolean

        Dim pit As Autodesk.Revit.DB.ParameterSetIterator
        pit = elem.Parameters.ForwardIterator

        pit.Reset()

        Dim haveNext As Boolean
        haveNext = pit.MoveNext
        While haveNext
            Dim o As Object
            o = pit.Current

            If TypeOf o Is Autodesk.Revit.DB.Parameter Then
                Dim param As Autodesk.Revit.DB.Parameter
                param = DirectCast(o, Autodesk.Revit.DB.Parameter)

                If String.Compare(param.Definition.Name, param_name, True) = 0 Then
                    If param.StorageType = StorageType.String Then
                        answer = param.AsString
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If

            haveNext = pit.MoveNext

        End While

        Return False

    End Function

    ''' <summary>
    ''' Index of the widest layer, taking the first on ties, since only a strictly wider layer
    ''' replaces the current best. Widths 0.1, 0.5, 0.5 give 1. A Nothing or empty list also gives
    ''' 0, the same answer as a widest first layer.
    ''' </summary>
    Friend Function GetIndexOfThickestLayer(ByVal layers As System.Collections.Generic.IList(Of Autodesk.Revit.DB.CompoundStructureLayer)) As Integer
        If layers Is Nothing OrElse layers.Count = 0 Then
            Return 0
        End If

        Dim IndexOfMax As Integer = 0

        For j As Integer = 0 To layers.Count - 1
            If layers(IndexOfMax).Width < layers(j).Width Then
                IndexOfMax = j
            End If
        Next

        Return IndexOfMax

    End Function

    ''' <summary>
    ''' Rebuilds AvailableFloorTypes and picks two defaults in collector order. The deck default is
    ''' the first composite-deck type that isn't a foundation slab. The slab default is the first
    ''' other non-foundation type with no deck layer whose structural layer is concrete or has no
    ''' material. m_concreteMaterialsByIdMap must be filled before this runs; if it is empty, only
    ''' types without a structural material qualify.
    ''' </summary>
    Friend Sub GetProjectFloorTypes()

        AvailableFloorTypes = New Generic.SortedDictionary(Of String, FloorType)(StringComparer.OrdinalIgnoreCase)

        DefaultSlabFloorType = Nothing
        DefaultDeckFloorType = Nothing

        Dim idSet As ICollection(Of ElementId) = GetElementsOfClass(GetType(FloorType))
        Dim doc As Document = pApplication.ActiveUIDocument.Document

        For Each id As ElementId In idSet
            Dim elem As Element = doc.GetElement(id)
            Dim ftype As FloorType = TryCast(elem, FloorType)

            If ftype Is Nothing Then Continue For

            ' Keys ignore case, so a later type whose name differs only in case replaces the
            ' earlier one.
            AvailableFloorTypes(ftype.Name) = ftype


            If DefaultDeckFloorType Is Nothing AndAlso modImportNew.FloorTypeIsCompositeDeck(ftype) AndAlso Not ftype.IsFoundationSlab Then
                DefaultDeckFloorType = ftype
            End If


            If DefaultSlabFloorType Is Nothing AndAlso Not modImportNew.FloorTypeIsCompositeDeck(ftype) AndAlso Not ftype.IsFoundationSlab Then
                ' get the floor type layers
                Dim fparams As HostObjAttributes = ftype
                Dim fstruct As CompoundStructure
                fstruct = fparams.GetCompoundStructure
                Dim layers As IList(Of CompoundStructureLayer)
                ' The ?. operator yields Nothing for a type without a compound structure, and the
                ' deck and structure index helpers receive that value as is.
                layers = fstruct?.GetLayers

                Dim iDeck As Integer
                iDeck = modImportNew.GetIndexOfDeckLayer(layers)

                Dim iofStructure As Integer
                iofStructure = modImportNew.GetIndexOfStructuralLayer(layers)


                ' If No Deck Layer and a structural layer is structural concrete, set this as the default floor type
                If iDeck = -1 And iofStructure <> -1 Then
                    Dim IDmat As Integer
                    IDmat = layers(iofStructure).MaterialId.IntegerValue
                    ' -1 is the integer value of an invalid id, meaning the structural layer has
                    ' no material assigned.
                    If IDmat = -1 OrElse m_concreteMaterialsByIdMap.ContainsKey(IDmat) Then
                        DefaultSlabFloorType = ftype
                    End If
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Rebuilds AvailableWallTypes from every wall type in the document.
    ''' </summary>
    Friend Sub GetProjectWallTypes()

        AvailableWallTypes = New Generic.SortedDictionary(Of String, WallType)(StringComparer.OrdinalIgnoreCase)

        Dim idSet As ICollection(Of ElementId) = GetElementsOfClass(GetType(WallType))
        Dim doc As Document = pApplication.ActiveUIDocument.Document

        For Each id As ElementId In idSet

            Dim elem As Element = doc.GetElement(id)
            Dim wtype As WallType = TryCast(elem, WallType)
            If wtype IsNot Nothing Then
                ' Keys ignore case, so a later type with the same name replaces an earlier one.
                AvailableWallTypes(wtype.Name) = wtype
            End If
        Next

    End Sub

End Module
