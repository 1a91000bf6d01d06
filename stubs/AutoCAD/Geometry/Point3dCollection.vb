' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.Geometry.Point3dCollection (AutoCAD is not on this machine).
Namespace Autodesk.AutoCAD.Geometry

    ''' <summary>A list of points, filled for example by Entity.IntersectWith.</summary>
    Public Class Point3dCollection
        Implements IEnumerable

        Private ReadOnly points As New List(Of Point3d)

        Public Sub New()
        End Sub

        ''' <summary>Adds the point at the end and returns its index.</summary>
        Public Function Add(value As Point3d) As Integer
            points.Add(value)
            Return points.Count - 1
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return points.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Point3d
            Get
                Return points(index)
            End Get
        End Property

        Public Sub Clear()
            points.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return points.GetEnumerator()
        End Function
    End Class

End Namespace
