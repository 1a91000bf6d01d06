Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports CoreApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Helpers that drive the plug-in as a user does: drawings, typed answers and dialogs.</summary>
Public Module TestSupport

    ''' <summary>
    ''' Mono's file dialog remembers the folder it last showed in ~/.mono/mwf_config; when that
    ''' folder has since been removed, the dialog no longer opens a typed path. Each run starts
    ''' without it.
    ''' </summary>
    Sub New()
        File.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".mono", "mwf_config"))
    End Sub

    ''' <summary>A new empty folder under the system's temporary folder.</summary>
    Public Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "cadassist-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Opens a new drawing in the stand-in application; it becomes the active one.</summary>
    Public Function NewDrawing() As Document
        Return CoreApp.DocumentManager.Add(Nothing)
    End Function

    ''' <summary>Opens a drawing file; it becomes the active one.</summary>
    Public Function OpenDrawing(file As String) As Document
        Return CoreApp.DocumentManager.Open(file, False)
    End Function

    ''' <summary>Closes a drawing without saving it, as the plug-in does through COM.</summary>
    Public Sub CloseDrawing(doc As Document)
        DirectCast(doc.GetAcadDocument(), AutoCAD.AcadDocument).Close(False)
    End Sub

    ''' <summary>Reads a saved drawing file into a fresh database.</summary>
    Public Function ReadDrawing(file As String) As Database
        Dim db As New Database(False, True)
        db.ReadDwgFile(file, FileShare.Read, True, "")
        Return db
    End Function

    ''' <summary>The entities of the model space of a database.</summary>
    Public Function ModelEntities(db As Database) As List(Of Entity)
        Dim result As New List(Of Entity)
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            For Each id As ObjectId In ms
                result.Add(tr.GetObject(id, OpenMode.ForRead))
            Next
        End Using
        Return result
    End Function

    ''' <summary>Adds entities to the model space of a database.</summary>
    Public Sub AddToModel(db As Database, ParamArray entities As Entity())
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            For Each ent In entities
                ms.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>Adds layers to a database.</summary>
    Public Sub AddLayers(db As Database, ParamArray names As String())
        Using tr = db.TransactionManager.StartTransaction()
            Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
            For Each name In names
                If Not lt.Has(name) Then
                    Dim layer As New LayerTableRecord() With {.Name = name}
                    lt.Add(layer)
                    tr.AddNewlyCreatedDBObject(layer, True)
                End If
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>Makes the next prompts of the command line read these lines.</summary>
    Public Sub Type(ParamArray lines As String())
        Console.SetIn(New StringReader(String.Join(vbLf, lines) & vbLf))
    End Sub

    ''' <summary>The text of an open message box (Mono draws it, so it is kept in a field).</summary>
    Private Function MessageText(form As Form) As String
        Dim field = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(field Is Nothing, form.Text, CStr(field.GetValue(form)))
    End Function

    ''' <summary>
    ''' Runs an action that may open dialogs. Each message box is recorded ("title: text") and
    ''' answered with the next of the answers (OK, Yes, No or Cancel; OK once they run out); each
    ''' other modal form is handed to onForm, which fills it and closes it.
    ''' </summary>
    Public Function WithDialogs(action As Action, Optional onForm As Action(Of Form) = Nothing, Optional answers As String() = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim queue As New Queue(Of String)(If(answers, {}))
        Dim handled As New HashSet(Of Form)
        Dim timer As New Timer() With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not form.Visible OrElse handled.Contains(form) Then Continue For
                                       If form.GetType().Name = "MessageBoxForm" Then
                                           handled.Add(form)
                                           messages.Add(form.Text & ": " & MessageText(form))
                                           Dim answer = If(queue.Count > 0, queue.Dequeue(), "OK")
                                           form.DialogResult = CType([Enum].Parse(GetType(DialogResult), answer), DialogResult)
                                       ElseIf form.Modal AndAlso onForm IsNot Nothing Then
                                           handled.Add(form)
                                           onForm(form)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
            System.Windows.Forms.Application.DoEvents()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return messages
    End Function

    ''' <summary>The control of a form (searched in its children) with this name.</summary>
    Public Function Find(Of T As Control)(parent As Control, name As String) As T
        Return DirectCast(parent.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Reads or writes a private field of the plug-in's object.</summary>
    Public Function GetField(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.IgnoreCase).GetValue(target)
    End Function

    Public Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.IgnoreCase).SetValue(target, value)
    End Sub

End Module
