' Writes pairs of values from custom_plan_section_lines into a new Excel workbook saved beside the
' active drawing, then shows that workbook to the user. The drawing's folder gives the target
' path, an existing file is handled by a Yes/No/Cancel prompt, and the cells are written only
' after the first save. Each abort path sets the shared excel_published flag to False, and only a
' full run sets it to True, so callers can check the outcome afterwards.
#Region "Imports"
Imports System.IO
Imports System.Drawing.Imaging
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Excel = Microsoft.Office.Interop.Excel


Imports System.Runtime.InteropServices

Imports CAD_Assist_Common_Library
#End Region '//imports

Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

    '######################### SHARED VARIABLES CUSTOM TENDONS FOR ALL SECTIONS ###########################

    Public Sub write_to_excel_temporary()

        Dim Doc As Autodesk.AutoCAD.ApplicationServices.Document = Application.DocumentManager.MdiActiveDocument
        Dim Db As Database = Doc.Database
        Dim Ed As Editor = Doc.Editor

        'writing tendon data to excel:
        Dim dir_name As String

        Try
            dir_name = System.IO.Path.GetDirectoryName(Doc.Name)
            ' A drawing name with no folder part gives no directory, so there is nowhere to save
            ' the workbook.
            If dir_name = "" Then
                MsgBox("Please save your drawing, before using this function. Aborting...", vbCritical, CADAssist_name)
                excel_published = False
                Exit Sub
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Unable to generate Tendon Coordinates in Excel file.", vbCritical, CADAssist_name)
            excel_published = False
            Exit Sub
        End Try

        Dim xlapp
        Dim xlbook
        Try
            ' The separator is added only when the folder does not already end in a backslash, so
            ' the path never gets a doubled separator.
            If dir_name.Substring(Len(dir_name) - 1, 1) = "\" Then
                excelfile = dir_name & "Hello.xlsx"
            Else
                excelfile = dir_name & "\" & "Hello.xlsx"
            End If
            Dim xlsheet

            xlapp = New Excel.Application

            If xlapp Is Nothing Then
                MsgBox("ERROR: EXCEL couldn't be started!", vbCritical, CADAssist_name)
                excel_published = False
                Exit Sub
            End If

            Dim tobj = System.Reflection.Missing.Value
            xlbook = xlapp.Workbooks.Add(tobj)
            xlsheet = xlbook.Sheets(1)
            Dim ansr As MsgBoxResult
            ' Dir returns an empty string when no file matches, so this branch runs only when the
            ' target file already exists.
            If Dir(excelfile) <> "" Then
                ansr = MsgBox("An excel file already exists at the location: " & vbNewLine & excelfile & vbNewLine & "Do you wish to replace it?", vbYesNoCancel)
                If ansr = vbYes Then
                    File.Delete(excelfile)
                    xlbook.SaveAs(excelfile)
                End If
                ' No switches to the Hello_2.xlsx name in the same folder. If that file also
                ' exists, the run aborts instead of asking again.
                If ansr = vbNo Then
                    excelfile = dir_name & If(dir_name.EndsWith("\"), "", "\") & "Hello_2.xlsx"

                    If Dir(excelfile) <> "" Then
                        MsgBox("An excel file still exists at the location: " & vbNewLine & excelfile & vbNewLine & "Aborting...", vbCritical, CADAssist_name)
                        xlbook.Close(False)
                        xlapp.Quit()
                        xlsheet = Nothing
                        xlbook = Nothing
                        xlapp = Nothing
                        excel_published = False
                        Exit Sub
                    Else
                        xlbook.SaveAs(excelfile)
                    End If
                End If
                ' Cancel closes the unsaved workbook and quits Excel, so no hidden Excel process
                ' is left running.
                If ansr = vbCancel Then
                    xlbook.Close(False)
                    xlapp.Quit()
                    xlsheet = Nothing
                    xlbook = Nothing
                    xlapp = Nothing
                    excel_published = False
                    Exit Sub
                End If
            Else
                xlbook.SaveAs(excelfile)
            End If

            xlsheet = xlbook.Sheets(1)
            xlsheet.Name = "Table-1"

            Dim i As Integer
            ' Each i from 1 to section_count_vert fills row i. The first pair goes in columns 1–2
            ' and the second pair in columns 4–5, leaving column 3 blank. For example, a count of
            ' 3 fills rows 1–3.
            For i = 1 To section_count_vert
                xlsheet.Cells(i, 1) = custom_plan_section_lines(1, 1, 1, i)
                xlsheet.Cells(i, 2) = custom_plan_section_lines(1, 1, 2, i)
                xlsheet.Cells(i, 4) = custom_plan_section_lines(1, 2, 1, i)
                xlsheet.Cells(i, 5) = custom_plan_section_lines(1, 2, 2, i)
            Next
            ' Save writes to the path that SaveAs fixed above. Making Excel visible then hands the
            ' open workbook to the user.
            xlbook.Save()
            xlapp.Visible = True
        Catch ex As System.Exception
            MsgBox("Error Occured " & ex.Message, vbExclamation, CADAssist_name)
            If xlbook IsNot Nothing Then
                xlbook.Close(False)
                xlapp.Quit()
            End If
            excel_published = False
            Exit Sub
        End Try
        ' Reached only when no step above aborted or threw.
        excel_published = True
    End Sub '//write_to_excel_temporary

End Class '//end class PT_Works
