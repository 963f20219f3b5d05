' Pushes imported analysis-line data onto existing Revit structural family instances. It moves
' frame and column locations, assigns sections, sets beam end offsets and justification from a
' cardinal point, maps six-value end-release lists onto Revit release types, and applies member
' rotation. Location updates unpin the instance first, then rebuild its curve or point. Beam
' offsets are written before justification. Each release update first classifies the list with
' ComputeReleasesRevitType, and only when the user-defined type 3 results does it hand the six
' components to a SetRevitUser helper. Failures become AddWarning entries, and changes go to
' LogChange only when logIt is set.
Option Strict Off
Option Explicit On

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.Structure.StructuralType


Partial Module modImport

#Region "Level offsets, member locations, member offsets, cardinal point"

    ''' <summary>
    ''' Replaces the location curve of a curve-based framing instance with one built from the
    ''' imported line and arcs. Returns False if the element stays pinned, has no location or a
    ''' non-curve location, gets no curve, or throws.
    ''' </summary>
    Private Function UpdateOneFrameLocation(ByVal fam As FamilyInstance, ByVal ZENLELIXLine As rvtLines, ByVal zenlelixArcs() As rvtArcs) As Boolean

        Try
            ' A pinned element would resist the location change, so it is unpinned first; the
            ' re-check returns False when unpinning did not take effect.
            If fam.Pinned Then
                fam.Pinned = False
            End If
            If fam.Pinned Then
                Return False
            End If

            Dim loc As Location = fam.Location
            If loc Is Nothing Then
                Return False
            End If
            Dim locCurve As Autodesk.Revit.DB.LocationCurve
            Dim locType As System.Type = loc.GetType()
            ' An exact type comparison rather than TypeOf, so only a plain LocationCurve passes;
            ' point-based instances such as vertical columns return False here.
            If locType <> GetType(LocationCurve) Then
                Return False
            End If

            Dim curve As Autodesk.Revit.DB.Curve
            Dim bWasMirrored As Boolean = False
            ' The curve is built before the location is touched, so a Nothing curve leaves the
            ' instance where it was.
            curve = CreateRevitMemberCurve(ZENLELIXLine, zenlelixArcs, bWasMirrored)
            If curve Is Nothing Then
                Return False
            End If

            locCurve = TryCast(loc, LocationCurve)
            locCurve.Curve = curve
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Relocates a column that may span two stacked lines. Its base comes from the lower end of the
    ''' first line and its top from the higher end of the second. For example, first line z1=12 and
    ''' z2=0 gives z1=0, and second line z 12..24 gives z2=24. With splice heights 0.5 and -0.5,
    ''' botZ=0.5 and topZ=23.5. Levels are looked up from the unshifted z values, and the splice
    ''' heights only move the elevations handed to SetColumnLevelandOffsetParameters.
    ''' </summary>
    Private Function UpdateOneColumnLocation(ByVal fam As FamilyInstance, ByVal ZENLELIXLine1 As rvtLines, _
                        ByVal zenlelixLine2 As rvtLines, _
                        ByVal bottomSpliceHeight As Double, ByVal topSpliceHeight As Double) As Boolean

        Try

            ' Same unpin-then-verify guard as the frame update: a pin that cannot be cleared
            ' returns False before anything changes.
            If fam.Pinned Then
                fam.Pinned = False
            End If
            If fam.Pinned Then
                Return False
            End If

            Dim topLineLvl As Level
            Dim bottomLineLvl As Level
            Dim botZ As Double
            Dim topZ As Double
            Dim loc As Location
            Dim bWasMirrored As Boolean
            Dim bIsSlantedColumn As Boolean

            Dim bIsVerticalColumn As Boolean = isETABSVerticalColumn(ZENLELIXLine1)
            ' The slanted or vertical style is set before the level checks, so a later False
            ' return can leave this style change in place.
            bIsSlantedColumn = MakeRevitColumnSlanted(fam, Not bIsVerticalColumn)
            ' A line drawn downward counts as mirrored, which decides which offset point is the
            ' column base below.
            bWasMirrored = ZENLELIXLine1.z1 > ZENLELIXLine1.z2

            Dim z1 As Double = Math.Min(ZENLELIXLine1.z1, ZENLELIXLine1.z2)
            Dim z2 As Double = Math.Max(zenlelixLine2.z1, zenlelixLine2.z2)
            bottomLineLvl = GetStoryLevelForSAPImport(z1, True)
            topLineLvl = GetStoryLevelForSAPImport(z2, False)
            botZ = z1 + bottomSpliceHeight
            topZ = z2 + topSpliceHeight
            ' Both levels must resolve before the location is touched; a Nothing from either
            ' lookup aborts with False.
            If bottomLineLvl Is Nothing Or topLineLvl Is Nothing Then
                Return False
            End If

            'location
            loc = fam.Location
            If loc Is Nothing Then
                Return False
            End If
            If TypeOf (loc) Is LocationPoint Then
                Dim locpt As LocationPoint
                ' For a point-based column the placement point is the lower end of the first line:
                ' OffsetPoint2 when the line runs downward, otherwise OffsetPoint1.
                Dim locP As XYZ = If(bWasMirrored, ZENLELIXLine1.OffsetPoint2, ZENLELIXLine1.OffsetPoint1)
                locpt = TryCast(loc, LocationPoint)
                locpt.Point = locP

            ElseIf TypeOf (loc) Is LocationCurve Then
                ' A curve-based column, the slanted case, gets a curve spanning both lines; unlike
                ' the frame update there is no Nothing check on the curve.
                Dim locCurve As Autodesk.Revit.DB.LocationCurve = TryCast(fam.Location, LocationCurve)
                Dim curve As Autodesk.Revit.DB.Curve
                curve = CreateRevitSlantedColumnCurve(ZENLELIXLine1, zenlelixLine2)
                locCurve.Curve = curve
            End If
            'set level and top elevations offset
            SetColumnLevelandOffsetParameters(fam, bottomLineLvl, topLineLvl, topZ, botZ)

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Assigns the imported section name to a member according to its line type. Exceptions,
    ''' including a missing section, become a warning that names the section.
    ''' </summary>
    Private Sub UpdateOneFrameSection(ByVal ZENLELIXSectionName As String, ByVal ltype As Integer, _
                             ByVal memb As FamilyInstance, ByVal isPrecastSlab As Boolean)
        Try
            ' Truss members always take the brace path, whatever line type the caller passed.
            If IsATrussMember(memb.Id) Then
                ltype = eFRAME.Brace
            End If

            ' Only column, beam and brace types assign a section; line types 4 to 6 and any other
            ' value leave the member unchanged.
            Select Case ltype
                Case eFRAME.Column
                    SetOneColumnSection(memb, ZENLELIXSectionName)
                Case eFRAME.Beam
                    SetOneBeamSection(memb, ZENLELIXSectionName, isPrecastSlab)
                Case eFRAME.Brace
                    SetOneBraceSection(memb, ZENLELIXSectionName)
                Case 4

                Case 5

                Case 6

            End Select

        Catch ex As Exception
            AddWarning(ex.Message, memb.Id.IntegerValue, _
                                   "assign '" & ZENLELIXSectionName & "'.")
        End Try

    End Sub

    ''' <summary>
    ''' Sets a beam's vertical and lateral justification from the cardinal point carried on the
    ''' line's first auto section. For example, cardinal point 8 gives latDir=1 (center) and zDir=0
    ''' (top). A current Z justification of 1 becomes 0, while a current Y justification of 2
    ''' (origin) is kept because center is treated as already satisfied.
    ''' </summary>
    Private Sub UpdateOneFrameCardinalPoint(ByVal OneLine As rvtLines, ByRef famInstance As FamilyInstance, _
                                    ByVal logIt As Boolean)
        Const vTOP As Integer = 0
        Const vCENTER As Integer = 1
        Const vORIGIN As Integer = 2
        Const vBOTTOM As Integer = 3
        Dim zDir As Integer = 0
        Dim latDir As Integer = 0
        Const hLEFT As Integer = 0
        Const hCENTER As Integer = 1
        Const hORIGIN As Integer = 2
        Const hRIGHT As Integer = 3
        Dim b0 As Boolean
        Dim b1 As Boolean
        Dim bLogChanges As Boolean = True
        Dim p2 As Parameter = Nothing

        p2 = famInstance.Parameter(BuiltInParameter.YZ_JUSTIFICATION)
        If Not p2 Is Nothing AndAlso p2.AsInteger = 1 Then bLogChanges = False

        Try
            ' An empty AutoSections list throws here, and the exception ends up as the warning
            ' below.
            Dim sect1 As rvtSection = OneLine.AutoSections(0)
            ' Only a section with at least three parameters whose second parameter is named
            ' "Cardinal Point" drives justification; otherwise nothing is changed.
            If sect1.NumberParameters >= 3 AndAlso sect1.Parameters(1).Name = "Cardinal Point" Then
                GetFrameZDirAndlatDirFromCardinalPoint(sect1.Parameters(1).LValue, zDir, latDir)
                Dim val0 As Integer = 0
                RevitDBUtils.GetIntegerParameter(famInstance, BuiltInParameter.Z_JUSTIFICATION, val0)
                ' An existing bottom Z justification is never overwritten, even when the cardinal
                ' point asks for top or center.
                If val0 <> vBOTTOM Then
                    RevitDBUtils.SetIntegerParameter(famInstance, BuiltInParameter.Z_JUSTIFICATION, zDir, b0)
                    If (logIt And b0) Then
                        LogChange("Changed Beam vertical justification", famInstance.Id, "")
                    End If
                End If

                Dim val1 As Integer = 0
                RevitDBUtils.GetIntegerParameter(famInstance, BuiltInParameter.Y_JUSTIFICATION, val1)
                ' Origin and center count as equivalent laterally: an existing origin
                ' justification survives a requested center, so no write or log happens.
                If val1 = hORIGIN And latDir = hCENTER Then
                    latDir = val1
                End If
                ' Lateral justification is written only when it really differs from the current
                ' value, so unchanged members produce no log entry.
                If latDir <> val1 Then
                    RevitDBUtils.SetIntegerParameter(famInstance, BuiltInParameter.Y_JUSTIFICATION, latDir, b1)
                    If (logIt And b1) Then
                        LogChange("Changed Beam horizontal justification", famInstance.Id, "")
                    End If
                End If
            End If
        Catch ex As Exception
            AddWarning(ex.Message, famInstance.Id.IntegerValue, _
                                   "set cardinal point or member offsets")
        End Try

    End Sub

    ''' <summary>
    ''' Writes the beam's start and end elevations as offsets from its bottom level, then applies
    ''' cardinal-point justification. Nothing is done for a Nothing element.
    ''' </summary>
    Friend Sub UpdateOneFrameCardinalPointsAndOffsetsForBeam( _
                     ByVal OneLine As rvtLines, _
                     ByRef Elem As FamilyInstance,
                     ByVal BottomLevelElevation As Double, _
                     ByVal z0 As Double, _
                     ByVal z1 As Double, _
                     ByVal logIt As Boolean)

        If Elem Is Nothing Then Exit Sub

        Dim zDir As Integer = 0
        Dim latDir As Integer = 0

        Dim param As Parameter = Nothing
        ' Tolerance in the same length units as the elevations, about 0.00833. With a level at 10,
        ' z0=10.005 is within tolerance and leaves the existing offset untouched, while z0=10.5
        ' writes 0.5.
        Const tol As Double = 1 / 120.0

        'set beam elevation at the beginning
        If Math.Abs(z0 - BottomLevelElevation) > tol Then
            param = Elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END0_ELEVATION)
            If Not param Is Nothing Then
                ' A read-only offset parameter is reported and skipped; the other end and the
                ' justification are still processed.
                If param.IsReadOnly Then
                    AddWarning("Parameter is read only ", Elem.Id.IntegerValue, "set 'Start Level Offset'")
                Else
                    param.Set(z0 - BottomLevelElevation)
                End If
            End If
        End If
        'set beam elevation at the end
        If Math.Abs(z1 - BottomLevelElevation) > tol Then
            param = Elem.Parameter(BuiltInParameter.STRUCTURAL_BEAM_END1_ELEVATION)
            If Not param Is Nothing Then
                If param.IsReadOnly Then
                    AddWarning("Parameter is read only ", Elem.Id.IntegerValue, "set 'End Level Offset'")
                Else
                    param.Set(z1 - BottomLevelElevation)
                End If
            End If
        End If

        ' Justification runs after the offsets, on the same element, whether or not either offset
        ' was written.
        UpdateOneFrameCardinalPoint(OneLine, Elem, logIt)

    End Sub

    ''' <summary>
    ''' Maps a cardinal point number to Z and lateral justification codes using a 3x3 grid. Points
    ''' 1-3 are the bottom row, 4-6 the middle row and 7-9 the top row, each running left, center,
    ''' right. Point 10 is origin in both directions, and any other value falls back to
    ''' center/center. For example, 6 gives latDir=3 (right) and zDir=1 (center).
    ''' </summary>
    Private Sub GetFrameZDirAndlatDirFromCardinalPoint(ByVal InCardinalPoint As Integer, _
                                              ByRef zDir As Integer, _
                                              ByRef latDir As Integer)

        Const vTOP As Integer = 0
        Const vCENTER As Integer = 1
        Const vORIGIN As Integer = 2
        Const vBOTTOM As Integer = 3
        Const hLEFT As Integer = 0
        Const hCENTER As Integer = 1
        Const hORIGIN As Integer = 2
        Const hRIGHT As Integer = 3

        Select Case InCardinalPoint
            Case 1
                latDir = hLEFT
                zDir = vBOTTOM
            Case 2
                latDir = hCENTER
                zDir = vBOTTOM
            Case 3
                latDir = hRIGHT
                zDir = vBOTTOM
            Case 4
                latDir = hLEFT
                zDir = vCENTER
            Case 5
                latDir = hCENTER
                zDir = vCENTER
            Case 6
                latDir = hRIGHT
                zDir = vCENTER
            Case 7
                latDir = hLEFT
                zDir = vTOP
            Case 8
                latDir = hCENTER
                zDir = vTOP
            Case 9
                latDir = hRIGHT
                zDir = vTOP
            Case 10
                latDir = hORIGIN
                zDir = vORIGIN
            Case Else
                latDir = hCENTER
                zDir = vCENTER
        End Select

    End Sub

    ''' <summary>
    ''' Sets a column's bottom and top releases, using the first line's bottom end and the last
    ''' line's top end when the column spans stacked lines. Truss members are skipped. Parameters go
    ''' on the analytical model when there is one, otherwise on the instance itself.
    ''' </summary>
    Friend Sub UpdateOneColumnEndReleases(ByVal FirstLine As rvtLines, ByVal lastLine As rvtLines, _
                                 ByVal upsideDown1 As Boolean, ByVal upsideDown2 As Boolean, _
                                 ByVal Elem As FamilyInstance, _
                                 ByVal logIt As Boolean)

        If IsATrussMember(Elem.Id) Then Exit Sub

        Dim setStartFlag As Boolean
        Dim setEndFlag As Boolean
        Dim thisEndRel As List(Of Integer)
        Dim endRel2 As List(Of Integer)
        Dim thisLTYPE As Integer = 0
        Dim bottomRevityType As Integer
        Dim topRevityType As Integer

        'start release
        thisEndRel = If(upsideDown1, FirstLine.EndReleases, FirstLine.StartReleases)

        'end release
        endRel2 = If(upsideDown2, lastLine.StartReleases, lastLine.EndReleases)

        thisLTYPE = FirstLine.LineType
        'column start release
        Dim analyticalModel As AnalyticalModel = Elem.GetAnalyticalModel()
        Dim elemToUse As Element = Elem
        If analyticalModel IsNot Nothing Then
            elemToUse = analyticalModel
        End If

        Try
            ' Assumes the release type parameter exists; a missing parameter throws and is
            ' reported by the catch as a release warning.
            Dim existingBottomRel As Integer = elemToUse.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE).AsInteger
            'get corresponding revit type
            bottomRevityType = ComputeReleasesRevitType(thisEndRel)
            ' When the stored type is already user-defined (3) and its six stored values equal the
            ' incoming list, type 3 is kept. For example, an incoming {0,0,0,1,1,1} that would
            ' classify as 1 stays 3, so nothing is rewritten or logged.
            If existingBottomRel = 3 Then
                Dim existingUserBottomRelList As List(Of Integer) = GetColumnBottomReleasesList(elemToUse)
                If existingUserBottomRelList.SequenceEqual(thisEndRel) Then
                    bottomRevityType = 3
                End If
            End If

            ' The type is written only when it differs. It is re-read after a successful write so
            ' the component step below tests the value actually stored.
            If existingBottomRel <> bottomRevityType Then
                If Not RevitDBUtils.SetIntegerParameter(elemToUse, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE, bottomRevityType, setStartFlag) Then
                    AddWarning(String.Empty, Elem.Id.IntegerValue, "Unable to set column bottom releases")
                Else
                    existingBottomRel = elemToUse.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE).AsInteger
                    If (logIt And setStartFlag) Then
                        LogChange("Changed Column bottom releases", Elem.Id, "")
                    End If
                End If
            End If

            ' Components are written only when type 3 is both wanted and actually stored; a failed
            ' type write leaves the old value and skips this step.
            If bottomRevityType = 3 And existingBottomRel = 3 Then
                If Not SetRevitUserBottomReleases(elemToUse, thisEndRel, logIt) Then
                    AddWarning(String.Empty, Elem.Id.IntegerValue, "Unable to set column bottom releases")
                End If
            End If

            'column end release
            Dim existingTopRel As Integer = elemToUse.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE).AsInteger
            'get corresponding revit type
            topRevityType = ComputeReleasesRevitType(endRel2)

            If existingTopRel = 3 Then
                Dim existingUserTopRelList As List(Of Integer) = GetColumnTopReleasesList(elemToUse)
                If existingUserTopRelList.SequenceEqual(endRel2) Then
                    topRevityType = 3
                End If
            End If
            If existingTopRel <> topRevityType Then
                If Not RevitDBUtils.SetIntegerParameter(elemToUse, BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE, topRevityType, setEndFlag) Then
                    AddWarning(String.Empty, Elem.Id.IntegerValue, "Unable to set column top releases")
                Else
                    existingTopRel = elemToUse.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE).AsInteger
                    If (logIt And setEndFlag) Then
                        LogChange("Changed Column top releases", Elem.Id, "")
                    End If
                End If
            End If

            If topRevityType = 3 And existingTopRel = 3 Then
                If Not SetRevitUserTopReleases(elemToUse, endRel2, logIt) Then
                    AddWarning(String.Empty, Elem.Id.IntegerValue, "Unable to set column top releases")
                End If
            End If
        Catch ex As Exception
            AddWarning(ex.Message, Elem.Id.IntegerValue, _
                                  "set member releases ")
        End Try

    End Sub

    ''' <summary>
    ''' Sets a framing member's start and end releases on its analytical model only. With no
    ''' analytical model it warns and stops, and truss members are skipped. A reversed member swaps
    ''' the line's start and end release lists. The type and component steps mirror the column
    ''' version, using the start and end parameters.
    ''' </summary>
    Friend Sub UpdateOneFrameEndReleases(ByVal ZenlelixLine As rvtLines, ByVal reversed As Boolean,
                                 ByRef Elem As FamilyInstance, _
                                 ByVal logIt As Boolean)
        If IsATrussMember(Elem.Id) Then Exit Sub

        Dim setStartFlag As Boolean
        Dim setEndFlag As Boolean
        Dim endRel1 As List(Of Integer)
        Dim endRel2 As List(Of Integer)
        Dim thisLTYPE As Integer = 0
        Dim bottomRevityType As Integer
        Dim topRevityType As Integer

        'start release

        endRel1 = If(reversed, ZenlelixLine.EndReleases, ZenlelixLine.StartReleases)


        'end release

        endRel2 = If(reversed, ZenlelixLine.StartReleases, ZenlelixLine.EndReleases)

        thisLTYPE = ZenlelixLine.LineType
        Dim analyticalModel As AnalyticalModel = Elem.GetAnalyticalModel()
        If analyticalModel Is Nothing Then
            AddWarning(String.Empty, Elem.Id.IntegerValue, "Unable to set framing member releases")
            Exit Sub
        End If

        ' We are setting the analytical member releases here..
        Try
            ' The start release follows the column sequence: keep type 3 when the stored
            ' components already equal endRel1, write the type only if it differs, then re-read
            ' it.
            Dim existingBottomRel As Integer = analyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).AsInteger
            'get corresponding revit type
            bottomRevityType = ComputeReleasesRevitType(endRel1)
            If existingBottomRel = 3 Then
                Dim existingUserBottomRelList As List(Of Integer) = GetStartFrameReleasesList(analyticalModel)
                If existingUserBottomRelList.SequenceEqual(endRel1) Then
                    bottomRevityType = 3
                End If
            End If

            If existingBottomRel <> bottomRevityType Then
                If Not RevitDBUtils.SetIntegerParameter(analyticalModel, BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE, bottomRevityType, setStartFlag) Then
                    AddWarning(String.Empty, Elem.Id.IntegerValue, "Unable to set framing member start releases")
                Else
                    existingBottomRel = analyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).AsInteger
                    If (logIt And setStartFlag) Then
                        LogChange("Changed Framing member start releases", Elem.Id, "")
                    End If
                End If
            End If

            ' Individual start components are written only when type 3 is both required and
            ' stored.
            If bottomRevityType = 3 And existingBottomRel = 3 Then
                If Not SetRevitUserStartReleases(analyticalModel, endRel1, logIt) Then
                    AddWarning(String.Empty, Elem.Id.IntegerValue, "Unable to set framing member start releases")
                End If
            End If

            'end release
            Dim existingTopRel As Integer = analyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE).AsInteger
            'get corresponding revit type
            topRevityType = ComputeReleasesRevitType(endRel2)

            ' The same keep-if-equal rule as the start end, applied to the end release list.
            If existingTopRel = 3 Then
                Dim existingUserTopRelList As List(Of Integer) = GetEndFrameReleaseslist(analyticalModel)
                If existingUserTopRelList.SequenceEqual(endRel2) Then
                    topRevityType = 3
                End If
            End If

            If existingTopRel <> topRevityType Then
                If Not RevitDBUtils.SetIntegerParameter(analyticalModel, BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE, topRevityType, setEndFlag) Then
                    AddWarning(String.Empty, Elem.Id.IntegerValue, "Unable to set framing member end releases")
                Else
                    existingTopRel = analyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE).AsInteger
                    If (logIt And setEndFlag) Then
                        LogChange("Changed Framing member end releases", Elem.Id, "")
                    End If
                End If
            End If

            ' End components follow the same rule: they are written only when type 3 is both
            ' wanted and stored.
            If topRevityType = 3 And existingTopRel = 3 Then
                If Not SetRevitUserEndReleases(analyticalModel, endRel2, logIt) Then
                    AddWarning(String.Empty, Elem.Id.IntegerValue, "Unable to set framing member end releases")
                End If
            End If
        Catch ex As Exception
            AddWarning(ex.Message, Elem.Id.IntegerValue, _
                                  "set member releases ")
        End Try

    End Sub

    ''' <summary>
    ''' Classifies a six-value release list, ordered FX, FY, FZ, MX, MY, MZ, into a release type.
    ''' Returns 0 when all values are zero, including an empty list. It returns 1 for exactly
    ''' {0,0,0,1,1,1}, 2 for {0,0,0,0,1,1}, and 3 (user-defined) for anything else, so {1,0,0,0,0,0}
    ''' gives 3. The comparison lists are Static, so they are built once and shared across calls.
    ''' </summary>
    Private Function ComputeReleasesRevitType(ByVal someRel As List(Of Integer)) As Integer
        Static pinnedReleases As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 1, 1, 1}
        Static bendingMomentReleases As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 0, 1, 1}

        ' For import file version 3 every list classifies as 0, so no user-defined components are
        ' ever written for that version.
        If EXRFileVersionNumber = 3 Then
            Return 0
        End If

        If someRel.All(Function(chk) chk = 0) Then
            Return 0
        End If
        If (someRel.SequenceEqual(pinnedReleases)) Then
            Return 1
        End If
        If (someRel.SequenceEqual(bendingMomentReleases)) Then
            Return 2
        End If
        Return 3
    End Function

    ''' <summary>
    ''' Forces the bottom release type to 3, then writes all six bottom components. The list must
    ''' hold at least six entries, or indexing throws into the caller's catch. Only component
    ''' changes are logged; the type change tracked in b6 is not.
    ''' </summary>
    Private Function SetRevitUserBottomReleases(ByRef elem As Element, ByVal startRel As List(Of Integer), ByVal logit As Boolean) As Boolean
        Dim changeFlag As Boolean
        Dim b0 As Boolean, b1 As Boolean, b2 As Boolean, b3 As Boolean, b4 As Boolean, b5 As Boolean, b6 As Boolean

        Dim thisEndRelation As Integer = elem.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE).AsInteger
        If thisEndRelation <> 3 Then
            If Not RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE, 3, b6) Then
                Return False
            End If
        End If

        'set the individual releases
        Dim endRelSet As Integer = If(RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_FX, startRel(0), b0) AndAlso _
                                   RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_FY, startRel(1), b1) AndAlso _
                                   RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_FZ, startRel(2), b2) AndAlso _
                                   RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_MX, startRel(3), b3) AndAlso _
                                   RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_MY, startRel(4), b4) AndAlso _
                                   RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_MZ, startRel(5), b5), 1, 0)

        Dim retValue As Boolean = CBool(endRelSet)
        changeFlag = b0 Or b1 Or b2 Or b3 Or b4 Or b5
        If logit And changeFlag Then
            LogChange("Changed Column bottom releases", elem.Id, "")
        End If

        Return retValue
    End Function

    ''' <summary>
    ''' Same pattern for the column top: the type is forced to 3, the six components are written in
    ''' order until one fails, and only component changes are logged.
    ''' </summary>
    Private Function SetRevitUserTopReleases(ByRef elem As Element, ByVal endRel As List(Of Integer), ByVal logit As Boolean) As Boolean
        Dim changeFlag As Boolean
        Dim b0 As Boolean, b1 As Boolean, b2 As Boolean, b3 As Boolean, b4 As Boolean, b5 As Boolean, b6 As Boolean

        Dim thisEndRelation As Integer = elem.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE).AsInteger
        If thisEndRelation <> 3 Then
            If Not RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE, 3, b6) Then
                Return False
            End If
        End If

        'set the individual releases
        Dim endRelSet As Integer = If(RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_FX, endRel(0), b0) AndAlso _
            RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_FY, endRel(1), b1) AndAlso _
            RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_FZ, endRel(2), b2) AndAlso _
            RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_MX, endRel(3), b3) AndAlso _
            RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_MY, endRel(4), b4) AndAlso _
            RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_TOP_RELEASE_MZ, endRel(5), b5), 1, 0)

        Dim retValue As Boolean = CBool(endRelSet)
        changeFlag = b0 Or b1 Or b2 Or b3 Or b4 Or b5
        If logit And changeFlag Then
            LogChange("Changed Column top releases", elem.Id, "")
        End If

        Return retValue
    End Function

    ''' <summary>
    ''' Same pattern for a framing member's start end on its analytical model, logging only when a
    ''' component actually changed.
    ''' </summary>
    Private Function SetRevitUserStartReleases(ByRef elem As AnalyticalModel, ByVal startRel As List(Of Integer), ByVal logit As Boolean) As Boolean
        Dim changeFlag As Boolean
        Dim b0 As Boolean, b1 As Boolean, b2 As Boolean, b3 As Boolean, b4 As Boolean, b5 As Boolean, b6 As Boolean

        Dim thisEndRelation As Integer = elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).AsInteger
        If thisEndRelation <> 3 Then
            If Not RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE, 3, b6) Then
                Return False
            End If
        End If

        'set the individual releases
        Dim endRelSet As Integer = If(RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_FX, startRel(0), b0) AndAlso _
                                   RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_FY, startRel(1), b1) AndAlso _
                                   RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_FZ, startRel(2), b2) AndAlso _
                                   RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_MX, startRel(3), b3) AndAlso _
                                   RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_MY, startRel(4), b4) AndAlso _
                                   RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_START_RELEASE_MZ, startRel(5), b5), 1, 0)

        Dim retValue As Boolean = CBool(endRelSet)
        changeFlag = b0 Or b1 Or b2 Or b3 Or b4 Or b5
        If logit And changeFlag Then
            LogChange("Changed Framing member start releases", elem.Id, "")
        End If

        Return retValue
    End Function

    ''' <summary>
    ''' Same pattern for a framing member's end on its analytical model; it returns False if the
    ''' type cannot be set or any component write fails.
    ''' </summary>
    Private Function SetRevitUserEndReleases(ByRef elem As AnalyticalModel, ByVal endRel As List(Of Integer), ByVal logit As Boolean) As Boolean
        Dim changeFlag As Boolean
        Dim b0 As Boolean, b1 As Boolean, b2 As Boolean, b3 As Boolean, b4 As Boolean, b5 As Boolean, b6 As Boolean

        Dim thisEndRelation As Integer = elem.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE).AsInteger
        If thisEndRelation <> 3 Then
            If Not RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_TYPE, 3, b6) Then
                Return False
            End If
        End If

        'set the individual releases
        Dim endRelSet As Integer = If(RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_FX, endRel(0), b0) AndAlso _
            RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_FY, endRel(1), b1) AndAlso _
            RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_FZ, endRel(2), b2) AndAlso _
            RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_MX, endRel(3), b3) AndAlso _
            RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_MY, endRel(4), b4) AndAlso _
            RevitDBUtils.SetIntegerParameter(elem, BuiltInParameter.STRUCTURAL_END_RELEASE_MZ, endRel(5), b5), 1, 0)

        Dim retValue As Boolean = CBool(endRelSet)
        changeFlag = b0 Or b1 Or b2 Or b3 Or b4 Or b5
        If logit And changeFlag Then
            LogChange("Changed Framing member end releases", elem.Id, "")
        End If

        Return retValue

    End Function

    ''' <summary>
    ''' Applies the line's orientation angle to the member, negating it for a reversed member so the
    ''' section turns the same way. Vertical columns are rotated about their location point relative
    ''' to their current rotation. Everything else goes through SetFramingMemberRotation.
    ''' </summary>
    Private Sub UpdateOneFrameRotation(ByVal OneLine As rvtLines, ByVal reversed As Boolean,
                              ByRef Elem As FamilyInstance, _
                              ByVal logIt As Boolean)

        Dim dAngleRad As Double
        dAngleRad = If(reversed, -OneLine.OrientationAngle, OneLine.OrientationAngle)
        Try
            If isETABSVerticalColumn(OneLine) Then
                Dim locPt As LocationPoint = TryCast(Elem.Location, LocationPoint)
                ' A vertical column without a point location is silently left unrotated.
                If locPt IsNot Nothing Then
                    RotateVerticalColumn(Elem, locPt.Point, dAngleRad, locPt.Rotation, logIt)
                End If
            Else
                SetFramingMemberRotation(Elem, dAngleRad, logIt)
            End If
        Catch ex As Exception
            AddWarning(ex.Message, Elem.Id.IntegerValue, _
                                         "set member rotation")
        End Try

    End Sub

#End Region

End Module
