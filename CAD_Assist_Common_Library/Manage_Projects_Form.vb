''' <summary>
''' Shows the settings of the project in selectedProjectFolder, read-only. Opened by
''' Manageproject.
''' </summary>
Public Class Manage_Projects_Form

    ''' <summary>The project folder, which holds SUPPORT.</summary>
    Public selectedProjectFolder As String

    Private Sub Manage_Projects_Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "Project Settings - " & CADAssist_name
        lblProjectFolder.Text = "Project Folder: " & selectedProjectFolder
        lvwSettings.Items.Clear()

        Dim settings As ProjectSettings_Drafting = Nothing
        Dim use_memory As Boolean = False
        Drafting_Project_Settings_Helper.Open_ProjectSettings(selectedProjectFolder, settings, use_memory)
        If settings Is Nothing Then
            lvwSettings.Items.Add("Project Settings could not be read.")
            Exit Sub
        End If

        ' One line a setting, in the order the settings file holds them; booleans as Yes/No.
        For Each setting_property In GetType(ProjectSettings_Drafting).GetProperties()
            Dim value As Object = setting_property.GetValue(settings, Nothing)
            Dim value_text As String
            If TypeOf value Is Boolean Then
                value_text = If(CBool(value), "Yes", "No")
            Else
                value_text = CStr(value)
            End If
            lvwSettings.Items.Add(New ListViewItem({setting_property.Name, value_text}))
        Next
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

End Class
