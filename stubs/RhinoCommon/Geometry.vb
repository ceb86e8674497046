' Stand-in for Rhino's SDK (RhinoCommon): the value types of Rhino.Geometry that the plug-in
' calls, doing the real arithmetic on their inputs.
Namespace Global.Rhino.Geometry

    Public Structure Interval
        Public Property T0 As Double
        Public Property T1 As Double
        Public Sub New(t0 As Double, t1 As Double)
            Me.T0 = t0
            Me.T1 = t1
        End Sub
        ''' <summary>Signed: an interval running from 1 to 0 has length -1.</summary>
        Public ReadOnly Property Length As Double
            Get
                Return T1 - T0
            End Get
        End Property
    End Structure

    Public Structure Vector3d
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
        Public Sub New(v As Vector3d)
            Me.New(v.X, v.Y, v.Z)
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Double
            Get
                Return {X, Y, Z}(index)
            End Get
        End Property
        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                ' Only NaN and infinite parts make the vector invalid in this stub, whereas Rhino
                ' also treats its unset value, RhinoMath.UnsetValue, as invalid.
                Return Not (Double.IsNaN(X) Or Double.IsNaN(Y) Or Double.IsNaN(Z) Or Double.IsInfinity(X) Or Double.IsInfinity(Y) Or Double.IsInfinity(Z))
            End Get
        End Property
        ''' <summary>Scales to length 1; a zero vector stays zero and gives False.</summary>
        Public Function Unitize() As Boolean
            Dim l As Double = Length
            If l = 0 Or Not IsValid Then Return False
            X /= l
            Y /= l
            Z /= l
            Return True
        End Function
        Public Shared Function Add(a As Vector3d, b As Vector3d) As Vector3d
            Return a + b
        End Function
        Public Shared Function CrossProduct(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function
        Friend Shared Function Dot(a As Vector3d, b As Vector3d) As Double
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Function
        Public Shared Operator +(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator
        Public Shared Operator -(a As Vector3d) As Vector3d
            Return New Vector3d(-a.X, -a.Y, -a.Z)
        End Operator
        Public Shared Operator *(t As Double, v As Vector3d) As Vector3d
            Return New Vector3d(t * v.X, t * v.Y, t * v.Z)
        End Operator
        Public Shared Operator *(v As Vector3d, t As Double) As Vector3d
            Return t * v
        End Operator
    End Structure

    Public Structure Point3d
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Double
            Get
                Return {X, Y, Z}(index)
            End Get
        End Property
        Public Function DistanceTo(other As Point3d) As Double
            Return (other - Me).Length
        End Function
        Public Sub Transform(xform As Transform)
            Dim p As Point3d = xform.Apply(Me)
            X = p.X
            Y = p.Y
            Z = p.Z
        End Sub
        Public Shared Operator +(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z)
        End Operator
        Public Shared Operator -(p As Point3d, v As Vector3d) As Point3d
            Return p + (-v)
        End Operator
        Public Shared Operator +(p As Point3d, q As Point3d) As Point3d
            Return New Point3d(p.X + q.X, p.Y + q.Y, p.Z + q.Z)
        End Operator
        Public Shared Operator -(p As Point3d, q As Point3d) As Vector3d
            Return New Vector3d(p.X - q.X, p.Y - q.Y, p.Z - q.Z)
        End Operator
        Public Shared Operator /(p As Point3d, t As Double) As Point3d
            Return New Point3d(p.X / t, p.Y / t, p.Z / t)
        End Operator
    End Structure

    Public Structure Line
        Public Property From As Point3d
        Public Property [To] As Point3d
        Public Sub New(from As Point3d, [to] As Point3d)
            Me.From = from
            Me.To = [to]
        End Sub
        Public Sub New(from As Point3d, direction As Vector3d, length As Double)
            direction.Unitize()
            Me.From = from
            Me.To = from + length * direction
        End Sub
        Public ReadOnly Property Direction As Vector3d
            Get
                Return [To] - From
            End Get
        End Property
        Public ReadOnly Property Length As Double
            Get
                Return Direction.Length
            End Get
        End Property
        ''' <summary>t runs 0 at From to 1 at To.</summary>
        Public Function PointAt(t As Double) As Point3d
            Return From + t * Direction
        End Function
        Public Sub Flip()
            Dim f As Point3d = From
            From = [To]
            [To] = f
        End Sub
        ''' <summary>Each coordinate of both ends within tolerance.</summary>
        Public Function EpsilonEquals(other As Line, tolerance As Double) As Boolean
            For i As Integer = 0 To 2
                If Math.Abs(From(i) - other.From(i)) > tolerance Or Math.Abs([To](i) - other.To(i)) > tolerance Then Return False
            Next
            Return True
        End Function
        ''' <summary>Normalised parameter of the closest point on the infinite line.</summary>
        Public Function ClosestParameter(point As Point3d) As Double
            Return Vector3d.Dot(point - From, Direction) / Vector3d.Dot(Direction, Direction)
        End Function
        Public Function ToNurbsCurve() As NurbsCurve
            Return New NurbsCurve({From, [To]})
        End Function
    End Structure

    Public Structure Plane
        Public Property Origin As Point3d
        Public Property XAxis As Vector3d
        Public Property YAxis As Vector3d
        Public Property ZAxis As Vector3d
        ''' <summary>Unitised axes; the Y axis is made orthogonal to the X axis.</summary>
        Public Sub New(origin As Point3d, xDirection As Vector3d, yDirection As Vector3d)
            xDirection.Unitize()
            Dim z As Vector3d = Vector3d.CrossProduct(xDirection, yDirection)
            z.Unitize()
            Me.Origin = origin
            XAxis = xDirection
            ZAxis = z
            YAxis = Vector3d.CrossProduct(z, xDirection)
        End Sub
        Public Shared ReadOnly Property WorldXY As Plane
            Get
                Return New Plane(New Point3d(0, 0, 0), New Vector3d(1, 0, 0), New Vector3d(0, 1, 0))
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                ' This stub only tests that the Z axis has unit length, whereas Rhino's
                ' Plane.IsValid also requires a valid origin and unit, mutually orthogonal axes.
                Return Math.Abs(ZAxis.Length - 1) < 0.000000001
            End Get
        End Property
        Friend Function PointAt(u As Double, v As Double) As Point3d
            Return Origin + u * XAxis + v * YAxis
        End Function
        ''' <summary>Coordinates of a point along the X and Y axes.</summary>
        Friend Function Local(point As Point3d) As Point3d
            Dim d As Vector3d = point - Origin
            Return New Point3d(Vector3d.Dot(d, XAxis), Vector3d.Dot(d, YAxis), Vector3d.Dot(d, ZAxis))
        End Function
    End Structure

    ''' <summary>An affine map, kept as the top three rows of a 4x4 matrix.</summary>
    Public Structure Transform
        Private M As Double(,)

        Friend Function Apply(p As Point3d) As Point3d
            Dim r(2) As Double
            For i As Integer = 0 To 2
                r(i) = M(i, 0) * p.X + M(i, 1) * p.Y + M(i, 2) * p.Z + M(i, 3)
            Next
            Return New Point3d(r(0), r(1), r(2))
        End Function

        ''' <summary>p goes to b.Origin + sum over axes k of s(k) * ((p - a.Origin) . a(k)) * b(k).</summary>
        Private Shared Function Map(a As Plane, b As Plane, s As Double()) As Transform
            Dim ax As Vector3d() = {a.XAxis, a.YAxis, a.ZAxis}
            Dim bx As Vector3d() = {b.XAxis, b.YAxis, b.ZAxis}
            Dim xf As New Transform With {.M = New Double(2, 3) {}}
            For r As Integer = 0 To 2
                For c As Integer = 0 To 2
                    For k As Integer = 0 To 2
                        xf.M(r, c) += s(k) * bx(k)(r) * ax(k)(c)
                    Next
                Next
                xf.M(r, 3) = b.Origin(r) - (xf.M(r, 0) * a.Origin.X + xf.M(r, 1) * a.Origin.Y + xf.M(r, 2) * a.Origin.Z)
            Next
            Return xf
        End Function
        Public Shared Function Translation(motion As Vector3d) As Transform
            Dim b As Plane = Plane.WorldXY
            b.Origin = New Point3d(motion.X, motion.Y, motion.Z)
            Return Map(Plane.WorldXY, b, {1, 1, 1})
        End Function
        ''' <summary>Scales about the plane's origin along its axes.</summary>
        Public Shared Function Scale(plane As Plane, xScaleFactor As Double, yScaleFactor As Double, zScaleFactor As Double) As Transform
            Return Map(plane, plane, {xScaleFactor, yScaleFactor, zScaleFactor})
        End Function
        ''' <summary>Takes plane0's frame onto plane1's.</summary>
        Public Shared Function PlaneToPlane(plane0 As Plane, plane1 As Plane) As Transform
            Return Map(plane0, plane1, {1, 1, 1})
        End Function
    End Structure

    Public Structure BoundingBox
        Public Property Min As Point3d
        Public Property Max As Point3d
        Public Sub New(points As IEnumerable(Of Point3d))
            Min = New Point3d(points.Min(Function(p) p.X), points.Min(Function(p) p.Y), points.Min(Function(p) p.Z))
            Max = New Point3d(points.Max(Function(p) p.X), points.Max(Function(p) p.Y), points.Max(Function(p) p.Z))
        End Sub
        Public Shared ReadOnly Property Empty As BoundingBox
            Get
                ' This stub returns a box with both corners at the origin, unlike Rhino, whose
                ' Empty box is invalid, with Min at (1,0,0) and Max at (-1,0,0).
                Return New BoundingBox
            End Get
        End Property
        ''' <summary>True picks the minimum along that axis.</summary>
        Public Function Corner(minX As Boolean, minY As Boolean, minZ As Boolean) As Point3d
            Return New Point3d(If(minX, Min.X, Max.X), If(minY, Min.Y, Max.Y), If(minZ, Min.Z, Max.Z))
        End Function
    End Structure

    Public Structure Box
        Public Property X As Interval
        Public Property Y As Interval
        ''' <summary>
        ''' Only the X and Y extents are kept in this stub, unlike Rhino's Box, which also has a Z
        ''' interval and a Plane.
        ''' </summary>
        Public Sub New(box As BoundingBox)
            X = New Interval(box.Min.X, box.Max.X)
            Y = New Interval(box.Min.Y, box.Max.Y)
        End Sub
    End Structure

    Public Structure Sphere
        Public Property Center As Point3d
        Public Property Radius As Double
        ''' <summary>The bounding sphere of the points: centred at their average, reaching the farthest.</summary>
        Public Shared Function FitSphereToPoints(points As IEnumerable(Of Point3d)) As Sphere
            ' This stub takes the mean of the points as the centre and the farthest point's
            ' distance as the radius, whereas Rhino fits the sphere's surface to the points.
            Dim c As New Point3d(0, 0, 0)
            For Each p As Point3d In points
                c += p
            Next
            c /= points.Count
            Dim r As Double = 0
            For Each p As Point3d In points
                r = Math.Max(r, p.DistanceTo(c))
            Next
            Return New Sphere With {.Center = c, .Radius = r}
        End Function
        Public ReadOnly Property BoundingBox As BoundingBox
            Get
                Dim v As New Vector3d(Radius, Radius, Radius)
                Return New BoundingBox({Center - v, Center + v})
            End Get
        End Property
    End Structure

    Public Structure Circle
        Public Property Plane As Plane
        Public Property Radius As Double
        Public Sub New(plane As Plane, radius As Double)
            Me.Plane = plane
            Me.Radius = radius
        End Sub
        ''' <summary>t is the angle in radians from the plane's X axis toward its Y axis.</summary>
        Public Function PointAt(t As Double) As Point3d
            Return Plane.PointAt(Radius * Math.Cos(t), Radius * Math.Sin(t))
        End Function
        ''' <summary>A closed polygon of 360 sides.</summary>
        Public Function ToNurbsCurve() As NurbsCurve
            ' Rhino gives an exact rational NURBS circle here, not a polygon.
            Dim pts As New List(Of Point3d)
            For k As Integer = 0 To 360
                pts.Add(PointAt((k Mod 360) * Math.PI / 180))
            Next
            Return New NurbsCurve(pts)
        End Function
    End Structure

    Public Structure Rectangle3d
        Public Property Plane As Plane
        Public Property X As Interval
        Public Property Y As Interval
        Public Sub New(plane As Plane, xSize As Interval, ySize As Interval)
            Me.Plane = plane
            X = xSize
            Y = ySize
        End Sub
        Public Sub New(plane As Plane, width As Double, height As Double)
            Me.New(plane, New Interval(0, width), New Interval(0, height))
        End Sub
        Public Sub New(plane As Plane, cornerA As Point3d, cornerB As Point3d)
            Me.New(plane, New Interval(plane.Local(cornerA).X, plane.Local(cornerB).X), New Interval(plane.Local(cornerA).Y, plane.Local(cornerB).Y))
        End Sub
        Public ReadOnly Property Width As Double
            Get
                Return Math.Abs(X.Length)
            End Get
        End Property
        Public ReadOnly Property Height As Double
            Get
                Return Math.Abs(Y.Length)
            End Get
        End Property
        Public ReadOnly Property Area As Double
            Get
                Return Width * Height
            End Get
        End Property
        Public ReadOnly Property Center As Point3d
            Get
                Return Plane.PointAt((X.T0 + X.T1) / 2, (Y.T0 + Y.T1) / 2)
            End Get
        End Property
        ''' <summary>Corners 0 to 3 run anticlockwise from (X.T0, Y.T0).</summary>
        Public Function Corner(index As Integer) As Point3d
            Return Plane.PointAt(If(index = 1 Or index = 2, X.T1, X.T0), If(index >= 2, Y.T1, Y.T0))
        End Function
        Public Function Transform(xform As Transform) As Boolean
            Dim c0 As Point3d = xform.Apply(Corner(0)), c1 As Point3d = xform.Apply(Corner(1)), c3 As Point3d = xform.Apply(Corner(3))
            Dim p As New Plane(xform.Apply(Plane.Origin), c1 - c0, c3 - c0)
            Plane = p
            X = New Interval(p.Local(c0).X, p.Local(c1).X)
            Y = New Interval(p.Local(c0).Y, p.Local(c3).Y)
            Return True
        End Function
        Public Function ToNurbsCurve() As NurbsCurve
            Return New NurbsCurve({Corner(0), Corner(1), Corner(2), Corner(3), Corner(0)})
        End Function
    End Structure

    ''' <summary>
    ''' This class has no members in this stub, unlike Rhino's PointCloud, which holds points and
    ''' their attributes.
    ''' </summary>
    Public Class PointCloud
    End Class

    Public Class Polyline
        Inherits List(Of Point3d)
        Public Sub New(points As IEnumerable(Of Point3d))
            MyBase.New(points)
        End Sub
        ''' <summary>The mean of the distinct vertices: a closing point equal to the first is left out.</summary>
        Public ReadOnly Property CenterPoint As Point3d
            Get
                Dim n As Integer = If(Count > 1 AndAlso Item(0).Equals(Item(Count - 1)), Count - 1, Count)
                Dim c As New Point3d(0, 0, 0)
                For i As Integer = 0 To n - 1
                    c += Item(i)
                Next
                Return c / n
            End Get
        End Property
        Public Function ToNurbsCurve() As NurbsCurve
            Return New NurbsCurve(Me)
        End Function
    End Class

    Public Enum PointContainment
        Unset
        Inside
        Outside
        Coincident
    End Enum

End Namespace
