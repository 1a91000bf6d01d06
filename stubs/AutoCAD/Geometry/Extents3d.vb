' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.DatabaseServices.Extents3d (AutoCAD is not on this machine).
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>An axis-aligned box, given by its lowest and highest corners.</summary>
    Public Structure Extents3d
        Private mMin As Point3d
        Private mMax As Point3d

        Public Sub New(min As Point3d, max As Point3d)
            mMin = min
            mMax = max
        End Sub

        Public ReadOnly Property MinPoint As Point3d
            Get
                Return mMin
            End Get
        End Property

        Public ReadOnly Property MaxPoint As Point3d
            Get
                Return mMax
            End Get
        End Property

        ''' <summary>Grows the box to take in the point.</summary>
        Public Sub AddPoint(point As Point3d)
            mMin = New Point3d(Math.Min(mMin.X, point.X), Math.Min(mMin.Y, point.Y), Math.Min(mMin.Z, point.Z))
            mMax = New Point3d(Math.Max(mMax.X, point.X), Math.Max(mMax.Y, point.Y), Math.Max(mMax.Z, point.Z))
        End Sub

        ''' <summary>Grows the box to take in the other box.</summary>
        Public Sub AddExtents(src As Extents3d)
            AddPoint(src.mMin)
            AddPoint(src.mMax)
        End Sub

        ''' <summary>Replaces the box by the box around its eight transformed corners.</summary>
        Public Sub TransformBy(transform As Matrix3d)
            Dim first = True
            Dim lo = mMin
            Dim hi = mMax
            For Each x In {lo.X, hi.X}
                For Each y In {lo.Y, hi.Y}
                    For Each z In {lo.Z, hi.Z}
                        Dim corner = New Point3d(x, y, z).TransformBy(transform)
                        If first Then
                            mMin = corner
                            mMax = corner
                            first = False
                        Else
                            AddPoint(corner)
                        End If
                    Next
                Next
            Next
        End Sub
    End Structure

End Namespace
