' Stand-in for AutoCAD's managed API: the drawing file of this stand-in (AutoCAD is not on this
' machine, and its DWG format is not written here). The file is plain text, readable and writable
' by hand:
'   CADASSIST-STANDIN-DRAWING 1
'   HEADER NextHandle=40 BlockTable=1 LayerTable=4 ... Clayer=5 CurrentLayout="Model"
'   <handle> <class> <field>=<value> ...        one object a line, e.g.
'   30 Line Owner=2 Layer="0" ColorIndex=256 StartPoint=0,0,0 EndPoint=10,0,0
' Values: numbers, True/False, "text" (a quote doubled), points and vectors as x,y[,z],
' enumerations by name, object references by handle, lists as [item;item]. Lines starting
' with # are comments.
Imports System.Globalization
Imports System.Reflection
Imports System.Text
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' Saves a Database as the text format above and loads it back by reflection. An object's saved
    ''' fields are its readable, settable, non-indexed public properties whose types IsSimple
    ''' accepts and that lack NotSavedAttribute, base class first, cached per type; WriteExtra and
    ''' ReadExtra handle the rest. Write skips erased objects and orders the others by handle. Read
    ''' needs the magic first line. It clears the database with Loading set, which Finally resets
    ''' even when parsing throws. It builds each object from its class name, and raises NextHandle
    ''' to at least one past each handle it reads. Fields absent from a line keep their constructed
    ''' values, and handle 0 reads back as ObjectId.Null.
    ''' </summary>
    Friend Module DwgText

        Private Const Magic As String = "CADASSIST-STANDIN-DRAWING 1"
        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Private ReadOnly PropertyCache As New Dictionary(Of Type, List(Of PropertyInfo))

        Public Function Write(db As Database) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(Magic)
            sb.AppendLine("# AutoCAD stand-in drawing: one object a line, <handle> <class> <field>=<value> ...")
            sb.Append("HEADER NextHandle=").Append(db.NextHandle)
            sb.Append(" BlockTable=").Append(db.BlockTableHandle)
            sb.Append(" LayerTable=").Append(db.LayerTableHandle)
            sb.Append(" LinetypeTable=").Append(db.LinetypeTableHandle)
            sb.Append(" TextStyleTable=").Append(db.TextStyleTableHandle)
            sb.Append(" DimStyleTable=").Append(db.DimStyleTableHandle)
            sb.Append(" NamedObjects=").Append(db.NamedObjectsHandle)
            sb.Append(" Clayer=").Append(db.ClayerHandle)
            sb.Append(" CurrentLayout=").Append(Quote(db.CurrentLayoutName))
            sb.Append(" PlotStyleMode=").Append(db.PlotStyleMode)
            sb.AppendLine()
            For Each pair In db.Objects.OrderBy(Function(o) o.Key)
                Dim obj = pair.Value
                If obj.IsErased Then Continue For
                sb.Append(pair.Key).Append(" "c).Append(obj.GetType().Name)
                sb.Append(" Owner=").Append(obj.OwnerHandle)
                For Each f In Fields(obj, True)
                    sb.Append(" "c).Append(f.Key).Append("="c).Append(f.Value)
                Next
                sb.AppendLine()
            Next
            Return sb.ToString()
        End Function

        Public Sub Read(db As Database, text As String)
            Dim lines = text.Replace(vbCr, "").Split(ChrW(10))
            If lines.Length = 0 OrElse lines(0).Trim() <> Magic Then
                Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidDwgFile, "not a drawing of this stand-in")
            End If
            db.Loading = True
            Try
                db.Clear()
                For Each raw In lines.Skip(1)
                    Dim line = raw.Trim()
                    If line = "" OrElse line.StartsWith("#") Then Continue For
                    Dim parts = SplitFields(line)
                    If parts(0) = "HEADER" Then
                        Dim h = ToDictionary(parts.Skip(1))
                        db.NextHandle = CLng(h("NextHandle"))
                        db.BlockTableHandle = CLng(h("BlockTable"))
                        db.LayerTableHandle = CLng(h("LayerTable"))
                        db.LinetypeTableHandle = CLng(h("LinetypeTable"))
                        db.TextStyleTableHandle = CLng(h("TextStyleTable"))
                        db.DimStyleTableHandle = CLng(h("DimStyleTable"))
                        db.NamedObjectsHandle = CLng(h("NamedObjects"))
                        db.ClayerHandle = CLng(h("Clayer"))
                        db.CurrentLayoutName = Unquote(h("CurrentLayout"))
                        db.PlotStyleMode = Boolean.Parse(h("PlotStyleMode"))
                        Continue For
                    End If
                    Dim handle = Long.Parse(parts(0), Inv)
                    Dim type = GetType(DBObject).Assembly.GetType("Autodesk.AutoCAD.DatabaseServices." & parts(1), True)
                    Dim obj As DBObject = Activator.CreateInstance(type, True)
                    obj.Db = db
                    obj.HandleValue = handle
                    Dim fields = ToDictionary(parts.Skip(2))
                    obj.OwnerHandle = CLng(fields("Owner"))
                    Apply(obj, fields)
                    db.Objects(handle) = obj
                    db.NextHandle = Math.Max(db.NextHandle, handle + 1)
                Next
            Finally
                db.Loading = False
            End Try
        End Sub

        ' ---- fields of one object ----

        Private Function SavedProperties(type As Type) As List(Of PropertyInfo)
            SyncLock PropertyCache
                Dim list As List(Of PropertyInfo) = Nothing
                If PropertyCache.TryGetValue(type, list) Then Return list
                Dim chain As New List(Of Type)
                Dim t = type
                While t IsNot Nothing AndAlso t IsNot GetType(Object)
                    chain.Insert(0, t)
                    t = t.BaseType
                End While
                list = New List(Of PropertyInfo)
                For Each level In chain
                    For Each p In level.GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                        If p.CanRead AndAlso p.GetSetMethod() IsNot Nothing AndAlso p.GetIndexParameters().Length = 0 _
                            AndAlso Not p.IsDefined(GetType(NotSavedAttribute), True) AndAlso IsSimple(p.PropertyType) _
                            AndAlso Not list.Any(Function(q) q.Name = p.Name) Then
                            list.Add(p)
                        End If
                    Next
                Next
                PropertyCache(type) = list
                Return list
            End SyncLock
        End Function

        Private Function IsSimple(t As Type) As Boolean
            Return t Is GetType(String) OrElse t Is GetType(Double) OrElse t Is GetType(Integer) OrElse t Is GetType(Short) _
                OrElse t Is GetType(Long) OrElse t Is GetType(Boolean) OrElse t.IsEnum OrElse t Is GetType(Point3d) _
                OrElse t Is GetType(Point2d) OrElse t Is GetType(Vector3d) OrElse t Is GetType(ObjectId)
        End Function

        Public Function Fields(obj As DBObject, withOwned As Boolean) As List(Of KeyValuePair(Of String, String))
            Dim list As New List(Of KeyValuePair(Of String, String))
            For Each p In SavedProperties(obj.GetType())
                list.Add(New KeyValuePair(Of String, String)(p.Name, Encode(p.GetValue(obj))))
            Next
            obj.WriteExtra(list, withOwned)
            Return list
        End Function

        Public Sub Apply(obj As DBObject, fields As Dictionary(Of String, String))
            For Each p In SavedProperties(obj.GetType())
                Dim value As String = Nothing
                If fields.TryGetValue(p.Name, value) Then p.SetValue(obj, Decode(value, p.PropertyType, obj.Db))
            Next
            obj.ReadExtra(fields)
        End Sub

        ' ---- values ----

        Public Function Encode(value As Object) As String
            If value Is Nothing Then Return """"""
            Select Case True
                Case TypeOf value Is String
                    Return Quote(CStr(value))
                Case TypeOf value Is Double
                    Return CDbl(value).ToString("R", Inv)
                Case TypeOf value Is Boolean
                    Return If(CBool(value), "True", "False")
                Case TypeOf value Is Point3d
                    Dim p = DirectCast(value, Point3d)
                    Return Num(p.X) & "," & Num(p.Y) & "," & Num(p.Z)
                Case TypeOf value Is Point2d
                    Dim p = DirectCast(value, Point2d)
                    Return Num(p.X) & "," & Num(p.Y)
                Case TypeOf value Is Vector3d
                    Dim v = DirectCast(value, Vector3d)
                    Return Num(v.X) & "," & Num(v.Y) & "," & Num(v.Z)
                Case TypeOf value Is ObjectId
                    Return DirectCast(value, ObjectId).Value.ToString(Inv)
                Case TypeOf value Is [Enum]
                    Return value.ToString().Replace(" ", "")
                Case Else
                    Return Convert.ToString(value, Inv)
            End Select
        End Function

        Public Function Decode(text As String, type As Type, db As Database) As Object
            If type Is GetType(String) Then Return Unquote(text)
            If type Is GetType(Double) Then Return Double.Parse(text, Inv)
            If type Is GetType(Integer) Then Return Integer.Parse(text, Inv)
            If type Is GetType(Short) Then Return Short.Parse(text, Inv)
            If type Is GetType(Long) Then Return Long.Parse(text, Inv)
            If type Is GetType(Boolean) Then Return Boolean.Parse(text)
            If type.IsEnum Then Return [Enum].Parse(type, text)
            If type Is GetType(Point3d) Then
                Dim c = Numbers(text)
                Return New Point3d(c(0), c(1), If(c.Length > 2, c(2), 0))
            End If
            If type Is GetType(Point2d) Then
                Dim c = Numbers(text)
                Return New Point2d(c(0), c(1))
            End If
            If type Is GetType(Vector3d) Then
                Dim c = Numbers(text)
                Return New Vector3d(c(0), c(1), If(c.Length > 2, c(2), 0))
            End If
            If type Is GetType(ObjectId) Then
                Dim h = Long.Parse(text, Inv)
                If h = 0 OrElse db Is Nothing Then Return ObjectId.Null
                Return New ObjectId(db, h)
            End If
            Throw New NotSupportedException(type.Name)
        End Function

        Public Function Num(value As Double) As String
            Return value.ToString("R", Inv)
        End Function

        Public Function Numbers(text As String) As Double()
            Return text.Split(","c).Select(Function(s) Double.Parse(s, Inv)).ToArray()
        End Function

        Public Function Quote(text As String) As String
            Return """" & If(text, "").Replace("""", """""") & """"
        End Function

        Public Function Unquote(text As String) As String
            If text.Length >= 2 AndAlso text.StartsWith("""") AndAlso text.EndsWith("""") Then
                Return text.Substring(1, text.Length - 2).Replace("""""", """")
            End If
            Return text
        End Function

        Public Function List(items As IEnumerable(Of String)) As String
            Return "[" & String.Join(";", items) & "]"
        End Function

        ''' <summary>The items of a [a;b;c] list; quoted text may hold ; and ].</summary>
        Public Function Items(text As String) As List(Of String)
            Dim result As New List(Of String)
            If text.Length < 2 Then Return result
            Dim inner = text.Substring(1, text.Length - 2)
            If inner = "" Then Return result
            Dim current As New StringBuilder()
            Dim inQuote = False
            For Each c In inner
                If c = """"c Then inQuote = Not inQuote
                If c = ";"c AndAlso Not inQuote Then
                    result.Add(current.ToString())
                    current.Clear()
                Else
                    current.Append(c)
                End If
            Next
            result.Add(current.ToString())
            Return result
        End Function

        ''' <summary>Splits a line at spaces outside quotes and brackets.</summary>
        Private Function SplitFields(line As String) As List(Of String)
            Dim result As New List(Of String)
            Dim current As New StringBuilder()
            Dim inQuote = False
            Dim depth = 0
            For Each c In line
                If c = """"c Then inQuote = Not inQuote
                If Not inQuote Then
                    If c = "["c Then depth += 1
                    If c = "]"c Then depth -= 1
                End If
                If c = " "c AndAlso Not inQuote AndAlso depth = 0 Then
                    If current.Length > 0 Then result.Add(current.ToString())
                    current.Clear()
                Else
                    current.Append(c)
                End If
            Next
            If current.Length > 0 Then result.Add(current.ToString())
            Return result
        End Function

        Private Function ToDictionary(parts As IEnumerable(Of String)) As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each part In parts
                Dim eq = part.IndexOf("="c)
                If eq > 0 Then d(part.Substring(0, eq)) = part.Substring(eq + 1)
            Next
            Return d
        End Function

    End Module

End Namespace
