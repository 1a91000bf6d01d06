' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.Geometry.Vector3d (AutoCAD is not on this machine).
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>A direction and length in space. The default value is the zero vector.</summary>
    Public Structure Vector3d
        ''' <summary>AutoCAD's global tolerance for equal vectors.</summary>
        Friend Const EqualVector As Double = 0.000000000001

        Private ReadOnly mX As Double
        Private ReadOnly mY As Double
        Private ReadOnly mZ As Double

        Public Sub New(x As Double, y As Double, z As Double)
            mX = x
            mY = y
            mZ = z
        End Sub

        Public Shared ReadOnly Property XAxis As Vector3d
            Get
                Return New Vector3d(1, 0, 0)
            End Get
        End Property

        Public Shared ReadOnly Property YAxis As Vector3d
            Get
                Return New Vector3d(0, 1, 0)
            End Get
        End Property

        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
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

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(mX * mX + mY * mY + mZ * mZ)
            End Get
        End Property

        ''' <summary>The unit vector in this direction; a zero vector is returned unchanged.</summary>
        Public Function GetNormal() As Vector3d
            Dim len = Length
            If len <= EqualVector Then Return Me
            Return Me / len
        End Function

        ''' <summary>The vector turned and scaled by the matrix; translation does not apply.</summary>
        Public Function TransformBy(leftSide As Matrix3d) As Vector3d
            Dim m = leftSide
            Return New Vector3d(m.Element(0, 0) * mX + m.Element(0, 1) * mY + m.Element(0, 2) * mZ,
                                m.Element(1, 0) * mX + m.Element(1, 1) * mY + m.Element(1, 2) * mZ,
                                m.Element(2, 0) * mX + m.Element(2, 1) * mY + m.Element(2, 2) * mZ)
        End Function

        Public Function DotProduct(v As Vector3d) As Double
            Return mX * v.mX + mY * v.mY + mZ * v.mZ
        End Function

        Public Function CrossProduct(v As Vector3d) As Vector3d
            Return New Vector3d(mY * v.mZ - mZ * v.mY, mZ * v.mX - mX * v.mZ, mX * v.mY - mY * v.mX)
        End Function

        Public Shared Operator +(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.mX + b.mX, a.mY + b.mY, a.mZ + b.mZ)
        End Operator

        Public Shared Operator -(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.mX - b.mX, a.mY - b.mY, a.mZ - b.mZ)
        End Operator

        Public Shared Operator -(v As Vector3d) As Vector3d
            Return New Vector3d(-v.mX, -v.mY, -v.mZ)
        End Operator

        Public Shared Operator *(v As Vector3d, factor As Double) As Vector3d
            Return New Vector3d(v.mX * factor, v.mY * factor, v.mZ * factor)
        End Operator

        Public Shared Operator /(v As Vector3d, divisor As Double) As Vector3d
            Return New Vector3d(v.mX / divisor, v.mY / divisor, v.mZ / divisor)
        End Operator
    End Structure

End Namespace
