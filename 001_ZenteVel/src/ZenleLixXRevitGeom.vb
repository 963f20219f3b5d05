' Geometry helpers for matching Revit curves and points against the program's own data. Most point
' matching goes through SameDBXYZs, a per-axis test with tolerance 0.01. CurvesCommonEnds and
' ConnectAreaCurves use it to chain curves into closed loops, and SameCurveLocation and
' SameArcLocation use it to compare lines and arcs and report a displacement when they differ.
' FillLimit, PolygonArea3D and SolveForLoadingCoeff work on 1-based coordinate arrays or scalar
' triples instead of XYZ objects. The comparer classes give tolerant orderings for sorting or
' merging points, elevations, material grades and deck profiles.
Imports System.Math
Imports ZenteVel.ZenleLixXRevitStrings
Imports Autodesk.Revit.DB

Module ZenleLixXRevitGeom

   'Module ZenleLixXRevitGeom [added 2/2/16] =====================================================
   'Contains all of the miscellaneous geometry-related functions and subroutines 
   'specific to the ZenleLixXRevit program. 
   '
   'Generic geometry-related functions that can be integrated into the toolbox
   '   modules will go into GeneralUtilities.vb.

   Friend Function FillLimit(ByVal Tot As Integer, ByVal X() As Double, _
         ByVal y() As Double, ByVal z() As Double) As udtObjectLimit
      'Purpose:   Fills udtObjectLimit structure
      'Dependencies:  None
      'Date:  2/19/98
      'Called by:  sub SortJoints3D
      Dim LoopCount As Integer   ' --- Index variable

      ' Resets the bounds to zero, so a Tot below 1 returns an all-zero box.
      FillLimit.initialize()
      Try
         ' The arrays are read from index 1 to Tot, and element 0 is ignored. A Tot beyond an
         ' array's bound throws inside the Try, and the bounds gathered up to that point are
         ' returned after the warning.
         For LoopCount = 1 To Tot
            ' The first point seeds both min and max so the zeros from initialize cannot leak in;
            ' for x values -5 and -3, xmax becomes -3, not 0.
            If LoopCount = 1 Then
               With FillLimit
                  .xmax = X(LoopCount)
                  .xmin = X(LoopCount)
                  .ymax = y(LoopCount)
                  .ymin = y(LoopCount)
                  .zmax = z(LoopCount)
                  .zmin = z(LoopCount)
               End With
            Else
               With FillLimit
                  If .xmin > X(LoopCount) Then .xmin = X(LoopCount)
                  If .xmax < X(LoopCount) Then .xmax = X(LoopCount)
                  If .ymin > y(LoopCount) Then .ymin = y(LoopCount)
                  If .ymax < y(LoopCount) Then .ymax = y(LoopCount)
                  If .zmin > z(LoopCount) Then .zmin = z(LoopCount)
                  If .zmax < z(LoopCount) Then .zmax = z(LoopCount)
               End With
            End If
         Next
      Catch err As Exception
         AddWarning(err.Message, 0, "retrieve ZenleLix object extents")
      End Try

   End Function

   ''' <summary>
   ''' Tests the four endpoint pairings in a fixed order, and the first match within 0.01 per axis
   ''' wins. i1 and i2 receive the index (0 or 1) of the shared end on curve1 and curve2 and are
   ''' left untouched when False is returned.
   ''' </summary>
   Friend Function CurvesCommonEnds(ByVal curve1 As Autodesk.Revit.DB.Curve, ByVal curve2 As Autodesk.Revit.DB.Curve, ByRef i1 As Integer, ByRef i2 As Integer) As Boolean

      ' ConnectAreaCurves passes Nothing for the curve after the last one, so that case must
      ' return False rather than throw.
      If curve1 Is Nothing Or curve2 Is Nothing Then Return False
      Dim pt1 As XYZ = curve1.GetEndPoint(0)
      Dim pt2 As XYZ = curve1.GetEndPoint(1)
      Dim pt3 As XYZ = curve2.GetEndPoint(0)
      Dim pt4 As XYZ = curve2.GetEndPoint(1)
      If SameDBXYZs(pt1, pt3, 0.01) Then
         i1 = 0
         i2 = 0
         Return True
      ElseIf SameDBXYZs(pt1, pt4, 0.01) Then
         i1 = 0
         i2 = 1
         Return True
      ElseIf SameDBXYZs(pt2, pt3, 0.01) Then
         i1 = 1
         i2 = 0
         Return True
      ElseIf SameDBXYZs(pt2, pt4, 0.01) Then
         i1 = 1
         i2 = 1
         Return True
      Else
         Return False
      End If

   End Function

   ''' <summary>
   ''' Walks the curves in list order and groups consecutive curves into loops. Each entry pairs a
   ''' curve with the endpoint where travel along it begins. A loop ends when a curve's far end
   ''' returns to the loop's first start point, and the next curve then starts a new loop. A loop
   ''' still open when the list runs out is returned as it stands.
   ''' </summary>
   Friend Function ConnectAreaCurves(ByVal curves As IList(Of Curve)) As List(Of List(Of CurveAndStartPoint))

      Dim ThisPathStartPt As XYZ = New XYZ(0.0, 0.0, 0.0)
      Dim i1 As Integer
      Dim CurvesInThisPath As List(Of CurveAndStartPoint)
      Dim NCurvesThisPath As Integer = 0
      Dim NextStartPt As XYZ = New XYZ(0.0, 0.0, 0.0)
      Dim PrviousEndPt As XYZ = New XYZ(0.0, 0.0, 0.0)
      Dim LoopCrvs As List(Of List(Of CurveAndStartPoint)) = New List(Of List(Of CurveAndStartPoint))
      Dim thisCurveAndPt As CurveAndStartPoint
      Dim thisCurve As Curve
      Dim nextCurve As Curve
      Dim ri12 As Integer
      Dim ri22 As Integer
      CurvesInThisPath = New List(Of CurveAndStartPoint)
      'Re-connecting "nurbs" poly edges.  Presumably a bandaid?
      For Path As Integer = 0 To curves.Count - 1
         thisCurve = curves(Path)
         If NCurvesThisPath = 0 Then
            nextCurve = If(Path < curves.Count - 1, curves(Path + 1), Nothing)
            ri12 = 0
            ri22 = 0
            ' A curve that would start a loop but shares no end with its successor is skipped,
            ' which includes a last curve that would start a loop.
            If Not CurvesCommonEnds(thisCurve, nextCurve, ri12, ri22) Then Continue For
            ' (ri12 + 1) Mod 2 picks the opposite end: if the shared end is 1, travel starts at
            ' end 0 and exits through the shared end.
            NextStartPt = thisCurve.GetEndPoint((ri12 + 1) Mod 2)
            PrviousEndPt = thisCurve.GetEndPoint(ri12)
         ElseIf SameDBXYZs(thisCurve.GetEndPoint(0), PrviousEndPt, 0.01) Then 'curve is in the right direction
            NextStartPt = thisCurve.GetEndPoint(0)
            PrviousEndPt = thisCurve.GetEndPoint(1)
         Else                                              'curve needs to be flipped
            NextStartPt = thisCurve.GetEndPoint(1)
            PrviousEndPt = thisCurve.GetEndPoint(0)
         End If

         ' The new list is added to LoopCrvs before it is filled, so curves added through
         ' CurvesInThisPath land in the returned result.
         If NCurvesThisPath = 0 Then
            CurvesInThisPath = New List(Of CurveAndStartPoint)
            LoopCrvs.Add(CurvesInThisPath)
            ThisPathStartPt = NextStartPt
         End If

         thisCurveAndPt = New CurveAndStartPoint(thisCurve, NextStartPt)

         CurvesInThisPath.Add(thisCurveAndPt)

         NCurvesThisPath += 1

         ' Example: A runs p0 to p1, B runs p1 to p2 and C runs p2 to p0. A starts at p0, B starts
         ' at p1 and C starts at p2. C exits at p0, which equals the loop start, so the counter
         ' resets and the result holds one loop of three.
         If SameDBXYZs(ThisPathStartPt, PrviousEndPt, 0.01) Then NCurvesThisPath = 0

      Next
      Return LoopCrvs
   End Function

   ''' <summary>
   ''' Expands along the first row: rows are (a11, a12, a13), (b21, b22, b23), (c31, c32, c33). The
   ''' identity matrix gives 1.
   ''' </summary>
   Private Function FindDeterminant(ByVal a11 As Double, ByVal a12 As Double, _
         ByVal a13 As Double, ByVal b21 As Double, ByVal b22 As Double, _
         ByVal b23 As Double, ByVal c31 As Double, ByVal c32 As Double, _
         ByVal c33 As Double) As Double
      'Purpose:   Find determinant of 3x3 matrix

      FindDeterminant = 0#
      FindDeterminant = FindDeterminant + a11 * (b22 * c33 - b23 * c32)
      FindDeterminant = FindDeterminant - a12 * (b21 * c33 - b23 * c31)
      FindDeterminant = FindDeterminant + a13 * (b21 * c32 - b22 * c31)
   End Function

   ''' <summary>
   ''' Solves a*x + b*y + c*z = h through the three points by Cramer's rule. Example: (1,0,0,h=2),
   ''' (0,1,0,h=3) and (0,0,1,h=4) give AD = 1 and a, b, c = 2, 3, 4.
   ''' </summary>
   Friend Sub SolveForLoadingCoeff(ByVal xi As Double, ByVal yi As Double, _
          ByVal zi As Double, ByVal hi As Double, ByVal xj As Double, _
          ByVal yj As Double, ByVal zj As Double, ByVal hj As Double, _
          ByVal xk As Double, ByVal yk As Double, ByVal zk As Double, _
          ByVal hk As Double, ByRef a As Double, ByRef b As Double, _
          ByRef c As Double)
      'Purpose:   Nonvertical planes cut by other planes
      'Called by: sub DrawDeckRamp
      'Date:  January 1996
      Dim AD As Double      ' --- Area Determinant

      AD = FindDeterminant(xi, yi, zi, xj, yj, zj, xk, yk, zk)

      ' AD is exactly zero when the three points and the origin lie in one plane; then a, b and c
      ' keep whatever values the caller passed in.
      If AD <> 0 Then
         Dim XAD As Double      ' --- XD Area Determinant
         Dim YAD As Double      ' --- YD Area Determinant
         Dim ZAD As Double      ' --- ZD Area Determinant

         ' Each numerator determinant replaces one coordinate column with the h values.
         XAD = FindDeterminant(hi, yi, zi, hj, yj, zj, hk, yk, zk)
         YAD = FindDeterminant(xi, hi, zi, xj, hj, zj, xk, hk, zk)
         ZAD = FindDeterminant(xi, yi, hi, xj, yj, hj, xk, yk, hk)

         a = XAD / AD
         b = YAD / AD
         c = ZAD / AD
      End If

   End Sub

   ''' <summary>
   ''' Sums the cross products of consecutive position vectors, wrapping from point n to point 1,
   ''' and returns half the magnitude of the sum. For a planar polygon the result does not depend on
   ''' where the origin is. Arrays are 1-based. Example: the unit square (0,0,0), (1,0,0), (1,1,0),
   ''' (0,1,0) sums to (0,0,2), so the area is 1. The result is never negative, so the winding is
   ''' lost, and an n below 1 gives 0.
   ''' </summary>
   Friend Function PolygonArea3D(ByVal n As Integer, ByVal X() As Double, ByVal y() As Double, _
          ByVal z() As Double) As Double

      Dim j As Integer
      Dim xa As Double, ya As Double, za As Double
      Dim xb As Double, yb As Double, zb As Double
      Dim Xc As Double, Yc As Double, Zc As Double
      Dim Area(3) As Double

      Area(1) = 0
      Area(2) = 0
      Area(3) = 0

      'Sums up the areas of the triangles formed by a point and its
      '   clockwise neighbor.

      For j = 1 To n
         xa = X(j)
         ya = y(j)
         za = z(j)
         If j < n Then
            xb = X(j + 1)
            yb = y(j + 1)
            zb = z(j + 1)
         Else
            xb = X(1)
            yb = y(1)
            zb = z(1)
         End If

         'cross3D returns the cross-product, or 2*(actual triangular area).
         cross3D(xa, ya, za, xb, yb, zb, Xc, Yc, Zc)

         ' Add the cross-product to the total to get the amount
         ' the area is off by.

         Area(1) = Area(1) + Xc
         Area(2) = Area(2) + Yc
         Area(3) = Area(3) + Zc
      Next

      Dim d As Double = Sqrt(Area(1) ^ 2 + Area(2) ^ 2 + Area(3) ^ 2)

      'normalized the cross product to obtain the unit vector
      If d <> 0 Then
         Area(1) = Area(1) / d
         Area(2) = Area(2) / d
         Area(3) = Area(3) / d
      Else
         Area(1) = 1.0
         Area(2) = 0.0
         Area(3) = 0.0
      End If

      ' d is twice the polygon area, because the summed cross products count each triangle twice.
      PolygonArea3D = 0.5 * d 'CrossProduct from all triangles
   End Function

   ''' <summary>
   ''' Standard right-handed cross product, written into the three ByRef outputs.
   ''' </summary>
   Private Sub cross3D(ByVal x1 As Double, ByVal y1 As Double, _
         ByVal z1 As Double, ByVal x2 As Double, ByVal Y2 As Double, _
         ByVal z2 As Double, ByRef x3 As Double, ByRef y3 As Double, _
         ByRef z3 As Double)
      'Purpose: Computes cross-product for polygonArea3D

      x3 = y1 * z2 - z1 * Y2
      y3 = z1 * x2 - x1 * z2
      z3 = x1 * Y2 - y1 * x2

   End Sub

   ''' <summary>
   ''' Uses true Euclidean distance with a tolerance of 0.000001, which is far tighter than the 0.01
   ''' per-axis test in SameDBXYZs.
   ''' </summary>
   Friend Function SamePoints(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, _
         ByVal x2 As Double, ByVal Y2 As Double, ByVal z2 As Double) As Boolean
      'Purpose:   Determine if two points define the same location
      'Called by: SortJoints3D
      'Date:      4/22/98

      Dim d As Double

      'Find the distance between the two points and determine if it
      '   exceeds a certain tolerance.

      d = Sqrt((x2 - x1) ^ 2 + (Y2 - y1) ^ 2 + (z2 - z1) ^ 2)
      SamePoints = d < 0.000001

   End Function

   ''' <summary>
   ''' Tests a box, not a sphere, and the bound is inclusive: points 0.01 apart on every axis still
   ''' match, though they are about 0.0173 apart.
   ''' </summary>
   Friend Function SameDBXYZs(ByVal pt1 As XYZ, ByVal pt2 As XYZ, ByVal tol As Double) As Boolean
      If Math.Abs(pt1.X - pt2.X) > tol OrElse Math.Abs(pt1.Y - pt2.Y) > tol OrElse Math.Abs(pt1.Z - pt2.Z) > tol Then

         'dbxyzs are not same
         Return False
      Else
         Return True
      End If
   End Function

   ''' <summary>
   ''' Signed area of the polygon projected onto normal, computed as the sum of 0.5 * normal · (ci ×
   ''' cj), with the last corner wrapping to the first. The unit square wound counterclockwise about
   ''' normal (0,0,1) gives 1, and the reverse winding gives -1. A normal that is not unit length
   ''' scales the result. An empty list skips the loop and returns 0.
   ''' </summary>
   Friend Function OrientedArea(ByVal corners As List(Of XYZ), ByVal normal As XYZ) As Double
      Dim area As Double = 0.0

      For i As Integer = 0 To corners.Count - 1
         Dim j As Integer = (i + 1) Mod corners.Count
         Dim ci As XYZ = corners(i)
         Dim cj As XYZ = corners(j)
         Dim cic As XYZ = ci.CrossProduct(cj)
         area += 0.5 * normal.DotProduct(cic)
      Next
      Return area
   End Function

   ''' <summary>
   ''' arcNo 0 means a line is expected; a positive arcNo selects an arc in AutodeskModel.RevitArcs.
   ''' reversed is set only once the endpoints match. displacement is set on an endpoint mismatch,
   ''' and by SameArcLocation when the arc check fails. Any exception yields False.
   ''' </summary>
   Friend Function SameCurveLocation(ByVal AutodeskModel As S_AutoDeskModel, ByVal rc As Autodesk.Revit.DB.Curve, _
        ByVal csipt1 As XYZ, ByVal csipt2 As XYZ, ByVal arcNo As Integer, _
        ByRef reversed As Boolean, ByRef displacement As XYZ) As Boolean
      'Purpose:   Check if two arcs have the same boundaries

      Try
         'bail if either curve is nothing, csixrevit supports only line or arc types of curves
         If rc Is Nothing Then Return False
         If Not (TypeOf rc Is Line Or TypeOf rc Is Arc) Then Return False

         'retrieve endpoints of revit curve
         Dim rcpt1 As XYZ = rc.GetEndPoint(0)
         Dim rcpt2 As XYZ = rc.GetEndPoint(1)

         'search for simmilar arc

         Dim cstart As Boolean = SameDBXYZs(rcpt1, csipt1, 0.01) AndAlso SameDBXYZs(rcpt2, csipt2, 0.01)
         ' The cend test accepts the same segment stored in the opposite direction.
         Dim cend As Boolean = SameDBXYZs(rcpt2, csipt1, 0.01) AndAlso SameDBXYZs(rcpt1, csipt2, 0.01)
         If Not cstart AndAlso Not cend Then
            Dim mp1 As XYZ = MidPointXYZ(rcpt1, rcpt2)
            Dim mp2 As XYZ = MidPointXYZ(csipt1, csipt2)
            ' If rc runs (0,0,0) to (10,0,0) and the stored ends are (0,1,0) to (10,1,0), the
            ' midpoints differ and displacement is (0,1,0). If the midpoints coincide but the ends
            ' differ, as with a crossing segment, the start-point offset is used instead.
            If Not SameDBXYZs(mp1, mp2, 0.01) Then displacement = mp2 - mp1 Else displacement = csipt1 - rcpt1
            Return False
         End If
         reversed = cend
         ' A line paired with an arc number, or an arc paired with 0, fails even though the
         ' endpoints matched and reversed was already set.
         If (TypeOf rc Is Line And arcNo > 0) Or (TypeOf rc Is Arc And arcNo = 0) Then Return False

         If TypeOf rc Is Line Then
            Return True
         ElseIf TypeOf rc Is Arc Then

            Return SameArcLocation(rc, AutodeskModel.RevitArcs(arcNo), displacement)
         End If

         Return False

      Catch err As Exception
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Checks in three stages: endpoints in either direction, then the centre, then whether the
   ''' normals agree with the direction of travel. Each failing stage writes its own displacement.
   ''' </summary>
   Friend Function SameArcLocation(ByVal rc As Curve, ByVal zenlelixArc As rvtArcs, ByRef displacement As XYZ) As Boolean
      'Purpose:   Check if two arcs have the same boundaries
      If Not TypeOf rc Is Arc Then Return False
      Try
         Dim rarc As Arc = TryCast(rc, Arc)
         'retrieve start, end points and center points
         Dim dbcen1, dbcen2 As XYZ
         Dim dbstart, dbend As XYZ
         dbstart = zenlelixArc.StartPoint
         dbend = zenlelixArc.EndPoint
         Dim rcpt1 As XYZ = rc.GetEndPoint(0)
         Dim rcpt2 As XYZ = rc.GetEndPoint(1)

         Dim cstart As Boolean = SameDBXYZs(rcpt1, dbstart, 0.01) AndAlso SameDBXYZs(rcpt2, dbend, 0.01)
         Dim cend As Boolean = SameDBXYZs(rcpt2, dbstart, 0.01) AndAlso SameDBXYZs(rcpt1, dbend, 0.01)
         If Not cstart AndAlso Not cend Then
            Dim mp1 As XYZ = MidPointXYZ(rcpt1, rcpt2)
            Dim mp2 As XYZ = MidPointXYZ(dbstart, dbend)
            If Not SameDBXYZs(mp1, mp2, 0.01) Then displacement = mp2 - mp1 Else displacement = dbstart - rcpt1
            Return False
         End If


         dbcen1 = rarc.Center                         'X1, Y1, Z1
         dbcen2 = zenlelixArc.CenterPoint                  'X2, Y2, Z2
         If Not SameDBXYZs(dbcen1, dbcen2, 0.01) Then
            displacement = dbcen2 - dbcen1
            Return False
         End If

         Dim norm1 As XYZ = rarc.Normal
         Dim norm2 As XYZ = zenlelixArc.NormalVector
         ' Travel in the same direction needs normals that point the same way. Reversed travel
         ' needs opposite normals, because an arc run backwards about a flipped normal traces the
         ' same points. With cend set and both normals (0,0,1), the dot product is 1 and the test
         ' fails.
         Dim smdotp As Boolean = If(cstart, norm1.DotProduct(norm2) > 0, norm1.DotProduct(norm2) < 0)
         If Not smdotp Then
            ' On a normal mismatch, the reported displacement is the Revit arc's chord vector.
            displacement = rcpt2 - rcpt1
         End If
         Return smdotp

      Catch err As Exception

         Return False

      End Try

   End Function
   ''' <summary>
   ''' Orders points by X and then Y, ignoring Z, and treats coordinates within mergeTolerance as
   ''' equal. Tolerant equality is not transitive: points 0.005 apart in a row make a equal to b and
   ''' b equal to c, but a less than c.
   ''' </summary>
   Public Class cPoint2dCompare
      Inherits Generic.Comparer(Of XYZ)

      Friend Shared ReadOnly mergeTolerance As Double = 1 / 120

      ''' <summary>
      ''' Shared so callers can compare points without creating a comparer instance.
      ''' </summary>
      Friend Shared Function SharedCompare(ByVal pt1 As XYZ, ByVal pt2 As XYZ) As Integer
         ' X decides first: (0,5) against (1,0) gives -1 whatever the Y values are.
         If pt1.X < pt2.X - mergeTolerance Then
            Return -1
         ElseIf pt1.X > pt2.X + mergeTolerance Then
            Return 1
         End If
         If pt1.Y < pt2.Y - mergeTolerance Then
            Return -1
         ElseIf pt1.Y > pt2.Y + mergeTolerance Then
            Return 1
         End If
         Return 0
      End Function

      Public Overrides Function Compare(ByVal pt1 As XYZ, ByVal pt2 As XYZ) As Integer
         Return SharedCompare(pt1, pt2)
      End Function
   End Class

   Friend Function MidPointXYZ(ByVal pt1 As XYZ, ByVal pt2 As XYZ) As XYZ
      Return New XYZ(0.5 * (pt1.X + pt2.X), 0.5 * (pt1.Y + pt2.Y), 0.5 * (pt1.Z + pt2.Z))
   End Function
   ''' <summary>
   ''' Same scheme as cPoint2dCompare but across X, Y and Z, with the tolerance given to the
   ''' constructor.
   ''' </summary>
   Public Class DBXYZCompare
      Inherits Generic.Comparer(Of XYZ)
      Private mTolerance As Double

      Friend Sub New(ByVal d As Double)

         mTolerance = d
      End Sub

      Public Overrides Function Compare(ByVal pt1 As XYZ, ByVal pt2 As XYZ) As Integer
         If pt1.X < pt2.X - mTolerance Then
            Return -1
         ElseIf pt1.X > pt2.X + mTolerance Then
            Return 1
         End If
         If pt1.Y < pt2.Y - mTolerance Then
            Return -1
         ElseIf pt1.Y > pt2.Y + mTolerance Then
            Return 1
         End If
         If pt1.Z < pt2.Z - mTolerance Then
            Return -1
         ElseIf pt1.Z > pt2.Z + mTolerance Then
            Return 1
         End If
         Return 0
      End Function
   End Class
   ''' <summary>
   ''' Grades whose difference is no more than AbsMatPropTolerance compare equal.
   ''' </summary>
   Public Class cMaterialGradeCompare
      Inherits Generic.Comparer(Of Double)

      Public Overrides Function Compare(ByVal gr1 As Double, ByVal gr2 As Double) As Integer
         If gr1 < gr2 - AbsMatPropTolerance Then
            Return -1
         ElseIf gr1 > gr2 + AbsMatPropTolerance Then
            Return 1
         Else
            Return 0
         End If

      End Function
   End Class
   ''' <summary>
   ''' Elevations within 1/120 of each other compare equal, so levels that close together can be
   ''' merged.
   ''' </summary>
   Public Class cLevelElevCompare
      Inherits Generic.Comparer(Of Double)

      Friend Shared ReadOnly mergeTolerance As Double = 1 / 120
      Friend Shared Function SharedCompare(ByVal z1 As Double, ByVal z2 As Double) As Integer
         If z1 < z2 - mergeTolerance Then
            Return -1
         ElseIf z1 > z2 + mergeTolerance Then
            Return 1
         Else
            Return 0
         End If
      End Function

      Public Overrides Function Compare(ByVal z1 As Double, ByVal z2 As Double) As Integer
         Return SharedCompare(z1, z2)
      End Function
   End Class

   ''' <summary>
   ''' The = and &lt;&gt; operators delegate to FourDoublesCompare, so two profiles are equal when
   ''' each field differs by at most 0.001.
   ''' </summary>
   Public Structure DeckProfileParameters
      Friend Width As Double
      Friend Spacing As Double
      Friend Height As Double
      Friend Radius As Double
      Friend Sub New(ByVal w1 As Double, ByVal s1 As Double, ByVal h1 As Double, ByVal r1 As Double)
         Width = w1
         Spacing = s1
         Height = h1
         Radius = r1
      End Sub
      Public Shared Operator =(ByVal f1 As DeckProfileParameters, _
                               ByVal f2 As DeckProfileParameters) As Boolean
         Dim fToC As Generic.Comparer(Of DeckProfileParameters) = _
                              New FourDoublesCompare()
         Return fToC.Compare(f1, f2) = 0

      End Operator

      Public Shared Operator <>(ByVal f1 As DeckProfileParameters, _
                         ByVal f2 As DeckProfileParameters) As Boolean
         Dim fToC As Generic.Comparer(Of DeckProfileParameters) = _
                              New FourDoublesCompare()
         Return fToC.Compare(f1, f2) <> 0

      End Operator
   End Structure
   ''' <summary>
   ''' Compares the fields in the order Width, Height, Spacing, Radius, which is not the order they
   ''' are declared in.
   ''' </summary>
   Public Class FourDoublesCompare
      Inherits Generic.Comparer(Of DeckProfileParameters)

      Private Shared mergeTolerance As Double = 1 / 1000
      Public Overrides Function Compare(ByVal pt1 As DeckProfileParameters, _
                                        ByVal pt2 As DeckProfileParameters) As Integer
         If pt1.Width < pt2.Width - mergeTolerance Then
            Return -1
         ElseIf pt1.Width > pt2.Width + mergeTolerance Then
            Return 1
         End If
         If pt1.Height < pt2.Height - mergeTolerance Then
            Return -1
         ElseIf pt1.Height > pt2.Height + mergeTolerance Then
            Return 1
         End If
         If pt1.Spacing < pt2.Spacing - mergeTolerance Then
            Return -1
         ElseIf pt1.Spacing > pt2.Spacing + mergeTolerance Then
            Return 1
         End If
         If pt1.Radius < pt2.Radius - mergeTolerance Then
            Return -1
         ElseIf pt1.Radius > pt2.Radius + mergeTolerance Then
            Return 1
         End If
         Return 0

      End Function
   End Class

   ''' <summary>
   ''' The bounding box of an object's points, as FillLimit fills it.
   ''' </summary>
   Public Structure udtObjectLimit
      Dim xmin As Double
      Dim xmax As Double
      Dim ymin As Double
      Dim ymax As Double
      Dim zmin As Double
      Dim zmax As Double

      'Purpose:   Resets all six bounds to 0
      Sub initialize()
         xmin = 0
         xmax = 0
         ymin = 0
         ymax = 0
         zmin = 0
         zmax = 0
      End Sub
   End Structure

   ''' <summary>
   ''' One curve of a loop found by ConnectAreaCurves, with the end the walk leaves it from.
   ''' </summary>
   Public Class CurveAndStartPoint
      Friend mCurve As Curve
      ''' <summary>
      ''' mstartPoint is the endpoint of mCurve where travel begins; the other end touches the next
      ''' curve in the loop.
      ''' </summary>
      Friend mstartPoint As XYZ

      Friend Sub New(ByVal aCurve As Curve, ByVal startPoint As XYZ)
         mCurve = aCurve
         mstartPoint = startPoint
      End Sub
   End Class
End Module
