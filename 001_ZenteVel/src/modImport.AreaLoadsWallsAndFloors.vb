' Brings levels, walls, wall openings, floors and area loads from the imported S_AutoDeskModel
' into the active Revit document, either by updating existing elements or by creating new ones.
' UpdateOneRevitAreaLoad matches a Revit area load to model entries and decides whether to erase
' it, replace it, or change its load case and force vectors in place. It compares outlines as
' point sets through SameAreaLoadLocation and rvtAreaCharacteristicDBXYZs. The wall and floor
' updaters choose a type by section name: they reuse a type cached in AvailableWallTypes or
' AvailableFloorTypes, or duplicate the current type and cache the copy. The AddNew routines first
' count candidates so the activity list can show progress against a fixed total, then create
' elements, log each one and record the new ids in the caller's dictionaries.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit
Imports REx.Framework
Imports ZenteVel.modGlobal
Imports ZenleLixXRevitGeom
Imports RevitDBUtils
Imports ZenteVel.modVer3
Imports Autodesk.Revit.UI.Selection

Partial Module modImport
    ''' <summary>
    ''' Returns the indices of the model area-load entries matched to anAreaLoad, or Nothing when
    ''' the load is to be left alone or erased; eraseIt and replaceIt are outputs for the caller.
    ''' The checks run in order and the first that decides returns early: no match, all force
    ''' directions erased, a changed outline (replaceIt is set and the indices come back for a
    ''' rebuild), an erased entry for file versions 3 and 4, and only then in-place edits of load
    ''' case and magnitude. replaceIt is written only when ImportGeometry is set, and eraseIt keeps
    ''' its passed value when no step assigns it.
    ''' </summary>
    Private Function UpdateOneRevitAreaLoad(ByVal AutodeskModel As S_AutoDeskModel, ByRef anAreaLoad As AreaLoad,
                                            ByRef replaceIt As Boolean, ByRef eraseIt As Boolean, ByVal logIt As Boolean) As List(Of Integer)
        Dim iloop As Integer
        Dim needToMoveAreaLoadPoints As Boolean
        Dim oldForceVectorX As Boolean
        Dim oldForceVectorY As Boolean
        Dim oldForceVectorZ As Boolean
        Dim oldForceVectorXerased As Boolean
        Dim oldForceVectorYerased As Boolean
        Dim oldForceVectorZerased As Boolean
        Dim newCurveCount As Integer
        Dim newForceVector As XYZ
        Dim forceVectorTol As Double
        Dim areaLoadLoadCaseId As ElementId
        Dim areaLoadLoadCase As Element
        Dim areaLoadLoadCaseElement As LoadCase
        Dim zenlelixAreaLoadsIndices As List(Of Integer)
        Dim etabsGuid As String
        Dim commentsParameter As Parameter
        Dim loadCaseIsCorrect As Boolean
        Dim loadDistributionChanged As Boolean
        Dim littleLoadX As Double
        Dim littleLoadY As Double
        Dim littleLoadZ As Double

        etabsGuid = ""
        ' The string in this parameter is the third key for the lookup below; it stays empty when
        ' the element has no such parameter.
        commentsParameter = anAreaLoad.Parameter(CType(-1015083, BuiltInParameter))
        If commentsParameter IsNot Nothing Then etabsGuid = commentsParameter.AsString

        ' Matching uses the element id, the UniqueId and that string together, and Nothing means
        ' no model entry refers to this load. Several indices can come back, and their loads are
        ' summed further down.
        zenlelixAreaLoadsIndices = AutodeskModel.GetRevitAreaLoadIndices(anAreaLoad.Id.IntegerValue,
                                                                    anAreaLoad.UniqueId, etabsGuid)

        'If the relevant revit area load was not found in the ZenleLix Loads list
        If zenlelixAreaLoadsIndices Is Nothing Then
            ' With geometry import on, a Revit load that the model no longer contains is flagged
            ' for deletion; otherwise it is returned from untouched.
            If ImportGeometry Then eraseIt = True
            Return Nothing 'don't consider this data for import
        End If

        If ImportDesigns Then
            ' Components at or below this magnitude are treated as zero.
            forceVectorTol = 6.852177964766101E-07
            ' A direction counts as present if any of the three force vectors has a component
            ' beyond the tolerance on that axis.
            oldForceVectorX = (Math.Abs(anAreaLoad.ForceVector1.X) > forceVectorTol) Or
                                 (Math.Abs(anAreaLoad.ForceVector2.X) > forceVectorTol) Or
                                 (Math.Abs(anAreaLoad.ForceVector3.X) > forceVectorTol)
            oldForceVectorY = (Math.Abs(anAreaLoad.ForceVector1.Y) > forceVectorTol) Or
                                 (Math.Abs(anAreaLoad.ForceVector2.Y) > forceVectorTol) Or
                                 (Math.Abs(anAreaLoad.ForceVector3.Y) > forceVectorTol)
            oldForceVectorZ = (Math.Abs(anAreaLoad.ForceVector1.Z) > forceVectorTol) Or
                                 (Math.Abs(anAreaLoad.ForceVector2.Z) > forceVectorTol) Or
                                 (Math.Abs(anAreaLoad.ForceVector3.Z) > forceVectorTol)

            ' A direction that is absent counts as already erased without asking the model, so
            ' only directions the Revit load actually carries need a record of erasure. For
            ' example, a load with only Z values is erased only if wasAreaLoadZErased returns
            ' True.
            oldForceVectorXerased = Not oldForceVectorX OrElse AutodeskModel.wasAreaLoadXErased(anAreaLoad.UniqueId, etabsGuid)
            oldForceVectorYerased = Not oldForceVectorY OrElse AutodeskModel.wasAreaLoadYErased(anAreaLoad.UniqueId, etabsGuid)
            oldForceVectorZerased = Not oldForceVectorZ OrElse AutodeskModel.wasAreaLoadZErased(anAreaLoad.UniqueId, etabsGuid)

            eraseIt = oldForceVectorXerased AndAlso oldForceVectorYerased AndAlso oldForceVectorZerased
            If eraseIt Then Return Nothing
        End If

        If ImportGeometry Then

            'is point 1 at correct coordinates?
            needToMoveAreaLoadPoints = Not SameAreaLoadLocation(AutodeskModel.RevitAreaLoads(zenlelixAreaLoadsIndices.First()), anAreaLoad, AutodeskModel.RevitArcs)

            ' Only the outline of the first matched entry is compared. If it differs, the load is
            ' replaced rather than edited, so the load case and magnitude steps below are skipped.
            replaceIt = needToMoveAreaLoadPoints
            If replaceIt Then Return zenlelixAreaLoadsIndices
        End If


        If EXRFileVersionNumber = 3 Or EXRFileVersionNumber = 4 Then
            ' For file versions 3 and 4, the erase record is looked up by the first model index
            ' instead of by UniqueId, and it applies only when geometry is imported.
            eraseIt = ImportGeometry AndAlso AutodeskModel.wasetabs9AreaLoadErased(zenlelixAreaLoadsIndices.First())
            If eraseIt Then Return Nothing
        End If

        If ImportDesigns Then
            areaLoadLoadCaseId = ElementId.InvalidElementId

            littleLoadX = 0
            littleLoadY = 0
            littleLoadZ = 0
            ' The load case comes from the first entry whose name resolves to a Revit load case;
            ' later names are ignored once one is found. Loads are summed over all entries, so two
            ' entries with LoadZ of -2 and -3 give a Z of -5.
            For Each iloop In zenlelixAreaLoadsIndices
                With AutodeskModel.RevitAreaLoads(iloop)
                    If (areaLoadLoadCaseId = ElementId.InvalidElementId) Then
                        areaLoadLoadCaseId = FindLoadCaseIdFromName(.LoadCaseName)
                    End If
                    littleLoadX += .LoadX
                    littleLoadY += .LoadY
                    littleLoadZ += .LoadZ
                End With
            Next

            ' When no name resolves, the element keeps its current load case.
            If areaLoadLoadCaseId <> ElementId.InvalidElementId Then
                'check if load case is the same
                loadCaseIsCorrect = (anAreaLoad.LoadCaseId = areaLoadLoadCaseId)

                'change the load case if necessary
                If Not (loadCaseIsCorrect) Then
                    anAreaLoad.LoadCaseId = areaLoadLoadCaseId

                    'report the change
                    areaLoadLoadCase = pApplication.ActiveUIDocument.Document.GetElement(areaLoadLoadCaseId)
                    ' The log entry is written only if the id resolves to a LoadCase, so the load
                    ' case can change without a log line.
                    areaLoadLoadCaseElement = TryCast(areaLoadLoadCase, LoadCase)
                    If areaLoadLoadCaseElement IsNot Nothing Then LogChange("Changed Area Load load case", anAreaLoad.Id, "to " & areaLoadLoadCaseElement.Name)
                End If

            End If

            ' The integer parameter is forced to 0 on every design update, before the force
            ' vectors are compared.
            Call SetIntegerParameter(anAreaLoad, CType(-1015001, BuiltInParameter), 0, loadDistributionChanged)

            newForceVector = New XYZ(littleLoadX, littleLoadY, littleLoadZ)
            ' NumRefPoints decides how many of the three force vectors are in use; only those are
            ' compared and written.
            newCurveCount = anAreaLoad.NumRefPoints
            ' The comparison uses IsAlmostEqualTo with 0.01 and stops at the first vector that
            ' differs. Any difference rewrites every used vector with the same summed value, so a
            ' load with unequal vectors becomes uniform.
            needToMoveAreaLoadPoints = Not newForceVector.IsAlmostEqualTo(anAreaLoad.ForceVector1, 0.01)
            If ((newCurveCount >= 2) And Not (needToMoveAreaLoadPoints)) Then needToMoveAreaLoadPoints = Not newForceVector.IsAlmostEqualTo(anAreaLoad.ForceVector2, 0.01)
            If ((newCurveCount >= 3) And Not (needToMoveAreaLoadPoints)) Then needToMoveAreaLoadPoints = Not newForceVector.IsAlmostEqualTo(anAreaLoad.ForceVector3, 0.01)

            If needToMoveAreaLoadPoints Then
                anAreaLoad.ForceVector1 = newForceVector
                If newCurveCount >= 2 Then anAreaLoad.ForceVector2 = newForceVector
                If newCurveCount >= 3 Then anAreaLoad.ForceVector3 = newForceVector
                LogChange("Changed Area Load load magnitude", anAreaLoad.Id, "")
            End If

        End If

        Return zenlelixAreaLoadsIndices
    End Function
    ''' <summary>
    ''' Compares outlines as sets of characteristic points rather than as ordered curves, so a loop
    ''' that starts at another vertex or runs the other way still matches. Both sets are ordered and
    ''' deduplicated by a DBXYZCompare built with 0.01. The result is True only when the two sets
    ''' hold the same points.
    ''' </summary>
    Private Function SameAreaLoadLocation(ByVal CISLoad As rvtAreaLoads, ByVal areaLoad As AreaLoad, ByVal zenlelixArcs() As rvtArcs) As Boolean
        Dim etabsCharacteristicPoints As SortedSet(Of XYZ)
        Dim areaCharacteristicPoints As SortedSet(Of XYZ)
        Dim aCurveLoop As CurveLoop
        Dim anArc As Arc
        Dim ZENLELIX_Area As rvtPlaneArea
        Dim outerLoops As IList(Of CurveLoop)
        Dim indexOfLoop As Integer
        Dim thisCurve As Curve

        ' numPnts is 0 and the coordinate arrays are Nothing, so the points come only from the
        ' plane area; a plane area with no points gives an empty set, which no loop with curves
        ' can equal.
        ZENLELIX_Area = GetAreaLoadPlaneArea(CISLoad)

        'get the points that characterize the loaded areaload
        etabsCharacteristicPoints = rvtAreaCharacteristicDBXYZs(0, ZENLELIX_Area, Nothing, Nothing, Nothing, zenlelixArcs)

        areaCharacteristicPoints = New SortedSet(Of XYZ)(New DBXYZCompare(0.01))

        'get curveloop
        outerLoops = areaLoad.GetLoops()
        'get index of outermost one
        indexOfLoop = modExport.IndexOfLargestAreaLoadLoop(outerLoops)
        ' Only the loop chosen by IndexOfLargestAreaLoadLoop is compared; any other loops of the
        ' load take no part.
        aCurveLoop = outerLoops(indexOfLoop)

        ' Each curve adds both of its end points, and each arc also adds its centre, which mirrors
        ' what the model side adds per segment. An end point shared by neighbouring curves is
        ' stored once in the set.
        For currentCurveLoopIndex As Integer = 0 To aCurveLoop.Count() - 1
            thisCurve = aCurveLoop.ElementAtOrDefault(currentCurveLoopIndex)
            areaCharacteristicPoints.Add(thisCurve.GetEndPoint(0))
            areaCharacteristicPoints.Add(thisCurve.GetEndPoint(1))
            If (TypeOf thisCurve Is Arc) Then
                anArc = TryCast(thisCurve, Arc)
                areaCharacteristicPoints.Add(anArc.Center)
            End If
        Next

        'compare the two charactersitic points sets
        Return (areaCharacteristicPoints.SetEquals(etabsCharacteristicPoints))

    End Function
    ''' <summary>
    ''' Builds the point set used by SameAreaLoadLocation. When area.NumberPoints is above zero, it
    ''' walks the 1-based point arrays of the area and adds the end of each segment, so every vertex
    ''' arrives as the end of the segment before it. Otherwise it reads numPnts points from x, y and
    ''' z in the same way.
    ''' </summary>
    Private Function rvtAreaCharacteristicDBXYZs(ByVal numPnts As Integer, ByVal area As rvtPlaneArea, ByVal x() As Double,
                               ByVal y() As Double, ByVal z() As Double, ByVal zenlelixArcs() As rvtArcs) As SortedSet(Of XYZ)
        Dim revitEndPoint As XYZ
        Dim thisZenlelixArc As rvtArcs
        Dim indexCurve As Integer
        Dim indexPoint As Integer
        Dim endPoint As Integer
        Dim pntCharacteristic As XYZ
        Dim pntReturn As SortedSet(Of XYZ)

        pntReturn = New SortedSet(Of XYZ)(New DBXYZCompare(0.01))

        With area
            If .NumberPoints > 0 Then
                For indexCurve = 1 To .NumberPoints
                    ' A nonzero arcNo is an index into zenlelixArcs. For an arc segment, the arc's
                    ' end point and centre are added instead of point i+1.
                    If .arcNo(indexCurve) > 0 Then
                        ' Arc numbers index zenlelixArcs directly, so they must be within its
                        ' bounds.
                        thisZenlelixArc = zenlelixArcs(.arcNo(indexCurve))  'some other point on the ZENLELIX arc
                        revitEndPoint = thisZenlelixArc.EndPoint
                        pntReturn.Add(revitEndPoint)
                        pntReturn.Add(thisZenlelixArc.CenterPoint)
                    Else
                        ' Wraps around to close the outline. With 4 points, segment 1 ends at
                        ' point 2 and segment 4 ends at (4 Mod 4) + 1 = 1.
                        endPoint = (indexCurve Mod .NumberPoints) + 1 'this handles the last point
                        revitEndPoint = New XYZ(.Ptx(endPoint), .Pty(endPoint), .Ptz(endPoint))
                        pntReturn.Add(revitEndPoint)
                    End If
                Next
            Else
                ' x, y and z are read from index 1 to numPnts, so each needs at least numPnts + 1
                ' elements; with numPnts 0 the loop does nothing.
                For indexPoint = 1 To numPnts
                    endPoint = (indexPoint Mod numPnts) + 1 'this handles the last point
                    pntCharacteristic = New XYZ(x(endPoint), y(endPoint), z(endPoint))
                    pntReturn.Add(pntCharacteristic)
                Next
            End If
        End With

        Return pntReturn
    End Function

    ''' <summary>
    ''' Gives revitwall the wall type named after its model section. The name is first mapped
    ''' through ZENLELIXWallSectionXRefrence. The wall is left alone if its type already has that
    ''' name (ignoring case) and an identical construction. Otherwise a type cached in
    ''' AvailableWallTypes is assigned, or the current type is duplicated under the wanted name, its
    ''' layers are set from the model thickness and material, and the copy is cached. Any exception
    ''' becomes a warning on this wall.
    ''' </summary>
    Friend Sub UpdateWallThicknessAndSection(ByVal AutodeskModel As S_AutoDeskModel _
                        , ByVal revitwall As Wall _
                        , ByVal ZENLELIXWall As rvtWalls _
                        , ByVal logIt As Boolean)
        Dim wantedSectionName As String
        Dim newWallType As WallType
        Dim zenlelixMatNumber As Integer
        Dim revitMaterialName As String
        Dim revitMaterialId As ElementId

        ' Walls without a positive thickness keep their type.
        If ZENLELIXWall.Thickness <= 0 Then Exit Sub

        Try
            wantedSectionName = ZENLELIXWall.Section(True)

            'check if name is in the list of sections that can't be set as revit types
            If ZENLELIXWallSectionXRefrence.ContainsKey(wantedSectionName) Then _
                wantedSectionName = ZENLELIXWallSectionXRefrence.Item(wantedSectionName)


            'determine if the wall type already exists
            If String.Compare(wantedSectionName, revitwall.WallType.Name, True) = 0 Then

                'if the names are the same but the rest of the compound structure does not match, make copy of previous & update
                If IsIdenticalWallTypeConstruction(AutodeskModel, revitwall.WallType, ZENLELIXWall) Then Exit Sub

            End If

            'maybe a similar type was created for a previoushost
            newWallType = If(AvailableWallTypes.ContainsKey(wantedSectionName),
                             AvailableWallTypes.Item(wantedSectionName), Nothing)

            ' A cached type ends the work here even when it is already the wall's type, so later
            ' walls with the same section name reuse the first copy instead of duplicating again.
            If newWallType IsNot Nothing Then
                If newWallType.Id <> revitwall.WallType.Id Then
                    revitwall.WallType = newWallType
                    If logIt Then revitwall.WallType = newWallType
                    If logIt Then
                        LogChange("Changed Wall type", revitwall.Id, "to " & newWallType.Name)
                    End If
                End If
                Exit Sub
            End If

            ' Duplicate copies the wall's current type, so the new type starts from that compound
            ' structure before its layers are rewritten below.
            newWallType = DirectCast(revitwall.WallType.Duplicate(wantedSectionName), WallType)

            'get the materials setup correctly
            zenlelixMatNumber = Math.Max(ZENLELIXWall.MatNo, ZENLELIXWall.Section.MatNo)
            ' The larger of the wall and section material numbers wins, so wall 0 and section 3
            ' give 3. GetRevitMaterialIdFromMatNo fills revitMaterialName, and that name is what
            ' the layer update uses.
            revitMaterialName = ""
            revitMaterialId = GetRevitMaterialIdFromMatNo(AutodeskModel, zenlelixMatNumber, revitMaterialName)

            'then assign the materials to the appropriate part of the structure
            Call UpdateCompoundStructureLayers(newWallType, ZENLELIXWall.Thickness, revitMaterialName,
                                               False, Nothing, False)

            revitwall.WallType = newWallType
            If logIt Then
                LogChange("Changed Wall type", revitwall.Id, "to " & newWallType.Name)
            End If

            ' Cached under the mapped name so that later walls with this section take the cached
            ' branch above.
            AvailableWallTypes(wantedSectionName) = revitwall.WallType


        Catch ex As Exception
            ' A failure on one wall is reported with its id, and the exception goes no further
            ' than this routine.
            AddWarning(ex.Message, revitwall.Id.IntegerValue, "update wall type")
        End Try

    End Sub
    ''' <summary>
    ''' Writes ZENLELIXFloor.Length into the double parameter of the floor, with 0.001 passed as
    ''' tolerance. parameterChanged tells whether a write happened and controls the log line. The
    ''' return value of SetDoubleParameter controls the warning and is passed back to the caller.
    ''' </summary>
    Private Function UpdateFloorSpanDirection(ByRef floor As Floor,
                                              ByVal ZENLELIXFloor As rvtFloors,
                                              ByVal logIt As Boolean) As Boolean
        Dim parameterChanged As Boolean
        Dim returnVal As Boolean
        Const defaultFeetTolerance As Double = 0.001


        parameterChanged = False
        returnVal = SetDoubleParameter(floor, CType(-1001955, BuiltInParameter), ZENLELIXFloor.Length,
                                       defaultFeetTolerance, parameterChanged)

        If logIt And parameterChanged Then
            LogChange("Changed floor span direction", floor.Id, "")
        End If

        If Not returnVal Then
            AddWarning("", floor.Id.IntegerValue, "Unable to update floor span")
        End If


        Return returnVal

    End Function
    ''' <summary>
    ''' Updates the span direction first, so floors without a positive thickness still get it. It
    ''' then picks the floor type the same way as the wall routine: mapped section name,
    ''' identical-construction check, cached type, or a duplicate rebuilt by UpdateOneFloorSection
    ''' and then cached. Deck floors also get TotalThickness written to a double parameter, with
    ''' eighthInch as tolerance, but only when the type changes. Any exception becomes a warning on
    ''' this floor.
    ''' </summary>
    Friend Sub UpdateFloorDirectionThicknessAndSection(ByVal AutodeskModel As S_AutoDeskModel _
                        , ByVal revitfloor As Floor _
                        , ByVal ZENLELIXFloor As rvtFloors _
                        , ByVal logIt As Boolean)
        Dim wantedSectionName As String
        Dim prevailingEtabsVersion As Boolean
        Dim newFloorType As FloorType
        Dim zenlelixMatNumber As Integer
        Dim revitMaterialName As String
        Dim revitMaterialId As ElementId
        ' 1/96 of a foot, which is the internal length unit of Revit.
        Dim eighthInch As Double = 1 / 96
        Dim DeckThicknessIsCorrect As Boolean

        Try


            ' The return value is ignored here, because a failure already becomes a warning inside
            ' UpdateFloorSpanDirection.
            Call UpdateFloorSpanDirection(revitfloor, ZENLELIXFloor, logIt)

            If ZENLELIXFloor.Thickness <= 0 Then Exit Sub

            ' True for every file version (3 to 5), as for walls: the cross-reference is keyed by
            ' the section's first parameter when the file gives one (FillETABSSectionNameFloor).
            prevailingEtabsVersion = (EXRFileVersionNumber >= 3)

            wantedSectionName = ZENLELIXFloor.Section(prevailingEtabsVersion)

            'check if name is in the list of sections that can't be set as revit types
            If ZENLELIXFloorSectionXRefrence.ContainsKey(wantedSectionName) Then _
                wantedSectionName = ZENLELIXFloorSectionXRefrence.Item(wantedSectionName)


            'test if sections are identical => don't need to change
            If String.Compare(wantedSectionName, revitfloor.FloorType.Name, True) = 0 Then

                'if the names are the same but the rest of the compound structure does not match, make copy of previous & update
                If IsIdenticalFloorTypeConstruction(AutodeskModel, revitfloor.FloorType, ZENLELIXFloor) Then Exit Sub

            End If

            'maybe a similar type was created for a previoushost
            newFloorType = If(AvailableFloorTypes.ContainsKey(wantedSectionName),
                              AvailableFloorTypes.Item(wantedSectionName), Nothing)

            If newFloorType IsNot Nothing Then
                If newFloorType.Id <> revitfloor.FloorType.Id Then
                    revitfloor.FloorType = newFloorType
                    If logIt Then LogChange("Changed Floor type", revitfloor.Id, "to " & newFloorType.Name)
                    ' Deck thickness is written only when the type actually changes; nothing is
                    ' written when the cached type is already the type of the floor.
                    If ZENLELIXFloor.isDeck Then
                        Call SetDoubleParameter(revitfloor, CType(-1001951, BuiltInParameter), ZENLELIXFloor.TotalThickness, eighthInch, DeckThicknessIsCorrect)
                    End If
                End If
                Exit Sub
            End If

            newFloorType = DirectCast(revitfloor.FloorType.Duplicate(wantedSectionName), FloorType)

            'get the materials setup correctly
            zenlelixMatNumber = Math.Max(ZENLELIXFloor.Section.MatNo, ZENLELIXFloor.MatNo)
            ' The material numbers are given in the opposite order from the wall routine, but
            ' Math.Max makes the result the same.
            revitMaterialName = ""
            revitMaterialId = GetRevitMaterialIdFromMatNo(AutodeskModel, zenlelixMatNumber, revitMaterialName)

            'then assign the materials to the appropriate part of the structure
            Call UpdateOneFloorSection(newFloorType, ZENLELIXFloor.Section, revitMaterialName, ZENLELIXFloor.Thickness, logIt)

            revitfloor.FloorType = newFloorType
            If logIt Then LogChange("Changed Floor type", revitfloor.Id, "to " & newFloorType.Name)
            If ZENLELIXFloor.isDeck Then
                Call SetDoubleParameter(revitfloor, CType(-1001951, BuiltInParameter), ZENLELIXFloor.TotalThickness, eighthInch, DeckThicknessIsCorrect)
            End If

            ' Cached under the mapped name so that later floors with this section reuse the type.
            AvailableFloorTypes(wantedSectionName) = revitfloor.FloorType


        Catch ex As Exception
            AddWarning(ex.Message, revitfloor.Id.IntegerValue, "update floor")
        End Try

    End Sub

    ''' <summary>
    ''' Creates a Revit level for each model level whose ID is -1, names it, and records it in
    ''' levelsDictionary. Model levels are read from index 1 to NumberRevitLevels. The whole loop
    ''' sits in one Try, so an exception on one level stops all remaining levels.
    ''' </summary>
    Private Sub AddNewStories(ByVal AutoDeskModel As S_AutoDeskModel)
        Dim newLevel As Level
        Dim index1 As Integer

        modXMLWriter.XMLMainElementAdd("Add-New-Level", "12", 0, Nothing, Nothing)

        Try
            For index1 = 1 To AutoDeskModel.NumberRevitLevels
                If AutoDeskModel.RevitLevels(index1).ID = -1 Then
                    newLevel = Level.Create(pApplication.ActiveUIDocument.Document, AutoDeskModel.RevitLevels(index1).Elevation)
                    newLevel.Name = AutoDeskModel.RevitLevels(index1).Name
                    ' The key is the Elevation of the created level, so a second level at the same
                    ' elevation overwrites the first entry.
                    levelsDictionary(newLevel.Elevation) = newLevel
                End If
            Next index1
        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new levels")
        End Try

    End Sub

    ''' <summary>
    ''' Creates Revit walls for model walls not yet in the document and skips opening entries. Two
    ''' passes run over the 1-based wall list: the first only counts, so the progress line can show
    ''' added/total from the start. The second creates each wall with AddOneCSIWall, logs it, noting
    ''' the wall it replaces when wallsToReplaceIds has the index, and stores its id in
    ''' etabsWallsInRevit. totalNewMembers returns the count.
    ''' </summary>
    Private Sub AddNewWalls(ByVal AutoDeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer,
                            ByVal etabsWallsInRevit As SortedDictionary(Of Integer, ElementId),
                            ByVal wallsToReplaceIds As SortedDictionary(Of Integer, ElementId),
                            ByRef totalNewMembers As Integer)
        Dim zenlelixWallIndex As Integer
        Dim Totals As Integer
        Dim isMember As Boolean
        Dim WallCreatedId As ElementId
        Dim replacingWallMsg As String

        ' Without any available wall type nothing is created, and totalNewMembers keeps the
        ' caller's value.
        If AvailableWallTypes Is Nothing Then Exit Sub
        If AvailableWallTypes.Count = 0 Then Exit Sub


        totalNewMembers = 0

        'must count before so that listbox is set up ahead of time - listbox tightly controls # objects "Added"
        For zenlelixWallIndex = 1 To AutoDeskModel.NumberRevitWalls
            If AutoDeskModel.RevitWalls(zenlelixWallIndex).isOpeningProp Then Continue For
            ' Files before version 5 mark new walls with ID -10000. Later files count a wall as
            ' new when etabsWallsInRevit has no entry for its index. The second pass uses the same
            ' test, so the total matches.
            isMember = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitWalls(zenlelixWallIndex).ID = -10000, Not etabsWallsInRevit.ContainsKey(zenlelixWallIndex))
            If isMember Then totalNewMembers += 1
        Next

        'add planes to document, and ID for later use (will be rolled-back if cancelled here or in subsequent tasks)
        Totals = 0
        modXMLWriter.XMLMainElementAdd("Add-New-Wall", "15", 0, Nothing, Nothing)
        For zenlelixWallIndex = 1 To AutoDeskModel.NumberRevitWalls
            ' Cancelling exits at once and leaves currentListIndex unchanged, even if some walls
            ' were added.
            If GetFormCancelled() Then Exit Sub
            If AutoDeskModel.RevitWalls(zenlelixWallIndex).isOpeningProp Then Continue For
            isMember = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitWalls(zenlelixWallIndex).ID = -10000,
                                                    Not etabsWallsInRevit.ContainsKey(zenlelixWallIndex))

            If isMember Then
                Try
                    WallCreatedId = AddOneCSIWall(AutoDeskModel, AutoDeskModel.RevitWalls(zenlelixWallIndex),
                                AutoDeskModel.RevitArcs, zenlelixWallIndex)
                    replacingWallMsg = ""
                    If wallsToReplaceIds.ContainsKey(zenlelixWallIndex) Then replacingWallMsg = "to replace " & wallsToReplaceIds.Item(zenlelixWallIndex).ToString
                    ' An invalid id means AddOneCSIWall made no wall. Such a wall is neither
                    ' logged nor counted, so Totals can end below totalNewMembers.
                    If WallCreatedId <> ElementId.InvalidElementId Then
                        Call LogChange("Added Wall", WallCreatedId, replacingWallMsg)
                        etabsWallsInRevit(zenlelixWallIndex) = WallCreatedId
                        Totals += 1
                        ' The list line at currentListIndex is rewritten on each addition. Calling
                        ' DoEvents every 25 walls lets the form process pending messages, such as
                        ' a cancel click, without doing so on every wall.
                        sForm.lstActivity.Items(currentListIndex) = ("  Total Walls Added...(" & Trim(Str(Totals)) & "/" & Trim(Str(totalNewMembers)) & ")")
                        sForm.lstActivity.Refresh()
                        If (Totals Mod 25 = 0) Then System.Windows.Forms.Application.DoEvents()
                    End If
                Catch ex As Exception
                    AddWarning(ex.Message, 0, "add new walls")
                End Try
            End If
        Next zenlelixWallIndex
        ' Moves on to a fresh list line only when this step wrote one.
        If Totals > 0 Then currentListIndex += 1

    End Sub
    ''' <summary>
    ''' Creates Revit openings for model wall entries that are flagged isOpeningProp and have
    ''' exactly four points, using the same count-then-create scheme as AddNewWalls. Before creating
    ''' anything, it computes the extents of every model wall entry. It passes those extents and
    ''' etabsWallsInRevit to AddOneCSIWallOpening; etabsWallsInRevit also holds the entries that
    ''' AddNewWalls recorded if it ran first.
    ''' </summary>
    Private Sub AddNewWallOpenings(ByVal AutoDeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer,
                            ByVal etabsWallsInRevit As SortedDictionary(Of Integer, ElementId),
                            ByVal etabsWallOpeningsInRevit As SortedDictionary(Of Integer, ElementId))

        Dim Index As Integer
        Dim Totals As Integer
        Dim isMember As Boolean
        Dim AWallOpeningAdded As ElementId
        Dim xAttachProf_X_Z_Limits() As udtObjectLimit
        Dim xAttachedProfileFirstPassedIDs() As ElementId

        Dim totalWallOpeningsToAdd As Integer = 0

        'must count before so that listbox is set up ahead of time - listbox tightly controls # objects "Added"
        For Index = 1 To AutoDeskModel.NumberRevitWalls
            If Not (AutoDeskModel.RevitWalls(Index).isOpeningProp And AutoDeskModel.RevitWalls(Index).NumberPoints = 4) Then Continue For
            ' Here, files before version 5 treat any negative ID as new, unlike the -10000 marker
            ' used for walls.
            isMember = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitWalls(Index).ID < 0,
                          Not etabsWallOpeningsInRevit.ContainsKey(Index))
            If isMember Then totalWallOpeningsToAdd += 1
        Next

        ' The arrays are sized to NumberRevitWalls and used from index 1, matching the wall list.
        ReDim xAttachedProfileFirstPassedIDs(AutoDeskModel.NumberRevitWalls)
        ReDim xAttachProf_X_Z_Limits(AutoDeskModel.NumberRevitWalls)

        'add planes to document, and ID for later use (will be rolled-back if cancelled here or in subsequent tasks)
        Totals = 0
        modXMLWriter.XMLMainElementAdd("Add-New-Wall", "15", 0, Nothing, Nothing)
        For Index = 1 To AutoDeskModel.NumberRevitWalls 'find limits for use later to determine if a wall opening is attached to one of these profiles at startup
            ' Limits are filled for every wall entry, openings included, because the wall list
            ' holds both.
            xAttachProf_X_Z_Limits(Index) = FillLimit(AutoDeskModel.RevitWalls(Index).NumberPoints, AutoDeskModel.RevitWalls(Index).X,
                                                      AutoDeskModel.RevitWalls(Index).PointY, AutoDeskModel.RevitWalls(Index).PointZ)
        Next Index
        For Index = 1 To AutoDeskModel.NumberRevitWalls
            If GetFormCancelled() Then Exit Sub
            If Not (AutoDeskModel.RevitWalls(Index).isOpeningProp And AutoDeskModel.RevitWalls(Index).NumberPoints = 4) Then Continue For
            Try
                isMember = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitWalls(Index).ID < 0,
                              Not etabsWallOpeningsInRevit.ContainsKey(Index))
                If isMember Then
                    AWallOpeningAdded = AddOneCSIWallOpening(AutoDeskModel.RevitWalls(Index),
                                                             Index, AutoDeskModel.NumberRevitWalls, etabsWallsInRevit, xAttachProf_X_Z_Limits)

                    If AWallOpeningAdded <> ElementId.InvalidElementId Then
                        Totals += 1
                        Call LogChange("Added Wall Opening", AWallOpeningAdded, "")
                        sForm.lstActivity.Items(currentListIndex) = ("  Total Wall Openings Added...(" & Trim(Str(Totals)) & "/" & Trim(Str(totalWallOpeningsToAdd)) & ")")
                        sForm.lstActivity.Refresh()
                    End If
                    ' This check sits outside the success branch, so it also runs after an
                    ' addition that failed; while Totals is 0 it fires each time, since 0 Mod 25
                    ' is 0.
                    If (Totals Mod 25 = 0) Then System.Windows.Forms.Application.DoEvents()
                End If
            Catch ex As Exception
                AddWarning(ex.Message, 0, "add new wall openings")
            End Try
        Next Index
        If Totals > 0 Then currentListIndex += 1
    End Sub
    ''' <summary>
    ''' Returns the first index other than Index whose extents contain those of Index on z, x and y,
    ''' or 0 when none does. Values are rounded to 3 decimals first, and equal bounds count as
    ''' inside: an opening spanning x 2.0004 to 4 lies within a wall spanning x 2 to 10. Entries 1
    ''' to tot are searched in order, so among nested candidates the lowest index wins, not the
    ''' tightest fit.
    ''' </summary>
    Friend Function FindOpeningParentArea(ByVal Index As Integer, ByVal tot As Integer, ByVal Limits() As udtObjectLimit) As Integer
        Dim Index2 As Integer

        FindOpeningParentArea = 0
        For Index2 = 1 To tot
            If Index2 = Index Then Continue For
            If Math.Round(Limits(Index).zmin, 3) < Math.Round(Limits(Index2).zmin, 3) Then Continue For
            If Math.Round(Limits(Index).zmax, 3) > Math.Round(Limits(Index2).zmax, 3) Then Continue For
            If Math.Round(Limits(Index).xmin, 3) < Math.Round(Limits(Index2).xmin, 3) Then Continue For
            If Math.Round(Limits(Index).xmax, 3) > Math.Round(Limits(Index2).xmax, 3) Then Continue For
            If Math.Round(Limits(Index).ymin, 3) < Math.Round(Limits(Index2).ymin, 3) Then Continue For
            If Math.Round(Limits(Index).ymax, 3) > Math.Round(Limits(Index2).ymax, 3) Then Continue For
            Return Index2
        Next Index2
    End Function

    ''' <summary>
    ''' Creates Revit floors for model floors not yet in the document, using the count-then-create
    ''' scheme of AddNewWalls. Openings and entries with two points or fewer are skipped in both
    ''' passes. Sloped entries go to AddOneZENLELIXSlab and the rest to AddOneZENLELIXFloor. Each
    ''' created id is logged and stored in etabsFloorsInRevit.
    ''' </summary>
    Private Sub AddNewFloors(ByVal AutoDeskModel As S_AutoDeskModel,
                             ByRef currentListIndex As Integer,
                             ByVal etabsFloorsInRevit As SortedDictionary(Of Integer, ElementId),
                             ByVal floorsToReplaceIds As SortedDictionary(Of Integer, ElementId),
                             ByRef totalNewMembers As Integer)
        Dim Index As Integer
        Dim isMember As Boolean
        Dim replacingFloorMsg As String
        Dim totals As Integer
        Dim newSlabId As ElementId
        Dim xAttachProf_X_Z_Limits() As udtObjectLimit

        ' At least one default floor type is needed; otherwise nothing is created, and
        ' totalNewMembers keeps the caller's value.
        If (DefaultDeckFloorType Is Nothing And DefaultSlabFloorType Is Nothing) Then Return

        totalNewMembers = 0

        'must count before so that listbox is set up ahead of time - listbox tightly controls # objects "Added"
        For Index = 1 To AutoDeskModel.NumberRevitFloors
            If AutoDeskModel.RevitFloors(Index).IsOpening Or
               AutoDeskModel.RevitFloors(Index).NumberPoints <= 2 Then Continue For
            isMember = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitFloors(Index).ID < 0,
                          Not etabsFloorsInRevit.ContainsKey(Index))
            If isMember Then totalNewMembers += 1
        Next

        ' Returning here skips the XML element and leaves the list index alone when there is
        ' nothing to add.
        If totalNewMembers = 0 Then Return

        'add floors to document, and ID for later use (will be rolled-back if cancelled here or in subsequent tasks)
        modXMLWriter.XMLMainElementAdd("Add-New-Floor", "14", 0, Nothing, Nothing)
        ReDim xAttachProf_X_Z_Limits(AutoDeskModel.NumberRevitFloors)
        For Index = 1 To AutoDeskModel.NumberRevitFloors
            Try
                ' initialize runs before FillLimit, so an entry whose FillLimit throws still holds
                ' initialized limits; that failure is only a warning.
                xAttachProf_X_Z_Limits(Index).initialize()
                With AutoDeskModel.RevitFloors(Index)
                    xAttachProf_X_Z_Limits(Index) = FillLimit(.NumberPoints, .X, .PointY, .PointZ)
                End With
            Catch ex As Exception
                AddWarning(ex.Message, 0, "compute ETABS floor extents")
            End Try
        Next Index
        totals = 0
        For Index = 1 To AutoDeskModel.NumberRevitFloors
            If GetFormCancelled() Then Exit Sub
            If AutoDeskModel.RevitFloors(Index).IsOpening Or
                AutoDeskModel.RevitFloors(Index).NumberPoints <= 2 Then Continue For
            ' Files before version 5 treat a negative ID as new, as for wall openings.
            isMember = If(EXRFileVersionNumber < 5, AutoDeskModel.RevitFloors(Index).ID < 0,
                      Not etabsFloorsInRevit.ContainsKey(Index))
            If isMember Then
                newSlabId = ElementId.InvalidElementId
                If AutoDeskModel.RevitFloors(Index).IsSloped Then
                    newSlabId = AddOneZENLELIXSlab(AutoDeskModel, AutoDeskModel.RevitFloors(Index), Index, AutoDeskModel.RevitArcs)
                Else
                    newSlabId = AddOneZENLELIXFloor(AutoDeskModel, AutoDeskModel.RevitFloors(Index), Index, AutoDeskModel.RevitArcs)
                End If
                ' Only a valid id is stored, counted and logged, so a floor that failed to be
                ' created stays absent from etabsFloorsInRevit.
                If newSlabId <> ElementId.InvalidElementId Then
                    etabsFloorsInRevit(Index) = newSlabId
                    totals += 1
                    replacingFloorMsg = ""
                    If floorsToReplaceIds.ContainsKey(Index) Then replacingFloorMsg = "to replace " & floorsToReplaceIds.Item(Index).ToString
                    Call LogChange("Added Floor", newSlabId, replacingFloorMsg)
                    sForm.lstActivity.Items(currentListIndex) = ("  Total Floors Added...(" & Trim(Str(totals)) & "/" & Trim(Str(totalNewMembers)) & ")")
                    sForm.lstActivity.Refresh()

                    If (totals Mod 25 = 0) Then System.Windows.Forms.Application.DoEvents()
                End If
            End If
        Next Index
        ' Moves on to a fresh list line only when at least one floor was added.
        If totals > 0 Then currentListIndex += 1
    End Sub

End Module
