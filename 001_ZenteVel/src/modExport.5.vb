Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports ZenteVel.modLogFile

Partial Module modExport

    Friend Function GetEndFrameReleaseslist(elem As Element) As List(Of Integer)
        Dim releaseType As Integer
        ' These lists are Static and shared by every call. Callers must treat the returned list as
        ' read-only, because changing it would change the result for every later element with the
        ' same release code.
        Static noRelease As New List(Of Integer) From {0, 0, 0, 0, 0, 0}
        Static fullRelease As New List(Of Integer) From {0, 0, 0, 1, 1, 1}
        Static pinRelease As New List(Of Integer) From {0, 0, 0, 0, 1, 1}

        Try
            releaseType = elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_FORCE_RELEASE_TYPE).AsInteger

            Select Case releaseType
                Case 0 ' no Release
                    Return noRelease
                Case 1 ' full release
                    Return fullRelease
                Case 2 ' pin release
                    Return pinRelease
                Case 3 ' user defined release
                    ' User-defined releases are read in the order FY, FZ, MX, MY, MZ, FX, so FX
                    ' sits at index 5, not index 0. GetEndFrameReleases maps list index i to IR(i
                    ' + 1) in this order.
                    Dim templist As New List(Of Integer)(6)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_FY).AsInteger)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_FZ).AsInteger)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_MX).AsInteger)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_MY).AsInteger)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_MZ).AsInteger)
                    templist.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_RELEASE_FX).AsInteger)
                    Return templist
                Case Else
                    AddWarning("release code out of range", elem.Id.IntegerValue, "retrieve Revit framing member releases")
                    Return Nothing
            End Select

        Catch ex As Exception
            ' Any exception is logged against the element and returned as Nothing. This includes
            ' AsInteger called on a parameter the element does not have.
            AddWarning(ex.Message, elem.Id.IntegerValue, "retrieve Revit framing member releases")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' IR is indexed 1 to 6 and must have room for index 6. Each released component adds 2 to the
    ''' existing entry rather than replacing it, so a pin release adds 2 to IR(5) and IR(6). A
    ''' Nothing list leaves IR untouched.
    ''' </summary>
    Private Sub GetEndFrameReleases(elem As Element, ByRef IR() As Integer)
        Dim frel As List(Of Integer)
        Dim counter As Integer

        frel = GetEndFrameReleaseslist(elem)
        If frel Is Nothing Then Exit Sub

        For counter = 1 To 6
            IR(counter) += (frel(counter - 1) * 2)
        Next counter
        Exit Sub

    End Sub


    Private Function GetFrameCardinalPoint(fam As FamilyInstance, ByRef startGeometryOffsetZ As Double, ByRef startGeometryOffsetY As Double,
                                           ByRef endGeometryOffsetZ As Double, ByRef endGeometryOffsetY As Double) As Integer
        Dim CardinalPointconst As Integer  ' constant for end to match
        Dim CardinalPointvalue As Integer ' value returned from Revit
        Dim referenceLine As Integer
        Dim param As Parameter
        Dim analyticalMemberStartEnd As Boolean = True

        Dim s = fam.StructuralType

        ' When this parameter is 1, every read below switches to the END1 parameters, including
        ' the values returned as start offsets.
        param = fam.Parameter(BuiltInParameter.MODEL_UPGRADE_OVERRIDE)
        If param IsNot Nothing Then
            If param.AsInteger = 1 Then analyticalMemberStartEnd = False
        End If

        ' Columns default to 0 and all other structural types to 1. The reference level parameter
        ' overrides this default when it is present.
        CardinalPointconst = If(fam.StructuralType = StructuralType.Column, 0, 1)
        param = fam.Parameter(If(analyticalMemberStartEnd, BuiltInParameter.STRUCTURAL_SECTION_COMMON_REFERENCE_LEVEL_PARAM, BuiltInParameter.STRUCTURAL_SECTION_COMMON_REFERENCE_LEVEL_PARAM_END))
        If param IsNot Nothing Then
            CardinalPointconst = param.AsInteger   ' (CatFrmTabCardinalPointsConstants)
        End If

        param = fam.Parameter(If(analyticalMemberStartEnd, BuiltInParameter.STRUCTURAL_BEAM_END0_ZJUST, BuiltInParameter.STRUCTURAL_BEAM_END1_ZJUST))
        If param IsNot Nothing Then
            ' Offsets are written only when the parameter exists. Otherwise the caller's values
            ' pass through unchanged.
            startGeometryOffsetZ = param.AsDouble
        End If
        param = fam.Parameter(If(analyticalMemberStartEnd, BuiltInParameter.STRUCTURAL_BEAM_END0_YJUST, BuiltInParameter.STRUCTURAL_BEAM_END1_YJUST))
        If param IsNot Nothing Then
            startGeometryOffsetY = param.AsDouble
        End If

        ' both ends are the same if FRAME_ANALYSIS_POINTS_BY_REFERENCE_LINE = 0 (yes) 
        ' to read end 2, we need to use: FRAME_ANALYSIS_START_POINT_X_OFFSET_PARAM_END and FRAME_ANALYSIS_START_POINT_Y_OFFSET_PARAM_END

        endGeometryOffsetZ = startGeometryOffsetZ
        ' End offsets copy the start offsets unless the override above is set, in which case they
        ' are read again from END1.
        endGeometryOffsetY = startGeometryOffsetY

        If Not analyticalMemberStartEnd Then
            param = fam.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END1_ZJUST)
            If param IsNot Nothing Then
                endGeometryOffsetZ = param.AsDouble
            End If
            param = fam.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END1_YJUST)
            If param IsNot Nothing Then
                endGeometryOffsetY = param.AsDouble
            End If
        End If

        referenceLine = 1    'FRAME_ANALYSIS_POINTS_BY_REFERENCE_LINE start and end same by defauly
        param = fam.Parameter(If(analyticalMemberStartEnd, BuiltInParameter.STRUCTURAL_BEAM_END0_JUSTIFICATION, BuiltInParameter.STRUCTURAL_BEAM_END1_JUSTIFICATION))
        If param IsNot Nothing Then
            referenceLine = param.AsInteger   ' (FRAME_ANALYSIS_POINTS_BY_REFERENCE_LINE)
        End If
        ' The result follows a three-by-three grid: foundations 1 to 3, beams and braces 4 to 6,
        ' columns 7 to 9, in the order top, centre, bottom. Reference line values 1 and 2 both map
        ' to centre. An unlisted constant or reference line returns 0.
        CardinalPointvalue = 0

        '  conversion strategy found in FRAME_CATEGORY_ANALYTICAL_CARDINAL_POINT_SETTING looklup table
        Select Case CardinalPointconst
            Case 0 ' Columns
                Select Case referenceLine          ' 'FRAME_ANALYSIS_POINTS_BY_REFERENCE_LINE    
                    Case 0      '"Top",                  
                        CardinalPointvalue = 7
                    Case 1, 2      '"Centre",                  
                        CardinalPointvalue = 8
                    Case 3      '"Bottom",                  
                        CardinalPointvalue = If(analyticalMemberStartEnd, 9, 9) ' bizarre result from Revit entering using PSF (Column Properties)
                End Select
            Case 1, 2 '"Beams and Braces",                  
                Select Case referenceLine
                    Case 0
                        CardinalPointvalue = 4
                    Case 1, 2
                        CardinalPointvalue = 5
                    Case 3
                        CardinalPointvalue = If(analyticalMemberStartEnd, 6, 6)
                End Select
            Case 3 '   Foundations()
                Select Case referenceLine
                    Case 0      '"Top",                  
                        CardinalPointvalue = 1
                    Case 1, 2      '"Centre",                  
                        CardinalPointvalue = 2
                    Case 3      '"Bottom",                  
                        CardinalPointvalue = 3
                End Select
        End Select
        Return CardinalPointvalue

    End Function


    Private Sub ExportOneSectionParameters(ByRef Section As rvtSection, parameterNames As List(Of String), famSym As FamilySymbol)
        Dim param As Parameter
        Dim definitionName As String
        If parameterNames Is Nothing Then Exit Sub
        Section.NumberParameters = parameterNames.Count ' already predefined so no need to store section parameters in collection here
        ' Parameters is 1-based, so slot 0 is allocated but unused. The ReDim discards any values
        ' left from an earlier call.
        ReDim Section.Parameters(0 To Section.NumberParameters)
        Dim counter As Integer
        Dim locationInParameterList As Integer
        For counter = 0 To parameterNames.Count - 1
            Section.Parameters(counter + 1).Name = parameterNames(counter)  ' store parameter for later feedback to Revit
        Next counter

        For Each param In famSym.Parameters
            ' Names are upper-cased and passed through ImperialFamilyOrParameterName before
            ' matching, so parameterNames must already be in that form or nothing matches. IndexOf
            ' finds only the first of duplicate names. A name the family lacks keeps its default
            ' DValue.
            definitionName = RevitDBUtils.ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            locationInParameterList = parameterNames.IndexOf(definitionName)
            If locationInParameterList > -1 Then
                Section.Parameters(locationInParameterList + 1).DValue = param.AsDouble
            End If
        Next param

    End Sub


    Private Function ExportOneFootingModel(familyInstance As FamilyInstance) As Boolean

        If familyInstance Is Nothing OrElse familyInstance.StructuralType <> StructuralType.Footing Then Return False
        XMLMainElementAdd("Footing", "6", 0, Nothing, Nothing)

        Dim famSym As FamilySymbol
        Dim analyticalModel As AnalyticalModel = familyInstance.GetAnalyticalModel
        If analyticalModel Is Nothing Then Return False ' empty family

        famSym = familyInstance.Symbol
        Dim param As Parameter
        Dim definitionName As String
        Dim footingLength As Double
        Dim footingDepth As Double
        Dim footingWidth As Double

        For Each param In famSym.Parameters
            ' A dimension the family lacks stays 0. THICKNESS and DEPTH both feed the depth, so
            ' whichever comes later in the parameter list wins.
            definitionName = RevitDBUtils.ImperialFamilyOrParameterName(UCase(param.Definition.Name))
            Select Case definitionName
                Case "WIDTH"
                    footingWidth = param.AsDouble
                Case "LENGTH"
                    footingLength = param.AsDouble
                Case "THICKNESS", "DEPTH"
                    footingDepth = param.AsDouble
            End Select
        Next param

        ' every ok so save the footing
        NumberRevitProjectFootings += 1
        ' Footing slots are 1-based and the array grows by one per footing, so
        ' NumberRevitProjectFootings always equals the last used index.
        ReDim Preserve RevitProjectFootings(0 To NumberRevitProjectFootings)

        Try
            With RevitProjectFootings(NumberRevitProjectFootings)
                .GUIDS.RevitGUID = familyInstance.UniqueId
                .ID = familyInstance.Id.IntegerValue
                .Name = familyInstance.Name
                .NumberPoints = 1
                ReDim .X(0 To .NumberPoints)
                ReDim .PointY(0 To .NumberPoints)
                ReDim .PointZ(0 To .NumberPoints)
                ' X, PointY and PointZ use index 1 for the single analytical point.
                .X(1) = analyticalModel.GetPoint.X
                .PointY(1) = analyticalModel.GetPoint.Y
                .PointZ(1) = analyticalModel.GetPoint.Z
                .Width = footingWidth
                .Depth = footingDepth
                .Length = footingLength
                ' Progress refreshes on the first footing, on every fifth and once the count
                ' reaches MaxRevitFootings. With a maximum of 12 that is 1, 5, 10 and 12.
                ' lstActivity must already hold at least eight items.
                If NumberRevitProjectFootings = 1 Or (NumberRevitProjectFootings Mod 5) = 0 Or NumberRevitProjectFootings >= MaxRevitFootings Then
                    sForm.lstActivity.Items(7) = "  Total Footings Processed...(" & Trim(Str(NumberRevitProjectFootings)) & "/" & Trim(Str(MaxRevitFootings)) & ")"
                    sForm.lstActivity.Refresh()
                End If
            End With
        Catch ex As Exception
            AddWarning(ex.Message, familyInstance.Id.IntegerValue, " export footing")
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Each value is divided by 3.28084 (feet per metre), 4.44822162 (newtons per pound-force) and
    ''' 1000 (pounds per kip), about 14594 in all, so 14594 becomes 1.0. Forces, moments, line loads
    ''' and area loads all take the same factor. Values are overwritten in place, so this must run
    ''' once per export, because a second call divides them again.
    ''' </summary>
    Friend Sub ConvertForceUnitsToKipAndFt()
        For counter As Integer = 1 To NumberRevitProjectPointLoads
            With RevitProjectPointLoads(counter)
                .Fx = .Fx / 3.28084 / 4.44822162 / 1000
                .Fy = .Fy / 3.28084 / 4.44822162 / 1000
                .Fz = .Fz / 3.28084 / 4.44822162 / 1000
                .mx = .mx / 3.28084 / 4.44822162 / 1000
                .my = .my / 3.28084 / 4.44822162 / 1000
                .mz = .mz / 3.28084 / 4.44822162 / 1000
            End With
        Next counter
        For counter As Integer = 1 To NumberRevitProjectLineLoads
            With RevitProjectLineLoads(counter)
                .Fxi = .Fxi / 3.28084 / 4.44822162 / 1000
                .Fyi = .Fyi / 3.28084 / 4.44822162 / 1000
                .Fzi = .Fzi / 3.28084 / 4.44822162 / 1000
                .Mxi = .Mxi / 3.28084 / 4.44822162 / 1000
                .Myi = .Myi / 3.28084 / 4.44822162 / 1000
                .Mzi = .Mzi / 3.28084 / 4.44822162 / 1000

                .Fxj = .Fxj / 3.28084 / 4.44822162 / 1000
                .Fyj = .Fyj / 3.28084 / 4.44822162 / 1000
                .Fzj = .Fzj / 3.28084 / 4.44822162 / 1000
                .Mxj = .Mxj / 3.28084 / 4.44822162 / 1000
                .Myj = .Myj / 3.28084 / 4.44822162 / 1000
                .Mzj = .Mzj / 3.28084 / 4.44822162 / 1000
            End With
        Next counter
        For counter As Integer = 1 To NumberRevitProjectAreaLoads
            With RevitProjectAreaLoads(counter)
                .LoadX = .LoadX / 3.28084 / 4.44822162 / 1000
                .LoadY = .LoadY / 3.28084 / 4.44822162 / 1000
                .LoadZ = .LoadZ / 3.28084 / 4.44822162 / 1000
            End With
        Next counter
    End Sub
    Private Function RetrieveMaterialStructuralAsset(inMaterial As Material, ByRef materialType As StructuralAssetClass) As StructuralAsset
        ' Reset first so a material without a structural asset reports Undefined unless the
        ' parameter path finds a type.
        materialType = StructuralAssetClass.Undefined
        ' Abort if material has no structural asset associated to it
        Dim materialStructuralAssetElement As PropertySetElement = RetrieveMaterialPropertySetElement(inMaterial)
        If materialStructuralAssetElement Is Nothing Then Return Nothing

        Dim structuralAsset As StructuralAsset = materialStructuralAssetElement.GetStructuralAsset
        If structuralAsset IsNot Nothing Then
            materialType = structuralAsset.StructuralAssetClass
        End If
        Return structuralAsset
    End Function


    Friend Function RetrieveMaterialPropertySetElement(inMaterial As Material) As PropertySetElement
        ' From a directly obtained Material C# sample code 5-3
        Return TryCast(pApplication.ActiveUIDocument.Document.GetElement(inMaterial.StructuralAssetId), PropertySetElement)
    End Function

    ''' <summary>
    ''' Collects material information from a specified Revit material assuming it has an associated 
    ''' structural asset.
    ''' </summary>
    ''' <param name="inMaterial"> material to be processed. </param>
    ''' <param name="outMaterial">a return of material data in a ZenleLix material format. </param>
    ''' <param name="materialType"> type of material. </param>
    Private Sub ExportOneMaterialFromRevitMaterial(inMaterial As Material, ByRef outMaterial As rvtMaterials, ByRef materialType As StructuralAssetClass)
        Dim structuralAsset As StructuralAsset = RetrieveMaterialStructuralAsset(inMaterial, materialType)
        If structuralAsset Is Nothing Then
            ExportOneMaterialFromRevitMaterialParameters(inMaterial, outMaterial, materialType)
            Exit Sub
        End If
        outMaterial.Initialize()
        outMaterial.ID = inMaterial.Id.IntegerValue
        outMaterial.GUIDS.RevitGUID = inMaterial.UniqueId
        outMaterial.MaterialName = inMaterial.Name
        ' Type codes are 0 for other, 1 for concrete and 2 for metal. The parameter path uses the
        ' same codes.
        Select Case materialType
            Case StructuralAssetClass.Concrete
                outMaterial.MaterialType = 1
            Case StructuralAssetClass.Metal
                outMaterial.MaterialType = 2
            Case Else
                outMaterial.MaterialType = 0
        End Select
        outMaterial.Behaviour = structuralAsset.Behavior
        ' Moduli and stresses share the factor 0.334554 in both export paths, so change it in both
        ' places together.
        outMaterial.YoungsModulus(1) = structuralAsset.YoungModulus.X * 0.334554
        outMaterial.YoungsModulus(2) = structuralAsset.YoungModulus.Y * 0.334554
        outMaterial.YoungsModulus(3) = structuralAsset.YoungModulus.Z * 0.334554
        outMaterial.PoissonModulus(1) = structuralAsset.PoissonRatio.X
        outMaterial.PoissonModulus(2) = structuralAsset.PoissonRatio.Y
        outMaterial.PoissonModulus(3) = structuralAsset.PoissonRatio.Z
        outMaterial.ShearModulus(1) = structuralAsset.ShearModulus.X * 0.334554
        outMaterial.ShearModulus(2) = structuralAsset.ShearModulus.Y * 0.334554
        outMaterial.ShearModulus(3) = structuralAsset.ShearModulus.Z * 0.334554
        outMaterial.ThermalExpCoeff(1) = structuralAsset.ThermalExpansionCoefficient.X * 5 / 9
        outMaterial.ThermalExpCoeff(2) = structuralAsset.ThermalExpansionCoefficient.Y * 5 / 9
        outMaterial.ThermalExpCoeff(3) = structuralAsset.ThermalExpansionCoefficient.Z * 5 / 9
        outMaterial.UnitWeight = structuralAsset.Density * 0.010764 * 32.174
        outMaterial.DampingRatio = structuralAsset.DampingRatio

        If materialType = StructuralAssetClass.Concrete Then
            outMaterial.BendingReinforcement = structuralAsset.ConcreteBendingReinforcement * 0.334554
            outMaterial.ShearReinforcement = structuralAsset.ConcreteShearReinforcement * 0.334554
            outMaterial.ConcreteCompression = structuralAsset.ConcreteCompression * 0.334554
            outMaterial.ConcreteLightWeight = structuralAsset.Lightweight
            outMaterial.ConcreteShearStrengthReduction = structuralAsset.ConcreteShearStrengthReduction
        ElseIf materialType = StructuralAssetClass.Metal Or materialType = StructuralAssetClass.Generic Then
            outMaterial.SteelMinimumYieldStress = structuralAsset.MinimumYieldStress * 0.334554
            outMaterial.SteelMinimumTensileStrength = structuralAsset.MinimumTensileStrength * 0.334554
            If materialType = StructuralAssetClass.Metal Then
                outMaterial.SteelReductionFactor = structuralAsset.MetalReductionFactor
                outMaterial.ResistanceCalcStrength = structuralAsset.MetalResistanceCalculationStrength
            End If
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Used if a material does not have an associated structural asset.
    ''' </summary>
    ''' <param name="materialType">Very few parameters are needed - list all will enhance future revisions </param>
    Private Sub ExportOneMaterialFromRevitMaterialParameters(inMaterial As Material, ByRef outMaterial As rvtMaterials, ByRef materialType As StructuralAssetClass)
        outMaterial.Initialize()
        outMaterial.ID = inMaterial.Id.IntegerValue

        outMaterial.MaterialName = inMaterial.Name
        Dim param As Parameter = inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_STRUCTURAL_MATERIAL_TYPE)
        If param IsNot Nothing AndAlso param.HasValue Then
            materialType = CType(param.AsInteger, StructuralAssetClass)
        End If
        ' There is no Case Else here, so any other type keeps the MaterialType set by Initialize.
        Select Case materialType
            Case StructuralAssetClass.Concrete
                outMaterial.MaterialType = 1
            Case StructuralAssetClass.Metal
                outMaterial.MaterialType = 2
        End Select
        SetIntegerFromParameter(outMaterial.Behaviour, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_STRUCTURAL_BEHAVIOR))

        ' Behaviour 0 is treated as isotropic: one value is read and copied to all three
        ' directions.
        If outMaterial.Behaviour = 0 Then ' isotropic
            SetDoubleFromParameter(outMaterial.YoungsModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MODULUS_OF_ELASTICITY), 0.334554)
            outMaterial.YoungsModulus(2) = outMaterial.YoungsModulus(1)
            outMaterial.YoungsModulus(3) = outMaterial.YoungsModulus(1)

            SetDoubleFromParameter(outMaterial.PoissonModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_POISSONS_RATIO), 1)
            outMaterial.PoissonModulus(2) = outMaterial.PoissonModulus(1)
            outMaterial.PoissonModulus(3) = outMaterial.PoissonModulus(1)

            SetDoubleFromParameter(outMaterial.ShearModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_SHEAR_MODULUS_PARAM_PLACEHOLDER), 0.334554)
            outMaterial.ShearModulus(2) = outMaterial.ShearModulus(1)
            outMaterial.ShearModulus(3) = outMaterial.ShearModulus(1)

            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_THERMAL_EXPANSION_COEFF), 5 / 9)
            outMaterial.ThermalExpCoeff(2) = outMaterial.ThermalExpCoeff(1)
            outMaterial.ThermalExpCoeff(3) = outMaterial.ThermalExpCoeff(1)
        Else ' or orthotropic - avoid exception caused by change in orthoropic  parameters from Revit 2012/2013   
            SetDoubleFromParameter(outMaterial.YoungsModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MODULUS_OF_ELASTICITY_X), 0.334554)
            SetDoubleFromParameter(outMaterial.YoungsModulus(2), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MODULUS_OF_ELASTICITY_Y), 0.334554)
            SetDoubleFromParameter(outMaterial.YoungsModulus(3), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MODULUS_OF_ELASTICITY_Z), 0.334554)

            SetDoubleFromParameter(outMaterial.PoissonModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_POISSONS_RATIO_X), 1)
            SetDoubleFromParameter(outMaterial.PoissonModulus(2), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_POISSONS_RATIO_Y), 1)
            SetDoubleFromParameter(outMaterial.PoissonModulus(3), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_POISSONS_RATIO_Z), 1)

            SetDoubleFromParameter(outMaterial.ShearModulus(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_SHEAR_MODULUS_X_PARAM_PLACEHOLDER), 0.334554)
            SetDoubleFromParameter(outMaterial.ShearModulus(2), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_SHEAR_MODULUS_Y_PARAM_PLACEHOLDER), 0.334554)
            SetDoubleFromParameter(outMaterial.ShearModulus(3), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_SHEAR_MODULUS_Z_PARAM_PLACEHOLDER), 0.334554)

            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(1), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_THERMAL_EXPANSION_COEFF_X), 5 / 9)
            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(2), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_THERMAL_EXPANSION_COEFF_Y), 5 / 9)
            SetDoubleFromParameter(outMaterial.ThermalExpCoeff(3), inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_THERMAL_EXPANSION_COEFF_Z), 5 / 9)
        End If

        SetDoubleFromParameter(outMaterial.UnitWeight, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_UNIT_WEIGHT), 0.010764)
        SetDoubleFromParameter(outMaterial.DampingRatio, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_DAMPING_RATIO), 1)


        If inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_CONCRETE_COMPRESSION) IsNot Nothing Then
            SetDoubleFromParameter(outMaterial.BendingReinforcement, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_CONCRETE_COMPRESSION), 0.334554)
        End If
        If inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MINIMUM_REINFORCEMENT) IsNot Nothing Then
            SetDoubleFromParameter(outMaterial.ShearReinforcement, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MINIMUM_REINFORCEMENT), 0.334554)
        End If
        If inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_METAL_RESISTANCE_CALCULATION_STRENGTH) IsNot Nothing Then
            SetDoubleFromParameter(outMaterial.ResistanceCalcStrength, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_METAL_RESISTANCE_CALCULATION_STRENGTH), 1)
        End If

        'Other material properties parameters
        SetDoubleFromParameter(outMaterial.ConcreteCompression, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_COMPRESSION_RESISTANCE), 0.334554)
        ' Starts at 0 so an absent or unreadable parameter gives 0 rather than a leftover value.
        Dim lj As Integer = 0 ' don't assume
        SetIntegerFromParameter(lj, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_LIGHT_WEIGHT))
        outMaterial.ConcreteLightWeight = lj

        SetDoubleFromParameter(outMaterial.ConcreteShearStrengthReduction, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_SHEAR_STRENGTH_REDUCTION), 1)
        SetDoubleFromParameter(outMaterial.SteelMinimumYieldStress, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MINIMUM_YIELD_STRESS), 0.334554)
        SetDoubleFromParameter(outMaterial.SteelMinimumTensileStrength, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_MINIMUM_TENSILE_STRENGTH), 0.334554)
        SetDoubleFromParameter(outMaterial.SteelReductionFactor, inMaterial.Parameter(BuiltInParameter.MATERIAL_PARAM_REDUCTION_FACTOR), 0.334554)
        Exit Sub
    End Sub ' ExportOneMaterialFromRevitMaterialParameters

    ''' <summary>
    ''' An absent parameter or a failed read leaves the field unchanged, so the values from
    ''' Initialize stand. A coeff of 1 copies the value unscaled.
    ''' </summary>
    Private Sub SetDoubleFromParameter(ByRef field As Double, param As Parameter, coeff As Double)
        If param Is Nothing Then Return
        Try
            field = param.AsDouble * coeff
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' An absent parameter or a failed read leaves the field unchanged.
    ''' </summary>
    Private Sub SetIntegerFromParameter(ByRef field As Integer, param As Parameter)
        If param Is Nothing Then Return
        Try
            field = param.AsInteger
        Catch ex As Exception
        End Try
    End Sub

End Module 'modExport
