' Holds release constants, conversion factors, import option flags and section-name strings, plus
' routines that map Revit elements to the meshed ETABS pieces that replace them. Each
' Get…MappingList sub replaces its shared dictionary (MappedColumns, MappedBeams, MappedBraces,
' MappedFloors or MappedWalls) with a new one. It then collects elements from the active document,
' optionally only the selected ones, and reads each element's "ETABS GUID" string parameter. It
' asks the S_AutoDeskModel for meshed pieces and stores an entry only when more than one piece
' comes back. The private FindMeshed… functions scan the model's 1-based arrays by Revit unique
' id.
Option Strict Off
Option Explicit On
Partial Module modImport
	
	Friend Const RevitRelease As String = "2016"
	'Updated to match correct build number for Revit.
	Friend Const ConstRevitBuild As String = "20150506_1715"
    Friend Const ProgramVersion As String = "2016.1"
	Friend Const PROGRAMFORRELEASE As Boolean = True

	Friend Const ToMetricUnitWeight As Double = 0.010764
	Friend Const GravityAcceleration As Double = 32.174
	Friend Const OneKipInNewton As Double = 4448.222
	Friend Const OneMeterInFeet As Double = 3.280839895013123
	Friend Const OneKipInKgFt As Double = 14593.904199475062
	Friend Const ToMetricStress As Double = 0.334554
	Friend Const ToImperialUnitWeight As Double = 6.365827
	Friend Const OneSlugInKilograms As Double = 14.5939

	''' <summary>
	''' Mutable rather than constant; values 3 and 4 make GetRevitAndETABSLineMappingList classify
	''' frames from curve geometry instead of Revit structural type.
	''' </summary>
	Friend EXRFileVersionNumber As Integer = 3
	
	Friend oForm As New frmOptions()
	
    Friend CurrentRevitRelease As String
    Friend CurrentRevitBuild As String
    Friend CurrentRevitLanguage As Autodesk.Revit.ApplicationServices.LanguageType

	''' <summary>
	''' Coordinate tolerance used by FindLineTypeFromPts, applied to the analytical curve points in
	''' Revit's internal units.
	''' </summary>
	Friend Const Tolerance As Double = 0.01
    Friend Const RelMatPropTolerance As Double = 0.01
    Friend Const AbsMatPropTolerance As Double = 210152.2204724409

    Friend ColumnDeleteAndCreatedETABMeshedOnes As Boolean
    Friend BeamBraceDeleteAndCreatedETABMeshedOnes As Boolean
    Friend FloorDeleteAndCreatedETABMeshedOnes As Boolean
    Friend WallDeleteAndCreatedETABMeshedOnes As Boolean

	Friend ImportWalls As Boolean
	Friend ImportGrids As Boolean
	Friend ImportFrames As Boolean
	Friend ImportFloors As Boolean
	Friend ImportOpenings As Boolean
	Friend ImportLoadCombos As Boolean
	Friend ImportPointLoads As Boolean
	Friend ImportLineLoads As Boolean
	Friend ImportAreaLoads As Boolean
	Friend ImportGeometry As Boolean
	Friend ImportDesigns As Boolean

	Private StructuralColumnWarning As Boolean = False
	Private StructuralBeamWarning As Boolean = False
	Private StructuralBraceWarning As Boolean = False
	
	Friend strCONCRETE_RECTANGULAR_COLUMN As String = "CONCRETE-RECTANGULAR-COLUMN"
	Friend strCONCRETE_ROUND_COLUMN As String = "CONCRETE-ROUND-COLUMN"
	Friend strCONCRETE_SQUARE_COLUMN As String = "CONCRETE-SQUARE-COLUMN"
	Friend strPRECAST_RECTANGULAR_COLUMN As String = "PRECAST-RECTANGULAR COLUMN"
	Friend strPRECAST_DOUBLE_TEE As String = "PRECAST-DOUBLE TEE"
	Friend strPRECAST_INVERTED_TEE As String = "PRECAST-INVERTED TEE"
	Friend strPRECAST_L_SHAPED_BEAM As String = "PRECAST-L SHAPED BEAM"
	Friend strPRECAST_RECTANGULAR_BEAM As String = "PRECAST-RECTANGULAR BEAM"
	Friend strCONCRETE_RECTANGULAR_BEAM As String = "CONCRETE-RECTANGULAR BEAM"
	Friend strPRECAST_SINGLE_TEE As String = "PRECAST-SINGLE TEE"
	
	Friend strPlate As String = "PLATE"
	Friend strRoundBar As String = "ROUND BAR"
	Friend strDEPTH As String = "DEPTH"
	Friend strWIDTH As String = "WIDTH"
	Friend strSTEM_WIDTH As String = "STEM WIDTH"
	Friend strSLAB_DEPTH As String = "SLAB DEPTH"
	Friend strTEE_WIDTH As String = "TEE WIDTH"
	Friend strSeat As String = "SEAT"
	Friend strLENGTH As String = "LENGTH"
	Friend strTHICKNESS As String = "THICKNESS"
	Friend strAngle As String = "ANGLE"
	
	Friend NoEOpenings As Integer
	Private tmpNumberRevitOpenings As Integer
    Friend sForm As FrmStatus

	Friend Sub GetRevitAndETABSLineMappingList(ByVal AutoDeskModel As S_AutoDeskModel)
		Dim revitElementID As Integer
		Dim doc As Autodesk.Revit.DB.Document
		Dim cColl As ICollection(Of Autodesk.Revit.DB.ElementId)
		Dim singleColId As Autodesk.Revit.DB.ElementId
		Dim singleColElem As Autodesk.Revit.DB.Element
		Dim singleCol As Autodesk.Revit.DB.FamilyInstance
		Dim etabGuidString As String
		Dim analyticalModel As Autodesk.Revit.DB.Structure.AnalyticalModel
		Dim meshedLineList As List(Of Integer)
        Dim structuralType As Autodesk.Revit.DB.Structure.StructuralType

		' New dictionaries on every call, so mappings from an earlier run are discarded; keys are
		' Revit integer element ids, kept sorted.
		MappedColumns = New SortedDictionary(Of Integer, strMappingObject)
		MappedBeams = New SortedDictionary(Of Integer, strMappingObject)
		MappedBraces = New SortedDictionary(Of Integer, strMappingObject)

		doc = pApplication.ActiveUIDocument.Document

		' DoRevitSelectedItemsOnly limits the ids to the current selection; otherwise every
		' FamilyInstance in the document is scanned.
		cColl = RevitDBUtils.GetElementsOfClass(GetType(Autodesk.Revit.DB.FamilyInstance), DoRevitSelectedItemsOnly)

		' One Try covers the whole loop, so the first exception ends the scan; entries added
		' before it stay in the dictionaries.
		Try

			For Each singleColId In cColl
				singleColElem = doc.GetElement(singleColId)
				singleCol = TryCast(singleColElem, Autodesk.Revit.DB.FamilyInstance)
				If singleCol Is Nothing Then
					'no need to report...we are only tracking columns, beams and braces and are working with all family instance objects
				Else
					analyticalModel = singleCol.GetAnalyticalModel()
					If analyticalModel Is Nothing Then
						'need to skip
					Else
						' Only analytical models made of a single curve are mapped; other
						' instances are passed over silently.
						If analyticalModel.IsSingleCurve() = False Then
						Else

							Dim LineType As Integer
							structuralType = singleCol.StructuralType

							LineType = 0
							' Endpoints of the tessellated analytical curve decide the type, so an
							' element Revit calls a beam but which is modelled vertically is filed
							' as a column.
							If ((EXRFileVersionNumber = 3) Or (EXRFileVersionNumber = 4)) Then
								Dim ptList As List(Of Autodesk.Revit.DB.XYZ)
								ptList = New List(Of Autodesk.Revit.DB.XYZ)(analyticalModel.GetCurve.Tessellate())
								LineType = FindLineTypeFromPts(ptList(0), ptList(ptList.Count - 1))
							Else
								' Structural types other than column, beam and brace leave
								' LineType at 0, which the Select below never stores.
								Select Case structuralType
								Case Autodesk.Revit.DB.Structure.StructuralType.Column
									LineType = eFRAME.Column
								Case Autodesk.Revit.DB.Structure.StructuralType.Beam
									LineType = eFRAME.Beam
								Case Autodesk.Revit.DB.Structure.StructuralType.Brace
									LineType = eFRAME.Brace
								Case Else
									'do nothing
								End Select
							End If

							' Cleared before each read so a value from the previous element cannot
							' carry over if the parameter is not set.
							etabGuidString = ""
							RevitDBUtils.GetStringParameter(singleCol, "ETABS GUID", etabGuidString)
							revitElementID = singleCol.Id.IntegerValue

							' Calls the model's own FindMeshedLines, not the private array-based
							' function of the same name in this module.
							meshedLineList = AutoDeskModel.FindMeshedLines(revitElementID, singleCol.UniqueId, etabGuidString, LineType)
							If meshedLineList Is Nothing = False Then
								' A single match means a one-to-one element, so only elements
								' split into several ETABS pieces are recorded.
								If meshedLineList.Count > 1 Then
									' Codes 1, 2 and 3 are the column, beam and brace values
									' produced by FindLineTypeFromPts.
									Select Case LineType
										Case 1
											MappedColumns(revitElementID) = New strMappingObject(meshedLineList)
										Case 2
											MappedBeams(revitElementID) = New strMappingObject(meshedLineList)
										Case 3
											MappedBraces(revitElementID) = New strMappingObject(meshedLineList)
										Case Else
											'do nothing :)
									End Select
								End If
							End If
						End If
					End If
				End If
			Next 'singleColId In cColl

		Catch ex As Exception
			' The error is only shown to the user; the caller continues with whatever was mapped.
			MsgBox(ex.Message)
		End Try

	End Sub

	''' <summary>
	''' Returns 2 when both ends share a height, 1 when they share X and Y, otherwise 3. Example:
	''' (0,0,0)-(0,0,10) gives 1, (0,0,10)-(5,0,10) gives 2, (0,0,0)-(5,0,10) gives 3. A zero-length
	''' line yields 2 because the height test runs first.
	''' </summary>
	Private Function FindLineTypeFromPts(ByVal pt1 As Autodesk.Revit.DB.XYZ, ByVal pt2 As Autodesk.Revit.DB.XYZ) As Integer
		Dim rval As Integer
		rval = 0

		If (Math.Abs(pt1.Z - pt2.Z) < Tolerance) Then
			rval = 2
		ElseIf (Math.Abs(pt1.X - pt2.X) < Tolerance) And (Math.Abs(pt1.Y - pt2.Y) < Tolerance) Then
			rval = 1
		Else
			rval = 3
		End If

		Return rval

	End Function

	''' <summary>
	''' Same pattern as the frame mapping but without a Try, so an exception here reaches the
	''' caller.
	''' </summary>
	Friend Sub GetRevitAndETABSFloorMappingList(ByVal AutoDeskModel As S_AutoDeskModel)
		Dim revitElementID As Integer
		Dim cColl As ICollection(Of Autodesk.Revit.DB.ElementId)
		Dim doc As Autodesk.Revit.DB.Document
		Dim singleFloorElem As Autodesk.Revit.DB.Element
		Dim singleFloor As Autodesk.Revit.DB.Floor
		Dim etabGuidString As String
		Dim singleFloorId As Autodesk.Revit.DB.ElementId
		Dim meshedFloorList As List(Of Integer)

		' Replaced on every call, so earlier floor mappings are lost.
		MappedFloors = New SortedDictionary(Of Integer, strMappingObject)
		cColl = RevitDBUtils.GetElementsOfClass(GetType(Autodesk.Revit.DB.Floor), DoRevitSelectedItemsOnly)
		doc = pApplication.ActiveUIDocument.Document

		For Each singleFloorId In cColl
			singleFloorElem = doc.GetElement(singleFloorId)
			singleFloor = TryCast(singleFloorElem, Autodesk.Revit.DB.Floor)
			If singleFloor Is Nothing Then
				'no need to report...we are only tracking floors
			Else

				etabGuidString = ""
				Call RevitDBUtils.GetStringParameter(singleFloor, "ETABS GUID", etabGuidString)
				revitElementID = singleFloor.Id.IntegerValue()

				' The unique id and ETABS GUID are passed together so the model can match on
				' either.
				meshedFloorList = AutoDeskModel.FindMeshedFloors(revitElementID, singleFloor.UniqueId, etabGuidString)
				If meshedFloorList Is Nothing = False Then
					' Floors matched by one piece or none are left out of MappedFloors.
					If meshedFloorList.Count > 1 Then
						MappedFloors(revitElementID) = New strMappingObject(meshedFloorList)
					End If
				End If
			End If
		Next

	End Sub

	
	''' <summary>
	''' Mirrors the floor mapping for walls, also without exception handling.
	''' </summary>
	Friend Sub GetRevitAndETABSWallMappingList(ByVal AutoDeskModel As S_AutoDeskModel)
		Dim revitElementID As Integer
		Dim cColl As ICollection(Of Autodesk.Revit.DB.ElementId)
		Dim doc As Autodesk.Revit.DB.Document
		Dim singleWallElem As Autodesk.Revit.DB.Element
		Dim singleWall As Autodesk.Revit.DB.Wall
		Dim etabGuidString As String
		Dim singleWallId As Autodesk.Revit.DB.ElementId
		Dim meshedWallList As List(Of Integer)

		MappedWalls = New SortedDictionary(Of Integer, strMappingObject)
		cColl = RevitDBUtils.GetElementsOfClass(GetType(Autodesk.Revit.DB.Wall), DoRevitSelectedItemsOnly)
		doc = pApplication.ActiveUIDocument.Document

		For Each singleWallId In cColl
			singleWallElem = doc.GetElement(singleWallId)
			singleWall = TryCast(singleWallElem, Autodesk.Revit.DB.Wall)
			If singleWall Is Nothing Then
				'no need to report...we are only tracking walls
			Else

				etabGuidString = ""
				RevitDBUtils.GetStringParameter(singleWall, "ETABS GUID", etabGuidString)
				revitElementID = singleWall.Id.IntegerValue()

				' The unique id and ETABS GUID are passed together so the model can match on
				' either.
				meshedWallList = AutoDeskModel.FindMeshedWalls(revitElementID, singleWall.UniqueId, etabGuidString)
				If meshedWallList Is Nothing = False Then
					' Walls matched by one piece or none are left out of MappedWalls.
					If meshedWallList.Count > 1 Then
						MappedWalls(revitElementID) = New strMappingObject(meshedWallList)
					End If
				End If
			End If
		Next

	End Sub

	''' <summary>
	''' Returns an array whose slot 0 is unused; slots 1 to UBound hold the 1-based RevitLines
	''' indices whose RevitGUID equals the given unique id, so UBound equals the number of matches.
	''' </summary>
	Private Function FindMeshedLines(ByVal AutodeskModel As S_AutoDeskModel, ByVal InLineRevitUniqueID As String) As Integer()
		Dim i As Integer
		Dim j As Integer
		Dim myMeshedLinesArray As Integer()

		j = 0

		' check if line is removed
		If AutodeskModel.deletedLinesUniqueIds.Contains(InLineRevitUniqueID) Then
			myMeshedLinesArray = New Integer(0) {}
			Return myMeshedLinesArray
		End If

		' Starts with room for 100 matches and grows in steps of 100.
		myMeshedLinesArray = New Integer(100) {}
		For i = 1 To AutodeskModel.NumberRevitLines
			If AutodeskModel.RevitLines(i).GUIDS.RevitGUID = InLineRevitUniqueID Then
				j = j + 1
				' When j reaches the upper bound the array grows to j + 100; for example the 100th
				' match finds UBound 100, resizes to 200, then stores at index 100.
				If UBound(myMeshedLinesArray) <= j Then
					ReDim Preserve myMeshedLinesArray(j + 100)
				End If
				myMeshedLinesArray(j) = i
			End If
		Next
		' Trims the spare capacity so UBound equals j; with no matches the result has upper bound
		' 0.
		ReDim Preserve myMeshedLinesArray(j)
		Return myMeshedLinesArray

	End Function

	''' <summary>
	''' Same scan as FindMeshedLines over RevitFloors, returning matching indices in slots 1 to
	''' UBound.
	''' </summary>
	Private Function FindMeshedFloors(ByVal AutodeskModel As S_AutoDeskModel, ByVal InFloorRevitUniqueID As String) As Integer()
		Dim i As Integer
		Dim j As Integer
		Dim myMeshedFloorsArray As Integer()

		j = 0

		' check if floor is removed
		If AutodeskModel.deletedFloorsUniqueIds.Contains(InFloorRevitUniqueID) Then
			myMeshedFloorsArray = New Integer(0) {}
			Return myMeshedFloorsArray
		End If

		myMeshedFloorsArray = New Integer(100) {}
		For i = 1 To AutodeskModel.NumberRevitFloors
			If AutodeskModel.RevitFloors(i).GUIDS.RevitGUID = InFloorRevitUniqueID Then
				j = j + 1
				' Grows by 100 once j reaches the current upper bound, keeping earlier matches.
				If UBound(myMeshedFloorsArray) <= j Then
					ReDim Preserve myMeshedFloorsArray(j + 100)
				End If
				myMeshedFloorsArray(j) = i
			End If
		Next
		' Shrinks to the match count so UBound equals the number of pieces found.
		ReDim Preserve myMeshedFloorsArray(j)

		Return myMeshedFloorsArray

	End Function

	''' <summary>
	''' Same scan as FindMeshedLines over RevitWalls, returning matching indices in slots 1 to
	''' UBound.
	''' </summary>
	Private Function FindMeshedWalls(ByVal AutodeskModel As S_AutoDeskModel, ByVal InWallRevitUniqueID As String) As Integer()
		Dim i As Integer
		Dim j As Integer
		Dim myMeshedWallsArray As Integer()

		j = 0

		' check if wall is removed
		If AutodeskModel.deletedWallsUniqueIds.Contains(InWallRevitUniqueID) Then
			myMeshedWallsArray = New Integer(0) {}
			Return myMeshedWallsArray
		End If

		myMeshedWallsArray = New Integer(100) {}
		For i = 1 To AutodeskModel.NumberRevitWalls
			If AutodeskModel.RevitWalls(i).GUIDS.RevitGUID = InWallRevitUniqueID Then
				j = j + 1
				' Grows by 100 once j reaches the current upper bound, keeping earlier matches.
				If UBound(myMeshedWallsArray) <= j Then
					ReDim Preserve myMeshedWallsArray(j + 100)
				End If
				myMeshedWallsArray(j) = i
			End If
		Next
		' Shrinks to the match count so UBound equals the number of pieces found.
		ReDim Preserve myMeshedWallsArray(j)

		Return myMeshedWallsArray

	End Function

End Module
