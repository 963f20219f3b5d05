Option Strict Off

Imports System.IO
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports ZenteVel
Imports ZenteVel.modVer3

''' <summary>
''' "Import to Create New Revit Structure Project" (clsZENLELIXNewModel). Execute checks the licence
''' first, so these tests run the steps it takes after the check, in its order, on an .exr file that
''' SaveAutoDeskModel wrote, into a stand-in project. The file dialog is replaced by the file name,
''' and each mapping form by what its OK leaves: the Selected*Types and the section
''' cross-references as the Get routines filled them.
''' </summary>
Public Class ImportNewTests
    Implements IDisposable

    Private Const BeamGuid As String = "0b6a54a1-0000-4000-8000-000000000002"
    Private Const ColumnGuid As String = "0b6a54a1-0000-4000-8000-000000000001"
    Private Const BraceGuid As String = "0b6a54a1-0000-4000-8000-000000000003"
    Private Const FloorGuid As String = "0b6a54a1-0000-4000-8000-000000000004"
    Private Const FloorOpeningGuid As String = "0b6a54a1-0000-4000-8000-000000000005"
    Private Const WallGuid As String = "0b6a54a1-0000-4000-8000-000000000006"
    Private Const WallOpeningGuid As String = "0b6a54a1-0000-4000-8000-000000000007"
    Private Const AreaLoadGuid As String = "0b6a54a1-0000-4000-8000-000000000008"
    ''' <summary>kip and kip-ft to Revit's internal force units, as AdjustLoadsBeforeCreationInRevit scales.</summary>
    Private Const KipToInternal As Double = 3.28084 * 4.44822162 * 1000

    Private ReadOnly m_folder As String = Path.Combine(Path.GetTempPath(), "ImportNewTests-" & Guid.NewGuid().ToString("N"))

    <Fact>
    Public Sub ImportsTheModelOfAnExrFileIntoTheProject()
        Dim doc As Document = NewProject(True)
        Dim model As S_AutoDeskModel = SmallBuilding()
        Import(model, 4, doc)

        Dim levels = Elements(Of Level)(doc).OrderBy(Function(l) l.Elevation).ToList()
        Assert.Equal({"Base", "Story1"}, levels.Select(Function(l) l.Name))
        Assert.Equal({0.0, 12.0}, levels.Select(Function(l) l.Elevation))

        Dim grids = Elements(Of Grid)(doc).OrderBy(Function(g) g.Name).ToList()
        Assert.Equal({"1", "A"}, grids.Select(Function(g) g.Name))
        AssertLine(New XYZ(0, -5, 0), New XYZ(0, 25, 0), grids(1).Curve)

        Dim frames = Elements(Of FamilyInstance)(doc).ToList()
        Dim column = frames.Single(Function(f) f.StructuralType = StructuralType.Column)
        Assert.Equal("18x24", column.Symbol.Name)
        Assert.True(New XYZ(0, 0, 0).IsAlmostEqualTo(DirectCast(column.Location, LocationPoint).Point))
        Assert.Equal(levels(0).Id, column.Parameter(BuiltInParameter.FAMILY_BASE_LEVEL_PARAM).AsElementId())
        Assert.Equal(levels(1).Id, column.Parameter(BuiltInParameter.FAMILY_TOP_LEVEL_PARAM).AsElementId())
        Assert.Equal(ColumnGuid, column.LookupParameter("ETABS GUID").AsString())
        Dim columnGuids = column.GetEntity(RevitDBUtils.GetZenleLixXRevit2013GuidSchema(False))
        Assert.Equal({ColumnGuid}, columnGuids.Get(Of IList(Of String))(columnGuids.Schema.GetField("ETABSGuids")))

        Dim beam = frames.Single(Function(f) f.StructuralType = StructuralType.Beam)
        Assert.Equal("W12X26", beam.Symbol.Name)
        AssertLine(New XYZ(0, 0, 12), New XYZ(20, 0, 12), DirectCast(beam.Location, LocationCurve).Curve)
        Assert.Equal(BeamGuid, beam.LookupParameter("ETABS GUID").AsString())
        Assert.Equal(Elements(Of Material)(doc).Single(Function(m) m.Name = "C4000").Id,
                     beam.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM).AsElementId())

        Dim brace = frames.Single(Function(f) f.StructuralType = StructuralType.Brace)
        Assert.Equal("W10X12", brace.Symbol.Name)
        AssertLine(New XYZ(20, 0, 0), New XYZ(0, 0, 12), DirectCast(brace.Location, LocationCurve).Curve)
        Assert.Equal(BraceGuid, brace.LookupParameter("ETABS GUID").AsString())

        ' The floor gets a type of its section's name with the section's thickness.
        Dim floor = Elements(Of Floor)(doc).Single()
        Assert.Equal("Slab8", floor.FloorType.Name)
        Assert.Equal(0.75, floor.FloorType.GetCompoundStructure().GetLayers().Max(Function(l) l.Width), 6)
        Assert.Equal(FloorGuid, floor.LookupParameter("ETABS GUID").AsString())
        Dim outline = floor.GetAnalyticalModel().GetCurves(AnalyticalCurveType.ActiveCurves)
        Assert.Equal(4, outline.Count)
        Assert.All(outline, Sub(c) Assert.Equal(12.0, c.GetEndPoint(0).Z, 6))

        Dim wall = Elements(Of Wall)(doc).Single()
        Assert.Equal("Wall10", wall.WallType.Name)
        AssertLine(New XYZ(0, 20, 0), New XYZ(20, 20, 0), DirectCast(wall.Location, LocationCurve).Curve)
        Assert.Equal(levels(0).Id, wall.Parameter(BuiltInParameter.WALL_BASE_CONSTRAINT).AsElementId())
        Assert.Equal(levels(1).Id, wall.Parameter(BuiltInParameter.WALL_HEIGHT_TYPE).AsElementId())
        Assert.Equal(WallGuid, wall.LookupParameter("ETABS GUID").AsString())

        ' The wall opening (2 to 8 ft up the wall) comes before the floor opening (at 12 ft).
        Dim openings = Elements(Of Opening)(doc).OrderBy(Function(o) o.BoundaryRect(0).Z).ToList()
        Assert.Equal(2, openings.Count)
        Dim guidSchema = RevitDBUtils.GetZenleLixXRevit2013GuidSchema(False)
        AssertLine(New XYZ(5, 20, 2), New XYZ(10, 20, 8), Line.CreateBound(openings(0).BoundaryRect(0), openings(0).BoundaryRect(1)))
        Assert.Equal(WallOpeningGuid, openings(0).GetEntity(guidSchema).Get(Of String)(guidSchema.GetField("ETABSGuid")))
        AssertLine(New XYZ(5, 5, 12), New XYZ(10, 10, 12), Line.CreateBound(openings(1).BoundaryRect(0), openings(1).BoundaryRect(1)))
        Assert.Equal(FloorOpeningGuid, openings(1).GetEntity(guidSchema).Get(Of String)(guidSchema.GetField("ETABSGuid")))

        Dim cases = Elements(Of LoadCase)(doc).ToDictionary(Function(c) c.Name)
        Assert.Equal({"DEAD", "LIVE"}, cases.Keys.OrderBy(Function(n) n))
        Assert.Equal("Dead Loads", doc.GetElement(cases("DEAD").NatureId).Name)
        Dim combo = Elements(Of LoadCombination)(doc).Single()
        Assert.Equal("1.2D+1.6L", combo.Name)
        Assert.Equal({cases("DEAD").Id, cases("LIVE").Id}, combo.GetComponents().Select(Function(c) c.LoadCaseOrCombinationId))
        Assert.Equal({1.2, 1.6}, combo.GetComponents().Select(Function(c) c.Factor))

        Dim pointLoad = Elements(Of PointLoad)(doc).Single()
        Assert.Equal(cases("DEAD").Id, pointLoad.LoadCaseId)
        Assert.True(New XYZ(20, 0, 12).IsAlmostEqualTo(pointLoad.Point))
        Assert.Equal(-10 * KipToInternal, pointLoad.ForceVector.Z, 6)
        Dim lineLoad = Elements(Of LineLoad)(doc).Single()
        Assert.Equal(cases("LIVE").Id, lineLoad.LoadCaseId)
        AssertLine(New XYZ(0, 0, 12), New XYZ(20, 0, 12), Line.CreateBound(lineLoad.StartPoint, lineLoad.EndPoint))
        Assert.Equal(-KipToInternal, lineLoad.ForceVector1.Z, 6)
        Dim areaLoad = Elements(Of AreaLoad)(doc).Single()
        Assert.Equal(cases("LIVE").Id, areaLoad.LoadCaseId)
        Assert.Equal(-0.05 * KipToInternal, areaLoad.ForceVector1.Z, 6)
        Assert.Equal(4, areaLoad.GetLoops().Single().Count())
        Assert.Equal(AreaLoadGuid, areaLoad.Parameter(BuiltInParameter.ALL_MODEL_COMMENTS).AsString())
    End Sub

    <Fact>
    Public Sub RefusesAFileOfAnUnsupportedVersion()
        ' Versions 1, 2 and above 5 are refused with a message box; a negative one without.
        Dim model As S_AutoDeskModel = SmallBuilding()
        model.VersionNo = -1
        Dim read As New S_AutoDeskModel
        Assert.False(OpenAutoDeskModelFile(read, WriteExr(model, 4)))
        Assert.Equal(0, read.NumberRevitLevels)
    End Sub

    <Fact>
    Public Sub ImportsAFileWithNoFramesIntoAProjectWithNoFrameTypes()
        ' With no frames the import needs no column or framing type. The default types an import
        ' into another project left behind are not this project's, so they are dropped, and the
        ' frame section step runs with none.
        Dim other As Document = NewProject(True)
        modImportNew.defaultColumnType = Elements(Of FamilySymbol)(other).First()
        modImportNew.defaultFramingType = Elements(Of FamilySymbol)(other).Last()
        Dim doc As Document = NewProject(False)
        Dim model As S_AutoDeskModel = SmallBuilding()
        model.NumberRevitLines = 0
        Import(model, 4, doc)
        Assert.Null(modImportNew.defaultColumnType)
        Assert.Null(modImportNew.defaultFramingType)
        Assert.Empty(Elements(Of FamilyInstance)(doc))
        Assert.Equal("Slab8", Elements(Of Floor)(doc).Single().FloorType.Name)
    End Sub

    <Fact>
    Public Sub Version5File_SlantedColumnAndLoadOnAWall_FollowTheirPoints()
        ' Only version 5 files keep the line type of a column whose ends differ in plan, and the
        ' arcs of area loads. Arcs are followed on horizontal loads only, so a load on the wall
        ' below keeps its vertical outline although its top edge is an arc.
        Dim doc As Document = NewProject(True)
        Dim model As S_AutoDeskModel = SmallBuilding()
        model.NumberRevitLines = 1
        model.RevitLines(1) = FrameLine("C2", ColumnGuid, New XYZ(0, 0, 0), New XYZ(5, 0, 12), "18x24")
        model.RevitLines(1).IR(0) = 1
        model.NumberRevitArcs = 1
        ReDim model.RevitArcs(1)
        With model.RevitArcs(1)
            .radius = 10 : .centerX = 10 : .centerZ = 12 : .startPtX = 20 : .startPtZ = 12 : .endPtZ = 12 : .normalY = -1
        End With
        model.NumberRevitAreaLoads = 2
        ReDim Preserve model.RevitAreaLoads(2)
        With model.RevitAreaLoads(2)
            .LoadCaseName = "LIVE" : .LoadY = -0.02
            .NumberRefPoints = 1 : .RefPointX = {0.0, 0.0} : .RefPointY = {0.0, 1.0} : .RefPointZ = {0.0, 0.0}
            .NumberCurvePoints = 4
            .CurvePointX = {0.0, 0, 20, 20, 0} : .CurvePointY = {0.0, 0, 0, 0, 0} : .CurvePointz = {0.0, 0, 0, 12, 12}
            .ForceX = {0.0, 0, 0, 1, 0} : .ForceY = New Double(4) {} : .ForceZ = New Double(4) {}
        End With
        Import(model, 5, doc)
        Dim column = Elements(Of FamilyInstance)(doc).Single()
        Assert.Equal(StructuralType.Column, column.StructuralType)
        AssertLine(New XYZ(0, 0, 0), New XYZ(5, 0, 12), DirectCast(column.Location, LocationCurve).Curve)
        Dim wallLoad = Elements(Of AreaLoad)(doc).Single(Function(l) l.ForceVector1.Y < 0)
        Dim corners = wallLoad.GetLoops().Single().Select(Function(c) c.GetEndPoint(0)).ToList()
        Assert.Equal({0.0, 0.0, 12.0, 12.0}, corners.Select(Function(p) Math.Round(p.Z, 6)).OrderBy(Function(z) z))
        Assert.All(corners, Sub(p) Assert.Equal(0.0, p.Y, 6))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(m_folder, True)
        Catch ex As IOException
        End Try
    End Sub

#Region "The steps of Execute after the licence check"

    ''' <summary>
    ''' Writes the model as a file of the given version and imports it into doc as Execute does once
    ''' the licence has been checked. The import must log no warning: closing a log with warnings
    ''' shows a message box, so the run stops short of that and the test fails with the warnings.
    ''' </summary>
    Private Sub Import(model As S_AutoDeskModel, version As Integer, doc As Document)
        Dim exr As String = WriteExr(model, version)
        Dim commandData As New ExternalCommandData(New UIApplication(New Autodesk.Revit.ApplicationServices.Application(), New UIDocument(doc)))

        RevitDBUtils.SharedFileDefined = False
        FormCancelled = False
        StatusForm = Nothing
        SetRevitApplication(commandData.Application)
        Assert.True(RevitDBUtils.CheckMatchingRevitVersion(commandData))
        Assert.True(RevitDBUtils.InitializeInternationalToEnglishFamilyAndParameterDictionary())

        Dim s_Model As New S_AutoDeskModel
        s_Model.Initialize()
        Assert.True(OpenAutoDeskModelFile(s_Model, exr))
        LogFileName = Path.Combine(m_folder, "project.EXRlog")
        OpenLogFile(s_Model, exr, "imported to create new Revit Structure project")
        OpenXMLFile()
        RevitDBUtils.SharedParametersFileName = Path.Combine(m_folder, "shared parameters.txt")
        Assert.True(RevitDBUtils.CreateSharedparameterFile())
        Assert.True(ImportInitialize(s_Model))
        StatusForm = New ETABsExportNewModelForm
        StatusForm.Show()
        Assert.True(ImportAddZENLELIXMaterial(s_Model, True))

        Dim columnSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)
        Dim beamSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)
        Dim braceSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)
        Dim precastSlabBeamSections As New SortedDictionary(Of String, rvtSection)(StringComparer.OrdinalIgnoreCase)
        ImportGetZENLELIXSections(s_Model, columnSections, beamSections, braceSections, precastSlabBeamSections)
        ' frmFrameMapping's OK keeps the Selected*Types chosen just above.
        ImportAddZENLELIXSections(columnSections, beamSections, braceSections, precastSlabBeamSections)
        ImportAddCSILevel(s_Model.NumberRevitLevels, s_Model.RevitLevels)
        ImportAddCSIGrid(s_Model.NumberRevitGrids, s_Model.RevitGrids)
        AdjustNewBraceReleases(s_Model, ImportAddCSILines(s_Model))

        ImportGetCSIFloorCompositeDecks(s_Model)
        ImportGetCSIFloorSections(s_Model, False)
        ' frmFloorMapping's OK, like frmWallMapping's below, keeps the cross-reference as filled.
        Dim floorIds = ImportAddZENLELIXFloor(s_Model, s_Model.NumberRevitFloors, s_Model.RevitFloors, s_Model.RevitArcs)
        ImportAddZENLELIXFloorOpenings(s_Model.NumberRevitFloors, s_Model.RevitFloors, floorIds)
        ImportGetCSIWallSections(s_Model, False)
        Dim wallIds = ImportAddCSIWall(s_Model, s_Model.NumberRevitWalls, s_Model.RevitWalls, s_Model.RevitArcs)
        ImportAddCSIWallOpenings(s_Model.NumberRevitWalls, s_Model.RevitWalls, wallIds)

        ImportAddCSILoadCase(s_Model.NumberRevitLoadCases, s_Model.RevitLoadCases)
        ImportAddCSILoadCombo(s_Model.NumberRevitLoadCombos, s_Model.RevitLoadCombos)
        AdjustLoadsBeforeCreationInRevit(s_Model.NumberRevitPointLoads, s_Model.RevitPointLoads, s_Model.NumberRevitLineLoads, s_Model.RevitLineLoads, s_Model.NumberRevitAreaLoads, s_Model.RevitAreaLoads)
        ImportAddCSIPointLoads(s_Model.NumberRevitPointLoads, s_Model.RevitPointLoads)
        ImportAddCSILineLoads(s_Model.NumberRevitLineLoads, s_Model.RevitLineLoads)
        ImportAddCSIAreaLoads(s_Model.NumberRevitAreaLoads, s_Model.RevitAreaLoads, s_Model.RevitArcs)

        Dim warnings = XMLMainElements.SelectMany(Function(e) e.ChildNodes).Select(Function(w) w.nature & ": " & w.msg).ToList()
        If warnings.Count > 0 Then
            StatusForm.Close()
            Assert.Fail(String.Join(Environment.NewLine, warnings))
        End If
        WrapUpEXRImport()
    End Sub

    ''' <summary>
    ''' SaveAutoDeskModel writes the records of versions 3 to 5. A version 5 file also carries a
    ''' trailer, added here empty in the layout OpenAutoDeskModel reads: two empty strings, a
    ''' Boolean, 46 empty GUID maps and sets, one splice record per level and per line, two Integers.
    ''' </summary>
    Private Function WriteExr(model As S_AutoDeskModel, version As Integer) As String
        Directory.CreateDirectory(m_folder)
        Dim exr As String = Path.Combine(m_folder, "model.exr")
        If model.VersionNo = 0 Then model.VersionNo = version
        SaveAutoDeskModelFile(model, exr)
        If version = 5 Then
            Using w As New BinaryWriter(File.Open(exr, FileMode.Append))
                w.Write(0) : w.Write(0) : w.Write(0S)
                For i As Integer = 1 To 46
                    w.Write(0)
                Next
                For i As Integer = 1 To model.NumberRevitLevels + model.NumberRevitLines
                    w.Write(0) : w.Write(0.0)
                Next
                w.Write(0) : w.Write(0)
            End Using
        End If
        Return exr
    End Function

#End Region

#Region "The project and the model"

    ''' <summary>
    ''' A new stand-in project (wall and floor types, concrete and steel) with a concrete strength
    ''' set, so that its floor type counts as a concrete slab, one level, another wall and floor
    ''' type, and, when asked, column and framing families with a few types each.
    ''' </summary>
    Private Shared Function NewProject(withFrameTypes As Boolean) As Document
        Dim doc As New Document(Path.Combine(Path.GetTempPath(), "project.rvt"))
        For Each m In Elements(Of Material)(doc)
            Dim asset = DirectCast(doc.GetElement(m.StructuralAssetId), PropertySetElement).GetStructuralAsset()
            If asset.StructuralAssetClass = StructuralAssetClass.Concrete Then asset.ConcreteCompression = 2.0E+7
        Next
        Level.Create(doc, 0.0)
        Elements(Of WallType)(doc).First().Duplicate("Generic 12in")
        Elements(Of FloorType)(doc).First().Duplicate("Generic 10in")
        If withFrameTypes Then
            Dim options As New modImport.continueloadingfamilyclass()
            Dim symbol As FamilySymbol = Nothing
            For Each symbolName In {"12x18", "18x24"}
                doc.LoadFamilySymbol("/lib/Structural Columns/Concrete-Rectangular-Column.rfa", symbolName, options, symbol)
            Next
            For Each symbolName In {"W10X12", "W12X26", "W14X30"}
                doc.LoadFamilySymbol("/lib/Structural Framing/W-Wide Flange.rfa", symbolName, options, symbol)
            Next
        End If
        Return doc
    End Function

    ''' <summary>
    ''' Two storeys (0 and 12 ft) on grids A and 1: a column, a beam and a brace of one concrete
    ''' material, a floor with an opening, a wall with an opening, two load cases, a combination and
    ''' a point, a line and an area load, each with an ETABS GUID. Units are kip and ft.
    ''' </summary>
    Private Shared Function SmallBuilding() As S_AutoDeskModel
        Dim m As New S_AutoDeskModel
        m.Initialize()
        m.Version = "test"

        m.NumberRevitMaterials = 1
        m.RevitMaterials(1).Initialize()
        With m.RevitMaterials(1)
            .MaterialName = "C4000" : .MaterialType = 1 : .UnitWeight = 0.15 : .ConcreteCompression = 576
            For i As Integer = 1 To 3
                .YoungsModulus(i) = 519000 : .PoissonModulus(i) = 0.2 : .ShearModulus(i) = 216000 : .ThermalExpCoeff(i) = 0.0000055
            Next
        End With

        m.NumberRevitLevels = 2
        ReDim m.RevitLevels(2) : ReDim m.StoryObjectNo(2)
        m.RevitLevels(1).ID = 1 : m.RevitLevels(1).Name = "Base" : m.RevitLevels(1).Elevation = 0
        m.RevitLevels(2).ID = 2 : m.RevitLevels(2).Name = "Story1" : m.RevitLevels(2).Elevation = 12

        m.NumberRevitGrids = 2
        ReDim m.RevitGrids(2)
        m.RevitGrids(1).Name = "A" : m.RevitGrids(1).StartPointY = -5 : m.RevitGrids(1).EndPointY = 25
        m.RevitGrids(2).Name = "1" : m.RevitGrids(2).StartPointX = -5 : m.RevitGrids(2).EndPointX = 25

        m.NumberRevitLines = 3
        ReDim m.RevitLines(3)
        m.RevitLines(1) = FrameLine("C1", ColumnGuid, New XYZ(0, 0, 0), New XYZ(0, 0, 12), "18x24")
        m.RevitLines(2) = FrameLine("B1", BeamGuid, New XYZ(0, 0, 12), New XYZ(20, 0, 12), "W12X26")
        m.RevitLines(3) = FrameLine("D1", BraceGuid, New XYZ(20, 0, 0), New XYZ(0, 0, 12), "W10X12")

        m.NumberRevitFloors = 2
        ReDim m.RevitFloors(2)
        m.RevitFloors(1) = Area(Of rvtFloors)(1, "F1", FloorGuid, "Slab8", 0.75, {New XYZ(0, 0, 12), New XYZ(20, 0, 12), New XYZ(20, 20, 12), New XYZ(0, 20, 12)})
        m.RevitFloors(2) = Area(Of rvtFloors)(9998, "F1 opening", FloorOpeningGuid, "Slab8", 0, {New XYZ(5, 5, 12), New XYZ(10, 5, 12), New XYZ(10, 10, 12), New XYZ(5, 10, 12)})

        m.NumberRevitWalls = 2
        ReDim m.RevitWalls(2)
        m.RevitWalls(1) = Area(Of rvtWalls)(1, "W1", WallGuid, "Wall10", 0.8333, {New XYZ(0, 20, 0), New XYZ(20, 20, 0), New XYZ(20, 20, 12), New XYZ(0, 20, 12)})
        m.RevitWalls(2) = Area(Of rvtWalls)(9999, "W1 opening", WallOpeningGuid, "Wall10", 0, {New XYZ(5, 20, 2), New XYZ(10, 20, 2), New XYZ(10, 20, 8), New XYZ(5, 20, 8)})
        m.RevitWalls(2).IsOpening = 1

        m.NumberRevitLoadCases = 2
        ReDim m.RevitLoadCases(2)
        m.RevitLoadCases(1).Name = "DEAD" : m.RevitLoadCases(1).Category = BuiltInCategory.OST_LoadCasesDead
        m.RevitLoadCases(2).Name = "LIVE" : m.RevitLoadCases(2).Category = BuiltInCategory.OST_LoadCasesLive

        m.NumberRevitLoadCombos = 1
        ReDim m.RevitLoadCombos(1)
        With m.RevitLoadCombos(1)
            .Name = "1.2D+1.6L" : .NumberLoadCases = 2
            .LoadCases = {"", "DEAD", "LIVE"} : .LoadCaseNos = {"", "1", "2"} : .Factors = {0.0, 1.2, 1.6}
        End With

        m.NumberRevitPointLoads = 1
        ReDim m.RevitPointLoads(1)
        With m.RevitPointLoads(1)
            .LoadCaseName = "DEAD" : .X = 20 : .PointY = 0 : .PointZ = 12 : .Fz = -10
        End With

        m.NumberRevitLineLoads = 1
        ReDim m.RevitLineLoads(1)
        With m.RevitLineLoads(1)
            .LoadCaseName = "LIVE" : .xi = 0 : .zi = 12 : .xj = 20 : .zj = 12 : .Fzi = -1 : .Fzj = -1
        End With

        m.NumberRevitAreaLoads = 1
        ReDim m.RevitAreaLoads(1)
        With m.RevitAreaLoads(1)
            .GUIDS.ETABSGUID = AreaLoadGuid : .LoadCaseName = "LIVE" : .LoadZ = -0.05
            .NumberRefPoints = 1 : .RefPointX = {0.0, 0.0} : .RefPointY = {0.0, 0.0} : .RefPointZ = {0.0, 1.0}
            .NumberCurvePoints = 4
            .CurvePointX = {0.0, 0, 20, 20, 0} : .CurvePointY = {0.0, 0, 0, 20, 20} : .CurvePointz = {0.0, 12, 12, 12, 12}
            .ForceX = New Double(4) {} : .ForceY = New Double(4) {} : .ForceZ = New Double(4) {}
        End With
        Return m
    End Function

    Private Shared Function FrameLine(name As String, etabsGuid As String, p1 As XYZ, p2 As XYZ, section As String) As rvtLines
        Dim l As New rvtLines
        l.GUIDS.ETABSGUID = etabsGuid : l.Name = name : l.MatNo = 1
        l.x1 = p1.X : l.y1 = p1.Y : l.z1 = p1.Z : l.x2 = p2.X : l.Y2 = p2.Y : l.z2 = p2.Z
        ReDim l.IR(6) : ReDim l.AutoSectionNames(0) : ReDim l.AutoSections(0)
        l.Section.Name = section : ReDim l.Section.Parameters(0)
        Return l
    End Function

    ''' <summary>A floor or wall record (1-based points); ID 9998 marks a floor opening, 9999 a wall opening.</summary>
    Private Shared Function Area(Of T)(id As Integer, name As String, etabsGuid As String, section As String, thickness As Double, points As XYZ()) As T
        Dim a As Object = Activator.CreateInstance(GetType(T))
        a.ID = id : a.Name = name : a.GUIDS = New StrGUIDS With {.ETABSGUID = etabsGuid} : a.MatNo = 1 : a.Thickness = thickness
        a.NumberPoints = points.Length
        a.X = {0.0}.Concat(points.Select(Function(p) p.X)).ToArray()
        a.PointY = {0.0}.Concat(points.Select(Function(p) p.Y)).ToArray()
        a.PointZ = {0.0}.Concat(points.Select(Function(p) p.Z)).ToArray()
        Dim s As New rvtSection With {.Name = section}
        ReDim s.Parameters(0)
        a.Section = s
        Return DirectCast(a, T)
    End Function

#End Region

    Private Shared Function Elements(Of T As Element)(doc As Document) As IEnumerable(Of T)
        Return New FilteredElementCollector(doc).OfClass(GetType(T)).Cast(Of T)()
    End Function

    Private Shared Sub AssertLine(a As XYZ, b As XYZ, c As Curve)
        Assert.True(a.IsAlmostEqualTo(c.GetEndPoint(0)) AndAlso b.IsAlmostEqualTo(c.GetEndPoint(1)),
                    String.Format("expected {0} to {1}, got {2} to {3}", a, b, c.GetEndPoint(0), c.GetEndPoint(1)))
    End Sub

End Class
