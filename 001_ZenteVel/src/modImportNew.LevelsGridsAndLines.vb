' Brings levels, grids, frame members and loads from a CSI model into the active Revit document.
' The level routines first reduce the CSI level array to unique named levels with SortCSILevels
' and record cutoff elevations with SetSAPLevelCutoffs. They then match the result against the
' shared levelsDictionary by name or elevation, moving, renaming, reusing or creating Revit levels
' while keeping that dictionary's elevation keys in step, and finish by calling GetProjectLevels.
' Grids and frames are created one item per loop pass, and a failure becomes a warning without
' stopping the loop. ImportAddCSILines returns the line-index-to-element map that
' AdjustNewBraceReleases reads, and the load routine rescales the load arrays in place.
Option Strict Off
Option Explicit On
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports CSiAPIv1
Imports REX.ContentGenerator.CrossBuiltins
Imports System.IO
Imports ZenteVel.ZenleLixXRevitGeom
Imports Autodesk.Revit.UI

Partial Module modImportNew

    ''' <summary>
    ''' Holds a pair of names that PairStringsCompare orders as a unit.
    ''' </summary>
    Friend Structure PairStrings
        Dim fName As String
        Dim tName As String
        Friend Sub New(ByVal fn As String, ByVal tn As String)
            fName = fn
            tName = tn
        End Sub
    End Structure

    Public Class PairStringsCompare
        Inherits Comparer(Of PairStrings)
        ''' <summary>
        ''' Orders by fName and falls back to tName only on a tie, ignoring case in both; ("b","x")
        ''' against ("B","a") ties on fName, then "x" after "a" gives a positive result.
        ''' </summary>
        Public Overrides Function Compare(ByVal ps1 As PairStrings, ByVal ps2 As PairStrings) As Integer
            Dim retval As Integer = String.Compare(ps1.fName, ps2.fName, True)
            If retval <> 0 Then Return retval
            Return String.Compare(ps1.tName, ps2.tName, True)
        End Function
    End Class

    ''' <summary>
    ''' Matches each unique CSI level to a Revit level by name, moving matched levels to the CSI
    ''' elevation. It then repurposes spare Revit levels for unmatched CSI levels and creates Revit
    ''' levels only for those still left over.
    ''' </summary>
    Friend Sub ImportAddCSILevel(ByVal NumberLevels As Integer, ByVal CSILevels() As rvtLevels)

        XMLMainElementAdd("Add-New-Level", "5", 0, Nothing, Nothing)

        Dim iCS As Integer
        Dim pRevitLevel As Level

        Dim newElev(0) As Double
        Dim newNames(0) As String
        Dim levelsMap As New SortedDictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)

        Try
            ' numNew counts distinct elevations, but SortCSILevels also drops repeated names, so
            ' the slots at the top of newElev/newNames can stay empty.
            Dim numNew As Integer = SortCSILevels(NumberLevels, CSILevels, newElev, newNames, levelsMap)
            SetSAPLevelCutoffs(NumberLevels, CSILevels, levelsMap)
            Dim existingNames As New SortedDictionary(Of String, Level)(StringComparer.OrdinalIgnoreCase)
            ' Indexes the current Revit levels by name, case-insensitively; a later level with the
            ' same name replaces an earlier one.
            For Each pRevitLevel In levelsDictionary.Values
                existingNames(pRevitLevel.Name) = pRevitLevel
            Next pRevitLevel
            Dim newLevels As New List(Of Integer)(numNew)
            Dim oldLevels As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For iCS = 1 To numNew
                Dim lName As String = newNames(iCS)
                ' Skips the empty slots left by SortCSILevels, so an unfilled index is neither
                ' created nor matched.
                If String.IsNullOrEmpty(lName) Then
                ElseIf Not existingNames.ContainsKey(lName) Then
                    newLevels.Add(iCS)
                Else
                    oldLevels.Add(lName)
                    Dim oldLevel As Level = existingNames(lName)
                    Dim oldElev As Double = oldLevel.Elevation
                    Dim newElev2 As Double = newElev(iCS)
                    ' A name match within 0.01 of the CSI elevation is left where it is.
                    If Math.Abs(oldElev - newElev2) < 0.01 Then
                        'same level name and same elevation
                    ElseIf levelsDictionary.ContainsKey(newElev2) Then
                        ' Another level already sits at the target elevation, so the two swap
                        ' elevations and both dictionary keys are rewritten; e.g. L3 at 20 asked
                        ' to go to 30 where L4 sits leaves L4 at 20 and L3 at 30.
                        Dim otherLevel As Level = levelsDictionary(newElev2)
                        otherLevel.Elevation = oldElev
                        oldLevel.Elevation = newElev2
                        levelsDictionary(oldElev) = otherLevel
                        levelsDictionary(newElev2) = oldLevel
                    Else
                        ' The target elevation is free, so the level moves and is re-keyed, and
                        ' its old key is dropped.
                        oldLevel.Elevation = newElev2
                        levelsDictionary(newElev2) = oldLevel
                        If levelsDictionary.ContainsKey(oldElev) Then levelsDictionary.Remove(oldElev)
                    End If
                End If
            Next iCS
            ' Revit levels whose names matched no CSI level are reused, in levelsDictionary order,
            ' for the unmatched CSI levels; iCS counts each such level, so once it passes
            ' newLevels.Count the remaining spare levels are left untouched.
            iCS = 1
            For Each pRevitLevel In levelsDictionary.Values
                If oldLevels.Contains(pRevitLevel.Name) Then
                Else
                    If iCS <= newLevels.Count Then
                        If StatusForm IsNot Nothing Then
                            ' The progress total shown is NumberLevels, the raw CSI count, not the
                            ' number of new levels.
                            StatusForm.lbl.Text = "Adding Story Level...(" + (Trim(Str(iCS))) + "/" + (Trim(Str(NumberLevels))) + ")"
                            StatusForm.Refresh()
                        End If
                        Dim lidx As Integer = newLevels(iCS - 1)
                        pRevitLevel.Elevation = newElev(lidx)
                        If Not String.IsNullOrEmpty(newNames(lidx)) Then
                            pRevitLevel.Name = newNames(lidx)
                        End If
                    End If
                    iCS += 1
                End If
            Next pRevitLevel
            ' Resumes at the first unmatched CSI level that had no spare Revit level; e.g. with
            ' three unmatched levels and two spare ones, iCS is 3 here and one level is created,
            ' while iCS above newLevels.Count runs no pass.
            For iCS = iCS To newLevels.Count
                Dim lidx As Integer = newLevels(iCS - 1)
                Dim nElev As Double = newElev(lidx)
                pRevitLevel = Level.Create(pApplication.ActiveUIDocument.Document, newElev(lidx))
                pRevitLevel.Name = newNames(lidx)
                levelsDictionary(nElev) = pRevitLevel
            Next iCS

            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            ' An exception abandons every remaining step of the import, but GetProjectLevels below
            ' still runs because it sits outside the Try.
            AddWarning(ex.Message, 0, "add new level")
        End Try

        GetProjectLevels()

    End Sub
    ''' <summary>
    ''' Reconciles existing Revit levels with the CSI levels in three passes: move matched levels,
    ''' rename them, then create levels for CSI names that matched nothing.
    ''' </summary>
    Friend Sub UpdateLevelsToRevitApplication(ByVal NumberLevels As Integer, ByVal CSILevels() As rvtLevels)

        XMLMainElementAdd("Update-Levels", "12", 0, Nothing, Nothing)
        Try
            Dim newElev(0) As Double
            Dim newNames(0) As String
            Dim levelsMap As New SortedDictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
            Dim nNewCS As Integer = SortCSILevels(NumberLevels, CSILevels, newElev, newNames, levelsMap)
            SetSAPLevelCutoffs(NumberLevels, CSILevels, levelsMap)
            Dim RevNames As New SortedDictionary(Of String, Level)(StringComparer.OrdinalIgnoreCase)
            Dim pRevitLevel As Level
            For Each pRevitLevel In levelsDictionary.Values
                RevNames(pRevitLevel.Name) = pRevitLevel
            Next pRevitLevel

            ' RevElev holds the matched Revit levels ordered by elevation, and two matches at
            ' elevations equal under cLevelElevCompare keep only the later one. revToCS serves
            ' only as a membership test on CSI names, and csToRev maps a Revit level's current
            ' name to its CSI name.
            Dim RevElev As New SortedDictionary(Of Double, Level)(New cLevelElevCompare())
            Dim revToCS As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim csToRev As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each csL As KeyValuePair(Of String, Double) In levelsMap
                Dim csLevelName As String = csL.Key
                Dim csElev As Double = csL.Value
                If String.IsNullOrEmpty(csLevelName) Then
                ElseIf RevNames.ContainsKey(csLevelName) Then
                    Dim relev As Double = RevNames(csLevelName).Elevation
                    RevElev(relev) = RevNames(csLevelName)
                    revToCS(csLevelName) = RevNames(csLevelName).Name
                    csToRev(csLevelName) = csLevelName
                ElseIf levelsDictionary.ContainsKey(csElev) Then
                    Dim RevLevel As Level = levelsDictionary(csElev)
                    RevElev(csElev) = RevLevel
                    revToCS(csLevelName) = RevLevel.Name
                    csToRev(RevLevel.Name) = csLevelName
                End If
            Next csL
            ' Moving runs before renaming because csToRev is keyed by the Revit names as they
            ' stood during matching; renaming first would make these lookups fail.
            For Each RevitLevel As Level In RevElev.Values
                Dim levName As String = RevitLevel.Name
                Try

                    ' A name missing from csToRev throws here and only yields the warning below
                    ' for this level.
                    Dim csLevelName As String = csToRev(levName)
                    Dim csElev As Double = levelsMap(csLevelName)
                    Dim revitElev As Double = RevitLevel.Elevation
                    If (Math.Abs(revitElev - csElev) > cLevelElevCompare.mergeTolerance) Then
                        ' Swaps with the level occupying the target elevation, updating both
                        ' dictionary keys, the same way as in ImportAddCSILevel.
                        If levelsDictionary.ContainsKey(csElev) Then
                            Dim levelAtElev As Level = levelsDictionary(csElev)
                            levelAtElev.Elevation = revitElev
                            RevitLevel.Elevation = csElev
                            levelsDictionary(revitElev) = levelAtElev
                            levelsDictionary(csElev) = RevitLevel
                        Else
                            RevitLevel.Elevation = csElev
                            levelsDictionary(csElev) = RevitLevel
                            If levelsDictionary.ContainsKey(revitElev) Then
                                levelsDictionary.Remove(revitElev)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    AddWarning("", RevitLevel.Id.IntegerValue, "Unable to move Revit level '" + levName + "'")
                End Try
            Next RevitLevel
            For Each RevitLevel As Level In RevElev.Values
                Dim revName As String = RevitLevel.Name
                Try
                    Dim csName As String = csToRev(revName)
                    ' A matched CSI level named "Base" never renames its Revit level.
                    If String.Compare(csName, "Base", True) = 0 Then Continue For
                    If String.Compare(revName, csName, True) <> 0 Then
                        RevitLevel.Name = csName
                    End If
                Catch ex As Exception
                    AddWarning(ex.Message, RevitLevel.Id.IntegerValue, "rename Revit level '" + revName + "'")
                End Try
            Next RevitLevel
            'now make new levels
            For Each nameAndElev As KeyValuePair(Of String, Double) In levelsMap
                Dim csName As String = nameAndElev.Key
                Dim csElev As Double = nameAndElev.Value
                ' CSI levels already matched are skipped, and a CSI level named "Top" is never
                ' created.
                If revToCS.ContainsKey(csName) Then
                    Continue For
                Else
                    If String.Compare(csName, "Top", True) = 0 Then
                        Continue For
                    End If
                    Try
                        Dim newLevel As Level = Level.Create(pApplication.ActiveUIDocument.Document, csElev)
                        newLevel.Name = csName
                        levelsDictionary(csElev) = newLevel
                    Catch ex As Exception
                        AddWarning(ex.Message, 0, "create new level '" + csName + "'")
                    End Try

                End If
            Next nameAndElev

            GetProjectLevels()
        Catch ex2 As Exception
            ' Only errors outside the per-level Try blocks reach here, and they skip
            ' GetProjectLevels.
            AddWarning(ex2.Message, 0, "update levels")
        End Try
    End Sub
    ''' <summary>
    ''' Scans the CSI levels from the last index down, ignoring ID 9999 entries and unnamed ones. It
    ''' replaces the caller's arrays with 1-based ones, index 0 unused, holding each kept level's
    ''' elevation and name, and fills levelsMap from name to elevation. It returns the first-pass
    ''' count, which can be larger than the number of slots filled.
    ''' </summary>
    Private Function SortCSILevels(ByVal NumberLevels As Integer, ByVal CSILevels() As rvtLevels, ByRef newElev() As Double, ByRef newNames() As String, ByRef levelsMap As SortedDictionary(Of String, Double)) As Integer
        Dim nNewCS As Integer = 0
        Dim iCS As Integer
        Dim elevSet As New SortedSet(Of Double)(New cLevelElevCompare())
        ' First sort out the new levels
        For iCS = NumberLevels To 1 Step -1
            If (CSILevels(iCS).ID = 9999) Or String.IsNullOrEmpty(CSILevels(iCS).Name) Then Continue For
            If elevSet.Contains(CSILevels(iCS).Elevation) Then Continue For
            elevSet.Add(CSILevels(iCS).Elevation)
            nNewCS += 1
        Next iCS
        ReDim newElev(nNewCS)
        ReDim newNames(nNewCS)
        Dim nUsedCS As Integer = 0
        elevSet.Clear()
        Dim namesSet As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For iCS = NumberLevels To 1 Step -1
            If (CSILevels(iCS).ID = 9999) Then Continue For
            If String.IsNullOrEmpty(CSILevels(iCS).Name) Then Continue For
            ' A name is recorded before its elevation is tested, so a name first seen at a
            ' repeated elevation is blocked for good. With index 3 A@10, 2 B@10 and 1 A@20, only
            ' A@10 is kept: B repeats 10 and A repeats a name, so one slot is filled although 2 is
            ' returned.
            If namesSet.Contains(CSILevels(iCS).Name) Then Continue For
            namesSet.Add(CSILevels(iCS).Name)
            If elevSet.Contains(CSILevels(iCS).Elevation) Then Continue For
            elevSet.Add(CSILevels(iCS).Elevation)
            Try
                nUsedCS += 1
                newElev(nUsedCS) = CSILevels(iCS).Elevation
                newNames(nUsedCS) = CSILevels(iCS).Name
                levelsMap(CSILevels(iCS).Name) = CSILevels(iCS).Elevation
            Catch ex As Exception
            End Try
        Next iCS
        ' Callers loop up to this count and must skip the empty trailing slots.
        Return nNewCS
    End Function
    ''' <summary>
    ''' For each ID 9999 entry whose name matches a level kept in levelsMap, records in
    ''' SAP2000levelCutoffs the entry's elevation mapped to that kept level's elevation. It must run
    ''' after SortCSILevels has filled levelsMap.
    ''' </summary>
    Private Sub SetSAPLevelCutoffs(ByVal NumberLevels As Integer, ByVal CSILevels() As rvtLevels, ByVal levelsMap As SortedDictionary(Of String, Double))
        Dim iCS As Integer
        For iCS = NumberLevels To 1 Step -1
            Try
                If CSILevels(iCS).ID = 9999 AndAlso levelsMap.ContainsKey(CSILevels(iCS).Name) Then
                    Dim cutLevel As Double = CSILevels(iCS).Elevation
                    Dim prevCut As Double = levelsMap(CSILevels(iCS).Name)

                    ' e.g. kept "L2" at 12.0 and an ID 9999 "L2" at 11.5 give
                    ' SAP2000levelCutoffs(11.5) = 12.0; a repeated cutoff elevation overwrites the
                    ' earlier value.
                    SAP2000levelCutoffs(cutLevel) = prevCut

                End If
            Catch ex As Exception
            End Try

        Next iCS

    End Sub
    ''' <summary>
    ''' Creates one Revit grid per CSI grid, indexed from 1, from its start and end points. Each
    ''' grid's failure is reported as a warning, and the loop goes on to the next grid.
    ''' </summary>
    Friend Sub ImportAddCSIGrid(ByVal NumberGrids As Integer, ByVal CSIGrids() As modVer3.rvtGrids)
        Dim i As Integer
        Dim pRevitGrid As Grid = Nothing
        Dim pRevitLine As Line = Nothing
        XMLMainElementAdd("Add-New-Grid", "6", 0, Nothing, Nothing)
        For i = 1 To NumberGrids
            Try
                StatusForm.lbl.Text = "Adding Grid...(" & (Trim(Str(i))) & "/" & (Trim(Str(NumberGrids))) & ")"
                StatusForm.Refresh()
                Dim pPoint1 As New XYZ(CSIGrids(i).StartPointX, CSIGrids(i).StartPointY, CSIGrids(i).StartPointZ)
                Dim pPoint2 As New XYZ(CSIGrids(i).EndPointX, CSIGrids(i).EndPointY, CSIGrids(i).EndPointZ)
                ' Coincident start and end points make CreateBound throw, which the Catch turns
                ' into a warning for this grid.
                pRevitLine = Line.CreateBound(pPoint1, pPoint2)
                pRevitGrid = Grid.Create(pApplication.ActiveUIDocument.Document, pRevitLine)
                pRevitGrid.Name = Trim(CSIGrids(i).Name)
                If pRevitGrid Is Nothing Then
                    AddWarning("", 0, " Unable to create grid line'" + CSIGrids(i).Name + "'")
                    Continue For
                End If
                If True Then
                    ' Rotates the grid by zero radians about a vertical axis through its start
                    ' point; a False result only adds a warning.
                    Dim zaxis As Line = Line.CreateUnbound(pPoint1, XYZ.BasisZ)
                    Dim Success As Boolean = pRevitGrid.Location.Rotate(zaxis, 0.0)
                    If Not Success Then
                        AddWarning("", pRevitGrid.Id.IntegerValue, "Unable to rotate grid line'" + CSIGrids(i).Name + "'")
                    End If
                End If
                ' The ETABS GUID shared parameter is set only when the CSI grid carries one.
                If Not String.IsNullOrEmpty(CSIGrids(i).GUIDS.ETABSGUID) Then
                    RevitDBUtils.AssignSharedParameter2(pRevitGrid, "ETABS GUID", CSIGrids(i).GUIDS.ETABSGUID)
                End If
            Catch ex As Exception
                AddWarning(ex.Message, 0, " create grid line'" + CSIGrids(i).Name + "'")
            End Try

        Next
    End Sub
    ''' <summary>
    ''' Places frame members for each Revit line and returns a map from line index to the created
    ''' element, which AdjustNewBraceReleases later reads. Lines of other types create nothing and
    ''' get no entry.
    ''' </summary>
    Friend Function ImportAddCSILines(ByVal AutodeskModel As S_AutoDeskModel) As SortedDictionary(Of Integer, ElementId)

        XMLMainElementAdd("Add-New-Frame", "7", 0, Nothing, Nothing)

        Dim frameLines As New SortedDictionary(Of Integer, ElementId)
        Dim braceLines As New List(Of ElementId)
        For ln As Integer = 1 To AutodeskModel.NumberRevitLines
            Try
                ' The label updates on the first line, every fifth line and the last; DoEvents
                ' runs on the first, every 25th and the last.
                If (ln = 1) Or (ln Mod 5 = 0) Or (ln = AutodeskModel.NumberRevitLines) Then
                    StatusForm.lbl.Text = "Adding Frame Member...(" & (Trim(Str(ln))) & "/" & (Trim(Str(AutodeskModel.NumberRevitLines))) & ")"
                    StatusForm.lbl.Refresh()
                End If
                If (ln = 1) Or (ln Mod 25 = 0) Or (ln = AutodeskModel.NumberRevitLines) Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                Select Case AutodeskModel.RevitLines(ln).LineType
                    Case eFRAME.Column
                        Dim bottomSpliceHeight As Double = 0.0
                        Dim topSpliceHeight As Double = 0.0
                        ' GetPhysicalColumn returns the line indices that make up one column and
                        ' sets the splice heights through its ByRef arguments; Nothing means this
                        ' line yields no column.
                        Dim linesConnected As List(Of Integer) = AutodeskModel.GetPhysicalColumn(ln, bottomSpliceHeight, topSpliceHeight)
                        If (linesConnected Is Nothing) Then Continue For
                        Dim rID As ElementId = AddOneZENLELIXFrameObject(AutodeskModel, linesConnected, bottomSpliceHeight, topSpliceHeight)
                        ' A column built from several lines is recorded only under the index of
                        ' the line being scanned.
                        frameLines(ln) = rID

                    Case eFRAME.Beam, eFRAME.Brace
                        Dim linesconnected As New List(Of Integer)
                        linesconnected.Add(ln)
                        ' A beam or brace is always a single line with zero splice heights.
                        Dim rID As ElementId = AddOneZENLELIXFrameObject(AutodeskModel, linesconnected, 0.0, 0.0)
                        frameLines(ln) = rID
                        If AutodeskModel.RevitLines(ln).LineType = eFRAME.Brace Then
                            braceLines.Add(rID)
                        End If
                End Select
            Catch ex As Exception
                AddWarning(ex.Message, 0, "add frames")
            End Try
        Next ln
        Return frameLines
    End Function

    ''' <summary>
    ''' Expects the line-index map returned by ImportAddCSILines and adjusts only the brace entries.
    ''' Elements that are not family instances, or that have no analytical model, are skipped
    ''' without a warning.
    ''' </summary>
    Friend Sub AdjustNewBraceReleases(ByVal AutodeskModel As S_AutoDeskModel, ByVal elementIds As SortedDictionary(Of Integer, ElementId))
        'now go through all of the frames just added and make sure their fixities are correct
        For Each lnIDpair As KeyValuePair(Of Integer, ElementId) In elementIds
            Dim ln As Integer = lnIDpair.Key
            Dim element As Element = pApplication.ActiveUIDocument.Document.GetElement(lnIDpair.Value)
            Dim newInstance As FamilyInstance = TryCast(element, FamilyInstance)
            If (newInstance Is Nothing) Then Continue For
            If AutodeskModel.RevitLines(ln).LineType = eFRAME.Brace Then
                Dim newModel As AnalyticalModel = Nothing
                Try
                    ' Failing to read the analytical model skips this brace rather than aborting
                    ' the loop.
                    newModel = newInstance.GetAnalyticalModel
                Catch

                    Continue For
                End Try
                If (newModel Is Nothing) Then Continue For
                Dim reversed As Boolean = False
                Dim displacement As XYZ = New XYZ(0, 0, 0)
                ' Releases and offsets change only when SameFrameModelLocation accepts the placed
                ' member for line ln. The same reversed value is passed to both updates.
                If SameFrameModelLocation(AutodeskModel, ln, ln, _
                                          0, 0, newModel, reversed, displacement) Then

                    UpdateOneFrameEndReleases(AutodeskModel.RevitLines(ln), _
                                              reversed, newInstance, False)
                    UpdateOneFrameEndOffsets(AutodeskModel.RevitLines(ln), AutodeskModel.RevitLines(ln), _
                                             reversed, reversed, newInstance)

                End If

            End If
        Next lnIDpair
    End Sub

    ''' <summary>
    ''' Multiplies every force, moment and area-load component in place by 3.28084 * 4.44822162 *
    ''' 1000, about 14593.9, so a stored 1.0 becomes roughly 14593.9. Moments and area loads use the
    ''' same factor as forces. Each call rescales again, so a given set of arrays must pass through
    ''' only once.
    ''' </summary>
    Friend Sub AdjustLoadsBeforeCreationInRevit(ByVal NumberRevitPointLoads As Integer, ByRef RevitPointLoads() As rvtPointLoads, ByVal NumberRevitLineLoads As Integer, ByRef RevitLineLoads() As rvtLineLoads, ByVal NumberRevitAreaLoads As Integer, ByRef RevitAreaLoads() As rvtAreaLoads)

        Dim i As Integer

        'AShell Units
        For i = 1 To NumberRevitPointLoads
            'REVIT point loads
            RevitPointLoads(i).Fx = RevitPointLoads(i).Fx * 3.28084 * 4.44822162 * 1000 '#KIP/lb 
            RevitPointLoads(i).Fy = RevitPointLoads(i).Fy * 3.28084 * 4.44822162 * 1000
            RevitPointLoads(i).Fz = RevitPointLoads(i).Fz * 3.28084 * 4.44822162 * 1000
            RevitPointLoads(i).mx = RevitPointLoads(i).mx * 3.28084 * 4.44822162 * 1000
            RevitPointLoads(i).my = RevitPointLoads(i).my * 3.28084 * 4.44822162 * 1000
            RevitPointLoads(i).mz = RevitPointLoads(i).mz * 3.28084 * 4.44822162 * 1000

        Next i

        For i = 1 To NumberRevitLineLoads
            'Revit line loads
            RevitLineLoads(i).Fxi = RevitLineLoads(i).Fxi * 3.28084 * 4.44822162 * 1000 '#KIP/lb
            RevitLineLoads(i).Fyi = RevitLineLoads(i).Fyi * 3.28084 * 4.44822162 * 1000
            RevitLineLoads(i).Fzi = RevitLineLoads(i).Fzi * 3.28084 * 4.44822162 * 1000
            RevitLineLoads(i).Mxi = RevitLineLoads(i).Mxi * 3.28084 * 4.44822162 * 1000
            RevitLineLoads(i).Myi = RevitLineLoads(i).Myi * 3.28084 * 4.44822162 * 1000
            RevitLineLoads(i).Mzi = RevitLineLoads(i).Mzi * 3.28084 * 4.44822162 * 1000

            RevitLineLoads(i).Fxj = RevitLineLoads(i).Fxj * 3.28084 * 4.44822162 * 1000 '#KIP/lb
            RevitLineLoads(i).Fyj = RevitLineLoads(i).Fyj * 3.28084 * 4.44822162 * 1000
            RevitLineLoads(i).Fzj = RevitLineLoads(i).Fzj * 3.28084 * 4.44822162 * 1000
            RevitLineLoads(i).Mxj = RevitLineLoads(i).Mxj * 3.28084 * 4.44822162 * 1000
            RevitLineLoads(i).Myj = RevitLineLoads(i).Myj * 3.28084 * 4.44822162 * 1000
            RevitLineLoads(i).Mzj = RevitLineLoads(i).Mzj * 3.28084 * 4.44822162 * 1000

        Next i

        For i = 1 To NumberRevitAreaLoads
            'REVIT area loads
            RevitAreaLoads(i).LoadX = RevitAreaLoads(i).LoadX * 3.28084 * 4.44822162 * 1000 '#KIP/lb
            RevitAreaLoads(i).LoadY = RevitAreaLoads(i).LoadY * 3.28084 * 4.44822162 * 1000
            RevitAreaLoads(i).LoadZ = RevitAreaLoads(i).LoadZ * 3.28084 * 4.44822162 * 1000

        Next i

    End Sub


End Module
