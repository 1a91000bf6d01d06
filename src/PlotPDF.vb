' Runs a WinForms dialog that picks PDF plot options (paper size, plot style table and three
' lineweight and transparency flags) and keeps named presets of them in a JSON file under the
' user's application data folder. On load, the form makes sure the JSON file exists, fills the
' paper size and style table lists from AutoCAD, rebuilds the preset list and restores the last
' choice from My.Settings. Choosing a preset copies it from the in-memory list
' plot_settings_data_from_JSON into the controls. Add/update, import and delete each rewrite the
' JSON file and then call RefreshPlotSettingsComboBox so the list and combo box match the file
' again. OK stores the final choice in My.Settings, and the "New.." entry falls back on those
' values the next time the form opens.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports CAD_Assist_Common_Library.CA_Common_Functions
Imports Newtonsoft.Json
Imports Autodesk.AutoCAD.EditorInput
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports CAD_Assist_Common_Library

Public Class PlotPDF
    ''' <summary>
    ''' Restores the preset chosen last time. If no name was saved, the saved name is "New..", or
    ''' that name is no longer in the combo box, the form shows "New.." and fills its fields from
    ''' the loose values in My.Settings. Otherwise it selects the saved name, and the
    ''' SelectedIndexChanged handler fills the fields from the JSON data.
    ''' </summary>
    Public Sub Load_previous_settings()
        If (My.Settings.PLot_Previous_Setting = "" Or My.Settings.PLot_Previous_Setting = new_plot_Settings_name) Then

            cmbPreviousSettings.Text = new_plot_Settings_name
            typical_Entries_of_other_fields()

        Else
            ' This only works after RefreshPlotSettingsComboBox has filled the items. A preset
            ' deleted since the last run, for example, fails this test and falls back to "New..".
            If cmbPreviousSettings.Items.Contains(My.Settings.PLot_Previous_Setting) Then
                cmbPreviousSettings.SelectedItem = My.Settings.PLot_Previous_Setting
            Else
                cmbPreviousSettings.Text = new_plot_Settings_name
                typical_Entries_of_other_fields()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the last-used values from My.Settings into the controls, using default_paper_size and
    ''' default_ctb when a stored string is empty. The three check boxes simply mirror the stored
    ''' Booleans.
    ''' </summary>
    Public Sub typical_Entries_of_other_fields()
        If My.Settings.Plot_PaperSize = "" Then
            cmbPaperSize.Text = default_paper_size
        Else
            cmbPaperSize.Text = My.Settings.Plot_PaperSize
        End If
        If My.Settings.Plot_CTBFile = "" Then
            cmbPlotStyleTable.Text = default_ctb
        Else
            cmbPlotStyleTable.Text = My.Settings.Plot_CTBFile
        End If
        If My.Settings.Plot_Set_PlotObjectLineweights = False Then
            chb_PlotObjectLineweights.Checked = False
        Else
            chb_PlotObjectLineweights.Checked = True
        End If

        If My.Settings.Plot_Set_PlotTransparency = False Then
            chb_PlotTransparency.Checked = False
        Else
            chb_PlotTransparency.Checked = True
        End If
        If My.Settings.Plot_Set_ScaleLineweights = False Then
            chb_ScaleLineweights.Checked = False
        Else
            chb_ScaleLineweights.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' The order matters. The JSON file has to exist before RefreshPlotSettingsComboBox reads it,
    ''' and the paper and style lists have to be filled before a preset selection tests whether they
    ''' contain its values.
    ''' </summary>
    Private Sub PlotPDF_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '' Useful if Json file is missing
        CreateDefaultPlotSettingsJsonIfMissing()
        Load_available_papersize_CTB()

        RefreshPlotSettingsComboBox()
        Load_previous_settings()

    End Sub

    ''' <summary>
    ''' Both fields are set from the combo boxes in btnOK_Click right before save_current_settings
    ''' writes them to My.Settings.
    ''' </summary>
    Dim plot_style_ctb As String
    ''' <summary>
    ''' Placeholder entry, always added last to cmbPreviousSettings, that means "no named preset".
    ''' Add, update and delete refuse to work on it.
    ''' </summary>
    Const new_plot_Settings_name As String = "New.."

    ''' <summary>
    ''' The paper size list comes from this plotter configuration's canonical media names.
    ''' </summary>
    Dim plotter_name As String = "DWG TO PDF.pc3"
    Dim paper_size As String


    ''' <summary>
    ''' Used as the fallback paper size, as the paper size for the default preset and for setting up
    ''' the plotter when its media list is read.
    ''' </summary>
    Const default_paper_size = "ISO_full_bleed_A0_(841.00_x_1189.00_MM)"
    Const default_ctb = "acad.ctb"

    ''' <summary>
    ''' Each array holds one preset as strings: 0 name, 1 paper size, 2 plot style table, then scale
    ''' lineweights, plot object lineweights and plot transparency as Boolean text.
    ''' </summary>
    Dim plot_settings_data_from_JSON As New List(Of String()) ' Will be used in case of editing
    Dim dont_change_settings As Boolean
    Private plot_settings_file_name As String = "Plot Settings.json"
    ''' <summary>
    ''' Full path of the preset file: the user's roaming application data folder, then the common
    ''' library's Company_name folder, then plot_settings_file_name.
    ''' </summary>
    Private plot_settings_file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), CAD_Assist_Common_Library.CA_Common_Functions.Company_name, plot_settings_file_name)

    ''' <summary>
    ''' Appends every plot style sheet name to cmbPlotStyleTable and every canonical media name for
    ''' plotter_name to cmbPaperSize. Any exception is reported in a message box, which can leave
    ''' one or both lists incomplete.
    ''' </summary>
    Public Sub Load_available_papersize_CTB()
        Try

            For Each item As String In PlotSettingsValidator.Current.GetPlotStyleSheetList
                cmbPlotStyleTable.Items.Add(item)
            Next

            ' Add type and alignment
            Using plset As PlotSettings = New PlotSettings(True)

                Dim plsv As PlotSettingsValidator = PlotSettingsValidator.Current
                ' A temporary PlotSettings object has to be tied to the plotter before
                ' GetCanonicalMediaNameList can return that device's paper sizes. It is disposed
                ' at the end of the Using block.
                plsv.SetPlotConfigurationName(plset, plotter_name, default_paper_size)

                For Each item As String In plsv.GetCanonicalMediaNameList(plset)
                    cmbPaperSize.Items.Add(item)
                Next item
            End Using


        Catch ex As System.Exception
            MsgBox("Error Occured " & ex.Message, vbExclamation, CADAssist_name)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the controls from the in-memory preset whose name matches the selection.
    ''' CheckBox_EditSettings drives GroupBoxSettings.Enabled through its CheckedChanged handler.
    ''' </summary>
    Private Sub CmbPreviousSettings_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPreviousSettings.SelectedIndexChanged
        Dim selectedSetting As String = cmbPreviousSettings.Text

        ' For "New.." the edit box is forced on and made read-only, so the settings group stays
        ' editable.
        If selectedSetting = new_plot_Settings_name Then

            ' Disable controls if necessary
            CheckBox_EditSettings.Enabled = False
            CheckBox_EditSettings.Checked = True
        Else
            ' If no preset in the list matches the name, the box stays checked and the group stays
            ' editable.
            CheckBox_EditSettings.Checked = True

            ' Iterate through the plot settings
            For Each setting As String() In plot_settings_data_from_JSON
                ' Only the first preset with this name is applied, because of the Exit For below.
                If setting(0) = selectedSetting Then


                    ' A paper size or style table missing from this machine's lists leaves that
                    ' combo box unchanged and shows a message, while the remaining fields are
                    ' still applied.
                    If cmbPaperSize.Items.Contains(setting(1)) Then
                        cmbPaperSize.SelectedItem = setting(1)
                    Else
                        MsgBox($"Paper Size '{setting(1)}' not found in the list.", vbCritical, CADAssist_name)
                    End If

                    If cmbPlotStyleTable.Items.Contains(setting(2)) Then
                        cmbPlotStyleTable.SelectedItem = setting(2)
                    Else
                        MsgBox($"Plot Style Table '{setting(2)}' not found in the list.", vbCritical, CADAssist_name)
                    End If
                    ' The flags were stored with Boolean.ToString, which gives "True" or "False",
                    ' so a case-insensitive compare with "true" turns them back into Booleans.
                    chb_ScaleLineweights.Checked = String.Equals(setting(3), "true", StringComparison.OrdinalIgnoreCase)
                    chb_PlotObjectLineweights.Checked = String.Equals(setting(4), "true", StringComparison.OrdinalIgnoreCase)
                    chb_PlotTransparency.Checked = String.Equals(setting(5), "true", StringComparison.OrdinalIgnoreCase)

                    ' Enable controls if necessary
                    CheckBox_EditSettings.Enabled = True
                    ' Unchecking locks the settings group, so a loaded preset cannot be changed
                    ' until the user ticks Edit Settings.
                    CheckBox_EditSettings.Checked = False
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds plot_settings_data_from_JSON from the file. A missing file or a read or parse error
    ''' shows a message and leaves the list as it was. A file with no presets empties the list.
    ''' </summary>
    Public Sub ReadPlotSettingsFromJson()
        Dim plotSettingsFilePath As String = CType(plot_settings_file, String)

        If Not File.Exists(plotSettingsFilePath) Then
            MsgBox($"Plot Settings File ""{plotSettingsFilePath}"" not found. Please check.", vbCritical, CADAssist_name)
            Exit Sub
        End If

        Try
            Dim jsonContent As String = File.ReadAllText(plotSettingsFilePath)

            ' Deserialize the JSON content to the PlotSettingsData class
            Dim plotSettingsData As PlotSettingsData = JsonConvert.DeserializeObject(Of PlotSettingsData)(jsonContent)

            ' Deserializing can return Nothing (for example, for an empty file) or a null or empty
            ' plotSettings list. All three cases count as "no presets".
            If plotSettingsData Is Nothing OrElse plotSettingsData.plotSettings Is Nothing OrElse plotSettingsData.plotSettings.Count = 0 Then
                plot_settings_data_from_JSON.Clear()
                Exit Sub
            End If

            plot_settings_data_from_JSON.Clear()
            For Each setting As PlotSetting In plotSettingsData.plotSettings
                ' The element order here sets the indexes that
                ' CmbPreviousSettings_SelectedIndexChanged and RefreshPlotSettingsComboBox read.
                Dim plotSettingArray As String() = {
                    setting.settingName,
                    setting.paperSize,
                    setting.plotStyleTable,
                    setting.scaleLineweights.ToString(),
                    setting.plotObjectLineweights.ToString(),
                    setting.plotTransparency.ToString()
                }
                plot_settings_data_from_JSON.Add(plotSettingArray)


            Next

        Catch ex As System.Exception
            MsgBox("Error reading plot settings JSON: " & ex.Message, vbExclamation, CADAssist_name)
        End Try
    End Sub

    ''' <summary>
    ''' Optionally saves the preset to JSON, then checks that a paper size and a style table are
    ''' present and stores the choice in My.Settings. If either field is empty, the dialog closes
    ''' with DialogResult.Cancel and nothing goes to My.Settings.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If CheckBox_EditSettings.Checked = True Then
            ' "New.." is never offered for saving, so its values reach only My.Settings through
            ' save_current_settings.
            If cmbPreviousSettings.Text <> new_plot_Settings_name Then
                Dim response = MsgBox("Would you like to Add/Update the provided/selected Plot Settings?", vbYesNo, CADAssist_name)
                If response = vbYes Then
                    add_update_plot_settings()
                End If
            End If
        End If


        paper_size = cmbPaperSize.Text
        If paper_size = "" Then
            MsgBox("Please select Paper Size.", vbCritical, CADAssist_name)
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Exit Sub
        End If

        plot_style_ctb = cmbPlotStyleTable.Text
        If plot_style_ctb = "" Then
            MsgBox("Please select Plot Style Table.", vbCritical, CADAssist_name)
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Exit Sub
        End If
        ' paper_size and plot_style_ctb must be assigned above before this call, because
        ' save_current_settings reads those fields and not the combo boxes.
        save_current_settings()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Writes the current choice to the user settings that Load_previous_settings and
    ''' typical_Entries_of_other_fields read next time, then persists them with Save.
    ''' </summary>
    Sub save_current_settings()

        ' The combo box text is stored as typed, which may be "New.." or a name that is not yet in
        ' the JSON file.
        My.Settings.PLot_Previous_Setting = cmbPreviousSettings.Text
        My.Settings.Plot_CTBFile = plot_style_ctb
        My.Settings.Plot_PaperSize = paper_size

        If chb_PlotObjectLineweights.Checked = True Then
            My.Settings.Plot_Set_PlotObjectLineweights = True
        Else
            My.Settings.Plot_Set_PlotObjectLineweights = False
        End If

        If chb_PlotTransparency.Checked = True Then
            My.Settings.Plot_Set_PlotTransparency = True
        Else
            My.Settings.Plot_Set_PlotTransparency = False
        End If
        If chb_ScaleLineweights.Checked = True Then
            My.Settings.Plot_Set_ScaleLineweights = True
        Else
            My.Settings.Plot_Set_ScaleLineweights = False
        End If
        My.Settings.Save()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Writes a preset file holding one entry, "Template_A0_BNW", built from the default paper size
    ''' and style table with all three flags True. It creates the folder first if needed. An
    ''' existing file is left untouched.
    ''' </summary>
    Public Sub CreateDefaultPlotSettingsJsonIfMissing()
        ' Take the target file path as text before proceeding
        Dim plotSettingsFilePath As String = CType(plot_settings_file, String)

        ' Check if the JSON file exists
        If Not File.Exists(plotSettingsFilePath) Then
            ' Ensure the directory exists
            Dim directoryPath As String = Path.GetDirectoryName(plotSettingsFilePath)
            If Not Directory.Exists(directoryPath) Then
                Directory.CreateDirectory(directoryPath)
            End If

            ' Define the default plot setting
            Dim defaultPlotSetting As New PlotSetting With {
            .settingName = "Template_A0_BNW",
            .paperSize = default_paper_size,
            .plotStyleTable = default_ctb,
            .scaleLineweights = True,
            .plotObjectLineweights = True,
            .plotTransparency = True
        }

            ' Create a list of plot settings and add the default plot setting
            Dim plotSettingsData As New PlotSettingsData With {
            .plotSettings = New List(Of PlotSetting) From {defaultPlotSetting}
        }

            ' Serialize the list of plot settings to JSON
            Dim jsonString As String = JsonConvert.SerializeObject(plotSettingsData, Formatting.Indented)

            ' Write the JSON string to the file
            File.WriteAllText(plotSettingsFilePath, jsonString)

        End If
    End Sub
    Private Sub ButtonImport_Click(sender As Object, e As EventArgs) Handles ButtonImport.Click
        import_plot_settings()
    End Sub
    ''' <summary>
    ''' Merges presets from a user-chosen JSON file into the preset file, matching entries by name,
    ''' then writes the file and reloads the combo box.
    ''' </summary>
    Sub import_plot_settings()
        ' Prompt the user to select the JSON file
        Dim openFileDialog As New OpenFileDialog With {
        .Filter = "JSON Files (*.json)|*.json",
        .Title = "Import Plot Settings File"
    }

        If openFileDialog.ShowDialog() <> DialogResult.OK Then
            MsgBox("Import operation cancelled.", vbInformation)
            Exit Sub
        End If

        Dim importFilePath As String = openFileDialog.FileName

        ' Ensure the file exists
        If Not File.Exists(importFilePath) Then
            MsgBox("Selected file not found.", vbCritical)
            Exit Sub
        End If

        ' Deserialize the JSON from the selected file. A file that is not plot settings JSON
        ' leaves importedData Nothing and gets the message below.
        Dim importedData As PlotSettingsData = Nothing
        Try
            ' Only JsonException is caught, which leaves importedData as Nothing. Other errors,
            ' such as a file that cannot be read, are not caught here.
            importedData = JsonConvert.DeserializeObject(Of PlotSettingsData)(File.ReadAllText(importFilePath))
        Catch ex As JsonException
        End Try

        If importedData Is Nothing OrElse importedData.plotSettings Is Nothing OrElse importedData.plotSettings.Count = 0 Then
            MsgBox("Imported file does not contain valid plot settings.", vbCritical)
            Exit Sub
        End If

        ' Load existing settings from JSON file if present
        Dim existingData As PlotSettingsData = Nothing
        If File.Exists(plot_settings_file) Then
            ' The current preset file is parsed without a Try, so a malformed file stops the
            ' import with an exception.
            existingData = JsonConvert.DeserializeObject(Of PlotSettingsData)(File.ReadAllText(plot_settings_file))
        End If

        ' Initialize existing data if null
        If existingData Is Nothing Then
            existingData = New PlotSettingsData With {.plotSettings = New List(Of PlotSetting)}
        End If

        ' Track import status
        Dim importCount As Integer = 0

        ' Process each imported setting
        For Each setting In importedData.plotSettings
            ' Check if the setting already exists
            Dim existingSetting = existingData.plotSettings.FirstOrDefault(Function(s) s.settingName = setting.settingName)

            ' New presets are added to existingData as the loop runs. So if the imported file
            ' itself holds two presets with the same name, the second one finds the first and
            ' prompts for it.
            If existingSetting IsNot Nothing Then
                ' Prompt user for action if the setting already exists
                Dim response = MsgBox($"Setting '{setting.settingName}' already exists. Overwrite?", vbQuestion Or vbYesNoCancel, CADAssist_name)
                ' Cancel returns before anything is written, so overwrites already accepted in
                ' this run are discarded along with the rest.
                If response = vbCancel Then
                    ' User selected Cancel, stop importing
                    Exit Sub
                ElseIf response = vbNo Then
                    ' User selected No, skip this setting
                    Continue For
                ElseIf response = vbYes Then
                    ' Overwrite existing setting
                    existingSetting.paperSize = setting.paperSize
                    existingSetting.plotStyleTable = setting.plotStyleTable
                    existingSetting.scaleLineweights = setting.scaleLineweights
                    existingSetting.plotObjectLineweights = setting.plotObjectLineweights
                    existingSetting.plotTransparency = setting.plotTransparency
                    importCount += 1
                End If
            Else
                ' Add new setting
                existingData.plotSettings.Add(setting)
                ' The count covers added presets and accepted overwrites. Skipped presets are not
                ' counted.
                importCount += 1
            End If
        Next

        ' Serialize the updated data to JSON
        Dim jsonString As String = JsonConvert.SerializeObject(existingData, Formatting.Indented)

        ' Write the updated JSON string to the file
        File.WriteAllText(plot_settings_file, jsonString)

        ' The count is reported even when it is zero, for example when every duplicate was
        ' answered No. The file is still rewritten in that case.
        MsgBox($"{importCount} setting(s) imported successfully.", vbInformation, CADAssist_name)

        ' Refresh the combo box with the new settings
        RefreshPlotSettingsComboBox()
    End Sub

    Private Sub ButtonExport_Click(sender As Object, e As EventArgs) Handles ButtonExport.Click
        export_plot_settings_json_file()
    End Sub
    ''' <summary>
    ''' Copies the preset file as-is to a path the user picks, overwriting any file already there.
    ''' The default file name is the preset file's own name.
    ''' </summary>
    Sub export_plot_settings_json_file()
        ' Prompt the user to choose the export location

        Dim saveFileDialog As New SaveFileDialog With {
            .Filter = "JSON Files (*.json)|*.json",
            .Title = "Exporting Plot Settings File",
            .DefaultExt = "json",
            .AddExtension = True,
            .FileName = plot_settings_file_name
        }

        If saveFileDialog.ShowDialog() = DialogResult.OK Then
            Dim exportPath As String = saveFileDialog.FileName

            Try
                ' Copy the current plot settings file to the selected location
                File.Copy(plot_settings_file, exportPath, True)
                MsgBox("Plot settings exported successfully to:" & vbCrLf & exportPath, vbInformation, CADAssist_name)
            Catch ex As System.Exception
                MsgBox("Error copying file: " & ex.Message, vbExclamation, CADAssist_name)
            End Try
        End If
    End Sub

    Private Sub ButtonAddEdit_Click(sender As Object, e As EventArgs) Handles ButtonAddEdit.Click
        add_update_plot_settings()



    End Sub
    ''' <summary>
    ''' Saves the form's current values under the name in cmbPreviousSettings. A new name is
    ''' appended. An existing name is overwritten only while Edit Settings is checked. The file is
    ''' then rewritten and the combo box reloaded. Blank names and "New.." are refused.
    ''' </summary>
    Sub add_update_plot_settings()
        ' Get the current setting name from the combo box
        Dim currentSettingName As String = cmbPreviousSettings.Text

        ' Check if the name is valid (not "New.." or empty)
        If currentSettingName = new_plot_Settings_name OrElse String.IsNullOrWhiteSpace(currentSettingName) Then
            MsgBox("Please provide a valid name for the plot setting before adding or updating it.", vbInformation, CADAssist_name)
            Exit Sub
        End If

        ' Create a new plot setting based on the current form values
        Dim newSetting As New PlotSetting With {
        .settingName = currentSettingName,
        .paperSize = cmbPaperSize.Text,
        .plotStyleTable = cmbPlotStyleTable.Text,
        .scaleLineweights = chb_ScaleLineweights.Checked,
        .plotObjectLineweights = chb_PlotObjectLineweights.Checked,
        .plotTransparency = chb_PlotTransparency.Checked
    }

        ' Load existing settings from JSON file if present
        Dim existingData As PlotSettingsData = Nothing
        ' If the file exists but cannot be parsed, the exception is not caught here. If
        ' deserializing returns Nothing, an empty preset list is used instead.
        If File.Exists(plot_settings_file) Then
            Dim jsonContent As String = File.ReadAllText(plot_settings_file)
            existingData = JsonConvert.DeserializeObject(Of PlotSettingsData)(jsonContent)
        End If

        ' Initialize existing data if null
        If existingData Is Nothing Then
            existingData = New PlotSettingsData With {.plotSettings = New List(Of PlotSetting)}
        End If

        ' Check if the setting already exists
        Dim existingSetting = existingData.plotSettings.FirstOrDefault(Function(s) s.settingName = currentSettingName)

        ' Names are matched with the = operator, and only the first match is updated.
        If existingSetting IsNot Nothing Then
            ' Update existing setting
            If CheckBox_EditSettings.Checked = True Then


                existingSetting.paperSize = newSetting.paperSize
                existingSetting.plotStyleTable = newSetting.plotStyleTable
                existingSetting.scaleLineweights = newSetting.scaleLineweights
                existingSetting.plotObjectLineweights = newSetting.plotObjectLineweights
                existingSetting.plotTransparency = newSetting.plotTransparency
                MsgBox($"Plot setting '{currentSettingName}' updated successfully.", vbInformation, CADAssist_name)
                CheckBox_EditSettings.Checked = False
            Else
                ' Returns before writing, so the file stays as it was when the user has not
                ' unlocked editing.
                MsgBox($"If you wish to update Plot setting '{currentSettingName}', then Click the option to Edit Settings first.", vbInformation, CADAssist_name)
                Exit Sub
            End If

        Else
            ' Add new setting
            existingData.plotSettings.Add(newSetting)
            MsgBox($"New plot setting '{currentSettingName}' added successfully.", vbInformation, CADAssist_name)
            ' Unchecking locks the settings group again after a successful add.
            CheckBox_EditSettings.Checked = False
        End If


        ' Serialize the updated data to JSON
        Dim newJsonString As String = JsonConvert.SerializeObject(existingData, Formatting.Indented)

        ' Write the updated JSON string to the file
        File.WriteAllText(plot_settings_file, newJsonString)

        ' Refresh the combo box with the updated settings
        RefreshPlotSettingsComboBox()


    End Sub
    ''' <summary>
    ''' Removes every preset with the selected name from the JSON file after confirmation, then
    ''' rebuilds the combo box and picks a new selection.
    ''' </summary>
    Private Sub ButtonDelete_Click(sender As Object, e As EventArgs) Handles ButtonDelete.Click
        ' Get the current setting name from the combo box

        Dim settingNameToDelete As String = cmbPreviousSettings.Text

        ' Check if the name is valid (not "New.." or empty)
        If settingNameToDelete = new_plot_Settings_name OrElse String.IsNullOrWhiteSpace(settingNameToDelete) Then
            MsgBox("Please select a valid setting to delete.", vbInformation, CADAssist_name)
            Exit Sub
        End If

        ' Confirm deletion with the user
        Dim confirmation = MsgBox($"Are you sure you want to delete the plot setting '{settingNameToDelete}'?", vbYesNo Or vbQuestion, CADAssist_name)
        If confirmation <> vbYes Then
            Exit Sub
        End If

        ' Load existing settings from JSON file if present
        If Not File.Exists(plot_settings_file) Then
            MsgBox("Plot settings file not found.", vbCritical, CADAssist_name)
            Exit Sub
        End If


        ' The file is parsed without a Try, so a malformed file throws here rather than showing
        ' the corrupted-data message.
        Dim existingData = JsonConvert.DeserializeObject(Of PlotSettingsData)(File.ReadAllText(plot_settings_file))

        If existingData Is Nothing OrElse existingData.plotSettings Is Nothing Then
            MsgBox("Plot settings data is empty or corrupted.", vbCritical, CADAssist_name)
            Exit Sub
        End If

        ' Remove the setting if it exists
        Dim removedCount As Integer = existingData.plotSettings.RemoveAll(Function(s) s.settingName = settingNameToDelete)

        ' RemoveAll deletes every entry with the name, so duplicates go together. The file is
        ' rewritten only when something was removed.
        If removedCount > 0 Then
            ' Serialize the updated data back to JSON
            Dim updatedJsonString As String = JsonConvert.SerializeObject(existingData, Formatting.Indented)

            ' Write the updated JSON string back to the file
            File.WriteAllText(plot_settings_file, updatedJsonString)

            MsgBox($"Plot setting '{settingNameToDelete}' deleted successfully.", vbInformation, CADAssist_name)
            cmbPreviousSettings.Items.Remove(settingNameToDelete)
            ' The next step clears and refills the items anyway, so this removal and reset only
            ' matter until then.
            cmbPreviousSettings.SelectedIndex = -1


        Else
            MsgBox($"Plot setting '{settingNameToDelete}' was not found.", vbExclamation, CADAssist_name)
        End If

        ' Refresh the combo box with the updated settings
        RefreshPlotSettingsComboBox()
        ' The combo box always ends with "New..", so a count of 1 means no presets are left and
        ' index 0 is "New..". With presets left, Load_previous_settings reselects the last saved
        ' name, or falls back to "New.." if that name was just deleted.
        If cmbPreviousSettings.Items.Count > 1 Then
            Load_previous_settings()
        Else
            cmbPreviousSettings.SelectedIndex = 0
        End If


    End Sub

    ''' <summary>
    ''' Rereads the JSON file and refills cmbPreviousSettings with preset names in file order, with
    ''' "New.." last. Because the read keeps the old list on failure, a bad file leaves the previous
    ''' names listed.
    ''' </summary>
    Private Sub RefreshPlotSettingsComboBox()
        ' Reload plot settings from JSON file
        ReadPlotSettingsFromJson()

        ' Clear the combo box before adding new items
        cmbPreviousSettings.Items.Clear()

        ' Add all setting names from JSON data to the combo box
        For i = 0 To plot_settings_data_from_JSON.Count - 1
            ' Element 0 of each array is the preset name.
            cmbPreviousSettings.Items.Add(plot_settings_data_from_JSON(i)(0))
        Next

        ' Add "New.." as the last option in the combo box
        cmbPreviousSettings.Items.Add(new_plot_Settings_name)
    End Sub

    ''' <summary>
    ''' Ticking Edit Settings is the only switch that makes the settings group editable. Code
    ''' elsewhere sets this box to lock and unlock the fields.
    ''' </summary>
    Private Sub CheckBox_EditSettings_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_EditSettings.CheckedChanged
        GroupBoxSettings.Enabled = CheckBox_EditSettings.Checked


    End Sub
End Class
