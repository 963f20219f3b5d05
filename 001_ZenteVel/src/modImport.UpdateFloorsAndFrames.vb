' Compares existing Revit floors, floor openings and structural framing against entries of an
' imported S_AutoDeskModel. Through ByRef flags it decides whether each element should be moved,
' replaced or erased, and otherwise pushes design data such as sections, materials, releases and
' offsets onto it. Each per-element function looks the element up by id, unique id and the "ETABS
' GUID" parameter, then returns the list of model indices it maps to so the caller can act on the
' flags. Location checks turn both sides into point sets built with a 0.01 tolerance comparer, or
' into curves, and MoveRevitFrames later applies the collected moves one frame at a time while
' updating the progress list on sForm. Behaviour throughout is gated by the shared ImportGeometry
' and ImportDesigns switches and the Mapped dictionaries.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Partial Module modImport

    ''' <summary>
    ''' Returns the model floor indices matched to floor f, or Nothing when there is no match or an
    ''' error occurs. replaceIt and eraseIt are only ever set to True here and are never reset, so
    ''' they keep whatever the caller passed in when no decision is made. Meshed floors are checked
    ''' before erased ones, and any replace or erase decision returns before design data is written.
    ''' </summary>
    Private Function UpdateOneRevitFloor(ByVal AutodeskModel As S_AutoDeskModel, ByVal f As Autodesk.Revit.DB.Floor,
                                            ByRef replaceIt As Boolean, ByRef eraseIt As Boolean) As List(Of Integer)

        Try
            Dim GUIDName As String = ""

            RevitDBUtils.GetStringParameter(f, "ETABS GUID", GUIDName)
            Dim wasMeshed As Boolean = False

            ' Besides the index, the lookup reports through wasMeshed whether the floor is meshed.
            ' Meshed floors take their index list from FindMeshedFloors instead of the single
            ' FloorNo.
            Dim FloorNo As Integer = AutodeskModel.GetRevitFloorIndex(f.Id.IntegerValue, f.UniqueId, GUIDName, wasMeshed)
            Dim listMeshIndices As List(Of Integer) = Nothing
            If wasMeshed Then
                listMeshIndices = AutodeskModel.FindMeshedFloors(f.Id.IntegerValue, f.UniqueId, GUIDName)
                ' With geometry import and the delete-and-recreate option, a meshed floor is
                ' always replaced and no further checks run.
                If ImportGeometry And FloorDeleteAndCreatedETABMeshedOnes Then
                    replaceIt = True
                    Return listMeshIndices
                End If

            ElseIf ImportGeometry AndAlso AutodeskModel.wasFloorErased(FloorNo, f.Id.IntegerValue, f.UniqueId, GUIDName) Then

                ' The erase check runs only for unmeshed floors under geometry import, and this
                ' path returns Nothing rather than indices.
                eraseIt = True
                Return Nothing
            End If

            ' A zero index means no model floor matched. This also ends meshed floors whose
            ' FloorNo is zero, even when mesh indices were found.
            If FloorNo = 0 Then Return Nothing
            ' Unmeshed floors map to the single index, so FloorNo 7 gives {7}.
            If listMeshIndices Is Nothing Then listMeshIndices = New List(Of Integer) From {FloorNo}

            If ImportGeometry Then

                Try
                    Dim am As AnalyticalModel = f.GetAnalyticalModel()
                    ' A missing analytical model only logs a warning. wasAreaMoved returns False
                    ' for Nothing, so the floor is then treated as unmoved rather than replaced.
                    If am Is Nothing Then
                        AddWarning("Analytical model not available", f.Id.IntegerValue, "Update Revit Floor location")
                    End If
                    With AutodeskModel.RevitFloors(FloorNo)
                        ' A changed outline replaces the floor instead of editing it, and the
                        ' function returns before any design data is applied.
                        If wasAreaMoved(am, .NumberPoints, .FirstArea, .X, .PointY, .PointZ, AutodeskModel.RevitArcs) Then
                            replaceIt = True
                            Return listMeshIndices
                        End If
                    End With

                Catch ex As Exception
                    ' Any failure while reading or comparing geometry is logged under the same
                    ' message, and processing continues with the design updates.
                    AddWarning("Analytical model not available", f.Id.IntegerValue, "Update Revit Floor location")

                End Try

            End If

            If ImportDesigns Then
                If Not wasMeshed Then
                    ' Unmeshed floors take their direction, thickness and section from their own
                    ' model entry.
                    UpdateFloorDirectionThicknessAndSection(AutodeskModel, f, AutodeskModel.RevitFloors(FloorNo), True)

                ElseIf MappedFloors.ContainsKey(f.Id.IntegerValue) Then
                    ' Meshed floors instead use the entry selected in MappedFloors for this
                    ' element. A selection of zero or less leaves the floor's design untouched.
                    Dim ticknessindex As Integer = MappedFloors(f.Id.IntegerValue).ETABSSelectedindex
                    If ticknessindex > 0 Then
                        UpdateFloorDirectionThicknessAndSection(AutodeskModel, f, AutodeskModel.RevitFloors(ticknessindex), True)
                    End If
                End If

            End If

            Return listMeshIndices

        Catch ex As Exception
            ' Errors are reported against the element and yield Nothing, which the caller cannot
            ' tell apart from an unmatched floor.
            AddWarning(ex.Message, f.Id.IntegerValue, "update floor")
            Return Nothing

        End Try

    End Function
    ''' <summary>
    ''' Reports whether the analytical outline differs from the model area's characteristic points.
    ''' Because both sides are sets, point order does not matter, but any extra or missing corner or
    ''' arc center makes them unequal. A missing analytical model or any exception counts as not
    ''' moved.
    ''' </summary>
    Private Function wasAreaMoved(am As AnalyticalModel, numPnts As Integer, area As rvtPlaneArea, x() As Double, y() As Double, z() As Double, zenlelixArcs() As rvtArcs) As Boolean
        Try
            If am Is Nothing Then Return False
            'get characteristic xyz

            Dim amCharXYZs As SortedSet(Of XYZ) = GetAnalyticalModelCharacteristicXYZs(am)

            Dim zenlelixCharXYZs As SortedSet(Of XYZ) = rvtAreaCharacteristicDBXYZs(numPnts, area, x, y, z, zenlelixArcs)

            Return Not amCharXYZs.SetEquals(zenlelixCharXYZs)

        Catch ex As Exception
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Collects the start point of each curve in the first connected loop, plus the center of each
    ''' arc. Only loop 0 is used, so inner loops are ignored, and an empty or failed connection
    ''' gives an empty set. For example, a rectangle of four lines yields four corners, while a
    ''' semicircle closed by a chord yields its two ends plus the arc center.
    ''' </summary>
    Private Function GetAnalyticalModelCharacteristicXYZs(aModel As AnalyticalModel) As SortedSet(Of XYZ)
        Dim curves As IList(Of Curve) = aModel.GetCurves(AnalyticalCurveType.ActiveCurves)
        Dim loopCurves As List(Of List(Of CurveAndStartPoint)) = ZenleLixXRevitGeom.ConnectAreaCurves(curves)
        ' The 0.01 comparer decides which points count as duplicates in this set.
        Dim Points As SortedSet(Of XYZ) = New SortedSet(Of XYZ)(New ZenleLixXRevitGeom.DBXYZCompare(0.01))
        If loopCurves Is Nothing OrElse loopCurves.Count = 0 Then
            Return Points
        End If

        Dim firstLoop As List(Of CurveAndStartPoint) = loopCurves(0)

        For Each loopCurve As CurveAndStartPoint In firstLoop
            Points.Add(loopCurve.mstartPoint)
            If TypeOf loopCurve.mCurve Is Arc Then
                Dim arc As Arc = TryCast(loopCurve.mCurve, Arc)
                Points.Add(arc.Center)
            End If

        Next
        Return Points

    End Function
    ''' <summary>
    ''' Returns the model floor-opening indices linked to op, setting replaceIt when its boundary
    ''' points differ from any of them. No match, a missing boundary or an exception gives Nothing.
    ''' eraseIt is never set here.
    ''' </summary>
    Private Function UpdateOneRevitFloorOpening(ByVal AutodeskModel As S_AutoDeskModel, ByVal op As Autodesk.Revit.DB.Opening, ByRef replaceIt As Boolean, ByRef eraseIt As Boolean) As List(Of Integer)
        Try
            Dim GUIDName As String = RetrieveOpeningETABSGuid(op)
            Dim listOpeningNdxs As List(Of Integer) = AutodeskModel.GetRevitFloorOpeningIndices(op.Id.IntegerValue, op.UniqueId, GUIDName)
            If listOpeningNdxs Is Nothing OrElse listOpeningNdxs.Count = 0 Then Return Nothing

            ' Boundary curves are preferred and the rectangle is the fallback. The opening is
            ' skipped with a warning only when both are missing.
            Dim bndryCurves As CurveArray = op.BoundaryCurves
            If (bndryCurves Is Nothing) AndAlso (op.BoundaryRect Is Nothing) Then
                AddWarning("Opening boundary curves are not available", op.Id.IntegerValue, "move floor opening")
                Return Nothing
            End If
            Dim opXYZs As SortedSet(Of XYZ)
            If (bndryCurves Is Nothing) Then
                opXYZs = GetBoundaryRectSpecificXYZs(op.BoundaryRect)
            Else
                opXYZs = GetCurvesSpecificXYZs(bndryCurves)
            End If
            ' When one opening maps to several model entries, Z is dropped on both sides so that
            ' entries at different heights are compared by plan position only.
            If (listOpeningNdxs.Count > 1) Then opXYZs = FlattenSetOfXYZs(opXYZs)

            Dim isOpeningMoved As Boolean = False
            ' Every mapped entry must match. The first mismatch sets replaceIt and returns the
            ' full index list at once.
            For Each openingNdx As Integer In listOpeningNdxs

                Dim ZenleLixOpeningXYZs As SortedSet(Of XYZ)
                With AutodeskModel.RevitFloors(openingNdx)
                    ' Nothing is passed as the area argument, so this set comes only from the
                    ' entry's point arrays and the shared arcs.
                    ZenleLixOpeningXYZs = rvtAreaCharacteristicDBXYZs(.NumberPoints, Nothing, .X, .PointY, .PointZ, AutodeskModel.RevitArcs)
                End With
                If (listOpeningNdxs.Count > 1) Then ZenleLixOpeningXYZs = FlattenSetOfXYZs(ZenleLixOpeningXYZs)
                If Not opXYZs.SetEquals(ZenleLixOpeningXYZs) Then
                    replaceIt = True
                    Return listOpeningNdxs
                End If
            Next openingNdx
            Return listOpeningNdxs
        Catch ex As Exception
            AddWarning(ex.Message, op.Id.IntegerValue, "move floor opening")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Projects each point onto Z = 0 and rebuilds the set, so points sharing X and Y merge. For
    ''' example, (1,2,3) and (1,2,7) both become (1,2,0), leaving one entry. A Nothing input returns
    ''' Nothing.
    ''' </summary>
    Private Function FlattenSetOfXYZs(points As SortedSet(Of XYZ)) As SortedSet(Of XYZ)
        If (points Is Nothing) Then Return Nothing

        Dim flatXYZs As SortedSet(Of XYZ) = New SortedSet(Of XYZ)(New ZenleLixXRevitGeom.DBXYZCompare(0.01))
        For Each pnt As XYZ In points
            flatXYZs.Add(New XYZ(pnt.X, pnt.Y, 0.0))
        Next
        Return flatXYZs
    End Function
    ''' <summary>
    ''' Copies the boundary rectangle points into a tolerance set, where points the comparer treats
    ''' as equal are kept once.
    ''' </summary>
    Private Function GetBoundaryRectSpecificXYZs(br As IList(Of XYZ)) As SortedSet(Of XYZ)
        Dim pnts As SortedSet(Of XYZ) = New SortedSet(Of XYZ)(New ZenleLixXRevitGeom.DBXYZCompare(0.01))
        For j As Integer = 0 To br.Count - 1
            pnts.Add(br(j))
        Next
        Return pnts
    End Function
    ''' <summary>
    ''' Adds both ends of every curve plus each arc center. Shared endpoints of consecutive curves
    ''' collapse, so a closed four-line rectangle makes 8 adds but holds 4 points. Unlike
    ''' GetAnalyticalModelCharacteristicXYZs, this covers every curve in the array rather than one
    ''' loop.
    ''' </summary>
    Private Function GetCurvesSpecificXYZs(curves As CurveArray) As SortedSet(Of XYZ)
        Dim pnts As SortedSet(Of XYZ) = New SortedSet(Of XYZ)(New ZenleLixXRevitGeom.DBXYZCompare(0.01))
        For Each curve As Curve In curves
            pnts.Add(curve.GetEndPoint(0))
            pnts.Add(curve.GetEndPoint(1))
            If TypeOf curve Is Arc Then
                Dim arc As Arc = TryCast(curve, Arc)
                pnts.Add(arc.Center)
            End If
        Next
        Return pnts
    End Function

    ''' <summary>
    ''' Decides for one framing instance whether to move, replace or erase it, and fills
    ''' displacement and isPrecastSlab for the caller. It then writes section, material, GUID,
    ''' camber, releases, offsets, rotation and cardinal point as the ImportDesigns and
    ''' ImportGeometry switches allow. It returns the model line indices it maps to, or Nothing on
    ''' no match, erase or error; moveIt, replaceIt and eraseIt are only ever set to True.
    ''' </summary>
    Private Function UpdateOneFrameModel(ByVal AutodeskModel As S_AutoDeskModel, ByVal anElement As FamilyInstance, ByRef moveIt As Boolean, ByRef replaceIt As Boolean, ByRef eraseIt As Boolean, ByRef displacement As XYZ, ByRef isPrecastSlab As Boolean) As List(Of Integer)

        Dim am As AnalyticalModel = Nothing
        Try
            ' An element whose analytical model cannot be read is marked for erase.
            am = anElement.GetAnalyticalModel()
        Catch ex As Exception
            eraseIt = True
            Return Nothing
        End Try
        ' When the analytical model is Nothing, execution falls through to the end of the
        ' function, which returns Nothing without setting any flag.
        If Not am Is Nothing Then

            Try


                Dim GUIDName As String = ""
                RevitDBUtils.GetStringParameter(anElement, "ETABS GUID", GUIDName)
                Dim wasMeshed As Boolean = False
                Dim isCurtainWall As Boolean = False
                ' Besides the index, the lookup reports meshing, precast slab and curtain wall
                ' status. For precast slabs the index refers to RevitFloors rather than
                ' RevitLines.
                Dim LineNo As Integer = AutodeskModel.GetRevitLineIndex(anElement.Id.IntegerValue, anElement.UniqueId, GUIDName, wasMeshed, isPrecastSlab, isCurtainWall)
                ' For precast slabs these values stay blank or zero and are filled from the floor
                ' entry further down.
                Dim sectionName As String = If(LineNo > 0 And Not isPrecastSlab, AutodeskModel.RevitLines(LineNo).Section.Name, "")
                Dim matno As Integer = If(LineNo > 0 And Not isPrecastSlab, Math.Max(AutodeskModel.RevitLines(LineNo).MatNo, AutodeskModel.RevitLines(LineNo).Section.MatNo), 0)

                Dim lineType As Integer = If(LineNo > 0 And Not isPrecastSlab, AutodeskModel.RevitLines(LineNo).LineType, 0)

                Dim listMeshIndices As List(Of Integer) = Nothing
                If wasMeshed And Not isPrecastSlab Then

                    ' Meshed members are either replaced outright under their type's
                    ' delete-and-recreate option, or redirected to the entry picked in the
                    ' matching Mapped dictionary, whose section and material then apply. A missing
                    ' or non-positive pick keeps the looked-up entry. Beams and braces share one
                    ' option flag.
                    Select Case lineType
                        Case eFRAME.Column
                            listMeshIndices = AutodeskModel.FindMeshedLines(anElement.Id.IntegerValue, anElement.UniqueId, GUIDName, lineType)
                            If ImportGeometry AndAlso ColumnDeleteAndCreatedETABMeshedOnes Then
                                replaceIt = True
                                Return listMeshIndices
                            ElseIf MappedColumns.ContainsKey(anElement.Id.IntegerValue) AndAlso MappedColumns(anElement.Id.IntegerValue).ETABSSelectedindex > 0 Then
                                LineNo = MappedColumns(anElement.Id.IntegerValue).ETABSSelectedindex
                                sectionName = AutodeskModel.RevitLines(LineNo).Section.Name
                                matno = Math.Max(AutodeskModel.RevitLines(LineNo).MatNo, AutodeskModel.RevitLines(LineNo).Section.MatNo)
                            End If

                        Case eFRAME.Beam
                            listMeshIndices = AutodeskModel.FindMeshedLines(anElement.Id.IntegerValue, anElement.UniqueId, GUIDName, lineType)
                            If ImportGeometry AndAlso BeamBraceDeleteAndCreatedETABMeshedOnes Then
                                replaceIt = True
                                Return listMeshIndices
                            ElseIf MappedBeams.ContainsKey(anElement.Id.IntegerValue) AndAlso MappedBeams(anElement.Id.IntegerValue).ETABSSelectedindex > 0 Then
                                LineNo = MappedBeams(anElement.Id.IntegerValue).ETABSSelectedindex
                                sectionName = AutodeskModel.RevitLines(LineNo).Section.Name
                                matno = Math.Max(AutodeskModel.RevitLines(LineNo).MatNo, AutodeskModel.RevitLines(LineNo).Section.MatNo)
                            End If

                        Case eFRAME.Brace
                            listMeshIndices = AutodeskModel.FindMeshedLines(anElement.Id.IntegerValue, anElement.UniqueId, GUIDName, lineType)
                            If ImportGeometry AndAlso BeamBraceDeleteAndCreatedETABMeshedOnes Then
                                replaceIt = True
                                Return listMeshIndices
                            ElseIf MappedBraces.ContainsKey(anElement.Id.IntegerValue) AndAlso
                                MappedBraces(anElement.Id.IntegerValue).ETABSSelectedindex > 0 Then
                                LineNo = MappedBraces(anElement.Id.IntegerValue).ETABSSelectedindex
                                sectionName = AutodeskModel.RevitLines(LineNo).Section.Name
                                matno = Math.Max(AutodeskModel.RevitLines(LineNo).MatNo, AutodeskModel.RevitLines(LineNo).Section.MatNo)
                            End If
                    End Select
                ElseIf isPrecastSlab Then
                    ' Precast slabs are handled as beams, reading section and material from the
                    ' RevitFloors entry at the same index.
                    lineType = eFRAME.Beam
                    sectionName = If(LineNo > 0 AndAlso lineType <> eFRAME.Column AndAlso lineType <> eFRAME.Brace, AutodeskModel.RevitFloors(LineNo).Section.Name, "")
                    matno = If(LineNo > 0 AndAlso lineType <> eFRAME.Column AndAlso lineType <> eFRAME.Brace, Math.Max(AutodeskModel.RevitFloors(LineNo).MatNo, AutodeskModel.RevitFloors(LineNo).Section.MatNo), 0)

                ElseIf ImportGeometry AndAlso AutodeskModel.wasLineErased(LineNo, anElement.Id.IntegerValue, anElement.UniqueId, GUIDName) Then
                    ' The erase check applies only to unmeshed, non-precast members under geometry
                    ' import.
                    eraseIt = True
                    Return Nothing
                End If


                ' Zero means no model line was matched or mapped, so nothing is updated.
                If LineNo = 0 Then Return Nothing

                Dim addedElementIndex As Integer = LineNo
                Dim localbottomSpliceHeight As Double = 0.0
                Dim localtopSpliceHeight As Double = 0.0

                Dim addedColumnNos As List(Of Integer) = Nothing
                ' For columns, GetPhysicalColumn gives the model lines making up one physical
                ' column, plus the splice heights. Its last index becomes addedElementIndex, the
                ' far end used for the location check, releases and level offsets.
                If lineType = eFRAME.Column Then
                    Dim bottomJoint As XYZ = AutodeskModel.RevitLines(LineNo).NodePoint1
                    addedColumnNos = AutodeskModel.GetPhysicalColumn(LineNo, localbottomSpliceHeight, localtopSpliceHeight)
                    If addedColumnNos Is Nothing Then
                        'just means that neither bottom or top of column was cut - next to a shear wall
                        eraseIt = True
                        Return Nothing

                    End If
                    addedElementIndex = addedColumnNos(addedColumnNos.Count - 1)
                End If

                Dim FramingLocationChangedFromDesignChange As Boolean = False

                ' The location check runs only for unmeshed, non-precast members under geometry
                ' import. It also sets FramingLocationChangedFromDesignChange and displacement,
                ' which the later release, offset and rotation updates reuse. A False result,
                ' including one caused by an exception inside the check, flags a move.
                If ImportGeometry AndAlso Not wasMeshed AndAlso Not isPrecastSlab AndAlso Not SameFrameModelLocation(AutodeskModel, LineNo, addedElementIndex, localbottomSpliceHeight, localtopSpliceHeight, am, FramingLocationChangedFromDesignChange, displacement) Then  'framing line

                    moveIt = True
                End If

                ' Columns report every model line of the physical column, while other members
                ' report just LineNo, for example {12}.
                If listMeshIndices Is Nothing Then
                    If lineType = eFRAME.Column Then
                        listMeshIndices = addedColumnNos
                    Else
                        listMeshIndices = New List(Of Integer) From {LineNo}
                    End If
                End If

                If ImportDesigns Then

                    If Not wasMeshed Then 'do section first bc meshing might want to  use section to assign material
                        UpdateOneFrameSection(sectionName, lineType, anElement, isPrecastSlab)
                    End If

                    Dim revitMatName As String = ""
                    ' Only material numbers from 1 to NumberRevitMaterials are applied. Zero or
                    ' out-of-range numbers leave the material as it is.
                    If matno > 0 AndAlso matno <= AutodeskModel.NumberRevitMaterials Then

                        revitMatName = AutodeskModel.RevitMaterials(matno).MaterialName
                        SetFamilyInstanceMaterial(anElement, revitMatName, True)
                    End If

                End If

                ' Precast slabs stop here, skipping the GUID, camber, release, offset, rotation
                ' and cardinal point steps that read RevitLines.
                If isPrecastSlab Then
                    Return listMeshIndices
                End If

                ' In VB a Nothing string compares equal to "", so a missing GUID is never
                ' written.
                If Not wasMeshed AndAlso AutodeskModel.RevitLines(LineNo).GUIDS.ETABSGUID <> "" Then

                    ' Only unmeshed members receive the GUID of their model line.
                    RevitDBUtils.AssignSharedParameter2(anElement, "ETABS GUID", AutodeskModel.RevitLines(LineNo).GUIDS.ETABSGUID)
                End If


                If ImportDesigns And Not wasMeshed Then
                    SetBeamCamberAndStuds(anElement, AutodeskModel.RevitLines(LineNo), True)

                End If

                ' Frames flagged for a move skip this block, so their releases and offsets are not
                ' touched here.
                If ImportGeometry And Not wasMeshed And Not moveIt Then
                    If lineType = eFRAME.Column Then
                        ' Each end checks whether its own model line runs downward (z2 below z1),
                        ' using LineNo for one end and addedElementIndex for the other. These
                        ' flags orient the release and offset updates.
                        Dim topReversed As Boolean = AutodeskModel.RevitLines(LineNo).z2 < AutodeskModel.RevitLines(LineNo).z1

                        Dim bottomReversed As Boolean = AutodeskModel.RevitLines(addedElementIndex).z2 < AutodeskModel.RevitLines(addedElementIndex).z1
                        UpdateOneColumnEndReleases(AutodeskModel.RevitLines(LineNo), AutodeskModel.RevitLines(addedElementIndex), topReversed, bottomReversed, anElement, True)
                        UpdateOneFrameEndOffsets(AutodeskModel.RevitLines(LineNo), AutodeskModel.RevitLines(addedElementIndex), topReversed, bottomReversed, anElement)

                        ' topsHgt is the lower Z of LineNo and bottomsHgt is the higher Z of
                        ' addedElementIndex. For example, z values 0 and 12 on LineNo give 0, and
                        ' 12 and 24 on addedElementIndex give 24.
                        Dim topsHgt As Double = Math.Min(AutodeskModel.RevitLines(LineNo).z1, AutodeskModel.RevitLines(LineNo).z2)
                        Dim bottomsHgt As Double = Math.Max(AutodeskModel.RevitLines(addedElementIndex).z1, AutodeskModel.RevitLines(addedElementIndex).z2)
                        UpdateColumnLevelOffsetParameters(anElement, topsHgt, bottomsHgt, localbottomSpliceHeight, localtopSpliceHeight, True)

                    Else
                        ' Non-column members pass the location-check flag as the reversal hint for
                        ' both ends.
                        UpdateOneFrameEndReleases(AutodeskModel.RevitLines(LineNo), FramingLocationChangedFromDesignChange, anElement, True)
                        UpdateOneFrameEndOffsets(AutodeskModel.RevitLines(LineNo), AutodeskModel.RevitLines(LineNo), FramingLocationChangedFromDesignChange, FramingLocationChangedFromDesignChange, anElement)

                    End If
                End If
                If ImportGeometry Then
                    ' Unlike the other geometry updates, rotation is applied to meshed members
                    ' too.
                    UpdateOneFrameRotation(AutodeskModel.RevitLines(LineNo), FramingLocationChangedFromDesignChange, anElement, True)
                End If

                ' The cardinal point is set only for unmeshed members whose line type value is
                ' greater than 1.
                If ImportGeometry And Not wasMeshed And lineType > 1 Then
                    UpdateOneFrameCardinalPoint(AutodeskModel.RevitLines(LineNo), anElement, True)
                End If


                Return listMeshIndices

            Catch ex As Exception
                ' Any failure is logged against the element and yields Nothing, while flags
                ' already set to True stay set.
                AddWarning(ex.Message, anElement.Id.IntegerValue, " update framing")
                Return Nothing
            End Try

        End If

    End Function
    ''' <summary>
    ''' Treats a model line as vertical when its end points differ by less than 0.01 in both X and
    ''' Y, whatever the Z span. So (0,0,0)-(0.005,0,10) is vertical, but (0,0,0)-(0.02,0,10) is not.
    ''' </summary>
    Friend Function isETABSVerticalColumn(ByVal csiline As rvtLines) As Boolean
        Dim LineStartPoint As XYZ = csiline.NodePoint1
        Dim LineEndPoint As XYZ = csiline.NodePoint2

        If Not (Math.Abs(LineStartPoint.X - LineEndPoint.X) < 0.01 AndAlso
                                Math.Abs(LineStartPoint.Y - LineEndPoint.Y) < 0.01) Then
            Return False


        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns True only when SLANTED_COLUMN_TYPE_PARAM reads as 1 or 2. A parameter that cannot be
    ''' read counts as not slanted.
    ''' </summary>
    Friend Function isRevitSlantedColumn(ByVal anElement As Autodesk.Revit.DB.FamilyInstance) As Boolean

        Dim StructuralType As Integer = 0
        If Not RevitDBUtils.GetIntegerParameter(anElement, BuiltInParameter.SLANTED_COLUMN_TYPE_PARAM, StructuralType) Then

            Return False
        End If

        Return StructuralType = 1 Or StructuralType = 2

    End Function
    ''' <summary>
    ''' Writes 2 to SLANTED_COLUMN_TYPE_PARAM to slant the column, or 0 to undo it. Success is then
    ''' judged by the resulting location kind: a LocationCurve after slanting, a LocationPoint after
    ''' undoing. A failed write returns False before the location is checked.
    ''' </summary>
    Friend Function MakeRevitColumnSlanted(anElement As FamilyInstance, doIt As Boolean) As Boolean
        Dim value As Integer = 0
        If doIt Then
            value = 2

        End If
        Dim parameterChanged As Boolean
        If Not RevitDBUtils.SetIntegerParameter(anElement, BuiltInParameter.SLANTED_COLUMN_TYPE_PARAM, value, parameterChanged) Then

            Return False
        End If
        If doIt Then
            Dim loc As LocationCurve = TryCast(anElement.Location, LocationCurve)
            Return Not (loc Is Nothing)
        Else
            Dim loc As LocationPoint = TryCast(anElement.Location, LocationPoint)
            Return Not (loc Is Nothing)

        End If
    End Function
    ''' <summary>
    ''' Returns whether the analytical model still lies where the model line chain says, from the
    ''' first line's start to the last line's end. reversed and displacement are passed through to
    ''' ZenleLixXRevitGeom.SameCurveLocation. Any exception or unusable curve set returns False,
    ''' which UpdateOneFrameModel treats as a move.
    ''' </summary>
    Friend Function SameFrameModelLocation(ByVal AutodeskModel As S_AutoDeskModel, ByVal firstLineNo As Integer, ByVal lastLineNo As Integer, ByVal bottomSpliceHeight As Double, ByVal topSpliceHeight As Double, aModel As AnalyticalModel, ByRef reversed As Boolean, ByRef displacement As XYZ) As Boolean

        Dim ZenlelixJoint1 As XYZ = AutodeskModel.RevitLines(firstLineNo).NodePoint1
        Dim ZenlelixJoint2 As XYZ = AutodeskModel.RevitLines(lastLineNo).NodePoint2
        ' Splice heights shift the ends vertically, so a start joint at (0,0,10) with
        ' bottomSpliceHeight 2 becomes (0,0,12).
        Dim bottomTranslated As XYZ = New XYZ(0, 0, bottomSpliceHeight)

        Dim topTranslated As XYZ = New XYZ(0, 0, topSpliceHeight)
        ZenlelixJoint1 = ZenlelixJoint1.Add(bottomTranslated)
        ZenlelixJoint2 = ZenlelixJoint2.Add(topTranslated)

        Dim bottomOffsetPoint As XYZ
        Dim topOffsetPoint As XYZ
        Dim frameType As Integer = AutodeskModel.RevitLines(firstLineNo).LineType
        ' Beams are compared against the plan offset points, and every other type against the
        ' plain offset points.
        If frameType = eFRAME.Beam Then
            bottomOffsetPoint = AutodeskModel.RevitLines(firstLineNo).PlanOffsetPoint1
            topOffsetPoint = AutodeskModel.RevitLines(lastLineNo).PlanOffsetPoint2
        Else
            bottomOffsetPoint = AutodeskModel.RevitLines(firstLineNo).OffsetPoint1
            topOffsetPoint = AutodeskModel.RevitLines(lastLineNo).OffsetPoint2


        End If

        Dim arcno As Integer = AutodeskModel.RevitLines(firstLineNo).ArcNo


        Try

            Dim analyticalCurves As Global.System.Collections.Generic.IList(Of Curve) = aModel.GetCurves(AnalyticalCurveType.ActiveCurves)

            Dim mechanicalCurves As Global.System.Collections.Generic.IList(Of Curve) = aModel.GetCurves(AnalyticalCurveType.RawCurves)
            ' numArcs is 1 only when the raw curves are exactly one Arc. In that case the raw arc
            ' is compared directly against the offset points.
            Dim numArcs As Integer = If(mechanicalCurves Is Nothing OrElse
                                    mechanicalCurves.Count <> 1 OrElse Not TypeOf mechanicalCurves(0) Is Arc, 0, 1)
            Dim arcIsFromPlanAnalyticalModel As Boolean = If(numArcs > 0, True, False)

            If analyticalCurves Is Nothing OrElse analyticalCurves.Count = 0 Then

                Return False

            End If

            ' Several active curves without that single raw arc cannot be matched to one line, so
            ' the frame counts as changed.
            If analyticalCurves.Count > 1 And Not arcIsFromPlanAnalyticalModel Then

                Return False
            End If
            Dim curve As Curve
            If arcIsFromPlanAnalyticalModel Then
                curve = mechanicalCurves(0)
                Return (ZenleLixXRevitGeom.SameCurveLocation(AutodeskModel, curve, bottomOffsetPoint, topOffsetPoint, arcno, reversed, displacement))

            Else
                Dim fromOrdinatesEndpoints As Boolean

                ' The active curve is tried first against the splice-shifted joints. If that
                ' fails, the raw curve is compared against the offset points.
                curve = analyticalCurves(0)
                fromOrdinatesEndpoints = ZenleLixXRevitGeom.SameCurveLocation(AutodeskModel, curve, ZenlelixJoint1, ZenlelixJoint2, arcno, reversed, displacement)

                If fromOrdinatesEndpoints Then Return True

                'now try the other line
                curve = mechanicalCurves(0)
                ' A throwaway vector stands in for displacement, so this second comparison cannot
                ' change the caller's value.
                Dim dummy As XYZ = New XYZ()

                Return ZenleLixXRevitGeom.SameCurveLocation(AutodeskModel, curve, bottomOffsetPoint, topOffsetPoint, arcno, reversed, dummy)
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Moves each frame listed in frameToMoveIds (element id to model line index), recording
    ''' successes in movedFrames and failures in framesWontMove. Nothing happens for a null or empty
    ''' dictionary. Entries whose index is zero or negative are skipped and recorded nowhere.
    ''' </summary>
    Friend Sub MoveRevitFrames(ByVal AutodeskModel As S_AutoDeskModel, ByVal frameToMoveIds As SortedDictionary(Of Integer, Integer), frameDisplacements As SortedDictionary(Of Integer, XYZ), ByVal movedFrames As List(Of ElementId), framesWontMove As SortedDictionary(Of Integer, Integer))
        If (frameToMoveIds IsNot Nothing) Then
            If frameToMoveIds.Count = 0 Then Return
            Dim j As Integer = 1
            Dim totalMoved As Integer = 0
            Dim totalAMC As Integer = frameToMoveIds.Count
            Dim elementIds As List(Of Integer) = New List(Of Integer)(frameToMoveIds.Keys)
            ' Keys come out of the SortedDictionary in ascending order, so reversing them
            ' processes the highest element ids first.
            elementIds.Reverse()

            For Each idVlue As Integer In elementIds

                ' j starts at 1 and is incremented before use, so the first frame sees 2. Every
                ' 25th value pumps Windows messages to keep the form responsive.
                j += 1


                If j Mod 25 = 0 Then System.Windows.Forms.Application.DoEvents()

                Dim frameId As ElementId = New ElementId(idVlue)
                Dim zenlelixElement As Integer = frameToMoveIds(idVlue)
                If (zenlelixElement > 0) Then
                    Dim forceUpdate As Boolean = False
                    ' j and totalAMC fill MoveRevitFrame's tot and n parameters, which drive its
                    ' status line.
                    If Not MoveRevitFrame(AutodeskModel, frameId, zenlelixElement, j, totalAMC) Then
                        framesWontMove(idVlue) = zenlelixElement
                    Else
                        movedFrames.Add(frameId)
                        Dim displacement As XYZ = New XYZ()
                        ' Frames without a recorded displacement are logged with a zero vector.
                        If frameDisplacements.ContainsKey(idVlue) Then displacement = frameDisplacements(idVlue)
                        LogMove("Structural Member", frameId, displacement)
                        totalMoved += 1
                        ' Item 5 of the activity list shows a running count, such as "(3/40)".
                        If totalMoved <= totalAMC Then
                            sForm.lstActivity.Items(5) = "  Total Frames Moved...(" + Trim(Str(totalMoved)) + "/" + Trim(Str(totalAMC)) + ")"
                            sForm.lstActivity.Refresh()

                        End If
                    End If




                End If


            Next idVlue

        End If

    End Sub
    ''' <summary>
    ''' Moves one framing instance to the geometry of model line lineNo and returns whether it
    ''' succeeded. Elements that are not family instances, and non-positive indices, fail at once.
    ''' </summary>
    Friend Function MoveRevitFrame(ByVal AutodeskModel As S_AutoDeskModel, ByVal elementId As ElementId, ByVal lineNo As Integer, tot As Integer, n As Integer) As Boolean


        Dim anElement As Element = pApplication.ActiveUIDocument.Document.GetElement(elementId)
        Dim familyInst As FamilyInstance = TryCast(anElement, FamilyInstance)

        If familyInst Is Nothing OrElse lineNo <= 0 Then
            Return False
        End If

        ' The status line is refreshed when tot is 1 or a multiple of 5, and it shows n.
        If tot = 1 Or tot Mod 5 = 0 Then

            sForm.lstActivity.Items(1) = "Processing " + familyInst.Name + "..." + Trim(Str(n))
            sForm.lstActivity.Refresh()

        End If

        Dim lineType As Integer = AutodeskModel.RevitLines(lineNo).LineType
        ' Columns that are not truss members are placed from both ends of their physical column
        ' together with its splice heights, and a Nothing result from GetPhysicalColumn means
        ' failure. Truss members and all other types take the frame path, which also receives the
        ' shared arcs.
        If lineType = eFRAME.Column And Not IsATrussMember(elementId) Then

            Dim bottomSpliceHeight As Double
            Dim topSpliceHeight As Double
            Dim addedColumnNos As List(Of Integer) = AutodeskModel.GetPhysicalColumn(lineNo, bottomSpliceHeight, topSpliceHeight)
            If addedColumnNos Is Nothing Then
                Return False
            End If

            Dim addedColumnNo As Integer = addedColumnNos(addedColumnNos.Count - 1)


            Return UpdateOneColumnLocation(familyInst, AutodeskModel.RevitLines(lineNo), AutodeskModel.RevitLines(addedColumnNo), bottomSpliceHeight, topSpliceHeight)


        Else
            'update frame
            Return UpdateOneFrameLocation(familyInst, AutodeskModel.RevitLines(lineNo), AutodeskModel.RevitArcs)


        End If


    End Function

End Module
