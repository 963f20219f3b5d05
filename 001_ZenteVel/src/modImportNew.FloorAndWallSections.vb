' Reads floor and wall section data from an S_AutoDeskModel and pushes thickness, material and
' deck-profile changes into the matching Revit floor and wall types. The Fill routines reduce
' model objects to 1-based, de-duplicated section lists through AddInList. The Import routines
' then look each section name up in AvailableFloorTypes or AvailableWallTypes and edit that type's
' compound structure. Composite decks depend on AvailabledeckProfilesMap:
' ImportGetCSIFloorCompositeDecks adds duplicated profile types to it, keyed by deck parameters,
' and UpdateCompoundStructureLayers looks profiles up there. Material lookups go through
' m_materialsMap, which ImportGetRevitMaterials rebuilds from the document along with several
' grade-keyed maps.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports ZenteVel.ZenleLixXRevitGeom
Imports System.Math
Partial Module modImportNew

    ''' <summary>
    ''' Edits only the thickest layer of the type's compound structure, plus its deck layer when
    ''' composite. It returns True both when nothing needed to change and when the change was
    ''' applied, and False after a validation error or an exception. When composite is True,
    ''' deckParameters must hold entries up to index 5. Wall callers pass False with Nothing, so the
    ''' array is never touched.
    ''' </summary>
    Friend Function UpdateCompoundStructureLayers(ByVal RevitFloorSymbol As HostObjAttributes, ByVal Thickness As Double, ByVal matName As String, ByVal composite As Boolean, ByVal deckParameters() As rvtParameter, ByVal logIt As Boolean) As Boolean
        Try
            Dim matId As ElementId = ElementId.InvalidElementId
            ' An empty name, or a name not in m_materialsMap, leaves matId invalid, and the
            ' material check further down then skips any material change.
            If Not String.IsNullOrEmpty(matName) AndAlso m_materialsMap.ContainsKey(matName) Then
                matId = m_materialsMap(matName).Id
            End If

            Dim cs As CompoundStructure = RevitFloorSymbol.GetCompoundStructure()
            Dim layers As IList(Of CompoundStructureLayer) = cs.GetLayers()
            ' if there are no layers currently in the compound structure, create one
            If layers Is Nothing Then
                ' A structure with no layer list gets one Structure layer at the plain Thickness,
                ' even when composite, and is applied at once without validation or logging.
                Dim layer As New CompoundStructureLayer()
                layer.Function = MaterialFunctionAssignment.Structure
                layer.Width = Thickness
                layer.MaterialId = matId
                layers = New List(Of CompoundStructureLayer)(1)
                layers.Add(layer)
                cs.SetLayers(layers)
                RevitFloorSymbol.SetCompoundStructure(cs)
                Return True
            End If

            ' the thickest layer is the one we always want to (re)set the thickness and the material for
            Dim indexOfThickest As Integer = RevitDBUtils.GetIndexOfThickestLayer(layers)
            Dim thicknessIsSet As Boolean = False
            ' For a composite slab the thickest layer also carries the deck depth. For example,
            ' Thickness 0.33 with deckParameters(2) 0.25 targets 0.58, and an existing 0.585 lies
            ' within the 0.01 tolerance, so it is left alone.
            If (composite) Then
                If Abs(layers(indexOfThickest).Width - (Thickness + deckParameters(2).DValue)) > 0.01 Then
                    layers(indexOfThickest).Width = Thickness + deckParameters(2).DValue
                    thicknessIsSet = True
                End If
            Else
                If Abs(layers(indexOfThickest).Width - Thickness) > 0.01 Then
                    layers(indexOfThickest).Width = Thickness
                    thicknessIsSet = True
                End If

            End If

            Dim materialIsSet As Boolean = False
            If matId <> ElementId.InvalidElementId AndAlso layers(indexOfThickest).MaterialId <> matId Then
                layers(indexOfThickest).MaterialId = matId
                materialIsSet = True
            End If

            ' GetIndexOfDeckLayer runs only for composite slabs; -1 means there is no deck layer
            ' to adjust.
            Dim indexOfDeckLayer As Integer = If(composite, GetIndexOfDeckLayer(layers), -1)
            Dim deckOK As Boolean = True

            Dim deckProfileIsReset As Boolean = False
            If (indexOfDeckLayer <> -1) Then
                ' The four arguments are taken from deck parameters 3, 5, 2 and 4, in that order.
                ' ImportGetCSIFloorCompositeDecks builds its map keys from the same order, so
                ' lookups line up.
                Dim requestedDeckParams = New DeckProfileParameters(deckParameters(3).DValue, deckParameters(5).DValue, deckParameters(2).DValue, deckParameters(4).DValue)
                Dim originalDeckProfileType = DirectCast(GetElementFromRevitID(layers(indexOfDeckLayer).DeckProfileId), FamilySymbol)
                Dim originalDeckParams As New DeckProfileParameters()
                ' The stored profile counts as matching only if it exists,
                ' GetDeckProfileParameters reports complete values, and those values compare equal
                ' to the request.
                Dim originalDeckParamsDefined As Boolean = (originalDeckProfileType IsNot Nothing AndAlso GetDeckProfileParameters(originalDeckProfileType, originalDeckParams))
                Dim deckReqsAlreadySatisfied As Boolean = (originalDeckParamsDefined AndAlso (requestedDeckParams = originalDeckParams))

                If (Not deckReqsAlreadySatisfied) Then
                    ' need a different deck profile...
                    If AvailabledeckProfilesMap.ContainsKey(requestedDeckParams) Then
                        Dim newDeckProfileType As FamilySymbol = AvailabledeckProfilesMap(requestedDeckParams)
                        ' A failure while assigning the new profile id is swallowed, so
                        ' deckProfileIsReset stays False and the other edits still go ahead.
                        Try
                            layers(indexOfDeckLayer).DeckProfileId = newDeckProfileType.Id
                            deckProfileIsReset = True
                        Catch ex As Exception
                        End Try

                        deckOK = cs.IsLayerValid(indexOfDeckLayer, layers(indexOfDeckLayer))
                    End If
                End If
            End If

            ' no material or thickness change
            If (Not thicknessIsSet And Not materialIsSet And Not deckProfileIsReset) Then
                Return True
            End If

            ' set the new layer, check for errors
            cs.SetLayers(layers)
            Dim errors As IDictionary(Of Integer, CompoundStructureError) = Nothing
            Dim errorSchedule As IDictionary(Of Integer, Integer) = Nothing
            ' The structure is revalidated against the active document before it is written back,
            ' so a rejected combination never reaches the type.
            If cs.IsValid(pApplication.ActiveUIDocument.Document, errors, errorSchedule) Then
                RevitFloorSymbol.SetCompoundStructure(cs)
            Else
                If errors.Count > 0 Then
                    ' Only the first dictionary entry is reported. The Select turns the known
                    ' error kinds into a phrase for the warning text, and any other kind gives an
                    ' empty explanation.
                    Dim mostSerious As CompoundStructureError = errors.First().Value
                    Dim explanation As String
                    Select Case mostSerious
                        Case CompoundStructureError.CoreTooThin
                            explanation = "because the core is too thin"
                        Case CompoundStructureError.InvalidMaterialId
                            explanation = "due to invalid material id"
                        Case CompoundStructureError.InvalidDeckProfileId
                            explanation = "due to invalid deck profile id"
                        Case CompoundStructureError.MembraneTooThick
                            explanation = "due to membrane too thick"
                        Case CompoundStructureError.NonMembraneTooThin
                            explanation = "because a non membrane too thin"
                        Case CompoundStructureError.OuterLayerTooThin
                            explanation = "because the outer layer is too thin"
                        Case CompoundStructureError.ZeroWidthLayer
                            explanation = "because layer thickness can't be zero"
                        Case Else
                            explanation = ""
                    End Select
                    AddWarning(explanation, RevitFloorSymbol.Id.IntegerValue, "Unable to set compound object layers ")
                    Return False
                End If
            End If
            ' If validation fails but errors is empty, the structure is not written back, yet
            ' execution still reaches the logging steps and returns True.
            If (Not logIt) Then
                Return True
            End If
            ' Each kind of change gets its own log entry, so one call can log up to three.
            If (materialIsSet) Then
                LogChange("Redefined layers material for " & RevitFloorSymbol.Name, RevitFloorSymbol.Id, "")
            End If
            If (deckProfileIsReset) Then
                LogChange("Redefined layers deck profile for " & RevitFloorSymbol.Name, RevitFloorSymbol.Id, "")
            End If


            If (thicknessIsSet) Then
                LogChange("Redefined layers thickness for " & RevitFloorSymbol.Name, RevitFloorSymbol.Id, "")
            End If

        Catch ex As Exception
            AddWarning(ex.Message, RevitFloorSymbol.Id.IntegerValue, "Unable to set compound object layers ")
            Return False
        End Try

        Return True
    End Function

    Private Function GetElementFromRevitID(ByVal inId As ElementId) As Element
        ' Resolves against the document of the active UI document, so it works only while a
        ' document is open.
        Return pApplication.ActiveUIDocument.Document.GetElement(inId)
    End Function

 
    ''' <summary>
    ''' Fills answer from the "hr", "rr", "wr" and "Sr" parameters of the profile type. Fields with
    ''' no matching parameter keep whatever the caller passed in, and a parameter whose AsDouble
    ''' throws is skipped. The result is True only when Height, Width and Spacing are all nonzero;
    ''' Radius is not checked.
    ''' </summary>
    Private Function GetDeckProfileParameters(ByVal deckProfile As FamilySymbol, ByRef answer As DeckProfileParameters) As Boolean
        Dim paramName As String
        For Each param As Parameter In deckProfile.Parameters
            paramName = param.Definition.Name

            Try
                Select Case paramName
                    Case "hr"
                        answer.Height = param.AsDouble()
                    Case "rr"
                        answer.Radius = param.AsDouble()
                    Case "wr"
                        answer.Width = param.AsDouble()

                    Case "Sr"
                        answer.Spacing = param.AsDouble()
                End Select

            Catch ex As Exception

            End Try
        Next

        If (answer.Height = 0.0) OrElse (answer.Width = 0.0) OrElse (answer.Spacing = 0.0) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Collects the distinct floor section names, records each in ZENLELIXFloorSectionXRefrence
    ''' (name to itself, case-insensitive), and updates a floor type only when the thickness is
    ''' positive and a type with that exact name exists.
    ''' </summary>
    Friend Sub ImportGetCSIFloorSections(ByVal AutodeskModel As S_AutoDeskModel, ByVal logIt As Boolean)
        Dim TotSectionName As Integer
        Dim ETABSSectionNameList() As String = Nothing
        Dim MatNames() As String = Nothing
        Dim Thicknesses() As Double = Nothing
        Dim ETABSSectionList() As rvtSection = Nothing
        FillETABSSectionNameFloor(AutodeskModel, TotSectionName, ETABSSectionNameList, ETABSSectionList, MatNames, Thicknesses)
        ZENLELIXFloorSectionXRefrence = New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim i As Integer
        For i = 1 To TotSectionName
            Dim sectionName As String = ETABSSectionNameList(i)

            ' The Try sits inside the loop, so a failure on one section is logged as a warning and
            ' the remaining sections are still processed.
            Try
                ZENLELIXFloorSectionXRefrence(sectionName) = sectionName
                'find the revit family for this csi section name
                If Thicknesses(i) > 0.0 And AvailableFloorTypes.ContainsKey(sectionName) Then
                    UpdateOneFloorSection(AvailableFloorTypes(sectionName), ETABSSectionList(i), MatNames(i), Thicknesses(i), logIt)
                End If
            Catch ex As Exception
                AddWarning(ex.Message, 0, "identify Revit Structure families for CSi floor section name " & sectionName)
            End Try
        Next


    End Sub

    ''' <summary>
    ''' Creates a deck profile type for every distinct parameter set that floors request and the map
    ''' does not yet hold. New types are made by duplicating an existing profile, so nothing can be
    ''' created when the map starts empty.
    ''' </summary>
    Friend Sub ImportGetCSIFloorCompositeDecks(ByVal AutoDeskModel As S_AutoDeskModel)
        Dim i As Integer


        If (AvailabledeckProfilesMap.Count = 0) Then Exit Sub

        Dim deckCopyuid As Integer = 0
        For i = 1 To AutoDeskModel.NumberRevitFloors
            ' Openings are skipped, as are sections without exactly six parameters, because the
            ' deck values are read from parameters 2 through 5.
            If (AutoDeskModel.RevitFloors(i).IsOpening OrElse AutoDeskModel.RevitFloors(i).Section.NumberParameters <> 6) Then Continue For
            Try
                ' Uses the same rule as FillETABSSectionNameFloor for choosing the section name,
                ' so the new profile is named after the same base name.
                Dim hasAttributes As Boolean = EXRFileVersionNumber > 3 Or AutoDeskModel.FloorAreaObjectNo(i) > 0

                Dim baseName As String = AutoDeskModel.RevitFloors(i).Section(hasAttributes)
                Dim valleyOverRidge As Double = AutoDeskModel.RevitFloors(i).Section.Parameters(3).DValue
                Dim pvc As Double = AutoDeskModel.RevitFloors(i).Section.Parameters(5).DValue
                Dim rib As Double = AutoDeskModel.RevitFloors(i).Section.Parameters(2).DValue
                Dim Wt As Double = AutoDeskModel.RevitFloors(i).Section.Parameters(4).DValue

                Dim requestedDeckParams = New DeckProfileParameters(valleyOverRidge, pvc, rib, Wt)

                ' Once a profile has been added further down, later floors with the same parameter
                ' set land here and reuse it instead of duplicating again.
                If (AvailabledeckProfilesMap.ContainsKey(requestedDeckParams)) Then Continue For

                'need to create one....grab one from the map...it doesn't matter which one as the parameters get replaced
                Dim ot = AvailabledeckProfilesMap.Values.First()
                Dim otName = ot.Name

                Dim newDeckTypeName = baseName & " DECK"
                ' A failed duplication, or a result that is not a FamilySymbol, skips this floor.
                ' An exception, such as a name clash, is turned into a warning by the outer Try.
                Dim newDeck As FamilySymbol = TryCast(ot.Duplicate(newDeckTypeName), FamilySymbol)
                If (newDeck Is Nothing) Then Continue For

                'now stuff this guy with the appropriate deck parameters
                For Each param As Parameter In newDeck.Parameters
                    Dim paramName = param.Definition.Name

                    Try
                        ' Writes rib to "hr", the parameter-3 value to "rr", the parameter-5 value
                        ' to "wr" and the parameter-4 value to "Sr". A parameter that rejects its
                        ' value is skipped silently.
                        Select Case paramName
                            Case "hr"
                                param.Set(rib)
                            Case "rr"
                                param.Set(valleyOverRidge)
                            Case "wr"
                                param.Set(pvc)

                            Case "Sr"
                                param.Set(Wt)
                        End Select

                    Catch ex As Exception

                    End Try
                Next
                ' The map key is the requested parameter set, not the values read back from the
                ' new type.
                AvailabledeckProfilesMap(requestedDeckParams) = newDeck

            Catch ex As Exception
                AddWarning(ex.Message, 0, "create Revit Structure deck profiles for CSi decks sections")
            End Try
        Next
        ' Regenerating once after the loop makes the new types' parameter values current before
        ' later code reads them.
        pApplication.ActiveUIDocument.Document.Regenerate()

    End Sub

    ''' <summary>
    ''' Produces 1-based parallel arrays of distinct wall section names, sections, material names
    ''' and thicknesses. Where several walls share a name, the first wall's section, material and
    ''' thickness win, because AddInList ignores later duplicates.
    ''' </summary>
    Private Sub FillETABSSectionNameWalls(ByVal AutoDeskModel As S_AutoDeskModel, ByRef TotEtabsSectionNames As Integer, ByRef EtabsSectionNames() As String, ByRef ETABSSections() As rvtSection, ByRef MatNames() As String, ByRef Thicknesses() As Double)
        Dim i As Integer, rvtSectionName As String, WallSectionName As String, matno As Integer, matName As String


        TotEtabsSectionNames = 0 ' actually there are none
        ' The four arrays start with indices 0 to 100; AddInList grows them when more distinct
        ' names arrive.
        ReDim EtabsSectionNames(100)
        ReDim ETABSSections(100)
        ReDim MatNames(100)
        ReDim Thicknesses(100)
        For i = 1 To AutoDeskModel.NumberRevitWalls
            If (AutoDeskModel.RevitWalls(i).isOpeningProp) Then
                Continue For
            End If
            rvtSectionName = ""
            If AutoDeskModel.RevitWalls(i).Section.NumberParameters >= 1 Then
                rvtSectionName = AutoDeskModel.RevitWalls(i).Section.Parameters(1).SValue
            End If
            Dim autoDeskSectionName As String = AutoDeskModel.RevitWalls(i).Section.Name
            ' In Visual Basic a Nothing SValue compares equal to "", so it also falls back to the
            ' section's Name. Only a Nothing Name then reaches the "Unnamed" default.
            If rvtSectionName = "" Then
                WallSectionName = autoDeskSectionName
            Else
                WallSectionName = rvtSectionName
            End If
            If WallSectionName Is Nothing Then
                WallSectionName = "Unnamed"
            End If
            ' The larger of the wall's and the section's material numbers is used. It must lie in
            ' 1 to NumberRevitMaterials, otherwise the material name stays empty.
            matno = Math.Max(AutoDeskModel.RevitWalls(i).MatNo, AutoDeskModel.RevitWalls(i).Section.MatNo)
            matName = ""
            If matno > 0 AndAlso matno <= AutoDeskModel.NumberRevitMaterials Then
                matName = AutoDeskModel.RevitMaterials(matno).MaterialName

            End If


            AddInList(WallSectionName, AutoDeskModel.RevitWalls(i).Section, matName, AutoDeskModel.RevitWalls(i).Thickness, TotEtabsSectionNames, EtabsSectionNames, ETABSSections, MatNames, Thicknesses)
        Next i
    End Sub

    ''' <summary>
    ''' Works like the wall version, but skips openings and reimported Revit precast beam slabs. The
    ''' section name comes from the section's default indexed member, selected by hasAttributes.
    ''' </summary>
    Private Sub FillETABSSectionNameFloor(ByVal AutodeskModel As S_AutoDeskModel, ByRef TotEtabsSectionNames As Integer, ByRef EtabsSectionNames() As String, ByRef ETABSSections() As rvtSection, ByRef matNames() As String, ByRef Thicknesses() As Double)
        Dim i As Integer, rvtSectionName As String, floorSectionName As String

        Dim matNo As Integer
        Dim matName As String
        TotEtabsSectionNames = 0 ' actually there are none
        ReDim EtabsSectionNames(100)
        ReDim ETABSSections(100)
        ReDim matNames(100)
        ReDim Thicknesses(100)
        For i = 1 To AutodeskModel.NumberRevitFloors
            If AutodeskModel.RevitFloors(i).IsOpening Then
                ' Jumping to Floor20 just ends this iteration, the same effect as Continue For.
                GoTo Floor20
            End If

            'Can't reimport picking up Revit precast beam slab
            If (IsReimportedRevitPrecastBeamSlab(AutodeskModel, AutodeskModel.RevitFloors(i).GUIDS.RevitGUID)) Then
                Continue For
            End If


            matNo = Math.Max(AutodeskModel.RevitFloors(i).MatNo, AutodeskModel.RevitFloors(i).Section.MatNo)
            matName = ""
            If matNo > 0 AndAlso matNo <= AutodeskModel.NumberRevitMaterials Then
                matName = AutodeskModel.RevitMaterials(matNo).MaterialName

            End If

            ' Uses `Or`, so both operands are always evaluated and FloorAreaObjectNo(i) is read
            ' even when the file version alone decides the result.
            Dim hasAttributes As Boolean = EXRFileVersionNumber > 3 Or AutodeskModel.FloorAreaObjectNo(i) > 0
            rvtSectionName = AutodeskModel.RevitFloors(i).Section(hasAttributes)
            floorSectionName = rvtSectionName

            AddInList(floorSectionName, AutodeskModel.RevitFloors(i).Section, matName, AutodeskModel.RevitFloors(i).Thickness, TotEtabsSectionNames, EtabsSectionNames, ETABSSections, matNames, Thicknesses)
Floor20:
        Next
    End Sub

    ''' <summary>
    ''' Appends one entry to the four parallel 1-based arrays unless InName is already among the
    ''' first Tot names. Growth example: starting from ReDim 100, the 101st distinct name finds
    ''' UBound 100 &lt; 101 and grows all arrays to 201 while keeping their contents.
    ''' </summary>
    Private Sub AddInList(ByVal InName As String, ByVal InSection As rvtSection, ByVal matName As String, ByVal InThickness As Double, _
              ByRef Tot As Integer, ByRef List() As String, ByRef Sections() As rvtSection, ByRef matNames() As String, ByRef Thicknesses() As Double)
        Dim i As Integer
        For i = 1 To Tot
            If InName = List(i) Then Exit Sub
        Next i
        Tot = Tot + 1
        If UBound(List) < Tot Then


            ReDim Preserve List(Tot + 100)
            ReDim Preserve Sections(Tot + 100)
            ReDim Preserve matNames(Tot + 100)
            ReDim Preserve Thicknesses(Tot + 100)


        End If
        List(Tot) = InName
        Sections(Tot) = InSection
        matNames(Tot) = matName
        Thicknesses(Tot) = InThickness


    End Sub

 
    ''' <summary>
    ''' Unlike the floor routine, the whole loop sits in one Try, so an exception stops every
    ''' remaining wall section. A wall type is updated only when the thickness is positive, a
    ''' material name is present and a type with that exact name exists.
    ''' </summary>
    Friend Sub ImportGetCSIWallSections(ByVal AutoDeskModel As S_AutoDeskModel, ByVal logIt As Boolean)
        Try
            Dim TotSectionName As Integer
            Dim ETABSSectionNameList() As String = Nothing
            Dim ETABSSectionList() As rvtSection = Nothing
            Dim MatNames() As String = Nothing
            Dim Thicknesses() As Double = Nothing
            FillETABSSectionNameWalls(AutoDeskModel, TotSectionName, ETABSSectionNameList, ETABSSectionList, MatNames, Thicknesses)
            ZENLELIXWallSectionXRefrence = New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim i As Integer
            For i = 1 To TotSectionName
                Dim sectionName = ETABSSectionNameList(i)
                ZENLELIXWallSectionXRefrence(sectionName) = ETABSSectionNameList(i)
                'find the revit family for this csi section name
                Dim rvtMaterialName = MatNames(i)
                If Thicknesses(i) > 0.0 And (Not String.IsNullOrEmpty(rvtMaterialName)) And AvailableWallTypes.ContainsKey(sectionName) Then
                    ' Passing composite False with Nothing for the deck parameters means only the
                    ' thickness and material of the thickest layer can change.
                    UpdateCompoundStructureLayers(AvailableWallTypes(sectionName), Thicknesses(i), rvtMaterialName, False, Nothing, logIt)
                End If
            Next
        Catch ex As Exception
            AddWarning(ex.Message, 0, "identify Revit Structure wall types for CSi wall section names")
        End Try

    End Sub

  

#Region "Materials read and processing"


  
    ''' <summary>
    ''' Rebuilds every material map from the current document and always returns True. All maps are
    ''' cleared first so repeated imports do not keep stale entries. Each material goes into
    ''' m_materialsMap, but only those with a property set and a structural asset reach the
    ''' structural and grade maps.
    ''' </summary>
    Private Function ImportGetRevitMaterials() As Boolean

        m_materialsMap.Clear()
        m_structuralMaterialsMap.Clear()
        m_concreteMaterialsByIdMap.Clear()
        m_concreteMaterialsByGradeMap.Clear()
        m_steelMaterialsByGradeMap.Clear()
        m_woodMaterialsByEMap.Clear()
        m_otherMaterialsByEMap.Clear()
        m_materialPropertySets.Clear()

        'materials
        Dim pset_ids As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(PropertySetElement), False)
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        For Each id As ElementId In pset_ids

            Dim dElem As Element
            dElem = doc.GetElement(id)
            Dim propElem As PropertySetElement
            propElem = TryCast(dElem, PropertySetElement)

            If propElem IsNot Nothing Then
                m_materialPropertySets(propElem.Name) = propElem
            End If

        Next

        Dim material_ids As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Material), False)

        For Each id As ElementId In material_ids
            Dim dElem As Element
            dElem = doc.GetElement(id)

            Dim material As Material
            material = TryCast(dElem, Material)


            If material Is Nothing Then
                Continue For
            End If

            Try
                ' The name maps keep the last material seen for each name.
                m_materialsMap(material.Name) = material
                Dim propElem As PropertySetElement = modExport.RetrieveMaterialPropertySetElement(material)

                If propElem Is Nothing Then
                    Continue For
                End If

                Dim asset As StructuralAsset = propElem.GetStructuralAsset()

                If asset Is Nothing Then
                    Continue For
                End If

                Dim matClass As StructuralAssetClass = asset.StructuralAssetClass

                m_structuralMaterialsMap(material.Name) = material
                m_materialPropertySets(propElem.Name) = propElem

                Select Case matClass
                    Case StructuralAssetClass.Concrete
                        Dim fcPrime As Double = asset.ConcreteCompression
                        ' A zero strength or zero modulus leaves the material out of the grade
                        ' map, so it cannot be chosen by grade. Materials that share a grade value
                        ' overwrite one another, and the last one read wins.
                        If fcPrime = 0.0 Then
                            Continue For
                        End If

                        m_concreteMaterialsByIdMap(id.IntegerValue) = material
                        m_concreteMaterialsByGradeMap(fcPrime) = material

                    Case StructuralAssetClass.Metal
                        Dim fcPrime As Double = asset.MinimumYieldStress
                        If fcPrime = 0.0 Then
                            Continue For
                        End If
                        m_steelMaterialsByGradeMap(fcPrime) = material

                    Case StructuralAssetClass.Wood
                        ' Wood and other classes are keyed by the first component of the Young's
                        ' modulus vector.
                        Dim fcPrime As XYZ = asset.YoungModulus
                        If fcPrime(0) = 0.0 Then
                            Continue For
                        End If
                        m_woodMaterialsByEMap(fcPrime(0)) = material

                    Case Else
                        Dim fcPrime As XYZ = asset.YoungModulus
                        If fcPrime(0) = 0.0 Then
                            Continue For
                        End If
                        m_otherMaterialsByEMap(fcPrime(0)) = material
                End Select

            Catch ex As Exception
                ' A failure while classifying one material becomes a warning tagged with its id,
                ' and the loop moves on to the next material.
                AddWarning(ex.Message, material.Id.IntegerValue, "sort Revit materials")
            End Try
        Next

        Return True

    End Function


    ''' <summary>
    ''' Follows the material's structural asset id to its PropertySetElement and hands that to the
    ''' overload below. For a null material or an invalid asset id, returning Nothing yields the
    ''' default (zero) value of StructuralAssetClass.
    ''' </summary>
    Friend Function GetMaterialType(ByVal material As Material) As StructuralAssetClass
        If material Is Nothing Then
            Return Nothing
        End If

        If material.StructuralAssetId = ElementId.InvalidElementId Then
            Return Nothing
        End If

        Dim propElem As PropertySetElement = TryCast(pApplication.ActiveUIDocument.Document.GetElement(material.StructuralAssetId), PropertySetElement)

        Return GetMaterialType(propElem)

    End Function



    ''' <summary>
    ''' Reads the PROPERTY_SET_ASSET_CLASS integer and casts it to StructuralAssetClass. A null
    ''' element or a missing parameter returns the enum's default (zero) value.
    ''' </summary>
    Friend Function GetMaterialType(ByVal propElem As PropertySetElement) As StructuralAssetClass
        If propElem Is Nothing Then
            Return Nothing
        End If

        Dim param As Parameter = propElem.Parameter(BuiltInParameter.PROPERTY_SET_ASSET_CLASS)

        If param IsNot Nothing Then
            Return CType(param.AsInteger(), StructuralAssetClass)
        End If

        Return Nothing

    End Function

#End Region
End Module
