Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Cad_Assist.Cad_Assist
Imports CAD_Assist_Common_Library
Imports CoreApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>Start-up and housekeeping: Initialize, drawing open, CAUPDATE, CARefresh, the licence commands, CAHelp.</summary>
Public Class HousekeepingTests

    Private Shared ReadOnly S As Cad_Assist.My.MySettings = Cad_Assist.My.MySettings.Default

    ''' <summary>
    ''' Initialize is run three times against one local server, so Hits counts across the calls: a
    ''' check stamped exactly 10 days back leaves Hits at 0, while 11 days back reads the list once,
    ''' so the list is read only when the last check is more than 10 days old.
    ''' </summary>
    <Fact>
    Public Sub Initialize_loads_the_menu_registers_docopened_and_checks_for_updates_at_most_every_10_days()
        NewDrawing()
        ' The server lives for the whole test; disposing it closes the listener, which makes its
        ' serving thread's GetContext throw and end.
        Using server As New AppsServer("[{""Name"":""CAD Assist"",""Version"":""1.0.0""}]")
            ' KeepingDocumentHandlers runs inside WithSettings so the docopened handlers added by
            ' each Initialize are removed before settings are restored; otherwise they would stay
            ' on the shared document manager and run when later tests open drawings.
            WithSettings(Sub() KeepingDocumentHandlers(
                Sub()
                    S.AppsJsonUrl = server.Url
                    ' CodeBase is a file URI, hence the Uri round trip to a local path; the
                    ' trailing slash is kept because file names are appended to Installed_Path
                    ' directly.
                    S.Installed_Path = Path.GetDirectoryName(New Uri(GetType(Cad_Assistor).Assembly.CodeBase).LocalPath) & "/"
                    ' With Seek_License off, opening a drawing must raise no dialog, which is
                    ' asserted just below.
                    S.Seek_License = False
                    S.Updatecheck = Today.AddDays(-10)
                    Dim plugin As New Cad_Assistor()
                    Dim output As String = Nothing
                    ' A successful Initialize shows no dialogs; its console output is captured so
                    ' the menu load report can be checked.
                    Assert.Empty(Initialize(plugin, output))
                    Assert.Contains("Customization Group: CAD Assist (32 items)", output)
                    Assert.Equal(0, server.Hits)
                    ' Initialize also copies the product name into the common library's shared
                    ' field, which NewPlugin imitates for the other tests.
                    Assert.Equal("CAD Assist", CA_Common_Functions.CADAssist_name)

                    ' Opening a drawing runs docopened: nothing until the licence is registered, then its check.
                    Assert.Empty(WithDialogs(Sub() NewDrawing()))
                    S.Seek_License = True
                    ' NewDrawing fires DocumentCreated, so the docopened handler added by
                    ' Initialize runs; with no Sentinel key present, its licence check yields
                    ' exactly one message naming HaspNotFound.
                    Dim opened = WithDialogs(Sub() NewDrawing())
                    Assert.Equal(1, opened.Count)
                    Assert.Contains("HaspNotFound", opened(0))
                    S.Seek_License = False

                    ' Older than 10 days: the list is read; the same version is quietly stamped.
                    S.Updatecheck = Today.AddDays(-11)
                    Assert.Empty(Initialize(New Cad_Assistor(), output))
                    Assert.Equal(1, server.Hits)
                    ' The single read raised Hits from 0 to 1 and moved the check date to today.
                    Assert.Equal(Today, S.Updatecheck)

                    ' A missing menu and an unreachable list are both reported, the menu first.
                    S.Installed_Path = NewFolder() & "/"
                    ' The port was free when probed, so the request fails at once with a refused
                    ' connection instead of waiting for a reply.
                    S.AppsJsonUrl = UnusedAddress()
                    S.Updatecheck = Today.AddDays(-11)
                    ' The fresh folder holds no menu files, so the menu failure and the download
                    ' failure both surface from the same call.
                    Dim messages = Initialize(New Cad_Assistor(), output)
                    Assert.Equal(2, messages.Count)
                    Assert.Equal("CAD Assist: CAD Assist Database has been corrupted. Default files are missing. Please re-install the program.", messages(0))
                    Assert.StartsWith("CAD Assist: ", messages(1))
                    Assert.DoesNotContain("Customization", output)
                    ' A failed download leaves the check date where it was, so the next start
                    ' tries again.
                    Assert.Equal(Today.AddDays(-11), S.Updatecheck)
                End Sub))
        End Using
    End Sub

    ''' <summary>
    ''' The list holds an entry for another program, one whose version is not a number and a newer
    ''' one; only 9.9.9 is offered and the other two produce no message.
    ''' </summary>
    <Fact>
    Public Sub CAUPDATE_offers_a_newer_version_and_otherwise_says_up_to_date()
        NewDrawing()
        Dim plugin = NewPlugin()
        Using server As New AppsServer("[{""Name"":""Other"",""Version"":""1.0.0""},{""Name"":""CAD Assist"",""Version"":""x""},{""Name"":""CAD Assist"",""Version"":""9.9.9""}]")
            WithSettings(
                Sub()
                    S.AppsJsonUrl = server.Url
                    S.Updatecheck = Today.AddDays(-30)
                    Dim version = CStr(GetField(plugin, "current_version_string"))
                    ' Answering No to the update prompt leaves Updatecheck at 30 days back, as
                    ' asserted next.
                    Dim messages = WithDialogs(AddressOf plugin.UPDATE_Program, answers:={"No"})
                    Assert.Equal({"CAD Assist: A New version 9.9.9 of CAD Assist is available. " & vbCrLf & "Do you want to update your Program?"}, messages)
                    Assert.Equal(Today.AddDays(-30), S.Updatecheck)

                    ' Json is replaced in place; the serving thread reads it afresh on each
                    ' request, so the next download sees the current version.
                    server.Json = "[{""Name"":""CAD Assist"",""Version"":""" & version & """}]"
                    messages = WithDialogs(AddressOf plugin.UPDATE_Program)
                    Assert.Equal({"CAD Assist: CAD Assist's Current Version is: " & version & " and is up-to-date."}, messages)
                    ' An up-to-date answer stamps today as the last check.
                    Assert.Equal(Today, S.Updatecheck)

                    ' An unreachable list is reported, as Initialize reports it.
                    S.AppsJsonUrl = UnusedAddress()
                    messages = WithDialogs(AddressOf plugin.UPDATE_Program)
                    Assert.Equal(1, messages.Count)
                    Assert.StartsWith("CAD Assist: ", messages(0))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Opening_a_presentation_drawing_reattaches_the_layout_xref_and_DRAFT_per_the_project()
        ' NewProject writes project settings with AttachDetachDraft on, so opening a presentation
        ' drawing should attach DRAFT.
        Dim project = NewProject(draft:=True)
        Dim pres = Path.Combine(project, "JOB1", "WORKDIR", "PR01.dwg")
        WithSettings(
            Sub()
                OpenDrawing(pres)
                Dim plugin = NewPlugin()
                ' PaperXrefs maps each name to handle plus layer, so an unequal value after the
                ' task means the XR01 reference was replaced or moved, not left as it was.
                Dim before = PaperXrefs()
                Assert.Empty(WithDialogs(AddressOf plugin.docopened_task))
                Dim after = PaperXrefs()
                Assert.Equal({"DRAFT", "XR01"}, after.Keys.OrderBy(Function(k) k))
                Assert.NotEqual(before("XR01"), after("XR01"))
                Dim lastrev = Path.Combine(project, "JOB1", "LASTREV", "PR01.dwg")
                Directory.CreateDirectory(Path.GetDirectoryName(lastrev))
                ' The LASTREV copy has the same name as the WORKDIR drawing, so only its folder
                ' tells the two apart.
                CoreApp.DocumentManager.MdiActiveDocument.Database.SaveAs(lastrev, DwgVersion.Current)

                ' The project now says No: DRAFT leaves the presentation drawing, but not a LASTREV one.
                SaveSettings(project, draft:=False)
                ' Running the task again on the still-open WORKDIR drawing, now with the draft
                ' flag off, takes DRAFT out and keeps XR01.
                Assert.Empty(WithDialogs(AddressOf plugin.docopened_task))
                Assert.Equal({"XR01"}, PaperXrefs().Keys)
                OpenDrawing(lastrev)
                plugin = NewPlugin()
                before = PaperXrefs()
                ' On the LASTREV copy XR01 is reattached (new handle or layer) while DRAFT keeps
                ' its handle and layer, although the project says No.
                Assert.Empty(WithDialogs(AddressOf plugin.docopened_task))
                after = PaperXrefs()
                Assert.Equal({"DRAFT", "XR01"}, after.Keys.OrderBy(Function(k) k))
                Assert.NotEqual(before("XR01"), after("XR01"))
                Assert.Equal(before("DRAFT"), after("DRAFT"))
            End Sub)
    End Sub

    <Fact>
    Public Sub A_layout_xref_updated_from_SUPPORT_keeps_its_bare_name_when_reattached_on_open()
        Dim project = NewProject(draft:=False)
        WithSettings(
            Sub()
                OpenDrawing(Path.Combine(project, "JOB1", "WORKDIR", "PR01.dwg"))
                Dim plugin = NewPlugin()
                Assert.Empty(WithDialogs(AddressOf plugin.docopened_task))
                ' The call is made with "1" as it stands and returns False; the layout still holds
                ' only the bare name XR01 afterwards.
                Assert.False(CBool(plugin.update_Project_XRef("1")))
                Assert.Equal({"XR01"}, PaperXrefs().Keys)
                ' A second open-time pass must neither rename XR01 nor add a second reference next
                ' to it.
                Assert.Empty(WithDialogs(AddressOf plugin.docopened_task))
                Assert.Equal({"XR01"}, PaperXrefs().Keys)
            End Sub)
    End Sub

    <Fact>
    Public Sub CARefresh_returns_every_setting_to_its_default()
        NewDrawing()
        WithSettings(
            Sub()
                S.Seek_License = True
                S.SETSufPres = "PR"
                S.AppsJsonUrl = "http://127.0.0.1:1/Apps.json"
                ' refresh_settings resets every property at once; the values set above differ from
                ' the defaults, so each assertion proves a reset.
                NewPlugin().refresh_settings()
                Assert.False(S.Seek_License)
                Assert.Equal("", S.SETSufPres)
                Assert.Equal("https://updates.example/Installation-Files/main/Apps.json", S.AppsJsonUrl)
                Assert.Equal(".\", S.Installed_Path)
            End Sub)
    End Sub

    <Fact>
    Public Sub CAREGLICENSE_reports_the_refusal_and_CAUNREGLICENSE_makes_the_checks_refuse_as_not_registered()
        NewDrawing()
        Dim plugin = NewPlugin()
        WithSettings(
            Sub()
                S.Seek_License = False
                ' With no Sentinel key, registration reports the key error and then still turns
                ' Seek_License on, so later actions keep looking for the licence.
                Dim messages = WithDialogs(AddressOf plugin.REGISTER_license)
                Assert.Equal(2, messages.Count)
                Assert.Contains("Sentinel protection key not available.", messages(0))
                Assert.Equal("CAD Assist: However, Program will look for License on every related action.", messages(1))
                Assert.True(S.Seek_License)

                ' Unregister and all three feature checks run in one batch: the first message
                ' comes from unregistering, then each of the three checks gives the same
                ' not-registered text.
                messages = WithDialogs(Sub()
                                           plugin.UNREGISTER_license()
                                           plugin.LICENSE_default_feature_check()
                                           plugin.LICENSE_advanced_featue_check()
                                           plugin.LICENSE_Project_manage_feature_check()
                                       End Sub)
                Assert.Equal("CAD Assist: Software License has been unregistered. Please register again to work.", messages(0))
                Assert.Equal(Enumerable.Repeat("CAD Assist: Software License is not registered. Please register to work with CAD Assist.", 3), messages.Skip(1))
                Assert.False(S.Seek_License)
                ' license_found is private, so it is read by reflection through GetField.
                Assert.False(CBool(GetField(plugin, "license_found")))
            End Sub)
    End Sub

    <Fact>
    Public Sub CAHelp_says_when_the_manual_is_missing_or_the_system_cannot_open_it()
        NewDrawing()
        ' HELP_file is shared, but NewPlugin is still called to set the shared names that message
        ' captions use.
        NewPlugin()
        WithSettings(
            Sub()
                S.Installed_Path = NewFolder() & "/"
                ' With no Manual folder, the caption is the not-found title rather than the
                ' product name.
                Assert.Equal({"User Manual not found: User Manual is not available. Please Check the program folder."}, WithDialogs(AddressOf Cad_Assistor.HELP_file))

                ' Present, but with no viewer on the search path (so none stays open): the opening error.
                Directory.CreateDirectory(S.Installed_Path & "Manual")
                ' A minimal PDF header and end marker are enough for the file to exist; its
                ' content is never read by the test.
                File.WriteAllText(S.Installed_Path & "Manual/User Manual.pdf", "%PDF-1.4" & vbLf & "%%EOF" & vbLf)
                Dim searchPath = Environment.GetEnvironmentVariable("PATH")
                ' PATH is pointed at an empty folder so the system finds no program to open the
                ' PDF; it is process-wide, so the Finally restores it even when the assertion
                ' fails.
                Environment.SetEnvironmentVariable("PATH", NewFolder())
                Try
                    Assert.Equal({"CAD Assist: Some error occurred while opening the User Manual. Please contact your administrator."}, WithDialogs(AddressOf Cad_Assistor.HELP_file))
                Finally
                    Environment.SetEnvironmentVariable("PATH", searchPath)
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub Drawings_in_a_short_folder_or_named_shorter_than_the_presentation_prefix_are_sorted()
        Dim project = NewProject(draft:=False)
        ' The drawing's folder "/tmp/c" is shorter than "LASTREV".
        Directory.CreateDirectory("/tmp/c")
        ' The first drawing has a random name in the short folder; the second is MN.dwg in
        ' WORKDIR, whose name is shorter than the presentation prefix PRESENT- set below.
        Dim dwgs = {Path.Combine("/tmp/c", Guid.NewGuid().ToString("N") & ".dwg"), Path.Combine(project, "JOB1", "WORKDIR", "MN.dwg")}
        WithSettings(
            Sub()
                SaveSettings(project, False, "PRESENT-")
                For Each dwg In dwgs
                    ' Each drawing is a copy of PR01, so both carry the XR01 layout xref.
                    File.Copy(Path.Combine(project, "JOB1", "WORKDIR", "PR01.dwg"), dwg)
                    Dim doc = OpenDrawing(dwg)
                    Dim plugin = NewPlugin()
                    WithDialogs(AddressOf plugin.Every_click_start)
                    ' The drawing is closed before its file is deleted; main_action stays on the
                    ' plug-in object and is read afterwards.
                    CloseDrawing(doc)
                    File.Delete(dwg)
                    ' The short-folder drawing is sorted as Other Dwg and the WORKDIR main drawing
                    ' as XRef Dwg, neither failing on the shorter lengths.
                    Assert.Equal(If(dwg = dwgs(0), "Other Dwg", "XRef Dwg"), GetField(plugin, "main_action"))
                Next
            End Sub)
    End Sub

    ' ---- helpers ----

    ''' <summary>Runs an action and puts every setting back (and saves it) afterwards.</summary>
    Friend Shared Sub WithSettings(action As Action)
        ' Snapshot of every property's current value keyed by name, read through the settings
        ' indexer.
        Dim saved = S.Properties.Cast(Of System.Configuration.SettingsProperty)().ToDictionary(Function(p) p.Name, Function(p) S(p.Name))
        Try
            action()
        Finally
            For Each pair In saved
                ' Values go back through the same indexer and Save persists them, so the stored
                ' settings match the snapshot even after a failing test.
                S(pair.Key) = pair.Value
            Next
            S.Save()
        End Try
    End Sub

    ''' <summary>A new plug-in object for the active drawing, with the shared names set as Initialize sets them.</summary>
    Friend Shared Function NewPlugin() As Cad_Assistor
        Dim plugin As New Cad_Assistor()
        ' The new object's private fields are read by reflection and copied into the library's
        ' shared fields, which Initialize would otherwise set; captions such as "CAD Assist: "
        ' come from these.
        CA_Common_Functions.current_version = CDbl(GetField(plugin, "current_version"))
        CA_Common_Functions.CADAssist_name = CStr(GetField(plugin, "CADAssist_name"))
        CA_Common_Functions.Company_name = CStr(GetField(plugin, "Company_name"))
        Return plugin
    End Function

    ''' <summary>Calls Initialize as the program does and returns its messages and console output.</summary>
    Private Shared Function Initialize(plugin As Cad_Assistor, ByRef output As String) As List(Of String)
        ' Console output is redirected to a StringWriter; the Finally restores the old writer and
        ' fills output even when Initialize throws.
        Dim console As New StringWriter()
        Dim out = System.Console.Out
        System.Console.SetOut(console)
        Try
            Return WithDialogs(AddressOf plugin.Initialize)
        Finally
            System.Console.SetOut(out)
            output = console.ToString()
        End Try
    End Function

    ''' <summary>Runs an action and then takes off the handlers it added to the documents' events (Initialize adds docopened).</summary>
    Private Shared Sub KeepingDocumentHandlers(action As Action)
        ' DocumentCreatedEvent is the private backing field of the event; because delegates are
        ' immutable, the saved value still lists only the older handlers, and writing it back
        ' drops whatever the action added.
        Dim handlers = GetType(DocumentCollection).GetField("DocumentCreatedEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim before = handlers.GetValue(CoreApp.DocumentManager)
        Try
            action()
        Finally
            handlers.SetValue(CoreApp.DocumentManager, before)
        End Try
    End Sub

    ''' <summary>An address on this machine where nothing listens.</summary>
    Private Shared Function UnusedAddress() As String
        Return "http://127.0.0.1:" & FreePort() & "/Apps.json"
    End Function

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system choose a free port; once stopped, nothing listens there, which
        ' UnusedAddress and AppsServer rely on.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    ''' <summary>
    ''' A project folder: SUPPORT with the settings (layout xrefs "XR", title blocks "TB", presentation
    ''' drawings "PR"), XR01.dwg, TB01.dwg and DRAFT.dwg, and JOB1\WORKDIR\PR01.dwg with XR01 in its layout.
    ''' </summary>
    Friend Shared Function NewProject(draft As Boolean) As String
        Dim project = Path.Combine(NewFolder(), "P")
        SaveSettings(project, draft)
        Dim support = Path.Combine(project, "SUPPORT")
        For Each name In {"XR01", "TB01", "DRAFT"}
            ' Database(True, True) builds a default drawing with no document; each support drawing
            ' gets one line so it is not empty.
            Using db As New Database(True, True)
                AddToModel(db, New Line(New Point3d(0, 0, 0), New Point3d(420, 297, 0)))
                db.SaveAs(Path.Combine(support, name & ".dwg"), DwgVersion.Current)
            End Using
        Next
        Dim workdir = Path.Combine(project, "JOB1", "WORKDIR")
        Directory.CreateDirectory(workdir)
        Dim doc = NewDrawing()
        Dim acad As AutoCAD.AcadDocument = doc.GetAcadDocument()
        ' Attached through the COM document at 0,0,0 with unit scales and no rotation; False asks
        ' for an attachment, not an overlay.
        acad.PaperSpace.AttachExternalReference(Path.Combine(support, "XR01.dwg"), "XR01", New Double() {0, 0, 0}, 1, 1, 1, 0, False)
        doc.Database.SaveAs(Path.Combine(workdir, "PR01.dwg"), DwgVersion.Current)
        ' The drawing is closed so the tests reopen it from disk as a user would.
        CloseDrawing(doc)
        Return project
    End Function

    Friend Shared Sub SaveSettings(project As String, draft As Boolean, Optional presentation As String = "PR")
        ' Presentation defaults to "PR", matching PR01.dwg; the draft flag goes straight into
        ' AttachDetachDraft.
        Drafting_Project_Settings_Helper.Save_ProjectSettings(project, New ProjectSettings_Drafting With {
            .ProjectName = "Test Project", .PrefixTitleBlock = "TB", .PrefixLayoutBlock = "XR",
            .PrefixPresentationDrawing = presentation, .PrefixMainDrawing = "MN", .WorkingDwgRevisionNumber = "W",
            .PrefixSignature = "SIGN", .DefaultCADSettingsFile = "Standard", .AttachDetachDraft = draft})
    End Sub

    ''' <summary>The xrefs in the paper-space layouts of the active drawing, by name, with their handles and layers.</summary>
    Private Shared Function PaperXrefs() As Dictionary(Of String, String)
        Dim db = CoreApp.DocumentManager.MdiActiveDocument.Database
        Dim found As New Dictionary(Of String, String)
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            ' Only the *Paper_Space record is searched, which is the current paper layout.
            For Each id As ObjectId In DirectCast(tr.GetObject(bt(BlockTableRecord.PaperSpace), OpenMode.ForRead), BlockTableRecord)
                Dim br = TryCast(tr.GetObject(id, OpenMode.ForRead), BlockReference)
                If br IsNot Nothing AndAlso DirectCast(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).IsFromExternalReference Then
                    ' Add throws on a repeated name, so two references to one xref fail the test
                    ' rather than merge.
                    found.Add(br.Name, br.Handle.ToString() & " on " & br.Layer)
                End If
            Next
        End Using
        Return found
    End Function

    ''' <summary>Serves an Apps.json on 127.0.0.1 (a free port) and counts the requests.</summary>
    Private NotInheritable Class AppsServer
        Implements IDisposable

        Public ReadOnly Url As String
        Public Json As String
        Public Hits As Integer
        Private ReadOnly listener As New HttpListener()

        Public Sub New(json As String)
            Me.Json = json
            Dim port = FreePort()
            Url = "http://127.0.0.1:" & port & "/Apps.json"
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            Dim serve As New Thread(
                Sub()
                    Try
                        Do
                            Dim context = listener.GetContext()
                            ' Hits is read from the test thread, so it is increased atomically.
                            Interlocked.Increment(Hits)
                            ' Json is read on every request, so tests can change the answer
                            ' between calls.
                            Dim body = Encoding.UTF8.GetBytes(Me.Json)
                            context.Response.ContentType = "application/json"
                            context.Response.OutputStream.Write(body, 0, body.Length)
                            context.Response.Close()
                        Loop
                    Catch ex As Exception
                        ' The listener was stopped.
                    End Try
                End Sub) With {.IsBackground = True}
            serve.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Closing the listener makes the blocked GetContext throw, which the catch turns into
            ' the end of the serving loop.
            listener.Close()
        End Sub
    End Class

End Class
