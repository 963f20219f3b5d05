Imports REX.ContentGenerator
Imports REX.ContentGenerator.Families
Imports REX.ContentGenerator.Converters
Imports REX.ContentGenerator.REXGeneratorCallback
Imports SentinelRMSCore.AndysASCII
Imports System.Xml
Imports System.Environment
Imports System.Text
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.Creation
Imports REX.ContentGenerator.Utility
Imports ZenteVel.modImport
Imports ZenteVel.modExportToXMLtypes

Partial Module modExport
    'revit project line data

#Region "Export the Structural System"
    ''' <summary>
    ''' Returns False for a null instance, a missing analytical model, missing points or any
    ''' exception during export. Only a True return updates the progress line.
    ''' </summary>
    Private Function ExportOneFrameModel(ByVal familyInstance As FamilyInstance) As Boolean
        Dim frameS As Integer, frameE As Integer 'first and last frame numbers for a multi-segment frame member
        If familyInstance Is Nothing Then Return False
        Dim analyticalMember As AnalyticalModel = familyInstance.GetAnalyticalModel
        If analyticalMember Is Nothing Then Return False
        modXMLWriter.XMLMainElementAdd("Frame", "5", 0, Nothing, Nothing) 'opening element<frames>
        Try
            Dim famInstPoints As List(Of XYZ) = Nothing
            Dim arcNo As Integer = 0
            famInstPoints = GetFamilyInstancePoints(analyticalMember, arcNo)
            If famInstPoints Is Nothing Then
                modLogFile.AddWarning("analytical model points cannot be retrieved", familyInstance.Id.IntegerValue, "export frame element")
                Return False
            End If
            ' One GUID string is read per member and repeated on every segment.
            Dim retString As String = RetrieveFrameMemberETABSGuids(familyInstance)
            Dim rotationAngle As Double = GetFramingMemberRotation(familyInstance)

            ' materialType starts as Generic. Only Metal changes which section path is taken
            ' below.
            Dim materialType As StructuralAssetClass = StructuralAssetClass.Generic
            Dim frameMaterial As Integer = ExportOneMaterialFromFamilyInstance(familyInstance, materialType)

            Dim frameFamilyType As REXFamilyType
            Dim analyticalMemberSectionType As StructuralType
            analyticalMemberSectionType = familyInstance.StructuralType

            'for each segment of the framing member, get the start and end points of the segment (i.e family instance point and next family instance point).
            For indexSegments As Integer = 1 To (famInstPoints.Count - 1)
                ' Each segment between consecutive points takes the next slot, so N points give
                ' N-1 lines. The counter is raised before use, so the first line lands at index 1.
                ' The array must already be large enough, since nothing here grows it.
                NumberRevitProjectLines = NumberRevitProjectLines + 1
                If indexSegments = 1 Then frameS = NumberRevitProjectLines 'first frame
                If indexSegments = (famInstPoints.Count - 1) Then frameE = NumberRevitProjectLines  'last frame
                SetRvtLineEndPoints(RevitProjectLines(NumberRevitProjectLines), famInstPoints(indexSegments - 1), famInstPoints(indexSegments), indexSegments = 1, indexSegments = famInstPoints.Count - 1)

                With RevitProjectLines(NumberRevitProjectLines)
                    .GUIDS.RevitGUID = familyInstance.UniqueId
                    .ID = familyInstance.Id.IntegerValue
                    .Name = familyInstance.Symbol.Name
                    .GUIDS.ETABSGUID = retString
                    .OrientationAngle = rotationAngle
                    ReDim .IR(6)
                    ' For a straight member arcNo stays 0, so this is 0. After an arc exported as
                    ' number 3 it is 300.
                    .IR(0) = 100 * arcNo

                    Dim sectionFamName As String = (RevitDBUtils.ImperialFamilyOrParameterName(UCASEX(familyInstance.Symbol.FamilyName)))
                    Dim retSectionType As List(Of String) = If(materialType = StructuralAssetClass.Metal, Nothing, IsKnownRevitSectionFamily(sectionFamName))

                    ' The first segment exports the section from the symbol. Later segments copy
                    ' it from frameS, which was set in the first pass, so every segment carries
                    ' the same section.
                    If materialType = StructuralAssetClass.Metal Or retSectionType IsNot Nothing Then
                        If indexSegments = 1 Then
                            ExportKnownFamilyTypesAsSectionAndAutoSections(familyInstance.Symbol, RevitProjectLines(NumberRevitProjectLines))
                        Else
                            modExport.DuplicateSectionAndAutoSections(RevitProjectLines(frameS), RevitProjectLines(NumberRevitProjectLines))
                        End If
                    Else
                        frameFamilyType = rexConverter.GetFamily(familyInstance, ECategoryType.SECTION_PARAM)
                        Dim rexParameters As REXFamilyType_ParamSection = TryCast(frameFamilyType, REXFamilyType_ParamSection)
                        Dim rexSection As REXSectionParamDescription = If(rexParameters Is Nothing, Nothing, rexParameters.Parameters)
                        ' When no section is found, Nothing here becomes the enum's default value,
                        ' which is then looked up in the exportable set like any other value.
                        Dim rexSectionType As ESectionType = If(rexSection Is Nothing, Nothing, rexSection.SectionType)

                        If IsExportableREXSectionShape(rexSectionType) Then
                            'if the revit section shape is directly supported in ZENLELIX... export the REX conversion. There a few cases there though that are questionable in Revit but still OK with ZenleLix.
                            ExportFamilySectionParametersWithRexConverter(rexSection, familyInstance.Symbol.FamilyName, familyInstance.Symbol.Name, analyticalMemberSectionType, RevitProjectLines(NumberRevitProjectLines))
                        Else
                            'if the revit section shape is NOT directly supported in ZENLELIX, but is classified as structural framing... just export the name and parameters but hopefully the user can manually fix it in ETABS
                            With RevitProjectLines(NumberRevitProjectLines)
                                ' This keeps a single auto-section entry while reporting zero of
                                ' them, and the section carries only the family and type names.
                                ReDim .AutoSectionNames(0)
                                ReDim .AutoSections(0)
                                .NumberAutoSections = 0
                                .AutoSectionNames(0) = RevitDBUtils.ImperialFamilyOrParameterName(familyInstance.Symbol.FamilyName)
                                .Section.Name = familyInstance.Symbol.Name
                                .Section.Type = RevitDBUtils.ImperialFamilyOrParameterName(familyInstance.Symbol.FamilyName)
                                .Section.NumberParameters = 0
                                ReDim .Section.Parameters(0)
                                .Section.Parameters(0).Name = familyInstance.Symbol.FamilyName
                            End With
                        End If
                    End If

                    ' The material is set on every segment, whichever section path ran.
                    RevitProjectLines(NumberRevitProjectLines).Section.MatNo = frameMaterial

                    'set the references i.e.cardinal point, offset i,j,y,z
                    Dim offsetIy As Double = 0
                    Dim offsetIz As Double = 0
                    Dim offsetJy As Double = 0
                    Dim offsetJz As Double = 0
                    ' The cardinal point and offsets come from the whole instance, so every
                    ' segment receives the same values.
                    Dim cardinalPointVal As Integer = GetFrameCardinalPoint(familyInstance, offsetIz, offsetIy, offsetJz, offsetJy)

                    'sometimes when Revit can't import a family... it doesnt create an autosection so we need to create one when it is missing:
                    If RevitProjectLines(NumberRevitProjectLines).AutoSections Is Nothing Then ReDim RevitProjectLines(NumberRevitProjectLines).AutoSections(0)
                    ' ReDim without Preserve discards whatever parameters this auto-section
                    ' already held. Index 0 is left unset, and slots 1 to 5 are always rewritten.
                    With RevitProjectLines(NumberRevitProjectLines).AutoSections(0)
                        .NumberParameters = 5
                        ReDim .Parameters(5)
                        .Parameters(1).Name = "Cardinal Point"
                        .Parameters(1).LValue = cardinalPointVal
                        .Parameters(2).Name = "Offset I"
                        ' The z offsets go to "Offset I" and "Offset J", and the y offsets go to
                        ' "OffsetY I" and "OffsetY J".
                        .Parameters(2).DValue = offsetIz
                        .Parameters(3).Name = "Offset J"
                        .Parameters(3).DValue = offsetJz
                        .Parameters(4).Name = "OffsetY I"
                        .Parameters(4).DValue = offsetIy
                        .Parameters(5).Name = "OffsetY J"
                        .Parameters(5).DValue = offsetJy
                    End With
                End With
            Next

            'If the framing member is a beam export its camber size, if the framing member is a beam export its number of studs.
            If frameS = frameE Then
                ' Camber and stud count are read only when the member produced a single line. Val
                ' takes the leading numeric part of the text and gives 0 when there is none.
                Dim param As Parameter = familyInstance.get_Parameter(CType(-1001530, BuiltInParameter))
                If param IsNot Nothing Then RevitProjectLines(frameS).CamberSize = Val(param.AsString)
                param = familyInstance.get_Parameter(CType(-1001529, BuiltInParameter))
                If param IsNot Nothing Then RevitProjectLines(frameS).NumberOfstuds = Val(param.AsString)
            End If

            'Export the releases and end points releases from the analytical model
            If analyticalMemberSectionType = StructuralType.Column Then
                ' Columns put bottom releases on the first line and top releases on the last.
                ' Beams and braces use start and end. Other structural types get no releases.
                GetColumnBottomReleases(analyticalMember, RevitProjectLines(frameS).IR)
                GetColumnTopReleases(analyticalMember, RevitProjectLines(frameE).IR)
            ElseIf analyticalMemberSectionType = StructuralType.Brace Or analyticalMemberSectionType = StructuralType.Beam Then
                GetStartFrameReleases(analyticalMember, RevitProjectLines(frameS).IR)
                GetEndFrameReleases(analyticalMember, RevitProjectLines(frameE).IR)
            End If

            'ZenleLix XML rigid links are currently modeled as separate rigid link frames at the start and end... - not sure if this works even in a model that was originally exported with older files
            'ETABS XML rigid links are modeled as individual Line Types attached to the start or end of Axial/ Flexural members. This should now work for new and old model files (with or without ZenleLix-link frames on the end
            'Check for rigid frames for start node (of the multiple frame member)
            Dim retStartRigidLink As Boolean = False
            Dim startRigidLinkExportSuccess As Boolean = False

            Dim startRigidLinkFamInstCurve As IList(Of Curve) = analyticalMember.GetCurves(AnalyticalCurveType.RigidLinkHead)
            If startRigidLinkFamInstCurve IsNot Nothing Then
                ' A head link is exported only when exactly one curve is returned.
                retStartRigidLink = startRigidLinkFamInstCurve.Count = 1
                If retStartRigidLink Then startRigidLinkExportSuccess = ExportStartRigidLink(RevitProjectLines(frameS), startRigidLinkFamInstCurve(0))
            End If

            'Check for rigid frames for end node (of the multiple frame member)
            Dim retEndRigidLink As Boolean = False
            Dim endRigidLinkExportSuccess As Boolean = False
            Dim endRigidLinkFamInstCurve As IList(Of Curve) = analyticalMember.GetCurves(AnalyticalCurveType.RigidLinkTail)
            If endRigidLinkFamInstCurve IsNot Nothing Then
                retEndRigidLink = endRigidLinkFamInstCurve.Count = 1
                If retEndRigidLink Then endRigidLinkExportSuccess = ExportEndRigidLink(RevitProjectLines(frameE), endRigidLinkFamInstCurve(0))
            End If

            'if we have already exported both rigid links using the old algorithm, no need to export end rigids again
            Dim rigidLines As IList(Of Curve) = analyticalMember.GetCurves(CType(6, AnalyticalCurveType))
            ' When exactly two of these curves come back, the first is taken as the start link and
            ' the second as the end link. Each is used only for a side that the head or tail pass
            ' did not already export.
            If rigidLines.Count = 2 Then
                If Not startRigidLinkExportSuccess Then startRigidLinkExportSuccess = ExportStartRigidLink(RevitProjectLines(frameS), rigidLines(0))
                If Not endRigidLinkExportSuccess Then endRigidLinkExportSuccess = ExportEndRigidLink(RevitProjectLines(frameE), rigidLines(1))
            End If
        Catch ex As Exception
            ' Any exception logs a warning and returns False, but lines already written for
            ' earlier segments stay in the array and the counter is not rolled back.
            modLogFile.AddWarning(ex.Message, familyInstance.Id.IntegerValue, "export framing member")
            Return False
        End Try

        ' The count goes up once per segment, not once per member, so a multi-segment member can
        ' step past a multiple of 5 without a refresh. For example, 4 then 6 never shows 5.
        ' lstActivity must already hold at least five items.
        If NumberRevitProjectLines = 1 Or NumberRevitProjectLines Mod 5 = 0 Or NumberRevitProjectLines = MaxRevitLines Then
            modImport.sForm.lstActivity.Items(4) = "  Total Frames Processed...(" & Trim(Str(NumberRevitProjectLines)) & "/" & Trim(Str(MaxRevitLines)) & ")"
            modImport.sForm.lstActivity.Refresh()
        End If
        Return True
    End Function

    ''' <summary>
    ''' given an analytical model, returns a list of points... taking into account arcs or single lines
    ''' for beams and columns, this will return 2 points
    ''' for spline beams, the will return a set of points
    ''' for arcs, this will return some set of points
    ''' </summary>
    ''' <param name="model"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFamilyInstancePoints(ByVal model As AnalyticalModel, ByRef arcNo As Integer) As List(Of XYZ)
        ' Multiple active curves without a single raw arc are tessellated and concatenated. A
        ' single line gives its two end points, a single raw arc gives its tessellation, and
        ' anything else gives the tessellation of the first active curve.
        If model Is Nothing Then Return Nothing
        Dim activeCurves As IList(Of Curve) = model.GetCurves(AnalyticalCurveType.ActiveCurves)
        If activeCurves Is Nothing OrElse activeCurves.Count = 0 Then Return Nothing
        Dim arcFamInstCurve As IList(Of Curve) = model.GetCurves(AnalyticalCurveType.RawCurves)
        ' An arc is recognised only when there is exactly one raw curve and it is an Arc. Several
        ' raw curves are never treated as an arc.
        Dim retArc As Boolean = If(arcFamInstCurve Is Nothing OrElse arcFamInstCurve.Count <> 1 OrElse Not TypeOf arcFamInstCurve(0) Is Arc, False, True)
        Dim retPoints As List(Of XYZ)

        'for spline splices, I need to create a list of points from all the curves
        If activeCurves.Count > 1 And Not retArc Then
            retPoints = New List(Of XYZ)
            For Each item As Curve In activeCurves
                ' Tessellate includes each curve's end points, so where two curves meet the shared
                ' point is added only once.
                For Each pt As XYZ In item.Tessellate
                    If retPoints.Count = 0 OrElse Not retPoints(retPoints.Count - 1).IsAlmostEqualTo(pt) Then retPoints.Add(pt)
                Next
            Next
            Return retPoints
        End If
        'for most regular framing members, we will get 1 linear curve... without arcs
        'revit uses the analytical model curves and rigid link curves to... in a way... "fit" arcs to beams, columns and braces in the analytical model.
        'in this program, I am mashing a Line with Rigid Links and Arcs, into one line, but we need to grab them seperately fromt he analytical model using arcFamInstCurve
        Dim retCurve As Curve = activeCurves(0)
        If TypeOf retCurve Is Line And Not retArc Then 'for a frame that is just a straight line- no arcs
            'return a set of points for just a straight line. (unless it is a spline)
            Dim pt1 As XYZ = retCurve.GetEndPoint(0)
            Dim pt2 As XYZ = retCurve.GetEndPoint(1)
            Dim retListPoints As New List(Of XYZ)
            retListPoints.Add(pt1)
            retListPoints.Add(pt2)
            Return retListPoints
        ElseIf retArc Then
            retPoints = New List(Of XYZ)(arcFamInstCurve(0).Tessellate)

            'ZenleLix cannot directly import arcs, but it can apparently use them
            'so, if this line is an arc, export it to ETABS and then we should have a # we can look and refer to from the other framing members
            Dim exArc As Arc = TryCast(arcFamInstCurve(0), Arc)
            ' Every call for an arc member exports the arc again and hands its number back through
            ' arcNo.
            arcNo = ExportOneArc(exArc)
            Return retPoints
        End If

        'regular lines... just return endpoints
        Return New List(Of XYZ)(retCurve.Tessellate)
    End Function

    'new method for retrieving both Framing and Column Guids from Extensible Storage
    Private Function RetrieveFrameMemberETABSGuids(ByVal f As FamilyInstance) As String
        If f Is Nothing Then Return ""
        Try
            Dim retSchema As ExtensibleStorage.Schema = ZenteVel.RevitDBUtils.GetZenleLixXRevit2013GuidSchema(False)
            Dim retEntity As ExtensibleStorage.Entity = If(retSchema IsNot Nothing, f.GetEntity(retSchema), Nothing)
            ' An entity whose Schema is Nothing holds no stored data, so the older lookup is used,
            ' just as when the schema itself is missing.
            If retEntity Is Nothing OrElse retEntity.Schema Is Nothing Then
                Return RetrieveETABSGUID(f)
            End If
            ' The GUIDs are joined with commas, so ["a","b"] gives "a,b" and an empty list gives
            ' "".
            Dim guidsField As ExtensibleStorage.Field = retSchema.GetField("ETABSGuids")
            Dim guids As IList(Of String) = retEntity.Get(Of IList(Of String))(guidsField)
            'return the GUIDs separated by commas
            Dim retBuilder As New System.Text.StringBuilder
            Dim counter As Integer = 0
            For Each guidText As String In guids
                If counter > 0 Then retBuilder.Append(","c)
                retBuilder.Append(guidText)
                counter += 1
            Next
            Return retBuilder.ToString
        Catch ex As Exception
            ' Any failure reading extensible storage falls back to the older lookup instead of
            ' failing the export.
            Return RetrieveETABSGUID(f)
        End Try
    End Function

    ''' <summary>
    ''' The older lookup of an element's ETABS GUID: the "ETABS GUID" shared parameter that the
    ''' import commands write on members, walls, floors and grids. "" when the element has none.
    ''' </summary>
    Private Function RetrieveETABSGUID(ByVal elem As Element) As String
        Dim etabsGuid As String = ""
        RevitDBUtils.GetStringParameter(elem, "ETABS GUID", etabsGuid)
        Return If(etabsGuid, "")
    End Function

    'sub SetRvtLineEndPoints
    '---------------------------------------------------------------------------------------
    ' a sub for setting end point values within the RvtLines type
    ' isStart and isEnd are used so that when autostub and autoslab filters dont affect the line at the end points
    '---------------------------------------------------------------------------------------
    Private Sub SetRvtLineEndPoints(ByRef rline As modVer3.rvtLines, ByVal pt1 As XYZ, ByVal pt2 As XYZ, ByVal isStart As Boolean, ByVal isEnd As Boolean)
        ' Coordinates are copied as Revit returns them, in internal units.
        With rline
            .x1 = pt1.X
            .y1 = pt1.Y
            .z1 = pt1.Z
            .x2 = pt2.X
            .Y2 = pt2.Y
            .z2 = pt2.Z
        End With
    End Sub

    ''' <summary>
    ''' Gets the angle in radians for one framing member
    ''' </summary>
    ''' <param name="famInstance"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFramingMemberRotation(ByVal famInstance As FamilyInstance) As Double
        ' Precedence runs from the location point rotation, to the built-in angle parameter, to
        ' the named angle parameter (the Chinese UI uses the resource string), to the last
        ' built-in parameter. The first one found wins.
        If TypeOf famInstance.Location Is LocationPoint Then
            'ideally, if the framing object point is the left, then there is a location point with an angle
            Dim loc As LocationPoint = CType(famInstance.Location, LocationPoint)
            Return loc.Rotation
        'in our generic families, we may have an angle parameter
        ElseIf famInstance.get_Parameter(CType(-1001586, BuiltInParameter)) IsNot Nothing Then
            Return famInstance.get_Parameter(CType(-1001586, BuiltInParameter)).AsDouble
        ElseIf famInstance.LookupParameter(If(CurrentRevitLanguage = LanguageType.Chinese_Simplified, My.Resources.strAngle, strAngle)) IsNot Nothing Then
            'if this is not available, we may have an instance parameter with angle. or a built in one which needs to be localized
            Return famInstance.LookupParameter(If(CurrentRevitLanguage = LanguageType.Chinese_Simplified, My.Resources.strAngle, strAngle)).AsDouble
        ElseIf famInstance.get_Parameter(CType(-1001573, BuiltInParameter)) IsNot Nothing Then
            'for slabs
            Return famInstance.get_Parameter(CType(-1001573, BuiltInParameter)).AsDouble
        End If
        ' With none of these present the member is treated as unrotated.
        Return 0
    End Function

    ''' <summary>
    ''' The name must already be uppercased and passed through ImperialFamilyOrParameterName to
    ''' match these labels. Unknown names return Nothing and send the caller down the REX converter
    ''' path.
    ''' </summary>
    Private Function IsKnownRevitSectionFamily(ByVal sectiontype As String) As List(Of String)
        'these built-in revit steel shapes are currently mapped in the converter... 
        'so we are getting and exporting the proper paraeters in ETABS
        Select Case sectiontype
            ' An empty list still counts as known, because the caller only tests for Nothing. If a
            ' parameter-list field is still Nothing, a listed family falls through to the REX path
            ' as if it were unknown.
            Case "C-CHANNEL-COLUMN", "DOUBLE C-CHANNEL-COLUMN", "HP-BEARING PILE-COLUMN", "HSS-HOLLOW STRUCTURAL SECTION-COLUMN", "HSS-ROUND HOLLOW STRUCTURAL SECTION-COLUMN", "L-ANGLE-COLUMN", "M-MISCELLANEOUS WIDE FLANGE-COLUMN", "PIPE-COLUMN", "WRF-WELDED REDUCED FLANGE-COLUMN", "WWF-WELDED WIDE FLANGE-COLUMN", "W-WIDE FLANGE-COLUMN"
                Return New List(Of String)
            Case "CONCRETE-RECTANGULAR-COLUMN"
                Return RectangularSectionParameters
            Case "CONCRETE-ROUND-COLUMN", "CONCRETE-SQUARE-COLUMN", "PRECAST-SQUARE COLUMN"
                Return SquareOrRoundSectionParameters
            Case "PRECAST-RECTANGULAR COLUMN", "PRECAST-RECTANGULAR COLUMN WITH BEARING", "PRECAST-RECTANGULAR COLUMN WITH CONE-SHAPED FORK BEARING", "PRECAST-RECTANGULAR COLUMN WITH CORBELS", "PRECAST-RECTANGULAR COLUMN WITH MULTI LAYER CORBELS", "PRECAST-RECTANGULAR COLUMN WITH RECTANGULAR FORK BEARING"
                Return PrecastRectangularSectionParameters
                'square bars are ignored
            Case "ROUND BAR"
                Return RoundBarSectionParameters
            Case "PLATE"
                Return PlateSectionParameters
                'ignore the shape information for the followings - from beam and wood cases
            Case "CONCRETE-RECTANGULAR BEAM", "PAN JOIST"
                Return RectangularSectionParameters
            Case "PRECAST-RECTANGULAR BEAM"
                Return PrecastRectangularSectionParameters
            Case "PRECAST-RECTANGULAR BEAM WITH CUT END"
                Return PrecastRectangularCutEndSectionParameters
            Case "PRECAST-SINGLE TEE"
                Return PrecastSingleTeeParameters
            Case "PRECAST-INVERTED TEE", "PRECAST-L SHAPED BEAM"
                Return PrecastLShapedTeeOrInvertedTeeParameters
            Case "PRECAST-DOUBLE TEE"
                Return PrecastDoubleTeeParameters
            Case "PRECAST-CONCRETE DOUBLE TEES"
                Return PrecastDoubleTeesParameters
            Case "PRECAST-SOLID FLAT SLAB"
                Return PrecastSlabParameters
            Case "DIMENSION LUMBER-COLUMN", "GLULAM-SOUTHERN PINE-COLUMN", "GLULAM-WESTERN SPECIES-COLUMN", "PSL-PARALLEL STRAND LUMBER-COLUMN", "TIMBER-COLUMN"
                Return PlateSectionParameters
            Case "DIMENSION LUMBER", "GLULAM-SOUTHERN PINE", "GLULAM-WESTERN SPECIES", "LVL-LAMINATED VENEER LUMBER", "TIMBER", "PLYWOOD WEB JOIST"
                Return RectangularWoodSectionParameters
            Case "OPEN WEB JOIST", "TJL WOOD OPEN WEB JOIST", "TJS WOOD OPEN WEB JOIST"
                Return WoodOpenJoistSectionParameters
            Case "BG JOIST GIRDER", "CASTELLATED BEAM", "C-CHANNEL", "CELLULAR BEAM", "DOUBLE C-CHANNEL", "G JOIST GIRDER", "HSS-HOLLOW STRUCTURAL SECTION", "HSS-ROUND STRUCTURAL TUBING", "K-SERIES BAR JOIST-ANGLE WEB", "K-SERIES BAR JOIST-ROD WEB", "L-ANGLE", "LH-SERIES BAR JOIST", "LL-DOUBLE ANGLE", "MC-MISCELLANEOUS CHANNEL", "M-MISCELLANEOUS WIDE FLANGE", "S-AMERICAN STANDARD", "MT-STRUCTURAL TEE", "ST-STRUCTURAL TEE", "VG JOIST GIRDER", "WT-STRUCTURAL TEE", "W-WIDE FLANGE"
                Return New List(Of String)
            Case Else
                'if we dont know what the section type is, degradation will occur nad we will import what we can from the REX Converter.
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' determines if the REX section type can be directly exported to ZenleLix
    ''' </summary>
    ''' <param name="rexsectionType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsExportableREXSectionShape(ByVal rexsectionType As ESectionType) As Boolean
        ' A Static local in a module is built once and then reused for every call.
        Static ExportableSectionTypes As New SortedSet(Of ESectionType) From {
            ESectionType.ST,
            ESectionType.HGR,
            ESectionType.Cone,
            ESectionType.NWTEE,
            ESectionType.NWTEEP,
            ESectionType.NWWIDE,
            ESectionType.SolidRound,
            ESectionType.C,
            ESectionType.SolidRect,
            ESectionType.Angle,
            ESectionType.WF
        }
        Return ExportableSectionTypes.Contains(rexsectionType)
    End Function
#End Region

End Module
