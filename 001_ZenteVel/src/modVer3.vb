' Reads and writes a binary exchange model that pairs Revit elements with records carrying a
' second identifier, ETABSGUID, and then answers lookups against it. SaveAutoDeskModel and
' OpenAutoDeskModel walk the same order with FilePut and FileGet: a version number and version
' text, four flags, thirteen counts, and then one block of records per kind. Opening fills the
' 1-based arrays of S_AutoDeskModel and builds SortedDictionary indexes that map numeric ID,
' unique-ID string and parsed GUID to array positions. A version-5 file then adds a trailer of
' GUID maps, deletion sets and mesh groupings, which are converted to unique-ID and ID keyed forms
' once all of them are read. The lookup members of S_AutoDeskModel branch on VersionNo: versions 3
' and 4 match by numeric ID and object-number markers, and later files by unique ID, ID and GUID
' in turn. Several record properties read the shared EXRFileVersionNumber, which OpenAutoDeskModel
' sets before any record is loaded.
Imports ZenteVel.ZenleLixXRevitGeom
Imports Autodesk.Revit.DB
Module modVer3

    ''' <summary>
    ''' Writes the model to an already open file number in exactly the order OpenAutoDeskModel reads
    ''' it, so adding, removing or reordering any FilePut here needs the matching FileGet change
    ''' there. Every count is written before any record, and each record array is walked from index
    ''' 1 to its count. The arrays must therefore hold at least count + 1 elements, and element 0 is
    ''' never written. The record structures are stored field by field as FilePut lays them out, so
    ''' their field order and types are part of the file format.
    ''' </summary>
    Public Sub SaveAutoDeskModel(ByRef AutoDeskModel As S_AutoDeskModel, ByVal fn As Integer)

        FilePut(fn, AutoDeskModel.VersionNo)
        ' The version text is wrapped in strString, so it is stored together with the two integer
        ' fields on either side of it. OpenAutoDeskModel reads it back through the same structure,
        ' and reading it as a bare string would misalign every value after it.
        Dim versionString As strString
        versionString.textValue = AutoDeskModel.Version
        FilePut(fn, versionString)
        ' The four flags come next, followed by thirteen counts in the same order as the record
        ' blocks below. A reader sizes every array from these counts before it reads any record,
        ' so a count that disagrees with its block corrupts everything that follows it.
        FilePut(fn, AutoDeskModel.ModelAvailable)
        FilePut(fn, AutoDeskModel.IsRevitModelAvailable)
        FilePut(fn, AutoDeskModel.IsUpdatingETABSModel)
        FilePut(fn, AutoDeskModel.SelectedObjectOnly)
        FilePut(fn, AutoDeskModel.NumberRevitLevels)
        FilePut(fn, AutoDeskModel.NumberRevitLines)
        FilePut(fn, AutoDeskModel.NumberRevitWalls)
        FilePut(fn, AutoDeskModel.NumberRevitGrids)
        FilePut(fn, AutoDeskModel.NumberRevitFloors)
        FilePut(fn, AutoDeskModel.NumberRevitFootings)
        FilePut(fn, AutoDeskModel.NumberRevitArcs)
        FilePut(fn, AutoDeskModel.NumberRevitMaterials)
        FilePut(fn, AutoDeskModel.NumberRevitLoadCases)
        FilePut(fn, AutoDeskModel.NumberRevitLoadCombos)
        FilePut(fn, AutoDeskModel.NumberRevitPointLoads)
        FilePut(fn, AutoDeskModel.NumberRevitLineLoads)
        FilePut(fn, AutoDeskModel.NumberRevitAreaLoads)

        Dim i As Integer
        ' Levels are the only block whose trailing integer carries model data, namely
        ' StoryObjectNo. Every other block below writes a literal 0 after each record instead.
        For i = 1 To AutoDeskModel.NumberRevitLevels
            FilePut(fn, AutoDeskModel.RevitLevels(i))
            FilePut(fn, AutoDeskModel.StoryObjectNo(i))
        Next

        For i = 1 To AutoDeskModel.NumberRevitLines
            FilePut(fn, AutoDeskModel.RevitLines(i))
            ' The literal 0 is an Integer, so it takes the same four bytes that OpenAutoDeskModel
            ' reads into LineObjectNo. A reloaded model therefore has object number 0 for every
            ' line. That value matches neither the -1 erased marker nor the -2 no-counterpart
            ' marker tested by the version 3 and 4 lookups, and it is not positive, so
            ' FindMeshedLines skips such lines.
            FilePut(fn, 0)
        Next

        For i = 1 To AutoDeskModel.NumberRevitWalls
            FilePut(fn, AutoDeskModel.RevitWalls(i))
            FilePut(fn, 0)
        Next

        ' Grid records also carry a trailing integer. The reader consumes it into a local array
        ' and then discards it.
        For i = 1 To AutoDeskModel.NumberRevitGrids
            FilePut(fn, AutoDeskModel.RevitGrids(i))
            FilePut(fn, 0)
        Next

        For i = 1 To AutoDeskModel.NumberRevitFloors
            FilePut(fn, AutoDeskModel.RevitFloors(i))
            FilePut(fn, 0)
        Next

        ' Footings follow the same record-plus-integer pattern as grids, and their trailing
        ' integer is also dropped on reading.
        For i = 1 To AutoDeskModel.NumberRevitFootings
            FilePut(fn, AutoDeskModel.RevitFootings(i))
            FilePut(fn, 0)
        Next

        ' Arcs are the only block written without a trailing integer, and the reader expects none,
        ' so the two sides must stay in step here.
        For i = 1 To AutoDeskModel.NumberRevitArcs
            FilePut(fn, AutoDeskModel.RevitArcs(i))
        Next

        ' The zero written after each material becomes MaterialObjectNo when the file is read
        ' back.
        For i = 1 To AutoDeskModel.NumberRevitMaterials
            FilePut(fn, AutoDeskModel.RevitMaterials(i))
            FilePut(fn, 0)
        Next

        For i = 1 To AutoDeskModel.NumberRevitLoadCases
            FilePut(fn, AutoDeskModel.RevitLoadCases(i))
            FilePut(fn, 0)
        Next

        For i = 1 To AutoDeskModel.NumberRevitLoadCombos
            FilePut(fn, AutoDeskModel.RevitLoadCombos(i))
            FilePut(fn, 0)
        Next

        ' Point, line and area loads each get a zero after the record, which is read into
        ' PointLoadObjectNo, LineLoadObjectNo and AreaLoadObjectNo respectively.
        For i = 1 To AutoDeskModel.NumberRevitPointLoads
            FilePut(fn, AutoDeskModel.RevitPointLoads(i))
            FilePut(fn, 0)
        Next

        For i = 1 To AutoDeskModel.NumberRevitLineLoads
            FilePut(fn, AutoDeskModel.RevitLineLoads(i))
            FilePut(fn, 0)
        Next

        For i = 1 To AutoDeskModel.NumberRevitAreaLoads
            FilePut(fn, AutoDeskModel.RevitAreaLoads(i))
            FilePut(fn, 0)
        Next

    End Sub

    ''' <summary>
    ''' Reads a model written in the layout above from an open file number into AutoDeskModel. It
    ''' returns False for a negative version, for versions 1 and 2, and for versions above 5; the
    ''' last two cases also show a message box. Versions 3 to 5 read the common body, and only
    ''' version 5 goes on to read the trailer. A version of 0 passes every check and returns True
    ''' with the model as Initialize left it. Read errors raised by FileGet are not caught here and
    ''' reach the caller.
    ''' </summary>
    Public Function OpenAutoDeskModel(ByRef AutoDeskModel As S_AutoDeskModel, ByVal fn As Integer) As Boolean

        ' Initialize runs first so that every dictionary and set exists even when a block is
        ' empty. columnStacks is created only there, so the column loop below adds to that
        ' instance and never recreates it.
        AutoDeskModel.Initialize()
        FileGet(fn, AutoDeskModel.VersionNo)
        ' The version number is the first Integer in the file, and every later branch depends on
        ' it.
        If AutoDeskModel.VersionNo < 0 Then Return False

        If AutoDeskModel.VersionNo = 1 Or AutoDeskModel.VersionNo = 2 Then
            MsgBox("This .EXR file was created by an older version of ETABS or ZenleLixXRevit, and is not compatible with the present version of these programs. Please export a new .EXR file from the current version of ETABS or ZenleLixXRevit.", MsgBoxStyle.OkOnly)
            Return False
        End If

        If AutoDeskModel.VersionNo > 5 Then
            MsgBox("This .EXR file was created by a newer version of ETABS, SAP2000, or CSIxRevit, and is not compatible with the present version of this program.", MsgBoxStyle.OkOnly)
            Return False
        End If

        Dim i As Integer
        Dim indices As List(Of Integer)

        If AutoDeskModel.VersionNo = 3 Or AutoDeskModel.VersionNo = 4 Or AutoDeskModel.VersionNo = 5 Then

            ' The shared EXRFileVersionNumber must be set before any record is read.
            ' isOpeningProp, LineType and ArcNo, which are used while the indexes below are built,
            ' branch on it.
            EXRFileVersionNumber = AutoDeskModel.VersionNo

            Dim versionString As strString
            versionString.textValue = ""
            ' FileGet fills the whole strString, including both integer fields around the text,
            ' which keeps the read position aligned with what SaveAutoDeskModel wrote.
            FileGet(fn, versionString)
            AutoDeskModel.Version = versionString.textValue

            FileGet(fn, AutoDeskModel.ModelAvailable)
            FileGet(fn, AutoDeskModel.IsRevitModelAvailable)
            FileGet(fn, AutoDeskModel.IsUpdatingETABSModel)
            FileGet(fn, AutoDeskModel.SelectedObjectOnly)
            ' Counts are read in the same order SaveAutoDeskModel wrote them, and each one becomes
            ' the highest valid index of its array.
            FileGet(fn, AutoDeskModel.NumberRevitLevels)
            FileGet(fn, AutoDeskModel.NumberRevitLines)
            FileGet(fn, AutoDeskModel.NumberRevitWalls)
            FileGet(fn, AutoDeskModel.NumberRevitGrids)
            FileGet(fn, AutoDeskModel.NumberRevitFloors)
            FileGet(fn, AutoDeskModel.NumberRevitFootings)
            FileGet(fn, AutoDeskModel.NumberRevitArcs)
            FileGet(fn, AutoDeskModel.NumberRevitMaterials)
            FileGet(fn, AutoDeskModel.NumberRevitLoadCases)
            FileGet(fn, AutoDeskModel.NumberRevitLoadCombos)
            FileGet(fn, AutoDeskModel.NumberRevitPointLoads)
            FileGet(fn, AutoDeskModel.NumberRevitLineLoads)
            FileGet(fn, AutoDeskModel.NumberRevitAreaLoads)

            ' Arrays are resized only when a count is positive; with a zero count the small arrays
            ' from Initialize remain. ReDim to the count gives indices 0..count, and index 0 is
            ' unused. RevitSpliceLevels and RevitETABSColumnSplices are sized here alongside their
            ' records but are filled only from the version-5 trailer.
            If AutoDeskModel.NumberRevitLevels > 0 Then
                ReDim AutoDeskModel.RevitLevels(AutoDeskModel.NumberRevitLevels)
                ReDim AutoDeskModel.StoryObjectNo(AutoDeskModel.NumberRevitLevels)
                ReDim AutoDeskModel.RevitSpliceLevels(AutoDeskModel.NumberRevitLevels)
            End If
            If AutoDeskModel.NumberRevitLines > 0 Then
                ReDim AutoDeskModel.RevitLines(AutoDeskModel.NumberRevitLines)
                ReDim AutoDeskModel.LineObjectNo(AutoDeskModel.NumberRevitLines)
                ReDim AutoDeskModel.RevitETABSColumnSplices(AutoDeskModel.NumberRevitLines)
            End If
            If AutoDeskModel.NumberRevitWalls > 0 Then
                ReDim AutoDeskModel.RevitWalls(AutoDeskModel.NumberRevitWalls)
                ReDim AutoDeskModel.WallAreaObjectNo(AutoDeskModel.NumberRevitWalls)
            End If
            If AutoDeskModel.NumberRevitGrids > 0 Then
                ReDim AutoDeskModel.RevitGrids(AutoDeskModel.NumberRevitGrids)
            End If
            If AutoDeskModel.NumberRevitFloors > 0 Then
                ReDim AutoDeskModel.RevitFloors(AutoDeskModel.NumberRevitFloors)
                ReDim AutoDeskModel.FloorAreaObjectNo(AutoDeskModel.NumberRevitFloors)
            End If
            If AutoDeskModel.NumberRevitFootings > 0 Then
                ReDim AutoDeskModel.RevitFootings(AutoDeskModel.NumberRevitFootings)
            End If
            If AutoDeskModel.NumberRevitArcs > 0 Then
                ReDim AutoDeskModel.RevitArcs(AutoDeskModel.NumberRevitArcs)
            End If
            If AutoDeskModel.NumberRevitMaterials > 0 Then
                ReDim AutoDeskModel.RevitMaterials(AutoDeskModel.NumberRevitMaterials)
                ReDim AutoDeskModel.MaterialObjectNo(AutoDeskModel.NumberRevitMaterials)
            End If
            If AutoDeskModel.NumberRevitLoadCases > 0 Then
                ReDim AutoDeskModel.RevitLoadCases(AutoDeskModel.NumberRevitLoadCases)
                ReDim AutoDeskModel.LoadCaseObjectNo(AutoDeskModel.NumberRevitLoadCases)
            End If
            If AutoDeskModel.NumberRevitLoadCombos > 0 Then
                ReDim AutoDeskModel.RevitLoadCombos(AutoDeskModel.NumberRevitLoadCombos)
                ReDim AutoDeskModel.LoadComboObjectNo(AutoDeskModel.NumberRevitLoadCombos)
            End If
            If AutoDeskModel.NumberRevitPointLoads > 0 Then
                ReDim AutoDeskModel.RevitPointLoads(AutoDeskModel.NumberRevitPointLoads)
                ReDim AutoDeskModel.PointLoadObjectNo(AutoDeskModel.NumberRevitPointLoads)
            End If
            If AutoDeskModel.NumberRevitLineLoads > 0 Then
                ReDim AutoDeskModel.RevitLineLoads(AutoDeskModel.NumberRevitLineLoads)
                ReDim AutoDeskModel.LineLoadObjectNo(AutoDeskModel.NumberRevitLineLoads)
            End If
            If AutoDeskModel.NumberRevitAreaLoads > 0 Then
                ReDim AutoDeskModel.RevitAreaLoads(AutoDeskModel.NumberRevitAreaLoads)
                ReDim AutoDeskModel.AreaLoadObjectNo(AutoDeskModel.NumberRevitAreaLoads)
            End If

            ' Levels
            AutoDeskModel.levelIndicesByElevation = New SortedDictionary(Of Double, Integer)(New cLevelElevCompare)
            ' The first level to claim an elevation keeps it, because equal elevations, as judged
            ' by cLevelElevCompare, do not overwrite an existing key. Levels written by
            ' SetRevitLevels have slot 2 repeating slot 1's elevation, so the map points at slot
            ' 1. For example, elevations 0, 0 and 12 give {0 → 1, 12 → 3}.
            For i = 1 To AutoDeskModel.NumberRevitLevels
                FileGet(fn, AutoDeskModel.RevitLevels(i))
                If Not AutoDeskModel.levelIndicesByElevation.ContainsKey(AutoDeskModel.RevitLevels(i).Elevation) Then
                    AutoDeskModel.levelIndicesByElevation(AutoDeskModel.RevitLevels(i).Elevation) = i
                End If
                ' Each level record is followed by its StoryObjectNo, so the record and its
                ' integer must be read in this order.
                FileGet(fn, AutoDeskModel.StoryObjectNo(i))
            Next

            ' Lines
            AutoDeskModel.rvtLinesIDsToIndices = New SortedDictionary(Of Integer, Integer)
            AutoDeskModel.rvtLinesUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            AutoDeskModel.rvtLinesETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            ' Each line record is followed by its object number, which the version 3 and 4 lookups
            ' test for -1, -2 or a positive value.
            For i = 1 To AutoDeskModel.NumberRevitLines
                FileGet(fn, AutoDeskModel.RevitLines(i))
                FileGet(fn, AutoDeskModel.LineObjectNo(i))
                ' Assignment through the indexer means that a repeated unique ID leaves the last
                ' line with that key. Later lookups by that unique ID then resolve to that line
                ' only.
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(i).GUIDS.RevitGUID) Then
                    AutoDeskModel.rvtLinesUniqueIdsToIndices(AutoDeskModel.RevitLines(i).GUIDS.RevitGUID) = i
                End If
                ' GUID indexes are built only for version 5 and later. A GUID string that fails to
                ' parse throws inside New Guid and the exception is swallowed, so the line is
                ' still loaded but cannot be found by GUID.
                If EXRFileVersionNumber >= 5 And Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(i).GUIDS.ETABSGUID) Then
                    Try
                        Dim etabsNewGuid As New Guid(AutoDeskModel.RevitLines(i).GUIDS.ETABSGUID)
                        AutoDeskModel.rvtLinesETABSGuidsToIndices(etabsNewGuid) = i
                    Catch ex As Exception

                    End Try
                End If
                ' Each column is filed in columnStacks under its first node's plan position (z
                ' dropped), and then under the lower of its two end elevations. This gives every
                ' plan position a bottom-to-top sequence that GetPhysicalColumn walks. Two columns
                ' at one plan point whose bottoms the elevation comparer treats as equal leave
                ' only the later index.
                If AutoDeskModel.RevitLines(i).LineType = eFRAME.Column Then
                    Dim nodalPoint As XYZ = AutoDeskModel.RevitLines(i).NodePoint1_2D
                    If Not AutoDeskModel.columnStacks.ContainsKey(nodalPoint) Then
                        AutoDeskModel.columnStacks(nodalPoint) = New SortedDictionary(Of Double, Integer)(New cLevelElevCompare)
                    End If
                    ' The key is the lower end, so a column drawn top-down files under the same
                    ' elevation as one drawn bottom-up. For example, z1 = 24 and z2 = 12 give the
                    ' key 12.
                    Dim zBottom As Double = Math.Min(AutoDeskModel.RevitLines(i).z1, AutoDeskModel.RevitLines(i).z2)
                    AutoDeskModel.columnStacks(nodalPoint)(zBottom) = i
                End If
                Dim lineId As Integer = AutoDeskModel.RevitLines(i).ID
                ' IDs of zero or below are not indexed, so a lookup by such an ID misses and falls
                ' through to the next identifier.
                If lineId > 0 Then
                    AutoDeskModel.rvtLinesIDsToIndices(lineId) = i
                End If
            Next

            ' Walls
            AutoDeskModel.rvtWallsIDsToIndices = New SortedDictionary(Of Integer, Integer)
            AutoDeskModel.rvtWallsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            AutoDeskModel.rvtWallsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            AutoDeskModel.rvtWallOpeningUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            AutoDeskModel.rvtWallOpeningETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            ' Wall records, like lines, are each followed by an object number, read here into
            ' WallAreaObjectNo.
            For i = 1 To AutoDeskModel.NumberRevitWalls
                FileGet(fn, AutoDeskModel.RevitWalls(i))
                FileGet(fn, AutoDeskModel.WallAreaObjectNo(i))
                ' Openings and solid walls go into separate maps. The test goes through
                ' isOpeningProp, so version 3 and 4 files classify walls by |ID| = 9999 and later
                ' ones by the IsOpening byte.
                If AutoDeskModel.RevitWalls(i).isOpeningProp Then
                    If Not String.IsNullOrEmpty(AutoDeskModel.RevitWalls(i).GUIDS.RevitGUID) Then
                        ' Wall openings keep a single index per unique ID, and the last opening
                        ' with that unique ID wins.
                        AutoDeskModel.rvtWallOpeningUniqueIdsToIndices(AutoDeskModel.RevitWalls(i).GUIDS.RevitGUID) = i
                    End If
                    If EXRFileVersionNumber >= 5 And Not String.IsNullOrEmpty(AutoDeskModel.RevitWalls(i).GUIDS.ETABSGUID) Then
                        Try
                            Dim etabsNewGuid As New Guid(AutoDeskModel.RevitWalls(i).GUIDS.ETABSGUID)
                            AutoDeskModel.rvtWallOpeningETABSGuidsToIndices(etabsNewGuid) = i
                        Catch ex As Exception

                        End Try
                    End If
                Else
                    ' Solid walls keep every index for a unique ID in a list, since one Revit wall
                    ' can appear as several records. FindMeshedWalls and GetRevitWallIndex rely on
                    ' that list. For example, unique ID U on records 4 and 9 gives U → [4, 9].
                    Dim uniqueId As String = AutoDeskModel.RevitWalls(i).GUIDS.RevitGUID
                    If Not String.IsNullOrEmpty(uniqueId) Then
                        If AutoDeskModel.rvtWallsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                            AutoDeskModel.rvtWallsUniqueIdsToIndices(uniqueId).Add(i)
                        Else
                            indices = New List(Of Integer)
                            indices.Add(i)
                            AutoDeskModel.rvtWallsUniqueIdsToIndices(uniqueId) = indices
                        End If
                    End If
                    If EXRFileVersionNumber >= 5 And Not String.IsNullOrEmpty(AutoDeskModel.RevitWalls(i).GUIDS.ETABSGUID) Then
                        Try
                            Dim etabsNewGuid As New Guid(AutoDeskModel.RevitWalls(i).GUIDS.ETABSGUID)
                            AutoDeskModel.rvtWallsETABSGuidsToIndices(etabsNewGuid) = i
                        Catch ex As Exception

                        End Try
                    End If
                    ' Only solid walls get an ID entry, so wall openings cannot be reached by
                    ' numeric ID.
                    Dim wallId As Integer = AutoDeskModel.RevitWalls(i).ID
                    If wallId > 0 Then
                        AutoDeskModel.rvtWallsIDsToIndices(wallId) = i
                    End If
                End If
            Next

            ' Grids
            Dim gridObjectNo(AutoDeskModel.NumberRevitGrids) As Integer
            AutoDeskModel.rvtGridsUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            AutoDeskModel.rvtGridsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            For i = 1 To AutoDeskModel.NumberRevitGrids
                FileGet(fn, AutoDeskModel.RevitGrids(i))
                FileGet(fn, gridObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitGrids(i).GUIDS.RevitGUID) Then
                    AutoDeskModel.rvtGridsUniqueIdsToIndices(AutoDeskModel.RevitGrids(i).GUIDS.RevitGUID) = i
                End If
                If EXRFileVersionNumber >= 5 And Not String.IsNullOrEmpty(AutoDeskModel.RevitGrids(i).GUIDS.ETABSGUID) Then
                    Try
                        Dim etabsNewGuid As New Guid(AutoDeskModel.RevitGrids(i).GUIDS.ETABSGUID)
                        AutoDeskModel.rvtGridsETABSGuidsToIndices(etabsNewGuid) = i
                    Catch ex As Exception

                    End Try
                End If
            Next

            ' Floors
            AutoDeskModel.rvtFloorsIDsToIndices = New SortedDictionary(Of Integer, Integer)
            AutoDeskModel.rvtFloorsUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            AutoDeskModel.rvtFloorsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            AutoDeskModel.rvtFloorOpeningUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            AutoDeskModel.rvtFloorOpeningETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            For i = 1 To AutoDeskModel.NumberRevitFloors
                FileGet(fn, AutoDeskModel.RevitFloors(i))
                FileGet(fn, AutoDeskModel.FloorAreaObjectNo(i))
                ' IsOpening on a floor tests the ID against ±9998 and also the X(0) slot, so each
                ' floor record's X array must exist. Floor openings gather every index per unique
                ' ID in a list, while solid floors keep a single index; this is the reverse of the
                ' wall maps.
                If AutoDeskModel.RevitFloors(i).IsOpening Then
                    If Not String.IsNullOrEmpty(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID) Then
                        If AutoDeskModel.rvtFloorOpeningUniqueIdsToIndices.ContainsKey(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID) Then
                            AutoDeskModel.rvtFloorOpeningUniqueIdsToIndices(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID).Add(i)
                        Else
                            indices = New List(Of Integer)
                            indices.Add(i)
                            AutoDeskModel.rvtFloorOpeningUniqueIdsToIndices(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID) = indices
                        End If
                    End If
                    If EXRFileVersionNumber >= 5 And Not String.IsNullOrEmpty(AutoDeskModel.RevitFloors(i).GUIDS.ETABSGUID) Then
                        Try
                            Dim etabsNewGuid As New Guid(AutoDeskModel.RevitFloors(i).GUIDS.ETABSGUID)
                            AutoDeskModel.rvtFloorOpeningETABSGuidsToIndices(etabsNewGuid) = i
                        Catch ex As Exception

                        End Try
                    End If
                Else
                    If Not String.IsNullOrEmpty(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID) Then
                        AutoDeskModel.rvtFloorsUniqueIdsToIndices(AutoDeskModel.RevitFloors(i).GUIDS.RevitGUID) = i
                    End If
                    If EXRFileVersionNumber >= 5 And Not String.IsNullOrEmpty(AutoDeskModel.RevitFloors(i).GUIDS.ETABSGUID) Then
                        Try
                            Dim etabsNewGuid As New Guid(AutoDeskModel.RevitFloors(i).GUIDS.ETABSGUID)
                            AutoDeskModel.rvtFloorsETABSGuidsToIndices(etabsNewGuid) = i
                        Catch ex As Exception

                        End Try
                    End If
                    Dim floorId As Integer = AutoDeskModel.RevitFloors(i).ID
                    ' Besides non-positive IDs, the values 9998, 9999 and 1000 are kept out of the
                    ' ID map. The first two are the same values that IsOpening and IsSloped test.
                    If floorId > 0 AndAlso floorId <> 9998 AndAlso floorId <> 9999 AndAlso floorId <> 1000 Then
                        AutoDeskModel.rvtFloorsIDsToIndices(floorId) = i
                    End If
                End If
            Next

            ' Footings
            Dim footingObjectNo(AutoDeskModel.NumberRevitFootings) As Integer
            For i = 1 To AutoDeskModel.NumberRevitFootings
                FileGet(fn, AutoDeskModel.RevitFootings(i))
                FileGet(fn, footingObjectNo(i))
            Next

            ' Arcs
            For i = 1 To AutoDeskModel.NumberRevitArcs
                FileGet(fn, AutoDeskModel.RevitArcs(i))
            Next

            ' Materials
            AutoDeskModel.rvtMaterialNameToIndices = New SortedDictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For i = 1 To AutoDeskModel.NumberRevitMaterials
                FileGet(fn, AutoDeskModel.RevitMaterials(i))
                FileGet(fn, AutoDeskModel.MaterialObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitMaterials(i).MaterialName) Then
                    AutoDeskModel.rvtMaterialNameToIndices(AutoDeskModel.RevitMaterials(i).MaterialName) = i
                End If
            Next

            ' Load cases
            AutoDeskModel.rvtLoadCaseNamesToIndices = New SortedDictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For i = 1 To AutoDeskModel.NumberRevitLoadCases
                FileGet(fn, AutoDeskModel.RevitLoadCases(i))
                FileGet(fn, AutoDeskModel.LoadCaseObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitLoadCases(i).Name) Then
                    AutoDeskModel.rvtLoadCaseNamesToIndices(AutoDeskModel.RevitLoadCases(i).Name) = i
                End If
            Next

            ' Load combos
            AutoDeskModel.rvtLoadComboNamesToIndices = New SortedDictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For i = 1 To AutoDeskModel.NumberRevitLoadCombos
                FileGet(fn, AutoDeskModel.RevitLoadCombos(i))
                FileGet(fn, AutoDeskModel.LoadComboObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitLoadCombos(i).Name) Then
                    AutoDeskModel.rvtLoadComboNamesToIndices(AutoDeskModel.RevitLoadCombos(i).Name) = i
                End If
            Next

            ' Point loads
            AutoDeskModel.rvtPointLoadsUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            AutoDeskModel.rvtPointLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            AutoDeskModel.rvtPointLoadIDsToIndices = New SortedDictionary(Of Integer, Integer)
            ' Point loads get unique-ID, GUID and ID maps, each holding one index per key, and
            ' later records overwrite earlier ones.
            For i = 1 To AutoDeskModel.NumberRevitPointLoads
                FileGet(fn, AutoDeskModel.RevitPointLoads(i))
                FileGet(fn, AutoDeskModel.PointLoadObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitPointLoads(i).GUIDS.RevitGUID) Then
                    AutoDeskModel.rvtPointLoadsUniqueIdsToIndices(AutoDeskModel.RevitPointLoads(i).GUIDS.RevitGUID) = i
                End If
                If EXRFileVersionNumber >= 5 And Not String.IsNullOrEmpty(AutoDeskModel.RevitPointLoads(i).GUIDS.ETABSGUID) Then
                    Try
                        Dim etabsNewGuid As New Guid(AutoDeskModel.RevitPointLoads(i).GUIDS.ETABSGUID)
                        AutoDeskModel.rvtPointLoadsETABSGuidsToIndices(etabsNewGuid) = i
                    Catch ex As Exception

                    End Try
                End If
                Dim pointLoadId As Integer = AutoDeskModel.RevitPointLoads(i).ID
                If pointLoadId > 0 Then
                    AutoDeskModel.rvtPointLoadIDsToIndices(pointLoadId) = i
                End If
            Next

            ' Line loads
            AutoDeskModel.rvtLineLoadIDsToIndices = New SortedDictionary(Of Integer, Integer)
            AutoDeskModel.rvtLineLoadsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            AutoDeskModel.rvtLineLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            ' Line loads keep a list of indices per unique ID, because several records can share
            ' one Revit load, and GetRevitLineLoadIndices returns that whole list.
            For i = 1 To AutoDeskModel.NumberRevitLineLoads
                FileGet(fn, AutoDeskModel.RevitLineLoads(i))
                FileGet(fn, AutoDeskModel.LineLoadObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitLineLoads(i).GUIDS.RevitGUID) Then
                    If AutoDeskModel.rvtLineLoadsUniqueIdsToIndices.ContainsKey(AutoDeskModel.RevitLineLoads(i).GUIDS.RevitGUID) Then
                        AutoDeskModel.rvtLineLoadsUniqueIdsToIndices(AutoDeskModel.RevitLineLoads(i).GUIDS.RevitGUID).Add(i)
                    Else
                        indices = New List(Of Integer)
                        indices.Add(i)
                        AutoDeskModel.rvtLineLoadsUniqueIdsToIndices(AutoDeskModel.RevitLineLoads(i).GUIDS.RevitGUID) = indices
                    End If
                End If
                If EXRFileVersionNumber >= 5 And Not String.IsNullOrEmpty(AutoDeskModel.RevitLineLoads(i).GUIDS.ETABSGUID) Then
                    Try
                        Dim etabsNewGuid As New Guid(AutoDeskModel.RevitLineLoads(i).GUIDS.ETABSGUID)
                        AutoDeskModel.rvtLineLoadsETABSGuidsToIndices(etabsNewGuid) = i
                    Catch ex As Exception

                    End Try
                End If
                Dim lineLoadId As Integer = AutoDeskModel.RevitLineLoads(i).ID
                If lineLoadId > 0 Then
                    AutoDeskModel.rvtLineLoadIDsToIndices(lineLoadId) = i
                End If
            Next

            ' Area loads
            AutoDeskModel.rvtAreaLoadIDsToIndices = New SortedDictionary(Of Integer, Integer)
            AutoDeskModel.rvtAreaLoadsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            AutoDeskModel.rvtAreaLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            ' Area loads mirror line loads: one list per unique ID, and a single index per GUID
            ' and per positive ID.
            For i = 1 To AutoDeskModel.NumberRevitAreaLoads
                FileGet(fn, AutoDeskModel.RevitAreaLoads(i))
                FileGet(fn, AutoDeskModel.AreaLoadObjectNo(i))
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitAreaLoads(i).GUIDS.RevitGUID) Then
                    If AutoDeskModel.rvtAreaLoadsUniqueIdsToIndices.ContainsKey(AutoDeskModel.RevitAreaLoads(i).GUIDS.RevitGUID) Then
                        AutoDeskModel.rvtAreaLoadsUniqueIdsToIndices(AutoDeskModel.RevitAreaLoads(i).GUIDS.RevitGUID).Add(i)
                    Else
                        indices = New List(Of Integer)
                        indices.Add(i)
                        AutoDeskModel.rvtAreaLoadsUniqueIdsToIndices(AutoDeskModel.RevitAreaLoads(i).GUIDS.RevitGUID) = indices
                    End If
                End If
                If EXRFileVersionNumber >= 5 And Not String.IsNullOrEmpty(AutoDeskModel.RevitAreaLoads(i).GUIDS.ETABSGUID) Then
                    Try
                        Dim etabsNewGuid As New Guid(AutoDeskModel.RevitAreaLoads(i).GUIDS.ETABSGUID)
                        AutoDeskModel.rvtAreaLoadsETABSGuidsToIndices(etabsNewGuid) = i
                    Catch ex As Exception

                    End Try
                End If
                Dim areaLoadId As Integer = AutoDeskModel.RevitAreaLoads(i).ID
                If areaLoadId > 0 Then
                    AutoDeskModel.rvtAreaLoadIDsToIndices(areaLoadId) = i
                End If
            Next

        End If

        ' The trailer exists only in version 5 and must be read in exactly this order. Each reader
        ' helper takes a count and then that many entries, so a single miscount misaligns
        ' everything after it. The values read into unusedFlag, unusedCount and the two local GUID
        ' sets serve only to advance the file position.
        If AutoDeskModel.VersionNo = 5 Then

            Dim unusedFlag As Boolean
            Dim unusedCount As Integer

            ' Strings in the trailer use the Integer-length layout of ReadAutodeskModelString, not
            ' the strString wrapper used for the header version text.
            AutoDeskModel.originatingProgramName = ReadAutodeskModelString(fn)
            AutoDeskModel.originatingProgramVersion = ReadAutodeskModelString(fn)
            FileGet(fn, unusedFlag)

            ' These maps fill the dictionaries Initialize created. They must be read before the
            ' conversions at the end of this block, which depend on them.
            ReadGuidStringDictionary(fn, AutoDeskModel.storyGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.storyGuidsToRevitIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.gridGuidsToRevitUniqueIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.lineGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.lineGuidsToRevitIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.floorAreaGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.floorAreaGuidsToRevitIds)
            unusedCount = 0
            ' The count read here sits between the floor and wall maps and is not used; reading it
            ' keeps the next map aligned.
            FileGet(fn, unusedCount)
            ReadGuidStringDictionary(fn, AutoDeskModel.wallAreaGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.wallAreaGuidsToRevitIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.wallOpeningGuidsToRevitUniqueIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.loadCaseGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.loadCaseGuidsToRevitIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.loadComboGuidsToRevitUniqueIds)
            ReadGuidIntDictionary(fn, AutoDeskModel.loadComboGuidsToRevitIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.PointLoadGuidsToRevitUniqueIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.AreaLoadGuidsToRevitUniqueIds)

            ' Deletion sets are read one per object kind, with line loads and area loads split
            ' into one set per force or moment component.
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLevelsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedGridsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLinesGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedFloorsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedWallsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLoadCasesGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLoadCombosGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedPointLoadsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsXGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsYGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsZGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsMXGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsMYGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedLineLoadsMZGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedAreaLoadsXGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedAreaLoadsYGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedAreaLoadsZGuids)

            Dim unusedGuids1 As New SortedSet(Of Guid)
            Dim unusedGuids2 As New SortedSet(Of Guid)
            ReadGuidSortedSet(fn, unusedGuids1)
            ReadGuidSortedSet(fn, unusedGuids2)

            ' Mesh groupings map one original GUID to the pieces it was split into. Frame pieces
            ' are stored as strings and area pieces as parsed GUIDs, which is why two reader
            ' helpers are used.
            ReadGuidToStringsSortedDictionary(fn, AutoDeskModel.meshedColumnObjectGuids)
            ReadGuidToStringsSortedDictionary(fn, AutoDeskModel.meshedBeamObjectGuids)
            ReadGuidToStringsSortedDictionary(fn, AutoDeskModel.meshedBraceObjectGuids)
            ReadGuidToGuidsSortedDictionary(fn, AutoDeskModel.meshedWallAreaObjectGuids)
            ReadGuidToGuidsSortedDictionary(fn, AutoDeskModel.meshedFloorAreaObjectGuids)

            ReadGuidSortedSet(fn, AutoDeskModel.deletedFloorOpeningsGuids)
            ReadGuidSortedSet(fn, AutoDeskModel.deletedWallOpeningsGuids)
            ReadGuidStringDictionary(fn, AutoDeskModel.floorOpeningGuidsToRevitUniqueIds)
            ReadGuidStringDictionary(fn, AutoDeskModel.wallOpeningGuidsToRevitUniqueIds)

            ' Splice data arrives only here, after all GUID tables. RevitSpliceLevels and
            ' RevitETABSColumnSplices were sized with the level and line counts, so these loops
            ' read exactly one entry per record.
            For i = 1 To AutoDeskModel.NumberRevitLevels
                FileGet(fn, AutoDeskModel.RevitSpliceLevels(i))
            Next

            For i = 1 To AutoDeskModel.NumberRevitLines
                FileGet(fn, AutoDeskModel.RevitETABSColumnSplices(i))
            Next

            FileGet(fn, unusedCount)
            FileGet(fn, unusedCount)

            ' Deletion sets are translated to unique-ID and ID form only after every map has been
            ' read. A deleted GUID without a mapping is dropped from the translated sets but
            ' remains in the GUID set, which the was...Erased methods check first.
            AutoDeskModel.deletedLevelsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLevelsGuids, AutoDeskModel.storyGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLevelsIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedLevelsGuids, AutoDeskModel.storyGuidsToRevitIds)
            AutoDeskModel.deletedGridsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedGridsGuids, AutoDeskModel.gridGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLinesUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLinesGuids, AutoDeskModel.lineGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLinesIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedLinesGuids, AutoDeskModel.lineGuidsToRevitIds)
            AutoDeskModel.deletedFloorsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedFloorsGuids, AutoDeskModel.floorAreaGuidsToRevitUniqueIds)
            AutoDeskModel.deletedFloorsIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedFloorsGuids, AutoDeskModel.floorAreaGuidsToRevitIds)
            AutoDeskModel.deletedFloorOpeningsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedFloorOpeningsGuids, AutoDeskModel.floorOpeningGuidsToRevitUniqueIds)
            AutoDeskModel.deletedWallsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedWallsGuids, AutoDeskModel.wallAreaGuidsToRevitUniqueIds)
            AutoDeskModel.deletedWallsIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedWallsGuids, AutoDeskModel.wallAreaGuidsToRevitIds)
            AutoDeskModel.deletedWallOpeningsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedWallOpeningsGuids, AutoDeskModel.wallOpeningGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLoadCaseUniquesIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLoadCasesGuids, AutoDeskModel.loadCaseGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLoadCaseIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedLoadCasesGuids, AutoDeskModel.loadCaseGuidsToRevitIds)
            AutoDeskModel.deletedLoadCombosUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLoadCombosGuids, AutoDeskModel.loadComboGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLoadCombosIds = ConvertETABSGuidsToIds(AutoDeskModel.deletedLoadCombosGuids, AutoDeskModel.loadComboGuidsToRevitIds)
            AutoDeskModel.deletedPointLoadsUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedPointLoadsGuids, AutoDeskModel.PointLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsXUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsXGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsYUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsYGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsZUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsZGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsMXUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsMXGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsMYUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsMYGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedLineLoadsMZUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedLineLoadsMZGuids, AutoDeskModel.LineLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedAreaLoadsXUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedAreaLoadsXGuids, AutoDeskModel.AreaLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedAreaLoadsYUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedAreaLoadsYGuids, AutoDeskModel.AreaLoadGuidsToRevitUniqueIds)
            AutoDeskModel.deletedAreaLoadsZUniqueIds = ConvertETABSGuidsToUniqueIds(AutoDeskModel.deletedAreaLoadsZGuids, AutoDeskModel.AreaLoadGuidsToRevitUniqueIds)

            ' Frame and floor mesh groupings are re-keyed by unique ID and by ID, so a lookup can
            ' start from whichever identifier the caller has. Wall groupings stay keyed by GUID
            ' only, and FindMeshedWalls works from them directly.
            AutoDeskModel.meshedColumnObjectUniqueIds = ConvertETABSGuidStringsToListOfUniqueIdsDict(AutoDeskModel.meshedColumnObjectGuids, AutoDeskModel.lineGuidsToRevitUniqueIds)
            AutoDeskModel.meshedColumnObjectIds = ConvertETABSGuidStringsToListOfIdsDict(AutoDeskModel.meshedColumnObjectGuids, AutoDeskModel.lineGuidsToRevitIds)
            AutoDeskModel.meshedBeamObjectUniqueIds = ConvertETABSGuidStringsToListOfUniqueIdsDict(AutoDeskModel.meshedBeamObjectGuids, AutoDeskModel.lineGuidsToRevitUniqueIds)
            AutoDeskModel.meshedBeamObjectIds = ConvertETABSGuidStringsToListOfIdsDict(AutoDeskModel.meshedBeamObjectGuids, AutoDeskModel.lineGuidsToRevitIds)
            AutoDeskModel.meshedBraceObjectUniqueIds = ConvertETABSGuidStringsToListOfUniqueIdsDict(AutoDeskModel.meshedBraceObjectGuids, AutoDeskModel.lineGuidsToRevitUniqueIds)
            AutoDeskModel.meshedBraceObjectIds = ConvertETABSGuidStringsToListOfIdsDict(AutoDeskModel.meshedBraceObjectGuids, AutoDeskModel.lineGuidsToRevitIds)
            AutoDeskModel.meshedFloorAreaObjectUniqueIds = ConvertETABSGuidsToListOfUniqueIdsDict(AutoDeskModel.meshedFloorAreaObjectGuids, AutoDeskModel.floorAreaGuidsToRevitUniqueIds)
            AutoDeskModel.meshedFloorAreaObjectIds = ConvertETABSGuidsToListOfIdsDict(AutoDeskModel.meshedFloorAreaObjectGuids, AutoDeskModel.floorAreaGuidsToRevitIds)

            ' Replacement sets collect every piece from every group, so membership tells whether
            ' an identifier belongs to a meshed product. For example, {A: [p1, p2], B: [p2, p3]}
            ' gives {p1, p2, p3}.
            AutoDeskModel.meshedColumnReplacementGuids = SetMeshedReplacementGuidStrings(AutoDeskModel.meshedColumnObjectGuids)
            AutoDeskModel.meshedBeamReplacementGuids = SetMeshedReplacementGuidStrings(AutoDeskModel.meshedBeamObjectGuids)
            AutoDeskModel.meshedBraceReplacementGuids = SetMeshedReplacementGuidStrings(AutoDeskModel.meshedBraceObjectGuids)
            AutoDeskModel.meshedFloorReplacementGuids = SetMeshedReplacementGuids(AutoDeskModel.meshedFloorAreaObjectGuids)
            AutoDeskModel.meshedWallReplacementGuids = SetMeshedReplacementGuids(AutoDeskModel.meshedWallAreaObjectGuids)

        End If

        Return True

    End Function

    ''' <summary>
    ''' SaveAutoDeskModel into the named file, opened for writing as the exports do. Visual Basic
    ''' file numbers belong to the assembly that opened the file, so the file is opened here.
    ''' </summary>
    Friend Sub SaveAutoDeskModelFile(ByRef AutoDeskModel As S_AutoDeskModel, ByVal fileName As String)
        Dim fn As Integer = FreeFile()
        ' Binary mode with ReadWrite access and LockWrite lets other processes read the file but
        ' not write to it while the model is being saved.
        FileOpen(fn, fileName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockWrite)
        Try
            SaveAutoDeskModel(AutoDeskModel, fn)
        Finally
            FileClose(fn)
        End Try
    End Sub

    ''' <summary>
    ''' OpenAutoDeskModel from the named file, which is closed again whatever the outcome.
    ''' </summary>
    Friend Function OpenAutoDeskModelFile(ByRef AutoDeskModel As S_AutoDeskModel, ByVal fileName As String) As Boolean
        Dim fn As Integer = FreeFile()
        ' The file is opened read-only, and the Finally below closes the file number even when
        ' OpenAutoDeskModel throws or returns False.
        FileOpen(fn, fileName, OpenMode.Binary, OpenAccess.Read)
        Try
            Return OpenAutoDeskModel(AutoDeskModel, fn)
        Finally
            FileClose(fn)
        End Try
    End Function

    ''' <summary>
    ''' Unions the piece lists of all groups into one sorted set; a piece listed under several
    ''' originals appears once.
    ''' </summary>
    Private Function SetMeshedReplacementGuids(ByVal meshedObjects As SortedDictionary(Of Guid, List(Of Guid))) As SortedSet(Of Guid)
        Dim answer As New SortedSet(Of Guid)
        For Each kvp As KeyValuePair(Of Guid, List(Of Guid)) In meshedObjects
            answer.UnionWith(kvp.Value)
        Next
        Return answer
    End Function

    ''' <summary>
    ''' String counterpart of SetMeshedReplacementGuids, used for frame pieces, whose groupings
    ''' store piece identifiers as text.
    ''' </summary>
    Private Function SetMeshedReplacementGuidStrings(ByVal meshedObjects As SortedDictionary(Of Guid, List(Of String))) As SortedSet(Of String)
        Dim answer As New SortedSet(Of String)
        For Each kvp As KeyValuePair(Of Guid, List(Of String)) In meshedObjects
            answer.UnionWith(kvp.Value)
        Next
        Return answer
    End Function

    ''' <summary>
    ''' Reads an Integer count followed by that many string pairs into the given dictionary. Both
    ''' strings are read before parsing, so an unparsable GUID skips the pair without misaligning
    ''' the file. A repeated GUID keeps the last unique ID. A count of zero or less reads nothing
    ''' further.
    ''' </summary>
    Private Sub ReadGuidStringDictionary(ByVal Fn As Integer, ByVal answer As SortedDictionary(Of Guid, String))
        Dim count As Integer = 0
        FileGet(Fn, count)
        Dim i As Integer
        For i = 1 To count
            Dim guidString As String = ReadAutodeskModelString(Fn)
            Dim uniqueId As String = ReadAutodeskModelString(Fn)
            Try
                Dim etabsGuid As New Guid(guidString)
                answer(etabsGuid) = uniqueId
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same layout as ReadGuidStringDictionary except that each value is an Integer read straight
    ''' after the GUID string. The Integer is consumed even when the GUID fails to parse, so later
    ''' entries stay aligned.
    ''' </summary>
    Private Sub ReadGuidIntDictionary(ByVal Fn As Integer, ByVal answer As SortedDictionary(Of Guid, Integer))
        Dim count As Integer = 0
        FileGet(Fn, count)
        Dim i As Integer
        Dim revitId As Integer
        For i = 1 To count
            Dim guidString As String = ReadAutodeskModelString(Fn)
            FileGet(Fn, revitId)
            Try
                Dim etabsGuid As New Guid(guidString)
                answer(etabsGuid) = revitId
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Appends to the given list and keeps file order and duplicates. Invalid GUID strings are
    ''' skipped, so the list can end up shorter than the stored count.
    ''' </summary>
    Private Sub ReadGuidsList(ByVal Fn As Integer, ByVal answer As List(Of Guid))
        Dim count As Integer = 0
        FileGet(Fn, count)
        Dim i As Integer
        For i = 1 To count
            Dim guidString As String = ReadAutodeskModelString(Fn)
            Try
                answer.Add(New Guid(guidString))
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Appends every stored string with no validation, so the list length always equals a positive
    ''' stored count.
    ''' </summary>
    Private Sub ReadStringsList(ByVal Fn As Integer, ByVal answer As List(Of String))
        Dim count As Integer = 0
        FileGet(Fn, count)
        Dim i As Integer
        For i = 1 To count
            Dim text As String = ReadAutodeskModelString(Fn)
            answer.Add(text)
        Next
    End Sub

    ''' <summary>
    ''' Adds each parsed GUID to the set; duplicates collapse and invalid strings are skipped, so
    ''' the set size can be below the stored count.
    ''' </summary>
    Private Sub ReadGuidSortedSet(ByVal Fn As Integer, ByVal answer As SortedSet(Of Guid))
        Dim count As Integer = 0
        FileGet(Fn, count)
        Dim i As Integer
        For i = 1 To count
            Dim guidString As String = ReadAutodeskModelString(Fn)
            Try
                answer.Add(New Guid(guidString))
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Reads Integer values into the set, where repeated values collapse to one.
    ''' </summary>
    Private Sub ReadIntSortedSet(ByVal Fn As Integer, ByVal answer As SortedSet(Of Integer))
        Dim count As Integer = 0
        FileGet(Fn, count)
        Dim i As Integer
        For i = 1 To count
            Dim value As Integer = 0
            FileGet(Fn, value)
            answer.Add(value)
        Next
    End Sub

    ''' <summary>
    ''' Reads strings into the set, where exact duplicates collapse to one.
    ''' </summary>
    Private Sub ReadStringSortedSet(ByVal Fn As Integer, ByVal answer As SortedSet(Of String))
        Dim count As Integer = 0
        FileGet(Fn, count)
        Dim i As Integer
        For i = 1 To count
            Dim text As String = ReadAutodeskModelString(Fn)
            Try
                answer.Add(text)
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' The nested list is read before the key is parsed, so an invalid key still consumes its list
    ''' and the file stays aligned; that entry is then dropped. A duplicate key keeps the last list.
    ''' </summary>
    Private Sub ReadGuidToGuidsSortedDictionary(ByVal Fn As Integer, ByVal answer As SortedDictionary(Of Guid, List(Of Guid)))
        Dim count As Integer = 0
        FileGet(Fn, count)
        Dim i As Integer
        For i = 1 To count
            Dim guidString As String = ReadAutodeskModelString(Fn)
            Try
                Dim guids As New List(Of Guid)
                ReadGuidsList(Fn, guids)
                answer(New Guid(guidString)) = guids
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same as ReadGuidToGuidsSortedDictionary but with a list of strings as each value; again the
    ''' list is read before the key is parsed.
    ''' </summary>
    Private Sub ReadGuidToStringsSortedDictionary(ByVal Fn As Integer, ByVal answer As SortedDictionary(Of Guid, List(Of String)))
        Dim count As Integer = 0
        FileGet(Fn, count)
        Dim i As Integer
        For i = 1 To count
            Dim guidString As String = ReadAutodeskModelString(Fn)
            Try
                Dim strings As New List(Of String)
                ReadStringsList(Fn, strings)
                answer(New Guid(guidString)) = strings
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Strings are stored as an Integer character count followed by the text. The buffer is
    ''' pre-filled with that many spaces so that FileGet, in Binary mode, reads exactly that many
    ''' characters. A count of zero or less returns an empty string and reads no text.
    ''' </summary>
    Private Function ReadAutodeskModelString(ByVal Fn As Integer) As String
        Dim text As String = ""
        Dim length As Integer
        FileGet(Fn, length)
        If length > 0 Then
            text = New String(" "c, length)
            FileGet(Fn, text, , False)
        End If
        Return text
    End Function

    ''' <summary>
    ''' Maps each GUID through the dictionary and silently drops GUIDs with no entry. The result is
    ''' a sorted set, so two GUIDs mapping to the same unique ID give one entry.
    ''' </summary>
    Private Function ConvertETABSGuidsToUniqueIds(ByVal etabsGuids As SortedSet(Of Guid), _
                                                  ByVal dict As SortedDictionary(Of Guid, String)) As SortedSet(Of String)
        Dim answer As New SortedSet(Of String)
        For Each etabsGuid As Guid In etabsGuids
            If dict.ContainsKey(etabsGuid) Then answer.Add(dict(etabsGuid))
        Next
        Return answer
    End Function

    ''' <summary>
    ''' List form of the conversion: it keeps input order and duplicates and drops only GUIDs
    ''' missing from the dictionary.
    ''' </summary>
    Private Function ConvertETABSGuidsListToUniqueIds(ByVal etabsGuids As List(Of Guid), _
                                                      ByVal dict As SortedDictionary(Of Guid, String)) As List(Of String)
        Dim answer As New List(Of String)
        For Each etabsGuid As Guid In etabsGuids
            If dict.ContainsKey(etabsGuid) Then answer.Add(dict(etabsGuid))
        Next
        Return answer
    End Function

    ''' <summary>
    ''' Re-keys a grouping from GUID to unique ID while the value list is kept as the same list
    ''' reference. If two GUIDs map to the same unique ID, the one enumerated later, that is the
    ''' larger GUID, wins.
    ''' </summary>
    Private Function ConvertETABSGuidsToListOfUniqueIdsDict(ByVal etabsGuids As SortedDictionary(Of Guid, List(Of Guid)), _
                                                            ByVal dict As SortedDictionary(Of Guid, String)) As SortedDictionary(Of String, List(Of Guid))
        Dim answer As New SortedDictionary(Of String, List(Of Guid))
        For Each kvp As KeyValuePair(Of Guid, List(Of Guid)) In etabsGuids
            If dict.ContainsKey(kvp.Key) Then answer(dict(kvp.Key)) = kvp.Value
        Next
        Return answer
    End Function

    ''' <summary>
    ''' String-piece variant of the re-keying above, used for column, beam and brace groupings.
    ''' </summary>
    Private Function ConvertETABSGuidStringsToListOfUniqueIdsDict(ByVal etabsGuids As SortedDictionary(Of Guid, List(Of String)), _
                                                                  ByVal dict As SortedDictionary(Of Guid, String)) As SortedDictionary(Of String, List(Of String))
        Dim answer As New SortedDictionary(Of String, List(Of String))
        For Each kvp As KeyValuePair(Of Guid, List(Of String)) In etabsGuids
            If dict.ContainsKey(kvp.Key) Then answer(dict(kvp.Key)) = kvp.Value
        Next
        Return answer
    End Function

    ''' <summary>
    ''' Maps each GUID to an integer ID, drops unmapped GUIDs and collapses repeated IDs.
    ''' </summary>
    Private Function ConvertETABSGuidsToIds(ByVal etabsGuids As SortedSet(Of Guid), _
                                            ByVal dict As SortedDictionary(Of Guid, Integer)) As SortedSet(Of Integer)
        Dim answer As New SortedSet(Of Integer)
        For Each etabsGuid As Guid In etabsGuids
            If dict.ContainsKey(etabsGuid) Then answer.Add(dict(etabsGuid))
        Next
        Return answer
    End Function

    ''' <summary>
    ''' List form of the ID conversion, keeping order and duplicates.
    ''' </summary>
    Private Function ConvertETABSGuidsListToIds(ByVal etabsGuids As List(Of Guid), _
                                                ByVal dict As SortedDictionary(Of Guid, Integer)) As List(Of Integer)
        Dim answer As New List(Of Integer)
        For Each etabsGuid As Guid In etabsGuids
            If dict.ContainsKey(etabsGuid) Then answer.Add(dict(etabsGuid))
        Next
        Return answer
    End Function

    ''' <summary>
    ''' Re-keys a GUID-piece grouping by integer ID; the last GUID in sorted order wins when two map
    ''' to one ID.
    ''' </summary>
    Private Function ConvertETABSGuidsToListOfIdsDict(ByVal etabsGuids As SortedDictionary(Of Guid, List(Of Guid)), _
                                                      ByVal dict As SortedDictionary(Of Guid, Integer)) As SortedDictionary(Of Integer, List(Of Guid))
        Dim answer As New SortedDictionary(Of Integer, List(Of Guid))
        For Each kvp As KeyValuePair(Of Guid, List(Of Guid)) In etabsGuids
            If dict.ContainsKey(kvp.Key) Then answer(dict(kvp.Key)) = kvp.Value
        Next
        Return answer
    End Function

    ''' <summary>
    ''' Re-keys a string-piece grouping by integer ID, with the same last-wins rule.
    ''' </summary>
    Private Function ConvertETABSGuidStringsToListOfIdsDict(ByVal etabsGuids As SortedDictionary(Of Guid, List(Of String)), _
                                                            ByVal dict As SortedDictionary(Of Guid, Integer)) As SortedDictionary(Of Integer, List(Of String))
        Dim answer As New SortedDictionary(Of Integer, List(Of String))
        For Each kvp As KeyValuePair(Of Guid, List(Of String)) In etabsGuids
            If dict.ContainsKey(kvp.Key) Then answer(dict(kvp.Key)) = kvp.Value
        Next
        Return answer
    End Function

    ''' <summary>
    ''' Adds the converted unique IDs into an existing set instead of returning a new one, so
    ''' repeated calls accumulate.
    ''' </summary>
    Private Sub ConvertMoreETABSGuidsToUniqueIds(ByVal etabsGuids As SortedSet(Of Guid), _
                                                 ByVal dict As SortedDictionary(Of Guid, String), _
                                                 ByVal answer As SortedSet(Of String))
        For Each etabsGuid As Guid In etabsGuids
            If dict.ContainsKey(etabsGuid) Then answer.Add(dict(etabsGuid))
        Next
    End Sub

    ''' <summary>
    ''' Wrapper whose field layout is what FilePut and FileGet store for the version text: an
    ''' Integer, the text and another Integer. Both integers are written and read as they are.
    ''' </summary>
    Public Structure strString
        Dim DummyInt As Integer
        Dim textValue As String
        Dim DummyInt2 As Integer
    End Structure

    ''' <summary>
    ''' Holds one exchange model: counts, 1-based record arrays with per-record object numbers, and
    ''' the lookup maps and sets built by OpenAutoDeskModel. Its members resolve a Revit element to
    ''' a record index and report erasure and meshing. Being a Structure, it is copied on
    ''' assignment, so the load and save routines take it ByRef. Its collection fields are
    ''' references that any copies share.
    ''' </summary>
    Public Structure S_AutoDeskModel
        ''' <summary>
        ''' Stored layout version; lookups use it to choose between ID-based matching for 3 and 4
        ''' and unique-ID/GUID-based matching otherwise.
        ''' </summary>
        Dim VersionNo As Integer
        Dim Version As String
        Dim ModelAvailable As Integer
        Dim IsRevitModelAvailable As Integer
        Dim IsUpdatingETABSModel As Integer
        ''' <summary>
        ''' When nonzero, every erasure test for versions after 4 returns False before any set is
        ''' consulted.
        ''' </summary>
        Dim SelectedObjectOnly As Integer
        ''' <summary>
        ''' Each count is the highest valid index of its record array, and all loops run from 1 to
        ''' the count.
        ''' </summary>
        Dim NumberRevitLevels As Integer
        Dim NumberRevitLines As Integer
        Dim NumberRevitWalls As Integer
        Dim NumberRevitGrids As Integer
        Dim NumberRevitFloors As Integer
        Dim NumberRevitFootings As Integer
        Dim NumberRevitArcs As Integer
        Dim NumberRevitMaterials As Integer
        Dim NumberRevitLoadCases As Integer
        Dim NumberRevitLoadCombos As Integer
        Dim NumberRevitPointLoads As Integer
        Dim NumberRevitLineLoads As Integer
        Dim NumberRevitAreaLoads As Integer
        ''' <summary>
        ''' Record arrays are 1-based; slot 0 is allocated by ReDim but holds no record.
        ''' </summary>
        Dim RevitLevels() As rvtLevels
        ''' <summary>
        ''' Per-level splice flag and height, read only from the version-5 trailer and consulted by
        ''' isLevelSpliced.
        ''' </summary>
        Dim RevitSpliceLevels() As rvtLevelSpliceInfo
        Dim RevitLines() As rvtLines
        ''' <summary>
        ''' Per-line splice rule for columns, read only from the version-5 trailer and consulted by
        ''' isColumnSplicedAtBase.
        ''' </summary>
        Dim RevitETABSColumnSplices() As rvtETABSColumnSlpiceInfo
        Dim RevitWalls() As rvtWalls
        Dim RevitGrids() As rvtGrids
        Dim RevitFloors() As rvtFloors
        Dim RevitFootings() As rvtFloors
        Dim RevitArcs() As rvtArcs
        Dim RevitMaterials() As rvtMaterials
        Dim RevitLoadCases() As rvtLoadCases
        Dim RevitLoadCombos() As rvtLoadCombos
        Dim RevitPointLoads() As rvtPointLoads
        Dim RevitLineLoads() As rvtLineLoads
        Dim RevitAreaLoads() As rvtAreaLoads

        ''' <summary>
        ''' Object numbers read after each record. In version 3 and 4 lookups, -1 marks an erased
        ''' record, -2 a record with no counterpart, and positive values count toward meshing.
        ''' </summary>
        Dim StoryObjectNo() As Integer
        Dim LineObjectNo() As Integer
        Dim FloorAreaObjectNo() As Integer
        Dim WallAreaObjectNo() As Integer
        Dim LoadCaseObjectNo() As Integer
        Dim LoadComboObjectNo() As Integer
        Dim PointLoadObjectNo() As Integer
        Dim LineLoadObjectNo() As Integer
        Dim AreaLoadObjectNo() As Integer
        Dim MaterialObjectNo() As Integer

        ''' <summary>
        ''' Originating program name and version text, read as length-prefixed strings from the
        ''' version-5 trailer.
        ''' </summary>
        Dim originatingProgramName As String
        Dim originatingProgramVersion As String
        Dim originatingProgramVersionNo As Double
        ''' <summary>
        ''' Elevation-to-level-index map, ordered and compared by cLevelElevCompare;
        ''' ElevationofStoryatorAbove and isLevelSpliced search it.
        ''' </summary>
        Dim levelIndicesByElevation As SortedDictionary(Of Double, Integer)     'new and changed 22-Jan-2017

        ''' <summary>
        ''' Maps from the stored GUID to Revit unique ID or ID, read from the trailer and used to
        ''' translate deletions and mesh groups.
        ''' </summary>
        Dim storyGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim storyGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        Dim gridGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)

        Dim lineGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim lineGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        ''' <summary>
        ''' Plan position of a column's first node mapped to (bottom elevation → line index);
        ''' positions are compared by the DBXYZCompare built with 0.01 in Initialize.
        ''' </summary>
        Dim columnStacks As SortedDictionary(Of XYZ, SortedDictionary(Of Double, Integer))

        Dim floorAreaGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim floorAreaGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        Dim floorOpeningGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)

        Dim wallAreaGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim wallAreaGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        Dim wallOpeningGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)

        Dim loadCaseGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim loadCaseGuidsToRevitIds As SortedDictionary(Of Guid, Integer)
        Dim loadComboGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim loadComboGuidsToRevitIds As SortedDictionary(Of Guid, Integer)

        Dim PointLoadGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim LineLoadGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)
        Dim AreaLoadGuidsToRevitUniqueIds As SortedDictionary(Of Guid, String)

        ''' <summary>
        ''' Each deletion kind keeps the GUID set read from the file plus the unique-ID set, and for
        ''' some kinds an ID set, derived from it after loading.
        ''' </summary>
        Dim deletedLevelsGuids As SortedSet(Of Guid)
        Dim deletedLevelsUniqueIds As SortedSet(Of String)
        Dim deletedLevelsIds As SortedSet(Of Integer)

        Dim deletedGridsGuids As SortedSet(Of Guid)
        Dim deletedGridsUniqueIds As SortedSet(Of String)

        Dim deletedLinesGuids As SortedSet(Of Guid)
        Dim deletedLinesUniqueIds As SortedSet(Of String)
        Dim deletedLinesIds As SortedSet(Of Integer)
        Dim deletedWallsGuids As SortedSet(Of Guid)
        Dim deletedWallsUniqueIds As SortedSet(Of String)
        Dim deletedWallsIds As SortedSet(Of Integer)
        Dim deletedWallOpeningsGuids As SortedSet(Of Guid)
        Dim deletedWallOpeningsUniqueIds As SortedSet(Of String)

        Dim deletedFloorsGuids As SortedSet(Of Guid)
        Dim deletedFloorsUniqueIds As SortedSet(Of String)
        Dim deletedFloorsIds As SortedSet(Of Integer)
        Dim deletedFloorOpeningsGuids As SortedSet(Of Guid)
        Dim deletedFloorOpeningsUniqueIds As SortedSet(Of String)

        Dim deletedLoadCasesGuids As SortedSet(Of Guid)
        Dim deletedLoadCaseUniquesIds As SortedSet(Of String)
        Dim deletedLoadCaseIds As SortedSet(Of Integer)

        Dim deletedLoadCombosGuids As SortedSet(Of Guid)
        Dim deletedLoadCombosUniqueIds As SortedSet(Of String)
        Dim deletedLoadCombosIds As SortedSet(Of Integer)

        Dim deletedPointLoadsGuids As SortedSet(Of Guid)
        Dim deletedPointLoadsUniqueIds As SortedSet(Of String)

        ''' <summary>
        ''' Line-load deletions are tracked per force and moment component, so one Revit load can be
        ''' erased in one component and kept in another.
        ''' </summary>
        Dim deletedLineLoadsXGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsXUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsYGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsYUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsZGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsZUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsMXGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsMXUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsMYGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsMYUniqueIds As SortedSet(Of String)
        Dim deletedLineLoadsMZGuids As SortedSet(Of Guid)
        Dim deletedLineLoadsMZUniqueIds As SortedSet(Of String)

        Dim deletedAreaLoadsXGuids As SortedSet(Of Guid)
        Dim deletedAreaLoadsXUniqueIds As SortedSet(Of String)
        Dim deletedAreaLoadsYGuids As SortedSet(Of Guid)
        Dim deletedAreaLoadsYUniqueIds As SortedSet(Of String)
        Dim deletedAreaLoadsZGuids As SortedSet(Of Guid)
        Dim deletedAreaLoadsZUniqueIds As SortedSet(Of String)

        ''' <summary>
        ''' Each meshed kind holds the original-to-pieces grouping by GUID, its re-keyed forms by
        ''' unique ID and by ID, and the union of all pieces.
        ''' </summary>
        Dim meshedColumnObjectGuids As SortedDictionary(Of Guid, List(Of String))
        Dim meshedColumnObjectUniqueIds As SortedDictionary(Of String, List(Of String))
        Dim meshedColumnObjectIds As SortedDictionary(Of Integer, List(Of String))
        Dim meshedColumnReplacementGuids As SortedSet(Of String)
        Dim meshedBeamObjectGuids As SortedDictionary(Of Guid, List(Of String))
        Dim meshedBeamObjectUniqueIds As SortedDictionary(Of String, List(Of String))
        Dim meshedBeamObjectIds As SortedDictionary(Of Integer, List(Of String))
        Dim meshedBeamReplacementGuids As SortedSet(Of String)
        Dim meshedBraceObjectGuids As SortedDictionary(Of Guid, List(Of String))
        Dim meshedBraceObjectUniqueIds As SortedDictionary(Of String, List(Of String))
        Dim meshedBraceObjectIds As SortedDictionary(Of Integer, List(Of String))
        Dim meshedBraceReplacementGuids As SortedSet(Of String)
        Dim meshedFloorAreaObjectGuids As SortedDictionary(Of Guid, List(Of Guid))
        Dim meshedFloorAreaObjectUniqueIds As SortedDictionary(Of String, List(Of Guid))
        Dim meshedFloorAreaObjectIds As SortedDictionary(Of Integer, List(Of Guid))
        Dim meshedFloorReplacementGuids As SortedSet(Of Guid)
        ''' <summary>
        ''' Wall groupings have only the GUID form and a piece set; no unique-ID or ID form is built
        ''' for them.
        ''' </summary>
        Dim meshedWallAreaObjectGuids As SortedDictionary(Of Guid, List(Of Guid))
        Dim meshedWallReplacementGuids As SortedSet(Of Guid)

        ''' <summary>
        ''' Index maps from identifier to record position, rebuilt by OpenAutoDeskModel for each
        ''' load.
        ''' </summary>
        Dim rvtGridsUniqueIdsToIndices As SortedDictionary(Of String, Integer)
        Dim rvtGridsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)

        Dim rvtLinesIDsToIndices As SortedDictionary(Of Integer, Integer)
        Dim rvtLinesUniqueIdsToIndices As SortedDictionary(Of String, Integer)
        Dim rvtLinesETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)

        Dim rvtWallsIDsToIndices As SortedDictionary(Of Integer, Integer)
        ''' <summary>
        ''' Solid walls and floor openings map a unique ID to a list, because one Revit element can
        ''' span several records.
        ''' </summary>
        Dim rvtWallsUniqueIdsToIndices As SortedDictionary(Of String, List(Of Integer))
        Dim rvtWallsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)
        Dim rvtWallOpeningUniqueIdsToIndices As SortedDictionary(Of String, Integer)
        Dim rvtWallOpeningETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)

        Dim rvtFloorsIDsToIndices As SortedDictionary(Of Integer, Integer)
        Dim rvtFloorsUniqueIdsToIndices As SortedDictionary(Of String, Integer)
        Dim rvtFloorsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)
        Dim rvtFloorOpeningUniqueIdsToIndices As SortedDictionary(Of String, List(Of Integer))
        Dim rvtFloorOpeningETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)

        Dim rvtMaterialNameToIndices As SortedDictionary(Of String, Integer)

        Dim rvtLoadCaseNamesToIndices As SortedDictionary(Of String, Integer)
        Dim rvtLoadComboNamesToIndices As SortedDictionary(Of String, Integer)

        Dim rvtPointLoadIDsToIndices As SortedDictionary(Of Integer, Integer)
        Dim rvtPointLoadsUniqueIdsToIndices As SortedDictionary(Of String, Integer)
        Dim rvtPointLoadsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)

        Dim rvtLineLoadIDsToIndices As SortedDictionary(Of Integer, Integer)
        Dim rvtLineLoadsUniqueIdsToIndices As SortedDictionary(Of String, List(Of Integer))
        Dim rvtLineLoadsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)

        Dim rvtAreaLoadIDsToIndices As SortedDictionary(Of Integer, Integer)
        Dim rvtAreaLoadsUniqueIdsToIndices As SortedDictionary(Of String, List(Of Integer))
        Dim rvtAreaLoadsETABSGuidsToIndices As SortedDictionary(Of Guid, Integer)

        ''' <summary>
        ''' Resets counts to zero, shrinks record arrays to two slots and replaces every map and set
        ''' with an empty one, so lookups meet empty collections rather than Nothing. LineObjectNo,
        ''' WallAreaObjectNo, FloorAreaObjectNo and MaterialObjectNo are not resized here;
        ''' OpenAutoDeskModel and the SetRevit methods size them.
        ''' </summary>
        Public Sub Initialize()

            ModelAvailable = 0
            IsRevitModelAvailable = 0
            IsUpdatingETABSModel = 0
            SelectedObjectOnly = 0
            NumberRevitArcs = 0
            NumberRevitLevels = 0
            NumberRevitLines = 0
            NumberRevitWalls = 0
            NumberRevitGrids = 0
            NumberRevitFloors = 0
            NumberRevitFootings = 0
            NumberRevitLoadCases = 0
            NumberRevitLoadCombos = 0
            NumberRevitPointLoads = 0
            NumberRevitLineLoads = 0
            NumberRevitAreaLoads = 0
            NumberRevitMaterials = 0

            ReDim RevitArcs(1)
            ReDim RevitLevels(1)
            ReDim RevitSpliceLevels(1)
            ReDim RevitLines(1)
            ReDim RevitETABSColumnSplices(1)
            ReDim RevitWalls(1)
            ReDim RevitGrids(1)
            ReDim RevitFloors(1)
            ReDim RevitFootings(1)
            ReDim RevitLoadCases(1)
            ReDim RevitLoadCombos(1)
            ReDim RevitPointLoads(1)
            ReDim RevitLineLoads(1)
            ReDim RevitAreaLoads(1)

            ReDim RevitMaterials(1)
            ' Only material slot 1 gets its property arrays allocated by rvtMaterials.Initialize.
            RevitMaterials(1).Initialize()

            ReDim StoryObjectNo(1)
            ReDim LoadCaseObjectNo(1)
            ReDim LoadComboObjectNo(1)
            ReDim PointLoadObjectNo(1)
            ReDim LineLoadObjectNo(1)
            ReDim AreaLoadObjectNo(1)

            ' Elevation keys use cLevelElevCompare here as well, matching the map
            ' OpenAutoDeskModel builds.
            levelIndicesByElevation = New SortedDictionary(Of Double, Integer)(New cLevelElevCompare)
            storyGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
            storyGuidsToRevitIds = New SortedDictionary(Of Guid, Integer)
            gridGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)

            lineGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
            lineGuidsToRevitIds = New SortedDictionary(Of Guid, Integer)
            ' columnStacks compares plan points through a DBXYZCompare constructed with 0.01, so
            ' nearby plan positions can share one stack.
            columnStacks = New SortedDictionary(Of XYZ, SortedDictionary(Of Double, Integer))(New DBXYZCompare(0.01))

            floorAreaGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
            floorAreaGuidsToRevitIds = New SortedDictionary(Of Guid, Integer)
            floorOpeningGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)

            wallAreaGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
            wallAreaGuidsToRevitIds = New SortedDictionary(Of Guid, Integer)
            wallOpeningGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)

            loadCaseGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
            loadCaseGuidsToRevitIds = New SortedDictionary(Of Guid, Integer)
            loadComboGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
            loadComboGuidsToRevitIds = New SortedDictionary(Of Guid, Integer)

            PointLoadGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
            LineLoadGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)
            AreaLoadGuidsToRevitUniqueIds = New SortedDictionary(Of Guid, String)

            deletedLevelsGuids = New SortedSet(Of Guid)
            deletedLevelsUniqueIds = New SortedSet(Of String)
            deletedLevelsIds = New SortedSet(Of Integer)

            deletedGridsGuids = New SortedSet(Of Guid)
            deletedGridsUniqueIds = New SortedSet(Of String)

            deletedLinesGuids = New SortedSet(Of Guid)
            deletedLinesUniqueIds = New SortedSet(Of String)
            deletedLinesIds = New SortedSet(Of Integer)

            deletedFloorsGuids = New SortedSet(Of Guid)
            deletedFloorsUniqueIds = New SortedSet(Of String)
            deletedFloorsIds = New SortedSet(Of Integer)
            deletedFloorOpeningsGuids = New SortedSet(Of Guid)
            deletedFloorOpeningsUniqueIds = New SortedSet(Of String)

            deletedWallsGuids = New SortedSet(Of Guid)
            deletedWallsUniqueIds = New SortedSet(Of String)
            deletedWallsIds = New SortedSet(Of Integer)
            deletedWallOpeningsGuids = New SortedSet(Of Guid)
            deletedWallOpeningsUniqueIds = New SortedSet(Of String)

            deletedLoadCasesGuids = New SortedSet(Of Guid)
            deletedLoadCaseUniquesIds = New SortedSet(Of String)
            deletedLoadCaseIds = New SortedSet(Of Integer)

            deletedLoadCombosGuids = New SortedSet(Of Guid)
            deletedLoadCombosUniqueIds = New SortedSet(Of String)
            deletedLoadCombosIds = New SortedSet(Of Integer)

            deletedPointLoadsGuids = New SortedSet(Of Guid)
            deletedPointLoadsUniqueIds = New SortedSet(Of String)

            deletedLineLoadsXGuids = New SortedSet(Of Guid)
            deletedLineLoadsXUniqueIds = New SortedSet(Of String)
            deletedLineLoadsYGuids = New SortedSet(Of Guid)
            deletedLineLoadsYUniqueIds = New SortedSet(Of String)
            deletedLineLoadsZGuids = New SortedSet(Of Guid)
            deletedLineLoadsZUniqueIds = New SortedSet(Of String)
            deletedLineLoadsMXGuids = New SortedSet(Of Guid)
            deletedLineLoadsMXUniqueIds = New SortedSet(Of String)
            deletedLineLoadsMYGuids = New SortedSet(Of Guid)
            deletedLineLoadsMYUniqueIds = New SortedSet(Of String)
            deletedLineLoadsMZGuids = New SortedSet(Of Guid)
            deletedLineLoadsMZUniqueIds = New SortedSet(Of String)

            deletedAreaLoadsXGuids = New SortedSet(Of Guid)
            deletedAreaLoadsXUniqueIds = New SortedSet(Of String)
            deletedAreaLoadsYGuids = New SortedSet(Of Guid)
            deletedAreaLoadsYUniqueIds = New SortedSet(Of String)
            deletedAreaLoadsZGuids = New SortedSet(Of Guid)
            deletedAreaLoadsZUniqueIds = New SortedSet(Of String)

            meshedColumnObjectGuids = New SortedDictionary(Of Guid, List(Of String))
            meshedBeamObjectGuids = New SortedDictionary(Of Guid, List(Of String))
            meshedBraceObjectGuids = New SortedDictionary(Of Guid, List(Of String))
            meshedFloorAreaObjectGuids = New SortedDictionary(Of Guid, List(Of Guid))
            meshedWallAreaObjectGuids = New SortedDictionary(Of Guid, List(Of Guid))

            rvtGridsUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            rvtGridsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            rvtLinesIDsToIndices = New SortedDictionary(Of Integer, Integer)
            rvtLinesUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            rvtLinesETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            rvtWallsIDsToIndices = New SortedDictionary(Of Integer, Integer)
            rvtWallsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            rvtWallsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            rvtWallOpeningUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            rvtWallOpeningETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            rvtFloorsIDsToIndices = New SortedDictionary(Of Integer, Integer)
            rvtFloorsUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            rvtFloorsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)
            rvtFloorOpeningUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            rvtFloorOpeningETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            ' These three maps are created with the default string comparer here;
            ' OpenAutoDeskModel replaces them with case-insensitive ones.
            rvtMaterialNameToIndices = New SortedDictionary(Of String, Integer)

            rvtLoadCaseNamesToIndices = New SortedDictionary(Of String, Integer)
            rvtLoadComboNamesToIndices = New SortedDictionary(Of String, Integer)

            rvtPointLoadIDsToIndices = New SortedDictionary(Of Integer, Integer)
            rvtPointLoadsUniqueIdsToIndices = New SortedDictionary(Of String, Integer)
            rvtPointLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            rvtLineLoadIDsToIndices = New SortedDictionary(Of Integer, Integer)
            rvtLineLoadsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            rvtLineLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            rvtAreaLoadIDsToIndices = New SortedDictionary(Of Integer, Integer)
            rvtAreaLoadsUniqueIdsToIndices = New SortedDictionary(Of String, List(Of Integer))
            rvtAreaLoadsETABSGuidsToIndices = New SortedDictionary(Of Guid, Integer)

            meshedColumnReplacementGuids = New SortedSet(Of String)
            meshedBeamReplacementGuids = New SortedSet(Of String)
            meshedBraceReplacementGuids = New SortedSet(Of String)
            meshedFloorReplacementGuids = New SortedSet(Of Guid)
            meshedWallReplacementGuids = New SortedSet(Of Guid)

        End Sub

        ''' <summary>
        ''' Returns z when it matches a level elevation under the map's comparer, the highest
        ''' elevation when z lies above all levels, and otherwise the first elevation strictly above
        ''' z. For example, levels 0, 10 and 20 give 10 for z = 10, 20 for z = 12 and 20 for z = 25.
        ''' At least one level must be loaded.
        ''' </summary>
        Public Function ElevationofStoryatorAbove(z As Double) As Double

            If levelIndicesByElevation.ContainsKey(z) Then Return z
            Dim allKeys As SortedDictionary(Of Double, Integer).KeyCollection = levelIndicesByElevation.Keys
            If z > allKeys.Last Then Return allKeys.Last
            Return allKeys.First(Function(item) item > z)

        End Function

        ''' <summary>
        ''' Files before version 5 report every level as spliced and leave spliceHeight untouched.
        ''' Later files return False for an elevation missing from the map, again without writing
        ''' spliceHeight, and otherwise copy the height and test isSplice for nonzero.
        ''' </summary>
        Public Function isLevelSpliced(z As Double, ByRef spliceHeight As Double) As Boolean

            If EXRFileVersionNumber < 5 Then Return True
            If Not levelIndicesByElevation.ContainsKey(z) Then Return False
            Dim zIndex As Integer = levelIndicesByElevation(z)
            spliceHeight = RevitSpliceLevels(zIndex).SpliceHeight
            Return RevitSpliceLevels(zIndex).isSplice <> 0

        End Function

        ''' <summary>
        ''' Classifies floors by the IsOpening property and walls by the stored IsOpening byte, and
        ''' counts everything else as a floor or wall. All three outputs are zeroed first, so the
        ''' caller's values are replaced.
        ''' </summary>
        Public Sub FindNumberFloorsWallsAndOpenings(ByRef noFloors As Integer, ByRef noWalls As Integer, ByRef noOpenings As Integer)

            noFloors = 0
            noWalls = 0
            noOpenings = 0

            Dim iArea As Integer
            For iArea = 1 To NumberRevitFloors
                If RevitFloors(iArea).IsOpening Then
                    noOpenings += 1
                Else
                    noFloors += 1
                End If
            Next

            For iArea = 1 To NumberRevitWalls
                If RevitWalls(iArea).IsOpening <> 0 Then
                    noOpenings += 1
                Else
                    noWalls += 1
                End If
            Next

        End Sub

        ''' <summary>
        ''' Counts lines by LineType; a line whose type is none of the three listed is counted
        ''' nowhere.
        ''' </summary>
        Public Sub FindNumberColumnsBeamsAndBraces(ByRef NoColumns As Integer, ByRef NoBeams As Integer, ByRef noBraces As Integer)

            NoColumns = 0
            NoBeams = 0
            noBraces = 0

            Dim iLine As Integer
            For iLine = 1 To NumberRevitLines
                Select Case RevitLines(iLine).LineType

                    Case eFRAME.Column
                        NoColumns = NoColumns + 1

                    Case eFRAME.Beam
                        NoBeams = NoBeams + 1

                    Case eFRAME.Brace
                        noBraces = noBraces + 1

                End Select

            Next

        End Sub

        ''' <summary>
        ''' Returns the record index for a Revit line, or 0 when none matches. Versions 3 and 4
        ''' match only by ID and treat object number -2 as no counterpart. Later versions try, in
        ''' order, line unique ID, floor unique ID, ID and parsed GUID, and then follow meshing to
        ''' the first piece of the group. A floor match sets isPrecastSlab, and the index then
        ''' refers to RevitFloors, not RevitLines.
        ''' </summary>
        Public Function GetRevitLineIndex( _
                                  id As Integer, _
                                  uniqueId As String, _
                                  etabsGuid As String, _
                        ByRef wasMeshed As Boolean, _
                        ByRef isPrecastSlab As Boolean, _
                        ByRef isPrecastDoubleTee As Boolean) As Integer

            Dim index As Integer = 0
            ' isPrecastSlab is cleared on every call, whereas wasMeshed and isPrecastDoubleTee are
            ' written only on the paths that set them.
            isPrecastSlab = False
            Dim lt As Integer = 0

            If VersionNo = 3 Or VersionNo = 4 Then

                If rvtLinesIDsToIndices.ContainsKey(id) Then

                    index = rvtLinesIDsToIndices(id)
                    lt = RevitLines(index).LineType

                    If LineObjectNo(index) = -2 Then

                        ' There was no ETABS object corresponding to the Revit line.

                        GetRevitLineIndex = 0

                    Else

                        ' wasMeshed is assigned only when a usable record is found; on a miss the
                        ' caller's value stands.
                        wasMeshed = wasLineMeshed(id, uniqueId, etabsGuid, lt)
                        GetRevitLineIndex = index

                    End If

                Else

                    GetRevitLineIndex = 0

                End If

            Else

                ' A line unique ID wins over everything else. An unparsable GUID is swallowed and
                ' leaves index at 0.
                If rvtLinesUniqueIdsToIndices.ContainsKey(uniqueId) Then
                    index = rvtLinesUniqueIdsToIndices(uniqueId)
                ElseIf rvtFloorsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                    isPrecastSlab = True
                    index = rvtFloorsUniqueIdsToIndices(uniqueId)
                ElseIf rvtLinesIDsToIndices.ContainsKey(id) Then
                    index = rvtLinesIDsToIndices(id)
                ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        Dim etabsNewGuid As New Guid(etabsGuid)
                        If rvtLinesETABSGuidsToIndices.ContainsKey(etabsNewGuid) Then
                            index = rvtLinesETABSGuidsToIndices(etabsNewGuid)
                        End If
                    Catch ex As Exception

                    End Try

                End If

                ' When the element was meshed, the returned index switches to the first piece of
                ' its group instead of the record matched above.
                If index > 0 Then
                    If Not isPrecastSlab Then
                        lt = RevitLines(index).LineType
                        wasMeshed = wasLineMeshed(id, uniqueId, etabsGuid, lt)
                        If wasMeshed Then
                            Dim meshedLines As List(Of Integer) = FindMeshedLines(id, uniqueId, etabsGuid, lt)
                            ' wasLineMeshed has already required more than one resolved piece, and
                            ' FindMeshedLines is called again with the same arguments, so the list
                            ' is not empty here.
                            index = meshedLines.First
                            ' The section type comparison ignores case, and isPrecastDoubleTee is
                            ' only ever set to True here, never cleared.
                            If index > 0 AndAlso _
                                String.Compare(RevitLines(index).Section.Type, "PRECAST-SINGLE TEE", True) = 0 Then
                                isPrecastDoubleTee = True
                            End If
                        End If
                    Else
                        wasMeshed = wasFloorMeshed(id, uniqueId, etabsGuid)
                        If wasMeshed Then
                            Dim meshedFloors As List(Of Integer) = FindMeshedFloors(id, uniqueId, etabsGuid)
                            index = meshedFloors.First
                        End If
                    End If
                End If

                GetRevitLineIndex = index

            End If

        End Function

        ''' <summary>
        ''' Versions 3 and 4 look only at the object number at the given index, where -1 means
        ''' erased and an index of 0 or less is never erased. Later versions ignore index and check
        ''' the deletion sets by GUID, unique ID and ID in turn; any hit counts.
        ''' </summary>
        Public Function wasLineErased(ByVal index As Integer, ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If VersionNo = 3 Or VersionNo = 4 Then
                If index > 0 AndAlso LineObjectNo(index) = -1 Then Return True
                Return False
            End If
            If SelectedObjectOnly <> 0 Then Return False
            ' A missing or unparsable GUID stays Guid.Empty, which skips only the GUID check; the
            ' unique-ID and ID checks still run.
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If

            If etabsNewGuid <> Guid.Empty AndAlso deletedLinesGuids.Contains(etabsNewGuid) Then Return True
            If deletedLinesUniqueIds.Contains(uniqueId) Then Return True
            If deletedLinesIds.Contains(id) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Meshed means the group resolves to at least two record indices; a single piece, an empty
        ''' list or Nothing all give False.
        ''' </summary>
        Public Function wasLineMeshed(ByVal id As Integer, _
                                      ByVal uniqueId As String, _
                                      ByVal etabsGuid As String, _
                                      ByVal lt As Integer) As Boolean

            Dim meshedLines As List(Of Integer) = FindMeshedLines(id, uniqueId, etabsGuid, lt)
            If meshedLines Is Nothing OrElse meshedLines.Count <= 1 Then Return False
            Return True

        End Function

        ''' <summary>
        ''' Returns the stored piece list for a meshed frame element, or Nothing for versions 3 and
        ''' 4, for an unparsable GUID or when no grouping matches.
        ''' </summary>
        Public Function FindMeshedLineGuids(ByVal id As Integer, _
                                            ByVal uniqueId As String, _
                                            ByVal etabsGuid As String, _
                                            ByVal lt As Integer) As List(Of String)

            If VersionNo = 3 Or VersionNo = 4 Then Return Nothing
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception
                    ' An unparsable GUID string aborts the whole lookup, unlike the erasure
                    ' checks, which fall back to unique ID and ID.
                    Return Nothing
                End Try
            End If

            ' The line type chooses which of the three groupings is searched, and other types
            ' return Nothing. Each search tries GUID, then unique ID, then ID, and returns the
            ' stored list itself, so callers must not modify it.
            Select Case lt

                Case eFRAME.Column

                    If etabsNewGuid <> Guid.Empty And meshedColumnObjectGuids.ContainsKey(etabsNewGuid) Then

                        Return meshedColumnObjectGuids.Item(etabsNewGuid)

                    ElseIf meshedColumnObjectUniqueIds.ContainsKey(uniqueId) Then

                        Return meshedColumnObjectUniqueIds.Item(uniqueId)

                    ElseIf meshedColumnObjectIds.ContainsKey(id) Then

                        Return meshedColumnObjectIds.Item(id)

                    End If

                Case eFRAME.Beam

                    If etabsNewGuid <> Guid.Empty And meshedBeamObjectGuids.ContainsKey(etabsNewGuid) Then

                        Return meshedBeamObjectGuids.Item(etabsNewGuid)

                    ElseIf meshedBeamObjectUniqueIds.ContainsKey(uniqueId) Then

                        Return meshedBeamObjectUniqueIds.Item(uniqueId)

                    ElseIf meshedBeamObjectIds.ContainsKey(id) Then

                        Return meshedBeamObjectIds.Item(id)

                    End If

                Case eFRAME.Brace

                    If etabsNewGuid <> Guid.Empty And meshedBraceObjectGuids.ContainsKey(etabsNewGuid) Then

                        Return meshedBraceObjectGuids.Item(etabsNewGuid)

                    ElseIf meshedBraceObjectUniqueIds.ContainsKey(uniqueId) Then

                        Return meshedBraceObjectUniqueIds.Item(uniqueId)

                    ElseIf meshedBraceObjectIds.ContainsKey(id) Then

                        Return meshedBraceObjectIds.Item(id)

                    End If

            End Select

            Return Nothing

        End Function

        ''' <summary>
        ''' Returns the record indices of every piece of a meshed line, in an empty list when
        ''' nothing matches.
        ''' </summary>
        Public Function FindMeshedLines(ByVal id As Integer, _
                                        ByVal uniqueId As String, _
                                        ByVal etabsGuid As String, _
                                        ByVal lt As Integer) As List(Of Integer)

            Dim meshedLines As New List(Of Integer)

            If VersionNo = 3 Or VersionNo = 4 Then
                For l = 1 To NumberRevitLines
                    If RevitLines(l).ID = id AndAlso LineObjectNo(l) > 0 Then meshedLines.Add(l)
                Next l

            Else

                ' Later versions map each piece GUID string through the line GUID index. Pieces
                ' with no loaded record are left out, so the count can be lower than the stored
                ' group.
                Dim meshedGuids As List(Of String) = FindMeshedLineGuids(id, uniqueId, etabsGuid, lt)
                If meshedGuids IsNot Nothing Then

                    Dim uniqueIdGuid As Guid
                    For Each uniqueIdString As String In meshedGuids

                        uniqueIdGuid = New Guid(uniqueIdString)
                        If rvtLinesETABSGuidsToIndices.ContainsKey(uniqueIdGuid) Then
                            meshedLines.Add(rvtLinesETABSGuidsToIndices(uniqueIdGuid))
                        End If

                    Next

                End If

            End If

            Return meshedLines

        End Function

        ''' <summary>
        ''' Groups a column with the lines stacked directly above it into one physical column.
        ''' Non-steel members come back on their own. For steel, only a line that starts a run
        ''' returns a list; any other line returns Nothing, since the run starting lower covers it.
        ''' The run grows upward while the next stacked line starts within 0.01 of the current top,
        ''' is not spliced at its base and has consistent properties.
        ''' </summary>
        Public Function GetPhysicalColumn(ByVal i As Integer, ByRef bottomSpliceHeight As Double, _
                                                              ByRef topSpliceHeight As Double) As List(Of Integer)

            If Not isSteelMember(i) Then
                Dim answer As New List(Of Integer)
                answer.Add(i)
                Return answer
            End If

            ' The stack key is the plan position of node 1, so every column at that plan position
            ' shares one stack.
            Dim nodalPoint As XYZ = RevitLines(i).NodePoint1_2D

            If Not columnStacks.ContainsKey(nodalPoint) Then
                'The nodal stack was already considered
                Return Nothing
            End If
            Dim nodalDict As SortedDictionary(Of Double, Integer) = columnStacks(nodalPoint)

            ' The bottom elevation is the lower end, matching the key used when columnStacks was
            ' built; a later line with the same bottom would have replaced this one.
            Dim z1 As Double = Math.Min(RevitLines(i).z1, RevitLines(i).z2)

            If Not nodalDict.ContainsKey(z1) OrElse nodalDict(z1) <> i Then
                'The nodal stack was already considered
                Return Nothing
            End If

            Dim cIndex As Integer = i
            ' Stack values come out in ascending bottom elevation, so a list position gives the
            ' line immediately below or above.
            Dim columnIndices As List(Of Integer) = New List(Of Integer)(nodalDict.Values)

            ' isColumnSplicedAtBase writes bottomSpliceHeight only when that branch is reached;
            ' with no line below, the caller's value stays.
            Dim beforeIndex As Integer = ColumnIndexBefore(cIndex, columnIndices, z1)
            Dim beforeSplice As Boolean
            If beforeIndex = -1 Then
                'There is no prior running column.
                beforeSplice = True
            ElseIf isColumnSplicedAtBase(cIndex, bottomSpliceHeight) Then
                beforeSplice = True
            Else
                beforeSplice = Not ConsistentColumnProperties(beforeIndex, cIndex)
            End If
            'If the running column will be spliced at its foot, then we have to find the
            'column extending up from this foot: only if the face of the two columns are consistently
            'aligned do we mesh them.
            'Conversely, if the column is not spliced at its foot, then its not worth meshing an upper column with the
            'lower column because they are not aligned.
            If Not beforeSplice Then
                Return Nothing
            End If

            'if we get here, then the column extending down from a splice is about to pair up with the column extending up from it.

            Dim z2 As Double = Math.Max(RevitLines(cIndex).z1, RevitLines(cIndex).z2)
            ' The non-short-circuit And evaluates both tests, so topSpliceHeight ends up holding
            ' the value from the last isColumnSplicedAtBase call made by the loop condition.
            Dim afterIndex As Integer = ColumnIndexAfter(cIndex, columnIndices, z2)
            Dim physColumn As List(Of Integer) = New List(Of Integer)
            physColumn.Add(cIndex)

            While afterIndex <> -1 AndAlso _
                    (Not isColumnSplicedAtBase(afterIndex, topSpliceHeight) And _
                    ConsistentColumnProperties(cIndex, afterIndex))
                'if the column extending up from the splice is properly aligned with the column extending down from the splice,
                'then we add it to the mesh and look for columns further up
                cIndex = afterIndex
                physColumn.Add(cIndex)
                z2 = RevitLines(cIndex).z2
                afterIndex = ColumnIndexAfter(cIndex, columnIndices, z2)
            End While
            Return physColumn

        End Function

        Private Function ColumnIndexBefore(ByVal index As Integer, ByVal stackIndices As List(Of Integer),
                                           ByVal z1 As Double) As Integer
            Dim indexIndex As Integer = stackIndices.IndexOf(index)
            If indexIndex = -1 Then Return -1
            If indexIndex = 0 Then Return -1
            Dim beforeIndex As Integer = stackIndices(indexIndex - 1)
            If Math.Abs(RevitLines(beforeIndex).z2 - z1) > 0.01 _
                Then Return -1
            Return beforeIndex
        End Function


        ''' <summary>
        ''' Mirror of ColumnIndexBefore: it returns the next stack member when that member's z1 lies
        ''' within 0.01 of z2, and otherwise -1.
        ''' </summary>
        Private Function ColumnIndexAfter(ByVal index As Integer, ByVal stackIndices As List(Of Integer), _
                                          ByVal z2 As Double) As Integer
            Dim indexIndex As Integer = stackIndices.IndexOf(index)
            If indexIndex = -1 Then Return -1
            If indexIndex = stackIndices.Count - 1 Then Return -1
            Dim afterIndex As Integer = stackIndices(indexIndex + 1)
            If Math.Abs(RevitLines(afterIndex).z1 - z2) > 0.01 _
                Then Return -1
            Return afterIndex
        End Function


        ''' <summary>
        ''' Material numbers outside 1..NumberRevitMaterials count as not concrete.
        ''' </summary>
        Private Function isConcreteMember(ByVal i As Integer) As Boolean
            Dim mNo As Integer = RevitLines(i).MatNo
            If mNo < 1 Or mNo > NumberRevitMaterials Then Return False
            Return RevitMaterials(mNo).MaterialType = 1
        End Function

        ''' <summary>
        ''' Steel is MaterialType 2, and out-of-range material numbers give False, so
        ''' GetPhysicalColumn returns such lines on their own.
        ''' </summary>
        Private Function isSteelMember(ByVal i As Integer) As Boolean
            Dim mNo As Integer = RevitLines(i).MatNo
            If mNo < 1 Or mNo > NumberRevitMaterials Then Return False
            Return RevitMaterials(mNo).MaterialType = 2
        End Function

        Private Function ConsistentColumnProperties(ByVal i1 As Integer, ByVal i2 As Integer) As Boolean
            Return ConsistentColumnProperties(RevitLines(i1), RevitLines(i2))
        End Function

        ''' <summary>
        ''' Two stacked lines continue one physical column only if their material number, non-empty
        ''' section name compared without case and layer count all match, and their orientation
        ''' angles agree. A layer count of 9 is treated as circular, and then any angle agrees.
        ''' </summary>
        Private Shared Function ConsistentColumnProperties(ByVal c1 As rvtLines, ByVal c2 As rvtLines) As Boolean
            If c1.MatNo <> c2.MatNo Then Return False
            If String.IsNullOrEmpty(c1.Section.Name) Or String.IsNullOrEmpty(c2.Section.Name) _
                Then Return False
            If String.Compare(c1.Section.Name, c2.Section.Name, True) <> 0 Then Return False
            If c1.Section.NumberLayers <> c2.Section.NumberLayers Then Return False

            Dim IsCircular As Boolean = (c1.Section.NumberLayers = 9)
            Return ConsistentColumnOrientations(Math.Abs(c1.OrientationAngle - c2.OrientationAngle), IsCircular, False)

        End Function

        ''' <summary>
        ''' The angle difference is divided by 180°, or by 90° for square sections, and after
        ''' subtracting the CInt-rounded value the remainder must lie within 0.01 of a whole number.
        ''' For example, a difference of π gives 1 − 1 = 0, consistent; π/2 gives 0.5 − 0 = 0.5
        ''' (CInt rounds 0.5 to even), not consistent; 0.003π gives 0.003, consistent.
        ''' </summary>
        Private Shared Function ConsistentColumnOrientations(ByVal angDiff As Double, _
                                                             ByVal isCircular As Boolean, _
                                                             ByVal isSquare As Boolean) As Boolean

            If isCircular Then Return True
            Dim relAngle As Double
            If isSquare Then
                Dim angle90 As Double = Math.PI / 2
                relAngle = angDiff / angle90 - CInt(angDiff / angle90)
                Return (Math.Abs(relAngle) < 0.01 Or _
                    Math.Abs(relAngle - 1) < 0.01)
            End If

            Dim angle180 As Double = Math.PI
            relAngle = angDiff / angle180 - CInt(angDiff / angle180)

            Return Math.Abs(relAngle) < 0.01 Or _
                Math.Abs(relAngle - 1) < 0.01

        End Function

        ''' <summary>
        ''' mIsCustom selects the rule: 0 follows the level at or above the line's z2 through
        ''' isLevelSpliced, 1 never splices with height 0, 2 always splices at the stored height,
        ''' and any other value never splices. Index -1, or a file before version 5, reports a
        ''' splice without touching spliceHeight.
        ''' </summary>
        Public Function isColumnSplicedAtBase(ByVal i As Integer, ByRef spliceHeight As Double) As Boolean

            If i = -1 Or EXRFileVersionNumber < 5 Then Return True
            Select Case RevitETABSColumnSplices(i).mIsCustom
                Case 0
                    Dim z As Double = RevitLines(i).z2
                    Dim zSpliced As Double = ElevationofStoryatorAbove(z)
                    Return isLevelSpliced(zSpliced, spliceHeight)
                Case 1
                    spliceHeight = 0
                    Return False
                Case 2
                    spliceHeight = RevitETABSColumnSplices(i).mSpliceHeight
                    Return True
                Case Else
                    spliceHeight = 0
                    Return False
            End Select

        End Function

        ''' <summary>
        ''' Mirrors GetRevitLineIndex for floors. Versions 3 and 4 match by ID, with -2 meaning no
        ''' counterpart. Later versions try unique ID, then ID, then GUID. In later versions
        ''' wasMeshed is always assigned, and a meshed floor returns its first piece's index even
        ''' when no record matched directly.
        ''' </summary>
        Public Function GetRevitFloorIndex( _
                                  id As Integer, _
                                  uniqueId As String, _
                                  etabsGuid As String, _
                        ByRef wasMeshed As Boolean) As Integer

            Dim index As Integer

            If VersionNo = 3 Or VersionNo = 4 Then

                If rvtFloorsIDsToIndices.ContainsKey(id) Then
                    index = rvtFloorsIDsToIndices(id)
                    If FloorAreaObjectNo(index) = -2 Then
                        ' There was no ETABS object corresponding to the Revit floor.
                        Return 0
                    Else
                        wasMeshed = wasFloorMeshed(id, uniqueId, etabsGuid)
                        Return index
                    End If
                Else
                    Return 0
                End If

            Else

                If rvtFloorsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                    index = rvtFloorsUniqueIdsToIndices(uniqueId)
                ElseIf rvtFloorsIDsToIndices.ContainsKey(id) Then
                    index = rvtFloorsIDsToIndices(id)
                ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        Dim etabsNewGuid As New Guid(etabsGuid)
                        If rvtFloorsETABSGuidsToIndices.ContainsKey(etabsNewGuid) Then
                            index = rvtFloorsETABSGuidsToIndices(etabsNewGuid)
                        End If
                    Catch ex As Exception

                    End Try
                End If

                wasMeshed = wasFloorMeshed(id, uniqueId, etabsGuid)
                If wasMeshed Then
                    Dim meshedFloors As List(Of Integer) = FindMeshedFloors(id, uniqueId, etabsGuid)
                    index = meshedFloors.First
                End If

                Return index

            End If

        End Function

        ''' <summary>
        ''' Same erasure rules as wasLineErased, applied to the floor object numbers and the floor
        ''' deletion sets.
        ''' </summary>
        Public Function wasFloorErased(ByVal index As Integer, ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If VersionNo = 3 Or VersionNo = 4 Then
                If index > 0 AndAlso FloorAreaObjectNo(index) = -1 Then Return True
                Return False
            End If
            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedFloorsGuids.Contains(etabsNewGuid) Then Return True
            If deletedFloorsUniqueIds.Contains(uniqueId) Then Return True
            If deletedFloorsIds.Contains(id) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' True only when FindMeshedFloors resolves at least two floor indices.
        ''' </summary>
        Public Function wasFloorMeshed(ByVal id As Integer, _
                                       ByVal uniqueId As String, _
                                       ByVal etabsGuid As String) As Boolean

            Dim meshedFloors As List(Of Integer) = FindMeshedFloors(id, uniqueId, etabsGuid)
            If meshedFloors Is Nothing OrElse meshedFloors.Count <= 1 Then Return False
            Return True

        End Function

        ''' <summary>
        ''' Versions 3 and 4 collect every floor with the same ID and a positive object number.
        ''' Later versions find the group by GUID, then unique ID, then ID, and map each piece GUID
        ''' through the floor GUID index, dropping pieces that are not loaded.
        ''' </summary>
        Public Function FindMeshedFloors(ByVal id As Integer, _
                                         ByVal uniqueId As String, _
                                         ByVal etabsGuid As String) As List(Of Integer)

            Dim meshedFloors As New List(Of Integer)

            If VersionNo = 3 Or VersionNo = 4 Then
                For f = 1 To NumberRevitFloors
                    If RevitFloors(f).ID = id AndAlso FloorAreaObjectNo(f) > 0 Then meshedFloors.Add(f)
                Next f

            Else
                Dim etabsNewGuid As Guid = New Guid
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        etabsNewGuid = New Guid(etabsGuid)
                    Catch ex As Exception

                    End Try
                End If

                Dim meshedGuids As List(Of Guid) = Nothing
                If etabsNewGuid <> Guid.Empty And meshedFloorAreaObjectGuids.ContainsKey(etabsNewGuid) Then
                    meshedGuids = meshedFloorAreaObjectGuids.Item(etabsNewGuid)
                ElseIf meshedFloorAreaObjectUniqueIds.ContainsKey(uniqueId) Then
                    meshedGuids = meshedFloorAreaObjectUniqueIds.Item(uniqueId)
                ElseIf meshedFloorAreaObjectIds.ContainsKey(id) Then
                    meshedGuids = meshedFloorAreaObjectIds.Item(id)
                End If

                If meshedGuids IsNot Nothing Then
                    For Each uniqueIdGuid As Guid In meshedGuids
                        If rvtFloorsETABSGuidsToIndices.ContainsKey(uniqueIdGuid) Then
                            meshedFloors.Add(rvtFloorsETABSGuidsToIndices.Item(uniqueIdGuid))
                        End If
                    Next uniqueIdGuid

                End If
            End If

            Return meshedFloors

        End Function

        ''' <summary>
        ''' Later versions only. A unique ID yields the full list stored for it, which is the map's
        ''' own list; otherwise a parsed GUID gives a one-element list. A miss, an unparsable GUID
        ''' or version 3 or 4 gives Nothing, and id is not consulted.
        ''' </summary>
        Public Function GetRevitFloorOpeningIndices(ByVal id As Integer, _
                                                    ByVal uniqueId As String, _
                                                    ByVal etabsGuid As String) As List(Of Integer)
            Dim index As Integer = 0
            If VersionNo = 3 Or VersionNo = 4 Then Return Nothing
            If rvtFloorOpeningUniqueIdsToIndices.ContainsKey(uniqueId) Then
                Return rvtFloorOpeningUniqueIdsToIndices(uniqueId)
            Else
                If Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        Dim etabsNewGuid As New Guid(etabsGuid)
                        If rvtFloorOpeningETABSGuidsToIndices.ContainsKey(etabsNewGuid) Then
                            index = rvtFloorOpeningETABSGuidsToIndices(etabsNewGuid)
                        End If
                    Catch ex As Exception

                    End Try
                    If Not index = 0 Then
                        Dim answer As New List(Of Integer)
                        answer.Add(index)
                        Return answer
                    End If
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Like GetRevitFloorIndex, but a unique ID shared by several wall records returns the
        ''' first one loaded unless meshing redirects to the first piece. In later versions
        ''' wasMeshed is always assigned.
        ''' </summary>
        Public Function GetRevitWallIndex( _
                                  id As Integer, _
                                  uniqueId As String, _
                                  etabsGuid As String, _
                        ByRef wasMeshed As Boolean) As Integer

            Dim index As Integer

            If VersionNo = 3 Or VersionNo = 4 Then
                If rvtWallsIDsToIndices.ContainsKey(id) Then
                    index = rvtWallsIDsToIndices(id)
                    If WallAreaObjectNo(index) = -2 Then
                        ' There was no ETABS object corresponding to the Revit wall.
                        Return 0
                    Else
                        wasMeshed = wasWallMeshed(id, uniqueId, etabsGuid)
                        Return index
                    End If
                Else
                    Return 0
                End If
            Else
                If rvtWallsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                    Dim indexList As List(Of Integer) = rvtWallsUniqueIdsToIndices(uniqueId)
                    index = indexList.First
                ElseIf rvtWallsIDsToIndices.ContainsKey(id) Then
                    index = rvtWallsIDsToIndices(id)
                ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        Dim etabsNewGuid As New Guid(etabsGuid)
                        If rvtWallsETABSGuidsToIndices.ContainsKey(etabsNewGuid) Then
                            index = rvtWallsETABSGuidsToIndices(etabsNewGuid)
                        End If
                    Catch ex As Exception

                    End Try
                End If

                wasMeshed = wasWallMeshed(id, uniqueId, etabsGuid)
                If wasMeshed Then
                    Dim meshedWalls As List(Of Integer) = FindMeshedWalls(id, uniqueId, etabsGuid)
                    index = meshedWalls.First
                End If

                Return index

            End If

        End Function

        ''' <summary>
        ''' Same erasure rules as wasLineErased, using the wall object numbers and the wall deletion
        ''' sets.
        ''' </summary>
        Public Function wasWallErased(ByVal index As Integer, ByVal id As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If VersionNo = 3 Or VersionNo = 4 Then
                If index > 0 AndAlso WallAreaObjectNo(index) = -1 Then Return True
                Return False
            End If
            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedWallsGuids.Contains(etabsNewGuid) Then Return True
            If deletedWallsUniqueIds.Contains(uniqueId) Then Return True
            If deletedWallsIds.Contains(id) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Since FindMeshedWalls counts every record sharing the unique ID, a wall stored as two
        ''' records reports as meshed even without a mesh grouping.
        ''' </summary>
        Public Function wasWallMeshed(ByVal id As Integer, _
                               ByVal uniqueId As String, _
                               ByVal etabsGuid As String) As Boolean

            Dim meshedWalls As List(Of Integer) = FindMeshedWalls(id, uniqueId, etabsGuid)
            If meshedWalls Is Nothing OrElse meshedWalls.Count <= 1 Then Return False
            Return True

        End Function

        ''' <summary>
        ''' Versions 3 and 4 collect walls with the same ID and a positive object number. Later
        ''' versions gather candidate GUIDs from every record sharing the unique ID, or else from
        ''' etabsGuid, expand each candidate through the wall mesh groupings, and map the result to
        ''' indices through the wall GUID index.
        ''' </summary>
        Public Function FindMeshedWalls(ByVal id As Integer, _
                               ByVal uniqueId As String, _
                               ByVal etabsGuid As String) As List(Of Integer)

            Dim meshedWalls As New List(Of Integer)

            If VersionNo = 3 Or VersionNo = 4 Then
                For i = 1 To NumberRevitWalls
                    If RevitWalls(i).ID = id AndAlso WallAreaObjectNo(i) > 0 Then meshedWalls.Add(i)
                Next i

            Else

                Dim etabsNewGuids As New List(Of Guid)
                ' With a known unique ID, only the records' own GUIDs are used and etabsGuid is
                ' ignored; records with an empty ETABSGUID contribute nothing.
                If Not String.IsNullOrEmpty(uniqueId) And rvtWallsUniqueIdsToIndices.ContainsKey(uniqueId) Then

                    For Each index As Integer In rvtWallsUniqueIdsToIndices(uniqueId)
                        Dim etabsNewGuid As New Guid
                        If Not String.IsNullOrEmpty(RevitWalls(index).GUIDS.ETABSGUID) Then

                            Try
                                etabsNewGuid = New Guid(RevitWalls(index).GUIDS.ETABSGUID)
                            Catch ex As Exception

                            End Try
                            etabsNewGuids.Add(etabsNewGuid)
                        End If
                    Next index

                Else

                    Dim parsedGuid As New Guid
                    If Not String.IsNullOrEmpty(etabsGuid) Then
                        Try
                            parsedGuid = New Guid(etabsGuid)
                        Catch ex As Exception

                        End Try

                        etabsNewGuids.Add(parsedGuid)
                    End If
                End If

                ' Each candidate expands to its mesh pieces when it has a grouping and otherwise
                ' stands for itself. For example, unique ID U on records with GUIDs A and B, where
                ' A was meshed into A1 and A2, gives candidates A1, A2 and B, and then the indices
                ' of whichever of those are loaded.
                Dim meshedGuids As New List(Of Guid)
                For Each etabsNewGuid In etabsNewGuids
                    If etabsNewGuid <> Guid.Empty And meshedWallAreaObjectGuids.ContainsKey(etabsNewGuid) Then
                        Dim meshedWallAreaGuids As List(Of Guid) = meshedWallAreaObjectGuids.Item(etabsNewGuid)
                        meshedGuids.AddRange(meshedWallAreaGuids)
                    ElseIf etabsNewGuids.Count > 0 Then
                        meshedGuids.Add(etabsNewGuid)
                    End If
                Next

                If meshedGuids.Count > 0 Then

                    For Each etabsNewGuid In meshedGuids
                        If rvtWallsETABSGuidsToIndices.ContainsKey(etabsNewGuid) Then
                            meshedWalls.Add(rvtWallsETABSGuidsToIndices(etabsNewGuid))
                        End If
                    Next

                End If

            End If

            Return meshedWalls

        End Function

        ''' <summary>
        ''' Later versions only: matches by unique ID, then by GUID, and returns 0 when nothing is
        ''' found; id is not consulted.
        ''' </summary>
        Public Function GetRevitWallOpeningIndex( _
                                  id As Integer, _
                                  uniqueId As String, _
                                  etabsGuid As String) As Integer
            Dim index As Integer = 0
            If VersionNo = 3 Or VersionNo = 4 Then Return 0
            If rvtWallOpeningUniqueIdsToIndices.ContainsKey(uniqueId) Then
                index = rvtWallOpeningUniqueIdsToIndices(uniqueId)
            ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    Dim etabsNewGuid As New Guid(etabsGuid)
                    If rvtWallOpeningETABSGuidsToIndices.ContainsKey(etabsNewGuid) Then
                        index = rvtWallOpeningETABSGuidsToIndices(etabsNewGuid)
                    End If
                Catch ex As Exception

                End Try
            End If
            Return index

        End Function

        ''' <summary>
        ''' Versions 3 and 4 match by ID, with -2 meaning no counterpart. Later versions try unique
        ''' ID, then GUID, never ID, and return 0 on a miss.
        ''' </summary>
        Public Function GetRevitPointLoadIndex( _
                                  id As Integer, _
                                  uniqueId As String, _
                                  etabsGuid As String) As Integer

            Dim index As Integer

            If VersionNo = 3 Or VersionNo = 4 Then

                If rvtPointLoadIDsToIndices.ContainsKey(id) Then
                    index = rvtPointLoadIDsToIndices(id)
                    If PointLoadObjectNo(index) = -2 Then
                        ' There was no ETABS object corresponding to the Revit pointload.
                        Return 0
                    Else
                        Return index
                    End If
                Else
                    Return 0
                End If

            Else

                If rvtPointLoadsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                    index = rvtPointLoadsUniqueIdsToIndices(uniqueId)
                ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        Dim etabsNewGuid As New Guid(etabsGuid)
                        If rvtPointLoadsETABSGuidsToIndices.ContainsKey(etabsNewGuid) Then
                            index = rvtPointLoadsETABSGuidsToIndices(etabsNewGuid)
                        End If
                    Catch ex As Exception

                    End Try
                End If
                Return index
            End If

        End Function

        ''' <summary>
        ''' Versions 3 and 4 use the -1 object number. Later versions check GUID and unique ID only,
        ''' since no ID deletion set exists for point loads.
        ''' </summary>
        Public Function wasPointLoadErased(ByVal index As Integer, ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If VersionNo = 3 Or VersionNo = 4 Then
                If index > 0 AndAlso PointLoadObjectNo(index) = -1 Then Return True
                Return False
            End If
            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedPointLoadsGuids.Contains(etabsNewGuid) Then Return True
            If deletedPointLoadsUniqueIds.Contains(uniqueId) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Returns Nothing on a miss. Versions 3 and 4 give a one-element list by ID, unless the
        ''' object number is -2. Later versions return the stored list for a unique ID, which is the
        ''' map's own list, or a one-element list for a GUID.
        ''' </summary>
        Public Function GetRevitLineLoadIndices( _
                                  id As Integer, _
                                  uniqueId As String, _
                                  etabsGuid As String) As List(Of Integer)

            Dim index As Integer

            If VersionNo = 3 Or VersionNo = 4 Then

                If rvtLineLoadIDsToIndices.ContainsKey(id) Then
                    index = rvtLineLoadIDsToIndices(id)
                    If LineLoadObjectNo(index) = -2 Then
                        ' There was no ETABS object corresponding to the Revit lineload.
                        Return Nothing
                    Else
                        Dim indices As New List(Of Integer)
                        indices.Add(index)
                        Return indices
                    End If
                Else
                    Return Nothing
                End If

            Else

                If rvtLineLoadsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                    Return rvtLineLoadsUniqueIdsToIndices(uniqueId)
                ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        Dim etabsNewGuid As New Guid(etabsGuid)
                        If rvtLineLoadsETABSGuidsToIndices.ContainsKey(etabsNewGuid) Then
                            index = rvtLineLoadsETABSGuidsToIndices(etabsNewGuid)
                            Dim answer As New List(Of Integer)
                            answer.Add(index)
                            Return answer
                        End If
                    Catch ex As Exception

                    End Try
                End If
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Checks only the -1 object-number marker, whatever VersionNo is; an index of 0 or less is
        ''' never erased.
        ''' </summary>
        Public Function wasEtabs9LineLoadErased(ByVal index As Integer) As Boolean

            If index > 0 AndAlso LineLoadObjectNo(index) = -1 Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Erasure of the X force component of a line load; it checks GUID, then unique ID, and
        ''' returns False when SelectedObjectOnly is set.
        ''' </summary>
        Public Function wasLineLoadXErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedLineLoadsXGuids.Contains(etabsNewGuid) Then Return True
            If deletedLineLoadsXUniqueIds.Contains(uniqueId) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Same test as wasLineLoadXErased, against the Y-component deletion sets.
        ''' </summary>
        Public Function wasLineLoadYErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedLineLoadsYGuids.Contains(etabsNewGuid) Then Return True
            If deletedLineLoadsYUniqueIds.Contains(uniqueId) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Same test as wasLineLoadXErased, against the Z-component deletion sets.
        ''' </summary>
        Public Function wasLineLoadZErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedLineLoadsZGuids.Contains(etabsNewGuid) Then Return True
            If deletedLineLoadsZUniqueIds.Contains(uniqueId) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Same test as wasLineLoadXErased, against the MX moment-component deletion sets.
        ''' </summary>
        Public Function wasLineLoadMXErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedLineLoadsMXGuids.Contains(etabsNewGuid) Then Return True
            If deletedLineLoadsMXUniqueIds.Contains(uniqueId) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Same test as wasLineLoadXErased, against the MY moment-component deletion sets.
        ''' </summary>
        Public Function wasLineLoadMYErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedLineLoadsMYGuids.Contains(etabsNewGuid) Then Return True
            If deletedLineLoadsMYUniqueIds.Contains(uniqueId) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Same test as wasLineLoadXErased, against the MZ moment-component deletion sets.
        ''' </summary>
        Public Function wasLineLoadMZErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedLineLoadsMZGuids.Contains(etabsNewGuid) Then Return True
            If deletedLineLoadsMZUniqueIds.Contains(uniqueId) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Same matching rules as GetRevitLineLoadIndices, using the area-load maps and object
        ''' numbers.
        ''' </summary>
        Public Function GetRevitAreaLoadIndices( _
                                  id As Integer, _
                                  uniqueId As String, _
                                  etabsGuid As String) As List(Of Integer)

            Dim index As Integer

            If VersionNo = 3 Or VersionNo = 4 Then

                If rvtAreaLoadIDsToIndices.ContainsKey(id) Then
                    index = rvtAreaLoadIDsToIndices(id)
                    If AreaLoadObjectNo(index) = -2 Then
                        ' There was no ETABS object corresponding to the Revit Areaload.
                        Return Nothing
                    Else
                        Dim indices As New List(Of Integer)
                        indices.Add(index)
                        Return indices
                    End If
                Else
                    Return Nothing
                End If

            Else

                If rvtAreaLoadsUniqueIdsToIndices.ContainsKey(uniqueId) Then
                    Return rvtAreaLoadsUniqueIdsToIndices(uniqueId)
                ElseIf Not String.IsNullOrEmpty(etabsGuid) Then
                    Try
                        Dim etabsNewGuid As New Guid(etabsGuid)
                        If rvtAreaLoadsETABSGuidsToIndices.ContainsKey(etabsNewGuid) Then
                            index = rvtAreaLoadsETABSGuidsToIndices(etabsNewGuid)
                            Dim answer As New List(Of Integer)
                            answer.Add(index)
                            Return answer
                        End If
                    Catch ex As Exception

                    End Try
                End If
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Checks only the -1 object-number marker, whatever VersionNo is; an index of 0 or less is
        ''' never erased.
        ''' </summary>
        Public Function wasetabs9AreaLoadErased(ByVal index As Integer) As Boolean

            If index > 0 AndAlso AreaLoadObjectNo(index) = -1 Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Erasure of the X component of an area load; it checks GUID, then unique ID, and returns
        ''' False when SelectedObjectOnly is set.
        ''' </summary>
        Public Function wasAreaLoadXErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedAreaLoadsXGuids.Contains(etabsNewGuid) Then Return True
            If deletedAreaLoadsXUniqueIds.Contains(uniqueId) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Same test as wasAreaLoadXErased, against the Y-component deletion sets.
        ''' </summary>
        Public Function wasAreaLoadYErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedAreaLoadsYGuids.Contains(etabsNewGuid) Then Return True
            If deletedAreaLoadsYUniqueIds.Contains(uniqueId) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Same test as wasAreaLoadXErased, against the Z-component deletion sets.
        ''' </summary>
        Public Function wasAreaLoadZErased(ByVal uniqueId As String, ByVal etabsGuid As String) As Boolean

            If SelectedObjectOnly <> 0 Then Return False
            Dim etabsNewGuid As New Guid
            If Not String.IsNullOrEmpty(etabsGuid) Then
                Try
                    etabsNewGuid = New Guid(etabsGuid)
                Catch ex As Exception

                End Try
            End If
            If etabsNewGuid <> Guid.Empty AndAlso deletedAreaLoadsZGuids.Contains(etabsNewGuid) Then Return True
            If deletedAreaLoadsZUniqueIds.Contains(uniqueId) Then Return True
            Return False

        End Function

        ''' <summary>
        ''' Copies the input levels into a count one larger than NoLevels, inserting a metadata
        ''' record at slot 2. Levels must hold at least NoLevels + 1 elements, since it is read from
        ''' index 1.
        ''' </summary>
        Public Sub SetRevitLevels(ByVal NoLevels As Integer, _
                                  ByVal Levels() As rvtLevels, _
                                  ByVal fdut As DisplayUnitType, _
                                  ByVal documentTitle As String)

            If Not Levels Is Nothing AndAlso NoLevels > 0 Then

                NumberRevitLevels = NoLevels + 1
                ReDim RevitLevels(NumberRevitLevels)
                ReDim RevitSpliceLevels(NumberRevitLevels)

                ' Slot 2 is not an input level: it repeats slot 1's elevation and carries the
                ' display unit value in ID, the document title in Name, and the application's
                ' version name plus a fixed literal in GUIDS. Because it shares slot 1's
                ' elevation, levelIndicesByElevation keeps slot 1 when the file is reloaded.
                RevitLevels(1) = Levels(1)
                RevitLevels(2).Elevation = Levels(1).Elevation
                RevitLevels(2).ID = fdut
                RevitLevels(2).Name = documentTitle
                RevitLevels(2).GUIDS.ETABSGUID = pApplication.Application.VersionName
                RevitLevels(2).GUIDS.RevitGUID = "2016.1"

                ' Input levels 2..NoLevels shift up one slot. For example, NoLevels = 3 gives
                ' NumberRevitLevels = 4, with slots [L1, metadata, L2, L3].
                For lvl = 2 To NoLevels
                    RevitLevels(lvl + 1) = Levels(lvl)
                Next

            Else

                ' With no levels, the count keeps NoLevels as given and the arrays hold only slot
                ' 0.
                NumberRevitLevels = NoLevels
                ReDim RevitLevels(0)
                ReDim RevitSpliceLevels(0)

            End If

            ' StoryObjectNo is recreated with every entry 0, sized to the final count including
            ' the metadata slot.
            ReDim StoryObjectNo(NumberRevitLevels)

        End Sub

        ''' <summary>
        ''' Stores the caller's array itself rather than a copy, so later changes to it show here.
        ''' Records are read from index 1, so Walls must hold at least NoWalls + 1 elements.
        ''' WallAreaObjectNo is recreated with every entry 0.
        ''' </summary>
        Public Sub SetRevitWalls(ByVal NoWalls As Integer, _
                                 ByVal Walls() As rvtWalls)

            NumberRevitWalls = NoWalls
            If Not Walls Is Nothing Then
                RevitWalls = Walls
            Else
                ReDim RevitWalls(0)
            End If

            ReDim WallAreaObjectNo(NumberRevitWalls)

        End Sub

        ''' <summary>
        ''' Shares the caller's line array and resets LineObjectNo to zeros; the array needs NoLines
        ''' + 1 elements.
        ''' </summary>
        Public Sub SetRevitLines(ByVal NoLines As Integer, _
                                 ByVal Lines() As rvtLines)

            NumberRevitLines = NoLines
            If Not Lines Is Nothing Then
                RevitLines = Lines
            Else
                ReDim RevitLines(0)
            End If

            ReDim LineObjectNo(NumberRevitLines)

        End Sub

        ''' <summary>
        ''' Shares the caller's grid array; grids have no object-number array to reset.
        ''' </summary>
        Public Sub SetRevitGrids(ByVal NoGrids As Integer, _
                                 ByVal Grids() As rvtGrids)

            NumberRevitGrids = NoGrids
            If Not Grids Is Nothing Then
                RevitGrids = Grids
            Else
                ReDim RevitGrids(0)
            End If

        End Sub

        ''' <summary>
        ''' Shares the caller's floor array and resets FloorAreaObjectNo to zeros; the array needs
        ''' NoFloors + 1 elements.
        ''' </summary>
        Public Sub SetRevitFloors(ByVal NoFloors As Integer, _
                                 ByVal Floors() As rvtFloors)

            NumberRevitFloors = NoFloors
            If Not Floors Is Nothing Then
                RevitFloors = Floors
            Else
                ReDim RevitFloors(0)
            End If

            ReDim FloorAreaObjectNo(NumberRevitFloors)

        End Sub

        ''' <summary>
        ''' Footings reuse the floor record type and, like grids, have no object-number array.
        ''' </summary>
        Public Sub SetRevitFootings(ByVal NoFootings As Integer, _
                                 ByVal Footings() As rvtFloors)

            NumberRevitFootings = NoFootings
            If Not Footings Is Nothing Then
                RevitFootings = Footings
            Else
                ReDim RevitFootings(0)
            End If


        End Sub

        ''' <summary>
        ''' Shares the caller's arc array; arcs carry no object numbers in the file.
        ''' </summary>
        Public Sub SetRevitArcs(ByVal NoArcs As Integer, _
                                 ByVal Arcs() As rvtArcs)

            NumberRevitArcs = NoArcs
            If Not Arcs Is Nothing Then
                RevitArcs = Arcs
            Else
                ReDim RevitArcs(0)
            End If

        End Sub

        ''' <summary>
        ''' Shares the caller's load-case array and resets LoadCaseObjectNo to zeros.
        ''' </summary>
        Public Sub SetRevitLoadCases(ByVal NoLoadCases As Integer, _
                                     ByVal LoadCases() As rvtLoadCases)

            NumberRevitLoadCases = NoLoadCases
            If Not LoadCases Is Nothing Then
                RevitLoadCases = LoadCases
            Else
                ReDim RevitLoadCases(0)
            End If

            ReDim LoadCaseObjectNo(NumberRevitLoadCases)

        End Sub

        ''' <summary>
        ''' Shares the caller's point-load array and resets PointLoadObjectNo to zeros.
        ''' </summary>
        Public Sub SetRevitPointLoads(ByVal NoPointLoads As Integer, _
                                     ByVal PointLoads() As rvtPointLoads)

            NumberRevitPointLoads = NoPointLoads
            If Not PointLoads Is Nothing Then
                RevitPointLoads = PointLoads
            Else
                ReDim RevitPointLoads(0)
            End If

            ReDim PointLoadObjectNo(NumberRevitPointLoads)

        End Sub

        ''' <summary>
        ''' Shares the caller's line-load array and resets LineLoadObjectNo to zeros.
        ''' </summary>
        Public Sub SetRevitLineLoads(ByVal NoLineLoads As Integer, _
                                     ByVal LineLoads() As rvtLineLoads)

            NumberRevitLineLoads = NoLineLoads
            If Not LineLoads Is Nothing Then
                RevitLineLoads = LineLoads
            Else
                ReDim RevitLineLoads(0)
            End If

            ReDim LineLoadObjectNo(NumberRevitLineLoads)

        End Sub

        ''' <summary>
        ''' Shares the caller's area-load array and resets AreaLoadObjectNo to zeros.
        ''' </summary>
        Public Sub SetRevitAreaLoads(ByVal NoAreaLoads As Integer, _
                                     ByVal AreaLoads() As rvtAreaLoads)

            NumberRevitAreaLoads = NoAreaLoads
            If Not AreaLoads Is Nothing Then
                RevitAreaLoads = AreaLoads
            Else
                ReDim RevitAreaLoads(0)
            End If

            ReDim AreaLoadObjectNo(NumberRevitAreaLoads)

        End Sub

        ''' <summary>
        ''' Shares the caller's load-combination array and resets LoadComboObjectNo to zeros.
        ''' </summary>
        Public Sub SetRevitLoadCombos(ByVal NoLoadCombos As Integer, _
                                     ByVal LoadCombos() As rvtLoadCombos)

            NumberRevitLoadCombos = NoLoadCombos
            If Not LoadCombos Is Nothing Then
                RevitLoadCombos = LoadCombos
            Else
                ReDim RevitLoadCombos(0)
            End If

            ReDim LoadComboObjectNo(NumberRevitLoadCombos)

        End Sub

        ''' <summary>
        ''' Shares the caller's material array and resets MaterialObjectNo to zeros; material
        ''' numbers in lines index into this array from 1.
        ''' </summary>
        Public Sub SetRevitMaterials(ByVal NoMaterials As Integer, _
                                     ByVal Materials() As rvtMaterials)

            NumberRevitMaterials = NoMaterials
            If Not Materials Is Nothing Then
                RevitMaterials = Materials
            Else
                ReDim RevitMaterials(0)
            End If

            ReDim MaterialObjectNo(NumberRevitMaterials)

        End Sub

    End Structure

    ''' <summary>
    ''' Two identifiers per record: RevitGUID is indexed as the unique ID, and ETABSGUID is parsed
    ''' into the GUID indexes for version 5 and later.
    ''' </summary>
    Public Structure StrGUIDS

        Dim RevitGUID As String
        Dim ETABSGUID As String

    End Structure


    ''' <summary>
    ''' Circular arc stored as center, start, end, radius and an unnormalized normal. Derived points
    ''' use a local frame with X pointing from the center to the start and Y = normal × X, so angles
    ''' count from the start point.
    ''' </summary>
    Public Structure rvtArcs

        Dim ID As Integer                   '     Reference id to corresponding ETABS frame/shell object   (ver 4.2.4 on)
        Dim Name As String                  '     Reference name to corresponding ETABS frame/shell object (ver 4.2.4 on)
        Dim radius As Double                '     Radius of arc (ft)
        Dim centerX As Double               '     X coord of center of arc (ft)
        Dim centerY As Double               '     Y coord of center of arc (ft)
        Dim centerZ As Double               '     Z coord of center of arc (ft)
        Dim startPtX As Double              '     X coord of start of arc (ft)
        Dim startPtY As Double              '     Y coord of start of arc (ft)
        Dim startPtZ As Double              '     Z coord of start of arc (ft)
        Dim endPtX As Double                '     X coord of end of arc (ft)
        Dim endPtY As Double                '     Y coord of end of arc (ft)
        Dim endPtZ As Double                '     Z coord of end of arc (ft)
        Dim WallIDNo As Integer             '     Pointer into the appropriate element of the array RevitWalls.
        Dim ClockWise As Boolean            '     clockwise orientation of the arc
        Dim normalX As Double
        Dim normalY As Double
        Dim normalZ As Double


        Public ReadOnly Property StartPoint() As XYZ
            Get
                StartPoint = New XYZ(startPtX, startPtY, startPtZ)
            End Get
        End Property

        Public ReadOnly Property EndPoint() As XYZ
            Get
                EndPoint = New XYZ(endPtX, endPtY, endPtZ)
            End Get
        End Property

        Public ReadOnly Property CenterPoint() As XYZ
            Get
                CenterPoint = New XYZ(centerX, centerY, centerZ)
            End Get
        End Property

        ''' <summary>
        ''' Point at half the included angle in the local frame. For example, center (0,0,0), radius
        ''' 2, start (2,0,0), end (0,2,0) and normal (0,0,1) give an included angle of π/2 and the
        ''' point (1.414, 1.414, 0).
        ''' </summary>
        Public ReadOnly Property IntermediatePoint() As XYZ
            Get
                Dim cp As XYZ = CenterPoint
                Dim alpha As Double = 0.5 * IncludedAngle
                IntermediatePoint = cp + radius * (Math.Cos(alpha) * XVector + Math.Sin(alpha) * YVector)
            End Get
        End Property

        ''' <summary>
        ''' ClockWise flips the stored normal so that the end angle, measured in the frame built
        ''' from it, runs from the start in the positive sense.
        ''' </summary>
        Public ReadOnly Property NormalVector() As XYZ
            Get
                Dim n As New XYZ(normalX, normalY, normalZ)
                If ClockWise Then n = n.Multiply(-1)
                n = n.Normalize
                NormalVector = n
            End Get
        End Property

        ''' <summary>
        ''' Scales the stored radius by the given factor, for example 10 × 0.3048 = 3.048.
        ''' </summary>
        Friend Function GetRadius(ByVal lengthFactor As Double) As Double
            GetRadius = radius * lengthFactor
        End Function

        ''' <summary>
        ''' Unit vector from the center to the start point, which fixes angle zero.
        ''' </summary>
        Private ReadOnly Property XVector() As XYZ
            Get
                Dim v As XYZ = StartPoint - CenterPoint
                v = v.Normalize
                XVector = v
            End Get
        End Property

        ''' <summary>
        ''' Perpendicular in the arc plane, taken from the possibly flipped normal.
        ''' </summary>
        Private ReadOnly Property YVector() As XYZ
            Get
                YVector = NormalVector.CrossProduct(XVector)
            End Get
        End Property

        '  The start of the arc is pointed to by StartPoint less the centerpoint.

        Private ReadOnly Property EndAngle() As Double
            Get
                ' The end point is projected onto the local X and Y axes, so a quarter arc gives
                ' Atan2(1, 0) = π/2 and a three-quarter arc gives -π/2.
                Dim vec As XYZ = EndPoint - CenterPoint
                Dim vecX As Double = XVector.DotProduct(vec)
                Dim vecY As Double = YVector.DotProduct(vec)
                EndAngle = Math.Atan2(vecY, vecX)
            End Get
        End Property

        ''' <summary>
        ''' Angles are measured from the start point, so the end angle is the included angle, taken
        ''' in 0..2π so that an arc over 180° keeps its sweep.
        ''' </summary>
        Private ReadOnly Property IncludedAngle() As Double
            Get
                Dim endAng As Double = EndAngle
                If endAng < 0 Then endAng += 2 * Math.PI
                Return endAng
            End Get
        End Property

    End Structure

    ''' <summary>
    ''' Section description shared by lines, walls and floors. Parameters, LayerThickness and
    ''' LayerMaterialID are indexed from 1 where this module reads them.
    ''' </summary>
    Public Structure rvtSection
        Dim Name As String
        Dim Type As String
        Dim ID As Integer
        Dim NumberParameters As Integer
        Dim Parameters() As rvtParameter
        Dim MatNo As Integer
        Dim NumberLayers As Integer
        Dim LayerThickness() As Double
        Dim LayerMaterialID() As Integer

        ''' <summary>
        ''' Default property taking a Boolean index. With True it prefers the first parameter's text
        ''' value, then Name, then "Unnamed"; with False it skips the parameter.
        ''' </summary>
        Friend Default ReadOnly Property FloorOrWallSectionName(ByVal getFromFirstParameter As Boolean) As String
            Get

                Dim fName As String = "Unnamed"
                If getFromFirstParameter AndAlso NumberParameters >= 1 AndAlso Not String.IsNullOrEmpty(Parameters(1).SValue) Then
                    fName = Parameters(1).SValue
                ElseIf Not String.IsNullOrEmpty(Name) Then
                    fName = Name

                End If
                Return fName

            End Get
        End Property

        ''' <summary>
        ''' Builds a case-insensitive name-to-DValue map from parameters 1..NumberParameters.
        ''' Unnamed parameters are skipped, and a repeated name keeps the later value.
        ''' </summary>
        Friend ReadOnly Property GetParametricDimensions() As SortedDictionary(Of String, Double)
            Get

                Dim dimensions As New SortedDictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)

                For i = 1 To NumberParameters
                    If String.IsNullOrEmpty(Parameters(i).Name) Then Continue For
                    dimensions(Parameters(i).Name) = Parameters(i).DValue
                Next
                Return dimensions

            End Get
        End Property

        ''' <summary>
        ''' False with no parameters or no Type. Otherwise True unless there are exactly 3
        ''' parameters, the Type is one of the four listed L shapes (ignoring case) and the third
        ''' parameter has no name. For example, Type "L-Angle" with 3 parameters and
        ''' Parameters(3).Name empty gives False, and with that name set gives True.
        ''' </summary>
        Friend ReadOnly Property isParametric() As Boolean
            Get

                If NumberParameters = 0 OrElse String.IsNullOrEmpty(Type) Then Return False

                Return NumberParameters <> 3 OrElse _
                     Not (String.Compare(Type, "M_PRECAST-L SHAPED BEAM", True) = 0 Or _
                          String.Compare(Type, "PRECAST-L SHAPED BEAM", True) = 0 Or _
                          String.Compare(Type, "L-Angle-Column", True) = 0 Or _
                          String.Compare(Type, "L-Angle", True) = 0) OrElse _
                     Not String.IsNullOrEmpty(Parameters(3).Name)

            End Get
        End Property

    End Structure

    ''' <summary>
    ''' One frame line with its end coordinates, section, rigid links and the IR code array from
    ''' which type, arc number and end releases are derived.
    ''' </summary>
    Public Structure rvtLines

        Dim GUIDS As StrGUIDS
        Dim ID As Integer                   '   Reference id to corresponding Etabs frame object
        Dim Name As String                  '   Reference name to corresponding ETABs frame object
        Dim x1 As Double                    '   1st ETABs node X coord of corresponding Revit line
        Dim x2 As Double                    '   2nd ETABs node X coord of corresponding Revit line
        Dim y1 As Double                    '   1st ETABs node Y coord of corresponding Revit line
        Dim Y2 As Double                    '   2nd ETABs node Y coord of corresponding Revit line
        Dim z1 As Double                    '   1st ETABs node Z coord of corresponding Revit line
        Dim z2 As Double                    '   2nd ETABs node Z coord of corresponding Revit line
        Dim OrientationAngle As Double      '   Angle of rotation of Line about the Revit line vector
        Dim IR() As Integer                 '   Array of product of arc no and IR index
        Dim NumberAutoSections As Integer   '   Number of AutoSectionNames
        Dim AutoSectionNames() As String    '   Array of Auto section names corresponding to Revit line
        Dim Section As rvtSection           '   A rvtSection variable created for a non-autoselect Revit line
        Dim AutoSections() As rvtSection    '   An array of rvtSection variables created for an AutoSelect Revit line
        Dim RigidLinkI As rvtRigidLink      '   Rigid link between the physical beam and its ETABs nodes at end i
        Dim RigidLinkJ As rvtRigidLink      '   Rigid link between the physical beam and its ETABs nodes at end j
        Dim CamberSize As Double
        Dim NumberOfstuds As Double
        Dim MaximumShearI As Double
        Dim MaximumShearJ As Double

        ''' <summary>
        ''' 1-based index into RevitMaterials; out-of-range values classify as neither steel nor
        ''' concrete.
        ''' </summary>
        Dim MatNo As Integer

        ''' <summary>
        ''' Depends on the shared EXRFileVersionNumber rather than on the owning model's VersionNo.
        ''' From version 5, IR(0) mod 100 gives the stored type, an arc-linked line is re-classified
        ''' from its geometry, and round-bar columns or plate sections become braces. Earlier
        ''' versions classify purely from geometry.
        ''' </summary>
        Public ReadOnly Property LineType() As Integer

            Get

                Dim lt As Integer
                If EXRFileVersionNumber >= 5 Then

                    lt = IR(0) Mod 100
                    If ArcNo > 0 Then lt = CheckLineType(x1, y1, z1, x2, Y2, z2)

                    ' "Round Bar" is matched without case, and only for columns; "Plate" is
                    ' matched with case for any type.
                    Dim isRoundBar As Integer = If(lt = eFRAME.Column AndAlso String.Compare(Section.Type, "Round Bar", True) = 0, 1, 0)
                    If isRoundBar Or String.Compare(Section.Type, "Plate") = 0 Then lt = eFRAME.Brace

                    Return lt

                Else

                    Return CheckLineType(x1, y1, z1, x2, Y2, z2)

                End If

            End Get

        End Property

        ''' <summary>
        ''' Integer division of IR(0) by 100, so IR(0) = 305 gives arc 3 and leaves 5 as the stored
        ''' type before any re-classification. Earlier versions never report an arc.
        ''' </summary>
        Public ReadOnly Property ArcNo() As Integer
            Get
                If EXRFileVersionNumber >= 5 Then
                    Return IR(0) \ 100
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Node 1 with z set to 0, used as the plan key for column stacks.
        ''' </summary>
        Public ReadOnly Property NodePoint1_2D() As XYZ
            Get
                Dim point As New XYZ(x1, y1, 0)
                NodePoint1_2D = point
            End Get
        End Property

        Public ReadOnly Property NodePoint1() As XYZ
            Get
                Dim point As New XYZ(x1, y1, z1)
                NodePoint1 = point
            End Get
        End Property

        Public ReadOnly Property NodePoint2() As XYZ
            Get
                Dim point As New XYZ(x2, Y2, z2)
                NodePoint2 = point
            End Get
        End Property

        ''' <summary>
        ''' Node 1 moved by the rigid link's offset, which is its second point minus its first.
        ''' </summary>
        Public ReadOnly Property OffsetPoint1() As XYZ
            Get
                OffsetPoint1 = NodePoint1.Add(RigidLinkI.Offset)
            End Get
        End Property

        Public ReadOnly Property OffsetPoint2() As XYZ
            Get
                OffsetPoint2 = NodePoint2.Add(RigidLinkJ.Offset)
            End Get
        End Property

        ''' <summary>
        ''' Node 1 moved by the horizontal part of the rigid link offset only, keeping the node's
        ''' elevation.
        ''' </summary>
        Public ReadOnly Property PlanOffsetPoint1() As XYZ
            Get
                Dim offset As XYZ = RigidLinkI.Offset
                Dim offset2d As New XYZ(offset.X, offset.Y, 0)
                PlanOffsetPoint1 = NodePoint1.Add(offset2d)
            End Get
        End Property

        Public ReadOnly Property PlanOffsetPoint2() As XYZ
            Get
                Dim offset As XYZ = RigidLinkJ.Offset
                Dim offset2d As New XYZ(offset.X, offset.Y, 0)
                PlanOffsetPoint2 = NodePoint2.Add(offset2d)
            End Get
        End Property

        ''' <summary>
        ''' Six flags, one per degree of freedom. Codes 1 and 3 release the start, and any other
        ''' code does not. For example, codes [1, 2, 3, 0, 0, 0] give [1, 0, 1, 0, 0, 0].
        ''' </summary>
        Public ReadOnly Property StartReleases() As List(Of Integer)
            Get

                StartReleases = New List(Of Integer)(6)

                For i = 1 To 6

                    Dim j As Integer

                    ' Version 4 files keep release codes at IR(0..5), and other versions start at
                    ' IR(1), since version 5 uses IR(0) for the type and arc code.
                    If EXRFileVersionNumber = 4 Then

                        j = i - 1

                    Else

                        j = i

                    End If


                    Select Case IR(j)

                        Case 1
                            StartReleases.Add(1)

                        Case 2
                            StartReleases.Add(0)

                        Case 3
                            StartReleases.Add(1)

                        Case Else
                            StartReleases.Add(0)

                    End Select

                Next


            End Get
        End Property

        ''' <summary>
        ''' End flags release on codes 2 and 3. For example, codes [1, 2, 3, 0, 0, 0] give [0, 1, 1,
        ''' 0, 0, 0].
        ''' </summary>
        Public ReadOnly Property EndReleases() As List(Of Integer)
            Get

                EndReleases = New List(Of Integer)(6)

                For i = 1 To 6

                    Dim j As Integer

                    If EXRFileVersionNumber = 4 Then

                        j = i - 1

                    Else

                        j = i

                    End If

                    Select Case IR(j)

                        Case 1
                            EndReleases.Add(0)

                        Case 2
                            EndReleases.Add(1)

                        Case 3
                            EndReleases.Add(1)

                        Case Else
                            EndReleases.Add(0)

                    End Select

                Next


            End Get
        End Property

        '    1 means the Revit Lines is vertical 
        '    2 means the Revit Lines is horizontal 
        '    3 means the line is sloped.

        Public Shared Function CheckLineType(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, _
                                             ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As Integer

            ' Tolerance is the shared threshold. Equal end elevations are tested first, so a
            ' zero-length line classifies as a beam, and a vertical test needs both x and y to
            ' match.
            Dim LT As Integer = 0

            If Math.Abs(z1 - z2) < Tolerance Then
                LT = eFRAME.Beam
            ElseIf Math.Abs(x1 - x2) < Tolerance And Math.Abs(y1 - y2) < Tolerance Then
                LT = eFRAME.Column
            Else
                LT = eFRAME.Brace
            End If
            Return LT

        End Function

    End Structure


    ''' <summary>
    ''' Wall record with boundary points in 1-based arrays, a section and optional plane areas. Its
    ''' geometry properties derive plan corners, elevations and arc links from those points.
    ''' </summary>
    Public Structure rvtWalls

        Dim GUIDS As StrGUIDS
        Dim ID As Integer               '   Reference id to corresponding ETABs wall object
        Dim Name As String              '   Reference name to corresponding ETABS wall object
        Dim NumberPoints As Integer     '   Number of geometric points determining the Revit wall
        Dim X() As Double               '   Array of x coords of the geometric points
        Dim PointY() As Double          '   Array of y coords of the geometric points
        Dim PointZ() As Double          '   Array of z coords of the geometric points
        Dim Thickness As Double         '   Width of walls
        Dim Section As rvtSection
        Dim NumberAreas As Integer      '   Number of areas describing walls
        Dim Areas() As rvtPlaneArea     '   Array of rvtPlaneAreas describing walls
        Dim isFooting As Boolean
        Dim MatNo As Integer
        Dim IsOpening As Byte           ' 1 for openings

        ''' <summary>
        ''' Version 3 and 4 files mark openings by |ID| = 9999; later versions use the IsOpening
        ''' byte.
        ''' </summary>
        Public ReadOnly Property isOpeningProp() As Boolean
            Get
                If EXRFileVersionNumber = 3 Or EXRFileVersionNumber = 4 Then
                    Select Case Math.Abs(ID)
                        Case Is = 9999
                            Return True
                        Case Else
                            Return False
                    End Select
                Else
                    Return IsOpening <> 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns -1 (CInt of True) when Areas has a slot 1 and 0 otherwise, so callers test it
        ''' for nonzero.
        ''' </summary>
        Public ReadOnly Property HasFirstArea() As Integer
            Get
                Dim hasArea As Integer
                If Areas Is Nothing OrElse Areas.Length < 2 Then
                    hasArea = 0
                Else
                    hasArea = 1
                End If
                Return CInt(CBool(hasArea))
            End Get
        End Property

        ''' <summary>
        ''' Area 1 when present, otherwise a default rvtPlaneArea with no points.
        ''' </summary>
        Public ReadOnly Property FirstArea() As rvtPlaneArea
            Get
                If HasFirstArea Then
                    Return Areas(1)
                End If
                Dim Area As New rvtPlaneArea
                Return Area
            End Get
        End Property

        ''' <summary>
        ''' True when exactly two points of the first area carry a positive arc number; the arcNo
        ''' array must hold NumberPoints + 1 entries, or the answer is False.
        ''' </summary>
        Public ReadOnly Property isArcWall() As Boolean
            Get
                If Not HasFirstArea Then Return False
                Dim fArea = FirstArea
                If fArea.arcNo.Count < fArea.NumberPoints + 1 Then Return False
                Dim narcs As Integer = 0
                For i = 1 To fArea.NumberPoints
                    If fArea.arcNo(i) > 0 Then
                        narcs += 1
                    End If
                Next
                Return narcs = 2
            End Get
        End Property

        ''' <summary>
        ''' Needs four points, two distinct elevations under cLevelElevCompare and no arc, and the
        ''' corners must reduce to two entries under cPoint2dCompare. For example, corners (0,0,0),
        ''' (10,0,0), (10,0,12) and (0,0,12) have two elevations and must collapse to two plan
        ''' entries.
        ''' </summary>
        Public ReadOnly Property isRectangularWall() As Boolean
            Get

                If Not (NumberPoints = 4 AndAlso elevations.Count = 2 AndAlso Not isArcWall) Then Return False

                Dim planCorners As New SortedSet(Of XYZ)(New cPoint2dCompare)
                For Each cornerpoint As XYZ In corners
                    planCorners.Add(cornerpoint)
                Next
                Return planCorners.Count = 2

            End Get
        End Property

        ''' <summary>
        ''' Finds the corner farthest in plan from the first corner, builds the plan direction
        ''' perpendicular to it, and requires every corner's plan offset to lie within
        ''' mergeTolerance of that line. For example, corners along (0,0) to (10,0) give the normal
        ''' (0,-1,0) and all dot products 0, so the result is True; corners sharing one plan point
        ''' give False.
        ''' </summary>
        Public ReadOnly Property isVerticalWall() As Boolean
            Get
                ' It assumes that all corners are at two elevations the same number of
                ' corners at each of these elevations. It may not handle non vertical cut elements at a splice of an ETABS column.
                Dim ctr As Integer = 0
                Dim corners As List(Of XYZ) = Me.corners
                If corners.Count <= 2 Then Return False
                Dim z As XYZ = corners(0)
                Dim z0 As New XYZ(z.X, z.Y, 0)
                Dim v As XYZ
                Dim maxSepDist As Double = 0
                Dim maxIndex As Integer = -1

                For Each z In corners
                    v = New XYZ(z.X - z0.X, z.Y - z0.Y, 0)
                    Dim vLen As Double = v.GetLength
                    If vLen > maxSepDist + cPoint2dCompare.mergeTolerance Then
                        maxSepDist = vLen
                        maxIndex = ctr
                    End If
                    ctr = ctr + 1
                Next

                If maxIndex = -1 Then Return False
                Dim n As New XYZ(corners(maxIndex).Y - z0.Y, z0.X - corners(maxIndex).X, 0)
                n = n.Normalize
                Dim dotp As Double
                For Each z In corners
                    v = New XYZ(z.X - z0.X, z.Y - z0.Y, 0)
                    dotp = v.DotProduct(n)
                    If Math.Abs(dotp) > cPoint2dCompare.mergeTolerance Then Return False
                Next
                Return True

            End Get
        End Property

        ''' <summary>
        ''' First plan corner in cPoint2dCompare order, placed at the wall's lowest elevation.
        ''' </summary>
        Public ReadOnly Property rectangularWallStartPoint() As XYZ
            Get


                Dim cornerpoint As XYZ
                Dim elev1, elev2, zClosestToMin, zClosestToMax As Double
                GetMinMaxElevations(elev1, elev2, zClosestToMin, zClosestToMax)

                Dim corners As New SortedSet(Of XYZ)(New cPoint2dCompare)
                For Each cornerpoint In Me.corners
                    corners.Add(cornerpoint)
                Next
                Dim location As New XYZ(corners.First.X, corners.First.Y, elev1)
                Return location


            End Get
        End Property

        ''' <summary>
        ''' Last plan corner in cPoint2dCompare order, at the lowest elevation, pairing with
        ''' rectangularWallStartPoint.
        ''' </summary>
        Public ReadOnly Property rectangularWallEndPoint() As XYZ
            Get

                Dim cornerpoint As XYZ
                Dim elev1, elev2, zClosestToMin, zClosestToMax As Double
                GetMinMaxElevations(elev1, elev2, zClosestToMin, zClosestToMax)

                Dim corners As New SortedSet(Of XYZ)(New cPoint2dCompare)
                For Each cornerpoint In Me.corners
                    corners.Add(cornerpoint)
                Next
                Dim location As New XYZ(corners.Last.X, corners.Last.Y, elev1)
                Return location


            End Get
        End Property

        ''' <summary>
        ''' Arc number of the lowest arc-linked point, read from the first area's arcNo at the
        ''' wall's point indices. Two arc-linked points at one elevation keep the later one, and 0
        ''' means no arc.
        ''' </summary>
        Public ReadOnly Property lowestArcNo() As Integer
            Get
                Dim arcNo As Integer
                Dim arcNoIndexedByElev As New SortedDictionary(Of Double, Integer)
                For i = 1 To NumberPoints
                    arcNo = If(HasFirstArea <> 0, Areas(1).arcNo(i), 0)
                    If arcNo > 0 Then
                        arcNoIndexedByElev(PointZ(i)) = arcNo
                    End If
                Next
                If arcNoIndexedByElev.Count > 0 Then
                    Return arcNoIndexedByElev.First.Value
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Distinct point elevations under cLevelElevCompare, in ascending order.
        ''' </summary>
        Public ReadOnly Property elevations() As SortedSet(Of Double)
            Get
                elevations = New SortedSet(Of Double)(New cLevelElevCompare)
                For index = 1 To NumberPoints
                    elevations.Add(PointZ(index))
                Next
            End Get
        End Property

        ''' <summary>
        ''' Copies the 1-based point arrays into a 0-based list.
        ''' </summary>
        Public ReadOnly Property corners() As List(Of XYZ)
            Get
                corners = New List(Of XYZ)
                For index = 1 To NumberPoints
                    'It is helpful to parse out the corners of the wall in the same order as created by ETABS.
                    Dim vert As New XYZ(X(index), PointY(index), PointZ(index))
                    corners.Add(vert)
                Next
            End Get
        End Property

        ''' <summary>
        ''' Finds the first lowest and first highest points, then takes the nearer of each one's two
        ''' cyclic neighbours. For example, PointZ = [0, 0, 12, 12] gives zMin 0 at point 1, with
        ''' neighbours 12 and 0, so zClosestToMin is 0; and zMax 12 at point 3, with neighbours 0
        ''' and 12, so zClosestToMax is 12.
        ''' </summary>
        Public Sub GetMinMaxElevations(ByRef zMin As Double, ByRef zMax As Double, _
                                         ByRef zClosestToMin As Double, ByRef zClosestToMax As Double)

            zMin = PointZ(1)
            Dim minIndex As Integer = 1
            zMax = PointZ(1)
            Dim maxIndex As Integer = 1
            zClosestToMin = PointZ(1)
            zClosestToMax = PointZ(1)

            Dim zIndex As Integer
            For zIndex = 1 To NumberPoints
                If (PointZ(zIndex) < zMin) Then
                    zMin = PointZ(zIndex)
                    minIndex = zIndex
                End If
                If (PointZ(zIndex) > zMax) Then
                    zMax = PointZ(zIndex)
                    maxIndex = zIndex
                End If
            Next zIndex

            Dim prevIndex, nextIndex As Integer

            prevIndex = If(minIndex = 1, NumberPoints, minIndex - 1)
            nextIndex = If(minIndex = NumberPoints, 1, minIndex + 1)
            zClosestToMin = If(PointZ(prevIndex) < PointZ(nextIndex), PointZ(prevIndex), PointZ(nextIndex))

            prevIndex = If(maxIndex = 1, NumberPoints, maxIndex - 1)
            nextIndex = If(maxIndex = NumberPoints, 1, maxIndex + 1)
            zClosestToMax = If(PointZ(prevIndex) > PointZ(nextIndex), PointZ(prevIndex), PointZ(nextIndex))

        End Sub

    End Structure

    ''' <summary>
    ''' Floor record in the same point layout as walls, with X(0) also used as a marker slot tested
    ''' by IsOpening and IsSloped.
    ''' </summary>
    Public Structure rvtFloors

        Dim GUIDS As StrGUIDS
        Dim ID As Integer                       '   Reference id to corresponding ETABS floor object
        Dim Name As String                      '   Reference name to corresponding ETABS floor object
        Dim NumberPoints As Integer             '   Number of geometric points determining the Revit floor
        Dim X() As Double                       '   Array of x coords of the geometric points
        Dim PointY() As Double                  '   Array of y coords of the geometric points
        Dim PointZ() As Double                  '   Array of z coords of the geometric points
        Dim Thickness As Double
        Dim Section As rvtSection
        Dim NumberAreas As Integer              '   Number of areas describing floors
        Dim Areas() As rvtPlaneArea             '   Array of rvtPlaneAreas describing floors
        Dim Width As Double                     '   For sloped slabs the width of the box
        Dim Length As Double                    '   for sloped slabs the length of the box
        Dim Depth As Double                     '   For Sloped slabs, the distance below or above the main level
        Dim MatNo As Integer


        ''' <summary>
        ''' An ID of ±9998 or an X(0) of 9998 marks an opening; X must not be Nothing.
        ''' </summary>
        Public ReadOnly Property IsOpening() As Boolean
            Get
                Return (ID = 9998 Or ID = -9998 Or X(0) = 9998)
            End Get
        End Property

        ''' <summary>
        ''' The same test with 9999 marks a sloped slab.
        ''' </summary>
        Public ReadOnly Property IsSloped() As Boolean
            Get
                Return (ID = 9999 Or ID = -9999 Or X(0) = 9999)
            End Get
        End Property

        ''' <summary>
        ''' A negative ID sets this; such floors are also kept out of the ID index.
        ''' </summary>
        Public ReadOnly Property Ver3NotPreviouslyInRevit() As Boolean
            Get
                Return (ID < 0)
            End Get
        End Property

        ''' <summary>
        ''' Area 1 when Areas has at least two slots, otherwise an empty default area.
        ''' </summary>
        Public ReadOnly Property FirstArea() As rvtPlaneArea
            Get
                If Areas IsNot Nothing AndAlso Areas.Length >= 2 Then
                    Return Areas(1)
                End If
                Dim Area As New rvtPlaneArea
                Return Area
            End Get
        End Property

        ''' <summary>
        ''' Six section parameters mark a deck, the same test TotalThickness uses.
        ''' </summary>
        Public ReadOnly Property isDeck() As Boolean
            Get
                Return (Section.NumberParameters = 6)
            End Get
        End Property

        ''' <summary>
        ''' For example, Thickness 0.5 with a deck whose second parameter is 0.25 gives 0.75; any
        ''' other parameter count gives Thickness alone.
        ''' </summary>
        Public ReadOnly Property TotalThickness() As Double
            Get
                TotalThickness = Thickness
                ' The height of the slab above the plane on which it sits is stored in the second
                ' parameter.
                If Section.NumberParameters = 6 Then
                    TotalThickness += Section.Parameters(2).DValue
                End If

            End Get
        End Property

    End Structure

    ''' <summary>
    ''' Written and read as a unit by FilePut and FileGet, so its field order is part of the file
    ''' layout.
    ''' </summary>
    Public Structure rvtLevels
        Dim GUIDS As StrGUIDS
        Dim ID As Integer
        Dim Name As String
        Dim Elevation As Double
    End Structure

    ''' <summary>
    ''' isSplice nonzero means the level splices columns, at the height given by SpliceHeight.
    ''' </summary>
    Friend Structure rvtLevelSpliceInfo
        Dim isSplice As Integer
        Dim SpliceHeight As Double
    End Structure

    ''' <summary>
    ''' Grid record stored and read as a whole; it is indexed by unique ID and GUID but not by ID.
    ''' </summary>
    Public Structure rvtGrids
        Dim GUIDS As StrGUIDS
        Dim ID As Integer
        Dim Name As String
        Dim OriginX As Double
        Dim OriginY As Double
        Dim OriginZ As Double
        Dim normalX As Double
        Dim normalY As Double
        Dim normalZ As Double
        Dim StartPointX As Double
        Dim StartPointY As Double
        Dim StartPointZ As Double
        Dim EndPointX As Double
        Dim EndPointY As Double
        Dim EndPointZ As Double
        Dim arcNo As Integer
        Dim IsCurved As Byte
    End Structure

    ''' <summary>
    ''' Holds the candidate indices for one mapping and the chosen one, defaulting to the first.
    ''' With Nothing or an empty list, ETABSObjectIndex stays Nothing and the selected index stays
    ''' 0.
    ''' </summary>
    Friend Class strMappingObject

        Friend ETABSObjectIndex As List(Of Integer)
        Friend ETABSSelectedindex As Integer

        Friend Sub New(ByVal indices As List(Of Integer))

            If indices Is Nothing OrElse indices.Count < 1 Then
                Exit Sub
            End If
            ETABSObjectIndex = New List(Of Integer)(indices)
            ETABSSelectedindex = indices.First

        End Sub

        ''' <summary>
        ''' The constructor copies the index list, so the clone does not share it, and the selected
        ''' index is then copied over the default.
        ''' </summary>
        Friend Function Clone() As strMappingObject

            Clone = New strMappingObject(ETABSObjectIndex)
            With Clone
                .ETABSSelectedindex = ETABSSelectedindex

            End With

        End Function

    End Class

    ''' <summary>
    ''' mIsCustom picks the splice rule in isColumnSplicedAtBase: 0 follows the level, 1 never
    ''' splices, 2 splices at mSpliceHeight.
    ''' </summary>
    Public Structure rvtETABSColumnSlpiceInfo
        Public mIsCustom As Integer
        Public mSpliceHeight As Double
    End Structure

    ''' <summary>
    ''' Material record; isSteelMember and isConcreteMember read only MaterialType.
    ''' </summary>
    Public Structure rvtMaterials

        Dim GUIDS As StrGUIDS
        Dim ID As Integer           '     Reference id to corresponding ETABS material object
        Dim MaterialName As String      '     Actual name of material
        Dim MaterialType As Integer      '     1 for concrete, 2 for steel
        Dim YoungsModulus() As Double
        Dim PoissonModulus() As Double
        Dim ShearModulus() As Double
        Dim ThermalExpCoeff() As Double
        Dim UnitWeight As Double '     for both concrete and steel
        Dim DampingRatio As Double       '   for both concrete and steel
        Dim BendingReinforcement As Double       '   for concrete
        Dim ShearReinforcement As Double       '          for concrete
        Dim ResistanceCalcStrength As Double       '     for concrete
        Dim Behaviour As Integer           '     for concrete
        Dim ConcreteCompression As Double '     for concrete
        Dim ConcreteLightWeight As Double
        Dim ConcreteShearStrengthReduction As Double
        Dim SteelMinimumYieldStress As Double       '       for steel
        Dim SteelMinimumTensileStrength As Double       '     for steel
        Dim SteelReductionFactor As Double '   for steel

        ''' <summary>
        ''' Clears the scalars and allocates each property array with four slots, 0..3.
        ''' </summary>
        Public Sub Initialize()

            ID = 0
            MaterialName = ""
            MaterialType = 0

            ReDim YoungsModulus(3)
            ReDim PoissonModulus(3)
            ReDim ShearModulus(3)
            ReDim ThermalExpCoeff(3)

            UnitWeight = 0
            DampingRatio = 0
            BendingReinforcement = 0
            ShearReinforcement = 0
            ResistanceCalcStrength = 0
            Behaviour = 0
            ConcreteCompression = 0
            ConcreteLightWeight = 0
            ConcreteShearStrengthReduction = 0
            SteelMinimumYieldStress = 0
            SteelMinimumTensileStrength = 0
            SteelReductionFactor = 0

        End Sub

    End Structure

    ''' <summary>
    ''' Point lists in 1-based arrays, where arcNo links a point to an arc and 0 means none.
    ''' </summary>
    Public Structure rvtPlaneArea

        Dim NumberPoints As Integer
        Dim Ptx() As Double
        Dim Pty() As Double
        Dim Ptz() As Double
        Dim arcNo() As Integer

    End Structure
    ''' <summary>
    ''' A parameter carries double, integer and string values plus a name; sections read DValue,
    ''' SValue and Name.
    ''' </summary>
    Public Structure rvtParameter

        Dim DValue As Double
        Dim LValue As Integer
        Dim SValue As String
        Dim Name As String

    End Structure

    ''' <summary>
    ''' Offset is the second point minus the first, for example (1,0,0) to (1.5,0,-0.25) gives (0.5,
    ''' 0, -0.25).
    ''' </summary>
    Public Structure rvtRigidLink

        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim z1 As Double
        Dim z2 As Double
        Dim alive As Boolean

        Public ReadOnly Property Offset() As XYZ
            Get
                Offset = New XYZ(x2 - x1, y2 - y1, z2 - z1)
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Load case record; its Name feeds the case-insensitive name index built on load.
    ''' </summary>
    Public Structure rvtLoadCases


        Dim GUIDS As StrGUIDS
        Dim ID As Integer           '     Reference id to corresponding ETABS loadcase object
        Dim Name As String          '       name of load case
        Dim Category As Integer

    End Structure

    ''' <summary>
    ''' Load combination record with parallel arrays of case names, numbers and factors sized by
    ''' NumberLoadCases.
    ''' </summary>
    Public Structure rvtLoadCombos


        Dim GUIDS As StrGUIDS
        Dim ID As Integer          '      Reference id to corresponding ETABS loadcombo object
        Dim Name As String         '    Actual combination name
        Dim NumberLoadCases As Integer     'The number of load cases that make a factored contribution to the combo.
        Dim LoadCases() As String         ' Array of names of load cases that make a factored contribution to the combo.
        Dim LoadCaseNos() As String         ' Array of numbers of load cases that make a contribution to the combo.
        Dim Factors() As Double        '   Array of factors corresponding to the respective load cases.

    End Structure


    ''' <summary>
    ''' Point load record; GUIDS and ID feed the point-load indexes built on load.
    ''' </summary>
    Public Structure rvtPointLoads


        Dim GUIDS As StrGUIDS
        Dim ID As Integer              '   Reference id to corresponding ETABS loadpattern/pointload object
        Dim LoadCaseName As String         ' The name of the loadcase.
        Dim LoadCaseNo As Integer
        Dim X As Double              '     x coordinate of the point location of the point load
        Dim PointY As Double         '     y coordinate of the point location of the point load
        Dim PointZ As Double         '     z coordinate of the point location of the point load
        Dim Fx As Double              '    x component of force of the point load
        Dim Fy As Double              '     Y component of force of the point load
        Dim Fz As Double              '     z component of force of the point load
        Dim mx As Double              '    x component of moment of the point load
        Dim my As Double              '     y Component of moment of the point load
        Dim mz As Double              '     z Component of moment of the pointLoad

    End Structure

    ''' <summary>
    ''' Line load record; its field order, including both coordinate and force groups, is part of
    ''' the stored layout.
    ''' </summary>
    Public Structure rvtLineLoads


        Dim GUIDS As StrGUIDS
        Dim ID As Integer              '   Reference id to corresponding ETABS loadpattern/lineload object
        Dim LoadCaseName As String              '     The name of the loadcase
        Dim LoadCaseNo As Integer
        Dim ProjectedLoad As Byte

        Dim X As Double              '      x coordinate of the first node of the line load
        Dim PointY As Double         '      y coordinate of the first node of the line load
        Dim PointZ As Double         '      z coordinate of the first node of the line load
        Dim Fx As Double              '     x component of (first) force of the line load
        Dim Fy As Double              '     Y component of (first) force of the line load
        Dim Fz As Double              '     z component of (first) force of the line load
        Dim mx As Double              '     x component of (first) Moment of the line load
        Dim my As Double              '     y Component of (first) Moment of the line load
        Dim mz As Double              '     z Component of (first) Moment of the line load

        Dim xi As Double
        Dim yi As Double
        Dim zi As Double
        Dim xj As Double
        Dim yj As Double
        Dim zj As Double

        Dim Fxi As Double
        Dim Fyi As Double
        Dim Fzi As Double
        Dim Fxj As Double
        Dim Fyj As Double
        Dim Fzj As Double
        Dim Mxi As Double
        Dim Myi As Double
        Dim Mzi As Double
        Dim Mxj As Double
        Dim Myj As Double
        Dim Mzj As Double

    End Structure

    ''' <summary>
    ''' Area load record with reference and curve point arrays plus per-point forces; its field
    ''' order forms the stored layout.
    ''' </summary>
    Public Structure rvtAreaLoads


        Dim GUIDS As StrGUIDS
        Dim ID As Integer                       '   Reference id to the corresponding ETABS loadpattern,loadcase,areaload object
        Dim LoadCaseName As String              '     The name of the loadcase
        Dim LoadCaseNo As Integer
        Dim NumberRefPoints As Integer          '         The number of geometric points defining the area to which the load is applied
        Dim NumberCurvePoints As Integer
        Dim RefPointX() As Double               '             array of x coords of our geometric points
        Dim RefPointY() As Double               '             array of y coords of our geometric points
        Dim RefPointZ() As Double               '             array of z coords of our geometric points
        Dim CurvePointX() As Double
        Dim CurvePointY() As Double
        Dim CurvePointz() As Double

        Dim ForceX() As Double              '     array of x components of forces of the area load
        Dim ForceY() As Double               '     Array of Y  components of forces of the area load
        Dim ForceZ() As Double               '     array of z components of forces of the area load

        Dim Force1x As Double
        Dim Force2x As Double
        Dim Force3x As Double
        Dim Force1y As Double
        Dim Force2y As Double
        Dim Force3y As Double
        Dim Force1z As Double
        Dim Force2z As Double
        Dim Force3z As Double

        Dim area As Double
        Dim LoadX As Double              '     x component of force load of the area load
        Dim LoadY As Double              '     y component of force load of the area load
        Dim LoadZ As Double              '     z component of force load of the area load

    End Structure

End Module
