' Stand-in for AutoCAD's managed API: curves of Autodesk.AutoCAD.DatabaseServices (AutoCAD is not
' on this machine). Every curve is a chain of straight and circular pieces (CurveSeg), and the
' Curve members work on that chain.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>A straight piece, or a circular arc in a plane parallel to XY, with its parameter range.</summary>
    Friend Class CurveSeg
        Public P0 As Point3d
        Public P1 As Point3d
        Public IsArc As Boolean
        Public Center As Point3d
        Public Radius As Double
        Public StartAngle As Double
        Public Sweep As Double
        Public Param0 As Double
        Public Param1 As Double
        ''' <summary>An extended straight piece counts as an infinite line for intersections.</summary>
        Public Infinite As Boolean

        Private Const Tol As Double = 0.000000001

        Public Shared Function Straight(a As Point3d, b As Point3d, param0 As Double, param1 As Double) As CurveSeg
            Return New CurveSeg() With {.P0 = a, .P1 = b, .Param0 = param0, .Param1 = param1}
        End Function

        Public Shared Function Circular(center As Point3d, radius As Double, startAngle As Double, sweep As Double, param0 As Double, param1 As Double) As CurveSeg
            Dim s As New CurveSeg() With {.IsArc = True, .Center = center, .Radius = radius, .StartAngle = startAngle, .Sweep = sweep, .Param0 = param0, .Param1 = param1}
            s.P0 = s.PointAt(0)
            s.P1 = s.PointAt(1)
            Return s
        End Function

        ''' <summary>The piece from a to b with a polyline bulge (tan of a quarter of the sweep, positive counter-clockwise).</summary>
        Public Shared Function FromBulge(a As Point3d, b As Point3d, bulge As Double, param0 As Double, param1 As Double) As CurveSeg
            If Math.Abs(bulge) < Tol Then Return Straight(a, b, param0, param1)
            Dim chord = New Vector3d(b.X - a.X, b.Y - a.Y, 0)
            Dim d = chord.Length
            Dim mid As New Point3d((a.X + b.X) / 2, (a.Y + b.Y) / 2, a.Z)
            Dim left As New Vector3d(-chord.Y / d, chord.X / d, 0)
            Dim offset = d / 2 * (1 - bulge * bulge) / (2 * bulge)
            Dim center = mid + left * offset
            Dim sweep = 4 * Math.Atan(bulge)
            Dim start = Math.Atan2(a.Y - center.Y, a.X - center.X)
            Dim radius = Math.Sqrt((a.X - center.X) ^ 2 + (a.Y - center.Y) ^ 2)
            Dim s = Circular(center, radius, start, sweep, param0, param1)
            s.P0 = a
            s.P1 = b
            Return s
        End Function

        Public Function PointAt(t As Double) As Point3d
            If IsArc Then
                Dim angle = StartAngle + Sweep * t
                Return New Point3d(Center.X + Radius * Math.Cos(angle), Center.Y + Radius * Math.Sin(angle), Center.Z)
            End If
            Return New Point3d(P0.X + (P1.X - P0.X) * t, P0.Y + (P1.Y - P0.Y) * t, P0.Z + (P1.Z - P0.Z) * t)
        End Function

        ''' <summary>dP/dt.</summary>
        Public Function Derivative(t As Double) As Vector3d
            If IsArc Then
                Dim angle = StartAngle + Sweep * t
                Return New Vector3d(-Radius * Math.Sin(angle) * Sweep, Radius * Math.Cos(angle) * Sweep, 0)
            End If
            Return P1 - P0
        End Function

        Public ReadOnly Property Length As Double
            Get
                If IsArc Then Return Math.Abs(Sweep) * Radius
                Return P0.DistanceTo(P1)
            End Get
        End Property

        Public Function ParamAt(t As Double) As Double
            Return Param0 + (Param1 - Param0) * t
        End Function

        ''' <summary>The t (0 to 1) of the point of the piece nearest to p.</summary>
        Public Function ClosestT(p As Point3d) As Double
            If IsArc Then
                If Math.Abs(Sweep) < Tol Then Return 0
                Dim angle = Math.Atan2(p.Y - Center.Y, p.X - Center.X)
                Dim rel = (angle - StartAngle) * Math.Sign(Sweep)
                Dim full = 2 * Math.PI
                rel = ((rel Mod full) + full) Mod full
                Dim span = Math.Abs(Sweep)
                If rel <= span + Tol Then Return Math.Min(1, rel / span)
                Return If(p.DistanceTo(P0) <= p.DistanceTo(P1), 0, 1)
            End If
            Dim v = P1 - P0
            Dim len2 = v.DotProduct(v)
            If len2 < Tol Then Return 0
            Dim t = (p - P0).DotProduct(v) / len2
            If Infinite Then Return t
            Return Math.Max(0, Math.Min(1, t))
        End Function

        Public Function Sample() As IEnumerable(Of Point3d)
            If Not IsArc Then Return {P0, P1}
            Dim n = Math.Max(8, CInt(Math.Ceiling(Math.Abs(Sweep) / (Math.PI / 32))))
            Return Enumerable.Range(0, n + 1).Select(Function(i) PointAt(i / n))
        End Function

        ' ---- intersections, in the XY plane (Z taken from the first piece) ----

        Public Shared Function Intersections(a As List(Of CurveSeg), b As List(Of CurveSeg)) As List(Of Point3d)
            Dim result As New List(Of Point3d)
            For Each s In a
                For Each o In b
                    For Each p In s.IntersectWith(o)
                        If Not result.Any(Function(q) q.DistanceTo(p) < 0.000001) Then result.Add(p)
                    Next
                Next
            Next
            Return result
        End Function

        Private Function IntersectWith(o As CurveSeg) As List(Of Point3d)
            Dim result As New List(Of Point3d)
            If Not IsArc AndAlso Not o.IsArc Then
                Dim r = P1 - P0
                Dim s = o.P1 - o.P0
                Dim denom = r.X * s.Y - r.Y * s.X
                If Math.Abs(denom) < Tol Then Return result
                Dim qp = o.P0 - P0
                Dim t = (qp.X * s.Y - qp.Y * s.X) / denom
                Dim u = (qp.X * r.Y - qp.Y * r.X) / denom
                If InRange(t, Infinite) AndAlso InRange(u, o.Infinite) Then result.Add(PointAt(t))
                Return result
            End If
            If IsArc AndAlso o.IsArc Then
                Dim dx = o.Center.X - Center.X, dy = o.Center.Y - Center.Y
                Dim d = Math.Sqrt(dx * dx + dy * dy)
                If d < Tol OrElse d > Radius + o.Radius + Tol OrElse d < Math.Abs(Radius - o.Radius) - Tol Then Return result
                Dim along = (Radius * Radius - o.Radius * o.Radius + d * d) / (2 * d)
                Dim h = Math.Sqrt(Math.Max(0, Radius * Radius - along * along))
                Dim mx = Center.X + along * dx / d, my = Center.Y + along * dy / d
                For Each sign In {1, -1}
                    Dim p As New Point3d(mx + sign * h * dy / d, my - sign * h * dx / d, Center.Z)
                    If OnArc(p) AndAlso o.OnArc(p) AndAlso Not result.Any(Function(q) q.DistanceTo(p) < 0.000001) Then result.Add(p)
                Next
                Return result
            End If
            Dim line = If(IsArc, o, Me)
            Dim arc = If(IsArc, Me, o)
            Dim v = line.P1 - line.P0
            Dim fx = line.P0.X - arc.Center.X, fy = line.P0.Y - arc.Center.Y
            Dim qa = v.X * v.X + v.Y * v.Y
            Dim qb = 2 * (fx * v.X + fy * v.Y)
            Dim qc = fx * fx + fy * fy - arc.Radius * arc.Radius
            Dim disc = qb * qb - 4 * qa * qc
            If qa < Tol OrElse disc < -Tol Then Return result
            disc = Math.Sqrt(Math.Max(0, disc))
            For Each t In {(-qb - disc) / (2 * qa), (-qb + disc) / (2 * qa)}
                If InRange(t, line.Infinite) Then
                    Dim p = line.PointAt(t)
                    Dim onPlane As New Point3d(p.X, p.Y, If(IsArc, Center.Z, p.Z))
                    If arc.OnArc(onPlane) AndAlso Not result.Any(Function(q) q.DistanceTo(onPlane) < 0.000001) Then result.Add(onPlane)
                End If
            Next
            Return result
        End Function

        Private Shared Function InRange(t As Double, infinite As Boolean) As Boolean
            Return infinite OrElse (t >= -0.000000001 AndAlso t <= 1.000000001)
        End Function

        Private Function OnArc(p As Point3d) As Boolean
            Dim t = ClosestT(p)
            Return PointAt(t).DistanceTo(New Point3d(p.X, p.Y, Center.Z)) < 0.000001
        End Function
    End Class

    Public MustInherit Class Curve
        Inherits Entity

        ''' <summary>The pieces of the curve, in order, with their parameter ranges.</summary>
        Friend MustOverride Function Segments() As List(Of CurveSeg)

        Friend Function Segments(extend As Boolean) As List(Of CurveSeg)
            Dim segs = Segments()
            ' Only a Line is extended here. For every other curve the extend flag changes nothing,
            ' whereas AutoCAD's GetClosestPointTo with extend also extends other curves, for
            ' example an arc to its full circle.
            If extend AndAlso TypeOf Me Is Line Then segs(0).Infinite = True
            Return segs
        End Function

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return Segments().SelectMany(Function(s) s.Sample())
        End Function

        Public ReadOnly Property StartPoint As Point3d
            Get
                Return Segments().First().P0
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point3d
            Get
                Return Segments().Last().P1
            End Get
        End Property

        Public ReadOnly Property StartParam As Double
            Get
                Return Segments().First().Param0
            End Get
        End Property

        Public ReadOnly Property EndParam As Double
            Get
                Return Segments().Last().Param1
            End Get
        End Property

        Private Function SegmentAtParam(param As Double, ByRef t As Double) As CurveSeg
            Dim segs = Segments()
            Const tol As Double = 0.000000001
            If param < segs.First().Param0 - tol OrElse param > segs.Last().Param1 + tol Then
                Throw New Runtime.Exception(ErrorStatus.InvalidInput, "parameter " & param & " off the curve")
            End If
            For Each s In segs
                If param <= s.Param1 + tol OrElse s Is segs.Last() Then
                    Dim span = s.Param1 - s.Param0
                    t = If(span = 0, 0, Math.Max(0, Math.Min(1, (param - s.Param0) / span)))
                    Return s
                End If
            Next
            Return Nothing
        End Function

        Public Function GetPointAtParameter(value As Double) As Point3d
            Dim t As Double
            Return SegmentAtParam(value, t).PointAt(t)
        End Function

        Public Function GetParameterAtPoint(point As Point3d) As Double
            For Each s In Segments()
                Dim t = s.ClosestT(point)
                If s.PointAt(t).DistanceTo(point) < 0.00001 Then Return s.ParamAt(t)
            Next
            Throw New Runtime.Exception(ErrorStatus.InvalidInput, "point not on the curve")
        End Function

        Public Function GetDistanceAtParameter(value As Double) As Double
            Dim t As Double
            Dim target = SegmentAtParam(value, t)
            Dim total = 0.0
            For Each s In Segments()
                If s.Param0 = target.Param0 AndAlso s.Param1 = target.Param1 Then Return total + s.Length * t
                total += s.Length
            Next
            Return total
        End Function

        Friend Function GetParameterAtDistance(dist As Double) As Double
            Dim total = 0.0
            Dim segs = Segments()
            If dist < -0.000001 OrElse dist > segs.Sum(Function(s) s.Length) + 0.000001 Then
                Throw New Runtime.Exception(ErrorStatus.InvalidInput, "distance " & dist & " off the curve")
            End If
            For Each s In segs
                If dist <= total + s.Length OrElse s Is segs.Last() Then
                    Dim t = If(s.Length = 0, 0, Math.Max(0, Math.Min(1, (dist - total) / s.Length)))
                    Return s.ParamAt(t)
                End If
                total += s.Length
            Next
            Return segs.Last().Param1
        End Function

        Public Function GetPointAtDist(value As Double) As Point3d
            Return GetPointAtParameter(GetParameterAtDistance(value))
        End Function

        Public Function GetDistAtPoint(point As Point3d) As Double
            Return GetDistanceAtParameter(GetParameterAtPoint(point))
        End Function

        Public Function GetFirstDerivative(value As Double) As Vector3d
            Dim t As Double
            Dim s = SegmentAtParam(value, t)
            Dim span = s.Param1 - s.Param0
            Return s.Derivative(t) / If(span = 0, 1, span)
        End Function

        Public Function GetFirstDerivative(point As Point3d) As Vector3d
            Return GetFirstDerivative(GetParameterAtPoint(point))
        End Function

        Public Function GetClosestPointTo(givenPoint As Point3d, extend As Boolean) As Point3d
            Dim best As Point3d = StartPoint
            Dim bestDistance = Double.MaxValue
            For Each s In Segments(extend)
                Dim p = s.PointAt(s.ClosestT(givenPoint))
                If p.DistanceTo(givenPoint) < bestDistance Then
                    best = p
                    bestDistance = p.DistanceTo(givenPoint)
                End If
            Next
            Return best
        End Function

        Public Overridable ReadOnly Property Closed As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property CurveLength As Double
            Get
                Return Segments().Sum(Function(s) s.Length)
            End Get
        End Property

        ''' <summary>Straight pieces as Lines and circular ones as Arcs.</summary>
        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            For Each s In Segments()
                Dim piece As Entity
                If s.IsArc Then
                    Dim a0 = If(s.Sweep > 0, s.StartAngle, s.StartAngle + s.Sweep)
                    piece = New Arc(s.Center, s.Radius, a0, a0 + Math.Abs(s.Sweep))
                Else
                    piece = New Line(s.P0, s.P1)
                End If
                piece.Layer = Layer
                piece.ColorIndex = ColorIndex
                piece.Linetype = Linetype
                entitySet.Add(piece)
            Next
        End Sub
    End Class

    Friend Module Polygon
        Public Function SignedArea(pts As List(Of Point3d)) As Double
            Dim a = 0.0
            For i = 0 To pts.Count - 1
                Dim p = pts(i), q = pts((i + 1) Mod pts.Count)
                a += p.X * q.Y - q.X * p.Y
            Next
            Return a / 2
        End Function

        Public Function Centroid(pts As List(Of Point3d)) As Point2d
            Dim a = SignedArea(pts)
            If Math.Abs(a) < 0.000000000001 Then Return New Point2d(pts.Average(Function(p) p.X), pts.Average(Function(p) p.Y))
            Dim cx = 0.0, cy = 0.0
            For i = 0 To pts.Count - 1
                Dim p = pts(i), q = pts((i + 1) Mod pts.Count)
                Dim f = p.X * q.Y - q.X * p.Y
                cx += (p.X + q.X) * f
                cy += (p.Y + q.Y) * f
            Next
            Return New Point2d(cx / (6 * a), cy / (6 * a))
        End Function
    End Module

    Public Class Line
        Inherits Curve

        Public Sub New()
        End Sub

        Public Sub New(pointer1 As Point3d, pointer2 As Point3d)
            StartPoint = pointer1
            EndPoint = pointer2
        End Sub

        Public Shadows Property StartPoint As Point3d
        Public Shadows Property EndPoint As Point3d
        Public Property Normal As Vector3d = Vector3d.ZAxis

        Friend Overrides Function Segments() As List(Of CurveSeg)
            Return New List(Of CurveSeg) From {CurveSeg.Straight(StartPoint, EndPoint, 0, StartPoint.DistanceTo(EndPoint))}
        End Function

        Public ReadOnly Property Length As Double
            Get
                Return StartPoint.DistanceTo(EndPoint)
            End Get
        End Property

        ''' <summary>
        ''' Only the two end points are moved and Normal keeps its old value, whereas AutoCAD
        ''' transforms a line's normal along with its points.
        ''' </summary>
        Public Overrides Sub TransformBy(transform As Matrix3d)
            StartPoint = StartPoint.TransformBy(transform)
            EndPoint = EndPoint.TransformBy(transform)
        End Sub
    End Class

    ''' <summary>A lightweight polyline: 2D vertices with bulges at an elevation.</summary>
    Public Class Polyline
        Inherits Curve

        Friend ReadOnly Vertices As New List(Of PolylineVertex)

        Friend Class PolylineVertex
            Public Point As Point2d
            Public Bulge As Double
            Public StartWidth As Double
            Public EndWidth As Double
        End Class

        Public Sub New()
        End Sub

        Public Sub New(vertices As Integer)
        End Sub

        Public Property Elevation As Double
        Public Property Normal As Vector3d = Vector3d.ZAxis
        Private _closed As Boolean

        <NotSaved>
        Public Overrides ReadOnly Property Closed As Boolean
            Get
                Return _closed
            End Get
        End Property

        Public Property IsClosed As Boolean
            Get
                Return _closed
            End Get
            Set(value As Boolean)
                _closed = value
            End Set
        End Property

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return Vertices.Count
            End Get
        End Property

        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            Vertices.Insert(index, New PolylineVertex() With {.Point = pt, .Bulge = bulge, .StartWidth = startWidth, .EndWidth = endWidth})
        End Sub

        Public Function GetPoint2dAt(index As Integer) As Point2d
            Return Vertices(index).Point
        End Function

        Friend Function GetPoint3dAt(index As Integer) As Point3d
            Return New Point3d(Vertices(index).Point.X, Vertices(index).Point.Y, Elevation)
        End Function

        Friend Overrides Function Segments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            If Vertices.Count = 0 Then Throw New Runtime.Exception(ErrorStatus.DegenerateGeometry, "polyline without vertices")
            Dim count = If(_closed, Vertices.Count, Vertices.Count - 1)
            If count < 1 Then
                segs.Add(CurveSeg.Straight(GetPoint3dAt(0), GetPoint3dAt(0), 0, 0))
                Return segs
            End If
            For i = 0 To count - 1
                Dim j = (i + 1) Mod Vertices.Count
                segs.Add(CurveSeg.FromBulge(GetPoint3dAt(i), GetPoint3dAt(j), Vertices(i).Bulge, i, i + 1))
            Next
            Return segs
        End Function

        Public ReadOnly Property Length As Double
            Get
                Return CurveLength
            End Get
        End Property

        ''' <summary>
        ''' Normal is never changed, widths are not scaled, and the elevation is taken from the
        ''' first vertex alone. AutoCAD transforms the normal and scales the widths when it scales a
        ''' polyline.
        ''' </summary>
        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim mirrored = Vector3d.XAxis.TransformBy(transform).CrossProduct(Vector3d.YAxis.TransformBy(transform)).Z < 0
            For i = 0 To Vertices.Count - 1
                Dim p = GetPoint3dAt(i).TransformBy(transform)
                Vertices(i).Point = New Point2d(p.X, p.Y)
                If i = 0 Then Elevation = p.Z
                If mirrored Then Vertices(i).Bulge = -Vertices(i).Bulge
            Next
        End Sub

        Friend Overrides Sub WriteExtra(fields As List(Of KeyValuePair(Of String, String)), withOwned As Boolean)
            fields.Add(New KeyValuePair(Of String, String)("Vertices", DwgText.List(Vertices.Select(Function(v) _
                DwgText.Num(v.Point.X) & "," & DwgText.Num(v.Point.Y) & "," & DwgText.Num(v.Bulge) & "," & DwgText.Num(v.StartWidth) & "," & DwgText.Num(v.EndWidth)))))
        End Sub

        Friend Overrides Sub ReadExtra(fields As Dictionary(Of String, String))
            Dim value As String = Nothing
            If Not fields.TryGetValue("Vertices", value) Then Return
            For Each item In DwgText.Items(value)
                Dim c = DwgText.Numbers(item)
                Vertices.Add(New PolylineVertex() With {.Point = New Point2d(c(0), c(1)), .Bulge = If(c.Length > 2, c(2), 0), .StartWidth = If(c.Length > 3, c(3), 0), .EndWidth = If(c.Length > 4, c(4), 0)})
            Next
        End Sub
    End Class

    ''' <summary>A 2D polyline of the older kind: vertices in the plane of its elevation, with bulges.</summary>
    Public Class Polyline2d
        Inherits Curve

        Friend ReadOnly Points As New List(Of Point3d)
        Friend ReadOnly Bulges As New List(Of Double)
        Private _closed As Boolean

        Public Sub New()
        End Sub

        Public Property Elevation As Double
        Public Property Normal As Vector3d = Vector3d.ZAxis

        <NotSaved>
        Public Overrides ReadOnly Property Closed As Boolean
            Get
                Return _closed
            End Get
        End Property

        Public Property IsClosed As Boolean
            Get
                Return _closed
            End Get
            Set(value As Boolean)
                _closed = value
            End Set
        End Property

        Friend Sub AddVertex(p As Point3d, bulge As Double)
            Points.Add(New Point3d(p.X, p.Y, Elevation))
            Bulges.Add(bulge)
        End Sub

        Friend Overrides Function Segments() As List(Of CurveSeg)
            Dim segs As New List(Of CurveSeg)
            If Points.Count = 0 Then Throw New Runtime.Exception(ErrorStatus.DegenerateGeometry, "polyline without vertices")
            Dim count = If(_closed, Points.Count, Points.Count - 1)
            If count < 1 Then
                segs.Add(CurveSeg.Straight(Points(0), Points(0), 0, 0))
                Return segs
            End If
            For i = 0 To count - 1
                segs.Add(CurveSeg.FromBulge(Points(i), Points((i + 1) Mod Points.Count), Bulges(i), i, i + 1))
            Next
            Return segs
        End Function

        Public ReadOnly Property Length As Double
            Get
                Return CurveLength
            End Get
        End Property

        ''' <summary>
        ''' In this stub only the points move. Bulges are not negated under a mirroring transform,
        ''' and Elevation and Normal keep their old values. AutoCAD mirrors the arc pieces and
        ''' updates the plane of the polyline.
        ''' </summary>
        Public Overrides Sub TransformBy(transform As Matrix3d)
            For i = 0 To Points.Count - 1
                Points(i) = Points(i).TransformBy(transform)
            Next
        End Sub

        Friend Overrides Sub WriteExtra(fields As List(Of KeyValuePair(Of String, String)), withOwned As Boolean)
            fields.Add(New KeyValuePair(Of String, String)("Vertices", DwgText.List(Points.Select(Function(p, i) _
                DwgText.Num(p.X) & "," & DwgText.Num(p.Y) & "," & DwgText.Num(Bulges(i))))))
        End Sub

        Friend Overrides Sub ReadExtra(fields As Dictionary(Of String, String))
            Dim value As String = Nothing
            If Not fields.TryGetValue("Vertices", value) Then Return
            For Each item In DwgText.Items(value)
                Dim c = DwgText.Numbers(item)
                Points.Add(New Point3d(c(0), c(1), Elevation))
                Bulges.Add(If(c.Length > 2, c(2), 0))
            Next
        End Sub
    End Class

    Public Class Circle
        Inherits Curve

        Public Sub New()
        End Sub

        Public Sub New(center As Point3d, normal As Vector3d, radius As Double)
            Me.Center = center
            Me.Normal = normal
            Me.Radius = radius
        End Sub

        Public Property Center As Point3d
        Public Property Radius As Double
        Public Property Normal As Vector3d = Vector3d.ZAxis

        <NotSaved>
        Public Overrides ReadOnly Property Closed As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overrides Function Segments() As List(Of CurveSeg)
            Return New List(Of CurveSeg) From {CurveSeg.Circular(Center, Radius, 0, 2 * Math.PI, 0, 2 * Math.PI)}
        End Function

        ''' <summary>
        ''' Normal is left as it was, and the radius is scaled by the length of the transformed X
        ''' axis alone. AutoCAD transforms the circle's normal as well.
        ''' </summary>
        Public Overrides Sub TransformBy(transform As Matrix3d)
            Center = Center.TransformBy(transform)
            Radius *= Vector3d.XAxis.TransformBy(transform).Length
        End Sub
    End Class

    Public Class Arc
        Inherits Curve

        Public Sub New()
        End Sub

        Public Sub New(center As Point3d, radius As Double, startAngle As Double, endAngle As Double)
            Me.Center = center
            Me.Radius = radius
            Me.StartAngle = startAngle
            Me.EndAngle = endAngle
        End Sub

        Public Property Center As Point3d
        Public Property Radius As Double
        Public Property StartAngle As Double
        Public Property EndAngle As Double
        Public Property Normal As Vector3d = Vector3d.ZAxis

        Friend Overrides Function Segments() As List(Of CurveSeg)
            Dim sweep = EndAngle - StartAngle
            While sweep <= 0
                sweep += 2 * Math.PI
            End While
            Return New List(Of CurveSeg) From {CurveSeg.Circular(Center, Radius, StartAngle, sweep, StartAngle, StartAngle + sweep)}
        End Function

        Public ReadOnly Property Length As Double
            Get
                Return CurveLength
            End Get
        End Property

        ''' <summary>
        ''' The angles are only turned by the direction of the transformed X axis, and Normal is
        ''' left unchanged. So a mirroring transform gives the arc on the wrong side here, whereas
        ''' AutoCAD produces the mirrored arc.
        ''' </summary>
        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim x = Vector3d.XAxis.TransformBy(transform)
            Dim turn = Math.Atan2(x.Y, x.X)
            Center = Center.TransformBy(transform)
            Radius *= x.Length
            StartAngle += turn
            EndAngle += turn
        End Sub
    End Class

End Namespace
