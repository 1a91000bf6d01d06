Imports System.Globalization
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Cad_Assist
Imports Cad_Assist.Cad_Assist
Imports CoreApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Tendon Works (CATendonWorks: the PT_Works form and its Publish Settings dialog; the palette of
''' CATendonWorksPalette) on a drawing made here, driven as a user does.
''' </summary>
Public Class TendonWorksTests

    ''' <summary>
    ''' This is the message the licence check shows when no key is present. Each run of the command
    ''' or the palette in these tests lists it first.
    ''' </summary>
    Private Const Licence As String = "Error reading Sentinel protection key. Please contact your Vendor."

    ' ---- the drawing ----

    Private Shared Function Ln(layer As String, x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional z2 As Double = 0) As Line
        Return New Line(New Point3d(x1, y1, 0), New Point3d(x2, y2, z2)) With {.Layer = layer}
    End Function

    ''' <summary>
    ''' Vertex i \ 2 takes the xy values in pairs, in order. An odd count of numbers throws at xy(i
    ''' + 1).
    ''' </summary>
    Private Shared Function Pline(layer As String, ParamArray xy As Double()) As Polyline
        Dim p As New Polyline() With {.Layer = layer}
        For i = 0 To xy.Length - 1 Step 2
            p.AddVertexAt(i \ 2, New Point2d(xy(i), xy(i + 1)), 0, 0, 0)
        Next
        Return p
    End Function

    ''' <summary>
    ''' The vertical profile runs along y = 0 and the plan along y = 5000, both 600 long, cut by
    ''' lines at x = 100, 300, 500 (V-CUT, P-CUT). Tendons, elevation | plan: PT-T1 a line at
    ''' y = -100 | a line at 5200; PT-T2 the polyline (0,-200)(300,-50)(600,-200) | lines at 4700 and
    ''' 5400; PT-T3 a line at 150 | a line at 5100 that ends at x = 400. A custom guide polyline
    ''' (2000,8000)(2300,8000)(2600,8300), and a short line on each output layer for picks.
    ''' </summary>
    Private Shared Function TendonDrawing(folder As String) As Document
        ' The drawing is built in a side database, saved, then opened, so the command sees a saved
        ' drawing in a folder. The workbooks and Errors.txt appear in that folder, as the messages
        ' show.
        Dim db As New Database(True, True)
        AddLayers(db, "PT-T1", "PT-T2", "PT-T3", "V-GUIDE", "V-CUT", "P-GUIDE", "P-CUT", "C-GUIDE", "TXT", "TBL", "TAG", "BLK")
        AddToModel(db, Ln("V-GUIDE", 0, 0, 600, 0), Pline("P-GUIDE", 0, 5000, 600, 5000), Pline("C-GUIDE", 2000, 8000, 2300, 8000, 2600, 8300))
        ' Vertical cut lines run from y -500 to 500 across the vertical guide, and plan cut lines
        ' from 4000 to 6000 across the plan guide, one of each at every section x.
        For Each x In {100, 300, 500}
            AddToModel(db, Ln("V-CUT", x, -500, x, 500), Ln("P-CUT", x, 4000, x, 6000))
        Next
        ' PT-T2's plan branch at 5400 is a polyline and the one at 4700 is a line. The short lines
        ' from x -3000 to -2000 on TXT, TBL, TAG and BLK are what Publish Settings picks at y 0,
        ' 1000, 2000 and 3000.
        AddToModel(db, Ln("PT-T1", 0, -100, 600, -100), Ln("PT-T1", 0, 5200, 600, 5200),
                   Pline("PT-T2", 0, -200, 300, -50, 600, -200), Ln("PT-T2", 0, 4700, 600, 4700), Pline("PT-T2", 0, 5400, 600, 5400),
                   Ln("PT-T3", 0, 150, 600, 150), Ln("PT-T3", 0, 5100, 400, 5100),
                   Ln("TXT", -3000, 0, -2000, 0), Ln("TBL", -3000, 1000, -2000, 1000), Ln("TAG", -3000, 2000, -2000, 2000), Ln("BLK", -3000, 3000, -2000, 3000))
        Dim file = Path.Combine(folder, "tendons.dwg")
        db.SaveAs(file, DwgVersion.Current)
        Return OpenDrawing(file)
    End Function

    ''' <summary>A drawing holding a circle, to be the section's reference block.</summary>
    Private Shared Function BlockDrawing(folder As String) As String
        Dim db As New Database(True, True)
        ' The block's only content is a circle of radius 50 at the origin. The expected output
        ' names the block SECREF after the file.
        AddToModel(db, New Circle(Point3d.Origin, Vector3d.ZAxis, 50))
        Dim file = Path.Combine(folder, "SECREF.dwg")
        db.SaveAs(file, DwgVersion.Current)
        Return file
    End Function

    ''' <summary>The Publish Settings as a user left them: table 1000,500 off the section, cells 600 x 200.</summary>
    Private Shared Sub PublishSettings(blockPath As String)
        ' These values are written straight into the plug-in's settings, which the Publish
        ' Settings dialog loads and the command reads. The offsets and cell sizes here are the
        ' ones ExpectedSections draws with.
        With Cad_Assist.My.Settings
            .TWSet_CoordOffsetX = 1000 : .TWSet_CoordOffsetY = 500 : .TWSet_TextHeight = 100 : .TWSet_CellDimX = 600 : .TWSet_CellDimY = 200
            .TWSet_TagOffsetX = 0 : .TWSet_TagOffsetY = 800 : .TWSet_TagHeight = 150
            .TWSet_TagTendonX = 50 : .TWSet_TagTendonY = 50 : .TWSet_TagTendonHt = 40 : .TWSet_TendonTagRotation = 30
            .TWSet_TableTextLayer = "TXT" : .TWSet_TableLineLayer = "TBL" : .TWSet_TagLayer = "TAG" : .TWSet_BlockLayer = "BLK"
            .TWSet_BlockPath = blockPath
        End With
    End Sub

    ''' <summary>
    ''' All entities are erased in one committed transaction, so the next click sees the drawing
    ''' without them.
    ''' </summary>
    Private Shared Sub EraseAll(db As Database, ParamArray entities As Entity())
        Using tr = db.TransactionManager.StartTransaction()
            For Each e In entities
                tr.GetObject(e.ObjectId, OpenMode.ForWrite).Erase()
            Next
            tr.Commit()
        End Using
    End Sub

    ' ---- the user ----

    Private Shared Sub Click(parent As Control, name As String, ParamArray typed As String())
        ' Answers are queued only when given, so a click that opens a file dialog instead of a
        ' prompt queues nothing.
        If typed.Length > 0 Then Type(typed)
        Find(Of Button)(parent, name).PerformClick()
    End Sub

    Private Shared Sub Fill(parent As Control, name As String, text As String)
        ' The control is looked up as Control, so the same call fills both text boxes and combo
        ' boxes.
        Find(Of Control)(parent, name).Text = text
    End Sub

    Private Shared Sub Tick(parent As Control, name As String, Optional value As Boolean = True)
        Find(Of CheckBox)(parent, name).Checked = value
    End Sub

    ''' <summary>Picks the tendon PT-T1 and cuts its layer name to the prefix PT-T, the guides, the cut-line layers and the insertion point.</summary>
    Private Shared Sub PickInputs(f As Control, Optional tendon As Boolean = True)
        If tendon Then
            ' 50,-100 lies on PT-T1's elevation line. Index 3 cuts the picked name to PT-T, which
            ' the form test reads back as "PT-T 4".
            Click(f, "btnTendonLayer", "50,-100")
            Find(Of ComboBox)(f, "cmbPrefixNumbers").SelectedIndex = 3
        End If
        ' Each point lies on its entity: 50,0 on the vertical guide, 100,400 on the V-CUT line at
        ' x = 100, 50,5000 on the plan guide and 100,5900 on the P-CUT line at x = 100.
        Click(f, "btnVerticalGuideLine", "50,0")
        Click(f, "btnVerticalIntersectLine", "100,400")
        Click(f, "btnPlanGuideLine", "50,5000")
        Click(f, "Button2", "100,5900")
        ' Button6 takes the first section's insertion point, which the form test reads back as
        ' "0,-5000,0".
        Click(f, "Button6", "0,-5000")
        ' 3000 is the spacing between sections, which places them at x = 0, 3000 and 6000.
        Fill(f, "txbOffsetDistance", "3000")
    End Sub

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        ' The walk is depth first, each control before its children, so controls nested in panels
        ' are found too.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>
    ''' Runs CATendonWorks behind its licence check. steps fill the form, settingsSteps the Publish
    ''' Settings dialog; each file dialog takes the next of files. A dialog that its steps leave
    ''' open, or fail in, is closed, and the failure is thrown. Returns the message boxes' texts.
    ''' </summary>
    Private Shared Function RunTendonWorks(steps As Action(Of Form), Optional answers As String() = Nothing,
                                           Optional settingsSteps As Action(Of Form) = Nothing, Optional files As String() = Nothing) As List(Of String)
        Dim plugin As New Cad_Assistor()
        ' File dialogs take these paths in the order they open. A dialog that finds the queue
        ' empty makes Dequeue throw, and the guard records the exception.
        Dim chosen As New Queue(Of String)(If(files, {}))
        Dim failure As Exception = Nothing
        ' This wraps a form's steps. Only the first exception is kept, and the Finally block
        ' closes a form that is still visible so the run can go on.
        Dim guarded = Function(f As Form, action As Action(Of Form)) New Action(Sub()
                                                                                    Try
                                                                                        action(f)
                                                                                    Catch ex As Exception
                                                                                        failure = If(failure, ex)
                                                                                    Finally
                                                                                        If f.Visible Then f.Close()
                                                                                    End Try
                                                                                End Sub)
        Dim pickFile As Action(Of Form) = Sub(f)
                                              ' It takes the first control whose type is exactly
                                              ' ComboBox with DropDown style, which skips derived
                                              ' combo types. It fills that box with the next
                                              ' queued path and presses the button captioned Open.
                                              AllControls(f).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = chosen.Dequeue()
                                              AllControls(f).OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                                          End Sub
        ' The answers are handed to WithDialogs along with the handler; the refusal test uses them
        ' for its No and Yes.
        Dim messages = WithDialogs(Sub() plugin.tendon_works_task(),
                                   Sub(f)
                                       ' Forms other than PT_Works get their steps through
                                       ' BeginInvoke, so the steps run once the form's message
                                       ' loop has started. Tendon_Settings_Modify gets
                                       ' settingsSteps, and any other form is treated as a file
                                       ' dialog.
                                       If TypeOf f Is PT_Works Then
                                           ' PT_Works waits through AfterLoad until its Load
                                           ' message box has closed, not just until BeginInvoke.
                                           AfterLoad(f, guarded(f, steps))
                                       Else
                                           f.BeginInvoke(guarded(f, If(TypeOf f Is Tendon_Settings_Modify, settingsSteps, pickFile)))
                                       End If
                                   End Sub, answers)
        ' A step's failure is rethrown after the run as the inner exception, so the test fails
        ' with it.
        If failure IsNot Nothing Then Throw New Exception("A step failed.", failure)
        Return Texts(messages)
    End Function

    ''' <summary>
    ''' Runs action from the form's message loop once its Load is over: Load shows the licence
    ''' message, and while that box is open the form is already visible.
    ''' </summary>
    Private Shared Sub AfterLoad(f As Form, action As Action)
        Dim wait As New Timer() With {.Interval = 50}
        ' Each tick looks for an open message box by its form type name. Once none is open, the
        ' timer disposes itself, so action is posted only once.
        AddHandler wait.Tick, Sub()
                                  If System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Any(Function(m) m.GetType().Name = "MessageBoxForm") Then Return
                                  wait.Dispose()
                                  f.BeginInvoke(action)
                              End Sub
        wait.Start()
    End Sub

    ''' <summary>The texts of the message boxes, without their titles.</summary>
    Private Shared Function Texts(messages As List(Of String)) As List(Of String)
        ' A text without ": " loses its first character, since IndexOf gives -1.
        Return messages.Select(Function(m) m.Substring(m.IndexOf(": ") + 2)).ToList()
    End Function

    ' ---- what is drawn ----

    Private Shared Function Fmt(format As String, ParamArray values As Object()) As String
        ' Invariant culture keeps the point as the decimal separator, so expected and drawn
        ' strings match under any machine culture.
        Return String.Format(CultureInfo.InvariantCulture, format, values)
    End Function

    Private Shared Function TextAt(layer As String, text As String, x As Double, y As Double, height As Double, Optional rotation As Double = 0) As String
        ' Coordinates are formatted to 3 decimals and rotation, in radians, to 4, which absorbs
        ' floating-point noise. Height is printed unformatted.
        Return Fmt("{0} text '{1}' {2:0.###},{3:0.###} h{4} r{5:0.####}", layer, text, x, y, height, rotation)
    End Function

    Private Shared Function LineAt(layer As String, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As String
        Return Fmt("{0} line {1:0.###},{2:0.###} {3:0.###},{4:0.###}", layer, x1, y1, x2, y2)
    End Function

    Private Shared Function CircleAt(layer As String, x As Double, y As Double, radius As Double) As String
        Return Fmt("{0} circle {1:0.###},{2:0.###} r{3}", layer, x, y, radius)
    End Function

    Private Shared Function PlineAt(layer As String, points As IEnumerable(Of Point2d)) As String
        Return layer & " polyline" & String.Concat(points.Select(Function(p) Fmt(" {0:0.###},{1:0.###}", p.X, p.Y)))
    End Function

    ''' <summary>
    ''' Each entity is reduced to one comparable line. Texts are described by Position, not
    ''' alignment point. Any other type is described by its type name, so an unexpected entity still
    ''' shows up in a failed comparison.
    ''' </summary>
    Private Shared Function Describe(e As Entity) As String
        If TypeOf e Is DBText Then
            Dim t = DirectCast(e, DBText)
            Return TextAt(t.Layer, t.TextString, t.Position.X, t.Position.Y, t.Height, t.Rotation)
        ElseIf TypeOf e Is Line Then
            Dim l = DirectCast(e, Line)
            Return LineAt(l.Layer, l.StartPoint.X, l.StartPoint.Y, l.EndPoint.X, l.EndPoint.Y)
        ElseIf TypeOf e Is Circle Then
            Dim c = DirectCast(e, Circle)
            Return CircleAt(c.Layer, c.Center.X, c.Center.Y, c.Radius)
        ElseIf TypeOf e Is Arc Then
            Dim a = DirectCast(e, Arc)
            Return Fmt("{0} arc {1:0.###},{2:0.###} r{3} {4:0.####}-{5:0.####}", a.Layer, a.Center.X, a.Center.Y, a.Radius, a.StartAngle, a.EndAngle)
        ElseIf TypeOf e Is Polyline Then
            Dim p = DirectCast(e, Polyline)
            Return PlineAt(p.Layer, Enumerable.Range(0, p.NumberOfVertices).Select(Function(i) p.GetPoint2dAt(i)))
        ElseIf TypeOf e Is BlockReference Then
            Dim b = DirectCast(e, BlockReference)
            ' Blocks are described by name and position only, so the reference reads "BLK block
            ' SECREF x,y".
            Return Fmt("{0} block {1} {2:0.###},{3:0.###}", b.Layer, b.Name, b.Position.X, b.Position.Y)
        End If
        Return e.GetType().Name
    End Function

    ''' <summary>
    ''' Plan offset Y and vertical offset Z of each tendon branch at the sections x = 100, 300, 500,
    ''' read off the drawing: plan offsets are negative above the plan guide, vertical ones negative
    ''' below the vertical guide. PT-T2 is at -150, -50, -150 on its polyline; PT-T3's plan line ends
    ''' before x = 500. names holds the form's names of PT-T2's second plan branch.
    ''' </summary>
    Private Shared Function SectionRows(s As Integer, ParamArray names As String()) As List(Of Object())
        ' s is the section index: 0, 1 and 2 at x = 100, 300 and 500. PT-T2's elevation rises from
        ' -200 to -50 over 300, so it is -200 + 150 * 100 / 300 = -150 at x = 100 and 500, and -50
        ' at x = 300.
        Dim z2 = If(s = 1, -50.0, -150.0)
        ' Plan offsets are PT-T1 at 5200 giving -200, and PT-T2 at 4700 giving 300 and at 5400
        ' giving -400. Both PT-T2 branches share its one elevation.
        Dim rows As New List(Of Object()) From {New Object() {"PT-T1", -200.0, -100.0}, New Object() {names(0), 300.0, z2}, New Object() {names(1), -400.0, z2}}
        ' PT-T3 is included only at s = 0 and 1. Its absence at s = 2 is what Errors.txt reports.
        If s < 2 Then rows.Add(New Object() {"PT-T3", -100.0, 150.0})
        Return rows
    End Function

    ''' <summary>
    ''' The sections at 3000 spacing from (0,-5000): reference block SECREF, tag 800 above, and the
    ''' table 1000,500 off: rows of 200, columns of 600 (the values centred, yAt 900, or at the
    ''' column's left, yAt 600), a circle of radius 57.5 and a tag 50,50 off per branch.
    ''' </summary>
    Private Shared Function ExpectedSections(names As String(), yAt As Double, tagRotation As Double) As List(Of String)
        Dim expected As New List(Of String)
        For s = 0 To 2
            ' Section s sits at sx = 3000 s on y = -5000. Its table starts at tx = sx + 1000 and
            ' ty = -5000 + 500 = -4500.
            Dim sx = 3000.0 * s, tx = sx + 1000, ty = -4500.0
            Dim rows = SectionRows(s, names)
            expected.Add(Fmt("BLK block SECREF {0},-5000", sx))
            ' The section tag sits at sx, 800 above the section, with height 150. The x it prints
            ' is 100, 300 or 500.
            expected.Add(TextAt("TAG", "SECTION AT X=" & (100 + 200 * s), sx, -4200, 150))
            ' Header texts sit mid-row at ty - 100, at the column centres 300, 900 and 1500 from
            ' tx.
            expected.AddRange({TextAt("TXT", "TENDON", tx + 300, ty - 100, 100), TextAt("TXT", "Y", tx + 900, ty - 100, 100), TextAt("TXT", "Z", tx + 1500, ty - 100, 100)})
            ' These are the table's top line and the line under the header, both 1800 long (three
            ' columns of 600).
            expected.AddRange({LineAt("TBL", tx, ty, tx + 1800, ty), LineAt("TBL", tx, ty - 200, tx + 1800, ty - 200)})
            For r = 0 To rows.Count - 1
                ' rowY is the middle of data row r. For r = 0 it is -4500 - 300 = -4800, between
                ' the lines at -4700 and -4900.
                Dim name = CStr(rows(r)(0)), y = CDbl(rows(r)(1)), z = CDbl(rows(r)(2)), rowY = ty - 200 * (r + 1.5)
                ' Circles go on the tendon's layer, the part of the name before "_", so PT-T2_1
                ' draws on PT-T2. 57.5 is half of the 115 diameter named in the Excel-list test's
                ' fallback message.
                expected.Add(CircleAt(name.Split("_"c)(0), sx + y, -5000 + z, 57.5))
                ' Each branch's tag is offset 50,50 from its circle's centre, with height 40, and
                ' turned by tagRotation.
                expected.Add(TextAt("TAG", name, sx + y + 50, -5000 + z + 50, 40, tagRotation))
                ' Y and Z go at tx + yAt and tx + yAt + 600. With yAt 900 they are centred in the
                ' second and third columns; with yAt 600 they sit at those columns' left edges.
                expected.AddRange({TextAt("TXT", name, tx + 300, rowY, 100), TextAt("TXT", CStr(y), tx + yAt, rowY, 100), TextAt("TXT", CStr(z), tx + yAt + 600, rowY, 100)})
                ' This is the line under row r, at ty - 200 (r + 2).
                expected.Add(LineAt("TBL", tx, ty - 200 * (r + 2), tx + 1800, ty - 200 * (r + 2)))
            Next
            For c = 0 To 3
                ' Four vertical lines at 0, 600, 1200 and 1800 from tx reach below the header and
                ' all rows; with three rows they end 800 below ty.
                expected.Add(LineAt("TBL", tx + 600 * c, ty, tx + 600 * c, ty - 200 * (rows.Count + 1)))
            Next
        Next
        Return expected
    End Function

    ''' <summary>
    ''' The code's curved plan: the 600-long plan guide bent to radius R from the plan's insertion
    ''' point, and the point at station p that lies d outside the arc.
    ''' </summary>
    Private Shared Function Curved(R As Double, p As Double, d As Double, Optional dy As Double = 20000) As Point2d
        ' half is half the angle the 600-long guide subtends at radius R, and angle is the angle
        ' from station p to the guide's middle. At p = 0 and d = 0 the point is (0, dy), the
        ' plan's start. The arc's centre is (R sin(half), dy - R cos(half)), so a positive d lies
        ' away from the centre. For R = 5000, half = 0.06.
        Dim half = 300 / R, angle = (300 - p) / R
        Return New Point2d(R * Math.Sin(half) - (R + d) * Math.Sin(angle), dy + (R + d) * Math.Cos(angle) - R * Math.Cos(half))
    End Function

    ' ---- workbooks, read back through the Excel stand-in ----

    Private Shared Function OpenBook(file As String) As Object
        ' The workbook is opened read-only through the third argument. It is returned as Object,
        ' so the callers' sheet and cell access is late-bound.
        Return New Microsoft.Office.Interop.Excel.Application().Workbooks.Open(file, , True)
    End Function

    Private Shared Function SheetNames(book As Object) As String()
        ' Sheets are numbered from 1.
        Return Enumerable.Range(1, CInt(book.Sheets.Count)).Select(Function(i) CStr(book.Sheets(i).Name)).ToArray()
    End Function

    Private Shared Function Cells(book As Object, sheet As String, row As Integer, col As Integer, count As Integer) As Object()
        ' This returns the values of count cells of one row, starting at column col; an empty cell
        ' gives Nothing.
        Return Enumerable.Range(col, count).Select(Function(c) book.Sheets(sheet).Cells(row, c).Value).ToArray()
    End Function

    ' ---- tests ----

    <Fact>
    Public Sub Tendon_works_publishes_sections_tables_plans_an_error_list_and_both_workbooks()
        Dim folder = NewFolder()
        Dim doc = TendonDrawing(folder)
        PublishSettings(BlockDrawing(folder))
        ' Entities drawn by the command come after these in model order, so Skip(before) below
        ' leaves only the output.
        Dim before = ModelEntities(doc.Database).Count

        Dim messages = RunTendonWorks(Sub(f)
                                          PickInputs(f)
                                          Tick(f, "chbExporttoExcel")
                                          Tick(f, "chb_Elongation")
                                          Fill(f, "txbElong_Curv_Fric", "0.2") : Fill(f, "txbElong_Wobble_Fric", "0.002")
                                          Fill(f, "txbElong_Eps", "195000") : Fill(f, "txbElong_JStress", "1400")
                                          Tick(f, "chbPlanProfile")
                                          Click(f, "btnPlanInsertionPoint", "0,20000")
                                          ' Two radii in metres give curved plans of R = 5000 and
                                          ' 10000. The second plan lies 8000 above the first, at y
                                          ' = 28000.
                                          Fill(f, "txbPlanRadius", "5,10")
                                          Find(Of ComboBox)(f, "cmbPlanOutputDirection").SelectedIndex = 1
                                          Fill(f, "txbPlanOffsetDistance", "8000")
                                          Tick(f, "chbCustomProfile")
                                          ' 2150,8000 lies on the custom guide's first segment.
                                          Click(f, "btnCustomProfile", "2150,8000")
                                          Click(f, "btnOK")
                                      End Sub)

        Assert.Equal({Licence, "Please check the generated Notepad File for the errors encountered in the Data.",
                      "Sections & Plan Profiles successfully published.",
                      "Details exported to Excel file at the location: " & vbCrLf & folder & "\Tendon Details.xlsx",
                      "Elongation Details exported to Excel file at the location: " & vbCrLf & folder & "\Elongation Details.xlsx"}, messages)
        ' Only PT-T3 at x = 500 lacks an intersection, because its plan line ends at x = 400.
        Assert.Equal({"Unable to find an intersection point for Tendons listed below in either Vertical or Plan profile at Sections Listed Below. Please Check.",
                      "Tendon - PT-T3 at Section X = 500"}, File.ReadAllLines(Path.Combine(folder, "Errors.txt")))

        ' Sections and tables; the tendon tags turn 30 degrees.
        Dim drawn = ModelEntities(doc.Database).Skip(before).ToList()
        Dim sectionLayers = {"BLK", "TXT", "TBL", "TAG"}
        ' Section output is whatever lies on the section layers, plus every circle, since the
        ' tendon circles sit on the tendon layers.
        Dim sections = drawn.Where(Function(e) sectionLayers.Contains(e.Layer) OrElse TypeOf e Is Circle).Select(AddressOf Describe)
        ' Tags turn by π / 6, the 30 degrees of TWSet_TendonTagRotation, and the values are
        ' centred (yAt 900).
        Assert.Equal(ExpectedSections({"PT-T2_1", "PT-T2_2"}, 900, Math.PI / 6).OrderBy(Function(s) s), sections.OrderBy(Function(s) s))

        ' Plans: radius 5 m at (0,20000) and 10 m 8000 above it; the section lines reach 3400 (the
        ' widest plan offset, 400, plus 3000) each side. Custom plan on the guide polyline: at x = 300,
        ' its corner, the section follows the bisector (22.5 degrees).
        Dim plans = drawn.Except(drawn.Where(Function(e) sectionLayers.Contains(e.Layer) OrElse TypeOf e Is Circle)).Select(AddressOf Describe).ToList()
        Dim stations = {100.0, 300.0, 500.0}
        ' Plan labels sit on layer 0, 6000 left of each plan's start. That gives -6000 for the
        ' curved plans starting at x = 0, and 2000 - 6000 = -4000 for the custom guide.
        Dim expectedPlans As New List(Of String) From {TextAt("0", "Plan Radius = 5m", -6000, 20000, 150), TextAt("0", "Plan Radius = 10m", -6000, 28000, 150), TextAt("0", "Custom Plan - 1", -4000, 8000, 150)}
        For Each plan In {Tuple.Create(5000.0, 20000.0), Tuple.Create(10000.0, 28000.0)}
            Dim R = plan.Item1, half = 300 / R
            ' Each curved guide is an arc that is symmetric about the vertical through its centre,
            ' running from π/2 - half to π/2 + half, with its centre where Curved places it.
            expectedPlans.Add(Fmt("P-GUIDE arc {0:0.###},{1:0.###} r{2} {3:0.####}-{4:0.####}", R * Math.Sin(half), plan.Item2 - R * Math.Cos(half), R, Math.PI / 2 - half, Math.PI / 2 + half))
            For Each p In stations
                ' Section lines run from 3400 outside the arc to 3400 inside it, along the radius
                ' at each station.
                Dim outer = Curved(R, p, 3400, plan.Item2), inner = Curved(R, p, -3400, plan.Item2)
                expectedPlans.Add(LineAt("P-CUT", outer.X, outer.Y, inner.X, inner.Y))
            Next
            ' PT-T1 lies 200 above the straight plan guide, so it lies 200 outside the arc and is
            ' drawn as one polyline through its three stations.
            expectedPlans.Add(PlineAt("PT-T1", stations.Select(Function(p) Curved(R, p, 200, plan.Item2))))
        Next
        Dim corner = Math.PI / 8, diagonal = 1 / Math.Sqrt(2)
        ' Stations are measured along the guide from its start at 2000: 2100 on the first leg, the
        ' corner at 2300, and 200 along the 45-degree leg at 2300 + 200 / √2.
        Dim cx = {2100.0, 2300.0, 2300 + 200 * diagonal}, cy = {8000.0, 8000.0, 8000 + 200 * diagonal}
        ' The normals are straight up on the first leg, π/8 off vertical at the corner, and
        ' (-1/√2, 1/√2) on the diagonal leg.
        Dim nx = {0.0, -Math.Sin(corner), -diagonal}, ny = {1.0, Math.Cos(corner), diagonal}
        Dim custom = Function(i As Integer, d As Double) New Point2d(cx(i) + d * nx(i), cy(i) + d * ny(i))
        For i = 0 To 2
            expectedPlans.Add(LineAt("P-CUT", custom(i, 3400).X, custom(i, 3400).Y, custom(i, -3400).X, custom(i, -3400).Y))
        Next
        expectedPlans.Add(PlineAt("PT-T1", Enumerable.Range(0, 3).Select(Function(i) custom(i, 200))))
        ' The PT-T2 and PT-T3 plan polylines are left out here and only counted below.
        Assert.Equal(expectedPlans.OrderBy(Function(s) s), plans.Where(Function(s) Not s.StartsWith("PT-T2") AndAlso Not s.StartsWith("PT-T3")).OrderBy(Function(s) s))
        ' The count is nine: three plans, each with the two PT-T2 branches and PT-T3.
        Assert.Equal(9, plans.Where(Function(s) s.StartsWith("PT-T2") OrElse s.StartsWith("PT-T3")).Count())

        ' Tendon Details: Table-1 holds X, Y, Z per branch, Table-2 Y, Z per section; the plans hold
        ' their own X, Y and the Z.
        Dim book = OpenBook(Path.Combine(folder, "Tendon Details.xlsx"))
        ' The two tables come first, then one sheet per plan, then Sheet1 to Sheet3.
        Assert.Equal({"Table-1", "Table-2", "Plan Radius 5 m", "Plan Radius 10 m", "Custom Plan-1", "Sheet1", "Sheet2", "Sheet3"}, SheetNames(book))
        Dim names = {"PT-T1", "PT-T2_1", "PT-T2_2", "PT-T3"}
        For b = 0 To 3
            ' Table-1 gives each branch three columns from 3b + 1, named in row 1. Table-2 gives
            ' each branch one row from row 3.
            Assert.Equal(names(b), book.Sheets("Table-1").Cells(1, 3 * b + 1).Value)
            Assert.Equal(names(b), book.Sheets("Table-2").Cells(b + 3, 1).Value)
            For s = 0 To 2
                Dim row = SectionRows(s, "PT-T2_1", "PT-T2_2").FirstOrDefault(Function(r) CStr(r(0)) = names(b))
                ' A branch missing at a section leaves its cells empty, so PT-T3 at x = 500 reads
                ' Nothing.
                Dim expected = If(row Is Nothing, New Object() {Nothing, Nothing, Nothing}, {stations(s), row(1), row(2)})
                ' Section s is on row s + 3 of Table-1 as X, Y, Z. Table-2 puts its Y and Z at
                ' columns 2s + 2 and 2s + 3, under the header "X = ".
                Assert.Equal(expected, Cells(book, "Table-1", s + 3, 3 * b + 1, 3))
                Assert.Equal(expected.Skip(1), Cells(book, "Table-2", b + 3, 2 * s + 2, 2))
                Assert.Equal("X = " & stations(s), book.Sheets("Table-2").Cells(1, 2 * s + 2).Value)
            Next
        Next
        For s = 0 To 2
            Dim p = Curved(5000, stations(s), 200, 0), q = custom(s, 200)
            ' Plan sheets hold PT-T1's plan point relative to the plan's start (Curved with dy =
            ' 0, or the custom point less 2000,8000) together with its elevation, -100.
            ' RoundedEquality absorbs rounding.
            Assert.Equal(New Object() {p.X, p.Y, -100.0}, Cells(book, "Plan Radius 5 m", s + 3, 1, 3), New RoundedEquality())
            Assert.Equal(New Object() {q.X - 2000, q.Y - 8000, -100.0}, Cells(book, "Custom Plan-1", s + 3, 1, 3), New RoundedEquality())
        Next

        ' Elongation Details, by the code's formulas: stress falls by exp(-k L) along each segment (L
        ' in m) and by exp(-mu a) where the tendon turns by a; each segment adds (stress at both ends)
        ' x L x 1000 / 2 / Eps. a: a 200-long straight segment; b: PT-T2's segments (0.2 along, 0.1
        ' up or down); c: PT-T2's turn at x = 300 (cos = (0.04 - 0.01) / 0.05).
        Dim a = Math.Exp(-0.002 * 0.2), bb = Math.Exp(-0.002 * Math.Sqrt(0.05)), c = Math.Exp(-0.2 * Math.Acos(0.6))
        ' u is a 200 mm segment's length in m times 1000 / 2 / Eps, that is 0.2 * 1000 / 2 /
        ' 195000. v is the same for a PT-T2 segment of √0.05 m.
        Dim u = 0.2 * 500 / 195000, v = Math.Sqrt(0.05) * 500 / 195000
        ' PT-T1 has two straight segments: its stress goes from 1400 to 1400a, then from 1400a to
        ' 1400a². Their contributions sum to 1400 (1 + a)² u.
        Dim t1 = 1400 * (1 + a) ^ 2 * u, t2 = 1400 * (1 + bb) * v + 1400 * bb * (1 + bb * c) * v
        ' The lengths are: PT-T1 from x = 100 to 500, 400 mm; PT-T2 two segments of 1000 √0.05 =
        ' 223.6 mm each; PT-T3 one segment of 200 mm, from 100 to 300.
        Dim expectedElongation = {
            New Object() {"PT-T1", 400.0, t1, 0.0, 0.0, t1, 1400 * (1 + a) * u, 1400 * (1 + a) * u},
            New Object() {"PT-T2_1", 2000 * Math.Sqrt(0.05), t2, 0.0, 0.0, t2, 1400 * (1 + bb) * v, 1400 * (1 + bb) * v},
            New Object() {"PT-T2_2", 2000 * Math.Sqrt(0.05), t2, 0.0, 0.0, t2, 1400 * (1 + bb) * v, 1400 * (1 + bb) * v},
            New Object() {"PT-T3", 200.0, 1400 * (1 + a) * u, 0.0, 0.0, 1400 * (1 + a) * u, 2800 * u, 0.0}}
        Dim elongation = OpenBook(Path.Combine(folder, "Elongation Details.xlsx"))
        Assert.Equal({"Elongation-Default", "Plan Radius 5 m", "Plan Radius 10 m", "Custom Plan - 1", "Sheet1", "Sheet2", "Sheet3"}, SheetNames(elongation))
        Assert.Equal(New Object() {"Tendon Name", "Tendon Length (mm)", "Begin", "End", "Begin", "End", "Begin", "End"}, Cells(elongation, "Elongation-Default", 2, 1, 8))
        For r = 0 To 3
            Assert.Equal(expectedElongation(r), Cells(elongation, "Elongation-Default", r + 3, 1, 8), New RoundedEquality())
        Next
        ' PT-T1 on the 5 m plan: two chords of the curved tendon.
        Dim p1 = Curved(5000, 100, 200), p2 = Curved(5000, 300, 200)
        ' Curved(5000, 300, 200) minus Curved(5000, 100, 200) is one chord. The chord from 300 to
        ' 500 has the same length by symmetry about the arc's middle, hence the factor 2.
        Assert.Equal(2 * Math.Sqrt((p2.X - p1.X) ^ 2 + (p2.Y - p1.Y) ^ 2), CDbl(elongation.Sheets("Plan Radius 5 m").Cells(3, 2).Value), 9)
    End Sub

    <Fact>
    Public Sub Form_picks_checks_its_inputs_and_restores_the_last_used_parameters()
        Dim folder = NewFolder()
        Dim doc = TendonDrawing(folder)
        ' This circle near the Publish Settings lines is picked as a guide so that the pick is
        ' refused.
        AddToModel(doc.Database, New Circle(New Point3d(-2500, -2000, 0), Vector3d.ZAxis, 100))
        ' TW_FirstUse is set so the first form hides Button3, as the first entry in seen shows.
        Cad_Assist.My.Settings.TW_FirstUse = True
        Dim seen As New List(Of String)
        Dim messages = RunTendonWorks(
            Sub(f)
                Dim prefix = Function() Find(Of TextBox)(f, "txbTendonLayer").Text & " " & Find(Of ComboBox)(f, "cmbPrefixNumbers").Text
                seen.Add("first use: " & Find(Of Button)(f, "Button3").Visible)
                ' OK is pressed with nothing picked.
                Click(f, "btnOK")
                ' A prefix longer than the layer name is cut to the name; a shorter one cuts the picked name.
                Find(Of ComboBox)(f, "cmbPrefixNumbers").SelectedIndex = 9
                Click(f, "btnTendonLayer", "50,-100")
                seen.Add(prefix())
                Find(Of ComboBox)(f, "cmbPrefixNumbers").SelectedIndex = 3
                seen.Add(prefix())
                ' A guide must be a line or a polyline; Enter picks nothing.
                Click(f, "btnVerticalGuideLine", "-2400,-2000")
                ' An empty answer picks nothing, which leaves lbl_Not2 shown.
                Click(f, "btnPlanGuideLine", "")
                seen.Add("guides: " & Find(Of Label)(f, "lbl_Not1").Visible & " " & Find(Of Label)(f, "lbl_Not2").Visible)
                PickInputs(f)
                ' A non-integer section offset is refused.
                Fill(f, "txbOffsetDistance", "far")
                Click(f, "btnOK")
                ' The curved plan, elongation and custom plan boxes start ticked.
                Fill(f, "txbOffsetDistance", "3000")
                Click(f, "btnOK")
                Click(f, "btnPlanInsertionPoint", "0,20000")
                ' A non-integer offset between plans is refused.
                Fill(f, "txbPlanRadius", "5") : Fill(f, "txbPlanOffsetDistance", "wide")
                Click(f, "btnOK")
                Tick(f, "chbPlanProfile", False)
                Click(f, "btnOK")
                ' A non-numeric Eps is refused.
                Fill(f, "txbElong_Curv_Fric", "0.2") : Fill(f, "txbElong_Wobble_Fric", "0.002") : Fill(f, "txbElong_Eps", "steel") : Fill(f, "txbElong_JStress", "1400")
                Click(f, "btnOK")
                Tick(f, "chb_Elongation", False)
                Click(f, "btnOK")
                ' Only polylines guide a custom plan.
                Click(f, "btnCustomProfile", "50,0")
                Click(f, "btnCancel")
            End Sub)
        ' Every OK saved the inputs first; a new form takes them back.
        messages.AddRange(RunTendonWorks(
            Sub(f)
                ' After the first run, Button3 shows.
                seen.Add("later: " & Find(Of Button)(f, "Button3").Visible)
                ' Button3 restores the last used inputs and shows the message asking for the guide
                ' lines again.
                Click(f, "Button3")
                ' The restored inputs are the prefix PT-T with number 4, both cut layers, the
                ' insertion point with Z, and the offset 3000; cmbOutputDirection reads X.
                seen.Add(String.Join("|", {"txbTendonLayer", "cmbPrefixNumbers", "txbVerticalLayer", "txbPlanLayer", "txbInsertionPoint", "txbOffsetDistance", "cmbOutputDirection"}.Select(Function(n) Find(Of Control)(f, n).Text)))
                ' Only the custom plan box comes back ticked, as at the last OK. Both guide labels
                ' show because the guides are not restored.
                seen.Add(String.Join("|", {"chbCustomProfile", "chb_Elongation", "chbPlanProfile", "chbExporttoExcel"}.Select(Function(n) Find(Of CheckBox)(f, n).Checked)) & " guides: " & Find(Of Label)(f, "lbl_Not1").Visible & " " & Find(Of Label)(f, "lbl_Not2").Visible)
                Click(f, "btnCancel")
            End Sub))

        Assert.Equal({"first use: False", "PT-T1 5", "PT-T 4", "guides: True True", "later: True",
                      "PT-T|4|V-CUT|P-CUT|0,-5000,0|3000|X", "True|False|False|False guides: True True"}, seen)
        Assert.Equal({Licence, "Please provide all the inputs.", "Please either select a Line or a Polyline.",
                      "Please provide integer value as offset distance.",
                      "Please provide all the inputs for Curved Plan-Profile Add-on.",
                      "Please provide integer value as Offset distance for Plan Profiles.",
                      "Please provide all the inputs for Tendon Parameters for Elongation Calculations.",
                      "Please provide numerical values for Tendon Parameters for Elongation Calculations.",
                      "Please select the Alignment/Guide Line for Custom Plan-Profile.",
                      "Please select atleast one Polyline, to be used as reference, to generate the Plan Profiles of Tendons.",
                      Licence, "Please select the Guide Lines again. All other settings have been restored to Last used settings."}, messages)
    End Sub

    <Fact>
    Public Sub Form_refuses_3d_reversed_or_doubly_cut_lines_unmatched_or_sparse_sections_short_guides_and_missing_layers()
        Dim folder = NewFolder()
        Dim doc = TendonDrawing(folder)
        Dim db = doc.Database
        ' There is no file at this path, so publishing reports the missing reference block.
        PublishSettings(Path.Combine(folder, "none.dwg"))
        ' A reversed guide, a guide with a hump that a cut line crosses twice, a short custom guide.
        Dim twice = Ln("V-CUT", 310, -2950, 390, -2950)
        ' The first V-GUIDE line runs from 600 to 0, against the X axis. The C-GUIDE polyline is
        ' 550 long, shorter than the 600-long plan guide.
        AddToModel(db, Ln("V-GUIDE", 600, -1000, 0, -1000), Pline("V-GUIDE", 0, -3000, 300, -3000, 350, -2900, 400, -3000, 600, -3000), Pline("C-GUIDE", 0, 9000, 550, 9000))
        ' These are the cut lines at x = 300 in both profiles, erased later to open a gap between
        ' sections.
        Dim at300 = ModelEntities(db).OfType(Of Line)().Where(Function(l) l.Layer.EndsWith("-CUT") AndAlso l.StartPoint.X = 300).ToArray()
        Dim messages = RunTendonWorks(
            Sub(f)
                PickInputs(f)
                Tick(f, "chbPlanProfile", False) : Tick(f, "chb_Elongation", False) : Tick(f, "chbCustomProfile", False)
                ' This PT-T1 line has its end lifted to Z = 5, which makes OK refuse 3D tendons.
                Dim raised = Ln("PT-T1", 0, -300, 600, -300, 5)
                AddToModel(db, raised)
                Click(f, "btnOK")
                EraseAll(db, raised)
                ' 300,-1000 picks the reversed guide.
                Click(f, "btnVerticalGuideLine", "300,-1000")
                Click(f, "btnOK")
                AddToModel(db, twice)
                ' 100,-3000 picks the hump guide, which the line added just before crosses twice.
                Click(f, "btnVerticalGuideLine", "100,-3000")
                Click(f, "btnOK")
                ' The straight guide is picked again; the line at y = -2950 does not reach it.
                Click(f, "btnVerticalGuideLine", "50,0")
                Click(f, "btnOK")
                EraseAll(db, twice)
                ' This cut line at x = 200 has its end at Z = 10.
                Dim cut = Ln("V-CUT", 200, -500, 200, 500, 10)
                AddToModel(db, cut)
                Click(f, "btnOK")
                EraseAll(db, cut)
                ' A flat cut at x = 200 gives four vertical cuts against three plan cuts. The
                ' first OK is answered No and the second Yes, and then no plan section is found at
                ' 200.
                cut = Ln("V-CUT", 200, -500, 200, 500)
                AddToModel(db, cut)
                Click(f, "btnOK")
                Click(f, "btnOK")
                EraseAll(db, cut)
                ' With x = 200 and 300 gone, the sections are 100 and 500, 400 apart, which
                ' exceeds the 250 the message names.
                EraseAll(db, at300)
                Tick(f, "chb_Elongation")
                Fill(f, "txbElong_Curv_Fric", "0.2") : Fill(f, "txbElong_Wobble_Fric", "0.002") : Fill(f, "txbElong_Eps", "195000") : Fill(f, "txbElong_JStress", "1400")
                Click(f, "btnOK")
                Tick(f, "chb_Elongation", False)
                Tick(f, "chbCustomProfile")
                ' 100,9000 picks the 550-long custom guide.
                Click(f, "btnCustomProfile", "100,9000")
                Click(f, "btnOK")
                Tick(f, "chbCustomProfile", False)
                ' This tag layer is missing from the drawing. The run warns about the block first,
                ' then stops on the layer and shows the general error message.
                Cad_Assist.My.Settings.TWSet_TagLayer = "NO-TAGS"
                Click(f, "btnOK")
                Click(f, "btnCancel")
            End Sub, {"OK", "OK", "OK", "OK", "OK", "OK", "No", "Yes"})

        Assert.Equal({Licence,
                      "Tendons in following layers are in 3D coordinates. These must be in 2D with Zero Z. Please recheck." & vbCrLf & "PT-T1" & vbLf & "Aborting..",
                      "Vertical Guide Line is not along the X-Axis. Please recheck." & vbCrLf & "Aborting..",
                      "Lines used to cut sections must intersect at one point only with Vertical Guide Line. Please recheck." & vbCrLf & "Aborting..",
                      "1 Intersecting Lines in Layer V-CUT do not intersect with the Vertical Guide Line. Please recheck." & vbCrLf & "Aborting..",
                      "1 Intersecting Lines in Layer V-CUT are in 3D coordinates. These lines must be in 2D with Zero Z. Please recheck." & vbCrLf & "Aborting..",
                      "Number of intersection lines, in Vertical and Plan profiles, do not match. There may be some unwanted intersection lines." & vbCrLf & "Do you still want to continue?",
                      "Number of intersection lines, in Vertical and Plan profiles, do not match. There may be some unwanted intersection lines." & vbCrLf & "Do you still want to continue?",
                      "Sections at locations mentioned below (as per Vertical Profile), are not found in Plan Profile." & vbLf & "200" & vbCrLf & "Please recheck." & vbCrLf & "Aborting...",
                      "Spacing of Sections between mentioned below Locations are exceeding the permissible spacing of 250mm." & vbLf & "Between : 100 - 500" & vbCrLf & "Please recheck." & vbCrLf & "Aborting...",
                      "Alignment/Guide Line(s) provided for Custom Plan-Profile is/are shorter than Plan Guide Line. Please check.",
                      "Unable to locate Section Reference Block. However, Reference point will be marked.",
                      "NO-TAGS - Layer not found. Please Check." & vbLf & "Aborting...",
                      "An error occured. Please contact your vendor, if the program didn't show the description of the Error."}, messages)
        ' None of the attempts drew a text or a circle.
        Assert.Empty(ModelEntities(db).Where(Function(e) TypeOf e Is DBText OrElse TypeOf e Is Circle))
    End Sub

    <Fact>
    Public Sub Form_takes_tendons_and_duct_sizes_from_an_excel_list_and_marks_sections_without_a_block()
        Dim folder = NewFolder()
        Dim doc = TendonDrawing(folder)
        PublishSettings(Path.Combine(folder, "none.dwg"))
        Dim list = Path.Combine(folder, "tendons.xlsx")
        Dim book = New Microsoft.Office.Interop.Excel.Application().Workbooks.Add()
        ' The sheet has a header row, then one layer and duct diameter per tendon. PT-T2's 0 is
        ' refused and replaced by the 115 fallback.
        Dim rows = {New Object() {"Layer", "Duct"}, New Object() {"PT-T1", 100.0}, New Object() {"PT-T2", 0.0}, New Object() {"PT-T3", 80.0}}
        For r = 0 To 3
            book.Sheets(1).Cells(r + 1, 1) = rows(r)(0)
            book.Sheets(1).Cells(r + 1, 2) = rows(r)(1)
        Next
        book.SaveAs(list)
        Dim before = ModelEntities(doc.Database).Count

        Dim messages = RunTendonWorks(Sub(f)
                                          ' With the Excel box ticked, btnTendonLayer opens a file
                                          ' dialog, which is answered from files with the list.
                                          Tick(f, "chbExcelDatabase")
                                          Click(f, "btnTendonLayer")
                                          ' No tendon is picked, because the layers come from the
                                          ' list.
                                          PickInputs(f, tendon:=False)
                                          Tick(f, "chbPlanProfile", False) : Tick(f, "chb_Elongation", False) : Tick(f, "chbCustomProfile", False)
                                          Click(f, "btnOK")
                                      End Sub, files:={list})

        Assert.Equal({Licence, "Provided Diameter of Tendon/Duct PT-T2 is INCORRECT. However, proceeding with diameter of 115mm." & vbCrLf & "Please Check.",
                      "Unable to locate Section Reference Block. However, Reference point will be marked.",
                      "Please check the generated Notepad File for the errors encountered in the Data.", "Sections successfully published."}, messages)
        Dim drawn = ModelEntities(doc.Database).Skip(before)
        ' Circle radii are half the listed diameters: 100 gives 50, 80 gives 40, and PT-T2's
        ' fallback of 115 gives 57.5.
        Assert.Equal({"PT-T1 r50", "PT-T2 r57.5", "PT-T3 r40"}, drawn.OfType(Of Circle)().Where(Function(c) c.Layer <> "BLK").Select(Function(c) c.Layer & " r" & c.Radius).Distinct().OrderBy(Function(t) t))
        ' The mark: axes 5% and a circle 1% of the 3000 spacing.
        Dim marks = {0.0, 3000.0, 6000.0}.SelectMany(Function(x) {LineAt("BLK", x, -5000, x + 150, -5000), LineAt("BLK", x, -5000, x, -4850), CircleAt("BLK", x, -5000, 30)})
        Assert.Equal(marks.OrderBy(Function(t) t), drawn.Where(Function(e) e.Layer = "BLK").Select(AddressOf Describe).OrderBy(Function(t) t))
    End Sub

    <Fact>
    Public Sub Publish_settings_load_take_picked_layers_and_a_block_file_check_and_save()
        Dim folder = NewFolder()
        TendonDrawing(folder)
        PublishSettings(Path.Combine(folder, "old.dwg"))
        With Cad_Assist.My.Settings
            ' The layers are set to 0 so that the picks below visibly replace them.
            .TWSet_TableTextLayer = "0" : .TWSet_TableLineLayer = "0" : .TWSet_TagLayer = "0" : .TWSet_BlockLayer = "0"
        End With
        Dim block = BlockDrawing(folder)
        Dim boxes = {"txbTable_offset_X", "txbTable_offset_Y", "txbTable_textheight", "txbTable_Cell_X", "txbTable_Cell_Y", "txbTable_textlayer", "txbTable_LineLayer",
                     "txbSectionTag_offset_X", "txbSectionTag_offset_Y", "txbSectionTag_Height", "txbTendonTag_offset_X", "txbTendonTag_offset_Y", "txbTendonTag_Height",
                     "txbTendonTag_Rotation", "txbSectionTextLayer", "txbBlockLayer", "txbBlockPath"}
        Dim loaded As String = Nothing
        Dim messages = RunTendonWorks(Sub(f)
                                          ' Button1 opens the Publish Settings dialog, which
                                          ' settingsSteps answers.
                                          Click(f, "Button1")
                                          Click(f, "btnCancel")
                                      End Sub,
                                      settingsSteps:=Sub(t)
                                                         ' The boxes are read in this order before anything
                                                         ' changes, showing the stored settings as the dialog
                                                         ' presents them.
                                                         loaded = String.Join("|", boxes.Select(Function(n) Find(Of TextBox)(t, n).Text))
                                                         ' Each point lies on one short line: TXT at y = 0,
                                                         ' TBL at 1000, TAG at 2000 and BLK at 3000. Together
                                                         ' they set the four layers.
                                                         Click(t, "Button1", "-2500,0")
                                                         Click(t, "Button3", "-2500,1000")
                                                         Click(t, "btnPlanGuideLine", "-2500,2000")
                                                         Click(t, "Button4", "-2500,3000")
                                                         ' Button2 opens a file dialog, which is answered
                                                         ' with the block drawing.
                                                         Click(t, "Button2")
                                                         ' An empty cell width is refused with the all-inputs
                                                         ' message and "wide" with the numeric one; only 750
                                                         ' is saved.
                                                         Fill(t, "txbTable_Cell_X", "")
                                                         Click(t, "btnOK")
                                                         Fill(t, "txbTable_Cell_X", "wide")
                                                         Click(t, "btnOK")
                                                         Fill(t, "txbTable_Cell_X", "750")
                                                         Click(t, "btnOK")
                                                     End Sub, files:={block})

        ' The offsets and sizes come from PublishSettings, and the layer boxes show the 0s set
        ' above.
        Assert.Equal("1000|500|100|600|200|0|0|0|800|150|50|50|40|30|0|0|" & Path.Combine(folder, "old.dwg"), loaded)
        Assert.Equal({Licence, "Please provide all the inputs.", "Please provide numeric values as inputs."}, messages)
        With Cad_Assist.My.Settings
            Assert.Equal({"750", "TXT", "TBL", "TAG", "BLK", block}, {CStr(.TWSet_CellDimX), .TWSet_TableTextLayer, .TWSet_TableLineLayer, .TWSet_TagLayer, .TWSet_BlockLayer, .TWSet_BlockPath})
        End With
    End Sub

    <Fact>
    Public Sub Palette_draws_sections_writes_the_workbook_and_goes_with_the_last_drawing()
        Dim folder = NewFolder()
        Dim doc = TendonDrawing(folder)
        PublishSettings(BlockDrawing(folder))
        Dim before = ModelEntities(doc.Database).Count
        ' The shared field is cleared so the task builds a new palette set instead of reusing one
        ' from another test.
        Cad_Assistor.m_Tendon_works = Nothing
        Dim plugin As New Cad_Assistor()
        Dim restored As String = Nothing, dialogs As New List(Of String)
        Dim messages = Texts(WithDialogs(Sub()
                                             plugin.tendon_works_palette_task()
                                             ' The palette set's private field window holds the
                                             ' form that contains the palette.
                                             Dim window = DirectCast(GetField(Cad_Assistor.m_Tendon_works, "window"), Form)
                                             Dim palette = AllControls(window).OfType(Of Palette_TendonWorks)().Single()
                                             ' The palette receives the plug-in's licence id.
                                             Assert.Equal(plugin.lic_id_Tendonworks, palette.fid_PTworks_pass)
                                             ' OK is pressed with nothing picked.
                                             Click(palette, "btnOK")
                                             PickInputs(palette)
                                             Tick(palette, "chbExporttoExcel")
                                             ' A 3D PT-T1 line makes the first OK refuse. Once it
                                             ' is erased, the second OK publishes, warns that
                                             ' PT-T3 misses x = 500, and continues.
                                             Dim raised = Ln("PT-T1", 0, -300, 600, -300, 5)
                                             AddToModel(doc.Database, raised)
                                             Click(palette, "btnOK")
                                             EraseAll(doc.Database, raised)
                                             Click(palette, "btnOK")
                                             ' Last used Parameters wants the guides again; Publish Settings opens its dialog.
                                             Click(palette, "Button3")
                                             ' The insertion point comes back with its Z, and lbl1
                                             ' stays hidden.
                                             restored = Find(Of TextBox)(palette, "txbInsertionPoint").Text & " " & Find(Of Label)(palette, "lbl1").Visible
                                             Click(palette, "Button1")
                                         End Sub, Sub(f)
                                                      dialogs.Add(f.Text)
                                                      f.BeginInvoke(Sub() Click(f, "btnCancel"))
                                                  End Sub))

        ' Cancelling the settings dialog leaves the palette set visible.
        Assert.True(Cad_Assistor.m_Tendon_works.Visible)
        Assert.Equal({Licence, "Please provide all the inputs.",
                      "Tendons in following layers are in 3D coordinates. These must be in 2D with Zero Z. Please recheck." & vbCrLf & "PT-T1" & vbLf & "Aborting..",
                      "Unable to find an intersection point for Tendon PT-T3 in either Vertical or Plan profile at Section X = 500" & vbLf & "Please Check." & vbLf & "However, Continuing...",
                      "Sections successfully published.",
                      "Excel file has been published at the location: " & vbCrLf & folder & "\Tendon Details.xlsx",
                      "Please select the Guide Lines again. All other settings have been restored to Last used settings."}, messages)
        Assert.Equal("0,-5000,0 False", restored)
        Assert.Equal({"Publish Settings"}, dialogs)
        ' The palette names PT-T2's second plan branch PT-T2_1, writes the values at the columns'
        ' left and does not turn the tags.
        Dim names = {"PT-T1", "PT-T2", "PT-T2_1", "PT-T3"}
        ' Everything the palette drew matches the sections alone: no plan output.
        Assert.Equal(ExpectedSections({"PT-T2", "PT-T2_1"}, 600, 0).OrderBy(Function(t) t), ModelEntities(doc.Database).Skip(before).Select(AddressOf Describe).OrderBy(Function(t) t))
        Dim book = OpenBook(Path.Combine(folder, "Tendon Details.xlsx"))
        ' The workbook holds only the two tables and Sheet3.
        Assert.Equal({"Table-1", "Table-2", "Sheet3"}, SheetNames(book))
        For b = 0 To 3
            Assert.Equal(names(b), book.Sheets("Table-1").Cells(1, 3 * b + 1).Value)
            Assert.Equal(names(b), book.Sheets("Table-2").Cells(b + 3, 1).Value)
            For s = 0 To 2
                Dim row = SectionRows(s, "PT-T2", "PT-T2_1").FirstOrDefault(Function(r) CStr(r(0)) = names(b))
                ' X is 100 + 200 s, the section's station.
                Dim expected = If(row Is Nothing, New Object() {Nothing, Nothing, Nothing}, {100.0 + 200 * s, row(1), row(2)})
                Assert.Equal(expected, Cells(book, "Table-1", s + 3, 3 * b + 1, 3))
                Assert.Equal(expected.Skip(1), Cells(book, "Table-2", b + 3, 2 * s + 2, 2))
            Next
        Next

        ' Closing the last drawing disposes of the palette.
        For Each open In CoreApp.DocumentManager.Cast(Of Document)().ToList()
            ' Every open drawing is closed in turn; the list was copied first so that closing does
            ' not change what is being enumerated.
            CloseDrawing(open)
        Next
        ' The palette set has been disposed, so setting Visible throws.
        Assert.Throws(Of ObjectDisposedException)(Sub() Cad_Assistor.m_Tendon_works.Visible = True)
    End Sub

    ''' <summary>
    ''' Seven sections 1 m apart; the tendon misses section 4 and turns 45 degrees at sections 2
    ''' and 6. With k = 0 the stress crosses the gap unchanged, so each end's elongation is the same
    ''' in the default, curved and custom plans, on both sides.
    ''' </summary>
    <Fact>
    Public Sub Elongation_carries_the_stress_unchanged_over_a_section_the_tendon_misses()
        TendonDrawing(NewFolder())
        Dim f As New PT_Works()
        ' ys(s) gives the Y of sections 1 to 7: it rises by 1000 between sections 2 and 3 and
        ' falls back between 5 and 6.
        Dim ys = {0.0, 0, 0, 1000, 0, 1000, 0, 0}
        Dim points(1, 7, 1, 1, 2) As Double, coords(7, 1, 1, 2) As Double
        points(1, 0, 1, 0, 0) = 1 : coords(0, 1, 0, 0) = 1
        For s = 1 To 7
            points(1, s, 1, 1, 0) = 1000 * s : coords(s, 0, 0, 0) = 1000 * s
            ' Section 4 keeps zeros, which is how the tendon misses it. Every other section gets
            ' 1000 s, its Y, and 1000 in the last three slots.
            If s <> 4 Then points(1, s, 1, 1, 1) = ys(s) : points(1, s, 1, 1, 2) = 1000 : coords(s, 1, 1, 1) = ys(s) : coords(s, 1, 1, 2) = 1000
        Next
        ' The same points feed the curved and custom plans on both sides, so all four must give
        ' the default result.
        For Each field In {"tendon_coord_to_excel_plan_new", "tendon_coord_to_excel_plan_opposite", "tendon_coord_to_excel_custom_plan_new", "tendon_coord_to_excel_custom_plan_opposite"}
            SetField(f, field, points)
        Next
        ' Tendons and plans are indexed from 1: one tendon, named T, over seven sections.
        SetField(f, "tendon_coord_to_excel", coords) : SetField(f, "tendon_layers", {"", "T"}) : SetField(f, "tendon_count", 1) : SetField(f, "section_count_vert", 7)
        SetField(f, "no_of_plans", 1) : SetField(f, "radius_plan", {0.0, 5}) : SetField(f, "no_of_custom_plans", 1) : SetField(f, "plan_both_side", True)
        With Cad_Assist.My.Settings
            ' k = 0 removes the loss along the length, so only the turns lower the stress.
            .TW_Elong_mu = "0.2" : .TW_Elong_k = "0" : .TW_Elong_Eps = "195000" : .TW_Elong_JackStress = "1400"
        End With
        ' WithDialogs takes any message box the calculation shows.
        WithDialogs(Sub() f.CalcFrictionLoss_Elongation())

        ' c is the loss over a 45-degree turn, exp(-0.2 π / 4), and r is √2 / 2.
        Dim c = Math.Exp(-0.2 * Math.PI / 4), r = Math.Sqrt(2) / 2
        Dim expected = 1400 * (1 + r * (1 + c) + 2 * r * c + (c + c * c) / 2) * 1000 / 195000
        Dim elongation = DirectCast(GetField(f, "elongation"), Double(,,,))
        Dim results As New List(Of Double) From {elongation(1, 1, 1, 1), elongation(2, 1, 1, 2)}
        For Each field In {"elongation_plan_new", "elongation_plan_new_opposite", "elongation_custom_plan_new", "elongation_custom_plan_new_opposite"}
            Dim e = DirectCast(GetField(f, field), Double(,,,,))
            results.AddRange({e(1, 1, 1, 1, 1), e(1, 2, 1, 1, 2)})
        Next
        ' Every compared value must match the expected one to 9 decimals.
        Assert.All(results, Sub(v) Assert.Equal(expected, v, 9))
    End Sub

    ''' <summary>Two plan radii of 5 m give two sheets one name: each Excel export reports it and publishes nothing.</summary>
    <Fact>
    Public Sub Excel_exports_report_a_refused_sheet_name_and_publish_nothing()
        TendonDrawing(NewFolder())
        Dim f As New PT_Works()
        ' Both plans of radius 5 would need the sheet name "Plan Radius 5 m" twice.
        SetField(f, "no_of_plans", 2) : SetField(f, "radius_plan", {0.0, 5, 5})
        ' Eps is set so that the elongation export reaches its workbook.
        Cad_Assist.My.Settings.TW_Elong_Eps = "195000"
        Dim published As New List(Of Boolean)
        Dim messages = Texts(WithDialogs(Sub()
                                             ' The exports run in turn, and each one's
                                             ' excel_published flag is read right after it.
                                             For Each export In New Action() {AddressOf f.write_to_excel, AddressOf f.UNUSED_write_to_excel_plan_profile, AddressOf f.CalcFrictionLoss_Elongation}
                                                 export()
                                                 published.Add(CBool(GetField(f, "excel_published")))
                                             Next
                                         End Sub))
        Assert.Equal({False, False, False}, published)
        ' Each of the three exports reports an error.
        Assert.Equal(3, messages.Where(Function(m) m.StartsWith("Error Occured ")).Count())
    End Sub

    ''' <summary>Cancelling the pick of the lines to intersect, or picking a single line, brings the form back.</summary>
    <Fact>
    Public Sub Intersecting_picked_lines_shows_the_form_again_after_a_cancel_or_a_single_line()
        TendonDrawing(NewFolder())
        Dim f As New PT_Works()
        Dim shown As New List(Of Boolean)
        WithDialogs(Sub()
                        ' ESC cancels the pick, and 50,-100 picks PT-T1's elevation line alone.
                        For Each picked In {"ESC", "50,-100"}
                            f.Show()
                            Type(picked)
                            f.intersection_lines_general()
                            ' The form is shown again after either pick.
                            shown.Add(f.Visible)
                        Next
                        f.Close()
                    End Sub)
        Assert.Equal({True, True}, shown)
    End Sub

    ''' <summary>Twenty-one custom guide polylines (four in the drawing and seventeen more) are refused with the limit's message.</summary>
    <Fact>
    Public Sub Custom_plan_refuses_more_than_twenty_guide_polylines()
        Dim doc = TendonDrawing(NewFolder())
        ' Seventeen more guide polylines are added, 10 apart from y = 9010.
        AddToModel(doc.Database, Enumerable.Range(1, 17).Select(Function(i) Pline("C-GUIDE", 0, 9000 + 10 * i, 600, 9000 + 10 * i)).ToArray())
        Dim after As New List(Of Object)
        Dim messages = RunTendonWorks(Sub(f)
                                          ' ALL selects every polyline of the drawing, 21 in all.
                                          Click(f, "btnCustomProfile", "ALL")
                                          after.AddRange({GetField(f, "no_of_custom_plans"), f.Visible})
                                      End Sub)
        ' No custom plan is kept, and the form stays shown.
        Assert.Equal(New Object() {0, True}, after)
        Assert.Equal({Licence, "Max number of Polylines, to be used as reference, to generate the Plan Profiles of Tendons is limited to 20 Nos. Please Check."}, messages)
    End Sub

    <Fact>
    Public Sub Palette_intersection_tries_with_one_entity_or_none_show_the_palette_again()
        Dim doc = NewDrawing()
        AddToModel(doc.Database, Pline("0", 0, 0, 100, 0), Ln("0", 0, 50, 100, 50))
        Dim palette As New Palette_TendonWorks()
        ' ALL picks both entities, only one of which is a polyline.
        Type("ALL")
        palette.UNUSED_intersection_of_polylines()
        Assert.True(palette.Visible)
        Type("ALL")
        Assert.Equal({"Lines do not intersect."}, Texts(WithDialogs(Sub() palette.UNUSED_intersection_of_lines())))
        Assert.True(palette.Visible)
        ' 50,50 picks the line alone, and the only message reads "1".
        Type("50,50")
        Assert.Equal({"1"}, Texts(WithDialogs(Sub() palette.UNUSED_intersection_lines_general())))
        Assert.True(palette.Visible)
        ' ESC cancels the pick.
        Type("ESC")
        palette.UNUSED_intersection_lines_general()
        Assert.True(palette.Visible)
    End Sub

    <Fact>
    Public Sub Palette_export_that_cannot_save_the_workbook_says_so()
        Dim folder = NewFolder()
        TendonDrawing(folder)
        ' A folder placed at the workbook's path makes saving the workbook there fail.
        Directory.CreateDirectory(Path.Combine(folder, "Tendon Details.xlsx"))
        Dim messages = Texts(WithDialogs(Sub() Call New Palette_TendonWorks().write_to_excel()))
        Assert.StartsWith("Error Occured ", Assert.Single(messages))
    End Sub

    ''' <summary>Compares numbers to 9 decimals and anything else as it is.</summary>
    Private Class RoundedEquality
        Implements IEqualityComparer(Of Object)

        Public Overloads Function Equals(x As Object, y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
            ' Two Doubles count as equal within 1e-9. Anything else, Nothing included, is compared
            ' by Object.Equals, so a Double compared with a boxed Integer is unequal.
            If TypeOf x Is Double AndAlso TypeOf y Is Double Then Return Math.Abs(CDbl(x) - CDbl(y)) < 0.000000001
            Return Object.Equals(x, y)
        End Function

        Public Overloads Function GetHashCode(obj As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
            ' A constant hash sends every comparison to Equals, since two numbers within the
            ' tolerance could otherwise hash differently.
            Return 0
        End Function
    End Class

End Class
