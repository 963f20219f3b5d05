#Region "Imports"

Imports Autodesk
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes

#End Region

''' <summary>
''' Revit External Command that exports the Revit model
''' to a new ETABS, SAFE, or SAP2000 model file
''' </summary>
<Transaction(TransactionMode.ReadOnly)> <Regeneration(RegenerationOption.Manual)> _
<System.Runtime.InteropServices.Guid("CB874490-D764-4B85-8A5F-D5C5B9D1107A")> _
Public Class NewModelExportCommand
    Implements IExternalCommand
    ''' <summary>
    ''' Implementation of Revit External Command interface.
    ''' Presents the user with forms to export the model
    ''' to a new ETABS, SAFE, or SAP2000 model file.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal unused As ElementSet) As Result Implements IExternalCommand.Execute

        ' This command exports the model to a new file. It runs under a read-only transaction,
        ' so it cannot change the Revit document. Once the licence has been checked, every
        ' exit path calls ReleaseLicense. Once the log and XML files are open, every exit path
        ' also closes the log, writes the XML elements and closes the XML file, in that order.
        Try


            '**********************************************************************

            'this sets the document to "new document" in revitdbutils
            RevitDBUtils.SharedFileDefined = False

            'this sets if the user cancels on any form
            FormCancelled = False


            '*  Get the application
            '*
            '**********************************************************
            SetRevitApplication(commandData.Application)
            ' No licence has been requested yet, so this early return and the dictionary check
            ' below return Failed without calling ReleaseLicense.
            If (RevitDBUtils.CheckMatchingRevitVersion(commandData) = False) Then
                Return Result.Failed
            End If

            '*  Check if dictionary for parameter mapping feature is initialized
            '*
            '*
            '*****************************************************************
            If (RevitDBUtils.InitializeInternationalToEnglishFamilyAndParameterDictionary() = False) Then
                Return Result.Failed
            End If

            '*  Check on License
            '*
            '*
            '**********************************************************
            InitializeLevel()
            ' ReleaseLicense is called even when the licence check reports an error, so no
            ' path after CheckOnLicense returns without it.
            CheckOnLicense()
            If LicenseError() Then
                ReleaseLicense()
                Return Result.Failed
            End If
            Dim s_Model As modVer3.S_AutoDeskModel = New modVer3.S_AutoDeskModel
            s_Model.Initialize()
            Dim smsg As String
            Dim bReturn As Boolean
            Dim nModelFile As Integer
            Dim sFileName As String

            '*  Export to new Etabs, Safe, or Sap2000 model file
            '*
            '*
            '*************************************************
            sFileName = commandData.Application.ActiveUIDocument.Document.PathName


            '**********************************************************
            'now get the Revit document to get the AutoDeskModel
            Dim allElements As ICollection(Of Autodesk.Revit.DB.ElementId)
            Dim selectElements As ICollection(Of Autodesk.Revit.DB.ElementId)
            ' The argument False asks for the whole model and True asks for the current
            ' selection. Nothing is treated as a retrieval failure, while an empty collection
            ' is still a valid result.
            allElements = RevitDBUtils.GetAllElements(False)
            If allElements Is Nothing Then
                MsgBox("Unable to retrieve Revit Structure project elements.")
                ReleaseLicense()
                Return Result.Failed
            Else
                ' Get selected elements
                selectElements = RevitDBUtils.GetAllElements(True)

                ' If either retrieval fails, the command stops with Failed after releasing the
                ' licence. A message box is shown because nothing has been logged yet.
                If selectElements Is Nothing Then
                    MsgBox("Unable to retrieve Revit Structure project elements.")
                    ReleaseLicense()
                    Return Result.Failed
                End If
            End If
            bReturn = False

            ' The selection checkbox is enabled only when at least one element is selected, so
            ' selected-only mode cannot be chosen with an empty selection.
            If selectElements.Count > 0 Then
                bReturn = True
            End If

            ' This is shared state, so it is reset before the options form to stop a value
            ' from an earlier run carrying over. A new-model export starts with the whole
            ' model, and the flag is read again after the form closes.
            DoRevitSelectedItemsOnly = False


            '*****************************************************
            'we have to do everything when a form gets returned
            '*****************************************************
            oForm = New frmOptions()
            oForm.mAllElements = allElements
            oForm.mSelectedElements = selectElements
            oForm.chkSelection.Checked = False
            oForm.chkSelection.Enabled = bReturn
            ' The options form is modal and reports a cancel only through the shared
            ' FormCancelled flag. Nothing has been opened yet, so a cancel here only has to
            ' release the licence.
            oForm.ShowDialog()
            oForm.Dispose()
            If FormCancelled = True Then
                ReleaseLicense()
                Return Result.Cancelled
            End If


            '******************************************************************************
            'now that the user was confident to select the command, do this next------------
            '******************************************************************************
            If sFileName = "" Then
                LogFileName = System.IO.Path.Combine(GetTempPath(), "ZenleLixXRevit.EXRlog")
            Else
                LogFileName = System.IO.Path.ChangeExtension(sFileName, "EXRlog")
            End If


            ' From here on the log and XML files are open, so every return below has to close
            ' them before releasing the licence.
            OpenLogFile(Nothing, sFileName, "exported as new ETABS, SAFE, or SAP20000 model")

            OpenXMLFile()

            ' The status form gets both direction flags. Only mUpdateEtabsModel differs
            ' between the new-model and update commands.
            sForm = New FrmStatus()
            sForm.mDoingImport = False
            sForm.mUpdateEtabsModel = False

            '*  Revit objects that are converted
            '*
            '*
            '****************************************************************

            If DoRevitSelectedItemsOnly = True Then
                sForm.mElements = selectElements
            Else
                sForm.mElements = allElements
            End If


            ' The status form receives the same model instance that is filled and saved below.
            sForm.m_AutodeskModel = s_Model
            sForm.ShowDialog()
            sForm.Dispose()
            ' A cancel on the status form happens after the log and XML files are open, so it
            ' closes both files before releasing the licence, unlike the cancel after the
            ' options form.
            If FormCancelled = True Then
                CloseLogFile()
                WriteXMLElements()
                CloseXMLFile()
                ReleaseLicense()
                Return Result.Cancelled
            End If

            '**************************************************************************
            'now you have to convert the objects to the correct units, kipft-----------
            '**************************************************************************
            ConvertForceUnitsToKipAndFt()


            ' Set output etabs file
            '*******************************************************
            smsg = SetExportEXRDialog(sFileName)
            nModelFile = 0
            ' An empty string from the export dialog means no output file was chosen. That is
            ' treated as a user cancel and follows the same cleanup order as the other
            ' cancels.
            If smsg = "" Then
                CloseLogFile()
                WriteXMLElements()
                CloseXMLFile()
                ReleaseLicense()
                Return Result.Cancelled
            Else
                ' These integer flags use -1 for true and 0 for false, which matches a Visual
                ' Basic Boolean True converted to an integer. The new-model command writes 0
                ' to IsUpdatingETABSModel and the update command writes -1. Both commands
                ' write the same version values.
                s_Model.VersionNo = 3
                s_Model.Version = ProgramVersion
                s_Model.IsRevitModelAvailable = -1
                s_Model.ModelAvailable = -1
                s_Model.IsUpdatingETABSModel = 0
                s_Model.SelectedObjectOnly = DoRevitSelectedItemsOnly

                '*  Fill in length and force units from the autodesk model
                '*
                '*
                '**********************************************************
                Dim cc As Autodesk.Revit.DB.Units
                Dim ups As Autodesk.Revit.DB.FormatOptions
                cc = pApplication.ActiveUIDocument.Document.GetUnits()
                ' Force units default to kips when the document returns no Units object.
                ' Otherwise the project's display unit for force is used. Only SetRevitLevels
                ' receives this unit, together with the document title.
                Dim ul As DisplayUnitType = DisplayUnitType.DUT_KIPS
                If (Not cc Is Nothing) Then
                    ups = cc.GetFormatOptions(UnitType.UT_Force)
                    ul = ups.DisplayUnits
                End If

                ' The document title is passed on with the levels; it is not the file path, so
                ' an unsaved document still has one.
                Dim sProjectName As String = commandData.Application.ActiveUIDocument.Document.Title

                '***********************************************************
                'do the Level object here


                s_Model.SetRevitLevels(NumberRevitProjectLevels, RevitProjectLevels, ul, sProjectName)
                '****************************************************************

                '***********************************************************
                'do the Line object here

                s_Model.SetRevitLines(NumberRevitProjectLines, RevitProjectLines)
                '****************************************************************

                '***********************************************************
                'do the Wall object here

                s_Model.SetRevitWalls(NumberRevitProjectWalls, RevitProjectWalls)
                '****************************************************************


                '***********************************************************
                'do the Grid object here

                s_Model.SetRevitGrids(NumberRevitProjectGrids, RevitProjectGrids)
                '****************************************************************

                '***********************************************************
                'do the Floor object here

                s_Model.SetRevitFloors(NumberRevitProjectFloors, RevitProjectFloors)
                '****************************************************************

                '***********************************************************
                'do the Footing object here

                s_Model.SetRevitFootings(NumberRevitProjectFootings, RevitProjectFootings)
                '****************************************************************

                '***********************************************************
                'do the Arc object here

                s_Model.SetRevitArcs(NumberRevitProjectArcs, RevitProjectArcs)
                '****************************************************************

                '***********************************************************
                'do the Material object here

                s_Model.SetRevitMaterials(NumberRevitProjectMaterials, RevitProjectMaterials)
                '****************************************************************

                '***********************************************************
                'do the LoadCases object here

                s_Model.SetRevitLoadCases(NumberRevitProjectLoadCases, RevitProjectLoadCases)
                '****************************************************************

                '***********************************************************
                'do the LoadCombos object here

                s_Model.SetRevitLoadCombos(NumberRevitProjectLoadCombos, RevitProjectLoadCombos)
                '****************************************************************

                '***********************************************************
                'do the PointLoads object here

                s_Model.SetRevitPointLoads(NumberRevitProjectPointLoads, RevitProjectPointLoads)
                '****************************************************************

                '***********************************************************
                'do the LineLoads object here

                s_Model.SetRevitLineLoads(NumberRevitProjectLineLoads, RevitProjectLineLoads)
                '****************************************************************

                '***********************************************************
                'do the AreaLoads object here

                s_Model.SetRevitAreaLoads(NumberRevitProjectAreaLoads, RevitProjectAreaLoads)
                '****************************************************************


                '****************************************************************
                nModelFile = FreeFile()
                ' The file is opened in binary mode for read and write. LockWrite lets other
                ' processes read the file but not write to it while the model is being saved.
                FileOpen(nModelFile, smsg, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockWrite)

            End If
            ' This point is reached only after the else branch has opened the export file,
            ' because an empty path returns first, so nModelFile is always a real file number
            ' here.
            Try
                SaveAutoDeskModel(s_Model, nModelFile)
            Finally
                FileClose(nModelFile)
            End Try


            CloseLogFile()
            WriteXMLElements()
            CloseXMLFile()
            ReleaseLicense()
            Return Result.Succeeded

        Catch ex As Exception

            OverAllGlobalError(ex, "create new ETABS SAFE or SAP2000 model")
            CloseLogFile()
            WriteXMLElements()
            CloseXMLFile()
            ReleaseLicense()
            Return Result.Succeeded

        End Try


        '****************************************************************************
        '*  End everything
        '*
        '*
        '******************************************************



    End Function

End Class

<Transaction(TransactionMode.Automatic)> _
<System.Runtime.InteropServices.Guid("ECC8D01F-5175-4b9e-85BB-F7290E639050")> _
<Regeneration(RegenerationOption.Manual)> _
Partial Public Class PlaceholderCommand
    Implements IExternalCommand

    ''' <summary>
    ''' Implementation of Revit External Command interface.
    ''' Reads an .exr file exported from this project and changed in ETABS, SAFE or SAP2000, and
    ''' updates the project from it.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal unused As ElementSet) As Result Implements IExternalCommand.Execute

        ' This command moves, resizes, retypes, deletes and adds the elements that changed. It
        ' runs under an automatic transaction, which Revit commits on Succeeded and rolls back
        ' otherwise, so a cancel or a failure leaves the project as it was. As in the exports, once
        ' the licence has been checked every exit path calls ReleaseLicense, and once the log and
        ' XML files are open every exit path also closes the log, writes the XML elements and
        ' closes the XML file, in that order.
        Try

            'this sets the document to "new document" in revitdbutils
            RevitDBUtils.SharedFileDefined = False

            'this sets if the user cancels on any form
            FormCancelled = False

            ' A progress form left from an earlier import must not be closed again below.
            StatusForm = Nothing

            '*  Get the application
            '*
            '**********************************************************
            SetRevitApplication(commandData.Application)
            If (RevitDBUtils.CheckMatchingRevitVersion(commandData) = False) Then
                Return Result.Failed
            End If

            '*  Check if dictionary for parameter mapping feature is initialized
            '*
            '*****************************************************************
            If (RevitDBUtils.InitializeInternationalToEnglishFamilyAndParameterDictionary() = False) Then
                Return Result.Failed
            End If

            '*  Check on License
            '*
            '**********************************************************
            InitializeLevel()
            CheckOnLicense()
            If LicenseError() Then
                ReleaseLicense()
                Return Result.Failed
            End If
            Dim s_Model As modVer3.S_AutoDeskModel = New modVer3.S_AutoDeskModel
            s_Model.Initialize()
            Dim bReturn As Boolean
            Dim sFileName As String
            Dim sEXRFileName As String

            sFileName = commandData.Application.ActiveUIDocument.Document.PathName

            '*  Choose the .exr file; nothing is open yet, so a cancel only releases the licence
            '*
            '*************************************************
            sEXRFileName = ImportEXRDialog(sFileName)
            If sEXRFileName = "" Then
                ReleaseLicense()
                Return Result.Cancelled
            End If

            '*  Read the model; OpenAutoDeskModel has already told the user why a version is refused
            '*
            '*************************************************
            bReturn = OpenAutoDeskModelFile(s_Model, sEXRFileName)
            If Not bReturn Then
                ReleaseLicense()
                Return Result.Failed
            End If

            '*  Log and XML files, named after the project as in the exports
            '*
            '*************************************************
            If sFileName = "" Then
                LogFileName = System.IO.Path.Combine(GetTempPath(), "ZenleLixXRevit.EXRlog")
            Else
                LogFileName = System.IO.Path.ChangeExtension(sFileName, "EXRlog")
            End If
            OpenLogFile(s_Model, sEXRFileName, "imported to update Revit Structure project")
            OpenXMLFile()

            '*  The shared parameters the members carry ("ETABS GUID", "SAP2000 Name")
            '*************************************************
            RevitDBUtils.SharedParametersFileName = System.IO.Path.Combine(GetThisDLLPath(), "ZenleLixXRevit Shared Parameters.txt")
            If Not RevitDBUtils.CreateSharedparameterFile() Then
                AddWarning("", 0, "Unable to define the shared parameters in '" & RevitDBUtils.SharedParametersFileName & "'")
            End If

            ' A file written for selected objects holds only those, so it is matched against the
            ' elements selected now; what lies outside the selection is not taken as erased.
            DoRevitSelectedItemsOnly = s_Model.SelectedObjectOnly <> 0

            '*  Project levels, materials, types, families and loads the update works from
            '*************************************************
            If Not ImportInitialize(s_Model) Then
                CloseLogFile()
                WriteXMLElements()
                CloseXMLFile()
                ReleaseLicense()
                Return Result.Failed
            End If
            ImportAddZENLELIXMaterial(s_Model, False)

            '*  Revit members that the analysis model meshed into several pieces
            '*************************************************
            GetRevitAndETABSLineMappingList(s_Model)
            GetRevitAndETABSFloorMappingList(s_Model)
            GetRevitAndETABSWallMappingList(s_Model)

            '*  The Revit types chosen for the frame, floor and wall sections of the file
            '*************************************************
            Dim columnSections As New SortedDictionary(Of String, modVer3.rvtSection)(StringComparer.OrdinalIgnoreCase)
            Dim beamSections As New SortedDictionary(Of String, modVer3.rvtSection)(StringComparer.OrdinalIgnoreCase)
            Dim braceSections As New SortedDictionary(Of String, modVer3.rvtSection)(StringComparer.OrdinalIgnoreCase)
            Dim precastSlabBeamSections As New SortedDictionary(Of String, modVer3.rvtSection)(StringComparer.OrdinalIgnoreCase)
            ImportGetZENLELIXSections(s_Model, columnSections, beamSections, braceSections, precastSlabBeamSections)
            ImportGetCSIFloorSections(s_Model, False)
            ImportGetCSIWallSections(s_Model, False)

            ' The file holds loads in kip and ft; they are converted once, before any pass reads them.
            AdjustLoadsBeforeCreationInRevit(s_Model.NumberRevitPointLoads, s_Model.RevitPointLoads, s_Model.NumberRevitLineLoads, s_Model.RevitLineLoads, s_Model.NumberRevitAreaLoads, s_Model.RevitAreaLoads)

            '*  Update options and mappings; Cancel or closing the form gives Cancel
            '*************************************************
            Dim updateForm As New frmUpdate
            updateForm.m_AutoDeskModel = s_Model
            Dim updateResult As DialogResult = updateForm.ShowDialog()
            updateForm.Dispose()
            If updateResult <> DialogResult.OK Then
                CloseLogFile()
                WriteXMLElements()
                CloseXMLFile()
                ReleaseLicense()
                Return Result.Cancelled
            End If

            ' The chosen frame types are loaded or made and listed as the project's types, which the
            ' member passes assign. That routine reports on the progress form of the new import.
            StatusForm = New ETABsExportNewModelForm
            StatusForm.Show()
            ImportAddZENLELIXSections(columnSections, beamSections, braceSections, precastSlabBeamSections)
            StatusForm.Close()
            StatusForm = Nothing

            ' The status form runs UpDateDataToRevitApplication from its Shown handler. The update
            ' passes write to this module-level form.
            sForm = New FrmStatus()
            sForm.mDoingImport = True
            sForm.mUpdateEtabsModel = False
            sForm.m_AutodeskModel = s_Model
            sForm.ShowDialog()
            sForm.Dispose()
            If FormCancelled = True Then
                CloseLogFile()
                WriteXMLElements()
                CloseXMLFile()
                ReleaseLicense()
                Return Result.Cancelled
            End If

            CloseLogFile()
            WriteXMLElements()
            CloseXMLFile()
            ReleaseLicense()
            Return Result.Succeeded

        Catch ex As Exception

            ' OverAllGlobalError closes the files and releases the licence; WrapUpEXRImport also
            ' closes the progress form if it is open. Failed makes Revit roll back what was already
            ' changed.
            OverAllGlobalError(ex, "update Revit Structure project")
            WrapUpEXRImport()
            Return Result.Failed

        End Try

    End Function

End Class

Public Class WallAndBraceCounter
    Implements IExternalCommand
    ''' <summary>
    ''' Implement the IExternalCommand interface.
    ''' </summary>
    Function Execute(
          ByVal commandData As ExternalCommandData _
        , ByRef message As String _
        , ByVal elements As ElementSet _
      ) As Result Implements IExternalCommand.Execute

        CountWalls(commandData.Application.ActiveUIDocument)

        CountBeamsAndBraces(commandData.Application.ActiveUIDocument)

        Return Result.Succeeded
    End Function


    Private Function CountWalls(ByVal m_revit As UIDocument) As Boolean

        Return True
    End Function

    Private Function CountBeamsAndBraces(ByVal m_revit As UIDocument) As Boolean
        Return True
    End Function
End Class

''' <summary>
''' A command which updates a previously exported model
''' </summary>
<Transaction(TransactionMode.Automatic)> _
<System.Runtime.InteropServices.Guid("C3BC807D-0BEA-4971-B69B-B49796120995")> _
<Regeneration(RegenerationOption.Manual)> _
Public Class UpdateModelExportCommand
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' This command exports to update an existing model. It follows the same steps as the
    ''' new-model export, but selected-only mode defaults from the current selection, the form
    ''' titles are changed, and the update flags are set to true.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal unused As ElementSet) As Result Implements IExternalCommand.Execute

        Try


            '**********************************************************************

            'this sets the document to "new document" in revitdbutils
            RevitDBUtils.SharedFileDefined = False

            'this sets if the user cancels on any form
            FormCancelled = False

            '*
            '**********************************************************
            'the cmdData may change after the form gets shown on
            'Select All -> Delete -> create Levels -> Control+Z -> Redo
            SetRevitApplication(commandData.Application)

            '*  Get the application
            '*
            '*
            '**********************************************************
            If (RevitDBUtils.CheckMatchingRevitVersion(commandData) = False) Then
                Return Result.Failed
            End If

            '*  Check if dictionary for parameter mapping feature is initialized
            '*
            '*
            '*****************************************************************
            If (RevitDBUtils.InitializeInternationalToEnglishFamilyAndParameterDictionary() = False) Then
                Return Result.Failed
            End If

            '*  Check on License
            '*
            '*
            '**********************************************************
            InitializeLevel()
            CheckOnLicense()
            If LicenseError() Then
                ReleaseLicense()
                Return Result.Failed
            End If
            Dim s_Model As modVer3.S_AutoDeskModel = New modVer3.S_AutoDeskModel
            s_Model.Initialize()
            Dim smsg As String
            Dim bReturn As Boolean
            Dim nModelFile As Integer
            Dim sFileName As String

            '*  Export to new Etabs, Safe, or Sap2000 model file
            '*
            '*
            '*************************************************
            sFileName = commandData.Application.ActiveUIDocument.Document.PathName

            '**********************************************************
            'now get the Revit document to get the AutoDeskModel
            Dim allElements As ICollection(Of Autodesk.Revit.DB.ElementId)
            Dim selectElements As ICollection(Of Autodesk.Revit.DB.ElementId)
            allElements = RevitDBUtils.GetAllElements(False)
            If allElements Is Nothing Then
                MsgBox("Unable to retrieve Revit Structure project elements.")
                ReleaseLicense()
                Return Result.Failed
            Else
                ' Get selected elements
                selectElements = RevitDBUtils.GetAllElements(True)

                If selectElements Is Nothing Then
                    MsgBox("Unable to retrieve Revit Structure project elements.")
                    ReleaseLicense()
                    Return Result.Failed
                End If

            End If

            bReturn = False

            If selectElements.Count > 0 Then
                bReturn = True
            End If

            ' Unlike the new-model export, an update starts in selected-only mode whenever the
            ' user has something selected, and falls back to the whole model when the
            ' selection is empty.
            DoRevitSelectedItemsOnly = bReturn


            '******************************************************
            'now you have to go through the whole waterfall
            'thing again
            '******************************************************
            oForm = New frmOptions()
            ' The same options form is used for both commands; only its title tells the user
            ' this is an update.
            oForm.Text = "Export to Update Existing ETABS SAFE or SAP2000 Model"
            oForm.mAllElements = allElements
            oForm.mSelectedElements = selectElements
            oForm.chkSelection.Checked = DoRevitSelectedItemsOnly
            oForm.chkSelection.Enabled = bReturn

            '*  If true, show form now that objects have been counted
            '*
            '*
            '*************************************************
            oForm.ShowDialog()
            oForm.Dispose()
            If FormCancelled = True Then
                ReleaseLicense()
                Return Result.Cancelled
            End If
            '******************************************************
            'now you have to go through the whole waterfall
            'thing again
            '******************************************************
            If sFileName = "" Then
                LogFileName = System.IO.Path.Combine(GetTempPath(), "ZenleLixXRevit.EXRlog")
            Else
                LogFileName = System.IO.Path.ChangeExtension(sFileName, "EXRlog")
            End If


            OpenLogFile(Nothing, sFileName, "exported to update ETABS, SAFE, or SAP20000 model")

            OpenXMLFile()

            sForm = New FrmStatus()
            sForm.mDoingImport = False
            ' This flag marks the status form run as an update rather than a new model.
            sForm.mUpdateEtabsModel = True

            '*  Revit objects that are converted
            '*
            '*
            '****************************************************************
            If DoRevitSelectedItemsOnly = True Then
                sForm.mElements = selectElements
            Else
                sForm.mElements = allElements

            End If


            sForm.m_AutodeskModel = s_Model
            ' The status form title is changed to match the options form.
            sForm.Text = "Export to Update Existing ETABS SAFE or SAP2000 Model"
            sForm.ShowDialog()
            sForm.Dispose()
            If FormCancelled = True Then
                CloseLogFile()
                WriteXMLElements()
                CloseXMLFile()
                ReleaseLicense()
                Return Result.Cancelled

            End If


            '**************************************************************************
            'now you have to convert the objects to the correct units, kipft-----------
            '**************************************************************************
            ConvertForceUnitsToKipAndFt()

            '********************************************************************


            ' Set output etabs file
            '*******************************************************
            smsg = SetExportEXRDialog(sFileName)
            nModelFile = 0
            If smsg = "" Then
                CloseLogFile()
                WriteXMLElements()
                CloseXMLFile()
                ReleaseLicense()
                Return Result.Cancelled
            Else
                s_Model.VersionNo = 3
                s_Model.Version = ProgramVersion
                s_Model.IsRevitModelAvailable = -1
                s_Model.ModelAvailable = -1
                ' This flag is -1 so the written model is marked as an update of an existing
                ' model.
                s_Model.IsUpdatingETABSModel = -1
                s_Model.SelectedObjectOnly = DoRevitSelectedItemsOnly

                '*  Fill in length and force units from the autodesk model
                '*
                '*
                '**********************************************************
                Dim cc As Autodesk.Revit.DB.Units
                Dim ups As Autodesk.Revit.DB.FormatOptions
                cc = pApplication.ActiveUIDocument.Document.GetUnits()
                Dim ul As DisplayUnitType = DisplayUnitType.DUT_KIPS
                If (Not cc Is Nothing) Then
                    ups = cc.GetFormatOptions(UnitType.UT_Force)
                    ul = ups.DisplayUnits
                End If

                Dim sProjectName As String = commandData.Application.ActiveUIDocument.Document.Title

                '***********************************************************
                'do the Level object here


                s_Model.SetRevitLevels(NumberRevitProjectLevels, RevitProjectLevels, ul, sProjectName)
                '****************************************************************

                '***********************************************************
                'do the Line object here

                s_Model.SetRevitLines(NumberRevitProjectLines, RevitProjectLines)
                '****************************************************************

                '***********************************************************
                'do the Wall object here

                s_Model.SetRevitWalls(NumberRevitProjectWalls, RevitProjectWalls)
                '****************************************************************


                '***********************************************************
                'do the Grid object here

                s_Model.SetRevitGrids(NumberRevitProjectGrids, RevitProjectGrids)
                '****************************************************************

                '***********************************************************
                'do the Floor object here

                s_Model.SetRevitFloors(NumberRevitProjectFloors, RevitProjectFloors)
                '****************************************************************

                '***********************************************************
                'do the Footing object here

                s_Model.SetRevitFootings(NumberRevitProjectFootings, RevitProjectFootings)
                '****************************************************************

                '***********************************************************
                'do the Arc object here

                s_Model.SetRevitArcs(NumberRevitProjectArcs, RevitProjectArcs)
                '****************************************************************

                '***********************************************************
                'do the Material object here

                s_Model.SetRevitMaterials(NumberRevitProjectMaterials, RevitProjectMaterials)
                '****************************************************************

                '***********************************************************
                'do the LoadCases object here

                s_Model.SetRevitLoadCases(NumberRevitProjectLoadCases, RevitProjectLoadCases)
                '****************************************************************

                '***********************************************************
                'do the LoadCombos object here

                s_Model.SetRevitLoadCombos(NumberRevitProjectLoadCombos, RevitProjectLoadCombos)
                '****************************************************************

                '***********************************************************
                'do the PointLoads object here

                s_Model.SetRevitPointLoads(NumberRevitProjectPointLoads, RevitProjectPointLoads)
                '****************************************************************

                '***********************************************************
                'do the LineLoads object here

                s_Model.SetRevitLineLoads(NumberRevitProjectLineLoads, RevitProjectLineLoads)
                '****************************************************************

                '***********************************************************
                'do the AreaLoads object here

                s_Model.SetRevitAreaLoads(NumberRevitProjectAreaLoads, RevitProjectAreaLoads)
                '****************************************************************


                '****************************************************************
                nModelFile = FreeFile()
                FileOpen(nModelFile, smsg, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockWrite)

            End If
            Try
                SaveAutoDeskModel(s_Model, nModelFile)
            Finally
                FileClose(nModelFile)
            End Try


            CloseLogFile()
            WriteXMLElements()
            CloseXMLFile()
            ReleaseLicense()
            Return Result.Succeeded


        Catch ex As Exception

            OverAllGlobalError(ex, "update ETABS SAFE or SAP2000 model")

            CloseLogFile()
            WriteXMLElements()
            CloseXMLFile()
            ReleaseLicense()
            Return Result.Succeeded


        End Try


        '****************************************************************************
        '*  End everything
        '*
        '*
        '******************************************************

    End Function
End Class


''' <summary>
''' This class Tests code
''' </summary>
<Transaction(TransactionMode.Automatic)> _
<System.Runtime.InteropServices.Guid("8c0dee78-9b10-4b01-b85f-d1f933a8d6b8")> _
<Regeneration(RegenerationOption.Manual)> _
Public Class ClassTest
    Implements IExternalCommand

    Function Execute(ByVal commandData As ExternalCommandData, _
                     ByRef message As String, _
                     ByVal unused As ElementSet) _
      As Result Implements IExternalCommand.Execute

        ' This command reads the document but does not change it.
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        'declare ab as an Autodesk.Revit.DB.Structure.Rebar
        Dim ab As Autodesk.Revit.DB.Structure.Rebar
        Dim selection As New List(Of ElementId)
        selection.AddRange(commandData.Application.ActiveUIDocument.Selection.GetElementIds())
        Dim acurve As Autodesk.Revit.DB.Curve

        SetRevitApplication(commandData.Application)

        ' Exactly one element must be selected; any other count returns Cancelled without a
        ' message.
        If selection.Count <> 1 Then
            Return Result.Cancelled
        End If

        'Casting the rebar to its correct type
        ab = TryCast(doc.GetElement(selection.First), Autodesk.Revit.DB.Structure.Rebar)

        If ab Is Nothing Then
            MsgBox("Not a  valid host")
            Return Autodesk.Revit.UI.Result.Cancelled
        End If

        Dim IloCurvas As IList(Of Autodesk.Revit.DB.Curve)
        Dim pathList As List(Of XYZ)

        IloCurvas = ab.GetCenterlineCurves(False, True, True)
        pathList = New List(Of XYZ)()
        ' The path starts at the start point of the first centreline curve.
        pathList.Add(IloCurvas.First.GetEndPoint(0))

        For Each acurve In IloCurvas

            pathList.Add(acurve.GetEndPoint(1))

        Next

        Return Result.Succeeded

    End Function

End Class


<Transaction(TransactionMode.Automatic)> _
<System.Runtime.InteropServices.Guid("89F7AB6D-05AB-4b3e-97BD-6BB96030E96D")> _
<Regeneration(RegenerationOption.Manual)> _
Partial Public Class clsZENLELIXNewModel
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Reads an .exr exchange file and builds its model in the open Revit Structure project.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal unused As ElementSet) As Result Implements IExternalCommand.Execute

        ' This command builds the model of an .exr file in the open project. It runs under an
        ' automatic transaction, which Revit commits on Succeeded and rolls back otherwise, so a
        ' cancel or a failure leaves the project as it was. As in the exports, once the licence has
        ' been checked every exit path calls ReleaseLicense, and once the log and XML files are
        ' open every exit path also closes the log, writes the XML elements and closes the XML file
        ' (WrapUpEXRImport, which first closes the progress form).
        Try

            'this sets the document to "new document" in revitdbutils
            RevitDBUtils.SharedFileDefined = False

            'this sets if the user cancels on any form
            FormCancelled = False

            ' A progress form left from an earlier run must not be closed again by WrapUpEXRImport.
            StatusForm = Nothing

            '*  Get the application
            '*
            '**********************************************************
            SetRevitApplication(commandData.Application)
            If (RevitDBUtils.CheckMatchingRevitVersion(commandData) = False) Then
                Return Result.Failed
            End If

            '*  Check if dictionary for parameter mapping feature is initialized
            '*
            '*****************************************************************
            If (RevitDBUtils.InitializeInternationalToEnglishFamilyAndParameterDictionary() = False) Then
                Return Result.Failed
            End If

            '*  Check on License
            '*
            '**********************************************************
            InitializeLevel()
            CheckOnLicense()
            If LicenseError() Then
                ReleaseLicense()
                Return Result.Failed
            End If
            Dim s_Model As modVer3.S_AutoDeskModel = New modVer3.S_AutoDeskModel
            s_Model.Initialize()
            Dim bReturn As Boolean
            Dim sFileName As String
            Dim sEXRFileName As String

            sFileName = commandData.Application.ActiveUIDocument.Document.PathName

            '*  Choose the .exr file; nothing is open yet, so a cancel only releases the licence
            '*
            '*************************************************
            sEXRFileName = ImportEXRDialog(sFileName)
            If sEXRFileName = "" Then
                ReleaseLicense()
                Return Result.Cancelled
            End If

            '*  Read the model; OpenAutoDeskModel itself tells the user why it refuses an old or new version
            '*
            '*************************************************
            bReturn = OpenAutoDeskModelFile(s_Model, sEXRFileName)
            If Not bReturn Then
                ReleaseLicense()
                Return Result.Failed
            End If

            '*  Log and XML files, named after the project as in the exports
            '*
            '*************************************************
            If sFileName = "" Then
                LogFileName = System.IO.Path.Combine(GetTempPath(), "ZenleLixXRevit.EXRlog")
            Else
                LogFileName = System.IO.Path.ChangeExtension(sFileName, "EXRlog")
            End If
            ' The model is passed so that the log names the program that wrote the file.
            OpenLogFile(s_Model, sEXRFileName, "imported to create new Revit Structure project")
            OpenXMLFile()

            '*  The shared parameters the new elements carry ("ETABS GUID", "SAP2000 Name",
            '*  "Computed Slope"); without them those values are not stored, but the model still is
            '*************************************************
            RevitDBUtils.SharedParametersFileName = System.IO.Path.Combine(GetThisDLLPath(), "ZenleLixXRevit Shared Parameters.txt")
            If Not RevitDBUtils.CreateSharedparameterFile() Then
                AddWarning("", 0, "Unable to define the shared parameters in '" & RevitDBUtils.SharedParametersFileName & "'")
            End If

            '*  Project levels, materials, types, families and loads the import works from
            '*************************************************
            If Not ImportInitialize(s_Model) Then
                WrapUpEXRImport()
                Return Result.Failed
            End If

            ' The routines below write their progress to the label of this form, so it stays open
            ' without blocking until WrapUpEXRImport closes it.
            StatusForm = New ETABsExportNewModelForm
            StatusForm.Show()

            '*  Materials
            '*************************************************
            If Not ImportAddZENLELIXMaterial(s_Model, True) Then
                AddWarning("", 0, "No structural material in the project to base the imported materials on")
            End If

            '*  Frame sections, then the user's choice of Revit types for them
            '*************************************************
            Dim columnSections As New SortedDictionary(Of String, modVer3.rvtSection)(StringComparer.OrdinalIgnoreCase)
            Dim beamSections As New SortedDictionary(Of String, modVer3.rvtSection)(StringComparer.OrdinalIgnoreCase)
            Dim braceSections As New SortedDictionary(Of String, modVer3.rvtSection)(StringComparer.OrdinalIgnoreCase)
            Dim precastSlabBeamSections As New SortedDictionary(Of String, modVer3.rvtSection)(StringComparer.OrdinalIgnoreCase)
            ImportGetZENLELIXSections(s_Model, columnSections, beamSections, braceSections, precastSlabBeamSections)
            If columnSections.Count + beamSections.Count + braceSections.Count + precastSlabBeamSections.Count > 0 Then
                ' The form edits the Selected*Types dictionaries in place. Its Cancel does not set
                ' FormCancelled, so the dialog result is what tells a cancel.
                Dim frameForm As New frmFrameMapping
                frameForm.mAddingEtabsModelAsNewRevitModel = True
                frameForm.mSelectedColumnTypes = SelectedColumnTypes
                frameForm.mSelectedBeamTypes = SelectedBeamTypes
                frameForm.mSelectedBraceTypes = SelectedBraceTypes
                frameForm.mSelectedPrecastSlabBeamTypes = SelectedPrecastSlabBeamTypes
                Dim frameResult As DialogResult = frameForm.ShowDialog()
                frameForm.Dispose()
                If frameResult = DialogResult.Cancel Then
                    WrapUpEXRImport()
                    Return Result.Cancelled
                End If
            End If
            ImportAddZENLELIXSections(columnSections, beamSections, braceSections, precastSlabBeamSections)

            '*  Levels and grids
            '*************************************************
            ImportAddCSILevel(s_Model.NumberRevitLevels, s_Model.RevitLevels)
            ImportAddCSIGrid(s_Model.NumberRevitGrids, s_Model.RevitGrids)

            '*  Columns, beams and braces
            '*************************************************
            Dim frameIds As SortedDictionary(Of Integer, ElementId) = ImportAddCSILines(s_Model)
            AdjustNewBraceReleases(s_Model, frameIds)

            '*  Floors and their openings; the floor types are settled before any floor is made
            '*************************************************
            ImportGetCSIFloorCompositeDecks(s_Model)
            ImportGetCSIFloorSections(s_Model, False)
            If ZENLELIXFloorSectionXRefrence.Count > 0 Then
                ' Like the wall form below, it writes the user's choices straight into the
                ' cross-reference the floor creators read.
                Dim floorForm As New frmFloorMapping
                floorForm.mZENLELIXFloorSectionXRefrence = ZENLELIXFloorSectionXRefrence
                Dim floorResult As DialogResult = floorForm.ShowDialog()
                floorForm.Dispose()
                If floorResult = DialogResult.Cancel Then
                    WrapUpEXRImport()
                    Return Result.Cancelled
                End If
            End If
            Dim floorIds As SortedDictionary(Of Integer, ElementId) = ImportAddZENLELIXFloor(s_Model, s_Model.NumberRevitFloors, s_Model.RevitFloors, s_Model.RevitArcs)
            ImportAddZENLELIXFloorOpenings(s_Model.NumberRevitFloors, s_Model.RevitFloors, floorIds)

            '*  Walls and their openings
            '*************************************************
            ImportGetCSIWallSections(s_Model, False)
            If ZENLELIXWallSectionXRefrence.Count > 0 Then
                Dim wallForm As New frmWallMapping
                wallForm.mZENLELIXWallSectionXRefrence = ZENLELIXWallSectionXRefrence
                Dim wallResult As DialogResult = wallForm.ShowDialog()
                wallForm.Dispose()
                If wallResult = DialogResult.Cancel Then
                    WrapUpEXRImport()
                    Return Result.Cancelled
                End If
            End If
            Dim wallIds As SortedDictionary(Of Integer, ElementId) = ImportAddCSIWall(s_Model, s_Model.NumberRevitWalls, s_Model.RevitWalls, s_Model.RevitArcs)
            ImportAddCSIWallOpenings(s_Model.NumberRevitWalls, s_Model.RevitWalls, wallIds)

            '*  Loads: the cases first, because the combinations and the loads find them by name;
            '*  the loads are converted from kip and ft once, just before they are created
            '*************************************************
            ImportAddCSILoadCase(s_Model.NumberRevitLoadCases, s_Model.RevitLoadCases)
            ImportAddCSILoadCombo(s_Model.NumberRevitLoadCombos, s_Model.RevitLoadCombos)
            AdjustLoadsBeforeCreationInRevit(s_Model.NumberRevitPointLoads, s_Model.RevitPointLoads, s_Model.NumberRevitLineLoads, s_Model.RevitLineLoads, s_Model.NumberRevitAreaLoads, s_Model.RevitAreaLoads)
            ImportAddCSIPointLoads(s_Model.NumberRevitPointLoads, s_Model.RevitPointLoads)
            ImportAddCSILineLoads(s_Model.NumberRevitLineLoads, s_Model.RevitLineLoads)
            ImportAddCSIAreaLoads(s_Model.NumberRevitAreaLoads, s_Model.RevitAreaLoads, s_Model.RevitArcs)

            WrapUpEXRImport()
            Return Result.Succeeded

        Catch ex As Exception

            ' OverAllGlobalError already closes the files and releases the licence; the progress
            ' form still has to be closed. Failed makes Revit roll back what was already imported.
            OverAllGlobalError(ex, "create new Revit Structure project")
            WrapUpEXRImport()
            Return Result.Failed

        End Try

    End Function

End Class

Public Class clsLicenseChecking

    Public Sub TrySomeCodeHere()
        MsgBox("Inside code now")
    End Sub
End Class
