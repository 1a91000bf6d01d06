Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Cad_Assist

''' <summary>Pile Grid Works (CAPileGridWorks): the Plan_Profile_Works form, driven as a user does.</summary>
Public Class PileGridWorksTests

    ''' <summary>
    ''' A saved drawing: block PIER-BLK (attribute PIERNO; a closed square pier on PIER, its
    ''' centroid at 0,1; a pier circle on PIER at 0,-1; pile circles on PILE at -2,0 and 2,0), its
    ''' references P1 at 10,2, P2 at 70,-3 and P3 at 105,40 turned by 90 degrees, the alignment
    ''' 0,0 - 100,0 - 100,100 and two loose lines on PIER and PILE at y = -20.
    ''' </summary>
    Private Function PileDrawing(folder As String) As String
        ' A standalone database, not shown in the editor; the file is saved and then opened by
        ' OpenDrawing.
        Dim db As New Database(True, True)
        AddLayers(db, "PIER", "PILE")
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
            Dim def As New BlockTableRecord() With {.Name = "PIER-BLK"}
            Dim defId = bt.Add(def)
            tr.AddNewlyCreatedDBObject(def, True)
            Dim square As New Polyline() With {.Layer = "PIER"}
            ' The last vertex repeats the first, closing the square from -1,0 to 1,2, whose
            ' centroid is 0,1.
            For Each p In {New Point2d(-1, 0), New Point2d(1, 0), New Point2d(1, 2), New Point2d(-1, 2), New Point2d(-1, 0)}
                square.AddVertexAt(square.NumberOfVertices, p, 0, 0, 0)
            Next
            For Each ent As Entity In {New AttributeDefinition() With {.Tag = "PIERNO"}, square, New Circle(New Point3d(0, -1, 0), Vector3d.ZAxis, 0.8) With {.Layer = "PIER"},
                                       New Circle(New Point3d(-2, 0, 0), Vector3d.ZAxis, 0.5) With {.Layer = "PILE"}, New Circle(New Point3d(2, 0, 0), Vector3d.ZAxis, 0.5) With {.Layer = "PILE"}}
                def.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
            Next
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            ' Each tuple is name, x, y and rotation in radians; only P3 is turned, by a quarter
            ' turn.
            For Each pier In {Tuple.Create("P1", 10.0, 2.0, 0.0), Tuple.Create("P2", 70.0, -3.0, 0.0), Tuple.Create("P3", 105.0, 40.0, Math.PI / 2)}
                Dim ref As New BlockReference(New Point3d(pier.Item2, pier.Item3, 0), defId) With {.Rotation = pier.Item4}
                ms.AppendEntity(ref)
                tr.AddNewlyCreatedDBObject(ref, True)
                ' An attribute reference is appended by hand because a BlockReference made in code
                ' gets none from its definition.
                Dim att As New AttributeReference() With {.Tag = "PIERNO", .TextString = pier.Item1, .Position = ref.Position, .Height = 0.5}
                ref.AttributeCollection.AppendAttribute(att)
                tr.AddNewlyCreatedDBObject(att, True)
            Next
            Dim alignment As New Polyline()
            For Each p In {New Point2d(0, 0), New Point2d(100, 0), New Point2d(100, 100)}
                alignment.AddVertexAt(alignment.NumberOfVertices, p, 0, 0, 0)
            Next
            ' The loose lines at y = -20 give the layer picks at 5,-20 and 25,-20 a target away
            ' from every block.
            For Each ent As Entity In {alignment, New Line(New Point3d(0, -20, 0), New Point3d(10, -20, 0)) With {.Layer = "PIER"}, New Line(New Point3d(20, -20, 0), New Point3d(30, -20, 0)) With {.Layer = "PILE"}}
                ms.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
            Next
            tr.Commit()
        End Using
        Dim file = Path.Combine(folder, "piles.dwg")
        db.SaveAs(file, DwgVersion.Current)
        Return file
    End Function

    ''' <summary>Opens the form modeless, as CAPileGridWorks does after its licence check.</summary>
    Private Function ShowForm() As Plan_Profile_Works
        Dim form As New Plan_Profile_Works()
        form.fid_pile_grid_works_pass = 6013
        ' Show runs inside WithDialogs so any message raised while loading is caught instead of
        ' blocking.
        WithDialogs(Sub() form.Show())
        Return form
    End Function

    ''' <summary>Types the answers to the prompt, then clicks the button; returns the texts of the messages shown.</summary>
    Private Function Pick(form As Form, button As String, ParamArray typed As String()) As List(Of String)
        ' Answers are queued before the click, since the click waits on editor prompts.
        TestSupport.Type(typed)
        ' Each message is cut after its first ": " caption and CRLF becomes LF, so assertions
        ' match text only.
        Return WithDialogs(Sub() Find(Of Button)(form, button).PerformClick()).Select(Function(m) m.Substring(m.IndexOf(": ") + 2).Replace(vbCrLf, vbLf)).ToList()
    End Function

    <Fact>
    Public Sub Extract_NE_writes_names_chainages_and_centres_of_every_pier_block()
        Dim folder = NewFolder()
        OpenDrawing(PileDrawing(folder))
        Dim form = ShowForm()
        ' 10,3 lies inside P1's square (world x 9 to 11, y 2 to 4), so the pick lands on the block
        ' reference.
        Pick(form, "btnBlockLayer", "10,3")
        Pick(form, "btnPierLayer", "5,-20")
        Pick(form, "btnPileLayer", "25,-20")
        Pick(form, "btnAlignmentLine", "50,0")
        ' 20,1 is off the alignment, so it is refused and the starting point text stays empty.
        Assert.Equal({"Selected point does not lie on the Alignment line. Please Recheck."}, Pick(form, "btnStartingPoint", "20,1"))
        Assert.Equal("", Find(Of TextBox)(form, "txbStartingPoint").Text)
        Pick(form, "btnStartingPoint", "20,0")
        Pick(form, "btnSecondPoint", "60,0")
        Find(Of TextBox)(form, "txbStartChainage").Text = "1000"
        Assert.Equal({"PIER-BLK", "PIERNO", "PIER", "PILE", "X = 20, Y = 0", "X = 60, Y = 0"},
                     {"txbBlockName", "cmbAttributeTags", "txbPierLayer", "txbPileLayer", "txbStartingPoint", "txbSecondPoint"}.Select(Function(n) form.Controls.Find(n, True).Single().Text))

        ' A successful extraction closes the form, as the IsDisposed check confirms.
        Dim messages = Pick(form, "btnExtractNE")
        Dim workbook = folder & "\Coordinate Data.xlsx"
        Assert.Equal({"Coordinates successfully Extracted.", "Excel file has been published at the location: " & vbLf & workbook}, messages)
        Assert.True(form.IsDisposed)

        ' Chainage = 1000 + distance along the alignment from 20,0 to the foot of the insertion
        ' point: 10,0 gives -10, 70,0 gives 50, 100,40 gives 80 + 40 = 120. P3 is turned by 90
        ' degrees, so block point x,y lands at 105 - y, 40 + x.
        Dim header = {"Pier Name", "Chainage", "Insertion Point - X", "Insertion Point - Y", "Pier - X1", "Pier - Y1", "Pier - X2", "Pier - Y2", "Pile - X1", "Pile - Y1", "Pile - X2", "Pile - Y2"}
        ' Per row: name, chainage, insertion point, square centroid, pier circle centre, then the
        ' two piles; P1 gives square 10,3, circle 10,1 and piles 8,2 and 12,2, while P3's pile at
        ' block -2,0 lands at 105,38.
        Dim rows = {New Object() {"P1", 990, 10, 2, 10, 3, 10, 1, 8, 2, 12, 2},
                    New Object() {"P2", 1050, 70, -3, 70, -2, 70, -4, 68, -3, 72, -3},
                    New Object() {"P3", 1120, 105, 40, 104, 40, 106, 40, 105, 38, 105, 42}}
        Dim excel As New Microsoft.Office.Interop.Excel.Application()
        Dim sheet = excel.Workbooks.Open(workbook).Sheets(1)
        For c = 1 To 12
            Assert.Equal(header(c - 1), sheet.Cells(1, c).Value)
            For r = 0 To 2
                ' Names are compared exactly and numbers to 6 decimal places.
                If c = 1 Then Assert.Equal(rows(r)(0), sheet.Cells(r + 2, c).Value) Else Assert.Equal(CDbl(rows(r)(c - 1)), CDbl(sheet.Cells(r + 2, c).Value), 6)
            Next
        Next
        ' Row 5 is empty: only the three PIER-BLK references are written.
        Assert.Null(sheet.Cells(5, 1).Value)
        excel.Quit()
    End Sub

    <Fact>
    Public Sub Picks_are_checked_last_used_parameters_come_back_and_an_existing_workbook_is_not_overwritten()
        Dim folder = NewFolder()
        OpenDrawing(PileDrawing(folder))
        Dim form = ShowForm()
        ' A starting point is refused while no alignment has been picked.
        Assert.Equal({"Please select Alignment line first."}, Pick(form, "btnStartingPoint", "20,0"))
        Pick(form, "btnBlockLayer", "10,3")
        ' The prefix length defaults to 8, the full length of PIER-BLK; choosing 4 shortens the
        ' block name to PIER, the prefix used to match blocks.
        Assert.Equal({"8", "PIER-BLK"}, {Find(Of ComboBox)(form, "cmbPrefixNumbers").Text, Find(Of TextBox)(form, "txbBlockName").Text})
        Find(Of ComboBox)(form, "cmbPrefixNumbers").SelectedItem = "4"
        Assert.Equal("PIER", Find(Of TextBox)(form, "txbBlockName").Text)
        Pick(form, "btnPierLayer", "5,-20")
        Pick(form, "btnPileLayer", "25,-20")
        ' 5,-20 hits the loose PIER line, not the alignment, so no alignment is taken and the
        ' chainage label stays hidden.
        Pick(form, "btnAlignmentLine", "5,-20")
        Assert.False(Find(Of Label)(form, "lblChainage").Visible)
        ' All four missing inputs are reported together, and the form stays open.
        Assert.Equal({"Please select Alignment Line.", "Please select the Starting point on Alignment.", "Please select the Second point on Alignment.", "Please select the Starting Chainage at Starting Point."},
                     Pick(form, "btnExtractNE"))
        Assert.True(form.Visible)
        form.Close()

        ' The refused run saved its inputs; a new form brings them back, all but the alignment.
        form = ShowForm()
        ' Restored values include a start chainage of 0; the alignment must be picked again.
        Assert.Equal({"Please select the Alignment Line again. All other settings have been restored to Last used settings."}, Pick(form, "btnLastParameters"))
        Assert.Equal({"PIER", "PIERNO", "PIER", "PILE", "0"},
                     {"txbBlockName", "cmbAttributeTags", "txbPierLayer", "txbPileLayer", "txbStartChainage"}.Select(Function(n) form.Controls.Find(n, True).Single().Text))
        Pick(form, "btnAlignmentLine", "50,0")
        Pick(form, "btnStartingPoint", "20,0")
        Pick(form, "btnSecondPoint", "60,0")
        ' A plain file takes the workbook's name, so the export meets an existing file.
        File.WriteAllText(Path.Combine(folder, "Coordinate Data.xlsx"), "kept")
        TestSupport.Type()
        ' OK answers the first dialog and No declines the replace prompt, so the workbook is
        ' written under a new name.
        Dim messages = WithDialogs(Sub() Find(Of Button)(form, "btnExtractNE").PerformClick(), answers:={"OK", "No"})
        Assert.Equal(": An excel file already exists at the location: " & vbLf & folder & "\Coordinate Data.xlsx" & vbLf & "Do you wish to replace it?", messages(1).Substring(messages(1).IndexOf(": ")).Replace(vbCrLf, vbLf))
        Assert.EndsWith(Path.Combine(folder, "Coordinate_2.xlsx"), messages(2))
        Assert.Equal("kept", File.ReadAllText(Path.Combine(folder, "Coordinate Data.xlsx")))
        Dim excel As New Microsoft.Office.Interop.Excel.Application()
        ' Row 4 of the new workbook holds the third pier, P3.
        Assert.Equal("P3", excel.Workbooks.Open(Path.Combine(folder, "Coordinate_2.xlsx")).Sheets(1).Cells(4, 1).Value)
        excel.Quit()
    End Sub

    <Fact>
    Public Sub Extract_NE_takes_every_block_of_the_prefix_with_or_without_the_tag_and_stops_when_extraction_fails()
        ' Block PIER-B2: a pile at 0,0 and no attribute, referenced at 200,0.
        Dim folder = NewFolder()
        ' PIER-B2 shares the PIER prefix but has only one pile and no PIERNO attribute.
        Dim file = ChangeBlocks(PileDrawing(folder), Sub(tr, bt)
                                                          Dim def As New BlockTableRecord() With {.Name = "PIER-B2"}
                                                          Dim defId = bt.Add(def)
                                                          tr.AddNewlyCreatedDBObject(def, True)
                                                          AddTo(tr, def, New Circle(Point3d.Origin, Vector3d.ZAxis, 0.5) With {.Layer = "PILE"})
                                                          AddTo(tr, tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), New BlockReference(New Point3d(200, 0, 0), defId))
                                                      End Sub)
        Dim messages = Extract(file)
        Assert.Equal({"Coordinates successfully Extracted.", "Excel file has been published at the location: " & vbLf & folder & "\Coordinate Data.xlsx"}, messages)
        Dim excel As New Microsoft.Office.Interop.Excel.Application()
        Dim sheet = excel.Workbooks.Open(folder & "\Coordinate Data.xlsx").Sheets(1)
        ' PIER-B2's row is written with an empty name because it has no PIERNO attribute.
        Assert.Equal({"P1", "P2", "P3", Nothing}, {2, 3, 4, 5}.Select(Function(r) sheet.Cells(r, 1).Value))
        Assert.Equal({10.0, 70, 105, 200}, {2, 3, 4, 5}.Select(Function(r) CDbl(sheet.Cells(r, 3).Value)))
        ' Column 9 is Pile - X1: 200 plus the pile's block x of 0.
        Assert.Equal(200.0, CDbl(sheet.Cells(5, 9).Value), 6)
        excel.Quit()

        ' PIER-BLK with 49 piles more: 51, one more than a block may hold.
        folder = NewFolder()
        file = ChangeBlocks(PileDrawing(folder), Sub(tr, bt)
                                                     Dim def As BlockTableRecord = tr.GetObject(bt("PIER-BLK"), OpenMode.ForWrite)
                                                     ' 49 small piles at i,5 join the two existing ones,
                                                     ' making 51 in PIER-BLK.
                                                     For i = 1 To 49
                                                         AddTo(tr, def, New Circle(New Point3d(i, 5, 0), Vector3d.ZAxis, 0.1) With {.Layer = "PILE"})
                                                     Next
                                                 End Sub)
        messages = Extract(file)
        Assert.Equal(2, messages.Count)
        Assert.StartsWith("Error encounterd while extracting Coordinates.", messages(0))
        Assert.StartsWith("An error occured.", messages(1))
        ' Once extraction fails, no workbook is written.
        Assert.False(IO.File.Exists(Path.Combine(folder, "Coordinate Data.xlsx")))
    End Sub

    ''' <summary>Changes the block table of a saved drawing and saves it again.</summary>
    Private Shared Function ChangeBlocks(file As String, change As Action(Of Transaction, BlockTable)) As String
        ' The drawing is changed off-screen and saved back to the same path before it is opened.
        Dim db = ReadDrawing(file)
        Using tr = db.TransactionManager.StartTransaction()
            change(tr, tr.GetObject(db.BlockTableId, OpenMode.ForWrite))
            tr.Commit()
        End Using
        db.SaveAs(file, DwgVersion.Current)
        Return file
    End Function

    Private Shared Sub AddTo(tr As Transaction, space As BlockTableRecord, ent As Entity)
        space.AppendEntity(ent)
        tr.AddNewlyCreatedDBObject(ent, True)
    End Sub

    ''' <summary>Extract NE on the drawing: blocks of prefix PIER, layers PIER and PILE, no alignment.</summary>
    Private Function Extract(file As String) As List(Of String)
        OpenDrawing(file)
        Dim form = ShowForm()
        Pick(form, "btnBlockLayer", "10,3")
        ' Prefix length 4 matches every block whose name starts with PIER.
        Find(Of ComboBox)(form, "cmbPrefixNumbers").SelectedItem = "4"
        Pick(form, "btnPierLayer", "5,-20")
        Pick(form, "btnPileLayer", "25,-20")
        ' With the alignment unchecked, no alignment, starting points or chainage are needed.
        Find(Of CheckBox)(form, "chbAlignmentLine_Use").Checked = False
        Dim messages = Pick(form, "btnExtractNE")
        form.Close()
        Return messages
    End Function

End Class
