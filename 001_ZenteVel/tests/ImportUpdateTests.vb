Imports System.IO
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI

''' <summary>
''' The update import (PlaceholderCommand) from behind the licence check: a small project is
''' exported as the export commands do after their dialogs, the model read back is changed and
''' written as an .exr, and the update runs the routines Execute runs after the check: frmUpdate
''' is shown modeless and answered with OK, the status form is made but not shown.
''' </summary>
Public Class ImportUpdateTests
    Implements IDisposable

    Private ReadOnly m_dir As String = Path.Combine(Path.GetTempPath(), "ImportUpdateTests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(m_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Module state the other test classes start from.
        DoRevitSelectedItemsOnly = False
        FormCancelled = False
        Try
            Directory.Delete(m_dir, True)
        Catch
        End Try
    End Sub

#Region "Project, export and update"

    Private Class Project
        Friend Doc As Document
        Friend Column1 As FamilyInstance
        Friend Column2 As FamilyInstance
        Friend Beam1 As FamilyInstance
        Friend Beam2 As FamilyInstance
        Friend Slab As Floor
        Friend Load As PointLoad
    End Class

    ''' <summary>
    ''' Two levels, two concrete columns, two steel beams on the upper level, a floor and a point
    ''' load; the project also holds a second floor type "Slab 10in".
    ''' </summary>
    Private Function NewProject() As Project
        Dim p As New Project
        p.Doc = New Document(Path.Combine(m_dir, "Project.rvt"))
        Dim level1 As Level = Level.Create(p.Doc, 0)
        level1.Name = "Level 1"
        Dim level2 As Level = Level.Create(p.Doc, 12)
        level2.Name = "Level 2"

        Dim columnType As FamilySymbol = Nothing
        p.Doc.LoadFamilySymbol("Concrete-Rectangular-Column.rfa", "12 x 18", Nothing, columnType)
        columnType.Activate()
        Dim beamType As FamilySymbol = Nothing
        p.Doc.LoadFamilySymbol("W-Wide Flange.rfa", "W12X26", Nothing, beamType)
        beamType.Activate()
        p.Column1 = p.Doc.Create.NewFamilyInstance(New XYZ(0, 0, 0), columnType, level1, StructuralType.Column)
        p.Column2 = p.Doc.Create.NewFamilyInstance(New XYZ(20, 0, 0), columnType, level1, StructuralType.Column)
        p.Beam1 = p.Doc.Create.NewFamilyInstance(Line.CreateBound(New XYZ(0, 0, 12), New XYZ(20, 0, 12)), beamType, level2, StructuralType.Beam)
        p.Beam2 = p.Doc.Create.NewFamilyInstance(Line.CreateBound(New XYZ(0, 0, 12), New XYZ(0, 20, 12)), beamType, level2, StructuralType.Beam)

        Dim genericFloor As FloorType = New FilteredElementCollector(p.Doc).OfClass(GetType(FloorType)).Cast(Of FloorType)().First()
        Dim slab10 As FloorType = DirectCast(genericFloor.Duplicate("Slab 10in"), FloorType)
        Dim cs As CompoundStructure = slab10.GetCompoundStructure()
        Dim layers As IList(Of CompoundStructureLayer) = cs.GetLayers()
        layers(0).Width = 10.0 / 12.0
        cs.SetLayers(layers)
        slab10.SetCompoundStructure(cs)
        Dim profile As New CurveArray
        Dim corners() As XYZ = {New XYZ(0, 0, 12), New XYZ(20, 0, 12), New XYZ(20, 20, 12), New XYZ(0, 20, 12)}
        For i As Integer = 0 To 3
            profile.Append(Line.CreateBound(corners(i), corners((i + 1) Mod 4)))
        Next i
        p.Slab = p.Doc.Create.NewFloor(profile, genericFloor, level2, True, XYZ.BasisZ)

        Dim dead As LoadCase = LoadCase.Create(p.Doc, "Dead", LoadNature.Create(p.Doc, "Dead").Id, LoadNatureCategory.Dead)
        p.Load = PointLoad.Create(p.Doc, New XYZ(0, 0, 12), New XYZ(0, 0, -10000), New XYZ(0, 0, 0), Nothing, Nothing)
        p.Load.LoadCaseId = dead.Id
        Return p
    End Function

    ''' <summary>
    ''' What the export commands do once their options form is answered: the whole project, or
    ''' the selection when there is one, written to an .exr.
    ''' </summary>
    Private Function Export(p As Project, Optional selected As ICollection(Of ElementId) = Nothing) As String
        Dim exr As String = Path.Combine(m_dir, "Exported.exr")
        SetRevitApplication(New UIApplication(New Application(), New UIDocument(p.Doc, selected)))
        FormCancelled = False
        OpenLog("Export")
        Dim allElements As ICollection(Of ElementId) = RevitDBUtils.GetAllElements(False)
        Dim selectElements As ICollection(Of ElementId) = RevitDBUtils.GetAllElements(True)
        oForm = New frmOptions()
        oForm.mAllElements = allElements
        oForm.mSelectedElements = selectElements
        oForm.chkSelection.Checked = selectElements.Count > 0
        oForm.SetExportOptions()
        oForm.Dispose()
        sForm = New FrmStatus()
        Dim m As New S_AutoDeskModel
        m.Initialize()
        FillDataFromRevitApplication(m, If(DoRevitSelectedItemsOnly, selectElements, allElements), False)
        sForm.Dispose()
        ConvertForceUnitsToKipAndFt()
        m.VersionNo = 3
        m.Version = "2016.1"
        m.IsRevitModelAvailable = -1
        m.ModelAvailable = -1
        m.IsUpdatingETABSModel = 0
        m.SelectedObjectOnly = DoRevitSelectedItemsOnly
        m.SetRevitLevels(NumberRevitProjectLevels, RevitProjectLevels, DisplayUnitType.DUT_KIPS, p.Doc.Title)
        m.SetRevitLines(NumberRevitProjectLines, RevitProjectLines)
        m.SetRevitWalls(NumberRevitProjectWalls, RevitProjectWalls)
        m.SetRevitGrids(NumberRevitProjectGrids, RevitProjectGrids)
        m.SetRevitFloors(NumberRevitProjectFloors, RevitProjectFloors)
        m.SetRevitFootings(NumberRevitProjectFootings, RevitProjectFootings)
        m.SetRevitArcs(NumberRevitProjectArcs, RevitProjectArcs)
        m.SetRevitMaterials(NumberRevitProjectMaterials, RevitProjectMaterials)
        m.SetRevitLoadCases(NumberRevitProjectLoadCases, RevitProjectLoadCases)
        m.SetRevitLoadCombos(NumberRevitProjectLoadCombos, RevitProjectLoadCombos)
        m.SetRevitPointLoads(NumberRevitProjectPointLoads, RevitProjectPointLoads)
        m.SetRevitLineLoads(NumberRevitProjectLineLoads, RevitProjectLineLoads)
        m.SetRevitAreaLoads(NumberRevitProjectAreaLoads, RevitProjectAreaLoads)
        WriteExr(m, exr)
        CloseLog()
        Return exr
    End Function

    ''' <summary>
    ''' The log and XML files the routines report to; with no log open a warning would come up in a
    ''' message box.
    ''' </summary>
    Private Sub OpenLog(name As String)
        LogFileName = Path.Combine(m_dir, name & ".EXRlog")
        OpenLogFile(Nothing, name, "written by a test")
        OpenXMLFile()
    End Sub

    ''' <summary>
    ''' Closing the log shows a message box when there are warnings, so a run with warnings fails
    ''' here, listing them, and leaves the log open.
    ''' </summary>
    Private Shared Sub CloseLog()
        Dim warnings As New List(Of String)
        For Each section In XMLMainElements
            For Each child In section.ChildNodes
                warnings.Add(child.msg & " " & String.Join(",", child.RevitElementID))
            Next child
        Next section
        Assert.True(warnings.Count = 0, String.Join(vbLf, warnings))
        CloseLogFile()
        WriteXMLElements()
        CloseXMLFile()
    End Sub

    Private Shared Sub WriteExr(m As S_AutoDeskModel, exr As String)
        SaveAutoDeskModelFile(m, exr)
    End Sub

    Private Shared Function ReadExr(exr As String) As S_AutoDeskModel
        Dim m As New S_AutoDeskModel
        Assert.True(OpenAutoDeskModelFile(m, exr))
        Return m
    End Function

    ''' <summary>
    ''' SaveAutoDeskModel writes 0 after every line record; the analysis program writes -1 there
    ''' for an erased line and the object number of each piece of a meshed one. The position is
    ''' the length of the same file cut after line k.
    ''' </summary>
    Private Shared Sub SetLineObjectNo(exr As String, m As S_AutoDeskModel, k As Integer, value As Integer)
        Dim probe As S_AutoDeskModel = m
        probe.NumberRevitLines = k
        probe.NumberRevitWalls = 0
        probe.NumberRevitGrids = 0
        probe.NumberRevitFloors = 0
        probe.NumberRevitFootings = 0
        probe.NumberRevitArcs = 0
        probe.NumberRevitMaterials = 0
        probe.NumberRevitLoadCases = 0
        probe.NumberRevitLoadCombos = 0
        probe.NumberRevitPointLoads = 0
        probe.NumberRevitLineLoads = 0
        probe.NumberRevitAreaLoads = 0
        Dim cut As String = exr & ".cut"
        WriteExr(probe, cut)
        Dim position As Long = FileLen(cut) - 3
        File.Delete(cut)
        Dim fn As Integer = FreeFile()
        FileOpen(fn, exr, OpenMode.Binary, OpenAccess.ReadWrite)
        FilePut(fn, value, position)
        FileClose(fn)
    End Sub

    Private Shared Function LineIndex(m As S_AutoDeskModel, e As Element) As Integer
        For i As Integer = 1 To m.NumberRevitLines
            If m.RevitLines(i).ID = e.Id.IntegerValue Then Return i
        Next i
        Throw New InvalidOperationException("No line for element " & e.Id.ToString())
    End Function

    ''' <summary>
    ''' Execute's steps between the licence check and the status form, with frmUpdate shown
    ''' (modeless) for the choices and answered with OK, then the update the status form runs when
    ''' shown. choose may change the form's boxes or stand for a mapping form's answer.
    ''' </summary>
    Private Sub RunUpdate(p As Project, exr As String, Optional selected As ICollection(Of ElementId) = Nothing,
                          Optional choose As Action(Of frmUpdate) = Nothing, Optional cancelled As Boolean = False,
                          Optional libraryPaths As IDictionary(Of String, String) = Nothing)
        SetRevitApplication(New UIApplication(New Application(LanguageType.English_USA, libraryPaths), New UIDocument(p.Doc, selected)))
        FormCancelled = False
        Dim m As S_AutoDeskModel = ReadExr(exr)
        OpenLog("Update")
        RevitDBUtils.SharedParametersFileName = Path.Combine(m_dir, "Shared Parameters.txt")
        Assert.True(RevitDBUtils.CreateSharedparameterFile())
        DoRevitSelectedItemsOnly = m.SelectedObjectOnly <> 0
        Assert.True(ImportInitialize(m))
        ImportAddZENLELIXMaterial(m, False)
        GetRevitAndETABSLineMappingList(m)
        GetRevitAndETABSFloorMappingList(m)
        GetRevitAndETABSWallMappingList(m)
        Dim columnSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)
        Dim beamSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)
        Dim braceSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)
        Dim precastSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)
        ImportGetZENLELIXSections(m, columnSections, beamSections, braceSections, precastSections)
        ImportGetCSIFloorSections(m, False)
        ImportGetCSIWallSections(m, False)
        AdjustLoadsBeforeCreationInRevit(m.NumberRevitPointLoads, m.RevitPointLoads, m.NumberRevitLineLoads, m.RevitLineLoads, m.NumberRevitAreaLoads, m.RevitAreaLoads)

        Dim options As New frmUpdate
        options.m_AutoDeskModel = m
        options.Show()
        If choose IsNot Nothing Then choose(options)
        options.cmdOK.PerformClick()
        Assert.True(options.IsDisposed)

        StatusForm = New ETABsExportNewModelForm
        ImportAddZENLELIXSections(columnSections, beamSections, braceSections, precastSections)
        StatusForm.Dispose()
        StatusForm = Nothing
        sForm = New FrmStatus()
        sForm.mDoingImport = True
        sForm.m_AutodeskModel = m
        FormCancelled = cancelled
        UpDateDataToRevitApplication(sForm.m_AutodeskModel)
        sForm.Dispose()
        CloseLog()
    End Sub

    Private Shared Function Members(doc As Document) As List(Of FamilyInstance)
        Return New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().ToList()
    End Function

    Private Shared Function PointLoads(doc As Document) As List(Of PointLoad)
        Return New FilteredElementCollector(doc).OfClass(GetType(PointLoad)).Cast(Of PointLoad)().ToList()
    End Function

    Private Shared Function PointOf(fi As FamilyInstance) As XYZ
        Return DirectCast(fi.Location, LocationPoint).Point
    End Function

    Private Shared Function CurveOf(fi As FamilyInstance) As Curve
        Return DirectCast(fi.Location, LocationCurve).Curve
    End Function

    ''' <summary>
    ''' The changes made in the analysis program: column 2 moved 5 ft along x, beam 2 erased, a
    ''' point load of 2 kip added at the top of column 2 (marked new with ID -1), and the floor
    ''' given the section "Slab 10in".
    ''' </summary>
    Private Function ChangedExr(exported As String, p As Project) As String
        Dim m As S_AutoDeskModel = ReadExr(exported)
        Dim c2 As Integer = LineIndex(m, p.Column2)
        m.RevitLines(c2).x1 += 5
        m.RevitLines(c2).x2 += 5

        Dim n As Integer = m.NumberRevitPointLoads + 1
        ReDim Preserve m.RevitPointLoads(n)
        m.RevitPointLoads(n) = m.RevitPointLoads(1)
        m.RevitPointLoads(n).GUIDS = New StrGUIDS
        m.RevitPointLoads(n).ID = -1
        m.RevitPointLoads(n).X = 25
        m.RevitPointLoads(n).Fz = -2
        m.NumberRevitPointLoads = n

        m.RevitFloors(1).Section.Name = "Slab 10in"
        m.RevitFloors(1).Thickness = 10.0 / 12.0

        Dim changed As String = Path.Combine(m_dir, "Changed.exr")
        WriteExr(m, changed)
        SetLineObjectNo(changed, m, LineIndex(m, p.Beam2), -1)
        Return changed
    End Function

    ''' <summary>
    ''' Beam 1 meshed into two pieces at its middle: the pieces keep its Revit id and unique id, and
    ''' the analysis program gives each its object number.
    ''' </summary>
    Private Function MeshedExr(exported As String, p As Project) As String
        Dim m As S_AutoDeskModel = ReadExr(exported)
        Dim b1 As Integer = LineIndex(m, p.Beam1)
        Dim n As Integer = m.NumberRevitLines + 1
        ReDim Preserve m.RevitLines(n)
        m.RevitLines(n) = m.RevitLines(b1)
        Dim middle As Double = (m.RevitLines(b1).x1 + m.RevitLines(b1).x2) / 2
        m.RevitLines(b1).x2 = middle
        m.RevitLines(n).x1 = middle
        m.NumberRevitLines = n
        Dim meshed As String = Path.Combine(m_dir, "Meshed.exr")
        WriteExr(m, meshed)
        SetLineObjectNo(meshed, m, b1, 1)
        SetLineObjectNo(meshed, m, n, 2)
        Return meshed
    End Function

#End Region

    <Fact>
    Public Sub UpdateMovesDeletesAddsAndRetypesWhatChanged()
        Dim p As Project = NewProject()
        Dim changed As String = ChangedExr(Export(p), p)
        Dim beam1Curve As Curve = CurveOf(p.Beam1)

        RunUpdate(p, changed)

        Assert.Equal(25.0, PointOf(p.Column2).X, 6)
        Assert.Equal(0.0, PointOf(p.Column2).Y, 6)
        Assert.Null(p.Doc.GetElement(p.Beam2.Id))
        Assert.Equal("Slab 10in", p.Slab.FloorType.Name)
        Dim added As PointLoad = PointLoads(p.Doc).Single(Function(l) l.Id <> p.Load.Id)
        Assert.True(added.Point.IsAlmostEqualTo(New XYZ(25, 0, 12)))
        Assert.Equal(-2 * 14593.9, added.Parameter(BuiltInParameter.FAMILY_POINT_FORCE_3_PARAM).AsDouble(), 0)
        Assert.Equal(p.Load.LoadCaseId, added.LoadCaseId)

        ' The rest is left as it was.
        Assert.Equal(3, Members(p.Doc).Count)
        Assert.True(PointOf(p.Column1).IsAlmostEqualTo(New XYZ(0, 0, 0)))
        Assert.True(CurveOf(p.Beam1).GetEndPoint(0).IsAlmostEqualTo(beam1Curve.GetEndPoint(0)))
        Assert.True(CurveOf(p.Beam1).GetEndPoint(1).IsAlmostEqualTo(beam1Curve.GetEndPoint(1)))
        Assert.Equal("12 x 18", p.Column2.Symbol.Name)
        Assert.Equal("W12X26", p.Beam1.Symbol.Name)
        Assert.Equal(-10000, p.Load.Parameter(BuiltInParameter.FAMILY_POINT_FORCE_3_PARAM).AsDouble(), 3)
        Assert.True(p.Load.Point.IsAlmostEqualTo(New XYZ(0, 0, 12)))
    End Sub

    <Fact>
    Public Sub CancelledUpdateChangesNoMember()
        Dim p As Project = NewProject()
        Dim changed As String = ChangedExr(Export(p), p)

        RunUpdate(p, changed, cancelled:=True)

        Assert.Equal(20.0, PointOf(p.Column2).X, 6)
        Assert.Same(p.Beam2, p.Doc.GetElement(p.Beam2.Id))
        Assert.Single(PointLoads(p.Doc))
        Assert.Equal("Generic Floor", p.Slab.FloorType.Name)
    End Sub

    ''' <summary>
    ''' With only designs chosen in frmUpdate, the sections change but nothing is moved, deleted or
    ''' added.
    ''' </summary>
    <Fact>
    Public Sub DesignsOnlyRetypesButMovesDeletesAndAddsNothing()
        Dim p As Project = NewProject()
        Dim changed As String = ChangedExr(Export(p), p)

        RunUpdate(p, changed, choose:=Sub(f) f.chkGeometry.Checked = False)

        Assert.Equal("Slab 10in", p.Slab.FloorType.Name)
        Assert.Equal(20.0, PointOf(p.Column2).X, 6)
        Assert.Same(p.Beam2, p.Doc.GetElement(p.Beam2.Id))
        Assert.Single(PointLoads(p.Doc))
    End Sub

    ''' <summary>
    ''' A file written for the selection is matched against the selection only: what lies outside
    ''' it is not in the file, and is not taken as erased.
    ''' </summary>
    <Fact>
    Public Sub SelectionOnlyFileLeavesWhatIsNotSelected()
        Dim p As Project = NewProject()
        Dim selected As New List(Of ElementId) From {p.Column2.Id, p.Beam1.Id}
        Dim m As S_AutoDeskModel = ReadExr(Export(p, selected))
        Assert.Equal(2, m.NumberRevitLines)
        Dim c2 As Integer = LineIndex(m, p.Column2)
        m.RevitLines(c2).x1 += 5
        m.RevitLines(c2).x2 += 5
        Dim changed As String = Path.Combine(m_dir, "Changed.exr")
        WriteExr(m, changed)

        RunUpdate(p, changed, selected)

        Assert.Equal(25.0, PointOf(p.Column2).X, 6)
        Assert.Same(p.Load, p.Doc.GetElement(p.Load.Id))
        Assert.Equal(4, Members(p.Doc).Count)
        Assert.True(PointOf(p.Column1).IsAlmostEqualTo(New XYZ(0, 0, 0)))
    End Sub

    ''' <summary>
    ''' A Revit beam the analysis model meshed is kept, with its pieces listed for the mapping, unless
    ''' frmUpdate's box for beams is checked; then one beam is made for each piece in its place.
    ''' The boxes of kinds that have no meshed member cannot be checked.
    ''' </summary>
    <Fact>
    Public Sub MeshedBeamIsReplacedByItsPiecesOnlyWhenChosen()
        Dim p As Project = NewProject()
        Dim beamCurve As Curve = CurveOf(p.Beam1)
        RunUpdate(p, MeshedExr(Export(p), p), choose:=Sub(f)
                                                         Assert.False(f.chkColumn.Enabled)
                                                         Assert.False(f.chkFloor.Enabled)
                                                         Assert.True(f.chkBeamBrace.Enabled)
                                                     End Sub)
        Assert.Same(p.Beam1, p.Doc.GetElement(p.Beam1.Id))
        Assert.Equal(2, MappedBeams(p.Beam1.Id.IntegerValue).ETABSObjectIndex.Count)
        Assert.Equal(4, Members(p.Doc).Count)
        Assert.True(CurveOf(p.Beam1).GetEndPoint(1).IsAlmostEqualTo(beamCurve.GetEndPoint(1)))

        p = NewProject()
        RunUpdate(p, MeshedExr(Export(p), p), choose:=Sub(f) f.chkBeamBrace.Checked = True)
        Assert.Null(p.Doc.GetElement(p.Beam1.Id))
        Dim pieces As List(Of Curve) = Members(p.Doc).Where(Function(fi) fi.StructuralType = StructuralType.Beam AndAlso fi.Id <> p.Beam2.Id) _
                                                     .Select(Function(fi) CurveOf(fi)) _
                                                     .OrderBy(Function(c) c.GetEndPoint(0).X + c.GetEndPoint(1).X).ToList()
        Assert.Equal(2, pieces.Count)
        Assert.Equal(10.0, (pieces(0).GetEndPoint(0) - pieces(0).GetEndPoint(1)).GetLength(), 6)
        Assert.Equal(10.0, (pieces(1).GetEndPoint(0) - pieces(1).GetEndPoint(1)).GetLength(), 6)
        Assert.True(pieces(0).GetEndPoint(0).IsAlmostEqualTo(New XYZ(0, 0, 12)) Or pieces(0).GetEndPoint(1).IsAlmostEqualTo(New XYZ(0, 0, 12)))
        Assert.True(pieces(1).GetEndPoint(0).IsAlmostEqualTo(New XYZ(20, 0, 12)) Or pieces(1).GetEndPoint(1).IsAlmostEqualTo(New XYZ(20, 0, 12)))
    End Sub

    ''' <summary>
    ''' The floor's section named by its first parameter (as the analysis program writes it in a
    ''' version 4 file) is looked up under the key the floor cross-reference was built with, so the
    ''' type chosen for it in the floor mapping is applied.
    ''' </summary>
    <Fact>
    Public Sub FloorTakesTheTypeMappedForItsSection()
        Dim p As Project = NewProject()
        Dim m As S_AutoDeskModel = ReadExr(Export(p))
        m.VersionNo = 4
        m.RevitFloors(1).Section.NumberParameters = 1
        ReDim Preserve m.RevitFloors(1).Section.Parameters(1)
        m.RevitFloors(1).Section.Parameters(1).SValue = "SLAB-E"
        Dim changed As String = Path.Combine(m_dir, "Changed.exr")
        WriteExr(m, changed)

        RunUpdate(p, changed, choose:=Sub(f) ZENLELIXFloorSectionXRefrence("SLAB-E") = "Slab 10in")

        Assert.Equal("Slab 10in", p.Slab.FloorType.Name)
    End Sub

    ''' <summary>
    ''' A column whose section was changed to a type of a library family not yet in the project
    ''' gets that type, the family being loaded from the library.
    ''' </summary>
    <Fact>
    Public Sub ColumnTakesASectionFromTheLibrary()
        Dim library As String = Path.Combine(m_dir, "Library")
        Dim folder As String = Path.Combine(library, "Structural Columns", "Concrete")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "Concrete-Square-Column.rfa"), "")
        File.WriteAllText(Path.Combine(folder, "Concrete-Square-Column.txt"), ",b##length##inches,h##length##inches" & vbLf & "16 x 16,16,16" & vbLf)
        Dim p As Project = NewProject()
        Dim m As S_AutoDeskModel = ReadExr(Export(p))
        Dim c1 As Integer = LineIndex(m, p.Column1)
        m.RevitLines(c1).Section.Name = "16 x 16"
        m.RevitLines(c1).Section.Type = "Concrete-Square-Column"
        m.RevitLines(c1).Section.NumberParameters = 0
        Dim changed As String = Path.Combine(m_dir, "Changed.exr")
        WriteExr(m, changed)

        RunUpdate(p, changed, libraryPaths:=New Dictionary(Of String, String) From {{"Library", library}})

        Assert.Equal("Concrete-Square-Column", p.Column1.Symbol.FamilyName)
        Assert.Equal("16 x 16", p.Column1.Symbol.Name)
        Assert.Equal("12 x 18", p.Column2.Symbol.Name)
    End Sub

End Class
