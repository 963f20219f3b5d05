Option Strict Off
Option Explicit On

Imports Autodesk.Revit.DB
Imports System.Collections.Generic

Partial Module modImport

    ''' <summary>
    ''' Updates the Revit project from the file model; run from FrmStatus.Shown inside the command's
    ''' transaction. The passes first update (or mark for replacing or erasing) the Revit elements
    ''' the file matches, then the marked elements are deleted and the file objects without a Revit
    ''' element are added. A cancel on the status form stops after the running pass; the command
    ''' then returns Cancelled, which rolls the transaction back.
    ''' </summary>
    Friend Sub UpDateDataToRevitApplication(ByRef AutodeskModel As S_AutoDeskModel)
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        Dim tot As Integer = 0
        Dim currentListIndex As Integer
        Dim totalNewMembers As Integer
        Dim noRow As Integer = -1
        Dim NoFloors As Integer
        Dim NoWalls As Integer
        Dim newLevels As Integer = 0

        ' Elements erased in the analysis model, per kind, and the Revit elements to be replaced by
        ' new ones, keyed by model index.
        Dim wallIds As New List(Of ElementId)
        Dim openingIds As New List(Of ElementId)
        Dim floorIds As New List(Of ElementId)
        Dim frameIds As New List(Of ElementId)
        Dim pointLoadIds As New List(Of ElementId)
        Dim lineLoadIds As New List(Of ElementId)
        Dim areaLoadIds As New List(Of ElementId)
        Dim wallsToReplaceIds As New SortedDictionary(Of Integer, ElementId)
        Dim floorsToReplaceIds As New SortedDictionary(Of Integer, ElementId)
        Dim openingsToReplaceIds As New SortedDictionary(Of Integer, ElementId)
        Dim framesToReplaceIds As New SortedDictionary(Of Integer, ElementId)
        Dim areaLoadsToReplace As New SortedDictionary(Of Integer, ElementId)

        ' Model indices that already have a Revit element after the update passes.
        Dim etabsWallsInRevit As New SortedDictionary(Of Integer, ElementId)
        Dim etabsWallOpeningsInRevit As SortedDictionary(Of Integer, ElementId)
        Dim etabsFloorsInRevit As SortedDictionary(Of Integer, ElementId)
        Dim etabsFloorOpeningsInRevit As SortedDictionary(Of Integer, ElementId)
        Dim etabsFramesInRevit As SortedSet(Of Integer)
        Dim etabsLoadCasesInRevit As SortedSet(Of Integer)
        Dim etabsPointLoadsInRevit As SortedSet(Of Integer)
        Dim etabsLineLoadsInRevit As SortedSet(Of Integer)
        Dim etabsAreaLoadsInRevit As SortedSet(Of Integer)
        Dim etabsLoadCombosInRevit As SortedSet(Of Integer)

        Try
            tmpNumberRevitOpenings = 0
            AutodeskModel.FindNumberFloorsWallsAndOpenings(NoFloors, NoWalls, NoEOpenings)
            For i As Integer = 1 To AutodeskModel.NumberRevitLevels
                If AutodeskModel.RevitLevels(i).ID = -1 Then newLevels += 1
            Next i

            ' The passes write rows 1 to 14 by index, so all of them are made here.
            With sForm.lstActivity.Items
                .Clear()
                .Add("File name = " & doc.PathName)
                .Add("Title = " & doc.Title)
                .Add("  Total Levels Updated...(0/" & Trim(Str(AutodeskModel.NumberRevitLevels)) & ")")
                .Add("  Total Levels Added...(0/" & Trim(Str(newLevels)) & ")")
                .Add("  Total Frames Updated...(0/" & Trim(Str(AutodeskModel.NumberRevitLines)) & ")")
                .Add("  Total Frames Moved...(0/0)")
                .Add("  Total Walls Updated...(0/" & Trim(Str(NoWalls)) & ")")
                .Add("  Total Walls Moved...(0/0)")
                .Add("  Total Floors Updated...(0/" & Trim(Str(AutodeskModel.NumberRevitFloors)) & ")")
                .Add("  Total Openings Updated...(0/" & Trim(Str(NoEOpenings)) & ")")
                .Add("  Total Load Cases Updated...(0/" & Trim(Str(AutodeskModel.NumberRevitLoadCases)) & ")")
                .Add("  Total Point Loads Updated...(0/" & Trim(Str(AutodeskModel.NumberRevitPointLoads)) & ")")
                .Add("  Total Line Loads Updated...(0/" & Trim(Str(AutodeskModel.NumberRevitLineLoads)) & ")")
                .Add("  Total Area Loads Updated...(0/" & Trim(Str(AutodeskModel.NumberRevitAreaLoads)) & ")")
                .Add("  Total Load Combos Updated...(0/" & Trim(Str(AutodeskModel.NumberRevitLoadCombos)) & ")")
            End With
            sForm.lstActivity.Refresh()
            currentListIndex = sForm.lstActivity.Items.Count

            '*  Levels: the new ones first, so that the name match below finds them
            '*************************************************************************
            AddNewStories(AutodeskModel)
            sForm.lstActivity.Items(3) = "  Total Levels Added...(" & Trim(Str(newLevels)) & "/" & Trim(Str(newLevels)) & ")"
            UpdateLevelsToRevitApplication(AutodeskModel.NumberRevitLevels, AutodeskModel.RevitLevels)
            sForm.lstActivity.Items(2) = "  Total Levels Updated...(" & Trim(Str(AutodeskModel.NumberRevitLevels)) & "/" & Trim(Str(AutodeskModel.NumberRevitLevels)) & ")"
            sForm.lstActivity.Refresh()
            If GetFormCancelled() Then Exit Sub

            '*  Walls
            '*************************************************************************
            Dim wallsToMoveIds As New SortedDictionary(Of Integer, Integer)
            Dim wallDisplacements As New SortedDictionary(Of Integer, XYZ)
            Dim wallsWontMove As New SortedDictionary(Of Integer, Integer)
            Dim numModifiedWalls As Integer = 0
            XMLMainElementAdd("Update-Wall", "5", 0, Nothing, Nothing)
            For Each wallId As ElementId In RevitDBUtils.GetElementsOfClass(GetType(Wall), DoRevitSelectedItemsOnly)
                If GetFormCancelled() Then Exit Sub
                Dim w As Wall = TryCast(doc.GetElement(wallId), Wall)
                If w Is Nothing Then Continue For
                tot += 1
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items(1) = "Processing " & w.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If tot Mod 25 = 0 Then System.Windows.Forms.Application.DoEvents()

                Dim moveIt As Boolean = False
                Dim replaceIt As Boolean = False
                Dim eraseIt As Boolean = False
                Dim displacement As New XYZ(0, 0, 0)
                Dim indices As List(Of Integer) = UpdateOneRevitWall(AutodeskModel, w, moveIt, replaceIt, eraseIt, displacement)
                If eraseIt Then
                    wallIds.Add(w.Id)
                ElseIf indices IsNot Nothing Then
                    For Each index As Integer In indices
                        If replaceIt Then
                            wallsToReplaceIds(index) = w.Id
                        Else
                            etabsWallsInRevit(index) = w.Id
                        End If
                    Next index
                    If moveIt And Not replaceIt Then
                        wallsToMoveIds(w.Id.IntegerValue) = indices.First
                        wallDisplacements(w.Id.IntegerValue) = displacement
                    End If
                End If

                numModifiedWalls += 1
                If numModifiedWalls <= NoWalls Then
                    sForm.lstActivity.Items(6) = "  Total Walls Updated...(" & Trim(Str(numModifiedWalls)) & "/" & Trim(Str(NoWalls)) & ")"
                    sForm.lstActivity.Refresh()
                End If
            Next wallId
            MoveRevitWalls(AutodeskModel, wallsToMoveIds, wallDisplacements, wallsWontMove)
            For Each wallId As Integer In wallsWontMove.Keys
                AddWarning("", wallId, "Location of wall not updated")
            Next wallId

            '*  Openings and floors
            '*************************************************************************
            etabsWallOpeningsInRevit = UpdateWallOpeningsToRevitApplication(AutodeskModel, tot, openingIds)
            If GetFormCancelled() Then Exit Sub
            etabsFloorsInRevit = UpdateFloorsToRevitApplication(AutodeskModel, tot, floorsToReplaceIds, floorIds)
            If GetFormCancelled() Then Exit Sub
            etabsFloorOpeningsInRevit = UpdateFloorOpeningsToRevitApplication(AutodeskModel, tot, openingsToReplaceIds, openingIds)
            If GetFormCancelled() Then Exit Sub

            '*  Frames
            '*************************************************************************
            Dim framesToMoveIds As New SortedDictionary(Of Integer, Integer)
            Dim frameDisplacements As New SortedDictionary(Of Integer, XYZ)
            Dim framesWontMove As New SortedDictionary(Of Integer, Integer)
            etabsFramesInRevit = UpdateFramesToRevitApplication(AutodeskModel, tot, framesToMoveIds, frameDisplacements,
                                                                framesToReplaceIds, frameIds, etabsFloorsInRevit)
            If GetFormCancelled() Then Exit Sub
            MoveRevitFrames(AutodeskModel, framesToMoveIds, frameDisplacements, New List(Of ElementId), framesWontMove)
            For Each frameId As Integer In framesWontMove.Keys
                AddWarning("", frameId, "Location of structural member not updated")
            Next frameId

            '*  Loads. New load cases are added at once, so that the loads can be set to them.
            '*************************************************************************
            etabsLoadCasesInRevit = UpdateLoadCasesToRevitApplication(AutodeskModel, tot, True)
            If GetFormCancelled() Then Exit Sub
            AddNewLoadCases(AutodeskModel, noRow, etabsLoadCasesInRevit)
            etabsPointLoadsInRevit = UpdatePointLoadsToRevitApplication(AutodeskModel, tot, pointLoadIds)
            If GetFormCancelled() Then Exit Sub
            etabsLineLoadsInRevit = UpdateLineLoadsToRevitApplication(AutodeskModel, tot, lineLoadIds)
            If GetFormCancelled() Then Exit Sub
            etabsAreaLoadsInRevit = UpdateAreaLoadsToRevitApplication(AutodeskModel, tot, areaLoadsToReplace, areaLoadIds)
            If GetFormCancelled() Then Exit Sub
            etabsLoadCombosInRevit = UpdateLoadCombosToRevitApplication(AutodeskModel, tot, True)
            If GetFormCancelled() Then Exit Sub

            '*  Delete what was erased in the analysis model or is to be replaced
            '*************************************************************************
            frameIds.AddRange(framesToReplaceIds.Values)
            wallIds.AddRange(wallsToReplaceIds.Values)
            floorIds.AddRange(floorsToReplaceIds.Values)
            openingIds.AddRange(openingsToReplaceIds.Values)
            areaLoadIds.AddRange(areaLoadsToReplace.Values)
            DeleteRevitElements("Structural Members", frameIds)
            DeleteRevitElements("Walls", wallIds)
            DeleteRevitElements("Floors", floorIds)
            DeleteRevitElements("Openings", openingIds)
            DeleteRevitElements("Point Loads", pointLoadIds)
            DeleteRevitElements("Line Loads", lineLoadIds)
            DeleteRevitElements("Area Loads", areaLoadIds)

            '*  Add what has no Revit element yet, when geometry is imported. Files before version
            '*  5 mark the pieces of a meshed member only by the shared Revit id, so the meshed
            '*  routines add those; in later files they are not in the update sets, and AddNewLines,
            '*  AddNewFloors and AddNewWalls add them.
            '*************************************************************************
            If ImportGeometry Then
                NextActivityRow(currentListIndex)
                AddNewLines(AutodeskModel, currentListIndex, etabsFramesInRevit, framesToReplaceIds)
                If GetFormCancelled() Then Exit Sub
                If EXRFileVersionNumber < 5 Then
                    totalNewMembers = 0
                    NextActivityRow(currentListIndex)
                    AddNewColumnsForETABSMeshedColumns(AutodeskModel, currentListIndex, totalNewMembers)
                    totalNewMembers = 0
                    NextActivityRow(currentListIndex)
                    AddNewBeamsBracesForETABSMeshedBeamsBraces(AutodeskModel, currentListIndex, totalNewMembers)
                End If
                If GetFormCancelled() Then Exit Sub

                NextActivityRow(currentListIndex)
                AddNewFloors(AutodeskModel, currentListIndex, etabsFloorsInRevit, floorsToReplaceIds, totalNewMembers)
                If EXRFileVersionNumber < 5 Then
                    totalNewMembers = 0
                    NextActivityRow(currentListIndex)
                    AddNewFloorsForETABSMeshedFloors(AutodeskModel, currentListIndex, totalNewMembers)
                End If
                NextActivityRow(currentListIndex)
                AddNewFloorOpenings(AutodeskModel, currentListIndex, etabsFloorsInRevit, etabsFloorOpeningsInRevit, openingsToReplaceIds)
                If GetFormCancelled() Then Exit Sub

                NextActivityRow(currentListIndex)
                AddNewWalls(AutodeskModel, currentListIndex, etabsWallsInRevit, wallsToReplaceIds, totalNewMembers)
                If EXRFileVersionNumber < 5 Then
                    totalNewMembers = 0
                    NextActivityRow(currentListIndex)
                    AddNewWallsForETABSMeshedWalls(AutodeskModel, currentListIndex, totalNewMembers)
                End If
                NextActivityRow(currentListIndex)
                AddNewWallOpenings(AutodeskModel, currentListIndex, etabsWallsInRevit, etabsWallOpeningsInRevit)
                If GetFormCancelled() Then Exit Sub

                NextActivityRow(currentListIndex)
                AddNewPointLoads(AutodeskModel, currentListIndex, etabsPointLoadsInRevit)
                NextActivityRow(currentListIndex)
                AddNewLineLoads(AutodeskModel, currentListIndex, etabsLineLoadsInRevit)
                NextActivityRow(currentListIndex)
                AddNewAreaLoads(AutodeskModel, currentListIndex, etabsAreaLoadsInRevit, areaLoadsToReplace)
            End If

            NextActivityRow(currentListIndex)
            AddNewLoadCombos(AutodeskModel, currentListIndex, etabsLoadCombosInRevit)
            If GetFormCancelled() Then Exit Sub

            NextActivityRow(currentListIndex)
            sForm.lstActivity.Items(currentListIndex) = "Done...Press 'OK' to continue."
            sForm.lstActivity.Refresh()

        Catch ex As Exception
            ' Shown has no handler of its own, so a failure is logged here and OK still ends the
            ' command.
            AddWarning(ex.Message, 0, "update Revit Structure project")
        End Try

    End Sub

    ''' <summary>
    ''' Each AddNew routine writes its "Added" row at currentListIndex, so that row must exist. A
    ''' row a routine has written without moving on is kept by moving past it; an empty row is
    ''' reused.
    ''' </summary>
    Private Sub NextActivityRow(ByRef currentListIndex As Integer)
        If currentListIndex < sForm.lstActivity.Items.Count AndAlso CStr(sForm.lstActivity.Items(currentListIndex)) <> "" Then
            currentListIndex += 1
        End If
        If currentListIndex >= sForm.lstActivity.Items.Count Then sForm.lstActivity.Items.Add("")
    End Sub

    ''' <summary>
    ''' Deletes the elements still in the document (unpinned first) and logs them. Hosted elements
    ''' go with their host, so ids already gone are skipped.
    ''' </summary>
    Private Sub DeleteRevitElements(ByVal nature As String, ByVal ids As List(Of ElementId))
        Dim idList As List(Of ElementId) = MakeListOfElementIds(ids)
        If idList.Count = 0 Then Exit Sub
        Try
            pApplication.ActiveUIDocument.Document.Delete(idList)
            LogDeletedElements(nature, idList)
        Catch ex As Exception
            AddWarning(ex.Message, 0, "delete " & nature)
        End Try
    End Sub

End Module
