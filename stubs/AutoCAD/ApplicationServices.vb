' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.ApplicationServices, the application and its
' open drawings (AutoCAD is not on this machine; the host program in stubs/Host drives it).
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs

        Public ReadOnly Property Document As Document

        Public Sub New(document As Document)
            Me.Document = document
        End Sub
    End Class

    Public Delegate Sub DocumentCollectionEventHandler(sender As Object, e As DocumentCollectionEventArgs)

    ''' <summary>The open drawings; the active one is where commands work.</summary>
    Public Class DocumentCollection
        Implements IEnumerable

        Private ReadOnly docs As New List(Of Document)
        ''' <summary>The open drawings in the order they were last made active, the active one last.</summary>
        Private ReadOnly activated As New List(Of Document)
        Private active As Document
        Private untitled As Integer

        Public Event DocumentCreated As DocumentCollectionEventHandler
        Public Event DocumentToBeDestroyed As DocumentCollectionEventHandler

        Public Property MdiActiveDocument As Document
            Get
                Return active
            End Get
            Set(value As Document)
                active = value
                activated.Remove(value)
                If value IsNot Nothing Then activated.Add(value)
                Database.WorkingDatabase = If(value Is Nothing, Nothing, value.Database)
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return docs.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return docs.ToList().GetEnumerator()
        End Function

        ''' <summary>Opens a drawing file; it becomes the active drawing.</summary>
        Public Function Open(fileName As String, forReadOnly As Boolean) As Document
            Dim full = IO.Path.GetFullPath(fileName)
            Dim existing = docs.FirstOrDefault(Function(d) IO.Path.IsPathRooted(d.Name) AndAlso String.Equals(IO.Path.GetFullPath(d.Name), full, StringComparison.OrdinalIgnoreCase))
            If existing IsNot Nothing Then
                MdiActiveDocument = existing
                Return existing
            End If
            Dim db As New Database(False, False)
            db.ReadDwgFile(full, IO.FileShare.Read, True, "")
            ' A full path keeps its name as written, as AutoCAD keeps a Windows path ("\" joins stay).
            Return AddDocument(New Document(If(IO.Path.IsPathRooted(fileName), fileName, full), db, forReadOnly))
        End Function

        ''' <summary>A new unsaved drawing, named DrawingN.dwg; it becomes the active drawing.</summary>
        Public Function Add(templateFileName As String) As Document
            Dim db As Database
            If String.IsNullOrEmpty(templateFileName) OrElse Not IO.File.Exists(templateFileName) Then
                db = New Database(True, False)
            Else
                db = New Database(False, False)
                db.ReadDwgFile(templateFileName, IO.FileShare.Read, True, "")
            End If
            untitled += 1
            Return AddDocument(New Document("Drawing" & untitled & ".dwg", db, False))
        End Function

        Private Function AddDocument(doc As Document) As Document
            docs.Add(doc)
            MdiActiveDocument = doc
            RaiseEvent DocumentCreated(Me, New DocumentCollectionEventArgs(doc))
            Return doc
        End Function

        Friend Sub CloseDocument(doc As Document)
            If Not docs.Contains(doc) Then Return
            RaiseEvent DocumentToBeDestroyed(Me, New DocumentCollectionEventArgs(doc))
            docs.Remove(doc)
            activated.Remove(doc)
            doc.Disposed = True
            ' As in AutoCAD, the most recently active of the other drawings becomes active.
            If active Is doc Then MdiActiveDocument = activated.LastOrDefault()
        End Sub
    End Class

    Public Class DocumentLock
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Document
        Private _name As String
        Private ReadOnly _database As Database
        Private ReadOnly _editor As Editor
        Friend Disposed As Boolean

        Friend Sub New(name As String, db As Database, forReadOnly As Boolean)
            _name = name
            _database = db
            IsReadOnly = forReadOnly
            _editor = New Editor(Me)
        End Sub

        ''' <summary>The full path of the drawing file; for an unsaved drawing only DrawingN.dwg.</summary>
        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return _database
            End Get
        End Property

        Public ReadOnly Property Editor As Editor
            Get
                Return _editor
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Disposed
            End Get
        End Property

        Public ReadOnly Property Window As Autodesk.AutoCAD.Windows.Window = New Autodesk.AutoCAD.Windows.Window()

        Public Function LockDocument() As DocumentLock
            ' In this stub the lock does nothing, since DocumentLock.Dispose is empty; in AutoCAD,
            ' LockDocument locks the drawing until the returned lock is disposed.
            Return New DocumentLock()
        End Function

        Friend Sub SaveAs(fileName As String)
            _database.SaveAs(fileName)
            _name = IO.Path.GetFullPath(fileName)
        End Sub

        Public Sub CloseAndSave(fileName As String)
            SaveAs(fileName)
            Close()
        End Sub

        Public Sub CloseAndDiscard()
            Close()
        End Sub

        Friend Sub Close()
            Core.Application.DocumentManager.CloseDocument(Me)
        End Sub

        Friend AcadDocumentObject As Global.AutoCAD.AcadDocument
    End Class

    Public Module DocumentExtension
        ''' <summary>The COM document over the same drawing.</summary>
        <System.Runtime.CompilerServices.Extension>
        Public Function GetAcadDocument(doc As Document) As Object
            If doc.AcadDocumentObject Is Nothing Then doc.AcadDocumentObject = New Global.AutoCAD.AcadDocument(doc)
            Return doc.AcadDocumentObject
        End Function
    End Module

    ''' <summary>The application: open drawings, system variables and loaded menus.</summary>
    Public NotInheritable Class Application
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return Core.Application.DocumentManager
            End Get
        End Property

        Public Shared Function GetSystemVariable(name As String) As Object
            Return Core.Application.GetSystemVariable(name)
        End Function

        Public Shared Sub SetSystemVariable(name As String, value As Object)
            Core.Application.SetSystemVariable(name, value)
        End Sub

        ''' <summary>The menu groups loaded, each with its items (label, command).</summary>
        Friend Shared ReadOnly Menus As New Dictionary(Of String, List(Of KeyValuePair(Of String, String)))(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Loads a menu file of this stand-in (plain text: "MENUGROUP name", then "ITEM label=COMMAND"
        ''' lines) and returns its group name.
        ''' </summary>
        Public Shared Function LoadPartialMenu(fileName As String) As String
            Dim group As String = Nothing
            Dim items As New List(Of KeyValuePair(Of String, String))
            For Each raw In IO.File.ReadAllLines(fileName)
                Dim line = raw.Trim()
                If line.StartsWith("MENUGROUP ") Then group = line.Substring(10).Trim()
                If line.StartsWith("ITEM ") AndAlso line.Contains("=") Then
                    Dim body = line.Substring(5)
                    Dim eq = body.LastIndexOf("="c)
                    items.Add(New KeyValuePair(Of String, String)(body.Substring(0, eq).Trim(), body.Substring(eq + 1).Trim()))
                End If
            Next
            If group Is Nothing Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "not a menu file: " & fileName)
            Menus(group) = items
            Console.WriteLine("Customization file loaded successfully. Customization Group: " & group & " (" & items.Count & " items)")
            Return group
        End Function

        Public Shared ReadOnly Property AcadApplication As Object
            Get
                Return Global.AutoCAD.AcadApplication.Running
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application
        Private Sub New()
        End Sub

        Private Shared ReadOnly _documentManager As New DocumentCollection()
        ''' <summary>
        ''' This stub knows only these three names besides CVPORT and TILEMODE, and any other name
        ''' throws in GetSystemVariable and SetSystemVariable, unlike AutoCAD, which holds hundreds
        ''' of system variables.
        ''' </summary>
        Private Shared ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"BACKGROUNDPLOT", 2}, {"FILEDIA", 1}, {"CMDECHO", 1}}

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return _documentManager
            End Get
        End Property

        ''' <summary>CVPORT is 2 in model space and 1 in paper space; the others are kept as set.</summary>
        Public Shared Function GetSystemVariable(name As String) As Object
            If String.Equals(name, "CVPORT", StringComparison.OrdinalIgnoreCase) Then
                Dim doc = _documentManager.MdiActiveDocument
                ' This stub always gives 2 in model space and 1 in paper space; AutoCAD gives the
                ' number of the active viewport, which is higher with several model-space
                ' viewports or inside a paper-space viewport.
                If doc Is Nothing OrElse doc.Database.TileMode Then Return 2
                Return 1
            End If
            If String.Equals(name, "TILEMODE", StringComparison.OrdinalIgnoreCase) Then
                Return If(_documentManager.MdiActiveDocument.Database.TileMode, 1, 0)
            End If
            Dim value As Object = Nothing
            If Not Variables.TryGetValue(name, value) Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "unknown system variable " & name)
            Return value
        End Function

        Public Shared Sub SetSystemVariable(name As String, value As Object)
            If String.Equals(name, "TILEMODE", StringComparison.OrdinalIgnoreCase) Then
                _documentManager.MdiActiveDocument.Database.TileMode = CInt(value) <> 0
                Return
            End If
            If Not Variables.ContainsKey(name) Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "unknown system variable " & name)
            Variables(name) = value
        End Sub
    End Class

End Namespace
