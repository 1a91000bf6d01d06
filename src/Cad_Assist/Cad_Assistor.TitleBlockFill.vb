' Fills a presentation drawing's title block from one row of an Excel support workbook and can
' also record that drawing as a last-revision copy. Fill_in_title_block finds the row, hands it to
' Presentation_Dwg_Tasks to set the attributes, and then either calls savedwg_lastrev_NEW or looks
' up a submission folder. The Excel application and workbook are shared through oXl and oWB,
' mirrored in oXl_pass and oWB_pass, with support_open recording whether a workbook is open. When
' mult_recording is "True", close_excelfile_macro_mult leaves the workbook open so the next
' drawing reuses it. Otherwise close_excelfile_macro closes it after each drawing.
Imports Microsoft.VisualBasic
Imports System.Math
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.EditorInput
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Office.Interop.Excel

Imports Shell
Imports System.Windows.Forms
Imports System
Namespace Cad_Assist

Partial Public Class Cad_Assistor
    Implements IExtensionApplication


    Public Sub Fill_in_title_block()

        Cursor.Current = Cursors.WaitCursor
        ' Reset so that a job sheet found on an earlier run cannot satisfy the check below.
        job_support_found = False
        If main_action = "Presentation Dwg" Then

            ' Strips the presentation prefix and the four-character extension, so prefix "P_" and
            ' "P_A101.dwg" give start 2, length 10-2-4=4, "A101". This runs outside the Try, so a
            ' name shorter than the prefix plus four characters throws out of the method.
            filename = dwgname.Substring((Microsoft.VisualBasic.Len(SETSufPres)), Microsoft.VisualBasic.Len(dwgname) - Microsoft.VisualBasic.Len(SETSufPres) - 4)
            Presentation_Dwg_Tasks.lock_Viewports()

            supportfile = supportfilepath & "\" & jobname & "_Support.xl*"
            WORKDIR = Workingdir & "\" & jobname & "\" & "WORKDIR" & "\" & SETSufPres & filename & ".dwg"

            Dim support As String
            support = supportfilepath & "\" & "Support.xl*"

            Try
                ' Dir returns only the first file name matching the wildcard, without its folder,
                ' or "" when nothing matches.
                excelfile = Dir(support)

                If excelfile <> "" Then
                    excelfile = supportfilepath & "\" & excelfile

                    ' While recording several drawings, reuse the workbook opened by an earlier
                    ' call. Otherwise start a new Excel instance and open the file read-only,
                    ' storing both objects so a later call can reuse them.
                    If mult_recording = "True" And support_open = True Then
                        oXl = oXl_pass
                        oWB = oWB_pass
                    Else
                        oXl = New Microsoft.Office.Interop.Excel.Application
                        oWB = oXl.Workbooks.Open(excelfile, [ReadOnly]:=True)
                        support_open = True
                        oXl_pass = oXl
                        oWB_pass = oWB
                    End If

                    Dim row_offset As Integer
                    row_offset = 0
                    Dim dwg_entry_found As String
                    Dim cell_value As String
                    dwg_entry_found = "No"
                    ' Compares the first jobdigit characters of each tab name with jobname; if
                    ' several tabs match, the last one is used.
                    For i As Integer = 1 To oXl.Sheets.Count
                        If Left(oXl.Sheets(i).name, jobdigit) = jobname Then
                            job_support_tab = oXl.Sheets(i).name
                            job_support_found = True
                        End If
                    Next i

                    If job_support_found = True Then

                        ' Scans column 2 from row 3 downward, stopping at the first empty cell or
                        ' at the first match. A match on the third row checked leaves row_offset
                        ' at 2 and gives SNo = 5.
                        cell_value = oXl.Sheets(job_support_tab).Cells(3 + row_offset, 2).Value

                        While cell_value <> "" And dwg_entry_found = "No"
                            If cell_value = filename Then
                                dwg_entry_found = "Yes"
                                SNo = 3 + row_offset
                            End If
                            row_offset = row_offset + 1
                            cell_value = oXl.Sheets(job_support_tab).Cells(3 + row_offset, 2).Value
                        End While

                        If dwg_entry_found = "No" Then
                            MsgBox("Dwg Entry not found in Support File. Please Check.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                        End If
                    Else
                        MsgBox("Sheet corresponding to the Job Folder not found in Support File.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                        dwg_entry_found = "No"
                    End If

                    ' SNo and job_support_tab are shared state that savedwg_lastrev_NEW reads, so
                    ' they must be set before it runs.
                    If dwg_entry_found = "Yes" Then
                        filled_dwg = True
                        Presentation_Dwg_Tasks.SetAttributeValue(AcadDoc, oXl, job_support_tab, SNo, supportfilepath)
                        If recording = "True" Then
                            savedwg_lastrev_NEW()
                        Else
                            If publish_pdf_internal = True Then
                                Dim submission_directory As String
                                submission_directory = ""
                                Presentation_Dwg_Tasks.find_submission_folder_path(publish_pdf_internal, Workingdir, submission_folder_entry, submission_directory, oXl, job_support_tab, SNo)
                                submission_directory_transfer = submission_directory
                            End If
                        End If
                    End If
                    ' Runs after savedwg_lastrev_NEW, which still reads cells through oXl.
                    close_excelfile_macro_mult()

                Else
                    MsgBox("Support File not Found.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                End If

            Catch ex As System.Exception
                ' Closes or keeps the workbook by the same rule as the normal path, so a failed
                ' run does not leave a fresh Excel instance running.
                close_excelfile_macro_mult()
                MsgBox("Error Occured " & ex.Message, MsgBoxStyle.Exclamation, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            Finally
                Cursor.Current = Cursors.Default
            End Try
        Else
            ' The Finally above covers only the other branch, so the cursor is restored here as
            ' well.
            Cursor.Current = Cursors.Default
            MsgBox(" This Function is not supported for this dwg file. Select a proper drawing.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
        End If


    End Sub

    ''' <summary>
    ''' Closes the workbook and quits Excel, then clears the references and the flag so the next
    ''' fill opens the file again.
    ''' </summary>
    Public Sub close_excelfile_macro()
        If oWB IsNot Nothing Then oWB.Close()
        If oXl IsNot Nothing Then oXl.Quit()
        oWB = Nothing
        oXl = Nothing
        support_open = False
    End Sub

    Public Sub close_excelfile_macro_mult()
        ' Keeps the shared workbook open during multiple recording; the assignment leaves the flag
        ' unchanged.
        If mult_recording = "True" And support_open = True Then
            support_open = True
        Else
            close_excelfile_macro()
        End If
    End Sub

    ''' <summary>
    ''' Needs oXl, job_support_tab and SNo as left by Fill_in_title_block. Every abort after the
    ''' prompt, except the AutoCAD failures, sets filled_dwg to False.
    ''' </summary>
    Public Sub savedwg_lastrev_NEW()

        AcadDoc.Save()

        Dim dt As System.DateTime
        Dim year, month, day As Integer

        dt = Microsoft.VisualBasic.DateAndTime.Today()
        year = Microsoft.VisualBasic.DateAndTime.Year(dt)
        month = Microsoft.VisualBasic.DateAndTime.Month(dt)
        day = Microsoft.VisualBasic.DateAndTime.Day(dt)

        Dim current_date As String
        ' Zero-pads month and day, so month 3 becomes "03" and the stamp sorts as year-month-day.
        current_date = year & "-" & If(month < 10, "0", "") & month & "-" & If(day < 10, "0", "") & day

        Dim sourcef, jno, WORKDIR, dest, jsuf, drevnew As String

        sourcef = Workingdir
        Dim row_i As Integer
        row_i = SNo
        Dim job_support_tab_i As String
        job_support_tab_i = job_support_tab

        ' Column 4 of the matched row gives the revision, and column 3 the base name used for
        ' files in LASTREV and STORAGE.
        revision = oXl.Sheets(job_support_tab_i).Cells(row_i, 4).Value()
        drevnew = oXl.Sheets(job_support_tab_i).Cells(row_i, 3).Value()

        publish_pdf_internal = False
        Dim temp_directory_path As String
        temp_directory_path = ""
        ' publish_pdf_internal is forced False for this lookup; temp_directory_path is passed to
        ' the PDF copy step near the end.
        Presentation_Dwg_Tasks.find_submission_folder_path(publish_pdf_internal, Workingdir, submission_folder_entry, temp_directory_path, oXl, job_support_tab, SNo)
        jno = jobname

        Dim homedir As String
        homedir = sourcef & "\" & jno & "\" & "WORKDIR" & "\"
        dest = sourcef & "\" & jno & "\" & "LASTREV" & "\"
        Dim storage_path As String
        storage_path = sourcef & "\" & jno & "\" & "STORAGE" & "\"

        ' Column 2 is the name that Fill_in_title_block matched, so this points at the working
        ' drawing just saved.
        WORKDIR = homedir & SETSufPres & oXl.Sheets(job_support_tab_i).Cells(row_i, 2).Value() & ".dwg"

        Dim drev As String
        Dim WORKDIR_NEW As String

        If SETStorageDate = "Yes" Then
            ' For base name "D1" and revision "B", this gives "D1_B_<date>.dwg" with dating on and
            ' "D1_B.dwg" without.
            WORKDIR_NEW = dest & drevnew & "_" & revision & "_" & current_date & ".dwg"
        Else
            WORKDIR_NEW = dest & drevnew & "_" & revision & ".dwg"
        End If

        ' The trailing wildcard matches the dated and undated forms alike, so a same-revision file
        ' in either LASTREV or STORAGE triggers the prompt.
        drev = dest & drevnew & "_" & revision & "*.dwg"
        jsuf = Dir(drev)
        drev = storage_path & drevnew & "_" & revision & "*.dwg"
        Dim jsuf_storage As String
        Dim storage_file_path As String
        jsuf_storage = Dir(drev)

        Dim overwrite_dwg_toggle As Boolean
        overwrite_dwg_toggle = False
        If jsuf <> "" Or jsuf_storage <> "" Then

            Dim answer As Microsoft.VisualBasic.MsgBoxResult
            answer = MsgBox(drevnew & " : Dwg with same Revision Number already exists. Do you want to overwrite the Drawing?", MsgBoxStyle.YesNo, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            ' A YesNo box returns only these two results; No leaves every file untouched.
            If answer = MsgBoxResult.No Then
                filled_dwg = False
                Exit Sub
            ElseIf answer = MsgBoxResult.Yes Then
                overwrite_dwg_toggle = True
            End If

        End If

        ' Dir returns only the first match, so at most one dwg and one PDF of this revision are
        ' removed. Read-only is cleared first because File.Delete fails on read-only files.
        If overwrite_dwg_toggle = True Then
            ' Directory paths end in a backslash, so dest & jsuf is the full path of the matched
            ' file.
            drev = dest & drevnew & "_" & revision & "*.dwg"
            jsuf = Dir(drev)
            If jsuf <> "" Then
                If File.Exists(dest & jsuf) Then
                    SetAttr(dest & jsuf, FileAttribute.Normal)
                    File.Delete(dest & jsuf)
                End If
            End If
            drev = dest & drevnew & "_" & revision & "*.pdf"
            jsuf = Dir(drev)
            If jsuf <> "" Then
                If File.Exists(dest & jsuf) Then
                    SetAttr(dest & jsuf, FileAttribute.Normal)
                    File.Delete(dest & jsuf)
                End If
            End If
        End If

        ' Any drawing for this name still in LASTREV is now an earlier revision and is moved to
        ' STORAGE, keeping LASTREV to the newest. Dir returns one match only.
        drev = dest & drevnew & "_*.dwg"
        jsuf = Dir(drev)
        If jsuf <> "" Then

            If SETStorageDate = "Yes" Then
                storage_file_path = storage_path & Microsoft.VisualBasic.LSet(jsuf, Microsoft.VisualBasic.Len(jsuf) - 4) & ".dwg"
            Else
                storage_file_path = storage_path & jsuf
            End If

            ' If this abort happens after an approved overwrite, the same-revision files deleted
            ' above are already gone and no new copy is made.
            If Dir(storage_file_path) = "" Then
                If File.Exists(dest & jsuf) Then
                    File.Move(dest & jsuf, storage_file_path)
                End If
            Else
                MsgBox("A Dwg with same name exists in ""STORAGE"" as in ""LASTREV"" folder. Please Check. Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                filled_dwg = False
                Exit Sub
            End If

        End If

        ' Moves the matching PDF to STORAGE in the same way, with the same name-clash abort.
        drev = dest & drevnew & "_*.pdf"
        jsuf = Dir(drev)
        If jsuf <> "" Then

            If SETStorageDate = "Yes" Then
                storage_file_path = storage_path & Microsoft.VisualBasic.LSet(jsuf, Microsoft.VisualBasic.Len(jsuf) - 4) & ".pdf"
            Else
                storage_file_path = storage_path & jsuf
            End If

            If Dir(storage_file_path) = "" Then
                If File.Exists(dest & jsuf) Then
                    File.Move(dest & jsuf, storage_file_path)
                End If
            Else
                MsgBox("A PDF with same name exists in ""STORAGE"" as in ""LASTREV"" folder. Please Check. Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                filled_dwg = False
                Exit Sub
            End If

        End If

        ' File.Copy without an overwrite flag throws if WORKDIR_NEW already exists. Called from
        ' Fill_in_title_block, that exception reaches its Catch.
        File.Copy(WORKDIR, WORKDIR_NEW)
        If Dir(WORKDIR_NEW) <> "" Then
            Try
                ' Attaches to a running AutoCAD through COM and starts one only if that fails. The
                ' inner handler catches only AutoCAD runtime exceptions.
                AcadApp = GetObject(, "autocad.Application")
            Catch
                Try
                    AcadApp = CreateObject("autocad.Application")
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                    Exit Sub
                End Try
            End Try
        Else
            MsgBox("File " & WORKDIR_NEW & " does not exist.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            filled_dwg = False
            Exit Sub
        End If

        Try
            ' The second argument opens the copy for editing rather than read-only.
            LASTREVDoc = AcadApp.Documents.Open(WORKDIR_NEW, False)
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            Exit Sub
        End Try

        ' workdir_original is shared state and is set before the bind step runs.
        workdir_original = homedir

        Presentation_Dwg_Tasks.Bindxref_Model(LASTREVDoc, workdir_original, revision)

        If SETRevCloudControl = "Yes" Then

            ' The revision cloud step works on AcadDoc, the working drawing, not on the LASTREV
            ' copy.
            Presentation_Dwg_Tasks.revision_cloud_works(AcadDoc, revision)

        End If

        If plot_or_not = True Then
            ' The PDF is plotted before the copy step, which uses the same revision wildcard to
            ' find the new PDF.
            Presentation_Dwg_Tasks.plot_pdf_final(internal_pdf_name, filled_dwg)
            If submission_folder_entry = True Then
                Dim temp_pdf_filepath_name_new As String
                temp_pdf_filepath_name_new = dest & drevnew & "_" & revision & "*.pdf"
                Presentation_Dwg_Tasks.Copy_pdfs_to_Client_submission_folders(temp_directory_path, dest, temp_pdf_filepath_name_new, SETStorageDate, mult_recording)
            End If
        End If

        Try
            ' True saves changes to the copy, including the bound xrefs, as it closes.
            LASTREVDoc.Close(True)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
        End Try

        ' The copy is marked read-only only after it is closed. A later overwrite clears this
        ' attribute before deleting.
        SetAttr(WORKDIR_NEW, FileAttribute.ReadOnly)

        ' Removes the backup that saving left beside the copy, so "D1_B.dwg" gives "D1_B.bak".
        ' File.Delete does not throw when that file is absent.
        File.Delete(WORKDIR_NEW.Substring(0, Microsoft.VisualBasic.Len(WORKDIR_NEW) - 4) & ".bak")

    End Sub

End Class
End Namespace
