' Builds Revit floors and sloped slabs from imported area records, then cuts the opening areas
' into the floors already created. ImportAddZENLELIXFloor must run first. It sends each
' non-opening area to AddOneZENLELIXSlab or AddOneZENLELIXFloor and returns the new element ids
' keyed by 1-based area index. ImportAddZENLELIXFloorOpenings takes that dictionary and uses it to
' find each opening's host floor. Both builders share CreateRevitFloorCurveArray, which flattens a
' point list or a point/arc boundary to its lowest z and picks the loop direction. Errors on one
' element go to AddWarning and the loops go on, updating StatusForm as progress.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI

Partial Module modImportNew

    ' ====================================================================================================================================
    '   Floors
    ' ====================================================================================================================================
#Region "Methods: Floors"

    ''' <summary>
    ''' Adds the imported floors that are not openings and returns their element ids by floor index.
    ''' </summary>
    Friend Function ImportAddZENLELIXFloor(AutodeskModel As S_AutoDeskModel, _
                                      NumberRevitFloors As Integer, ZENLELIXFloors() As rvtFloors, zenlelixArcs() As rvtArcs) As SortedDictionary(Of Integer, ElementId)

        ' Check predefined floor types; each floor checks again for the one it needs
        If DefaultSlabFloorType Is Nothing AndAlso DefaultDeckFloorType Is Nothing Then Return Nothing

        ' count is the total of non-opening areas, used only as the progress denominator; areas
        ' skipped for having too few points are still included in it.
        Dim i As Integer, count As Integer, addedCount As Integer
        Dim j As Integer
        Dim ID As ElementId
        count = 0
        ' Area arrays are 1-based here and throughout the module, so index 0 is never read.
        For i = 1 To NumberRevitFloors
            If Not ZENLELIXFloors(i).IsOpening Then count += 1
        Next i
        ' The result is Nothing only when both default floor types are missing. Otherwise it is a
        ' dictionary, possibly empty, keyed by the 1-based area index.
        ImportAddZENLELIXFloor = New SortedDictionary(Of Integer, ElementId)
        XMLMainElementAdd("Add-New-Floor", "8", 0, Nothing, Nothing)
        addedCount = 0
        For j = 1 To NumberRevitFloors
            Try
                ' Openings are left for ImportAddZENLELIXFloorOpenings, and an outline of two or
                ' fewer points cannot enclose a floor.
                If (ZENLELIXFloors(j).IsOpening) Or (ZENLELIXFloors(j).NumberPoints <= 2) Then Continue For
                ID = ElementId.InvalidElementId
                addedCount += 1
                StatusForm.lbl.Text = "Adding Floor...(" & Trim(Str(addedCount)) & "/" & Trim(Str(count)) & ")"
                StatusForm.Refresh()
                ' Sloped areas go through NewSlab with a slope arrow; flat ones go through
                ' NewFloor.
                If ZENLELIXFloors(j).IsSloped Then
                    ID = AddOneZENLELIXSlab(AutodeskModel, ZENLELIXFloors(j), j, zenlelixArcs)
                Else
                    ID = AddOneZENLELIXFloor(AutodeskModel, ZENLELIXFloors(j), j, zenlelixArcs)
                End If
                ' Only valid ids are stored, so a missing key marks an area that failed. The
                ' opening pass then skips any opening whose parent area has no key.
                If ID <> ElementId.InvalidElementId Then
                    ImportAddZENLELIXFloor.Item(j) = ID
                End If
            Catch ex As Exception
                ' A failure on one area is recorded and the loop continues with the next area,
                ' keeping the ids already collected.
                AddWarning(ex.Message, 0, "add new floor")
            End Try
        Next j
    End Function

    ''' <summary>
    ''' Creates one sloped floor: a counterclockwise boundary at the lowest z, a level picked from
    ''' that z, and a slope arrow from CreateRevitFloorSlope. It then writes the computed slope and
    ''' the identifying shared parameters, returning InvalidElementId on any failure.
    ''' </summary>
    Friend Function AddOneZENLELIXSlab(AutodeskModel As S_AutoDeskModel, ZENLELIXFloor As rvtFloors, i As Integer, zenlelixArcs() As rvtArcs) As ElementId
        Try
            Dim FloorSymbol As FloorType, aLevel As Level
            ' A section with exactly 6 parameters takes the deck type, any other takes the slab
            ' type. If that particular type is missing, the area is skipped even when the other
            ' default type exists.
            FloorSymbol = If(ZENLELIXFloor.Section.NumberParameters = 6, DefaultDeckFloorType, DefaultSlabFloorType)
            If FloorSymbol Is Nothing Then Return ElementId.InvalidElementId
            If ZENLELIXFloor.NumberPoints < 3 Then Return ElementId.InvalidElementId

            ' alwaysCounterClockwise is passed as forceCcw, so the boundary is always emitted
            ' counterclockwise; the ccw output is not used on this path.
            Dim alwaysCounterClockwise As Boolean = True, minz As Double, FloorCurveArray As CurveArray, ccw As Boolean = False
            FloorCurveArray = CreateRevitFloorCurveArray(ZENLELIXFloor.NumberPoints, ZENLELIXFloor.FirstArea, ZENLELIXFloor.X, ZENLELIXFloor.PointY, ZENLELIXFloor.PointZ, zenlelixArcs, alwaysCounterClockwise, minz, ccw)
            ' The level comes from minz, the same height the boundary curves were flattened to.
            aLevel = GetStoryLevelForSAPImport(minz, True)
            If aLevel Is Nothing Then Return ElementId.InvalidElementId
            Dim slope As Double = 0.0, FirstFloor As Floor
            ' slope is filled ByRef with the angle in radians between the arrow's horizontal run
            ' and the rise.
            Dim SlopeArrow As Line = CreateRevitFloorSlope(ZENLELIXFloor, slope)
            ' The final True argument asks NewSlab for a structural floor.
            FirstFloor = pApplication.ActiveUIDocument.Document.Create.NewSlab(FloorCurveArray, aLevel, SlopeArrow, slope, True)
            FirstFloor.FloorType = FloorSymbol
            If FirstFloor Is Nothing Then Return ElementId.InvalidElementId
            Call UpdateFloorDirectionThicknessAndSection(AutodeskModel, FirstFloor, ZENLELIXFloor, False)
            '-- assign newly created floor computed slope
            Dim paramZSlope As Parameter = FirstFloor.get_Parameter(BuiltInParameter.ROOF_SLOPE)
            ' The ROOF_SLOPE value Revit holds after creation is overwritten with the computed
            ' slope whenever the two differ.
            If paramZSlope IsNot Nothing Then
                Dim theSlope As Double = paramZSlope.AsDouble
                If theSlope <> slope Then paramZSlope.Set(slope)
            End If
            ' The ETABS GUID is written only when present, while the SAP2000 name is written for
            ' every slab.
            If Not String.IsNullOrEmpty(ZENLELIXFloor.GUIDS.ETABSGUID) Then RevitDBUtils.AssignSharedParameter2(FirstFloor, "ETABS GUID", ZENLELIXFloor.GUIDS.ETABSGUID)
            RevitDBUtils.AssignSharedParameter2(FirstFloor, "SAP2000 Name", ZENLELIXFloor.Name)
            '-- assign newly created floor computed slope
            RevitDBUtils.AssignDoubleSharedParameter(FirstFloor, "Computed Slope", slope)
            Return FirstFloor.Id
        Catch ex As Exception
            AddWarning(ex.Message, 0, " add new ramp")
        End Try
        ' Reached only after an exception, since every successful path returns earlier.
        AddOneZENLELIXSlab = ElementId.InvalidElementId
    End Function

    ''' <summary>
    ''' Creates one flat floor. The boundary direction comes from the outline or its arcs, not
    ''' forced, and that direction sets the normal passed to NewFloor. Deck areas also get their
    ''' total thickness.
    ''' </summary>
    Friend Function AddOneZENLELIXFloor(AutodeskModel As S_AutoDeskModel, ZENLELIXFloor As rvtFloors, i As Integer, zenlelixArcs() As rvtArcs) As ElementId
        Try
            Dim z As Double, FloorSymbol As FloorType
            If ZENLELIXFloor.NumberPoints <= 2 Then Return ElementId.InvalidElementId
            FloorSymbol = If(ZENLELIXFloor.Section.NumberParameters = 6, DefaultDeckFloorType, DefaultSlabFloorType)
            If FloorSymbol Is Nothing Then Return ElementId.InvalidElementId

            ' Counter Clockwise is TRUE for slabs
            Dim alwaysCounterClockwise As Boolean = False, minz As Double
            ' ccw receives the direction CreateRevitFloorCurvesList chose, and the NewFloor call
            ' below uses it for the normal.
            Dim FloorCurveArray As CurveArray, ccw As Boolean = True
            FloorCurveArray = CreateRevitFloorCurveArray(ZENLELIXFloor.NumberPoints, ZENLELIXFloor.FirstArea, ZENLELIXFloor.X, ZENLELIXFloor.PointY, ZENLELIXFloor.PointZ, zenlelixArcs, alwaysCounterClockwise, minz, ccw)
            ' The level is looked up from the first point's z, not from the boundary's lowest z.
            Dim aLevel As Level = GetStoryLevelForSAPImport(ZENLELIXFloor.PointZ(1), True)
            z = If(aLevel Is Nothing, 0.0, ZENLELIXFloor.PointZ(1) - aLevel.Elevation)
            ' The normal is +Z for a counterclockwise boundary and -Z otherwise, so it agrees with
            ' the loop direction. The True argument requests a structural floor.
            Dim aFloor As Floor = pApplication.ActiveUIDocument.Document.Create.NewFloor(FloorCurveArray, FloorSymbol, aLevel, True, If((ccw = True), XYZ.BasisZ, -XYZ.BasisZ))

            If aFloor Is Nothing Then Return ElementId.InvalidElementId
            Call UpdateFloorDirectionThicknessAndSection(AutodeskModel, aFloor, ZENLELIXFloor, False)
            '-- set floor thickness if it is a deck.
            If ZENLELIXFloor.isDeck Then
                Dim eighthInch As Double = 0.010416666666666666, successfulSet As Boolean = False
                RevitDBUtils.SetDoubleParameter(aFloor, BuiltInParameter.FLOOR_ATTR_THICKNESS_PARAM, ZENLELIXFloor.TotalThickness, eighthInch, successfulSet)
            End If
            If Not String.IsNullOrEmpty(ZENLELIXFloor.GUIDS.ETABSGUID) Then RevitDBUtils.AssignSharedParameter2(aFloor, "ETABS GUID", ZENLELIXFloor.GUIDS.ETABSGUID)
            RevitDBUtils.AssignSharedParameter2(aFloor, "SAP2000 Name", ZENLELIXFloor.Name)

            Return aFloor.Id
        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new floor")
        End Try
        AddOneZENLELIXFloor = ElementId.InvalidElementId
    End Function

    ''' <summary>
    ''' Cuts every opening area into the floor created for its parent area. importedFloors must be
    ''' the result of ImportAddZENLELIXFloor; when that is Nothing, nothing is done and False is
    ''' returned.
    ''' </summary>
    Friend Function ImportAddZENLELIXFloorOpenings(NumberRevitFloors As Integer, _
                                              ZENLELIXFloors() As rvtFloors, importedFloors As SortedDictionary(Of Integer, ElementId)) As Boolean
        If importedFloors Is Nothing Then Return False
        Dim i As Integer, count As Integer, OpeningId As Integer, j As Integer
        Dim limit() As udtObjectLimit
        count = 0
        ' Limits are sized for 1-based access and filled for every area, openings included,
        ' because the whole array goes to FindOpeningParentArea.
        ReDim limit(NumberRevitFloors)
        For i = 1 To NumberRevitFloors
            If ZENLELIXFloors(i).IsOpening Then
                count += 1
            End If
            ' Fill object limits
            limit(i).initialize()
            Try
                limit(i) = ZenleLixXRevitGeom.FillLimit(ZENLELIXFloors(i).NumberPoints, ZENLELIXFloors(i).X, ZENLELIXFloors(i).PointY, ZENLELIXFloors(i).PointZ)
            Catch ex As Exception
                AddWarning(ex.Message, 0, "retrieve ZenleLix object extents")
            End Try
        Next i
        ' OpeningId only counts openings for the progress label; it is not an element id.
        OpeningId = 0
        For j = 1 To NumberRevitFloors
            Try
                If ZENLELIXFloors(j).IsOpening Then
                    OpeningId += 1
                    StatusForm.lbl.Text = "Adding Floor...(" & Trim(Str(OpeningId)) & "/" & count.ToString & ")"
                    StatusForm.Refresh()
                    AddOneZENLELIXFloorOpening(ZENLELIXFloors(j), j, NumberRevitFloors, importedFloors, limit)
                End If
            Catch ex As Exception
                AddWarning(ex.Message, 0, "add new floor opening")
            End Try
        Next j
        ' True is returned even when some openings failed, since those failures are only reported
        ' as warnings.
        Return True
    End Function

    ''' <summary>
    ''' Builds a flat boundary for one opening at its first point's z and cuts it into the host
    ''' floor that FindOpeningParentArea picks. It stores the ETABS GUID on the new opening as an
    ''' extensible-storage entity.
    ''' </summary>
    Friend Function AddOneZENLELIXFloorOpening(ZENLELIXFloor As rvtFloors, _
                        i As Integer, NumberRevitFloors As Integer, _
                      floors As SortedDictionary(Of Integer, ElementId), floorLimits() As udtObjectLimit) As ElementId

        Try
            If ZENLELIXFloor.NumberPoints = 0 Then Return ElementId.InvalidElementId
            Dim OpArea As Integer = FindOpeningParentArea(i, NumberRevitFloors, floorLimits)
            ' An opening is dropped when no parent area is found or the parent's floor was never
            ' created.
            If OpArea <= 0 OrElse Not floors.ContainsKey(OpArea) Then Return ElementId.InvalidElementId

            Dim openingCurves As CurveArray = pApplication.Application.Create.NewCurveArray, iNode As Integer, nnode As Integer
            Dim NewLineXYZ As XYZ, InitialXYZ As XYZ, aCurve As Curve
            ' Each vertex connects to the next and the last wraps to the first. With 4 points the
            ' edges are 1-2, 2-3, 3-4 and 4-1.
            For iNode = 1 To ZENLELIXFloor.NumberPoints
                '-- start point
                InitialXYZ = New XYZ(ZENLELIXFloor.X(iNode), ZENLELIXFloor.PointY(iNode), ZENLELIXFloor.PointZ(1))
                '-- end point.
                If iNode = ZENLELIXFloor.NumberPoints Then
                    nnode = 1
                    NewLineXYZ = New XYZ(ZENLELIXFloor.X(nnode), ZENLELIXFloor.PointY(nnode), ZENLELIXFloor.PointZ(1))
                Else
                    NewLineXYZ = New XYZ(ZENLELIXFloor.X(iNode + 1), ZENLELIXFloor.PointY(iNode + 1), ZENLELIXFloor.PointZ(1))
                End If
                ' Point pairs that SameDBXYZs treats as coincident within 0.01 are skipped,
                ' because Line.CreateBound rejects zero-length lines.
                If Not ZenleLixXRevitGeom.SameDBXYZs(InitialXYZ, NewLineXYZ, 0.01) Then
                    '-- create the line bound
                    aCurve = Line.CreateBound(InitialXYZ, NewLineXYZ)
                    openingCurves.Append(aCurve)
                End If
            Next iNode
            '-- create the opening by passing in the floor and the boundary.
            Dim HostFloor As Floor = TryCast(pApplication.ActiveUIDocument.Document.GetElement(floors(OpArea)), Floor)
            ' The True argument asks Revit to cut the opening perpendicular to the host floor's
            ' face.
            Dim newOpening As Opening = pApplication.ActiveUIDocument.Document.Create.NewOpening(HostFloor, openingCurves, True)

            '-- if successful
            If newOpening IsNot Nothing AndAlso Not String.IsNullOrEmpty(ZENLELIXFloor.GUIDS.ETABSGUID) Then
                Try
                    '-- store ETABS Guid
                    Dim guidEntity As Entity = RevitDBUtils.MakeGuidEntity(ZENLELIXFloor.GUIDS.ETABSGUID)
                    If guidEntity IsNot Nothing Then newOpening.SetEntity(guidEntity)
                Catch ex As Exception
                    AddWarning(ex.Message, 0, "store new floor opening ETABS Guid")
                End Try
            End If

            Return newOpening.Id
        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new floor opening")
        End Try
        AddOneZENLELIXFloorOpening = ElementId.InvalidElementId
    End Function

    ''' <summary>
    ''' A floor type counts as a composite deck only when its compound structure has both a usable
    ''' deck layer and a Structure layer; a missing type or structure gives False.
    ''' </summary>
    Friend Function FloorTypeIsCompositeDeck(floorSymbol As FloorType) As Boolean
        ' Check the Floor Type Variable
        If floorSymbol Is Nothing Then Return False
        Dim compStructure As CompoundStructure = floorSymbol.GetCompoundStructure
        ' Check the compound structure
        If compStructure Is Nothing Then Return False
        Dim layers As IList(Of CompoundStructureLayer) = compStructure.GetLayers
        ' If both deck layer and structural layer are not present, compStructure doesn't represent a
        ' composite deck.
        If GetIndexOfDeckLayer(layers) = -1 OrElse GetIndexOfStructuralLayer(layers) = -1 Then Return False
        Return True
    End Function

    'get deck layer index
    Friend Function GetIndexOfDeckLayer(layers As IList(Of CompoundStructureLayer)) As Integer
        If layers Is Nothing OrElse layers.Count = 0 Then Return -1
        Dim layer As CompoundStructureLayer, i As Integer
        For i = 0 To layers.Count - 1
            layer = layers(i)
            If layer.Function = MaterialFunctionAssignment.StructuralDeck AndAlso _
               layer.DeckProfileId <> ElementId.InvalidElementId Then
                ' A deck layer whose embedding type is Invalid does not count as a deck.
                Select Case layer.DeckEmbeddingType
                    ' The empty Invalid case lets the loop continue to later layers instead of
                    ' returning this one.
                    Case StructDeckEmbeddingType.Invalid
                    Case Else : Return i
                End Select
            End If
        Next i
        Return -1
    End Function

    ''' <summary>
    ''' Returns the 0-based index of the first layer whose function is Structure, or -1 when none
    ''' exists or the list is empty.
    ''' </summary>
    Friend Function GetIndexOfStructuralLayer(layers As IList(Of CompoundStructureLayer)) As Integer
        If layers Is Nothing OrElse layers.Count = 0 Then Return -1
        Dim i As Integer
        For i = 0 To layers.Count - 1
            If layers(i).Function = MaterialFunctionAssignment.Structure Then Return i
        Next i
        Return -1
    End Function

    ''' <summary>
    ''' Creates a Revit Floor Profile from a SAP2000 CStoreySubdiaphragm Area.
    ''' </summary>
    Friend Function CreateRevitFloorCurvesList(ByVal numPnts As Integer, ByVal area As rvtPlaneArea, _
                                ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, _
                                ByVal zenlelixArcs() As rvtArcs, ByVal forceCcw As Boolean, _
                                ByRef minz As Double, ByRef CounterClockwiseCurve As Boolean) As List(Of Curve)
        ' oa is the outline's own orientation, and the target direction is chosen next. forceCcw
        ' gives counterclockwise. Otherwise, when arcs are counted, the majority of arc directions
        ' wins, with a tie giving clockwise. With no arcs the outline's own orientation stays.
        Dim oa As Boolean = IsPlaneAreaCounterClockwise(numPnts, area, x, y, z, zenlelixArcs)
        CounterClockwiseCurve = oa
        Dim numArcs As Integer, ccNum As Integer, cNum As Integer
        ' ccNum and cNum start at 0 here, so they stay 0 when CountAreaArcs returns early.
        numArcs = CountAreaArcs(area, zenlelixArcs, ccNum, cNum)
        If forceCcw Then
            CounterClockwiseCurve = True
        ElseIf numArcs > 0 Then
            CounterClockwiseCurve = (ccNum > cNum)
        End If

        ' rev is set when the chosen direction differs from the outline's own. For example, a
        ' clockwise outline with forceCcw gives oa False and CounterClockwiseCurve True, so rev is
        ' True and the edges are walked last to first.
        Dim rev As Boolean = (CounterClockwiseCurve <> oa)

        Dim answer As New List(Of Curve)

        Dim i As Integer, arc As rvtArcs
        ' The arc-aware area record is used when it has points; the plain x/y/z arrays are used
        ' only when it is empty.
        If area.NumberPoints > 0 Then
            ' minz is the lowest vertex z and is also returned ByRef. Every curve is flattened to
            ' it so the profile stays planar.
            minz = area.Ptz(1)
            For i = 2 To area.NumberPoints
                minz = Math.Min(area.Ptz(i), minz)
            Next i
            If rev Then
                For i = area.NumberPoints To 1 Step -1
                    ' A nonzero arcNo is a 1-based index into zenlelixArcs meaning the edge
                    ' starting at vertex i is an arc; zero means a straight edge to the next
                    ' vertex.
                    If area.arcNo(i) > 0 Then
                        arc = zenlelixArcs(area.arcNo(i))
                        Dim reverseArc As Boolean = (arc.ClockWise <> CounterClockwiseCurve)
                        ' The arc is tessellated into lines when forceCcw is set or when the arc's
                        ' ClockWise flag equals CounterClockwiseCurve; otherwise it is kept as one
                        ' Arc.
                        Dim tessellateArc As Boolean = (forceCcw Or (Not reverseArc))
                        AppendHorArc(arc, minz, True, tessellateArc, answer)
                    Else ' line
                        ' In the reversed walk each straight edge runs from the next vertex back
                        ' to i. With 4 points, i = 4 gives i2 = 1, so the line goes from point 1
                        ' to point 4.
                        Dim i2 As Integer = (i Mod area.NumberPoints) + 1
                        AppendHorLine(area.Ptx(i2), area.Pty(i2), area.Ptx(i), area.Pty(i), minz, answer)
                    End If
                Next i
            Else ' not rev
                For i = 1 To area.NumberPoints
                    If area.arcNo(i) > 0 Then
                        arc = zenlelixArcs(area.arcNo(i))
                        Dim reverseArc As Boolean = (arc.ClockWise <> CounterClockwiseCurve)
                        Dim tessellateArc As Boolean = (forceCcw Or (Not reverseArc))
                        AppendHorArc(arc, minz, False, tessellateArc, answer)
                    Else ' line
                        Dim i1 As Integer = (i Mod area.NumberPoints) + 1
                        AppendHorLine(area.Ptx(i), area.Pty(i), area.Ptx(i1), area.Pty(i1), minz, answer)
                    End If
                Next i
            End If
        Else ' no area points
            ' With no area points, the polygon comes from the first numPnts entries of x, y and z
            ' and holds only straight edges.
            minz = z(1)
            For i = 2 To numPnts
                minz = Math.Min(z(i), minz)
            Next i
            If rev Then
                For i = numPnts To 1 Step -1
                    Dim i2 As Integer = (i Mod numPnts) + 1
                    AppendHorLine(x(i2), y(i2), x(i), y(i), minz, answer)
                Next i
            Else
                For i = 1 To numPnts
                    Dim i1 As Integer = (i Mod numPnts) + 1
                    AppendHorLine(x(i), y(i), x(i1), y(i1), minz, answer)
                Next i
            End If
        End If

        Return answer
    End Function

    ''' <summary>
    ''' Wraps CreateRevitFloorCurvesList for APIs that need a CurveArray. The curve order and the
    ''' ByRef minz and direction outputs pass through unchanged.
    ''' </summary>
    Friend Function CreateRevitFloorCurveArray(ByVal numPnts As Integer, ByVal area As rvtPlaneArea, _
                                ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, _
                                ByVal zenlelixArcs() As rvtArcs, ByVal forceCcw As Boolean, _
                                ByRef minz As Double, ByRef CounterClockwiseCurve As Boolean) As CurveArray
        Dim curves As List(Of Curve) = CreateRevitFloorCurvesList(numPnts, area, _
             x, y, z, zenlelixArcs, forceCcw, minz, CounterClockwiseCurve)
        CreateRevitFloorCurveArray = New CurveArray
        Dim aCurve As Curve
        For Each aCurve In curves
            CreateRevitFloorCurveArray.Append(aCurve)
        Next aCurve
    End Function

    ''' <summary>
    ''' Returns the area outline with boundaries.
    ''' </summary>
    ''' <remarks>
    ''' 1) For an array of points, the last point is connected to the first point.
    ''' 2) For arcs, the starting point is the end point of the previous item in the array. The order does matter
    '''    because starting point and end point do determine a unique arc since we also pick an intermediate point.
    ''' </remarks>
    Private Function GetPlaneAreaOutline(ByVal numPnts As Integer, ByVal area As rvtPlaneArea, _
                                ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, _
                                ByVal zenlelixArcs() As rvtArcs) As List(Of XYZ)
        ' Each edge contributes its end point, so the list holds the same vertices rotated by one.
        ' An arc adds only its end point, so its bulge is ignored when the orientation is
        ' computed.
        GetPlaneAreaOutline = New List(Of XYZ)
        Dim p As XYZ
        If area.NumberPoints > 0 Then
            Dim i As Integer, arc As rvtArcs
            For i = 1 To area.NumberPoints
                If area.arcNo(i) > 0 Then
                    arc = zenlelixArcs(area.arcNo(i))
                    p = arc.EndPoint
                    GetPlaneAreaOutline.Add(p)
                Else
                    Dim i2 As Integer = (i Mod area.NumberPoints) + 1
                    p = New XYZ(area.Ptx(i2), area.Pty(i2), area.Ptz(i2))
                    GetPlaneAreaOutline.Add(p)
                End If
            Next i
        Else
            Dim i As Integer
            For i = 1 To numPnts
                Dim i2 As Integer = (i Mod numPnts) + 1
                Dim P2 As XYZ = New XYZ(x(i2), y(i2), z(i2))
                GetPlaneAreaOutline.Add(P2)
            Next i
        End If
    End Function

    Private Function IsPlaneAreaCounterClockwise(ByVal numPnts As Integer, ByVal area As rvtPlaneArea, _
                                ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, _
                                ByVal zenlelixArcs() As rvtArcs) As Boolean
        ' A positive oriented area about +Z is read as counterclockwise; a zero area, such as a
        ' degenerate outline, gives False.
        Dim ptlist As List(Of XYZ) = GetPlaneAreaOutline(numPnts, area, x, y, z, zenlelixArcs)
        Dim oa As Double = ZenleLixXRevitGeom.OrientedArea(ptlist, XYZ.BasisZ)
        Dim answer As Boolean = (oa > 0.0)
        IsPlaneAreaCounterClockwise = answer
    End Function

    Friend Function CountAreaArcs(ByVal area As rvtPlaneArea, _
                                  ByVal zenlelixArcs() As rvtArcs, ByRef ccw As Integer, ByRef clockwise As Integer) As Integer
        ' Arcs are not counted for an empty area record or a file version below 5. In that case
        ' ccw and clockwise keep whatever the caller passed in.
        If (area.NumberPoints = 0) Or (EXRFileVersionNumber < 5) Then Return 0
        Dim answer As Integer = 0
        clockwise = 0 : ccw = 0
        Dim i As Integer, arc As rvtArcs
        For i = 1 To area.NumberPoints
            ' Vertices without an arc are straight edges and add nothing to any count.
            If area.arcNo(i) = 0 Then Continue For
            arc = zenlelixArcs(area.arcNo(i))
            answer += 1
            If arc.ClockWise Then
                clockwise += 1
            Else
                ccw += 1
            End If
        Next i
        CountAreaArcs = answer
    End Function

    ''' <summary>
    ''' Projects the arc's start, end and intermediate points to height z and builds the arc through
    ''' them, swapping the end points when reverse is set. When tessellate is set, the arc is added
    ''' as consecutive line segments instead of one Arc.
    ''' </summary>
    Private Sub AppendHorArc(zenlelixArc As rvtArcs, z As Double, ByVal reverse As Boolean, _
                           ByVal tessellate As Boolean, ByRef answer As List(Of Curve))
        Dim p As XYZ, p1 As XYZ, p2 As XYZ
        p = zenlelixArc.StartPoint
        p1 = New XYZ(p.X, p.Y, z)
        p = zenlelixArc.EndPoint
        p2 = New XYZ(p.X, p.Y, z)
        Dim c As Curve, p3 As XYZ = zenlelixArc.IntermediatePoint, p4 As XYZ
        p4 = New XYZ(p3.X, p3.Y, z)
        If reverse Then
            ' Arc.Create takes the two end points and then a point on the arc, so swapping p1 and
            ' p2 keeps the same arc but runs it backwards.
            c = Arc.Create(p2, p1, p4)
        Else
            c = Arc.Create(p1, p2, p4)
        End If
        If tessellate Then
            Dim lst As IList(Of XYZ) = c.Tessellate, iCount As Integer = lst.Count, i As Integer
            ' Segments join neighbouring tessellation points; AppendHorLine drops any pair that
            ' SameDBXYZs sees as one point.
            For i = 0 To iCount - 2
                AppendHorLine(lst(i).X, lst(i).Y, lst(i + 1).X, lst(i + 1).Y, z, answer)
            Next
        Else
            answer.Add(c)
        End If
    End Sub

    ''' <summary>
    ''' Adds a horizontal line at height z between the two plan points, or nothing when they
    ''' coincide within 0.01, which keeps too-short lines away from Line.CreateBound.
    ''' </summary>
    Private Sub AppendHorLine(x1 As Double, y1 As Double, x2 As Double, y2 As Double, z As Double, _
                              answer As List(Of Curve))
        Dim v1 As XYZ = New XYZ(x1, y1, z)
        Dim v2 As XYZ = New XYZ(x2, y2, z)
        If Not ZenleLixXRevitGeom.SameDBXYZs(v1, v2, 0.01) Then
            Dim ln As Curve = Line.CreateBound(v1, v2)
            answer.Add(ln)
        End If
    End Sub

    ''' <summary>
    ''' Sorts vertex indices by z, then averages the two lowest and the two highest vertices. The
    ''' arrow runs from the low midpoint to the high one at the lowest z. Example: lows (0,0,0) and
    ''' (10,0,0), highs (0,4,3) and (10,4,3) give midpoints (5,0) and (5,4), run 4, rise 3, angle
    ''' atan(3/4) ≈ 0.6435 rad.
    ''' </summary>
    Private Function CreateRevitFloorSlope(ZENLELIXFloor As rvtFloors, ByRef angle As Double) As Line
        Dim a As Integer, b As Integer, c As Integer, d As Integer, FirstPoint As XYZ, SecondPoint As XYZ
        Dim centerofpairmin As Double, centerOfpairMax As Double, centerOfPairMaxY As Double, centerOfPairMinY As Double, zmax As Double, zmin As Double
        ' indices has NumberPoints + 1 slots so that 1-based positions line up with point numbers;
        ' slot 0 stays 0 and is never sorted.
        Dim counter As Integer, stpt As Double, y As Double, indices(ZENLELIXFloor.NumberPoints) As Integer
        stpt = ZENLELIXFloor.PointZ(1)
        For counter = 1 To ZENLELIXFloor.NumberPoints
            indices(counter) = counter
            stpt = Math.Min(ZENLELIXFloor.PointZ(counter), stpt)
        Next
        RearrangeZCoordinates(indices, ZENLELIXFloor.PointZ)
        a = indices(1)
        b = indices(2)
        ' At least two points are needed for the two pairs; callers only get here with three or
        ' more.
        c = indices(ZENLELIXFloor.NumberPoints - 1)
        d = indices(ZENLELIXFloor.NumberPoints)
        centerofpairmin = 0.5 * (ZENLELIXFloor.X(a) + ZENLELIXFloor.X(b))
        centerOfpairMax = 0.5 * (ZENLELIXFloor.X(c) + ZENLELIXFloor.X(d))
        centerOfPairMinY = 0.5 * (ZENLELIXFloor.PointY(a) + ZENLELIXFloor.PointY(b))
        centerOfPairMaxY = 0.5 * (ZENLELIXFloor.PointY(c) + ZENLELIXFloor.PointY(d))
        zmin = 0.5 * (ZENLELIXFloor.PointZ(a) + ZENLELIXFloor.PointZ(b))
        zmax = 0.5 * (ZENLELIXFloor.PointZ(c) + ZENLELIXFloor.PointZ(d))
        y = Math.Sqrt((centerOfpairMax - centerofpairmin) ^ 2 + (centerOfPairMaxY - centerOfPairMinY) ^ 2)
        ' The run is a length and so never negative, and after the ascending sort the rise is
        ' never negative either, so the angle lands in the range 0 to π/2.
        angle = CalCulateAngle(y, zmax - zmin)
        FirstPoint = New XYZ(centerofpairmin, centerOfPairMinY, stpt)
        SecondPoint = New XYZ(centerOfpairMax, centerOfPairMaxY, stpt)
        CreateRevitFloorSlope = Line.CreateBound(FirstPoint, SecondPoint)
    End Function

    ''' <summary>
    ''' Returns the direction angle of the vector (xDiff, ydiff) in the range 0 to 2π, with the axis
    ''' cases handled first. For example, (0, 2) gives π/2 and (-1, 0) gives π.
    ''' </summary>
    Private Function CalCulateAngle(xDiff As Double, ydiff As Double) As Double
        Dim retVal As Double, PI As Double = 4 * Math.Atan(1)
        If xDiff = 0.0 Then
            retVal = If(ydiff >= 0, PI / 2, 3 * PI / 2)
            Return retVal
        End If
        If ydiff = 0.0 Then
            retVal = If(xDiff >= 0, 0, PI)
            Return retVal
        End If
        If xDiff <> 0.0 And ydiff <> 0.0 Then
            retVal = Math.Atan(ydiff / xDiff)
            ' Math.Atan alone covers only -π/2 to π/2, so each quadrant is mapped from the
            ' absolute value: (-1, 1) gives π - π/4 = 3π/4.
            If xDiff > 0 And ydiff > 0 Then retVal = Math.Abs(retVal)
            If xDiff < 0 And ydiff > 0 Then retVal = PI - Math.Abs(retVal)
            If xDiff < 0 And ydiff < 0 Then retVal = PI + Math.Abs(retVal)
            If xDiff > 0 And ydiff < 0 Then retVal = 2 * PI - Math.Abs(retVal)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Sorts indices(1..Count-1) ascending by z of the point each index names, by exchanging each
    ''' later smaller entry into position s. For example, z values 5, 1, 3 at points 1, 2, 3 give
    ''' indices 2, 3, 1.
    ''' </summary>
    Private Sub RearrangeZCoordinates(ByRef indices() As Integer, z() As Double)
        Dim p As Integer, r As Integer, s As Integer
        ' indices.Count includes slot 0, so s runs over 1..NumberPoints-1 and r up to
        ' NumberPoints, never touching slot 0.
        For s = 1 To indices.Count - 2
            p = indices(s)
            For r = s + 1 To indices.Count - 1
                If z(indices(r)) < z(p) Then
                    indices(s) = indices(r)
                    indices(r) = p
                    p = indices(s)
                End If
            Next
        Next
    End Sub

#End Region

End Module 'class modImportNew
