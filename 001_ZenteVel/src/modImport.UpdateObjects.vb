' Synchronises existing Revit elements with an imported analysis model, one element class per
' pass: wall openings, floors, floor openings, frame family instances, load cases and load
' combinations. Each pass collects elements of one class and hands each to a per-element update
' routine. Routines that report flags sort the element id into collections the caller owns: IDSet
' for elements to erase, a replace map, or the pass's returned set or map of model indices. The
' ByRef tot counter, the module counter tmpNumberRevitOpenings and the rows of sForm.lstActivity
' carry progress across passes. Any pass returns Nothing as soon as GetFormCancelled reports true,
' so callers must test for Nothing before using the result.
Option Strict Off
Option Explicit On

Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Structure
Imports System.Collections.Generic

Partial Module modImport
 


#Region "Update Items"

    ''' <summary>
    ''' Walks every Opening and processes only those whose category id is -2000997; the floor
    ''' openings pass skips exactly these, so each opening is counted by only one of the two passes.
    ''' The result maps a model index to the Revit element id for each opening that
    ''' UpdateOneRevitWallOpening matched with a positive index.
    ''' </summary>
    Private Function UpdateWallOpeningsToRevitApplication(ByVal AutodeskModel As S_AutoDeskModel, ByRef tot As Integer, ByRef IDSet As List(Of ElementId)) As SortedDictionary(Of Integer, ElementId)


        ' When DoRevitSelectedItemsOnly is set, only the user's current selection is walked, not
        ' the whole document.
        Dim collector As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Opening), DoRevitSelectedItemsOnly)

        ' Keyed by model index, so if two openings report the same index the later one in
        ' collector order overwrites the earlier one.
        Dim openingsToIDs As New SortedDictionary(Of Integer, ElementId)

        Dim rvtDoc As Document = pApplication.ActiveUIDocument.Document

        For Each rvtObjId As ElementId In collector
            If GetFormCancelled() Then
                Return Nothing
            End If

            Dim ele As Element = rvtDoc.GetElement(rvtObjId)
            Dim rvtOpening As Opening = TryCast(ele, Opening)

            If rvtOpening Is Nothing Then
                Continue For
            End If

            Dim cat As Category = ele.Category
            ' An element without a category gets -1, which can never equal the tested id, so it is
            ' silently skipped.
            Dim bic As BuiltInCategory = If(cat IsNot Nothing, cat.Id.IntegerValue, -1)

            If CInt(bic) = -2000997 Then
                Try
                    tot += 1 ' Keep a total elements for the prgress bar
                    ' Throttles the status text: row 1 is rewritten at the first element and then
                    ' every fifth one (tot = 1, 5, 10, 15...). Because tot is shared, the rhythm
                    ' continues from the previous pass rather than restarting.
                    If tot = 1 Or tot Mod 5 = 0 Then
                        sForm.lstActivity.Items.Item(1) = "Processing " & ele.Name & "..." & Trim(Str(tot))
                        sForm.lstActivity.Refresh()
                    End If
                    ' Every 25th element lets the form process pending window messages, so it
                    ' stays responsive during long loops.
                    If tot Mod 25 = 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If


                    XMLMainElementAdd("Update-Wall", "5", 0, Nothing, Nothing)

                    Dim eraseIt As Boolean = False
                    ' The returned index is only kept when it is above zero; zero or a negative
                    ' value means the opening has no place in the returned map.
                    Dim index As Integer = UpdateOneRevitWallOpening(AutodeskModel, rvtOpening, eraseIt)
                    ' An opening flagged for erasing goes only to IDSet and never into the
                    ' returned map, even if it also returned an index.
                    If eraseIt Then
                        ' updates to the Tool version of Revit and deletes 
                        ' the previous element
                        IDSet.Add(ele.Id)
                    ElseIf index > 0 Then
                        openingsToIDs(index) = ele.Id
                    End If

                    ' Shared with the floor openings pass, so row 9 shows a running total over
                    ' both passes. The row stops changing once the count passes NoEOpenings,
                    ' although the list is still refreshed.
                    tmpNumberRevitOpenings += 1
                    If Not sForm Is Nothing Then
                        If tmpNumberRevitOpenings <= NoEOpenings Then
                            sForm.lstActivity.Items.Item(9) = "  Total Openings Updated...(" & Trim(Str(tmpNumberRevitOpenings)) & "/" & Trim(Str(NoEOpenings)) & ")"
                        End If
                        sForm.lstActivity.Refresh()
                    End If


                Catch ex As Exception
                    ' A failure on one opening becomes a warning and the loop moves on; tot has
                    ' already been incremented for it.
                    AddWarning(ex.Message, ele.Id.IntegerValue, "update wall opening")
                End Try
            End If

        Next

        Return openingsToIDs ' A_Objects With Updated Things

    End Function

    ''' <summary>
    ''' Returns model index to element id for floors updated in place. Floors flagged for
    ''' replacement are written into the caller's floorsToReplaceIds instead, and floors flagged for
    ''' erasing go to IDSet.
    ''' </summary>
    Private Function UpdateFloorsToRevitApplication(ByVal AutodeskModel As S_AutoDeskModel, ByRef tot As Integer,
                                                    ByRef floorsToReplaceIds As SortedDictionary(Of Integer, ElementId),
                                                    ByRef IDSet As List(Of ElementId)) As SortedDictionary(Of Integer, ElementId)

        Dim collector As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Floor), DoRevitSelectedItemsOnly)

        Dim rvtDoc As Document = pApplication.ActiveUIDocument.Document

        Dim numModified As Integer = 0
        Dim todoFloors As New SortedDictionary(Of Integer, ElementId)

        For Each rvtObjId As ElementId In collector
            If GetFormCancelled() Then
                Return Nothing
            End If

            Dim ele As Element = rvtDoc.GetElement(rvtObjId)
            Dim rvtFloor As Floor = TryCast(ele, Floor)

            If rvtFloor Is Nothing Then
                Continue For
            End If

            Try
                ' tot counts every Floor reached, including those skipped below for having no
                ' analytical model.
                tot = tot + 1 ' Keep a total elements for the prgress bar
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items.Item(1) = "Processing " & ele.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If tot Mod 25 = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If


                ' A floor without an analytical model is skipped after tot has counted it but
                ' before numModified does. In that case the row 8 count can stay below
                ' NumberRevitFloors.
                Dim rvtAnalyticalModel As AnalyticalModel = ele.GetAnalyticalModel()
                If rvtAnalyticalModel Is Nothing Then
                    Continue For
                End If


                XMLMainElementAdd("Update-Floor", "6", 0, Nothing, Nothing)

                Dim replaceIt As Boolean = False
                Dim eraseIt As Boolean = False
                ' One Revit floor can match several model indices; each index is mapped to the
                ' same element id, and a later floor with the same index overwrites it.
                Dim indices As List(Of Integer) = UpdateOneRevitFloor(AutodeskModel, rvtFloor, replaceIt, eraseIt)

                ' eraseIt takes precedence: such a floor goes only to IDSet, whatever
                ' replaceIt says.
                If eraseIt Then
                    ' The element is part of the "To Revit Elements set" because it is to be erased
                    IDSet.Add(ele.Id)
                ElseIf Not indices Is Nothing Then
                    If replaceIt Then
                        For Each index As Integer In indices
                            ' The element is set to be delete an the name is recycled for use in the 
                            ' replacing frame
                            floorsToReplaceIds(index) = ele.Id
                        Next
                    Else
                        For Each index As Integer In indices
                            ' The element is part of the "To Revit Elements set"
                            todoFloors(index) = ele.Id
                        Next
                    End If

                End If

                ' Counted whenever UpdateOneRevitFloor returns without throwing, even when it gave
                ' no indices.
                numModified += 1

                If Not (sForm Is Nothing) Then
                    ' Row 8 is written only when the list already has at least nine rows.
                    If sForm.lstActivity.Items.Count > 8 Then
                        sForm.lstActivity.Items.Item(8) = "  Total Floors Updated...(" & Trim(Str(numModified)) & "/" & Trim(Str(AutodeskModel.NumberRevitFloors)) & ")"
                        sForm.lstActivity.Refresh()
                    End If
                End If


            Catch ex As Exception
                AddWarning(ex.Message, ele.Id.IntegerValue, "update floor")
            End Try
        Next

        Return todoFloors ' floors with updated Things

    End Function

    ''' <summary>
    ''' Same sorting as the floors pass but for openings outside category -2000997. Replace
    ''' candidates go into the caller's openingsToReplaceIds and in-place updates into the returned
    ''' map.
    ''' </summary>
    Private Function UpdateFloorOpeningsToRevitApplication(ByVal AutodeskModel As S_AutoDeskModel, ByRef tot As Integer,
                                                           ByRef openingsToReplaceIds As SortedDictionary(Of Integer, ElementId),
                                                           ByRef IDSet As List(Of ElementId)) As SortedDictionary(Of Integer, ElementId)

        ' Openings in the wall pass category are skipped here, so each Opening in the collection
        ' goes to only one pass and adds to the shared openings counter once.
        Dim collector As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Opening), DoRevitSelectedItemsOnly)

        Dim openingsToIDs As New SortedDictionary(Of Integer, ElementId)
        Dim rvtDoc As Document = pApplication.ActiveUIDocument.Document


        For Each rvtObjId As ElementId In collector
            If GetFormCancelled() Then
                Return Nothing
            End If

            Dim ele As Element = rvtDoc.GetElement(rvtObjId)
            Dim rvtOpening As Opening = TryCast(ele, Opening)

            If rvtOpening Is Nothing Then
                Continue For
            End If

            Dim cat As Category = ele.Category
            Dim bic As BuiltInCategory = If(cat IsNot Nothing, cat.Id.IntegerValue, -1)
            ' Openings in this category belong to the wall openings pass and are left out here, so
            ' neither tot nor the shared openings counter sees them twice.
            If CInt(bic) = -2000997 Then
                Continue For
            End If


            Try
                tot = tot + 1 ' Keep a total elements for the prgress bar
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items.Item(1) = "Processing " & ele.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If tot Mod 25 = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If


                ' Recorded under the same "Update-Floor" entry and code as the floors pass.
                XMLMainElementAdd("Update-Floor", "6", 0, Nothing, Nothing)

                Dim replaceIt As Boolean = False
                Dim eraseIt As Boolean = False
                Dim indices As List(Of Integer) = UpdateOneRevitFloorOpening(AutodeskModel, rvtOpening, replaceIt, eraseIt)

                If eraseIt Then
                    ' The element is part of the "To Revit Elements set" because it is to be erased
                    IDSet.Add(ele.Id)
                ElseIf Not indices Is Nothing Then
                    If replaceIt Then
                        For Each index As Integer In indices
                            ' The element is set to be delete an the name is recycled for use in the 
                            ' replacing frame
                            openingsToReplaceIds(index) = ele.Id
                        Next
                    Else
                        For Each index As Integer In indices
                            ' The element is part of the "To Revit Elements set"
                            openingsToIDs(index) = ele.Id
                        Next
                    End If

                End If


                ' Continues the count started by the wall openings pass; see the matching block
                ' there.
                tmpNumberRevitOpenings += 1
                If Not (sForm Is Nothing) Then
                    If tmpNumberRevitOpenings <= NoEOpenings Then
                        sForm.lstActivity.Items.Item(9) = "  Total Openings Updated...(" & Trim(Str(tmpNumberRevitOpenings)) & "/" & Trim(Str(NoEOpenings)) & ")"
                    End If
                    sForm.lstActivity.Refresh()
                End If


            Catch ex As Exception
                AddWarning(ex.Message, ele.Id.IntegerValue, "update floor opening")
            End Try
        Next

        Return openingsToIDs

    End Function

    ''' <summary>
    ''' The dictionaries, the list and the set are passed ByVal, but they are reference types, so
    ''' entries added here are visible to the caller. The returned set holds the model indices of
    ''' frames matched to existing instances; precast slabs go into etabsFloorsInRevit instead.
    ''' </summary>
    Private Function UpdateFramesToRevitApplication(ByVal AutodeskModel As S_AutoDeskModel, ByRef tot As Integer,
                                                    ByVal framesToMoveIds As SortedDictionary(Of Integer, Integer),
                                                    ByVal frameDisplacements As SortedDictionary(Of Integer, XYZ),
                                                    ByVal framesToReplaceIds As SortedDictionary(Of Integer, ElementId),
                                                    ByVal IDSet As List(Of ElementId),
                                                    ByVal etabsFloorsInRevit As SortedDictionary(Of Integer, ElementId)) As SortedSet(Of Integer)

        Dim collector As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(FamilyInstance), DoRevitSelectedItemsOnly)

        Dim rvtDoc As Document = pApplication.ActiveUIDocument.Document
        Dim numModifiedFrames As Integer = 0
        Dim frames As New SortedSet(Of Integer)

        ' Unlike the other element passes, one XML entry is written for the whole frames pass, not
        ' one per element.
        XMLMainElementAdd("Update-Frame", "7", 0, Nothing, Nothing)

        For Each rvtObjId As ElementId In collector
            If GetFormCancelled() Then
                Return Nothing
            End If

            Dim ele As Element = rvtDoc.GetElement(rvtObjId)

            Dim frameModel As FamilyInstance = TryCast(ele, FamilyInstance)
            If frameModel Is Nothing Then
                Continue For
            End If

            ' An instance whose id cannot be read is skipped before tot or the frame counter is
            ' touched.
            Try
                Dim model_Id = ele.Id.IntegerValue
            Catch ex As Exception
                Continue For
            End Try


            Try
                tot = tot + 1 ' Keep a total elements for the progress bar
                If tot = 1 Or tot Mod 5 = 0 Then
                    sForm.lstActivity.Items.Item(1) = "Processing " & ele.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If
                If tot Mod 25 = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                Dim moveIt As Boolean = False
                Dim replaceIt As Boolean = False
                Dim eraseIt As Boolean = False
                ' Starts at zero, so a frame the update routine does not move keeps a zero
                ' displacement.
                Dim displacement As XYZ = New XYZ(0, 0, 0)
                Dim isPrecastSlab As Boolean = False
                ' moveIt, replaceIt, eraseIt, displacement and isPrecastSlab are outputs set by
                ' UpdateOneFrameModel and decide where the element id is recorded below.
                Dim indices As List(Of Integer) = UpdateOneFrameModel(AutodeskModel, frameModel, moveIt, replaceIt,
                                                                      eraseIt, displacement, isPrecastSlab)

                ' eraseIt sends the element only to IDSet. The move and replace maps are
                ' filled only when it is false and isPrecastSlab is false.
                If eraseIt Then
                    ' The element is part of the "To Revit Elements set" because it is to be erased
                    IDSet.Add(ele.Id)
                ElseIf Not indices Is Nothing And Not isPrecastSlab Then
                    If replaceIt Then
                        For Each index As Integer In indices
                            ' The element is set to be delete an the name is recycled for use in the 
                            ' replacing frame
                            framesToReplaceIds(index) = ele.Id
                        Next
                    ElseIf (moveIt) Then
                        ' Moves are keyed by the Revit element's integer id, not by model index,
                        ' and only the first index is kept. For example, element 1234 with indices
                        ' {7, 9} stores 1234 -> 7 and its displacement under 1234.
                        framesToMoveIds(ele.Id.IntegerValue) = indices.First
                        frameDisplacements(ele.Id.IntegerValue) = displacement
                    End If
                End If

                ' This test is separate from the one above, so an element moved, or
                ' one sent to IDSet, still lands in frames when replaceIt is false and indices is
                ' not empty.
                If Not replaceIt AndAlso (Not indices Is Nothing) AndAlso (indices.Count >= 1) Then
                    If isPrecastSlab Then
                        ' Precast slabs are keyed by their first index only.
                        ' Later elements with the same index overwrite earlier ones.
                        etabsFloorsInRevit(indices.First) = ele.Id
                    Else
                        ' The element is part of the "To Revit Elements set"
                        frames.UnionWith(indices)
                    End If
                End If

                ' Counts every instance that reached this point, including precast slabs and
                ' instances with no indices.
                numModifiedFrames = numModifiedFrames + 1
                If numModifiedFrames <= AutodeskModel.NumberRevitLines Then
                    sForm.lstActivity.Items.Item(4) = "  Total Frames Updated...(" & Trim(Str(numModifiedFrames)) & "/" & Trim(Str(AutodeskModel.NumberRevitLines)) & ")"
                    sForm.lstActivity.Refresh()
                End If


            Catch ex As Exception
                AddWarning(ex.Message, ele.Id.IntegerValue, "update frame")
            End Try
        Next

        Return frames

    End Function

    ''' <summary>
    ''' Always reads every LoadCase in the document, ignoring the selection filter. For each name
    ''' found in rvtLoadCaseNamesToIndices, it writes the model case's Category as an element id
    ''' parameter and records the index in the returned set.
    ''' </summary>
    Friend Function UpdateLoadCasesToRevitApplication(ByVal AutodeskModel As S_AutoDeskModel, ByRef tot As Integer, ByVal update As Boolean) As SortedSet(Of Integer)

        Dim loadcases As New SortedSet(Of Integer)
        Dim collector As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(LoadCase), False)
        Dim rvtDoc As Document = pApplication.ActiveUIDocument.Document

        XMLMainElementAdd("Update-Load-Case", "8", 0, Nothing, Nothing)


        Dim numModdLoadCases As Integer = 0
        For Each rvtobjid As ElementId In collector
            If GetFormCancelled() Then
                Return Nothing
            End If

            Dim ele As Element = rvtDoc.GetElement(rvtobjid)

            Dim rvtLoadCase As LoadCase = TryCast(ele, LoadCase)
            If rvtLoadCase Is Nothing Then
                Continue For
            End If

            Try
                tot = tot + 1 ' Keep a total elements for the prgress bar
                ' With update set, row 1 is rewritten for every load case rather than every fifth
                ' element.
                If update Then
                    sForm.lstActivity.Items.Item(1) = "Processing " & ele.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If


                If tot Mod 25 = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                Dim index As Integer = 0
                Dim metricLoad As Boolean = False
                ' Matching is by exact element name. Load cases whose names are not in the map are
                ' counted in tot but otherwise left untouched, with no warning.
                If AutodeskModel.rvtLoadCaseNamesToIndices.ContainsKey(ele.Name) Then
                    index = AutodeskModel.rvtLoadCaseNamesToIndices(ele.Name)

                    ' An index of 0 is treated as no entry and skipped.
                    If index = 0 Then
                        Continue For
                    End If

                    ' The model's Category value is turned into an ElementId and written into
                    ' built-in parameter -1015253 through RevitDBUtils.SetIdParameter.
                    Dim loadType As ElementId = New ElementId(AutodeskModel.RevitLoadCases(index).Category)
                    RevitDBUtils.SetIdParameter(ele, CType(-1015253, BuiltInParameter), loadType, metricLoad)

                    loadcases.Add(index)
                    numModdLoadCases = numModdLoadCases + 1
                    ' Both sides of And are evaluated, but the row is only written when sForm
                    ' exists and the count is within NumberRevitLoadCases.
                    If sForm IsNot Nothing And numModdLoadCases <= AutodeskModel.NumberRevitLoadCases Then
                        sForm.lstActivity.Items.Item(10) = "  Total Load Cases Updated...(" & Trim(Str(numModdLoadCases)) & "/" & Trim(Str(AutodeskModel.NumberRevitLoadCases)) & ")"
                        sForm.lstActivity.Refresh()
                    End If
                End If

            Catch ex As Exception
                AddWarning(ex.Message, ele.Id.IntegerValue, "update load case")
            End Try

        Next

        Return loadcases

    End Function

    ''' <summary>
    ''' Always reads every LoadCombination in the document. Each one whose name is in
    ''' rvtLoadComboNamesToIndices has its components rebuilt from the matching model combination,
    ''' and that index is added to the returned set.
    ''' </summary>
    Friend Function UpdateLoadCombosToRevitApplication(ByVal AutodeskModel As S_AutoDeskModel, ByRef tot As Integer, ByVal update As Boolean) As SortedSet(Of Integer)

        Dim loadcombos As New SortedSet(Of Integer)
        Dim collector As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(LoadCombination), False)
        Dim rvtDoc As Document = pApplication.ActiveUIDocument.Document

        XMLMainElementAdd("Update-Load-Combo", "12", 0, Nothing, Nothing)


        Dim numModdLoadCombos As Integer = 0
        For Each rvtobjid As ElementId In collector
            If GetFormCancelled() Then
                Return Nothing
            End If

            Dim ele As Element = rvtDoc.GetElement(rvtobjid)

            Dim loadCombo As LoadCombination = TryCast(ele, LoadCombination)
            If loadCombo Is Nothing Then
                Continue For
            End If

            Try
                tot = tot + 1 ' Keep a total elements for the prgress bar
                If update Then
                    sForm.lstActivity.Items.Item(1) = "Processing " & ele.Name & "..." & Trim(Str(tot))
                    sForm.lstActivity.Refresh()
                End If


                If tot Mod 25 = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                Dim index As Integer = 0
                If AutodeskModel.rvtLoadComboNamesToIndices.ContainsKey(ele.Name) Then
                    index = AutodeskModel.rvtLoadComboNamesToIndices(ele.Name)
                    ' The index is added before the rebuild. Because UpdateOneLoadCombo catches
                    ' its own errors, a combination whose rebuild failed is still reported as
                    ' updated.
                    loadcombos.Add(index)
                    UpdateOneLoadCombo(loadCombo, AutodeskModel.RevitLoadCombos(index), index)
                    numModdLoadCombos = numModdLoadCombos + 1
                    If numModdLoadCombos <= AutodeskModel.NumberRevitLoadCombos Then
                        ' Row 14 is written without checking sForm for Nothing, unlike the load
                        ' case pass.
                        sForm.lstActivity.Items.Item(14) = "  Total Load Combos Updated...(" & Trim(Str(numModdLoadCombos)) & "/" & Trim(Str(AutodeskModel.NumberRevitLoadCombos)) & ")"
                        sForm.lstActivity.Refresh()
                    End If
                End If

            Catch ex As Exception
                AddWarning(ex.Message, ele.Id.IntegerValue, "update load combo")
            End Try

        Next

        Return loadcombos

    End Function


    ''' <summary>
    ''' Rebuilds a combination's components from OneLoadCombo, whose LoadCases and Factors arrays
    ''' are read from index 1 to NumberLoadCases, and pairs each case with the factor at the same
    ''' position. Cases that FindLoadCaseIdFromName cannot resolve are dropped, so a combo of three
    ''' cases with one unknown name ends with two components.
    ''' </summary>
    Private Sub UpdateOneLoadCombo(ByRef LoadCombo As LoadCombination, ByVal OneLoadCombo As rvtLoadCombos, ByVal CurrentComboNumber As Integer)

        Try

            Dim loadComponents As New List(Of LoadComponent)

            For index As Integer = 1 To OneLoadCombo.NumberLoadCases
                Dim loadCaseSDId As ElementId = FindLoadCaseIdFromName(OneLoadCombo.LoadCases(index))
                If loadCaseSDId <> ElementId.InvalidElementId Then
                    Dim rvtLoadComponent As LoadComponent = New LoadComponent(loadCaseSDId, OneLoadCombo.Factors(index))
                    loadComponents.Add(rvtLoadComponent)
                End If
            Next

            ' Replaces the whole component list at once, so any component not rebuilt above is
            ' removed from the combination.
            LoadCombo.SetComponents(loadComponents)

        Catch ex As Exception
            ' A failure leaves the combination with whatever components it had before the call and
            ' records the combination's name in the warning.
            AddWarning(ex.Message, LoadCombo.Id.IntegerValue, "create load combo '" & OneLoadCombo.Name & "'")
        End Try

    End Sub


#End Region


End Module
