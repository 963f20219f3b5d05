' Updates the structural point loads and line loads already in the active Revit document, and
' collects area loads, using the imported model data held in an S_AutoDeskModel. Each of the three
' collection functions gets the elements of one load class, walks them with progress text and
' cancellation checks, and passes each element to a per-element updater. Elements to delete go
' into the caller's IDSet. Matched model indices go into a returned SortedSet, and Nothing is
' returned when the user cancels. The tot counter is passed by reference and keeps counting across
' passes. The per-element updaters write forces, moments and load case only when ImportDesigns is
' set, and move geometry only when ImportGeometry is set, logging every change.
Option Explicit On

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure

Partial Module modImport
#Region "Import Loads from EXR file to Revit"

    ''' <summary>
    ''' Updates every PointLoad that GetElementsOfClass returns. Erased elements go into IDSet. For
    ''' a kept element, the index from UpdateOneRevitPointLoad is added to the result, including 0
    ''' when no model entry matched and geometry is not being imported. The returned set is empty
    ''' when there were no point loads, and Nothing when the pass was cancelled.
    ''' </summary>
    Private Function UpdatePointLoadsToRevitApplication(ByVal AutodeskModel As S_AutoDeskModel, _
                                                        ByRef tot As Integer, _
                                                        ByRef IDSet As List(Of ElementId)) As SortedSet(Of Integer)
        ' The returned ids are not trusted to be point loads; the TryCast below skips any element
        ' of another type.
        Dim ids As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(PointLoad), DoRevitSelectedItemsOnly)

        Dim doc As Document = pApplication.ActiveUIDocument.Document
        ' Called once before the loop, so the entry is written even when ids is empty.
        XMLMainElementAdd("Update-Point-Load", "9", 0, Nothing, Nothing)
        'are we importing from a file in which there is no geometry, but loads have been assigned
        Dim PointLoadNotFoundInDatabase As New SortedSet(Of Integer)
        'added to closeup loop
        Dim PTLdsUpdated As Integer = 0

        For Each id As ElementId In ids
            ' Cancellation is checked before each element. Returning Nothing, rather than the
            ' partial set, lets the caller tell a cancelled pass from one that found nothing.
            If Not GetFormCancelled() Then
                Dim anElement As Element = doc.GetElement(id)
                Dim aPointLoad As PointLoad = TryCast(anElement, PointLoad)
                If aPointLoad Is Nothing Then
                    Continue For
                Else
                    Try
                        ' tot is shared with the other passes and is incremented before the
                        ' update, so an element that later throws is still counted in the progress
                        ' number.
                        tot += 1
                        ' Refreshes the status line at the first element and at every fifth one;
                        ' with tot running 1 to 10, the text changes at 1, 5 and 10.
                        If tot = 1 Or tot Mod 5 = 0 Then
                            sForm.lstActivity.Items(1) = "Processing " & anElement.Name & "..." & Trim(Str(tot))
                            sForm.lstActivity.Refresh()
                        End If
                        ' Every 25 elements the window processes pending messages, which keeps the
                        ' form painted and lets a cancel request reach GetFormCancelled.
                        If tot Mod 25 = 0 Then System.Windows.Forms.Application.DoEvents()
                        Dim eraseIt As Boolean = False
                        ' eraseIt must start False, because UpdateOneRevitPointLoad only ever sets
                        ' it to True.
                        Dim Item As Integer = UpdateOneRevitPointLoad(AutodeskModel, aPointLoad, eraseIt, True)
                        If eraseIt Then
                            'element should be erased in Revit application
                            IDSet.Add(anElement.Id)
                        Else
                            ' A SortedSet ignores duplicates, so two elements that resolve to the
                            ' same model index add it only once.
                            PointLoadNotFoundInDatabase.Add(Item)
                        End If

                        'added to close-up loop
                        PTLdsUpdated += 1
                        ' The count is shown only while it stays within the model's total. If the
                        ' document holds more point loads than NumberRevitPointLoads, the display
                        ' stops at the total rather than showing something like 12/10.
                        If PTLdsUpdated <= AutodeskModel.NumberRevitPointLoads Then
                            'mark activity
                            sForm.lstActivity.Items(11) = "  Total Point Loads Updated...(" & Trim(Str(PTLdsUpdated)) & _
                                "/" & Trim(Str(AutodeskModel.NumberRevitPointLoads)) & ")"
                            sForm.lstActivity.Refresh()
                        End If

                    Catch excp As Exception
                        ' A failure on one element becomes a warning keyed by its id, and the loop
                        ' goes on to the next element.
                        AddWarning(excp.Message, anElement.Id.IntegerValue, "update point load")
                    End Try
                End If
            Else
                Return Nothing
            End If
        Next id
        Return PointLoadNotFoundInDatabase
    End Function

    ''' <summary>
    ''' Line-load counterpart of the point-load pass. A single Revit line load can map to several
    ''' model entries, so each updater result is a list, merged with UnionWith; duplicate indices
    ''' collapse.
    ''' </summary>
    Private Function UpdateLineLoadsToRevitApplication(ByVal AutodeskModel As S_AutoDeskModel, _
                                                       ByRef tot As Integer, _
                                                       ByRef IDSet As List(Of ElementId)) As SortedSet(Of Integer)
        Dim ids As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(LineLoad), DoRevitSelectedItemsOnly)

        Dim doc As Document = pApplication.ActiveUIDocument.Document
        Dim LineLoadNotFoundInDatabase As New SortedSet(Of Integer)
        XMLMainElementAdd("Update-Line-Load", "10", 0, Nothing, Nothing)
        'added to closeup his loop
        Dim LNLdsUpdated As Integer = 0

        For Each id As ElementId In ids
            If Not GetFormCancelled() Then
                Dim anElement As Element = doc.GetElement(id)
                Dim aLineLoad As LineLoad = TryCast(anElement, LineLoad)
                If aLineLoad Is Nothing Then
                    Continue For
                Else
                    Try
                        tot += 1
                        If tot = 1 Or tot Mod 5 = 0 Then
                            sForm.lstActivity.Items(1) = "Processing " & anElement.Name & "..." & Trim(Str(tot))
                            sForm.lstActivity.Refresh()
                        End If
                        If tot Mod 25 = 0 Then System.Windows.Forms.Application.DoEvents()
                        Dim eraseIt As Boolean = False
                        Dim Item As List(Of Integer) = UpdateOneRevitLineLoad(AutodeskModel, aLineLoad, eraseIt, True)
                        If eraseIt Then
                            'element should be erased in Revit application
                            IDSet.Add(anElement.Id)
                        Else
                            ' UpdateOneRevitLineLoad returns Nothing both on erasure and when no
                            ' entry matched without geometry import; in those cases nothing is
                            ' added.
                            If Item IsNot Nothing Then
                                LineLoadNotFoundInDatabase.UnionWith(Item)
                            End If
                        End If
                        'added to close-up loop
                        LNLdsUpdated += 1
                        ' Same capped progress display as for point loads, using status slot 12.
                        If LNLdsUpdated <= AutodeskModel.NumberRevitLineLoads Then
                            'mark activity
                            sForm.lstActivity.Items(12) = "  Total Line Loads Updated...(" & Trim(Str(LNLdsUpdated)) & _
                                "/" & Trim(Str(AutodeskModel.NumberRevitLineLoads)) & ")"
                            sForm.lstActivity.Refresh()
                        End If

                    Catch excp As Exception
                        AddWarning(excp.Message, anElement.Id.IntegerValue, "update line load")
                    End Try
                End If
            Else
                ' As in the point-load pass, cancelling mid-way returns Nothing and drops the
                ' indices gathered so far.
                Return Nothing
            End If
        Next id

        Return LineLoadNotFoundInDatabase

    End Function

    ''' <summary>
    ''' Area-load pass. Two result paths exist here: the returned set, and the caller-owned
    ''' areaLoadsToReplace map from model index to element id.
    ''' </summary>
    Private Function UpdateAreaLoadsToRevitApplication(ByVal AutodeskModel As S_AutoDeskModel, _
                                                       ByRef tot As Integer, _
                                                       ByVal areaLoadsToReplace As SortedDictionary(Of Integer, ElementId), _
                                                       ByRef IDSet As List(Of ElementId)) As SortedSet(Of Integer)
        Dim ids As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(AreaLoad), DoRevitSelectedItemsOnly)

        Dim doc As Document = pApplication.ActiveUIDocument.Document
        Dim AreaLoadNotFoundInDatabase As New SortedSet(Of Integer)
        XMLMainElementAdd("Update-Area-Load", "11", 0, Nothing, Nothing)
        'added to closeup his loop
        Dim NALdsUpdated As Integer = 0

        For Each id As ElementId In ids
            If Not GetFormCancelled() Then
                Dim anElement As Element = doc.GetElement(id)
                Dim aAreaLoad As AreaLoad = TryCast(anElement, AreaLoad)
                If aAreaLoad Is Nothing Then
                    Continue For
                Else
                    Try
                        tot += 1
                        If tot = 1 Or tot Mod 5 = 0 Then
                            sForm.lstActivity.Items(1) = "Processing " & anElement.Name & "..." & Trim(Str(tot))
                            sForm.lstActivity.Refresh()
                        End If
                        If tot Mod 25 = 0 Then System.Windows.Forms.Application.DoEvents()
                        Dim eraseIt As Boolean = False
                        Dim isFound As Boolean = False
                        'issue with the JST_ElementID only available in EXR files of larger than version 2.0
                        Dim Item As List(Of Integer) = UpdateOneRevitAreaLoad(AutodeskModel, aAreaLoad, eraseIt, isFound, True)
                        ' For area loads, isFound and not eraseIt is the flag that sends the
                        ' element to IDSet for deletion.
                        If isFound Then
                            'element should be erased in Revit application
                            IDSet.Add(anElement.Id)
                        Else
                            If Item IsNot Nothing Then
                                ' When eraseIt is set on an element that is being kept, its
                                ' indices are routed to areaLoadsToReplace instead of the returned
                                ' set.
                                If eraseIt Then
                                    'area load is related to a shell so any united with another shell will
                                    'be moved to list of area loads to replace
                                    For Each item1 As Integer In Item
                                        ' The indexer assigns rather than Adds, so an index
                                        ' already in the map is overwritten by the later element
                                        ' instead of throwing.
                                        areaLoadsToReplace(item1) = anElement.Id
                                    Next item1
                                Else
                                    AreaLoadNotFoundInDatabase.UnionWith(Item)
                                End If

                            End If
                        End If
                        'added to close-up loop
                        NALdsUpdated += 1
                        If NALdsUpdated <= AutodeskModel.NumberRevitAreaLoads Then
                            'mark activity
                            sForm.lstActivity.Items(13) = "  Total Area Loads Updated...(" & Trim(Str(NALdsUpdated)) & _
                                "/" & Trim(Str(AutodeskModel.NumberRevitAreaLoads)) & ")"
                            sForm.lstActivity.Refresh()
                        End If

                    Catch excp As Exception
                        AddWarning(excp.Message, anElement.Id.IntegerValue, "update area load")
                    End Try
                End If
            Else
                Return Nothing
            End If
        Next id

        Return AreaLoadNotFoundInDatabase

    End Function

    ''' <summary>
    ''' Finds the model entry for one point load, then updates its forces, moments, load case and
    ''' position. The element's id, UniqueId and comments text are all passed to the lookup. It
    ''' returns 0 whenever the element is flagged for erasure or has no match, and returns the index
    ''' otherwise, even if an update step throws.
    ''' </summary>
    Private Function UpdateOneRevitPointLoad(ByVal AutodeskModel As S_AutoDeskModel, _
                                             ByVal aPointLoad As PointLoad, _
                                              ByRef eraseIt As Boolean, _
                                              ByVal logIt As Boolean) As Integer
        Dim txtTst As String = ""
        ' The comments parameter may be missing; txtTst then stays an empty string and is still
        ' passed as a lookup key.
        Dim ParameterComment As Parameter = aPointLoad.Parameter(BuiltInParameter.RBS_COMMENTS_PARAM)
        If ParameterComment IsNot Nothing Then
            txtTst = ParameterComment.AsString
        End If
        ' The checks below treat an index of 0 as no matching model entry.
        Dim Item As Integer = AutodeskModel.GetRevitPointLoadIndex(aPointLoad.Id.IntegerValue, aPointLoad.UniqueId, txtTst)

        If ImportGeometry Then
            ' The erased check comes before the not-found check, so a load the model marks as
            ' erased is flagged for deletion even when it still has an index.
            If AutodeskModel.wasPointLoadErased(Item, aPointLoad.UniqueId, txtTst) Then
                eraseIt = True
                Return 0
            End If
        End If

        ' Without ImportGeometry an unmatched load is left untouched. The caller still adds the
        ' returned 0 to its set.
        If Item = 0 Then
            If ImportGeometry Then
                eraseIt = True
            End If
            Return 0
        End If

        With AutodeskModel.RevitPointLoads(Item)
            Try
                If ImportDesigns Then

                    ' An InvalidElementId result is handled below by leaving the element's current
                    ' load case in place.
                    Dim loadCaseElementId As ElementId = FindLoadCaseIdFromName(.LoadCaseName)

                    Dim ChangedFx As Boolean
                    ' Each call takes a 0.01 tolerance and reports through its last argument
                    ' whether it wrote a value. The six flags are later combined into one
                    ' magnitude log entry.
                    RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameter.FAMILY_POINT_FORCE_1_PARAM, .Fx, 0.01, ChangedFx)
                    Dim ChangedFy As Boolean
                    RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameter.FAMILY_POINT_FORCE_2_PARAM, .Fy, 0.01, ChangedFy)
                    Dim ChangedFz As Boolean
                    RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameter.FAMILY_POINT_FORCE_3_PARAM, .Fz, 0.01, ChangedFz)

                    Dim ChangedMx As Boolean
                    RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameter.FAMILY_POINT_MOMENT_1_PARAM, .mx, 0.01, ChangedMx)
                    Dim ChangedMy As Boolean
                    RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameter.FAMILY_POINT_MOMENT_2_PARAM, .my, 0.01, ChangedMy)
                    Dim ChangedMz As Boolean
                    RevitDBUtils.SetDoubleParameter(aPointLoad, BuiltInParameter.FAMILY_POINT_MOMENT_3_PARAM, .mz, 0.01, ChangedMz)

                    If loadCaseElementId = ElementId.InvalidElementId Then

                    Else
                        Dim PL_LCID As ElementId = aPointLoad.LoadCaseId
                        ' Comparing ids first means an unchanged load case is neither rewritten
                        ' nor logged.
                        Dim ChangedPL_LCID As Boolean = (PL_LCID <> loadCaseElementId)
                        If ChangedPL_LCID Then
                            aPointLoad.LoadCaseId = loadCaseElementId
                            'log the changes
                            Dim PLLoadElement As Element = pApplication.ActiveUIDocument.Document.GetElement(loadCaseElementId)
                            Dim PLLoadCase As LoadCase = TryCast(PLLoadElement, LoadCase)

                            ' The change is logged only when the id resolves to a LoadCase
                            ' element.
                            If PLLoadCase IsNot Nothing Then
                                LogChange("Changed Point Load load case", aPointLoad.Id, "to " & PLLoadCase.Name)
                            End If
                        End If
                    End If

                    If (ChangedFx Or ChangedFy Or ChangedFz Or ChangedMx Or _
                        ChangedMy Or ChangedMz) Then
                        LogChange("Changed Point Load magnitude", aPointLoad.Id, "")
                    End If
                    'end force update
                End If
                ' Point loads are only moved for EXR file version 5 or later. With older files,
                ' positions are left as they are even when ImportGeometry is set.
                If ImportGeometry Then
                    'update point
                    Dim newPoint As New XYZ(.X, .PointY, .PointZ)
                    Dim oldPoint As XYZ = aPointLoad.Point
                    If EXRFileVersionNumber >= 5 Then
                        ' Points within 0.01 of each other count as the same, so there is no move
                        ' and no log.
                        If ZenleLixXRevitGeom.SameDBXYZs(oldPoint, newPoint, 0.01) Then
                        Else
                            ' A pinned load is unpinned so it can move, and it is not pinned again
                            ' afterwards. The check below reads Pinned back and warns if the unpin
                            ' did not take effect.
                            If aPointLoad.Pinned Then
                                aPointLoad.Pinned = False
                            End If
                            If Not aPointLoad.Pinned Then
                                ' Location.Move is relative, so the offset is the difference of
                                ' the two points. For example, old (0,0,0) and new (1,2,0) give a
                                ' move of (1,2,0).
                                Dim translation As New XYZ(newPoint.X - oldPoint.X, newPoint.Y - oldPoint.Y, newPoint.Z - oldPoint.Z)
                                Dim loc As Location = aPointLoad.Location

                                loc.Move(translation)
                                LogMove("Point Load", aPointLoad.Id, newPoint - oldPoint)
                            Else
                                AddWarning("its being pinned", aPointLoad.Id.IntegerValue, "move point load")
                            End If
                        End If
                    End If
                End If
            Catch excp As Exception
                ' Errors are reported as warnings. Item is still returned, so the caller records
                ' the index.
                AddWarning(excp.Message, aPointLoad.Id.IntegerValue, "update point load")
            End Try
        End With
        Return Item
    End Function

    ''' <summary>
    ''' Updates one line load. With ImportDesigns it first decides whether every force and moment
    ''' component is absent or erased, and if so flags the load for deletion. Otherwise it looks up
    ''' the matching model entries, adds their end values together, moves the line if geometry
    ''' differs, and writes the end vectors. The ends are swapped when the stored curve runs the
    ''' other way.
    ''' </summary>
    Private Function UpdateOneRevitLineLoad(ByVal AutodeskModel As S_AutoDeskModel, _
                                            ByRef aLineLoad As LineLoad, _
                                            ByRef eraseIt As Boolean, _
                                            ByVal logIt As Boolean) As List(Of Integer)
        Dim txtTst As String = ""
        Dim ParameterComment As Parameter = aLineLoad.Parameter(BuiltInParameter.RBS_COMMENTS_PARAM)
        If ParameterComment IsNot Nothing Then
            txtTst = ParameterComment.AsString
        End If

        'does defined load pattern exist in Revit, if not then return Nothing
        Dim ElementundefinedForceX As Boolean = False
        Dim ElementundefinedForceY As Boolean = False
        Dim ElementundefinedForceZ As Boolean = False

        If ImportDesigns Then
            'line load is in same plane?
            Dim onePlane As Boolean = False
            ' Threshold used both to decide whether a component is nonzero and whether the two end
            ' values are equal.
            Dim forceVectorTol As Double = 0.0000006852177964766101
            'does line segment have a force(separate for X, Y and Z forces)
            Dim Force1X As Boolean = (Math.Abs(aLineLoad.ForceVector1.X) > forceVectorTol) Or (Math.Abs(aLineLoad.ForceVector2.X) > forceVectorTol)
            Dim Force1Y As Boolean = (Math.Abs(aLineLoad.ForceVector1.Y) > forceVectorTol) Or (Math.Abs(aLineLoad.ForceVector2.Y) > forceVectorTol)
            Dim Force1Z As Boolean = (Math.Abs(aLineLoad.ForceVector1.Z) > forceVectorTol) Or (Math.Abs(aLineLoad.ForceVector2.Z) > forceVectorTol)

            'are the forces at the beginning and end of line the same for X, Y and Z
            Dim Force1XEQUAL2X As Boolean = (Math.Abs(aLineLoad.ForceVector1.X - aLineLoad.ForceVector2.X) < forceVectorTol)
            Dim Force1YEQUAL2Y As Boolean = (Math.Abs(aLineLoad.ForceVector1.Y - aLineLoad.ForceVector2.Y) < forceVectorTol)
            Dim Force1ZEQUAL2Z As Boolean = (Math.Abs(aLineLoad.ForceVector1.Z - aLineLoad.ForceVector2.Z) < forceVectorTol)
            'does line segment have a moment(separate for Mx, My and Mz moments)
            Dim Mom1X As Boolean = (Math.Abs(aLineLoad.MomentVector1.X) > forceVectorTol) Or (Math.Abs(aLineLoad.MomentVector2.X) > forceVectorTol)
            Dim Mom1Y As Boolean = (Math.Abs(aLineLoad.MomentVector1.Y) > forceVectorTol) Or (Math.Abs(aLineLoad.MomentVector2.Y) > forceVectorTol)
            Dim Mom1Z As Boolean = (Math.Abs(aLineLoad.MomentVector1.Z) > forceVectorTol) Or (Math.Abs(aLineLoad.MomentVector2.Z) > forceVectorTol)
            'are the moments at the beginning and end of line the same for X, Y and Z
            Dim Mom1XEQUAl2X As Boolean = (Math.Abs(aLineLoad.MomentVector1.X - aLineLoad.MomentVector2.X) < forceVectorTol)
            Dim Mom1YEQUAL2Y As Boolean = (Math.Abs(aLineLoad.MomentVector1.Y - aLineLoad.MomentVector2.Y) < forceVectorTol)
            Dim Mom1ZEQUAL2Z As Boolean = (Math.Abs(aLineLoad.MomentVector1.Z - aLineLoad.MomentVector2.Z) < forceVectorTol)

            'if no load on line is not in plane, includes linear, quadratic, and cubic.

            onePlane = (Force1XEQUAL2X And Force1YEQUAL2Y And Force1ZEQUAL2Z _
                                        And Mom1XEQUAl2X And Mom1YEQUAL2Y And Mom1ZEQUAL2Z)

            ' A component is undefined when it is zero at both ends or the model reports it
            ' erased. The erased check runs in both cases, because Or does not short-circuit.
            ElementundefinedForceX = Not Force1X Or AutodeskModel.wasLineLoadXErased(aLineLoad.UniqueId, txtTst)
            ElementundefinedForceY = Not Force1Y Or AutodeskModel.wasLineLoadYErased(aLineLoad.UniqueId, txtTst)
            ElementundefinedForceZ = Not Force1Z Or AutodeskModel.wasLineLoadZErased(aLineLoad.UniqueId, txtTst)

            Dim ElementundefinedMomentX As Boolean = Not Mom1X Or AutodeskModel.wasLineLoadMXErased(aLineLoad.UniqueId, txtTst)
            Dim ElementundefinedMomentY As Boolean = Not Mom1Y Or AutodeskModel.wasLineLoadMYErased(aLineLoad.UniqueId, txtTst)
            Dim ElementundefinedMomentZ As Boolean = Not Mom1Z Or AutodeskModel.wasLineLoadMZErased(aLineLoad.UniqueId, txtTst)

            ' Deletion needs all six components undefined. For example, a load carrying only Fz
            ' whose Z part the model reports erased becomes fully undefined and returns Nothing
            ' before the index lookup.
            eraseIt = (ElementundefinedForceX And ElementundefinedForceY And ElementundefinedForceZ And ElementundefinedMomentX _
                And ElementundefinedMomentY And ElementundefinedMomentZ)

            If eraseIt Then
                Return Nothing
            End If

        End If

        ' A Nothing result means no model entry matched this element.
        Dim LLoadIndex As List(Of Integer) = AutodeskModel.GetRevitLineLoadIndices(aLineLoad.Id.IntegerValue, _
                                                                                   aLineLoad.UniqueId, txtTst)

        If LLoadIndex Is Nothing Then
            If ImportGeometry Then
                eraseIt = True
            End If
            Return Nothing
        End If
        ' For version 3 and 4 files, only the first matched index is checked for erasure, and only
        ' when ImportGeometry is set.
        If EXRFileVersionNumber = 3 Or EXRFileVersionNumber = 4 Then
            'Does Revit line Load have representation in ZenleLix RDS model
            eraseIt = ImportGeometry And AutodeskModel.wasEtabs9LineLoadErased(LLoadIndex.First)
            If eraseIt Then
                Return Nothing
            End If
        End If

        Dim Fxi As Double = 0
        Dim Fxj As Double = 0
        Dim Fyi As Double = 0
        Dim Fyj As Double = 0
        Dim Fzi As Double = 0
        Dim Fzj As Double = 0
        Dim Mxi As Double = 0
        Dim Mxj As Double = 0
        Dim Myi As Double = 0
        Dim Myj As Double = 0
        Dim Mzi As Double = 0
        Dim Mzj As Double = 0
        ' The load case comes from the first entry whose name resolves to a valid id; later
        ' entries cannot change it.
        Dim loadCaseElementId As ElementId = ElementId.InvalidElementId
        Dim startP As New XYZ
        Dim endP As New XYZ
        ' Forces and moments are summed over all matched entries; for instance, Fzi values of -2
        ' and -3 give Fzi = -5. The endpoints, however, take the last entry's coordinates.
        For Each ik As Integer In LLoadIndex
            With AutodeskModel.RevitLineLoads(ik)
                If loadCaseElementId = ElementId.InvalidElementId Then
                    loadCaseElementId = FindLoadCaseIdFromName(.LoadCaseName)
                End If
                Fxi += .Fxi
                Fxj += .Fxj
                Fyi += .Fyi
                Fyj += .Fyj
                Fzi += .Fzi
                Fzj += .Fzj
                Mxi += .Mxi
                Mxj += .Mxj
                Myi += .Myi
                Myj += .Myj
                Mzi += .Mzi
                Mzj += .Mzj
                startP = New XYZ(.xi, .yi, .zi)
                endP = New XYZ(.xj, .yj, .zj)
            End With
        Next ik
        Try

            'update line location
            Dim lineLocation As Location = aLineLoad.Location
            Dim flipped As Boolean = False
            ' Only a curve-based location is compared and replaced; any other location type leaves
            ' the geometry alone.
            If ImportGeometry And TypeOf (lineLocation) Is LocationCurve Then
                Dim ShiftLine As New XYZ(0.0, 0.0, 0.0)
                Dim lineloc As LocationCurve = TryCast(lineLocation, LocationCurve)

                Dim newCurve As Curve = lineloc.Curve
                ' The tolerance passed is 0. The call returns through its ByRef arguments whether
                ' the stored curve runs opposite to startP→endP and the shift to log.
                If ZenleLixXRevitGeom.SameCurveLocation(AutodeskModel, newCurve, startP, endP, 0, flipped, ShiftLine) Then
                Else
                    If aLineLoad.Pinned Then
                        aLineLoad.Pinned = False
                    End If
                    If Not aLineLoad.Pinned Then
                        ' Line.CreateBound throws for points closer than Revit's short-curve
                        ' tolerance. The Catch below then reports it, and the design updates in
                        ' this same Try are skipped.
                        newCurve = Line.CreateBound(startP, endP)
                        lineloc.Curve = newCurve
                        LogMove("Line Load", aLineLoad.Id, ShiftLine)
                    Else
                        AddWarning("its being pinned", aLineLoad.Id.IntegerValue, "move line load")
                    End If
                End If

            End If

            'we are dealing with line load, one revit element may correspond to more than one ETABs 9 element
            If ImportDesigns Then
                ' When flipped, the i and j values are swapped so each value stays at its physical
                ' end. With Fzi = -2, Fzj = -4 and flipped, ForceVector1.Z becomes -4.
                Dim newForce1 As New XYZ(If(flipped, Fxj, Fxi), If(flipped, Fyj, Fyi), If(flipped, Fzj, Fzi))
                ' Each vector is written only when it differs beyond Revit's default
                ' IsAlmostEqualTo tolerance, so unchanged loads produce no log entry.
                Dim updateForce1 As Boolean = Not newForce1.IsAlmostEqualTo(aLineLoad.ForceVector1)

                Dim newMoment1 As New XYZ(If(flipped, Mxj, Mxi), If(flipped, Myj, Myi), If(flipped, Mzj, Mzi))
                Dim updateMoment1 As Boolean = Not newMoment1.IsAlmostEqualTo(aLineLoad.MomentVector1)

                Dim newForce2 As New XYZ(If(flipped, Fxi, Fxj), If(flipped, Fyi, Fyj), If(flipped, Fzi, Fzj))
                Dim updateForce2 As Boolean = Not newForce2.IsAlmostEqualTo(aLineLoad.ForceVector2)

                Dim newMoment2 As New XYZ(If(flipped, Mxi, Mxj), If(flipped, Myi, Myj), If(flipped, Mzi, Mzj))
                Dim updateMoment2 As Boolean = Not newMoment2.IsAlmostEqualTo(aLineLoad.MomentVector2)

                If updateForce1 Then aLineLoad.ForceVector1 = newForce1
                If updateMoment1 Then aLineLoad.MomentVector1 = newMoment1
                If updateForce2 Then aLineLoad.ForceVector2 = newForce2
                If updateMoment2 Then aLineLoad.MomentVector2 = newMoment2
                If (updateForce1 Or updateMoment1 Or updateForce2 Or updateMoment2) Then
                    LogChange("Changed Line Load  Magnitude", aLineLoad.Id, "")
                End If
                ' As for point loads, an unresolved load case name leaves the element's current
                ' case unchanged.
                If loadCaseElementId = ElementId.InvalidElementId Then

                Else
                    Dim LL_LCID As ElementId = aLineLoad.LoadCaseId
                    Dim ChangedLL_LCID As Boolean = (LL_LCID <> loadCaseElementId)
                    If ChangedLL_LCID Then
                        aLineLoad.LoadCaseId = loadCaseElementId
                        'log the changes
                        Dim LLLoadElement As Element = pApplication.ActiveUIDocument.Document.GetElement(loadCaseElementId)
                        Dim LLLoadCase As LoadCase = TryCast(LLLoadElement, LoadCase)

                        If LLLoadCase IsNot Nothing Then
                            LogChange("Changed Line Load load case", aLineLoad.Id, "to " & LLLoadCase.Name)
                        End If
                    End If
                End If
            End If

        Catch excp As Exception
            AddWarning(excp.Message, aLineLoad.Id.IntegerValue, "update line load")
        End Try
        ' The index list is returned even after a caught exception, so the caller still merges
        ' these indices.
        Return LLoadIndex
    End Function

#End Region

End Module
