' Stand-in for Rhino's SDK (RhinoCommon): curves, surfaces and Breps of Rhino.Geometry, and
' Rhino.Geometry.Intersect. A curve is a polyline with a domain, its parameter running in
' proportion to length; a surface or Brep keeps the outline it covers.
Namespace Global.Rhino.Geometry

    ''' <summary>
    ''' Each curve is a point list with a domain, and each surface or Brep is the outline curve it
    ''' holds. Split, JoinCurves and CreateBooleanUnion each build new NurbsCurve point lists from
    ''' those points.
    ''' </summary>
    Public Class Curve
        Public ReadOnly Property Points As List(Of Point3d)
        Private D As Interval

        Friend Sub New(points As IEnumerable(Of Point3d))
            Me.Points = points.ToList
            D = New Interval(0, 1)
        End Sub

        ''' <summary>Setting the domain reparameterises the curve.</summary>
        Public Property Domain As Interval
            Get
                Return D
            End Get
            Set(value As Interval)
                D = value
            End Set
        End Property

        ''' <summary>Distance along the curve to each vertex.</summary>
        Private Function Lengths() As Double()
            Dim s(Points.Count - 1) As Double
            For i As Integer = 1 To Points.Count - 1
                s(i) = s(i - 1) + Points(i).DistanceTo(Points(i - 1))
            Next
            Return s
        End Function

        Private Function ParameterAtLength(s As Double, total As Double) As Double
            Return D.T0 + s / total * D.Length
        End Function

        Public Function PointAt(t As Double) As Point3d
            Dim s As Double() = Lengths()
            Dim at As Double = (t - D.T0) / D.Length * s.Last
            For i As Integer = 1 To Points.Count - 1
                If at <= s(i) Or i = Points.Count - 1 Then
                    If s(i) = s(i - 1) Then Return Points(i)
                    Return Points(i - 1) + (at - s(i - 1)) / (s(i) - s(i - 1)) * (Points(i) - Points(i - 1))
                End If
            Next
            Return Points(0)
        End Function

        Public ReadOnly Property PointAtStart As Point3d
            Get
                Return Points(0)
            End Get
        End Property

        Public ReadOnly Property PointAtEnd As Point3d
            Get
                Return Points.Last
            End Get
        End Property

        Public Function PointAtNormalizedLength(length As Double) As Point3d
            Return PointAt(D.T0 + length * D.Length)
        End Function

        Public Function Duplicate() As Curve
            Return New NurbsCurve(Points) With {.Domain = D}
        End Function

        Public Function DuplicateSegments() As Curve()
            Dim segments As New List(Of Curve)
            For i As Integer = 1 To Points.Count - 1
                segments.Add(New NurbsCurve({Points(i - 1), Points(i)}))
            Next
            Return segments.ToArray
        End Function

        Public Function Transform(xform As Transform) As Boolean
            For i As Integer = 0 To Points.Count - 1
                Points(i) = xform.Apply(Points(i))
            Next
            Return True
        End Function

        ''' <summary>Parameters by length from the start, each computed as k * step.</summary>
        Public Function DivideByLength(segmentLength As Double, includeEnds As Boolean) As Double()
            Dim total As Double = Lengths.Last
            Dim ts As New List(Of Double)
            For k As Integer = 0 To CInt(Math.Floor(total / segmentLength + 0.000000001))
                If includeEnds Or (k > 0 And k * segmentLength < total) Then ts.Add(ParameterAtLength(Math.Min(k * segmentLength, total), total))
            Next
            Return ts.ToArray
        End Function

        Public Function DivideByCount(segmentCount As Integer, includeEnds As Boolean) As Double()
            Dim total As Double = Lengths.Last
            Dim ts As New List(Of Double)
            For k As Integer = 0 To segmentCount
                If includeEnds Or (k > 0 And k < segmentCount) Then ts.Add(ParameterAtLength(k * total / segmentCount, total))
            Next
            Return ts.ToArray
        End Function

        ''' <summary>Parameters at or beyond the ends are dropped; n inner parameters give n + 1 pieces.</summary>
        Public Function Split(t As IEnumerable(Of Double)) As Curve()
            Dim eps As Double = 0.000000001 * Math.Abs(D.Length)
            Dim cuts As New List(Of Double) From {D.T0}
            cuts.AddRange(t.Where(Function(x) x > D.T0 + eps And x < D.T1 - eps).Distinct.OrderBy(Function(x) x))
            cuts.Add(D.T1)
            Dim s As Double() = Lengths()
            Dim pieces As New List(Of Curve)
            For k As Integer = 1 To cuts.Count - 1
                Dim pts As New List(Of Point3d) From {PointAt(cuts(k - 1))}
                For i As Integer = 0 To Points.Count - 1
                    Dim ti As Double = ParameterAtLength(s(i), s.Last)
                    If ti > cuts(k - 1) + eps And ti < cuts(k) - eps Then pts.Add(Points(i))
                Next
                pts.Add(PointAt(cuts(k)))
                pieces.Add(New NurbsCurve(pts) With {.Domain = New Interval(cuts(k - 1), cuts(k))})
            Next
            Return pieces.ToArray
        End Function

        ''' <summary>For a closed curve, seen in world XY: a point on the outline is Coincident.</summary>
        Public Function Contains(testPoint As Point3d) As PointContainment
            If Points(0).DistanceTo(Points.Last) > RhinoDoc.ActiveDoc.ModelAbsoluteTolerance Then Return PointContainment.Unset
            Dim inside As Boolean = False
            For i As Integer = 1 To Points.Count - 1
                Dim a As Point3d = Points(i - 1), b As Point3d = Points(i)
                If SegmentDistance(testPoint.X, testPoint.Y, a, b) <= RhinoDoc.ActiveDoc.ModelAbsoluteTolerance Then Return PointContainment.Coincident
                If (a.Y > testPoint.Y) <> (b.Y > testPoint.Y) AndAlso testPoint.X < a.X + (testPoint.Y - a.Y) / (b.Y - a.Y) * (b.X - a.X) Then inside = Not inside
            Next
            Return If(inside, PointContainment.Inside, PointContainment.Outside)
        End Function

        ''' <summary>Distance in XY from (x, y) to the segment a-b.</summary>
        Private Shared Function SegmentDistance(x As Double, y As Double, a As Point3d, b As Point3d) As Double
            Dim dx As Double = b.X - a.X, dy As Double = b.Y - a.Y
            Dim t As Double = If(dx = 0 And dy = 0, 0, Math.Max(0, Math.Min(1, ((x - a.X) * dx + (y - a.Y) * dy) / (dx * dx + dy * dy))))
            Return Math.Sqrt((a.X + t * dx - x) ^ 2 + (a.Y + t * dy - y) ^ 2)
        End Function

        ''' <summary>The area a closed planar outline encloses.</summary>
        Friend Function Area() As Double
            Dim sum As New Vector3d(0, 0, 0)
            For i As Integer = 1 To Points.Count - 1
                sum += Vector3d.CrossProduct(Points(i - 1) - Points(0), Points(i) - Points(0))
            Next
            Return sum.Length / 2
        End Function

        ''' <summary>Chains curves that meet end to end, reversing where needed; the domains add up.</summary>
        Public Shared Function JoinCurves(inputCurves As IEnumerable(Of Curve)) As Curve()
            Dim tol As Double = RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
            Dim rest As List(Of Curve) = inputCurves.Select(Function(c) c.Duplicate).ToList
            Dim joined As New List(Of Curve)
            Do While rest.Count > 0
                Dim chain As Curve = rest(0)
                rest.RemoveAt(0)
                Dim grown As Boolean = True
                Do While grown
                    grown = False
                    For Each c As Curve In rest.ToList
                        If chain.PointAtEnd.DistanceTo(c.PointAtStart) <= tol Then
                            chain = Append(chain, c)
                        ElseIf chain.PointAtEnd.DistanceTo(c.PointAtEnd) <= tol Then
                            chain = Append(chain, Reversed(c))
                        ElseIf chain.PointAtStart.DistanceTo(c.PointAtEnd) <= tol Then
                            chain = Append(c, chain)
                        ElseIf chain.PointAtStart.DistanceTo(c.PointAtStart) <= tol Then
                            chain = Append(Reversed(c), chain)
                        Else
                            Continue For
                        End If
                        rest.Remove(c)
                        grown = True
                    Next
                Loop
                joined.Add(chain)
            Loop
            Return joined.ToArray
        End Function

        Private Shared Function Reversed(c As Curve) As Curve
            Return New NurbsCurve(Enumerable.Reverse(c.Points)) With {.Domain = c.D}
        End Function

        Private Shared Function Append(a As Curve, b As Curve) As Curve
            Return New NurbsCurve(a.Points.Concat(b.Points.Skip(1))) With {.Domain = New Interval(a.D.T0, a.D.T1 + b.D.Length)}
        End Function

        ''' <summary>True where the curves, seen in the plane, cross or come within tolerance.</summary>
        Public Shared Function PlanarCurveCollision(curveA As Curve, curveB As Curve, plane As Plane, tolerance As Double) As Boolean
            Dim a As List(Of Point3d) = curveA.Points.Select(Function(p) plane.Local(p)).ToList
            Dim b As List(Of Point3d) = curveB.Points.Select(Function(p) plane.Local(p)).ToList
            For i As Integer = 1 To a.Count - 1
                For j As Integer = 1 To b.Count - 1
                    If Crosses(a(i - 1), a(i), b(j - 1), b(j)) Then Return True
                    If Math.Min(Math.Min(SegmentDistance(a(i - 1).X, a(i - 1).Y, b(j - 1), b(j)), SegmentDistance(a(i).X, a(i).Y, b(j - 1), b(j))),
                                Math.Min(SegmentDistance(b(j - 1).X, b(j - 1).Y, a(i - 1), a(i)), SegmentDistance(b(j).X, b(j).Y, a(i - 1), a(i)))) <= tolerance Then Return True
                Next
            Next
            Return False
        End Function

        Private Shared Function Crosses(p As Point3d, q As Point3d, r As Point3d, s As Point3d) As Boolean
            Dim side = Function(a As Point3d, b As Point3d, c As Point3d) Math.Sign((b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X))
            Return side(p, q, r) * side(p, q, s) < 0 And side(r, s, p) * side(r, s, q) < 0
        End Function

        ''' <summary>
        ''' The outlines of the union of closed curves that share whole edges: edges met twice
        ''' cancel, the rest chain into closed outlines with collinear points merged.
        ''' </summary>
        Public Shared Function CreateBooleanUnion(curves As IEnumerable(Of Curve)) As Curve()
            Dim tol As Double = RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
            ' Only edges matching end to end within tolerance cancel, so overlapping curves that
            ' don't share whole edges are not merged as Rhino's union merges overlapping regions.
            Dim edges As New List(Of Line)
            For Each c As Curve In curves
                For i As Integer = 1 To c.Points.Count - 1
                    Dim e As New Line(c.Points(i - 1), c.Points(i))
                    Dim flipped As Line = e
                    flipped.Flip()
                    Dim twin As Integer = edges.FindIndex(Function(x) x.EpsilonEquals(flipped, tol) Or x.EpsilonEquals(e, tol))
                    If twin >= 0 Then edges.RemoveAt(twin) Else edges.Add(e)
                Next
            Next
            Dim outlines As New List(Of Curve)
            Do While edges.Count > 0
                Dim loopPts As New List(Of Point3d) From {edges(0).From, edges(0).To}
                edges.RemoveAt(0)
                Do
                    Dim last As Point3d = loopPts.Last
                    Dim nextEdge As Integer = edges.FindIndex(Function(x) x.From.DistanceTo(last) <= tol Or x.To.DistanceTo(last) <= tol)
                    If nextEdge < 0 Then Exit Do
                    loopPts.Add(If(edges(nextEdge).From.DistanceTo(last) <= tol, edges(nextEdge).To, edges(nextEdge).From))
                    edges.RemoveAt(nextEdge)
                Loop
                For i As Integer = loopPts.Count - 2 To 1 Step -1
                    If Vector3d.CrossProduct(loopPts(i) - loopPts(i - 1), loopPts(i + 1) - loopPts(i)).Length <= tol * tol Then loopPts.RemoveAt(i)
                Next
                outlines.Add(New NurbsCurve(loopPts))
            Loop
            Return outlines.ToArray
        End Function
    End Class

    Public Class NurbsCurve
        Inherits Curve
        Friend Sub New(points As IEnumerable(Of Point3d))
            MyBase.New(points)
        End Sub
    End Class

    Public Class Surface
        Friend Property Outline As Curve

        ''' <summary>The surface between a closed curve and an apex in its plane: the region the curve encloses.</summary>
        Public Shared Function CreateExtrusionToPoint(profile As Curve, apexPoint As Point3d) As Surface
            ' apexPoint is ignored and the surface is the profile's region; Rhino builds a surface
            ' ruled from the profile to the apex.
            Return New Surface With {.Outline = profile.Duplicate}
        End Function
    End Class

    Public Class RevSurface
        Inherits Surface
        ''' <summary>The line swept about the axis from startAngle to endAngle: outlined as the sector from the axis over the swept arc.</summary>
        Public Shared Function Create(revoluteLine As Line, axisOfRevolution As Line, startAngleRadians As Double, endAngleRadians As Double) As RevSurface
            Dim k As Vector3d = axisOfRevolution.Direction
            k.Unitize()
            Dim o As Point3d = axisOfRevolution.From
            Dim v As Vector3d = revoluteLine.To - o
            Dim pts As New List(Of Point3d) From {o}
            Dim steps As Integer = Math.Max(1, CInt(Math.Ceiling(Math.Abs(endAngleRadians - startAngleRadians) * 180 / Math.PI)))
            For i As Integer = 0 To steps
                Dim a As Double = startAngleRadians + i * (endAngleRadians - startAngleRadians) / steps
                pts.Add(o + Math.Cos(a) * v + Math.Sin(a) * Vector3d.CrossProduct(k, v) + Vector3d.Dot(k, v) * (1 - Math.Cos(a)) * k)
            Next
            pts.Add(o)
            Return New RevSurface With {.Outline = New NurbsCurve(pts)}
        End Function
    End Class

    Public Class Brep
        Friend Property Outline As Curve

        Public Shared Function CreateFromSurface(surface As Surface) As Brep
            Return New Brep With {.Outline = surface.Outline}
        End Function

        Public Shared Function CreateFromRevSurface(surface As RevSurface, capStart As Boolean, capEnd As Boolean) As Brep
            ' capStart and capEnd are ignored here; Rhino adds planar caps at the open ends when
            ' they are true.
            Return CreateFromSurface(surface)
        End Function

        Public Shared Function CreatePlanarBreps(inputLoop As Curve) As Brep()
            ' Always returns one Brep holding the loop, even for an open or non-planar curve;
            ' Rhino returns null when no planar Brep can be made.
            Return {New Brep With {.Outline = inputLoop.Duplicate}}
        End Function

        ''' <summary>Reverses the orientation of the outline.</summary>
        Public Sub Flip()
            Outline.Points.Reverse()
        End Sub
    End Class

End Namespace

Namespace Global.Rhino.Geometry.Intersect

    Public Class Intersection
        ''' <summary>
        ''' Normalised parameters of the closest points of the two lines, infinite unless
        ''' finiteSegments. False for parallel lines, or where those points lie farther apart than a
        ''' positive tolerance.
        ''' </summary>
        Public Shared Function LineLine(lineA As Line, lineB As Line, ByRef a As Double, ByRef b As Double, tolerance As Double, finiteSegments As Boolean) As Boolean
            Dim u As Vector3d = lineA.Direction, v As Vector3d = lineB.Direction, w As Vector3d = lineA.From - lineB.From
            Dim uu As Double = Vector3d.Dot(u, u), uv As Double = Vector3d.Dot(u, v), vv As Double = Vector3d.Dot(v, v)
            Dim denominator As Double = uu * vv - uv * uv
            If denominator <= 0.000000000001 * uu * vv Then Return False
            a = (uv * Vector3d.Dot(v, w) - vv * Vector3d.Dot(u, w)) / denominator
            b = (uu * Vector3d.Dot(v, w) - uv * Vector3d.Dot(u, w)) / denominator
            If finiteSegments And (a < 0 Or a > 1 Or b < 0 Or b > 1) Then Return False
            Return tolerance <= 0 OrElse lineA.PointAt(a).DistanceTo(lineB.PointAt(b)) <= tolerance
        End Function
    End Class

End Namespace
