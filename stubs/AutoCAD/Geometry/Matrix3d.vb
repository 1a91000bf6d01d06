' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.Geometry.Matrix3d (AutoCAD is not on this machine).
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>
    ''' A 4x4 transformation, row-major, applied to column vectors: the last column is the
    ''' translation. The default value is the zero matrix.
    ''' </summary>
    Public Structure Matrix3d
        ' Never changed after construction, so copies may share it. Nothing is the zero matrix.
        Private ReadOnly m As Double(,)

        Private Sub New(elements As Double(,))
            m = elements
        End Sub

        ''' <summary>The element in the given row and column (0 to 3).</summary>
        Friend Function Element(row As Integer, column As Integer) As Double
            If m Is Nothing Then Return 0
            Return m(row, column)
        End Function

        Private Shared Function FromAxes(xAxis As Vector3d, yAxis As Vector3d, zAxis As Vector3d, origin As Point3d) As Matrix3d
            Return New Matrix3d(New Double(3, 3) {
                {xAxis.X, yAxis.X, zAxis.X, origin.X},
                {xAxis.Y, yAxis.Y, zAxis.Y, origin.Y},
                {xAxis.Z, yAxis.Z, zAxis.Z, origin.Z},
                {0, 0, 0, 1}})
        End Function

        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                Return FromAxes(Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis, Point3d.Origin)
            End Get
        End Property

        Public Shared Function Displacement(vector As Vector3d) As Matrix3d
            Return FromAxes(Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis, Point3d.Origin + vector)
        End Function

        Public Shared Function Scaling(scaleAll As Double, center As Point3d) As Matrix3d
            Dim s = scaleAll
            Return FromAxes(New Vector3d(s, 0, 0), New Vector3d(0, s, 0), New Vector3d(0, 0, s),
                            Point3d.Origin + center.GetAsVector() * (1 - s))
        End Function

        ''' <summary>Turns by angle (radians, counter-clockwise looking down the axis) about the line through center.</summary>
        Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
            If axis.Length <= Vector3d.EqualVector Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "zero rotation axis")
            Dim u = axis.GetNormal()
            Dim c = Math.Cos(angle)
            Dim s = Math.Sin(angle)
            Dim t = 1 - c
            ' Rodrigues' formula; the columns are the turned world axes.
            Dim xAxis As New Vector3d(t * u.X * u.X + c, t * u.X * u.Y + s * u.Z, t * u.X * u.Z - s * u.Y)
            Dim yAxis As New Vector3d(t * u.X * u.Y - s * u.Z, t * u.Y * u.Y + c, t * u.Y * u.Z + s * u.X)
            Dim zAxis As New Vector3d(t * u.X * u.Z + s * u.Y, t * u.Y * u.Z - s * u.X, t * u.Z * u.Z + c)
            Dim turned = FromAxes(xAxis, yAxis, zAxis, Point3d.Origin)
            ' The center stays where it is.
            Return FromAxes(xAxis, yAxis, zAxis, center - center.GetAsVector().TransformBy(turned))
        End Function

        ''' <summary>
        ''' From the coordinates of a plane through the origin with this normal to world coordinates.
        ''' The plane's axes come from the arbitrary axis algorithm of the DXF reference.
        ''' </summary>
        Public Shared Function PlaneToWorld(normal As Vector3d) As Matrix3d
            If normal.Length <= Vector3d.EqualVector Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "zero normal")
            Dim n = normal.GetNormal()
            Dim xAxis As Vector3d
            If Math.Abs(n.X) < 1 / 64 AndAlso Math.Abs(n.Y) < 1 / 64 Then
                xAxis = Vector3d.YAxis.CrossProduct(n).GetNormal()
            Else
                xAxis = Vector3d.ZAxis.CrossProduct(n).GetNormal()
            End If
            Dim yAxis = n.CrossProduct(xAxis).GetNormal()
            Return FromAxes(xAxis, yAxis, n, Point3d.Origin)
        End Function

        Public Shared Function WorldToPlane(normal As Vector3d) As Matrix3d
            Return PlaneToWorld(normal).Inverse()
        End Function

        ''' <summary>The inverse transformation (Gauss-Jordan with partial pivoting).</summary>
        Public Function Inverse() As Matrix3d
            Dim a(3, 7) As Double
            For r = 0 To 3
                For c = 0 To 3
                    a(r, c) = Element(r, c)
                Next
                a(r, r + 4) = 1
            Next
            For col = 0 To 3
                Dim pivot = col
                For r = col + 1 To 3
                    If Math.Abs(a(r, col)) > Math.Abs(a(pivot, col)) Then pivot = r
                Next
                If Math.Abs(a(pivot, col)) < 0.000000000001 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "singular matrix")
                For c = 0 To 7
                    Dim swap = a(col, c)
                    a(col, c) = a(pivot, c)
                    a(pivot, c) = swap
                Next
                Dim p = a(col, col)
                For c = 0 To 7
                    a(col, c) /= p
                Next
                For r = 0 To 3
                    If r <> col AndAlso a(r, col) <> 0 Then
                        Dim f = a(r, col)
                        For c = 0 To 7
                            a(r, c) -= f * a(col, c)
                        Next
                    End If
                Next
            Next
            Dim result(3, 3) As Double
            For r = 0 To 3
                For c = 0 To 3
                    result(r, c) = a(r, c + 4)
                Next
            Next
            Return New Matrix3d(result)
        End Function

        ''' <summary>The product: b is applied first, then a.</summary>
        Public Shared Operator *(a As Matrix3d, b As Matrix3d) As Matrix3d
            Dim result(3, 3) As Double
            For r = 0 To 3
                For c = 0 To 3
                    Dim sum As Double = 0
                    For k = 0 To 3
                        sum += a.Element(r, k) * b.Element(k, c)
                    Next
                    result(r, c) = sum
                Next
            Next
            Return New Matrix3d(result)
        End Operator

        ''' <summary>The world coordinate system moved by this matrix.</summary>
        Public ReadOnly Property CoordinateSystem3d As CoordinateSystem3d
            Get
                Return New CoordinateSystem3d(Point3d.Origin.TransformBy(Me),
                                              Vector3d.XAxis.TransformBy(Me),
                                              Vector3d.YAxis.TransformBy(Me))
            End Get
        End Property
    End Structure

End Namespace
