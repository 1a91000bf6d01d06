Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Cad_Assist.Cad_Assist
Imports CAD_Assist_Common_Library

''' <summary>
''' The drawing clean-up jobs (CAImport, CATextLayer, CAHatchLayer, CADimLayer, CACheck0Layer,
''' CAColorByLayer, CAAllTasks), each run behind its licence check on a drawing of a project.
''' </summary>
Public Class DrawingCleanUpTests

    ''' <summary>
    ''' A project folder with SUPPORT and its settings, written as CANewProject's form writes them
    ''' (template "Template"; CAAllTasks switched to texts, dimensions and the layer 0 check).
    ''' </summary>
    Private Shared Function NewProject() As String
        Dim root = NewFolder()
        ' The prefix "P_" and the folder JOB1\WORKDIR are what the tests treat as a project
        ' drawing. P_0001.dwg passes the jobs' checks, while the same file copied as X_0001.dwg is
        ' refused as incompatible. The three switched-on flags make CAAllTasks run the text,
        ' dimension and layer 0 jobs. The hatch and colour jobs are left off.
        Drafting_Project_Settings_Helper.Save_ProjectSettings(root, New ProjectSettings_Drafting With {
            .ProjectName = "Harbour", .PrefixTitleBlock = "TB", .PrefixLayoutBlock = "LB",
            .PrefixPresentationDrawing = "P_", .PrefixMainDrawing = "M_", .WorkingDwgRevisionNumber = "A",
            .PrefixSignature = "SIG", .DefaultCADSettingsFile = "Template",
            .ShiftTextToTextLayer = True, .ShiftDimToDimLayer = True, .CheckEntitiesInLayer0 = True})
        ' SampleDrawing, ImportDrawing and the empty-drawing test all save into this folder, so it
        ' has to exist before any of them calls SaveAs.
        Directory.CreateDirectory(Path.Combine(root, "JOB1", "WORKDIR"))
        Return root
    End Function

    ''' <summary>
    ''' Each entity is appended to the block or space first and then registered with the
    ''' transaction, so that it becomes part of the database when the transaction commits.
    ''' </summary>
    Private Shared Sub Add(tr As Transaction, space As BlockTableRecord, ParamArray entities As Entity())
        For Each e In entities
            space.AppendEntity(e)
            tr.AddNewlyCreatedDBObject(e, True)
        Next
    End Sub

    ''' <summary>
    ''' Saves and opens P_0001.dwg of the project: in model space a red text on A, a green
    ''' multiline text on 0, an attribute definition on B, a block on A with an attribute on B, a
    ''' yellow text on RevCloud-1, a blue hatch on 0, a dimension on A and a line on 0; in Layout1
    ''' a cyan text, a hatch and a dimension on A.
    ''' </summary>
    Private Shared Function SampleDrawing(root As String, ParamArray layers As String()) As Document
        ' Database(True, True) starts from a default drawing that already has layer 0, model space
        ' and the Layout1 paper space. The layers A, B and RevCloud-1 are always added, and a test
        ' adds its target layers (TEXT, HATCH, DIM) after them.
        Dim db As New Database(True, True)
        AddLayers(db, {"A", "B", "RevCloud-1"}.Concat(layers).ToArray())
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
            ' The block TAG holds the attribute definition NO on layer B. Because
            ' SetAttributeFromBlock copies that definition's properties, the reference's attribute
            ' also ends up on B, as Original's "AttributeReference B 256" expects.
            Dim block As New BlockTableRecord With {.Name = "TAG"}
            bt.Add(block)
            tr.AddNewlyCreatedDBObject(block, True)
            Dim tagDef As New AttributeDefinition With {.Tag = "NO", .TextString = "1", .Layer = "B"}
            Add(tr, block, tagDef)
            Dim ref As New BlockReference(Point3d.Origin, block.ObjectId) With {.Layer = "A"}
            ' The order of these entities is the order in which Saved lists them, and therefore
            ' the index used by Changed. For example, 0 is the red text on A and 1 is the MText,
            ' which lands on layer 0 because no layer is set. Index 2 is FREE on B, 3 is the block
            ' and 4 is its attribute. Index 5 is the RevCloud text, 6 is the blue hatch on 0, 7 is
            ' the dimension and 8 is the line. An entity whose colour is not set lists as 256
            ' (ByLayer).
            Add(tr, tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite),
                New DBText With {.TextString = "T", .Layer = "A", .ColorIndex = 1}, New MText With {.Contents = "M", .ColorIndex = 3},
                New AttributeDefinition With {.Tag = "FREE", .Layer = "B"}, ref,
                New DBText With {.TextString = "C", .Layer = "RevCloud-1", .ColorIndex = 2}, New Hatch With {.ColorIndex = 5},
                New RotatedDimension With {.Layer = "A"}, New Line(Point3d.Origin, New Point3d(1, 0, 0)))
            ' The attribute is attached only after the reference has been appended to model space,
            ' so it joins a reference that is already in the database.
            Dim att As New AttributeReference()
            att.SetAttributeFromBlock(tagDef, ref.BlockTransform)
            ref.AttributeCollection.AppendAttribute(att)
            tr.AddNewlyCreatedDBObject(att, True)
            ' In Saved's list these paper space entities take indices 9 to 11. The tests show that
            ' the text and hatch jobs reach them, while the dimension and colour jobs leave them
            ' as they are.
            Add(tr, tr.GetObject(bt(BlockTableRecord.PaperSpace), OpenMode.ForWrite),
                New DBText With {.TextString = "P", .Layer = "A", .ColorIndex = 4}, New Hatch With {.Layer = "A"}, New AlignedDimension With {.Layer = "A"})
            tr.Commit()
        End Using
        Dim file = Path.Combine(root, "JOB1", "WORKDIR", "P_0001.dwg")
        db.SaveAs(file, DwgVersion.Current)
        Return OpenDrawing(file)
    End Function

    ''' <summary>Saves the drawing as a user does and lists the entities of the saved file: "kind layer colour", model space first, attributes after their block.</summary>
    Private Shared Function Saved(doc As Document) As String()
        ' Saving through the COM document and then reading the file back from disk means the
        ' assertions check what a user's save writes, not the open drawing's memory.
        DirectCast(doc.GetAcadDocument(), AutoCAD.AcadDocument).Save()
        Dim db = ReadDrawing(doc.Name)
        Dim result As New List(Of String)
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            ' Model space is listed before paper space, and a block's attributes follow it
            ' directly. That fixes the indices 0 to 11 of Original.
            For Each spaceName In {BlockTableRecord.ModelSpace, BlockTableRecord.PaperSpace}
                For Each id As ObjectId In DirectCast(tr.GetObject(bt(spaceName), OpenMode.ForRead), BlockTableRecord)
                    Dim e As Entity = tr.GetObject(id, OpenMode.ForRead)
                    result.Add(e.GetType().Name & " " & e.Layer & " " & e.ColorIndex)
                    If TypeOf e Is BlockReference Then
                        For Each attId As ObjectId In DirectCast(e, BlockReference).AttributeCollection
                            Dim a As Entity = tr.GetObject(attId, OpenMode.ForRead)
                            result.Add(a.GetType().Name & " " & a.Layer & " " & a.ColorIndex)
                        Next
                    End If
                Next
            Next
        End Using
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' These are the entries of SampleDrawing's file before any job runs, indexed 0 to 11. Tests
    ''' compare against this to prove that a job changed nothing.
    ''' </summary>
    Private Shared ReadOnly Original As String() = {
        "DBText A 1", "MText 0 3", "AttributeDefinition B 256", "BlockReference A 256", "AttributeReference B 256",
        "DBText RevCloud-1 2", "Hatch 0 5", "RotatedDimension A 256", "Line 0 256",
        "DBText A 4", "Hatch A 256", "AlignedDimension A 256"}

    ''' <summary>The saved drawing's entity list with the given lines of Original replaced.</summary>
    Private Shared Function Changed(ParamArray lines As String()) As String()
        ' ToArray copies the array, so Original stays intact for the next test. The arguments come
        ' in pairs of index and replacement. For example, Changed("7", "RotatedDimension DIM 256")
        ' replaces only entry 7, and an odd count of arguments would make lines(i + 1) run past
        ' the end.
        Dim result = Original.ToArray()
        For i = 0 To lines.Length - 1 Step 2
            result(CInt(lines(i))) = lines(i + 1)
        Next
        Return result
    End Function

    Private Shared Function Msg(text As String) As String
        ' Every expected message box text in these tests begins with the plug-in's name and a
        ' colon, so the expectations are built through this function.
        Return CA_Common_Functions.CADAssist_name & ": " & text
    End Function

    <Fact>
    Public Sub CATextLayer_moves_texts_and_attributes_of_every_layout_to_TEXT_but_not_on_RevCloud()
        ' Entries 0, 1, 2, 4 and 9 move to TEXT with their colours kept. That covers texts in both
        ' spaces, the free attribute definition and the block's attribute. Entry 5 stays on
        ' RevCloud-1.
        Dim doc = SampleDrawing(NewProject(), "TEXT")
        Dim messages = WithDialogs(Sub() Call New Cad_Assistor().text_to_layer_task())
        Assert.Equal({Msg("All texts moved to ""TEXT"" Layer.")}, messages)
        Assert.Equal(Changed("0", "DBText TEXT 1", "1", "MText TEXT 3", "2", "AttributeDefinition TEXT 256",
                             "4", "AttributeReference TEXT 256", "9", "DBText TEXT 4"), Saved(doc))
    End Sub

    <Fact>
    Public Sub CAHatchLayer_moves_the_hatches_of_every_layout_to_HATCH()
        ' Both hatches move: entry 6 in model space and entry 10 in Layout1.
        Dim doc = SampleDrawing(NewProject(), "HATCH")
        Dim messages = WithDialogs(Sub() Call New Cad_Assistor().hatch_to_layer_task())
        Assert.Equal({Msg("All Hatchs moved to ""HATCH"" Layer.")}, messages)
        Assert.Equal(Changed("6", "Hatch HATCH 5", "10", "Hatch HATCH 256"), Saved(doc))
    End Sub

    <Fact>
    Public Sub CADimLayer_moves_the_model_space_dimensions_to_DIM()
        ' Only entry 7 moves. The AlignedDimension in Layout1 (entry 11) stays on A.
        Dim doc = SampleDrawing(NewProject(), "DIM")
        Dim messages = WithDialogs(Sub() Call New Cad_Assistor().dim_to_layer_task())
        Assert.Equal({Msg("All Dimensions moved to ""DIM"" Layer.")}, messages)
        Assert.Equal(Changed("7", "RotatedDimension DIM 256"), Saved(doc))
    End Sub

    <Fact>
    Public Sub CACheck0Layer_counts_the_model_space_entities_on_layer_0()
        ' The three entities on layer 0 in model space are the MText (1), the hatch (6) and the
        ' line (8). The check only counts them, so the saved drawing equals Original.
        Dim doc = SampleDrawing(NewProject())
        Dim messages = WithDialogs(Sub() Call New Cad_Assistor().check_for_0_layer_task())
        Assert.Equal({Msg("3 Entities are in ""0"" Layer")}, messages)
        Assert.Equal(Original, Saved(doc))
    End Sub

    <Fact>
    Public Sub CAColorByLayer_sets_model_space_colours_ByLayer_but_not_on_RevCloud()
        ' Only the model space entities with an explicit colour change: 0, 1 and 6 become 256. The
        ' RevCloud text (5) keeps colour 2, and the Layout1 text (9) keeps colour 4.
        Dim doc = SampleDrawing(NewProject())
        Dim messages = WithDialogs(Sub() Call New Cad_Assistor().colors_by_layer_task())
        Assert.Equal({Msg("All Entity colors made as per ""BYLAYER""")}, messages)
        Assert.Equal(Changed("0", "DBText A 256", "1", "MText 0 256", "6", "Hatch 0 256"), Saved(doc))
    End Sub

    <Fact>
    Public Sub The_jobs_refuse_an_unsaved_drawing_and_the_layer_jobs_one_without_their_layer()
        Dim plugin As New Cad_Assistor()
        Dim jobs As Action() = {AddressOf plugin.text_to_layer_task, AddressOf plugin.hatch_to_layer_task, AddressOf plugin.dim_to_layer_task,
                                AddressOf plugin.check_for_0_layer_task, AddressOf plugin.colors_by_layer_task,
                                AddressOf plugin.import_template_settings_task, AddressOf plugin.all_tasks_task}
        ' A new drawing that is not a saved project drawing makes each of the seven jobs give the
        ' same refusal, one message apiece.
        NewDrawing()
        Dim messages = WithDialogs(Sub() Array.ForEach(jobs, Sub(job) job()))
        Assert.Equal(Enumerable.Repeat(Msg("This Function is not allowed for this dwg."), 7), messages)

        ' This drawing lacks TEXT, HATCH and DIM, so only the first three jobs are run. Each names
        ' its missing layer and leaves the file as Original.
        Dim doc = SampleDrawing(NewProject())
        messages = WithDialogs(Sub() Array.ForEach(jobs.Take(3).ToArray(), Sub(job) job()))
        Assert.Equal({Msg("Current Dwg does not contain Layer ""TEXT""."), Msg("Current Dwg does not contain Layer ""HATCH""."),
                      Msg("Current Dwg does not contain Layer ""DIM"".")}, messages)
        Assert.Equal(Original, Saved(doc))
    End Sub

    <Fact>
    Public Sub The_layer_jobs_say_so_when_the_drawing_has_nothing_for_them()
        ' All three target layers exist, but model space holds only a line on B. Each job
        ' therefore reports that it found nothing, and the colour job uses "were" rather than
        ' "made".
        Dim db As New Database(True, True)
        AddLayers(db, "TEXT", "HATCH", "DIM", "B")
        AddToModel(db, New Line(Point3d.Origin, New Point3d(1, 1, 0)) With {.Layer = "B"})
        Dim file = Path.Combine(NewProject(), "JOB1", "WORKDIR", "P_0002.dwg")
        db.SaveAs(file, DwgVersion.Current)
        OpenDrawing(file)
        Dim plugin As New Cad_Assistor()
        Dim messages = WithDialogs(Sub()
                                       plugin.text_to_layer_task()
                                       plugin.hatch_to_layer_task()
                                       plugin.dim_to_layer_task()
                                       plugin.check_for_0_layer_task()
                                       plugin.colors_by_layer_task()
                                   End Sub)
        Assert.Equal({Msg("No Text Found"), Msg("No Hatch found in the current DWG."), Msg("No Dimensions Found in the current DWG."),
                      Msg("No Entity is in ""0"" Layer"), Msg("All Entity colors were as per ""BYLAYER""")}, messages)
    End Sub

    <Fact>
    Public Sub CAAllTasks_calls_each_switched_on_task_which_stops_at_its_own_licence_check()
        Dim plugin As New Cad_Assistor()
        ' Single() asserts that the licence check shows exactly one message, which is kept as the
        ' refusal expected from each job that CAAllTasks runs.
        Dim refusal = WithDialogs(Sub() plugin.LICENSE_default_feature_check()).Single()
        Dim doc = SampleDrawing(NewProject(), "TEXT", "HATCH", "DIM")
        ' The three refusals match the three flags set in NewProject. Because every job stops at
        ' its check, the drawing is saved unchanged.
        Dim messages = WithDialogs(Sub() plugin.all_tasks_task())
        ' Texts, dimensions and the layer 0 check are switched on; each is the command itself.
        Assert.Equal({refusal, refusal, refusal}, messages)
        Assert.Equal(Original, Saved(doc))

        ' The copy has the same content under a name without the project's prefix. CAAllTasks
        ' refuses it with a single compatibility message before any job runs.
        Dim other = Path.Combine(Path.GetDirectoryName(doc.Name), "X_0001.dwg")
        File.Copy(doc.Name, other)
        OpenDrawing(other)
        messages = WithDialogs(Sub() plugin.all_tasks_task())
        Assert.Equal({Msg("Dwg is not " & CA_Common_Functions.CADAssist_name & " Compatible. This function is not supported for current Dwg.")}, messages)
    End Sub

    ''' <summary>
    ''' Writes the project's template SUPPORT\Template.dwg (dimension styles Standard with text
    ''' 5 and ARCH; linetypes DASHED, CENTER and the given ones; layers WALL red DASHED 0.30 and
    ''' GRID blue CENTER 0.18) and SUPPORT\Linetype.lin holding DASHED and CENTER.
    ''' </summary>
    Private Shared Function WriteTemplate(root As String, ParamArray linetypes As String()) As String
        ' Extra linetypes such as ZIGZAG are defined in the template but missing from
        ' Linetype.lin, which lets a test reach the message for a linetype that cannot be loaded.
        Dim db As New Database(True, True)
        Using tr = db.TransactionManager.StartTransaction()
            Dim lt As LinetypeTable = tr.GetObject(db.LinetypeTableId, OpenMode.ForWrite)
            For Each name In {"DASHED", "CENTER"}.Concat(linetypes)
                lt.Add(New LinetypeTableRecord With {.Name = name})
            Next
            Dim ds As DimStyleTable = tr.GetObject(db.DimStyleTableId, OpenMode.ForWrite)
            DirectCast(tr.GetObject(ds("Standard"), OpenMode.ForWrite), DimStyleTableRecord).Dimtxt = 5
            ds.Add(New DimStyleTableRecord With {.Name = "ARCH", .Dimtxt = 3.5, .Dimscale = 50})
            Dim layers As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
            ' LineWeight030 and LineWeight018 read back through CInt as 30 and 18 in SavedTables.
            ' Layers without an explicit lineweight read back as -3, the default lineweight.
            layers.Add(New LayerTableRecord With {.Name = "WALL", .ColorIndex = 1, .LinetypeName = "DASHED", .LineWeight = LineWeight.LineWeight030})
            layers.Add(New LayerTableRecord With {.Name = "GRID", .ColorIndex = 5, .LinetypeName = "CENTER", .LineWeight = LineWeight.LineWeight018})
            tr.Commit()
        End Using
        Dim template = Path.Combine(root, "SUPPORT", "Template.dwg")
        db.SaveAs(template, DwgVersion.Current)
        File.WriteAllLines(Path.Combine(root, "SUPPORT", "Linetype.lin"), {"*DASHED,Dashed __ __", "A,.5,-.25", "*CENTER,Center ____ _", "A,1.25,-.25,.25,-.25"})
        Return template
    End Function

    ''' <summary>The project's drawing P_0001.dwg, with layers WALL (white), MINE (magenta) and TEXT, and no entities, opened.</summary>
    Private Shared Function ImportDrawing(root As String) As Document
        ' WALL starts white (7), so the template's red DASHED WALL shows that an existing layer is
        ' overwritten. MINE (magenta 6) is not in the template and shows that the drawing's own
        ' layers are kept.
        Dim db As New Database(True, True)
        AddLayers(db, "WALL", "MINE", "TEXT")
        Using tr = db.TransactionManager.StartTransaction()
            DirectCast(tr.GetObject(DirectCast(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)("MINE"), OpenMode.ForWrite), LayerTableRecord).ColorIndex = 6
            tr.Commit()
        End Using
        Dim file = Path.Combine(root, "JOB1", "WORKDIR", "P_0001.dwg")
        db.SaveAs(file, DwgVersion.Current)
        Return OpenDrawing(file)
    End Function

    ''' <summary>The saved drawing's layers ("name colour linetype lineweight"), linetypes ("name description") and dimension styles ("name text scale").</summary>
    Private Shared Function SavedTables(doc As Document) As String()
        ' This uses the same save-and-reread as Saved, so the layer, linetype and dimension style
        ' tables are read from the file a user's save produces.
        DirectCast(doc.GetAcadDocument(), AutoCAD.AcadDocument).Save()
        Dim db = ReadDrawing(doc.Name)
        Dim result As New List(Of String)
        Using tr = db.TransactionManager.StartTransaction()
            For Each id As ObjectId In DirectCast(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
                Dim l As LayerTableRecord = tr.GetObject(id, OpenMode.ForRead)
                result.Add(l.Name & " " & l.ColorIndex & " " & l.LinetypeName & " " & CInt(l.LineWeight))
            Next
            For Each id As ObjectId In DirectCast(tr.GetObject(db.LinetypeTableId, OpenMode.ForRead), LinetypeTable)
                Dim t As LinetypeTableRecord = tr.GetObject(id, OpenMode.ForRead)
                result.Add(t.Name & " " & t.AsciiDescription)
            Next
            For Each id As ObjectId In DirectCast(tr.GetObject(db.DimStyleTableId, OpenMode.ForRead), DimStyleTable)
                Dim d As DimStyleTableRecord = tr.GetObject(id, OpenMode.ForRead)
                result.Add(d.Name & " " & d.Dimtxt & " " & d.Dimscale)
            Next
        End Using
        Return result.ToArray()
    End Function

    <Fact>
    Public Sub CAImport_exports_the_template_layer_state_and_imports_its_styles_linetypes_and_layers()
        Dim root = NewProject()
        Dim template = WriteTemplate(root)
        ' The template's text is read before the import so that a later assertion can prove the
        ' layer state export left the template file byte-for-byte unchanged.
        Dim templateText = File.ReadAllText(template)
        Dim doc = ImportDrawing(root)
        ' Another drawing opened after it, then the project drawing made active again.
        NewDrawing()
        OpenDrawing(doc.Name)
        ' With no Template.las yet, the one answer "Yes" accepts creating it before the import
        ' goes on.
        Dim messages = WithDialogs(Sub() Call New Cad_Assistor().import_template_settings_task(), answers:={"Yes"})
        Assert.Equal({Msg("Template.las - Layer State File - does not exist in your Project's SUPPORT folder. Would you like to create the same?"),
                      Msg("Project Template settings imported into the current dwg.")}, messages)
        ' CR characters are removed so that the check holds whatever line ending the .las file was
        ' written with.
        Assert.StartsWith("LAYERSTATE Template" & vbLf & "MASK 224", File.ReadAllText(Path.Combine(root, "SUPPORT", "Template.las")).Replace(vbCr, ""))
        Assert.Equal(templateText, File.ReadAllText(template))
        Assert.DoesNotContain(Core.Application.DocumentManager.Cast(Of Document)(), Function(d) d.Name.EndsWith("Template.dwg"))
        Assert.Same(doc, Core.Application.DocumentManager.MdiActiveDocument)
        ' Existing layers keep their place and GRID is appended. DASHED and CENTER follow the
        ' three default linetypes, with descriptions taken from Linetype.lin. The drawing's own
        ' Standard style stays at text 2.5 rather than the template's 5, while ARCH is copied in
        ' with 3.5 and 50.
        Assert.Equal({"0 7 Continuous -3", "WALL 1 DASHED 30", "MINE 6 Continuous -3", "TEXT 7 Continuous -3", "GRID 5 CENTER 18",
                      "ByBlock ", "ByLayer ", "Continuous Solid line", "DASHED Dashed __ __", "CENTER Center ____ _",
                      "Standard 2.5 1", "ARCH 3.5 50"}, SavedTables(doc))
    End Sub

    <Fact>
    Public Sub CAImport_needs_the_template_asks_before_each_export_and_names_a_linetype_it_cannot_load()
        Dim root = NewProject()
        Dim doc = ImportDrawing(root)
        Dim plugin As New Cad_Assistor()
        Dim messages = WithDialogs(AddressOf plugin.import_template_settings_task)
        ' Without SUPPORT\Template.dwg the job shows one message naming the full path and goes no
        ' further.
        Assert.Equal({Msg("File " & root & "\SUPPORT\Template.dwg does not exist.")}, messages)

        Dim template = WriteTemplate(root, "ZIGZAG")
        Dim las = Path.Combine(root, "SUPPORT", "Template.las")
        ' Answering "No" to the creation question ends the job after that single message, and no
        ' .las file is written.
        messages = WithDialogs(AddressOf plugin.import_template_settings_task, answers:={"No"})
        Assert.Equal(1, messages.Count)
        Assert.False(File.Exists(las))

        ' A .las older than the template is exported again when the user agrees.
        File.WriteAllLines(las, {"LAYERSTATE Template", "MASK 224", "LAYER WALL|False|False|False|2|Continuous|-3"})
        ' Setting the .las five minutes older than the template is what triggers the re-export
        ' question. Answering "No" again ends the job with no import message.
        File.SetLastWriteTime(las, File.GetLastWriteTime(template).AddMinutes(-5))
        messages = WithDialogs(AddressOf plugin.import_template_settings_task, answers:={"No"})
        Assert.Equal({Msg("Project Template Settings file has been modified. We need to update the Layer Settings File again. Would you like to re-export the same?")}, messages)
        ' An earlier job that found nothing leaves no trace on the import's own message.
        messages = WithDialogs(Sub()
                                   plugin.text_to_layer_task()
                                   plugin.import_template_settings_task()
                               End Sub, answers:={"OK", "Yes"})
        Assert.Equal({Msg("No Text Found"), Msg("Project Template Settings file has been modified. We need to update the Layer Settings File again. Would you like to re-export the same?"),
                      Msg("ZIGZAG Linetype is not available in ""acad.lin"",""acadiso.lin"" and Custom Linetype File: ""Linetype.lin"""),
                      Msg("Project Template settings imported into the current dwg.")}, messages)
        Assert.Contains("WALL 1 DASHED 30", SavedTables(doc))
    End Sub

    <Fact>
    Public Sub CAImport_takes_a_drawing_with_more_than_100_linetypes()
        Dim root = NewProject()
        WriteTemplate(root)
        Dim doc = ImportDrawing(root)
        ' The 100 added linetypes L1 to L100, on top of the defaults, take the drawing past 100
        ' linetypes. The import must still bring in CENTER.
        Using tr = doc.Database.TransactionManager.StartTransaction()
            Dim lt As LinetypeTable = tr.GetObject(doc.Database.LinetypeTableId, OpenMode.ForWrite)
            For i = 1 To 100
                lt.Add(New LinetypeTableRecord With {.Name = "L" & i})
            Next
            tr.Commit()
        End Using
        Dim messages = WithDialogs(Sub() Call New Cad_Assistor().import_template_settings_task(), answers:={"Yes"})
        Assert.Equal(Msg("Project Template settings imported into the current dwg."), messages.Last())
        Assert.Contains("CENTER Center ____ _", SavedTables(doc))
    End Sub

    <Fact>
    Public Sub CAImport_reports_a_template_that_will_not_open()
        Dim root = NewProject()
        ImportDrawing(root)
        ' The template is overwritten with text that is not a drawing. No .las exists, so the job
        ' first asks to create one (answered "Yes"), and the export then fails with the error
        ' message.
        File.WriteAllText(WriteTemplate(root), "not a drawing")
        Dim messages = WithDialogs(Sub() Call New Cad_Assistor().import_template_settings_task(), answers:={"Yes"})
        Assert.Equal(2, messages.Count)
        Assert.StartsWith(Msg("Error exporting layer settings: "), messages(1))
        ' With a .las newer than it, the template's own opening fails, and no success follows.
        File.WriteAllText(Path.Combine(root, "SUPPORT", "Template.las"), "LAYERSTATE Template")
        messages = WithDialogs(Sub() Call New Cad_Assistor().import_template_settings_task())
        Assert.Equal(1, messages.Count)
        Assert.DoesNotContain("imported", messages(0))
    End Sub

    <Fact>
    Public Sub The_layer_jobs_pass_over_and_count_what_lies_on_a_locked_layer()
        ' Layer B holds the attribute definition FREE and the block's attribute, both ByLayer.
        Dim doc = SampleDrawing(NewProject(), "TEXT", "DIM")
        Using tr = doc.Database.TransactionManager.StartTransaction()
            ' Locking B leaves both of its entries (2 and 4) untouched, and they are already
            ' ByLayer. The text job reports them as the two texts it could not move.
            DirectCast(tr.GetObject(DirectCast(tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead), LayerTable)("B"), OpenMode.ForWrite), LayerTableRecord).IsLocked = True
            tr.Commit()
        End Using
        Dim plugin As New Cad_Assistor()
        Dim messages = WithDialogs(Sub()
                                       plugin.dim_to_layer_task()
                                       plugin.colors_by_layer_task()
                                       plugin.text_to_layer_task()
                                   End Sub)
        Assert.Equal({Msg("All Dimensions moved to ""DIM"" Layer."), Msg("All Entity colors made as per ""BYLAYER"""),
                      Msg("2 texts could not be moved to ""TEXT"" Layer.")}, messages)
        ' The jobs run in order dim, colour, text. As a result, entry 0 is first set to ByLayer
        ' and then moved, giving "DBText TEXT 256". Entry 1 likewise becomes "MText TEXT 256",
        ' while 2 and 4 stay on B as in Original.
        Assert.Equal(Changed("0", "DBText TEXT 256", "1", "MText TEXT 256", "6", "Hatch 0 256", "7", "RotatedDimension DIM 256", "9", "DBText TEXT 4"), Saved(doc))
    End Sub

End Class
