' Stand-in for AutoCAD's managed API: texts, blocks, hatches, dimensions, viewports and regions of
' Autodesk.AutoCAD.DatabaseServices (AutoCAD is not on this machine).
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
        TextAlign = 3
        TextMid = 4
        TextFit = 5
    End Enum

    Public Enum TextVerticalMode
        TextBase = 0
        TextBottom = 1
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    Public Enum AttachmentPoint
        TopLeft = 1
        TopCenter = 2
        TopRight = 3
        MiddleLeft = 4
        MiddleCenter = 5
        MiddleRight = 6
        BottomLeft = 7
        BottomCenter = 8
        BottomRight = 9
    End Enum

    ''' <summary>
    ''' Scale3d is declared in DatabaseServices here, while AutoCAD keeps it in
    ''' Autodesk.AutoCAD.Geometry. Only its three components and two constructors are present.
    ''' </summary>
    Public Structure Scale3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(value As Double)
            X = value : Y = value : Z = value
        End Sub

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure

    ''' <summary>Single-line text. Left-aligned text sits at Position, other alignments at AlignmentPoint.</summary>
    Public Class DBText
        Inherits Entity

        Public Property Position As Point3d
        Public Property AlignmentPoint As Point3d
        Public Property Height As Double = 2.5
        Public Property Rotation As Double
        Public Property WidthFactor As Double = 1
        Public Property TextString As String = ""
        Public Property HorizontalMode As TextHorizontalMode = TextHorizontalMode.TextLeft
        Public Property VerticalMode As TextVerticalMode = TextVerticalMode.TextBase
        Public Property TextStyleName As String = "Standard"

        Friend ReadOnly Property IsDefaultAlignment As Boolean
            Get
                Return HorizontalMode = TextHorizontalMode.TextLeft AndAlso VerticalMode = TextVerticalMode.TextBase
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim x = Vector3d.XAxis.TransformBy(transform)
            Position = Position.TransformBy(transform)
            AlignmentPoint = AlignmentPoint.TransformBy(transform)
            Rotation += Math.Atan2(x.Y, x.X)
            Height *= x.Length
        End Sub

        ''' <summary>
        ''' The extents are estimated as a box 0.8 times the height wide for each character, turned
        ''' by Rotation about the anchor. AutoCAD measures them from the font instead.
        ''' </summary>
        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim anchor = If(IsDefaultAlignment, Position, AlignmentPoint)
            Dim w = Height * WidthFactor * 0.8 * Math.Max(1, If(TextString, "").Length)
            Dim dx = If(IsDefaultAlignment OrElse HorizontalMode = TextHorizontalMode.TextLeft, 0, If(HorizontalMode = TextHorizontalMode.TextRight, -w, -w / 2))
            Dim dy = If(VerticalMode = TextVerticalMode.TextTop, -Height, If(VerticalMode = TextVerticalMode.TextVerticalMid, -Height / 2, 0))
            Dim c = Math.Cos(Rotation), s = Math.Sin(Rotation)
            Return {New Point3d(dx, dy, 0), New Point3d(dx + w, dy, 0), New Point3d(dx + w, dy + Height, 0), New Point3d(dx, dy + Height, 0)}.Select(
                Function(p) New Point3d(anchor.X + p.X * c - p.Y * s, anchor.Y + p.X * s + p.Y * c, anchor.Z))
        End Function
    End Class

    Public Class MText
        Inherits Entity

        Public Property Location As Point3d
        Public Property Contents As String = ""
        Public Property TextHeight As Double = 2.5
        Public Property Width As Double
        Public Property Rotation As Double
        Public Property Attachment As AttachmentPoint = AttachmentPoint.TopLeft

        ''' <summary>
        ''' Text returns Contents unchanged, format codes included, whereas AutoCAD's MText.Text
        ''' gives the text with its format codes removed.
        ''' </summary>
        Public ReadOnly Property Text As String
            Get
                Return Contents
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim x = Vector3d.XAxis.TransformBy(transform)
            Location = Location.TransformBy(transform)
            Rotation += Math.Atan2(x.Y, x.X)
            TextHeight *= x.Length
            Width *= x.Length
        End Sub

        ''' <summary>
        ''' Only Location and one corner below and to the right of it are returned. Attachment,
        ''' Rotation and wrapped lines do not shape these extents as they do in AutoCAD.
        ''' </summary>
        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim w = If(Width > 0, Width, TextHeight * 0.8 * Math.Max(1, Contents.Length))
            Return {Location, New Point3d(Location.X + w, Location.Y - TextHeight, Location.Z)}
        End Function
    End Class

    ''' <summary>An attribute of a block definition; TextString is its default value.</summary>
    Public Class AttributeDefinition
        Inherits DBText

        Public Property Tag As String = ""
        Public Property Prompt As String = ""
        Public Property Constant As Boolean
        Public Property Invisible As Boolean
        Public Property Verifiable As Boolean
        Public Property Preset As Boolean
    End Class

    ''' <summary>An attribute of a block reference.</summary>
    Public Class AttributeReference
        Inherits DBText

        Public Property Tag As String = ""
        Public Property Invisible As Boolean

        ''' <summary>Takes tag, value and text settings from the definition, placed by the block's transform.</summary>
        Public Sub SetAttributeFromBlock(attDef As AttributeDefinition, blockTransform As Matrix3d)
            Tag = attDef.Tag
            TextString = attDef.TextString
            Invisible = attDef.Invisible
            Layer = attDef.Layer
            ColorIndex = attDef.ColorIndex
            Height = attDef.Height
            WidthFactor = attDef.WidthFactor
            Rotation = attDef.Rotation
            HorizontalMode = attDef.HorizontalMode
            VerticalMode = attDef.VerticalMode
            TextStyleName = attDef.TextStyleName
            Position = attDef.Position
            AlignmentPoint = attDef.AlignmentPoint
            TransformBy(blockTransform)
        End Sub
    End Class

    ''' <summary>The attributes a block reference owns.</summary>
    Public Class AttributeCollection
        Implements IEnumerable(Of ObjectId)

        Private ReadOnly owner As BlockReference

        Friend Sub New(owner As BlockReference)
            Me.owner = owner
        End Sub

        Public Function AppendAttribute(attribute As AttributeReference) As ObjectId
            If owner.Db Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NotInDatabase, "block reference not in a drawing")
            Dim id = owner.Db.AddObject(attribute, owner.HandleValue)
            owner.AttributeHandles.Add(id.Value)
            Return id
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return owner.Attributes().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ObjectId
            Get
                Return owner.Attributes()(index).ObjectId
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return owner.Attributes().Select(Function(a) a.ObjectId).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class BlockReference
        Inherits Entity

        Friend ReadOnly AttributeHandles As New List(Of Long)

        Public Sub New()
        End Sub

        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            Me.Position = position
            Me.BlockTableRecord = blockTableRecord
        End Sub

        Public Property Position As Point3d
        Public Property BlockTableRecord As ObjectId
        Public Property Rotation As Double
        Public Property ScaleX As Double = 1
        Public Property ScaleY As Double = 1
        Public Property ScaleZ As Double = 1
        Public Property Normal As Vector3d = Vector3d.ZAxis

        <NotSaved>
        Public Property ScaleFactors As Scale3d
            Get
                Return New Scale3d(ScaleX, ScaleY, ScaleZ)
            End Get
            Set(value As Scale3d)
                ScaleX = value.X : ScaleY = value.Y : ScaleZ = value.Z
            End Set
        End Property

        Friend Function Definition() As BlockTableRecord
            Dim d = If(BlockTableRecord.Db, Db)
            If d Is Nothing OrElse BlockTableRecord.IsNull Then Return Nothing
            Return TryCast(d.Open(BlockTableRecord.Value), BlockTableRecord)
        End Function

        Public ReadOnly Property Name As String
            Get
                Dim def = Definition()
                Return If(def Is Nothing, "", def.Name)
            End Get
        End Property

        Friend Function Attributes() As List(Of AttributeReference)
            If Db Is Nothing Then Return New List(Of AttributeReference)
            Return AttributeHandles.Select(Function(h) TryCast(Db.Open(h), AttributeReference)).Where(Function(a) a IsNot Nothing AndAlso Not a.IsErased).ToList()
        End Function

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property

        ''' <summary>Block coordinates to world: scale (uniformly, by ScaleX), rotate, then move the block's origin to Position.</summary>
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                ' ScaleY, ScaleZ and Normal play no part here, unlike AutoCAD, whose block
                ' transform uses all three scale factors and the normal.
                Dim def = Definition()
                Dim origin = If(def Is Nothing, Point3d.Origin, def.Origin)
                Dim toOrigin = Matrix3d.Displacement(Point3d.Origin - origin)
                Dim scale = Matrix3d.Scaling(ScaleX, Point3d.Origin)
                Return Matrix3d.Displacement(Position - Point3d.Origin) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) * scale * toOrigin
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim x = Vector3d.XAxis.TransformBy(transform)
            Position = Position.TransformBy(transform)
            Rotation += Math.Atan2(x.Y, x.X)
            ScaleX *= x.Length : ScaleY *= x.Length : ScaleZ *= x.Length
            For Each att In Attributes()
                att.TransformBy(transform)
            Next
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim def = Definition()
            If def Is Nothing Then Return {Position}
            Dim m = BlockTransform
            Dim pts = def.EntityObjects().Where(Function(e) Not TypeOf e Is AttributeDefinition).SelectMany(Function(e) e.ExtentPoints()).Select(Function(p) p.TransformBy(m)).ToList()
            pts.AddRange(Attributes().SelectMany(Function(a) a.ExtentPoints()))
            If pts.Count = 0 Then pts.Add(Position)
            Return pts
        End Function

        ''' <summary>Copies of the block's entities, placed in world coordinates, in no database.</summary>
        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            Dim def = Definition()
            If def Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NullObjectId, "block reference without a block")
            Dim m = BlockTransform
            For Each ent In def.EntityObjects()
                Dim copied As Entity = Cloner.Copy(ent)
                Dim nested = TryCast(ent, BlockReference)
                If nested IsNot Nothing Then DirectCast(copied, BlockReference).BlockTableRecord = nested.BlockTableRecord
                copied.TransformBy(m)
                entitySet.Add(copied)
            Next
        End Sub

        Friend Overrides Sub WriteExtra(fields As List(Of KeyValuePair(Of String, String)), withOwned As Boolean)
            If withOwned Then fields.Add(New KeyValuePair(Of String, String)("Attributes", DwgText.List(AttributeHandles.Select(Function(h) h.ToString()))))
        End Sub

        Friend Overrides Sub ReadExtra(fields As Dictionary(Of String, String))
            Dim value As String = Nothing
            If fields.TryGetValue("Attributes", value) Then AttributeHandles.AddRange(DwgText.Items(value).Select(Function(s) CLng(s)))
        End Sub

        Friend Overrides Sub OnChildErased(child As DBObject)
            AttributeHandles.Remove(child.HandleValue)
        End Sub

        Friend Overrides Function OwnedHandles() As IEnumerable(Of Long)
            Return AttributeHandles
        End Function
    End Class

    Public Class Hatch
        Inherits Entity

        ''' <summary>
        ''' PatternName is settable here, while AutoCAD's Hatch exposes it read-only and sets the
        ''' pattern through SetHatchPattern.
        ''' </summary>
        Public Property PatternName As String = "SOLID"
        Public Property PatternScale As Double = 1
        Public Property PatternAngle As Double

        ''' <summary>
        ''' The empty body leaves a hatch where it is under any transform, whereas AutoCAD moves its
        ''' boundary loops and pattern with it.
        ''' </summary>
        Public Overrides Sub TransformBy(transform As Matrix3d)
        End Sub
    End Class

    ''' <summary>A dimension, measured between its two extension-line points and drawn through its dimension-line point.</summary>
    Public MustInherit Class Dimension
        Inherits Entity

        Public Property DimensionText As String = ""
        Public Property DimensionStyleName As String = "Standard"
        Public Property TextPosition As Point3d
        ''' <summary>
        ''' These points sit on the base class here; in AutoCAD they belong to RotatedDimension and
        ''' AlignedDimension.
        ''' </summary>
        Public Property XLine1Point As Point3d
        Public Property XLine2Point As Point3d
        Public Property DimLinePoint As Point3d

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return {XLine1Point, XLine2Point, DimLinePoint}
        End Function

        ''' <summary>
        ''' TextPosition is not transformed here, so the text stays behind, while AutoCAD moves it
        ''' with the dimension.
        ''' </summary>
        Public Overrides Sub TransformBy(transform As Matrix3d)
            XLine1Point = XLine1Point.TransformBy(transform)
            XLine2Point = XLine2Point.TransformBy(transform)
            DimLinePoint = DimLinePoint.TransformBy(transform)
        End Sub
    End Class

    Public Class RotatedDimension
        Inherits Dimension

        Public Property Rotation As Double
    End Class

    Public Class AlignedDimension
        Inherits Dimension
    End Class

    ''' <summary>A paper-space window onto model space.</summary>
    Public Class Viewport
        Inherits Entity

        Public Property CenterPoint As Point3d
        Public Property Width As Double
        Public Property Height As Double
        Public Property ViewCenter As Point2d
        Public Property ViewHeight As Double
        Public Property Locked As Boolean
        Public Property [On] As Boolean = True

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return {New Point3d(CenterPoint.X - Width / 2, CenterPoint.Y - Height / 2, 0), New Point3d(CenterPoint.X + Width / 2, CenterPoint.Y + Height / 2, 0)}
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            CenterPoint = CenterPoint.TransformBy(transform)
        End Sub
    End Class

    ''' <summary>
    ''' AutoCAD's Region.AreaProperties returns a RegionAreaProperties with perimeter, moments of
    ''' inertia and more. This structure holds only area and centroid.
    ''' </summary>
    Public Structure AreaProperties
        Public Property Area As Double
        Public Property Centroid As Point2d
    End Structure

    ''' <summary>A closed planar area, kept as its boundary polygon.</summary>
    Public Class Region
        Inherits Entity

        Friend ReadOnly Boundary As New List(Of Point3d)

        ''' <summary>One region for each closed curve of the collection; an open curve is refused.</summary>
        Public Shared Function CreateFromCurves(curveSegments As DBObjectCollection) As DBObjectCollection
            ' AutoCAD also joins open curves that meet end to end into one loop. Here each curve
            ' has to close on its own or the call throws.
            Dim result As New DBObjectCollection()
            For Each obj In curveSegments
                Dim c = TryCast(obj, Curve)
                If c Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NotApplicable, "not a curve")
                Dim segs = c.Segments()
                If Not c.Closed AndAlso segs.First().P0.DistanceTo(segs.Last().P1) > 0.000001 Then
                    Throw New Runtime.Exception(ErrorStatus.InvalidInput, "the curve is not closed")
                End If
                Dim r As New Region() With {.Layer = c.Layer}
                r.Boundary.AddRange(segs.SelectMany(Function(s) s.Sample().Skip(1)))
                If Math.Abs(Polygon.SignedArea(r.Boundary)) < 0.000000000001 Then Throw New Runtime.Exception(ErrorStatus.DegenerateGeometry, "no area")
                result.Add(r)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Area is Friend here, while AutoCAD's Region.Area is public.
        ''' </summary>
        Friend ReadOnly Property Area As Double
            Get
                Return Math.Abs(Polygon.SignedArea(Boundary))
            End Get
        End Property

        Public Function AreaProperties(ByRef origin As Point3d, ByRef xAxis As Vector3d, ByRef yAxis As Vector3d) As AreaProperties
            Dim c = Polygon.Centroid(Boundary)
            Dim rel = New Vector3d(c.X - origin.X, c.Y - origin.Y, 0)
            Return New AreaProperties() With {.Area = Area, .Centroid = New Point2d(rel.DotProduct(xAxis.GetNormal()), rel.DotProduct(yAxis.GetNormal()))}
        End Function

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return Boundary
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            For i = 0 To Boundary.Count - 1
                Boundary(i) = Boundary(i).TransformBy(transform)
            Next
        End Sub

        Friend Overrides Sub WriteExtra(fields As List(Of KeyValuePair(Of String, String)), withOwned As Boolean)
            fields.Add(New KeyValuePair(Of String, String)("Boundary", DwgText.List(Boundary.Select(Function(p) DwgText.Num(p.X) & "," & DwgText.Num(p.Y) & "," & DwgText.Num(p.Z)))))
        End Sub

        Friend Overrides Sub ReadExtra(fields As Dictionary(Of String, String))
            Dim value As String = Nothing
            If Not fields.TryGetValue("Boundary", value) Then Return
            For Each item In DwgText.Items(value)
                Dim c = DwgText.Numbers(item)
                Boundary.Add(New Point3d(c(0), c(1), c(2)))
            Next
        End Sub
    End Class

End Namespace
