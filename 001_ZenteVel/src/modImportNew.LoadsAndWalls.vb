Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Xml

Imports Autodesk
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.DB.ExtensibleStorage


Partial Module modImportNew
    'separated this file from modImport.vb as that file was getting too big
    'a SortedList of LoadCaseIDs, and their associated strings.  In SAP, loads are
    'defined either on areas, or on objects contained within those areas
    'the name of the load is passed in, but unfortunately, LoadCase.Create doesn't return 
    'a LoadCaseId.  Rather, it returns a Load Pattern. We need a LoadCaseId for assignment
    'to other loads and so initially recruit the LoadCaseCollector to obtain LoadCaseIDs for
    'assignment to created objects
    'Set up a SortedList to contain the LoadCaseIDs associated with a particular relevant input file load case name
    'at the start of the import sequence. After the building and assignment of loads is
    'complete, the data structure is no longer required and is deleted. 

    Private Sub ModifySectionFamilySymbolDimensions(ByVal sym As FamilySymbol, ByVal newDimensions As SortedDictionary(Of String, Double))
        'This routine takes a family symbol and a list of parameter names adn associated new values for these
        'parameters and updates the parameter values in the family symbol to the value specified in the 
        'newDimensions parameter
        Dim FParameter As Parameter
        Dim fName As String

        For Each FParameter In sym.Parameters
            ' Names are upper-cased and passed through ImperialFamilyOrParameterName before the
            ' lookup, so keys in newDimensions must already be in that form. Parameters with no
            ' matching key keep their values, and keys that match no parameter are ignored.
            fName = RevitDBUtils.ImperialFamilyOrParameterName(UCase(FParameter.Definition.Name))
            If newDimensions.ContainsKey(fName) Then
                FParameter.Set(newDimensions(fName))
            End If

        Next FParameter

    End Sub

    Friend Sub ImportAddCSILoadCase(ByVal NumberRevitLoadCases As Integer, ByVal CSILoadCases() As rvtLoadCases)
        Dim i As Integer

        ' The arrays are 1-based, so element 0 is never read. Nothing is caught here: a failing
        ' load case stops the remaining ones and the exception reaches the caller.
        For i = 1 To NumberRevitLoadCases
            ' Str puts a leading space before a positive number, which Trim removes. Str(7) gives
            ' " 7".
            StatusForm.lbl.Text = "Adding Load Case...(" & _
               Trim(Str(i)) & "/" & Trim(Str(NumberRevitLoadCases)) & ")"
            ' Refresh repaints the form now. The UI thread is busy in this loop and would
            ' otherwise not redraw until the loop ends.
            StatusForm.Refresh()

            'translate one csi load case structure into a revit load case
            AddOneZENLELIXLoadCase(CSILoadCases(i))
        Next i

    End Sub

    Friend Sub ImportAddCSIPointLoads(ByVal NumberPointLoads As Integer, ByVal CSIPointLoads() As rvtPointLoads)

        Dim i As Integer
        Dim csi_point_load_id As ElementId
        Dim revit_point_load_location As XYZ
        Dim revit_point_load_load As XYZ
        Dim revit_point_load_moment As XYZ
        Dim new_revit_point_load As PointLoad
        Dim pParameter As Parameter

        'Xml data output - check if enabled
        XMLMainElementAdd("Add-New-PointLoad", "12", 0, Nothing, Nothing)

        ' The Try encloses the whole loop, so the first exception ends the remaining point loads
        ' and gives a single warning. Line loads are instead caught one at a time.
        Try
            For i = 1 To NumberPointLoads
                'display the status
                StatusForm.lbl.Text = "Adding Point Load...(" & _
                    Trim(Str(i)) & "/" & Trim(Str(NumberPointLoads)) & ")"
                StatusForm.Refresh()

                With CSIPointLoads(i)
                    ' A load whose case name cannot be resolved is skipped with no warning.
                    csi_point_load_id = FindLoadCaseIdFromName(.LoadCaseName)
                    If csi_point_load_id = Autodesk.Revit.DB.ElementId.InvalidElementId Then
                        'the loadcaseid wasn't found; don't do anything
                        Continue For
                    Else
                        revit_point_load_location = New XYZ(.X, .PointY, .PointZ)
                        revit_point_load_load = New XYZ(.Fx, .Fy, .Fz)
                        revit_point_load_moment = New XYZ(.mx, .my, .mz)
                        new_revit_point_load = PointLoad.Create(pApplication.ActiveUIDocument.Document, revit_point_load_location, revit_point_load_load, revit_point_load_moment, Nothing, Nothing)
                        ' Create is given no load case, so the case is assigned afterwards.
                        new_revit_point_load.LoadCaseId = csi_point_load_id

                        'Set the ETABS GUID if required
                        pParameter = new_revit_point_load.Parameter(RevitDBUtils.FindParameterBuiltInId("STR_LOAD_GUID"))
                        ' The GUID is written only when the load exposes the parameter and a
                        ' non-empty GUID was supplied.
                        If Not pParameter Is Nothing Then
                            If Not String.IsNullOrEmpty(.GUIDS.ETABSGUID) Then pParameter.Set(.GUIDS.ETABSGUID)
                        End If

                    End If
                End With
            Next i

        Catch exc As Exception
            AddWarning(exc.Message, 0, "add new point load")
        End Try
    End Sub

    Friend Sub ImportAddCSILineLoads(ByVal NumberLineLoads As Integer, ByVal CSILineLoads() As rvtLineLoads)
        Dim i As Integer
        Dim csi_line_load_id As ElementId
        Dim revit_line_load_i_load As XYZ
        Dim revit_line_load_j_load As XYZ
        Dim revit_line_load_i_moment As XYZ
        Dim revit_line_load_j_moment As XYZ
        Dim revit_line_load_i_location As XYZ
        Dim revit_line_load_j_location As XYZ
        Dim new_revit_line_load As LineLoad
        Dim too_small As Double
        Dim pParameter As Parameter

        'Xml data output - check if enabled
        XMLMainElementAdd("Add-New-LineLoad", "13", 0, Nothing, Nothing)

        For i = 1 To NumberLineLoads
            ' Each line load has its own Try, so one failure is reported and the loop goes on.
            Try
                'display the status
                StatusForm.lbl.Text = "Adding Line Load...(" & _
                   Trim(Str(i)) & "/" & Trim(Str(NumberLineLoads)) & ")"
                StatusForm.Refresh()

                With CSILineLoads(i)
                    csi_line_load_id = FindLoadCaseIdFromName(.LoadCaseName)
                    If csi_line_load_id = Autodesk.Revit.DB.ElementId.InvalidElementId Then
                        'the loadcaseid wasn't found; don't do anything
                        Continue For
                    Else
                        revit_line_load_i_location = New XYZ(.xi, .yi, .zi)
                        revit_line_load_i_load = New XYZ(.Fxi, .Fyi, .Fzi)
                        revit_line_load_i_moment = New XYZ(.Mxi, .Myi, .Mzi)
                        revit_line_load_j_location = New XYZ(.xj, .yj, .zj)
                        revit_line_load_j_load = New XYZ(.Fxj, .Fyj, .Fzj)
                        revit_line_load_j_moment = New XYZ(.Mxj, .Myj, .Mzj)

                        ' Only the i-end force and moment are passed to Create. The j-end vectors
                        ' are written below only when they differ from the i end by more than
                        ' too_small.
                        new_revit_line_load = LineLoad.Create(pApplication.ActiveUIDocument.Document, revit_line_load_i_location, revit_line_load_j_location, revit_line_load_i_load, revit_line_load_i_moment, Nothing, Nothing)
                        too_small = 0.0000006852177964766101
                        ' The j-end force is written when either the force or the moment varies.
                        ' The j-end moment is written only when the moment varies.
                        If Not revit_line_load_j_load.IsAlmostEqualTo(revit_line_load_i_load, too_small) Or Not revit_line_load_j_moment.IsAlmostEqualTo(revit_line_load_i_moment, too_small) Then
                            'the line load is linearly varying;  otherwise don't set the end two force/moments as
                            'they are already set by lineload.create(above)
                            new_revit_line_load.ForceVector2 = revit_line_load_j_load
                        End If
                        If Not revit_line_load_j_moment.IsAlmostEqualTo(revit_line_load_i_moment, too_small) Then
                            new_revit_line_load.MomentVector2 = revit_line_load_j_moment
                        End If

                        new_revit_line_load.LoadCaseId = csi_line_load_id

                        'Set the ETABS GUID if required
                        pParameter = new_revit_line_load.Parameter(RevitDBUtils.FindParameterBuiltInId("STR_LOAD_GUID"))
                        If Not pParameter Is Nothing Then
                            If Not String.IsNullOrEmpty(.GUIDS.ETABSGUID) Then pParameter.Set(.GUIDS.ETABSGUID)
                        End If

                    End If
                End With
            Catch exc As Exception
                AddWarning(exc.Message, 0, " add new line load")
            End Try
        Next i

    End Sub

    Friend Sub ImportAddCSIAreaLoads(ByVal NumberAreaLoads As Integer, ByVal CSIAreaLoads() As rvtAreaLoads, ByVal csiarcs() As rvtArcs)
        Dim i As Integer
        Dim NumCreated As Integer = 0

        'Xml data output - check if enabled
        XMLMainElementAdd("Add-New-AreaLoad", "14", 0, Nothing, Nothing)

        For i = 1 To NumberAreaLoads
            ' Only created loads are counted, so the label can stop short of NumberAreaLoads when
            ' some loads are skipped.
            If AddOneZENLELIXAreaLoad(CSIAreaLoads(i), csiarcs) <> Autodesk.Revit.DB.ElementId.InvalidElementId Then
                NumCreated = NumCreated + 1
                StatusForm.lbl.Text = "Adding Area Load...(" & _
                       Trim(Str(NumCreated)) & "/" & Trim(Str(NumberAreaLoads)) & ")"
                StatusForm.Refresh()
            End If

        Next i
    End Sub

    Friend Sub ImportAddCSILoadCombo(ByVal NumberRevitLoadCombos As Integer, ByVal CSILoadCombos() As rvtLoadCombos)
        Dim i As Integer
        Dim j As Integer
        Dim ListOfLoadComponents As List(Of LoadComponent)
        Dim new_load_combination As LoadCombination
        Dim new_load_usage As LoadUsage
        Dim new_load_usages As List(Of ElementId)
        Dim new_load_case_id As ElementId

        For i = 1 To NumberRevitLoadCombos
            StatusForm.lbl.Text = "Adding Load Combo...(" & _
               Trim(Str(i)) & "/" & Trim(Str(NumberRevitLoadCombos)) & ")"
            StatusForm.Refresh()
            With CSILoadCombos(i)
                Try
                    ListOfLoadComponents = New List(Of LoadComponent)
                    For j = 1 To .NumberLoadCases
                        new_load_case_id = FindLoadCaseIdFromName(.LoadCases(j))
                        If Not new_load_case_id = Autodesk.Revit.DB.ElementId.InvalidElementId Then
                            ' A case whose name cannot be resolved is left out of the combination
                            ' with no warning, and its factor is dropped.
                            ListOfLoadComponents.Add(New LoadComponent(new_load_case_id, .Factors(j)))
                        End If
                    Next j
                    ' The combination is still created when no component resolved. An exception
                    ' here becomes a warning for this combination only.
                    new_load_combination = LoadCombination.Create(pApplication.ActiveUIDocument.Document, .Name)
                    new_load_combination.SetComponents(ListOfLoadComponents)

                    ' Each combination gets a new usage named from its position. Str adds a
                    ' leading space, so i = 3 gives "CSI- 3".
                    new_load_usage = LoadUsage.Create(pApplication.ActiveUIDocument.Document, "CSI-" & Str(i))
                    new_load_usages = New List(Of ElementId) From {new_load_usage.Id}
                    new_load_combination.SetUsageIds(new_load_usages)
                Catch exc As Exception
                    AddWarning(exc.Message, 0, "add load combo '" & .Name & "'")
                End Try
            End With
        Next i
    End Sub

    Friend Function FindLoadCaseIdFromName(ByVal inName As String) As ElementId
        Dim alternateName As String

        ' The exact name is tried first, then the name with underscores read as spaces, so
        ' "DEAD_LOAD" also finds "DEAD LOAD". InvalidElementId tells callers to skip the item.
        If m_LoadCaseIds.ContainsKey(inName) Then
            Return m_LoadCaseIds(inName)
        End If

        'try again with underscores read as spaces
        alternateName = inName.Replace("_"c, " "c)
        If m_LoadCaseIds.ContainsKey(alternateName) Then
            Return m_LoadCaseIds(alternateName)
        End If

        Return Autodesk.Revit.DB.ElementId.InvalidElementId

    End Function

    Friend Function ImportAddCSIWall(ByVal AutodeskModel As S_AutoDeskModel, ByVal NumberRevitWalls As Integer, ByVal CSIWalls() As rvtWalls, ByVal csiArcs() As rvtArcs) As SortedDictionary(Of Integer, ElementId)

        'spin through all of the walls imported from CSI, creating Revit version of the wall
        'return a list which associates the CSI wall object number with the elementid of the
        'revit wall - this will be used to resolve opening relationships and is stored in
        'the returned structure

        Dim i As Integer
        Dim k As Integer 'the number of walls created thus far
        Dim createdWalls As New SortedDictionary(Of Integer, ElementId)
        Dim num_walls As Integer = 0
        Dim new_wall_element_id As ElementId

        'Xml data output - check if enabled
        XMLMainElementAdd("Add-New-Wall", "9", 0, Nothing, Nothing)

        'count up the number of walls we are processing in this call;
        'used to report progress
        For i = 1 To NumberRevitWalls
            'Is wall
            If CSIWalls(i).isOpeningProp = False Then
                num_walls = num_walls + 1
            End If
        Next i

        ' The first pass counted only real walls, so k runs from 1 to num_walls. Openings are left
        ' to ImportAddCSIWallOpenings.
        k = 0
        For i = 1 To NumberRevitWalls
            If CSIWalls(i).isOpeningProp Then
                'only want to process regular walls at this point
                Continue For
            End If
            'Is wall
            'increment counters for processed walls, then show progress
            'setup status form message for progress
            k = k + 1
            StatusForm.lbl.Text = "Adding Wall...(" & _
                Trim(Str(k)) & "/" & Trim(Str(num_walls)) & ")"
            StatusForm.Refresh()

            ' Each wall has its own Try, so one failure gives a warning and the loop goes on.
            Try
                new_wall_element_id = AddOneCSIWall(AutodeskModel, CSIWalls(i), csiArcs, i)
                ' Keys are the 1-based CSIWalls index, matched later to the host index found for
                ' each opening. Walls that were not created get no entry.
                If new_wall_element_id <> Autodesk.Revit.DB.ElementId.InvalidElementId Then createdWalls(i) = new_wall_element_id
            Catch exc As Exception
                AddWarning(exc.Message, 0, "add new wall")
            End Try
        Next i

        'Return a pointer to all of the new walls
        Return createdWalls

    End Function

    Friend Function AddOneCSIWall(ByVal AutodeskModel As S_AutoDeskModel, ByVal CSIWall As rvtWalls, ByVal csiArcs() As rvtArcs, ByVal i As Integer) As ElementId

        Dim zMax As Double
        Dim zMin As Double
        Dim zClosestToMin As Double
        Dim zClosestToMax As Double
        Dim wall_start_level As Level
        Dim wall_end_level As Level
        Dim wall_type As WallType
        Dim new_wall As Wall
        Dim new_base_line As Line
        Dim new_base_arc As Arc
        Dim new_wall_line_list As List(Of Curve)
        Dim too_small As Double
        Try
            'check if the wall has enough points to form a wall (i.e. a...triangle) if not then do nothing
            If CSIWall.NumberPoints < 3 Then
                ' Fewer than three points cannot bound an area.
                Return Autodesk.Revit.DB.ElementId.InvalidElementId
            End If


            'look for a walltype that will be created - this is required for the creation of a wall
            wall_type = Nothing
            If AvailableWallTypes IsNot Nothing Then
                ' SortedDictionary enumerates in key order, so every wall gets the type whose name
                ' sorts first. With no types, every wall is skipped without a warning.
                If AvailableWallTypes.Count > 0 Then wall_type = AvailableWallTypes.First.Value
            End If
            If wall_type Is Nothing Then
                Return Autodesk.Revit.DB.ElementId.InvalidElementId
            End If

            'walls less than 1.25 inch high are not imported
            too_small = 0.10416666666666667

            CSIWall.GetMinMaxElevations(zMin, zMax, zClosestToMin, zClosestToMax)
            ' The limit 0.10416... is 1.25 / 12, the 1.25 inch limit expressed in feet, which is
            ' Revit's internal length unit.
            If System.Math.Abs(zMin - zMax) < too_small Then
                AddWarning("", 0, "Wall less than 1.25 inch in height not imported")
                Return Autodesk.Revit.DB.ElementId.InvalidElementId
            End If
            wall_start_level = GetStoryLevelForSAPImport(zMin, True)
            wall_end_level = GetStoryLevelForSAPImport(zMax, True)
            If wall_start_level Is Nothing Or wall_end_level Is Nothing Then
                'it's likely that zMin and zMax aren't the top and bottom
                'of a slanted wall - nonetheless, need a default level 
                'for now to create a wall
                Return Autodesk.Revit.DB.ElementId.InvalidElementId
            End If

            new_wall = Nothing
            'Create a non-slanted wall
            If CSIWall.isRectangularWall Then
                ' Line-based walls start on wall_start_level, and the True argument makes them
                ' structural.
                new_base_line = CreateRectangularWallBaseLine(CSIWall)
                If new_base_line IsNot Nothing Then
                    new_wall = Wall.Create(pApplication.ActiveUIDocument.Document, new_base_line, wall_start_level.Id, True)
                End If

            ElseIf EXRFileVersionNumber >= 5 And CSIWall.isArcWall Then
                ' Arc walls take this branch only for files of version 5 or later. In older files
                ' they fall through to the branches below.
                new_base_arc = CreateWallBaseArc(CSIWall, csiArcs)
                'only create the new wall if a base arc could be made
                If new_base_arc IsNot Nothing Then
                    new_wall = Wall.Create(pApplication.ActiveUIDocument.Document, new_base_arc, wall_start_level.Id, True)
                End If

            ElseIf CSIWall.isVerticalWall = False Then
                'this is some kind of slanted wall - not handled in this version
                AddWarning("", 0, "Slanted wall(s) not imported")

            ElseIf CSIWall.NumberPoints = 4 And Not CSIWall.isArcWall Or EXRFileVersionNumber >= 4 Then
                'probably a quadrilateral or a newer file version that supports extended walls
                new_wall_line_list = CreatePolygonalWallCurves(CSIWall)
                ' And binds tighter than Or, so this branch runs for four-point walls that are not
                ' arcs, or for any vertical wall in a version 4 or later file. A profile wall is
                ' created here without a level argument.
                new_wall = Wall.Create(pApplication.ActiveUIDocument.Document, new_wall_line_list, True)
            End If
            ' This is reached when no branch applied or the geometry could not be built, for
            ' example a rectangular wall whose ends lie within 0.01.
            If new_wall Is Nothing Then
                Return Autodesk.Revit.DB.ElementId.InvalidElementId
            End If

            ' Wall.Create fixes at most a base level, so the base and top are adjusted here toward
            ' the zMin to zMax range that the levels were chosen from.
            SetNewWallBaseOffset(new_wall, wall_start_level, zMin, zClosestToMin)
            'if there is no assigned top level for the wall, want to make the top of the wall a specific dimension
            'from the bottom level;  this is a wall created relative to a "FLOOR"  - if the top of the wall 
            'is specifically assigned, then, vertically, its not "floating"
            SetNewWallTopOffset(new_wall, wall_end_level, zMin, zMax, zClosestToMax)

            'Calculate and set the wall thickness and strucutral material.

            UpdateWallThicknessAndSection(AutodeskModel, new_wall, CSIWall, False)

            'Set the ETABS GUID if required
            If Not String.IsNullOrEmpty(CSIWall.GUIDS.ETABSGUID) Then
                ' The ETABS GUID is written only when one was supplied. The SAP2000 Name below is
                ' written on every created wall.
                RevitDBUtils.AssignSharedParameter2(new_wall, "ETABS GUID", CSIWall.GUIDS.ETABSGUID)
            End If

            'Set the SAP2000 name
            RevitDBUtils.AssignSharedParameter2(new_wall, "SAP2000 Name", CSIWall.Name)

            Return new_wall.Id

        Catch exc As Exception
            AddWarning(exc.Message, 0, "add new wall")
            Return Autodesk.Revit.DB.ElementId.InvalidElementId
        End Try

    End Function

    Private Function CreateRectangularWallBaseLine(ByVal CSIWall As rvtWalls) As Line
        Dim new_base_line_start As XYZ
        Dim new_base_line_end As XYZ
        Dim new_baseLine As Line

        'get the start and end of the line and make sure they are not the same point
        new_base_line_start = CSIWall.rectangularWallStartPoint
        new_base_line_end = CSIWall.rectangularWallEndPoint
        ' Line.CreateBound throws for points closer than the shortest curve Revit allows.
        ' Returning Nothing for coincident ends makes the caller skip the wall instead.
        If ZenleLixXRevitGeom.SameDBXYZs(new_base_line_start, new_base_line_end, 0.01) Then
            Return Nothing
        End If

        'create a line between the start and end points
        new_baseLine = Line.CreateBound(new_base_line_start, new_base_line_end)

        Return new_baseLine

    End Function

    Friend Function CreateWallBaseArc(ByVal CSIWall As rvtWalls, ByVal csiArcs() As rvtArcs) As Arc

        Dim new_base_arc_start As XYZ
        Dim new_base_arc_end As XYZ
        Dim new_base_arc_inter As XYZ
        Dim rvtWallArc As rvtArcs
        Dim new_base_arc As Arc

        'get the arc index with the lowest z value for the wall
        Dim arcIndex As Integer = CSIWall.lowestArcNo
        ' A lowestArcNo of 0 means the wall has no arc. csiArcs is indexed from 1.
        If arcIndex = 0 Then Return Nothing

        rvtWallArc = csiArcs(arcIndex)

        'get the start, end and intermediate points of the arc
        new_base_arc_start = rvtWallArc.StartPoint
        new_base_arc_end = rvtWallArc.EndPoint
        new_base_arc_inter = rvtWallArc.IntermediatePoint
        ' Arc.Create takes both ends first and then a point that lies on the arc.
        new_base_arc = Arc.Create(new_base_arc_start, new_base_arc_end, new_base_arc_inter)

        Return new_base_arc

    End Function
    Private Function CreatePolygonalWallCurves(ByVal CSIWall As rvtWalls) As List(Of Curve)

        Dim line_element As List(Of Curve) = New List(Of Curve)
        Dim num_points As Integer
        Dim k As Integer
        Dim l As Integer
        Dim m As Integer
        Dim start_point As XYZ
        Dim end_point As XYZ
        Dim line_segment As Line

        ' Points are 1-based. At k = 0 the closing side runs from the last point back to point 1,
        ' so a four-point wall gives the sides 4→1, 1→2, 2→3 and 3→4.
        num_points = CSIWall.NumberPoints

        'create a "line" for each side of the polygon - and put it in an element array structure
        For k = 0 To num_points - 1
            If k = 0 Then
                'account for the need to construct a line from the first to the last point when
                'processing the first side of the polygon
                l = num_points
            Else
                l = k
            End If
            m = k + 1

            start_point = New XYZ(CSIWall.X(l), CSIWall.PointY(l), CSIWall.PointZ(l))
            end_point = New XYZ(CSIWall.X(m), CSIWall.PointY(m), CSIWall.PointZ(m))
            ' Sides shorter than 0.01 are dropped rather than passed to Line.CreateBound.
            If Not ZenleLixXRevitGeom.SameDBXYZs(start_point, end_point, 0.01) Then
                line_segment = Line.CreateBound(start_point, end_point)
                line_element.Add(line_segment)
            End If

        Next k

        'Return a pointer to a list of curves
        Return line_element

    End Function

    Private Sub SetNewWallBaseOffset(ByVal newWall As Wall, ByVal lowerLevel As Level, ByVal zMin As Double, ByVal zClosestToMin As Double)
        Dim FParameter As Parameter
        Dim FParameter2 As Parameter
        Dim ElementIdCurrentBaseLevel As ElementId
        Dim CurrentBaseOffset As Double
        Dim baseOffsetAtZClosestToMin As Double

        ' This is the offset of the lowest point above lowerLevel. With the level at 10 and zMin
        ' at 12 it is 2.
        CurrentBaseOffset = zMin - lowerLevel.Elevation
        baseOffsetAtZClosestToMin = zClosestToMin - lowerLevel.Elevation

        'get the parameter for the base constraint (level at the base of the wall)
        FParameter = newWall.Parameter(BuiltInParameter.WALL_BASE_CONSTRAINT)

        ' If any of the three distances is within 0.01, the base is set to lowerLevel with
        ' CurrentBaseOffset. Otherwise the base constraint is cleared and no base offset is
        ' written.
        If Math.Abs(zMin - zClosestToMin) < 0.01 Or _
            Math.Abs(CurrentBaseOffset) < 0.01 Or _
            Math.Abs(baseOffsetAtZClosestToMin) < 0.01 Then
            'in this case where the wall is sloped, we want to use
            'a slightly different approach to setting the wall constraints
            'because what we are to do in those cases is set the wall constraints
            'at the lower and (respectively) the upper levels of the slanted wall
            'rather than setting a specific offset from a designated level as is used
            'for regular walls.
            If Not FParameter Is Nothing Then
                'how it worked before  - a wall is really only "attached" to one level and that level exactly at the base unless
                'the base is INVALID - i.e. unassigned - the lower element id is the "right parameter"
                ElementIdCurrentBaseLevel = FParameter.AsElementId
                If Not ElementIdCurrentBaseLevel = lowerLevel.Id Then FParameter.Set(lowerLevel.Id)
            End If
            FParameter2 = newWall.Parameter(BuiltInParameter.WALL_BASE_OFFSET)
            If Not FParameter2 Is Nothing Then
                If Math.Abs(FParameter2.AsDouble - CurrentBaseOffset) > 0.01 Then FParameter2.Set(CurrentBaseOffset)
            End If
        Else

            If Not FParameter Is Nothing Then
                ElementIdCurrentBaseLevel = FParameter.AsElementId
                'what we want is for the base level to be unassigned - in which case the offset of the base is that which is
                'appropriate for the lower level of the wall - which is likely not the nearest level to the calculated zMin
                If Not ElementIdCurrentBaseLevel = Autodesk.Revit.DB.ElementId.InvalidElementId Then FParameter.Set(Autodesk.Revit.DB.ElementId.InvalidElementId)
            End If

        End If

    End Sub

    Private Sub SetNewWallTopOffset(ByVal newWall As Wall, ByVal upperLevel As Level, ByVal zMin As Double, ByVal zMax As Double, ByVal zClosestToMax As Double)
        Dim FParameter As Parameter
        Dim FParameter2 As Parameter
        Dim FParameter3 As Parameter
        Dim ElementIdCurrentTopLevel As ElementId
        Dim CurrentBaseOffset As Double
        Dim wallHeight As Double
        Dim topOffsetAtZClosestToMax As Double

        ' This holds the offset of the top above upperLevel. With the level at 20 and zMax at 22
        ' it is 2.
        CurrentBaseOffset = zMax - upperLevel.Elevation
        'the top of slanted walls are not likely to be flat
        'so try to get the wall to fit; try to match up the top 
        'of the wall from the selected level to the highest point on 
        'slanted wall in relation to that level
        topOffsetAtZClosestToMax = upperLevel.Elevation - zClosestToMax

        'get the parameters for Top Constraint (level to which wall is attached) and 
        'Top Offset - offset from that level for the top of the wall from that specific level identified by the level 
        'currently identified in the Top Constraint 
        FParameter = newWall.Parameter(BuiltInParameter.WALL_HEIGHT_TYPE)

        ' WALL_HEIGHT_TYPE holds the top constraint level. If any of the three distances is within
        ' 0.01, the top is tied to upperLevel with an offset. Otherwise the top constraint is
        ' cleared and the wall gets a fixed unconnected height.
        If Math.Abs(zMax - zClosestToMax) < 0.01 Or _
           Math.Abs(CurrentBaseOffset) < 0.01 Or _
           Math.Abs(topOffsetAtZClosestToMax) < 0.01 Then
            'in this case where the wall is sloped, we want to use
            'a slightly different approach to setting the wall constraints
            'because what we are to do in those cases is set the wall constraints
            'at the lower and (respectively) the upper levels of the slanted wall
            'rather than setting a specific offset from a designated level as is used
            'for regular walls.

            'retrieve the current parameter for the top level
            If Not FParameter Is Nothing Then
                ElementIdCurrentTopLevel = FParameter.AsElementId
                'how it worked before  - a wall is really only "attached" to one level and that level exactly at the base unless
                'the base is INVALID - i.e. unassigned - the lower element id is the "right parameter"
                If Not ElementIdCurrentTopLevel = upperLevel.Id Then FParameter.Set(upperLevel.Id)
            End If
            FParameter2 = newWall.Parameter(BuiltInParameter.WALL_TOP_OFFSET)
            If Not FParameter2 Is Nothing Then
                ' The offset is written only when it differs by more than 0.01, which leaves an
                ' already matching value alone.
                If Math.Abs(FParameter2.AsDouble - CurrentBaseOffset) > 0.01 Then FParameter2.Set(CurrentBaseOffset)
            End If
        Else

            'retrieve the current parameter for the top level
            If Not FParameter Is Nothing Then
                ElementIdCurrentTopLevel = FParameter.AsElementId
                'how it worked before  - a wall is really only "attached" to one level and that level exactly at the base unless
                'the base is INVALID - i.e. unassigned - the lower element id is the "right parameter"
                If Not ElementIdCurrentTopLevel = Autodesk.Revit.DB.ElementId.InvalidElementId Then
                    ' The height is written only inside this branch. A wall whose top constraint
                    ' was already unset keeps the height it was created with.
                    FParameter.Set(Autodesk.Revit.DB.ElementId.InvalidElementId)
                    'now that this the constraint on "top" is no longer set, reassign the fixed height of the wall
                    FParameter3 = newWall.Parameter(BuiltInParameter.WALL_USER_HEIGHT_PARAM)
                    If Not FParameter3 Is Nothing Then
                        ' The height spans the full wall extent. With zMin at 12 and zMax at 22 it
                        ' is 10.
                        wallHeight = zMax - zMin
                        If Math.Abs(FParameter3.AsDouble - wallHeight) > 0.01 Then FParameter3.Set(wallHeight)
                    End If
                End If
            End If
        End If

    End Sub

    Friend Function ImportAddCSIWallOpenings(ByVal NumberRevitWalls As Integer, ByVal CSIWalls() As rvtWalls, ByVal walls As SortedDictionary(Of Integer, ElementId)) As Boolean

        Dim i As Integer
        Dim WallLimits() As udtObjectLimit
        Dim j As Integer 'num walls processed so far - used to display progress
        Dim num_wall_openings As Integer = 0

        'Xml data output - check if enabled
        XMLMainElementAdd("Add-New-Wall", "9", 0, Nothing, Nothing)

        'count up the number of openings we are processing in this call;
        'used to report progress. Also fill in the limits array used to
        'find the wall that hosts each opening
        ReDim WallLimits(NumberRevitWalls)

        ' ReDim gives indices 0 to NumberRevitWalls, and slot 0 stays unset because wall indices
        ' start at 1. Limits are filled for every entry, openings included, so the array passed to
        ' FindOpeningParentArea covers both.
        For i = 1 To NumberRevitWalls
            WallLimits(i) = ZenleLixXRevitGeom.FillLimit(CSIWalls(i).NumberPoints, CSIWalls(i).X, CSIWalls(i).PointY, CSIWalls(i).PointZ)

            'This is an Opening;, so don't create anything new 
            If CSIWalls(i).isOpeningProp Then
                num_wall_openings = num_wall_openings + 1
            End If

        Next i

        j = 0
        For i = 1 To NumberRevitWalls
            'Is opening ?
            If CSIWalls(i).isOpeningProp Then
                'need to define a level and use the level/z value combination for openings
                'as a way to identify the root area on which the opening should be implemented
                AddOneCSIWallOpening(CSIWalls(i), i, NumberRevitWalls, walls, WallLimits)

                ' The counter advances even when no opening is created, so the label always
                ' reaches num_wall_openings.
                j = j + 1
                StatusForm.lbl.Text = "Adding Wall ...(" & _
                    Trim(Str(j)) & "/" & num_wall_openings.ToString() & ")"
                StatusForm.Refresh()
            End If
        Next i

        ' Always returns True. Failures surface only as warnings from AddOneCSIWallOpening.
        Return True

    End Function

    Friend Function AddOneCSIWallOpening(ByVal CSIWall As rvtWalls, ByVal i As Integer, ByVal NumberRevitWalls As Integer, ByVal walls As SortedDictionary(Of Integer, ElementId), ByVal WallLimits() As udtObjectLimit) As ElementId
        Dim x2 As Double = 0 'need to initialize these values because
        Dim y2 As Double = 0 'they do not necessarily gets set in the code below
        Dim z2 As Double = 0 'Depending on the 1001-1004 logic
        Dim StartPoint As XYZ
        Dim EndPoint As XYZ
        Dim NewOpening As Opening
        Dim number_of_wall_points As Integer
        Dim openingHostIndex As Integer
        Dim openingHostWall As Wall

        Try
            'inhibit processing for walls with more than four (4) points
            number_of_wall_points = CSIWall.NumberPoints
            ' Only four-point openings are handled. Any other count returns InvalidElementId
            ' without a warning.
            If number_of_wall_points <> 4 Then
                Return Autodesk.Revit.DB.ElementId.InvalidElementId
            End If

            ' The host index is a 1-based position in CSIWalls, the same key that ImportAddCSIWall
            ' uses in the dictionary it returns.
            openingHostIndex = FindOpeningParentArea(i, NumberRevitWalls, WallLimits)
            'The hostAreaPtr is a handle to a walls object;   it may not be set if no
            'lofts were imported first or if a host object can't be found in the first place
            If openingHostIndex = 0 OrElse Not walls.ContainsKey(openingHostIndex) Then
                ' Index 0 means no host was found. A missing key means the host wall was skipped
                ' or failed in ImportAddCSIWall, so walls must be imported before their openings.
                Return Autodesk.Revit.DB.ElementId.InvalidElementId
            End If

            'take the X,Y and Z values from SAP into other variables;
            Dim sapId_1_x As Double = CSIWall.X(1)
            Dim sapId_1_y As Double = CSIWall.PointY(1)
            Dim sapId_1_z As Double = CSIWall.PointZ(1)
            Dim sapId_2_x As Double = CSIWall.X(2)
            Dim sapId_2_y As Double = CSIWall.PointY(2)
            Dim sapId_2_z As Double = CSIWall.PointZ(2)
            Dim sapId_3_x As Double = CSIWall.X(3)
            Dim sapId_3_y As Double = CSIWall.PointY(3)
            Dim sapId_3_z As Double = CSIWall.PointZ(3)
            Dim sapId_4_x As Double = CSIWall.X(4)
            Dim sapId_4_y As Double = CSIWall.PointY(4)
            Dim sapId_4_z As Double = CSIWall.PointZ(4)

            'Check to see if the two lower points have the same Z value;
            'and, if one of them has a separate Z value from the bottom two
            'assume it is a rectangular opening (point 3 & 4 are on the top) 
            'in revit, always want to draw a opening from the upper left corner to the
            'bottom right corner; in SAP, you always draw the wall from point1 to point2 and,
            'thus, are always drawing your openings from the bottom to the top of the wall;
            'if the bottom two have the same Z values (Z1=Z2), then draw opening from x1, y1,Z1
            'to x3,y3,z3; - otherwise, draw it from x1,y1,z1 to x4,y4,z4
            If Math.Abs(sapId_1_z - sapId_2_z) > 0.008333333333333333 And _
               (Math.Abs(sapId_1_x - sapId_2_x) > 0.008333333333333333 Or _
                Math.Abs(sapId_1_y - sapId_2_y) > 0.008333333333333333) Then

                x2 = sapId_2_x
                y2 = sapId_2_y
                z2 = sapId_2_z

            ElseIf Math.Abs(sapId_1_z - sapId_3_z) > 0.008333333333333333 And _
                   (Math.Abs(sapId_1_x - sapId_3_x) > 0.008333333333333333 Or _
                    Math.Abs(sapId_1_y - sapId_3_y) > 0.008333333333333333) Then

                x2 = sapId_3_x
                y2 = sapId_3_y
                z2 = sapId_3_z

            ElseIf Math.Abs(sapId_1_z - sapId_4_z) > 0.008333333333333333 And _
                   (Math.Abs(sapId_1_x - sapId_4_x) > 0.008333333333333333 Or _
                    Math.Abs(sapId_1_y - sapId_4_y) > 0.008333333333333333) Then

                x2 = sapId_4_x
                y2 = sapId_4_y
                z2 = sapId_4_z

            Else
                ' No corner qualifies when the opening has no height or no width, so no opening is
                ' made.
                Return Autodesk.Revit.DB.ElementId.InvalidElementId
            End If

            ' StartPoint is always point 1. EndPoint is the first of points 2, 3 and 4 that
            ' differs from point 1 both in height and in plan by more than the tolerance, which
            ' makes it the corner diagonally across from point 1. For points (0,0,0), (5,0,0),
            ' (5,0,8) and (0,0,8), point 2 is level with point 1 and is passed over, so the
            ' opening runs from (0,0,0) to (5,0,8).
            StartPoint = New XYZ(sapId_1_x, sapId_1_y, sapId_1_z)
            EndPoint = New XYZ(x2, y2, z2)

            'strict wall assignments to walls
            'try setting the Wall as the host or "owner" of the Opening;

            'add the opening to the wall..
            openingHostWall = TryCast(pApplication.ActiveUIDocument.Document.GetElement(walls(openingHostIndex)), Wall)
            ' NewOpening takes the host wall and two opposite corners of a rectangle in the plane
            ' of that wall.
            NewOpening = pApplication.ActiveUIDocument.Document.Create.NewOpening(openingHostWall, StartPoint, EndPoint)
            If Not NewOpening Is Nothing Then
                'add the stored ETABS guid
                If Not String.IsNullOrEmpty(CSIWall.GUIDS.ETABSGUID) Then
                    ' A failure to store the GUID gives its own warning and does not remove the
                    ' opening just created.
                    Try
                        Dim efsField As Autodesk.Revit.DB.ExtensibleStorage.Entity = RevitDBUtils.MakeGuidEntity(CSIWall.GUIDS.ETABSGUID)
                        If Not efsField Is Nothing Then NewOpening.SetEntity(efsField)
                    Catch exc As Exception
                        AddWarning(exc.Message, 0, "store new wall opening ETABS Guid")
                    End Try
                End If
            End If


            Return NewOpening.Id

        Catch exc As Exception
            AddWarning(exc.Message, 0, "create new wall opening")
            Return Autodesk.Revit.DB.ElementId.InvalidElementId
        End Try

    End Function

End Module
