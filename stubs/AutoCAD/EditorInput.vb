' Stand-in for AutoCAD's managed API: Autodesk.AutoCAD.EditorInput (AutoCAD is not on this machine).
' Every prompt is answered by the next line typed at the command line (AutoCADStandIn.CommandLine):
' a point as x,y or x,y,z; an entity by a point on it or by its handle; a selection by ALL, or by
' handles and points separated by spaces; an empty line is None; ESC or CANCEL is Cancel.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports AutoCADStandIn

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        None = 5000
        Modeless = 5027
        Other = 5028
        OK = 5100
        Keyword = -5005
        Cancel = -5002
        [Error] = -5001
    End Enum

    ''' <summary>
    ''' Unlike AutoCAD's PromptOptions, this class keeps no keyword list, so no prompt of this stub
    ''' ever ends with PromptStatus.Keyword.
    ''' </summary>
    Public MustInherit Class PromptOptions
        Public Property Message As String = ""
        Public Property AllowNone As Boolean

        Protected Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptEntityOptions
        Inherits PromptOptions

        Friend ReadOnly Allowed As New List(Of KeyValuePair(Of Type, Boolean))
        Friend RejectMessage As String = "Invalid selection."

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub

        ''' <summary>
        ''' AutoCAD throws when AddAllowedClass is called before SetRejectMessage, but this stub
        ''' adds the class in either order.
        ''' </summary>
        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            Allowed.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub

        Friend Function Accepts(ent As Entity) As Boolean
            If Allowed.Count = 0 Then Return True
            Return Allowed.Any(Function(a) If(a.Value, ent.GetType() Is a.Key, a.Key.IsInstanceOfType(ent)))
        End Function
    End Class

    ''' <summary>
    ''' SingleOnly and AllowSubSelections are never read by this stub, so every handle or point on
    ''' the selection line joins the set. AutoCAD, by contrast, ends selection after the first pick
    ''' when SingleOnly is set.
    ''' </summary>
    Public Class PromptSelectionOptions
        Public Property MessageForAdding As String = "Select objects:"
        Public Property AllowDuplicates As Boolean
        Public Property AllowSubSelections As Boolean
        Public Property SingleOnly As Boolean
    End Class

    Public Class PromptResult
        Public Property Status As PromptStatus
    End Class

    Public Class PromptPointResult
        Inherits PromptResult

        Public Property Value As Point3d
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult

        ''' <summary>
        ''' Unlike AutoCAD's PromptEntityResult, this one has no PickedPoint, so a caller cannot
        ''' learn where the entity was picked.
        ''' </summary>
        Public Property ObjectId As ObjectId
    End Class

    Public Class SelectionSet
        Private ReadOnly ids As List(Of ObjectId)

        Friend Sub New(ids As List(Of ObjectId))
            Me.ids = ids
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return ids.Count
            End Get
        End Property

        Public Function GetObjectIds() As ObjectId()
            Return ids.ToArray()
        End Function
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult

        Public Property Value As SelectionSet
    End Class

    Public Class Editor
        Private ReadOnly doc As Document
        Private view As ViewTableRecord

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return doc
            End Get
        End Property

        ''' <summary>
        ''' The text goes to the process's console instead of AutoCAD's command-line window.
        ''' </summary>
        Public Sub WriteMessage(message As String, ParamArray parameter As Object())
            Console.Write(If(parameter Is Nothing OrElse parameter.Length = 0, message, String.Format(message, parameter)))
        End Sub

        ''' <summary>
        ''' Here the UCS is only a stored matrix that starts at the identity, while AutoCAD's setter
        ''' changes the document's current UCS.
        ''' </summary>
        Public Property CurrentUserCoordinateSystem As Matrix3d = Matrix3d.Identity

        ''' <summary>Nothing is drawn on a screen here, so there is nothing to bring up to date.</summary>
        Public Sub UpdateScreen()
        End Sub

        Private Shared Function IsCancel(line As String) As Boolean
            Return line Is Nothing OrElse line.Trim().Equals("ESC", StringComparison.OrdinalIgnoreCase) _
                OrElse line.Trim().Equals("CANCEL", StringComparison.OrdinalIgnoreCase) OrElse line.Contains(ChrW(27))
        End Function

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Do
                Dim line = CommandLine.ReadLine(options.Message)
                If IsCancel(line) Then Return New PromptPointResult() With {.Status = PromptStatus.Cancel}
                If line.Trim() = "" Then
                    If options.AllowNone Then Return New PromptPointResult() With {.Status = PromptStatus.None}
                    Console.WriteLine("Point or option keyword required.")
                    Continue Do
                End If
                Dim p As Point3d
                If CommandLine.TryParsePoint(line, p) Then Return New PromptPointResult() With {.Status = PromptStatus.OK, .Value = p}
                Console.WriteLine("Invalid point.")
            Loop
        End Function

        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Do
                Dim line = CommandLine.ReadLine(options.Message)
                If IsCancel(line) Then Return New PromptEntityResult() With {.Status = PromptStatus.Cancel}
                If line.Trim() = "" Then
                    If options.AllowNone Then Return New PromptEntityResult() With {.Status = PromptStatus.None}
                    Continue Do
                End If
                Dim id = FindEntity(line.Trim())
                If id.IsNull Then
                    Console.WriteLine("Nothing found there.")
                    Continue Do
                End If
                If Not options.Accepts(doc.Database.Open(id)) Then
                    Console.WriteLine(options.RejectMessage)
                    Continue Do
                End If
                Return New PromptEntityResult() With {.Status = PromptStatus.OK, .ObjectId = id}
            Loop
        End Function

        Public Function GetSelection() As PromptSelectionResult
            Return GetSelection(New PromptSelectionOptions())
        End Function

        ''' <summary>One line makes the selection: ALL, or handles and points separated by spaces.</summary>
        Public Function GetSelection(options As PromptSelectionOptions) As PromptSelectionResult
            Dim line = CommandLine.ReadLine(options.MessageForAdding)
            If IsCancel(line) Then Return New PromptSelectionResult() With {.Status = PromptStatus.Cancel}
            Dim ids As New List(Of ObjectId)
            If line.Trim().Equals("ALL", StringComparison.OrdinalIgnoreCase) Then
                ids.AddRange(SpaceEntities(doc.Database.Open(doc.Database.CurrentSpaceId)).Select(Function(e) e.ObjectId))
            Else
                For Each word In line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim id = FindEntity(word)
                    If id.IsNull Then
                        Console.WriteLine("Nothing found at " & word & ".")
                    ElseIf options.AllowDuplicates OrElse Not ids.Contains(id) Then
                        ids.Add(id)
                    End If
                Next
            End If
            Console.WriteLine(ids.Count & " found")
            If ids.Count = 0 Then Return New PromptSelectionResult() With {.Status = PromptStatus.Error}
            Return New PromptSelectionResult() With {.Status = PromptStatus.OK, .Value = New SelectionSet(ids)}
        End Function

        ''' <summary>Every entity of the drawing's model and paper spaces.</summary>
        Public Function SelectAll() As PromptSelectionResult
            Dim ids As New List(Of ObjectId)
            For Each layout In doc.Database.Layouts()
                ids.AddRange(SpaceEntities(doc.Database.Open(layout.BlockTableRecordId)).Select(Function(e) e.ObjectId))
            Next
            If ids.Count = 0 Then Return New PromptSelectionResult() With {.Status = PromptStatus.Error}
            Return New PromptSelectionResult() With {.Status = PromptStatus.OK, .Value = New SelectionSet(ids)}
        End Function

        Private Shared Function SpaceEntities(space As BlockTableRecord) As List(Of Entity)
            Return space.EntityObjects()
        End Function

        ''' <summary>The entity with the handle typed, or the one nearest to the point typed within the pick distance.</summary>
        Private Function FindEntity(word As String) As ObjectId
            Dim db = doc.Database
            Dim p As Point3d
            If Not CommandLine.TryParsePoint(word, p) Then
                Dim handle As Long
                If Long.TryParse(word, Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, handle) Then
                    Dim obj = TryCast(db.Open(handle), Entity)
                    If obj IsNot Nothing AndAlso Not obj.IsErased Then Return obj.ObjectId
                End If
                Return ObjectId.Null
            End If
            Dim entities = SpaceEntities(db.Open(db.CurrentSpaceId))
            Dim box = entities.Select(Function(e) e.Bounds).Where(Function(b) b.HasValue).Select(Function(b) b.Value).ToList()
            Dim size = 1.0
            If box.Count > 0 Then
                Dim diag = box.Select(Function(b) b.MaxPoint.DistanceTo(b.MinPoint)).Max()
                size = Math.Max(diag, 1)
            End If
            Dim pickDistance = size * 0.005
            Dim best = ObjectId.Null
            Dim bestDistance = Double.MaxValue
            For Each ent In entities
                Dim d = DistanceTo(ent, p)
                If d <= pickDistance AndAlso d < bestDistance Then
                    best = ent.ObjectId
                    bestDistance = d
                End If
            Next
            Return best
        End Function

        Private Shared Function DistanceTo(ent As Entity, p As Point3d) As Double
            Dim curve = TryCast(ent, Curve)
            If curve IsNot Nothing Then
                Dim q = curve.GetClosestPointTo(p, False)
                Return Math.Sqrt((q.X - p.X) ^ 2 + (q.Y - p.Y) ^ 2)
            End If
            Dim b = ent.Bounds
            If Not b.HasValue Then Return Double.MaxValue
            Dim dx = Math.Max(0, Math.Max(b.Value.MinPoint.X - p.X, p.X - b.Value.MaxPoint.X))
            Dim dy = Math.Max(0, Math.Max(b.Value.MinPoint.Y - p.Y, p.Y - b.Value.MaxPoint.Y))
            Return Math.Sqrt(dx * dx + dy * dy)
        End Function

        ''' <summary>The current view: by default the whole drawing of the current space.</summary>
        Public Function GetCurrentView() As ViewTableRecord
            If view Is Nothing Then
                Dim db = doc.Database
                Dim min = If(db.TileMode, db.Extmin, db.Pextmin)
                Dim max = If(db.TileMode, db.Extmax, db.Pextmax)
                If min.X > max.X Then
                    min = Point3d.Origin
                    max = New Point3d(420, 297, 0)
                End If
                view = New ViewTableRecord() With {.CenterPoint = New Point2d((min.X + max.X) / 2, (min.Y + max.Y) / 2), .Width = Math.Max(max.X - min.X, 1), .Height = Math.Max(max.Y - min.Y, 1)}
            End If
            Return New ViewTableRecord() With {.CenterPoint = view.CenterPoint, .Width = view.Width, .Height = view.Height, .Target = view.Target, .ViewDirection = view.ViewDirection, .ViewTwist = view.ViewTwist}
        End Function

        ''' <summary>
        ''' The view is only kept for later GetCurrentView calls, and no display changes as it would
        ''' in AutoCAD.
        ''' </summary>
        Public Sub SetCurrentView(value As ViewTableRecord)
            view = New ViewTableRecord() With {.CenterPoint = value.CenterPoint, .Width = value.Width, .Height = value.Height, .Target = value.Target, .ViewDirection = value.ViewDirection, .ViewTwist = value.ViewTwist}
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>A view: its centre and size in display coordinates, its target and direction.</summary>
    Public Class ViewTableRecord
        Inherits SymbolTableRecord

        Public Property CenterPoint As Point2d
        Public Property Width As Double
        Public Property Height As Double
        Public Property Target As Point3d
        Public Property ViewDirection As Vector3d = Vector3d.ZAxis
        Public Property ViewTwist As Double
    End Class

End Namespace

Namespace AutoCADStandIn

    ''' <summary>
    ''' The command line of the stand-in: the host program hands it the lines typed on standard
    ''' input; without a host, prompts read Console.In themselves.
    ''' </summary>
    Public NotInheritable Class CommandLine
        Private Sub New()
        End Sub

        Private Shared lines As Concurrent.BlockingCollection(Of String)

        ''' <summary>Lets prompts take their answers from the host's queue of typed lines.</summary>
        Public Shared Sub Attach(queue As Concurrent.BlockingCollection(Of String))
            lines = queue
        End Sub

        ''' <summary>Shows the prompt and returns the next line typed, or Nothing at the end of input.</summary>
        Public Shared Function ReadLine(prompt As String) As String
            Console.Write(vbLf & prompt.TrimStart(ChrW(10), ChrW(13)) & " ")
            Dim line As String = Nothing
            If lines Is Nothing Then
                line = Console.In.ReadLine()
            Else
                Do
                    If lines.TryTake(line, 20) Then Exit Do
                    If lines.IsCompleted Then Exit Do
                    Windows.Forms.Application.DoEvents()
                Loop
            End If
            If Console.IsInputRedirected Then Console.WriteLine(If(line, ""))
            Return line
        End Function

        Public Shared Function TryParsePoint(text As String, ByRef point As Autodesk.AutoCAD.Geometry.Point3d) As Boolean
            Dim parts = text.Trim().Split(","c)
            If parts.Length < 2 OrElse parts.Length > 3 Then Return False
            Dim c(2) As Double
            For i = 0 To parts.Length - 1
                If Not Double.TryParse(parts(i), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, c(i)) Then Return False
            Next
            point = New Autodesk.AutoCAD.Geometry.Point3d(c(0), c(1), c(2))
            Return True
        End Function
    End Class

End Namespace
