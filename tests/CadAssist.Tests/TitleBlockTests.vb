Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Cad_Assist
Imports Cad_Assist.Cad_Assist
Imports CAD_Assist_Common_Library
Imports CoreApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The title-block and revision jobs (CAFill, CARecord, CAFillMult, CARecordMult, CALayoutUpdate,
''' CAMLayoutUpdate, CARecordCustom) on a project folder made here: SUPPORT with the settings, the
''' support workbook, layout and title-block drawings and signatures, and job J01 with WORKDIR,
''' LASTREV and STORAGE.
''' </summary>
Public Class TitleBlockTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own empty
    ''' project root. Field initializers run in declaration order, so Root is set before the paths
    ''' below are derived from it.
    ''' </summary>
    Private ReadOnly Root As String = NewFolder()
    ''' <summary>
    ''' WORKDIR of job J01 holds the working drawings: the presentation drawings P-A101 and P-A102
    ''' and the main drawings M-PLAN and M-GRID. Tests open them from here.
    ''' </summary>
    Private ReadOnly Work As String = Path.Combine(Root, "J01", "WORKDIR")
    ''' <summary>
    ''' LASTREV holds the issued revision of each drawing, named drawing number, underscore,
    ''' revision (for example HB-A101_A.dwg). The constructor seeds revision A of A101 here, so
    ''' recording A101 has a previous issue to move.
    ''' </summary>
    Private ReadOnly LastRev As String = Path.Combine(Root, "J01", "LASTREV")
    ''' <summary>
    ''' STORAGE starts empty. The recording jobs move the older LASTREV files here, and the tests
    ''' check its listing after each job.
    ''' </summary>
    Private ReadOnly Storage As String = Path.Combine(Root, "J01", "STORAGE")
    ''' <summary>
    ''' SUPPORT holds the support workbook, the LY and TB drawings of each serial and the SIGNATURES
    ''' folder. The settings file itself is saved at Root.
    ''' </summary>
    Private ReadOnly Support As String = Path.Combine(Root, "SUPPORT")

    ''' <summary>
    ''' The header row of the support sheet, in column order. The two data rows in the constructor
    ''' follow the same order, and the J001 test uses its length to know how many columns to copy.
    ''' </summary>
    Private Shared ReadOnly Tags As String() = {"DWG", "DRAWING_NO", "REVISION", "SUB_FOLDER1", "SUB_FOLDER2", "SUB_FOLDERNAME", "TITLE", "SIGN_DRAWN"}

    ''' <summary>
    ''' Builds the whole project before each test, in this order: folders, settings file, in-memory
    ''' settings, workbook, support drawings, main and presentation drawings, then the seeded
    ''' revision A.
    ''' </summary>
    Public Sub New()
        ' As the plug-in's Initialize sets them.
        CA_Common_Functions.CADAssist_name = "CAD Assist"
        CA_Common_Functions.Company_name = "zalmeRo"
        ' CreateDirectory also makes the missing parent folders, so Root\J01 and SUPPORT come into
        ' being here too.
        For Each folder In {Work, LastRev, Storage, Path.Combine(Support, "SIGNATURES")}
            Directory.CreateDirectory(folder)
        Next
        ' The prefixes tie the file names below to their roles: TB-/LY- for support blocks, P- for
        ' presentation and M- for main drawings. WIP is the revision the fill job writes into
        ' working drawings, which the CAFill test expects. RevCloudLayerControl is on, so the
        ' record test expects the RevCloudA layer off and RevCloudB on in the copy issued as B.
        Dim settings = New ProjectSettings_Drafting With {
            .ProjectName = "Harbour", .PrefixTitleBlock = "TB", .PrefixLayoutBlock = "LY", .PrefixPresentationDrawing = "P-",
            .PrefixMainDrawing = "M-", .WorkingDwgRevisionNumber = "WIP", .PrefixSignature = "SIGN", .DefaultCADSettingsFile = "TEMPLATE",
            .BindLayoutBlock = True, .RevCloudLayerControl = True}
        ' The settings file sits at Root, which makes Root a project. The refusal test copies a
        ' drawing under a folder without it and gets the "not supported" message.
        Drafting_Project_Settings_Helper.Save_ProjectSettings(Root, settings)
        ' As opening a drawing of the project does.
        HelperFunctions.update_memory_from_settings(settings)

        ' A real Excel instance through interop, so the workbook written here is a genuine .xlsx
        ' that the plug-in reads later.
        Dim xl As New Excel.Application()
        Dim book = xl.Workbooks.Add()
        ' The sheet is named after the job folder followed by " Drawings". The J001 test shows
        ' that a four-character job name is matched the same way.
        Dim sheet = book.Sheets(1)
        sheet.Name = "J01 Drawings"
        Dim rows = New String()() {Tags,
                    New String() {"A101", "HB-A101", "B", "Structural", "", "Tender", "Ground floor plan", "JD"},
                    New String() {"A102", "HB-A102", "A", "Structural", "", "Tender", "First floor plan", "KL"}}
        ' The header goes to row 1 and the data rows to rows 3 and 4, leaving row 2 empty. Columns
        ' start at B. For example, r = 1, c = 0 writes "A101" into cell (3, 2), and r = 2, c = 7
        ' writes "KL" into (4, 9).
        For r = 0 To rows.Length - 1
            For c = 0 To Tags.Length - 1
                sheet.Cells(If(r = 0, 1, r + 2), c + 2).Value = rows(r)(c)
            Next
        Next
        book.SaveAs(Path.Combine(Support, "Support.xlsx"))
        book.Close()

        ' Serials 01 and 02 each get a layout and a title-block drawing. A layout update typed as
        ' serial 2 switches to the 02 pair. Serial 3 has no files, so that test gets the "not
        ' found" message.
        For Each serial In {"01", "02"}
            ' The layout drawing holds only one line. It just has to exist as a loadable drawing
            ' to be attached as an xref.
            SaveDrawing(Path.Combine(Support, "LY-A1-" & serial & ".dwg"), New Line(Point3d.Origin, New Point3d(420, 297, 0)))
            ' The title block carries four attribute definitions spread along x = 310 to 340 at y
            ' = 10. SIGN_DRAWN sits at x 340, which is where the CAFill test expects the signature
            ' block to be placed.
            SaveDrawing(Path.Combine(Support, "TB-A1-" & serial & ".dwg"), New Line(New Point3d(300, 0, 0), New Point3d(420, 40, 0)),
                        Attribute("DRAWING_NO", 310), Attribute("TITLE", 320), Attribute("REVISION", 330), Attribute("SIGN_DRAWN", 340))
        Next
        ' Only JD has a signature drawing. The A102 row names KL, so every batch job touching A102
        ' reports that signature as not available.
        SaveDrawing(Path.Combine(Support, "SIGNATURES", "JD.dwg"), New Line(Point3d.Origin, New Point3d(20, 5, 0)))
        ' The main drawings are attached as xrefs in each presentation. The record job must bind
        ' them in the issued copy but keep them in the working one.
        SaveDrawing(Path.Combine(Work, "M-PLAN.dwg"), New Line(Point3d.Origin, New Point3d(5000, 3000, 0)))
        SaveDrawing(Path.Combine(Work, "M-GRID.dwg"), New Line(Point3d.Origin, New Point3d(0, 3000, 0)))
        ' One presentation drawing per data row. The DWG column value A101 corresponds to
        ' P-A101.dwg, as the fill tests show.
        For Each name In {"A101", "A102"}
            SavePresentation(Path.Combine(Work, "P-" & name & ".dwg"))
        Next
        ' A copy of P-A101 saved as the issued revision A. Recording A101 at revision B is then
        ' expected to move this file and its PDF to STORAGE.
        File.Copy(Path.Combine(Work, "P-A101.dwg"), Path.Combine(LastRev, "HB-A101_A.dwg"))
        File.WriteAllText(Path.Combine(LastRev, "HB-A101_A.pdf"), "%PDF-1.4")
    End Sub

    ''' <summary>
    ''' Builds an attribute definition whose prompt equals its tag, at height 10 and the given x.
    ''' </summary>
    Private Shared Function Attribute(tag As String, x As Double) As AttributeDefinition
        Return New AttributeDefinition With {.Tag = tag, .Prompt = tag, .Position = New Point3d(x, 10, 0)}
    End Function

    ''' <summary>
    ''' Database(True, True) builds the default tables, so the model space that AddToModel fills
    ''' already exists.
    ''' </summary>
    Private Shared Sub SaveDrawing(file As String, ParamArray entities As Entity())
        Dim db As New Database(True, True)
        AddToModel(db, entities)
        db.SaveAs(file, DwgVersion.Current)
    End Sub

    ''' <summary>
    ''' A presentation drawing: the main drawing as xref in model space; the layout xref and the
    ''' title block (with its attributes) in the layout; revision cloud layers.
    ''' </summary>
    Private Sub SavePresentation(file As String)
        ' NewDrawing makes the new document the active one. The COM document taken below and the
        ' final close both work through it.
        Dim doc = NewDrawing()
        ' One revision-cloud layer per revision letter. A line on each layer gives the layers
        ' content, and the record test then checks which of them is switched off.
        AddLayers(doc.Database, "RevCloudA", "RevCloudB")
        AddToModel(doc.Database, New Line(Point3d.Origin, New Point3d(9, 9, 0)) With {.Layer = "RevCloudA"}, New Line(Point3d.Origin, New Point3d(8, 8, 0)) With {.Layer = "RevCloudB"})
        Dim acad As AutoCAD.AcadDocument = doc.GetAcadDocument()
        Dim origin = New Double() {0, 0, 0}
        For Each main In {"M-PLAN", "M-GRID"}
            ' Through COM: insertion at the origin, scale 1 on each axis, rotation 0, and False as
            ' the overlay flag, so each main drawing is attached rather than overlaid.
            acad.ModelSpace.AttachExternalReference(Path.Combine(Work, main & ".dwg"), main, origin, 1, 1, 1, 0, False)
        Next
        ' The layout xref of serial 01 goes into paper space, so a layout update to serial 2 must
        ' replace it with LY-A1-02.
        acad.PaperSpace.AttachExternalReference(Path.Combine(Support, "LY-A1-01.dwg"), "LY-A1-01", origin, 1, 1, 1, 0, False)
        ' Unlike the layout, the title block is inserted as an ordinary block with attributes, not
        ' as an xref.
        InsertTitleBlock(doc.Database, Path.Combine(Support, "TB-A1-01.dwg"))
        ' Saved through the database to the target path, then closed through COM without saving,
        ' so the file on disk is exactly what was saved here.
        doc.Database.SaveAs(file, DwgVersion.Current)
        CloseDrawing(doc)
    End Sub

    ''' <summary>Inserts a title-block drawing as a block in the paper space, with its attributes.</summary>
    Private Shared Sub InsertTitleBlock(db As Database, file As String)
        ' One transaction covers the block definition, the reference and its attributes, so the
        ' commit at the end makes them appear together.
        Using tr = db.TransactionManager.StartTransaction()
            ' db.Insert copies the read drawing into a block definition named after the file
            ' without extension, for example TB-A1-01. The title-block filters elsewhere rely on
            ' names starting with TB.
            Dim blockId = db.Insert(Path.GetFileNameWithoutExtension(file), ReadDrawing(file), True)
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim paper As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.PaperSpace), OpenMode.ForWrite)
            ' The reference is placed at the origin, so the attribute positions, and the later
            ' signature position, equal the definition coordinates.
            Dim br As New BlockReference(Point3d.Origin, blockId)
            paper.AppendEntity(br)
            ' Only attribute definitions in the block record yield attribute references. The line
            ' in the title-block drawing is skipped by the TryCast.
            For Each id As ObjectId In DirectCast(tr.GetObject(blockId, OpenMode.ForRead), BlockTableRecord)
                Dim def = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                If def Is Nothing Then Continue For
                Dim att As New AttributeReference()
                ' SetAttributeFromBlock copies tag, text and position from the definition and
                ' places the attribute through the reference's transform.
                att.SetAttributeFromBlock(def, br.BlockTransform)
                br.AttributeCollection.AppendAttribute(att)
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>The title-block attributes (tag, text) of the layouts of a saved drawing.</summary>
    Private Shared Function TitleBlock(file As String) As Dictionary(Of String, String)
        ' Reads the file into a fresh database, so the result reflects what was saved, not the
        ' open document.
        Dim result As New Dictionary(Of String, String)
        ' Keeps layout references whose name begins with TB. If several title blocks share a tag,
        ' the last one read sets the value.
        For Each ref In LayoutReferences(ReadDrawing(file)).Where(Function(b) b.Name.StartsWith("TB"))
            For Each id As ObjectId In ref.AttributeCollection
                Dim att As AttributeReference = id.GetObject(OpenMode.ForRead)
                result(att.Tag) = att.TextString
            Next
        Next
        Return result
    End Function

    ''' <summary>The block references in the layouts of a drawing.</summary>
    Private Shared Function LayoutReferences(db As Database) As List(Of BlockReference)
        ' Collects every block reference in every paper-space layout: title blocks, signature
        ' blocks and layout xref references alike.
        Dim result As New List(Of BlockReference)
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            For Each btrId As ObjectId In bt
                Dim btr As BlockTableRecord = tr.GetObject(btrId, OpenMode.ForRead)
                ' IsLayout is also true for model space, so model space is skipped by name.
                If Not btr.IsLayout OrElse btr.Name = BlockTableRecord.ModelSpace Then Continue For
                For Each id As ObjectId In btr
                    Dim ref = TryCast(tr.GetObject(id, OpenMode.ForRead), BlockReference)
                    If ref IsNot Nothing Then result.Add(ref)
                Next
            Next
        End Using
        Return result
    End Function

    ''' <summary>Closes the drawings of the project left open.</summary>
    Private Sub CloseProjectDrawings()
        ' The document list is copied first because closing a document changes the collection
        ' being walked. Only drawings under this test's Root are closed.
        For Each doc In CoreApp.DocumentManager.Cast(Of Document)().ToList()
            If doc.Name.StartsWith(Root) Then CloseDrawing(doc)
        Next
    End Sub

    ''' <summary>
    ''' Opens the given drawing or a new one before building the plug-in object, so the drawing is
    ''' the active document when a task runs.
    ''' </summary>
    Private Function Plugin(Optional drawing As String = Nothing) As Cad_Assistor
        If drawing IsNot Nothing Then OpenDrawing(drawing) Else NewDrawing()
        Return New Cad_Assistor()
    End Function

    Private Shared Sub ClickOK(form As Form)
        ' Searches nested children for btnOK. Single throws if the form has no such button or
        ' several.
        Find(Of Button)(form, "btnOK").PerformClick()
    End Sub

    Private Shared Function Button(form As Form, text As String) As Button
        ' Looks only at direct children and matches the caption exactly. Single fails loudly when
        ' the expected button is missing.
        Return form.Controls.OfType(Of Button)().Single(Function(b) b.Text = text)
    End Function

    ''' <summary>
    ''' Answers the dialogs of the batch jobs as a user does: the PlotPDF dialog with OK, the serial
    ''' number InputBox with serial, and the open-file dialog with the files typed in its name box.
    ''' </summary>
    Private Shared Function Answer(serial As String, ParamArray files As String()) As Action(Of Form)
        ' serial is Nothing for jobs that ask no serial, and files is empty for jobs that show no
        ' file dialog.
        Return Sub(form)
                   If TypeOf form Is PlotPDF Then
                       ClickOK(form)
                   ElseIf form.Text = "Serial Number Required" Then
                       ' The serial prompt has a single text box, so Single finds it without a
                       ' name.
                       form.Controls.OfType(Of TextBox)().Single().Text = serial
                       Button(form, "OK").PerformClick()
                   Else
                       ' The exact type check and the DropDown style single out the editable name
                       ' box. Each path is quoted and joined with spaces, for example "a.dwg"
                       ' "b.dwg", so one entry selects several files.
                       form.Controls.OfType(Of ComboBox)().Single(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).
                           Text = String.Join(" ", files.Select(Function(f) """" & f & """"))
                       Button(form, "Open").PerformClick()
                   End If
               End Sub
    End Function

    ''' <summary>The names of the xrefs of a drawing.</summary>
    Private Shared Function Xrefs(db As Database) As List(Of String)
        ' Lists only block records that come from an external reference. An xref that has been
        ' bound no longer counts, which is how the tests tell bound from kept xrefs.
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Return bt.Cast(Of ObjectId)().Select(Function(id) DirectCast(tr.GetObject(id, OpenMode.ForRead), BlockTableRecord)).
                Where(Function(b) b.IsFromExternalReference).Select(Function(b) b.Name).ToList()
        End Using
    End Function

    Private Shared Function LayerIsOff(db As Database, name As String) As Boolean
        Using tr = db.TransactionManager.StartTransaction()
            Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead)
            ' The indexer throws if the layer does not exist, so the asserted layers must be
            ' present.
            Return DirectCast(tr.GetObject(lt(name), OpenMode.ForRead), LayerTableRecord).IsOff
        End Using
    End Function

    <Fact>
    Public Sub CAFill_fills_the_title_block_from_the_drawing_row_and_binds_the_signature()
        ' The test works on the working drawing in WORKDIR; the presentation P-A101 matches the
        ' A101 row.
        Dim dwg = Path.Combine(Work, "P-A101.dwg")
        Dim ca = Plugin(dwg)
        ' No form handler is passed, because the fill job raises no modal form; any message box
        ' would make this list non-empty.
        Dim messages = WithDialogs(Sub() ca.fill_titleblock_task())
        Assert.Empty(messages)
        ' The task leaves its changes in the open drawing. Saving through COM before closing puts
        ' them in the file that TitleBlock reads.
        DirectCast(CoreApp.DocumentManager.MdiActiveDocument.GetAcadDocument(), AutoCAD.AcadDocument).Save()
        CloseProjectDrawings()

        Dim tb = TitleBlock(dwg)
        Assert.Equal("HB-A101", tb("DRAWING_NO"))
        Assert.Equal("Ground floor plan", tb("TITLE"))
        ' The working drawing gets the WIP revision from the settings, not the row's B, which is
        ' kept for issued copies.
        Assert.Equal("WIP", tb("REVISION"))
        ' The signature attribute is emptied, and JD's signature appears instead as a block named
        ' SIGN_DRAWN. The title block sits at the origin, so the block's x of 340 is the
        ' attribute's.
        Assert.Equal("", tb("SIGN_DRAWN"))
        Dim signature = LayoutReferences(ReadDrawing(dwg)).Single(Function(b) b.Name = "SIGN_DRAWN")
        Assert.Equal(340, signature.Position.X)
    End Sub

    <Fact>
    Public Sub CARecord_issues_the_revision_to_LASTREV_with_its_PDF_and_moves_the_previous_one_to_STORAGE()
        Dim dwg = Path.Combine(Work, "P-A101.dwg")
        Dim ca = Plugin(dwg)
        ' ClickOK answers the PlotPDF form that recording raises.
        Dim messages = WithDialogs(Sub() ca.record_dwg_task(), AddressOf ClickOK)
        CloseProjectDrawings()

        ' The submission folder is built from the row: SUB_FOLDER1 Structural, then today's date
        ' as yyyyMMdd joined to SUB_FOLDERNAME Tender. Its expected message has two spaces after
        ' the colon.
        Dim client = Root & "\1. Client Submission\Structural\" & Today.ToString("yyyyMMdd") & "_Tender\"
        Assert.Equal({"CAD Assist:  Dwg recorded as well as PDF submitted in """ & client}, messages)
        ' The new pair takes the row's revision B; the seeded A pair is moved, not copied, to
        ' STORAGE.
        Assert.Equal({"HB-A101_B.dwg", "HB-A101_B.pdf"}, Directory.GetFiles(LastRev).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Assert.Equal({"HB-A101_A.dwg", "HB-A101_A.pdf"}, Directory.GetFiles(Storage).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Assert.StartsWith("%PDF", File.ReadAllText(Path.Combine(Root, "1. Client Submission", "Structural", Today.ToString("yyyyMMdd") & "_Tender", "HB-A101_B.pdf")))

        Dim copy = Path.Combine(LastRev, "HB-A101_B.dwg")
        ' The issued copy is read-only and has revision B, while the working drawing keeps WIP.
        Assert.True(New FileInfo(copy).IsReadOnly)
        Assert.Equal("B", TitleBlock(copy)("REVISION"))
        Assert.Equal("WIP", TitleBlock(dwg)("REVISION"))
        Dim issued = ReadDrawing(copy)
        ' Every xref is bound in the issued copy. The working drawing still has both main xrefs,
        ' and only the M- names are compared there.
        Assert.Empty(Xrefs(issued))
        Assert.Equal({"M-PLAN", "M-GRID"}, Xrefs(ReadDrawing(dwg)).Where(Function(n) n.StartsWith("M-")))
        ' RevCloudA is switched off in the copy issued as B, while RevCloudB stays on.
        Assert.True(LayerIsOff(issued, "RevCloudA"))
        Assert.False(LayerIsOff(issued, "RevCloudB"))
    End Sub

    <Fact>
    Public Sub CAFillMult_fills_each_chosen_presentation_drawing_and_skips_the_others()
        ' M-PLAN lacks the P- prefix, so the job refuses it between two presentation drawings, and
        ' the success count is 2.
        Dim dwgs = {"P-A101.dwg", "M-PLAN.dwg", "P-A102.dwg"}.Select(Function(n) Path.Combine(Work, n)).ToArray()
        Dim ca = Plugin()
        ' "Yes" answers the close question, so every processed drawing is closed afterwards, as
        ' the DoesNotContain assert checks.
        Dim messages = WithDialogs(Sub() ca.fill_mult_dwg_task(), Answer(Nothing, dwgs), {"Yes"})

        Assert.Equal({"CAD Assist: Do you want to close Dwgs after filling up of Title Block?",
                      "CAD Assist: " & dwgs(1) & " is not a Presentation Dwg." & vbLf & "Please select proper dwgs." & vbLf & "Moving to Next Dwg.",
                      "CAD Assist: Signature for SIGN_DRAWN : KL not available. Please check.",
                      "CAD Assist: Successfully filled title block of 2 number of Dwgs."}, messages)
        Assert.DoesNotContain(CoreApp.DocumentManager.Cast(Of Document)(), Function(d) d.Name.StartsWith(Root))
        Assert.Equal("Ground floor plan", TitleBlock(dwgs(0))("TITLE"))
        Assert.Equal("First floor plan", TitleBlock(dwgs(2))("TITLE"))
        Assert.Equal("", TitleBlock(dwgs(2))("SIGN_DRAWN"))
    End Sub

    <Fact>
    Public Sub CARecordMult_records_each_chosen_drawing_with_its_PDF()
        Dim dwgs = {"P-A101.dwg", "P-A102.dwg"}.Select(Function(n) Path.Combine(Work, n)).ToArray()
        Dim ca = Plugin()
        ' With no answers given, each message box is answered OK.
        Dim messages = WithDialogs(Sub() ca.record_mult_dwg_task(), Answer(Nothing, dwgs))

        Assert.Equal({"CAD Assist: Signature for SIGN_DRAWN : KL not available. Please check.",
                      "CAD Assist: Successfully recorded 2 number of Dwgs & also saved in Submission Folder."}, messages)
        Assert.DoesNotContain(CoreApp.DocumentManager.Cast(Of Document)(), Function(d) d.Name.StartsWith(Root))
        Assert.Equal({"HB-A101_B.dwg", "HB-A101_B.pdf", "HB-A102_A.dwg", "HB-A102_A.pdf"}, Directory.GetFiles(LastRev).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        ' A102 had no earlier issue, so STORAGE gains only A101's revision A pair.
        Assert.Equal({"HB-A101_A.dwg", "HB-A101_A.pdf"}, Directory.GetFiles(Storage).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Assert.Equal({"HB-A101_B.pdf", "HB-A102_A.pdf"}, Directory.GetFiles(Path.Combine(Root, "1. Client Submission", "Structural", Today.ToString("yyyyMMdd") & "_Tender")).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Assert.Equal("A", TitleBlock(Path.Combine(LastRev, "HB-A102_A.dwg"))("REVISION"))
        Assert.Equal("First floor plan", TitleBlock(dwgs(1))("TITLE"))
    End Sub

    <Fact>
    Public Sub CALayoutUpdate_replaces_the_layout_xref_and_title_block_by_those_of_the_serial_typed()
        Dim dwg = Path.Combine(Work, "P-A101.dwg")
        Dim ca = Plugin(dwg)
        ' Serial "2" selects LY-A1-02 and TB-A1-02. The success message is the only box.
        Dim messages = WithDialogs(Sub() ca.update_layout_titleblock_task(), Answer("2"))
        Assert.Equal({"CAD Assist: Successfully updated Layout and Title block of current Dwg."}, messages)
        DirectCast(CoreApp.DocumentManager.MdiActiveDocument.GetAcadDocument(), AutoCAD.AcadDocument).Save()
        CloseProjectDrawings()

        Dim db = ReadDrawing(dwg)
        Assert.Equal({"LY-A1-02", "M-GRID", "M-PLAN"}, Xrefs(db).OrderBy(Function(n) n))
        ' After the update, the title-block reference name carries the .dwg extension.
        Assert.All(LayoutReferences(db).Where(Function(b) b.Name.StartsWith("TB")), Sub(b) Assert.Equal("TB-A1-02.dwg", b.Name))
        ' The new title block is filled again from the row.
        Assert.Equal("HB-A101", TitleBlock(dwg)("DRAWING_NO"))
    End Sub

    <Fact>
    Public Sub CAMLayoutUpdate_updates_and_fills_each_chosen_drawing()
        Dim dwgs = {"P-A101.dwg", "P-A102.dwg"}.Select(Function(n) Path.Combine(Work, n)).ToArray()
        Dim ca = Plugin()
        ' "2" answers the serial prompt, the file dialog gets both drawings, and "Yes" answers the
        ' close question.
        Dim messages = WithDialogs(Sub() ca.update_mult_layout_titleblock_task(), Answer("2", dwgs), {"Yes"})

        Assert.Equal({"CAD Assist: Do you want to close Dwgs after updating their Layout and Title Blocks?",
                      "CAD Assist: Signature for SIGN_DRAWN : KL not available. Please check.",
                      "CAD Assist: Successfully updated Layout and Title block of 2 number of Dwgs."}, messages)
        For Each dwg In dwgs
            Assert.Contains("LY-A1-02", Xrefs(ReadDrawing(dwg)))
        Next
        Assert.Equal("HB-A102", TitleBlock(dwgs(1))("DRAWING_NO"))
    End Sub

    ''' <summary>
    ''' Runs the custom record on P-A101 and ticks the xrefs named in its form; the OK click comes
    ''' after the form is handed over, so that the message boxes of the recording are answered too.
    ''' </summary>
    Private Function RecordCustom(listed As List(Of String), ParamArray ticked As String()) As List(Of String)
        ' Always works on P-A101 in WORKDIR, so the LASTREV and STORAGE checks after it concern
        ' A101's files.
        Dim ca = Plugin(Path.Combine(Work, "P-A101.dwg"))
        Dim messages = WithDialogs(Sub() ca.record_custom_dwg_task(),
                                   Sub(form)
                                       Dim xrefs = Find(Of CheckedListBox)(form, "ListofXRefs")
                                       ' listed keeps the form's item order, so IndexOf maps each
                                       ' name to its row. A name not listed gives -1 and
                                       ' SetItemChecked throws.
                                       listed.AddRange(xrefs.Items.Cast(Of String)())
                                       For Each name In ticked
                                           xrefs.SetItemChecked(listed.IndexOf(name), True)
                                       Next
                                       form.BeginInvoke(Sub() ClickOK(form))
                                   End Sub)
        CloseProjectDrawings()
        Return messages
    End Function

    <Fact>
    Public Sub CARecordCustom_binds_only_the_xrefs_ticked_in_the_form()
        Dim listed As New List(Of String)
        ' Ticking only M-GRID means that xref alone is bound; M-PLAN stays an xref in the issued
        ' copy.
        Assert.Empty(RecordCustom(listed, "M-GRID"))

        Assert.Equal({"M-PLAN", "M-GRID"}, listed)
        ' The custom record moves only the dwg: revision A's PDF stays in LASTREV and no B PDF is
        ' made.
        Assert.Equal({"HB-A101_A.pdf", "HB-A101_B.dwg"}, Directory.GetFiles(LastRev).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Assert.Equal({"HB-A101_A.dwg"}, Directory.GetFiles(Storage).Select(AddressOf Path.GetFileName))
        Dim copy = Path.Combine(LastRev, "HB-A101_B.dwg")
        Assert.Equal({"M-PLAN"}, Xrefs(ReadDrawing(copy)))
        Assert.Equal("B", TitleBlock(copy)("REVISION"))
        Assert.True(New FileInfo(copy).IsReadOnly)
    End Sub

    <Fact>
    Public Sub CARecordCustom_with_no_xref_ticked_records_the_copy_with_its_xrefs_kept()
        ' With nothing ticked, the copy is still issued at B and read-only, and both main xrefs
        ' stay unbound.
        Assert.Empty(RecordCustom(New List(Of String)))

        Dim copy = Path.Combine(LastRev, "HB-A101_B.dwg")
        Assert.Equal({"M-PLAN", "M-GRID"}, Xrefs(ReadDrawing(copy)))
        Assert.Equal("B", TitleBlock(copy)("REVISION"))
        Assert.True(New FileInfo(copy).IsReadOnly)
    End Sub

    <Fact>
    Public Sub Drawings_outside_a_project_are_refused()
        ' A fresh root with the same J01\WORKDIR layout but no settings file, so the folder shape
        ' alone does not make a project.
        Dim outside = Path.Combine(NewFolder(), "J01", "WORKDIR", "P-A101.dwg")
        Directory.CreateDirectory(Path.GetDirectoryName(outside))
        File.Copy(Path.Combine(Work, "P-A101.dwg"), outside)
        ' A new unsaved drawing has no folder at all and gets the "not allowed" message rather
        ' than the "not supported" one.
        Dim unsaved = Plugin()
        Assert.Equal({"CAD Assist: This Function is not allowed for this dwg."}, WithDialogs(Sub() unsaved.fill_titleblock_task()))

        Dim ca = Plugin(outside)
        Dim notSupported = "CAD Assist:  This Function is not supported for this dwg file. Select a proper drawing."
        Assert.Equal({notSupported}, WithDialogs(Sub() ca.fill_titleblock_task()))
        Assert.Equal({notSupported}, WithDialogs(Sub() ca.record_dwg_task(), AddressOf ClickOK))
        Assert.Equal({notSupported}, WithDialogs(Sub() ca.record_custom_dwg_task(), AddressOf ClickOK))
        ' The layout update refuses this drawing with the "not allowed" wording, unlike the three
        ' jobs above.
        Assert.Equal({"CAD Assist: This Function is not allowed for this dwg."}, WithDialogs(Sub() ca.update_layout_titleblock_task(), Answer("2")))
        CloseDrawing(CoreApp.DocumentManager.MdiActiveDocument)
        ' The outside copy must still match the original byte for byte, showing that no refused
        ' job wrote to it.
        Assert.Equal(File.ReadAllText(Path.Combine(Work, "P-A101.dwg")), File.ReadAllText(outside))
    End Sub

    <Fact>
    Public Sub CARecordMult_skips_drawings_that_are_open_or_read_only()
        Dim dwgs = {"P-A101.dwg", "P-A102.dwg"}.Select(Function(n) Path.Combine(Work, n)).ToArray()
        ' The first drawing is held open and the second made read-only. Each is then skipped with
        ' its own message, and nothing is recorded.
        OpenDrawing(dwgs(0))
        File.SetAttributes(dwgs(1), FileAttributes.ReadOnly)
        Dim ca = Plugin()
        Dim messages = WithDialogs(Sub() ca.record_mult_dwg_task(), Answer(Nothing, dwgs))
        CloseProjectDrawings()

        Assert.Equal({"CAD Assist: " & dwgs(0) & " is either Open or Read only. Moving to Next Dwg.",
                      "CAD Assist: " & dwgs(1) & " is either Open or Read only. Moving to Next Dwg.",
                      "CAD Assist: No Dwg has been recorded. Please check the selected Files."}, messages)
        ' LASTREV is unchanged, so a skipped drawing moves nothing to STORAGE.
        Assert.Equal({"HB-A101_A.dwg", "HB-A101_A.pdf"}, Directory.GetFiles(LastRev).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub Recording_an_issued_revision_again_overwrites_it_only_when_the_user_agrees()
        Dim dwg = Path.Combine(Work, "P-A101.dwg")
        Dim copy = Path.Combine(LastRev, "HB-A101_B.dwg")
        Dim ca = Plugin(dwg)
        ' The first recording issues revision B, so the runs below meet an existing B.
        WithDialogs(Sub() ca.record_dwg_task(), AddressOf ClickOK)
        Dim issued = File.GetLastWriteTimeUtc(copy)
        Dim prompt = "CAD Assist: HB-A101 : Dwg with same Revision Number already exists. Do you want to overwrite the Drawing?"

        ' "No" to the overwrite prompt leaves the issued copy's write time unchanged.
        Assert.Equal({prompt}, WithDialogs(Sub() ca.record_dwg_task(), AddressOf ClickOK, {"No"}))
        Assert.Equal(issued, File.GetLastWriteTimeUtc(copy))

        ' "Yes" overwrites the copy. The submission PDF left by the first run triggers the second
        ' message, after which the job carries on.
        Dim messages = WithDialogs(Sub() ca.record_dwg_task(), AddressOf ClickOK, {"Yes"})
        CloseProjectDrawings()
        Dim client = Root & "\1. Client Submission\Structural\" & Today.ToString("yyyyMMdd") & "_Tender\"
        Assert.Equal({prompt, "CAD Assist: A PDF with same name already exists in """ & client & """ as in ""LASTREV"" folder. Please Check manually. Continuing with rest of the process."}, messages)
        Assert.NotEqual(issued, File.GetLastWriteTimeUtc(copy))
        Assert.True(New FileInfo(copy).IsReadOnly)
        Assert.Equal({"HB-A101_B.dwg", "HB-A101_B.pdf"}, Directory.GetFiles(LastRev).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub CALayoutUpdate_refuses_a_serial_that_is_no_number_or_has_no_layout_in_SUPPORT()
        Dim dwg = Path.Combine(Work, "P-A101.dwg")
        Dim ca = Plugin(dwg)
        ' "two" is not a number and gets the validation message. "2.5" gets past that check but
        ' ends in the error message.
        Assert.Equal({"CAD Assist: Please provide a valid Serial Number only."}, WithDialogs(Sub() ca.update_layout_titleblock_task(), Answer("two")))
        Assert.StartsWith("CAD Assist: Error encounterd while updating Layout Block And Title Block.", Assert.Single(WithDialogs(Sub() ca.update_layout_titleblock_task(), Answer("2.5"))))
        Assert.Equal({"CAD Assist: Layout Block Not found in SUPPORT Folder with name as:    LYxxx03" & vbCrLf & "Please Check."},
                     WithDialogs(Sub() ca.update_layout_titleblock_task(), Answer("3")))
        ' As the code says, the old layout xref and title block are gone by then.
        Dim db = CoreApp.DocumentManager.MdiActiveDocument.Database
        ' Only the two main xrefs remain after the failed serial 3, and no layout references are
        ' left.
        Assert.Equal({"M-PLAN", "M-GRID"}, Xrefs(db))
        Assert.Empty(LayoutReferences(db))
        CloseProjectDrawings()
    End Sub

    <Fact>
    Public Sub CAMLayoutUpdate_skips_a_drawing_that_fails_to_open_and_a_cancel_ends_the_batch()
        ' The corrupt file fails to open. With the close question and a message for the bad file,
        ' there are three boxes, and the count of updated drawings is 1.
        Dim dwgs = {"P-Bad.dwg", "P-A101.dwg"}.Select(Function(n) Path.Combine(Work, n)).ToArray()
        File.WriteAllText(dwgs(0), "corrupt")
        Dim ca = Plugin()
        Dim messages = WithDialogs(Sub() ca.update_mult_layout_titleblock_task(), Answer("2", dwgs), {"Yes"})
        Assert.Equal(3, messages.Count)
        Assert.Equal("CAD Assist: Successfully updated Layout and Title block of 1 number of Dwgs.", messages(2))
        Assert.Contains("LY-A1-02", Xrefs(ReadDrawing(dwgs(1))))
        ' Types the serial at the serial prompt and presses Cancel on any other form, such as the
        ' file dialog.
        Dim cancel As Action(Of Form) = Sub(form) If form.Text = "Serial Number Required" Then Answer("2")(form) Else Button(form, "Cancel").PerformClick()
        ' Cancelled at the close question, then at the file choice.
        WithDialogs(Sub() ca.update_mult_layout_titleblock_task(), Answer("2", dwgs), {"Cancel"})
        ' After a cancel, the saved batch setting is false and the plug-in's batch field reads
        ' "False".
        Assert.False(Global.Cad_Assist.My.MySettings.Default.Mult_Record_Process)
        Assert.Equal("False", GetField(ca, "mult_recording"))
        WithDialogs(Sub() ca.update_mult_layout_titleblock_task(), cancel)
        Assert.False(Global.Cad_Assist.My.MySettings.Default.Mult_Record_Process)
        Assert.Equal("False", GetField(ca, "mult_recording"))
    End Sub

    <Fact>
    Public Sub Overwriting_a_revision_keeps_the_older_revision_in_STORAGE()
        ' An older B dwg already sits in STORAGE. After overwriting, it is still there beside the
        ' moved A pair.
        File.WriteAllText(Path.Combine(Storage, "HB-A101_B.dwg"), "")
        Dim ca = Plugin(Path.Combine(Work, "P-A101.dwg"))
        WithDialogs(Sub() ca.record_dwg_task(), AddressOf ClickOK, {"Yes"})
        CloseProjectDrawings()

        Assert.Equal({"HB-A101_A.dwg", "HB-A101_A.pdf", "HB-A101_B.dwg"}, Directory.GetFiles(Storage).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub Recording_leaves_alone_a_drawing_whose_number_begins_with_the_recorded_one()
        For Each ext In {".dwg", ".pdf"}
            ' Renaming the seeded revision to HB-A1010 gives a drawing number that begins with
            ' HB-A101.
            File.Move(Path.Combine(LastRev, "HB-A101_A" & ext), Path.Combine(LastRev, "HB-A1010_A" & ext))
        Next
        ' Issues B first, so the record below meets an existing B and "Yes" lets it overwrite.
        RecordCustom(New List(Of String))
        Dim ca = Plugin(Path.Combine(Work, "P-A101.dwg"))
        WithDialogs(Sub() ca.record_dwg_task(), AddressOf ClickOK, {"Yes"})
        CloseProjectDrawings()

        Assert.Equal({"HB-A101_B.dwg", "HB-A101_B.pdf", "HB-A1010_A.dwg", "HB-A1010_A.pdf"}, Directory.GetFiles(LastRev).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        ' STORAGE stays empty: the HB-A1010 files, whose names merely begin with the recorded
        ' number, are left in LASTREV.
        Assert.Empty(Directory.GetFiles(Storage))
    End Sub

    <Fact>
    Public Sub SetAttributeValue_runs_through_drawings_with_more_than_101_signature_tags()
        Dim doc = OpenDrawing(Path.Combine(Work, "P-A101.dwg"))
        ' Each insertion adds another title block with its own SIGN_DRAWN attribute. With the
        ' original, that makes 102.
        For i = 1 To 101
            InsertTitleBlock(doc.Database, Path.Combine(Support, "TB-A1-01.dwg"))
        Next
        Dim ca As New Cad_Assistor()
        ' The fields below are set after Every_click_start, giving SetAttributeValue an open
        ' workbook, the job sheet name and SNo without a full task run.
        ca.Every_click_start()
        Dim xl As New Excel.Application()
        ' Opened read-only, so the test does not lock or change the workbook on disk.
        xl.Workbooks.Open(Path.Combine(Support, "Support.xlsx"), [ReadOnly]:=True)
        SetField(ca, "oXl", xl)
        SetField(ca, "job_support_found", True)
        SetField(ca, "job_support_tab", "J01 Drawings")
        SetField(ca, "SNo", 2)
        ca.SetAttributeValue()

        Dim titleBlocks = LayoutReferences(doc.Database).Where(Function(b) b.Name.StartsWith("TB")).ToList()
        CloseProjectDrawings()
        ' All 102 title blocks are still there after SetAttributeValue has run through them.
        Assert.Equal(102, titleBlocks.Count)
    End Sub

    <Fact>
    Public Sub Batch_jobs_end_the_batch_when_the_user_cancels_or_a_drawing_fails_to_open()
        Dim bad = Path.Combine(Work, "P-BAD.dwg")
        File.WriteAllText(bad, "not a drawing")
        Dim ca = Plugin()
        ' Accepts the PlotPDF form, so the record batch reaches its file dialog, and presses
        ' Cancel on every other form.
        Dim cancel As Action(Of Form) = Sub(form) If TypeOf form Is PlotPDF Then ClickOK(form) Else Button(form, "Cancel").PerformClick()
        ' Checks that a batch has fully ended: the batch field reads "False", plot_or_not is false
        ' and the saved setting is false.
        Dim ended = Sub()
                        Assert.Equal("False", GetField(ca, "mult_recording"))
                        Assert.False(CBool(GetField(ca, "plot_or_not")))
                        Assert.False(Global.Cad_Assist.My.MySettings.Default.Mult_Record_Process)
                    End Sub
        ' Cancelled at the file dialog of the fill batch.
        WithDialogs(Sub() ca.fill_mult_dwg_task(), cancel)
        ended()
        ' Cancelled at the close question, with the bad file chosen.
        WithDialogs(Sub() ca.fill_mult_dwg_task(), Answer(Nothing, bad), {"Cancel"})
        ended()
        WithDialogs(Sub() ca.record_mult_dwg_task(), cancel)
        ended()
        ' With "Yes", the bad file still gives two boxes: the close question and one for the file
        ' that failed.
        Assert.Equal(2, WithDialogs(Sub() ca.fill_mult_dwg_task(), Answer(Nothing, bad), {"Yes"}).Count)
        ended()
        Assert.Single(WithDialogs(Sub() ca.record_mult_dwg_task(), Answer(Nothing, bad)))
        ended()
    End Sub

    <Fact>
    Public Sub A_job_folder_name_of_other_than_three_characters_finds_its_sheet()
        ' A four-character job folder; the sheet must then be named "J001 Drawings".
        Dim job = Path.Combine(Root, "J001")
        For Each folder In {"WORKDIR", "LASTREV", "STORAGE"}
            Directory.CreateDirectory(Path.Combine(job, folder))
        Next
        For Each name In {"P-A101", "M-PLAN", "M-GRID"}
            File.Copy(Path.Combine(Work, name & ".dwg"), Path.Combine(job, "WORKDIR", name & ".dwg"))
        Next
        Dim xl As New Excel.Application()
        Dim given = xl.Workbooks.Open(Path.Combine(Support, "Support.xlsx"))
        Dim book = xl.Workbooks.Add()
        book.Sheets(1).Name = "J001 Drawings"
        ' Rows 1 to 4 and columns 2 to 9 (Tags.Length + 1) cover the header, the empty row 2 and
        ' both data rows.
        For r = 1 To 4
            For c = 2 To Tags.Length + 1
                book.Sheets(1).Cells(r, c).Value = given.Sheets(1).Cells(r, c).Value
            Next
        Next
        given.Close()
        ' The old workbook is deleted first, so the new one saves under the same path.
        File.Delete(Path.Combine(Support, "Support.xlsx"))
        book.SaveAs(Path.Combine(Support, "Support.xlsx"))
        book.Close()

        Dim ca = Plugin(Path.Combine(job, "WORKDIR", "P-A101.dwg"))
        Assert.Empty(WithDialogs(Sub() ca.fill_titleblock_task()))
        ' The custom form only gets its OK click, queued so the message handling goes on; the
        ' empty list means no message box appeared.
        Assert.Empty(WithDialogs(Sub() ca.record_custom_dwg_task(), Sub(form) form.BeginInvoke(Sub() ClickOK(form))))
        CloseProjectDrawings()
        Assert.Equal("B", TitleBlock(Path.Combine(job, "LASTREV", "HB-A101_B.dwg"))("REVISION"))
    End Sub

    <Fact>
    Public Sub New_Pres_Dwg_attaches_the_XREF_it_is_given()
        Dim doc = OpenDrawing(Path.Combine(Work, "P-A101.dwg"))
        Dim ca As New Cad_Assistor()
        ca.Every_click_start()
        ' The layout xref name is passed to New_Pres_Dwg on the open presentation drawing.
        ca.New_Pres_Dwg("LY-A1-02.dwg")
        Dim names = Xrefs(doc.Database)
        CloseProjectDrawings()
        ' The xref names are read before closing, since the document's database is gone after
        ' that.
        Assert.Contains("LY-A1-02", names)
    End Sub

End Class
