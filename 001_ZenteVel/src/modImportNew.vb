' Builds the shared lookup tables that a model import relies on from the active Revit document and
' the family libraries: levels, materials, floor, wall, column, framing and deck-profile types,
' load cases, load combinations and trusses. ImportInitialize fills these tables in a fixed order
' and activates the default column and framing symbols so later placement code can use them. For
' each category, GetAllFamilyNamesAndTypes merges the project's family types with the type names
' in each library family's catalog file. It then loads library families into the document when a
' required parametric family is missing or lacks a needed type.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports ZenteVel.ZenleLixXRevitGeom

Partial Module modImportNew
#Region "Library paths and data tables"
    ''' <summary>
    ''' Family name to case-sensitive set of type names, merged from the project and the library
    ''' catalogs; rebuilt on each ImportInitialize.
    ''' </summary>
    Friend AvailableColumnTypes As SortedDictionary(Of String, SortedSet(Of String))
    Friend AvailableFramingTypes As SortedDictionary(Of String, SortedSet(Of String))
    Friend AvailableFloorTypes As SortedDictionary(Of String, FloorType)
    Friend DefaultSlabFloorType As FloorType
    Friend DefaultDeckFloorType As FloorType
    Friend AvailableWallTypes As SortedDictionary(Of String, WallType)
    Friend StatusForm As ETABsExportNewModelForm
    Friend ZENLELIXFloorSectionXRefrence As SortedDictionary(Of String, String)
    Friend ZENLELIXWallSectionXRefrence As SortedDictionary(Of String, String)
    Friend MappedColumns As SortedDictionary(Of Integer, modVer3.strMappingObject)
    Friend MappedBeams As SortedDictionary(Of Integer, modVer3.strMappingObject)
    Friend MappedBraces As SortedDictionary(Of Integer, modVer3.strMappingObject)
    Friend MappedFloors As SortedDictionary(Of Integer, modVer3.strMappingObject)
    Friend MappedWalls As SortedDictionary(Of Integer, modVer3.strMappingObject)
    ''' <summary>
    ''' Keyed by four deck dimensions through FourDoublesCompare, so two profiles that compare equal
    ''' share one slot and the one stored last wins.
    ''' </summary>
    Friend AvailabledeckProfilesMap As New SortedDictionary(Of DeckProfileParameters, FamilySymbol)(New FourDoublesCompare)
#End Region

#Region "Materials & Grades Tables"
    Friend m_materialsMap As New SortedDictionary(Of String, Material)(StringComparer.OrdinalIgnoreCase)
    Friend m_structuralMaterialsMap As New SortedDictionary(Of String, Material)(StringComparer.OrdinalIgnoreCase)
    Friend m_concreteMaterialsByIdMap As New SortedDictionary(Of Integer, Material)
    ''' <summary>
    ''' Materials keyed by a numeric grade; cMaterialGradeCompare decides which grades count as the
    ''' same key.
    ''' </summary>
    Friend m_concreteMaterialsByGradeMap As New SortedDictionary(Of Double, Material)(New cMaterialGradeCompare)
    Friend m_steelMaterialsByGradeMap As New SortedDictionary(Of Double, Material)(New cMaterialGradeCompare)
    Friend m_woodMaterialsByEMap As New SortedDictionary(Of Double, Material)(New cMaterialGradeCompare)
    Friend m_otherMaterialsByEMap As New SortedDictionary(Of Double, Material)(New cMaterialGradeCompare)
    Friend m_materialPropertySets As New SortedDictionary(Of String, PropertySetElement)(StringComparer.OrdinalIgnoreCase)
#End Region

#Region "Levels"
    ''' <summary>
    ''' Levels keyed by elevation through cLevelElevCompare, so lookups go by height rather than by
    ''' level name.
    ''' </summary>
    Friend levelsDictionary As New SortedDictionary(Of Double, Level)(New cLevelElevCompare)
    Friend SAP2000levelCutoffs As New SortedDictionary(Of Double, Double)(New cLevelElevCompare)
#End Region

#Region "Loads"
    Friend m_loadNatureIds As New SortedDictionary(Of String, ElementId)
    Friend m_LoadCaseIds As New SortedDictionary(Of String, ElementId)(StringComparer.OrdinalIgnoreCase)
    Friend m_LoadCombinations As New SortedDictionary(Of String, LoadCombination)(StringComparer.OrdinalIgnoreCase)

#End Region

#Region "Parametric Families and Types"
    ''' <summary>
    ''' Family name to library family file path; GetAllFamilyNamesAndTypes finds each family's
    ''' catalog by swapping this path's extension for .txt.
    ''' </summary>
    Friend ColumnFamilyFilenames As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Friend FramingFamilyFilenames As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Friend defaultColumnType As FamilySymbol = Nothing
    Private DefaultParametricColumnFamilyName As String = "Concrete-Rectangular-Column"
    ''' <summary>
    ''' Parametric family name to the type names the import needs from it; read by
    ''' GetAllFamilyNamesAndTypes to decide which library families to load.
    ''' </summary>
    Private ParametricColumnFamilyNamesInUse As New SortedDictionary(Of String, SortedSet(Of String))(StringComparer.OrdinalIgnoreCase)
    Friend defaultFramingType As FamilySymbol = Nothing
    Private DefaultParametricFramingFamilyName As String = "Concrete-Rectangular Beam"
    Private ParametricFramingFamilyNamesInUse As New SortedDictionary(Of String, SortedSet(Of String))(StringComparer.OrdinalIgnoreCase)

    Friend SelectedColumnTypes As New SortedDictionary(Of String, PairStrings)(StringComparer.OrdinalIgnoreCase)
    Friend SelectedBeamTypes As New SortedDictionary(Of String, PairStrings)(StringComparer.OrdinalIgnoreCase)
    Friend SelectedBraceTypes As New SortedDictionary(Of String, PairStrings)(StringComparer.OrdinalIgnoreCase)
    Friend SelectedPrecastSlabBeamTypes As New SortedDictionary(Of String, PairStrings)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Project symbols keyed by family name and type name pair, ordered by PairStringsCompare.
    ''' </summary>
    Friend ProjectColumnFamilyTypes As New SortedDictionary(Of PairStrings, FamilySymbol)(New PairStringsCompare)
    Friend ProjectFramingFamilyTypes As New SortedDictionary(Of PairStrings, FamilySymbol)(New PairStringsCompare)

    Private AllTrussesList As New List(Of Truss)
#End Region

#Region "Initialize"
    ''' <summary>
    ''' Returns False only when lines are to be imported and no column or framing type can be found;
    ''' a model with no lines passes even with no types at all.
    ''' </summary>
    Friend Function ImportInitialize(AutodeskModel As S_AutoDeskModel) As Boolean

        RevitDBUtils.ImportSetLibraryPath(pApplication.Application)
        GetProjectLevels()
        ImportGetRevitMaterials()
        RevitDBUtils.GetProjectFloorTypes()
        RevitDBUtils.GetProjectWallTypes()
        ' Runs before the type scan because GetAllFamilyNamesAndTypes reads
        ' ParametricColumnFamilyNamesInUse and ParametricFramingFamilyNamesInUse to choose which
        ' library families to load.
        SetRequiredParametricFamilyNames(AutodeskModel)
        ' A default type found in an earlier project must not stand in for one of this project.
        defaultColumnType = Nothing : defaultFramingType = Nothing
        RevitDBUtils.GetColumnFamilyNamesInLibrary()
        ' May load library families into the document as a side effect, and sets defaultColumnType
        ' through its ByRef argument.
        AvailableColumnTypes = GetAllFamilyNamesAndTypes(BuiltInCategory.OST_StructuralColumns, ParametricColumnFamilyNamesInUse, defaultColumnType)
        If defaultColumnType Is Nothing And AutodeskModel.NumberRevitLines > 0 Then
            MsgBox("Unable to import because there are no column types in the project.")
            Return False
        End If
        If defaultColumnType IsNot Nothing Then
            ' Revit requires a family symbol to be active before instances of it can be created,
            ' so the default is activated once here rather than at each placement.
            If Not defaultColumnType.IsActive Then defaultColumnType.Activate()
        End If
        RevitDBUtils.GetFramingFamilyNamesInLibrary()
        AvailableFramingTypes = GetAllFamilyNamesAndTypes(BuiltInCategory.OST_StructuralFraming, ParametricFramingFamilyNamesInUse, defaultFramingType)
        If defaultFramingType Is Nothing And AutodeskModel.NumberRevitLines > 0 Then
            MsgBox("Unable to import because there are no framing types in the project or the libraries.")
            Return False
        End If
        If defaultFramingType IsNot Nothing Then
            If Not defaultFramingType.IsActive Then defaultFramingType.Activate()
        End If
        ' The remaining readers run only after both default types are settled, so an early False
        ' return skips them.
        GetProjectDeckProfiles()

        GetProjectLoadCases()
        GetProjectLoadCombinations()
        GetProjectTrusses()
        Return True
    End Function

    ''' <summary>
    ''' Clears levelsDictionary and rebuilds it from every Level element in the active document. If
    ''' two levels give equal keys under cLevelElevCompare, only the last one enumerated is kept.
    ''' </summary>
    Private Sub GetProjectLevels()
        Dim doc As Document
        Dim elemColl As ICollection(Of ElementId)
        Dim elem As Element
        Dim id As ElementId
        Dim levelAt As Level
        Dim elev As Double
        levelsDictionary.Clear()
        elemColl = RevitDBUtils.GetElementsOfClass(GetType(Level), False)
        doc = pApplication.ActiveUIDocument.Document
        For Each id In elemColl
            elem = doc.GetElement(id)
            levelAt = TryCast(elem, Level)
            If levelAt Is Nothing Then Continue For
            elev = levelAt.Elevation
            levelsDictionary(elev) = levelAt
        Next id

    End Sub

    ''' <summary>
    ''' Builds the family-to-types map in three passes: types already in the project, type names
    ''' from catalog files, then loads for parametric families still needed. If the map is still
    ''' empty, the default parametric family is loaded. defaultType becomes the first project symbol
    ''' in PairStringsCompare order. If the project had none, a second project scan after the loads
    ''' supplies it, so a freshly loaded family can serve as the default.
    ''' </summary>
    Private Function GetAllFamilyNamesAndTypes(which As BuiltInCategory, parametricfamilyNamesInUse As SortedDictionary(Of String, SortedSet(Of String)),
                                               ByRef defaultType As FamilySymbol) As SortedDictionary(Of String, SortedSet(Of String))
        Dim ProjectFamilyNamesEntry As SortedSet(Of String)
        Dim familyName As String
        Dim defaultFile As String
        Dim fileMAp As SortedDictionary(Of String, String)
        Dim catalogFilename As String
        Dim AllFamilyNamesAndTypes As New SortedDictionary(Of String, SortedSet(Of String))(StringComparer.OrdinalIgnoreCase)
        Dim initialFamilySymbolNames As SortedDictionary(Of PairStrings, FamilySymbol) = GetProjectSectionTypes(which)
        Dim initialFamilyNamesAndTypes As New SortedDictionary(Of String, SortedSet(Of String))(StringComparer.OrdinalIgnoreCase)
        Dim typeNameAndFamilySymbolName As PairStrings
        Dim fName As String
        ' Groups the (family, type) keys by family: for example, ("Conc-Col", "12x12") and
        ' ("Conc-Col", "16x16") become Conc-Col → {12x12, 16x16}.
        For Each typeNameAndFamilySymbolName In initialFamilySymbolNames.Keys
            fName = typeNameAndFamilySymbolName.fName
            If initialFamilyNamesAndTypes.ContainsKey(fName) Then
                initialFamilyNamesAndTypes(fName).Add(typeNameAndFamilySymbolName.tName)
            Else
                initialFamilyNamesAndTypes(fName) = New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase) From {typeNameAndFamilySymbolName.tName}
            End If
        Next typeNameAndFamilySymbolName
        ' Project types go in first, so the catalog pass only adds names to them and never removes
        ' any.
        For Each fName_Types As KeyValuePair(Of String, SortedSet(Of String)) In initialFamilyNamesAndTypes
            familyName = fName_Types.Key
            AllFamilyNamesAndTypes(familyName) = fName_Types.Value
        Next fName_Types
        fileMAp = If(which = BuiltInCategory.OST_StructuralColumns, ColumnFamilyFilenames, FramingFamilyFilenames)
        For Each fileNames As KeyValuePair(Of String, String) In fileMAp
            familyName = fileNames.Key
            defaultFile = fileNames.Value
            catalogFilename = IO.Path.ChangeExtension(defaultFile, ".txt")
            Dim famTypes As SortedSet(Of String) = ParseCatalog(catalogFilename)
            ' Skips a family whose catalog is absent, unreadable or lists no types, so it
            ' contributes nothing at this stage.
            If (famTypes Is Nothing) OrElse (famTypes.Count <= 0) Then Continue For
            If Not AllFamilyNamesAndTypes.ContainsKey(familyName) Then
                AllFamilyNamesAndTypes(familyName) = famTypes
            Else
                For Each typeName As String In famTypes
                    AllFamilyNamesAndTypes(familyName).Add(typeName)
                Next typeName
            End If
        Next fileNames
        ' The name check against AllFamilyNamesAndTypes comes before any load, so a library family
        ' whose catalog already lists every needed type is not loaded at all.
        For Each fName_Types As KeyValuePair(Of String, SortedSet(Of String)) In parametricfamilyNamesInUse
            familyName = fName_Types.Key
            Dim AllFamilyContainsName As Boolean = False
            ' A family already in the project fails this test and falls through to the whole-file
            ' load below, which replaces its type set with the types read back from the file.
            If AllFamilyNamesAndTypes.ContainsKey(familyName) And Not initialFamilyNamesAndTypes.ContainsKey(familyName) Then   ' Is in the parametric data files and not loaded yet
                AllFamilyContainsName = True
                ProjectFamilyNamesEntry = AllFamilyNamesAndTypes(familyName)
                Dim AllTypesfound As Boolean = True
                For Each elemTypeNeeded As String In fName_Types.Value
                    If ProjectFamilyNamesEntry.Contains(elemTypeNeeded) Then
                    Else
                        AllTypesfound = False
                    End If
                Next elemTypeNeeded
                If AllTypesfound Then Continue For
            End If
            If fileMAp.ContainsKey(familyName) Then
                defaultFile = fileMAp(familyName)
                If AllFamilyContainsName Then
                    Dim dummyFamily As FamilySymbol = Nothing
                    Dim fileLoader As New modImport.continueloadingfamilyclass()
                    Dim dummyType As String = AllFamilyNamesAndTypes(familyName).First
                    ' Loads only the first type named in the catalog, which brings the family
                    ' itself into the document; continueloadingfamilyclass is the load-options
                    ' object Revit consults during the load.
                    Dim okay As Boolean = pApplication.ActiveUIDocument.Document.LoadFamilySymbol(defaultFile, dummyType, fileLoader, dummyFamily)
                Else
                    ' Nothing here means the family file was missing or the load failed, and the
                    ' catalog-derived entry is then left as it was.
                    Dim filetypes As SortedSet(Of String) = LoadEntireFamilyAndGetTypes(defaultFile)
                    If filetypes Is Nothing Then
                    Else
                        AllFamilyNamesAndTypes(familyName) = filetypes
                    End If
                End If
            End If
        Next fName_Types

        ' defaultFile holds a family name here, not a path; it is looked up in fileMAp to get the
        ' file.
        defaultFile = If(which = BuiltInCategory.OST_StructuralColumns, DefaultParametricColumnFamilyName, DefaultParametricFramingFamilyName)
        ' Last resort, so that a project and library with no usable types still get one family
        ' when the default parametric file exists.
        If AllFamilyNamesAndTypes.Count = 0 And fileMAp.ContainsKey(defaultFile) Then
            Dim filename As String = fileMAp(defaultFile)
            Dim typenames As SortedSet(Of String) = LoadEntireFamilyAndGetTypes(filename)
            If typenames IsNot Nothing Then AllFamilyNamesAndTypes(defaultFile) = typenames
        End If

        If initialFamilySymbolNames.Count > 0 Then
            defaultType = initialFamilySymbolNames.First.Value
        Else
            ' The second scan sees any families loaded above, which the earlier snapshot in
            ' initialFamilySymbolNames does not.
            Dim projectDefaultTypes As SortedDictionary(Of PairStrings, FamilySymbol) = GetProjectSectionTypes(which)
            If projectDefaultTypes.Count > 0 Then
                defaultType = projectDefaultTypes.First.Value
            End If
        End If

        Return AllFamilyNamesAndTypes

    End Function

    ''' <summary>
    ''' Reads type names from a Revit type catalog. The first line is a header and is skipped; each
    ''' later line contributes the text before its first comma. For example, "W12x26,12.2,..."
    ''' yields "W12x26". Returns Nothing when the file is missing or cannot be opened, and an empty
    ''' set when no line qualifies.
    ''' </summary>
    Private Function ParseCatalog(catalogFilename As String) As SortedSet(Of String)
        Dim line As String
        Dim numLines As Integer
        Dim CSVdataInfo As IO.StreamReader
        Dim OKcatalog As Boolean = False
        Dim familyTypes As SortedSet(Of String)
        If Not IO.File.Exists(catalogFilename) Then Return Nothing
        Try
            CSVdataInfo = My.Computer.FileSystem.OpenTextFileReader(catalogFilename)
        Catch ex As Exception
            Return Nothing
        End Try
        familyTypes = New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        line = ""
        numLines = 1
        ' Peek returns -1 at end of file, which ends the loop.
        Do While CSVdataInfo.Peek > 0
            line = CSVdataInfo.ReadLine
            If (numLines > 1) AndAlso (Not String.IsNullOrEmpty(line)) Then
                Dim commaAt As Integer = line.IndexOf(","c)
                ' A comma at position 0 would give an empty type name, so only lines with at least
                ' one character before the comma count.
                If commaAt >= 1 Then
                    Dim typeName As String = line.Substring(0, commaAt)
                    familyTypes.Add(typeName)
                End If
            End If
            numLines += 1
        Loop
        CSVdataInfo.Close()
        Return familyTypes
    End Function

    ''' <summary>
    ''' Collects the type names of one family, matching the family name case-insensitively. Returns
    ''' Nothing rather than an empty array when the family has no entries.
    ''' </summary>
    Private Function GatherInitialTypes(shortFilename As String, initialTypes As SortedDictionary(Of PairStrings, FamilySymbol)) As String()
        Dim foundTypes As New List(Of String)
        For Each nameAndtypeName As PairStrings In initialTypes.Keys
            If String.Compare(nameAndtypeName.fName, shortFilename, True) <> 0 Then Continue For
            foundTypes.Add(nameAndtypeName.tName)
        Next nameAndtypeName
        If foundTypes.Count = 0 Then Return Nothing
        Return foundTypes.ToArray
    End Function

    ''' <summary>
    ''' Same walk as GetProjectSectionTypes but stores ElementIds instead of symbols. Family names
    ''' pass through ImperialFamilyOrParameterName and type names are trimmed, so keys match those
    ''' built elsewhere in this module.
    ''' </summary>
    Private Function GetProjectSectionTypeIds(cat As BuiltInCategory) As SortedDictionary(Of PairStrings, ElementId)
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        If doc Is Nothing Then Return Nothing
        Dim revitSymbolIdsMap As New SortedDictionary(Of PairStrings, ElementId)(New PairStringsCompare)
        Dim projectSectionTypes As List(Of Family) = RevitDBUtils.GetFamiliesOfCat(cat)
        If projectSectionTypes Is Nothing Then Return Nothing
        For Each fam As Family In projectSectionTypes
            If fam Is Nothing Then Continue For
            Dim familyName As String = RevitDBUtils.ImperialFamilyOrParameterName(fam.Name)
            Dim symbolIds As ISet(Of ElementId) = fam.GetFamilySymbolIds()
            For Each symbId As ElementId In symbolIds
                Dim elem As Element = doc.GetElement(symbId)
                Dim sym As FamilySymbol = TryCast(elem, FamilySymbol)
                If sym Is Nothing Then Continue For
                Dim nameAndTypeName As New PairStrings(familyName, Trim(sym.Name))
                ' When two symbols give the same key after trimming, the first one enumerated is
                ' kept.
                If Not revitSymbolIdsMap.ContainsKey(nameAndTypeName) Then revitSymbolIdsMap(nameAndTypeName) = symbId
            Next symbId
        Next fam
        Return revitSymbolIdsMap

    End Function

    ''' <summary>
    ''' Returns every symbol of every family in the category, keyed by the converted family name and
    ''' the trimmed type name. Returns Nothing if there is no active document or the family list is
    ''' Nothing.
    ''' </summary>
    Private Function GetProjectSectionTypes(cat As BuiltInCategory) As SortedDictionary(Of PairStrings, FamilySymbol)
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        If doc Is Nothing Then Return Nothing
        Dim revitSymbolsMap As New SortedDictionary(Of PairStrings, FamilySymbol)(New PairStringsCompare)
        Dim projectSectionTypes As List(Of Family) = RevitDBUtils.GetFamiliesOfCat(cat)
        If projectSectionTypes Is Nothing Then Return Nothing
        For Each fam As Family In projectSectionTypes
            If fam Is Nothing Then Continue For
            Dim familyName As String = RevitDBUtils.ImperialFamilyOrParameterName(fam.Name)
            Dim symbolIds As ISet(Of ElementId) = fam.GetFamilySymbolIds()
            For Each symbId As ElementId In symbolIds
                Dim elem As Element = doc.GetElement(symbId)
                Dim sym As FamilySymbol = TryCast(elem, FamilySymbol)
                If sym Is Nothing Then Continue For
                Dim nameAndTypeName As New PairStrings(familyName, Trim(sym.Name))
                If Not revitSymbolsMap.ContainsKey(nameAndTypeName) Then revitSymbolsMap(nameAndTypeName) = sym
            Next
        Next fam
        Return revitSymbolsMap

    End Function

    ''' <summary>
    ''' Loads a whole family file and returns its trimmed type names. Returns Nothing for an empty
    ''' or missing path, no active document, or a load that Revit reports as not done, so callers
    ''' can keep their earlier type set.
    ''' </summary>
    Private Function LoadEntireFamilyAndGetTypes(filename As String) As SortedSet(Of String)
        If String.IsNullOrEmpty(filename) Then Return Nothing
        If Not IO.File.Exists(filename) Then Return Nothing
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        If doc Is Nothing Then Return Nothing
        Dim fam As Family = Nothing
        If Not doc.LoadFamily(filename, fam) Then Return Nothing
        If fam Is Nothing Then Return Nothing
        Dim foundTypes As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim symIds As ISet(Of ElementId) = fam.GetFamilySymbolIds
        For Each sId As ElementId In symIds
            Dim elem As Element = doc.GetElement(sId)
            Dim sym As FamilySymbol = TryCast(elem, FamilySymbol)
            If sym IsNot Nothing Then foundTypes.Add(Trim(sym.Name))
        Next sId
        Return foundTypes
    End Function
#End Region

#Region "Deck Profiles"
    ''' <summary>
    ''' Rebuilds AvailabledeckProfilesMap from profile families, preferring composite deck. If a
    ''' family named exactly "Form Deck_Composite" exists, only it is used. Otherwise, if any family
    ''' name contains "Composite" and not "Non", only such families are used; failing both, every
    ''' profile family is used.
    ''' </summary>
    Private Sub GetProjectDeckProfiles()
        Dim doc As Document = pApplication.ActiveUIDocument.Document
        If doc Is Nothing Then Return
        AvailabledeckProfilesMap.Clear()
        Dim revitFamiliesList As List(Of Family) = RevitDBUtils.GetFamiliesOfCat(BuiltInCategory.OST_ProfileFamilies)

        Dim hasFormDeckComposite As Boolean = False
        Dim hasComposite As Boolean = False
        ' First pass only sets the two flags; it can stop early because an exact "Form
        ' Deck_Composite" match overrides every other choice.
        For Each fam As Family In revitFamiliesList
            If fam Is Nothing Then Continue For
            Dim name As String = fam.Name
            If String.Compare(name, "Form Deck_Composite", True) = 0 Then
                hasFormDeckComposite = True
                hasComposite = True
                Exit For
            ElseIf name.IndexOf("Composite", StringComparison.CurrentCultureIgnoreCase) <> -1 Then
                ' "Non" is excluded so that names like "Deck_NonComposite" or "Non-Composite Deck"
                ' do not count as composite.
                If name.IndexOf("Non", StringComparison.CurrentCultureIgnoreCase) = -1 Then hasComposite = True
            End If
        Next fam
        For Each fam As Family In revitFamiliesList
            If fam Is Nothing Then Continue For
            Dim name As String = fam.Name
            If hasFormDeckComposite AndAlso String.Compare(name, "Form Deck_Composite", True) <> 0 Then Continue For
            ' Example: with "Metal Deck Composite" and "Deck Non-Composite" present, hasComposite
            ' is True and only the first family's symbols are read.
            Dim isComposite As Boolean = name.IndexOf("Composite", StringComparison.CurrentCultureIgnoreCase) <> -1 AndAlso
                                         name.IndexOf("Non", StringComparison.CurrentCultureIgnoreCase) = -1
            If hasComposite AndAlso Not isComposite Then Continue For
            Dim symbolIds As ISet(Of ElementId) = fam.GetFamilySymbolIds()
            For Each symbId As ElementId In symbolIds
                Dim elem As Element = doc.GetElement(symbId)
                Dim deckprofile As FamilySymbol = TryCast(elem, FamilySymbol)
                If deckprofile IsNot Nothing Then
                    ' Filled in by GetDeckProfileParameters; only symbols for which it returns
                    ' True reach the map.
                    Dim pars As New DeckProfileParameters(0, 0, 0, 0)
                    If GetDeckProfileParameters(deckprofile, pars) Then AvailabledeckProfilesMap(pars) = deckprofile
                End If
            Next symbId
        Next fam

    End Sub

#End Region


End Module
