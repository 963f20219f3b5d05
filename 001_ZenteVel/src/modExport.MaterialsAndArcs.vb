' Turns Revit materials and arcs into entries of the growable, 1-based tables
' RevitProjectMaterials and RevitProjectArcs, and returns each entry's index so callers can refer
' to it by number. Each material exporter looks up the Revit element ID with GetMaterialNumber and
' appends a new entry only when it is missing. It calls MemoryPreserveMaterial before raising
' NumberRevitProjectMaterials, so the new slot already exists. Arcs go through AddOneRevitArc,
' which grows its own table; ExportOneArc first scans for a matching arc, while ExportOneCircle
' always appends. The exporters return 0 when there is nothing to export, and
' IndexOfLargestAreaLoadLoop picks an area load's outer loop by comparing polygon areas.
Option Explicit On
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure

Partial Module modExport
    ''' <summary>
    ''' Returns the table index of the first Material found among the symbol's material IDs, adding
    ''' it to the table if needed; any later materials are ignored. It returns 0 when the ID list is
    ''' Nothing or holds no Material element. The ByRef materialType is passed on to
    ''' ExportOneMaterialFromRevitMaterial only when a new entry is made.
    ''' </summary>
    Private Function ExportOneMaterialFromFamilySym(ByVal famSym As FamilySymbol, ByRef materialType As StructuralAssetClass) As Integer
        ExportOneMaterialFromFamilySym = 0
        '
        Dim matIDs As ICollection(Of ElementId) = famSym.GetMaterialIds(False)
        If matIDs Is Nothing Then Exit Function
        '
        Dim mat As Material
        Dim matID As ElementId
        Dim matNumber As Integer
        For Each matID In matIDs
            Dim matElement As Element
            ' Elements are resolved in the active document of pApplication, so SetRevitApplication
            ' must have run first.
            matElement = pApplication.ActiveUIDocument.Document.GetElement(matID)
            mat = TryCast(matElement, Material)
            If Not mat Is Nothing Then
                matNumber = GetMaterialNumber(mat.Id.IntegerValue)
                If matNumber = -1 Then
                    'Add One Material
                    MemoryPreserveMaterial(1)
                    NumberRevitProjectMaterials = NumberRevitProjectMaterials + 1
                    matNumber = NumberRevitProjectMaterials
                    ExportOneMaterialFromRevitMaterial(mat, RevitProjectMaterials(NumberRevitProjectMaterials), materialType)
                End If
                ExportOneMaterialFromFamilySym = matNumber
                Exit Function
            End If
        Next matID

    End Function
    ''' <summary>
    ''' Finds the instance's material in this order: the STANDARD_MATERIAL parameter, a scan of all
    ''' parameters, the category material, and finally the family symbol. It returns the table index
    ''' and may update materialType for materials already in the table.
    ''' </summary>
    Private Function ExportOneMaterialFromFamilyInstance(ByVal famInstance As FamilyInstance, ByRef materialType As StructuralAssetClass) As Integer
        ExportOneMaterialFromFamilyInstance = 0
        Dim materialNumber As Integer
        Try
            Dim revMat As Material
            Dim matDesign As rvtMaterials
            matDesign = Nothing
            revMat = Nothing
            Dim materialID As ElementId
            materialID = ElementId.InvalidElementId
            Dim pa As Parameter
            pa = famInstance.Parameter(BuiltInParameter.STANDARD_MATERIAL)
            If Not pa Is Nothing Then
                materialID = pa.AsElementId
            Else
                ' This scan runs only when the instance has no STANDARD_MATERIAL parameter. Every
                ' matching parameter overwrites materialID, so the last match in the collection
                ' wins.
                For Each pa In famInstance.Parameters
                    If pa Is Nothing Then Continue For
                    Dim matName As String
                    matName = pa.Definition.Name
                    Dim def As Definition
                    def = pa.Definition
                    Dim DefGroup As BuiltInParameterGroup = def.ParameterGroup
                    ' Select Case True runs the first case whose condition is True, so a parameter
                    ' meeting both tests is handled once.
                    Select Case True
                        Case StorageType.ElementId = pa.StorageType AndAlso DefGroup = BuiltInParameterGroup.PG_MATERIALS AndAlso def.ParameterType = ParameterType.Material
                            materialID = pa.AsElementId
                        Case matName = "Column Material" Or matName = "Beam Material"
                            materialID = pa.AsElementId

                    End Select
                Next pa
            End If
            ' With no material parameter, the category material is used.
            If materialID = ElementId.InvalidElementId Then
                revMat = famInstance.Category.Material
            Else
                Dim elem As Element
                elem = pApplication.ActiveUIDocument.Document.GetElement(materialID)
                revMat = TryCast(elem, Material)
            End If
            ' A missing material or one named "Default" (in any letter case) falls back to the
            ' symbol's materials.
            If revMat Is Nothing OrElse String.Compare(revMat.Name, "Default", True) = 0 Then
                'No Material Found!!
                materialNumber = ExportOneMaterialFromFamilySym(famInstance.Symbol, materialType)
                ExportOneMaterialFromFamilyInstance = materialNumber
                Exit Function
            End If
            materialNumber = GetMaterialNumber(revMat.Id.IntegerValue)
            If materialNumber = -1 Then
                'Add One Material
                MemoryPreserveMaterial(1)
                NumberRevitProjectMaterials = NumberRevitProjectMaterials + 1
                materialNumber = NumberRevitProjectMaterials
                ExportOneMaterialFromRevitMaterial(revMat, RevitProjectMaterials(NumberRevitProjectMaterials), materialType)
            Else
                ' For an existing entry, the stored MaterialType is mapped back to the ByRef
                ' argument: 1 gives Concrete and 2 gives Metal. Any other value leaves
                ' materialType unchanged.
                Select Case RevitProjectMaterials(materialNumber).MaterialType
                    Case 1
                        materialType = StructuralAssetClass.Concrete
                    Case 2
                        materialType = StructuralAssetClass.Metal
                End Select
            End If
        Catch e As Exception
            AddWarning(e.Message, famInstance.Id.IntegerValue, " retrieve material properties")
        End Try
        ExportOneMaterialFromFamilyInstance = materialNumber
    End Function
    ''' <summary>
    ''' Returns the table index for a floor's material, or 0 when the material is Nothing or its
    ''' export throws. New entries are always exported as Generic.
    ''' </summary>
    Private Function ExportOneMaterialFromFloor(ByVal amaterial As Material) As Integer
        Dim MaterialNumberint As Integer
        If amaterial Is Nothing Then Return 0

        MaterialNumberint = GetMaterialNumber(amaterial.Id.IntegerValue)
        If MaterialNumberint <> -1 Then Return MaterialNumberint
        Try
            'Add One Material
            MemoryPreserveMaterial(1)
            NumberRevitProjectMaterials += 1
            MaterialNumberint = NumberRevitProjectMaterials
            ExportOneMaterialFromRevitMaterial(amaterial, RevitProjectMaterials(NumberRevitProjectMaterials), StructuralAssetClass.Generic)

            ExportOneMaterialFromFloor = NumberRevitProjectMaterials
        Catch e As Exception
            AddWarning(e.Message, amaterial.Id.IntegerValue, " retrieve material properties")
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Linear search that uses the function name as the loop variable, so Exit Function returns the
    ''' current 1-based index. For example, if the entry at index 3 has the ID, 3 is returned. An
    ''' empty table skips the loop and returns -1.
    ''' </summary>
    Private Function GetMaterialNumber(ByVal id As Integer) As Integer
        For GetMaterialNumber = 1 To NumberRevitProjectMaterials
            If RevitProjectMaterials(GetMaterialNumber).ID = id Then Exit Function
        Next GetMaterialNumber
        Return -1
    End Function
    ''' <summary>
    ''' Grows the array only when the count plus Increment exceeds capacity, and adds 100 slack
    ''' slots. For example, count 50, capacity 50 and Increment 1 give 51 &gt; 50, so the new
    ''' capacity is 151. ReDim Preserve keeps the existing entries.
    ''' </summary>
    Private Sub MemoryPreserveMaterial(ByVal Increment As Integer)

        If (NumberRevitProjectMaterials + Increment) > MaxRevitMaterials Then
            MaxRevitMaterials = NumberRevitProjectMaterials + Increment + 100
            ReDim Preserve RevitProjectMaterials(MaxRevitMaterials)
        End If
    End Sub
    ''' <summary>
    ''' Exports only unbound arcs, that is full circles; a bound arc or Nothing returns 0. Start and
    ''' end are the same point, Center + Radius*XDirection. For example, centre (0,0,0), radius 2
    ''' and XDirection (1,0,0) give (2,0,0) for both. No duplicate scan is made, so every call
    ''' appends a new entry.
    ''' </summary>
    Private Function ExportOneCircle(ByVal revitArc As Arc) As Integer
        ExportOneCircle = 0
        If revitArc Is Nothing Then Exit Function
        If revitArc.IsBound Then Exit Function
        Dim centerx As Double
        Dim centery As Double
        Dim centerz As Double
        Dim startPtx As Double
        Dim startPty As Double
        Dim startPtz As Double
        Dim endPtx As Double
        Dim endPty As Double
        Dim endPtz As Double
        Dim radius As Double
        Dim normalx As Double
        Dim normY As Double
        Dim normZ As Double
        With revitArc
            centerx = .Center.X
            centery = .Center.Y
            centerz = .Center.Z
            startPtx = .Center.X + .Radius * .XDirection.X
            startPty = .Center.Y + .Radius * .XDirection.Y
            startPtz = .Center.Z + .Radius * .XDirection.Z
            endPtx = startPtx
            endPty = startPty
            endPtz = startPtz
            radius = .Radius
            normalx = .Normal.X
            normY = .Normal.Y
            normZ = .Normal.Z
        End With
        Call AddOneRevitArc(radius, centerx, centery, centerz, startPtx, startPty, startPtz, endPtx, endPty, endPtz, 0, normalx, normY, normZ)
        ExportOneCircle = NumberRevitProjectArcs
    End Function
    ''' <summary>
    ''' Returns the index of an existing entry that matches this arc, or appends one and returns its
    ''' index. Matching needs exact radius equality, SamePoints on centre, start and end, and each
    ''' normal component within 0.00001. An arc with start and end swapped does not match, because
    ''' start is compared only with start.
    ''' </summary>
    Private Function ExportOneArc(ByVal revitArc As Arc) As Integer
        ExportOneArc = 0
        If revitArc Is Nothing Then Exit Function
        Dim centerx As Double
        Dim centery As Double
        Dim centerz As Double

        Dim startPtx As Double
        Dim startPty As Double
        Dim startPtz As Double
        Dim endPtx As Double
        Dim endPty As Double
        Dim endPtz As Double

        Dim radius As Double
        Dim normalx As Double
        Dim normY As Double
        Dim normZ As Double
        Dim i As Integer

        With revitArc
            centerx = .Center.X
            centery = .Center.Y
            centerz = .Center.Z
            ' GetEndPoint(0) and GetEndPoint(1) keep the arc's own direction. The direction
            ' matters because the duplicate test compares start with start and end with end.
            startPtx = .GetEndPoint(0).X
            startPty = .GetEndPoint(0).Y
            startPtz = .GetEndPoint(0).Z
            endPtx = .GetEndPoint(1).X
            endPty = .GetEndPoint(1).Y
            endPtz = .GetEndPoint(1).Z
            radius = .Radius
            normalx = .Normal.X
            normY = .Normal.Y
            normZ = .Normal.Z
        End With

        'Check if this is a duplicate
        Dim priorRadius As Boolean
        Dim priorCenter As Boolean
        Dim priorStartPoint As Boolean
        Dim priorEndPoint As Boolean
        Dim happens As Boolean
        happens = False
        For i = 1 To NumberRevitProjectArcs
            priorRadius = False
            priorCenter = False
            priorStartPoint = False
            priorEndPoint = False
            If radius = RevitProjectArcs(i).radius Then
                priorRadius = True
                If SamePoints(RevitProjectArcs(i).centerX, RevitProjectArcs(i).centerY, RevitProjectArcs(i).centerZ, centerx, centery, centerz) Then
                    priorCenter = True
                    If SamePoints(RevitProjectArcs(i).startPtX, RevitProjectArcs(i).startPtY, RevitProjectArcs(i).startPtZ, startPtx, startPty, startPtz) Then
                        priorStartPoint = True
                        If SamePoints(RevitProjectArcs(i).endPtX, RevitProjectArcs(i).endPtY, RevitProjectArcs(i).endPtZ, endPtx, endPty, endPtz) Then
                            priorEndPoint = True
                            If Abs(RevitProjectArcs(i).normalX - normalx) < 0.00001 Then
                                If Abs(RevitProjectArcs(i).normalY - normY) < 0.00001 AndAlso Abs(RevitProjectArcs(i).normalZ - normZ) < 0.00001 Then
                                    ExportOneArc = i
                                    Exit Function
                                End If
                            End If
                            ' When radius, centre and endpoints match but the normal differs, the
                            ' scan moves on and later entries are still compared.
                            Continue For
                        End If
                    End If
                End If
            End If
        Next i
        Call AddOneRevitArc(radius, centerx, centery, centerz, startPtx, startPty, startPtz, endPtx, endPty, endPtz, 0, normalx, normY, normZ)
        ExportOneArc = NumberRevitProjectArcs
    End Function
    ''' <summary>
    ''' Appends one arc with ID 0 and an empty Name, and returns nothing. Callers read the new index
    ''' from NumberRevitProjectArcs. The ByRef parameters are only read.
    ''' </summary>
    Private Sub AddOneRevitArc(ByRef radius As Double, ByRef centerX As Double, ByRef centerY As Double, ByRef centerZ As Double, _
                               ByRef startPtX As Double, ByRef startPtY As Double, ByRef startPtZ As Double, _
                               ByRef endPtX As Double, ByRef endPtY As Double, ByRef endPtZ As Double, ByRef WallIDNo As Integer, _
                               ByRef normalX As Double, ByRef normalY As Double, ByRef normalZ As Double)
        NumberRevitProjectArcs = NumberRevitProjectArcs + 1
        ' The count is raised first, so growth triggers when the new index passes capacity. For
        ' example, count 100 with capacity 100 becomes 101 > 100, and the capacity becomes 201.
        If NumberRevitProjectArcs > MaxRevitArcs Then
            MaxRevitArcs = NumberRevitProjectArcs + 100
            ReDim Preserve RevitProjectArcs(MaxRevitArcs)
        End If
        With RevitProjectArcs(NumberRevitProjectArcs)
            .ID = 0
            .Name = ""
            .radius = radius
            .centerX = centerX
            .centerY = centerY
            .centerZ = centerZ
            .startPtX = startPtX
            .startPtY = startPtY
            .startPtZ = startPtZ
            .endPtX = endPtX
            .endPtY = endPtY
            .endPtZ = endPtZ
            .WallIDNo = WallIDNo
            .normalX = normalX
            .normalY = normalY
            .normalZ = normalZ
            ' ClockWise follows only the sign of normalZ. A normal with Z exactly 0, such as
            ' (1,0,0) for an arc in a vertical plane, is stored as ClockWise True.
            If .normalZ > 0 Then
                .ClockWise = False
            Else
                .ClockWise = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' The index of the loop enclosing the largest area, which is the outer boundary of an area
    ''' load; arcs count through their tessellation. Of equal areas the first loop wins.
    ''' </summary>
    Friend Function IndexOfLargestAreaLoadLoop(ByVal loops As IList(Of CurveLoop)) As Integer
        ' largestArea starts at -1, so the first loop is chosen even when its area is 0. An empty
        ' list returns 0.
        Dim largestIndex As Integer = 0
        Dim largestArea As Double = -1.0
        For i As Integer = 0 To loops.Count - 1
            ' A loop's curves run end to start, so each gives its points but the last one.
            Dim pts As New List(Of XYZ)
            For Each aCurve As Curve In loops(i)
                Dim curvePts As IList(Of XYZ) = aCurve.Tessellate()
                ' For example, a square of four lines tessellates into four two-point lists;
                ' keeping the first point of each gives the four corners once.
                For j As Integer = 0 To curvePts.Count - 2
                    pts.Add(curvePts(j))
                Next
            Next
            ' PolygonArea3D reads its arrays 1-based.
            Dim x(pts.Count) As Double, y(pts.Count) As Double, z(pts.Count) As Double
            For j As Integer = 1 To pts.Count
                x(j) = pts(j - 1).X
                y(j) = pts(j - 1).Y
                z(j) = pts(j - 1).Z
            Next
            Dim area As Double = ZenleLixXRevitGeom.PolygonArea3D(pts.Count, x, y, z)
            If area > largestArea Then
                largestArea = area
                largestIndex = i
            End If
        Next
        Return largestIndex
    End Function

End Module
