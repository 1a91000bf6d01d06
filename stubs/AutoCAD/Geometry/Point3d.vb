' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.Geometry.Point3d (AutoCAD is not on this machine).
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>A point in space. The default value is the origin.</summary>
    Public Structure Point3d
        ''' <summary>AutoCAD's global tolerance for equal points.</summary>
        Friend Const EqualPoint As Double = 0.0000000001

        Private ReadOnly mX As Double
        Private ReadOnly mY As Double
        Private ReadOnly mZ As Double

        Public Sub New(x As Double, y As Double, z As Double)
            mX = x
            mY = y
            mZ = z
        End Sub

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        Public ReadOnly Property X As Double
            Get
                Return mX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return mY
            End Get
        End Property

        Public ReadOnly Property Z As Double
            Get
                Return mZ
            End Get
        End Property

        ''' <summary>Coordinate 0, 1 or 2: X, Y or Z.</summary>
        Public ReadOnly Property Coordinate(index As Integer) As Double
            Get
                Select Case index
                    Case 0 : Return mX
                    Case 1 : Return mY
                    Case 2 : Return mZ
                    Case Else : Throw New ArgumentOutOfRangeException(NameOf(index))
                End Select
            End Get
        End Property

        Public Function DistanceTo(point As Point3d) As Double
            Return (point - Me).Length
        End Function

        Public Function GetAsVector() As Vector3d
            Return New Vector3d(mX, mY, mZ)
        End Function

        ''' <summary>The point moved by the matrix, translation included.</summary>
        Public Function TransformBy(leftSide As Matrix3d) As Point3d
            Dim m = leftSide
            Dim x = m.Element(0, 0) * mX + m.Element(0, 1) * mY + m.Element(0, 2) * mZ + m.Element(0, 3)
            Dim y = m.Element(1, 0) * mX + m.Element(1, 1) * mY + m.Element(1, 2) * mZ + m.Element(1, 3)
            Dim z = m.Element(2, 0) * mX + m.Element(2, 1) * mY + m.Element(2, 2) * mZ + m.Element(2, 3)
            Dim w = m.Element(3, 0) * mX + m.Element(3, 1) * mY + m.Element(3, 2) * mZ + m.Element(3, 3)
            If w <> 0 AndAlso w <> 1 Then Return New Point3d(x / w, y / w, z / w)
            Return New Point3d(x, y, z)
        End Function

        ''' <summary>Exact equality of the coordinates.</summary>
        Public Overloads Function Equals(point As Point3d) As Boolean
            Return mX = point.mX AndAlso mY = point.mY AndAlso mZ = point.mZ
        End Function

        ''' <summary>Equal within AutoCAD's global point tolerance.</summary>
        Public Shared Operator =(a As Point3d, b As Point3d) As Boolean
            Return a.DistanceTo(b) <= EqualPoint
        End Operator

        Public Shared Operator <>(a As Point3d, b As Point3d) As Boolean
            Return Not a = b
        End Operator

        Public Shared Operator +(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.mX + v.X, p.mY + v.Y, p.mZ + v.Z)
        End Operator

        Public Shared Operator -(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.mX - v.X, p.mY - v.Y, p.mZ - v.Z)
        End Operator

        Public Shared Operator -(a As Point3d, b As Point3d) As Vector3d
            Return New Vector3d(a.mX - b.mX, a.mY - b.mY, a.mZ - b.mZ)
        End Operator

        Public Overrides Function ToString() As String
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Return "(" & mX.ToString(inv) & "," & mY.ToString(inv) & "," & mZ.ToString(inv) & ")"
        End Function
    End Structure

End Namespace
