Imports System.Globalization
Imports System.IO

''' <summary>
''' Reads and writes a project's drafting settings: the workbook SUPPORT\Project Settings.xlsx in
''' the project folder, read and written through Excel. Its first sheet holds one row a setting:
''' column A the property name of ProjectSettings_Drafting, column B the value (booleans as "Yes"
''' or "No"). The list ends at the first row with an empty column A.
''' </summary>
Public Module Drafting_Project_Settings_Helper

    ''' <summary>Highest row read; a settings sheet holds 17.</summary>
    Private Const last_settings_row As Integer = 200

    ''' <summary>
    ''' Reads the project settings of project folder Project_folder (the folder that holds
    ''' SUPPORT). settings is left Nothing when the folder holds no settings file or the file
    ''' cannot be read or lacks a setting; use_memory is then set False. Otherwise use_memory
    ''' keeps the caller's value, which tells the caller whether to copy the settings into its
    ''' user settings.
    ''' </summary>
    Public Sub Open_ProjectSettings(ByVal Project_folder As String, ByRef settings As ProjectSettings_Drafting, ByRef use_memory As Boolean)
        settings = Nothing
        Dim settings_file As String = Project_folder & Project_Settings_PathAndFile
        If Not File.Exists(settings_file) Then
            use_memory = False
            Exit Sub
        End If

        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim xlApp As Object = Nothing
        Dim xlBook As Object = Nothing
        Try
            xlApp = New Microsoft.Office.Interop.Excel.Application()
            xlBook = xlApp.Workbooks.Open(settings_file, ReadOnly:=True)
            Dim xlSheet As Object = xlBook.Sheets(1)
            For row As Integer = 1 To last_settings_row
                Dim setting_name As Object = xlSheet.Cells(row, 1).Value
                If setting_name Is Nothing OrElse Convert.ToString(setting_name, CultureInfo.InvariantCulture).Trim() = "" Then Exit For
                values(Convert.ToString(setting_name, CultureInfo.InvariantCulture).Trim()) = xlSheet.Cells(row, 2).Value
            Next

            Dim read_settings As New ProjectSettings_Drafting
            With read_settings
                .ProjectName = text_value(values, "ProjectName")
                .PrefixTitleBlock = text_value(values, "PrefixTitleBlock")
                .PrefixLayoutBlock = text_value(values, "PrefixLayoutBlock")
                .PrefixPresentationDrawing = text_value(values, "PrefixPresentationDrawing")
                .PrefixMainDrawing = text_value(values, "PrefixMainDrawing")
                .WorkingDwgRevisionNumber = text_value(values, "WorkingDwgRevisionNumber")
                .PrefixSignature = text_value(values, "PrefixSignature")
                .DefaultCADSettingsFile = text_value(values, "DefaultCADSettingsFile")
                .IncludeDateInLastRev = yes_no_value(values, "IncludeDateInLastRev")
                .AttachDetachDraft = yes_no_value(values, "AttachDetachDraft")
                .BindLayoutBlock = yes_no_value(values, "BindLayoutBlock")
                .RevCloudLayerControl = yes_no_value(values, "RevCloudLayerControl")
                .ShiftTextToTextLayer = yes_no_value(values, "ShiftTextToTextLayer")
                .ShiftHatchToHatchLayer = yes_no_value(values, "ShiftHatchToHatchLayer")
                .ShiftDimToDimLayer = yes_no_value(values, "ShiftDimToDimLayer")
                .ShowColorsByLayer = yes_no_value(values, "ShowColorsByLayer")
                .CheckEntitiesInLayer0 = yes_no_value(values, "CheckEntitiesInLayer0")
            End With
            settings = read_settings
        Catch ex As System.Exception
            ' An unreadable file or a missing or wrong value counts as no settings.
            settings = Nothing
            use_memory = False
        Finally
            close_excel(xlApp, xlBook)
        End Try
    End Sub

    ''' <summary>
    ''' Writes settings as the settings file of project folder Project_folder, creating its
    ''' SUPPORT folder. The workbook is saved under a temporary name first, so an existing file
    ''' is replaced only by a complete one. Errors are left to the caller.
    ''' </summary>
    Public Sub Save_ProjectSettings(ByVal Project_folder As String, ByVal settings As ProjectSettings_Drafting)
        Dim settings_file As String = Project_folder & Project_Settings_PathAndFile
        Directory.CreateDirectory(Project_folder & "\SUPPORT")
        Dim temp_file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")

        Try
            Dim xlApp As Object = Nothing
            Dim xlBook As Object = Nothing
            Try
                xlApp = New Microsoft.Office.Interop.Excel.Application()
                xlBook = xlApp.Workbooks.Add(System.Reflection.Missing.Value)
                Dim xlSheet As Object = xlBook.Sheets(1)
                xlSheet.Name = "Project Settings"
                With settings
                    write_row(xlSheet, 1, "ProjectName", .ProjectName)
                    write_row(xlSheet, 2, "PrefixTitleBlock", .PrefixTitleBlock)
                    write_row(xlSheet, 3, "PrefixLayoutBlock", .PrefixLayoutBlock)
                    write_row(xlSheet, 4, "PrefixPresentationDrawing", .PrefixPresentationDrawing)
                    write_row(xlSheet, 5, "PrefixMainDrawing", .PrefixMainDrawing)
                    write_row(xlSheet, 6, "WorkingDwgRevisionNumber", .WorkingDwgRevisionNumber)
                    write_row(xlSheet, 7, "PrefixSignature", .PrefixSignature)
                    write_row(xlSheet, 8, "DefaultCADSettingsFile", .DefaultCADSettingsFile)
                    write_row(xlSheet, 9, "IncludeDateInLastRev", If(.IncludeDateInLastRev, "Yes", "No"))
                    write_row(xlSheet, 10, "AttachDetachDraft", If(.AttachDetachDraft, "Yes", "No"))
                    write_row(xlSheet, 11, "BindLayoutBlock", If(.BindLayoutBlock, "Yes", "No"))
                    write_row(xlSheet, 12, "RevCloudLayerControl", If(.RevCloudLayerControl, "Yes", "No"))
                    write_row(xlSheet, 13, "ShiftTextToTextLayer", If(.ShiftTextToTextLayer, "Yes", "No"))
                    write_row(xlSheet, 14, "ShiftHatchToHatchLayer", If(.ShiftHatchToHatchLayer, "Yes", "No"))
                    write_row(xlSheet, 15, "ShiftDimToDimLayer", If(.ShiftDimToDimLayer, "Yes", "No"))
                    write_row(xlSheet, 16, "ShowColorsByLayer", If(.ShowColorsByLayer, "Yes", "No"))
                    write_row(xlSheet, 17, "CheckEntitiesInLayer0", If(.CheckEntitiesInLayer0, "Yes", "No"))
                End With
                xlBook.SaveAs(temp_file)
            Finally
                close_excel(xlApp, xlBook)
            End Try
            File.Copy(temp_file, settings_file, True)
        Finally
            If File.Exists(temp_file) Then File.Delete(temp_file)
        End Try
    End Sub

    Private Sub write_row(ByVal xlSheet As Object, ByVal row As Integer, ByVal setting_name As String, ByVal value As String)
        xlSheet.Cells(row, 1) = setting_name
        ' The apostrophe keeps a value such as revision "01" as text, as Excel would otherwise
        ' turn it into the number 1.
        xlSheet.Cells(row, 2) = "'" & If(value, "")
    End Sub

    ''' <summary>
    ''' The text of a setting; an empty cell gives "" and a number its plain digits.
    ''' </summary>
    Private Function text_value(ByVal values As Dictionary(Of String, Object), ByVal setting_name As String) As String
        If Not values.ContainsKey(setting_name) Then Throw New InvalidDataException(setting_name & " is missing from the project settings.")
        If values(setting_name) Is Nothing Then Return ""
        Return Convert.ToString(values(setting_name), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A Yes/No setting. "Yes"/"No" as written here, and TRUE/FALSE as a spreadsheet program
    ''' stores them, are accepted; anything else makes the file unreadable.
    ''' </summary>
    Private Function yes_no_value(ByVal values As Dictionary(Of String, Object), ByVal setting_name As String) As Boolean
        If Not values.ContainsKey(setting_name) Then Throw New InvalidDataException(setting_name & " is missing from the project settings.")
        Dim value As Object = values(setting_name)
        If TypeOf value Is Boolean Then Return CBool(value)
        Select Case Convert.ToString(value, CultureInfo.InvariantCulture).Trim().ToUpperInvariant()
            Case "YES", "TRUE"
                Return True
            Case "NO", "FALSE"
                Return False
        End Select
        Throw New InvalidDataException(setting_name & " must be Yes or No.")
    End Function

    ''' <summary>
    ''' Closes the workbook without saving and quits Excel; either may be Nothing. Errors while
    ''' closing are ignored, since the work is done or has already failed.
    ''' </summary>
    Private Sub close_excel(ByVal xlApp As Object, ByVal xlBook As Object)
        Try
            If xlBook IsNot Nothing Then xlBook.Close(SaveChanges:=False)
        Catch
        End Try
        Try
            If xlApp IsNot Nothing Then xlApp.Quit()
        Catch
        End Try
    End Sub

End Module
