Option Explicit On
Option Strict On
Option Infer Off

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports REX.ContentGenerator
Imports REX.ContentGenerator.Families

Partial Module modExport

    Private Sub ExportKnownFamilyTypesAsSectionAndAutoSections(ByVal famSymbol As FamilySymbol, ByRef rLine As rvtLines)
        '------------------------------------------------------------------------
        ' This routine creates an AutoSearch list for a Revit known family and
        'exports family parameters for both sections in the AutoSearch list and
        ' the section assigned to the line.
        '------------------------------------------------------------------------

        Dim rvtDB As Document = pApplication.ActiveUIDocument.Document
        Dim famSym As Family = famSymbol.Family

        If (rvtDB Is Nothing Or famSym Is Nothing) Then Exit Sub

        Dim famSymIDS As ICollection(Of ElementId) = famSym.GetFamilySymbolIds
        Dim iCount As Integer = famSymIDS.Count

        ' VB array bounds are upper indices, so both arrays get iCount + 1 elements. Slot 0 holds
        ' the family name, slots 1 to iCount hold the types, and NumberAutoSections counts only
        ' the types.
        rLine.AutoSectionNames = New String(iCount) {}
        rLine.AutoSections = New rvtSection(iCount) {}
        rLine.NumberAutoSections = iCount

        rLine.AutoSectionNames(0) = RevitDBUtils.ImperialFamilyOrParameterName(famSym.Name)

        ' The upper-cased name serves both as the lookup key for the known-family parameter list
        ' and as the Type stored on every section.
        Dim revitFamilyName As String = RevitDBUtils.ImperialFamilyOrParameterName(UCASEX(famSym.Name))
        Dim revitParameterNameList As List(Of String) = IsKnownRevitSectionFamily(revitFamilyName)

        iCount = 1

        For Each s As ElementId In famSymIDS

            Dim e As Element = rvtDB.GetElement(s)
            Dim fs As FamilySymbol = TryCast(e, FamilySymbol)
            ' A skipped ID does not advance iCount. Any unfilled slots therefore collect at the
            ' end of the arrays, while NumberAutoSections still counts them.
            If fs Is Nothing Then
                Continue For
            End If

            rLine.AutoSectionNames(iCount) = Trim(fs.Name)

            rLine.AutoSections(iCount).Name = Trim(fs.Name)
            rLine.AutoSections(iCount).Type = revitFamilyName
            rLine.AutoSections(iCount).ID = fs.Id.IntegerValue


            ' Without a known parameter list the type is still listed with its name, type and ID,
            ' but with no dimensions.
            If (Not revitParameterNameList Is Nothing) Then
                ExportOneSectionParameters(rLine.AutoSections(iCount), revitParameterNameList, fs)
            End If

            ' The type whose name matches the line's own type also becomes the line's assigned
            ' section. If none matches, rLine.Section is left as it was.
            If Trim(fs.Name) = famSymbol.Name Then
                rLine.Section = rLine.AutoSections(iCount)
            End If
            iCount = iCount + 1

        Next

    End Sub

    Private Sub ExportUnKnownFamilyTypeAsSection(ByVal famSymbol As FamilySymbol, ByRef rLine As rvtLines)
        '------------------------------------------------------------------------
        ' This routine creates an AutoSearch list for an unknown Revit family and
        'exports type name and element id for the section assigned to a line.
        '------------------------------------------------------------------------

        ReDim rLine.AutoSectionNames(0)
        ReDim rLine.AutoSections(0)
        ' One slot with a count of zero means slot 0 holds the family name and no types follow it.
        ' Section gets only a name and an ID; its Type and parameters are not set here.
        rLine.NumberAutoSections = 0

        rLine.AutoSectionNames(0) = RevitDBUtils.ImperialFamilyOrParameterName(famSymbol.FamilyName)
        rLine.Section.Name = Trim(famSymbol.Name)
        rLine.Section.ID = famSymbol.Id.IntegerValue

    End Sub

    Private Sub DuplicateSectionAndAutoSections(ByVal rlineSource As rvtLines, ByRef rlineTarget As rvtLines)
        '------------------------------------------------------------------------
        ' This routine duplicates the autosearch list and selected section exported
        'for a known line and assigns it to an unknown line.
        '------------------------------------------------------------------------

        Dim i As Integer
        ' iMax is the type count, so the loop covers slots 0 to iMax inclusive: the family name
        ' plus every type. The source arrays must have at least iMax + 1 elements.
        Dim iMax As Integer = rlineSource.NumberAutoSections

        rlineTarget.NumberAutoSections = rlineSource.NumberAutoSections

        ReDim rlineTarget.AutoSectionNames(iMax)
        ReDim rlineTarget.AutoSections(iMax)

        For i = 0 To iMax
            rlineTarget.AutoSectionNames(i) = rlineSource.AutoSectionNames(i)
            rlineTarget.AutoSections(i) = rlineSource.AutoSections(i)
        Next

        rlineTarget.Section = rlineSource.Section

    End Sub

    ''' <summary>
    ''' This writes a single section to rLine from the converter's dimensions. Only cases that set a
    ''' parameter name list reach the export block, and every other path leaves rLine unchanged.
    ''' </summary>
    Private Sub ExportFamilySectionParametersWithRexConverter(ByVal rexparameters As REXSectionParamDescription,
                                                              ByVal famName As String,
                                                              ByVal symbolName As String,
                                                              ByVal strtype As StructuralType,
                                                              ByRef rLine As rvtLines)
        '------------------------------------------------------------------------
        ' This routine exports family parameters of a Revit family previously determined to 
        ' contain a read only structural section by the REX ContentGenerator Branch.  In addition,
        ' a valid name of a known REX section type, which might be the speified section type or
        ' a string return of the selected Case, must be returned.
        '------------------------------------------------------------------------

        Dim sectionTypeStr As String
        Dim sectionParameters As List(Of Double)
        Dim meterToFeetScaleFactor As Double
        Dim l_RevitParameterNameList As List(Of String)
        Dim secType As ESectionType
        Dim d As REXSectionParamDimensions

        secType = rexparameters.SectionType
        d = rexparameters.Dimensions


        sectionParameters = New List(Of Double)
        l_RevitParameterNameList = Nothing
        ' The factor equals the number of feet in one metre, and every dimension below is
        ' multiplied by it. A width of 0.3 becomes about 0.984.
        meterToFeetScaleFactor = OneMeterInFeet
        sectionTypeStr = ""

        Select Case secType

            Case ESectionType.SST_SteelBuiltUpIsection
                sectionParameters.Add(d.b * meterToFeetScaleFactor)
                ' The depth adds both flange thicknesses to d.h, so d.h is treated as the distance
                ' between the flanges. For h = 0.5 and tf = 0.02 the exported depth is 0.54 ×
                ' 3.2808, about 1.772.
                sectionParameters.Add((d.h + 2.0 * d.tf) * meterToFeetScaleFactor)
                sectionParameters.Add(d.tf * meterToFeetScaleFactor)
                sectionParameters.Add(d.tw * meterToFeetScaleFactor)
                l_RevitParameterNameList = SteelISectionParameters
                ' Every structural type other than Column, including Brace, gets the beam type
                ' name.
                If Not strtype = StructuralType.Column Then
                    sectionTypeStr = "W-WIDE FLANGE"
                Else
                    sectionTypeStr = "W-WIDE FLANGE-COLUMN"
                End If

            Case ESectionType.SST_SteelRoundBar
                ' Taking the larger of b and d yields a diameter whichever of the two the
                ' converter filled. With b = 0 and d = 0.3 the result is about 0.984.
                sectionParameters.Add(Math.Max(d.b * meterToFeetScaleFactor, d.d * meterToFeetScaleFactor))
                l_RevitParameterNameList = RoundBarSectionParameters
                sectionTypeStr = "ROUND BAR"

            Case ESectionType.SST_ReinforcedConcreteRoundColumn
                sectionParameters.Add(Math.Max(d.b * meterToFeetScaleFactor, d.d * meterToFeetScaleFactor))
                l_RevitParameterNameList = SquareOrRoundSectionParameters
                sectionTypeStr = "CONCRETE-ROUND-COLUMN"

            Case ESectionType.SST_SteelBuiltUpBoxSection, ESectionType.SST_CFTBoxSection
                sectionParameters.Add(d.b * meterToFeetScaleFactor)
                sectionParameters.Add((d.h + 2.0 * d.tf) * meterToFeetScaleFactor)
                sectionParameters.Add(d.tf * meterToFeetScaleFactor)
                sectionParameters.Add(d.tw * meterToFeetScaleFactor)
                l_RevitParameterNameList = SteelISectionParameters
                sectionTypeStr = "BUILT-UP-BOX"

            Case ESectionType.SST_RolledWideFlange
                sectionParameters.Add(d.b * meterToFeetScaleFactor)
                sectionParameters.Add((d.h + 2.0 * d.tf) * meterToFeetScaleFactor)
                sectionParameters.Add(d.tf * meterToFeetScaleFactor)
                sectionParameters.Add(d.tw * meterToFeetScaleFactor)
                l_RevitParameterNameList = SteelISectionParameters
                If Not strtype = StructuralType.Column Then
                    sectionTypeStr = "W-WIDE FLANGE"
                Else
                    sectionTypeStr = "W-WIDE FLANGE-COLUMN"
                End If

            Case ESectionType.SST_SteelBuiltUpUnsymmetricIsection
                sectionParameters.Add(d.b1 * meterToFeetScaleFactor)
                sectionParameters.Add(d.b2 * meterToFeetScaleFactor)
                sectionParameters.Add((d.h + d.tf1 + d.tf2) * meterToFeetScaleFactor)
                sectionParameters.Add(d.tf1 * meterToFeetScaleFactor)
                sectionParameters.Add(d.tf2 * meterToFeetScaleFactor)
                sectionParameters.Add(d.tw * meterToFeetScaleFactor)

            Case ESectionType.SST_ReinforcedConcreteLbeam
                ' For a column this branch adds nothing and no name list is set. The block below
                ' then writes nothing, and rLine keeps its earlier section data.
                If (strtype = StructuralType.Beam Or strtype = StructuralType.Brace) Then
                    sectionParameters.Add(d.b * meterToFeetScaleFactor)
                    sectionParameters.Add(d.h * meterToFeetScaleFactor)
                    ' The third and fourth values are the width less the web and the height less
                    ' the flange. For b = 0.4, tw = 0.15, h = 0.6 and tf = 0.2 they are 0.25 and
                    ' 0.4 before scaling.
                    sectionParameters.Add((d.b - d.tw) * meterToFeetScaleFactor)
                    sectionParameters.Add((d.h - d.tf) * meterToFeetScaleFactor)
                    l_RevitParameterNameList = PrecastLShapedTeeOrInvertedTeeParameters
                    sectionTypeStr = "PRECAST-L SHAPED BEAM"
                End If

            Case ESectionType.SST_ReinforcedConcreteRectangularSection
                sectionParameters.Add(d.b * meterToFeetScaleFactor)
                sectionParameters.Add(d.h * meterToFeetScaleFactor)
                l_RevitParameterNameList = RectangularSectionParameters
                If Not strtype = StructuralType.Column Then
                    sectionTypeStr = "CONCRETE-RECTANGULAR BEAM"
                Else
                    sectionTypeStr = "CONCRETE-RECTANGULAR-COLUMN"
                End If

            Case ESectionType.SST_HSSRectangularSection
                sectionParameters.Add(d.b * meterToFeetScaleFactor)
                sectionParameters.Add(d.h * meterToFeetScaleFactor)
                sectionParameters.Add(d.t * meterToFeetScaleFactor)
                l_RevitParameterNameList = RectangularTubeSectionParameters
                If Not strtype = StructuralType.Column Then
                    sectionTypeStr = "HSS-HOLLOW STRUCTURAL SECTION"
                Else
                    sectionTypeStr = "HSS-HOLLOW STRUCTURAL SECTION-COLUMN"
                End If


            Case ESectionType.SST_RexPrecastSingleTee
                If (strtype = StructuralType.Beam Or strtype = StructuralType.Brace) Then
                    sectionParameters.Add(d.b * meterToFeetScaleFactor)
                    sectionParameters.Add((d.h + d.tf) * meterToFeetScaleFactor)
                    sectionParameters.Add(d.tw * meterToFeetScaleFactor)
                    sectionParameters.Add(d.tf * meterToFeetScaleFactor)
                    sectionParameters.Add(d.tw * meterToFeetScaleFactor)
                    l_RevitParameterNameList = RexPrecastSingleTeeParameters
                    sectionTypeStr = "PRECAST-SINGLE TEE"
                End If

            Case ESectionType.SST_SteelRoundHssSection
                sectionParameters.Add(d.d * meterToFeetScaleFactor)
                sectionParameters.Add(d.t * meterToFeetScaleFactor)
                l_RevitParameterNameList = RoundTubeSectionParameters
                If Not strtype = StructuralType.Column Then
                    sectionTypeStr = "HSS-ROUND STRUCTURAL TUBING"
                Else
                    sectionTypeStr = "HSS-ROUND HOLLOW STRUCTURAL SECTION-COLUMN"
                End If

            ' Unsupported section types return before the block below, so rLine keeps whatever
            ' section data it already held.
            Case ESectionType.SST_SteelRoundSection
                Return

            Case ESectionType.SST_ReinforcedConcreteCustomRectangleSection
                Return

            Case ESectionType.SST_SteelDoubleAngle,
                  ESectionType.SST_SteelDoubleChannel,
                  ESectionType.SST_SteelSingleAngle,
                  ESectionType.SST_SteelSingleChannel,
                  ESectionType.SST_SteelTee,
                  ESectionType.SST_RexCfsSection
                Return

            Case Else
                Return

        End Select

        ' Values and names are paired by index. A count mismatch or an empty type name drops the
        ' whole export and leaves rLine unchanged.
        If (Not l_RevitParameterNameList Is Nothing) Then
            If Not sectionParameters.Count = l_RevitParameterNameList.Count Then Exit Sub
            If String.IsNullOrEmpty(sectionTypeStr) Then Exit Sub
            ' The autosearch list is cut to one slot holding the family name, with
            ' NumberAutoSections = 0. This is the same layout an unknown family gets.
            rLine.AutoSectionNames = New String(0) {}
            rLine.AutoSections = New rvtSection(0) {}
            rLine.NumberAutoSections = 0

            rLine.AutoSectionNames(0) = famName
            rLine.Section.Name = symbolName
            rLine.Section.Type = RevitDBUtils.ImperialFamilyOrParameterName(sectionTypeStr)
            rLine.Section.NumberParameters = l_RevitParameterNameList.Count
            ' ReDim sizes the array to NumberParameters + 1, and slot 0 is left unused. With four
            ' names the array has five elements and the values go in slots 1 to 4.
            ReDim rLine.Section.Parameters(rLine.Section.NumberParameters)

            For i As Integer = 0 To l_RevitParameterNameList.Count - 1
                rLine.Section.Parameters(i + 1).Name = l_RevitParameterNameList(i)
                rLine.Section.Parameters(i + 1).DValue = sectionParameters(i)
            Next

        End If

    End Sub

    Private Function ExportStartRigidLink(ByRef revitLine As rvtLines, ByVal rigidLink As Curve) As Boolean
        '--------------------------------------------------------------------------------------
        'This routine determines if a rigid link is a start rigid link or an end rigid link
        ' based on whether a rigid link end matches the line end or is close to a line end
        'and close the other rigid link end is closer to the other line end.
        'The routine returns the revitLine and rigidLink updated with either:
        '   a new start joint if the rigid link is the end rigid link
        '   a new end joint if the rigid link is the start rigid link
        '   unchanged if there is no matching rigidlink end or a rigid link end
        '   unchanged if both ends are closer to a line joint than the other
        'In addition
        '   updated showRigidLinkEnd if the show rigid Link end flag was true and both the 
        '       rigid linkend and the revitline end were changed
        '   updated alive, showRigidLinkEnd flags and directional cosines for 
        '       the rigid link end if the rigid link end was exported
        '   alive flag of the rigid link not exported
        ' The routine returns true for start rigid link exported and false for start rigid link exported
        '--------------------------------------------------------------------------------------


        Dim rlDistance As Double
        Dim revitlineDistance As Double

        ' check for rounding
        Dim tol As Double = 0.008333333333333333

        If (rigidLink Is Nothing) Then
            Return False
        End If

        Dim rigidLinkEndPoint0 As XYZ = rigidLink.GetEndPoint(0)
        Dim rigidLinkEndPoint1 As XYZ = rigidLink.GetEndPoint(1)


        ' The start coordinates are read before any of them are overwritten below, so both
        ' distances come from the original start point.
        Dim revitLineX1 As Double = revitLine.X1
        Dim revitLineY1 As Double = revitLine.Y1
        Dim revitLineZ1 As Double = revitLine.Z1

        revitlineDistance = Math.Sqrt((revitLineX1 - rigidLinkEndPoint0.X) ^ 2 + (revitLineY1 - rigidLinkEndPoint0.Y) ^ 2 + (revitLineZ1 - rigidLinkEndPoint0.Z) ^ 2)

        rlDistance = Math.Sqrt((revitLineX1 - rigidLinkEndPoint1.X) ^ 2 + (revitLineY1 - rigidLinkEndPoint1.Y) ^ 2 + (revitLineZ1 - rigidLinkEndPoint1.Z) ^ 2)

        ' When both ends are within tol of the start, the link has no usable length. The line and
        ' RigidLinkI stay untouched and False is returned.
        If ((revitlineDistance < tol) And (rlDistance < tol)) Then
            ' do nothing if end points are the same
            Return False
        End If

        ' alive is set only on the path that returns True, after the zero-length check.
        revitLine.RigidLinkI.alive = True

        ' The link end nearer the current start point is taken as the attached end, and the start
        ' point moves to the other end. For a start at (0,0,0) and a link from (0,0,0) to (0,0,1),
        ' the start becomes (0,0,1) and RigidLinkI runs from (0,0,1) back to (0,0,0). Equal
        ' distances fall to the Else branch. Neither end has to lie within tol of the start point.
        If ((revitlineDistance < rlDistance)) Then
            revitLine.X1 = rigidLinkEndPoint1.X
            revitLine.Y1 = rigidLinkEndPoint1.Y
            revitLine.Z1 = rigidLinkEndPoint1.Z
            revitLine.RigidLinkI.X1 = rigidLinkEndPoint1.X
            revitLine.RigidLinkI.Y1 = rigidLinkEndPoint1.Y
            revitLine.RigidLinkI.Z1 = rigidLinkEndPoint1.Z
            revitLine.RigidLinkI.X2 = rigidLinkEndPoint0.X
            revitLine.RigidLinkI.Y2 = rigidLinkEndPoint0.Y
            revitLine.RigidLinkI.Z2 = rigidLinkEndPoint0.Z
        Else
            revitLine.X1 = rigidLinkEndPoint0.X
            revitLine.Y1 = rigidLinkEndPoint0.Y
            revitLine.Z1 = rigidLinkEndPoint0.Z
            revitLine.RigidLinkI.X1 = rigidLinkEndPoint0.X
            revitLine.RigidLinkI.Y1 = rigidLinkEndPoint0.Y
            revitLine.RigidLinkI.Z1 = rigidLinkEndPoint0.Z
            revitLine.RigidLinkI.X2 = rigidLinkEndPoint1.X
            revitLine.RigidLinkI.Y2 = rigidLinkEndPoint1.Y
            revitLine.RigidLinkI.Z2 = rigidLinkEndPoint1.Z
        End If

        Return True

    End Function
    Private Function ExportEndRigidLink(ByRef revitLine As rvtLines, ByVal rigidLink As Curve) As Boolean
        '--------------------------------------------------------------------------------------
        'This routine determines if a rigid link is a start rigid link or an end rigid link
        ' based on whether a rigid link end matches the line end or is close to a line end
        'and close the other rigid link end is closer to the other line end.
        'The routine returns the revitLine and rigidLink updated with either:
        '   a new start joint if the rigid link is the end rigid link
        '   a new end joint if the rigid link is the start rigid link
        '   unchanged if there is no matching rigidlink end or a rigid link end
        '   unchanged if both ends are closer to a line joint than the other
        'In addition
        '   updated showRigidLinkEnd if the show rigid Link end flag was true and both the 
        '       rigid linkend and the revitline end were changed
        '   updated alive, showRigidLinkEnd flags and directional cosines for 
        '       the rigid link end if the rigid link end was exported
        '   alive flag of the rigid link not exported
        ' The routine returns true for start rigid link exported and false for start rigid link exported
        '--------------------------------------------------------------------------------------

        Dim rlDistance As Double
        Dim revitlineDistance As Double

        ' check for rounding
        Dim tol As Double = 0.008333333333333333

        If (rigidLink Is Nothing) Then
            Return False
        End If

        Dim rigidLinkEndPoint0 As XYZ = rigidLink.GetEndPoint(0)
        Dim rigidLinkEndPoint1 As XYZ = rigidLink.GetEndPoint(1)

        Dim revitLineX2 As Double = revitLine.X2
        Dim revitLineY2 As Double = revitLine.Y2
        Dim revitLineZ2 As Double = revitLine.Z2

        revitlineDistance = Math.Sqrt((revitLineX2 - rigidLinkEndPoint0.X) ^ 2 + (revitLineY2 - rigidLinkEndPoint0.Y) ^ 2 + (revitLineZ2 - rigidLinkEndPoint0.Z) ^ 2)

        rlDistance = Math.Sqrt((revitLineX2 - rigidLinkEndPoint1.X) ^ 2 + (revitLineY2 - rigidLinkEndPoint1.Y) ^ 2 + (revitLineZ2 - rigidLinkEndPoint1.Z) ^ 2)

        ' When both ends are within tol of the end point, the line and RigidLinkJ stay untouched
        ' and False is returned.
        If ((revitlineDistance < tol) And (rlDistance < tol)) Then
            ' do nothing if end points are the same
            Return False
        End If


        revitLine.RigidLinkJ.alive = True

        ' This mirrors the start routine for the end point. The nearer link end is taken as
        ' attached, X2 to Z2 move to the other end, and RigidLinkJ runs from the new end point
        ' back to the old one. Equal distances fall to the Else branch.
        If ((revitlineDistance < rlDistance)) Then
            revitLine.X2 = rigidLinkEndPoint1.X
            revitLine.Y2 = rigidLinkEndPoint1.Y
            revitLine.Z2 = rigidLinkEndPoint1.Z
            revitLine.RigidLinkJ.X1 = rigidLinkEndPoint1.X
            revitLine.RigidLinkJ.Y1 = rigidLinkEndPoint1.Y
            revitLine.RigidLinkJ.Z1 = rigidLinkEndPoint1.Z
            revitLine.RigidLinkJ.X2 = rigidLinkEndPoint0.X
            revitLine.RigidLinkJ.Y2 = rigidLinkEndPoint0.Y
            revitLine.RigidLinkJ.Z2 = rigidLinkEndPoint0.Z
        Else
            revitLine.X2 = rigidLinkEndPoint0.X
            revitLine.Y2 = rigidLinkEndPoint0.Y
            revitLine.Z2 = rigidLinkEndPoint0.Z
            revitLine.RigidLinkJ.X1 = rigidLinkEndPoint0.X
            revitLine.RigidLinkJ.Y1 = rigidLinkEndPoint0.Y
            revitLine.RigidLinkJ.Z1 = rigidLinkEndPoint0.Z
            revitLine.RigidLinkJ.X2 = rigidLinkEndPoint1.X
            revitLine.RigidLinkJ.Y2 = rigidLinkEndPoint1.Y
            revitLine.RigidLinkJ.Z2 = rigidLinkEndPoint1.Z
        End If

        Return True

    End Function

    Friend Function GetColumnBottomReleasesList(ByVal elem As Element) As List(Of Integer)
        '-------------------------------------------------------------------------------------------------------
        ' This function exports column bottom releases from a structrual column family and/or instance.
        '-------------------------------------------------------------------------------------------------------

        Static fixedFL As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 0, 0, 0}
        Static pinnedFL As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 1, 1, 1}
        Static ffpFL As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 0, 1, 1}
        Dim releaseInt As Integer

        ' Any exception while reading the parameters is reported as a warning for the element, and
        ' the function returns Nothing. Callers must handle Nothing rather than expect six zeros.
        Try
            releaseInt = elem.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_TYPE).AsInteger
            ' Release type 0 is fixed and 1 releases all three moments. Type 2 releases only MY
            ' and MZ, and type 3 reads the six user flags. Any other value is reported and returns
            ' Nothing.
            Select Case releaseInt
                Case 0
                    Return fixedFL
                Case 1
                    Return pinnedFL
                Case 2
                    Return ffpFL
                Case 3
                    Dim releaseIL As List(Of Integer) = New List(Of Integer)(6)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_FX).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_FY).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_FZ).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_MX).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_MY).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_BOTTOM_RELEASE_MZ).AsInteger)
                    Return releaseIL
                Case Else
                    AddWarning("release code out of range", elem.Id.IntegerValue, "retrieve Revit column releases")
                    Return Nothing
            End Select

        Catch ex As Exception
            AddWarning(ex.Message, elem.Id.IntegerValue, "retrieve Revit column releases")
            Return Nothing
        End Try

    End Function
    Private Sub GetColumnBottomReleases(ByVal elem As Element, ByRef IR As Integer())
        '-------------------------------------------------------------------------------------------------------
        ' This function exports column bottom releases from a structrual column family and/or instance.
        '-------------------------------------------------------------------------------------------------------

        Dim releaseIL As List(Of Integer) = GetColumnBottomReleasesList(elem)

        If releaseIL Is Nothing Then Exit Sub

        For i As Integer = 1 To 6
            ' This adds rather than assigns, so IR must hold zeros before the first call. IR needs
            ' at least seven elements, since positions 1 to 6 are used and 0 is not. A Nothing
            ' list leaves IR unchanged.
            IR(i) += releaseIL(i - 1)
        Next

    End Sub
    Friend Function GetColumnTopReleasesList(ByVal elem As Element) As List(Of Integer)
        '-------------------------------------------------------------------------------------------------------
        ' This function exports a column top releases from a structrual column family and/or instance.
        '-------------------------------------------------------------------------------------------------------

        Static fixedFL As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 0, 0, 0}
        Static pinnedFL As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 1, 1, 1}
        Static ffpFL As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 0, 1, 1}

        Dim releaseInt As Integer

        Try
            releaseInt = elem.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_TYPE).AsInteger
            Select Case releaseInt
                Case 0
                    Return fixedFL
                Case 1
                    Return pinnedFL
                Case 2
                    Return ffpFL
                Case 3
                    Dim releaseIL As List(Of Integer) = New List(Of Integer)(6)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_FX).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_FY).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_FZ).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_MX).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_MY).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_TOP_RELEASE_MZ).AsInteger)
                    Return releaseIL

                Case Else
                    AddWarning("release code out of range", elem.Id.IntegerValue, "retrieve Revit column releases")
                    Return Nothing
            End Select

        Catch ex As Exception
            AddWarning(ex.Message, elem.Id.IntegerValue, "retrieve Revit column releases")
            Return Nothing
        End Try

    End Function

    Private Sub GetColumnTopReleases(ByVal elem As Element, ByRef IR As Integer())
        '-------------------------------------------------------------------------------------------------------
        ' This function exports column top releases from a structrual column family and/or instance.
        '-------------------------------------------------------------------------------------------------------

        Dim releaseIL As List(Of Integer) = GetColumnTopReleasesList(elem)
        If releaseIL Is Nothing Then Exit Sub


        For i As Integer = 1 To 6
            ' Top flags are doubled, while bottom flags and frame start flags are added once. Each
            ' IR entry therefore works as a two-bit code: 1 for the first end released, 2 for the
            ' second, 3 for both. A column pinned at both ends gives 3 in IR(4) through IR(6).
            ' Because values are added, IR must start at zero and each end may be added only once.
            IR(i) += releaseIL(i - 1) * 2
        Next

    End Sub 'GetColumnTopReleases

    Friend Function GetStartFrameReleasesList(ByVal elem As Element) As List(Of Integer)
        '-------------------------------------------------------------------------------------------------------
        ' This function exports a framing member end releases from a structrual framing family, a structural 
        ' framing instance, and generic framing family instance and a generic framing family.
        '-------------------------------------------------------------------------------------------------------

        Dim ieND As Integer
        Dim releaseIL As List(Of Integer)

        Static fixedFL As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 0, 0, 0}
        Static pinnedFL As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 1, 1, 1}
        Static ffpFL As List(Of Integer) = New List(Of Integer) From {0, 0, 0, 0, 1, 1}


        Try

            ' The release type codes map the same way as for columns.
            ieND = elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TYPE).AsInteger

            Select Case ieND
                Case 0
                    Return fixedFL
                Case 1
                    Return pinnedFL
                Case 2
                    Return ffpFL
                Case 3
                    releaseIL = New List(Of Integer)(6)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_FX).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_FY).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_FZ).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MX).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MY).AsInteger)
                    releaseIL.Add(elem.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_MZ).AsInteger)
                    Return releaseIL

                Case Else
                    AddWarning("release code out of range", elem.Id.IntegerValue, "retrieve Revit framing member releases")
                    Return Nothing
            End Select

        Catch ex As Exception
            AddWarning(ex.Message, elem.Id.IntegerValue, "retrieve Revit framing member releases")
            Return Nothing
        End Try

    End Function 'GetStartFrameReleasesList
    Private Sub GetStartFrameReleases(ByVal elem As Element, ByRef IR As Integer())
        '-------------------------------------------------------------------------------------------------------
        ' This function exports a framing member end releases from a structrual framing family, a structural 
        ' framing instance, and generic framing family instance and a generic framing family.
        '-------------------------------------------------------------------------------------------------------

        Dim releaseIL As List(Of Integer) = GetStartFrameReleasesList(elem)

        ' Start flags are added once, in the same position as column bottom flags, so IR must
        ' start at zero.
        If releaseIL Is Nothing Then Exit Sub

        For i As Integer = 1 To 6
            IR(i) += releaseIL(i - 1)
        Next

    End Sub 'GetStartFrameReleases

End Module
