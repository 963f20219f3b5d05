' Adds to the open Revit document the floor openings, load cases, load combinations and point,
' line and area loads from an imported model that are not already in Revit. The AddNew routines
' each make two passes over their 1-based arrays. The first pass counts the missing items, so
' progress can read done/total, and returns early when nothing is missing. The second pass checks
' for cancel, calls the matching AddOne routine, logs each new element and rewrites one progress
' line in sForm.lstActivity. When the file version (EXRFileVersionNumber) is below 5, a negative
' ID marks an item as missing; from version 5 on, the item's index must be absent from the set of
' items already in Revit. currentListIndex is shared through ByRef and moves to the next line only
' after a section has added something.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure

Partial Module modImport

    ''' <summary>
    ''' openingsToReplaceIds is used only for the text of the log note; the other two dictionaries
    ''' are keyed by the 1-based floor index.
    ''' </summary>
    Private Sub AddNewFloorOpenings(AutoDeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, etabsFloorsInRevit As SortedDictionary(Of Integer, ElementId), etabsFloorOpeningsInRevit As SortedDictionary(Of Integer, ElementId), openingsToReplaceIds As SortedDictionary(Of Integer, ElementId))
        ' Bounds are 0 to NumberRevitFloors and index 0 is never filled. The array covers every
        ' floor, not only openings, because the whole array is handed to
        ' AddOneZENLELIXFloorOpening.
        Dim AutoDeskLimits(0 To AutoDeskModel.NumberRevitFloors) As udtObjectLimit
        Dim FloorNumber As Integer, NumberFloorDone As Integer
        Dim numberAdded As Integer = 0
        ' Counting pass: it applies the same skip rules as the adding pass, so numberAdded is the
        ' denominator shown in the progress text.
        For FloorNumber = 1 To AutoDeskModel.NumberRevitFloors
            If Not AutoDeskModel.RevitFloors(FloorNumber).IsOpening Then Continue For
            ' A polygon with two or fewer points cannot enclose an area, so such openings are left
            ' out of both the count and the adding pass.
            If AutoDeskModel.RevitFloors(FloorNumber).NumberPoints <= 2 Then Continue For
            Dim etabsopeningNotInRevit As Boolean
            ' The version test decides what "missing" means. Older files mark a missing opening
            ' with a negative ID on the record; newer files look the floor index up in
            ' etabsFloorOpeningsInRevit.
            If EXRFileVersionNumber < 5 Then
                etabsopeningNotInRevit = AutoDeskModel.RevitFloors(FloorNumber).ID < 0
            Else
                etabsopeningNotInRevit = Not etabsFloorOpeningsInRevit.ContainsKey(FloorNumber)
            End If
            If etabsopeningNotInRevit Then numberAdded += 1
        Next FloorNumber
        NumberFloorDone = 0
        ' When nothing needs adding, the routine leaves before the limits are computed and before
        ' the XML element is written, and currentListIndex keeps its value.
        If (numberAdded = 0) Then
            Exit Sub
        End If

        ' Limits are filled for every floor, openings included, in index order.
        ' AddOneZENLELIXFloorOpening receives the whole array together with NumberRevitFloors.
        For FloorNumber = 1 To AutoDeskModel.NumberRevitFloors
            With AutoDeskModel.RevitFloors(FloorNumber)
                AutoDeskLimits(FloorNumber) = ZenleLixXRevitGeom.FillLimit(.NumberPoints, .X, .PointY, .PointZ)
            End With
        Next FloorNumber

        ' The XML section element is written once, only after the count shows that at least one
        ' opening will be added.
        modXMLWriter.XMLMainElementAdd("Add-New-Floor", "14", 0, Nothing, Nothing)
        For FloorNumber = 1 To AutoDeskModel.NumberRevitFloors
            ' Cancelling returns at once and does not advance currentListIndex, so the progress
            ' line keeps the last count it was given.
            If GetFormCancelled() Then
                Exit Sub
            End If

            If Not AutoDeskModel.RevitFloors(FloorNumber).IsOpening Then Continue For
            If AutoDeskModel.RevitFloors(FloorNumber).NumberPoints <= 2 Then Continue For

            Try
                Dim etabsopeningNotInRevit As Boolean
                If EXRFileVersionNumber < 5 Then
                    etabsopeningNotInRevit = AutoDeskModel.RevitFloors(FloorNumber).ID < 0
                Else
                    etabsopeningNotInRevit = Not etabsFloorOpeningsInRevit.ContainsKey(FloorNumber)
                End If
                If etabsopeningNotInRevit Then
                    Dim newFloorOpeningId = modImportNew.AddOneZENLELIXFloorOpening(AutoDeskModel.RevitFloors(FloorNumber), FloorNumber, AutoDeskModel.NumberRevitFloors, etabsFloorsInRevit, AutoDeskLimits)
                    ' An InvalidElementId result is not counted, logged or shown, so the final
                    ' figure can be lower than numberAdded.
                    If newFloorOpeningId <> ElementId.InvalidElementId Then
                        NumberFloorDone += 1
                        Dim note As String = ""
                        ' When the index also appears in openingsToReplaceIds, the log entry names
                        ' the element this opening replaces.
                        If openingsToReplaceIds.ContainsKey(FloorNumber) Then
                            note = "to replace " & openingsToReplaceIds(FloorNumber).ToString
                        End If
                        LogChange("Added Floor Opening", newFloorOpeningId, note)
                        sForm.lstActivity.Items(currentListIndex) = "  Total Floor Openings Added...(" & Trim$(Str$(NumberFloorDone)) & "/" & Trim$(Str$(numberAdded)) & ")"
                        sForm.lstActivity.Refresh()
                    End If
                    ' The test sits outside the success branch. While NumberFloorDone is 0, every
                    ' missing opening therefore triggers DoEvents, failures included, and after
                    ' that it fires each time the count reaches a multiple of 25.
                    If NumberFloorDone Mod 25 = 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If
                End If
            Catch ex As Exception
                ' A failure on one opening is turned into a warning and the loop goes on to the
                ' next floor.
                AddWarning(ex.Message, 0, "add new floor openings")
            End Try
        Next FloorNumber

        ' The index advances only when something was added, so the next section writes on a fresh
        ' line instead of overwriting this one.
        If NumberFloorDone > 0 Then
            currentListIndex += 1
        End If
    End Sub

    ''' <summary>
    ''' Load cases are matched only by index in etabsLoadCasesInRevit; unlike the other sections, no
    ''' version check is made here.
    ''' </summary>
    Friend Sub AddNewLoadCases(AutodeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, etabsLoadCasesInRevit As SortedSet(Of Integer))
        Dim LoadCaseNumber As Integer, LoadCasesDone As Integer
        Dim numberAdded As Integer = 0
        For LoadCaseNumber = 1 To AutodeskModel.NumberRevitLoadCases
            Dim etabsLoadCaseNotInRevit = Not etabsLoadCasesInRevit.Contains(LoadCaseNumber)
            If etabsLoadCaseNotInRevit Then numberAdded += 1
        Next LoadCaseNumber
        ' An early return leaves both the progress list and currentListIndex untouched.
        If numberAdded = 0 Then
            Exit Sub
        End If

        LoadCasesDone = 0
        For LoadCaseNumber = 1 To AutodeskModel.NumberRevitLoadCases
            If GetFormCancelled() Then
                Exit Sub
            End If
            Dim etabsLoadCaseNotInRevit = Not etabsLoadCasesInRevit.Contains(LoadCaseNumber)
            If etabsLoadCaseNotInRevit Then
                ' AddOneZENLELIXLoadCase catches its own exceptions, so LoadCasesDone counts
                ' attempts, not successes.
                AddOneZENLELIXLoadCase(AutodeskModel.RevitLoadCases(LoadCaseNumber))
                LoadCasesDone += 1
                ' A currentListIndex of -1 means there is no progress line to update, so the list
                ' is written to only for indexes of 0 or more.
                If (currentListIndex > -1) Then
                    sForm.lstActivity.Items(currentListIndex) = "  Total Load Cases Added...(" & Trim$(Str$(LoadCasesDone)) & "/" & Trim$(Str$(numberAdded)) & ")"
                    sForm.lstActivity.Refresh()
                End If
                ' Every 25 additions, DoEvents lets the form repaint and lets a cancel request
                ' reach GetFormCancelled.
                If LoadCasesDone Mod 25 = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
        Next LoadCaseNumber
        If LoadCasesDone > 0 Then
            currentListIndex += 1
        End If
    End Sub

    ''' <summary>
    ''' This has the same two-pass shape as AddNewLoadCases. Because combos look up load cases by
    ''' name, combos added here can only refer to load cases that already exist in the document when
    ''' this runs.
    ''' </summary>
    Friend Sub AddNewLoadCombos(AutodeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, etabsLoadCombosInRevit As SortedSet(Of Integer))
        Dim LoadComboNumber As Integer, LoadCombosDone As Integer
        Dim numberAdded As Integer = 0
        For LoadComboNumber = 1 To AutodeskModel.NumberRevitLoadCombos
            Dim etabsLoadComboNotInRevit = Not etabsLoadCombosInRevit.Contains(LoadComboNumber)
            If etabsLoadComboNotInRevit Then numberAdded += 1
        Next LoadComboNumber
        If numberAdded = 0 Then
            Exit Sub
        End If

        ' The XML section element is written only when at least one combo is missing.
        modXMLWriter.XMLMainElementAdd("Add-New-LoadCombo", "21", 0, Nothing, Nothing)

        LoadCombosDone = 0
        For LoadComboNumber = 1 To AutodeskModel.NumberRevitLoadCombos
            If GetFormCancelled() Then
                Exit Sub
            End If
            Dim etabsLoadComboNotInRevit = Not etabsLoadCombosInRevit.Contains(LoadComboNumber)
            If etabsLoadComboNotInRevit Then
                ' The result is ignored, and AddOneZENLELIXLoadCombo always returns True, so failed
                ' combos are still counted as done.
                AddOneZENLELIXLoadCombo(AutodeskModel.RevitLoadCombos(LoadComboNumber), LoadComboNumber)
                LoadCombosDone += 1
                If (currentListIndex > -1) Then
                    sForm.lstActivity.Items(currentListIndex) = "  Total Load Combos Added...(" & Trim$(Str$(LoadCombosDone)) & "/" & Trim$(Str$(numberAdded)) & ")"
                    sForm.lstActivity.Refresh()
                End If
                If LoadCombosDone Mod 25 = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
        Next LoadComboNumber
        If LoadCombosDone > 0 Then
            currentListIndex += 1
        End If
    End Sub

    ''' <summary>
    ''' Point loads keep the version split. Older files flag a missing load with ID = -1, and newer
    ''' files use absence from etabsPointLoadsInRevit.
    ''' </summary>
    Friend Sub AddNewPointLoads(AutodeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, etabsPointLoadsInRevit As SortedSet(Of Integer))
        Dim numberAdded As Integer = 0
        For PointLoadNumber As Integer = 1 To AutodeskModel.NumberRevitPointLoads
            Dim etabsPointLoadNotInRevit As Boolean
            If EXRFileVersionNumber < 5 Then
                etabsPointLoadNotInRevit = AutodeskModel.RevitPointLoads(PointLoadNumber).ID = -1
            Else
                etabsPointLoadNotInRevit = Not etabsPointLoadsInRevit.Contains(PointLoadNumber)
            End If
            If etabsPointLoadNotInRevit Then numberAdded += 1
        Next PointLoadNumber
        If numberAdded = 0 Then
            Exit Sub
        End If

        modXMLWriter.XMLMainElementAdd("Add-New-PointLoad", "17", 0, Nothing, Nothing)
        ' NumberPointLoadsDone counts only loads that were created successfully, so cancelling or
        ' failures can leave it below numberAdded.
        Dim NumberPointLoadsDone = 0
        For PointLoadNumber As Integer = 1 To AutodeskModel.NumberRevitPointLoads
            If GetFormCancelled() Then
                Exit Sub
            End If

            Dim etabsPointLoadNotInRevit As Boolean
            If EXRFileVersionNumber < 5 Then
                etabsPointLoadNotInRevit = AutodeskModel.RevitPointLoads(PointLoadNumber).ID = -1
            Else
                etabsPointLoadNotInRevit = Not etabsPointLoadsInRevit.Contains(PointLoadNumber)
            End If
            If etabsPointLoadNotInRevit Then
                ' AddOneZENLELIXPointLoad returns InvalidElementId on any failure, and that load is
                ' then neither counted nor logged.
                Dim newLoadId = AddOneZENLELIXPointLoad(AutodeskModel.RevitPointLoads(PointLoadNumber))
                If newLoadId <> ElementId.InvalidElementId Then
                    NumberPointLoadsDone += 1
                    LogChange("Added Point Load", newLoadId, "")
                    ' Unlike the load case and combo sections, this section writes to the list at
                    ' currentListIndex without first checking it against -1.
                    sForm.lstActivity.Items(currentListIndex) = "  Total Point Loads Added...(" & Trim$(Str$(NumberPointLoadsDone)) & "/" & Trim$(Str$(numberAdded)) & ")"
                    sForm.lstActivity.Refresh()

                    If (NumberPointLoadsDone Mod 25) = 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If
                End If
            End If
        Next PointLoadNumber
        ' The index advances only when at least one point load was created.
        If NumberPointLoadsDone > 0 Then
            currentListIndex += 1
        End If

    End Sub

    ''' <summary>
    ''' Builds a point load from the record's position, force and moment components; any exception
    ''' becomes a warning plus an InvalidElementId return.
    ''' </summary>
    Private Function AddOneZENLELIXPointLoad(ZENLELIXPointLoad As rvtPointLoads) As ElementId
        Try
            ' The load case is found by name. When no case resolves, the load keeps whatever load
            ' case Revit gives it on creation.
            Dim zenlelixLoadCaseId As ElementId = modImportNew.FindLoadCaseIdFromName(ZENLELIXPointLoad.LoadCaseName)
            Dim xyz As New XYZ(ZENLELIXPointLoad.X, ZENLELIXPointLoad.PointY, ZENLELIXPointLoad.PointZ)
            Dim flVec As New XYZ(ZENLELIXPointLoad.Fx, ZENLELIXPointLoad.Fy, ZENLELIXPointLoad.Fz)
            Dim flVecM As New XYZ(ZENLELIXPointLoad.mx, ZENLELIXPointLoad.my, ZENLELIXPointLoad.mz)
            ' No load type and no sketch plane are passed, so Revit uses its own defaults for
            ' both.
            Dim newPointLoad = PointLoad.Create(modGlobal.pApplication.ActiveUIDocument.Document, xyz, flVec, flVecM, Nothing, Nothing)

            If zenlelixLoadCaseId <> ElementId.InvalidElementId Then
                newPointLoad.LoadCaseId = zenlelixLoadCaseId
            End If

            ' Mark it as imported by ZenleLixXRevit
            Dim commentsParameter = newPointLoad.Parameter(BuiltInParameter.ALL_MODEL_COMMENTS)
            ' The ETABS GUID goes into the Comments parameter only when the element has that
            ' parameter and the GUID is non-empty.
            If commentsParameter IsNot Nothing AndAlso Not String.IsNullOrEmpty(ZENLELIXPointLoad.GUIDS.ETABSGUID) Then
                commentsParameter.Set(ZENLELIXPointLoad.GUIDS.ETABSGUID)
            End If

            Return newPointLoad.Id
        Catch ex As Exception
            AddWarning(ex.Message, 0, "add point load")
            Return ElementId.InvalidElementId
        End Try
    End Function

    ''' <summary>
    ''' Creates one Revit load case, which is named after the record and classed by the record's
    ''' category, and records its id by name in m_LoadCaseIds.
    ''' </summary>
    Friend Sub AddOneZENLELIXLoadCase(ZENLELIXLoadCase As rvtLoadCases)
        Dim docCategories As Categories = modGlobal.pApplication.ActiveUIDocument.Document.Settings.Categories
        Try
            ' The stored integer category is cast directly to BuiltInCategory and looked up in the
            ' document's categories. When the value does not name a usable category, the exception
            ' is caught below and no case is created.
            Dim bip As BuiltInCategory = CType(ZENLELIXLoadCase.Category, BuiltInCategory)
            Dim loadCategory As Category = docCategories(bip)
            Dim loadNatureId As ElementId
            ' m_loadNatureIds caches one LoadNature per category name, so every load case in the
            ' same category shares a single nature element created on first use.
            If m_loadNatureIds.ContainsKey(loadCategory.Name) Then
                loadNatureId = m_loadNatureIds(loadCategory.Name)
            Else
                Dim newLoadNature = LoadNature.Create(modGlobal.pApplication.ActiveUIDocument.Document, loadCategory.Name)
                loadNatureId = newLoadNature.Id
                m_loadNatureIds(loadCategory.Name) = loadNatureId
            End If

            Dim natureCategory As LoadNatureCategory
            ' The category chooses the LoadNatureCategory. Any category outside the eight listed
            ' ones falls back to Accidental; for example a category with no case here is created
            ' as Accidental.
            Select Case ZENLELIXLoadCase.Category
                Case BuiltInCategory.OST_LoadCasesDead : natureCategory = LoadNatureCategory.Dead
                Case BuiltInCategory.OST_LoadCasesLive : natureCategory = LoadNatureCategory.Live
                Case BuiltInCategory.OST_LoadCasesWind : natureCategory = LoadNatureCategory.Wind
                Case BuiltInCategory.OST_LoadCasesSnow : natureCategory = LoadNatureCategory.Snow
                Case BuiltInCategory.OST_LoadCasesRoofLive : natureCategory = LoadNatureCategory.RoofLive
                Case BuiltInCategory.OST_LoadCasesSeismic : natureCategory = LoadNatureCategory.Seismic
                Case BuiltInCategory.OST_LoadCasesTemperature : natureCategory = LoadNatureCategory.Temperature
                Case BuiltInCategory.OST_LoadCasesAccidental : natureCategory = LoadNatureCategory.Accidental
                Case Else : natureCategory = LoadNatureCategory.Accidental
            End Select

            Dim newLoadCase = LoadCase.Create(modGlobal.pApplication.ActiveUIDocument.Document, ZENLELIXLoadCase.Name, loadNatureId, natureCategory)
            ' The id is keyed by case name, so a later case with the same name overwrites the
            ' earlier entry.
            m_LoadCaseIds(ZENLELIXLoadCase.Name) = newLoadCase.Id

        Catch ex As Exception
            AddWarning(ex.Message, 0, "add load case '" & ZENLELIXLoadCase.Name & "'.")
        End Try
    End Sub


    ''' <summary>
    ''' Builds a load combination from its 1-based lists of case names and factors; LoadCases(j)
    ''' pairs with Factors(j).
    ''' </summary>
    Private Function AddOneZENLELIXLoadCombo(ZENLELIXLoadCombo As rvtLoadCombos, ComboNumber As Integer) As Boolean
        Try
            Dim LoadComponentList As List(Of LoadComponent) = New List(Of LoadComponent)
            For j As Integer = 1 To ZENLELIXLoadCombo.NumberLoadCases
                ' A case name that resolves to InvalidElementId is skipped together with its
                ' factor. The combination is therefore created from the remaining components only,
                ' and none are left when no name resolves.
                Dim loadCaseId As ElementId = modImportNew.FindLoadCaseIdFromName(ZENLELIXLoadCombo.LoadCases(j))
                If (loadCaseId <> ElementId.InvalidElementId) Then
                    Dim component As New LoadComponent(loadCaseId, ZENLELIXLoadCombo.Factors(j))
                    LoadComponentList.Add(component)
                End If
            Next

            Dim newLoadCombination = LoadCombination.Create(modGlobal.pApplication.ActiveUIDocument.Document, ZENLELIXLoadCombo.Name)
            ' The components are set after the combination is created. When SetComponents throws,
            ' the combination stays in the document and only a warning is added.
            newLoadCombination.SetComponents(LoadComponentList)

        Catch ex As Exception
            AddWarning(ex.Message, 0, " add load combo '" & ZENLELIXLoadCombo.Name & "'.")
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Line loads follow the same two-pass pattern as point loads, with the same version split
    ''' between ID = -1 and absence from etabsLineLoadsInRevit.
    ''' </summary>
    Private Sub AddNewLineLoads(AutodeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, etabsLineLoadsInRevit As SortedSet(Of Integer))
        Dim numberAdded As Integer = 0
        For lineLoadNumber As Integer = 1 To AutodeskModel.NumberRevitLineLoads
            Dim etabsLineLoadNotInRevit As Boolean
            If EXRFileVersionNumber < 5 Then
                etabsLineLoadNotInRevit = AutodeskModel.RevitLineLoads(lineLoadNumber).ID = -1
            Else
                etabsLineLoadNotInRevit = Not etabsLineLoadsInRevit.Contains(lineLoadNumber)
            End If
            If etabsLineLoadNotInRevit Then numberAdded += 1
        Next lineLoadNumber
        If numberAdded = 0 Then
            Exit Sub
        End If

        modXMLWriter.XMLMainElementAdd("Add-New-LineLoad", "18", 0, Nothing, Nothing)

        Dim NumberLineLoadsDone As Integer = 0
        For lineLoadNumber As Integer = 1 To AutodeskModel.NumberRevitLineLoads
            If GetFormCancelled() Then
                Exit Sub
            End If
            Dim etabsLineLoadNotInRevit As Boolean
            If EXRFileVersionNumber < 5 Then
                etabsLineLoadNotInRevit = AutodeskModel.RevitLineLoads(lineLoadNumber).ID = -1
            Else
                etabsLineLoadNotInRevit = Not etabsLineLoadsInRevit.Contains(lineLoadNumber)
            End If
            If etabsLineLoadNotInRevit Then
                ' A failed creation returns InvalidElementId and is neither counted nor logged.
                Dim newLoadId = AddOneZENLELIXLineLoad(AutodeskModel.RevitLineLoads(lineLoadNumber))
                If newLoadId <> ElementId.InvalidElementId Then
                    NumberLineLoadsDone += 1
                    LogChange("Added Line Load", newLoadId, "")
                    sForm.lstActivity.Items(currentListIndex) = "  Total Line Loads Added...(" & Trim$(Str$(NumberLineLoadsDone)) & "/" & Trim$(Str$(numberAdded)) & ")"
                    sForm.lstActivity.Refresh()

                    If (NumberLineLoadsDone Mod 25) = 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If
                End If
            End If
        Next lineLoadNumber
        ' The index advances only after at least one line load was created.
        If NumberLineLoadsDone > 0 Then
            currentListIndex += 1
        End If
    End Sub

    ''' <summary>
    ''' Creates a line load from endpoint i to endpoint j. The i-end force and moment are passed at
    ''' creation, and the j-end values are applied only when they differ from the i-end.
    ''' </summary>
    Private Function AddOneZENLELIXLineLoad(ZENLELIXLineLoad As rvtLineLoads) As ElementId
        Try
            Dim zenlelixLoadCaseId As ElementId = modImportNew.FindLoadCaseIdFromName(ZENLELIXLineLoad.LoadCaseName)
            Dim xyzi As New XYZ(ZENLELIXLineLoad.xi, ZENLELIXLineLoad.yi, ZENLELIXLineLoad.zi)
            Dim flVeci As New XYZ(ZENLELIXLineLoad.Fxi, ZENLELIXLineLoad.Fyi, ZENLELIXLineLoad.Fzi)
            Dim flVeciM As New XYZ(ZENLELIXLineLoad.Mxi, ZENLELIXLineLoad.Myi, ZENLELIXLineLoad.Mzi)

            Dim xyzj As New XYZ(ZENLELIXLineLoad.xj, ZENLELIXLineLoad.yj, ZENLELIXLineLoad.zj)
            Dim flVecj As New XYZ(ZENLELIXLineLoad.Fxj, ZENLELIXLineLoad.Fyj, ZENLELIXLineLoad.Fzj)
            Dim flVecjM As New XYZ(ZENLELIXLineLoad.Mxj, ZENLELIXLineLoad.Myj, ZENLELIXLineLoad.Mzj)

            ' No load type and no sketch plane are given, so Revit defaults apply.
            Dim newLineLoad = LineLoad.Create(modGlobal.pApplication.ActiveUIDocument.Document, xyzi, xyzj, flVeci, flVeciM, Nothing, Nothing)
            ' The tolerance is used for both vector comparisons below.
            Const thresholdFactor As Double = 0.0000006852177964766101
            ' ForceVector2 is set when either the forces or the moments differ between the ends.
            ' With Fzi = Fzj = -2 and Mzi = 0, Mzj = 1, for instance, ForceVector2 is set to the
            ' unchanged force and MomentVector2 is also set. Or evaluates both comparisons.
            If Not flVecj.IsAlmostEqualTo(flVeci, thresholdFactor) Or Not flVecjM.IsAlmostEqualTo(flVeciM, thresholdFactor) Then
                newLineLoad.ForceVector2 = flVecj
            End If
            ' MomentVector2 is set only when the end moments differ.
            If Not flVecjM.IsAlmostEqualTo(flVeciM, thresholdFactor) Then
                newLineLoad.MomentVector2 = flVecjM
            End If
            If zenlelixLoadCaseId <> ElementId.InvalidElementId Then
                newLineLoad.LoadCaseId = zenlelixLoadCaseId
            End If

            ' Mark it as imported by ZenleLixXRevit
            Dim commentsParameter = newLineLoad.Parameter(BuiltInParameter.ALL_MODEL_COMMENTS)
            If commentsParameter IsNot Nothing AndAlso Not String.IsNullOrEmpty(ZENLELIXLineLoad.GUIDS.ETABSGUID) Then
                commentsParameter.Set(ZENLELIXLineLoad.GUIDS.ETABSGUID)
            End If

            Return newLineLoad.Id
        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new line load")
            Return ElementId.InvalidElementId
        End Try
    End Function

    ''' <summary>
    ''' This follows the same pattern as the point and line loads, but the progress text is
    ''' rewritten for each attempt, whether or not it succeeded. areaLoadsToReplaceIds is used only
    ''' for the log note.
    ''' </summary>
    Private Sub AddNewAreaLoads(AutodeskModel As S_AutoDeskModel, ByRef currentListIndex As Integer, etabsAreaLoadsInRevit As SortedSet(Of Integer), areaLoadsToReplaceIds As SortedDictionary(Of Integer, ElementId))
        Dim numberAdded As Integer = 0
        For AreaLoadNumber As Integer = 1 To AutodeskModel.NumberRevitAreaLoads
            Dim etabsAreaLoadNotInRevit As Boolean
            If EXRFileVersionNumber < 5 Then
                etabsAreaLoadNotInRevit = AutodeskModel.RevitAreaLoads(AreaLoadNumber).ID = -1
            Else
                etabsAreaLoadNotInRevit = Not etabsAreaLoadsInRevit.Contains(AreaLoadNumber)
            End If
            If etabsAreaLoadNotInRevit Then numberAdded += 1
        Next AreaLoadNumber
        If numberAdded = 0 Then
            Exit Sub
        End If

        modXMLWriter.XMLMainElementAdd("Add-New-AreaLoad", "19", 0, Nothing, Nothing)

        Dim NumberAreaLoadsDone As Integer = 0
        For AreaLoadNumber As Integer = 1 To AutodeskModel.NumberRevitAreaLoads
            If GetFormCancelled() Then
                Exit Sub
            End If
            Dim etabsAreaLoadNotInRevit As Boolean
            If EXRFileVersionNumber < 5 Then
                etabsAreaLoadNotInRevit = AutodeskModel.RevitAreaLoads(AreaLoadNumber).ID = -1
            Else
                etabsAreaLoadNotInRevit = Not etabsAreaLoadsInRevit.Contains(AreaLoadNumber)
            End If
            If etabsAreaLoadNotInRevit Then
                ' The model's arc table is passed along so that curved boundaries can be rebuilt.
                Dim newLoadId = AddOneZENLELIXAreaLoad(AutodeskModel.RevitAreaLoads(AreaLoadNumber), AutodeskModel.RevitArcs)
                If newLoadId <> ElementId.InvalidElementId Then
                    NumberAreaLoadsDone += 1
                    Dim note As String = ""
                    ' When the index is also listed in areaLoadsToReplaceIds, the log note names
                    ' the element being replaced.
                    If areaLoadsToReplaceIds.ContainsKey(AreaLoadNumber) Then
                        note = "to replace " & areaLoadsToReplaceIds(AreaLoadNumber).ToString
                    End If
                    LogChange("Added Area Load", newLoadId, note)
                End If
                ' This update runs outside the success check, so a failed load still refreshes the
                ' displayed count.
                sForm.lstActivity.Items(currentListIndex) = "  Total Area Loads Added...(" & Trim$(Str$(NumberAreaLoadsDone)) & "/" & Trim$(Str$(numberAdded)) & ")"
                sForm.lstActivity.Refresh()

                ' While NumberAreaLoadsDone stays at 0 (for example after failures), DoEvents runs
                ' on every attempt.
                If (NumberAreaLoadsDone Mod 25) = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
        Next AreaLoadNumber
        ' The index advances only if at least one area load was created.
        If NumberAreaLoadsDone > 0 Then
            currentListIndex += 1
        End If
    End Sub

    ''' <summary>
    ''' Turns one area-load record into a Revit AreaLoad with a single boundary loop. It returns
    ''' InvalidElementId for boundaries with two or fewer points and for any exception, which it
    ''' also reports as a warning.
    ''' </summary>
    Friend Function AddOneZENLELIXAreaLoad(ZENLELIXAreaLoad As rvtAreaLoads, csiarcs() As rvtArcs) As ElementId
        Try

            If ZENLELIXAreaLoad.NumberCurvePoints <= 2 Then
                Return ElementId.InvalidElementId
            End If

            Dim zenlelixLoadCaseId As ElementId = modImportNew.FindLoadCaseIdFromName(ZENLELIXAreaLoad.LoadCaseName)

            Dim aLoad As AreaLoad = Nothing

            Dim zVal As Double = ZENLELIXAreaLoad.LoadZ
            ' RefPointZ(1) is treated as the Z component of the shell's normal. A value within
            ' 0.01 of +1 or -1 counts as horizontal; for example -0.995 gives |0.995 - 1| = 0.005,
            ' which is horizontal.
            Dim isHorizontalShell As Boolean = Math.Abs(Math.Abs(ZENLELIXAreaLoad.RefPointZ(1)) - 1) < 0.01
            Dim IsPositiveDirection As Boolean = True
            ' A normal near -1 flips the Z load value and marks the direction negative. With
            ' RefPointZ(1) = -0.995, |-0.995 + 1| = 0.005 ≤ 0.01, so zVal becomes -LoadZ. A value
            ' of 0.5 leaves zVal unchanged.
            If Math.Abs(ZENLELIXAreaLoad.RefPointZ(1) + 1) <= 0.01 Then
                zVal = -zVal
                IsPositiveDirection = False
            End If

            ' The boundary is copied into a plane-area record so the arc helpers can work on it.
            Dim planeArea = GetAreaLoadPlaneArea(ZENLELIXAreaLoad)

            Dim cwArcCount As Integer
            Dim ccwArcCount As Integer
            ' cwArcCount and ccwArcCount are filled by the call but not used afterwards; only the
            ' total decides which path is taken.
            Dim NumberofArcs_AreaLoad As Integer = modImportNew.CountAreaArcs(planeArea, csiarcs, ccwArcCount, cwArcCount)

            Dim minZ As Double
            Dim curveDirectionIsPositive As Boolean
            Dim curves As List(Of Curve)
            ' Arcs are rebuilt only for horizontal shells that have at least one arc. Any other
            ' case, including a sloped shell with arcs, gets straight segments. And evaluates both
            ' operands.
            If (NumberofArcs_AreaLoad > 0) And isHorizontalShell Then
                curveDirectionIsPositive = True
                curves = modImportNew.CreateRevitFloorCurvesList(ZENLELIXAreaLoad.NumberCurvePoints, planeArea, ZENLELIXAreaLoad.CurvePointX, ZENLELIXAreaLoad.CurvePointY, ZENLELIXAreaLoad.CurvePointz, csiarcs, False, minZ, curveDirectionIsPositive)
                ' When the direction reported back for the curves no longer matches the normal's
                ' direction, zVal is negated again so the load keeps its sense relative to the
                ' loop.
                If isHorizontalShell AndAlso IsPositiveDirection <> curveDirectionIsPositive Then
                    zVal = -zVal
                End If
            Else
                curves = CreateCurvesFromPointCoords(ZENLELIXAreaLoad.NumberCurvePoints, ZENLELIXAreaLoad.CurvePointX, ZENLELIXAreaLoad.CurvePointY, ZENLELIXAreaLoad.CurvePointz)
            End If
            ' The curves must join end to end, or CurveLoop.Append throws and the catch returns
            ' InvalidElementId.
            Dim loop1 As CurveLoop = CreateCurveLoopFromCurveList(curves)

            ' The X and Y load components are used as given, and only Z carries the sign
            ' corrections made above.
            Dim maskDirection As New XYZ(ZENLELIXAreaLoad.LoadX, ZENLELIXAreaLoad.LoadY, zVal)
            Dim loopList As List(Of CurveLoop) = New List(Of CurveLoop)
            loopList.Add(loop1)
            aLoad = AreaLoad.Create(modGlobal.pApplication.ActiveUIDocument.Document,
                                    loopList, maskDirection, Nothing)

            Dim ignored As Boolean
            ' The head offset parameter is set to 0, and the success flag is discarded.
            RevitDBUtils.SetIntegerParameter(aLoad, BuiltInParameter.INSTANCE_HEAD_OFFSET_PARAM, 0, ignored)

            If zenlelixLoadCaseId <> ElementId.InvalidElementId Then
                aLoad.LoadCaseId = zenlelixLoadCaseId
            End If

            ' Mark it as imported by ZenleLixXRevit
            Dim commentsParameter = aLoad.Parameter(BuiltInParameter.ALL_MODEL_COMMENTS)
            If commentsParameter IsNot Nothing AndAlso Not String.IsNullOrEmpty(ZENLELIXAreaLoad.GUIDS.ETABSGUID) Then
                commentsParameter.Set(ZENLELIXAreaLoad.GUIDS.ETABSGUID)
            End If

            Return aLoad.Id
        Catch ex As System.Exception
            AddWarning(ex.Message, 0, "add new area load")
            Return ElementId.InvalidElementId
        End Try
    End Function

    ''' <summary>
    ''' Builds a closed polygon from 1-based coordinate arrays by joining each point to the next and
    ''' the last point back to the first. With numPoints = 4, the edges are 1-2, 2-3, 3-4 and 4-1.
    ''' </summary>
    Private Function CreateCurvesFromPointCoords(numPoints As Integer, x() As Double, y() As Double, z() As Double) As List(Of Curve)
        Dim res As List(Of Curve) = New List(Of Curve)
        Dim newCurve As Curve
        Dim tmp As XYZ

        Dim nextIndex As Integer
        Dim prevPt As XYZ
        For i As Integer = 1 To numPoints
            prevPt = New XYZ(x(i), y(i), z(i))
            nextIndex = If(i = numPoints, 1, i + 1)
            tmp = New XYZ(x(nextIndex), y(nextIndex), z(nextIndex))

            ' Line.CreateBound throws when two consecutive points coincide or are closer than
            ' Revit's tolerance. The exception propagates to the caller's catch.
            newCurve = Line.CreateBound(prevPt, tmp)

            res.Add(newCurve)
        Next

        Return res
    End Function


    ''' <summary>
    ''' Appends the curves in list order. Revit requires each curve to start where the previous one
    ''' ended.
    ''' </summary>
    Private Function CreateCurveLoopFromCurveList(curves As List(Of Curve)) As CurveLoop
        Dim res As CurveLoop = New CurveLoop
        For Each c As Curve In curves
            res.Append(c)
        Next
        Return res
    End Function


    ''' <summary>
    ''' Copies the area load's boundary into a new rvtPlaneArea. The point arrays are cloned, so
    ''' changes made through planeArea do not reach the area-load record.
    ''' </summary>
    Private Function GetAreaLoadPlaneArea(ZENLELIXAreaLoad As rvtAreaLoads) As rvtPlaneArea
        Dim planeArea = New rvtPlaneArea
        planeArea.NumberPoints = ZENLELIXAreaLoad.NumberCurvePoints
        planeArea.Ptx = DirectCast(ZENLELIXAreaLoad.CurvePointX.Clone(), Double())
        planeArea.Pty = DirectCast(ZENLELIXAreaLoad.CurvePointY.Clone(), Double())
        planeArea.Ptz = DirectCast(ZENLELIXAreaLoad.CurvePointz.Clone(), Double())
        ' arcNo gets bounds 0 to NumberPoints, matching the 1-based point arrays; index 0 is left
        ' at zero.
        ReDim planeArea.arcNo(planeArea.NumberPoints)

        For i As Integer = 1 To planeArea.NumberPoints
            ' Each point's arc number is taken from the same index of ForceX and converted with
            ' CInt, which rounds to the nearest integer.
            planeArea.arcNo(i) = CInt(ZENLELIXAreaLoad.ForceX(i))
        Next i

        Return planeArea
    End Function


End Module
