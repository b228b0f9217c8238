Imports Autodesk.Revit
Public Module CydeRenGeom
	''' <summary>
	''' Orders points by X, then Y, then Z. Coordinates within mTolerance of each other count as
	''' equal, and the next axis decides. With tolerance 0.01, (1.000, 5, 0) against (1.005, 2, 0)
	''' is decided on Y and returns 1.
	''' </summary>
	Public Class DBXYZCompare
		Inherits System.Collections.Generic.Comparer(Of DB.XYZ)
		Private mTolerance As Double
		Public Sub New(ByVal d As Double)
			mTolerance = d
		End Sub
		Public Overrides Function Compare(ByVal pt1 As DB.XYZ, ByVal pt2 As DB.XYZ) As Integer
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
	''' Same rule as DBXYZCompare with a fixed tolerance, but Z is ignored, so points stacked
	''' vertically compare as 0.
	''' </summary>
	Public Class cPoint2dCompare
		Inherits System.Collections.Generic.Comparer(Of DB.XYZ)
		''' <summary>
		''' Revit works in feet, so 1/120 ft is 0.1 inch.
		''' </summary>
		Public Shared ReadOnly mergeTolerance As Double = 1 / 120 ' 0.1"
		Public Shared Function SharedCompare(ByVal pt1 As DB.XYZ, ByVal pt2 As DB.XYZ) As Integer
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
		Public Overrides Function Compare(ByVal pt1 As DB.XYZ, ByVal pt2 As DB.XYZ) As Integer
			Return SharedCompare(pt1, pt2)
		End Function

	End Class

	Public Class cMaterialGradeCompare
		Inherits System.Collections.Generic.Comparer(Of Double)
		Public Overrides Function Compare(ByVal gr1 As Double, ByVal gr2 As Double) As Integer
			' Grades closer than t in either direction compare as 0.
			Dim t As Double = 210152.2204724409
			If gr1 < gr2 - t Then
				Return -1
			ElseIf gr1 > gr2 + t Then
				Return 1
			End If
			Return 0
		End Function

	End Class
	Public Class cLevelElevCompare
		Inherits System.Collections.Generic.Comparer(Of Double)
		Public Shared ReadOnly mergeTolerance As Double = 1 / 120 ' 0.1"
		''' <summary>
		''' Elevations within 1/120 ft of each other count as one level.
		''' </summary>
		Public Shared Function SharedCompare(ByVal z1 As Double, ByVal z2 As Double) As Integer
			If z1 < z2 - mergeTolerance Then Return -1
			If z1 > z2 + mergeTolerance Then Return 1
			Return 0

		End Function
		Public Overrides Function Compare(ByVal z1 As Double, ByVal z2 As Double) As Integer
			Return SharedCompare(z1, z2)
		End Function

	End Class

	Public Structure DeckProfileParameters
		Public w As Double, ' long leg
		s As Double, ' web width
		h As Double, ' height
		r As Double ' radius
		Public Sub New(ByVal w1 As Double, ByVal s1 As Double, ByVal h1 As Double, ByVal r1 As Double)
			w = w1
			s = s1
			h = h1
			r = r1
		End Sub
		''' <summary>
		''' Equality is tolerant: each field may differ by up to 0.001 and still compare equal.
		''' &lt;&gt; is always the negation of =.
		''' </summary>
		Public Shared Operator =(f1 As DeckProfileParameters, f2 As DeckProfileParameters) As Boolean
			Dim comp As FourDoublesCompare = New FourDoublesCompare
			Return comp.Compare(f1, f2) = 0
		End Operator
		Public Shared Operator <>(f1 As DeckProfileParameters, f2 As DeckProfileParameters) As Boolean
			Dim comp As FourDoublesCompare = New FourDoublesCompare
			Return comp.Compare(f1, f2) <> 0
		End Operator

	End Structure

	Public Class FourDoublesCompare
		Inherits System.Collections.Generic.Comparer(Of DeckProfileParameters)

		Private Shared mergeTolerance As Double = 0.001
		Public Overrides Function Compare(ByVal pt1 As DeckProfileParameters,
			ByVal pt2 As DeckProfileParameters) As Integer
			' Fields are compared in the order w, h, s, r, not in declaration order. Changing this
			' order changes how sorted profiles come out.
			If pt1.w < pt2.w - mergeTolerance Then Return -1
			If pt1.w > pt2.w + mergeTolerance Then Return 1
			If pt1.h < pt2.h - mergeTolerance Then Return -1
			If pt1.h > pt2.h + mergeTolerance Then Return 1
			If pt1.s < pt2.s - mergeTolerance Then Return -1
			If pt1.s > pt2.s + mergeTolerance Then Return 1
			If pt1.r < pt2.r - mergeTolerance Then Return -1
			If pt1.r > pt2.r + mergeTolerance Then Return 1
			Return 0
		End Function

	End Class

	'  The result tells how the segment lies:
	'  2 - both ends at the same elevation
	'  1 - both ends share X and Y (vertical)
	'  3 - otherwise
	Public Function FindLineTypeFromPtsArray(ByVal x1 As Double,
								ByVal y1 As Double,
								ByVal z1 As Double,
								ByVal x2 As Double,
								ByVal y2 As Double,
								ByVal z2 As Double) As Integer
		Dim lt As Integer = 0
		' Elevation is tested first, so a zero-length segment, or one level within 0.01, returns 2
		' even when its ends share X and Y.
		If Math.Abs(z1 - z2) < 0.01 Then
			lt = 2
		ElseIf Math.Abs(x1 - x2) < 0.01 And Math.Abs(y1 - y2) < 0.01 Then
			lt = 1
		Else
			lt = 3
		End If
		Return lt
	End Function
	''' <summary>
	''' Returns the direction of (xDiff, ydiff) in radians, counterclockwise from +X, in the range
	''' [0, 2π). Criticalangle is π because Atan(1) is π/4. A zero vector returns π/2. Example: (-1,
	''' 1) gives Atan(-1) = -π/4, then π - π/4 = 3π/4.
	''' </summary>
	Public Function CalCulateAngle(ByVal xDiff As Double, ByVal ydiff As Double) As Double
		Dim Criticalangle, Angle As Double
		Criticalangle = 4 * Math.Atan(1)
		If xDiff = 0 Then
			If ydiff >= 0 Then '=90  degrees
				Angle = Criticalangle / 2 '1.570796
			Else
				Angle = 3 * Criticalangle / 2 '4.712389
			End If
			Return Angle
		End If
		If ydiff = 0 Then
			If xDiff >= 0 Then '=0
				Angle = 0
			Else
				Angle = Criticalangle '3.141593
			End If
			Return Angle
		End If
		If xDiff <> 0 And ydiff <> 0 Then
			Angle = Math.Atan(ydiff / xDiff)
			If xDiff > 0 And ydiff > 0 Then
				Angle = Math.Abs(Angle)
			End If
			If xDiff < 0 And ydiff > 0 Then
				Angle = Criticalangle - Math.Abs(Angle)
			End If
			If xDiff < 0 And ydiff < 0 Then
				Angle = Criticalangle + Math.Abs(Angle)
			End If
			If xDiff > 0 And ydiff < 0 Then
				Angle = 2 * Criticalangle - Math.Abs(Angle)
			End If
		End If
		Return Angle
	End Function

	'Find the Determinant of a 3x3 matrix
	Private Function FindDeterminant(ByVal a11 As Double,
					ByVal a12 As Double,
					ByVal a13 As Double,
					ByVal b21 As Double,
					ByVal b22 As Double,
					ByVal b23 As Double,
					ByVal c31 As Double,
					ByVal c32 As Double,
					ByVal c33 As Double) As Double
		FindDeterminant = 0
		FindDeterminant = FindDeterminant + a11 * (b22 * c33 - b23 * c32)
		FindDeterminant = FindDeterminant - a12 * (b21 * c33 - b23 * c31)
		FindDeterminant = FindDeterminant + a13 * (b21 * c32 - b22 * c31)
		Return FindDeterminant
	End Function
	''' <summary>
	''' Solves xi*a + yi*b + zi*c = hi, and likewise for j and k, by Cramer's rule. When the three
	''' points lie in a plane through the origin the determinant is 0, and a, b, c keep the values
	''' the caller passed in.
	''' </summary>
	Public Sub SolveForLoadingCoeff(ByVal xi As Double,
									ByVal yi As Double,
									ByVal zi As Double,
									ByVal hi As Double,
									ByVal xj As Double,
									ByVal yj As Double,
									ByVal zj As Double,
									ByVal hj As Double,
									ByVal xk As Double,
									ByVal yk As Double,
									ByVal zk As Double,
									ByVal hk As Double,
									ByRef a As Double,
									ByRef b As Double,
									ByRef c As Double)

		Dim delta As Double, delta_a As Double, delta_b As Double, delta_c As Double
		delta = FindDeterminant(xi, yi, zi, xj, yj, zj, xk, yk, zk)
		If delta <> 0 Then
			delta_a = FindDeterminant(hi, yi, zi, hj, yj, zj, hk, yk, zk)
			delta_b = FindDeterminant(xi, hi, zi, xj, hj, zj, xk, hk, zk)
			delta_c = FindDeterminant(xi, yi, hi, xj, yj, hj, xk, yk, hk)
			a = delta_a / delta
			b = delta_b / delta
			c = delta_c / delta
		End If
	End Sub
	''' <summary>
	''' Arrays are read from index 1 to n, so each must hold at least n + 1 elements; vertex n
	''' closes back to vertex 1. Half the length of the summed cross products is the area of a
	''' planar polygon, for either winding. Unit square in the XY plane: the z parts 0, 1, 1, 0 sum
	''' to 2, so the area is 1.
	''' </summary>
	Public Function PolygonArea3D(n As Integer, ByVal X() As Double, ByVal y() As Double, ByVal z() As Double) As Double
		Dim area_normal(3) As Double
		area_normal(1) = 0
		area_normal(2) = 0
		area_normal(3) = 0

		Dim length As Double
		Dim i As Integer
		Dim j As Integer
		Dim dx1 As Double, dy1 As Double, dz1 As Double
		Dim dx2 As Double, dy2 As Double, dz2 As Double
		Dim Cross_X As Double, Cross_Y As Double, Cross_Z As Double

		For i = 1 To n 'n is the number of edges of N-gon polygon
			dx1 = X(i)
			dy1 = y(i)
			dz1 = z(i)

			If i < n Then
				j = i + 1
			Else
				j = 1
			End If
			dx2 = X(j)
			dy2 = y(j)
			dz2 = z(j)
			cross3D(dx1, dy1, dz1, dx2, dy2, dz2, Cross_X, Cross_Y, Cross_Z)
			area_normal(1) = area_normal(1) + Cross_X
			area_normal(2) = area_normal(2) + Cross_Y
			area_normal(3) = area_normal(3) + Cross_Z
		Next i

		'Unit normal
		length = Math.Sqrt((area_normal(1) ^ 2) + (area_normal(2) ^ 2) + (area_normal(3) ^ 2))
		If length <> 0 Then
			area_normal(1) = area_normal(1) / length
			area_normal(2) = area_normal(2) / length
			area_normal(3) = area_normal(3) / length
		Else
			area_normal(1) = 1
			area_normal(2) = 0
			area_normal(3) = 0
		End If

		'Area (same as length before normalization above).
		Return 0.5 * length
	End Function

	' cross product of two three-dimensional vectors (X1,Y1,Z1) and
	' (X2,Y2,Z2) returns (X3,Y3,Z3)
	' Note: For a 2D cross, z1, z3, and z2 are zero, the function reduces
	'				 to the z component of the 3D cross.
	Private Sub cross3D(ByVal x1 As Double,
						ByVal y1 As Double,
						ByVal z1 As Double,
						ByVal x2 As Double,
						ByVal Y2 As Double,
						ByVal z2 As Double,
						ByRef x3 As Double,
						ByRef y3 As Double,
						ByRef z3 As Double)
		x3 = y1 * z2 - z1 * Y2
		y3 = z1 * x2 - x1 * z2
		z3 = x1 * Y2 - y1 * x2
	End Sub
	Public Function SamePoints(ByVal x1 As Double,
							   ByVal y1 As Double,
							   ByVal z1 As Double,
							   ByVal x2 As Double,
							   ByVal Y2 As Double,
							   ByVal z2 As Double) As Boolean
		Dim d As Double
		' True only when the points are strictly closer than 1e-6.
		d = Math.Sqrt((x2 - x1) ^ 2 + (Y2 - y1) ^ 2 + (z2 - z1) ^ 2)
		Return (d < 0.000001)
	End Function
	''' <summary>
	''' Each axis is tested on its own, so the match region is a box, not a sphere.
	''' </summary>
	Public Function SameDBXYZs(pt1 As DB.XYZ, pt2 As DB.XYZ, tol As Double) As Boolean
		Return Math.Abs(pt1.X - pt2.X) <= tol AndAlso
					Math.Abs(pt1.Y - pt2.Y) <= tol AndAlso
					Math.Abs(pt1.Z - pt2.Z) <= tol
	End Function
	''' <summary>
	''' Signed area: positive when the corners run counterclockwise seen from the tip of normal,
	''' negative the other way. The unit square (0,0,0), (1,0,0), (1,1,0), (0,1,0) with normal
	''' (0,0,1) gives 1; reversed order gives -1. An empty list gives 0.
	''' </summary>
	Public Function OrientedArea(ByVal corners As List(Of DB.XYZ),
								ByVal normal As DB.XYZ) As Double
		'This function is from the boxcolumn discussion
		'http://group.autodesk.com/forums/ForumMessageList.jspa?forumID=152&threadID=107051
		Dim area As Double = 0
		' Loop over all corners and accumulate the oriented
		' area of each triangle between the polygon centroid
		' and each side of the polygon:
		'We use the revit polygon orientation

		For i As Integer = 0 To corners.Count - 1
			' Mod wraps the last corner back to the first, which closes the polygon.
			Dim j As Integer = (i + 1) Mod corners.Count
			Dim pt1 As DB.XYZ = corners.Item(i)
			Dim pt2 As DB.XYZ = corners.Item(j)
			Dim area_vector As DB.XYZ = pt1.CrossProduct(pt2)
			area += 0.5 * normal.DotProduct(area_vector)
		Next
		Return area
	End Function

#Region "CurvePair2Beam"
	Friend Function SameCurveLocation(rc As DB.Curve,
		csipt1 As DB.XYZ, csipt2 As DB.XYZ, arcNo As Integer, ByRef reversed As Boolean,
		ByRef displacement As DB.XYZ) As Boolean
		'This function compares the ends and center location of the input PolylineCurveArray[piIndx] with
		'the end points of a line or beam.
		'The objective is to find which curve corresponded to a particular zenlelix beam.
		'In the case this beam is a line:
		'		if the ends coincide we have a match. ( The task is easy for vertical beams.)
		'	***Notice that the point order must also be considered
		'For Rail beams or arcs parts:
		'		in addition to the end, the center must also coincide.
		'
		Try
			If rc Is Nothing Then Return False
			If (Not TypeOf rc Is DB.Line) And (Not TypeOf rc Is DB.Arc) Then Return False
			Dim c1 As DB.XYZ = rc.GetEndPoint(0)
			Dim c2 As DB.XYZ = rc.GetEndPoint(1)
			' Ends must match within 0.01 per axis, in either order.
			Dim sameorder As Boolean = SameDBXYZs(c1, csipt1, 0.01) AndAlso SameDBXYZs(c2, csipt2, 0.01)
			Dim signreversed As Boolean = SameDBXYZs(c2, csipt1, 0.01) AndAlso SameDBXYZs(c1, csipt2, 0.01)
			If (Not sameorder) AndAlso (Not signreversed) Then 'if not match
				'store the displacement as a global variable and print it to Beams Summary or Geometry mesages window
				Dim ref1 As DB.XYZ = CydeRenGeom.MidPointXYZ(c1, c2)
				Dim pt As DB.XYZ = CydeRenGeom.MidPointXYZ(csipt1, csipt2)
				' If the midpoints differ, displacement is the shift between them. For example,
				' (0,0,0)-(2,0,0) against (0,1,0)-(2,1,0) gives (0,1,0). If the midpoints agree,
				' displacement is the offset between the first ends.
				If Not SameDBXYZs(ref1, pt, 0.01) Then
					displacement = pt - ref1
				Else
					displacement = csipt1 - c1
				End If
				Return False
			End If
			' reversed is written only when the ends match, and displacement only on the mismatch
			' paths. Otherwise callers see their earlier values.
			reversed = signreversed
			' A Line needs arcNo = 0 and an Arc needs arcNo > 0. This failure leaves displacement
			' untouched.
			If (TypeOf rc Is DB.Line And arcNo > 0) Or (TypeOf rc Is DB.Arc And arcNo = 0) Then Return False
			If TypeOf rc Is DB.Line Then Return True
			Return SameArcLocation(rc, arcNo, displacement)
		Catch ex As Exception
			' Any exception, including one from the arc lookup, is reported as no match.
			Return False
		End Try

	End Function
	Friend Function SameArcLocation(rc As DB.Curve, arcNo As Integer, ByRef displacement As DB.XYZ) As Boolean
		' Editted 2-25-10:
		'		Orientation for Circles must be checked, too. A circle gets imported into ZenlelixXright, andthen dxf's as curves. There is
		'		no issue with Circle traces orientation in ZenleLix XROAD.
		'		Hence, we must check the orientation for upplied circles similar to the case with Arcs.
		'ARC:  Compares the three points of arc rc with the three points of arc i.
		'Circle: Compares relative sign of the cross product of the radial vectors (dot product of the normals?)
		'This function compares the ends and center location of the input PolylineCurveArray[piIndx] with
		'the end points of a line or beam.
		'The objective is to find which curve corresponded to a particular zenlelix beam.
		'For Arcs parts:
		'		in addition to the end and center,the point between them must also be verified.
		'		Furthermore, CCW or CW order must be verified
		If Not (TypeOf rc Is DB.Arc Or arcNo = 0) Then Return False
		Dim a As rvtArcs 'it is easier to work on cooked XYZs than on a the raw Polyline Curves
		Try
			a = AutoDeskModel.RevitArcs(arcNo)
			Dim arc As DB.Arc = TryCast(rc, DB.Arc)
			Dim st As DB.XYZ = a.StartPoint
			Dim ed As DB.XYZ = a.EndPoint
			Dim arcstart As DB.XYZ = rc.GetEndPoint(0)
			Dim arcend As DB.XYZ = rc.GetEndPoint(1)
			Dim sameorder As Boolean = SameDBXYZs(arcstart, st, 0.01) AndAlso SameDBXYZs(arcend, ed, 0.01)
			Dim signreversed As Boolean = SameDBXYZs(arcend, st, 0.01) AndAlso SameDBXYZs(arcstart, ed, 0.01)
			If (Not sameorder) AndAlso (Not signreversed) Then 'if not match
				'store the displacement as a global variable and print it to Beams Summary or Geometry mesages window
				Dim ref1 As DB.XYZ = CydeRenGeom.MidPointXYZ(arcstart, arcend)
				Dim pt As DB.XYZ = CydeRenGeom.MidPointXYZ(st, ed)
				If Not SameDBXYZs(ref1, pt, 0.01) Then
					displacement = pt - ref1
				Else
					displacement = st - arcstart
				End If
				Return False
			End If
			Dim center As DB.XYZ = arc.Center
			Dim icenter As DB.XYZ = a.CenterPoint
			' Matching ends are not enough for an arc; the centres must also agree within 0.01.
			' Otherwise displacement is the exported centre minus the model centre.
			If Not SameDBXYZs(center, icenter, 0.01) Then
				'store the displacement as a global variable and print it to Beams Summary or Geometry mesages window
				displacement = icenter - center
				Return False
			End If
			'Same Center
			Dim arcnormal As DB.XYZ = arc.Normal
			Dim normal As DB.XYZ = a.NormalVector
			Dim sameorientation As Boolean
			' Reversing an arc's traversal flips its normal, so a match in reversed order requires
			' opposite normals. Normals at right angles (dot product 0) never match.
			If sameorder Then
				sameorientation = (arcnormal.DotProduct(normal) > 0)
			Else ' signreversed
				sameorientation = (arcnormal.DotProduct(normal) < 0)
			End If
			' On an orientation mismatch, displacement holds the model chord from start to end.
			If Not sameorientation Then displacement = arcend - arcstart
			Return sameorientation
		Catch ex As Exception
			Return False
		End Try
	End Function
#End Region
	Friend Function MidPointXYZ(pt1 As DB.XYZ, pt2 As DB.XYZ) As DB.XYZ
		Return New DB.XYZ(0.5 * (pt1.X + pt2.X), 0.5 * (pt1.Y + pt2.Y), 0.5 * (pt1.Z + pt2.Z))
	End Function

End Module
