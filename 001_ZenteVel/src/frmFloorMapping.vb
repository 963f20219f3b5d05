Public Class frmFloorMapping
    ''' <summary>
    ''' Maps each floor section name (key) to a floor type name (value). It must be filled before
    ''' the form loads, because FillData reads it, and cell edits then write back into it.
    ''' </summary>
    Friend mZENLELIXFloorSectionXRefrence As SortedDictionary(Of String, String)
    Dim mFloorTypeNames As List(Of String)
    ''' <summary>
    ''' Stays False while FillData adds rows, so dgv_CellValueChanged ignores those programmatic
    ''' changes and only reacts to user edits.
    ''' </summary>
    Dim FormLoadingDone As Boolean
    Private Sub frmFloorMapping_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormLoadingDone = False
        CenterForm(Me)

        ' A copy of the available floor type names. It is used both to check mapped values and to
        ' build the dropdown list.
        mFloorTypeNames = New List(Of String)(AvailableFloorTypes.Keys)

        ' Integer division splits the grid width evenly between the two columns; for example, a
        ' width of 401 gives 200 each.
        dgv.Columns("ETABS_Section").Width = dgv.Width \ 2
        dgv.Columns("cboRevit_Section").Width = dgv.Width \ 2
        dgv.Columns("ETABS_Section").SortMode = DataGridViewColumnSortMode.NotSortable
        dgv.Columns("cboRevit_Section").SortMode = DataGridViewColumnSortMode.NotSortable

        FillData()

        'this code to reduce the column width so that there is no automatically show
        'horizontal scrolll bar
        Dim vScrollbar As VScrollBar = dgv.Controls.OfType(Of VScrollBar)().First
        ' The vertical scrollbar only shows once the filled rows overflow, so the widths are
        ' reduced by its width to keep a horizontal bar from appearing.
        If vScrollbar.Visible = True Then
            dgv.Columns("ETABS_Section").Width = (dgv.Width - vScrollbar.Width) \ 2
            dgv.Columns("cboRevit_Section").Width = (dgv.Width - vScrollbar.Width) \ 2
        End If

        Refresh()
        FormLoadingDone = True
    End Sub
    Private Sub FillData()
        Dim ListOfFloorSectionsForCombBox() As String = GetFloorSectionsForCboBox()
        cboRevit_Section.Items.Clear()
        cboRevit_Section.Items.AddRange(ListOfFloorSectionsForCombBox)

        dgv.Rows.Clear()

        Dim CurrFloorSection As String
        Dim CurrFloorType As String
        Dim Result As Boolean
        Dim cel As DataGridViewCell
        For Each CurrentCondition In mZENLELIXFloorSectionXRefrence
            CurrFloorSection = CurrentCondition.Key
            CurrFloorType = CurrentCondition.Value
            Result = mFloorTypeNames.Contains(CurrFloorType)
            ' A mapped value that is not a known floor type is shown as the placeholder choice and
            ' coloured red.
            If Result = False Then CurrFloorType = "Create Revit Structure equivalent"

            dgv.Rows.Add(New Object() {CurrFloorSection, CurrFloorType})
            ' The new row is the last one, and column 1 holds the floor type.
            cel = dgv.Item(1, dgv.RowCount - 1)
            If Result Then
                cel.Style.ForeColor = Color.Black
            Else
                cel.Style.ForeColor = Color.Red
            End If
        Next
    End Sub
    Private Sub dgv_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellValueChanged
        If FormLoadingDone = False Then Exit Sub
        If e.RowIndex = -1 Or e.ColumnIndex = -1 Then Exit Sub

        Dim CurrFloorSection As String
        Dim CurrFloorType As String
        CurrFloorSection = dgv.Rows(e.RowIndex).Cells(0).Value.ToString

        CurrFloorType = dgv.CurrentCell.Value.ToString
        ' Choosing the placeholder maps the section to its own name, so "S1" maps to "S1".
        If (String.Compare(CurrFloorType, "Create Revit Structure equivalent", True) = 0) Then
            mZENLELIXFloorSectionXRefrence(CurrFloorSection) = CurrFloorSection
            dgv.Rows(e.RowIndex).Cells(1).Style.ForeColor = Color.Red
        Else
            mZENLELIXFloorSectionXRefrence(CurrFloorSection) = CurrFloorType
            dgv.Rows(e.RowIndex).Cells(1).Style.ForeColor = Color.Black
        End If


    End Sub
    Private Function GetFloorSectionsForCboBox() As String()
        Dim ListOfFloorSectionsForCombBox As New List(Of String)
        ' The placeholder goes first so it is the top item. Its text must match the literal
        ' compared in FillData and dgv_CellValueChanged.
        ListOfFloorSectionsForCombBox.Add("Create Revit Structure equivalent")
        With ListOfFloorSectionsForCombBox
            .AddRange(mFloorTypeNames)
            Return .ToArray
        End With
    End Function
End Class
