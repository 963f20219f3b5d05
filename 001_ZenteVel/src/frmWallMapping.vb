Public Class frmWallMapping
    Friend mZENLELIXWallSectionXRefrence As SortedDictionary(Of String, String)
    Dim mWallTypeNames As List(Of String)
    Dim FormLoadingDone As Boolean

    Private Sub frmWallMapping_Load(sender As Object, e As EventArgs) Handles Me.Load
        FormLoadingDone = False
        CenterForm(Me)

        mWallTypeNames = New List(Of String)(AvailableWallTypes.Keys)

        dgv.Columns("ETABS_Section").Width = dgv.Width \ 2
        dgv.Columns("cboRevit_Section").Width = dgv.Width \ 2
        dgv.Columns("ETABS_Section").SortMode = DataGridViewColumnSortMode.NotSortable
        dgv.Columns("cboRevit_Section").SortMode = DataGridViewColumnSortMode.NotSortable

        FillData()

        ' Scroll bar visibility depends on the row count, so widths are fitted only after
        ' FillData. Width 580 with no bar gives 580 \ 2 = 290 per column.
        Dim vbar As VScrollBar = dgv.Controls.OfType(Of VScrollBar)().First()
        If vbar.Visible Then
            dgv.Columns("ETABS_Section").Width = (dgv.Width - vbar.Width) \ 2
            dgv.Columns("cboRevit_Section").Width = (dgv.Width - vbar.Width) \ 2
        End If

        Refresh()

        ' Set only after FillData, so rows added while loading don't reach the change handler and
        ' rewrite the map.
        FormLoadingDone = True
    End Sub

    Private Sub FillData()
        Dim WallTypeNames As String() = GetWallSectionsForCboBox()
        cboRevit_Section.Items.Clear()
        cboRevit_Section.Items.AddRange(WallTypeNames)

        dgv.Rows.Clear()
        Dim cell As DataGridViewCell
        ' The sorted dictionary gives rows in key order.
        For Each kvp As KeyValuePair(Of String, String) In mZENLELIXWallSectionXRefrence
            'Display as comboboxcell with proper defaults
            Dim ETABS_WallSection As String = kvp.Key
            Dim Revit_WallSection As String = kvp.Value
            ' An unknown value is shown as the equivalent, but the map entry stays unchanged until
            ' the user edits the cell.
            Dim HasCorrectType As Boolean = mWallTypeNames.Contains(Revit_WallSection)
            If Not HasCorrectType Then
                ' If some (unimplemented) type that is not in revit, add the 'default section' type
                ' This is also a problem when opening a file with not allowed/implemented settings.
                Revit_WallSection = "Create Revit Structure equivalent"
            End If

            dgv.Rows.Add(ETABS_WallSection, Revit_WallSection)

            cell = dgv.Item(1, dgv.RowCount - 1)
            cell.Style.ForeColor = If(HasCorrectType, Color.Black, Color.Red)
        Next
    End Sub

    Private Sub dgv_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) _
            Handles dgv.CellValueChanged
        If Not FormLoadingDone Or e.RowIndex = -1 Or e.ColumnIndex = -1 Then Return
        ' This function needs to correctly set the foreground color of red or black


        ' Proper approach, use get/set for revit section
        Dim ETABS_WallSection As String = dgv.Rows(e.RowIndex).Cells(0).Value.ToString
        Dim Revit_WallSection As String = dgv.CurrentCell.Value.ToString
        Dim UseEquivalent As Boolean = String.Compare(Revit_WallSection, "Create Revit Structure equivalent", True) = 0
        If UseEquivalent Then
            ' The equivalent choice maps the section to its own name. On reload that name is not a
            ' wall type, so the row shows the equivalent choice in red.
            mZENLELIXWallSectionXRefrence(ETABS_WallSection) = ETABS_WallSection ' This will later be resolved as equivalent
            dgv.Rows(e.RowIndex).Cells(1).Style.ForeColor = Color.Red
        Else 'HasRevitSection
            mZENLELIXWallSectionXRefrence(ETABS_WallSection) = Revit_WallSection
            dgv.Rows(e.RowIndex).Cells(1).Style.ForeColor = Color.Black
        End If
        'We do not remove from the list, but the map stays what it is until explicitly changed.
        'We can thus use this to store previuosly set sections for faster set up of the model.
    End Sub

    Private Function GetWallSectionsForCboBox() As String()
        ' Prepare a list for the combo box from given list of available types
        Dim list As New List(Of String)
        ' Every cell value must be among the combo items, including the equivalent entry set
        ' above.
        list.Add("Create Revit Structure equivalent")
        With list
            .AddRange(mWallTypeNames)
            Return .ToArray
        End With
    End Function
End Class
