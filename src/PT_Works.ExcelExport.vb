' Writes tendon coordinates from the class's shared arrays into a new Excel workbook saved beside
' the active drawing, and reports the outcome through excel_published. write_to_excel takes the
' drawing's folder, starts Excel through interop and settles the target file name with the user.
' It then fills sheet "Table-1" with X/Y/Z column groups per tendon entry and "Table-2" with one
' row per entry. If the checkboxes are ticked, it also fills plan and custom plan sheets. It reads
' tendon_count, section_count_vert, tendon_layers and the coordinate arrays, so these must hold
' the data before it is called.
Option Explicit On


Imports System
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports Autodesk.AutoCAD.Colors
Imports CAD_Assist_Common_Library.CA_Common_Functions
Imports CAD_Assist_Common_Library.CA_Licensing
Imports CAD_Assist_Common_Library

Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds and saves the workbook step by step, calling Save after each table so the file on
    ''' disk keeps every finished table. Every early exit sets excel_published to False; only a run
    ''' that reaches the end sets it to True.
    ''' </summary>
    Public Sub write_to_excel()

        Dim acthisdoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acdb As Database = acthisdoc.Database
        Dim acteditor As Editor = acthisdoc.Editor
        Dim dir_name As String

        Try
            ' An unsaved drawing has a bare name with no folder, so GetDirectoryName returns an
            ' empty string; the export needs a folder to place the file in.
            dir_name = System.IO.Path.GetDirectoryName(acthisdoc.Name)
            If dir_name = "" Then
                MsgBox("Please save your drawing, before using this function. Aborting...", MsgBoxStyle.Critical, CADAssist_name)
                excel_published = False
                Exit Sub
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are caught around the folder lookup; any other
            ' exception type from this block goes to the caller.
            MsgBox("Unable to generate Tendon Coordinates in Excel file.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            excel_published = False
            Exit Sub
        End Try

        ' These are untyped Object variables, so every Excel call below is late bound. They are
        ' declared outside the Try so the Catch block can still close the workbook and quit Excel.
        Dim objXLApp, objWorkBook, objWorkSheet, misvalue
        Try
            ' i walks tendons, j walks the entries of one tendon, l walks vertical sections, k
            ' counts entries written to the current sheet and k2 is the next data row in a column
            ' group.
            Dim i, j, k, k2, l As Integer

            ' A root folder such as "C:\" already ends in a separator, so the name is appended
            ' directly. A folder such as "C:\Jobs" gets "\Tendon Details.xlsx". The resulting path
            ' is stored in the shared excelfile field.
            If dir_name.Substring(Len(dir_name) - 1, 1) = "\" Then
                excelfile = dir_name & "Tendon Details.xlsx"
            Else
                excelfile = dir_name & "\Tendon Details.xlsx"
            End If

            objXLApp = New Microsoft.Office.Interop.Excel.Application

            If objXLApp Is Nothing Then
                MsgBox("ERROR: EXCEL couldn't be started!", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                excel_published = False
                Exit Sub
            End If


            ' Passing Missing.Value to Workbooks.Add creates a default blank workbook.
            misvalue = System.Reflection.Missing.Value
            objWorkBook = objXLApp.Workbooks.Add(misvalue)
            objWorkSheet = objWorkBook.Sheets(1)

            ' Dir$ returns an empty string when no file matches, so a non-empty result means a
            ' workbook of that name already exists.
            If Dir$(excelfile) <> "" Then

                Dim Response As MsgBoxResult
                Response = MsgBox("An excel file already exists at the location: " & vbNewLine & excelfile & vbNewLine & "Do you wish to replace it?", MsgBoxStyle.YesNoCancel)
                If Response = vbYes Then    ' User chose Yes.
                    ' The old file is deleted first so that SaveAs writes to a free path.
                    System.IO.File.Delete(excelfile)
                    objWorkBook.SaveAs(excelfile)

                End If
                If Response = vbNo Then    ' User chose No.
                    ' "_New" is added before the extension until the name is free: "Tendon
                    ' Details.xlsx" becomes "Tendon Details_New.xlsx", then "Tendon
                    ' Details_New_New.xlsx", and so on.
                    While My.Computer.FileSystem.FileExists(excelfile)
                        excelfile = Replace(excelfile, ".xlsx", "_New.xlsx")
                    End While


                    If Dir$(excelfile) <> "" Then
                        MsgBox("An excel file still exists at the location: " & vbNewLine & excelfile & vbNewLine & "Aborting...", MsgBoxStyle.Critical, CADAssist_name)
                        objWorkSheet = Nothing
                        objWorkBook = Nothing
                        objXLApp = Nothing
                        excel_published = False
                        Exit Sub
                    End If

                    objWorkBook.SaveAs(excelfile)

                End If
                ' Cancel closes the unsaved workbook and quits Excel, so no file is written.
                If Response = vbCancel Then    ' User chose Cancel.
                    objWorkBook.Close(False)
                    objXLApp.Quit()
                    objWorkSheet = Nothing
                    objWorkBook = Nothing
                    objXLApp = Nothing
                    excel_published = False
                    Exit Sub
                End If
            Else
                objWorkBook.SaveAs(excelfile)
            End If
            ' The third argument of Sheets.Add is the count. With 2 plans and 1 custom plan, 5
            ' sheets are added in front of the default sheet. Sheets 1 and 2 become the tables, 3
            ' and 4 the plans and 5 the custom plan, and the default sheet ends up last.
            objWorkBook.Sheets.Add(, , no_of_plans + no_of_custom_plans + 2)

            '''''''''''''''  Table 1: Sheet 1 in excel ''''''''''''''''''''

            objWorkSheet = objWorkBook.Sheets(1)
            objWorkSheet.Name = "Table-1"

            ' Each tendon entry gets three columns starting at 1 + 3*(k-1): k=1 fills A to C and
            ' k=2 fills D to F. Row 1 holds the entry name, row 2 holds the axis headers and data
            ' starts at row 3.
            k = 0
            For i = 1 To tendon_count
                ' Element (0, i, 0, 0) holds the number of entries for tendon i. A count of zero
                ' writes nothing for that tendon.
                j = tendon_coord_to_excel(0, i, 0, 0)
                If j > 0 Then
                    For j = 1 To tendon_coord_to_excel(0, i, 0, 0)

                        k = k + 1
                        ' A "_n" suffix is added only when the tendon has more than one entry; a
                        ' single entry keeps the plain layer name.
                        If tendon_coord_to_excel(0, i, 0, 0) <> 1 Then
                            objWorkSheet.Cells(1, 1 + 3 * (k - 1)) = tendon_layers(i) & "_" & j
                        Else
                            objWorkSheet.Cells(1, 1 + 3 * (k - 1)) = tendon_layers(i)
                        End If
                        objWorkSheet.Cells(2, 1 + 3 * (k - 1)) = "X"
                        objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 1) = "Y"
                        objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 2) = "Z"

                        k2 = 1
                        For l = 1 To section_count_vert

                            ' A section is written only if Y or Z is non-zero, and k2 advances
                            ' only then, so rows stay packed. If section 2 is skipped, section 3
                            ' lands in row 4. X is the section's shared value stored at (l, 0, 0,
                            ' 0).
                            If tendon_coord_to_excel(l, i, j, 1) <> 0 Or tendon_coord_to_excel(l, i, j, 2) <> 0 Then
                                objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1)) = tendon_coord_to_excel(l, 0, 0, 0)
                                objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 1) = tendon_coord_to_excel(l, i, j, 1)
                                objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 2) = tendon_coord_to_excel(l, i, j, 2)
                                k2 = k2 + 1
                            End If
                        Next

                    Next
                End If
            Next

            objWorkBook.Save()

            '''''''''''''''  Table 2: Sheet 2 in excel ''''''''''''''''''''

            objWorkSheet = objWorkBook.Sheets(2)
            ' Table-2 has one row per tendon entry, with names in column A. Section l takes
            ' columns 2l and 2l+1: l=1 fills B and C, and l=2 fills D and E.
            objWorkSheet.Name = "Table-2"
            k = 0

            For l = 1 To section_count_vert
                ' The section X goes in the header, rounded by Math.Round, which rounds halves to
                ' even: 12.5 gives "X = 12" and 13.5 gives "X = 14".
                objWorkSheet.Cells(1, 1 + 2 * (l - 1) + 1) = "X = " & Round(tendon_coord_to_excel(l, 0, 0, 0))
                objWorkSheet.Cells(2, 1 + 2 * (l - 1) + 1) = "Y"
                objWorkSheet.Cells(2, 1 + 2 * (l - 1) + 2) = "Z"
            Next

            For i = 1 To tendon_count
                j = tendon_coord_to_excel(0, i, 0, 0)
                If j > 0 Then
                    For j = 1 To tendon_coord_to_excel(0, i, 0, 0)
                        k = k + 1

                        If tendon_coord_to_excel(0, i, 0, 0) <> 1 Then
                            ' k counts entries across all tendons, so entry rows start at row 3
                            ' after the two header rows.
                            objWorkSheet.Cells(k + 2, 1) = tendon_layers(i) & "_" & j
                        Else
                            objWorkSheet.Cells(k + 2, 1) = tendon_layers(i)
                        End If

                        For l = 1 To section_count_vert
                            ' Here a skipped section leaves its cells blank instead of shifting
                            ' data, so every column stays under its section header.
                            If tendon_coord_to_excel(l, i, j, 1) <> 0 Or tendon_coord_to_excel(l, i, j, 2) <> 0 Then
                                objWorkSheet.Cells(k + 2, 1 + 2 * (l - 1) + 1) = tendon_coord_to_excel(l, i, j, 1)
                                objWorkSheet.Cells(k + 2, 1 + 2 * (l - 1) + 2) = tendon_coord_to_excel(l, i, j, 2)

                            End If
                        Next
                    Next
                End If

            Next
            objWorkBook.Save()
            '''''''''''''''  Table 3: Sheet 3 in excel ''''''''''''''''''''
            Dim plan_no As Integer

            ' Plan sheets are filled only when chbPlanProfile is ticked. Sheet plan_no + 2 is
            ' used, which places the plan sheets right after the two tables.
            If chbPlanProfile.Checked = True Then

                For plan_no = 1 To no_of_plans

                    objWorkSheet = objWorkBook.Sheets(plan_no + 2)
                    ' The sheet name is built from radius_plan for this plan number.
                    objWorkSheet.Name = "Plan " & "Radius " & radius_plan(plan_no) & " m"
                    k = 0

                    For i = 1 To tendon_count
                        ' When plan_both_side is False, only the main plan array is read and the
                        ' layout matches Table-1. When it is True, the entries from the opposite
                        ' array are added after the main ones.
                        If plan_both_side = False Then
                            j = tendon_coord_to_excel_plan_new(plan_no, 0, i, 0, 0)
                            If j > 0 Then
                                For j = 1 To tendon_coord_to_excel_plan_new(plan_no, 0, i, 0, 0)
                                    k = k + 1
                                    If tendon_coord_to_excel_plan_new(plan_no, 0, i, 0, 0) <> 1 Then
                                        objWorkSheet.Cells(1, 1 + 3 * (k - 1)) = tendon_layers(i) & "_" & j
                                    Else
                                        objWorkSheet.Cells(1, 1 + 3 * (k - 1)) = tendon_layers(i)
                                    End If
                                    objWorkSheet.Cells(2, 1 + 3 * (k - 1)) = "X"
                                    objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 1) = "Y"
                                    objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 2) = "Z"
                                    k2 = 1
                                    For l = 1 To section_count_vert
                                        If tendon_coord_to_excel_plan_new(plan_no, l, i, j, 1) <> 0 Or tendon_coord_to_excel_plan_new(plan_no, l, i, j, 2) <> 0 Then
                                            ' Unlike Table-1, the X value is read per entry from
                                            ' index 0 of the plan array, not from a shared section
                                            ' value.
                                            objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1)) = tendon_coord_to_excel_plan_new(plan_no, l, i, j, 0)
                                            objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 1) = tendon_coord_to_excel_plan_new(plan_no, l, i, j, 1)
                                            objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 2) = tendon_coord_to_excel_plan_new(plan_no, l, i, j, 2)
                                            k2 = k2 + 1
                                        End If
                                    Next l
                                Next j
                            End If
                        Else
                            j = tendon_coord_to_excel_plan_new(plan_no, 0, i, 0, 0) + tendon_coord_to_excel_plan_opposite(plan_no, 0, i, 0, 0)
                            For j = 1 To tendon_coord_to_excel_plan_new(plan_no, 0, i, 0, 0)
                                k = k + 1
                                ' In the both-side layout every entry name carries a "_n" suffix,
                                ' even when the tendon has only one entry.
                                objWorkSheet.Cells(1, 1 + 3 * (k - 1)) = tendon_layers(i) & "_" & j
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1)) = "X"
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 1) = "Y"
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 2) = "Z"
                                k2 = 1
                                For l = 1 To section_count_vert
                                    If tendon_coord_to_excel_plan_new(plan_no, l, i, j, 1) <> 0 Or tendon_coord_to_excel_plan_new(plan_no, l, i, j, 2) <> 0 Then
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1)) = tendon_coord_to_excel_plan_new(plan_no, l, i, j, 0)
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 1) = tendon_coord_to_excel_plan_new(plan_no, l, i, j, 1)
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 2) = tendon_coord_to_excel_plan_new(plan_no, l, i, j, 2)
                                        k2 = k2 + 1
                                    End If
                                Next l
                            Next

                            For j = 1 To tendon_coord_to_excel_plan_opposite(plan_no, 0, i, 0, 0)
                                k = k + 1
                                ' Numbering of opposite-side entries continues after the main
                                ' side. With 3 main entries and 2 opposite entries, the opposite
                                ' columns are named "_4" and "_5".
                                objWorkSheet.Cells(1, 1 + 3 * (k - 1)) = tendon_layers(i) & "_" & (tendon_coord_to_excel_plan_new(plan_no, 0, i, 0, 0) + j)
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1)) = "X"
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 1) = "Y"
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 2) = "Z"
                                k2 = 1
                                For l = 1 To section_count_vert
                                    If tendon_coord_to_excel_plan_opposite(plan_no, l, i, j, 1) <> 0 Or tendon_coord_to_excel_plan_opposite(plan_no, l, i, j, 2) <> 0 Then
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1)) = tendon_coord_to_excel_plan_opposite(plan_no, l, i, j, 0)
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 1) = tendon_coord_to_excel_plan_opposite(plan_no, l, i, j, 1)
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 2) = tendon_coord_to_excel_plan_opposite(plan_no, l, i, j, 2)
                                        k2 = k2 + 1
                                    End If
                                Next
                            Next j
                        End If
                    Next

                Next plan_no

                ' The workbook is saved once, after all plan sheets are filled.
                objWorkBook.Save()
            End If
            Dim custom_plan_no As Integer

            If chbCustomProfile.Checked = True Then

                For custom_plan_no = 1 To no_of_custom_plans

                    ' Custom plan sheets come after the plan sheets, at index custom_plan_no + no_of_plans +
                    ' 2. The index does not change when chbPlanProfile is unchecked; those plan
                    ' sheets are simply left empty with their default names.
                    objWorkSheet = objWorkBook.Sheets(custom_plan_no + no_of_plans + 2)
                    ' Custom sheets are numbered from 1 on their own, without using radius_plan.
                    objWorkSheet.Name = "Custom Plan-" & custom_plan_no
                    k = 0

                    For i = 1 To tendon_count
                        ' The same main and opposite logic as the plan sheets is applied here to
                        ' the custom plan arrays.
                        If plan_both_side = False Then
                            j = tendon_coord_to_excel_custom_plan_new(custom_plan_no, 0, i, 0, 0)
                            If j > 0 Then
                                For j = 1 To tendon_coord_to_excel_custom_plan_new(custom_plan_no, 0, i, 0, 0)
                                    k = k + 1
                                    If tendon_coord_to_excel_custom_plan_new(custom_plan_no, 0, i, 0, 0) <> 1 Then
                                        objWorkSheet.Cells(1, 1 + 3 * (k - 1)) = tendon_layers(i) & "_" & j
                                    Else
                                        objWorkSheet.Cells(1, 1 + 3 * (k - 1)) = tendon_layers(i)
                                    End If
                                    objWorkSheet.Cells(2, 1 + 3 * (k - 1)) = "X"
                                    objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 1) = "Y"
                                    objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 2) = "Z"
                                    k2 = 1
                                    For l = 1 To section_count_vert
                                        If tendon_coord_to_excel_custom_plan_new(custom_plan_no, l, i, j, 1) <> 0 Or tendon_coord_to_excel_custom_plan_new(custom_plan_no, l, i, j, 2) <> 0 Then
                                            ' X comes from index 0 of each custom entry, and a row
                                            ' is written only when Y or Z is non-zero.
                                            objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1)) = tendon_coord_to_excel_custom_plan_new(custom_plan_no, l, i, j, 0)
                                            objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 1) = tendon_coord_to_excel_custom_plan_new(custom_plan_no, l, i, j, 1)
                                            objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 2) = tendon_coord_to_excel_custom_plan_new(custom_plan_no, l, i, j, 2)
                                            k2 = k2 + 1
                                        End If
                                    Next l
                                Next j
                            End If
                        Else
                            j = tendon_coord_to_excel_custom_plan_new(custom_plan_no, 0, i, 0, 0) + tendon_coord_to_excel_custom_plan_opposite(custom_plan_no, 0, i, 0, 0)
                            For j = 1 To tendon_coord_to_excel_custom_plan_new(custom_plan_no, 0, i, 0, 0)
                                k = k + 1
                                objWorkSheet.Cells(1, 1 + 3 * (k - 1)) = tendon_layers(i) & "_" & j
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1)) = "X"
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 1) = "Y"
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 2) = "Z"
                                k2 = 1
                                For l = 1 To section_count_vert
                                    If tendon_coord_to_excel_custom_plan_new(custom_plan_no, l, i, j, 1) <> 0 Or tendon_coord_to_excel_custom_plan_new(custom_plan_no, l, i, j, 2) <> 0 Then
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1)) = tendon_coord_to_excel_custom_plan_new(custom_plan_no, l, i, j, 0)
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 1) = tendon_coord_to_excel_custom_plan_new(custom_plan_no, l, i, j, 1)
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 2) = tendon_coord_to_excel_custom_plan_new(custom_plan_no, l, i, j, 2)
                                        k2 = k2 + 1
                                    End If
                                Next l
                            Next

                            For j = 1 To tendon_coord_to_excel_custom_plan_opposite(custom_plan_no, 0, i, 0, 0)
                                k = k + 1
                                ' Opposite-side custom entries continue the numbering after the
                                ' main-side count for this tendon.
                                objWorkSheet.Cells(1, 1 + 3 * (k - 1)) = tendon_layers(i) & "_" & (tendon_coord_to_excel_custom_plan_new(custom_plan_no, 0, i, 0, 0) + j)
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1)) = "X"
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 1) = "Y"
                                objWorkSheet.Cells(2, 1 + 3 * (k - 1) + 2) = "Z"
                                k2 = 1
                                For l = 1 To section_count_vert
                                    If tendon_coord_to_excel_custom_plan_opposite(custom_plan_no, l, i, j, 1) <> 0 Or tendon_coord_to_excel_custom_plan_opposite(custom_plan_no, l, i, j, 2) <> 0 Then
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1)) = tendon_coord_to_excel_custom_plan_opposite(custom_plan_no, l, i, j, 0)
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 1) = tendon_coord_to_excel_custom_plan_opposite(custom_plan_no, l, i, j, 1)
                                        objWorkSheet.Cells(k2 + 2, 1 + 3 * (k - 1) + 2) = tendon_coord_to_excel_custom_plan_opposite(custom_plan_no, l, i, j, 2)
                                        k2 = k2 + 1
                                    End If
                                Next
                            Next j
                        End If
                    Next

                Next custom_plan_no

                ' This save covers all custom plan sheets.
                objWorkBook.Save()
            End If

            ' Excel is made visible instead of quit, so the finished workbook stays open for the
            ' user after the method returns.
            objXLApp.Visible = True

        Catch ex As System.Exception
            ' Any exception after the folder check ends here. The workbook closes without saving
            ' its unsaved changes and Excel quits, so the file on disk keeps only the tables saved
            ' before the failure.
            MsgBox("Error Occured " & ex.Message, MsgBoxStyle.Exclamation, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            If objWorkBook IsNot Nothing Then
                objWorkBook.Close(False)
                objXLApp.Quit()
            End If
            excel_published = False
            Exit Sub
        End Try
        ' Reached only when no branch above exited early, which marks a finished export.
        excel_published = True

    End Sub

End Class
