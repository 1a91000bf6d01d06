' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.Geometry.Point2d (AutoCAD is not on this machine).
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>A point in the plane. The default value is the origin.</summary>
    Public Structure Point2d
        Private ReadOnly mX As Double
        Private ReadOnly mY As Double

        Public Sub New(x As Double, y As Double)
            mX = x
            mY = y
        End Sub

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

        ''' <summary>Equal within AutoCAD's global point tolerance.</summary>
        Public Shared Operator =(a As Point2d, b As Point2d) As Boolean
            Return Math.Sqrt((a.mX - b.mX) ^ 2 + (a.mY - b.mY) ^ 2) <= Point3d.EqualPoint
        End Operator

        Public Shared Operator <>(a As Point2d, b As Point2d) As Boolean
            Return Not a = b
        End Operator
    End Structure

End Namespace
