' Stand-in for AutoCAD's COM automation objects (namespace AutoCAD; AutoCAD is not on this
' machine). They work on the running stand-in application and on the same drawings as the managed
' API: each COM object names a managed object by its ObjectId, and every member reads or changes
' that object.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports CoreApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Namespace AutoCAD

    Public Enum AcActiveSpace
        acPaperSpace = 0
        acModelSpace = 1
    End Enum

    ''' <summary>The running application; any instance works on the same open drawings.</summary>
    <ProgId("AutoCAD.Application")>
    Public Class AcadApplication
        Friend Shared ReadOnly Running As New AcadApplication()

        Public ReadOnly Property Documents As AcadDocuments
            Get
                Return New AcadDocuments()
            End Get
        End Property
    End Class

    Public Interface IAcadDocuments
        Inherits IEnumerable
        Function Open(Name As String, Optional [ReadOnly] As Object = Nothing, Optional Password As Object = Nothing) As AcadDocument
    End Interface

    Public Class AcadDocuments
        Implements IAcadDocuments

        ''' <summary>Opens a drawing; it becomes the active one.</summary>
        Public Function Open(Name As String, Optional [ReadOnly] As Object = Nothing, Optional Password As Object = Nothing) As AcadDocument Implements IAcadDocuments.Open
            ' Password is ignored in this stub; AutoCAD uses it to open a drawing protected by a
            ' password.
            Dim readOnlyFlag = [ReadOnly] IsNot Nothing AndAlso Not TypeOf [ReadOnly] Is Reflection.Missing AndAlso CBool([ReadOnly])
            Try
                Return CoreApp.DocumentManager.Open(Name, readOnlyFlag).GetAcadDocument()
            Catch ex As Exception When Not TypeOf ex Is COMException
                ' COM hands every failure on as a COMException.
                Throw New COMException(ex.Message, ex)
            End Try
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return CoreApp.DocumentManager.Cast(Of Document)().Select(Function(d) d.GetAcadDocument()).ToList().GetEnumerator()
        End Function
    End Class

    Public Class AcadDocument
        Friend ReadOnly Doc As Document

        Friend Sub New(doc As Document)
            Me.Doc = doc
        End Sub

        Friend ReadOnly Property Db As Database
            Get
                Return Doc.Database
            End Get
        End Property

        ''' <summary>The file name without its folder.</summary>
        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(Doc.Name.Replace("\", "/"))
            End Get
        End Property

        Friend ReadOnly Property Path As String
            Get
                Return IO.Path.GetDirectoryName(Doc.Name)
            End Get
        End Property

        Public Property ActiveSpace As AcActiveSpace
            Get
                Return If(Db.TileMode, AcActiveSpace.acModelSpace, AcActiveSpace.acPaperSpace)
            End Get
            Set(value As AcActiveSpace)
                Db.TileMode = value = AcActiveSpace.acModelSpace
            End Set
        End Property

        Public ReadOnly Property ModelSpace As AcadModelSpace
            Get
                Return New AcadModelSpace(Me, Db.ModelSpaceRecord().ObjectId)
            End Get
        End Property

        ''' <summary>The block of the current paper-space layout.</summary>
        Public ReadOnly Property PaperSpace As AcadPaperSpace
            Get
                Dim layout = Db.FindLayout(Db.CurrentLayoutName)
                If layout Is Nothing OrElse layout.LayoutName = "Model" Then layout = Db.Layouts().FirstOrDefault(Function(l) l.LayoutName <> "Model")
                Return New AcadPaperSpace(Me, If(layout Is Nothing, Db.PaperSpaceRecord().ObjectId, layout.BlockTableRecordId))
            End Get
        End Property

        Public ReadOnly Property Blocks As AcadBlocks
            Get
                Return New AcadBlocks(Me)
            End Get
        End Property

        Public ReadOnly Property Layouts As AcadLayouts
            Get
                Return New AcadLayouts(Me)
            End Get
        End Property

        Public ReadOnly Property DimStyles As AcadDimStyles
            Get
                Return New AcadDimStyles(Me)
            End Get
        End Property

        Public ReadOnly Property Linetypes As AcadLineTypes
            Get
                Return New AcadLineTypes(Me)
            End Get
        End Property

        Public Sub Save()
            If Doc.IsReadOnly Then Throw New COMException("The drawing is open read-only: " & Doc.Name)
            If Not IO.Path.IsPathRooted(Doc.Name) Then Throw New COMException("The drawing has no file name yet: " & Doc.Name)
            Doc.SaveAs(Doc.Name)
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional FileName As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso Not TypeOf SaveChanges Is Reflection.Missing AndAlso CBool(SaveChanges) Then
                If TypeOf FileName Is String Then Doc.SaveAs(CStr(FileName)) Else Save()
            End If
            Doc.Close()
        End Sub

        ''' <summary>Removes the layers, linetypes, blocks and styles that nothing uses.</summary>
        Public Sub PurgeAll()
            ' This stub purges only layers, linetypes and blocks; AutoCAD's PurgeAll also removes
            ' unused text styles, dimension styles and other named objects.
            Dim entities = Db.Objects.Values.OfType(Of Entity)().Where(Function(e) Not e.IsErased).ToList()
            Dim used = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"0", "Defpoints", Db.CurrentLayerName}
            For Each e In entities
                used.Add(e.Layer)
            Next
            For Each layer In Db.LayerTable.Records().ToList()
                If Not used.Contains(layer.Name) Then layer.Erase()
            Next
            Dim usedTypes = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"ByBlock", "ByLayer", "Continuous"}
            For Each layer In Db.LayerTable.Records().OfType(Of LayerTableRecord)()
                usedTypes.Add(layer.LinetypeName)
            Next
            For Each e In entities
                usedTypes.Add(e.Linetype)
            Next
            For Each lt In Db.LinetypeTable.Records().ToList()
                If Not usedTypes.Contains(lt.Name) Then lt.Erase()
            Next
            For Each block In Db.BlockTable.Records().OfType(Of BlockTableRecord)().ToList()
                If Not block.IsLayout AndAlso Not block.IsFromExternalReference AndAlso block.GetBlockReferenceIds(True, False).Count = 0 Then
                    For Each e In block.EntityObjects()
                        e.Erase()
                    Next
                    block.Erase()
                End If
            Next
        End Sub

        Friend Function Wrap(ent As Entity) As AcadEntity
            Select Case True
                Case TypeOf ent Is BlockReference
                    Dim def = DirectCast(ent, BlockReference).Definition()
                    If def IsNot Nothing AndAlso def.IsFromExternalReference Then Return New AcadExternalReference(Me, ent.ObjectId)
                    Return New AcadBlockReference(Me, ent.ObjectId)
                Case TypeOf ent Is AttributeReference
                    Return New AcadAttributeReference(Me, ent.ObjectId)
                Case TypeOf ent Is AttributeDefinition
                    Return New AcadAttribute(Me, ent.ObjectId)
                Case TypeOf ent Is DBText
                    Return New AcadText(Me, ent.ObjectId)
                Case TypeOf ent Is MText
                    Return New AcadMText(Me, ent.ObjectId)
                Case TypeOf ent Is Hatch
                    Return New AcadHatch(Me, ent.ObjectId)
                Case Else
                    Return New AcadEntity(Me, ent.ObjectId)
            End Select
        End Function

        Friend Shared Function ToPoint(value As Object) As Point3d
            Dim c = DirectCast(value, Array)
            Return New Point3d(CDbl(c.GetValue(0)), CDbl(c.GetValue(1)), If(c.Length > 2, CDbl(c.GetValue(2)), 0))
        End Function

        Friend Shared Function FromPoint(p As Point3d) As Double()
            Return New Double() {p.X, p.Y, p.Z}
        End Function
    End Class

    ''' <summary>An object of a drawing: the drawing and the handle of the managed object it stands for.</summary>
    Public Class AcadObject
        Protected ReadOnly Document As AcadDocument
        Friend ReadOnly Id As ObjectId

        Friend Sub New(document As AcadDocument, id As ObjectId)
            Me.Document = document
            Me.Id = id
        End Sub
    End Class

    Public Class AcadEntity
        Inherits AcadObject

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub

        Friend ReadOnly Property Entity As Entity
            Get
                Return Document.Db.Open(Id)
            End Get
        End Property

        Public Property Layer As String
            Get
                Return Entity.Layer
            End Get
            Set(value As String)
                Try
                    ' As in AutoCAD, an entity on a locked layer cannot be changed.
                    DirectCast(Document.Db.OpenObject(Id, OpenMode.ForWrite, False), Entity).Layer = value
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Throw New COMException(ex.Message, ex)
                End Try
            End Set
        End Property

        Public Sub Delete()
            Entity.Erase()
        End Sub
    End Class

    Public Class AcadText
        Inherits AcadEntity

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub
    End Class

    ''' <summary>An attribute definition; like AutoCAD's, it is not a kind of AcadText.</summary>
    Public Class AcadAttribute
        Inherits AcadEntity

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub
    End Class

    Public Class AcadMText
        Inherits AcadEntity

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub
    End Class

    Public Class AcadHatch
        Inherits AcadEntity

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub
    End Class

    Public Class AcadAttributeReference
        Inherits AcadEntity

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub

        Public ReadOnly Property TagString As String
            Get
                Return DirectCast(Entity, AttributeReference).Tag
            End Get
        End Property

        Public Property TextString As String
            Get
                Return DirectCast(Entity, AttributeReference).TextString
            End Get
            Set(value As String)
                DirectCast(Entity, AttributeReference).TextString = value
            End Set
        End Property

        Public ReadOnly Property InsertionPoint As Object
            Get
                Return AcadDocument.FromPoint(DirectCast(Entity, AttributeReference).Position)
            End Get
        End Property
    End Class

    Public Class AcadBlockReference
        Inherits AcadEntity

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return DirectCast(Entity, BlockReference).Name
            End Get
        End Property

        Public ReadOnly Property InsertionPoint As Object
            Get
                Return AcadDocument.FromPoint(DirectCast(Entity, BlockReference).Position)
            End Get
        End Property

        ''' <summary>The attributes, as a 0-based array (empty when there are none).</summary>
        Public Function GetAttributes() As Object
            Return DirectCast(Entity, BlockReference).Attributes().Select(Function(a) New AcadAttributeReference(Document, a.ObjectId)).ToArray()
        End Function
    End Class

    ''' <summary>A reference to an xref's block.</summary>
    Public Class AcadExternalReference
        Inherits AcadBlockReference

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub

        ''' <summary>The xref's file; setting it loads the xref again from the new file when that is found, and otherwise keeps what is loaded.</summary>
        Public Property Path As String
            Get
                Return DirectCast(Entity, BlockReference).Definition().PathName
            End Get
            Set(value As String)
                Dim def = DirectCast(Entity, BlockReference).Definition()
                Document.Db.NoteChange()
                def.PathName = value
                If Document.Db.FindXrefFile(value) IsNot Nothing Then Document.Db.LoadXref(def)
            End Set
        End Property
    End Class

    Public Class AcadBlock
        Inherits AcadObject
        Implements IEnumerable

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub

        Friend ReadOnly Property Record As BlockTableRecord
            Get
                Return Document.Db.Open(Id)
            End Get
        End Property

        Public Property Name As String
            Get
                Return Record.Name
            End Get
            Set(value As String)
                If Document.Db.BlockTable.Has(value) AndAlso Document.Db.BlockTable(value) <> Id Then Throw New COMException("Duplicate block name " & value)
                Record.Name = value
            End Set
        End Property

        ''' <summary>The entities in drawing order; a snapshot, so they may be deleted while enumerating.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Record.EntityObjects().Select(Function(e) Document.Wrap(e)).ToList().GetEnumerator()
        End Function

        Public Sub Detach()
            Document.Db.DetachXref(Id)
        End Sub

        Public Sub Bind(bPrefixName As Boolean)
            Using ids As New ObjectIdCollection()
                ids.Add(Id)
                Document.Db.BindXrefs(ids, Not bPrefixName)
            End Using
        End Sub

        ''' <summary>Attaches a drawing as an xref block and inserts a reference to it here.</summary>
        Public Function AttachExternalReference(PathName As String, Name As String, InsertionPoint As Object, XScale As Double, YScale As Double, ZScale As Double, Rotation As Double, bOverlay As Boolean, Optional Password As Object = Nothing) As AcadExternalReference
            Dim db = Document.Db
            Dim xrefId As ObjectId
            If db.BlockTable.Has(Name) Then
                xrefId = db.BlockTable(Name)
            Else
                ' This stub ignores bOverlay and Password, so every drawing is attached the same
                ' way; in AutoCAD, a True bOverlay attaches the drawing as an overlay.
                xrefId = db.AttachXref(PathName, Name)
            End If
            Dim br As New BlockReference(AcadDocument.ToPoint(InsertionPoint), xrefId) With {.Rotation = Rotation, .ScaleX = XScale, .ScaleY = YScale, .ScaleZ = ZScale}
            br.SetDatabaseDefaults(db)
            Record.AppendEntity(br)
            Return New AcadExternalReference(Document, br.ObjectId)
        End Function
    End Class

    Public Class AcadModelSpace
        Inherits AcadBlock

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub
    End Class

    Public Class AcadPaperSpace
        Inherits AcadBlock

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub
    End Class

    Public Class AcadBlocks
        Implements IEnumerable

        Private ReadOnly document As AcadDocument

        Friend Sub New(document As AcadDocument)
            Me.document = document
        End Sub

        Public Function Item(Index As Object) As AcadBlock
            Dim bt = document.Db.BlockTable
            If TypeOf Index Is String Then
                If Not bt.Has(CStr(Index)) Then Throw New COMException("Key not found: " & CStr(Index))
                Return New AcadBlock(document, bt(CStr(Index)))
            End If
            Return New AcadBlock(document, bt.Records()(CInt(Index)).ObjectId)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return document.Db.BlockTable.Records().Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return document.Db.BlockTable.Records().Select(Function(r) New AcadBlock(document, r.ObjectId)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class AcadLayout
        Inherits AcadObject

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return DirectCast(document.Db.Open(id), Layout).LayoutName
            End Get
        End Property

        Public ReadOnly Property Block As AcadBlock
            Get
                Return New AcadBlock(document, DirectCast(document.Db.Open(id), Layout).BlockTableRecordId)
            End Get
        End Property
    End Class

    Public Class AcadLayouts
        Implements IEnumerable

        Private ReadOnly document As AcadDocument

        Friend Sub New(document As AcadDocument)
            Me.document = document
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return document.Db.Layouts().Select(Function(l) New AcadLayout(document, l.ObjectId)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class AcadDimStyle
        Inherits AcadObject

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub

        Friend ReadOnly Property Record As DimStyleTableRecord
            Get
                Return document.Db.Open(id)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Record.Name
            End Get
        End Property

        ''' <summary>Takes the settings of a dimension style, also of another drawing.</summary>
        Public Sub CopyFrom(StyleSource As Object)
            ' This stub takes only another AcadDimStyle and throws on anything else; AutoCAD's
            ' CopyFrom also takes a drawing or a dimension as the source.
            Record.CopyFrom(DirectCast(StyleSource, AcadDimStyle).Record)
        End Sub
    End Class

    Public Class AcadDimStyles
        Implements IEnumerable

        Private ReadOnly document As AcadDocument

        Friend Sub New(document As AcadDocument)
            Me.document = document
        End Sub

        Private Function Table() As DimStyleTable
            Return document.Db.Open(document.Db.DimStyleTableId)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Table().Records().Count
            End Get
        End Property

        Public Function Item(Index As Object) As AcadDimStyle
            If TypeOf Index Is String Then
                If Not Table().Has(CStr(Index)) Then Throw New COMException("Key not found: " & CStr(Index))
                Return New AcadDimStyle(document, Table()(CStr(Index)))
            End If
            Return New AcadDimStyle(document, Table().Records()(CInt(Index)).ObjectId)
        End Function

        Public Function Add(Name As String) As AcadDimStyle
            Dim t = Table()
            If t.Has(Name) Then Return New AcadDimStyle(document, t(Name))
            Return New AcadDimStyle(document, t.Add(New DimStyleTableRecord() With {.Name = Name}))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Table().Records().Select(Function(r) New AcadDimStyle(document, r.ObjectId)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class AcadLineType
        Inherits AcadObject

        Friend Sub New(document As AcadDocument, id As ObjectId)
            MyBase.New(document, id)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return DirectCast(document.Db.Open(id), LinetypeTableRecord).Name
            End Get
        End Property
    End Class

    Public Class AcadLineTypes
        Implements IEnumerable

        Private ReadOnly document As AcadDocument

        Friend Sub New(document As AcadDocument)
            Me.document = document
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return document.Db.LinetypeTable.Records().Count
            End Get
        End Property

        Public Function Item(Index As Object) As AcadLineType
            Dim table = document.Db.LinetypeTable
            If TypeOf Index Is String Then Return New AcadLineType(document, table(CStr(Index)))
            Return New AcadLineType(document, table.Records()(CInt(Index)).ObjectId)
        End Function

        ''' <summary>
        ''' Loads a linetype from a .lin file ("*NAME,description" then "A,dash,gap,..."). A file
        ''' or linetype that can't be found, or one already loaded, raises an error.
        ''' </summary>
        Public Sub Load(Name As String, FileName As String)
            Dim table = document.Db.LinetypeTable
            If table.Has(Name) Then Throw New COMException("Duplicate record name: " & Name)
            Dim path = FileName
            ' This stub looks only at the path as given and then beside the drawing; AutoCAD also
            ' searches its support file search path.
            If Not IO.File.Exists(path) Then
                Dim beside = If(String.IsNullOrEmpty(document.Path), Nothing, IO.Path.Combine(document.Path, FileName))
                If beside Is Nothing OrElse Not IO.File.Exists(beside) Then Throw New COMException("File not found: " & FileName)
                path = beside
            End If
            Dim lines = IO.File.ReadAllLines(path)
            For i = 0 To lines.Length - 1
                Dim line = lines(i).Trim()
                If Not line.StartsWith("*") Then Continue For
                Dim comma = line.IndexOf(","c)
                Dim ltName = If(comma < 0, line.Substring(1), line.Substring(1, comma - 1)).Trim()
                If Not String.Equals(ltName, Name, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim pattern = If(i + 1 < lines.Length, lines(i + 1).Trim(), "")
                If pattern.StartsWith("A,", StringComparison.OrdinalIgnoreCase) Then pattern = pattern.Substring(2)
                table.Add(New LinetypeTableRecord() With {.Name = ltName, .AsciiDescription = If(comma < 0, "", line.Substring(comma + 1).Trim()), .PatternText = pattern})
                Return
            Next
            Throw New COMException("Linetype " & Name & " not found in " & FileName)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return document.Db.LinetypeTable.Records().Select(Function(r) New AcadLineType(document, r.ObjectId)).ToList().GetEnumerator()
        End Function
    End Class

End Namespace
