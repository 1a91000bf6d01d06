' Writes stored tendon coordinates into an Excel workbook saved beside the current drawing, and
' runs the form's Apply action. The Apply action saves settings, validates the data, generates
' sections, and then runs whichever exports are ticked. The two parts share form-level state.
' excel_published is reset by the caller and set to True only at the end of a successful export.
' excelfile is the path the success message reports. error_occured stops the Apply sequence after
' validation or after generation.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports System.IO
Imports System.Math
Imports CAD_Assist_Common_Library.CA_Common_Functions

Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

#Region "Generate Prestressed Components"


    'to write tendon details to excel plan profile (same for all new and opposite beam)
    Public Sub UNUSED_write_to_excel_plan_profile()
        ' The document, database and editor are fetched to find the drawing's folder; the export
        ' below reads only the shared coordinate arrays.
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim ed As Editor = acDoc.Editor
        Dim CHEMIN As String

        Try
            ' An empty folder from GetDirectoryName is treated as an unsaved drawing, so no
            ' workbook is created without a place to save it.
            CHEMIN = Path.GetDirectoryName(acDoc.Name)
            If CHEMIN = "" Then
                MsgBox("Please save your drawing, before using this function. Aborting...", vbCritical, CADAssist_name)
                excel_published = False
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox("Unable to generate Tendon Coordinates in Excel file.", vbCritical, CADAssist_name)
            excel_published = False
            Exit Sub
        End Try

        Dim excelapp
        Dim oWB As Object 'EXCEL.Workbook
        Try
            Dim m As Integer

            ' The separator is added only when the folder lacks a trailing backslash, so a root
            ' folder such as "C:\" gives "C:\Tendon Details_Plan.xlsx" rather than a doubled
            ' separator.
            If Microsoft.VisualBasic.Right(CHEMIN, 1) = "\" Then
                excelfile = CHEMIN & "Tendon Details_Plan.xlsx"
            Else
                excelfile = CHEMIN & "\Tendon Details_Plan.xlsx"
            End If

            Dim xlSheet As Object 'EXCEL.Worksheet

            'Start a new workbook in Excel.
            excelapp = New Microsoft.Office.Interop.Excel.Application()
            If excelapp Is Nothing Then
                MsgBox("ERROR: EXCEL couldn't be started!", vbCritical, CADAssist_name)
                excel_published = False
                Exit Sub
            End If

            ' Missing.Value is passed to Workbooks.Add so Excel uses its default template for the
            ' new workbook.
            Dim objmissing = Reflection.Missing.Value

            oWB = excelapp.Workbooks.Add(objmissing)

            'Add table headers going cell by cell.
            xlSheet = oWB.Sheets(1)

            ' Dir returns an empty string when no file matches, so a non-empty result means the
            ' target workbook already exists.
            If Dir(excelfile) <> "" Then 'file already exists             
                Select Case MsgBox("An excel file already exists at the location: " & vbCrLf & excelfile & vbCrLf & _
                "Do you wish to replace it?", vbYesNoCancel)
                    Case vbYes
                        ' Deleting first lets SaveAs write the new workbook under the same name.
                        File.Delete(excelfile)
                        oWB.SaveAs(excelfile)

                    Case vbNo
                        ' Choosing No tries one alternative name ending in "_2"; if that also
                        ' exists the export aborts rather than trying further names.
                        excelfile = Path.Combine(CHEMIN, "Tendon Details_Plan_2.xlsx")
                        If Dir(excelfile) <> "" Then 'file already exists       
                            MsgBox("An excel file still exists at the location: " & vbCrLf & excelfile & vbCrLf & _
                            "Aborting...", vbCritical, CADAssist_name)
                            ' Each abort path closes the workbook unsaved, quits Excel and clears
                            ' excel_published, so the caller reports the export as not done.
                            oWB.Close(False)
                            excelapp.Quit()
                            xlSheet = Nothing
                            oWB = Nothing
                            excelapp = Nothing
                            excel_published = False
                            Exit Sub
                        Else
                            oWB.SaveAs(excelfile)
                        End If
                    Case vbCancel
                        oWB.Close(False)
                        excelapp.Quit()
                        xlSheet = Nothing
                        oWB = Nothing
                        excelapp = Nothing
                        excel_published = False
                        Exit Sub
                End Select
            Else
                oWB.SaveAs(excelfile)
            End If

            ' Sheets.Add with only the Count argument adds no_of_plans sheets, so sheets 1 to
            ' no_of_plans exist for the loop below to rename.
            oWB.Sheets.Add(, , no_of_plans)

            For n = 1 To no_of_plans
                xlSheet = oWB.Sheets(n)
                ' One sheet per plan, named from radius_plan(n); Excel rejects duplicate sheet
                ' names, so two plans with equal radius would raise an error and reach the Catch.
                xlSheet.Name = "Plan Radius " & radius_plan(n) & " m"
                ' print_count numbers the tendon copies across all tendons on this sheet, and each
                ' copy takes three columns. For example, print_count 1 fills columns 1 to 3 and
                ' print_count 2 fills columns 4 to 6.
                Dim print_count As Integer = 0
                For t = 1 To tendon_count
                    If Not plan_both_side Then
                        ' Slot (n, 0, t, 0, 0) holds the number of copies of tendon t for plan n;
                        ' a count of zero writes no columns for that tendon.
                        m = CInt(tendon_coord_to_excel_plan_new(n, 0, t, 0, 0))
                        If m > 0 Then
                            For m = 1 To tendon_coord_to_excel_plan_new(n, 0, t, 0, 0)
                                print_count = print_count + 1
                                ' A tendon with exactly one copy is headed by its layer name
                                ' alone; with more copies each header gets a suffix such as "_2".
                                If Not tendon_coord_to_excel_plan_new(n, 0, t, 0, 0) = 1 Then
                                    xlSheet.Cells(1, 1 + 3 * (print_count - 1)) = tendon_layers(t) & "_" & m
                                Else
                                    xlSheet.Cells(1, 1 + 3 * (print_count - 1)) = tendon_layers(t)
                                End If
                                xlSheet.Cells(2, 1 + 3 * (print_count - 1)) = "X"
                                xlSheet.Cells(2, 1 + 3 * (print_count - 1) + 1) = "Y"
                                xlSheet.Cells(2, 1 + 3 * (print_count - 1) + 2) = "Z"
                                ' Row 1 holds the header and row 2 holds X/Y/Z, so data starts at
                                ' row 3 (row_count 1 plus 2).
                                Dim row_count As Integer = 1
                                For s = 1 To section_count_vert
                                    ' A section whose Y and Z are both zero is skipped and does
                                    ' not consume a row, so rows stay contiguous. This also drops
                                    ' a real point that lies at Y = 0, Z = 0.
                                    If tendon_coord_to_excel_plan_new(n, s, t, m, 1) <> 0 Or tendon_coord_to_excel_plan_new(n, s, t, m, 2) <> 0 Then
                                        xlSheet.Cells(row_count + 2, 1 + 3 * (print_count - 1)) = tendon_coord_to_excel_plan_new(n, s, t, m, 0)
                                        xlSheet.Cells(row_count + 2, 1 + 3 * (print_count - 1) + 1) = tendon_coord_to_excel_plan_new(n, s, t, m, 1)
                                        xlSheet.Cells(row_count + 2, 1 + 3 * (print_count - 1) + 2) = tendon_coord_to_excel_plan_new(n, s, t, m, 2)
                                        row_count = row_count + 1
                                    End If
                                Next
                            Next
                        End If
                    Else
                        ' With both sides plotted, every header carries a suffix, even when a
                        ' tendon has only one copy on the new side.
                        For m = 1 To tendon_coord_to_excel_plan_new(n, 0, t, 0, 0)
                            print_count = print_count + 1
                            xlSheet.Cells(1, 1 + 3 * (print_count - 1)) = tendon_layers(t) & "_" & m
                            xlSheet.Cells(2, 1 + 3 * (print_count - 1)) = "X"
                            xlSheet.Cells(2, 1 + 3 * (print_count - 1) + 1) = "Y"
                            xlSheet.Cells(2, 1 + 3 * (print_count - 1) + 2) = "Z"
                            Dim row_count As Integer = 1
                            For s = 1 To section_count_vert
                                If tendon_coord_to_excel_plan_new(n, s, t, m, 1) <> 0 Or tendon_coord_to_excel_plan_new(n, s, t, m, 2) <> 0 Then
                                    xlSheet.Cells(row_count + 2, 1 + 3 * (print_count - 1)) = tendon_coord_to_excel_plan_new(n, s, t, m, 0)
                                    xlSheet.Cells(row_count + 2, 1 + 3 * (print_count - 1) + 1) = tendon_coord_to_excel_plan_new(n, s, t, m, 1)
                                    xlSheet.Cells(row_count + 2, 1 + 3 * (print_count - 1) + 2) = tendon_coord_to_excel_plan_new(n, s, t, m, 2)
                                    row_count = row_count + 1
                                End If
                            Next
                        Next
                        ' Opposite-side copies continue the numbering after the new-side copies.
                        ' For example, with 3 new copies the first opposite copy is headed "_4".
                        For m = 1 To tendon_coord_to_excel_plan_opposite(n, 0, t, 0, 0)
                            print_count = print_count + 1
                            xlSheet.Cells(1, 1 + 3 * (print_count - 1)) = tendon_layers(t) & "_" & (tendon_coord_to_excel_plan_new(n, 0, t, 0, 0) + m)
                            xlSheet.Cells(2, 1 + 3 * (print_count - 1)) = "X"
                            xlSheet.Cells(2, 1 + 3 * (print_count - 1) + 1) = "Y"
                            xlSheet.Cells(2, 1 + 3 * (print_count - 1) + 2) = "Z"
                            Dim row_count As Integer = 1
                            For s = 1 To section_count_vert
                                If tendon_coord_to_excel_plan_opposite(n, s, t, m, 1) <> 0 Or tendon_coord_to_excel_plan_opposite(n, s, t, m, 2) <> 0 Then
                                    xlSheet.Cells(row_count + 2, 1 + 3 * (print_count - 1)) = tendon_coord_to_excel_plan_opposite(n, s, t, m, 0)
                                    xlSheet.Cells(row_count + 2, 1 + 3 * (print_count - 1) + 1) = tendon_coord_to_excel_plan_opposite(n, s, t, m, 1)
                                    xlSheet.Cells(row_count + 2, 1 + 3 * (print_count - 1) + 2) = tendon_coord_to_excel_plan_opposite(n, s, t, m, 2)
                                    row_count = row_count + 1
                                End If
                            Next
                        Next
                    End If
                Next
            Next

            'necessary code to save the file, don't alter
            oWB.Save()
            oWB.Save() 'saving it twice as the file doesn't save. needs two execution of the save function

            ' Excel is left open and visible so the user can inspect the saved workbook.
            excelapp.Visible = True

        Catch ex As System.Exception
            MsgBox("Error Occured " & ex.Message, vbExclamation, CADAssist_name)
            ' Cleanup runs only if a workbook was created; the workbook is closed unsaved before
            ' Excel quits.
            If oWB IsNot Nothing Then
                oWB.Close(False)
                excelapp.Quit()
            End If
            excel_published = False
            Exit Sub
        End Try

        ' excel_published becomes True only here, after the loops and both saves complete without
        ' an exception.
        excel_published = True
    End Sub
    ''' <summary>
    ''' Runs the full Apply sequence in order: save settings, validate, check the drawing is saved,
    ''' generate sections, then run the optional Excel and elongation exports. Later steps rely on
    ''' the shared state left by earlier ones.
    ''' </summary>
    Public Sub main_apply_button()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim ed As Editor = acDoc.Editor

        ' The wait cursor is set here, and every exit path below resets it to the default.
        Cursor = Cursors.WaitCursor
        ed.WriteMessage(vbLf)
        ed.WriteMessage("Saving Current Settings...")
        save_current_settings()
        ed.WriteMessage(vbLf)
        ed.WriteMessage("Checking Data...")
        ' data_finalisation reports problems through error_occured; when it is set, nothing is
        ' generated or exported.
        data_finalisation()
        If error_occured Then
            Cursor = Cursors.Default
            Exit Sub
        End If
        ed.WriteMessage(vbLf)
        If chbPlanProfile.Checked Then
            ed.WriteMessage("Starting Publishing Sections & Plan Profiles...")
        Else
            ed.WriteMessage("Starting Publishing Sections...")
        End If

        Dim drawing_path As String
        Try
            ' This is the same unsaved-drawing check as in the export routine, made before any
            ' sections are generated.
            drawing_path = Path.GetDirectoryName(acDoc.Name)
            If drawing_path = "" Then
                MsgBox("Please save your drawing, before using this function. Aborting...", vbCritical, CADAssist_name)
                excel_published = False
                Cursor = Cursors.Default
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox("Unable to generate Tendon Coordinates in Excel file.", vbCritical, CADAssist_name)
            excel_published = False
            Cursor = Cursors.Default
            Exit Sub
        End Try

        ' Builds the path of "Errors.txt" in the drawing's folder and stores it in CHEMIN. A
        ' separator is added only when the folder does not already end with a backslash.
        If drawing_path.Substring(Len(drawing_path) - 1, 1) = "\" Then
            CHEMIN = drawing_path & "Errors.txt"
        Else
            CHEMIN = drawing_path & "\Errors.txt"
        End If

        ' start_section_generation can set error_occured again; the exports below are skipped when
        ' it does.
        start_section_generation()

        If error_occured Then
            Cursor = Cursors.Default
            MsgBox("An error occured. Please contact your vendor, if the program didn't show the description of the Error.", vbExclamation, CADAssist_name)
            Exit Sub
        Else
            Cursor = Cursors.Default
            ed.WriteMessage(vbLf)
            ' When start_count is 1 the user is pointed to the Notepad error file, but generation
            ' is still reported as successful.
            If start_count = 1 Then
                MsgBox("Please check the generated Notepad File for the errors encountered in the Data.", vbInformation, CADAssist_name)
            End If
            If chbPlanProfile.Checked Then
                ed.WriteMessage("Sections & Plan Profiles successfully published...")
            Else
                ed.WriteMessage("Sections successfully published...")
            End If
            ed.WriteMessage(vbLf)
            If chbPlanProfile.Checked Then
                MsgBox("Sections & Plan Profiles successfully published.", vbInformation, CADAssist_name)
            Else
                MsgBox("Sections successfully published.", vbInformation, CADAssist_name)
            End If
        End If

        If chbExporttoExcel.Checked Then
            ' excel_published is cleared before each export, so a True left over from an earlier
            ' export cannot report this one as done.
            excel_published = False
            Cursor = Cursors.WaitCursor
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Exporting Details to Excel File...")
            ' write_to_excel is expected to set excel_published and excelfile; the message below
            ' shows excelfile as the saved location.
            write_to_excel()
            Cursor = Cursors.Default
            ed.WriteMessage(vbLf)
            If Not excel_published Then
                ed.WriteMessage("Details not exported to Excel file...")
                MsgBox("Unable to export details to Excel file", vbInformation, CADAssist_name)
            Else
                ed.WriteMessage("Details exported to Excel file...")
                MsgBox("Details exported to Excel file at the location: " & vbCrLf & excelfile, vbInformation, CADAssist_name)
            End If
        End If

        If chb_Elongation.Checked Then
            ' The elongation export follows the same pattern. It resets the flag, runs
            ' CalcFrictionLoss_Elongation, and then reports using excel_published and excelfile.
            excel_published = False
            Cursor = Cursors.WaitCursor
            ed.WriteMessage(vbLf)
            ed.WriteMessage("Exporting Elongation Details to Excel File...")
            CalcFrictionLoss_Elongation()
            Cursor = Cursors.Default
            ed.WriteMessage(vbLf)
            If Not excel_published Then
                ed.WriteMessage("Elongation Details not exported to Excel file...")
                MsgBox("Unable to export Elongation details to Excel file", vbInformation, CADAssist_name)
            Else
                ed.WriteMessage("Elongation Details exported to Excel file...")
                MsgBox("Elongation Details exported to Excel file at the location: " & vbCrLf & excelfile, vbInformation, CADAssist_name)
            End If
        End If
        ed.WriteMessage(vbLf)

    End Sub

#End Region

End Class
