' Places structural columns, beams and braces in the active Revit document from imported frame
' lines, and loads the family types they need. AddOneZENLELIXFrameObject reads the bottom and top
' lines of a member chain, picks a family symbol from the selected-type maps with a default
' fallback, finds bottom and top levels through GetStoryLevelForSAPImport, then hands off to
' PlaceColumn, PlaceBeam or PlaceBrace. Beam and brace placement builds a curve running from its
' lower end to its higher end; the resulting reversed flag then decides the sign of the rotation
' and which line end supplies each offset. Module-level dictionaries (levels, level cutoffs,
' selected and project types) and the one-shot warning flags are shared state that must be filled
' before these calls. Family loading goes through continueloadingfamilyclass, so families already
' in the project keep their parameter values.
Option Explicit On

Option Strict On

Imports Autodesk.Revit
Imports Autodesk.Revit.DB

Partial Module modImport

    ''' <summary>
    ''' The line types, as rvtLines.LineType gives them.
    ''' </summary>
    Friend Enum eFRAME
        ''' <summary>
        ''' The numeric values matter: the Integer constants below copy them, and callers compare a
        ''' line's LineType against those constants.
        ''' </summary>
        Column = 1
        Beam = 2
        Brace = 3
    End Enum
    ''' <summary>
    ''' Integer copies of the enum values, so Select Case on an Integer or Long line type can match
    ''' them directly.
    ''' </summary>
    Friend Const zenlelixColumn As Integer = eFRAME.Column
    Friend Const zenlelixBeam As Integer = eFRAME.Beam
    Friend Const zenlelixBrace As Integer = eFRAME.Brace

    ''' <summary>
    ''' The load options LoadFamilySymbol gets: a family already in the project goes on loading
    ''' (so the wanted type is added), and the project's parameter values are kept.
    ''' </summary>
    Friend Class continueloadingfamilyclass
        Implements DB.IFamilyLoadOptions

        ''' <summary>
        ''' Returning True lets the load go on when the family is already in the project. Setting
        ''' overwriteParameterValues to False keeps the project's values rather than the file's.
        ''' </summary>
        Public Function OnFamilyFound(familyInUse As Boolean, ByRef overwriteParameterValues As Boolean) As Boolean Implements DB.IFamilyLoadOptions.OnFamilyFound
            overwriteParameterValues = False
            Return True
        End Function

        Public Function OnSharedFamilyFound(sharedFamily As DB.Family, familyInUse As Boolean, ByRef source As DB.FamilySource, ByRef overwriteParameterValues As Boolean) As Boolean Implements DB.IFamilyLoadOptions.OnSharedFamilyFound
            ' For a shared nested family the project's copy is used as the source, again without
            ' overwriting parameter values.
            source = DB.FamilySource.Project
            overwriteParameterValues = False
            Return True
        End Function
    End Class

#Region "Framing Members"

    ''' <summary>
    ''' Tries three parameters in turn: bend direction angle, analytical model rotation, then a
    ''' parameter looked up by a language-dependent name. A candidate is taken if it is writable, or
    ''' if it is read-only but already holds rot within 0.001; the second case ends at the equality
    ''' check below without writing. Truss members are skipped entirely.
    ''' </summary>
    Private Sub SetFramingMemberRotation(famInstance As DB.FamilyInstance, rot As Double, logIt As Boolean)

        'Skip it for now
        If IsATrussMember(famInstance.Id) Then Exit Sub


        Dim bOK As Boolean
        bOK = False

        Dim tolerance As Double
        tolerance = 0.001


        Dim prm As DB.Parameter
        Dim currentVal As Double = 0
        prm = famInstance.Parameter(DB.BuiltInParameter.STRUCTURAL_BEND_DIR_ANGLE)

        If prm IsNot Nothing Then

            currentVal = prm.AsDouble()
            ' Not binds tighter than And, and And tighter than Or, so this reads (not read-only)
            ' Or (double storage And already equal).
            bOK = Not prm.IsReadOnly Or ((prm.StorageType = DB.StorageType.Double) And (Math.Abs(currentVal - rot) < tolerance))
        End If

        If Not bOK Then

            prm = famInstance.Parameter(DB.BuiltInParameter.ANALYTICAL_MODEL_ROTATION)

            If prm IsNot Nothing Then


                currentVal = prm.AsDouble()
                bOK = Not prm.IsReadOnly Or ((prm.StorageType = DB.StorageType.Double) And (Math.Abs(currentVal - rot) < tolerance))


            End If

        End If

        If Not bOK Then
            '   Beam Rotation

            Dim ss As String = strAngle

            ' Only Simplified Chinese switches to the resource string; every other language uses
            ' strAngle.
            If CurrentRevitLanguage = ApplicationServices.LanguageType.Chinese_Simplified Then
                ss = My.Resources.strAngle
            End If
            prm = famInstance.LookupParameter(ss)

            If prm IsNot Nothing Then


                currentVal = prm.AsDouble()
                bOK = Not prm.IsReadOnly Or ((prm.StorageType = DB.StorageType.Double) And (Math.Abs(currentVal - rot) < tolerance))


            End If

        End If

        If Not bOK Then

            ' All three candidates were missing or read-only with a different value, so the member
            ' is left as it is and only a warning is recorded.
            AddWarning("", famInstance.Id.IntegerValue, "Unable to set member rotation")
            Exit Sub

        End If

        Dim rel As Boolean = False
        ' prm is the last candidate that passed, and it is re-read so the comparison below uses
        ' its own value.
        currentVal = prm.AsDouble()


        ' Angles a full turn apart count as equal. Example: rot = 0 and current = 6.2829 gives
        ' |6.2829 − 2π| < 0.001, so nothing is written.
        If (Math.Abs(currentVal - rot) < tolerance) Or
                ((Math.Abs(currentVal - (rot - (2.0 * Math.PI))) < tolerance)) Or
                ((Math.Abs(currentVal - (rot + 2.0 * Math.PI))) < tolerance) Then Exit Sub

        If Not RevitDBUtils.SetDoubleParameter(prm, rot, tolerance, rel) Then
            AddWarning("", famInstance.Id.IntegerValue, "Unable to set member rotation")
        Else
            ' Logged in degrees: rotating from 0 to π/2 logs "by 90".
            Dim delta As Double = (rot - currentVal) * 180.0 / Math.PI
            If logIt Then
                LogChange("Rotated Framing member", famInstance.Id, "by " & delta.ToString())
            End If
        End If


    End Sub



    Friend Function UpdateOneFrameEndOffsets(firstLine As rvtLines, lastLine As rvtLines, reversed1 As Boolean, reversed2 As Boolean, ByRef Elem As DB.FamilyInstance) As Boolean

        Try
            Dim offsetStart As XYZ = If(reversed1, firstLine.RigidLinkJ.Offset, firstLine.RigidLinkI.Offset)
            Dim offsetEnd As XYZ = If(reversed2, lastLine.RigidLinkI.Offset, lastLine.RigidLinkJ.Offset)
            If offsetStart.IsZeroLength And offsetEnd.IsZeroLength Then Return True
            Dim offsetStartN As XYZ = offsetStart.Negate()
            Dim offsetEndN As XYZ = offsetEnd.Negate()

            ' Without an analytical model no offset can be set, so this is a warning and a False
            ' result rather than an exception.
            Dim analyticalModel As DB.Structure.AnalyticalModel = Elem.GetAnalyticalModel()
            If analyticalModel Is Nothing Then
                AddWarning("analytical model not found", Elem.Id.IntegerValue, "set member end offsets")
                Return False
            End If
            If Not offsetStart.IsZeroLength Then
                analyticalModel.SetOffset(DB.Structure.AnalyticalElementSelector.StartOrBase, offsetStartN)
            End If
            If Not offsetEnd.IsZeroLength Then
                analyticalModel.SetOffset(DB.Structure.AnalyticalElementSelector.EndOrTop, offsetEndN)

            End If
        Catch ex As Exception
            AddWarning(ex.Message, Elem.Id.IntegerValue, "set member end offsets")
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Maps the family name to a file through ColumnFamilyFilenames and returns LoadFamilySymbol's
    ''' result. Unlike the framing loader, it records nothing in a project type map.
    ''' </summary>
    Private Function LoadFamilyNameForColumn(inFamilyName As String, inSectionName As String) As Boolean

        If Not ColumnFamilyFilenames.ContainsKey(inFamilyName) Then Return False

        Try

            Dim familyFileName As String = ColumnFamilyFilenames.Item(inFamilyName)

            Dim editFamilyOptions As New continueloadingfamilyclass()
            Dim familySym As DB.FamilySymbol = Nothing

            Return pApplication.ActiveUIDocument.Document.LoadFamilySymbol(familyFileName, inSectionName, editFamilyOptions, familySym)

        Catch ex As Exception
            AddWarning(ex.Message, 0, " load column family '" & inFamilyName & "'")
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Dispatches by line type: columns use the column file map, while beams and braces share the
    ''' framing map. Any other type gives False.
    ''' </summary>
    Friend Function LoadFamilyNameForMember(lt As Integer, inFamilyName As String, inSymbolName As String) As Boolean

        Select Case lt
            Case zenlelixColumn : Return LoadFamilyNameForColumn(inFamilyName, inSymbolName)
            Case zenlelixBeam, zenlelixBrace : Return LoadFamilyNameForBeam(inFamilyName, inSymbolName)
            Case Else : Return False
        End Select

    End Function

    ''' <summary>
    ''' After a successful load, every type of the loaded family is put into
    ''' ProjectFramingFamilyTypes, keyed by the imperial-form family name paired with the type name.
    ''' It returns True whenever no exception occurs, even if LoadFamilySymbol reported False.
    ''' </summary>
    Private Function LoadFamilyNameForBeam(inFamilyName As String, inSymbolName As String) As Boolean

        If Not FramingFamilyFilenames.ContainsKey(inFamilyName) Then Return False

        'put project framing types with pairs of strings

        Dim doc As DB.Document = pApplication.ActiveUIDocument.Document

        Try

            Dim familyFileName As String = FramingFamilyFilenames.Item(inFamilyName)

            Dim editFamilyOptions As New continueloadingfamilyclass()
            Dim familySym As DB.FamilySymbol = Nothing

            Dim famloaded As Boolean = doc.LoadFamilySymbol(familyFileName, inSymbolName, editFamilyOptions, familySym)
            If famloaded Then

                If familySym IsNot Nothing Then
                    Dim symids As ICollection(Of DB.ElementId) = familySym.Family.GetFamilySymbolIds()
                    For Each id In symids
                        Dim elem As DB.Element = doc.GetElement(id)

                        Dim fsym As DB.FamilySymbol = TryCast(elem, DB.FamilySymbol)
                        If fsym Is Nothing Then Continue For

                        Dim s As String = RevitDBUtils.ImperialFamilyOrParameterName(fsym.FamilyName)
                        Dim fs As New PairStrings(s, fsym.Name)
                        ' Item assignment adds the key or replaces the symbol already stored under
                        ' it, so reloading a family refreshes its entries.
                        ProjectFramingFamilyTypes.Item(fs) = fsym

                    Next

                End If

            End If

            Return True

        Catch ex As Exception
            AddWarning(ex.Message, 0, " load framing family '" & inFamilyName & "'")
        End Try

        Return False

    End Function


    ''' <summary>
    ''' LineNos lists the chain from bottom to top. The bottom elevation is the first line's z1 and
    ''' the top is the last line's z2, and min/max puts them in order for the level lookup. Line
    ''' type, section and material come from the first line only.
    ''' </summary>
    Friend Function AddOneZENLELIXFrameObject(ByVal AutoDeskModel As S_AutoDeskModel, ByVal LineNos As List(Of Integer), Optional ByVal bottomSpliceHeight As Double = 0.0, Optional ByVal topSpliceHeight As Double = 0.0) As DB.ElementId

        If LineNos Is Nothing Or AutoDeskModel.RevitLines Is Nothing Then Return DB.ElementId.InvalidElementId

        Dim csLineNoBottom As Integer = LineNos.First()
        Dim csLineNoTop As Integer = LineNos(LineNos.Count - 1)
        ' Line numbers are 1-based indexes into RevitLines, so zero or negative values are
        ' rejected.
        If csLineNoBottom <= 0 Or csLineNoTop <= 0 Then Return DB.ElementId.InvalidElementId

        Dim elevationBottom As Double = AutoDeskModel.RevitLines(csLineNoBottom).z1
        Dim elevationTop As Double = AutoDeskModel.RevitLines(csLineNoTop).z2
        Dim elevationBottomSAP As Double = Math.Min(elevationBottom, elevationTop)
        Dim elevationTopSAP As Double = Math.Max(elevationBottom, elevationTop)

        Dim lineType As Long = AutoDeskModel.RevitLines(csLineNoBottom).LineType
        Dim csSectionName As String = AutoDeskModel.RevitLines(csLineNoBottom).Section.Name

        Try

            Dim familySymbolType As DB.FamilySymbol = Nothing

            ' Each branch starts from the default type. It then looks up the section name in the
            ' selected-type map, and that pair in the project-type map; a miss at either step
            ' keeps the default.
            Select Case lineType

                Case zenlelixColumn

                    familySymbolType = defaultColumnType
                    If SelectedColumnTypes.ContainsKey(csSectionName) Then
                        Dim ts As PairStrings = SelectedColumnTypes.Item(csSectionName)
                        If ProjectColumnFamilyTypes.ContainsKey(ts) Then
                            familySymbolType = ProjectColumnFamilyTypes.Item(ts)

                        End If
                    End If

                Case zenlelixBeam

                    familySymbolType = defaultFramingType

                    If SelectedBeamTypes.ContainsKey(csSectionName) Then
                        Dim ts As PairStrings = SelectedBeamTypes.Item(csSectionName)
                        If ProjectFramingFamilyTypes.ContainsKey(ts) Then
                            familySymbolType = ProjectFramingFamilyTypes.Item(ts)
                        End If
                    End If

                Case zenlelixBrace

                    familySymbolType = defaultFramingType

                    If SelectedBraceTypes.ContainsKey(csSectionName) Then
                        Dim ts As PairStrings = SelectedBraceTypes.Item(csSectionName)
                        If ProjectFramingFamilyTypes.ContainsKey(ts) Then
                            familySymbolType = ProjectFramingFamilyTypes.Item(ts)
                        End If
                    End If

            End Select

            Dim MatName As String = ""

            ' Takes the larger of the line's and the section's material number. The name is used
            ' only for 1 to NumberRevitMaterials; otherwise MatName stays empty.
            Dim matNo As Integer = Math.Max(AutoDeskModel.RevitLines(csLineNoBottom).MatNo, AutoDeskModel.RevitLines(csLineNoBottom).Section.MatNo)
            If matNo > 0 AndAlso matNo <= AutoDeskModel.NumberRevitMaterials Then MatName = AutoDeskModel.RevitMaterials(matNo).MaterialName

            '**** top level needed
            Dim levelBottom As DB.Level = GetStoryLevelForSAPImport(elevationBottomSAP)
            ' getBelow is False for the top, so a top elevation between two levels snaps to the
            ' level above. For example, with levels at 0 and 10, a top of 7 maps to 10.
            Dim levelTop As DB.Level = GetStoryLevelForSAPImport(elevationTopSAP, False)


            If lineType = zenlelixColumn Then

                ' Columns and braces need both levels, while beams need only the bottom one.
                If levelBottom Is Nothing Or levelTop Is Nothing Then Return DB.ElementId.InvalidElementId

                If familySymbolType Is Nothing Then familySymbolType = defaultColumnType
                If familySymbolType Is Nothing Then
                    ' The flag limits the message box to the first failure; later failures return
                    ' silently while the flag stays True.
                    If Not StructuralColumnWarning Then
                        MsgBox("No structural column family is present in Revit Structure project. Unable to create new column.")
                    End If
                    StructuralColumnWarning = True
                    Return DB.ElementId.InvalidElementId
                End If

                Return PlaceColumn(AutoDeskModel, LineNos, familySymbolType, levelBottom, levelTop, bottomSpliceHeight, topSpliceHeight, MatName)

            ElseIf lineType = zenlelixBeam Then

                If levelBottom Is Nothing Then Return DB.ElementId.InvalidElementId


                If familySymbolType Is Nothing Then familySymbolType = defaultFramingType
                If familySymbolType Is Nothing Then
                    If Not StructuralBeamWarning Then
                        MsgBox("No structural framing family is present in Revit Structure project. Unable to create new beam.")
                    End If
                    StructuralBeamWarning = True
                    Return DB.ElementId.InvalidElementId
                End If

                ' A beam is built from the first line alone, and the unsorted bottom and top
                ' elevations are passed through.
                Return PlaceBeam(AutoDeskModel.RevitLines(csLineNoBottom), AutoDeskModel.RevitArcs, levelBottom, familySymbolType, elevationBottom, elevationTop, MatName)

            ElseIf lineType = zenlelixBrace Then

                If levelBottom Is Nothing Or levelTop Is Nothing Then Return DB.ElementId.InvalidElementId

                If familySymbolType Is Nothing Then familySymbolType = defaultFramingType
                If familySymbolType Is Nothing Then
                    If Not StructuralBraceWarning Then
                        MsgBox("No structural framing family is present in Revit Structure project. Unable to create new brace.")
                    End If
                    StructuralBraceWarning = True
                    Return DB.ElementId.InvalidElementId
                End If


                Return PlaceBrace(AutoDeskModel.RevitLines(csLineNoBottom), AutoDeskModel.RevitArcs, levelBottom, levelTop, familySymbolType, MatName)

            End If

        Catch ex As Exception
            AddWarning(ex.Message, 0, " add new framing element")
        End Try


        Return DB.ElementId.InvalidElementId

    End Function

    ''' <summary>
    ''' If SAP2000 cutoffs exist, z is mapped to a level elevation, and only an exact key match
    ''' gives a level. Otherwise levelsDictionary is treated as ascending by elevation: below the
    ''' first key or above the last, with a 0.01 margin, the end level is returned. An exact key
    ''' returns its level, and anything else is found by scanning consecutive pairs.
    ''' </summary>
    Friend Function GetStoryLevelForSAPImport(ByVal z As Double, Optional getBelow As Boolean = True) As DB.Level

        If levelsDictionary.Count = 0 Then Return Nothing

        If SAP2000levelCutoffs.Count > 0 Then

            Dim sapLevel As Double = GetSAP2000LevelElevation(z)

            If levelsDictionary.ContainsKey(sapLevel) Then
                Return levelsDictionary.Item(sapLevel)
            End If

            Return Nothing

        End If

        ' First and Last stand for the lowest and highest levels, so the dictionary must enumerate
        ' in ascending elevation.
        If z < (levelsDictionary.First.Key - 0.01) Then Return levelsDictionary.First.Value
        If z > (levelsDictionary.Last.Key + 0.01) Then Return levelsDictionary.Last.Value

        If levelsDictionary.ContainsKey(z) Then Return levelsDictionary.Item(z)

        Dim levNameBelow As Double = levelsDictionary.First.Key
        Dim levBelow As DB.Level = levelsDictionary.First.Value

        Dim levNameAbove As Double
        Dim levAbove As DB.Level
        For Each kvp As KeyValuePair(Of Double, DB.Level) In levelsDictionary

            levNameAbove = kvp.Key
            levAbove = kvp.Value

            ' Example with levels 0, 10, 20 and z = 15: at key 20 the pair is (10, 20), and 15 >
            ' 10 and 15 < 19.99, so level 10 is returned, or level 20 when getBelow is False. A z
            ' within 0.01 under a level but not equal to it, such as 19.995, matches no pair and
            ' falls through to Nothing.
            If (z > levNameBelow) And (z < (levNameAbove - 0.01)) Then
                Return If(getBelow, levBelow, levAbove)
            End If


            levNameBelow = levNameAbove
            levBelow = levAbove

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Cutoffs are scanned in enumeration order, and the first one with z ≤ cutoff + 0.01 gives the
    ''' level elevation. Example: cutoffs {5→0, 15→10} map z = 12 to 10. Anything above every cutoff
    ''' gets the last value.
    ''' </summary>
    Private Function GetSAP2000LevelElevation(z As Double) As Double

        For Each kvp As KeyValuePair(Of Double, Double) In SAP2000levelCutoffs
            Dim cutoff As Double = kvp.Key
            If z <= (cutoff + 0.01) Then Return kvp.Value
        Next

        Return SAP2000levelCutoffs.Last.Value

    End Function


    'beam placement
    Private Function PlaceBeam(ZenlelixLine As rvtLines, zenlelixArcs As rvtArcs(), baseLevel As DB.Level, beamType As DB.FamilySymbol, z1 As Double, z2 As Double, matName As String) As DB.ElementId
        ' The id is stored as soon as the instance exists, so a failure in the later parameter
        ' steps still returns the created beam.
        Dim returnId As DB.ElementId = DB.ElementId.InvalidElementId
        Dim reversed As Boolean
        Try
            ' beam placement
            Dim sectionName As String = Trim(ZenlelixLine.Section.Name)

            ' reversed becomes True when the curve's ends were swapped to run upward.
            Dim newCurve As DB.Curve = CreateRevitMemberCurve(ZenlelixLine, zenlelixArcs, reversed)
            If newCurve Is Nothing Then Return DB.ElementId.InvalidElementId

            Dim famInstance As DB.FamilyInstance = Nothing

            famInstance = pApplication.ActiveUIDocument.Document.Create.NewFamilyInstance(newCurve, beamType, baseLevel, DB.Structure.StructuralType.Beam)

            If famInstance Is Nothing Then Return DB.ElementId.InvalidElementId

            returnId = famInstance.Id
            Dim bChanged As Boolean
            RevitDBUtils.SetIdParameter(famInstance, DB.BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM, baseLevel.Id, bChanged)

            ' The orientation angle is negated when the curve was flipped, matching the reversed
            ' direction of the member.
            Dim rot As Double = If(reversed, -ZenlelixLine.OrientationAngle, ZenlelixLine.OrientationAngle)

            ' Make the rotation adjustments

            SetFramingMemberRotation(famInstance, rot, False)

            SetBeamCamberAndStuds(famInstance, ZenlelixLine, False)

            SetFamilyInstanceMaterial(famInstance, matName, False)

            ' The ETABS GUID is written only when present, while the SAP2000 name is always
            ' written.
            If Not String.IsNullOrEmpty(ZenlelixLine.GUIDS.ETABSGUID) Then
                RevitDBUtils.AssignSharedParameter2(famInstance, "ETABS GUID", ZenlelixLine.GUIDS.ETABSGUID)
            End If

            RevitDBUtils.AssignSharedParameter2(famInstance, "SAP2000 Name", ZenlelixLine.Name)

            UpdateOneFrameEndReleases(ZenlelixLine, reversed, famInstance, False)

            ' A single line supplies both ends, with the same reversed flag for each. The
            ' cardinal-point call below passes z1 and z2 swapped when reversed, so they follow the
            ' curve's start and end.
            UpdateOneFrameEndOffsets(ZenlelixLine, ZenlelixLine, reversed, reversed, famInstance)

            ''update cardinal point and offsets
            UpdateOneFrameCardinalPointsAndOffsetsForBeam(ZenlelixLine, famInstance, baseLevel.Elevation, If(reversed, z2, z1), If(reversed, z1, z2), False)

        Catch ex As Exception
            AddWarning(ex.Message, 0, " add new beam")
        End Try


        Return returnId

    End Function
    ''' <summary>
    ''' Creates the brace like a beam, then attaches its start to the base level and its end to the
    ''' top level. No releases, end offsets or camber are set here.
    ''' </summary>
    Private Function PlaceBrace(csiline As rvtLines, zenlelixArcs As rvtArcs(), baseLevel As DB.Level, topLevel As DB.Level, braceType As DB.FamilySymbol, matName As String) As DB.ElementId
        Dim returnId As DB.ElementId = DB.ElementId.InvalidElementId
        Dim reversed As Boolean

        Try
            ' brace placement
            Dim sectionName As String = Trim(csiline.Section.Name)
            Dim newCurve As DB.Curve = CreateRevitMemberCurve(csiline, zenlelixArcs, reversed)
            If newCurve Is Nothing Then Return DB.ElementId.InvalidElementId

            Dim famInstance As DB.FamilyInstance = Nothing

            famInstance = pApplication.ActiveUIDocument.Document.Create.NewFamilyInstance(newCurve, braceType, baseLevel, DB.Structure.StructuralType.Brace)

            If famInstance Is Nothing Then Return DB.ElementId.InvalidElementId

            returnId = famInstance.Id
            Dim bChanged As Boolean
            RevitDBUtils.SetIdParameter(famInstance, DB.BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM, baseLevel.Id, bChanged)


            RevitDBUtils.SetIdParameter(famInstance, DB.BuiltInParameter.STRUCTURAL_ATTACHMENT_START_LEVEL_REFERENCE, baseLevel.Id, bChanged)

            RevitDBUtils.SetIdParameter(famInstance, DB.BuiltInParameter.STRUCTURAL_ATTACHMENT_END_LEVEL_REFERENCE, topLevel.Id, bChanged)

            Dim rot As Double = If(reversed, -csiline.OrientationAngle, csiline.OrientationAngle)

            ' Make the rotation adjustments

            SetFramingMemberRotation(famInstance, rot, False)

            SetFamilyInstanceMaterial(famInstance, matName, False)

            ' Unlike the beam path, the ETABS GUID is assigned even when it is empty.
            RevitDBUtils.AssignSharedParameter2(famInstance, "ETABS GUID", csiline.GUIDS.ETABSGUID)
            RevitDBUtils.AssignSharedParameter2(famInstance, "SAP2000 Name", csiline.Name)

            ''update cardinal point and offsets
            UpdateOneFrameCardinalPoint(csiline, famInstance, False)


        Catch ex As Exception
            AddWarning(ex.Message, 0, "add new brace")
        End Try

        Return returnId

    End Function
    ''' <summary>
    ''' Uses the arc table when ArcNo &gt; 0; otherwise it uses the line's offset points. Ends are
    ''' swapped so the curve starts at the lower Z, and equal Z keeps the original order. reversed
    ''' is only ever set to True, so callers must pass a variable that starts False.
    ''' </summary>
    Private Function CreateRevitMemberCurve(csiline As rvtLines, zenlelixArcs As rvtArcs(), ByRef reversed As Boolean) As DB.Curve
        Dim arc As rvtArcs
        Dim startPoint As XYZ, endPoint As XYZ, midPoint As XYZ
        Dim tempPoint As XYZ


        If csiline.ArcNo > 0 Then
            arc = zenlelixArcs(csiline.ArcNo)
            startPoint = arc.StartPoint
            endPoint = arc.EndPoint
            midPoint = arc.IntermediatePoint

            ' Example: start Z 12 and end Z 0 are swapped, so the arc is created from the point at
            ' 0 to the point at 12. The intermediate point stays the same, so the arc keeps its
            ' shape.
            If startPoint.Z > endPoint.Z Then
                tempPoint = startPoint
                startPoint = endPoint
                endPoint = tempPoint
                reversed = True
            End If

            Return DB.Arc.Create(startPoint, endPoint, midPoint)

        Else
            startPoint = csiline.OffsetPoint1
            endPoint = csiline.OffsetPoint2

            If startPoint.Z > endPoint.Z Then
                tempPoint = startPoint
                startPoint = endPoint
                endPoint = tempPoint
                reversed = True
            End If

            Return DB.Line.CreateBound(startPoint, endPoint)

        End If

    End Function

    ''' <summary>
    ''' Joins the lower offset end of the first line to the upper offset end of the second. Example:
    ''' a first line with z1 = 10 and z2 = 0 is reversed, so its OffsetPoint2 at elevation 0 becomes
    ''' the start.
    ''' </summary>
    Private Function CreateRevitSlantedColumnCurve(csiline1 As rvtLines, zenlelixLine2 As rvtLines) As DB.Curve

        Dim startreversed As Boolean = (csiline1.z2 < csiline1.z1)
        Dim endreversed As Boolean = (zenlelixLine2.z2 < zenlelixLine2.z1)

        Dim sp1 As XYZ = csiline1.NodePoint1
        Dim sp2 As XYZ = csiline1.NodePoint2

        Dim startPoint As XYZ = If(startreversed, csiline1.OffsetPoint2, csiline1.OffsetPoint1)
        Dim endPoint As XYZ = If(endreversed, zenlelixLine2.OffsetPoint1, zenlelixLine2.OffsetPoint2)

        Return DB.Line.CreateBound(startPoint, endPoint)

    End Function

#End Region

End Module
