''' <summary>
''' Values and helpers shared by every part of the plug-in. As a Module its members are reachable
''' unqualified wherever the namespace CAD_Assist_Common_Library is imported.
''' </summary>
Public Module CA_Common_Functions

    ''' <summary>
    ''' Program name, used as the title of every message box. The plug-in's Initialize sets it
    ''' before anything else runs; it starts empty rather than Nothing, so titles and paths built
    ''' from it never fail.
    ''' </summary>
    Public CADAssist_name As String = ""

    ''' <summary>
    ''' Company name, set by Initialize. PlotPDF builds its AppData folder from it, so it starts
    ''' empty rather than Nothing.
    ''' </summary>
    Public Company_name As String = ""

    ''' <summary>
    ''' Program version as major + minor / 10 (3.4 for version 3.4.7), set by Initialize.
    ''' </summary>
    Public current_version As Double

    ''' <summary>
    ''' The project settings file, relative to the project folder. It is joined to the folder
    ''' without a separator, so it starts with "\". Its presence marks a folder as a project.
    ''' </summary>
    Public Const Project_Settings_PathAndFile As String = "\SUPPORT\Project Settings.xlsx"

    ''' <summary>
    ''' Lets the user choose a project folder. Returns the folder, or exactly "Error" when the
    ''' user cancels or the folder holds no project settings file.
    ''' </summary>
    Public Function select_drafting_folder_settings() As String
        Dim folderBrowse As New FolderBrowserDialog
        folderBrowse.Description = "Select the Project Folder (the Folder holding SUPPORT): "
        folderBrowse.ShowNewFolderButton = False

        If folderBrowse.ShowDialog() <> DialogResult.OK Then Return "Error"

        Dim project_folder As String = folderBrowse.SelectedPath
        If Not System.IO.File.Exists(project_folder & Project_Settings_PathAndFile) Then
            MsgBox("No Project found in the selected Folder: " & project_folder & vbNewLine &
                   "SUPPORT\Project Settings.xlsx does not exist. Aborting..", vbCritical + vbOKOnly, CADAssist_name)
            Return "Error"
        End If

        Return project_folder
    End Function

End Module
