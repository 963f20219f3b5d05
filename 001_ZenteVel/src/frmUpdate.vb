Option Strict Off
Option Explicit On

''' <summary>
''' Options of the update import: what to take from the file, which meshed members replace the
''' Revit ones, and the mapping forms. The flags are set only on OK; Cancel (or closing the form)
''' leaves them as they were and ShowDialog returns Cancel.
''' </summary>
Friend Class frmUpdate

    ''' <summary>
    ''' The model read from the file. Must be set before the form is shown, because
    ''' frmObjectMapping reads it.
    ''' </summary>
    Friend m_AutoDeskModel As S_AutoDeskModel

    Private Sub frmUpdate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)

        ' A kind can only be replaced or mapped when the file has meshed members of that kind.
        chkColumn.Enabled = MappedColumns.Count > 0
        chkBeamBrace.Enabled = MappedBeams.Count > 0 Or MappedBraces.Count > 0
        chkFloor.Enabled = MappedFloors.Count > 0
        chkWall.Enabled = MappedWalls.Count > 0
        cmdObjectMapping.Enabled = chkColumn.Enabled Or chkBeamBrace.Enabled Or chkFloor.Enabled Or chkWall.Enabled
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ImportGeometry = chkGeometry.Checked
        ImportDesigns = chkDesigns.Checked
        ' A meshed member is replaced only when geometry is imported as well; otherwise it keeps
        ' the section chosen in frmObjectMapping.
        ColumnDeleteAndCreatedETABMeshedOnes = chkColumn.Checked
        BeamBraceDeleteAndCreatedETABMeshedOnes = chkBeamBrace.Checked
        FloorDeleteAndCreatedETABMeshedOnes = chkFloor.Checked
        WallDeleteAndCreatedETABMeshedOnes = chkWall.Checked
        DoFormOK(Me)
    End Sub

    ''' <summary>
    ''' frmObjectMapping reads the meshed check boxes of this form at Load and publishes the
    ''' Mapped tables only on its OK.
    ''' </summary>
    Private Sub cmdObjectMapping_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdObjectMapping.Click
        Dim frm As New frmObjectMapping
        frm.m_frmUpdate = Me
        frm.m_AutoDeskModel = m_AutoDeskModel
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' The frame form edits the dictionaries it is given, so it gets copies, which replace the
    ''' section choices only on OK.
    ''' </summary>
    Private Sub cmdFrameMapping_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFrameMapping.Click
        Dim frm As New frmFrameMapping
        frm.mAddingEtabsModelAsNewRevitModel = False
        frm.mSelectedColumnTypes = New SortedDictionary(Of String, PairStrings)(SelectedColumnTypes, StringComparer.OrdinalIgnoreCase)
        frm.mSelectedBeamTypes = New SortedDictionary(Of String, PairStrings)(SelectedBeamTypes, StringComparer.OrdinalIgnoreCase)
        frm.mSelectedBraceTypes = New SortedDictionary(Of String, PairStrings)(SelectedBraceTypes, StringComparer.OrdinalIgnoreCase)
        frm.mSelectedPrecastSlabBeamTypes = New SortedDictionary(Of String, PairStrings)(SelectedPrecastSlabBeamTypes, StringComparer.OrdinalIgnoreCase)
        If frm.ShowDialog() = DialogResult.OK Then
            SelectedColumnTypes = frm.mSelectedColumnTypes
            SelectedBeamTypes = frm.mSelectedBeamTypes
            SelectedBraceTypes = frm.mSelectedBraceTypes
            SelectedPrecastSlabBeamTypes = frm.mSelectedPrecastSlabBeamTypes
        End If
        frm.Dispose()
    End Sub

    Private Sub cmdFloorMapping_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFloorMapping.Click
        Dim frm As New frmFloorMapping
        frm.mZENLELIXFloorSectionXRefrence = New SortedDictionary(Of String, String)(ZENLELIXFloorSectionXRefrence, StringComparer.OrdinalIgnoreCase)
        If frm.ShowDialog() = DialogResult.OK Then ZENLELIXFloorSectionXRefrence = frm.mZENLELIXFloorSectionXRefrence
        frm.Dispose()
    End Sub

    Private Sub cmdWallMapping_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdWallMapping.Click
        Dim frm As New frmWallMapping
        frm.mZENLELIXWallSectionXRefrence = New SortedDictionary(Of String, String)(ZENLELIXWallSectionXRefrence, StringComparer.OrdinalIgnoreCase)
        If frm.ShowDialog() = DialogResult.OK Then ZENLELIXWallSectionXRefrence = frm.mZENLELIXWallSectionXRefrence
        frm.Dispose()
    End Sub

End Class
