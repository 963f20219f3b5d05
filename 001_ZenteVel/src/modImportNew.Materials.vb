' Brings the imported material records into the active Revit document. A name that already exists
' is updated in place, but only if it is also in the structural map. A new name gets a material
' duplicated from a template, which is picked by material type and, where possible, by an exact
' grade or modulus match. That material then gets a structural asset: one found by name, a copy of
' the template's asset, the template's own asset, or a newly created one. The module-level maps
' (materials, structural materials, grade and modulus lookups, property sets) must be filled
' before the import runs.
Imports System.IO
Imports Autodesk.Revit.DB
Imports System.Math
Imports SentinelRMSCore

Partial Friend Module modImportNew

#Region " Materials"

    ''' <summary>
    ''' Returns True at once when there is nothing to import, and False only when the structural map
    ''' is empty. Otherwise it returns True even if some materials fail, because each failure
    ''' becomes a warning. RevitMaterials is read 1-based, up to NumberRevitMaterials.
    ''' </summary>
    Friend Function ImportAddZENLELIXMaterial(ByVal AutodeskModel As S_AutoDeskModel, ByVal RefreshForm As Boolean) As Boolean

        If AutodeskModel.NumberRevitMaterials = 0 Then Return True

        ' These hold one default per structural class. When several materials share a class, the
        ' last one met while iterating the map values wins.
        Dim defaultSteelMaterial As Material = Nothing
        Dim defaultConcreteMaterial As Material = Nothing
        Dim defaultOtherMaterial As Material = Nothing
        Dim defaultWoodMaterial As Material = Nothing

        If m_structuralMaterialsMap.Count = 0 Then Return False
        'retrive defaults
        For Each mat As Material In m_structuralMaterialsMap.Values
            Dim tst As StructuralAssetClass = GetMaterialType(mat)
            Select Case tst
                Case StructuralAssetClass.Concrete
                    defaultConcreteMaterial = mat
                Case StructuralAssetClass.Metal
                    defaultSteelMaterial = mat
                Case StructuralAssetClass.Wood
                    defaultWoodMaterial = mat
                Case StructuralAssetClass.Generic
                    defaultOtherMaterial = mat
            End Select
        Next

        'search for Structure material
        If defaultOtherMaterial Is Nothing AndAlso defaultWoodMaterial Is Nothing Then
            ' This runs only when neither a generic nor a wood default was found. The first key
            ' containing "Structure" or "STRUCTURE" becomes the generic default; the match is
            ' case-sensitive, so "structure" is not found.
            For Each pair As KeyValuePair(Of String, Material) In m_materialsMap
                If pair.Key.Contains("Structure") Or pair.Key.Contains("STRUCTURE") Then
                    defaultOtherMaterial = pair.Value
                    Exit For
                End If
            Next
        End If

        For im = 1 To AutodeskModel.NumberRevitMaterials

            Try
                ' A material that exists by name but is not in the structural map is left
                ' unchanged.
                If m_materialsMap.ContainsKey(AutodeskModel.RevitMaterials(im).MaterialName) Then
                    If m_structuralMaterialsMap.ContainsKey(AutodeskModel.RevitMaterials(im).MaterialName) Then
                        'modify r material
                        ModifyRevitMaterialFromZENLELIXMaterial(m_materialsMap(AutodeskModel.RevitMaterials(im).MaterialName), AutodeskModel.RevitMaterials(im))
                    End If
                Else
                    'check structural assets
                    Dim matstrass As Material = m_materialsMap.First.Value
                    ' The template starts as the first entry of m_materialsMap. If that map is
                    ' empty, First throws, and the outer Catch records a warning for this
                    ' material. Type 1 takes the concrete path, 2 the steel path, and any other
                    ' value the generic or wood path.
                    Select Case AutodeskModel.RevitMaterials(im).MaterialType
                        Case 1
                            If Not defaultConcreteMaterial Is Nothing Then matstrass = defaultConcreteMaterial
                            Try
                                ' The grade is looked up as an exact Double key. If the converted
                                ' strength differs from a key even in its last digit, the type
                                ' default is kept.
                                Dim grade As Double = AutodeskModel.RevitMaterials(im).ConcreteCompression / ToMetricStress
                                If m_concreteMaterialsByGradeMap.ContainsKey(grade) Then
                                    matstrass = m_concreteMaterialsByGradeMap(grade)
                                End If
                            Catch ex As Exception

                            End Try
                        Case 2
                            If Not defaultSteelMaterial Is Nothing Then matstrass = defaultSteelMaterial
                            Try
                                Dim grade As Double = AutodeskModel.RevitMaterials(im).SteelMinimumYieldStress / ToMetricStress
                                If m_steelMaterialsByGradeMap.ContainsKey(grade) Then
                                    matstrass = m_steelMaterialsByGradeMap(grade)
                                End If
                            Catch ex As Exception

                            End Try
                        Case Else
                            ' The generic default takes priority, and Exit Select skips the wood
                            ' branch. The wood default is used only when there is no generic
                            ' default. When neither exists, the first map entry remains the
                            ' template.
                            If Not defaultOtherMaterial Is Nothing Then
                                matstrass = defaultOtherMaterial
                                Try
                                    Dim grade As Double = AutodeskModel.RevitMaterials(im).YoungsModulus(1) / ToMetricStress
                                    If m_otherMaterialsByEMap.ContainsKey(grade) Then
                                        matstrass = m_otherMaterialsByEMap(grade)
                                    End If
                                Catch ex As Exception

                                End Try
                                Exit Select
                            End If
                            If Not defaultWoodMaterial Is Nothing Then
                                matstrass = defaultWoodMaterial
                                Try
                                    Dim grade As Double = AutodeskModel.RevitMaterials(im).YoungsModulus(1) / ToMetricStress
                                    If m_woodMaterialsByEMap.ContainsKey(grade) Then
                                        matstrass = m_woodMaterialsByEMap(grade)
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                    End Select

                    ' The new material is created before its asset is resolved. If no asset can be
                    ' found, the material still exists, and the warning below reports its id.
                    Dim mate As Material = matstrass.Duplicate(AutodeskModel.RevitMaterials(im).MaterialName)

                    Dim assetId As ElementId = matstrass.StructuralAssetId
                    Dim propertySet As PropertySetElement = Nothing
                    ' A property set already registered under the imported name is reused.
                    ' Otherwise the template's asset is duplicated under that name, so the new
                    ' material does not share the template's asset element.
                    If m_materialPropertySets.ContainsKey(AutodeskModel.RevitMaterials(im).MaterialName) Then
                        propertySet = m_materialPropertySets(AutodeskModel.RevitMaterials(im).MaterialName)
                    Else
                        Dim theAsset As PropertySetElement = Nothing
                        If Not assetId = ElementId.InvalidElementId Then
                            theAsset = TryCast(pApplication.ActiveUIDocument.Document.GetElement(assetId), PropertySetElement)
                        End If

                        propertySet = If(theAsset Is Nothing, Nothing, theAsset.Duplicate(pApplication.ActiveUIDocument.Document, AutodeskModel.RevitMaterials(im).MaterialName))
                    End If

                    ' The asset is chosen in this order: the found or duplicated set, then the
                    ' template's own asset id (shared with the template), then a newly created
                    ' asset. CreatePropertySet returns Nothing on failure, so reading .Id throws,
                    ' the empty Catch swallows it, and assetID_ToUse stays invalid.
                    Dim assetID_ToUse As ElementId = ElementId.InvalidElementId
                    If Not propertySet Is Nothing Then
                        assetID_ToUse = propertySet.Id
                    Else
                        If Not assetId = ElementId.InvalidElementId Then
                            assetID_ToUse = assetId
                        Else
                            Try
                                propertySet = CreatePropertySet(AutodeskModel.RevitMaterials(im).MaterialName, AutodeskModel.RevitMaterials(im).MaterialType)
                                assetID_ToUse = propertySet.Id
                            Catch ex As Exception

                            End Try

                        End If
                    End If

                    ' Storing the new material under its name means a later record with the same
                    ' name takes the update branch instead of creating another duplicate.
                    If Not assetID_ToUse = ElementId.InvalidElementId Then
                        mate.SetMaterialAspectByPropertySet(MaterialAspect.Structural, assetID_ToUse)
                        ModifyRevitMaterialFromZENLELIXMaterial(mate, AutodeskModel.RevitMaterials(im))
                        'modify RM
                        m_materialsMap(AutodeskModel.RevitMaterials(im).MaterialName) = mate
                    Else
                        ' In this case the duplicated material stays in the document without a
                        ' structural aspect.
                        AddWarning("Missing structural assets", mate.Id.IntegerValue, "set material '" & AutodeskModel.RevitMaterials(im).MaterialName & "' mechanical properties")
                    End If
                End If
            Catch ex As Exception
                ' Any other failure is logged with element id 0, and the loop moves on to the next
                ' material.
                AddWarning(ex.Message, 0, "add material '" & AutodeskModel.RevitMaterials(im).MaterialName & "'")
            End Try
            ' The status label updates after every record, whether it succeeded or not. For
            ' example, the third of ten records shows "Processing Material...(3/10)".
            If RefreshForm Then
                StatusForm.Activate()
                StatusForm.lbl.Text = "Processing Material...(" + Trim(Str(im)) + "/" + Trim(Str(AutodeskModel.NumberRevitMaterials)) + ")"
                StatusForm.Refresh()
            End If



        Next


        Return True

    End Function

    ''' <summary>
    ''' Type 1 maps to Concrete and 2 to Metal; every other value leaves the class Undefined. Any
    ''' exception from creating the asset or element makes this return Nothing.
    ''' </summary>
    Private Function CreatePropertySet(ByVal matName As String, ByVal mt As Integer) As PropertySetElement

        Try
            Dim abc As StructuralAssetClass = StructuralAssetClass.Undefined
            Select Case mt
                Case 1
                    abc = StructuralAssetClass.Concrete
                Case 2
                    abc = StructuralAssetClass.Metal
            End Select

            Dim asset As New StructuralAsset(matName, abc)
            Return PropertySetElement.Create(pApplication.ActiveUIDocument.Document, asset)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns False for a Nothing set or when any write throws. Writes already made before the
    ''' exception stay in place, and True is returned only after every write has run.
    ''' </summary>
    Private Function ModifyMaterialPropertySet(ByVal propertySet As PropertySetElement, ByVal ZENLELIXMaterial As rvtMaterials) As Boolean

        If propertySet Is Nothing Then Return False

        Dim typeChanged As Boolean
        Dim behaviourChanged As Boolean
        Dim youngChanged As Boolean
        Dim otherChanged As Boolean
        Dim poissonChanged As Boolean
        Dim shearChanged As Boolean
        Dim thermalChanged As Boolean
        Dim unitWeightChanged As Boolean
        Dim compressionChanged As Boolean
        Dim lightWeightChanged As Boolean
        Dim shearReductionChanged As Boolean
        Dim tensileChanged As Boolean
        Dim yieldChanged As Boolean

        Try

            'get material type
            Dim abc As StructuralAssetClass = StructuralAssetClass.Undefined
            If ZENLELIXMaterial.MaterialType = 1 Then
                abc = StructuralAssetClass.Concrete
            ElseIf ZENLELIXMaterial.MaterialType = 2 Then
                abc = StructuralAssetClass.Metal
            End If

            Dim ctpe As StructuralAssetClass = StructuralAssetClass.Undefined
            ' The class parameter is only ever moved toward Concrete or Metal, and an imported
            ' record of any other type keeps the existing class. ctpe ends up as the final class,
            ' which decides the class-specific writes further down. If the parameter is missing,
            ' ctpe stays Undefined and none of those writes happen.
            If Not propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_TYPE) Is Nothing Then
                ctpe = propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_TYPE).AsInteger
                If abc = StructuralAssetClass.Concrete Then
                    If Not ctpe = StructuralAssetClass.Concrete Then
                        ctpe = RevitDBUtils.SetIntParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_TYPE), abc, typeChanged)
                    End If
                ElseIf abc = StructuralAssetClass.Metal And Not ctpe = abc Then
                    ctpe = RevitDBUtils.SetIntParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_TYPE), abc, typeChanged)
                End If
            End If

            ' tt is the value SetIntParameter returns for the behaviour parameter. It picks
            ' between the single-value and the three-direction writes for the Young's, Poisson,
            ' shear and thermal blocks.
            Dim tt As Integer = RevitDBUtils.SetIntParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_BEHAVIOR), ZENLELIXMaterial.Behaviour, behaviourChanged)
            Dim kNcm2 As Double = 2101522.204724409
            ' When tt is 0, only index 1 is written, to a parameter addressed by a cast negative
            ' integer. Otherwise indices 1 to 3 go to the numbered directional parameters. All of
            ' them share the youngChanged/otherChanged flags.
            If tt = 0 Then
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(CType(-1140401, BuiltInParameter)), ZENLELIXMaterial.YoungsModulus(1) / ToMetricStress, kNcm2, youngChanged)
            Else
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD1), ZENLELIXMaterial.YoungsModulus(1) / ToMetricStress, kNcm2, youngChanged)
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD2), ZENLELIXMaterial.YoungsModulus(2) / ToMetricStress, kNcm2, otherChanged)
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_YOUNG_MOD3), ZENLELIXMaterial.YoungsModulus(3) / ToMetricStress, kNcm2, otherChanged)
            End If
            ' Poisson values are written as given, with no ToMetricStress division.
            Dim KNcm2B As Double = 0.001
            If tt = 0 Then
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(CType(-1140412, BuiltInParameter)), ZENLELIXMaterial.PoissonModulus(1), KNcm2B, poissonChanged)
            Else
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD1), ZENLELIXMaterial.PoissonModulus(1), KNcm2B, poissonChanged)
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD2), ZENLELIXMaterial.PoissonModulus(2), KNcm2B, otherChanged)
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_POISSON_MOD3), ZENLELIXMaterial.PoissonModulus(3), KNcm2B, otherChanged)
            End If
            Dim kNcm3 As Double = AbsMatPropTolerance
            If tt = 0 Then
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(CType(-1140413, BuiltInParameter)), ZENLELIXMaterial.ShearModulus(1) / ToMetricStress, kNcm3, shearChanged)
            Else
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD1), ZENLELIXMaterial.ShearModulus(1) / ToMetricStress, kNcm3, shearChanged)
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD2), ZENLELIXMaterial.ShearModulus(2) / ToMetricStress, kNcm3, otherChanged)
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_MOD3), ZENLELIXMaterial.ShearModulus(3) / ToMetricStress, kNcm3, otherChanged)
            End If
            ' The coefficient is scaled by 9/5 before writing, and the third argument is that
            ' scaled value divided by 10000, capped at 1. For example, 1.2e-5 writes 2.16e-5 with
            ' 2.16e-9 as the third argument.
            Dim kNcm4 As Double = Min(ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 50000, 1)
            If tt = 0 Then
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(CType(-1140415, BuiltInParameter)), ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5, kNcm4, thermalChanged)
            Else
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF1), ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5, kNcm4, thermalChanged)
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF2), ZENLELIXMaterial.ThermalExpCoeff(2) * 9 / 5, kNcm4, otherChanged)
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_EXP_COEFF3), ZENLELIXMaterial.ThermalExpCoeff(3) * 9 / 5, kNcm4, otherChanged)
            End If

            Dim kNcm5 As Double = 14.593904199475062
            ' Unit weight is converted with ToMetricUnitWeight instead of ToMetricStress.
            RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_UNIT_WEIGHT), ZENLELIXMaterial.UnitWeight / ToMetricUnitWeight, kNcm5, unitWeightChanged)

            ' Concrete gets compression, lightweight (converted with CInt) and shear strength
            ' reduction. Metal gets yield and tensile strength. Any other class gets neither set.
            If ctpe = StructuralAssetClass.Concrete Then
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_CONCRETE_COMPRESSION), ZENLELIXMaterial.ConcreteCompression / ToMetricStress, kNcm3, compressionChanged)
                RevitDBUtils.SetIntParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_LIGHT_WEIGHT), CInt(ZENLELIXMaterial.ConcreteLightWeight), lightWeightChanged)
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_SHEAR_STRENGTH_REDUCTION), ZENLELIXMaterial.ConcreteShearStrengthReduction, KNcm2B, shearReductionChanged)
            ElseIf ctpe = StructuralAssetClass.Metal Then
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_YIELD_STRESS), ZENLELIXMaterial.SteelMinimumYieldStress / ToMetricStress, kNcm3, yieldChanged)
                RevitDBUtils.SetDoubleParameter(propertySet.Parameter(BuiltInParameter.PHY_MATERIAL_PARAM_MINIMUM_TENSILE_STRENGTH), ZENLELIXMaterial.SteelMinimumTensileStrength / ToMetricStress, kNcm3, tensileChanged)
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function


#End Region

End Module
