Imports System.Reflection
Imports System.Windows.Forms
Imports Cad_Assist.Cad_Assist
Imports CAD_Assist_Common_Library

''' <summary>The project commands of the common library's forms: CANewProject, CAModifyProjectSettings, CAAbout.</summary>
Public Class ProjectTests

    <Fact>
    Public Sub CANewProject_writes_the_settings_typed_in_its_dialog()
        ' The folder exists but is empty, so CANewProject finds no project there.
        Dim project = Path.Combine(NewFolder(), "P")
        Directory.CreateDirectory(project)
        ' Started opens a drawing and creates the plug-in whose commands are run below.
        Dim plugin = Started()
        Dim writtenTooEarly = True
        ' WithDialogs hands every form the command shows to this handler. The folder dialog is
        ' answered by PickFolder, and the New_Project form is filled.
        Dim messages = WithDialogs(AddressOf plugin.new_project_task,
                Sub(form)
                    ' Any form other than New_Project is treated as the folder dialog and answered
                    ' with the project folder.
                    If Not TypeOf form Is New_Project Then PickFolder(form, project) : Return
                    ' "Standard.dwg" carries an extension, so the first OK below is refused with
                    ' the bare-name message.
                    Fill(form, "Job 7", "TB", "XR", "PR", "MN", "W", "SIGN", "Standard.dwg")
                    Find(Of CheckBox)(form, "chbAttachDetachDraft").Checked = True
                    ' After the tick that hands the form over, so that its message boxes are answered.
                    form.BeginInvoke(New Action(
                        Sub()
                            Find(Of Button)(form, "btnOK").PerformClick()
                            ' This check runs between the two clicks, so it records whether the
                            ' refused OK had already written the settings workbook.
                            writtenTooEarly = File.Exists(project & "/SUPPORT/Project Settings.xlsx")
                            Find(Of TextBox)(form, "txbDefaultCADSettingsFile").Text = "Standard"
                            Find(Of Button)(form, "btnOK").PerformClick()
                        End Sub))
                End Sub)
        ' The CAD settings file must be a bare name: nothing was written until it was.
        Assert.False(writtenTooEarly)
        ' The refusal is the only message; the accepted OK shows none.
        Assert.Single(messages)
        Assert.StartsWith("CAD Assist: Please provide the CAD Settings File as a bare name", messages(0))
        Dim settings = Read(project)
        Assert.Equal({"Job 7", "TB", "XR", "PR", "MN", "W", "SIGN", "Standard"},
                     {settings.ProjectName, settings.PrefixTitleBlock, settings.PrefixLayoutBlock, settings.PrefixPresentationDrawing,
                      settings.PrefixMainDrawing, settings.WorkingDwgRevisionNumber, settings.PrefixSignature, settings.DefaultCADSettingsFile})
        Assert.True(settings.AttachDetachDraft)
        ' BindLayoutBlock was never ticked, so the written settings keep it False.
        Assert.False(settings.BindLayoutBlock)
    End Sub

    <Fact>
    Public Sub CAModifyProjectSettings_shows_the_settings_and_writes_back_the_changed_ones()
        ' The assertions below show that this project holds PR as the presentation prefix and XR
        ' as the layout prefix.
        Dim project = HousekeepingTests.NewProject(draft:=False)
        Dim plugin = Started()
        Dim shown As String = Nothing
        Dim messages = WithDialogs(AddressOf plugin.modify_project_settings_task,
            Sub(form)
                If Not TypeOf form Is New_Project Then PickFolder(form, project) : Return
                ' The presentation prefix is read before anything changes, which shows that the
                ' form loads the saved settings.
                shown = Find(Of TextBox)(form, "txbPrefixPresentationDrawing").Text
                Find(Of TextBox)(form, "txbProjectName").Text = "Renamed"
                Find(Of CheckBox)(form, "chbAttachDetachDraft").Checked = True
                Find(Of Button)(form, "btnOK").PerformClick()
            End Sub)
        Assert.Empty(messages)
        Assert.Equal("PR", shown)
        Dim settings = Read(project)
        Assert.Equal("Renamed", settings.ProjectName)
        Assert.True(settings.AttachDetachDraft)
        ' A field left untouched keeps its saved value when the changed fields are written back.
        Assert.Equal("XR", settings.PrefixLayoutBlock)
    End Sub

    <Fact>
    Public Sub A_folder_without_a_project_is_refused_for_changes_and_one_with_a_project_for_a_new_one()
        Dim empty = NewFolder()
        Dim project = HousekeepingTests.NewProject(draft:=False)
        Dim plugin = Started()
        Dim forms As New List(Of String)
        ' The pick lambda reads folder when it is called, not when it is made. Changing folder
        ' between the two commands therefore makes the first pick the empty folder and the second
        ' pick the project.
        Dim folder = empty
        Dim pick = Sub(form As Form)
                       forms.Add(form.GetType().Name)
                       PickFolder(form, folder)
                   End Sub
        Dim messages = WithDialogs(AddressOf plugin.modify_project_settings_task, pick)
        folder = project
        messages.AddRange(WithDialogs(AddressOf plugin.new_project_task, pick))
        ' There are two folder dialogs, one per command, and no New_Project form: each command
        ' stops before showing it.
        Assert.Equal(2, forms.Count)
        Assert.DoesNotContain("New_Project", forms)
        Assert.Equal({"CAD Assist: No Project found in the selected Folder: " & empty & vbNewLine & "SUPPORT\Project Settings.xlsx does not exist. Aborting..",
                      "CAD Assist: A Project already exists in the selected Project Folder. Kindly Check. Aborting.."}, messages)
        ' Refusing the empty folder creates nothing inside it.
        Assert.False(Directory.Exists(Path.Combine(empty, "SUPPORT")))
    End Sub

    <Fact>
    Public Sub CAAbout_shows_the_name_version_and_company_and_no_licence_expiry_without_a_key()
        Dim plugin = Started()
        Dim labels As String() = Nothing
        Dim licenceShown As Boolean = True
        WithDialogs(AddressOf plugin.SHOWabout,
            Sub(form)
                labels = {form.Text, Find(Of Label)(form, "lblProductName").Text, Find(Of Label)(form, "lblVersion").Text, Find(Of Label)(form, "lblCompanyName").Text}
                licenceShown = Find(Of Label)(form, "lblLicense").Visible
                Find(Of Button)(form, "btnOK").PerformClick()
            End Sub)
        ' The version label is compared with the plug-in's private field, read by reflection, so
        ' the test follows whatever version that field holds.
        Assert.Equal({"About CAD Assist", "CAD Assist", "Version " & CStr(GetField(plugin, "current_version_string")), "zalmeRo"}, labels)
        ' Without a key, the licence label stays hidden.
        Assert.False(licenceShown)
    End Sub

    ' ---- helpers ----

    Private Shared Function Started() As Cad_Assistor
        NewDrawing()
        Return HousekeepingTests.NewPlugin()
    End Function

    ''' <summary>Answers a folder dialog as a user who picks this folder and presses OK.</summary>
    Private Shared Sub PickFolder(form As Form, folder As String)
        ' The form passed in must be CommonDialog's nonpublic nested DialogForm. Its private field
        ' owner gives the FolderBrowserDialog, whose SelectedPath is set before DialogResult OK
        ' closes the modal form. If the nested type or the field is not found, GetField or
        ' GetValue fails with a NullReferenceException.
        Dim owner = GetType(CommonDialog).GetNestedType("DialogForm", BindingFlags.NonPublic).GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)
        DirectCast(owner.GetValue(form), FolderBrowserDialog).SelectedPath = folder
        form.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>Types the names of a New_Project dialog, in the order of its fields.</summary>
    Private Shared Sub Fill(form As Form, ParamArray values As String())
        ' The values must come in this order and number at least eight; otherwise values(i)
        ' throws.
        Dim names = {"ProjectName", "PrefixTitleBlock", "PrefixLayoutBlock", "PrefixPresentationDrawing", "PrefixMainDrawing", "WorkingDwgRevisionNumber", "PrefixSignature", "DefaultCADSettingsFile"}
        For i = 0 To names.Length - 1
            Find(Of TextBox)(form, "txb" & names(i)).Text = values(i)
        Next
    End Sub

    ''' <summary>
    ''' Open_ProjectSettings fills settings through its argument. If it finds nothing to read,
    ''' settings stays Nothing and the NotNull assertion fails.
    ''' </summary>
    Private Shared Function Read(project As String) As ProjectSettings_Drafting
        Dim settings As ProjectSettings_Drafting = Nothing
        Dim use_memory = True
        Drafting_Project_Settings_Helper.Open_ProjectSettings(project, settings, use_memory)
        Assert.NotNull(settings)
        Return settings
    End Function

End Class
