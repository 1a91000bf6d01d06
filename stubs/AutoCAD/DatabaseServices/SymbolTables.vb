' Stand-in for AutoCAD's managed API: symbol tables, blocks and dictionaries of
' Autodesk.AutoCAD.DatabaseServices (AutoCAD is not on this machine).
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Class SymbolTableRecord
        Inherits DBObject

        Public Property Name As String = ""
    End Class

    ''' <summary>A table of named records, looked up without regard to case.</summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)

        Friend ReadOnly RecordHandles As New List(Of Long)

        Friend Function Records() As List(Of SymbolTableRecord)
            Return RecordHandles.Select(Function(h) DirectCast(Db.Open(h), SymbolTableRecord)).Where(Function(r) r IsNot Nothing AndAlso Not r.IsErased).ToList()
        End Function

        Friend Function Record(name As String) As SymbolTableRecord
            Return Records().FirstOrDefault(Function(r) String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Has(name As String) As Boolean
            If name Is Nothing Then Return False
            Return Record(name) IsNot Nothing
        End Function

        Public Function Has(id As ObjectId) As Boolean
            Return Not id.IsNull AndAlso RecordHandles.Contains(id.Value) AndAlso Not Db.Open(id.Value).IsErased
        End Function

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim r = Record(name)
                If r Is Nothing Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, name)
                Return r.ObjectId
            End Get
        End Property

        ''' <summary>
        ''' Nothing here checks that the table is open for write, which AutoCAD requires before a
        ''' record is added.
        ''' </summary>
        Public Function Add(value As SymbolTableRecord) As ObjectId
            If Db Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NotInDatabase)
            If Has(value.Name) Then Throw New Runtime.Exception(ErrorStatus.DuplicateKey, value.Name)
            Dim id = Db.AddObject(value, HandleValue)
            RecordHandles.Add(id.Value)
            Return id
        End Function

        Friend Overrides Sub OnChildErased(child As DBObject)
            RecordHandles.Remove(child.HandleValue)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Records().Select(Function(r) r.ObjectId).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Sub WriteExtra(fields As List(Of KeyValuePair(Of String, String)), withOwned As Boolean)
            If withOwned Then fields.Add(New KeyValuePair(Of String, String)("Records", DwgText.List(RecordHandles.Select(Function(h) h.ToString()))))
        End Sub

        Friend Overrides Sub ReadExtra(fields As Dictionary(Of String, String))
            Dim value As String = Nothing
            If fields.TryGetValue("Records", value) Then RecordHandles.AddRange(DwgText.Items(value).Select(Function(s) CLng(s)))
        End Sub
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    ''' <summary>A block definition: model space, paper space, a named block or an xref.</summary>
    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable(Of ObjectId)

        Public Shared ReadOnly ModelSpace As String = "*Model_Space"
        Public Shared ReadOnly PaperSpace As String = "*Paper_Space"

        Friend ReadOnly EntityHandles As New List(Of Long)
        Friend IsXref As Boolean
        Friend XrefResolved As Boolean

        Public Property Origin As Point3d
        Public Property PathName As String = ""

        Friend Function EntityObjects() As List(Of Entity)
            Return EntityHandles.Select(Function(h) TryCast(Db.Open(h), Entity)).Where(Function(e) e IsNot Nothing AndAlso Not e.IsErased).ToList()
        End Function

        Public Function AppendEntity(entity As Entity) As ObjectId
            If Db Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NotInDatabase)
            If entity.Db IsNot Nothing Then Throw New Runtime.Exception(ErrorStatus.InvalidInput, "entity already in a database")
            If Not Db.LayerTable.Has(entity.Layer) Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, "layer " & entity.Layer)
            Dim id = Db.AddObject(entity, HandleValue)
            EntityHandles.Add(id.Value)
            Return id
        End Function

        Friend Overrides Sub OnChildErased(child As DBObject)
            EntityHandles.Remove(child.HandleValue)
        End Sub

        Friend Overrides Function OwnedHandles() As IEnumerable(Of Long)
            Return EntityHandles
        End Function

        Public ReadOnly Property IsFromExternalReference As Boolean
            Get
                Return IsXref
            End Get
        End Property

        Public ReadOnly Property IsLayout As Boolean
            Get
                Return Name.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) OrElse Name.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Public ReadOnly Property LayoutId As ObjectId
            Get
                Dim layout = Db.Layouts().FirstOrDefault(Function(l) l.BlockTableRecordId.Value = HandleValue)
                Return If(layout Is Nothing, ObjectId.Null, layout.ObjectId)
            End Get
        End Property

        Public ReadOnly Property HasAttributeDefinitions As Boolean
            Get
                Return EntityObjects().Any(Function(e) TypeOf e Is AttributeDefinition)
            End Get
        End Property

        ''' <summary>The block references of the drawing that show this block.</summary>
        Public Function GetBlockReferenceIds(directOnly As Boolean, forceValidity As Boolean) As ObjectIdCollection
            ' directOnly and forceValidity are ignored. Only references whose block is this one
            ' are found, whereas AutoCAD with directOnly False also returns references nested
            ' inside other blocks.
            Dim result As New ObjectIdCollection()
            For Each obj In Db.Objects.Values.ToList()
                Dim br = TryCast(obj, BlockReference)
                If br IsNot Nothing AndAlso Not br.IsErased AndAlso br.BlockTableRecord.Value = HandleValue AndAlso Db.Open(br.OwnerHandle) IsNot Nothing Then
                    result.Add(br.ObjectId)
                End If
            Next
            Return result
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return EntityObjects().Select(Function(e) e.ObjectId).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Sub WriteExtra(fields As List(Of KeyValuePair(Of String, String)), withOwned As Boolean)
            fields.Add(New KeyValuePair(Of String, String)("IsXref", IsXref.ToString()))
            fields.Add(New KeyValuePair(Of String, String)("XrefResolved", XrefResolved.ToString()))
            If withOwned Then fields.Add(New KeyValuePair(Of String, String)("Entities", DwgText.List(EntityHandles.Select(Function(h) h.ToString()))))
        End Sub

        Friend Overrides Sub ReadExtra(fields As Dictionary(Of String, String))
            Dim value As String = Nothing
            If fields.TryGetValue("IsXref", value) Then IsXref = Boolean.Parse(value)
            If fields.TryGetValue("XrefResolved", value) Then XrefResolved = Boolean.Parse(value)
            If fields.TryGetValue("Entities", value) Then EntityHandles.AddRange(DwgText.Items(value).Select(Function(s) CLng(s)))
        End Sub
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord

        Public Property ColorIndex As Integer = 7
        Public Property LinetypeName As String = "Continuous"
        Public Property LineWeight As LineWeight = LineWeight.ByLineWeightDefault
        Public Property IsOff As Boolean
        Public Property IsFrozen As Boolean
        Public Property IsLocked As Boolean
        Public Property IsPlottable As Boolean = True

        <NotSaved>
        Public Property Color As Color
            Get
                Return Color.FromColorIndex(ColorMethod.ByAci, CShort(ColorIndex))
            End Get
            Set(value As Color)
                ' Only the index colour is kept here, so a true colour or colour-book colour set
                ' on the layer is reduced to its ColorIndex. AutoCAD keeps such colours on the
                ' layer.
                ColorIndex = value.ColorIndex
            End Set
        End Property

    End Class

    Public Class LinetypeTable
        Inherits SymbolTable
    End Class

    Public Class LinetypeTableRecord
        Inherits SymbolTableRecord

        Public Property AsciiDescription As String = ""
        Public Property Comments As String = ""
        ''' <summary>Dash lengths as in a .lin file: positive a dash, negative a gap, 0 a dot.</summary>
        Public Property PatternText As String = ""
    End Class

    Public Class TextStyleTable
        Inherits SymbolTable
    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord

        Public Property FileName As String = "txt"
        Public Property TextSize As Double
    End Class

    Public Class DimStyleTable
        Inherits SymbolTable
    End Class

    Public Class DimStyleTableRecord
        Inherits SymbolTableRecord

        Public Property Dimtxt As Double = 2.5
        Public Property Dimasz As Double = 2.5
        Public Property Dimscale As Double = 1
        Public Property Dimdec As Integer = 2
        Public Property Dimtxsty As String = "Standard"

        Public Sub CopyFrom(other As DimStyleTableRecord)
            Dimtxt = other.Dimtxt
            Dimasz = other.Dimasz
            Dimscale = other.Dimscale
            Dimdec = other.Dimdec
            Dimtxsty = other.Dimtxsty
        End Sub
    End Class

    Public Structure DBDictionaryEntry
        Public ReadOnly Property Key As String
        Public ReadOnly Property Value As ObjectId

        Public Sub New(key As String, value As ObjectId)
            Me.Key = key
            Me.Value = value
        End Sub
    End Structure

    ''' <summary>Named objects, looked up without regard to case.</summary>
    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable(Of DBDictionaryEntry)

        Private ReadOnly entryList As New List(Of KeyValuePair(Of String, Long))

        Friend Function Entries() As List(Of DBDictionaryEntry)
            Return entryList.Where(Function(e) Db.Open(e.Value) IsNot Nothing AndAlso Not Db.Open(e.Value).IsErased).Select(Function(e) New DBDictionaryEntry(e.Key, New ObjectId(Db, e.Value))).ToList()
        End Function

        Public Function Contains(entryName As String) As Boolean
            Return Entries().Any(Function(e) String.Equals(e.Key, entryName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetAt(entryName As String) As ObjectId
            For Each e In Entries()
                If String.Equals(e.Key, entryName, StringComparison.OrdinalIgnoreCase) Then Return e.Value
            Next
            Throw New Runtime.Exception(ErrorStatus.KeyNotFound, entryName)
        End Function

        Public Function SetAt(searchKey As String, newValue As DBObject) As ObjectId
            If Db Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NotInDatabase)
            Db.NoteChange()
            Remove(searchKey)
            If newValue.Db Is Nothing Then Db.AddObject(newValue, HandleValue)
            entryList.Add(New KeyValuePair(Of String, Long)(searchKey, newValue.HandleValue))
            Return newValue.ObjectId
        End Function

        Public Sub Remove(entryName As String)
            ' A missing name is ignored and nothing is returned, while AutoCAD's Remove returns
            ' the id of the removed object.
            entryList.RemoveAll(Function(e) String.Equals(e.Key, entryName, StringComparison.OrdinalIgnoreCase))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Entries().Count
            End Get
        End Property

        Friend Overrides Sub OnChildErased(child As DBObject)
            entryList.RemoveAll(Function(e) e.Value = child.HandleValue)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DBDictionaryEntry) Implements IEnumerable(Of DBDictionaryEntry).GetEnumerator
            Return Entries().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Sub WriteExtra(fields As List(Of KeyValuePair(Of String, String)), withOwned As Boolean)
            If withOwned Then fields.Add(New KeyValuePair(Of String, String)("Entries", DwgText.List(entryList.Select(Function(e) DwgText.Quote(e.Key) & "," & e.Value))))
        End Sub

        Friend Overrides Sub ReadExtra(fields As Dictionary(Of String, String))
            Dim value As String = Nothing
            If Not fields.TryGetValue("Entries", value) Then Return
            For Each item In DwgText.Items(value)
                Dim comma = item.LastIndexOf(","c)
                entryList.Add(New KeyValuePair(Of String, Long)(DwgText.Unquote(item.Substring(0, comma)), CLng(item.Substring(comma + 1))))
            Next
        End Sub
    End Class

    Public NotInheritable Class SymbolUtilityServices
        Private Sub New()
        End Sub

        ''' <summary>The block name that inserting a drawing file gives: its file name without folder or extension.</summary>
        Public Shared Function GetBlockNameFromInsertPathName(pathName As String) As String
            Return IO.Path.GetFileNameWithoutExtension(pathName.Replace("\", "/"))
        End Function
    End Class

End Namespace
