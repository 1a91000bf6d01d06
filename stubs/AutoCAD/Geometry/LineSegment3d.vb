' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.Geometry.LineSegment3d (AutoCAD is not on this machine).
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>The bounded straight line from StartPoint to EndPoint.</summary>
    Public Class LineSegment3d
        Private ReadOnly mStart As Point3d
        Private ReadOnly mEnd As Point3d

        Public Sub New(point1 As Point3d, point2 As Point3d)
            mStart = point1
            mEnd = point2
        End Sub

        Public ReadOnly Property StartPoint As Point3d
            Get
                Return mStart
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point3d
            Get
                Return mEnd
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return mStart.DistanceTo(mEnd)
            End Get
        End Property

        ''' <summary>
        ''' The one point where the two segments meet, within AutoCAD's point tolerance, or Nothing
        ''' when they miss each other or overlap along a stretch.
        ''' </summary>
        Public Function IntersectWith(entity As LineSegment3d) As Point3d()
            Dim d1 = mEnd - mStart
            Dim d2 = entity.mEnd - entity.mStart
            Dim cross = d1.CrossProduct(d2).Length

            If cross <= Vector3d.EqualVector * d1.Length * d2.Length Then
                ' Parallel, or a segment is a single point: they meet at one point only where an
                ' end of one lies on the other and nothing more of them is shared.
                Dim common As New List(Of Point3d)
                For Each p In {mStart, mEnd}
                    If entity.Contains(p) Then AddDistinct(common, p)
                Next
                For Each p In {entity.mStart, entity.mEnd}
                    If Contains(p) Then AddDistinct(common, p)
                Next
                If common.Count = 1 Then Return {common(0)}
                Return Nothing
            End If

            ' Parameters of the closest points of the two infinite lines.
            Dim w = mStart - entity.mStart
            Dim a = d1.DotProduct(d1)
            Dim b = d1.DotProduct(d2)
            Dim c = d2.DotProduct(d2)
            Dim d = d1.DotProduct(w)
            Dim e = d2.DotProduct(w)
            Dim denom = a * c - b * b
            Dim s = (b * e - c * d) / denom
            Dim t = (a * e - b * d) / denom

            Dim tol1 = Point3d.EqualPoint / Math.Sqrt(a)
            Dim tol2 = Point3d.EqualPoint / Math.Sqrt(c)
            If s < -tol1 OrElse s > 1 + tol1 OrElse t < -tol2 OrElse t > 1 + tol2 Then Return Nothing

            s = Math.Min(Math.Max(s, 0), 1)
            t = Math.Min(Math.Max(t, 0), 1)
            Dim p1 = mStart + d1 * s
            Dim p2 = entity.mStart + d2 * t
            If p1.DistanceTo(p2) > Point3d.EqualPoint Then Return Nothing
            Return {p1}
        End Function

        ''' <summary>Whether the point lies on this segment, within AutoCAD's point tolerance.</summary>
        Private Function Contains(point As Point3d) As Boolean
            Dim d = mEnd - mStart
            Dim lenSq = d.DotProduct(d)
            Dim t As Double = 0
            If lenSq > 0 Then t = Math.Min(Math.Max((point - mStart).DotProduct(d) / lenSq, 0), 1)
            Return point.DistanceTo(mStart + d * t) <= Point3d.EqualPoint
        End Function

        Private Shared Sub AddDistinct(points As List(Of Point3d), point As Point3d)
            For Each p In points
                If p = point Then Return
            Next
            points.Add(point)
        End Sub
    End Class

End Namespace
