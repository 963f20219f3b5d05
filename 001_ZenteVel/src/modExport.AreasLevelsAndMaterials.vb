' Reads Revit elements and turns them into records in module-level, 1-based arrays with matching
' counters: footings, levels, grids, walls, floors, openings, section parameters, frame releases,
' cardinal points and materials. Each ExportOne* routine registers the element through
' XMLMainElementAdd, raises the matching counter, fills that slot inside a Try that reports
' failures through AddWarning, and then refreshes a fixed line of sForm.lstActivity. Walls, floors
' and floor openings get their outlines from ExportOneAreaOutline, and walls and floors get their
' layers and material from ExportOneHostSection. Materials are read from the structural asset when
' there is one, and from material parameters otherwise. ConvertForceUnitsToKipAndFt rescales load
' arrays in place, so it must run after they are filled and only once.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports ZenteVel.modLogFile

Partial Module modExport

    ''' <summary>
    ''' Returns the six end-release flags of a framing member, in the order FX, FY, FZ, MX, MY, MZ,
    ''' with 1 meaning released. The three preset release types map to fixed lists, and type 3 reads
    ''' each flag from the element. Nothing means the flags could not be read: the type was outside
    ''' 0 to 3, or a parameter read threw (for example, a missing parameter makes .AsInteger fail),
    ''' and a warning has been logged.
    ''' </summary>
    Friend Function GetEndFrameReleaseslist(elem As Element) As List(Of Integer)
        Dim releaseType As Integer
        ' Static locals live as long as the module, so every call for a preset type returns the
        ' same List instance. Callers must treat these lists as read-only, because a change would
        ' carry into every later member with that release type.
        Static noRelease As New List(Of Integer) From {0, 0, 0, 0, 0, 0}
        Static fullRelease As New List(Of Integer) From {0, 0, 0, 1, 1, 1}
        Static pinRelease As New List(Of Integer) From {0, 0, 0, 0, 1, 1}

        Try
            releaseType = elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_FORCE_RELEASE_TYPE).AsInteger

            Select Case releaseType
                Case 0 ' no Release
                    Return noRelease
                Case 1 ' full release
                    Return fullRelease
                Case 2 ' pin release
                    Return pinRelease
                Case 3 ' user defined release
                    ' User-defined releases are read in the order FX, FY, FZ, MX, MY, MZ, as in
                    ' the fixed lists above and the start releases. GetEndFrameReleases maps list
                    ' index i to IR(i + 1) in this order.
                    Dim templist As New List(Of Integer)(6)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_FX).AsInteger)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_FY).AsInteger)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_FZ).AsInteger)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_MX).AsInteger)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_MY).AsInteger)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_MZ).AsInteger)
                    Return templist
                Case Else
                    AddWarning("release code out of range", elem.Id.IntegerValue, "retrieve Revit framing member releases")
                    Return Nothing
            End Select

        Catch ex As Exception
            AddWarning(ex.Message, elem.Id.IntegerValue, "retrieve Revit framing member releases")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds 2 for each released end direction into IR(1) to IR(6), on top of whatever IR already
    ''' holds. IR must therefore reach at least index 6. Example: a pin release {0,0,0,0,1,1} adds 2
    ''' to IR(5) and IR(6) only.
    ''' </summary>
    Private Sub GetEndFrameReleases(elem As Element, ByRef IR() As Integer)
        Dim frel As List(Of Integer)
        Dim counter As Integer

        frel = GetEndFrameReleaseslist(elem)
        ' When the releases cannot be read, IR is left exactly as it was passed in; the warning
        ' has already been logged.
        If frel Is Nothing Then Exit Sub

        For counter = 1 To 6
            ' The list is 0-based and IR is 1-based, so flag counter - 1 lands in IR(counter). The
            ' multiplication by 2 keeps end values apart from any other amounts the caller already
            ' stored in IR.
            IR(counter) += (frel(counter - 1) * 2)
        Next counter
        Exit Sub

    End Sub


    ''' <summary>
    ''' Works out a cardinal point number from the member's reference level and justification, and
    ''' returns the Z and Y justification offsets through the ByRef arguments. Offsets whose
    ''' parameters are missing keep the values the caller passed in. The result is 0 when the level
    ''' constant or the justification falls outside the cases handled below.
    ''' </summary>
    Private Function GetFrameCardinalPoint(fam As FamilyInstance, ByRef startGeometryOffsetZ As Double, ByRef startGeometryOffsetY As Double,
                                           ByRef endGeometryOffsetZ As Double, ByRef endGeometryOffsetY As Double) As Integer
        Dim CardinalPointconst As Integer  ' constant for end to match
        Dim CardinalPointvalue As Integer ' value returned from Revit
        Dim referenceLine As Integer
        Dim param As Parameter
        ' True selects the END0 (start) parameters. It becomes False only when
        ' MODEL_UPGRADE_OVERRIDE exists and equals 1, and then the END1 parameters are read
        ' everywhere below instead.
        Dim analyticalMemberStartEnd As Boolean = True

        Dim s = fam.StructuralType

        param = fam.Parameter(BuiltInParameter.MODEL_UPGRADE_OVERRIDE)
        If param IsNot Nothing Then
            If param.AsInteger = 1 Then analyticalMemberStartEnd = False
        End If

        ' Default used when the reference level parameter is missing: 0 for columns and 1 for
        ' everything else, so an element without that parameter falls into the column or the
        ' beam-and-brace table.
        CardinalPointconst = If(fam.StructuralType = StructuralType.Column, 0, 1)
        param = fam.Parameter(If(analyticalMemberStartEnd, BuiltInParameter.STRUCTURAL_SECTION_COMMON_REFERENCE_LEVEL_PARAM, BuiltInParameter.STRUCTURAL_SECTION_COMMON_REFERENCE_LEVEL_PARAM_END))
        If param IsNot Nothing Then
            CardinalPointconst = param.AsInteger   ' (CatFrmTabCardinalPointsConstants)
        End If

        param = fam.Parameter(If(analyticalMemberStartEnd, BuiltInParameter.STRUCTURAL_BEAM_END0_ZJUST, BuiltInParameter.STRUCTURAL_BEAM_END1_ZJUST))
        If param IsNot Nothing Then
            startGeometryOffsetZ = param.AsDouble
        End If
        param = fam.Parameter(If(analyticalMemberStartEnd, BuiltInParameter.STRUCTURAL_BEAM_END0_YJUST, BuiltInParameter.STRUCTURAL_BEAM_END1_YJUST))
        If param IsNot Nothing Then
            startGeometryOffsetY = param.AsDouble
        End If

        ' both ends are the same if FRAME_ANALYSIS_POINTS_BY_REFERENCE_LINE = 0 (yes) 
        ' to read end 2, we need to use: FRAME_ANALYSIS_START_POINT_X_OFFSET_PARAM_END and FRAME_ANALYSIS_START_POINT_Y_OFFSET_PARAM_END

        endGeometryOffsetZ = startGeometryOffsetZ
        ' The end offsets start as copies of the start offsets. They differ only when the END1
        ' parameters are read, and in that case the start offsets above were already taken from
        ' END1 too.
        endGeometryOffsetY = startGeometryOffsetY

        If Not analyticalMemberStartEnd Then
            param = fam.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END1_ZJUST)
            If param IsNot Nothing Then
                endGeometryOffsetZ = param.AsDouble
            End If
            param = fam.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END1_YJUST)
            If param IsNot Nothing Then
                endGeometryOffsetY = param.AsDouble
            End If
        End If

        ' The default of 1 falls into the centre case of each table, so a member without a
        ' justification parameter gets 8 as a column, 5 as a beam or brace, and 2 as a foundation.
        referenceLine = 1    'FRAME_ANALYSIS_POINTS_BY_REFERENCE_LINE start and end same by defauly
        param = fam.Parameter(If(analyticalMemberStartEnd, BuiltInParameter.STRUCTURAL_BEAM_END0_JUSTIFICATION, BuiltInParameter.STRUCTURAL_BEAM_END1_JUSTIFICATION))
        If param IsNot Nothing Then
            referenceLine = param.AsInteger   ' (FRAME_ANALYSIS_POINTS_BY_REFERENCE_LINE)
        End If
        CardinalPointvalue = 0

        '  conversion strategy found in FRAME_CATEGORY_ANALYTICAL_CARDINAL_POINT_SETTING looklup table
        Select Case CardinalPointconst
            Case 0 ' Columns
                Select Case referenceLine          ' 'FRAME_ANALYSIS_POINTS_BY_REFERENCE_LINE    
                    Case 0      '"Top",                  
                        CardinalPointvalue = 7
                    Case 1, 2      '"Centre",                  
                        CardinalPointvalue = 8
                    Case 3      '"Bottom",                  
                        ' Both branches of the If give 9, so the bottom case returns 9 whichever
                        ' end was read.
                        CardinalPointvalue = If(analyticalMemberStartEnd, 9, 9) ' bizarre result from Revit entering using PSF (Column Properties)
                End Select
            Case 1, 2 '"Beams and Braces",                  
                Select Case referenceLine
                    Case 0
                        CardinalPointvalue = 4
                    Case 1, 2
                        CardinalPointvalue = 5
                    Case 3
                        CardinalPointvalue = If(analyticalMemberStartEnd, 6, 6)
                End Select
            Case 3 '   Foundations()
                Select Case referenceLine
                    Case 0      '"Top",                  
                        CardinalPointvalue = 1
                    Case 1, 2      '"Centre",                  
                        CardinalPointvalue = 2
                    Case 3      '"Bottom",                  
                        CardinalPointvalue = 3
                End Select
        End Select
        Return CardinalPointvalue

    End Function


    ''' <summary>
    ''' Fills Section.Parameters(1..N) with the given names in their list order, then copies the
    ''' double value of each family type parameter whose normalized name matches one of them. Slot 0
    ''' is allocated but never used. Names not found on the type keep their default DValue. If
    ''' parameterNames is Nothing, Section is left untouched.
    ''' </summary>
    Private Sub ExportOneSectionParameters(ByRef Section As rvtSection, parameterNames As List(Of String), famSym As FamilySymbol)
        Dim param As Parameter
        Dim definitionName As String
        If parameterNames Is Nothing Then Exit Sub
        Section.NumberParameters = parameterNames.Count ' already predefined so no need to store section parameters in collection here
        ReDim Section.Parameters(0 To Section.NumberParameters)
        Dim counter As Integer
        Dim locationInParameterList As Integer
        For counter = 0 To parameterNames.Count - 1
            Section.Parameters(counter + 1).Name = parameterNames(counter)  ' store parameter for later feedback to Revit
        Next counter

        For Each param In famSym.Parameters
            ' Type parameter names are upper-cased and passed through
            ' ImperialFamilyOrParameterName before matching. Entries in parameterNames must
            ' already be in that same form to be found.
            definitionName = RevitDBUtils.ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            ' IndexOf returns the first match. If a name appears twice in parameterNames, only its
            ' first slot receives a value, and the duplicate slot keeps its default.
            locationInParameterList = parameterNames.IndexOf(definitionName)
            If locationInParameterList > -1 Then
                Section.Parameters(locationInParameterList + 1).DValue = param.AsDouble
            End If
        Next param

    End Sub


    ''' <summary>
    ''' Records one structural footing as a single analytical point plus its width, length and depth
    ''' read from the family type. Returns False for Nothing, for non-footing instances, for
    ''' instances without an analytical model, and when filling the record throws.
    ''' </summary>
    Private Function ExportOneFootingModel(familyInstance As FamilyInstance) As Boolean

        If familyInstance Is Nothing OrElse familyInstance.StructuralType <> StructuralType.Footing Then Return False
        ' The XML element is added before the analytical-model check, so a footing rejected on the
        ' next lines has still been registered through XMLMainElementAdd.
        XMLMainElementAdd("Footing", "6", 0, Nothing, Nothing)

        Dim famSym As FamilySymbol
        Dim analyticalModel As AnalyticalModel = familyInstance.GetAnalyticalModel
        If analyticalModel Is Nothing Then Return False ' empty family

        famSym = familyInstance.Symbol
        Dim param As Parameter
        Dim definitionName As String
        Dim footingLength As Double
        Dim footingDepth As Double
        Dim footingWidth As Double

        For Each param In famSym.Parameters
            definitionName = RevitDBUtils.ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            ' Names are compared in upper case after normalization. A dimension with no matching
            ' parameter stays 0. If both THICKNESS and DEPTH exist, the one met last in the
            ' parameter set wins.
            Select Case definitionName
                Case "WIDTH"
                    footingWidth = param.AsDouble
                Case "LENGTH"
                    footingLength = param.AsDouble
                Case "THICKNESS", "DEPTH"
                    footingDepth = param.AsDouble
            End Select
        Next param

        ' every ok so save the footing
        NumberRevitProjectFootings += 1
        ' The array grows by one slot per footing, and ReDim Preserve keeps the earlier records.
        ' Slot 0 stays unused, so record n sits at index n. If the Try below fails, the counter
        ' and the new slot remain, with whatever fields were already set.
        ReDim Preserve RevitProjectFootings(0 To NumberRevitProjectFootings)

        Try
            With RevitProjectFootings(NumberRevitProjectFootings)
                .GUIDS.RevitGUID = familyInstance.UniqueId
                .ID = familyInstance.Id.IntegerValue
                .Name = familyInstance.Name
                .NumberPoints = 1
                ReDim .X(0 To .NumberPoints)
                ReDim .PointY(0 To .NumberPoints)
                ReDim .PointZ(0 To .NumberPoints)
                ' Each GetPoint call reads the analytical point again. The three coordinates
                ' describe the footing's single point, stored at index 1.
                .X(1) = analyticalModel.GetPoint.X
                .PointY(1) = analyticalModel.GetPoint.Y
                .PointZ(1) = analyticalModel.GetPoint.Z
                .Width = footingWidth
                .Depth = footingDepth
                .Length = footingLength
                ' Limits UI refreshes to the first footing, every fifth one and the last expected
                ' one. Example: with MaxRevitFootings = 12 the line updates at 1, 5, 10 and 12.
                If NumberRevitProjectFootings = 1 Or (NumberRevitProjectFootings Mod 5) = 0 Or NumberRevitProjectFootings >= MaxRevitFootings Then
                    sForm.lstActivity.Items(7) = "  Total Footings Processed...(" & Trim(Str(NumberRevitProjectFootings)) & "/" & Trim(Str(MaxRevitFootings)) & ")"
                    sForm.lstActivity.Refresh()
                End If
            End With
        Catch ex As Exception
            AddWarning(ex.Message, familyInstance.Id.IntegerValue, " export footing")
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Records one level. Levels carry no ETABS GUID; the import commands store none on them.
    ''' </summary>
    Private Function ExportOneLevel(ByVal level As Level) As Boolean
        If level Is Nothing Then Return False
        XMLMainElementAdd("Level", "1", 0, Nothing, Nothing)
        ' The counter moves before the Try, as for load cases. On a selection-only export every
        ' level of the model may follow, so frmOptions sizes MaxRevitLevels from the whole model.
        NumberRevitProjectLevels += 1
        Try
            ' Unlike footings, RevitProjectLevels is not resized here. The slot at the new count
            ' must already exist, otherwise the index throws and the failure is logged as a
            ' warning.
            With RevitProjectLevels(NumberRevitProjectLevels)
                .GUIDS.RevitGUID = level.UniqueId
                .ID = level.Id.IntegerValue
                .Name = level.Name
                .Elevation = level.Elevation
            End With
        Catch ex As Exception
            AddWarning(ex.Message, level.Id.IntegerValue, "export level")
            Return False
        End Try
        ' The progress line is updated only on success. A failed level still raised the counter,
        ' so later progress text includes it.
        sForm.lstActivity.Items(2) = "  Total Levels Processed...(" & Trim(Str(NumberRevitProjectLevels)) & "/" & Trim(Str(MaxRevitLevels)) & ")"
        sForm.lstActivity.Refresh()
        Return True
    End Function

    ''' <summary>
    ''' Records one grid by its end points. A curved grid also stores its arc (arcNo, IsCurved = 1)
    ''' with the centre and the arc normal as origin and normal; a straight grid stores its start
    ''' point and the horizontal normal of its vertical plane.
    ''' </summary>
    Private Function ExportOneGrid(ByVal grid As Grid) As Boolean
        If grid Is Nothing Then Return False
        XMLMainElementAdd("Grid", "3", 0, Nothing, Nothing)
        ' As with levels, the counter is raised before any work and is not lowered on failure.
        ' RevitProjectGrids must already hold a slot at this index.
        NumberRevitProjectGrids += 1
        Try
            Dim gridCurve As Curve = grid.Curve
            Dim startPoint As XYZ = gridCurve.GetEndPoint(0)
            Dim endPoint As XYZ = gridCurve.GetEndPoint(1)
            Dim origin As XYZ
            Dim normal As XYZ
            With RevitProjectGrids(NumberRevitProjectGrids)
                .GUIDS.RevitGUID = grid.UniqueId
                ' The ETABS GUID read from the grid travels with the Revit GUID, so a grid can be
                ' matched again on a later round trip.
                .GUIDS.ETABSGUID = RetrieveETABSGUID(grid)
                .ID = grid.Id.IntegerValue
                .Name = grid.Name
                .StartPointX = startPoint.X
                .StartPointY = startPoint.Y
                .StartPointZ = startPoint.Z
                .EndPointX = endPoint.X
                .EndPointY = endPoint.Y
                .EndPointZ = endPoint.Z
                If TypeOf gridCurve Is Arc Then
                    Dim gridArc As Arc = DirectCast(gridCurve, Arc)
                    .IsCurved = 1
                    .arcNo = ExportOneArc(gridArc)
                    origin = gridArc.Center
                    normal = gridArc.Normal
                Else
                    .IsCurved = 0
                    .arcNo = 0
                    origin = startPoint
                    ' Z crossed with the unit direction gives the horizontal normal of the grid's
                    ' vertical plane. Example: a grid from (0,0,0) to (10,0,0) has direction
                    ' (1,0,0), and BasisZ × (1,0,0) = (0,1,0).
                    normal = XYZ.BasisZ.CrossProduct((endPoint - startPoint).Normalize)
                End If
                .OriginX = origin.X
                .OriginY = origin.Y
                .OriginZ = origin.Z
                .normalX = normal.X
                .normalY = normal.Y
                .normalZ = normal.Z
            End With
        Catch ex As Exception
            AddWarning(ex.Message, grid.Id.IntegerValue, "export grid")
            Return False
        End Try
        sForm.lstActivity.Items(3) = "  Total Grids Processed...(" & Trim(Str(NumberRevitProjectGrids)) & "/" & Trim(Str(MaxRevitGrids)) & ")"
        sForm.lstActivity.Refresh()
        Return True
    End Function

    ''' <summary>
    ''' Records one wall from its analytical outline. Walls without an analytical model were not
    ''' counted (FindNumberOfEntities) and are skipped.
    ''' </summary>
    Private Function ExportOneWall(ByVal wall As Wall) As Boolean
        If wall Is Nothing Then Return False
        Dim analyticalModel As AnalyticalModel = wall.GetAnalyticalModel
        If analyticalModel Is Nothing Then Return False
        XMLMainElementAdd("Wall", "2", 0, Nothing, Nothing)
        NumberRevitProjectWalls += 1
        Try
            ' The outline comes from the analytical model's active curves, not from the wall
            ' geometry, so a changed analytical model changes the exported shape.
            Dim outline As rvtPlaneArea = ExportOneAreaOutline(analyticalModel.GetCurves(AnalyticalCurveType.ActiveCurves))
            With RevitProjectWalls(NumberRevitProjectWalls)
                .GUIDS.RevitGUID = wall.UniqueId
                .GUIDS.ETABSGUID = RetrieveETABSGUID(wall)
                .ID = wall.Id.IntegerValue
                .Name = wall.Name
                .NumberPoints = outline.NumberPoints
                ' Arrays are reference types, so the wall's point arrays and Areas(1) share the
                ' same arrays as the outline rather than holding copies.
                .X = outline.Ptx
                .PointY = outline.Pty
                .PointZ = outline.Ptz
                .NumberAreas = 1
                ' ReDim .Areas(1) allocates indices 0 and 1. Only index 1 is filled, matching the
                ' 1-based use elsewhere.
                ReDim .Areas(1)
                .Areas(1) = outline
                ExportOneHostSection(wall.WallType, .Thickness, .Section)
                ' MatNo is copied from the section after ExportOneHostSection has filled it.
                ' Placing this line before that call would store a stale value.
                .MatNo = .Section.MatNo
                ' Marks this as a real wall, as opposed to the wall-shaped opening records that
                ' ExportOneOpening adds to the same array with IsOpening = 1.
                .IsOpening = 0
            End With
        Catch ex As Exception
            AddWarning(ex.Message, wall.Id.IntegerValue, "export wall")
            Return False
        End Try
        sForm.lstActivity.Items(5) = "  Total Walls Processed...(" & Trim(Str(NumberRevitProjectWalls)) & "/" & Trim(Str(MaxRevitWalls)) & ")"
        sForm.lstActivity.Refresh()
        Return True
    End Function

    ''' <summary>
    ''' Records one floor from its analytical outline, as walls are recorded. Floors without an
    ''' analytical model are skipped.
    ''' </summary>
    Private Function ExportOneFloor(ByVal floor As Floor) As Boolean
        If floor Is Nothing Then Return False
        Dim analyticalModel As AnalyticalModel = floor.GetAnalyticalModel
        If analyticalModel Is Nothing Then Return False
        XMLMainElementAdd("Floor", "4", 0, Nothing, Nothing)
        NumberRevitProjectFloors += 1
        Try
            Dim outline As rvtPlaneArea = ExportOneAreaOutline(analyticalModel.GetCurves(AnalyticalCurveType.ActiveCurves))
            With RevitProjectFloors(NumberRevitProjectFloors)
                .GUIDS.RevitGUID = floor.UniqueId
                .GUIDS.ETABSGUID = RetrieveETABSGUID(floor)
                .ID = floor.Id.IntegerValue
                .Name = floor.Name
                .NumberPoints = outline.NumberPoints
                .X = outline.Ptx
                .PointY = outline.Pty
                .PointZ = outline.Ptz
                .NumberAreas = 1
                ReDim .Areas(1)
                .Areas(1) = outline
                ' The thickness and material come from the floor type's layers, picked the same
                ' way as for walls, and MatNo is copied afterwards for the same reason.
                ExportOneHostSection(floor.FloorType, .Thickness, .Section)
                .MatNo = .Section.MatNo
            End With
        Catch ex As Exception
            AddWarning(ex.Message, floor.Id.IntegerValue, "export floor")
            Return False
        End Try
        sForm.lstActivity.Items(6) = "  Total Floors Processed...(" & Trim(Str(NumberRevitProjectFloors)) & "/" & Trim(Str(MaxRevitFloors)) & ")"
        sForm.lstActivity.Refresh()
        Return True
    End Function

    ''' <summary>
    ''' Openings have no table of their own. An opening in a wall (the rectangular wall opening
    ''' category) becomes a four-point wall record with ID 9999, bottom edge first; any other
    ''' opening becomes a floor record with ID 9998 from its boundary curves. Those are the IDs the
    ''' version 3 readers take as openings (rvtWalls.isOpeningProp, rvtFloors.IsOpening). Each kind
    ''' is written only when its host category is exported.
    ''' </summary>
    Private Function ExportOneOpening(ByVal opening As Opening) As Boolean
        If opening Is Nothing Then Return False
        ' Only the category id separates wall openings from other openings. An opening without a
        ' category is treated as a floor opening.
        Dim isWallOpening As Boolean = opening.Category IsNot Nothing AndAlso opening.Category.Id.IntegerValue = -2000997
        ' Openings are gated by the host-category flags before anything is registered. A skipped
        ' opening adds no XML element and does not touch any counter.
        If isWallOpening And Not ExportWalls Then Return False
        If Not isWallOpening And Not ExportFloors Then Return False
        XMLMainElementAdd("Opening", "8", 0, Nothing, Nothing)
        Try
            If isWallOpening Then
                ' The rectangle's two corners span the opening diagonally.
                Dim corners As IList(Of XYZ) = opening.BoundaryRect
                Dim p1 As XYZ = corners(0)
                Dim p2 As XYZ = corners(1)
                ' Wall openings share the wall counter and array, so they use capacity sized for
                ' walls and count toward the wall progress total.
                NumberRevitProjectWalls += 1
                With RevitProjectWalls(NumberRevitProjectWalls)
                    .GUIDS.RevitGUID = opening.UniqueId
                    .GUIDS.ETABSGUID = RetrieveOpeningETABSGuid(opening)
                    .ID = 9999
                    .IsOpening = 1
                    .Name = opening.Name
                    .NumberPoints = 4
                    ' Index 0 is a placeholder so the four corners sit at 1 to 4. The points use
                    ' the two corners' X/Y at alternating heights. Example: p1 = (0,0,0) and p2 =
                    ' (4,0,3) give (0,0,0), (4,0,0), (4,0,3), (0,0,3).
                    .X = New Double() {0, p1.X, p2.X, p2.X, p1.X}
                    .PointY = New Double() {0, p1.Y, p2.Y, p2.Y, p1.Y}
                    .PointZ = New Double() {0, p1.Z, p1.Z, p2.Z, p2.Z}
                    ' No area record is attached to wall openings; only floor openings get an
                    ' outline area.
                    .NumberAreas = 0
                End With
            Else
                Dim boundary As New List(Of Curve)
                ' The boundary curves are copied into a List so they can be passed to
                ' ExportOneAreaOutline, which takes an IList(Of Curve).
                For Each boundaryCurve As Curve In opening.BoundaryCurves
                    boundary.Add(boundaryCurve)
                Next
                Dim outline As rvtPlaneArea = ExportOneAreaOutline(boundary)
                ' Floor openings likewise share the floor counter and array with real floors.
                NumberRevitProjectFloors += 1
                With RevitProjectFloors(NumberRevitProjectFloors)
                    .GUIDS.RevitGUID = opening.UniqueId
                    .GUIDS.ETABSGUID = RetrieveOpeningETABSGuid(opening)
                    .ID = 9998
                    .Name = opening.Name
                    .NumberPoints = outline.NumberPoints
                    .X = outline.Ptx
                    .PointY = outline.Pty
                    .PointZ = outline.Ptz
                    .NumberAreas = 1
                    ReDim .Areas(1)
                    .Areas(1) = outline
                End With
            End If
        Catch ex As Exception
            AddWarning(ex.Message, opening.Id.IntegerValue, "export opening")
            Return False
        End Try
        If isWallOpening Then
            sForm.lstActivity.Items(5) = "  Total Walls Processed...(" & Trim(Str(NumberRevitProjectWalls)) & "/" & Trim(Str(MaxRevitWalls)) & ")"
        Else
            sForm.lstActivity.Items(6) = "  Total Floors Processed...(" & Trim(Str(NumberRevitProjectFloors)) & "/" & Trim(Str(MaxRevitFloors)) & ")"
        End If
        sForm.lstActivity.Refresh()
        Return True
    End Function

    ''' <summary>
    ''' Turns the curves of an area into its outline: the first closed loop (ConnectAreaCurves),
    ''' one point per curve where the loop enters it, 1-based. An arc is exported in the loop's
    ''' direction and its number stored on the point that starts it (arcNo), as the readers take
    ''' it; a straight side has arcNo 0.
    ''' </summary>
    Private Function ExportOneAreaOutline(ByVal curves As IList(Of Curve)) As rvtPlaneArea
        ' Only the first loop returned by ConnectAreaCurves is used. Any further loops, such as
        ' inner boundaries, are ignored here.
        Dim sides As List(Of CurveAndStartPoint) = ZenleLixXRevitGeom.ConnectAreaCurves(curves)(0)
        Dim outline As New rvtPlaneArea
        outline.NumberPoints = sides.Count
        ReDim outline.Ptx(outline.NumberPoints)
        ReDim outline.Pty(outline.NumberPoints)
        ReDim outline.Ptz(outline.NumberPoints)
        ' All four arrays run from 0 to N and slot 0 stays unused. arcNo entries for straight
        ' sides keep their default of 0.
        ReDim outline.arcNo(outline.NumberPoints)
        For i As Integer = 1 To outline.NumberPoints
            Dim side As CurveAndStartPoint = sides(i - 1)
            outline.Ptx(i) = side.mstartPoint.X
            outline.Pty(i) = side.mstartPoint.Y
            outline.Ptz(i) = side.mstartPoint.Z
            If TypeOf side.mCurve Is Arc Then
                Dim sideArc As Arc = DirectCast(side.mCurve, Arc)
                ' An arc walked from its far end is exported reversed, through a point on it.
                If Not SameDBXYZs(sideArc.GetEndPoint(0), side.mstartPoint, 0.01) Then
                    Dim arcPoints As IList(Of XYZ) = sideArc.Tessellate
                    ' The middle tessellation point keeps the rebuilt arc on the same circle and
                    ' on the same side. Example: with 9 tessellated points, arcPoints(4) is used.
                    sideArc = Arc.Create(sideArc.GetEndPoint(1), sideArc.GetEndPoint(0), arcPoints(arcPoints.Count \ 2))
                End If
                outline.arcNo(i) = ExportOneArc(sideArc)
            End If
        Next
        Return outline
    End Function

    ''' <summary>
    ''' Fills a wall or floor section from its type: the type name, the layers of its compound
    ''' structure, and the thickness and material of the thickest layer, which the import commands
    ''' take as the structural layer (IsIdenticalWallTypeConstruction).
    ''' </summary>
    Private Sub ExportOneHostSection(ByVal hostType As HostObjAttributes, ByRef thickness As Double, ByRef section As rvtSection)
        ' The section gets only the type's name and layers. NumberParameters is set to 0 so no
        ' parameter values from an earlier use of the structure are carried into this one.
        section.Name = hostType.Name
        section.NumberParameters = 0
        Dim layers As IList(Of CompoundStructureLayer) = hostType.GetCompoundStructure.GetLayers
        section.NumberLayers = layers.Count
        ' The layer arrays are 1-based, so layer k of the compound structure (0-based) is stored
        ' at index k + 1.
        ReDim section.LayerThickness(layers.Count)
        ReDim section.LayerMaterialID(layers.Count)
        For i As Integer = 1 To layers.Count
            section.LayerThickness(i) = layers(i - 1).Width
            section.LayerMaterialID(i) = layers(i - 1).MaterialId.IntegerValue
        Next
        ' The index returned here is used directly on the 0-based layers list. Example: layers 20,
        ' 200 and 15 wide give thickness 200 and the second layer's material.
        Dim thickest As Integer = RevitDBUtils.GetIndexOfThickestLayer(layers)
        thickness = layers(thickest).Width
        ' GetElement on the active document resolves the layer's material id. TryCast passes
        ' Nothing when the element is not a Material, and ExportOneMaterialFromFloor receives that
        ' value as it is.
        section.MatNo = ExportOneMaterialFromFloor(TryCast(pApplication.ActiveUIDocument.Document.GetElement(layers(thickest).MaterialId), Material))
    End Sub

    ''' <summary>
    ''' Rescales, in place, every force and moment component of every point, line and area load.
    ''' Each value is divided by 3.28084 × 4.44822162 × 1000 in total (about 14594). Example: 1000
    ''' becomes about 0.0685. Running this twice would scale the values twice.
    ''' </summary>
    Friend Sub ConvertForceUnitsToKipAndFt()
        For counter As Integer = 1 To NumberRevitProjectPointLoads
            With RevitProjectPointLoads(counter)
                .Fx = .Fx / 3.28084 / 4.44822162 / 1000
                .Fy = .Fy / 3.28084 / 4.44822162 / 1000
                .Fz = .Fz / 3.28084 / 4.44822162 / 1000
                .mx = .mx / 3.28084 / 4.44822162 / 1000
                .my = .my / 3.28084 / 4.44822162 / 1000
                .mz = .mz / 3.28084 / 4.44822162 / 1000
            End With
        Next counter
        For counter As Integer = 1 To NumberRevitProjectLineLoads
            With RevitProjectLineLoads(counter)
                .Fxi = .Fxi / 3.28084 / 4.44822162 / 1000
                .Fyi = .Fyi / 3.28084 / 4.44822162 / 1000
                .Fzi = .Fzi / 3.28084 / 4.44822162 / 1000
                .Mxi = .Mxi / 3.28084 / 4.44822162 / 1000
                .Myi = .Myi / 3.28084 / 4.44822162 / 1000
                .Mzi = .Mzi / 3.28084 / 4.44822162 / 1000

                .Fxj = .Fxj / 3.28084 / 4.44822162 / 1000
                .Fyj = .Fyj / 3.28084 / 4.44822162 / 1000
                .Fzj = .Fzj / 3.28084 / 4.44822162 / 1000
                .Mxj = .Mxj / 3.28084 / 4.44822162 / 1000
                .Myj = .Myj / 3.28084 / 4.44822162 / 1000
                .Mzj = .Mzj / 3.28084 / 4.44822162 / 1000
            End With
        Next counter
        For counter As Integer = 1 To NumberRevitProjectAreaLoads
            With RevitProjectAreaLoads(counter)
                .LoadX = .LoadX / 3.28084 / 4.44822162 / 1000
                .LoadY = .LoadY / 3.28084 / 4.44822162 / 1000
                .LoadZ = .LoadZ / 3.28084 / 4.44822162 / 1000
            End With
        Next counter
    End Sub
    ''' <summary>
    ''' Resets materialType to Undefined before anything else, so a caller that gets Nothing back
    ''' also sees Undefined. Otherwise materialType takes the asset's class.
    ''' </summary>
    Private Function RetrieveMaterialStructuralAsset(inMaterial As Material, ByRef materialType As StructuralAssetClass) As StructuralAsset
        materialType = StructuralAssetClass.Undefined
        ' Abort if material has no structural asset associated to it
        Dim materialStructuralAssetElement As PropertySetElement = RetrieveMaterialPropertySetElement(inMaterial)
        If materialStructuralAssetElement Is Nothing Then Return Nothing

        Dim structuralAsset As StructuralAsset = materialStructuralAssetElement.GetStructuralAsset
        If structuralAsset IsNot Nothing Then
            materialType = structuralAsset.StructuralAssetClass
        End If
        Return structuralAsset
    End Function


    ''' <summary>
    ''' Looks the asset id up in the active document. TryCast yields Nothing when the element found
    ''' is not a PropertySetElement.
    ''' </summary>
    Friend Function RetrieveMaterialPropertySetElement(inMaterial As Material) As PropertySetElement
        ' From a directly obtained Material C# sample code 5-3
        Return TryCast(pApplication.ActiveUIDocument.Document.GetElement(inMaterial.StructuralAssetId), PropertySetElement)
    End Function

    ''' <summary>
    ''' Collects material information from a specified Revit material assuming it has an associated 
    ''' structural asset.
    ''' </summary>
    ''' <param name="inMaterial"> material to be processed. </param>
    ''' <param name="outMaterial">a return of material data in a ZenleLix material format. </param>
    ''' <param name="materialType"> type of material. </param>
    Private Sub ExportOneMaterialFromRevitMaterial(inMaterial As Material, ByRef outMaterial As rvtMaterials, ByRef materialType As StructuralAssetClass)
        Dim structuralAsset As StructuralAsset = RetrieveMaterialStructuralAsset(inMaterial, materialType)
        If structuralAsset Is Nothing Then
            ' Without a structural asset the parameter-based reader fills the record instead.
            ' materialType is still Undefined at this point, and that reader may overwrite it from
            ' the material's own type parameter.
            ExportOneMaterialFromRevitMaterialParameters(inMaterial, outMaterial, materialType)
            Exit Sub
        End If
        outMaterial.Initialize()
        outMaterial.ID = inMaterial.Id.IntegerValue
        outMaterial.GUIDS.RevitGUID = inMaterial.UniqueId
        outMaterial.MaterialName = inMaterial.Name
        ' Maps the asset class to the record's material type: 1 for concrete, 2 for metal, 0 for
        ' anything else.
        Select Case materialType
            Case StructuralAssetClass.Concrete
                outMaterial.MaterialType = 1
            Case StructuralAssetClass.Metal
                outMaterial.MaterialType = 2
            Case Else
                outMaterial.MaterialType = 0
        End Select
        outMaterial.Behaviour = structuralAsset.Behavior
        ' Moduli and stresses share the factor ToMetricStress in both export paths.
        outMaterial.YoungsModulus(1) = structuralAsset.YoungModulus.X * ToMetricStress
        outMaterial.YoungsModulus(2) = structuralAsset.YoungModulus.Y * ToMetricStress
        outMaterial.YoungsModulus(3) = structuralAsset.YoungModulus.Z * ToMetricStress
        outMaterial.PoissonModulus(1) = structuralAsset.PoissonRatio.X
        outMaterial.PoissonModulus(2) = structuralAsset.PoissonRatio.Y
        outMaterial.PoissonModulus(3) = structuralAsset.PoissonRatio.Z
        outMaterial.ShearModulus(1) = structuralAsset.ShearModulus.X * ToMetricStress
        outMaterial.ShearModulus(2) = structuralAsset.ShearModulus.Y * ToMetricStress
        outMaterial.ShearModulus(3) = structuralAsset.ShearModulus.Z * ToMetricStress
        ' Thermal coefficients are scaled by 5/9 on both paths. Example: 9E-06 becomes 5E-06.
        outMaterial.ThermalExpCoeff(1) = structuralAsset.ThermalExpansionCoefficient.X * 5 / 9
        outMaterial.ThermalExpCoeff(2) = structuralAsset.ThermalExpansionCoefficient.Y * 5 / 9
        outMaterial.ThermalExpCoeff(3) = structuralAsset.ThermalExpansionCoefficient.Z * 5 / 9
        ' Density is multiplied by ToMetricUnitWeight and GravityAcceleration to give a weight per
        ' volume. The parameter path below reads the unit weight directly and applies only
        ' ToMetricUnitWeight.
        outMaterial.UnitWeight = structuralAsset.Density * ToMetricUnitWeight * GravityAcceleration
        outMaterial.DampingRatio = structuralAsset.DampingRatio

        If materialType = StructuralAssetClass.Concrete Then
            outMaterial.BendingReinforcement = structuralAsset.ConcreteBendingReinforcement * ToMetricStress
            outMaterial.ShearReinforcement = structuralAsset.ConcreteShearReinforcement * ToMetricStress
            outMaterial.ConcreteCompression = structuralAsset.ConcreteCompression * ToMetricStress
            outMaterial.ConcreteLightWeight = structuralAsset.Lightweight
            outMaterial.ConcreteShearStrengthReduction = structuralAsset.ConcreteShearStrengthReduction
        ElseIf materialType = StructuralAssetClass.Metal Or materialType = StructuralAssetClass.Generic Then
            outMaterial.SteelMinimumYieldStress = structuralAsset.MinimumYieldStress * ToMetricStress
            outMaterial.SteelMinimumTensileStrength = structuralAsset.MinimumTensileStrength * ToMetricStress
            If materialType = StructuralAssetClass.Metal Then
                outMaterial.SteelReductionFactor = structuralAsset.MetalReductionFactor
                outMaterial.ResistanceCalcStrength = structuralAsset.MetalResistanceCalculationStrength
            End If
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Used if a material does not have an associated structural asset.
    ''' </summary>
    ''' <param name="materialType">Very few parameters are needed - list all will enhance future revisions </param>
    Private Sub ExportOneMaterialFromRevitMaterialParameters(inMaterial As Material, ByRef outMaterial As rvtMaterials, ByRef materialType As StructuralAssetClass)
        ' Every field that Initialize sets keeps its initial value unless a matching parameter
        ' exists and reads without error, because the Set*FromParameter helpers leave fields
        ' unchanged otherwise.
        outMaterial.Initialize()
        outMaterial.ID = inMaterial.Id.IntegerValue

        outMaterial.MaterialName = inMaterial.Name
        Dim param As Parameter = inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_STRUCTURAL_MATERIAL_TYPE)
        If param IsNot Nothing AndAlso param.HasValue Then
            materialType = CType(param.AsInteger, StructuralAssetClass)
        End If
        ' There is no Case Else here, so materials other than concrete and metal keep the
        ' MaterialType set by Initialize.
        Select Case materialType
            Case StructuralAssetClass.Concrete
                outMaterial.MaterialType = 1
            Case StructuralAssetClass.Metal
                outMaterial.MaterialType = 2
        End Select
        SetIntegerFromParameter(outMaterial.Behaviour, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_STRUCTURAL_BEHAVIOR))

        ' Behaviour 0 reads one value per property and copies it to all three directions. Any
        ' other value reads the separate X, Y and Z parameters.
        If outMaterial.Behaviour = 0 Then ' isotropic
            SetDoubleFromParameter(outMaterial.YoungsModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MODULUS_OF_ELASTICITY), ToMetricStress)
            outMaterial.YoungsModulus(2) = outMaterial.YoungsModulus(1)
            outMaterial.YoungsModulus(3) = outMaterial.YoungsModulus(1)

            SetDoubleFromParameter(outMaterial.PoissonModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_POISSONS_RATIO), 1)
            outMaterial.PoissonModulus(2) = outMaterial.PoissonModulus(1)
            outMaterial.PoissonModulus(3) = outMaterial.PoissonModulus(1)

            SetDoubleFromParameter(outMaterial.ShearModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_SHEAR_MODULUS_PARAM_PLACEHOLDER), ToMetricStress)
            outMaterial.ShearModulus(2) = outMaterial.ShearModulus(1)
            outMaterial.ShearModulus(3) = outMaterial.ShearModulus(1)

            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_THERMAL_EXPANSION_COEFF), 5 / 9)
            outMaterial.ThermalExpCoeff(2) = outMaterial.ThermalExpCoeff(1)
            outMaterial.ThermalExpCoeff(3) = outMaterial.ThermalExpCoeff(1)
        Else ' or orthotropic - avoid exception caused by change in orthoropic  parameters from Revit 2012/2013   
            SetDoubleFromParameter(outMaterial.YoungsModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MODULUS_OF_ELASTICITY_X), ToMetricStress)
            SetDoubleFromParameter(outMaterial.YoungsModulus(2), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MODULUS_OF_ELASTICITY_Y), ToMetricStress)
            SetDoubleFromParameter(outMaterial.YoungsModulus(3), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MODULUS_OF_ELASTICITY_Z), ToMetricStress)

            SetDoubleFromParameter(outMaterial.PoissonModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_POISSONS_RATIO_X), 1)
            SetDoubleFromParameter(outMaterial.PoissonModulus(2), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_POISSONS_RATIO_Y), 1)
            SetDoubleFromParameter(outMaterial.PoissonModulus(3), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_POISSONS_RATIO_Z), 1)

            SetDoubleFromParameter(outMaterial.ShearModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_SHEAR_MODULUS_X_PARAM_PLACEHOLDER), ToMetricStress)
            SetDoubleFromParameter(outMaterial.ShearModulus(2), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_SHEAR_MODULUS_Y_PARAM_PLACEHOLDER), ToMetricStress)
            SetDoubleFromParameter(outMaterial.ShearModulus(3), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_SHEAR_MODULUS_Z_PARAM_PLACEHOLDER), ToMetricStress)

            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_THERMAL_EXPANSION_COEFF_X), 5 / 9)
            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(2), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_THERMAL_EXPANSION_COEFF_Y), 5 / 9)
            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(3), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_THERMAL_EXPANSION_COEFF_Z), 5 / 9)
        End If

        SetDoubleFromParameter(outMaterial.UnitWeight, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_UNIT_WEIGHT), ToMetricUnitWeight)
        SetDoubleFromParameter(outMaterial.DampingRatio, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_DAMPING_RATIO), 1)


        If inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_CONCRETE_COMPRESSION) IsNot Nothing Then
            SetDoubleFromParameter(outMaterial.BendingReinforcement, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_CONCRETE_COMPRESSION), ToMetricStress)
        End If
        If inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MINIMUM_REINFORCEMENT) IsNot Nothing Then
            SetDoubleFromParameter(outMaterial.ShearReinforcement, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MINIMUM_REINFORCEMENT), ToMetricStress)
        End If
        If inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_METAL_RESISTANCE_CALCULATION_STRENGTH) IsNot Nothing Then
            SetDoubleFromParameter(outMaterial.ResistanceCalcStrength, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_METAL_RESISTANCE_CALCULATION_STRENGTH), 1)
        End If

        'Other material properties parameters
        SetDoubleFromParameter(outMaterial.ConcreteCompression, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_COMPRESSION_RESISTANCE), ToMetricStress)
        ' The local starts at 0, so a missing or unreadable lightweight parameter gives 0 rather
        ' than keeping the value set by Initialize.
        Dim lj As Integer = 0 ' don't assume
        SetIntegerFromParameter(lj, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_LIGHT_WEIGHT))
        outMaterial.ConcreteLightWeight = lj

        SetDoubleFromParameter(outMaterial.ConcreteShearStrengthReduction, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_SHEAR_STRENGTH_REDUCTION), 1)
        SetDoubleFromParameter(outMaterial.SteelMinimumYieldStress, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MINIMUM_YIELD_STRESS), ToMetricStress)
        SetDoubleFromParameter(outMaterial.SteelMinimumTensileStrength, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MINIMUM_TENSILE_STRENGTH), ToMetricStress)
        SetDoubleFromParameter(outMaterial.SteelReductionFactor, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_REDUCTION_FACTOR), 1)
        Exit Sub
    End Sub ' ExportOneMaterialFromRevitMaterialParameters

    ''' <summary>
    ''' Stores the parameter's double value times coeff. A Nothing parameter, or any exception while
    ''' reading it, leaves field unchanged. Example: 2.0 with coeff 5/9 stores about 1.111.
    ''' </summary>
    Private Sub SetDoubleFromParameter(ByRef field As Double, param As Parameter, coeff As Double)
        If param Is Nothing Then Return
        Try
            field = param.AsDouble * coeff
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Integer version of SetDoubleFromParameter with no scaling. A Nothing parameter or a failed
    ''' read leaves field as it was.
    ''' </summary>
    Private Sub SetIntegerFromParameter(ByRef field As Integer, param As Parameter)
        If param Is Nothing Then Return
        Try
            field = param.AsInteger
        Catch ex As Exception
        End Try
    End Sub

End Module 'modExport
