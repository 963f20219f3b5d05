' Creates Revit structural framing, walls and floors from the entries of an S_AutoDeskModel, and
' reconciles existing Revit walls and wall openings against that model. AddNewLines creates each
' frame not yet present in Revit. Four meshed-replacement routines, for columns, walls, floors and
' beams with braces, create one element per piece of each meshed group, and each is gated by its
' own module-level DeleteAndCreated flag. UpdateOneRevitWall decides for each wall whether it
' should be erased, moved or replaced and reports that through ByRef flags, and MoveRevitWalls
' takes a map of Revit wall ids to model wall indices and calls MoveRevitWall for each. The loops
' share the progress list on sForm, poll modGlobal.GetFormCancelled between items, and turn a
' failure on one item into a logged warning so the remaining items still run.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.IO
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports System.Xml

Partial Module modImport


    '2 means the XML file is version 2.2


    ''' <summary>
    ''' returns a look up table of new added elementids to ETABS frame ids
    ''' </summary>
    Private Function AddNewLines(ByVal AutodeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, etabsFramesInRevit As SortedSet(Of Integer),
                              framesToReplaceIds As SortedDictionary(Of Integer, ElementId)) As SortedDictionary(Of Integer, ElementId)

        ' Clears the column, beam and brace warning flags so that a flag raised during an earlier
        ' pass does not carry into this one.
        StructuralColumnWarning = False
        StructuralBeamWarning = False
        StructuralBraceWarning = False

        ' The returned map is keyed by model line index. A column group is stored only under the
        ' index of the line that found it, and a failed creation is stored as
        ' ElementId.InvalidElementId rather than left out.
        Dim addedFrameToId As SortedDictionary(Of Integer, ElementId), pointsToCheckAgainst As SortedDictionary(Of XYZ, SortedDictionary(Of Double, Integer))
        Dim i As Integer
        Dim numberToImport As Integer = 0 'totalnumberof frames,ones that have not been imported.
        Dim startKLoop As Integer = 1
        ' This first pass only counts the frames still to import, so the progress label can show a
        ' total; it uses the same test as the creation loop below. For files below version 5, a
        ' line with ID -1 counts as not yet in Revit; from version 5 on, a line counts when its
        ' index is absent from etabsFramesInRevit.
        For i = startKLoop To AutodeskModel.NumberRevitLines
            If If(EXRFileVersionNumber < 5, AutodeskModel.RevitLines(i).ID = -1, Not etabsFramesInRevit.Contains(i)) Then numberToImport += 1
        Next i
        addedFrameToId = New SortedDictionary(Of Integer, ElementId)
        ' With nothing to import, the empty map is returned before the XML element is added or the
        ' progress list is touched.
        If numberToImport = 0 Then
            Return addedFrameToId
        End If
        XMLMainElementAdd("Add-New-Frame", "13", 0, Nothing, Nothing)

        pointsToCheckAgainst = New SortedDictionary(Of XYZ, SortedDictionary(Of Double, Integer))(New DBXYZCompare(0.01))
        ' iCounter counts model lines handled, not Revit elements created. A column group adds its
        ' whole line count, and a beam or brace counts even when its creation failed.
        Dim iCounter As Integer = 0
        For i = 1 To AutodeskModel.NumberRevitLines

            ' Cancellation is checked before each line, and returning here still hands back the
            ' frames created so far.
            If modGlobal.GetFormCancelled() Then Return addedFrameToId

            ' Each line has its own Try, so an exception is logged as a warning and the loop goes
            ' on to the next line.
            Try
                If If(EXRFileVersionNumber < 5, AutodeskModel.RevitLines(i).ID = -1, Not etabsFramesInRevit.Contains(i)) Then
                    Select Case AutodeskModel.RevitLines(i).LineType

                        Case eFRAME.Column
                            Dim testVector As XYZ = AutodeskModel.RevitLines(i).NodePoint1

                            Dim bottomSpliceHeight As Double = 0.0
                            Dim topSpliceHeight As Double = 0.0
                            ' Several analysis lines can form one physical column.
                            ' GetPhysicalColumn returns their indices and fills the bottom and top
                            ' splice heights by reference, and one Revit column is created for the
                            ' whole group.
                            Dim physicalColumnList As List(Of Integer) = AutodeskModel.GetPhysicalColumn(i, bottomSpliceHeight, topSpliceHeight)

                            If physicalColumnList IsNot Nothing Then
                                addedFrameToId(i) = AddOneZENLELIXFrameObject(AutodeskModel, physicalColumnList, bottomSpliceHeight, topSpliceHeight)
                                iCounter = iCounter + physicalColumnList.Count
                                Dim changeInfo As String = ""
                                ' When the new frame replaces an existing Revit element, the old
                                ' ElementId goes into the change-log text.
                                If framesToReplaceIds.ContainsKey(i) Then
                                    changeInfo = "to replace " + framesToReplaceIds(i).ToString
                                End If
                                If addedFrameToId(i) <> ElementId.InvalidElementId Then LogChange("Added Column", addedFrameToId(i), changeInfo)
                            End If
                        ' Beams and braces are created one line at a time, with both splice
                        ' heights set to zero.
                        Case eFRAME.Beam, eFRAME.Brace
                            Dim tempListOneElement As List(Of Integer) = New List(Of Integer)()
                            tempListOneElement.Add(i)
                            addedFrameToId(i) = AddOneZENLELIXFrameObject(AutodeskModel, tempListOneElement, 0.0, 0.0)
                            Dim changeInfo As String = ""
                            If framesToReplaceIds.ContainsKey(i) Then
                                changeInfo = "to replace " + framesToReplaceIds(i).ToString
                            End If
                            If addedFrameToId(i) <> ElementId.InvalidElementId Then LogChange(If(AutodeskModel.RevitLines(i).LineType = eFRAME.Beam, "Added Beam", "Added Brace"), addedFrameToId(i), changeInfo)
                            iCounter = iCounter + 1
                    End Select

                    ' The label is rewritten for every pending line, including lines of other
                    ' types that add nothing, for example "  Total Frames Added...(25/120)".
                    sForm.lstActivity.Items(currentListIndex) = "  Total Frames Added...(" & Trim(Str(iCounter)) & "/" & Trim(Str(numberToImport)) & ")"
                    sForm.lstActivity.Refresh()

                    'only call it every 25 times
                    If iCounter Mod 25 = 0 Then
                        ' Pumping messages lets the form repaint during the loop. Because a column
                        ' group moves iCounter by several at once, a multiple of 25 can be
                        ' skipped, and a line that leaves iCounter on a multiple repeats the call.
                        System.Windows.Forms.Application.DoEvents()
                    End If

                End If
            Catch ex As Exception
                modLogFile.AddWarning(ex.Message, 0, "add new structural framing")
            End Try
        Next i

        Return addedFrameToId
    End Function

    ''' <summary>
    ''' Creates one Revit column per piece of each meshed column group, found with FindMeshedLines
    ''' from the line's Revit GUID. allMeshedNewObjects marks every line already covered, so each
    ''' group is handled once, from the first of its lines that the loop reaches. totalNewMembers is
    ''' ByRef and grows with each column created, so the caller's running count includes these
    ''' columns.
    ''' </summary>
    Private Sub AddNewColumnsForETABSMeshedColumns(ByVal AutodeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, ByRef totalNewMembers As Integer)

        If Not ColumnDeleteAndCreatedETABMeshedOnes Then Exit Sub

        StructuralColumnWarning = False


        Dim i As Integer
        Dim j As Integer
        ' Sized NumberRevitLines + 1 so that the 1-based line indices fit; index 0 stays unused.
        Dim allMeshedNewObjects As Boolean() = New Boolean(AutodeskModel.NumberRevitLines) {}
        XMLMainElementAdd("Add-New-Frame", "13", 0, Nothing, Nothing)


        ' iCounter starts at totalNewMembers and the two grow together, so both figures in the
        ' progress label stay equal.
        Dim iCounter As Integer = totalNewMembers
        For i = 1 To AutodeskModel.NumberRevitLines

            If modGlobal.GetFormCancelled() Then Return

            Try
                If AutodeskModel.RevitLines(i).LineType = eFRAME.Column Then
                    If Not allMeshedNewObjects(i) Then
                        ' The default one-element array has Count 1, so a line without a Revit
                        ' GUID fails the Count > 2 test and nothing is created for it.
                        Dim meshedIndices As Integer() = New Integer(0) {}
                        If Not String.IsNullOrEmpty(AutodeskModel.RevitLines(i).GUIDS.RevitGUID) Then
                            meshedIndices = FindMeshedLines(AutodeskModel, AutodeskModel.RevitLines(i).GUIDS.RevitGUID)
                        End If
                        ' The loop starts at 1, so entry 0 of the returned array is skipped, and
                        ' Count > 2 therefore means at least two pieces. For example, Count 4
                        ' creates columns for entries 1, 2 and 3.
                        If meshedIndices.Count > 2 Then

                            For j = 1 To meshedIndices.Count - 1
                                ' Each piece is marked before its column is created, so the loop
                                ' never rebuilds the group from that piece, even when creation
                                ' fails.
                                allMeshedNewObjects(meshedIndices(j)) = True
                                Dim tempListOneElement As List(Of Integer) = New List(Of Integer)
                                tempListOneElement.Add(meshedIndices(j))
                                Dim newColumn As ElementId = AddOneZENLELIXFrameObject(AutodeskModel, tempListOneElement, 0.0, 0.0)
                                If newColumn <> ElementId.InvalidElementId Then
                                    iCounter = iCounter + 1
                                    totalNewMembers = totalNewMembers + 1
                                    LogChange("Added Column", newColumn, "")
                                End If
                            Next
                        End If
                        ' The line itself is marked whether or not it belonged to a meshed group.
                        allMeshedNewObjects(i) = True

                        sForm.lstActivity.Items(currentListIndex) = "  Total Frames Added...(" & Trim(Str(iCounter)) & "/" & Trim(Str(totalNewMembers)) & ")"

                        sForm.lstActivity.Refresh()

                        'only call it every 25 times
                        If iCounter Mod 25 = 0 Then
                            System.Windows.Forms.Application.DoEvents()
                        End If

                    End If
                End If
            Catch ex As Exception
                modLogFile.AddWarning(ex.Message, 0, " add new columns to replace meshed coluns")
            End Try

        Next i

    End Sub

    ''' <summary>
    ''' Walls follow the same scheme as the meshed column pass. A model wall with an ID above zero
    ''' is looked up with FindMeshedWalls, and each piece of a group of two or more is created
    ''' through modImportNew.AddOneCSIWall, passing the piece's own index.
    ''' </summary>
    Private Sub AddNewWallsForETABSMeshedWalls(ByVal AutoDeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, ByRef totalNewMembers As Integer)

        If Not WallDeleteAndCreatedETABMeshedOnes Then Exit Sub
        Dim i As Integer
        Dim j As Integer
        Dim allMeshedNewObjects As Boolean() = New Boolean(AutoDeskModel.NumberRevitWalls) {}
        Dim iCounter As Integer = totalNewMembers
        XMLMainElementAdd("Add-New-Wall", "15", 0, Nothing, Nothing)


        For i = 1 To AutoDeskModel.NumberRevitWalls

            If modGlobal.GetFormCancelled() Then Return

            ' The Try sits inside this test, so a wall that is already marked is skipped without
            ' touching the progress label.
            If Not allMeshedNewObjects(i) Then
                Try
                    Dim meshedIndices As Integer() = New Integer(0) {}
                    ' A wall with an ID of zero or less keeps the one-element default and is never
                    ' replaced.
                    If AutoDeskModel.RevitWalls(i).ID > 0 Then
                        meshedIndices = FindMeshedWalls(AutoDeskModel, AutoDeskModel.RevitWalls(i).GUIDS.RevitGUID)
                    End If
                    If meshedIndices.Count > 2 Then
                        For j = 1 To meshedIndices.Count - 1
                            allMeshedNewObjects(meshedIndices(j)) = True
                            Dim newWall As ElementId = modImportNew.AddOneCSIWall(AutoDeskModel, AutoDeskModel.RevitWalls(meshedIndices(j)), Nothing, meshedIndices(j))
                            If newWall <> ElementId.InvalidElementId Then
                                iCounter = iCounter + 1
                                totalNewMembers = totalNewMembers + 1
                                LogChange("Added Wall", newWall, "")
                            End If
                        Next
                    End If
                    allMeshedNewObjects(i) = True
                    sForm.lstActivity.Items(currentListIndex) = "  Total Walls Added...(" & Trim(Str(iCounter)) & "/" & Trim(Str(totalNewMembers)) & ")"

                    sForm.lstActivity.Refresh()

                    'only call it every 25 times
                    If iCounter Mod 25 = 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If
                Catch ex As Exception
                    modLogFile.AddWarning(ex.Message, 0, "add new walls to replace meshed walls")

                End Try

            End If
        Next i

    End Sub

    ''' <summary>
    ''' Floors follow the same scheme. A floor with an ID above zero is grouped with
    ''' FindMeshedFloors, and each piece is created with modImportNew.AddOneZENLELIXFloor.
    ''' </summary>
    Private Sub AddNewFloorsForETABSMeshedFloors(ByVal AutodeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, ByRef totalNewMembers As Integer)

        If Not FloorDeleteAndCreatedETABMeshedOnes Then Exit Sub
        XMLMainElementAdd("Add-New-Floor", "14", 0, Nothing, Nothing)
        Dim i As Integer
        Dim j As Integer
        Dim allMeshedNewObjects As Boolean() = New Boolean(AutodeskModel.NumberRevitFloors) {}
        Dim iCounter As Integer = totalNewMembers

        For i = 1 To AutodeskModel.NumberRevitFloors

            If modGlobal.GetFormCancelled() Then Return

            If Not allMeshedNewObjects(i) Then
                Try
                    Dim meshedIndices As Integer() = New Integer(0) {}
                    If AutodeskModel.RevitFloors(i).ID > 0 Then
                        meshedIndices = FindMeshedFloors(AutodeskModel, AutodeskModel.RevitFloors(i).GUIDS.RevitGUID)
                    End If

                    ' This uses the same threshold as the other meshed passes: entry 0 is skipped,
                    ' so at least two pieces are needed.
                    If meshedIndices.Count > 2 Then
                        For j = 1 To meshedIndices.Count - 1
                            allMeshedNewObjects(meshedIndices(j)) = True
                            Dim newFloor As ElementId = modImportNew.AddOneZENLELIXFloor(AutodeskModel, AutodeskModel.RevitFloors(meshedIndices(j)), meshedIndices(j), Nothing)
                            If newFloor <> ElementId.InvalidElementId Then
                                iCounter = iCounter + 1
                                totalNewMembers = totalNewMembers + 1
                                LogChange("Added Floor", newFloor, "")
                            End If
                        Next
                    End If
                    allMeshedNewObjects(i) = True
                    sForm.lstActivity.Items(currentListIndex) = "  Total Floors Added...(" & Trim(Str(iCounter)) & "/" & Trim(Str(totalNewMembers)) & ")"

                    sForm.lstActivity.Refresh()

                    'only call it every 25 times
                    If iCounter Mod 25 = 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If
                Catch ex As Exception
                    modLogFile.AddWarning(ex.Message, 0, " add new floors to replace meshed floors")
                End Try
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Handles meshed beams and braces in one pass. i1 holds the type of the line that found the
    ''' group, and that type decides whether every piece of the group is logged as Beam or Brace.
    ''' </summary>
    Private Sub AddNewBeamsBracesForETABSMeshedBeamsBraces(ByVal AutodeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, ByRef totalNewMembers As Integer)

        If Not BeamBraceDeleteAndCreatedETABMeshedOnes Then Exit Sub

        XMLMainElementAdd("Add-New-Frame", "13", 0, Nothing, Nothing)

        StructuralColumnWarning = False


        Dim i As Integer
        Dim j As Integer
        Dim allMeshedNewObjects As Boolean() = New Boolean(AutodeskModel.NumberRevitLines) {}
        Dim i1 As Integer
        Dim iCounter As Integer = totalNewMembers

        For i = 1 To AutodeskModel.NumberRevitLines

            If modGlobal.GetFormCancelled() Then Return

            Try
                i1 = AutodeskModel.RevitLines(i).LineType

                If i1 = eFRAME.Beam Or i1 = eFRAME.Brace Then

                    If Not allMeshedNewObjects(i) Then
                        Dim meshedIndices As Integer() = New Integer(0) {}
                        If Not String.IsNullOrEmpty(AutodeskModel.RevitLines(i).GUIDS.RevitGUID) Then _
                            meshedIndices = FindMeshedLines(AutodeskModel, AutodeskModel.RevitLines(i).GUIDS.RevitGUID)
                        If meshedIndices.Count > 2 Then
                            For j = 1 To meshedIndices.Count - 1
                                allMeshedNewObjects(meshedIndices(j)) = True
                                Dim tempListOneElement As List(Of Integer) = New List(Of Integer)()
                                tempListOneElement.Add(meshedIndices(j))
                                Dim newMember As ElementId = AddOneZENLELIXFrameObject(AutodeskModel, tempListOneElement, 0.0, 0.0)
                                If newMember <> ElementId.InvalidElementId Then
                                    iCounter = iCounter + 1
                                    totalNewMembers = totalNewMembers + 1
                                    LogChange(If(i1 = eFRAME.Beam, "Added Beam", "Added Brace"), newMember, "")
                                End If
                            Next
                        End If
                        allMeshedNewObjects(i) = True
                        sForm.lstActivity.Items(currentListIndex) = "  Total Frames Added...(" & Trim(Str(iCounter)) & "/" & Trim(Str(totalNewMembers)) & ")"

                        sForm.lstActivity.Refresh()

                        'only call it every 25 times
                        If iCounter Mod 25 = 0 Then
                            System.Windows.Forms.Application.DoEvents()
                        End If

                    End If
                End If
            Catch ex As Exception
                modLogFile.AddWarning(ex.Message, 0, " add new framing to replace meshed line objects")
            End Try

        Next i

    End Sub

    ''' <summary>
    ''' returns the wall ids of a set of meshed rectangular walls
    ''' </summary>
    Private Function UpdateOneRevitWall(AutodeskModel As S_AutoDeskModel, w As Wall, ByRef moveIt As Boolean, ByRef replaceIt As Boolean,
                                        ByRef eraseIt As Boolean, ByRef displacement As XYZ) As List(Of Integer)
        ' The returned list holds model wall indices: the whole group for a meshed wall, otherwise
        ' just wallNo. eraseIt, replaceIt, moveIt and displacement tell the caller what to do with
        ' the Revit wall. Nothing is returned for an erased wall, an unmatched wall or an
        ' exception. The flags are only ever set to True here and never cleared.
        Dim returnList As List(Of Integer)
        Try
            Dim ETABSGuid As String = ""
            ' The ETABS GUID read from the wall's parameter is one of the keys GetRevitWallIndex
            ' uses, along with the element id and the UniqueId. That call also reports whether the
            ' wall is meshed.
            GetStringParameter(w, "ETABS GUID", ETABSGuid)
            Dim meshedZenleLixWall As Boolean = False
            Dim wallNo As Integer = AutodeskModel.GetRevitWallIndex(w.Id.IntegerValue, w.UniqueId, ETABSGuid, meshedZenleLixWall)

            Dim startPointOfRectangularZenleLixWall As XYZ, endPointOfRectangularZenleLixWall As XYZ
            Dim lowestArcId As Integer

            'check to see if the wall was meshed in ETABS and split in Revit.
            'if it was and we want to raplace Revit walls in ETABs with the meshed ones then extract the information
            returnList = Nothing
            If meshedZenleLixWall Then
                returnList = AutodeskModel.FindMeshedWalls(w.Id.IntegerValue, w.UniqueId, ETABSGuid)

                ' For a meshed wall that is to be replaced, the caller gets the whole group, and
                ' the move and design steps below are skipped.
                If ImportGeometry And WallDeleteAndCreatedETABMeshedOnes Then
                    replaceIt = True
                    Return returnList
                End If
            Else
                If ImportGeometry Then
                    ' The erase test runs only for non-meshed walls when geometry is imported, and
                    ' it runs before the wallNo = 0 check.
                    If AutodeskModel.wasWallErased(wallNo, w.Id.IntegerValue, w.UniqueId, ETABSGuid) Then
                        eraseIt = True
                        Return Nothing
                    End If
                End If
            End If

            ' A wall not found in the model returns Nothing, even when it is meshed and a group
            ' was found.
            If wallNo = 0 Then
                Return Nothing
            End If

            If returnList Is Nothing Then returnList = New List(Of Integer)({wallNo})

            'need to check to see if the wall moved in Revit or ETABS
            If ImportGeometry And Not meshedZenleLixWall Then
                Try
                    If AutodeskModel.RevitWalls(wallNo).isRectangularWall Then
                        startPointOfRectangularZenleLixWall = AutodeskModel.RevitWalls(wallNo).rectangularWallStartPoint
                        endPointOfRectangularZenleLixWall = AutodeskModel.RevitWalls(wallNo).rectangularWallEndPoint
                        Dim testLocation = w.Location
                        If TypeOf (testLocation) Is LocationCurve Then
                            Dim tLocation As LocationCurve = CType(testLocation, LocationCurve)
                            Dim bFlipWall As Boolean

                            ' The wall's location curve is compared with the model's start and end
                            ' points, with displacement passed along to SameCurveLocation. A
                            ' mismatch only sets moveIt; no geometry is changed here.
                            If (SameCurveLocation(AutodeskModel, tLocation.Curve, startPointOfRectangularZenleLixWall, endPointOfRectangularZenleLixWall, 0, bFlipWall, displacement)) Then

                            Else
                                moveIt = True
                            End If
                        Else
                        End If
                    ElseIf AutodeskModel.RevitWalls(wallNo).isArcWall Then

                        lowestArcId = AutodeskModel.RevitWalls(wallNo).lowestArcNo
                        Dim testLocation = w.Location
                        If TypeOf (testLocation) Is LocationCurve Then
                            Dim tLocation As LocationCurve = CType(testLocation, LocationCurve)

                            ' An arc wall whose lowestArcNo is 0 or less is never flagged as
                            ' moved.
                            If lowestArcId > 0 Then
                                If Not SameArcLocation(tLocation.Curve, AutodeskModel.RevitArcs(lowestArcId), displacement) Then
                                    moveIt = True
                                End If
                            End If
                        Else
                        End If
                    ElseIf AutodeskModel.RevitWalls(wallNo).isVerticalWall Then
                        'compare areas.
                        Try
                            Dim pAnalyticalModel As Autodesk.Revit.DB.Structure.AnalyticalModel = w.GetAnalyticalModel()
                            ' A missing analytical model only logs a warning, and wasAreaMoved is
                            ' still called with Nothing. Any exception from that call lands in the
                            ' Catch below with the same warning.
                            If pAnalyticalModel Is Nothing Then
                                AddWarning("Analytical model not available", w.Id.IntegerValue, "Update Revit Wall location")
                            End If
                            With AutodeskModel.RevitWalls(wallNo)
                                'check if we moved the wall
                                Dim wasMoved As Boolean = wasAreaMoved(pAnalyticalModel, .NumberPoints,
                                                                       Nothing,
                                                                       .X, .PointY, .PointZ, AutodeskModel.RevitArcs)
                                ' A moved vertical wall is replaced rather than moved, and
                                ' returning here skips the design update.
                                If wasMoved Then
                                    replaceIt = True
                                    Return returnList
                                End If
                            End With
                        Catch ex As Exception
                            AddWarning("Analytical model not available", w.Id.IntegerValue, "Update Revit Wall location")
                        End Try

                    Else
                        'ignore slanted walls
                        AddWarning("", w.Id.IntegerValue, "Location of slanted wall not updated")
                    End If
                Catch ex As Exception
                    ' A failed geometry comparison leaves the wall where it is, with a warning.
                    AddWarning(ex.Message, w.Id.IntegerValue, "Update Revit Wall location")
                End Try

            End If

            'get the sections from Revit and modify them
            If ImportDesigns Then
                ' A non-meshed wall takes its thickness and section from its own model entry. A
                ' meshed wall uses the entry selected in MappedWalls for its Revit id, and nothing
                ' is updated when no positive index is selected.
                If Not meshedZenleLixWall Then
                    UpdateWallThicknessAndSection(AutodeskModel, w, AutodeskModel.RevitWalls(wallNo), True)
                Else
                    If MappedWalls.ContainsKey(w.Id.IntegerValue) Then
                        Dim updatedWallId = MappedWalls(w.Id.IntegerValue).ETABSSelectedindex
                        If updatedWallId > 0 Then
                            UpdateWallThicknessAndSection(AutodeskModel, w, AutodeskModel.RevitWalls(updatedWallId), True)
                        End If
                    End If
                End If

            End If

            Return returnList
        Catch ex As Exception
            AddWarning(ex.Message, w.Id.IntegerValue, "update wall")
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Entries with a model index of 0 or less are skipped. Walls that MoveRevitWall reports as not
    ''' moved go into wallsWontMove under their Revit id. WallDisplacements only supplies the offset
    ''' for the log, defaulting to a zero vector when a wall has no entry.
    ''' </summary>
    Friend Sub MoveRevitWalls(AutodeskModel As S_AutoDeskModel, wallsToMoveIds As SortedDictionary(Of Integer, Integer),
                            WallDisplacements As SortedDictionary(Of Integer, XYZ),
                            wallsWontMove As SortedDictionary(Of Integer, Integer))

        If wallsToMoveIds Is Nothing Then Exit Sub
        If wallsToMoveIds.Count = 0 Then Exit Sub
        Dim wallId As ElementId
        Dim iMoving As Integer = 0
        For Each keyValue In wallsToMoveIds
            Dim revitWallId As Integer = keyValue.Key
            wallId = New ElementId(revitWallId)
            Dim zenlelixWallIndex As Integer = keyValue.Value
            If zenlelixWallIndex > 0 Then
                If Not modImport.MoveRevitWall(wallId, AutodeskModel.RevitWalls(zenlelixWallIndex), AutodeskModel.RevitArcs) Then
                    wallsWontMove(revitWallId) = zenlelixWallIndex
                Else
                    Dim displace As XYZ = New XYZ
                    If WallDisplacements.ContainsKey(revitWallId) Then displace = WallDisplacements(revitWallId)
                    LogMove("Wall", wallId, displace)
                    iMoving = iMoving + 1
                    If sForm IsNot Nothing Then
                        ' Progress goes to row 7 of the activity list and counts only the walls
                        ' actually moved, for example "(3/10)" when three of ten entries have
                        ' moved so far.
                        sForm.lstActivity.Items(7) = "  Total Walls Moved...(" & Trim(Str(iMoving)) & "/" & wallsToMoveIds.Count.ToString & ")"
                        sForm.lstActivity.Refresh()
                    End If

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False when the element stays pinned, is not a Wall, or throws. It returns True
    ''' otherwise, including when the wall is neither rectangular nor arc or has no location curve,
    ''' in which case nothing is changed.
    ''' </summary>
    Friend Function MoveRevitWall(elementId As ElementId, ZENLELIXWall As rvtWalls, zenlelixArcs() As rvtArcs) As Boolean
        Try
            Dim element1 As Element = pApplication.ActiveUIDocument.Document.GetElement(elementId)
            If (element1.Pinned) Then
                element1.Pinned = False
            End If
            ' The pin is checked again after the assignment, so a wall that stays pinned is
            ' reported as not moved.
            If (element1.Pinned) Then
                Return False
            End If
            Dim wall1 As Wall = TryCast(element1, Wall)
            If wall1 Is Nothing Then
                Return False
            End If

            If ZENLELIXWall.isRectangularWall Then
                'then the offsets for the startPoint and endPoint are off.
                Dim startOfZenleLixWall As XYZ = ZENLELIXWall.rectangularWallStartPoint
                Dim endOfZenleLixWall As XYZ = ZENLELIXWall.rectangularWallEndPoint
                Dim curveLocation As LocationCurve
                Dim locationElement = wall1.Location
                If TypeOf locationElement Is LocationCurve Then
                    curveLocation = DirectCast(locationElement, LocationCurve)
                    ' A rectangular wall gets a straight location line between the model's start
                    ' and end points, which replaces whatever curve it had.
                    curveLocation.Curve = Line.CreateBound(startOfZenleLixWall, endOfZenleLixWall)
                Else

                End If
            ElseIf ZENLELIXWall.isArcWall Then
                Dim lowestArcId As Integer = ZENLELIXWall.lowestArcNo
                Dim elementLocation = wall1.Location
                If TypeOf elementLocation Is LocationCurve Then
                    Dim curveLocation As LocationCurve = TryCast(elementLocation, LocationCurve)
                    ' An arc wall's location is rebuilt from the model arcs by CreateWallBaseArc.
                    curveLocation.Curve = CreateWallBaseArc(ZENLELIXWall, zenlelixArcs)
                Else

                End If
            Else
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' returns the ZenleLixX index of a wall opening, moving the opening if its location changed.
    ''' </summary>
    Private Function UpdateOneRevitWallOpening(AutodeskModel As S_AutoDeskModel, op As Opening, ByRef eraseIt As Boolean) As Integer
        ' Returns the model index for the opening, or 0 when the opening was erased, was not
        ' found, or raised an exception. eraseIt is only ever set to True.
        Dim sameLocation As Boolean

        Try
            Dim ETABSGuid As String = RetrieveOpeningETABSGuid(op)
            Dim openingNo As Integer = AutodeskModel.GetRevitWallOpeningIndex(op.Id.IntegerValue, op.UniqueId, ETABSGuid)

            ' The erase check calls wasWallErased with the opening's index and keys, and it runs
            ' before the zero-index check.
            If AutodeskModel.wasWallErased(openingNo, op.Id.IntegerValue, op.UniqueId, ETABSGuid) Then
                eraseIt = True
                Return 0
            End If

            If openingNo = 0 Then
                Return 0
            End If

            'need to check to see if the Opening moved in Revit or ETABS
            Dim startPointOfRectangularZenleLixWall As XYZ = AutodeskModel.RevitWalls(openingNo).rectangularWallStartPoint
            Dim endPointOfRectangularZenleLixWall As XYZ = AutodeskModel.RevitWalls(openingNo).rectangularWallEndPoint
            ' The opening's location is compared with the start and end points stored in
            ' RevitWalls at the opening's index.
            Dim testLocation = op.Location
            If TypeOf (testLocation) Is LocationCurve Then
                Dim tLocation As LocationCurve = CType(testLocation, LocationCurve)
                Dim bFlipWall As Boolean

                ' A new zero vector is passed as the displacement argument, and nothing here reads
                ' it afterwards.
                If (SameCurveLocation(AutodeskModel, tLocation.Curve, startPointOfRectangularZenleLixWall, endPointOfRectangularZenleLixWall, 0, bFlipWall, New XYZ(0, 0, 0))) Then

                Else
                    ' An opening at a different location is unpinned and given a straight line
                    ' between the model points. If it stays pinned, a warning is logged and the
                    ' opening keeps its place, but its index is still returned.
                    If op.Pinned Then
                        op.Pinned = False
                    End If

                    If Not op.Pinned Then
                        Dim newLine As Line = Line.CreateBound(startPointOfRectangularZenleLixWall, endPointOfRectangularZenleLixWall)
                        tLocation.Curve = newLine
                    Else
                        AddWarning("its being pinned", op.Id.IntegerValue, "move wall opening")
                    End If
                End If
            Else

            End If
            Return openingNo
        Catch ex As Exception
            AddWarning(ex.Message, op.Id.IntegerValue, " move wall opening")
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' returns the ETABS guid stored on the opening, or an empty string
    ''' </summary>
    Friend Function RetrieveOpeningETABSGuid(op As Opening) As String
        ' Any exception, including one from GetEntity or from reading the field, yields an empty
        ' string.
        Dim ETABSGuid As String = ""
        Try
            ' False is passed to GetZenleLixXRevit2013GuidSchema; when it returns Nothing, the
            ' opening yields an empty string.
            Dim zenleLixXRevit2013GuidSchema As Schema = GetZenleLixXRevit2013GuidSchema(False)
            Dim zenleLixXRevit2013GuidEntity As Entity = If(zenleLixXRevit2013GuidSchema Is Nothing, Nothing, op.GetEntity(zenleLixXRevit2013GuidSchema))
            ' An opening without an entity for the schema keeps the empty string.
            If Not zenleLixXRevit2013GuidEntity Is Nothing Then
                ETABSGuid = zenleLixXRevit2013GuidEntity.Get(Of String)(zenleLixXRevit2013GuidSchema.GetField("ETABSGuid"))
            End If
            Return ETABSGuid
        Catch
            Return ""
        End Try
    End Function


End Module
