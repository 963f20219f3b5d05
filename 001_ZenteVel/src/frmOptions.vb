Imports Autodesk.Revit.DB

''' <summary>
''' Options form shown by both export commands before the status form. It chooses the categories
''' to write and whether only the selection is exported, and it sizes the export tables for that
''' choice. A cancel is reported only through FormCancelled.
''' </summary>
Public Class frmOptions
    ''' <summary>
    ''' Ids of the whole model and of the current selection, set by the command before ShowDialog.
    ''' </summary>
    Friend mAllElements As ICollection(Of ElementId)
    Friend mSelectedElements As ICollection(Of ElementId)

    Private Sub frmOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)
        ' Until OK is pressed the form counts as cancelled, so closing it from the title bar
        ' cancels the command as the Cancel button does.
        FormCancelled = True
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        SetExportOptions()
        DoFormOK(Me)
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        SetFormCancelled(True)
        Close()
    End Sub

    Private Sub cmdAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAbout.Click
        LoadAboutForm()
    End Sub

    ''' <summary>
    ''' Copies the check boxes to the export flags and the selection flag, then counts the
    ''' elements that will be exported and sets the capacities the export tables are sized from.
    ''' </summary>
    Friend Sub SetExportOptions()
        ExportWalls = chkWalls.Checked
        ExportGrids = chkGrids.Checked
        ExportFrames = chkFrames.Checked
        ExportFloors = chkFloors.Checked
        ExportFootings = chkFootings.Checked
        ExportLoadCombos = chkLoadCombos.Checked
        ExportPointLoads = chkPointLoads.Checked
        ExportLineLoads = chkLineLoads.Checked
        ExportAreaLoads = chkAreaLoads.Checked
        DoRevitSelectedItemsOnly = chkSelection.Checked

        Dim NoLevels, NoGrids, NoWalls, NoFloors, NoOpenings, NoLines, NoColumns, NoBeams, NoBraces As Integer
        Dim NoFootings, NoLoadCases, NoLoadCombos, NoPointLoads, NoLineLoads, NoAreaLoads, NoMaterials As Integer
        Dim elements As ICollection(Of ElementId)

        If DoRevitSelectedItemsOnly Then
            ' A selection-only export may add every level and load case of the model after the
            ' selection (FillDataFromRevitApplication), so those two tables are sized from the
            ' whole model.
            FindNumberOfEntities(mAllElements, NoLevels, NoGrids, NoWalls, NoFloors, NoOpenings, NoLines, NoColumns, NoBeams, NoBraces, _
                                 NoFootings, NoLoadCases, NoLoadCombos, NoPointLoads, NoLineLoads, NoAreaLoads, NoMaterials)
            MaxRevitLevels = NoLevels
            MaxRevitLoadCases = NoLoadCases
            elements = mSelectedElements
        Else
            elements = mAllElements
        End If

        FindNumberOfEntities(elements, NoLevels, NoGrids, NoWalls, NoFloors, NoOpenings, NoLines, NoColumns, NoBeams, NoBraces, _
                             NoFootings, NoLoadCases, NoLoadCombos, NoPointLoads, NoLineLoads, NoAreaLoads, NoMaterials)
        If Not DoRevitSelectedItemsOnly Then
            MaxRevitLevels = NoLevels
            MaxRevitLoadCases = NoLoadCases
        End If
        MaxRevitGrids = NoGrids
        ' Openings have no table of their own; each one is written with the walls or the floors.
        MaxRevitWalls = NoWalls + NoOpenings
        MaxRevitFloors = NoFloors + NoOpenings
        MaxRevitLines = NoLines
        MaxRevitFootings = NoFootings
        MaxRevitLoadCombos = NoLoadCombos
        MaxRevitPointLoads = NoPointLoads
        MaxRevitLineLoads = NoLineLoads
        MaxRevitAreaLoads = NoAreaLoads
        MaxRevitMaterials = NoMaterials
    End Sub
End Class
