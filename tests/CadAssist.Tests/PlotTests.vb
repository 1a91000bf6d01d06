Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Cad_Assist
Imports Cad_Assist.Cad_Assist
Imports CAD_Assist_Common_Library

''' <summary>
''' The plot jobs: the PlotPDF form and its presets file, plotting drawings to PDF and submitting
''' the PDFs internally. Each works behind its command's licence check.
''' </summary>
Public Class PlotTests
    Implements IDisposable

    ''' <summary>
    ''' These are the paper size names the tests choose from the plotter's list. A3 is the starting
    ''' choice set in the constructor, and the edit step of the presets test changes A3_Mono to A2.
    ''' </summary>
    Const A2 = "ISO_full_bleed_A2_(420.00_x_594.00_MM)"
    Const A3 = "ISO_full_bleed_A3_(297.00_x_420.00_MM)"

    ''' <summary>
    ''' The plugin under test. Its commands are called directly as methods, so each one runs against
    ''' the drawing and settings the test has just set up.
    ''' </summary>
    Private ReadOnly plugin As Cad_Assistor
    ''' <summary>
    ''' This value is read when the instance is created, before the constructor points the variable
    ''' at the test's folder. Dispose can then put back what the process had, including no value.
    ''' </summary>
    Private ReadOnly oldConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    ''' <summary>The user's application data folder for this test (Mono reads XDG_CONFIG_HOME for it).</summary>
    Private ReadOnly appData As String = NewFolder()
    ''' <summary>
    ''' The presets JSON that the PlotPDF form reads and writes. It is set in the constructor
    ''' because its path needs Company_name, which is only filled after the plugin is created.
    ''' </summary>
    Private ReadOnly presetsFile As String

    Public Sub New()
        ' The variable is set before the plugin and any form exist, so the application data folder
        ' they use is this test's fresh folder. Tests never share a presets file.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        NewDrawing()
        plugin = New Cad_Assistor()
        ' As Initialize does.
        CA_Common_Functions.CADAssist_name = CStr(GetField(plugin, "CADAssist_name"))
        CA_Common_Functions.Company_name = CStr(GetField(plugin, "Company_name"))
        presetsFile = Path.Combine(appData, CA_Common_Functions.Company_name, "Plot Settings.json")
        ' The last choice of PlotPDF: A3, monochrome, no lineweights.
        With Settings
            ' An empty previous setting means no preset starts selected. The empty paper size test
            ' relies on this when it checks the value is still empty after a cancelled dialog.
            .PLot_Previous_Setting = ""
            .Plot_PaperSize = A3
            .Plot_CTBFile = "monochrome.ctb"
            .Plot_Set_ScaleLineweights = False
            .Plot_Set_PlotObjectLineweights = False
            .Plot_Set_PlotTransparency = False
        End With
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose after each test on that test's own instance, so the environment and the
    ''' shared settings are reset between tests.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", oldConfigHome)
        ' Other tests' plot jobs start from PlotPDF's defaults, whatever a test here left.
        Settings.Plot_PaperSize = ""
        Settings.Plot_CTBFile = ""
    End Sub

    ''' <summary>
    ''' A shorthand for the plugin's application settings. This one object is shared by the whole
    ''' process, which is why the constructor and Dispose reset the plot fields around every test.
    ''' </summary>
    Private Shared ReadOnly Property Settings As Global.Cad_Assist.My.MySettings
        Get
            Return Global.Cad_Assist.My.MySettings.Default
        End Get
    End Property

    <Fact>
    Public Sub Plot_settings_lists_the_plotter_and_creates_the_presets_file_and_OK_keeps_the_chosen_preset()
        ' The handler fills these arrays while the form is open. The asserts run only after
        ' WithDialogs returns.
        Dim papers As String() = Nothing, styles As String() = Nothing, presets As String() = Nothing
        Dim messages = WithDialogs(Sub() plugin.plot_pdf_settings_task(),
                                   Sub(form)
                                       papers = Find(Of ComboBox)(form, "cmbPaperSize").Items.Cast(Of String)().ToArray()
                                       styles = Find(Of ComboBox)(form, "cmbPlotStyleTable").Items.Cast(Of String)().ToArray()
                                       presets = Find(Of ComboBox)(form, "cmbPreviousSettings").Items.Cast(Of String)().ToArray()
                                       ' Choosing the preset and pressing OK must copy all of it
                                       ' into the settings: A0 paper, acad.ctb and all three
                                       ' flags. This replaces the A3 monochrome state that the
                                       ' constructor set.
                                       Find(Of ComboBox)(form, "cmbPreviousSettings").SelectedItem = "Template_A0_BNW"
                                       Find(Of Button)(form, "btnOK").PerformClick()
                                   End Sub)
        Assert.Empty(messages)
        Assert.Equal(5, papers.Length)
        Assert.Contains(A3, papers)
        Assert.Contains("monochrome.ctb", styles)
        ' The appData folder starts empty, so the list holds only the one preset written to the
        ' new presets file, followed by the "New.." entry.
        Assert.Equal({"Template_A0_BNW", "New.."}, presets)
        ' The presets file did not exist before the command ran, so finding the preset's name in
        ' it shows the form created the file.
        Assert.Contains("""settingName"": ""Template_A0_BNW""", File.ReadAllText(presetsFile))
        Assert.Equal("Template_A0_BNW", Settings.PLot_Previous_Setting)
        Assert.Equal("ISO_full_bleed_A0_(841.00_x_1189.00_MM)", Settings.Plot_PaperSize)
        Assert.Equal("acad.ctb", Settings.Plot_CTBFile)
        Assert.True(Settings.Plot_Set_ScaleLineweights AndAlso Settings.Plot_Set_PlotObjectLineweights AndAlso Settings.Plot_Set_PlotTransparency)
    End Sub

    ''' <summary>
    ''' The form's buttons open message boxes and file dialogs, and the answers list gives their
    ''' answers in order: OK to added, OK to updated, Yes to the delete question, OK to deleted, No
    ''' to the import overwrite, OK to the import count and OK to exported.
    ''' </summary>
    <Fact>
    Public Sub Presets_are_added_updated_deleted_imported_and_exported_in_the_presets_file()
        ' The import file holds two presets. A3_Mono clashes with the preset added earlier, and
        ' the No answer declines it, so only A1_Grey is imported. This gives the count of 1 and
        ' keeps A3_Mono at its edited A2 size.
        Dim import = Path.Combine(NewFolder(), "import.json")
        File.WriteAllText(import, "{""plotSettings"":[{""settingName"":""A3_Mono"",""paperSize"":""" & A3 & """,""plotStyleTable"":""acad.ctb""}," &
                          "{""settingName"":""A1_Grey"",""paperSize"":""ISO_full_bleed_A1_(594.00_x_841.00_MM)"",""plotStyleTable"":""Grayscale.ctb""}]}")
        Dim export = Path.Combine(NewFolder(), "export.json")
        ' The import dialog opens before the export dialog, so each file dialog the handler meets
        ' takes the next path from the queue.
        Dim files As New Queue(Of String)({import, export})
        Dim messages = WithDialogs(
            Sub() plugin.plot_pdf_settings_task(),
            Sub(form)
                ' The handler runs for every form shown, both the PlotPDF form and each file
                ' dialog. Any form that is not PlotPDF is treated as a file dialog.
                If Not TypeOf form Is PlotPDF Then
                    PickFiles(form, files.Dequeue())
                    Return
                End If
                ' After the tick that hands over the form, so that the message boxes the buttons open are answered.
                form.BeginInvoke(New Action(
                    Sub()
                        Dim name = Find(Of ComboBox)(form, "cmbPreviousSettings")
                        ' Typing a new name into the editable list and pressing Add/Edit creates
                        ' A3_Mono with A3 paper and monochrome.ctb.
                        name.Text = "A3_Mono"
                        Find(Of ComboBox)(form, "cmbPaperSize").SelectedItem = A3
                        Find(Of ComboBox)(form, "cmbPlotStyleTable").SelectedItem = "monochrome.ctb"
                        Find(Of Button)(form, "ButtonAddEdit").PerformClick()
                        ' With the saved preset selected and editing ticked, the second Add/Edit
                        ' updates the preset instead of adding one. Its paper size becomes A2
                        ' while the style table stays monochrome.ctb.
                        name.SelectedItem = "A3_Mono"
                        Find(Of CheckBox)(form, "CheckBox_EditSettings").Checked = True
                        Find(Of ComboBox)(form, "cmbPaperSize").SelectedItem = A2
                        Find(Of Button)(form, "ButtonAddEdit").PerformClick()
                        ' Deleting the bundled preset leaves only A3_Mono, and the import then
                        ' appends A1_Grey after it. This gives the order checked below.
                        name.SelectedItem = "Template_A0_BNW"
                        Find(Of Button)(form, "ButtonDelete").PerformClick()
                        Find(Of Button)(form, "ButtonImport").PerformClick()
                        Find(Of Button)(form, "ButtonExport").PerformClick()
                        ' Each button has already written the presets file, so cancelling the form
                        ' leaves those changes for the asserts to read.
                        Find(Of Button)(form, "btnCancel").PerformClick()
                    End Sub))
            End Sub,
            {"OK", "OK", "Yes", "OK", "No", "OK", "OK"})
        Assert.Equal({"CAD Assist: New plot setting 'A3_Mono' added successfully.",
                      "CAD Assist: Plot setting 'A3_Mono' updated successfully.",
                      "CAD Assist: Are you sure you want to delete the plot setting 'Template_A0_BNW'?",
                      "CAD Assist: Plot setting 'Template_A0_BNW' deleted successfully.",
                      "CAD Assist: Setting 'A3_Mono' already exists. Overwrite?",
                      "CAD Assist: 1 setting(s) imported successfully.",
                      "CAD Assist: Plot settings exported successfully to:" & vbCrLf & export}, messages)
        ' The file is read back with the plugin's own data types, so the test checks the saved
        ' JSON shape as well as the messages.
        Dim saved = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PlotSettingsData)(File.ReadAllText(presetsFile)).plotSettings
        Assert.Equal({"A3_Mono", "A1_Grey"}, saved.Select(Function(s) s.settingName))
        Assert.Equal(A2, saved(0).paperSize)
        Assert.Equal("monochrome.ctb", saved(0).plotStyleTable)
        ' The export writes exactly the presets file's content, so the two texts must be equal.
        Assert.Equal(File.ReadAllText(presetsFile), File.ReadAllText(export))
    End Sub

    <Fact>
    Public Sub An_empty_paper_size_or_plot_style_table_gives_a_message_keeps_the_settings_and_stops_the_job()
        ' Values that the plotter does not offer leave the lists without a choice.
        Settings.Plot_PaperSize = "Letter_(8.50_x_11.00_Inches)"
        ' As above, after the tick that hands over the form.
        Dim ok As Action(Of Form) = Sub(form) form.BeginInvoke(New Action(Sub() Find(Of Button)(form, "btnOK").PerformClick()))
        Dim result As DialogResult
        ' The form cannot match Letter to an item in its list, so OK reports the missing paper
        ' size and the dialog returns Cancel.
        Assert.Equal({"CAD Assist: Please select Paper Size."}, WithDialogs(Sub() result = New PlotPDF().ShowDialog(), ok))
        Assert.Equal(DialogResult.Cancel, result)
        Dim root = NewProject(True, "A101")
        Dim sheet = Path.Combine(root, "J01", "WORKDIR", "P-A101.dwg")
        OpenDrawing(sheet)
        ' The same check guards the submit command. With no paper size chosen, neither the PDF
        ' beside the sheet nor the submission folder is created.
        Assert.Equal({"CAD Assist: Please select Paper Size."}, WithDialogs(Sub() plugin.submit_pdf_internally_task(), ok))
        Assert.False(File.Exists(Path.ChangeExtension(sheet, ".pdf")))
        Assert.False(Directory.Exists(SubmissionFolder(root)))
        ' With a valid paper size but a style table the list lacks, the message moves to the style
        ' table. The stored values stay as they were: missing.ctb remains and no preset name is
        ' written.
        Settings.Plot_PaperSize = A3
        Settings.Plot_CTBFile = "missing.ctb"
        Assert.Equal({"CAD Assist: Please select Plot Style Table."}, WithDialogs(Sub() result = New PlotPDF().ShowDialog(), ok))
        Assert.Equal(DialogResult.Cancel, result)
        Assert.Equal("missing.ctb", Settings.Plot_CTBFile)
        Assert.Equal("", Settings.PLot_Previous_Setting)
    End Sub

    <Fact>
    Public Sub Plot_pdf_fills_and_plots_the_current_drawing_beside_it_without_overwriting_an_earlier_pdf()
        Dim root = NewProject(True, "A101")
        Dim sheet = Path.Combine(root, "J01", "WORKDIR", "P-A101.dwg")
        Dim doc = OpenDrawing(sheet)
        ' The plot fills the title block from support row A101 and writes the PDF beside the
        ' drawing.
        Assert.Empty(WithDialogs(Sub() plugin.plot_pdf_task()))
        Assert.Equal("Title A101", TitleBlock(doc.Database)("TITLE"))
        Dim pdf = File.ReadAllText(Path.ChangeExtension(sheet, ".pdf"))
        Assert.StartsWith("%PDF-1.4", pdf)
        Assert.Contains("(P-A101.dwg - Layout1) Tj", pdf)
        ' 1190.55 by 841.89 points is A3 landscape. For example, 420 mm × 72 / 25.4 = 1190.55 and
        ' 297 mm gives 841.89, which matches the A3 setting from the constructor.
        Assert.Contains("/MediaBox [0 0 1190.55 841.89]", pdf)
        ' The second run finds P-A101.pdf already there, so it writes P-A101_New.pdf and leaves
        ' the first file alone.
        Assert.Empty(WithDialogs(Sub() plugin.plot_pdf_task()))
        Assert.True(File.Exists(Path.Combine(root, "J01", "WORKDIR", "P-A101_New.pdf")))

        ' A LASTREV drawing has no title block to fill, but is plotted.
        Dim lastrev = Path.Combine(root, "J01", "LASTREV", "S-A101_B.dwg")
        SaveSheet(lastrev)
        OpenDrawing(lastrev)
        ' The expected text keeps the double space after the colon exactly as the plugin writes
        ' it.
        Assert.Equal({"CAD Assist:  This Function is not supported for this dwg file. Select a proper drawing."}, WithDialogs(Sub() plugin.plot_pdf_task()))
        Assert.True(File.Exists(Path.ChangeExtension(lastrev, ".pdf")))
    End Sub

    <Fact>
    Public Sub Plot_pdf_mult_plots_and_saves_each_presentation_drawing_chosen_and_counts_them()
        ' X-Base has the main drawing prefix X- from the project settings rather than the
        ' presentation prefix P-. The batch reports it and moves on, so the count is 2.
        Dim root = NewProject(True, "A101", "A102")
        Dim folder = Path.Combine(root, "J01", "WORKDIR")
        SaveSheet(Path.Combine(folder, "X-Base.dwg"))
        ' A new current drawing makes the batch open each chosen file itself instead of reusing
        ' the last sheet.
        NewDrawing()
        Dim messages = WithDialogs(Sub() plugin.plot_pdf_mult_task(),
                                   Sub(form) PickFiles(form, {"P-A101.dwg", "P-A102.dwg", "X-Base.dwg"}.Select(Function(f) Path.Combine(folder, f)).ToArray()))
        Assert.Equal({"CAD Assist: " & Path.Combine(folder, "X-Base.dwg") & " is not a Presentation Dwg." & vbLf & "Please select proper dwgs." & vbLf & "Moving to Next Dwg.",
                      "CAD Assist: Successfully plotted 2 number of Dwgs."}, messages)
        Assert.True(File.Exists(Path.Combine(folder, "P-A101.pdf")))
        Assert.True(File.Exists(Path.Combine(folder, "P-A102.pdf")))
        Assert.False(File.Exists(Path.Combine(folder, "X-Base.pdf")))
        ' The filled title block was saved into the file on disk, which is read here without
        ' opening it in the editor.
        Assert.Equal("Title A102", TitleBlock(ReadDrawing(Path.Combine(folder, "P-A102.dwg")))("TITLE"))
    End Sub

    <Fact>
    Public Sub Submit_pdf_internally_moves_the_pdf_to_the_submission_folder_of_the_support_file_or_says_it_was_bypassed()
        ' In the submit command the PlotPDF form is the settings step. OK accepts the settings as
        ' the constructor left them.
        Dim ok As Action(Of Form) = Sub(form) Find(Of Button)(form, "btnOK").PerformClick()
        Dim root = NewProject(True, "A101")
        Dim sheet = Path.Combine(root, "J01", "WORKDIR", "P-A101.dwg")
        OpenDrawing(sheet)
        ' Cancelling the form stops the submit with no message and no PDF.
        Assert.Empty(WithDialogs(Sub() plugin.submit_pdf_internally_task(), Sub(form) Find(Of Button)(form, "btnCancel").PerformClick()))
        Assert.False(File.Exists(Path.ChangeExtension(sheet, ".pdf")))

        Dim folder = SubmissionFolder(root)
        ' Both sides replace forward slashes with backslashes, so the comparison holds whichever
        ' separator Path.Combine used on this platform.
        Assert.Equal({"CAD Assist: PDF succesfully submitted in """ & folder.Replace("/", "\")}, WithDialogs(Sub() plugin.submit_pdf_internally_task(), ok).Select(Function(m) m.Replace("/", "\")))
        ' Submitting moves the PDF. None remains beside the sheet, and the copy in the submission
        ' folder carries the plotted layout name.
        Assert.False(File.Exists(Path.ChangeExtension(sheet, ".pdf")))
        Assert.Contains("(P-A101.dwg - Layout1) Tj", File.ReadAllText(Path.Combine(folder, "P-A101.pdf")))

        ' Without the markers in E1-G1, the support sheet gives no submission folder. The plugin
        ' plots in place and reports that the submission was bypassed.
        root = NewProject(False, "A101")
        sheet = Path.Combine(root, "J01", "WORKDIR", "P-A101.dwg")
        OpenDrawing(sheet)
        Assert.Equal({"CAD Assist: Due to non-availability of Submission Directory Details in Support File, Internal Submission Process has been bypassed. However, PDF has been plotted & saved in the Same folder as file location."},
                     WithDialogs(Sub() plugin.submit_pdf_internally_task(), ok))
        Assert.True(File.Exists(Path.ChangeExtension(sheet, ".pdf")))
    End Sub

    <Fact>
    Public Sub Submit_pdf_mult_internally_submits_each_drawing_chosen_and_counts_them()
        Dim root = NewProject(True, "A101", "A102")
        Dim folder = Path.Combine(root, "J01", "WORKDIR")
        NewDrawing()
        Dim messages = WithDialogs(Sub() plugin.submit_pdf_mult_internally_task(),
                                   Sub(form)
                                       ' The settings form shows once for the whole batch. The
                                       ' file dialog then receives both sheets.
                                       If TypeOf form Is PlotPDF Then
                                           Find(Of Button)(form, "btnOK").PerformClick()
                                       Else
                                           PickFiles(form, Path.Combine(folder, "P-A101.dwg"), Path.Combine(folder, "P-A102.dwg"))
                                       End If
                                   End Sub)
        ' One submitted message appears per drawing, followed by the count.
        Assert.Equal(3, messages.Count)
        Assert.All(messages.Take(2), Sub(m) Assert.StartsWith("CAD Assist: PDF succesfully submitted in ", m))
        Assert.Equal("CAD Assist: Successfully submitted 2 number of Dwgs internally.", messages(2))
        Assert.True(File.Exists(Path.Combine(SubmissionFolder(root), "P-A101.pdf")))
        Assert.True(File.Exists(Path.Combine(SubmissionFolder(root), "P-A102.pdf")))
        ' The batch flag must be off again once the batch has finished.
        Assert.False(Settings.Mult_Record_Process)
    End Sub

    <Fact>
    Public Sub Importing_a_file_that_is_not_plot_settings_json_gives_a_message()
        Dim import = Path.Combine(NewFolder(), "import.json")
        File.WriteAllText(import, "not json")
        ' Any exception from the import button is caught inside the form's call and kept here. The
        ' test can then assert that none happened.
        Dim failure As Exception = Nothing
        Dim messages = WithDialogs(
            Sub() plugin.plot_pdf_settings_task(),
            Sub(form)
                If Not TypeOf form Is PlotPDF Then
                    PickFiles(form, import)
                    Return
                End If
                form.BeginInvoke(New Action(
                    Sub()
                        Try
                            Find(Of Button)(form, "ButtonImport").PerformClick()
                        Catch ex As Exception
                            failure = ex
                        End Try
                        ' Cancel is pressed even after a throw, so the form closes and WithDialogs
                        ' returns.
                        Find(Of Button)(form, "btnCancel").PerformClick()
                    End Sub))
            End Sub)
        Assert.Null(failure)
        ' Only the end of the single message is compared.
        Assert.EndsWith(": Imported file does not contain valid plot settings.", Assert.Single(messages))
    End Sub

    <Fact>
    Public Sub Plot_pdf_locks_the_viewports_of_a_sheet_that_has_an_entity_on_a_locked_layer()
        Dim sheet = Path.Combine(NewProject(True, "A101"), "J01", "WORKDIR", "P-A101.dwg")
        Dim db = ReadDrawing(sheet)
        AddLayers(db, "LOCKED", "Defpoints")
        Using tr = db.TransactionManager.StartTransaction()
            Dim paper As BlockTableRecord = tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.PaperSpace), OpenMode.ForWrite)
            ' A viewport and a line on LOCKED are added to paper space. The line is the entity on
            ' a locked layer that the plot must react to.
            For Each ent As Entity In {New Viewport() With {.CenterPoint = New Point3d(200, 150, 0), .Width = 100, .Height = 100}, New Line(Point3d.Origin, New Point3d(1, 1, 0)) With {.Layer = "LOCKED"}}
                paper.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
            Next
            ' The layer is locked after the line was appended, inside the same transaction.
            CType(tr.GetObject(CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)("LOCKED"), OpenMode.ForWrite), LayerTableRecord).IsLocked = True
            tr.Commit()
        End Using
        ' The drawing is saved so that OpenDrawing loads the viewport and the locked layer from
        ' disk.
        db.SaveAs(sheet, DwgVersion.Current)
        Dim doc = OpenDrawing(sheet)
        Assert.Empty(WithDialogs(Sub() plugin.plot_pdf_task()))
        Using tr = doc.Database.TransactionManager.StartTransaction()
            Dim paper As BlockTableRecord = tr.GetObject(CType(tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.PaperSpace), OpenMode.ForRead)
            ' Single() also proves the plot added no other viewport to paper space.
            Dim vp = paper.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of Viewport)().Single()
            Assert.True(vp.Locked)
            Assert.Equal("Defpoints", vp.Layer)
        End Using
    End Sub

    <Fact>
    Public Sub Plot_pdf_mult_skips_a_drawing_that_fails_to_open_and_a_cancelled_choice_ends_the_batch()
        Dim folder = Path.Combine(NewProject(True, "A101"), "J01", "WORKDIR")
        ' A text file with the .dwg extension cannot be read as a drawing.
        File.WriteAllText(Path.Combine(folder, "P-Bad.dwg"), "corrupt")
        NewDrawing()
        Dim messages = WithDialogs(Sub() plugin.plot_pdf_mult_task(), Sub(form) PickFiles(form, Path.Combine(folder, "P-Bad.dwg"), Path.Combine(folder, "P-A101.dwg")))
        ' The first message concerns the unreadable file, and its text is not checked. The second
        ' message counts only the sheet that plotted.
        Assert.Equal(2, messages.Count)
        Assert.Equal("CAD Assist: Successfully plotted 1 number of Dwgs.", messages(1))
        Assert.True(File.Exists(Path.Combine(folder, "P-A101.pdf")))
        Assert.False(Settings.Mult_Record_Process)
        ' The second run closes the file dialog with its Cancel button. This produces no message,
        ' and both the setting and the plugin's private field must read false afterwards.
        Assert.Empty(WithDialogs(Sub() plugin.plot_pdf_mult_task(), Sub(form) AllControls(form).OfType(Of Button)().First(Function(b) b.Text = "Cancel").PerformClick()))
        Assert.False(Settings.Mult_Record_Process)
        Assert.Equal("False", GetField(plugin, "mult_recording"))
    End Sub

    <Fact>
    Public Sub Submit_pdf_mult_internally_clears_the_batch_flag_when_the_choice_is_cancelled_or_a_drawing_will_not_open()
        Dim bad = Path.Combine(NewFolder(), "P-A101.dwg")
        ' The file is named like a presentation sheet, so only its content differs from a real
        ' sheet.
        File.WriteAllText(bad, "not a drawing")
        ' Nothing stands for a cancelled file dialog. Setting DialogResult on the dialog closes it
        ' with Cancel.
        For Each pick In {Nothing, bad}
            Dim messages = WithDialogs(Sub() plugin.submit_pdf_mult_internally_task(),
                                       Sub(form)
                                           If TypeOf form Is PlotPDF Then
                                               Find(Of Button)(form, "btnOK").PerformClick()
                                           ElseIf pick Is Nothing Then
                                               form.DialogResult = DialogResult.Cancel
                                           Else
                                               PickFiles(form, pick)
                                           End If
                                       End Sub)
            ' A cancelled choice shows no message, while the unreadable drawing gives exactly one.
            Assert.Equal(If(pick Is Nothing, 0, 1), messages.Count)
            Assert.False(Settings.Mult_Record_Process)
            Assert.Equal("False", GetField(plugin, "mult_recording"))
        Next
    End Sub

    ''' <summary>Today's internal submission folder of the support rows of NewProject.</summary>
    Private Shared Function SubmissionFolder(root As String) As String
        ' The path is built from root, then "2. Internal Submission", then Structural from
        ' SUB_FOLDER1, then the date as yyyyMMdd joined to "_For Review" from SUB_FOLDERNAME. The
        ' trailing separator matches the path in the plugin's message.
        Return Path.Combine(root, "2. Internal Submission", "Structural", Today.ToString("yyyyMMdd") & "_For Review") & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' A project folder: SUPPORT\Project Settings.xlsx (presentation drawings "P-", title blocks
    ''' "TB"), SUPPORT\Support.xlsx with the sheet of job J01 (row 1 the tags from column B, with
    ''' the submission markers in E1-G1 or other tags; a row per drawing from row 3) and the
    ''' presentation drawings J01\WORKDIR\P-name.dwg.
    ''' </summary>
    Friend Shared Function NewProject(markers As Boolean, ParamArray names As String()) As String
        Dim root = NewFolder()
        Drafting_Project_Settings_Helper.Save_ProjectSettings(root, New ProjectSettings_Drafting With {
            .ProjectName = "Tower", .PrefixTitleBlock = "TB", .PrefixLayoutBlock = "LB", .PrefixPresentationDrawing = "P-",
            .PrefixMainDrawing = "X-", .WorkingDwgRevisionNumber = "WIP", .PrefixSignature = "SIGN", .DefaultCADSettingsFile = "Template"})
        ' Excel is driven through COM interop to write the support workbook. Quit after SaveAs
        ' ends that Excel instance.
        Dim xl As New Microsoft.Office.Interop.Excel.Application()
        Dim book = xl.Workbooks.Add()
        Dim sheet = book.Sheets(1)
        ' The sheet name matches the job folder J01 used for the drawings.
        sheet.Name = "J01"
        ' Both tag sets fill columns B to H. With markers, E1-G1 hold SUB_FOLDER1, SUB_FOLDER2 and
        ' SUB_FOLDERNAME. Without them, the same columns hold FOLDER, SUBFOLDER and ISSUE over
        ' identical values.
        Dim tags = If(markers, {"NAME", "DWGNO", "REV", "SUB_FOLDER1", "SUB_FOLDER2", "SUB_FOLDERNAME", "TITLE"},
                               {"NAME", "DWGNO", "REV", "FOLDER", "SUBFOLDER", "ISSUE", "TITLE"})
        For c = 0 To tags.Length - 1
            ' Excel cells are 1-based, so c + 2 puts the first tag in column B.
            sheet.Cells(1, c + 2) = tags(c)
        Next
        For r = 0 To names.Length - 1
            ' For A101, row 3 reads: B A101, C S-A101, D B, E Structural, F empty, G For Review
            ' and H Title A101.
            Dim row = {names(r), "S-" & names(r), "B", "Structural", "", "For Review", "Title " & names(r)}
            For c = 0 To row.Length - 1
                sheet.Cells(r + 3, c + 2) = row(c)
            Next
            SaveSheet(Path.Combine(root, "J01", "WORKDIR", "P-" & names(r) & ".dwg"))
        Next
        book.SaveAs(Path.Combine(root, "SUPPORT", "Support.xlsx"))
        xl.Quit()
        Return root
    End Function

    ''' <summary>A drawing open on Layout1, which holds a border and the title block TB-A1 (TITLE, DWGNO, REVISION).</summary>
    Friend Shared Sub SaveSheet(file As String)
        ' CreateDirectory creates any missing parent folders and does nothing if the folder
        ' already exists.
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        ' New Database(True, True) builds a database with the default tables and layouts, not tied
        ' to any open document.
        Dim db As New Database(True, True)
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
            ' The TB-A1 definition is left empty. Its attributes exist only on the reference,
            ' which is all that TitleBlock reads.
            Dim tb As New BlockTableRecord() With {.Name = "TB-A1"}
            bt.Add(tb)
            tr.AddNewlyCreatedDBObject(tb, True)
            Dim paper As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.PaperSpace), OpenMode.ForWrite)
            Dim ref As New BlockReference(Point3d.Origin, tb.ObjectId)
            paper.AppendEntity(ref)
            tr.AddNewlyCreatedDBObject(ref, True)
            For Each tag In {"TITLE", "DWGNO", "REVISION"}
                Dim att As New AttributeReference() With {.Tag = tag}
                ref.AttributeCollection.AppendAttribute(att)
                tr.AddNewlyCreatedDBObject(att, True)
            Next
            ' The border traces a 420 by 297 rectangle, the A3 sheet in drawing units. (i + 1) Mod
            ' 4 joins the last corner back to the first.
            Dim corners = {New Point3d(0, 0, 0), New Point3d(420, 0, 0), New Point3d(420, 297, 0), New Point3d(0, 297, 0)}
            For i = 0 To 3
                Dim border As New Line(corners(i), corners((i + 1) Mod 4))
                paper.AppendEntity(border)
                tr.AddNewlyCreatedDBObject(border, True)
            Next
            tr.Commit()
        End Using
        ' TileMode False makes paper space current, so the saved drawing opens on Layout1.
        db.TileMode = False
        db.SaveAs(file, DwgVersion.Current)
    End Sub

    ''' <summary>The attributes of the title block of Layout1, by tag.</summary>
    Private Shared Function TitleBlock(db As Database) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim paper As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.PaperSpace), OpenMode.ForRead)
            ' Every block reference in paper space is read. A later reference's tag overwrites an
            ' earlier one with the same tag.
            For Each ref In paper.Cast(Of ObjectId)().Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of BlockReference)()
                For Each attId As ObjectId In ref.AttributeCollection
                    Dim att As AttributeReference = tr.GetObject(attId, OpenMode.ForRead)
                    result(att.Tag) = att.TextString
                Next
            Next
        End Using
        Return result
    End Function

    ''' <summary>Types the files into the file name box of an open or save file dialog and confirms it.</summary>
    Friend Shared Sub PickFiles(dialog As Form, ParamArray files As String())
        Dim all = AllControls(dialog)
        ' The first editable drop-down combo in the control tree is taken as the file name box.
        ' One file goes in bare, while several are quoted and joined by spaces, the form a file
        ' dialog reads as a multi-selection.
        all.First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso DirectCast(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown).Text =
            If(files.Length = 1, files(0), String.Join(" ", files.Select(Function(f) """" & f & """")))
        ' Open dialogs have an Open button and save dialogs a Save button, so either one confirms.
        all.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
    End Sub

    ''' <summary>
    ''' The list is built depth-first: each control is followed by all of its descendants, in the
    ''' order of the control tree.
    ''' </summary>
    Private Shared Function AllControls(parent As Control) As List(Of Control)
        Dim result As New List(Of Control)
        For Each c As Control In parent.Controls
            result.Add(c)
            result.AddRange(AllControls(c))
        Next
        Return result
    End Function

End Class
