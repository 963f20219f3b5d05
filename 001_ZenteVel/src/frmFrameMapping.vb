Option Explicit On
Option Strict On

Imports Autodesk.Revit.DB

Friend Class frmFrameMapping

    ''' <summary>
    ''' Defers a full FillData rebuild after a selection changes. Only the cell-value handlers start
    ''' it.
    ''' </summary>
    Private WithEvents m_Timer As New Timer

    Friend mAddingEtabsModelAsNewRevitModel As Boolean
    Private mAvailableColumnFamilies() As String
    Private mAvailableFramingFamilies() As String

    Friend mSelectedColumnTypes As SortedDictionary(Of String, PairStrings)
    Friend mSelectedBeamTypes As SortedDictionary(Of String, PairStrings)
    Friend mSelectedBraceTypes As SortedDictionary(Of String, PairStrings)
    Friend mSelectedPrecastSlabBeamTypes As SortedDictionary(Of String, PairStrings)

    ''' <summary>
    ''' False until the first FillData in Load has finished. The CellValueChanged handlers do
    ''' nothing until then.
    ''' </summary>
    Private m_Loaded As Boolean

#Region " Combo Box Variables "

    ''combobox variables 
    Private m_currentDgv As DataGridView
    Private m_currentCol As Integer

#End Region

#Region " Load "

    ''' <summary>
    ''' Order matters here. The family arrays must exist before FillData uses them, and m_Loaded is
    ''' set only afterwards.
    ''' </summary>
    Private Sub frmFrameMapping_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ''turn off timers until fillData() is ready for them
        m_Timer.Enabled = False
        m_Loaded = False

        ''center the form
        CenterForm(Me)

        ''set column names
        ETABS_Section.HeaderText = "ETABS/SAP2000 Section"
        ETABS_Section2.HeaderText = "ETABS/SAP2000 Section"
        ETABS_Section3.HeaderText = "ETABS/SAP2000 Section"

        ''Column families
        mAvailableColumnFamilies = AvailableColumnTypes.Keys().ToArray()

        ''Framing families
        mAvailableFramingFamilies = AvailableFramingTypes.Keys().ToArray()

        ' Runs before FillData with the default width of 2, so the precast grid is already hidden
        ' when empty. FillData calls it again with the real scrollbar width.
        SetdgvColumnWidths()
        ''now displayed the data 
        FillData()

        m_Loaded = True

        Return
    End Sub

    ''' <summary>
    ''' Splits each grid's width into three equal columns after subtracting w, e.g. (660 - 17) \ 3 =
    ''' 214 pixels per column. The precast grid and its label are hidden when there are no precast
    ''' entries.
    ''' </summary>
    Private Sub SetdgvColumnWidths(Optional ByVal w As Integer = 2)

        ''set initial column widths as an equal percentage of total datagridview size
        For Each c As DataGridViewColumn In columnSectionsDgv.Columns
            c.Width = (columnSectionsDgv.Width - w) \ 3
        Next
        For Each c As DataGridViewColumn In beamSectionsDgv.Columns
            c.Width = (beamSectionsDgv.Width - w) \ 3
        Next

        For Each c As DataGridViewColumn In braceSectionsDgv.Columns
            c.Width = (braceSectionsDgv.Width - w) \ 3
        Next

        If mSelectedPrecastSlabBeamTypes IsNot Nothing AndAlso mSelectedPrecastSlabBeamTypes.Count >= 1 Then
            For Each c As DataGridViewColumn In PrecastSolidFlatSlabdgv.Columns
                c.Width = (PrecastSolidFlatSlabdgv.Width - w) \ 3
            Next
        Else
            Me.PrecastSolidFlatSlabdgv.Visible = False
            Me.PrecastSolidFlatSlabdgv.Enabled = False
            Me.PrecastSolidFlatSlabLabel.Visible = False
        End If
    End Sub

    Private Sub FillData()

        Dim sclc As Integer = 2
        Dim cScroll As VScrollBar
        Dim bScroll As VScrollBar
        Dim brScroll As VScrollBar
        Dim pScroll As VScrollBar

        'Append the default face width to the looked ups so that 
        'colun families/frmaings can be chosen.
        'Put any missing types of the category into the look up,
        'assume the face width of X.

        FillDgvData(columnSectionsDgv, mSelectedColumnTypes, mAvailableColumnFamilies, AvailableColumnTypes, _
        defaultColumnType)

        FillDgvData(beamSectionsDgv, mSelectedBeamTypes, mAvailableFramingFamilies, AvailableFramingTypes, _
        defaultFramingType)

        FillDgvData(braceSectionsDgv, mSelectedBraceTypes, mAvailableFramingFamilies, AvailableFramingTypes, _
        defaultFramingType)

        If mSelectedPrecastSlabBeamTypes IsNot Nothing AndAlso mSelectedPrecastSlabBeamTypes.Count >= 1 Then
            FillDgvData(PrecastSolidFlatSlabdgv, mSelectedPrecastSlabBeamTypes, mAvailableFramingFamilies, AvailableFramingTypes, _
                defaultFramingType)
        End If

        ' The first VScrollBar child of each grid, whose Visible flag reflects the rows just
        ' added. A hidden precast grid is still queried, and its scrollbar counts as not visible.
        cScroll = columnSectionsDgv.Controls.OfType(Of VScrollBar).First
        bScroll = beamSectionsDgv.Controls.OfType(Of VScrollBar).First
        brScroll = braceSectionsDgv.Controls.OfType(Of VScrollBar).First
        pScroll = PrecastSolidFlatSlabdgv.Controls.OfType(Of VScrollBar).First

        Dim cColScroll As Integer = If(cScroll.Visible, cScroll.Width, 2)
        Dim bScrollC As Integer = If(bScroll.Visible, bScroll.Width, 2)
        Dim brScrollC As Integer = If(brScroll.Visible, brScroll.Width, 2)
        Dim pScrollC As Integer = If(pScroll.Visible, pScroll.Width, 2)

        ' The widest visible scrollbar is used for all four grids so their columns stay aligned.
        ' With no scrollbar showing, only 2 is subtracted.
        sclc = Math.Max(cColScroll, bScrollC)
        sclc = Math.Max(sclc, brScrollC)
        sclc = Math.Max(sclc, pScrollC)

        SetdgvColumnWidths(sclc)

        Return

    End Sub

    ''' <summary>
    ''' Rebuilds dg from the dictionary. A family missing from familyTypes is replaced by the
    ''' default type's family. A type missing from the family becomes the default type's name if the
    ''' family was replaced, otherwise the family's first type in sorted order. Replaced rows are
    ''' drawn in red and written back to the dictionary.
    ''' </summary>
    Private Sub FillDgvData(dg As DataGridView, _
    zenlelixSectionRevitFamilyTypes As SortedDictionary(Of String, PairStrings), _
    familyNames As String(), _
    familyTypes As SortedDictionary(Of String, SortedSet(Of String)), _
    defaultType As FamilySymbol)

        dg.Rows.Clear()

        Dim newValuesToAdd As New SortedDictionary(Of String, PairStrings)

        ''loop through each item in our list and add it to the data grid
        For Each v As KeyValuePair(Of String, PairStrings) In zenlelixSectionRevitFamilyTypes

            Dim key As String = v.Key

            Dim ps As PairStrings = v.Value

            ''get default value
            Dim fName As String = ps.fName
            Dim fNameOK As Boolean = If(String.IsNullOrEmpty(fName) OrElse Not familyTypes.ContainsKey(fName), False, True)

            If Not fNameOK Then
                fName = RevitDBUtils.ImperialFamilyOrParameterName(defaultType.FamilyName)
            End If

            ' The default type's family name must be a key of familyTypes, otherwise this lookup
            ' throws.
            Dim thisFamilyTypes As SortedSet(Of String) = familyTypes(fName)

            ps = v.Value
            Dim tName As String = ps.tName
            Dim tNameOK As Boolean = If(String.IsNullOrEmpty(tName) OrElse Not thisFamilyTypes.Contains(tName), False, True)

            If Not tNameOK Then
                tName = If(Not fNameOK, defaultType.Name, thisFamilyTypes(0))
            End If

            ''add a row for this value
            AddTripleDataGridViewRowWithCombos(dg, key, fName, tName, familyNames, thisFamilyTypes.ToArray, Not fNameOK Or Not tNameOK)

            'If tname or name are not ok, we will 
            'add these to the dictionary, they must of not been
            'in the default types selected.

            If Not fNameOK Or Not tNameOK Then
                newValuesToAdd(key) = New PairStrings(fName, tName)
            End If
        Next

        'add any new values to the original dictionary
        For Each pr In newValuesToAdd
            ' Written back only after the loop, because changing the dictionary inside its For
            ' Each would invalidate the enumerator.
            zenlelixSectionRevitFamilyTypes(pr.Key) = pr.Value
        Next

    End Sub

    ''' <summary>
    ''' Any exception is swallowed and that section simply gets no row. An example is an empty
    ''' comboChoices1 or comboChoices2 making the (0) lookup fail.
    ''' </summary>
    Private Sub AddTripleDataGridViewRowWithCombos(ByRef dg As DataGridView, _
                                                   ByVal val0 As String, _
                                                   ByVal val1 As String, _
                                                   ByVal val2 As String, _
                                                   ByVal comboChoices1() As String, _
                                                   ByVal comboChoices2() As String, _
                                                   Optional ByVal highlight As Boolean = False)
        Try

            Dim c0 As New DataGridViewTextBoxCell()
            ' Cloned so the red fore colour set below stays on this cell and leaves the column's
            ' shared default style unchanged.
            c0.Style = dg.Columns(0).DefaultCellStyle.Clone
            c0.Value = val0.ToString

            Dim c1 As New DataGridViewComboBoxCell()
            c1.Style = dg.Columns(1).DefaultCellStyle.Clone
            ' With DisplayStyle Nothing the drop-down arrow shows only while the cell is being
            ' edited.
            c1.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
            c1.Items.AddRange(comboChoices1)
            ' A value missing from the list is not a valid combo value, so the first choice is
            ' shown instead.
            c1.Value = If(comboChoices1.Contains(val1), val1, comboChoices1(0))
            If highlight Then
                c1.Style.ForeColor = System.Drawing.Color.Red
            End If

            Dim c2 As New DataGridViewComboBoxCell()
            c2.Style = dg.Columns(2).DefaultCellStyle.Clone
            c2.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
            c2.Items.AddRange(comboChoices2)
            c2.Value = If(comboChoices2.Contains(val2), val2, comboChoices2(0))
            If highlight Then
                c2.Style.ForeColor = System.Drawing.Color.Red
            End If
            Dim row1 As New DataGridViewRow()
            row1.Cells.Add(c0)
            row1.Cells.Add(c1)
            row1.Cells.Add(c2)
            dg.Rows.Add(row1)

        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Stops itself before FillData so one value change causes one rebuild.
    ''' </summary>
    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Timer.Tick
        m_Timer.Stop()
        m_Timer.Enabled = False
        FillData()
        Return
    End Sub

#End Region

#Region " Combobox "

    ''' <summary>
    ''' Column 0 is the read-only section label, and header clicks have row -1. BeginEdit creates
    ''' the combo editing control so the list drops down on a single click.
    ''' </summary>
    Private Sub columnSectionsDgv_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
    Handles columnSectionsDgv.CellClick, beamSectionsDgv.CellClick, braceSectionsDgv.CellClick

        ''make sure its a valid cell
        If e.RowIndex = -1 Or e.ColumnIndex < 1 Then Return

        ''set the current column 
        m_currentCol = e.ColumnIndex

        ''set the current datagrid view 
        m_currentDgv = TryCast(sender, DataGridView)

        If m_currentDgv Is Nothing Then Return

        ''trigger a combobox click that then allows us to see the selected index changing
        m_currentDgv.BeginEdit(True)

        Dim comboBoxEditController = TryCast(m_currentDgv.EditingControl, DataGridViewComboBoxEditingControl)

        If comboBoxEditController IsNot Nothing Then
            ''have to add the event every time
            ''or else it crashes
            ''not exactly sure why
            Dim comboBox As ComboBox = comboBoxEditController
            ' The grid reuses one editing control across cells, so removing before adding keeps
            ' exactly one subscription. RemoveHandler does nothing when none exists yet.
            RemoveHandler comboBox.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
            ''add the event
            AddHandler comboBox.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
            comboBoxEditController.Visible = True
            comboBoxEditController.DroppedDown = True
        End If

        Return

    End Sub

    Private Sub ComboBox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        ''store the selected item 
        Dim cBox As DataGridViewComboBoxEditingControl = DirectCast(sender, DataGridViewComboBoxEditingControl)
        If cBox Is Nothing OrElse cBox.SelectedItem Is Nothing Then Return
        Dim selItem As String = cBox.SelectedItem.ToString
        ''now update the combo change
        If m_currentDgv IsNot Nothing Then
            ' Setting the cell raises the grid's CellValueChanged, which stores the choice in the
            ' dictionary.
            m_currentDgv(m_currentCol, cBox.EditingControlRowIndex).Value = selItem
        End If
        cBox.Visible = False
        ''that's it
        Return
    End Sub

#End Region

#Region " Cell Value Changed "

    Private Sub columnSectionsDgv_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) _
    Handles columnSectionsDgv.CellValueChanged

        If Not m_Loaded Then Exit Sub

        Dim revitFamName As String
        Dim revitFamTypeName As String

        ''revit name is X so we dont update the dictionary 
        If e.ColumnIndex <> 1 AndAlso e.ColumnIndex <> 2 Then Return
        ''outside the range 
        If e.RowIndex = -1 Or e.RowIndex >= mSelectedColumnTypes.Count Then Return

        ' The dictionary key is the section label read from column 0, not the row index.
        Dim etabsSectionLabel As String = columnSectionsDgv(0, e.RowIndex).Value.ToString

        If Not mSelectedColumnTypes.ContainsKey(etabsSectionLabel) Then Return

        If e.ColumnIndex() = 1 Then

            ''user changed the family name 
            revitFamName = columnSectionsDgv(1, e.RowIndex).Value.ToString

            ''set the type back to the first type of this new family
            Dim types As SortedSet(Of String) = AvailableColumnTypes(revitFamName)

            ' The family list comes from AvailableColumnTypes.Keys, so this lookup succeeds. The
            ' type resets to the family's first type in sorted order.
            Dim ps = New PairStrings(revitFamName, types(0))

            ''add the new type of the new family to the list 
            mSelectedColumnTypes(etabsSectionLabel) = ps

            ''from family change, update default type 
            m_Timer.Enabled = True
            ' The rebuild runs from the timer after this event has returned. It refills the type
            ' combo with the new family's types without clearing rows inside the grid's own event.
            m_Timer.Start()

        ElseIf e.ColumnIndex() = 2 Then

            revitFamTypeName = columnSectionsDgv(2, e.RowIndex).Value.ToString
            ' The family is taken from the dictionary, not the cell, so the stored pair keeps the
            ' family already accepted.
            revitFamName = mSelectedColumnTypes(etabsSectionLabel).fName

            ''now update the family and type 
            Dim ps = New PairStrings(revitFamName, revitFamTypeName)
            mSelectedColumnTypes(etabsSectionLabel) = ps

        End If

        Return

    End Sub

    Private Sub beamSectionsDgv_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) _
    Handles beamSectionsDgv.CellValueChanged

        If Not m_Loaded Then Exit Sub
        Dim revitFamName As String
        Dim revitFamTypeName As String

        ''revit name is X so we dont update the dictionary 
        If e.ColumnIndex <> 1 AndAlso e.ColumnIndex <> 2 Then Return
        ''outside the range 
        If e.RowIndex = -1 Or e.RowIndex >= mSelectedBeamTypes.Count Then Return

        Dim etabsSectionLabel As String = beamSectionsDgv(0, e.RowIndex).Value.ToString

        If Not mSelectedBeamTypes.ContainsKey(etabsSectionLabel) Then Return

        If e.ColumnIndex() = 1 Then
            ''user changed the family name 
            revitFamName = beamSectionsDgv(1, e.RowIndex).Value.ToString

            ''set the type back to the first type of this new family
            Dim types As SortedSet(Of String) = AvailableFramingTypes(revitFamName)

            Dim ps = New PairStrings(revitFamName, types(0))


            ''add the new type of the new family to the list 
            mSelectedBeamTypes(etabsSectionLabel) = ps

            ''from family change, update default type 
            m_Timer.Enabled = True
            m_Timer.Start()

        ElseIf e.ColumnIndex() = 2 Then

            revitFamTypeName = beamSectionsDgv(2, e.RowIndex).Value.ToString
            revitFamName = mSelectedBeamTypes(etabsSectionLabel).fName

            ''now update the family and type 
            Dim ps = New PairStrings(revitFamName, revitFamTypeName)
            mSelectedBeamTypes(etabsSectionLabel) = ps

            ''from family change, update default type 
            m_Timer.Enabled = True
            m_Timer.Start()

        End If

        Return

    End Sub

    Private Sub braceSectionsDgv_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) _
    Handles braceSectionsDgv.CellValueChanged

        If Not m_Loaded Then Exit Sub

        Dim revitFamName As String
        Dim revitFamTypeName As String

        ''revit name is X so we dont update the dictionary 
        If e.ColumnIndex <> 1 AndAlso e.ColumnIndex <> 2 Then Return
        ''outside the range 
        If e.RowIndex = -1 Or e.RowIndex >= mSelectedBraceTypes.Count Then Return

        Dim etabsSectionLabel As String = braceSectionsDgv(0, e.RowIndex).Value.ToString

        If Not mSelectedBraceTypes.ContainsKey(etabsSectionLabel) Then Return

        If e.ColumnIndex() = 1 Then

            ''user changed the family name 
            revitFamName = braceSectionsDgv(1, e.RowIndex).Value.ToString

            ''set the type back to the first type of this new family
            Dim types As SortedSet(Of String) = AvailableFramingTypes(revitFamName)

            Dim ps = New PairStrings(revitFamName, types(0))

            ''add the new type of the new family to the list 
            mSelectedBraceTypes(etabsSectionLabel) = ps

            ''from family change, update default type 
            m_Timer.Enabled = True
            m_Timer.Start()

        ElseIf e.ColumnIndex() = 2 Then

            revitFamTypeName = braceSectionsDgv(2, e.RowIndex).Value.ToString

            revitFamName = mSelectedBraceTypes(etabsSectionLabel).fName

            ''now update the family and type 
            Dim ps = New PairStrings(revitFamName, revitFamTypeName)

            mSelectedBraceTypes(etabsSectionLabel) = ps

            ''from family change, update default type 
            m_Timer.Enabled = True
            m_Timer.Start()

        End If

        Return

    End Sub

    Private Sub PrecastSolidFlatSlabDgv_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) _
    Handles PrecastSolidFlatSlabdgv.CellValueChanged

        If Not m_Loaded Then Exit Sub

        Dim revitFamName As String
        Dim revitFamTypeName As String

        ''revit name is X so we dont update the dictionary 
        If e.ColumnIndex <> 1 AndAlso e.ColumnIndex <> 2 Then Return
        ''outside the range 
        If e.RowIndex = -1 Or e.RowIndex >= mSelectedPrecastSlabBeamTypes.Count Then Return

        Dim etabsSectionLabel As String = PrecastSolidFlatSlabdgv(0, e.RowIndex).Value.ToString

        If Not mSelectedPrecastSlabBeamTypes.ContainsKey(etabsSectionLabel) Then Return

        ' Only type changes are stored for precast slabs. A change in column 1 leaves the stored
        ' family as it was.
        If e.ColumnIndex() = 2 Then

            revitFamTypeName = PrecastSolidFlatSlabdgv(2, e.RowIndex).Value.ToString

            revitFamName = mSelectedPrecastSlabBeamTypes(etabsSectionLabel).fName

            ''now update the family and type 
            Dim ps = New PairStrings(revitFamName, revitFamTypeName)

            mSelectedPrecastSlabBeamTypes(etabsSectionLabel) = ps

            ''from family change, update default type 
            m_Timer.Enabled = True
            m_Timer.Start()

        End If

        Return

    End Sub

#End Region

#Region " Ok And Cancel "

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cmdOK.Click
        ' Stopped so a pending rebuild cannot refill the grids while DoFormOK runs. cmdOK has
        ' DialogResult OK, so a modal form closes after this handler.
        m_Timer.Stop()
        m_Timer.Enabled = False
        ''does ETABS info checking, creates new model, handles errors, etc.
        DoFormOK(Me)
        Return
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cmdCancel.Click
        m_Timer.Stop()
        m_Timer.Enabled = False
        ''cancel and close the form
        Me.Close()
        Return
    End Sub

#End Region

End Class
