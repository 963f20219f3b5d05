Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports REX.ContentGenerator.Converters
Imports REX.ContentGenerator.Families

Partial Module modExport

#Region "Global Declarations"
    ''' <summary>
    ''' These flags decide which categories are written. Levels and load cases have no flag here.
    ''' </summary>
    Friend ExportWalls As Boolean
    Friend ExportGrids As Boolean
    Friend ExportFrames As Boolean
    Friend ExportFloors As Boolean
    Friend ExportFootings As Boolean
    Friend ExportLoadCombos As Boolean
    Friend ExportPointLoads As Boolean
    Friend ExportLineLoads As Boolean
    Friend ExportAreaLoads As Boolean
    ''' <summary>
    ''' Counts of entities exported so far. The selection-only step below checks these counts to
    ''' decide whether to add levels and load cases.
    ''' </summary>
    Friend NumberRevitProjectLevels As Integer
    Friend NumberRevitProjectLines As Integer
    Friend NumberRevitProjectWalls As Integer
    Friend NumberRevitProjectGrids As Integer
    Friend NumberRevitProjectFloors As Integer
    Friend NumberRevitProjectFootings As Integer
    Friend NumberRevitProjectArcs As Integer
    Friend NumberRevitProjectLoadCases As Integer
    Friend NumberRevitProjectLoadCombos As Integer
    Friend NumberRevitProjectPointLoads As Integer
    Friend NumberRevitProjectLineLoads As Integer
    Friend NumberRevitProjectAreaLoads As Integer
    Friend NumberRevitProjectMaterials As Integer
    Friend RevitProjectLevels() As rvtLevels
    Friend RevitProjectLines() As rvtLines
    Friend RevitProjectWalls() As rvtWalls
    Friend RevitProjectGrids() As rvtGrids
    Friend RevitProjectFloors() As rvtFloors
    ''' <summary>
    ''' Footings are stored with the same record type as floors.
    ''' </summary>
    Friend RevitProjectFootings() As rvtFloors
    Friend RevitProjectArcs() As rvtArcs
    Friend RevitProjectLoadCases() As rvtLoadCases
    Friend RevitProjectLoadCombos() As rvtLoadCombos
    Friend RevitProjectPointLoads() As rvtPointLoads
    Friend RevitProjectLineLoads() As rvtLineLoads
    Friend RevitProjectAreaLoads() As rvtAreaLoads
    Friend RevitProjectMaterials() As rvtMaterials
	''' <summary>
	''' Capacities shown as the denominator in the activity list next to the processed counts.
	''' </summary>
	Friend MaxRevitLevels As Integer
    Friend MaxRevitLines As Integer
    Friend MaxRevitWalls As Integer
    Friend MaxRevitGrids As Integer
    Friend MaxRevitFloors As Integer
    Friend MaxRevitFootings As Integer
    Friend MaxRevitArcs As Integer
    Friend MaxRevitLoadCases As Integer
    Friend MaxRevitLoadCombos As Integer
    Friend MaxRevitPointLoads As Integer
    Friend MaxRevitLineLoads As Integer
    Friend MaxRevitAreaLoads As Integer
    Friend MaxRevitMaterials As Integer
    Private rexConverter As RVTFamilyConverter

#Region "Family Parameters Order Lists"
    Private RectangularSectionParameters As List(Of String) = New List(Of String)() From {"B", "H"}
    Private RectangularTubeSectionParameters As List(Of String) = New List(Of String)() From {"B", "H", "T"}
    Private PrecastRectangularSectionParameters As List(Of String) = New List(Of String)() From {"B", "H", "CHAMFER"}
    Private PrecastRectangularCutEndSectionParameters As List(Of String) = New List(Of String)() From {"WIDTH", "DEPTH"}
    Private SquareOrRoundSectionParameters As List(Of String) = New List(Of String)() From {"B"}
    Private RoundBarSectionParameters As List(Of String) = New List(Of String)() From {"D"}
    Private RoundTubeSectionParameters As List(Of String) = New List(Of String)() From {"B", "T"}
    Private PlateSectionParameters As List(Of String) = New List(Of String)() From {"B", "D"}
    Private PrecastConeShapedParameters As List(Of String) = New List(Of String)() From {"TOP WIDTH", "BOTTOM WIDTH", "DEPTH"}
    Private SteelISectionParameters As List(Of String) = New List(Of String)() From {"D", "BF", "TW", "TF"}
    Private PrecastIShapedBeamParameters As List(Of String) = New List(Of String)() From {"B1", "B2", "B3", "D1", "D2", "D3", "D4", "D5", "D6"}
    Private PrecastGirderIParallelConstantParameters As List(Of String) = New List(Of String)() From {"B3", "B4", "B5", "B6", "D1", "D3", "D4", "D5", "D6"}
    Private PrecastDoubleTeeParameters As List(Of String) = New List(Of String)() From {"WIDTH", "TEE WIDTH", "STEM WIDTH", "SLAB DEPTH", "DEPTH"}
    Private PrecastDoubleTeesParameters As List(Of String) = New List(Of String)() From {"BUR", "BUL", "HU", "DEPTH", "A", "CL", "CR", "SLOPE DIM"}
    Private PrecastLShapedTeeOrInvertedTeeParameters As List(Of String) = New List(Of String)() From {"B", "H", "SEAT", "H1"}
    Private PrecastSingleTeeParameters As List(Of String) = New List(Of String)() From {"WIDTH", "DEPTH", "STEM WIDTH", "SLAB DEPTH"}
    Private RexPrecastSingleTeeParameters As List(Of String) = New List(Of String)() From {"WIDTH", "DEPTH", "STEM WIDTH", "SLAB DEPTH", "TEE WIDTH"}
    Private PrecastGirderTeeParallelParameters As List(Of String) = New List(Of String)() From {"B1", "B2", "D1", "D2", "D3"}
    Private PrecastSlabParameters As List(Of String) = New List(Of String)() From {"WIDTH", "DEPTH"}
    Private RectangularWoodSectionParameters As List(Of String) = New List(Of String)() From {"B", "D"}
    Private WoodOpenJoistSectionParameters As List(Of String) = New List(Of String)() From {"CHORD WIDTH", "DEPTH"}
#End Region

#End Region

#Region "Main Export Sub"
    ''' <summary>
    ''' Walks the given element ids, sends each one to the export routine for its class, and skips
    ''' categories whose export flag is off. For a selection-only export that is not an update, it
    ''' then adds levels and load cases the selection needs.
    ''' </summary>
    Sub FillDataFromRevitApplication(ByRef AutodeskModel As S_AutoDeskModel, elements As ICollection(Of ElementId), updating As Boolean)
        ' Created only on the first call and kept at module level, so it stays bound to the
        ' document that was active at that time.
        If rexConverter Is Nothing Then
            rexConverter = New RVTFamilyConverter(pApplication.ActiveUIDocument.Document, True)
        End If

        'New Code to Initialize to Max
        'When arrays are large and project files are small we need to save time here
		Call InitializeForMaxNumberOfEntities()

        'Lets start things off, from the top to the bottom
        sForm.lstActivity.Items.Clear()
        sForm.lstActivity.Items.Add("File name = " & pApplication.ActiveUIDocument.Document.PathName)
        sForm.lstActivity.Items.Add("Title = " & pApplication.ActiveUIDocument.Document.Title)
        With sForm.lstActivity.Items
            .Add("  Total Levels Processed...(" & Trim(Str(NumberRevitProjectLevels)) & "/" & Trim(Str(MaxRevitLevels)) & ")")
            .Add("  Total Grids Processed...(" & Trim(Str(NumberRevitProjectGrids)) & "/" & Trim(Str(MaxRevitGrids)) & ")")
            .Add("  Total Frames Processed...(" & Trim(Str(NumberRevitProjectLines)) & "/" & Trim(Str(MaxRevitLines)) & ")")
            .Add("  Total Walls Processed...(" & Trim(Str(NumberRevitProjectWalls)) & "/" & Trim(Str(MaxRevitWalls)) & ")")
            .Add("  Total Floors Processed...(" & Trim(Str(NumberRevitProjectFloors)) & "/" & Trim(Str(MaxRevitFloors)) & ")")
            .Add("  Total Footings Processed...(" & Trim(Str(NumberRevitProjectFootings)) & "/" & Trim(Str(MaxRevitFootings)) & ")")
            .Add("  Total Load Cases Processed...(" & Trim(Str(NumberRevitProjectLoadCases)) & "/" & Trim(Str(MaxRevitLoadCases)) & ")")
            .Add("  Total Point Loads Processed...(" & Trim(Str(NumberRevitProjectPointLoads)) & "/" & Trim(Str(MaxRevitPointLoads)) & ")")
            .Add("  Total Line Loads Processed...(" & Trim(Str(NumberRevitProjectLineLoads)) & "/" & Trim(Str(MaxRevitLineLoads)) & ")")
            .Add("  Total Area Loads Processed...(" & Trim(Str(NumberRevitProjectAreaLoads)) & "/" & Trim(Str(MaxRevitAreaLoads)) & ")")
            .Add("  Total Load Combos Processed...(" & Trim(Str(NumberRevitProjectLoadCombos)) & "/" & Trim(Str(MaxRevitLoadCombos)) & ")")
        End With
        sForm.lstActivity.Refresh()

        'Add the Level, Wall, Grid, Floor, etc. elements to our XML file
        XMLMainElementAdd("Level", "1", 0, Nothing, Nothing)
        XMLMainElementAdd("Wall", "2", 0, Nothing, Nothing)
        XMLMainElementAdd("Grid", "3", 0, Nothing, Nothing)
        XMLMainElementAdd("Floor", "4", 0, Nothing, Nothing)
        XMLMainElementAdd("Frame", "5", 0, Nothing, Nothing)
        XMLMainElementAdd("Footing", "6", 0, Nothing, Nothing)
        XMLMainElementAdd("InPlaceFamily", "7", 0, Nothing, Nothing)
        XMLMainElementAdd("Opening", "8", 0, Nothing, Nothing)
        XMLMainElementAdd("LoadCase", "9", 0, Nothing, Nothing)
        XMLMainElementAdd("LoadCombo", "10", 0, Nothing, Nothing)
        XMLMainElementAdd("PointLoad", "11", 0, Nothing, Nothing)
        XMLMainElementAdd("LineLoad", "12", 0, Nothing, Nothing)
        XMLMainElementAdd("AreaLoad", "13", 0, Nothing, Nothing)

        Dim RevitDoc As Document
        RevitDoc = pApplication.ActiveUIDocument.Document

        Dim bExportLoads As Boolean
        ' Load cases have no flag of their own. They are exported whenever any load type or
        ' combinations are exported, because those refer to cases.
        bExportLoads = ExportPointLoads Or ExportLineLoads Or ExportAreaLoads Or ExportLoadCombos

        ' The Try covers only the element loop. An exception stops processing of the remaining
        ' elements, but the selection-only additions below still run.
        Try
            'Collect the various Elements in the project (ElementId variable)
            'Not enough to just collect the Level, Grid, Frame, Wall or other
            'actual Revit element class types.


            Dim counter As Integer

            ' Taken before the loop so the last element can be recognised for the final progress
            ' update.
            Dim totalCount As Integer = elements.Count
            counter = 0

            For Each eid In elements
                ' Cancelling leaves the loop but still writes "Done" and still runs the
                ' selection-only additions below.
                If GetFormCancelled() Then Exit For

                ' If an id does not resolve, documentElement is Nothing. No TypeOf test matches
                ' Nothing, so the element is skipped silently.
                Dim documentElement = RevitDoc.GetElement(eid)

                counter += 1
                ' Updates happen on the first element, every 25th and the last. For example, 60
                ' elements refresh at 1, 25, 50 and 60, so the final count is always shown even
                ' when it is not a multiple of 25.
                If counter = 1 Or counter Mod 25 = 0 Or counter = totalCount Then
                    ' Index 1 holds the Title entry added above. Progress text replaces that entry
                    ' in place rather than appending, so the list does not grow with each element
                    ' and the title line is lost once processing starts.
                    sForm.lstActivity.Items(1) = "Processing...(" & Trim(Str(counter)) & "/" & Trim(Str(totalCount)) & ")"
                    sForm.lstActivity.Refresh()
                End If

                ' Levels have no export flag and are always written when present in the element
                ' list.
                If TypeOf documentElement Is Level Then
                    'Get One Revit Level and put into our XML file
                    ExportOneLevel(TryCast(documentElement, Level))
                ElseIf TypeOf documentElement Is Wall Then
                    If ExportWalls Then
                        'Get One Revit Wall and put into our XML file
                        ExportOneWall(TryCast(documentElement, Wall))
                    End If
                ElseIf TypeOf documentElement Is Grid Then
                    If ExportGrids Then
                        'Get One Revit Grid and put into our XML file
                        ExportOneGrid(TryCast(documentElement, Grid))
                    End If
                ElseIf TypeOf documentElement Is Floor Then
                    If ExportFloors Then
                        'Get One Revit Floor and put into our XML file
                        ExportOneFloor(TryCast(documentElement, Floor))
                    End If
                ElseIf TypeOf documentElement Is FamilyInstance Then
                    'IMPORTANT NOTE: Both columns, braces and beams are of class .FamilyInstance
                    Dim fi As FamilyInstance = TryCast(documentElement, FamilyInstance)
                    If fi Is Nothing Then Continue For
                    ' Other structural types, such as non-structural or unknown framing, are
                    ' ignored.
                    Select Case fi.StructuralType
                        Case StructuralType.Column, StructuralType.Beam, StructuralType.Brace
                            'Get One Revit Frame Object
                            If ExportFrames Then ExportOneFrameModel(fi)
                        Case StructuralType.Footing
                            'Get One Revit Footing and put into our XML file
                            If ExportFootings Then ExportOneFootingModel(fi)
                    End Select
                ElseIf TypeOf documentElement Is Opening Then
                    ' Openings are kept if either floors or walls are exported, because an opening
                    ' can belong to either.
                    If (ExportFloors Or ExportWalls) Then
                        'Get Opening data.
                        '   Main problem with Revit is that openings are floors or walls, yet are defined elsewhere
                        '   But since openings are read at different times, but the rvtOpening contains information
                        '   for walls, roofs and floors there could be any combination of the information between these
                        '   three. Therefore we need each read routine call each routine provided that one does not
                        '   overwrite anything of a previous read routin. VERY IMPORTANT!!!!
                        ExportOneOpening(TryCast(documentElement, Opening))
                    End If
                ElseIf TypeOf documentElement Is LoadCase Then
                    ' Analytical - Loads
                    If bExportLoads Then
                        'Get One Revit Load Case and put into our XML file
                        ExportOneLoadCase(TryCast(documentElement, LoadCase))
                    End If
                ElseIf TypeOf documentElement Is LoadCombination Then
                    If ExportLoadCombos Then
                        'Get One Revit Load Combination and put into our XML file
                        ExportOneLoadCombo(TryCast(documentElement, LoadCombination))
                    End If
                ElseIf TypeOf documentElement Is AreaLoad Then
                    If ExportAreaLoads Then
                        'Get One Revit Area Load and put into our XML file
                        ExportOneAreaLoad(TryCast(documentElement, AreaLoad))
                    End If
                ElseIf TypeOf documentElement Is LineLoad Then
                    If ExportLineLoads Then
                        'Get One Revit Line Load and put into our XML file
                        ExportOneLineLoad(TryCast(documentElement, LineLoad))
                    End If
                ElseIf TypeOf documentElement Is PointLoad Then
                    If ExportPointLoads Then
                        'Get One Revit Point Load and put into our XML file
                        ExportOnePointLoad(TryCast(documentElement, PointLoad))
                    End If
                End If
                ' Messages are pumped every 25th element, so a click on Cancel reaches the check
                ' at the top of the loop.
                If (counter Mod 25 = 0) Then System.Windows.Forms.Application.DoEvents()
            Next

            sForm.lstActivity.Items.Add("Done...Press 'OK' to continue.")

        Catch ex As Exception
            ' Elements after the failing one are skipped, and the "Done" line is not added.
            MsgBox(ex.Message)
            'Exit the 'Do Loop' if there is an actual error
            'and put out a message as to what it is
        End Try

        'NOTE: If the user selected 'Export Selection Only'...then
        '      add any required Levels, Loads, or Load Cases...if not 
        '      already selected
        If DoRevitSelectedItemsOnly = True And Not (updating) Then
            '   Doing selected items only
            '   Let's make sure we have a Level - 1st Required
            If NumberRevitProjectLevels = 0 Then
                ' Runs only for a selection-only export that is not an update and that exported no
                ' level. In that case every level in the project is added, not just the levels
                ' used by the selected elements.
                Dim revit_objects_as_elements As ICollection(Of ElementId)
                revit_objects_as_elements = RevitDBUtils.GetElementsOfClass(GetType(Level), False)
                For Each eid In revit_objects_as_elements
                    Dim documentElement = RevitDoc.GetElement(eid)
                    Dim nextLevel As Level = TryCast(documentElement, Level)
                    If nextLevel Is Nothing Then Continue For
                    ExportOneLevel(nextLevel)
                Next
            End If

            'If didn't get a Case continue through the IF statement
            bExportLoads = NumberRevitProjectPointLoads > 0 Or NumberRevitProjectLineLoads > 0 Or NumberRevitProjectAreaLoads > 0 Or NumberRevitProjectLoadCombos > 0
            ' bExportLoads is recomputed from what was actually exported, not from the user's
            ' flags. Load cases are pulled from the whole project only when the selection produced
            ' loads or combos but no case they could refer to.
            If bExportLoads And NumberRevitProjectLoadCases = 0 Then
                Dim revit_objects_as_elements As ICollection(Of ElementId)
                revit_objects_as_elements = RevitDBUtils.GetElementsOfClass(GetType(LoadCase), False)
                For Each eid In revit_objects_as_elements
                    Dim documentElement = RevitDoc.GetElement(eid)
                    Dim CaseObject As LoadCase = TryCast(documentElement, LoadCase)
                    If CaseObject Is Nothing Then Continue For
                    ExportOneLoadCase(CaseObject)
                Next
            End If
        End If
    End Sub

#End Region

End Module
