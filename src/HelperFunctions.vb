' Copies a chosen drafting project's settings into the application's persisted user settings,
' turning each boolean flag into a "Yes" or "No" string, and then saves them so they outlast the
' session.
Imports CAD_Assist_Common_Library

Public Class HelperFunctions
    Private Shared ProjectWB As Object
    Private Shared settings_file_error As Boolean


    'This subroutine is to update the "MySettings" after a new setting file has been selected
    Public Shared Sub update_memory_from_settings(ByVal New_Project_Settings As ProjectSettings_Drafting)
        With My.Settings
            ' Every setting is overwritten unconditionally, so values from the previous project
            ' never survive; passing Nothing throws here, on the first member access.
            .SETProjectName = New_Project_Settings.ProjectName
            .SETTitleBName = New_Project_Settings.PrefixTitleBlock
            .SETXRefBName = New_Project_Settings.PrefixLayoutBlock
            .SETSufPres = New_Project_Settings.PrefixPresentationDrawing
            .SETSufXRef = New_Project_Settings.PrefixMainDrawing
            .SETWorkRev = New_Project_Settings.WorkingDwgRevisionNumber
            .SETAttSign = New_Project_Settings.PrefixSignature
            ' Booleans are stored as text, so True becomes "Yes" and False becomes "No".
            .SETStorageDate = If(New_Project_Settings.IncludeDateInLastRev, "Yes", "No")
            .SETAttachDraft = If(New_Project_Settings.AttachDetachDraft, "Yes", "No")
            .SETBindLayBlock = If(New_Project_Settings.BindLayoutBlock, "Yes", "No")
            .SETRevCloudControl = If(New_Project_Settings.RevCloudLayerControl, "Yes", "No")
            .SETTemplatefilename = New_Project_Settings.DefaultCADSettingsFile
            .SETTexttoText = If(New_Project_Settings.ShiftTextToTextLayer, "Yes", "No")
            .SETHatchtoHatch = If(New_Project_Settings.ShiftHatchToHatchLayer, "Yes", "No")
            .SETDimtoDim = If(New_Project_Settings.ShiftDimToDimLayer, "Yes", "No")
            .SETColorbyLayer = If(New_Project_Settings.ShowColorsByLayer, "Yes", "No")
            .SETCheck0Layer = If(New_Project_Settings.CheckEntitiesInLayer0, "Yes", "No")
        End With
        ' Without Save the new values would stay in memory only and be lost when the application
        ' closes.
        My.Settings.Save()
    End Sub


End Class
