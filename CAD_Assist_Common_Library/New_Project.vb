Imports System.IO

''' <summary>
''' Creates a project's settings file ("New") or edits an existing one ("Modify"). Opened by
''' CANewProject and CAModifyProjectSettings, which set project_settings_work and
''' Project_directory before ShowDialog.
''' </summary>
Public Class New_Project

    ''' <summary>"New" writes a new settings file; "Modify" loads and rewrites the existing one.</summary>
    Public project_settings_work As String
    ''' <summary>The project folder, which holds (or will hold) SUPPORT.</summary>
    Public Project_directory As String

    ''' <summary>
    ''' Characters that break the file-name patterns (Dir with "*"), block and layer names the
    ''' prefixes and the settings file name end up in.
    ''' </summary>
    Private ReadOnly name_invalid_chars As Char() = {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}

    Private Sub New_Project_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblProjectFolder.Text = "Project Folder: " & Project_directory

        If project_settings_work = "Modify" Then
            Text = "Modify Project Settings"
            Dim settings As ProjectSettings_Drafting = Nothing
            Dim use_memory As Boolean = False
            Drafting_Project_Settings_Helper.Open_ProjectSettings(Project_directory, settings, use_memory)
            If settings Is Nothing Then
                ' The fields stay empty; OK writes complete settings over the unreadable file.
                MsgBox("Project Settings in " & Project_directory & Project_Settings_PathAndFile & " could not be read." & vbNewLine &
                       "Please provide all the settings again, or Cancel.", MsgBoxStyle.Critical, CADAssist_name)
            Else
                fill_fields(settings)
            End If
        Else
            Text = "New Project"
        End If
    End Sub

    Private Sub fill_fields(ByVal settings As ProjectSettings_Drafting)
        txbProjectName.Text = settings.ProjectName
        txbPrefixTitleBlock.Text = settings.PrefixTitleBlock
        txbPrefixLayoutBlock.Text = settings.PrefixLayoutBlock
        txbPrefixPresentationDrawing.Text = settings.PrefixPresentationDrawing
        txbPrefixMainDrawing.Text = settings.PrefixMainDrawing
        txbWorkingDwgRevisionNumber.Text = settings.WorkingDwgRevisionNumber
        txbPrefixSignature.Text = settings.PrefixSignature
        txbDefaultCADSettingsFile.Text = settings.DefaultCADSettingsFile
        chbIncludeDateInLastRev.Checked = settings.IncludeDateInLastRev
        chbAttachDetachDraft.Checked = settings.AttachDetachDraft
        chbBindLayoutBlock.Checked = settings.BindLayoutBlock
        chbRevCloudLayerControl.Checked = settings.RevCloudLayerControl
        chbShiftTextToTextLayer.Checked = settings.ShiftTextToTextLayer
        chbShiftHatchToHatchLayer.Checked = settings.ShiftHatchToHatchLayer
        chbShiftDimToDimLayer.Checked = settings.ShiftDimToDimLayer
        chbShowColorsByLayer.Checked = settings.ShowColorsByLayer
        chbCheckEntitiesInLayer0.Checked = settings.CheckEntitiesInLayer0
    End Sub

    Private Function settings_from_fields() As ProjectSettings_Drafting
        Dim settings As New ProjectSettings_Drafting
        With settings
            .ProjectName = txbProjectName.Text.Trim()
            .PrefixTitleBlock = txbPrefixTitleBlock.Text.Trim()
            .PrefixLayoutBlock = txbPrefixLayoutBlock.Text.Trim()
            .PrefixPresentationDrawing = txbPrefixPresentationDrawing.Text.Trim()
            .PrefixMainDrawing = txbPrefixMainDrawing.Text.Trim()
            .WorkingDwgRevisionNumber = txbWorkingDwgRevisionNumber.Text.Trim()
            .PrefixSignature = txbPrefixSignature.Text.Trim()
            .DefaultCADSettingsFile = txbDefaultCADSettingsFile.Text.Trim()
            .IncludeDateInLastRev = chbIncludeDateInLastRev.Checked
            .AttachDetachDraft = chbAttachDetachDraft.Checked
            .BindLayoutBlock = chbBindLayoutBlock.Checked
            .RevCloudLayerControl = chbRevCloudLayerControl.Checked
            .ShiftTextToTextLayer = chbShiftTextToTextLayer.Checked
            .ShiftHatchToHatchLayer = chbShiftHatchToHatchLayer.Checked
            .ShiftDimToDimLayer = chbShiftDimToDimLayer.Checked
            .ShowColorsByLayer = chbShowColorsByLayer.Checked
            .CheckEntitiesInLayer0 = chbCheckEntitiesInLayer0.Checked
        End With
        Return settings
    End Function

    ''' <summary>
    ''' The checks the readers of the settings rely on. The prefixes are matched against the
    ''' start of drawing, block and attribute names with LSet/Substring of their length, so an
    ''' empty prefix would match every name. Shows the first failure and returns False.
    ''' </summary>
    Private Function settings_valid(ByVal settings As ProjectSettings_Drafting) As Boolean
        Dim fault As String = ""
        With settings
            If .ProjectName = "" Then
                fault = "Please provide the Project Name."
            ElseIf Not prefix_valid(.PrefixTitleBlock) Then
                fault = "Please provide the Title Block Name Prefix, without \ / : * ? "" < > |."
            ElseIf Not prefix_valid(.PrefixLayoutBlock) Then
                fault = "Please provide the Layout Block Name Prefix, without \ / : * ? "" < > |."
            ElseIf Not prefix_valid(.PrefixPresentationDrawing) Then
                fault = "Please provide the Presentation Dwg Name Prefix, without \ / : * ? "" < > |."
            ElseIf Not prefix_valid(.PrefixMainDrawing) Then
                fault = "Please provide the Main (XRef) Dwg Name Prefix, without \ / : * ? "" < > |."
            ElseIf .PrefixMainDrawing.StartsWith(.PrefixPresentationDrawing, StringComparison.Ordinal) Then
                ' Drawings are tested for the Presentation prefix first, so Main Dwgs whose names
                ' start with it would be taken for Presentation Dwgs.
                fault = "The Main (XRef) Dwg Name Prefix must not start with the Presentation Dwg Name Prefix."
            ElseIf .WorkingDwgRevisionNumber = "" Then
                fault = "Please provide the Working Dwg Revision, written into the REVISION attribute of working Dwgs."
            ElseIf Not prefix_valid(.PrefixSignature) Then
                fault = "Please provide the Signature Prefix, without \ / : * ? "" < > |."
            ElseIf Not prefix_valid(.DefaultCADSettingsFile) OrElse Path.GetExtension(.DefaultCADSettingsFile) <> "" Then
                fault = "Please provide the CAD Settings File as a bare name, without folder or extension:" & vbNewLine &
                        "SUPPORT\<name>.dwg and SUPPORT\<name>.las are used."
            End If
        End With

        If fault <> "" Then
            MsgBox(fault, MsgBoxStyle.Critical, CADAssist_name)
            Return False
        End If
        Return True
    End Function

    Private Function prefix_valid(ByVal prefix As String) As Boolean
        Return prefix <> "" AndAlso prefix.IndexOfAny(name_invalid_chars) < 0
    End Function

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim settings As ProjectSettings_Drafting = settings_from_fields()
        If Not settings_valid(settings) Then Exit Sub

        If project_settings_work = "New" AndAlso File.Exists(Project_directory & Project_Settings_PathAndFile) Then
            MsgBox("A Project already exists in the selected Project Folder. Kindly Check.", MsgBoxStyle.Critical, CADAssist_name)
            Exit Sub
        End If

        Try
            Drafting_Project_Settings_Helper.Save_ProjectSettings(Project_directory, settings)
        Catch ex As System.Exception
            MsgBox("Project Settings could not be saved: " & ex.Message, MsgBoxStyle.Critical, CADAssist_name)
            Exit Sub
        End Try

        DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

End Class
