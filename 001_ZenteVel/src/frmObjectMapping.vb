' Lets the user choose, for each Revit column, beam, brace, floor or wall that maps to several
' ETABS objects, which ETABS object's section will be used to update it. On load, the five global
' mapping dictionaries are deep-copied into private fields, and all edits go to those copies; OK
' assigns the copies back and Cancel just closes. The option buttons pick the object type, and
' FillData lists the Revit IDs for it. FillLstETABSIds lists the mapped ETABS sections for the
' chosen ID, ItemCheck records the pick, and DisplayDiscription summarises the result. Formloading
' mutes the list event handlers while the lists are rebuilt.
Option Strict On
Option Explicit On

Imports REX.Framework


Friend Class frmObjectMapping

    ''' <summary>
    ''' Owning update dialog, read during Load, so it must be assigned before the form is shown.
    ''' </summary>
    Friend m_frmUpdate As ZenteVel.frmUpdate
    ''' <summary>
    ''' Working copies of the global mapping dictionaries, keyed by Revit ID; only cmdOK_Click
    ''' publishes them.
    ''' </summary>
    Private mMappedColumns As SortedDictionary(Of Integer, strMappingObject)
    Private mMappedBeams As SortedDictionary(Of Integer, strMappingObject)
    Private mMappedBraces As SortedDictionary(Of Integer, strMappingObject)
    Private mMappedFloors As SortedDictionary(Of Integer, strMappingObject)
    Private mMappedWalls As SortedDictionary(Of Integer, strMappingObject)

    ''' <summary>
    ''' Model whose RevitLines, RevitWalls and RevitFloors are indexed by the ETABSObjectIndex and
    ''' ETABSSelectedindex values; it must be set before any section name is looked up.
    ''' </summary>
    Friend m_AutoDeskModel As S_AutoDeskModel
    ''' <summary>
    ''' True while FillData rebuilds the lists, so the click and ItemCheck handlers return early and
    ''' do not act on half-filled lists.
    ''' </summary>
    Private Formloading As Boolean

    ''' <summary>
    ''' Writes a three-sentence summary into txt, built from the current contents of lstETABS, so it
    ''' must run after FillLstETABSIds has filled that list. For example: "Description: Beam ID(42)
    ''' was broken into 3 line objects. These line objects have 2 different sections. 'W12' section
    ''' will be used to update Beam ID(42)." The same "line objects" wording is used for floors and
    ''' walls.
    ''' </summary>
    Private Sub DisplayDiscription(ByVal revitId As Integer)
        Dim objectTypeName As String = ""
        ' The distinct-section count and the chosen section come from different sources: the first
        ' from lstETABS item text, the second from the mapping's ETABSSelectedindex.
        Dim countOfSections = FindDifferentSections()
        Dim sections = getCurrentSelectedSection(revitId)

        Me.txt.Text = "Description:"
        If Me.optColumn.Checked = True Then
            objectTypeName = "Column"
        ElseIf Me.optBeam.Checked = True Then
            objectTypeName = "Beam"
        ElseIf Me.optBrace.Checked = True Then
            objectTypeName = "Brace"
        ElseIf Me.optFloor.Checked = True Then
            objectTypeName = "Floor"
        ElseIf Me.optWall.Checked = True Then
            objectTypeName = "Wall"
        End If

        ' Str puts a leading space before non-negative numbers, so Trim removes it before the
        ' count is joined into the text.
        Me.txt.Text = Me.txt.Text & " " &
                      CStr(Me.lstRevit.SelectedItem) & " was broken into" & " " &
                      Trim(Str(Me.lstETABS.Items.Count)) & " " & "line objects." & Chr(13) & Chr(10)

        ' A count of 1 uses the singular wording. Any other value, including 0 for an empty list,
        ' uses the plural form.
        If (countOfSections = 1) Then
            Me.txt.Text = Me.txt.Text & "These line objects have one section." & Chr(13) & Chr(10)
        Else
            Me.txt.Text = Me.txt.Text & "These line objects have" & " " & Trim(Str(countOfSections)) & " different sections." & Chr(13) & Chr(10)
        End If

        ' If revitId is 0 or not in the current dictionary, sections is empty and the text shows
        ' ''.
        Me.txt.Text = Me.txt.Text & "'" & Trim(sections) & "'" & " section will be used to update " & CStr(Me.lstRevit.SelectedItem) & "."

    End Sub

    ''' <summary>
    ''' Counts distinct item texts in lstETABS, ignoring case. For example, "W12", "w12" and "W14"
    ''' give 2.
    ''' </summary>
    Private Function FindDifferentSections() As Integer
        Dim sections As SortedSet(Of String) = New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For i = 0 To Me.lstETABS.Items.Count - 1
            sections.Add(Me.lstETABS.Items.Item(i).ToString)
        Next
        Return sections.Count
    End Function

    ''' <summary>
    ''' Clones the mappings, then enables and chooses a starting option button for each object type,
    ''' and finally fills both lists for the checked type.
    ''' </summary>
    Private Sub frmObjectMapping_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim madeSelection As Boolean

        'Create local copies of the mapped objects (we don't want to
        'overwrite the real mapped objects if Cancel is clicked)
        mMappedColumns = CloneMappingStructures(MappedColumns)
        mMappedBeams = CloneMappingStructures(MappedBeams)
        mMappedBraces = CloneMappingStructures(MappedBraces)
        mMappedFloors = CloneMappingStructures(MappedFloors)
        mMappedWalls = CloneMappingStructures(MappedWalls)
        Call CenterForm(Me)
        Me.lstETABS.SelectionMode = SelectionMode.One

        'Select a starting object type.
        'Only allow items that were selected in UpdateDialog (and that exist are mapped)
        'to be selected here.
        madeSelection = False
        ' A type with no mapped objects is always disabled and unchecked. A type with mappings is
        ' enabled only when the matching check box on m_frmUpdate is Unchecked; when that box is
        ' in any other state, the option keeps its current designer state.
        If mMappedColumns.Count = 0 Then
            Me.optColumn.Checked = False
            Me.optColumn.Enabled = False
        ElseIf m_frmUpdate.chkColumn.CheckState = CheckState.Unchecked Then
            madeSelection = True
            Me.optColumn.Enabled = True
        End If
        If mMappedBeams.Count = 0 Then
            Me.optBeam.Checked = False
            Me.optBeam.Enabled = False
        ElseIf m_frmUpdate.chkBeamBrace.CheckState = CheckState.Unchecked Then
            ' madeSelection makes sure only the first qualifying type in the order beam, brace,
            ' floor, wall gets checked. The column branch sets madeSelection but does not check
            ' optColumn.
            If Not madeSelection Then Me.optBeam.Checked = True
            madeSelection = True
            Me.optBeam.Enabled = True
        End If
        If mMappedBraces.Count = 0 Then
            Me.optBrace.Checked = False
            Me.optBrace.Enabled = False
        ElseIf m_frmUpdate.chkBeamBrace.CheckState = CheckState.Unchecked Then
            If Not madeSelection Then Me.optBrace.Checked = True
            madeSelection = True
            Me.optBrace.Enabled = True
        End If
        If mMappedFloors.Count = 0 Then
            Me.optFloor.Checked = False
            Me.optFloor.Enabled = False
        ElseIf m_frmUpdate.chkFloor.CheckState = CheckState.Unchecked Then
            If Not madeSelection Then Me.optFloor.Checked = True
            madeSelection = True
            Me.optFloor.Enabled = True
        End If
        If mMappedWalls.Count = 0 Then
            Me.optWall.Checked = False
            Me.optWall.Enabled = False
        ElseIf m_frmUpdate.chkWall.CheckState = CheckState.Unchecked Then
            If Not madeSelection Then Me.optWall.Checked = True
            madeSelection = True
            Me.optWall.Enabled = True
        End If

        ' Runs last, because FillData reads which option button is checked.
        Call FillData()

    End Sub

    ''' <summary>
    ''' Builds a new dictionary with the same keys and a Clone of each value. This way, ItemCheck
    ''' changes to ETABSSelectedindex do not reach the global mappings until OK is pressed.
    ''' </summary>
    Private Function CloneMappingStructures(ByVal dic As SortedDictionary(Of Integer, strMappingObject)) As SortedDictionary(Of Integer, strMappingObject)
        Dim newDic As New SortedDictionary(Of Integer, strMappingObject)
        For Each kvp In dic
            newDic(kvp.Key) = kvp.Value.Clone
        Next kvp
        Return newDic

    End Function

    ''' <summary>
    ''' Replaces the global dictionary references with the edited copies, then lets DoFormOK handle
    ''' closing the form.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        'A Copy of all update changes have been made
        'in mCollumns...., so replace the actual object
        MappedColumns = mMappedColumns
        MappedBeams = mMappedBeams
        MappedBraces = mMappedBraces
        MappedFloors = mMappedFloors
        MappedWalls = mMappedWalls
        Call DoFormOK(Me)
    End Sub

    ''' <summary>
    ''' No copy-back is done here, so the globals keep the objects they held before the form opened.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        'If the Cancel button is pressed then it may close the form hence terminating all variables and code

        Me.Close()

    End Sub

    ''' <summary>
    ''' Rebuilds lstRevit for the checked object type, selects its first entry and fills lstETABS
    ''' for that entry. If no option is checked, lstRevit is left as it was.
    ''' </summary>
    Private Sub FillData()

        Dim revitId As Integer

        ' Formloading stays set until the end of the method, so any list events raised during the
        ' rebuild are ignored.
        Formloading = True

        'This Sub fills in the Revit and first Cross object lists
        If Me.optColumn.Checked = True Then
            ' if Columns is clicked then the revit object list is filled in with the names of columns that are cross referenced
            lstRevit.Items.Clear()
            ' Each entry has the form "Column ID(1234)". GetlstRevitItem depends on the ID being
            ' the only text inside the first pair of parentheses.
            For Each revitId In mMappedColumns.Keys
                lstRevit.Items.Add("Column ID(" + revitId.ToString + ")")
            Next revitId
        ElseIf optBeam.Checked = True Then
            lstRevit.Items.Clear()
            For Each revitId In mMappedBeams.Keys
                lstRevit.Items.Add("Beam ID(" + revitId.ToString + ")")
            Next revitId
        ElseIf optBrace.Checked = True Then
            lstRevit.Items.Clear()
            For Each revitId In mMappedBraces.Keys
                lstRevit.Items.Add("Brace ID(" + revitId.ToString + ")")
            Next revitId
        ElseIf optFloor.Checked = True Then
            lstRevit.Items.Clear()
            For Each revitId In mMappedFloors.Keys
                lstRevit.Items.Add("Floor ID(" + revitId.ToString + ")")
            Next revitId
        ElseIf optWall.Checked = True Then
            lstRevit.Items.Clear()
            For Each revitId In mMappedWalls.Keys
                lstRevit.Items.Add("Wall ID(" + revitId.ToString + ")")
            Next revitId
        End If

        ' Items.Clear above resets the selection to -1, so after a refill the first entry is
        ' always the one selected.
        If Me.lstRevit.Items.Count > 0 And Me.lstRevit.SelectedIndex = -1 Then
            Me.lstRevit.SelectedItem = Me.lstRevit.Items.Item(0)
        End If

        'Now fill in the lstETABS list in response to the selected lstRevit item
        If Me.lstRevit.Items.Count > 0 Then
            ' Index 0 is used directly because the previous step has just made the first entry the
            ' selected one.
            revitId = GetlstRevitItem(0)
            FillLstETABSIds(revitId)
        End If

        Formloading = False

    End Sub

    ''' <summary>
    ''' Returns the display name of the section chosen for revitId under the checked object type. It
    ''' returns an empty string when revitId is 0 or not mapped.
    ''' </summary>
    Private Function getCurrentSelectedSection(ByVal revitId As Integer) As String
        Dim sectionName As String = ""
        ' For an Integer, comparing with Nothing is the same as comparing with 0, so ID 0 is
        ' treated as "no selection".
        If revitId = Nothing Then Return sectionName

        If optColumn.Checked AndAlso mMappedColumns.ContainsKey(revitId) Then
            sectionName = GetRevitLineSectionName(mMappedColumns(revitId).ETABSSelectedindex)
        ElseIf optBeam.Checked AndAlso mMappedBeams.ContainsKey(revitId) Then
            sectionName = GetRevitLineSectionName(mMappedBeams(revitId).ETABSSelectedindex)
        ElseIf optBrace.Checked AndAlso mMappedBraces.ContainsKey(revitId) Then
            sectionName = GetRevitLineSectionName(mMappedBraces(revitId).ETABSSelectedindex)
        ElseIf optFloor.Checked AndAlso mMappedFloors.ContainsKey(revitId) Then
            sectionName = GetRevitFloorSectionName(mMappedFloors(revitId).ETABSSelectedindex)
        ElseIf optWall.Checked AndAlso mMappedWalls.ContainsKey(revitId) Then
            sectionName = GetRevitWallSectionName(mMappedWalls(revitId).ETABSSelectedindex)
        End If

        Return sectionName

    End Function

    ''' <summary>
    ''' Reads the raw section name of the Revit line at index. If the type dictionary for the
    ''' checked option (columns, beams or braces) has that name, its tName is returned; otherwise
    ''' the raw name is returned unchanged.
    ''' </summary>
    Private Function GetRevitLineSectionName(ByVal index As Integer) As String
        Dim sectioname As String = m_AutoDeskModel.RevitLines(index).Section.Name

        If optColumn.Checked AndAlso SelectedColumnTypes.ContainsKey(sectioname) Then
            Return SelectedColumnTypes(sectioname).tName
        ElseIf optBeam.Checked AndAlso SelectedBeamTypes.ContainsKey(sectioname) Then
            Return SelectedBeamTypes(sectioname).tName
        ElseIf optBrace.Checked AndAlso SelectedBraceTypes.ContainsKey(sectioname) Then
            Return SelectedBraceTypes(sectioname).tName
        End If

        Return sectioname

    End Function
    ''' <summary>
    ''' Returns the wall's cross-referenced section name when one exists, and otherwise its raw
    ''' section name.
    ''' </summary>
    Private Function GetRevitWallSectionName(ByVal index As Integer) As String
        'Note that our cross references use a wall name without the ID,
        'but our model stores names with the ID, thus the True
        Dim sectioname As String = m_AutoDeskModel.RevitWalls(index).Section(True)

        If ZENLELIXWallSectionXRefrence.ContainsKey(sectioname) Then
            Return ZENLELIXWallSectionXRefrence(sectioname)
        End If

        Return sectioname

    End Function

    Private Function GetRevitFloorSectionName(ByVal index As Integer) As String
        'Our cross reference for floors works like lines, but we also use the ID
        'Otherwise, mirror getSectionName(Line)
        Dim useId = (EXRFileVersionNumber > 3) Or (m_AutoDeskModel.FloorAreaObjectNo(index) > 0)
        ' The ID is included in the section name when the file version is above 3 or the floor has
        ' a positive area object number. Both conditions are always evaluated, because Or does not
        ' short-circuit. The resulting name is the key used for the cross-reference lookup.
        Dim sectioname As String = m_AutoDeskModel.RevitFloors(index).Section(useId)

        If ZENLELIXFloorSectionXRefrence.ContainsKey(sectioname) Then
            Return ZENLELIXFloorSectionXRefrence(sectioname)
        End If

        Return sectioname

    End Function

    ''' <summary>
    ''' Gets the Revit ID back from a lstRevit entry by parsing the text between "(" and ")". It
    ''' returns 0 when index is -1, when there is no "(" or it is the last character, when there is
    ''' no ")", or when the text does not parse.
    ''' </summary>
    Private Function GetlstRevitItem(ByVal index As Integer) As Integer

        ' This Function gets the ID number of object selected
        Dim startPos As Integer
        Dim endPos As Integer
        ' item will hold the count of and also the object ID (if one is present in the List box
        Dim item As String
        'Set initila Object ID to zero incase the List has no object ID
        GetlstRevitItem = 0
        If index = -1 Then Return 0
        item = Me.lstRevit.Items(index).ToString
        startPos = item.IndexOf("("c)
        ' Assigning to the function name earlier sets the return value, so these early exits
        ' return 0.
        If startPos = -1 Or startPos >= item.Length - 1 Then Return GetlstRevitItem
        'Extracts the first object ID
        endPos = item.IndexOf(")")
        If endPos = -1 Then Return GetlstRevitItem
        ' For "Beam ID(42)", startPos is 7 and endPos is 10, so Substring(8, 2) gives "42".
        item = item.Substring(startPos + 1, endPos - (startPos + 1))

        ' If parsing fails, TryParse writes 0 into the return value.
        Integer.TryParse(item, GetlstRevitItem)

    End Function

    ''' <summary>
    ''' Lists one item per ETABS object mapped to revitId, each shown by its section name. Only the
    ''' item whose index equals ETABSSelectedindex is checked, and that item is also selected. The
    ''' description is then refreshed.
    ''' </summary>
    Private Sub FillLstETABSIds(ByVal revitId As Integer)

        Dim selectedindex As Integer
        Dim revitObjectSelectedSectionIndex As Integer
        Dim revitObjectMappedETABSObjectIndex As List(Of Integer)
        Dim i As Integer
        Dim ETABSId As Integer
        Dim ETABSIndex As Integer

        ' ID 0 is the "no selection" value returned by GetlstRevitItem, so nothing is refilled for
        ' it.
        If revitId = Nothing Then Exit Sub

        ' The three line-based types share one path because they all resolve names through
        ' GetRevitLineSectionName. If revitId is not in the dictionary, lstETABS is not cleared.
        If optColumn.Checked Or optBeam.Checked Or optBrace.Checked Then
            revitObjectMappedETABSObjectIndex = Nothing
            revitObjectSelectedSectionIndex = Nothing

            If optColumn.Checked AndAlso mMappedColumns.ContainsKey(revitId) Then
                revitObjectMappedETABSObjectIndex = mMappedColumns(revitId).ETABSObjectIndex
                revitObjectSelectedSectionIndex = mMappedColumns(revitId).ETABSSelectedindex
            ElseIf optBeam.Checked AndAlso mMappedBeams.ContainsKey(revitId) Then
                revitObjectMappedETABSObjectIndex = mMappedBeams(revitId).ETABSObjectIndex
                revitObjectSelectedSectionIndex = mMappedBeams(revitId).ETABSSelectedindex
            ElseIf optBrace.Checked AndAlso mMappedBraces.ContainsKey(revitId) Then
                revitObjectMappedETABSObjectIndex = mMappedBraces(revitId).ETABSObjectIndex
                revitObjectSelectedSectionIndex = mMappedBraces(revitId).ETABSSelectedindex
            End If

            If revitObjectMappedETABSObjectIndex IsNot Nothing Then
                lstETABS.Items.Clear()
                ' With mapped indices [5, 8, 12] and a selected index of 8, three items are added,
                ' the second is checked, and selectedindex becomes 1.
                For i = 0 To revitObjectMappedETABSObjectIndex.Count - 1
                    ETABSIndex = revitObjectMappedETABSObjectIndex.Item(i)
                    If (ETABSIndex = revitObjectSelectedSectionIndex) Then selectedindex = i
                    lstETABS.Items.Add(GetRevitLineSectionName(ETABSIndex), (ETABSIndex = revitObjectSelectedSectionIndex))
                Next i
                ' If no mapped index matches the selected one, selectedindex keeps its default of
                ' 0 and the first item is highlighted, but none is checked.
                Me.lstETABS.SelectedIndex = selectedindex
            End If

        ElseIf optFloor.Checked AndAlso mMappedFloors.ContainsKey(revitId) Then
            ' Floors follow the same steps as lines, but resolve names through the floor
            ' cross-reference.
            lstETABS.Items.Clear()
            revitObjectSelectedSectionIndex = mMappedFloors(revitId).ETABSSelectedindex
            revitObjectMappedETABSObjectIndex = mMappedFloors(revitId).ETABSObjectIndex
            For i = 0 To revitObjectMappedETABSObjectIndex.Count - 1
                ETABSId = revitObjectMappedETABSObjectIndex.Item(i)
                If (ETABSId = revitObjectSelectedSectionIndex) Then selectedindex = i
                lstETABS.Items.Add(GetRevitFloorSectionName(ETABSId), (ETABSId = revitObjectSelectedSectionIndex))
            Next i
            Me.lstETABS.SelectedIndex = selectedindex

        ElseIf optWall.Checked AndAlso mMappedWalls.ContainsKey(revitId) Then
            ' Walls follow the same steps, but resolve names through the wall cross-reference.
            lstETABS.Items.Clear()

            revitObjectSelectedSectionIndex = mMappedWalls(revitId).ETABSSelectedindex
            revitObjectMappedETABSObjectIndex = mMappedWalls(revitId).ETABSObjectIndex
            For i = 0 To revitObjectMappedETABSObjectIndex.Count - 1
                ETABSId = revitObjectMappedETABSObjectIndex.Item(i)
                If (ETABSId = revitObjectSelectedSectionIndex) Then selectedindex = i
                lstETABS.Items.Add(GetRevitWallSectionName(ETABSId), (ETABSId = revitObjectSelectedSectionIndex))
            Next i
            Me.lstETABS.SelectedIndex = selectedindex
        End If

        'Fill in the description
        DisplayDiscription(revitId)

    End Sub

    ''' <summary>
    ''' Refills lstETABS for the clicked Revit entry. The MouseClick handler below does the same
    ''' work.
    ''' </summary>
    Private Sub lstRevit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstRevit.Click
        Dim revitId As Integer
        If Formloading Then Exit Sub
        ' this Function fills in the ETABS Id list box according to the Revit ID selected
        If Me.lstRevit.Items.Count > 0 And Me.lstRevit.SelectedIndex >= 0 Then
            revitId = GetlstRevitItem(Me.lstRevit.SelectedIndex)
            FillLstETABSIds(revitId)
        End If
    End Sub

    ''' <summary>
    ''' Records the ETABS object at the checked position as the one whose section will update the
    ''' selected Revit object. Because ItemCheck fires before the check state changes, the record is
    ''' made whether the item is being checked or unchecked.
    ''' </summary>
    Private Sub lstETABS_ItemCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckEventArgs) Handles lstETABS.ItemCheck
        Dim index As Integer
        Dim revitId As Integer

        If Formloading Then Exit Sub
        ' this function records the selected ETABS Id to marry it up to the Revit ID.
        index = eventArgs.Index
        ' Only the highlighted item counts. This also stops the recursive ItemCheck events raised
        ' by SetItemChecked below: with SelectionMode.One, those other items are never selected.
        If Not lstETABS.GetSelected(index) Then Exit Sub ' Ducks out if the list item unselected
        revitId = GetlstRevitItem(Me.lstRevit.SelectedIndex)
        ' The list position maps directly to ETABSObjectIndex, because FillLstETABSIds added the
        ' items in that list's order.
        If revitId = Nothing Then Exit Sub
        If optColumn.Checked Then
            mMappedColumns(revitId).ETABSSelectedindex = mMappedColumns(revitId).ETABSObjectIndex.Item(index)
        ElseIf optBeam.Checked Then
            mMappedBeams(revitId).ETABSSelectedindex = mMappedBeams(revitId).ETABSObjectIndex.Item(index)
        ElseIf optBrace.Checked Then
            mMappedBraces(revitId).ETABSSelectedindex = mMappedBraces(revitId).ETABSObjectIndex.Item(index)
        ElseIf optFloor.Checked Then
            mMappedFloors(revitId).ETABSSelectedindex = mMappedFloors(revitId).ETABSObjectIndex.Item(index)
        ElseIf optWall.Checked Then
            mMappedWalls(revitId).ETABSSelectedindex = mMappedWalls(revitId).ETABSObjectIndex.Item(index)
        End If

        'Fill in the description
        DisplayDiscription(revitId)


        'Clear all the other check boxes
        If eventArgs.NewValue = System.Windows.Forms.CheckState.Checked Then
            ' Unchecking every other item keeps at most one item checked, matching the single
            ' ETABSSelectedindex stored per Revit object.
            For i As Integer = 0 To lstETABS.Items.Count - 1
                If i <> eventArgs.Index Then
                    lstETABS.SetItemChecked(i, False)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Each option button click rebuilds both lists for the newly checked type; the other four
    ''' handlers do the same.
    ''' </summary>
    Private Sub optColumn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optColumn.Click
        Call FillData()
    End Sub

    Private Sub optBeam_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optBeam.Click
        Call FillData()
    End Sub

    Private Sub optBrace_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optBrace.Click
        Call FillData()
    End Sub

    Private Sub optWall_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optWall.Click
        Call FillData()
    End Sub

    Private Sub optFloor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optFloor.Click
        Call FillData()
    End Sub

    ''' <summary>
    ''' Mouse clicks repeat the lstRevit_Click work, so a click that raises both events refills
    ''' lstETABS twice with the same result.
    ''' </summary>
    Private Sub lstRevit_MouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lstRevit.MouseClick
        Dim revitId As Integer
        If Formloading Then Exit Sub
        ' this Function fills in the ETABS Id list box according to the Revit ID selected
        If Me.lstRevit.Items.Count > 0 And Me.lstRevit.SelectedIndex >= 0 Then
            revitId = GetlstRevitItem(Me.lstRevit.SelectedIndex)
            FillLstETABSIds(revitId)
        End If
    End Sub

End Class
