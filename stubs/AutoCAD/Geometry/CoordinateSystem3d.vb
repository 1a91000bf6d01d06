' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.Geometry.CoordinateSystem3d (AutoCAD is not on this machine).
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>An origin with X and Y axes; the Z axis follows from them.</summary>
    Public Structure CoordinateSystem3d
        Private ReadOnly mOrigin As Point3d
        Private ReadOnly mXaxis As Vector3d
        Private ReadOnly mYaxis As Vector3d

        Public Sub New(origin As Point3d, xAxis As Vector3d, yAxis As Vector3d)
            mOrigin = origin
            mXaxis = xAxis
            mYaxis = yAxis
        End Sub

        Public ReadOnly Property Origin As Point3d
            Get
                Return mOrigin
            End Get
        End Property

        Public ReadOnly Property Xaxis As Vector3d
            Get
                Return mXaxis
            End Get
        End Property

        Public ReadOnly Property Yaxis As Vector3d
            Get
                Return mYaxis
            End Get
        End Property

        ''' <summary>Xaxis cross Yaxis, of unit length.</summary>
        Public ReadOnly Property Zaxis As Vector3d
            Get
                Return mXaxis.CrossProduct(mYaxis).GetNormal()
            End Get
        End Property
    End Structure

End Namespace
