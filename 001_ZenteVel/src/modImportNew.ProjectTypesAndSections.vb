' Reads the active Revit document's load cases, load natures, load combinations and trusses into
' module-level collections keyed by name. It then resolves each imported line section and each
' precast slab beam section to a Revit family and type, in three steps: an exact name match, then
' adding the section as a type of a parametric family loaded from file, then a looser substring
' match. The chosen pairs are written into the Selected*Types dictionaries. Truss detection reads
' AllTrussesList, so GetProjectTrusses must run before ImportGetZENLELIXSections. Otherwise no
' line is treated as a truss member. The remaining functions compare existing floor and wall types
' with imported data by thickest-layer material, thickness within 1/8 inch and, for decks, profile
' parameters.
Option Strict Off
Option Explicit On

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure

Partial Friend Module modImportNew

    ''' <summary>
    ''' Rebuilds both name-keyed maps from scratch, so entries from an earlier project or run do not
    ''' survive.
    ''' </summary>
    Private Sub GetProjectLoadCases()
        m_loadNatureIds.Clear()
        m_LoadCaseIds.Clear()

        Dim ids As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(LoadCase), False)
        Dim rvtDoc As Document = pApplication.ActiveUIDocument.Document
        For Each id As ElementId In ids
            Dim elem As Element = rvtDoc.GetElement(id)
            Dim LoadCase As LoadCase = TryCast(elem, LoadCase)
            ' Unnamed load cases are skipped because the name is the dictionary key.
            If IsNothing(LoadCase) Or String.IsNullOrEmpty(LoadCase.Name) Then
                Continue For
            End If
            ' Assigning through the indexer means a later load case with a duplicate name
            ' overwrites the earlier id instead of throwing.
            m_LoadCaseIds(LoadCase.Name) = id
            Dim loadNatureId As ElementId = LoadCase.NatureId
            ' A load case with no nature adds nothing to m_loadNatureIds.
            If loadNatureId <> ElementId.InvalidElementId Then
                Dim natureElem As Element = rvtDoc.GetElement(loadNatureId)
                Dim nature As LoadNature = TryCast(natureElem, LoadNature)
                If Not IsNothing(natureElem) AndAlso Not String.IsNullOrEmpty(natureElem.Name) Then
                    ' Several load cases sharing one nature rewrite the same entry with the same
                    ' id, so each nature appears once.
                    m_loadNatureIds(natureElem.Name) = loadNatureId
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Stores the LoadCombination objects themselves, keyed by name; with duplicate names, the last
    ''' one enumerated wins.
    ''' </summary>
    Private Sub GetProjectLoadCombinations()
        m_LoadCombinations.Clear()

        Dim ids As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(LoadCombination), False)
        Dim rvtDoc As Document = pApplication.ActiveUIDocument.Document
        For Each id As ElementId In ids
            Dim elem As Element = rvtDoc.GetElement(id)
            Dim LoadCombination As LoadCombination = TryCast(elem, LoadCombination)
            If Not IsNothing(LoadCombination) AndAlso Not String.IsNullOrEmpty(LoadCombination.Name) Then
                m_LoadCombinations(LoadCombination.Name) = LoadCombination
            End If
        Next
    End Sub


    ''' <summary>
    ''' Fills AllTrussesList, which is the only source IsATrussMember consults.
    ''' </summary>
    Private Sub GetProjectTrusses()
        AllTrussesList.Clear()

        Dim ids As ICollection(Of ElementId) = RevitDBUtils.GetElementsOfClass(GetType(Truss), False)
        Dim rvtDoc As Document = pApplication.ActiveUIDocument.Document
        For Each id As ElementId In ids
            Dim elem As Element = rvtDoc.GetElement(id)
            Dim oneTruss As Truss = TryCast(elem, Truss)
            If IsNothing(oneTruss) Then
                Continue For
            End If
            AllTrussesList.Add(oneTruss)
        Next
    End Sub


    ''' <summary>
    ''' Returns True when any project truss reports the element as a member with a valid host truss
    ''' id. If AllTrussesList was never created, the answer is False; if it is empty, the loop finds
    ''' nothing and the answer is also False.
    ''' </summary>
    Friend Function IsATrussMember(elemId As ElementId) As Boolean
        If AllTrussesList Is Nothing Then Return False
        For Each oneTruss As Truss In AllTrussesList
            Dim memberInfo As TrussMemberInfo = oneTruss.GetTrussMemberInfo(elemId)
            If Not IsNothing(memberInfo) Then
                If memberInfo.hostTrussId <> ElementId.InvalidElementId Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds, per family name, the sorted set of section names that need a parametric family:
    ''' column lines go to the column map, and every other line type goes to the framing map. Floors
    ''' recognised as reimported precast beam slabs are also added to the framing map. Any exception
    ''' on one entry is swallowed, so the loop always moves on to the next item.
    ''' </summary>
    Private Sub SetRequiredParametricFamilyNames(AutodeskModel As modVer3.S_AutoDeskModel)
        ParametricColumnFamilyNamesInUse.Clear()
        ParametricFramingFamilyNamesInUse.Clear()

        'need to collect required parametric family names, eventually loading them and making them known as families available in the Autodesk RvtModel
        For i As Integer = 1 To AutodeskModel.NumberRevitLines
            Try
                ' The family key comes from the same ImperialFamilyOrParameterName conversion that
                ' ImportGetZENLELIXSections applies, so keys in both places agree.
                Dim zenlelixType As String = RevitDBUtils.ImperialFamilyOrParameterName(AutodeskModel.RevitLines(i).Section.Type)
                Dim zenlelixSection As String = AutodeskModel.RevitLines(i).Section.Name
                Dim parametric As Boolean = AutodeskModel.RevitLines(i).Section.isParametric

                If Not parametric Then
                    Continue For
                End If
                Dim lType As Integer = AutodeskModel.RevitLines(i).LineType
                Select Case lType
                    Case eFRAME.Column
                        ' An existing family gains the section name; SortedSet ignores a name it
                        ' already holds, so repeated sections are stored once.
                        If ParametricColumnFamilyNamesInUse.ContainsKey(zenlelixType) Then
                            ParametricColumnFamilyNamesInUse(zenlelixType).Add(zenlelixSection)
                        Else
                            ParametricColumnFamilyNamesInUse(zenlelixType) = New SortedSet(Of String) From {zenlelixSection}
                        End If
                    Case Else
                        If ParametricFramingFamilyNamesInUse.ContainsKey(zenlelixType) Then
                            ParametricFramingFamilyNamesInUse(zenlelixType).Add(zenlelixSection)
                        Else
                            ParametricFramingFamilyNamesInUse(zenlelixType) = New SortedSet(Of String) From {zenlelixSection}
                        End If
                End Select

            Catch ex As Exception

            End Try
        Next

        For i As Integer = 1 To AutodeskModel.NumberRevitFloors
            Try
                If Not IsReimportedRevitPrecastBeamSlab(AutodeskModel, AutodeskModel.RevitFloors(i).GUIDS.RevitGUID) Then
                    Continue For
                End If
                Dim zenlelixType As String = RevitDBUtils.ImperialFamilyOrParameterName(AutodeskModel.RevitFloors(i).Section.Type)
                Dim zenlelixSection As String = AutodeskModel.RevitFloors(i).Section.Name
                ' Floors count as parametric when they carry at least one parameter and a
                ' non-empty type name, unlike lines, which rely on the isParametric flag.
                Dim parametric As Boolean = AutodeskModel.RevitFloors(i).Section.NumberParameters > 0 AndAlso Not String.IsNullOrEmpty(zenlelixType)
                If parametric Then
                    If ParametricFramingFamilyNamesInUse.ContainsKey(zenlelixType) Then
                        ParametricFramingFamilyNamesInUse(zenlelixType).Add(zenlelixSection)
                    Else
                        ParametricFramingFamilyNamesInUse(zenlelixType) = New SortedSet(Of String) From {zenlelixSection}
                    End If
                End If

            Catch ex As Exception

            End Try
        Next


    End Sub


    ''' <summary>
    ''' Walks the model's 1-based line list and files each section under column, beam or brace by
    ''' line type; only the first line carrying a section name in each bucket is resolved. Per
    ''' section, the order is: exact or UB/UC-rewritten match in the available types, then a
    ''' parametric type if the section is parametric, then a loose contains match. A failure stores
    ''' an empty PairStrings("", ""). Exceptions become warnings, and the loop continues with the
    ''' next line.
    ''' </summary>
    Friend Sub ImportGetZENLELIXSections(AutodeskModel As modVer3.S_AutoDeskModel, ZENLELIXColumnSections As SortedDictionary(Of String, modVer3.rvtSection),
                                    ZENLELIXBeamSections As SortedDictionary(Of String, modVer3.rvtSection), ZENLELIXBraceSections As SortedDictionary(Of String, modVer3.rvtSection),
                                    ZENLELIXPrecastSlabBeamSections As SortedDictionary(Of String, modVer3.rvtSection))
        Dim beamSectionName As String


        ' Only the Selected dictionaries are cleared; the ZENLELIX dictionaries belong to the
        ' caller. Any name they already hold is skipped below and gets no Selected entry.
        SelectedColumnTypes.Clear()
        SelectedBeamTypes.Clear()
        SelectedBraceTypes.Clear()
        SelectedPrecastSlabBeamTypes.Clear()

        Dim familyName, actualTypeName, beamFamilyName, braceFamilyName As String
        'need to collect required parametric family names, eventually loading them and making them known as families available in the Autodesk RvtModel
        For i As Integer = 1 To AutodeskModel.NumberRevitLines
            Try
                ' The section name is trimmed here, so names differing only in outer spaces share
                ' one key.
                Dim zenlelixSection As String = Trim(AutodeskModel.RevitLines(i).Section.Name)
                Dim zenlelixType As String = RevitDBUtils.ImperialFamilyOrParameterName(AutodeskModel.RevitLines(i).Section.Type)
                Dim parametric As Boolean = AutodeskModel.RevitLines(i).Section.isParametric

                Dim lType As Integer = AutodeskModel.RevitLines(i).LineType
                ' This depends on AllTrussesList having been filled; truss members then take the
                ' brace path and land in ZENLELIXBraceSections and SelectedBraceTypes.
                If IsReimportedRevitTrussMember(AutodeskModel.RevitLines(i).GUIDS.RevitGUID) Then
                    lType = eFRAME.Brace ' temporarily treat Truss MEMbers like Braces
                End If
                ' Line types other than Column, Beam and Brace match no case and are left
                ' unresolved.
                Select Case lType
                    Case eFRAME.Column
                        If Not ZENLELIXColumnSections.ContainsKey(zenlelixSection) Then
                            ZENLELIXColumnSections(zenlelixSection) = AutodeskModel.RevitLines(i).Section

                            actualTypeName = Nothing
                            ' Exact mode accepts case-insensitive equality, or the UB/UC
                            ' reordering; actualTypeName receives the Revit spelling of the type.
                            familyName = GetFamilyFromSectionName(AvailableColumnTypes, zenlelixSection, True, actualTypeName)
                            If Not IsNothing(familyName) Then
                                SelectedColumnTypes(zenlelixSection) = New PairStrings(familyName, actualTypeName)
                            ElseIf parametric Then
                                'we can create a parametric family to hold the new column or framing section
                                ' need name of the basic type to help us find the preexisting parametric family
                                familyName = GetParametricTypeCapitalization(zenlelixType, AvailableColumnTypes)
                                ' On success, the section name itself has just been added as a
                                ' type of familyName, so the section name is also the type name in
                                ' the pair.
                                If AddParametricTypeToAvailableTypes(familyName, zenlelixSection, eFRAME.Column, AvailableColumnTypes) Then
                                    SelectedColumnTypes(zenlelixSection) = New PairStrings(familyName, zenlelixSection)
                                Else
                                    ' An empty pair marks a section that has no usable Revit type.
                                    SelectedColumnTypes(zenlelixSection) = New PairStrings("", "")
                                End If
                            Else
                                ' This fallback runs only for non-parametric sections, and accepts
                                ' a Revit type name that contains the section name.
                                familyName = GetFamilyFromSectionName(AvailableColumnTypes, zenlelixSection, False, actualTypeName)
                                If Not IsNothing(familyName) Then
                                    SelectedColumnTypes(zenlelixSection) = New PairStrings(familyName, actualTypeName)
                                Else
                                    SelectedColumnTypes(zenlelixSection) = New PairStrings("", "")
                                End If
                            End If
                        End If
                    Case eFRAME.Beam
                        If Not ZENLELIXBeamSections.ContainsKey(zenlelixSection) Then
                            ZENLELIXBeamSections(zenlelixSection) = AutodeskModel.RevitLines(i).Section

                            actualTypeName = Nothing
                            ' Beams and braces both search AvailableFramingTypes. A parametric
                            ' type added for a brace can therefore match a beam of the same name
                            ' exactly, and the reverse also holds.
                            beamFamilyName = GetFamilyFromSectionName(AvailableFramingTypes, zenlelixSection, True, actualTypeName)
                            If Not IsNothing(beamFamilyName) Then
                                SelectedBeamTypes(zenlelixSection) = New PairStrings(beamFamilyName, actualTypeName)
                            ElseIf parametric Then
                                beamFamilyName = GetParametricTypeCapitalization(zenlelixType, AvailableFramingTypes)
                                If AddParametricTypeToAvailableTypes(beamFamilyName, zenlelixSection, eFRAME.Beam, AvailableFramingTypes) Then
                                    SelectedBeamTypes(zenlelixSection) = New PairStrings(beamFamilyName, zenlelixSection)
                                Else
                                    SelectedBeamTypes(zenlelixSection) = New PairStrings("", "")
                                End If
                            Else
                                beamFamilyName = GetFamilyFromSectionName(AvailableFramingTypes, zenlelixSection, False, actualTypeName)
                                If Not IsNothing(beamFamilyName) Then
                                    SelectedBeamTypes(zenlelixSection) = New PairStrings(beamFamilyName, actualTypeName)
                                Else
                                    SelectedBeamTypes(zenlelixSection) = New PairStrings("", "")
                                End If

                            End If

                        End If
                    Case eFRAME.Brace
                        If Not ZENLELIXBraceSections.ContainsKey(zenlelixSection) Then
                            ZENLELIXBraceSections(zenlelixSection) = AutodeskModel.RevitLines(i).Section

                            Dim actualBraceTypeName As String = Nothing
                            braceFamilyName = GetFamilyFromSectionName(AvailableFramingTypes, zenlelixSection, True, actualBraceTypeName)
                            If Not IsNothing(braceFamilyName) Then
                                SelectedBraceTypes(zenlelixSection) = New PairStrings(braceFamilyName, actualBraceTypeName)
                            ElseIf parametric Then
                                braceFamilyName = GetParametricTypeCapitalization(zenlelixType, AvailableFramingTypes)
                                If AddParametricTypeToAvailableTypes(braceFamilyName, zenlelixSection, eFRAME.Brace, AvailableFramingTypes) Then
                                    SelectedBraceTypes(zenlelixSection) = New PairStrings(braceFamilyName, zenlelixSection)
                                Else
                                    SelectedBraceTypes(zenlelixSection) = New PairStrings("", "")
                                End If
                            Else
                                braceFamilyName = GetFamilyFromSectionName(AvailableFramingTypes, zenlelixSection, False, actualBraceTypeName)
                                If Not IsNothing(braceFamilyName) Then
                                    SelectedBraceTypes(zenlelixSection) = New PairStrings(braceFamilyName, actualBraceTypeName)
                                Else
                                    SelectedBraceTypes(zenlelixSection) = New PairStrings("", "")
                                End If
                            End If
                        End If
                End Select

            Catch ex As Exception
                AddWarning(ex.Message, 0, " identify Revit Structure families for ZenleLix section names")
            End Try
        Next

        ' Passing Nothing skips precast slab beams entirely, and SelectedPrecastSlabBeamTypes
        ' stays empty.
        If ZENLELIXPrecastSlabBeamSections Is Nothing Then
            Return
        End If

        For i As Integer = 1 To AutodeskModel.NumberRevitFloors

            Try
                ' Only floors whose Revit element is structural framing are handled; they always
                ' take the parametric route as beams, with no exact or loose name search.
                If Not IsReimportedRevitPrecastBeamSlab(AutodeskModel, AutodeskModel.RevitFloors(i).GUIDS.RevitGUID) Then
                    Continue For
                End If
                beamSectionName = AutodeskModel.RevitFloors(i).Section.Name
                beamFamilyName = RevitDBUtils.ImperialFamilyOrParameterName(AutodeskModel.RevitFloors(i).Section.Type)

                If ZENLELIXPrecastSlabBeamSections.ContainsKey(beamSectionName) Then
                    Continue For
                End If
                ZENLELIXPrecastSlabBeamSections(beamSectionName) = AutodeskModel.RevitFloors(i).Section
                ' Here actualTypeName holds the family name, spelled to match an existing key
                ' where one matches ignoring case.
                actualTypeName = GetParametricTypeCapitalization(beamFamilyName, AvailableFramingTypes)
                If AddParametricTypeToAvailableTypes(actualTypeName, beamSectionName, eFRAME.Beam, AvailableFramingTypes) Then
                    SelectedPrecastSlabBeamTypes(beamSectionName) = New PairStrings(actualTypeName, beamSectionName)
                Else
                    SelectedPrecastSlabBeamTypes(beamSectionName) = New PairStrings("", "")
                End If

            Catch ex As Exception
                AddWarning(ex.Message, 0, " identify Revit Structure families for ZenleLix section names")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Resolves the unique id in the active document. An empty id or a missing element gives False
    ''' before any truss is consulted.
    ''' </summary>
    Private Function IsReimportedRevitTrussMember(revitUniqueId As String) As Boolean
        If String.IsNullOrEmpty(revitUniqueId) Then Return False

        Dim elt As Element = pApplication.ActiveUIDocument.Document.GetElement(revitUniqueId)
        If elt Is Nothing Then Return False

        Return IsATrussMember(elt.Id)

    End Function

    ''' <summary>
    ''' Requires the id to be a known floor of the imported model and the live Revit element to sit
    ''' in the Structural Framing category; every other case gives False.
    ''' </summary>
    Private Function IsReimportedRevitPrecastBeamSlab(AutodeskModel As modVer3.S_AutoDeskModel, revitUniqueId As String) As Boolean
        If String.IsNullOrEmpty(revitUniqueId) OrElse Not AutodeskModel.rvtFloorsUniqueIdsToIndices.ContainsKey(revitUniqueId) Then Return False

        Dim elt As Element = pApplication.ActiveUIDocument.Document.GetElement(revitUniqueId)
        If elt Is Nothing Then Return False

        Dim Categ As Category = elt.Category
        If Categ Is Nothing Then Return False

        Return Categ.Id.IntegerValue = BuiltInCategory.OST_StructuralFraming
    End Function

    ''' <summary>
    ''' Makes sure familyName is a key of availabletypes, loading the family file when needed, then
    ''' registers the section name as one of its types. It returns False only when the family was
    ''' absent and LoadEntireFamilyAndGetTypes returned Nothing; in that case availabletypes is left
    ''' unchanged.
    ''' </summary>
    Private Function AddParametricTypeToAvailableTypes(familyName As String, zenlelixSectionName As String, lt As Integer, availabletypes As SortedDictionary(Of String, SortedSet(Of String))) As Boolean
        Dim familyFilePath As String
        If Not availabletypes.ContainsKey(familyName) Then
            'check whether family has already been loaded (revit project)
            familyFilePath = Nothing
            ' Line type 1 uses column files, 2 and 3 use framing files. Any other value, or a
            ' family with no registered file, leaves familyFilePath as Nothing.
            If lt = eFRAME.Column Then
                If ColumnFamilyFilenames.ContainsKey(familyName) Then
                    familyFilePath = ColumnFamilyFilenames(familyName)
                End If
            ElseIf lt = eFRAME.Beam Or lt = eFRAME.Brace Then
                If FramingFamilyFilenames.ContainsKey(familyName) Then
                    familyFilePath = FramingFamilyFilenames(familyName)
                End If
            End If

            ' The path comes from the column file map for columns and from the framing file map
            ' for beams and braces; the returned set replaces nothing because the key was absent.
            Dim typesset As SortedSet(Of String) = LoadEntireFamilyAndGetTypes(familyFilePath)

            If typesset Is Nothing Then Return False
            availabletypes(familyName) = typesset
        End If

        ' The set is changed in place inside availabletypes, so later GetFamilyFromSectionName
        ' calls see the new section as an existing type.
        Dim availabletypesset As SortedSet(Of String) = availabletypes(familyName)
        If Not availabletypesset.Contains(zenlelixSectionName) Then
            Call availabletypesset.Add(zenlelixSectionName)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns the stored key that equals zenlelixType ignoring case, so later lookups use its
    ''' exact spelling. For example, "w" with a key "W" returns "W". Without such a key, the input
    ''' is returned unchanged and may become a new key.
    ''' </summary>
    Private Function GetParametricTypeCapitalization(zenlelixType As String, availabletypes As SortedDictionary(Of String, SortedSet(Of String))) As String
        For Each key As String In availabletypes.Keys
            If String.Compare(key, zenlelixType, True) = 0 Then Return key
        Next

        Return zenlelixType
    End Function

    ''' <summary>
    ''' Scans families in key order and types in set order, and returns the first family whose type
    ''' matches, writing that type's spelling into actualName. It returns Nothing, with actualName
    ''' untouched, when no type matches. Exact mode compares ignoring case and also maps leading UB
    ''' or UC prefixes; loose mode defers to RevitSectionNameContainsETABSName.
    ''' </summary>
    Private Function GetFamilyFromSectionName(availabletypes As SortedDictionary(Of String, SortedSet(Of String)),
                                    selectedName As String, exact As Boolean, ByRef actualName As String) As String
        Dim familyName As String
        For Each kvp As KeyValuePair(Of String, SortedSet(Of String)) In availabletypes
            familyName = kvp.Key
            Dim typeset As SortedSet(Of String) = kvp.Value

            For cnt As Integer = 0 To typeset.Count - 1
                If exact Then
                    If String.Compare(typeset.ElementAtOrDefault(cnt), selectedName, True) = 0 Then
                        actualName = typeset.ElementAtOrDefault(cnt)
                        Return familyName
                    ElseIf selectedName.Length > 2 AndAlso selectedName.Substring(0, 2) = "UB" AndAlso typeset.ElementAtOrDefault(cnt).Contains("UB") Then  ' When designating a UB ZenleLix Section to be imported as an Australian UB Revit Section, read the Revit name with UB at the end
                        ' For example, "UB310" becomes "310UB", which matches a type named "310ub"
                        ' since the comparison ignores case. The prefix test itself is
                        ' case-sensitive, though.
                        Dim revitSectionName As String = selectedName.Substring(2) & "UB"
                        ' A type containing UB that differs after reordering is passed over, and
                        ' the scan moves on to the next type.
                        If String.Compare(typeset.ElementAtOrDefault(cnt), revitSectionName, True) <> 0 Then Continue For
                        actualName = typeset.ElementAtOrDefault(cnt)
                        Return familyName
                    ElseIf selectedName.Length > 2 AndAlso selectedName.Substring(0, 2) = "UC" AndAlso typeset.ElementAtOrDefault(cnt).Contains("UC") Then
                        ' Same reordering for UC; for example, "UC152" is compared against
                        ' "152UC".
                        Dim revitSectionName As String = selectedName.Substring(2) & "UC"
                        If String.Compare(typeset.ElementAtOrDefault(cnt), revitSectionName, True) = 0 Then
                            actualName = typeset.ElementAtOrDefault(cnt)
                            Return familyName
                        End If
                    End If
                Else
                    If RevitSectionNameContainsETABSName(typeset.ElementAtOrDefault(cnt), selectedName) Then
                        actualName = typeset.ElementAtOrDefault(cnt)
                        Return familyName
                    End If

                End If

            Next

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' True when etabsName occurs in revitName and its first occurrence is followed either by the
    ''' end of the string or by a non-numeric character. For example, "W12X26" in "W12X26 Steel" is
    ''' followed by a space and gives True, while "W12X2" in "W12X26" is followed by "6" and gives
    ''' False. Nothing is checked before the match, so "XW12X26" still contains "W12X26" and gives
    ''' True.
    ''' </summary>
    Private Function RevitSectionNameContainsETABSName(revitName As String, etabsName As String) As Boolean
        If String.IsNullOrEmpty(revitName) Or String.IsNullOrEmpty(etabsName) Then Return False
        ' Contains and IndexOf here are case-sensitive.
        If Not revitName.Contains(etabsName) Then Return False


        Dim digit As Char
        Dim index As Integer = revitName.IndexOf(etabsName)

        index += etabsName.Length
        If index = revitName.Length Then Return True

        digit = revitName(index)
        Return Not IsNumeric(digit)
    End Function

    ''' <summary>
    ''' Passes thickness, material name and the section parameters to UpdateCompoundStructureLayers
    ''' and returns its result. The section counts as parametric only when it has exactly 6
    ''' parameters. Any exception becomes a warning tagged with the floor type id, and the function
    ''' returns False.
    ''' </summary>
    Friend Function UpdateOneFloorSection(RevitFloorSymbol As FloorType,
                                          EtabsSection As modVer3.rvtSection, matName As String, Thickness As Double, logIt As Boolean) As Boolean
        Dim parametric As Boolean
        Try
            parametric = EtabsSection.NumberParameters = 6
            Return UpdateCompoundStructureLayers(RevitFloorSymbol, Thickness, matName, parametric, EtabsSection.Parameters, logIt)


        Catch ex As Exception
            AddWarning(ex.Message, RevitFloorSymbol.Id.IntegerValue, "update floor type")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Tests, stopping at the first failure: deck flag equality, the material of the thickest
    ''' layer, that layer's width against TotalThickness, and, for deck types only, the presence of
    ''' a deck layer and equal profile parameters.
    ''' </summary>
    Friend Function IsIdenticalFloorTypeConstruction(AutodeskModel As modVer3.S_AutoDeskModel,
                                           revitfloortype As FloorType,
                                           ZENLELIXFloor As modVer3.rvtFloors) As Boolean

        Dim IsFloorTypeDeck As Boolean = FloorTypeIsCompositeDeck(revitfloortype)
        If ZENLELIXFloor.isDeck <> IsFloorTypeDeck Then Return False

        Dim cs As CompoundStructure = revitfloortype.GetCompoundStructure
        Dim layers As IList(Of CompoundStructureLayer) = cs.GetLayers
        Dim structuralLayerIndex As Integer = RevitDBUtils.GetIndexOfThickestLayer(layers)
        ' The larger of the two material numbers is used, so a zero on the floor falls back to the
        ' section's number; for example, MatNo 0 and Section.MatNo 3 give 3.
        Dim materialNo As Integer = Math.Max(ZENLELIXFloor.MatNo, ZENLELIXFloor.Section.MatNo)
        Dim unused As String = ""
        Dim zenlelixMaterialId As ElementId = GetRevitMaterialIdFromMatNo(AutodeskModel, materialNo, unused)
        ' When the imported material has no mapped Revit material, the id is invalid and the
        ' material test is skipped instead of failing.
        If zenlelixMaterialId <> ElementId.InvalidElementId AndAlso layers(structuralLayerIndex).MaterialId <> zenlelixMaterialId Then
            Return False
        End If

        'check thickness
        Dim revitThickness As Double = revitfloortype.GetCompoundStructure.GetLayers(structuralLayerIndex).Width
        Dim zenlelixThickness As Double = ZENLELIXFloor.TotalThickness
        Const thicknessFeetTolerance As Double = 0.010416666666666666 '1/8 inch
        If Math.Abs(revitThickness - zenlelixThickness) >= thicknessFeetTolerance Then
            Return False
        End If

        If Not IsFloorTypeDeck Then Return True

        Dim deckLayerIdx As Integer = GetIndexOfDeckLayer(layers)
        ' A type flagged as a deck that has no deck layer is treated as different.
        If deckLayerIdx = -1 Then
            Return False
        End If
        'check deck

        Dim IsIdentical As Boolean = False
        ' Parameters 3, 5, 2 and 4, in that order, fill the profile so that it lines up with what
        ' GetDeckProfileParameters reads from the Revit deck family.
        Dim zenlelixDP As New ZenleLixXRevitGeom.DeckProfileParameters(ZENLELIXFloor.Section.Parameters(3).DValue,
                                               ZENLELIXFloor.Section.Parameters(5).DValue,
                                               ZENLELIXFloor.Section.Parameters(2).DValue,
                                               ZENLELIXFloor.Section.Parameters(4).DValue)
        Dim deckSymbol As FamilySymbol = CType(GetElementFromRevitID(layers(deckLayerIdx).DeckProfileId), FamilySymbol)
        Dim RevitDeckDP As ZenleLixXRevitGeom.DeckProfileParameters = Nothing
        ' AndAlso stops the comparison when the Revit profile cannot be read, so RevitDeckDP is
        ' compared only after it has been filled.
        IsIdentical = GetDeckProfileParameters(deckSymbol, RevitDeckDP) AndAlso zenlelixDP = RevitDeckDP
        Return IsIdentical
    End Function

    ''' <summary>
    ''' Applies the same material-then-thickness test as floors, against the thickest layer and the
    ''' wall's Thickness, with no deck check.
    ''' </summary>
    Friend Function IsIdenticalWallTypeConstruction(AutodeskModel As modVer3.S_AutoDeskModel, revitWalltype As WallType, ZENLELIXWall As modVer3.rvtWalls) As Boolean
        Dim cs As CompoundStructure = revitWalltype.GetCompoundStructure
        Dim layers As IList(Of CompoundStructureLayer) = cs.GetLayers
        Dim structuralLayerIndex As Integer = RevitDBUtils.GetIndexOfThickestLayer(layers)
        Dim materialNo As Integer = Math.Max(ZENLELIXWall.MatNo, ZENLELIXWall.Section.MatNo)
        Dim unused As String = ""
        Dim zenlelixMaterialId As ElementId = GetRevitMaterialIdFromMatNo(AutodeskModel, materialNo, unused)
        If zenlelixMaterialId <> ElementId.InvalidElementId AndAlso layers(structuralLayerIndex).MaterialId <> zenlelixMaterialId Then
            Return False
        End If

        'check thickness
        Dim revitThickness As Double = revitWalltype.GetCompoundStructure.GetLayers(structuralLayerIndex).Width
        Dim zenlelixThickness As Double = ZENLELIXWall.Thickness
        Const thicknessFeetTolerance As Double = 0.010416666666666666 '1/8 inch
        Return Math.Abs(revitThickness - zenlelixThickness) < thicknessFeetTolerance

    End Function

    ''' <summary>
    ''' matNo is a 1-based index into RevitMaterials; a value of 0 or less, or one past the count,
    ''' returns InvalidElementId and leaves matName untouched.
    ''' </summary>
    Friend Function GetRevitMaterialIdFromMatNo(ByVal AutoDeskModel As modVer3.S_AutoDeskModel, ByVal matNo As Integer, ByRef matName As String) As ElementId
        Dim RevitMaterialId As ElementId = ElementId.InvalidElementId
        If matNo <= 0 OrElse matNo > AutoDeskModel.NumberRevitMaterials Then Return RevitMaterialId

        ' matName is set even when no Revit material is mapped, so callers receive the name
        ' whatever the outcome.
        matName = AutoDeskModel.RevitMaterials(matNo).MaterialName
        If String.IsNullOrEmpty(matName) OrElse m_materialsMap.ContainsKey(matName) = False Then Return RevitMaterialId

        ' The lookup goes by name only, through m_materialsMap, and returns the mapped material's
        ' id.
        Return m_materialsMap(matName).Id
    End Function

End Module
