' Stand-in for AutoCAD's managed API: DBObject and Entity of Autodesk.AutoCAD.DatabaseServices
' (AutoCAD is not on this machine).
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>Marks a writable property that the drawing file does not keep.</summary>
    <AttributeUsage(AttributeTargets.Property)>
    Friend Class NotSavedAttribute
        Inherits Attribute
    End Class

    Public Enum LineWeight
        ByLineWeightDefault = -3
        ByBlock = -2
        ByLayer = -1
        LineWeight000 = 0
        LineWeight005 = 5
        LineWeight009 = 9
        LineWeight013 = 13
        LineWeight015 = 15
        LineWeight018 = 18
        LineWeight020 = 20
        LineWeight025 = 25
        LineWeight030 = 30
        LineWeight035 = 35
        LineWeight040 = 40
        LineWeight050 = 50
        LineWeight053 = 53
        LineWeight060 = 60
        LineWeight070 = 70
        LineWeight080 = 80
        LineWeight090 = 90
        LineWeight100 = 100
        LineWeight106 = 106
        LineWeight120 = 120
        LineWeight140 = 140
        LineWeight158 = 158
        LineWeight200 = 200
        LineWeight211 = 211
    End Enum

    Public Enum Intersect
        OnBothOperands = 0
        ExtendThis = 1
        ExtendArgument = 2
        ExtendBoth = 3
    End Enum

    Public Class DBObject
        Implements IDisposable

        Friend Db As Database
        Friend HandleValue As Long
        Friend OwnerHandle As Long
        Private _isErased As Boolean

        Public ReadOnly Property ObjectId As ObjectId
            Get
                If Db Is Nothing Then Return ObjectId.Null
                Return New ObjectId(Db, HandleValue)
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(HandleValue)
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return Db
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return _isErased
            End Get
        End Property

        ''' <summary>Erases the object and takes it out of its owner.</summary>
        Public Sub [Erase]()
            [Erase](True)
        End Sub

        Public Overridable Sub [Erase](eraseIt As Boolean)
            If Db Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NotInDatabase)
            Db.NoteChange()
            _isErased = eraseIt
            Dim owner = Db.Open(OwnerHandle)
            If owner IsNot Nothing Then owner.OnChildErased(Me)
            For Each ownedHandle In OwnedHandles().ToList()
                Dim child = Db.Open(ownedHandle)
                If child IsNot Nothing AndAlso Not child.IsErased Then child.Erase(eraseIt)
            Next
        End Sub

        Friend Overridable Sub OnChildErased(child As DBObject)
        End Sub

        ''' <summary>
        ''' Only takes a snapshot of the drawing. No open mode is kept, so nothing here changes or
        ''' checks one, whereas AutoCAD moves an object opened for read to write.
        ''' </summary>
        Public Sub UpgradeOpen()
            If Db IsNot Nothing Then Db.NoteChange()
        End Sub

        ''' <summary>
        ''' Does nothing in this stub. In AutoCAD, disposing closes an object that is in a database,
        ''' or deletes one that was never added to a database.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ' ---- drawing file fields ----

        ''' <summary>Fields the file keeps besides the writable public properties.</summary>
        Friend Overridable Sub WriteExtra(fields As List(Of KeyValuePair(Of String, String)), withOwned As Boolean)
        End Sub

        Friend Overridable Sub ReadExtra(fields As Dictionary(Of String, String))
        End Sub

        ''' <summary>Handles of the objects this one owns, which go when it is erased.</summary>
        Friend Overridable Function OwnedHandles() As IEnumerable(Of Long)
            Return Enumerable.Empty(Of Long)()
        End Function

        Public Shared Operator =(a As DBObject, b As DBObject) As Boolean
            Return ReferenceEquals(a, b)
        End Operator

        Public Shared Operator <>(a As DBObject, b As DBObject) As Boolean
            Return Not ReferenceEquals(a, b)
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return ReferenceEquals(Me, obj)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(Me)
        End Function
    End Class

    Public MustInherit Class Entity
        Inherits DBObject

        Private _layer As String = "0"

        Public Property Layer As String
            Get
                Return _layer
            End Get
            Set(value As String)
                If Db IsNot Nothing AndAlso Not Db.Loading Then
                    If Not Db.LayerTable.Has(value) Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, "layer " & value)
                    value = Db.LayerTable.Record(value).Name
                End If
                _layer = value
            End Set
        End Property

        ''' <summary>256 is ByLayer, 0 ByBlock.</summary>
        Public Property ColorIndex As Integer = 256

        <NotSaved>
        Public Property Color As Color
            Get
                Return Color.FromColorIndex(ColorMethod.ByAci, CShort(ColorIndex))
            End Get
            Set(value As Color)
                ' Only the colour index is kept, so a true (RGB) colour assigned here reads back
                ' as an indexed colour, unlike AutoCAD, which keeps true colours.
                ColorIndex = value.ColorIndex
            End Set
        End Property

        Public Property Linetype As String = "ByLayer"

        Public Property LineWeight As LineWeight = LineWeight.ByLayer

        Public Property Visible As Boolean = True

        ''' <summary>Takes the current layer, and ByLayer colour and linetype, of the drawing.</summary>
        Public Sub SetDatabaseDefaults()
            SetDatabaseDefaults(If(Db, Database.WorkingDatabase))
        End Sub

        ''' <summary>
        ''' Colour, linetype and lineweight are reset to ByLayer here, while AutoCAD takes them,
        ''' like the layer, from the drawing's current settings.
        ''' </summary>
        Public Sub SetDatabaseDefaults(database As Database)
            If database IsNot Nothing Then _layer = database.CurrentLayerName
            ColorIndex = 256
            Linetype = "ByLayer"
            LineWeight = LineWeight.ByLayer
        End Sub

        Public Overridable Sub TransformBy(transform As Matrix3d)
            Throw New Runtime.Exception(ErrorStatus.NotApplicable, "TransformBy on " & Me.GetType().Name)
        End Sub

        ''' <summary>The points that bound the entity, world coordinates.</summary>
        Friend Overridable Function ExtentPoints() As IEnumerable(Of Point3d)
            Return Enumerable.Empty(Of Point3d)()
        End Function

        Public ReadOnly Property Bounds As Extents3d?
            Get
                Dim pts = ExtentPoints().ToList()
                If pts.Count = 0 Then Return Nothing
                Dim e As New Extents3d(pts(0), pts(0))
                For Each p In pts
                    e.AddPoint(p)
                Next
                Return e
            End Get
        End Property

        Public Overridable Sub Explode(entitySet As DBObjectCollection)
            Throw New Runtime.Exception(ErrorStatus.NotApplicable, "Explode on " & Me.GetType().Name)
        End Sub

        ''' <summary>
        ''' Both graphic-system markers are ignored, so the whole of each curve is intersected.
        ''' AutoCAD uses the markers to narrow the test to subentities.
        ''' </summary>
        Public Sub IntersectWith(entityPointer As Entity, intersectType As Intersect, points As Point3dCollection, thisGraphicSystemMarker As IntPtr, otherGraphicSystemMarker As IntPtr)
            Dim mine = TryCast(Me, Curve)
            Dim other = TryCast(entityPointer, Curve)
            If mine Is Nothing OrElse other Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NotApplicable, "IntersectWith of " & Me.GetType().Name & " and " & entityPointer.GetType().Name)
            Dim extendMine = intersectType = Intersect.ExtendThis OrElse intersectType = Intersect.ExtendBoth
            Dim extendOther = intersectType = Intersect.ExtendArgument OrElse intersectType = Intersect.ExtendBoth
            For Each p In CurveSeg.Intersections(mine.Segments(extendMine), other.Segments(extendOther))
                points.Add(p)
            Next
        End Sub

        Public Sub IntersectWith(entityPointer As Entity, intersectType As Intersect, points As Point3dCollection, thisGraphicSystemMarker As Long, otherGraphicSystemMarker As Long)
            IntersectWith(entityPointer, intersectType, points, IntPtr.Zero, IntPtr.Zero)
        End Sub
    End Class

    ''' <summary>Copies objects, with what they own and refer to, into another drawing.</summary>
    Friend Class Cloner

        ''' <summary>A fresh object of the same kind with the same fields, in no database.</summary>
        Friend Shared Function Copy(source As DBObject) As DBObject
            Dim fields = DwgText.Fields(source, False)
            Dim target As DBObject = Activator.CreateInstance(source.GetType(), True)
            DwgText.Apply(target, fields.ToDictionary(Function(f) f.Key, Function(f) f.Value, StringComparer.OrdinalIgnoreCase))
            Return target
        End Function

        ''' <summary>Appends copies of the entities of one block to another, in any drawing.</summary>
        Friend Shared Sub CopyEntities(source As BlockTableRecord, target As BlockTableRecord)
            For Each ent In source.EntityObjects()
                CopyEntity(ent, target, Nothing)
            Next
        End Sub

        Friend Shared Function CopyEntity(ent As Entity, target As BlockTableRecord, transform As Matrix3d?) As Entity
            Dim targetDb = target.Db
            EnsureLayer(ent.Db, targetDb, ent.Layer)
            Dim copied As Entity = Copy(ent)
            Dim sourceRef = TryCast(ent, BlockReference)
            If sourceRef IsNot Nothing Then
                DirectCast(copied, BlockReference).BlockTableRecord = EnsureBlock(sourceRef.Db, targetDb, sourceRef.BlockTableRecord)
            End If
            If transform.HasValue Then copied.TransformBy(transform.Value)
            target.AppendEntity(copied)
            If sourceRef IsNot Nothing Then
                Dim copiedRef = DirectCast(copied, BlockReference)
                For Each attId In sourceRef.AttributeCollection
                    Dim att As AttributeReference = Copy(sourceRef.Db.Open(attId))
                    If transform.HasValue Then att.TransformBy(transform.Value)
                    copiedRef.AttributeCollection.AppendAttribute(att)
                Next
            End If
            Return copied
        End Function

        Friend Shared Sub EnsureLayer(source As Database, target As Database, name As String)
            If source Is Nothing OrElse source Is target OrElse target.LayerTable.Has(name) Then Return
            If Not source.LayerTable.Has(name) Then Return
            Dim layer As LayerTableRecord = Copy(source.Open(source.LayerTable(name)))
            If Not target.LinetypeTable.Has(layer.LinetypeName) Then
                If source.LinetypeTable.Has(layer.LinetypeName) Then
                    target.LinetypeTable.Add(Copy(source.Open(source.LinetypeTable(layer.LinetypeName))))
                Else
                    layer.LinetypeName = "Continuous"
                End If
            End If
            target.LayerTable.Add(layer)
        End Sub

        ''' <summary>The target's block of the same name, copied there first when missing.</summary>
        Friend Shared Function EnsureBlock(source As Database, target As Database, id As ObjectId) As ObjectId
            If source Is target OrElse id.IsNull Then Return id
            Dim block As BlockTableRecord = source.Open(id)
            If target.BlockTable.Has(block.Name) Then Return target.BlockTable(block.Name)
            Dim copied As New BlockTableRecord() With {.Name = block.Name, .Origin = block.Origin, .PathName = block.PathName}
            copied.IsXref = block.IsFromExternalReference
            target.BlockTable.Add(copied)
            CopyEntities(block, copied)
            copied.XrefResolved = block.XrefResolved
            Return copied.ObjectId
        End Function
    End Class

End Namespace
