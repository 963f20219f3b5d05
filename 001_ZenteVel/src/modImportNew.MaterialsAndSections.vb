' Pushes imported material properties and frame-section types into the active Revit document. The
' material routine renames a Revit material, updates its property set and then its structural
' asset, writing each value only when it differs from the current one by more than a tolerance. It
' reads the value back and warns when the two disagree by more than 1%. The section routines walk
' the column, beam, brace and optional precast dictionaries in that order, sharing one progress
' counter. For each mapped section they find or load a family type, create or resize parametric
' types, and activate the result.
#Region "Imports"
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices
#End Region

Partial Module modImportNew
#Region "global variables"

#End Region

#Region "materials"

    Friend Function ModifyRevitMaterialFromZENLELIXMaterial(ByRef mat2 As Autodesk.Revit.DB.Material, ByVal ZENLELIXMaterial As rvtMaterials) As Boolean
        Dim revitval As Double
        Dim xvalJ As Double
        Dim yValJ As Double
        Dim zvalJ As Double

        ' The compare ignores case, so a name that differs only in letter case is left as it is.
        If String.Compare(mat2.Name, ZENLELIXMaterial.MaterialName, True) <> 0 Then
            mat2.Name = ZENLELIXMaterial.MaterialName
        End If
        ' The structural asset comes from the property set that the material's StructuralAssetId
        ' points to in the active document; if that element is missing or is not a
        ' PropertySetElement, both are Nothing.
        Dim propertySet As PropertySetElement = TryCast(pApplication.ActiveUIDocument.Document.GetElement(mat2.StructuralAssetId), PropertySetElement)
        Dim structuralAsset As StructuralAsset = If(propertySet IsNot Nothing, propertySet.GetStructuralAsset(), Nothing)

        ' check and modify the standard Revit property set
        Dim reflectNeeded As Boolean = ModifyMaterialPropertySet(propertySet, ZENLELIXMaterial)
        ' With no structural asset there is nothing class-specific to set, so the result of the
        ' property-set update is returned directly.
        If structuralAsset Is Nothing Then
            Return reflectNeeded
        End If

        '//Modify the structural asset (class specific)
        Dim structAssetClass As StructuralAssetClass = structuralAsset.StructuralAssetClass

        Dim xval As Double, xvalV As XYZ
        Dim Messages As List(Of String)
        Dim r2 As Double
        Dim AllowableProportionDifference As Double
        Dim AllowableSimpleDifference As Double

        'Normal material behaviour as standard property set has been checked above
        Try
            ' Behaviour is set before the moduli below because the isotropic and non-isotropic
            ' branches choose between scalar setters and three-component XYZ writes.
            Dim tBehave As StructuralBehavior = structuralAsset.Behavior

            If tBehave <> ZENLELIXMaterial.Behaviour Then
                structuralAsset.Behavior = ZENLELIXMaterial.Behaviour
            End If

        Catch ex As Exception
            ' Each property has its own Try so that one failure is logged against the material id
            ' and the remaining properties are still attempted.
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " behavior")
        End Try


        ' Messages collects only the properties whose read-back value disagrees with the requested
        ' value; exceptions are reported at once and are not added here.
        Messages = New List(Of String)
        ' The ratios start at 1, meaning matching, so a branch that writes nothing cannot trigger
        ' a message.
        xvalJ = (1)
        yValJ = (1)
        zvalJ = (1)
        AllowableProportionDifference = 2101522.204724409 '5'/ ((1MPa/0.000145038ksi)/(1Pascal/0.334554psf))
        AllowableSimpleDifference = 0.001
        r2 = 14.593904199475062  ' = ((1kg/FT3)/(1kgm3/0.06242796))

        ' Isotropic path: the value is written only when it differs from the current X component
        ' by more than AllowableProportionDifference. It is then read back and the ratio requested
        ' / stored is checked. For example, requested 2.0e9 with a stored 1.9e9 gives a ratio of
        ' about 1.053, which is outside 1 ± 0.01, so "Young's Modulus" is recorded.
        Try
            ' note that xval, xvalV are for working with completly different main parts of
            ' the memberproperty, so are not interchangeable
            xvalV = structuralAsset.YoungModulus
            If ZENLELIXMaterial.Behaviour = StructuralBehavior.Isotropic Then
                'Check to see if the values is sufficiently different to the passed value to warrant changing it
                If Math.Abs((xvalV.X) - (ZENLELIXMaterial.YoungsModulus(1) / ToMetricStress)) > AllowableProportionDifference Then
                    structuralAsset.SetYoungModulus(ZENLELIXMaterial.YoungsModulus(1) / ToMetricStress)
                    xvalV = structuralAsset.YoungModulus
                    ' When the stored X is 0 the ratio falls back to the requested value itself,
                    ' which avoids a division by zero; it is then compared against 1 like any
                    ' other ratio.
                    xvalJ = If(xvalV.X <> 0, ZENLELIXMaterial.YoungsModulus(1) / ToMetricStress / xvalV.X, ZENLELIXMaterial.YoungsModulus(1) / ToMetricStress)
                    If (Math.Abs(xvalJ - 1) > 0.01) Then Messages.Add("Young's Modulus")
                End If
            Else
                ' Non-isotropic materials get all three components written unconditionally; no
                ' tolerance comparison is made before the write.
                Dim r1 As XYZ
                r1 = New XYZ(ZENLELIXMaterial.YoungsModulus(1) / ToMetricStress, ZENLELIXMaterial.YoungsModulus(2) / ToMetricStress, ZENLELIXMaterial.YoungsModulus(3) / ToMetricStress)
                structuralAsset.YoungModulus = r1
                xvalV = structuralAsset.YoungModulus
                xvalJ = If(xvalV.X <> 0, ZENLELIXMaterial.YoungsModulus(1) / ToMetricStress / xvalV.X, ZENLELIXMaterial.YoungsModulus(1) / ToMetricStress)
                yValJ = If(xvalV.Y <> 0, ZENLELIXMaterial.YoungsModulus(2) / ToMetricStress / xvalV.X, ZENLELIXMaterial.YoungsModulus(2) / ToMetricStress)
                zvalJ = If(xvalV.Z <> 0, ZENLELIXMaterial.YoungsModulus(3) / ToMetricStress / xvalV.X, ZENLELIXMaterial.YoungsModulus(3) / ToMetricStress)
                ' One flag covers all three directions, so any component off by more than 1% adds
                ' a single "Young's Modulus" entry.
                If (Math.Abs(xvalJ - 1) > 0.01 Or Math.Abs(yValJ - 1) > 0.01 Or Math.Abs(zvalJ - 1) > 0.01) Then Messages.Add("Young's Modulus")
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " Young's modulus")
        End Try
        Try
            ' The isotropic path skips an imported ratio of 0, so a zero in the import keeps the
            ' current Revit value; the tolerance here is the absolute AllowableSimpleDifference of
            ' 0.001.
            xvalV = structuralAsset.PoissonRatio
            If ZENLELIXMaterial.Behaviour = StructuralBehavior.Isotropic Then
                'Check to see if the values is sufficiently different to the passed value to warrant changing it
                If (ZENLELIXMaterial.PoissonModulus(1) <> 0 AndAlso Math.Abs(xvalV.X - ZENLELIXMaterial.PoissonModulus(1)) > AllowableSimpleDifference) Then
                    structuralAsset.SetPoissonRatio(ZENLELIXMaterial.PoissonModulus(1))
                    xvalV = structuralAsset.PoissonRatio
                    xvalJ = If(xvalV.X <> 0, ZENLELIXMaterial.PoissonModulus(1) / xvalV.X, ZENLELIXMaterial.PoissonModulus(1))
                    If (Math.Abs(xvalJ - 1) > 0.01) Then Messages.Add("Poisson's Ratio")
                End If
            Else
                ' As with Young's modulus, the three directional ratios are written without a zero
                ' or tolerance check.
                Dim r1 As XYZ
                r1 = New XYZ(ZENLELIXMaterial.PoissonModulus(1), ZENLELIXMaterial.PoissonModulus(2), ZENLELIXMaterial.PoissonModulus(3))
                structuralAsset.PoissonRatio = r1
                xvalV = structuralAsset.PoissonRatio
                xvalJ = If(xvalV.X <> 0, ZENLELIXMaterial.PoissonModulus(1) / xvalV.X, ZENLELIXMaterial.PoissonModulus(1))
                yValJ = If(xvalV.Y <> 0, ZENLELIXMaterial.PoissonModulus(2) / xvalV.X, ZENLELIXMaterial.PoissonModulus(2))
                zvalJ = If(xvalV.Z <> 0, ZENLELIXMaterial.PoissonModulus(3) / xvalV.X, ZENLELIXMaterial.PoissonModulus(3))
                If (Math.Abs(xvalJ - 1) > 0.01 Or Math.Abs(yValJ - 1) > 0.01 Or Math.Abs(zvalJ - 1) > 0.01) Then Messages.Add("Poisson's Ratio")
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " Poisson's ratio")
        End Try
        Try
            ' Shear modulus uses the same pattern as Young's modulus, but it also skips an
            ' isotropic write when the imported value is 0.
            xvalV = structuralAsset.ShearModulus
            If ZENLELIXMaterial.Behaviour = StructuralBehavior.Isotropic Then
                'Check to see if the values is sufficiently different to the passed value to warrant changing it
                If ZENLELIXMaterial.ShearModulus(1) <> 0 AndAlso Math.Abs((xvalV.X) - (ZENLELIXMaterial.ShearModulus(1) / ToMetricStress)) > AllowableProportionDifference Then
                    structuralAsset.SetShearModulus(ZENLELIXMaterial.ShearModulus(1) / ToMetricStress)
                    xvalV = structuralAsset.ShearModulus
                    xvalJ = If(xvalV.X <> 0, ZENLELIXMaterial.ShearModulus(1) / ToMetricStress / xvalV.X, ZENLELIXMaterial.ShearModulus(1) / ToMetricStress)
                    If (Math.Abs(xvalJ - 1) > 0.01) Then Messages.Add("Shear Modulus")
                End If
            Else
                Dim r1 As XYZ
                r1 = New XYZ(ZENLELIXMaterial.ShearModulus(1) / ToMetricStress, ZENLELIXMaterial.ShearModulus(2) / ToMetricStress, ZENLELIXMaterial.ShearModulus(3) / ToMetricStress)
                structuralAsset.ShearModulus = r1
                xvalV = structuralAsset.ShearModulus
                xvalJ = If(xvalV.X <> 0, ZENLELIXMaterial.ShearModulus(1) / ToMetricStress / xvalV.X, ZENLELIXMaterial.ShearModulus(1) / ToMetricStress)
                yValJ = If(xvalV.Y <> 0, ZENLELIXMaterial.ShearModulus(2) / ToMetricStress / xvalV.X, ZENLELIXMaterial.ShearModulus(2) / ToMetricStress)
                zvalJ = If(xvalV.Z <> 0, ZENLELIXMaterial.ShearModulus(3) / ToMetricStress / xvalV.X, ZENLELIXMaterial.ShearModulus(3) / ToMetricStress)
                If (Math.Abs(xvalJ - 1) > 0.01 Or Math.Abs(yValJ - 1) > 0.01 Or Math.Abs(zvalJ - 1) > 0.01) Then Messages.Add("Shear Modulus")
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " shear modulus")

        End Try

        Try
            ' The imported coefficient is scaled by 9/5 before use, and the tolerance is that
            ' scaled value divided by 10000, capped at 1. For example, 6.5e-6 becomes 1.17e-5 with
            ' a tolerance of 1.17e-9.
            Dim r3 As Double = Math.Min(ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 50000, 1)
            xvalV = structuralAsset.ThermalExpansionCoefficient
            If ZENLELIXMaterial.Behaviour = StructuralBehavior.Isotropic Then
                'Check to see if the values is sufficiently different to the passed value to warrant changing it
                If (Math.Abs(xvalV.X - ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5) > r3) Then
                    structuralAsset.SetThermalExpansionCoefficient(ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5)
                    xvalV = structuralAsset.ThermalExpansionCoefficient
                    xvalJ = If(xvalV.X <> 0, ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5 / xvalV.X, ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5)
                    If (Math.Abs(xvalJ - 1) > 0.01) Then Messages.Add("Coeff. of Thermal Expansion")
                End If
            Else
                Dim r1 As XYZ
                r1 = New XYZ(ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5, ZENLELIXMaterial.ThermalExpCoeff(2) * 9 / 5, ZENLELIXMaterial.ThermalExpCoeff(3) * 9 / 5)
                structuralAsset.ThermalExpansionCoefficient = r1
                xvalV = structuralAsset.ThermalExpansionCoefficient
                xvalJ = If(xvalV.X <> 0, ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5 / xvalV.X, ZENLELIXMaterial.ThermalExpCoeff(1) * 9 / 5)
                yValJ = If(xvalV.Y <> 0, ZENLELIXMaterial.ThermalExpCoeff(2) * 9 / 5 / xvalV.X, ZENLELIXMaterial.ThermalExpCoeff(2) * 9 / 5)
                zvalJ = If(xvalV.Z <> 0, ZENLELIXMaterial.ThermalExpCoeff(3) * 9 / 5 / xvalV.X, ZENLELIXMaterial.ThermalExpCoeff(3) * 9 / 5)
                If (Math.Abs(xvalJ - 1.0) > 0.01 Or Math.Abs(yValJ - 1.0) > 0.01 Or Math.Abs(zvalJ - 1.0) > 0.01) Then Messages.Add("Coeff. of Thermal Expansion")
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " thermal expansion coefficient")

        End Try
        Try
            ' Density is compared with the imported unit weight divided by the fixed factor, using
            ' r2 as an absolute tolerance. It is written and checked only when the two differ by
            ' more than that.
            xval = structuralAsset.Density
            'check that the imported material is different to the template before importing
            If (Math.Abs(xval - ZENLELIXMaterial.UnitWeight / 0.34632093599999997) > r2) Then '0.16' / ((1kg/FT3)/(1kgm3/0.06242796))
                structuralAsset.Density = ZENLELIXMaterial.UnitWeight / 0.34632093599999997
                revitval = structuralAsset.Density
                xvalJ = If(revitval <> 0, ZENLELIXMaterial.UnitWeight / 0.34632093599999997 / revitval, ZENLELIXMaterial.UnitWeight / 0.34632093599999997)
                If (Math.Abs(xvalJ - 1) > 0.01) Then Messages.Add("Unit Weight")
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " unit weight")
        End Try

        Try
            ' A damping ratio of 0 or less in the import leaves the Revit value unchanged.
            If (ZENLELIXMaterial.DampingRatio > 0) Then
                structuralAsset.DampingRatio = ZENLELIXMaterial.DampingRatio
            End If
        Catch ex As Exception
            AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " damping ratio")
        End Try


        ' Only the current asset class decides which strength properties are touched; the imported
        ' Behaviour has no part in this choice.
        If structAssetClass = StructuralAssetClass.Concrete Then
            ' there are several only-concrete parameters
            Try
                ' Compressive strength, the lightweight flag and the shear-strength reduction
                ' share one Try, so a failure on the first skips the other two.
                xval = structuralAsset.ConcreteCompression
                'check that the imported material is different to the template before importing
                If (Math.Abs(xval - ZENLELIXMaterial.ConcreteCompression / ToMetricStress) > AllowableProportionDifference) Then '5 'ksi' / ((1MPa/0.000145038ksi)/(1Pascal/0.334554psf))
                    structuralAsset.ConcreteCompression = ZENLELIXMaterial.ConcreteCompression / ToMetricStress
                    revitval = structuralAsset.ConcreteCompression
                    xvalJ = If(revitval <> 0, ZENLELIXMaterial.ConcreteCompression / ToMetricStress / revitval, ZENLELIXMaterial.ConcreteCompression / ToMetricStress)
                    If (Math.Abs(xvalJ - 1) > 0.01) Then Messages.Add("Compressive Strength")

                End If

                Dim currentLightweight As Boolean
                'turn this option on or off
                currentLightweight = structuralAsset.Lightweight
                ' Any non-zero ConcreteLightWeight counts as lightweight, and the flag is written
                ' only when it differs from the current setting.
                If (currentLightweight <> Not (ZENLELIXMaterial.ConcreteLightWeight = 0)) Then
                    structuralAsset.Lightweight = Not (ZENLELIXMaterial.ConcreteLightWeight = 0)
                End If

                xval = structuralAsset.ConcreteShearStrengthReduction
                ' The shear-strength reduction is a plain factor, so it uses the absolute 0.001
                ' tolerance rather than the stress tolerance.
                If (Math.Abs(xval - ZENLELIXMaterial.ConcreteShearStrengthReduction) > AllowableSimpleDifference) Then ' 0.01
                    structuralAsset.ConcreteShearStrengthReduction = ZENLELIXMaterial.ConcreteShearStrengthReduction
                End If
            Catch ex As Exception
                AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " compressive strength")
            End Try

        ElseIf structAssetClass = StructuralAssetClass.Metal Then
            Try
                ' Yield and tensile strength share one Try, so an exception on yield also skips
                ' tensile; both are compared against the stress tolerance before writing.
                xval = structuralAsset.MinimumYieldStress
                'check that the imported material is different to the template before importing
                If (Math.Abs(xval - ZENLELIXMaterial.SteelMinimumYieldStress / ToMetricStress) > AllowableProportionDifference) Then '5 'ksi' / ((1MPa/0.000145038ksi)/(1Pascal/0.334554psf))
                    structuralAsset.MinimumYieldStress = ZENLELIXMaterial.SteelMinimumYieldStress / ToMetricStress
                    revitval = structuralAsset.MinimumYieldStress
                    xvalJ = If(revitval <> 0, ZENLELIXMaterial.SteelMinimumYieldStress / ToMetricStress / revitval, ZENLELIXMaterial.SteelMinimumYieldStress / ToMetricStress)
                    If (Math.Abs(xvalJ - 1) > 0.01) Then Messages.Add("Yield Stress")
                End If
                xval = structuralAsset.MinimumTensileStrength
                'check that the imported material is different to the template before importing
                If (Math.Abs(xval - ZENLELIXMaterial.SteelMinimumTensileStrength / ToMetricStress) > AllowableProportionDifference) Then '5 'ksi' / ((1MPa/0.000145038ksi)/(1Pascal/0.334554psf))
                    structuralAsset.MinimumTensileStrength = ZENLELIXMaterial.SteelMinimumTensileStrength / ToMetricStress
                    revitval = structuralAsset.MinimumTensileStrength
                    xvalJ = If(revitval <> 0, ZENLELIXMaterial.SteelMinimumTensileStrength / ToMetricStress / revitval, ZENLELIXMaterial.SteelMinimumTensileStrength / ToMetricStress)
                    If (Math.Abs(xvalJ - 1) > 0.01) Then Messages.Add("Tensile Strength")
                End If

            Catch ex As Exception
                AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " yield stress")
            End Try


        ElseIf structAssetClass = StructuralAssetClass.Generic Then
            ' For Generic assets both strengths are written with no tolerance comparison, and each
            ' has its own Try, so they succeed or fail independently.
            Try
                xval = structuralAsset.MinimumYieldStress
                structuralAsset.MinimumYieldStress = ZENLELIXMaterial.SteelMinimumYieldStress / ToMetricStress
                revitval = structuralAsset.MinimumYieldStress
                xvalJ = If(revitval <> 0, ZENLELIXMaterial.SteelMinimumYieldStress / ToMetricStress / revitval, ZENLELIXMaterial.SteelMinimumYieldStress / ToMetricStress)
                If (Math.Abs(xvalJ - 1) > 0.01) Then Messages.Add("Yield Stress")
            Catch ex As Exception
                AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " yield stress")
            End Try
            Try
                xval = structuralAsset.MinimumTensileStrength
                structuralAsset.MinimumTensileStrength = ZENLELIXMaterial.SteelMinimumTensileStrength / ToMetricStress
                revitval = structuralAsset.MinimumTensileStrength
                xvalJ = If(revitval <> 0, ZENLELIXMaterial.SteelMinimumTensileStrength / ToMetricStress / revitval, ZENLELIXMaterial.SteelMinimumTensileStrength / ToMetricStress)
                If (Math.Abs(xvalJ - 1) > 0.01) Then Messages.Add("Tensile Strength")
            Catch ex As Exception
                AddWarning(ex.Message, mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & "  minimum tensile strength")
            End Try
        End If


        ' One or two mismatches are named in the warning, e.g. "Young's Modulus and Poisson's
        ' Ratio"; three or more are grouped as "mechanical properties". The empty first argument
        ' marks these as read-back mismatches rather than exceptions.
        If (Messages.Count = 1) Then
            AddWarning("", mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " " & Enumerable.First(Messages))
        ElseIf (Messages.Count = 2) Then
            AddWarning("", mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " " & Enumerable.First(Messages) & " and " & Messages(1))
        ElseIf (Messages.Count >= 3) Then
            AddWarning("", mat2.Id.IntegerValue, "Unable to set material " & mat2.Name & " mechanical properties")
        End If

        ' Once a structural asset exists the function returns True regardless of reflectNeeded or
        ' any warnings raised.
        Return True
    End Function

#End Region

#Region "ZenleLix sections"

#Region "import Revit families"

    ''' <summary>
    ''' StatusForm and the Selected*Types dictionaries must be set before this call; the default
    ''' types are Nothing when the model has no frames, which ImportInitialize allows. The column,
    ''' beam and brace dictionaries must not be Nothing; precast slab sections are optional.
    ''' </summary>
    Friend Sub ImportAddZENLELIXSections(ByVal ZENLELIXColumnSections As SortedDictionary(Of String, rvtSection), ByVal ZENLELIXBeamSections As SortedDictionary(Of String, rvtSection), ByVal ZENLELIXBraceSections As SortedDictionary(Of String, rvtSection), ByVal ZENLELIXPrecastSlabSections As SortedDictionary(Of String, rvtSection))

        XMLMainElementAdd("Add-New-FrameSection", "4", 0, Nothing, Nothing)
        Dim counter As Integer = 0
        ' numberSections is the progress denominator shown in the status label, built from the
        ' column, beam and brace dictionary counts.
        Dim numberSections As Integer = ZENLELIXColumnSections.Count + ZENLELIXBeamSections.Count + ZENLELIXBraceSections.Count
        ' counter is passed ByRef so the numbering carries on across the column, beam, brace and
        ' precast passes.
        ImportAddZENLELIXSections(ZENLELIXColumnSections, SelectedColumnTypes, eFRAME.Column, counter, numberSections, defaultColumnType?.Name)
        ' The column type list is re-read right after the column pass, so families loaded during
        ' that pass are included. The framing list is re-read only after beams, braces and precast
        ' slabs, which all use the framing category.
        ProjectColumnFamilyTypes = GetProjectSectionTypes(BuiltInCategory.OST_StructuralColumns)
        ImportAddZENLELIXSections(ZENLELIXBeamSections, SelectedBeamTypes, eFRAME.Beam, counter, numberSections, defaultFramingType?.Name)
        ImportAddZENLELIXSections(ZENLELIXBraceSections, SelectedBraceTypes, eFRAME.Brace, counter, numberSections, defaultFramingType?.Name)
        If ZENLELIXPrecastSlabSections IsNot Nothing Then
            ' Precast slab sections are handled as beams, with their own selection dictionary and
            ' the framing default type.
            ImportAddZENLELIXSections(ZENLELIXPrecastSlabSections, SelectedPrecastSlabBeamTypes, eFRAME.Beam, counter, numberSections, defaultFramingType?.Name)
        End If
        ProjectFramingFamilyTypes = GetProjectSectionTypes(BuiltInCategory.OST_StructuralFraming)
    End Sub


    ''' <summary>
    ''' Find the family type corresponding to the ZenleLix section
    ''' beginning code copied from PromptEdit 4
    ''' </summary>
    ''' <param name="ZENLELIXSections"></param>
    ''' <param name="SelectedTypes"></param>
    ''' <param name="lt"></param>
    ''' <param name="counter"></param>
    ''' <param name="numberSections"></param>
    ''' <param name="defaulttype"></param>
    ''' <remarks></remarks>
    Private Sub ImportAddZENLELIXSections(ByVal ZENLELIXSections As SortedDictionary(Of String, rvtSection), ByVal SelectedTypes As SortedDictionary(Of String, PairStrings), ByVal lt As Integer, ByRef counter As Integer, ByVal numberSections As Integer, ByVal defaulttype As String)
        ' Each section is looked up by name in SelectedTypes; sections with no entry there are
        ' skipped without a warning.
        For Each pair1 As KeyValuePair(Of String, rvtSection) In ZENLELIXSections

            counter += 1
            Try
                ' The status form is refreshed on the first section and then every fifth, e.g. at
                ' 1, 5, 10, 15, so large imports still show progress without redrawing on every
                ' item.
                If counter = 1 Or counter Mod 5 = 0 Then
                    StatusForm.Activate()
                    StatusForm.lbl.Text = "Processing Frame Member Section...(" & Trim(Str(counter)) & "/" & Trim(Str(numberSections)) & ")"
                    StatusForm.Refresh()
                End If

                Dim ZENLELIXSectionName As String = pair1.Key
                Dim ZENLELIXSectionPointer As rvtSection = pair1.Value

                If SelectedTypes.ContainsKey(ZENLELIXSectionName) Then
                    Dim match As PairStrings = SelectedTypes(ZENLELIXSectionName)

                    ' An empty family name in the mapping means no Revit family was chosen, so
                    ' only a warning naming the default type is issued and nothing is loaded.
                    If String.IsNullOrEmpty(match.fName) Then
                        AddWarning("", 0, "Replacing unavailable '" & ZENLELIXSectionName & "' with default  type '" & defaulttype & "'")
                    Else
                        ' The project is searched first; loading is attempted only when the family
                        ' and type are not already present, and then the search is repeated.
                        Dim foundFamilySymbol As FamilySymbol = FindIfSectionExistsInProject(match.fName, match.tName, lt)
                        If foundFamilySymbol Is Nothing Then
                            'have to load the family

                            If Not LoadFamilyNameForMember(lt, match.fName, match.tName) Then
                                ' A failed load warns only for non-parametric sections, since
                                ' parametric ones can still be created below by duplicating a
                                ' type.
                                If ZENLELIXSectionPointer.NumberParameters = 0 Then

                                    ' only give warning is this is an I, T, C, L TUBE etc... section
                                    ' accept user rename of other ZenleLix sections as "preferred project section"
                                    AddWarning("'" & ZENLELIXSectionName & "' unavailable in the Revit Structure project", 0, " add Revit Structure families for ZenleLix section names")
                                End If
                            Else
                                foundFamilySymbol = FindIfSectionExistsInProject(match.fName, match.tName, lt)
                            End If
                        End If

                        Dim tSymbol2 As FamilySymbol
                        ' Parametric sections either get a new type duplicated from the family or
                        ' have their dimensions corrected when an existing type is outside
                        ' tolerance.
                        If (ZENLELIXSectionPointer.NumberParameters > 0) Then
                            'This is a parameteric section -> Create new typename
                            If foundFamilySymbol Is Nothing Then
                                tSymbol2 = AddParametricSection(ZENLELIXSectionPointer, lt)
                            ElseIf Not CheckSectionFamilySymbolDimensions(foundFamilySymbol, ZENLELIXSectionPointer.GetParametricDimensions) Then
                                ModifySectionFamilySymbolDimensions(foundFamilySymbol, ZENLELIXSectionPointer.GetParametricDimensions)
                            End If
                        End If

                        ' make whatever section selected active - ie load on the disk
                        If (foundFamilySymbol IsNot Nothing) AndAlso Not (foundFamilySymbol.IsActive) Then
                            ' Only the symbol found or loaded by name is activated here; symbols
                            ' created by AddParametricSection are activated inside that function.
                            foundFamilySymbol.Activate()
                        End If
                    End If
                End If
            Catch ex As Exception
                ' The catch sits inside the loop, so one failing section is logged and the
                ' remaining sections are still processed.
                AddWarning(ex.Message, 0, " add Revit Structure families for ZenleLix beam section names")
            End Try
        Next
    End Sub

#End Region


    ''' <summary>
    ''' Resolves the family by name within the category implied by lt, then looks for the type
    ''' within that family; the result is Nothing if either step finds nothing.
    ''' </summary>
    Friend Function FindIfSectionExistsInProject(ByVal familyName As String, ByVal typeName As String, ByVal lt As Integer) As FamilySymbol

        Dim cf As Family
        Dim crtSymbol As FamilySymbol

        cf = FindSectionsFamily(familyName, lt)

        crtSymbol = FindIfSymbolExistsInFamily(typeName, cf)

        Return crtSymbol
    End Function


    Private Function FindSectionsFamily(ByVal familyName As String, ByVal lt As Integer) As Family
        ' Only eFRAME.Column maps to the structural column category; beams, braces and any other
        ' value search structural framing.
        Dim cat As BuiltInCategory = If(lt = eFRAME.Column, BuiltInCategory.OST_StructuralColumns, BuiltInCategory.OST_StructuralFraming)
        Dim crtFamilies As List(Of Family)

        crtFamilies = RevitDBUtils.GetFamiliesOfCat(cat)
        For Each crtFamily As Family In crtFamilies
            If crtFamily Is Nothing Then Continue For
            ' Family names pass through ImperialFamilyOrParameterName before the case-insensitive
            ' compare, so the caller's familyName must be given in that mapped form. The first
            ' matching family is returned.
            Dim s1 As String = RevitDBUtils.ImperialFamilyOrParameterName(crtFamily.Name)
            If String.Compare(s1, familyName, True) = 0 Then
                Return crtFamily
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Check if a FamilySymbol with a given name belongs to a given Family.
    ''' beginning code copied from PromptEdit 4
    ''' </summary>
    ''' <param name="InSectionName"></param>
    ''' <param name="cf"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindIfSymbolExistsInFamily(ByVal InSectionName As String, ByVal cf As Family) As FamilySymbol
        Dim tm As Document = pApplication.ActiveUIDocument.Document

        ' A Nothing family, for example when FindSectionsFamily found no match, gives Nothing
        ' rather than an error.
        If (cf Is Nothing) Or (tm Is Nothing) Then Return Nothing
        Dim ids As ISet(Of ElementId) = cf.GetFamilySymbolIds()
        For Each id2 As ElementId In ids
            Dim e2 As Element = tm.GetElement(id2)
            Dim tpID2 As FamilySymbol = TryCast(e2, FamilySymbol)
            ' Both names are trimmed and compared without regard to case, so " W10X12" matches
            ' "w10x12".
            Dim s2 As String = Trim(tpID2.Name)
            If String.Compare(s2, Trim(InSectionName), True) = 0 Then Return tpID2
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Returns whichever FamilySymbol the id set yields first. GetFamilySymbolIds returns a set, so
    ''' no particular type is guaranteed to be "first".
    ''' </summary>
    Private Function GetFirstFamilySymbol(ByVal cf As Family) As FamilySymbol
        Dim tm As Document = pApplication.ActiveUIDocument.Document

        If (cf Is Nothing) Then Return Nothing
        Dim ids As ISet(Of ElementId) = cf.GetFamilySymbolIds()
        For Each id2 As ElementId In ids
            Dim e2 As Element = tm.GetElement(id2)
            Dim tpID2 As FamilySymbol = TryCast(e2, FamilySymbol)
            If (tpID2 IsNot Nothing) Then Return tpID2
        Next

        Return Nothing
    End Function

#End Region

#Region "create parameteric sections"

    ''' <summary>
    ''' Create parameteric column and framing sections.
    ''' beginning code copied from PromptEdit 4
    ''' </summary>
    ''' <param name="Section"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AddParametricSection(ByVal Section As rvtSection, ByVal LineType As Integer) As FamilySymbol
        Dim tSymbol2 As FamilySymbol
        Try

            ' A section with no Type cannot be mapped to a family, so no type is created.
            If (Section.Type = "") Then Return Nothing

            'Insert guckup in British sections to metric ones
            Dim Section_Type_Rev As String = RevitDBUtils.ImperialFamilyOrParameterName(Section.Type)
            Dim cf As Family
            ' The template family is found by the mapped section type in the column or framing
            ' category; without it nothing can be duplicated.
            cf = FindSectionsFamily(Section_Type_Rev, LineType)
            If cf Is Nothing Then Return Nothing


            'Find the first symbol in that family
            Dim ts1 As FamilySymbol
            ' Any existing type in the family serves as the template, because its dimensions are
            ' overwritten immediately after duplication.
            ts1 = GetFirstFamilySymbol(cf) ' first symbol in the family
            If ts1 Is Nothing Then Return Nothing

            'Duplicate preselected  symbol with ZenleLix section name
            tSymbol2 = CType(ts1.Duplicate(Section.Name), FamilySymbol)

            'Modify this ones parameters
            If Not tSymbol2.IsActive Then tSymbol2.Activate()
            ' The duplicate is activated before its dimensions are changed, and it carries the
            ' imported section name so later name lookups in this family can find it.
            ModifySectionFamilySymbolDimensions(tSymbol2, Section.GetParametricDimensions)

        Catch ex As Exception
            AddWarning(ex.Message, 0, "create parameteric Section")
        End Try
        AddParametricSection = Nothing
    End Function

    Private Function CheckSectionFamilySymbolDimensions(ByVal sym As FamilySymbol, ByVal newDimensions As SortedDictionary(Of String, Double)) As Boolean
        ' The tolerance works out to about 0.0104 in the units returned by Parameter.AsDouble.
        Const allowableDifference As Double = 0.5 / 48

        For Each p As Parameter In sym.Parameters
            ' Parameter names are upper-cased and mapped before lookup, so the keys in
            ' newDimensions must use that same upper-case, mapped form to be matched.
            Dim s1 As String = RevitDBUtils.ImperialFamilyOrParameterName(UCase(p.Definition.Name()))
            If String.IsNullOrEmpty(s1) Then Continue For
            ' Parameters with no entry in newDimensions are ignored; the first matched parameter
            ' outside tolerance makes the check fail at once.
            If newDimensions.ContainsKey(s1) AndAlso Math.Abs(p.AsDouble() - newDimensions(s1)) > allowableDifference Then
                Return False
            End If
        Next
        ' True is also returned when no parameter names match at all, so an empty dimensions
        ' dictionary never triggers a resize.
        Return True
    End Function

#End Region


End Module
