' Stand-in for AutoCAD's managed API: the drawing database of Autodesk.AutoCAD.DatabaseServices
' (AutoCAD is not on this machine). A drawing is kept in a plain text file of this stand-in's own
' (see DwgText.vb), under the file names the plug-in uses (.dwg).
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Enum DwgVersion
        Current = 0
        AC1032 = 1
    End Enum

    Public Structure Handle
        Public ReadOnly Property Value As Long

        Public Sub New(value As Long)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
    End Structure

    ''' <summary>Names an object of a database by its handle.</summary>
    Public Structure ObjectId
        Friend ReadOnly Db As Database
        Friend ReadOnly Value As Long

        Public Shared ReadOnly Null As ObjectId

        Friend Sub New(db As Database, value As Long)
            Me.Db = db
            Me.Value = value
        End Sub

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Db Is Nothing OrElse Value = 0
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return Db
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(Value)
            End Get
        End Property

        Public Function GetObject(mode As OpenMode) As DBObject
            If IsNull Then Throw New Runtime.Exception(ErrorStatus.NullObjectId)
            Dim top As Transaction = Db.TransactionManager.TopTransaction
            If top IsNot Nothing Then Return top.GetObject(Me, mode)
            ' Without a transaction this opens the object directly, unlike AutoCAD, whose
            ' ObjectId.GetObject needs an active top transaction and throws otherwise.
            Return Db.OpenObject(Me, mode, False)
        End Function

        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            If a.IsNull OrElse b.IsNull Then Return a.IsNull = b.IsNull
            Return a.Db Is b.Db AndAlso a.Value = b.Value
        End Operator

        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso Me = DirectCast(obj, ObjectId)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Value.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return "(" & Value & ")"
        End Function
    End Structure

    Public Class ObjectIdCollection
        Implements IEnumerable(Of ObjectId), IDisposable

        Private ReadOnly items As New List(Of ObjectId)

        Public Sub New()
        End Sub

        Public Sub New(ids As ObjectId())
            items.AddRange(ids)
        End Sub

        Public Function Add(id As ObjectId) As Integer
            items.Add(id)
            Return items.Count - 1
        End Function

        Public Sub Remove(id As ObjectId)
            items.Remove(id)
        End Sub

        Public Function Contains(id As ObjectId) As Boolean
            Return items.Contains(id)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ObjectId
            Get
                Return items(index)
            End Get
        End Property

        Public Sub Clear()
            items.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return items.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DBObjectCollection
        Implements IEnumerable(Of DBObject), IDisposable

        Private ReadOnly items As New List(Of DBObject)

        Public Function Add(obj As DBObject) As Integer
            items.Add(obj)
            Return items.Count - 1
        End Function

        Public Sub Remove(obj As DBObject)
            items.Remove(obj)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As DBObject
            Get
                Return items(index)
            End Get
        End Property

        Public Sub Clear()
            items.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DBObject) Implements IEnumerable(Of DBObject).GetEnumerator
            Return items.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class TransactionManager
        Private ReadOnly db As Database
        Friend ReadOnly Active As New List(Of Transaction)

        Friend Sub New(db As Database)
            Me.db = db
        End Sub

        Public Function StartTransaction() As Transaction
            Dim tr As New Transaction(db)
            Active.Add(tr)
            Return tr
        End Function

        Public Function StartOpenCloseTransaction() As Transaction
            ' Returns a plain Transaction that joins the active list and becomes the top
            ' transaction. AutoCAD instead returns an open-close transaction that does not take
            ' part in the transaction stack.
            Return StartTransaction()
        End Function

        Friend ReadOnly Property TopTransaction As Transaction
            Get
                If Active.Count = 0 Then Return Nothing
                Return Active(Active.Count - 1)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Objects are opened in place, so they stay readable after the transaction ends. The first
    ''' change made while a transaction is open records the drawing as it was; Abort (or Dispose
    ''' without Commit) puts that record back.
    ''' </summary>
    Public Class Transaction
        Implements IDisposable

        Private ReadOnly db As Database
        Friend Snapshot As String
        Private ended As Boolean

        Friend Sub New(db As Database)
            Me.db = db
        End Sub

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return GetObject(id, mode, False)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            Return GetObject(id, mode, openErased, False)
        End Function

        ''' <summary>An entity on a locked layer opens for write only when forceOpenOnLockedLayer is set.</summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean, forceOpenOnLockedLayer As Boolean) As DBObject
            If id.IsNull Then Throw New Runtime.Exception(ErrorStatus.NullObjectId)
            Return id.Db.OpenObject(id, mode, openErased, forceOpenOnLockedLayer)
        End Function

        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            ' The add flag is ignored and the object is not tied to the transaction; only a
            ' snapshot is taken. AutoCAD registers the new object so that the transaction closes
            ' it on commit and removes it on abort.
            If obj.Db IsNot Nothing Then obj.Db.NoteChange()
        End Sub

        Public Sub Commit()
            EndTransaction()
        End Sub

        Public Sub Abort()
            If ended Then Return
            Dim before As String = Snapshot
            EndTransaction()
            If before IsNot Nothing Then db.Restore(before)
        End Sub

        Private Sub EndTransaction()
            ended = True
            db.TransactionManager.Active.Remove(Me)
            Snapshot = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not ended Then Abort()
        End Sub
    End Class

    Public Class XrefGraphNode
        Public ReadOnly Property Name As String
        Public ReadOnly Property BlockTableRecordId As ObjectId

        Friend Sub New(name As String, id As ObjectId)
            Me.Name = name
            BlockTableRecordId = id
        End Sub
    End Class

    ''' <summary>Node 0 is the host drawing; the others are its xrefs.</summary>
    Public Class XrefGraph
        Private ReadOnly nodes As New List(Of XrefGraphNode)

        Friend Sub New(nodes As List(Of XrefGraphNode))
            Me.nodes = nodes
        End Sub

        Public ReadOnly Property NumNodes As Integer
            Get
                Return nodes.Count
            End Get
        End Property

        Public Function GetXrefNode(index As Integer) As XrefGraphNode
            Return nodes(index)
        End Function
    End Class

    Public Class Database
        Implements IDisposable

        Friend ReadOnly Objects As New Dictionary(Of Long, DBObject)
        Friend NextHandle As Long = 1
        Friend Loading As Boolean
        Private ReadOnly _transactionManager As TransactionManager

        Friend BlockTableHandle As Long
        Friend LayerTableHandle As Long
        Friend LinetypeTableHandle As Long
        Friend TextStyleTableHandle As Long
        Friend DimStyleTableHandle As Long
        Friend NamedObjectsHandle As Long
        Friend ClayerHandle As Long
        Friend CurrentLayoutName As String = "Model"
        Private _filename As String = ""

        ''' <summary>The drawing that entities outside any database take their defaults from.</summary>
        Friend Shared WorkingDatabase As Database

        Public Property PlotStyleMode As Boolean = True

        ''' <summary>
        ''' noDocument is not used here, while in AutoCAD it keeps the database from being tied to
        ''' the current document.
        ''' </summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            _transactionManager = New TransactionManager(Me)
            If buildDefaultDrawing Then CreateDefaults()
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return _transactionManager
            End Get
        End Property

        Private Sub CreateDefaults()
            Dim bt As New BlockTable()
            BlockTableHandle = AddObject(bt, 0).Value
            Dim model As New BlockTableRecord() With {.Name = BlockTableRecord.ModelSpace}
            bt.Add(model)
            Dim paper As New BlockTableRecord() With {.Name = BlockTableRecord.PaperSpace}
            bt.Add(paper)

            Dim lt As New LinetypeTable()
            LinetypeTableHandle = AddObject(lt, 0).Value
            For Each name In {"ByBlock", "ByLayer", "Continuous"}
                lt.Add(New LinetypeTableRecord() With {.Name = name, .AsciiDescription = If(name = "Continuous", "Solid line", "")})
            Next

            Dim layers As New LayerTable()
            LayerTableHandle = AddObject(layers, 0).Value
            ClayerHandle = layers.Add(New LayerTableRecord() With {.Name = "0"}).Value

            Dim styles As New TextStyleTable()
            TextStyleTableHandle = AddObject(styles, 0).Value
            styles.Add(New TextStyleTableRecord() With {.Name = "Standard"})

            Dim dims As New DimStyleTable()
            DimStyleTableHandle = AddObject(dims, 0).Value
            dims.Add(New DimStyleTableRecord() With {.Name = "Standard"})

            Dim nod As New DBDictionary()
            NamedObjectsHandle = AddObject(nod, 0).Value
            For Each name In {"ACAD_LAYOUT", "ACAD_PLOTSETTINGS", "ACAD_VISUALSTYLE", "ACAD_LAYERSTATES"}
                nod.SetAt(name, New DBDictionary())
            Next
            Dim layouts As DBDictionary = Open(LayoutDictionaryId)
            layouts.SetAt("Model", New Layout() With {.LayoutName = "Model", .ModelType = True, .TabOrder = 0, .BlockTableRecordId = model.ObjectId})
            layouts.SetAt("Layout1", New Layout() With {.LayoutName = "Layout1", .TabOrder = 1, .BlockTableRecordId = paper.ObjectId})
        End Sub

        ' ---- objects ----

        Friend Function AddObject(obj As DBObject, ownerHandle As Long) As ObjectId
            If obj.Db IsNot Nothing Then Throw New Runtime.Exception(ErrorStatus.InvalidInput, "already in a database")
            NoteChange()
            obj.Db = Me
            obj.HandleValue = NextHandle
            obj.OwnerHandle = ownerHandle
            NextHandle += 1
            Objects(obj.HandleValue) = obj
            Return obj.ObjectId
        End Function

        Friend Function Open(id As ObjectId) As DBObject
            Return OpenObject(id, OpenMode.ForRead, False)
        End Function

        Friend Function Open(handle As Long) As DBObject
            Dim obj As DBObject = Nothing
            Objects.TryGetValue(handle, obj)
            Return obj
        End Function

        Friend Function OpenObject(id As ObjectId, mode As OpenMode, openErased As Boolean, Optional forceOpenOnLockedLayer As Boolean = False) As DBObject
            If id.IsNull Then Throw New Runtime.Exception(ErrorStatus.NullObjectId)
            If id.Db IsNot Me Then Return id.Db.OpenObject(id, mode, openErased, forceOpenOnLockedLayer)
            Dim obj As DBObject = Nothing
            If Not Objects.TryGetValue(id.Value, obj) Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, "handle " & id.Value)
            If obj.IsErased AndAlso Not openErased Then Throw New Runtime.Exception(ErrorStatus.WasErased)
            If mode = OpenMode.ForWrite AndAlso Not forceOpenOnLockedLayer AndAlso TypeOf obj Is Entity AndAlso LayerTable.Has(DirectCast(obj, Entity).Layer) AndAlso DirectCast(LayerTable.Record(DirectCast(obj, Entity).Layer), LayerTableRecord).IsLocked Then
                Throw New Runtime.Exception(ErrorStatus.OnLockedLayer)
            End If
            ' The open mode is not recorded, so an object opened for read can still be changed in
            ' this stub, where AutoCAD throws eNotOpenForWrite.
            If mode = OpenMode.ForWrite Then NoteChange()
            Return obj
        End Function

        ''' <summary>Records the drawing for every open transaction that has no record yet.</summary>
        Friend Sub NoteChange()
            If Loading Then Return
            Dim text As String = Nothing
            For Each tr In _transactionManager.Active
                If tr.Snapshot Is Nothing Then
                    If text Is Nothing Then text = DwgText.Write(Me)
                    tr.Snapshot = text
                End If
            Next
        End Sub

        Friend Sub Restore(text As String)
            DwgText.Read(Me, text)
        End Sub

        Friend Sub Clear()
            Objects.Clear()
            NextHandle = 1
        End Sub

        ' ---- tables and dictionaries ----

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return New ObjectId(Me, BlockTableHandle)
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return New ObjectId(Me, LayerTableHandle)
            End Get
        End Property

        Public ReadOnly Property LinetypeTableId As ObjectId
            Get
                Return New ObjectId(Me, LinetypeTableHandle)
            End Get
        End Property

        Public ReadOnly Property TextStyleTableId As ObjectId
            Get
                Return New ObjectId(Me, TextStyleTableHandle)
            End Get
        End Property

        Public ReadOnly Property DimStyleTableId As ObjectId
            Get
                Return New ObjectId(Me, DimStyleTableHandle)
            End Get
        End Property

        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
            Get
                Return New ObjectId(Me, NamedObjectsHandle)
            End Get
        End Property

        Private Function NamedDictionary(name As String) As ObjectId
            Return DirectCast(Open(NamedObjectsDictionaryId), DBDictionary).GetAt(name)
        End Function

        Public ReadOnly Property LayoutDictionaryId As ObjectId
            Get
                Return NamedDictionary("ACAD_LAYOUT")
            End Get
        End Property

        Public ReadOnly Property PlotSettingsDictionaryId As ObjectId
            Get
                Return NamedDictionary("ACAD_PLOTSETTINGS")
            End Get
        End Property

        Public ReadOnly Property VisualStyleDictionaryId As ObjectId
            Get
                Return NamedDictionary("ACAD_VISUALSTYLE")
            End Get
        End Property

        Friend ReadOnly Property LayerStatesDictionaryId As ObjectId
            Get
                Return NamedDictionary("ACAD_LAYERSTATES")
            End Get
        End Property

        Friend ReadOnly Property BlockTable As BlockTable
            Get
                Return Open(BlockTableId)
            End Get
        End Property

        Friend ReadOnly Property LayerTable As LayerTable
            Get
                Return Open(LayerTableId)
            End Get
        End Property

        Friend ReadOnly Property LinetypeTable As LinetypeTable
            Get
                Return Open(LinetypeTableId)
            End Get
        End Property

        Friend Function ModelSpaceRecord() As BlockTableRecord
            Return Open(BlockTable(BlockTableRecord.ModelSpace))
        End Function

        Friend Function PaperSpaceRecord() As BlockTableRecord
            Return Open(BlockTable(BlockTableRecord.PaperSpace))
        End Function

        ''' <summary>The layouts in tab order.</summary>
        Friend Function Layouts() As List(Of Layout)
            Dim dict As DBDictionary = Open(LayoutDictionaryId)
            Return dict.Entries.Select(Function(e) DirectCast(Open(e.Value), Layout)).OrderBy(Function(l) l.TabOrder).ToList()
        End Function

        Friend Function FindLayout(name As String) As Layout
            Return Layouts().FirstOrDefault(Function(l) String.Equals(l.LayoutName, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ' ---- header values ----

        Friend Property Clayer As ObjectId
            Get
                Return New ObjectId(Me, ClayerHandle)
            End Get
            Set(value As ObjectId)
                ClayerHandle = value.Value
            End Set
        End Property

        Friend ReadOnly Property CurrentLayerName As String
            Get
                Return DirectCast(Open(Clayer), LayerTableRecord).Name
            End Get
        End Property

        Public Property TileMode As Boolean
            Get
                Return CurrentLayoutName = "Model"
            End Get
            Set(value As Boolean)
                If value Then
                    CurrentLayoutName = "Model"
                Else
                    Dim paper = Layouts().FirstOrDefault(Function(l) l.LayoutName <> "Model")
                    If paper IsNot Nothing Then CurrentLayoutName = paper.LayoutName
                End If
            End Set
        End Property

        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Dim current = FindLayout(CurrentLayoutName)
                If current Is Nothing Then Return ModelSpaceRecord().ObjectId
                Return current.BlockTableRecordId
            End Get
        End Property

        Public ReadOnly Property Ucsxdir As Vector3d
            Get
                ' Fixed at the world X axis here, as Ucsydir is at the Y axis, whereas AutoCAD
                ' returns the directions of the drawing's current UCS.
                Return Vector3d.XAxis
            End Get
        End Property

        Public ReadOnly Property Ucsydir As Vector3d
            Get
                Return Vector3d.YAxis
            End Get
        End Property

        Private Function SpaceExtents(space As BlockTableRecord) As Extents3d?
            Dim result As Extents3d? = Nothing
            For Each ent In space.EntityObjects()
                Dim b = ent.Bounds
                If b.HasValue Then
                    If result.HasValue Then
                        Dim e = result.Value
                        e.AddExtents(b.Value)
                        result = e
                    Else
                        result = b
                    End If
                End If
            Next
            Return result
        End Function

        Public ReadOnly Property Extmin As Point3d
            Get
                ' Worked out from the model-space entities on each read, whereas AutoCAD keeps
                ' EXTMIN and EXTMAX as stored header values that need not follow every edit; the
                ' paper-space pair below works the same way.
                Dim e = SpaceExtents(ModelSpaceRecord())
                Return If(e.HasValue, e.Value.MinPoint, New Point3d(1.0E+20, 1.0E+20, 1.0E+20))
            End Get
        End Property

        Public ReadOnly Property Extmax As Point3d
            Get
                Dim e = SpaceExtents(ModelSpaceRecord())
                Return If(e.HasValue, e.Value.MaxPoint, New Point3d(-1.0E+20, -1.0E+20, -1.0E+20))
            End Get
        End Property

        Public ReadOnly Property Pextmin As Point3d
            Get
                Dim e = SpaceExtents(PaperSpaceRecord())
                Return If(e.HasValue, e.Value.MinPoint, New Point3d(1.0E+20, 1.0E+20, 1.0E+20))
            End Get
        End Property

        Public ReadOnly Property Pextmax As Point3d
            Get
                Dim e = SpaceExtents(PaperSpaceRecord())
                Return If(e.HasValue, e.Value.MaxPoint, New Point3d(-1.0E+20, -1.0E+20, -1.0E+20))
            End Get
        End Property

        Public ReadOnly Property LayerStateManager As LayerStateManager
            Get
                Return New LayerStateManager(Me)
            End Get
        End Property

        ' ---- files ----

        Public Sub ReadDwgFile(fileName As String, fileSharing As IO.FileShare, allowCPConversion As Boolean, password As String)
            ' fileSharing, allowCPConversion and password are ignored here, so encrypted or
            ' share-restricted opening as in AutoCAD is not reproduced.
            If Not IO.File.Exists(fileName) Then Throw New Runtime.Exception(ErrorStatus.FileNotFound, fileName)
            DwgText.Read(Me, IO.File.ReadAllText(fileName))
            _filename = IO.Path.GetFullPath(fileName)
            ResolveXrefs(False, False)
        End Sub

        Public Sub SaveAs(fileName As String, version As DwgVersion)
            ' The requested version is ignored, and the file is written in this stub's text format
            ' rather than as the chosen DWG release.
            SaveAs(fileName)
        End Sub

        Friend Sub SaveAs(fileName As String)
            IO.File.WriteAllText(fileName, DwgText.Write(Me))
            _filename = IO.Path.GetFullPath(fileName)
        End Sub

        ''' <summary>Copies the model space of another drawing into a block definition of this one.</summary>
        Public Function Insert(blockName As String, dataBase As Database, preserveSourceDatabase As Boolean) As ObjectId
            ' preserveSourceDatabase is ignored and the source is only copied from, whereas
            ' AutoCAD may leave the source drawing unusable when it is False.
            Dim bt = BlockTable
            Dim btr As BlockTableRecord
            If bt.Has(blockName) Then
                btr = Open(bt(blockName))
                For Each ent In btr.EntityObjects()
                    ent.Erase()
                Next
            Else
                btr = New BlockTableRecord() With {.Name = blockName}
                bt.Add(btr)
            End If
            Cloner.CopyEntities(dataBase.ModelSpaceRecord(), btr)
            Return btr.ObjectId
        End Function

        ' ---- xrefs ----

        Public Function AttachXref(fileName As String, blockName As String) As ObjectId
            Dim bt = BlockTable
            If bt.Has(blockName) Then Throw New Runtime.Exception(ErrorStatus.DuplicateKey, blockName)
            Dim btr As New BlockTableRecord() With {.Name = blockName, .PathName = fileName}
            btr.IsXref = True
            bt.Add(btr)
            LoadXref(btr)
            Return btr.ObjectId
        End Function

        ''' <summary>Fills an xref's block definition from the drawing file it names.</summary>
        Friend Sub LoadXref(btr As BlockTableRecord)
            For Each ent In btr.EntityObjects()
                ent.Erase()
            Next
            Dim path As String = FindXrefFile(btr.PathName)
            If path Is Nothing Then
                btr.XrefResolved = False
                Return
            End If
            Dim source As New Database(False, True)
            source.ReadDwgFileNoXrefs(path)
            Cloner.CopyEntities(source.ModelSpaceRecord(), btr)
            btr.XrefResolved = True
        End Sub

        Private Sub ReadDwgFileNoXrefs(fileName As String)
            DwgText.Read(Me, IO.File.ReadAllText(fileName))
            _filename = IO.Path.GetFullPath(fileName)
        End Sub

        Friend Function FindXrefFile(pathName As String) As String
            If String.IsNullOrEmpty(pathName) Then Return Nothing
            Dim candidates As New List(Of String) From {pathName}
            If Not String.IsNullOrEmpty(_filename) Then
                candidates.Add(IO.Path.Combine(IO.Path.GetDirectoryName(_filename), pathName))
                candidates.Add(IO.Path.Combine(IO.Path.GetDirectoryName(_filename), IO.Path.GetFileName(pathName.Replace("\", "/"))))
            End If
            For Each candidate In candidates
                If IO.File.Exists(candidate) Then Return candidate
            Next
            Return Nothing
        End Function

        Public Sub ResolveXrefs(useThreadEngine As Boolean, doNewOnly As Boolean)
            For Each btr In BlockTable.Records().OfType(Of BlockTableRecord)().Where(Function(b) b.IsFromExternalReference).ToList()
                If Not doNewOnly OrElse Not btr.XrefResolved Then LoadXref(btr)
            Next
        End Sub

        ''' <summary>Makes the xrefs ordinary blocks of this drawing, keeping their names.</summary>
        Public Sub BindXrefs(xrefIds As ObjectIdCollection, insertBind As Boolean)
            ' Symbol names stay as they are, whereas AutoCAD's bind renames the xref's dependent
            ' symbols with a prefix built from the xref name.
            For Each id In xrefIds
                Dim btr As BlockTableRecord = OpenObject(id, OpenMode.ForWrite, False)
                If Not btr.IsFromExternalReference Then Throw New Runtime.Exception(ErrorStatus.InvalidXrefObject, btr.Name)
                If Not btr.XrefResolved Then LoadXref(btr)
                btr.IsXref = False
                btr.PathName = ""
            Next
        End Sub

        Public Sub DetachXref(xrefId As ObjectId)
            Dim btr As BlockTableRecord = OpenObject(xrefId, OpenMode.ForWrite, False)
            If Not btr.IsFromExternalReference Then Throw New Runtime.Exception(ErrorStatus.InvalidXrefObject, btr.Name)
            For Each refId In btr.GetBlockReferenceIds(True, False)
                Open(refId).Erase()
            Next
            btr.Erase()
        End Sub

        Public Function GetHostDwgXrefGraph(includeGhosts As Boolean) As XrefGraph
            ' includeGhosts is ignored, and only xrefs attached directly to this drawing are
            ' listed, whereas AutoCAD's graph also holds nested xrefs.
            Dim nodes As New List(Of XrefGraphNode) From {New XrefGraphNode(IO.Path.GetFileNameWithoutExtension(_filename), ObjectId.Null)}
            For Each btr In BlockTable.Records().OfType(Of BlockTableRecord)().Where(Function(b) b.IsFromExternalReference)
                nodes.Add(New XrefGraphNode(btr.Name, btr.ObjectId))
            Next
            Return New XrefGraph(nodes)
        End Function

        ''' <summary>
        ''' Does nothing in this stub, whereas AutoCAD's Dispose frees the native database, which
        ''' must not be used afterwards.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
