#Region "Imports"
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.ExtensibleStorage
#End Region

Partial Module modImport

#Region "Place Columns"

    ''' <summary>
    ''' Called from CreatSAP2000Model to place a column given an array of story lines. The start and end column elevation are derived from the lowest and highest story line.
    ''' </summary>
    ''' <param name="AutoDeskModel"></param>
    ''' <param name="LineNos">List of line numbers for each of the stories that make up this column</param>
    ''' <param name="columnType">The family symbol for this column.</param>
    ''' <param name="baseLevel">Revit base level for placing the column</param>
    ''' <param name="topLevel">Revit top level for placing the column</param>
    ''' <param name="bottomSpliceHeight">Column base elevation at this level</param>
    ''' <param name="topSpliceHeight">Column top elevation at this level</param>
    ''' <param name="matName"></param>
    ''' <returns></returns>
    Private Function PlaceColumn(AutoDeskModel As S_AutoDeskModel, LineNos As List(Of Integer),
                                 columnType As FamilySymbol, baseLevel As Level, topLevel As Level,
                                 bottomSpliceHeight As Double, topSpliceHeight As Double, matName As String) As ElementId

        If LineNos Is Nothing Or AutoDeskModel.RevitLines Is Nothing Then Return ElementId.InvalidElementId

        ' LineNos must hold at least one entry. First throws on an empty list, and this is outside
        ' the Try. The first entry is taken as the bottom story and the last as the top.
        Dim firstIdx = LineNos.First ' SAP bottom line number
        Dim lastIdx = LineNos(LineNos.Count - 1) ' SAP top line number
        ' A line number of zero or below returns before anything is created.
        If (firstIdx <= 0) Or (lastIdx <= 0) Then Return ElementId.InvalidElementId
        ' True when the first line runs top-down (z1 above z2). This flag reverses the rotation
        ' sign and tells the end release and offset updates which end is the bottom.
        Dim placeColFlippedForEnds As Boolean = AutoDeskModel.RevitLines(firstIdx).z1 > AutoDeskModel.RevitLines(firstIdx).z2
        Dim placeLastColFlippedForEnds = AutoDeskModel.RevitLines(lastIdx).z1 > AutoDeskModel.RevitLines(lastIdx).z2

        ' The bottom comes from the lower end of the first line and the top from the higher end of
        ' the last line, whatever direction they were drawn in. For example, a first line with z
        ' 12 to 0 and a last line with z 24 to 36 give 0 and 36. With splices of 3 and -1, the
        ' column runs from 3 to 35.
        Dim ColEndZ1 = Math.Min(AutoDeskModel.RevitLines(firstIdx).z1, AutoDeskModel.RevitLines(firstIdx).z2)
        Dim ColEndZ2 = Math.Max(AutoDeskModel.RevitLines(lastIdx).z1, AutoDeskModel.RevitLines(lastIdx).z2)

        'Add the top and bottom column splice heights
        Dim zBottom = ColEndZ1 + bottomSpliceHeight
        Dim zTopOfColumn = ColEndZ2 + topSpliceHeight
        PlaceColumn = ElementId.InvalidElementId
        Try
            Dim p As XYZ = AutoDeskModel.RevitLines(firstIdx).OffsetPoint1
            ' The column is inserted at the base level elevation. Its real bottom and top are set
            ' afterwards through the level offset parameters.
            Dim startPt0 As New XYZ(p.X, p.Y, baseLevel.Elevation)
            Dim newColumn = pApplication.ActiveUIDocument.Document.Create.NewFamilyInstance(startPt0, columnType, baseLevel, StructuralType.Column)
            If newColumn Is Nothing Then
                AddWarning("call to Document.Create.NewFamilyInstance failed", 0, "add new column")
                Return ElementId.InvalidElementId
            End If

            ' The id is returned as soon as the column exists. If a later step in this Try throws,
            ' the column stays in the model, the caller still gets its id and only a warning is
            ' logged.
            PlaceColumn = newColumn.Id

            'modify the column orientation in Revit to match ETABS orientation
            Dim slantedCol As Boolean = False
            If Not isETABSVerticalColumn(AutoDeskModel.RevitLines(firstIdx)) Then
                ' If the column cannot be made slanted, slantedCol stays False and it is rotated
                ' below as a vertical column.
                If MakeRevitColumnSlanted(newColumn, True) Then
                    slantedCol = True
                    Dim lc As LocationCurve = TryCast(newColumn.Location, LocationCurve)
                    Dim slantedCurve = CreateRevitSlantedColumnCurve(AutoDeskModel.RevitLines(firstIdx), AutoDeskModel.RevitLines(lastIdx))
                    lc.Curve = slantedCurve
                End If
            End If

            'set /update the top and bottom levels
            SetColumnLevelandOffsetParameters(newColumn, baseLevel, topLevel, zTopOfColumn, zBottom)

            ' The orientation angle is negated for a top-down first line, so it turns the same way
            ' as a bottom-up line.
            Dim rotateAngle = If(placeColFlippedForEnds, -AutoDeskModel.RevitLines(firstIdx).OrientationAngle, AutoDeskModel.RevitLines(firstIdx).OrientationAngle)
            'rotate any column, except slanted columns  
            If slantedCol Then
                'rotate all framing elements based on angle changes in XZ and YZ
                SetFramingMemberRotation(newColumn, rotateAngle, False)
            Else
                'rotate the vertical column
                RotateVerticalColumn(newColumn, startPt0, rotateAngle, 0, False)
            End If
            'set the frame material
            SetFamilyInstanceMaterial(newColumn, matName, False)
            ' Only the first line's GUID goes into the shared parameter. The GUIDs of all lines
            ' are stored in the entity below.
            If Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(firstIdx).GUIDS.ETABSGUID) Then RevitDBUtils.AssignSharedParameter2(newColumn, "ETABS GUID", AutoDeskModel.RevitLines(firstIdx).GUIDS.ETABSGUID)

            'store all lines with ETABS/SAP GUIDS in an Extensible Storage entity
            Dim GuidList As New List(Of String)
            ' Empty GUIDs are left out. When no line has one, no entity is set on the column.
            For Each lnNumber In LineNos
                If Not String.IsNullOrEmpty(AutoDeskModel.RevitLines(lnNumber).GUIDS.ETABSGUID) Then
                    GuidList.Add(AutoDeskModel.RevitLines(lnNumber).GUIDS.ETABSGUID)
                End If
            Next
            If GuidList.Count >= 1 Then
                ' This inner Try keeps a storage failure from skipping the name, end release and
                ' offset steps that follow.
                Try
                    Dim guidEntity As Entity = RevitDBUtils.MakeListOfGuidsEntity(GuidList)
                    If guidEntity IsNot Nothing Then newColumn.SetEntity(guidEntity)
                Catch ex As Exception
                    AddWarning(ex.Message, newColumn.Id.IntegerValue, "store new column ETABS Guid")
                End Try
            End If

            'Set column description as the ETABS story name
            RevitDBUtils.AssignSharedParameter2(newColumn, "SAP2000 Name", AutoDeskModel.RevitLines(firstIdx).Name)

            'update structural end releases,, scale dependent
            UpdateOneColumnEndReleases(AutoDeskModel.RevitLines(firstIdx), AutoDeskModel.RevitLines(lastIdx), placeColFlippedForEnds, placeLastColFlippedForEnds, newColumn, False)
            ' Both the end release and end offset updates take the bottom data from the first line
            ' and the top data from the last line, each with its own flip flag.
            UpdateOneFrameEndOffsets(AutoDeskModel.RevitLines(firstIdx), AutoDeskModel.RevitLines(lastIdx), placeColFlippedForEnds, placeLastColFlippedForEnds, newColumn)

        Catch ex As Exception

            AddWarning(ex.Message, 0, "add new column")

        End Try

        Exit Function
    End Function

    ''' <summary>
    ''' Set the base and top levels of a column and their offsets
    ''' </summary>
    ''' <param name="column">The column instance</param>
    ''' <param name="baseLevel">Revit base level of the column</param>
    ''' <param name="topLevel">Revit top level of the column</param>
    ''' <param name="ElevTop">Column top elevation</param>
    ''' <param name="ElevBot">Column base elevation</param>
    Private Sub SetColumnLevelandOffsetParameters(column As FamilyInstance, baseLevel As Level, topLevel As Level,
                                                  ElevTop As Double, ElevBot As Double)
        Dim elevation As Double
        Dim changed As Boolean
        ' Each level is set before its offset, because the offset is measured from that level. For
        ' example, ElevBot 3.0 on a level at 0.0 gives a base offset of 3.0. ElevTop 35.0 on a
        ' level at 36.0 gives a top offset of -1.0.
        RevitDBUtils.SetIdParameter(column, BuiltInParameter.FAMILY_BASE_LEVEL_PARAM, baseLevel.Id, changed)
        elevation = ElevBot - baseLevel.Elevation
        RevitDBUtils.SetDoubleParameter(column, BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM, elevation, 0.01, changed)
        RevitDBUtils.SetIdParameter(column, BuiltInParameter.FAMILY_TOP_LEVEL_PARAM, topLevel.Id, changed)
        elevation = ElevTop - topLevel.Elevation
        RevitDBUtils.SetDoubleParameter(column, BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM, elevation, 0.01, changed)
    End Sub

    ''' <summary>
    ''' Update an ETABS column placement
    ''' </summary>
    ''' <param name="column"></param>
    ''' <param name="zMin"></param>
    ''' <param name="zMax"></param>
    ''' <param name="bottomSpliceHeight"></param>
    ''' <param name="topSpliceHeight"></param>
    ''' <param name="logIt"></param>
    ''' <remarks>Column level and parameters were set when initially placed </remarks>
    Private Sub UpdateColumnLevelOffsetParameters(column As FamilyInstance, zMin As Double, zMax As Double,
                                                        bottomSpliceHeight As Double, topSpliceHeight As Double, logIt As Boolean)
        'ignore ZenleLix2000 trusses, ZenleLix2000 truss members have no questionale vertical offset and will have same base/top elevations
        If IsATrussMember(column.Id) Then Exit Sub

        'Add the top and bottom column splice heights
        Dim zTopOfColumn = zMax + topSpliceHeight
        Dim zBottom = zMin + bottomSpliceHeight

        'get column level parameters and determine if parameter values are Okay
        Dim ColBaseLevelId As ElementId = ElementId.InvalidElementId
        RevitDBUtils.GetIdParameter(column, BuiltInParameter.FAMILY_BASE_LEVEL_PARAM, ColBaseLevelId)

        Dim ColTopLevelId As ElementId = ElementId.InvalidElementId
        RevitDBUtils.GetIdParameter(column, BuiltInParameter.FAMILY_TOP_LEVEL_PARAM, ColTopLevelId)

        ' GetElement on an invalid id yields Nothing, which triggers the fallback below.
        Dim baseLevel As Level = DirectCast(pApplication.ActiveUIDocument.Document.GetElement(ColBaseLevelId), Level)
        Dim topLevel As Level = DirectCast(pApplication.ActiveUIDocument.Document.GetElement(ColTopLevelId), Level)

        ' A fallback level found by elevation is used only to compute the offset below. It is
        ' never written into the column's level parameters.
        If baseLevel Is Nothing Then baseLevel = GetStoryLevelForSAPImport(zMin, True)
        If topLevel Is Nothing Then topLevel = GetStoryLevelForSAPImport(zMax, False)
        If baseLevel Is Nothing Or topLevel Is Nothing Then
            AddWarning("", column.Id.IntegerValue, "Set column splice location due to missing column level parameters")
            Exit Sub
        End If

        Dim changed As Boolean
        Dim elevation = zBottom - baseLevel.Elevation
        ' If this setter fails, the code below decides whether to stop.
        If Not RevitDBUtils.SetDoubleParameter(column, BuiltInParameter.FAMILY_BASE_LEVEL_OFFSET_PARAM, elevation, 0.01, changed) Then
            ' A failed base offset only aborts when there is a real splice height. With a splice
            ' of 0.01 or less the method goes on to the top offset.
            If Math.Abs(bottomSpliceHeight) > 0.01 Then
                AddWarning("", column.Id.IntegerValue, "Set column splice location due to missing column level parameters")
                Exit Sub
            End If
        End If

        ''log the change in length of this element
        If logIt And changed Then LogChange("Changed Column base splice location", column.Id, "")

        elevation = zTopOfColumn - topLevel.Elevation
        If Not RevitDBUtils.SetDoubleParameter(column, BuiltInParameter.FAMILY_TOP_LEVEL_OFFSET_PARAM, elevation, 0.01, changed) Then
            If Math.Abs(topSpliceHeight) > 0.01 Then
                AddWarning("", column.Id.IntegerValue, "Set column splice location due to missing column level parameters")
                Exit Sub
            End If
        End If

        ''log the change in length of this element
        If logIt And changed Then LogChange("Changed Column top splice location", column.Id, "")

        Exit Sub
    End Sub

    ''' <summary>
    ''' Sets the matetial parameter of a family instance.
    ''' </summary>
    ''' <param name="member">The family instance</param>
    ''' <param name="matName">THe name of the material in the ZENLELIX database</param>
    ''' <param name="logIt">True to log the change</param>
    Private Sub SetFamilyInstanceMaterial(ByVal member As FamilyInstance, ByVal matName As String, ByVal logIt As Boolean)
        If Not String.IsNullOrEmpty(matName) Then
            ' A material name that is not in the map leaves the member's material unchanged and
            ' logs nothing.
            If Not m_materialsMap.ContainsKey(matName) Then Exit Sub

            Dim id = m_materialsMap(matName).Id()
            If id = ElementId.InvalidElementId Then Exit Sub

            Dim changed As Boolean = False
            ' The built-in structural material parameter takes priority. Without it, every
            ' material-group parameter of material type gets the same id, and so does any
            ' parameter named "Column Material" or "Beam Material".
            Dim matParam As Parameter = member.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM)
            If matParam IsNot Nothing Then
                RevitDBUtils.SetIdParameter(matParam, id, changed)
                If logIt And changed Then LogChange("Changed Member material ", member.Id, "to " & matName)
            Else
                For Each p As Parameter In member.Parameters
                    Dim aName = p.Definition.Name
                    Dim def = p.Definition
                    If p.StorageType = StorageType.ElementId _
                            AndAlso def.ParameterGroup = BuiltInParameterGroup.PG_MATERIALS _
                            AndAlso def.ParameterType = ParameterType.Material Then
                        RevitDBUtils.SetIdParameter(p, id, changed)
                        If logIt And changed Then LogChange("Changed Member material ", member.Id, "to " & matName)
                    ElseIf (aName = "Column Material") Or (aName = "Beam Material") Then
                        RevitDBUtils.SetIdParameter(p, id, changed)
                        If logIt And changed Then LogChange("Changed Member material ", member.Id, "to " & matName)
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Used by SAP UPDATE command ONLY: Change a column section: within a family change its symbol type : load family if it is not in the currennt project
    ''' </summary>
    ''' <param name="col">The column instance to be modified</param>
    ''' <param name="ZENLELIXSectionName">The column section name in the ZENLELIX model</param>
    ''' <remarks></remarks>
    Private Sub SetOneColumnSection(col As FamilyInstance, ZENLELIXSectionName As String)
        ' A section without a selected Revit type leaves the column unchanged and logs nothing.
        If Not SelectedColumnTypes.ContainsKey(ZENLELIXSectionName) Then Exit Sub

        Dim pair = SelectedColumnTypes(ZENLELIXSectionName)
        Dim nextType As FamilySymbol
        nextType = Nothing

        Dim thisFamilyTypeName = col.Symbol.Name
        ' A type already in the project is reused. It is assigned only when the family name or the
        ' type name differs, compared without regard to case.
        If ProjectColumnFamilyTypes.ContainsKey(pair) AndAlso ProjectColumnFamilyTypes(pair) IsNot Nothing Then
            nextType = ProjectColumnFamilyTypes(pair)
            If Not String.Compare(col.Symbol.FamilyName, nextType.FamilyName, True) = 0 _
                Or Not String.Compare(thisFamilyTypeName, nextType.Name, True) = 0 Then
                col.Symbol = nextType
                LogChange("Changed Column section", col.Id, "from " & thisFamilyTypeName & " to " & ZENLELIXSectionName)
            End If
        Else
            ' When no project type is mapped, the family is loaded first and the type is then
            ' looked up by family and type name.
            If LoadFamilyNameForColumn(pair.fName, pair.tName) Then
                nextType = FindIfSectionExistsInProject(pair.fName, pair.tName, eFRAME.Column)
                If nextType IsNot Nothing Then
                    col.Symbol = nextType
                    LogChange("Changed Column section", col.Id, "from " & thisFamilyTypeName & " to " & ZENLELIXSectionName)
                Else
                    AddWarning("'" & Trim(pair.tName) & "' unavailable in the Revit Structure database.", col.Id.IntegerValue, "update column type")
                End If
            Else
                AddWarning("'" & Trim(pair.tName) & "' unavailable in the Revit Structure database.", col.Id.IntegerValue, "update column type")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used by SAP UPDATE command only: Change a beam section: within a family change its symbol type : load family if it is not in the currennt project
    ''' </summary>
    ''' <param name="beam"></param>
    ''' <param name="ZENLELIXSectionName"></param>
    ''' <param name="isPrecastSlab"></param>
    ''' <remarks></remarks>
    Private Sub SetOneBeamSection(beam As FamilyInstance, ZENLELIXSectionName As String,
                                  isPrecastSlab As Boolean)
        Dim pair As New PairStrings("", "")

        'if missing return
        If isPrecastSlab And SelectedPrecastSlabBeamTypes IsNot Nothing Then
            If Not SelectedPrecastSlabBeamTypes.ContainsKey(ZENLELIXSectionName) Then Exit Sub
            pair = SelectedPrecastSlabBeamTypes(ZENLELIXSectionName)
        Else
            If Not SelectedBeamTypes.ContainsKey(ZENLELIXSectionName) Then Exit Sub
            pair = SelectedBeamTypes(ZENLELIXSectionName)
        End If
        Dim nextType As FamilySymbol
        nextType = Nothing
        Dim thisFamilyTypeName = beam.Symbol.Name
        If ProjectFramingFamilyTypes.ContainsKey(pair) AndAlso ProjectFramingFamilyTypes(pair) IsNot Nothing Then
            nextType = ProjectFramingFamilyTypes(pair)
            If (Not String.Compare(beam.Symbol.FamilyName, nextType.FamilyName, True) = 0) _
            Or (Not String.Compare(thisFamilyTypeName, nextType.Name, True) = 0) Then
                beam.Symbol = nextType
                LogChange("Changed Beam section", beam.Id, "from " & thisFamilyTypeName & " to " & ZENLELIXSectionName)
            End If
        Else
            If LoadFamilyNameForBeam(pair.fName, pair.tName) Then
                nextType = FindIfSectionExistsInProject(pair.fName, pair.tName, eFRAME.Beam)
                If nextType IsNot Nothing Then
                    beam.Symbol = nextType
                    LogChange("Changed Beam section", beam.Id, "from " & thisFamilyTypeName & " to " & ZENLELIXSectionName)
                Else
                    AddWarning("'" & Trim(ZENLELIXSectionName) & "' unavailable in the Revit Structure database", 0, "update beam type")
                End If
            Else
                AddWarning("'" & Trim(ZENLELIXSectionName) & "' unavailable in the Revit Structure database", 0, "update beam type")
            End If
        End If
    End Sub

    ''' <summary>
    ''' THis function changes the type of a brace.
    ''' </summary>
    ''' <param name="brace">The brace that is modified </param>
    ''' <param name="ZENLELIXSectionName">The section name of the new type</param>
    ''' <remarks></remarks>
    Private Sub SetOneBraceSection(brace As FamilyInstance, ZENLELIXSectionName As String)

        'if missing return
        If Not SelectedBraceTypes.ContainsKey(ZENLELIXSectionName) Then Exit Sub
        Dim pair = SelectedBraceTypes(ZENLELIXSectionName)

        Dim nextType As FamilySymbol
        nextType = Nothing

        ' The old type name is captured before the symbol changes, so the log can show what it was
        ' changed from.
        Dim thisFamilyTypeName = brace.Symbol.Name
        If ProjectFramingFamilyTypes.ContainsKey(pair) AndAlso ProjectFramingFamilyTypes(pair) IsNot Nothing Then
            nextType = ProjectFramingFamilyTypes(pair)
            If (Not String.Compare(brace.Symbol.FamilyName, nextType.FamilyName, True) = 0) _
                Or (Not String.Compare(brace.Symbol.Name, nextType.Name, True) = 0) Then
                brace.Symbol = nextType
                LogChange("Changed Brace section", brace.Id, "from " & thisFamilyTypeName & " to " & ZENLELIXSectionName)
            End If
        Else
            If LoadFamilyNameForBeam(pair.fName, pair.tName) Then
                nextType = FindIfSectionExistsInProject(pair.fName, pair.tName, eFRAME.Brace)
                If nextType IsNot Nothing Then
                    brace.Symbol = nextType
                    LogChange("Changed Brace section", brace.Id, "from " & thisFamilyTypeName & " to " & ZENLELIXSectionName)
                Else
                    AddWarning("'" & Trim(ZENLELIXSectionName) & "'  unavailable in the Revit Structure database", 0, "update brace type")
                End If
            Else
                AddWarning("'" & Trim(ZENLELIXSectionName) & " unvailable in the Revit Structure database.", 0, "update brace type")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Revit Location Point rotation angle: postive = counter-clockwise (degrees)
    ''' Revit Plan view rotation angle: 0.0 corresponds to x pointing toward the right side of the view (degrees)
    ''' Revit Cross Section rotation: 0.0 corresponds to x pointing to the right side of the view (degrees)
    ''' </summary>
    ''' <param name="angle">rotation angle is degrees</param>
    ''' <remarks></remarks>
    Private Sub RotateVerticalColumn(ByRef column As FamilyInstance, point As XYZ, angle As Double,
                                            currentRotation As Double, logIt As Boolean)
        'rotate about the vertical axis from current orientation to angle
        Dim dRot As Double = angle - currentRotation
        Dim epsilon = 0.0001
        ' dRot is in radians, as the degree conversion for the log shows. A change within 0.0001
        ' of zero or of a full turn is skipped. For example, angle 2π with currentRotation 0 gives
        ' dRot 2π, so the column is not rotated.
        If (Math.Abs(dRot) <= epsilon) Or (Math.Abs(dRot - 2 * Math.PI) <= epsilon) Or (Math.Abs(dRot + 2 * Math.PI) <= epsilon) Then Exit Sub

        Dim z As Double = 1.0
        Dim axis As New XYZ(0, 0, z)
        ' The axis is an unbound vertical line through the given point, so the column turns about
        ' that point in plan.
        Dim axisLine As Line = Line.CreateUnbound(point, axis)

        ' Only point-based columns can be rotated about a vertical axis here. Slanted columns are
        ' rotated with SetFramingMemberRotation.
        If column Is Nothing OrElse Not TypeOf column.Location Is LocationPoint Then
            AddWarning("location point not found", column.Id.IntegerValue, "rotate column")
            Exit Sub
        End If
        Dim loc = DirectCast(column.Location, LocationPoint)

        Dim bSuccess = loc.Rotate(axisLine, dRot)
        If bSuccess = False Then
            AddWarning("", column.Id.IntegerValue, "rotate column")
            Exit Sub
        Else
            If logIt Then
                ' For example, dRot = π/2 is logged as 90.
                Dim dRotdeg = dRot * 180.0 / Math.PI
                If logIt Then LogChange("Rotated Column", column.Id, "by " & dRotdeg.ToString())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set the beam camber and or the beam studs.
    ''' </summary>
    ''' <param name="beam">The beam.</param>
    ''' <param name="csiline">The beam end reactions and studs from ZENLELIX</param>
    ''' <param name="logIt">True to log the changes</param>
    ''' <remarks></remarks>
    Private Sub SetBeamCamberAndStuds(beam As FamilyInstance, csiline As rvtLines, logIt As Boolean)

        Dim currentCat = beam.Category
        Dim catval As Integer = currentCat.Id.IntegerValue
        ' Elements outside the structural framing category are left untouched.
        If catval <> CInt(BuiltInCategory.OST_StructuralFraming) Then Exit Sub

        Dim zenlelixCamber As String = ""
        ' A camber of zero or less gives an empty string. Writing it clears any existing camber.
        If csiline.CamberSize > 0 Then zenlelixCamber = "C=" & ZenleLixXRevitStrings.ConvertToArchitectUnits(csiline.CamberSize)

        Dim changed As Boolean = False

        Dim camberParam As BuiltInParameter = BuiltInParameter.STRUCTURAL_CAMBER
        RevitDBUtils.SetStringParameter(beam, camberParam, zenlelixCamber, changed)

        'log the change in camber
        If logIt And changed Then
            ' A cleared value is logged as two quote characters, so the log shows it was emptied.
            Dim s As String = If(String.IsNullOrEmpty(zenlelixCamber), """""", zenlelixCamber)
            LogChange("Changed Beam camber", beam.Id, "to " & s)
        End If

        Dim newStudValue As String = ""
        ' For example, 12 studs are written as "(12)". Zero or fewer studs clear the parameter.
        If csiline.NumberOfstuds > 0 Then newStudValue = "(" & csiline.NumberOfstuds.ToString() & ")"

        Dim studsChanged As Boolean
        Dim studtParam As BuiltInParameter = BuiltInParameter.STRUCTURAL_NUMBER_OF_STUDS
        RevitDBUtils.SetStringParameter(beam, studtParam, newStudValue, studsChanged)

        'log the change in the number of studs
        If logIt And studsChanged Then
            Dim s As String = If(String.IsNullOrEmpty(newStudValue), """""", newStudValue)
            LogChange("Changed Beam shear studs", beam.Id, "to " & s)
        End If

        'Set the punching shear reactions if they exist
        Dim strVal = If(csiline.MaximumShearI = 0, "", csiline.MaximumShearI.ToString("F1"))
        Dim changedI As Boolean
        RevitDBUtils.AssignStringSharedParameter(beam, "Start Max. Shear Reaction", strVal, changedI)

        strVal = If(csiline.MaximumShearJ = 0, "", csiline.MaximumShearJ.ToString("F1"))
        Dim changedJ As Boolean
        RevitDBUtils.AssignStringSharedParameter(beam, "End Max. Shear Reaction", strVal, changedJ)

        'log the change in the end reactions
        If logIt And (changedI Or changedJ) Then LogChange("Changed Beam end reactions", beam.Id, "")

        Exit Sub
    End Sub

    ''' <summary>
    ''' Fix the ElementIds array and eliminate identical ids
    ''' </summary>
    ''' <param name="idNos">elements ids read from ZenleLix</param>
    ''' <param name="unpin"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeListOfElementIds(idNos As IEnumerable(Of ElementId), Optional unpin As Boolean = True) As List(Of ElementId)
        Dim info As New List(Of ElementId)
        ' A Nothing input gives an empty list.
        If idNos Is Nothing Then Return info
        'SORT THE ARRAY AND ELIMINATE DUPLICATES
        Dim setInfo As SortedSet(Of Integer) = New SortedSet(Of Integer)
        For Each id In idNos
            ' An exception for one id is swallowed and that id is left out. The rest of the list
            ' is still processed.
            Try
                ' A duplicate is skipped before the document lookup, so each element is looked up
                ' and unpinned only once.
                If setInfo.Contains(id.IntegerValue) Then Continue For
                Dim elem = pApplication.ActiveUIDocument.Document.GetElement(id)
                ' Ids with no element in the active document are dropped from the result.
                If elem Is Nothing Then Continue For
                ' Unpinning is a side effect on the document for every element that is kept.
                If unpin AndAlso elem.Pinned = True Then elem.Pinned = False
                setInfo.Add(id.IntegerValue)
            Catch ex As Exception

            End Try
        Next
        For Each ii In setInfo
            ' Ids are rebuilt from their integer values in sorted order.
            info.Add(New ElementId(ii))
        Next
        Return info
    End Function

#End Region

End Module
