' Builds the per-category record arrays that the export fills, and fills the load part of them
' from Revit elements. InitializeForMaxNumberOfEntities sizes each 1-based module array from its
' MaxRevit* limit and resets the matching NumberRevitProject* counter to zero. Each ExportOne*
' function then adds an XML main element, moves its counter up by one and fills that slot, so the
' arrays must be sized before any export call. FindNumberOfEntities counts elements by kind,
' including the line segments that analytical framing will export. Progress is written to fixed
' rows of sForm.lstActivity, one row per load kind.
Option Explicit On
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI

Partial Module modExport

#Region " Revit Variables"


#End Region


#Region " General Building Information Exports"

    ''' <summary>
    ''' Sizes every record array and empties the counters, so it must run before the ExportOne*
    ''' functions write into slot 1 onward. ReDim without Preserve drops any records from an earlier
    ''' run.
    ''' </summary>
    Private Sub InitializeForMaxNumberOfEntities()

        Dim J As Integer

        '' Define the Revit type variables to maximum number of entries
        If MaxRevitLevels > 0 Then
            ' Bounds 0 to MaxRevitLevels; the loops below and the exporters use indexes 1 through
            ' the maximum, so slot 0 is left unused.
            ReDim RevitProjectLevels(MaxRevitLevels)
            For J = 1 To MaxRevitLevels
                ' String fields start as Nothing, so both GUIDs are set to empty text for each
                ' slot that can be filled.
                RevitProjectLevels(J).GUIDS.ETABSGUID = ""
                RevitProjectLevels(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ' With a maximum of zero or less the array still gets bounds 0 to 1, so index 1 exists
            ' even when nothing is expected.
            ReDim RevitProjectLevels(1)
        End If

        If MaxRevitLines > 0 Then
            ReDim RevitProjectLines(MaxRevitLines)
            For J = 1 To MaxRevitLines
                RevitProjectLines(J).GUIDS.ETABSGUID = ""
                RevitProjectLines(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectLines(1)
        End If
        If MaxRevitWalls > 0 Then
            ReDim RevitProjectWalls(MaxRevitWalls)
            For J = 1 To MaxRevitWalls
                RevitProjectWalls(J).GUIDS.ETABSGUID = ""
                RevitProjectWalls(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectWalls(1)
        End If
        If MaxRevitGrids > 0 Then
            ReDim RevitProjectGrids(MaxRevitGrids)
            For J = 1 To MaxRevitGrids
                RevitProjectGrids(J).GUIDS.ETABSGUID = ""
                RevitProjectGrids(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectGrids(1)
        End If
        If MaxRevitFloors > 0 Then
            ReDim RevitProjectFloors(MaxRevitFloors)
            For J = 1 To MaxRevitFloors
                RevitProjectFloors(J).GUIDS.ETABSGUID = ""
                RevitProjectFloors(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectFloors(1)
        End If
        If MaxRevitFootings > 0 Then
            ReDim RevitProjectFootings(MaxRevitFootings)
            For J = 1 To MaxRevitFootings
                RevitProjectFootings(J).GUIDS.ETABSGUID = ""
                RevitProjectFootings(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectFootings(1)
        End If
        ' Arcs are only sized here; their slots get no GUID reset.
        If MaxRevitArcs > 0 Then
            ReDim RevitProjectArcs(MaxRevitArcs)
        Else
            ReDim RevitProjectArcs(1)
        End If
        '*****************************
        If MaxRevitLoadCases > 0 Then
            ReDim RevitProjectLoadCases(MaxRevitLoadCases)
            For J = 1 To MaxRevitLoadCases
                RevitProjectLoadCases(J).GUIDS.ETABSGUID = ""
                RevitProjectLoadCases(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectLoadCases(1)
        End If
        If MaxRevitPointLoads > 0 Then
            ReDim RevitProjectPointLoads(MaxRevitPointLoads)
            For J = 1 To MaxRevitPointLoads
                RevitProjectPointLoads(J).GUIDS.ETABSGUID = ""
                RevitProjectPointLoads(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectPointLoads(1)
        End If

        If MaxRevitLineLoads > 0 Then
            ReDim RevitProjectLineLoads(MaxRevitLineLoads)
            For J = 1 To MaxRevitLineLoads
                RevitProjectLineLoads(J).GUIDS.ETABSGUID = ""
                RevitProjectLineLoads(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectLineLoads(1)
        End If
        If MaxRevitAreaLoads > 0 Then
            ReDim RevitProjectAreaLoads(MaxRevitAreaLoads)
            For J = 1 To MaxRevitAreaLoads
                RevitProjectAreaLoads(J).GUIDS.ETABSGUID = ""
                RevitProjectAreaLoads(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectAreaLoads(1)
        End If
        If MaxRevitLoadCombos > 0 Then
            ReDim RevitProjectLoadCombos(MaxRevitLoadCombos)
            For J = 1 To MaxRevitLoadCombos
                RevitProjectLoadCombos(J).GUIDS.ETABSGUID = ""
                RevitProjectLoadCombos(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectLoadCombos(1)
        End If
        If MaxRevitMaterials > 0 Then
            ReDim RevitProjectMaterials(MaxRevitMaterials)
            For J = 1 To MaxRevitMaterials
                RevitProjectMaterials(J).GUIDS.ETABSGUID = ""
                RevitProjectMaterials(J).GUIDS.RevitGUID = ""
            Next J
        Else
            ReDim RevitProjectMaterials(1)
        End If
        '*******************************************************************************
        ' Re-initialize the Revit counters
        NumberRevitProjectArcs = 0
        ' Zero counters make the next exporter write to slot 1, because each one adds 1 before it
        ' uses the counter as an index.
        NumberRevitProjectLevels = 0
        NumberRevitProjectLines = 0
        NumberRevitProjectWalls = 0
        NumberRevitProjectGrids = 0
        NumberRevitProjectFloors = 0
        NumberRevitProjectFootings = 0
        NumberRevitProjectMaterials = 0
        '*****************************
        NumberRevitProjectLoadCases = 0
        NumberRevitProjectPointLoads = 0
        NumberRevitProjectLineLoads = 0
        NumberRevitProjectAreaLoads = 0
        NumberRevitProjectLoadCombos = 0

    End Sub


    ''' <summary>
    ''' Counts the elements by kind and returns the totals through the ByRef arguments. Walls,
    ''' floors and structural family instances count only when they have an analytical model.
    ''' Columns, beams and braces also add their export segments to NoLines. On an exception a
    ''' message box is shown, and the counts keep whatever they had reached.
    ''' </summary>
    Friend Sub FindNumberOfEntities(ByVal elements As ICollection(Of ElementId), _
                             ByRef NoLevels As Integer, _
                             ByRef NoGrids As Integer, _
                             ByRef NoWalls As Integer, _
                             ByRef NoFloors As Integer, _
                             ByRef NoOpenings As Integer, _
                             ByRef NoLines As Integer, _
                             ByRef NoColumns As Integer, _
                             ByRef NoBeams As Integer, _
                             ByRef NoBraces As Integer, _
                             ByRef NoFootings As Integer, _
                             ByRef NoLoadCases As Integer, _
                             ByRef NoLoadCombos As Integer, _
                             ByRef NoPointLoads As Integer, _
                             ByRef NoLineLoads As Integer, _
                             ByRef NoAreaLoads As Integer, _
                             ByRef NoMaterials As Integer)

        ' All outputs start at zero, so values the caller passes in never carry into the totals.
        NoLevels = 0
        NoWalls = 0
        NoGrids = 0
        NoFloors = 0
        NoOpenings = 0
        NoLines = 0
        NoColumns = 0
        NoBeams = 0
        NoBraces = 0
        NoFootings = 0
        NoLoadCases = 0
        NoLoadCombos = 0
        NoPointLoads = 0
        NoLineLoads = 0
        NoAreaLoads = 0
        NoMaterials = 0
        NoFootings = 0
        Dim Doc As Document

        ' Ids are resolved against the active document, so the collection must come from that
        ' document.
        Doc = pApplication.ActiveUIDocument.Document

        Dim anModel As AnalyticalModel
        Dim J As Integer

        Try


            For Each EID As ElementId In elements
                Dim Ele As Element = Doc.GetElement(EID)

                J += 1
                ' The progress row is refreshed on the first element and on every 25th, for
                ' example 1, 25, 50, so redraws stay rare on large models.
                If J = 1 Or J Mod 25 = 0 Then
                    If Not sForm Is Nothing Then
                        sForm.lstActivity.Items(1) = "Counting entities..." & Trim(Str(J))
                        sForm.lstActivity.Refresh()
                    End If
                End If

                ' The ElseIf chain puts each element in at most one count. An id that resolves to
                ' Nothing passes no TypeOf test and is skipped.
                If TypeOf Ele Is Level Then
                    NoLevels += 1
                ElseIf TypeOf Ele Is Wall Then
                    Dim aWall As Wall = CType(Ele, Wall)

                    anModel = aWall.GetAnalyticalModel
                    If Not anModel Is Nothing Then
                        NoWalls += 1
                    End If
                ElseIf TypeOf Ele Is Grid Then
                    NoGrids += 1
                ElseIf TypeOf Ele Is Floor Then
                    Dim aFloor As Floor = CType(Ele, Floor)
                    anModel = aFloor.GetAnalyticalModel
                    If Not anModel Is Nothing Then NoFloors += 1
                ElseIf TypeOf Ele Is Opening Then
                    NoOpenings += 1
                ElseIf TypeOf Ele Is FamilyInstance Then
                    Dim fam As FamilyInstance = CType(Ele, FamilyInstance)
                    anModel = fam.GetAnalyticalModel
                    ' Instances with no analytical model jump to label 10 and are left out of
                    ' every count, footings included.
                    If anModel Is Nothing Then GoTo 10
                    Select Case fam.StructuralType

                        Case StructuralType.Column
                            NoColumns += 1
                            ' One column can stand for several lines: a curved column whose
                            ' tessellation gives 6 points adds 5 to NoLines.
                            NoLines += CountStructuralMemberExportLines(anModel)

                        Case StructuralType.Beam
                            NoBeams += 1
                            NoLines += CountStructuralMemberExportLines(anModel)

                        Case StructuralType.Brace
                            NoBraces += 1
                            NoLines += CountStructuralMemberExportLines(anModel)
                        Case StructuralType.Footing
                            ' Footings add nothing to NoLines.
                            NoFootings += 1
                    End Select
                ElseIf TypeOf Ele Is LoadCase Then
                    NoLoadCases += 1
                ElseIf TypeOf Ele Is LoadCombination Then
                    NoLoadCombos += 1
                ElseIf TypeOf Ele Is PointLoad Then
                    NoPointLoads += 1
                ElseIf TypeOf Ele Is LineLoad Then
                    NoLineLoads += 1
                ElseIf TypeOf Ele Is AreaLoad Then
                    NoAreaLoads += 1
                ElseIf TypeOf Ele Is Material Then
                    NoMaterials += 1

                End If
10:
            Next
            Return
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of straight segments one analytical member becomes on export. A single
    ''' Line gives 1. Any other single curve gives its tessellated point count minus 1, and several
    ''' active curves give the sum of that over each curve. When the raw curves are exactly one Arc,
    ''' that arc is tessellated in place of the active curves.
    ''' </summary>
    Private Function CountStructuralMemberExportLines(ByVal model As AnalyticalModel) As Integer
        Dim N As Integer

        Dim curves As IList(Of Curve) = _
          model.GetCurves(AnalyticalCurveType.ActiveCurves)

        Dim arcs As IList(Of Curve) = _
          model.GetCurves(AnalyticalCurveType.RawCurves)

        ' Checked against the raw curves, not the active ones, so a member drawn as an arc is
        ' still treated as an arc.
        Dim isArc As Boolean = _
          (Not arcs Is Nothing) _
          AndAlso (1 = arcs.Count) _
          AndAlso (TypeOf arcs.Item(0) Is Arc)

        ' A member with no active curves exports no lines.
        If curves Is Nothing OrElse curves.Count = 0 Then Return 0

        N = 0
        ' Example: two active Lines, each tessellating to 2 points, give (2-1)+(2-1) = 2.
        If ((curves.Count > 1) And Not isArc) Then
            For Each thisCurve As Curve In curves
                Dim points As List(Of XYZ) = New List(Of XYZ)(thisCurve.Tessellate)
                N += points.Count - 1
            Next
        Else
            Dim firstCurve As Curve = curves.Item(0)
            If (TypeOf firstCurve Is Line) And Not isArc Then
                N += 1
            ElseIf isArc Then
                ' An arc whose tessellation returns 9 points counts as 8 segments.
                Dim points As List(Of XYZ) = New List(Of XYZ)(arcs.Item(0).Tessellate)
                N += points.Count - 1

            Else
                Dim points As List(Of XYZ) = New List(Of XYZ)(firstCurve.Tessellate)
                N += points.Count - 1

            End If
        End If
        Return N

    End Function


#End Region

#Region "Export Load Elements"

    ''' <summary>
    ''' Stores one load case in the next slot: unique id, element id, name, and the integer value of
    ''' the element id in its load case category parameter. Returns False for Nothing or when
    ''' reading fails.
    ''' </summary>
    Private Function ExportOneLoadCase(ByVal LoadCase As LoadCase) As Boolean
        ExportOneLoadCase = False
        If LoadCase Is Nothing Then Exit Function
        Dim This As Parameter
        Dim pParmId As ElementId
        XMLMainElementAdd("LoadCase", "9", 0, Nothing, Nothing)
        ' The slot is taken before the Try, so a case that fails still uses its index and the
        ' counter stays moved on.
        NumberRevitProjectLoadCases += 1
        Try
            This = LoadCase.Parameter(BuiltInParameter.LOAD_CASE_CATEGORY)
            With RevitProjectLoadCases(NumberRevitProjectLoadCases)
                .GUIDS.RevitGUID = LoadCase.UniqueId
                .ID = LoadCase.Id.IntegerValue
                .Name = LoadCase.Name
                If Not This Is Nothing Then
                    pParmId = This.AsElementId
                    ' Category is only set when the parameter exists; otherwise the slot keeps its
                    ' earlier value.
                    .Category = pParmId.IntegerValue
                End If
            End With
        Catch ex As Exception
            AddWarning(ex.Message, LoadCase.Id.IntegerValue, "update load case")

            Return False
        End Try
        ' Row 8 shows processed and expected load cases, for example "(3/10)", after every case.
        ' This step comes after the Try, so a failed case does not update it.
        sForm.lstActivity.Items(8) = "  Total Loads Cases Processed...(" & Trim(Str(NumberRevitProjectLoadCases)) & "/" & Trim(Str(MaxRevitLoadCases)) & ")"
        sForm.lstActivity.Refresh()
        Return True

    End Function

    ''' <summary>
    ''' Stores one point load: its location, force and moment components and load case name. The
    ''' ETABS GUID comes from the load's comment when one is set.
    ''' </summary>
    Private Function ExportOnePointLoad(ByVal pointLoad As PointLoad) _
    As Boolean

        ' Exit Function here returns False, the default of a Boolean function.
        If pointLoad Is Nothing Then Exit Function
        XMLMainElementAdd("PointLoad", "11", 0, Nothing, Nothing)

        NumberRevitProjectPointLoads += 1
        Try

            With RevitProjectPointLoads(NumberRevitProjectPointLoads)
                .GUIDS.RevitGUID = pointLoad.UniqueId
                .ID = pointLoad.Id.IntegerValue

                RetrieveLoadETABSGUID(pointLoad, .GUIDS.ETABSGUID)
                .LoadCaseName = pointLoad.LoadCaseName
                .X = pointLoad.Point.X
                .PointY = pointLoad.Point.Y
                .PointZ = pointLoad.Point.Z
                .Fx = pointLoad.ForceVector.X
                .Fy = pointLoad.ForceVector.Y
                .Fz = pointLoad.ForceVector.Z
                .Mx = pointLoad.MomentVector.X
                .My = pointLoad.MomentVector.Y
                .Mz = pointLoad.MomentVector.Z
            End With
        Catch ex As Exception
            AddWarning(ex.Message, pointLoad.Id.IntegerValue, "export point load")

            Return False
        End Try
        ' Refreshes on the first load, on every 5th and on the last one expected. With
        ' MaxRevitPointLoads = 12 that gives updates at 1, 5, 10 and 12.
        If (NumberRevitProjectPointLoads = 1 Or NumberRevitProjectPointLoads Mod 5 = 0) Or _
NumberRevitProjectPointLoads = MaxRevitPointLoads Then
            sForm.lstActivity.Items(9) = "  Total Point Loads Processed...(" & Trim(Str(NumberRevitProjectPointLoads)) & "/" & Trim(Str(MaxRevitPointLoads)) & ")"
            sForm.lstActivity.Refresh()
        End If
        Return (True)
    End Function
    ''' <summary>
    ''' Stores one line load with its start point as end i and its end point as end j. ForceVector1
    ''' and MomentVector1 go to the i fields, and ForceVector2 and MomentVector2 to the j fields.
    ''' </summary>
    Private Function ExportOneLineLoad(ByVal lineLoad As LineLoad) _
    As Boolean

        ' Returns False for Nothing, through the Boolean default.
        If lineLoad Is Nothing Then Exit Function
        XMLMainElementAdd("LineLoad", "12", 0, Nothing, Nothing)
        NumberRevitProjectLineLoads += 1
        Try
            With RevitProjectLineLoads(NumberRevitProjectLineLoads)
                .GUIDS.RevitGUID = lineLoad.UniqueId
                .ID = lineLoad.Id.IntegerValue

                ' The ETABS GUID field is left unchanged when the load has no comment.
                RetrieveLoadETABSGUID(lineLoad, .GUIDS.ETABSGUID)
                .LoadCaseName = lineLoad.LoadCaseName
                .xi = lineLoad.StartPoint.X
                .yi = lineLoad.StartPoint.Y
                .zi = lineLoad.StartPoint.Z
                .xj = lineLoad.EndPoint.X
                .yj = lineLoad.EndPoint.Y
                .zj = lineLoad.EndPoint.Z
                .Fxi = lineLoad.ForceVector1.X
                .Fyi = lineLoad.ForceVector1.Y
                .Fzi = lineLoad.ForceVector1.Z
                .Mxi = lineLoad.MomentVector1.X
                .Myi = lineLoad.MomentVector1.Y
                .Mzi = lineLoad.MomentVector1.Z
                .Fxj = lineLoad.ForceVector2.X
                .Fyj = lineLoad.ForceVector2.Y
                .Fzj = lineLoad.ForceVector2.Z
                .Mxj = lineLoad.MomentVector2.X
                .Myj = lineLoad.MomentVector2.Y
                .Mzj = lineLoad.MomentVector2.Z
            End With
        Catch ex As Exception
            AddWarning(ex.Message, lineLoad.Id.IntegerValue, "export line load")

            Return False
        End Try

        If (NumberRevitProjectLineLoads = 1 Or NumberRevitProjectLineLoads Mod 5 = 0) Or _
NumberRevitProjectLineLoads = MaxRevitLineLoads Then
            ' Row 10 of the activity list is the line load row; point loads use 9 and area loads
            ' 11.
            sForm.lstActivity.Items(10) = "  Total Line Loads Processed...(" & Trim(Str(NumberRevitProjectLineLoads)) & "/" & Trim(Str(MaxRevitLineLoads)) & ")"
            sForm.lstActivity.Refresh()
        End If
        Return (True)
    End Function

    ''' <summary>
    ''' Records one load combination with the name, element id (as text) and factor of each of
    ''' its components, 1-based.
    ''' </summary>
    Private Function ExportOneLoadCombo(ByVal loadCombo As LoadCombination) As Boolean
        ' A Nothing argument returns False, the Boolean default.
        If loadCombo Is Nothing Then Exit Function
        XMLMainElementAdd("LoadCombo", "10", 0, Nothing, Nothing)
        ' Same slot rule as load cases; the count must stay at or below MaxRevitLoadCombos.
        NumberRevitProjectLoadCombos += 1
        Try
            ' Components come back 0-based; the loop below copies component index - 1 into slot
            ' index, so the arrays are 1-based.
            Dim components As IList(Of LoadComponent) = loadCombo.GetComponents()
            With RevitProjectLoadCombos(NumberRevitProjectLoadCombos)
                .GUIDS.RevitGUID = loadCombo.UniqueId
                .ID = loadCombo.Id.IntegerValue
                .Name = loadCombo.Name
                .NumberLoadCases = components.Count
                ' Bounds run from 0 to the component count, and slot 0 stays unused.
                ReDim .LoadCases(.NumberLoadCases)
                ReDim .LoadCaseNos(.NumberLoadCases)
                ReDim .Factors(.NumberLoadCases)
                For index As Integer = 1 To .NumberLoadCases
                    Dim caseId As ElementId = components(index - 1).LoadCaseOrCombinationId
                    ' Each component id is resolved in the active document to get its name. It may
                    ' name either a load case or another combination.
                    .LoadCases(index) = pApplication.ActiveUIDocument.Document.GetElement(caseId).Name
                    ' Str puts a leading space before non-negative numbers, and Trim removes it,
                    ' so an id of 205 is stored as "205".
                    .LoadCaseNos(index) = Trim(Str(caseId.IntegerValue))
                    .Factors(index) = components(index - 1).Factor
                Next
            End With
        Catch ex As Exception
            AddWarning(ex.Message, loadCombo.Id.IntegerValue, "export load combination")
            Return False
        End Try
        ' Row 12 is refreshed after every combination, as row 8 is for load cases.
        sForm.lstActivity.Items(12) = "  Total Load Combos Processed...(" & Trim(Str(NumberRevitProjectLoadCombos)) & "/" & Trim(Str(MaxRevitLoadCombos)) & ")"
        sForm.lstActivity.Refresh()
        Return True
    End Function

    ''' <summary>
    ''' Records one area load in the form the import commands read (AddOneZENLELIXAreaLoad): the
    ''' outline of its largest loop as curve points, 1-based, with the arc number of each side in
    ''' ForceX; the unit normal of the outline as reference point 1; the load (ForceVector1) in
    ''' LoadX, LoadY and LoadZ, which ConvertForceUnitsToKipAndFt converts. The reader reverses
    ''' LoadZ when the normal points down, so LoadZ is written in that sense.
    ''' </summary>
    Private Function ExportOneAreaLoad(ByVal areaLoad As AreaLoad) As Boolean
        ' Returns False for Nothing, through the Boolean default.
        If areaLoad Is Nothing Then Exit Function
        XMLMainElementAdd("AreaLoad", "13", 0, Nothing, Nothing)
        ' Same slot rule as load cases; the count must stay at or below MaxRevitAreaLoads.
        NumberRevitProjectAreaLoads += 1
        Try
            Dim loops As IList(Of CurveLoop) = areaLoad.GetLoops()
            ' Only the loop picked by IndexOfLargestAreaLoadLoop is exported; any other loops of
            ' the load are not written.
            Dim outline As rvtPlaneArea = ExportOneAreaOutline(New List(Of Curve)(loops(IndexOfLargestAreaLoadLoop(loops))))
            Dim n As Integer = outline.NumberPoints
            ' The normal of a closed polygon is the sum of the cross products of its successive
            ' corners.
            Dim normal As New XYZ(0, 0, 0)
            For i As Integer = 1 To n
                ' j wraps from the last corner back to the first, which closes the polygon.
                Dim j As Integer = If(i = n, 1, i + 1)
                ' For the unit square (0,0,0),(1,0,0),(1,1,0),(0,1,0) the sum is (0,0,2), which
                ' normalizes to (0,0,1). Taken in the reverse order the same square gives
                ' (0,0,-1).
                normal = normal + New XYZ(outline.Ptx(i), outline.Pty(i), outline.Ptz(i)).CrossProduct(New XYZ(outline.Ptx(j), outline.Pty(j), outline.Ptz(j)))
            Next
            normal = normal.Normalize
            With RevitProjectAreaLoads(NumberRevitProjectAreaLoads)
                .GUIDS.RevitGUID = areaLoad.UniqueId
                .ID = areaLoad.Id.IntegerValue
                RetrieveLoadETABSGUID(areaLoad, .GUIDS.ETABSGUID)
                .LoadCaseName = areaLoad.LoadCaseName
                .NumberCurvePoints = n
                ' The record shares the outline's arrays, which are 1-based, with the count in
                ' NumberCurvePoints.
                .CurvePointX = outline.Ptx
                .CurvePointY = outline.Pty
                .CurvePointz = outline.Ptz
                ' ForceY and ForceZ get n+1 slots but are left at zero; only ForceX is filled,
                ' with arc numbers.
                ReDim .ForceX(n)
                ReDim .ForceY(n)
                ReDim .ForceZ(n)
                For i As Integer = 1 To n
                    .ForceX(i) = outline.arcNo(i)
                Next
                .NumberRefPoints = 1
                ' Element 0 is a filler, so the single reference point sits at index 1 like the
                ' other 1-based arrays.
                .RefPointX = New Double() {0, normal.X}
                .RefPointY = New Double() {0, normal.Y}
                .RefPointZ = New Double() {0, normal.Z}
                ' The area is taken from the same outline points as the normal.
                .area = PolygonArea3D(n, outline.Ptx, outline.Pty, outline.Ptz)
                .LoadX = areaLoad.ForceVector1.X
                .LoadY = areaLoad.ForceVector1.Y
                ' The normal counts as pointing down when its Z is within 0.01 of -1, as with a
                ' clockwise square, and then the Z load is negated. Any other normal keeps
                ' ForceVector1.Z as it is.
                .LoadZ = If(Math.Abs(normal.Z + 1) <= 0.01, -areaLoad.ForceVector1.Z, areaLoad.ForceVector1.Z)
            End With
        Catch ex As Exception
            AddWarning(ex.Message, areaLoad.Id.IntegerValue, "export area load")
            Return False
        End Try
        ' Progress shows for the first load, every 5th, and the last one expected, as for point
        ' loads.
        If (NumberRevitProjectAreaLoads = 1 Or NumberRevitProjectAreaLoads Mod 5 = 0) Or _
NumberRevitProjectAreaLoads = MaxRevitAreaLoads Then
            sForm.lstActivity.Items(11) = "  Total Area Loads Processed...(" & Trim(Str(NumberRevitProjectAreaLoads)) & "/" & Trim(Str(MaxRevitAreaLoads)) & ")"
            sForm.lstActivity.Refresh()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies a load's ETABS GUID from its comments parameter, where the import commands store it,
    ''' into etabsGuid. etabsGuid is left as it was when the load has no comment.
    ''' </summary>
    Private Sub RetrieveLoadETABSGUID(ByVal load As LoadBase, ByRef etabsGuid As String)
        ' Used for point, line and area loads. The GUID is read from the element's Comments
        ' parameter.
        Dim commentsParameter As Parameter = load.Parameter(BuiltInParameter.ALL_MODEL_COMMENTS)
        ' Both a missing parameter and an empty comment leave the caller's value untouched.
        If commentsParameter IsNot Nothing AndAlso Not String.IsNullOrEmpty(commentsParameter.AsString) Then
            etabsGuid = commentsParameter.AsString
        End If
    End Sub
#End Region

End Module
