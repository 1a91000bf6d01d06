' Exports tendon coordinates to an Excel workbook, runs the palette's apply sequence, and saves or
' restores the palette's inputs through My.Settings. btnOK_Click clears the shared error_occured
' flag and calls main_apply_button. That routine saves settings, runs data_finalisation and
' start_section_generation, checks error_occured after each, and only then calls write_to_excel if
' export is ticked. write_to_excel reports back through excel_published and excelfile. It reads
' tendon_coord_to_excel as (section k, layer i, tendon j, component): (0,i,0,0) is the tendon
' count of layer i, (k,0,0,0) is the X written for section k, and components 1 and 2 are Y and Z.
' Button3_Click copies the stored settings back into both the controls and the shared fields.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports CAD_Assist_Common_Library.CA_Common_Functions

Partial Public Class Palette_TendonWorks
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds two sheets in a new workbook through late-bound Excel calls on Object variables.
    ''' Every early exit sets excel_published to False; only a run that reaches the end sets it to
    ''' True.
    ''' </summary>
    Public Sub write_to_excel()
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim adb As Database = adoc.Database
        Dim ed As Editor = adoc.Editor

        Dim dir_name As String

        Try
            ' If the drawing name carries no folder part, the directory comes back empty and the
            ' export stops before Excel is started.
            dir_name = IO.Path.GetDirectoryName(adoc.Name)
            If dir_name = "" Then
                MsgBox("Please save your drawing, before using this function. Aborting...", MsgBoxStyle.Critical, CADAssist_name)
                excel_published = False
                Exit Sub
            End If
        Catch EX As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Unable to generate Tendon Coordinates in Excel file.", MsgBoxStyle.Critical, CADAssist_name)
            excel_published = False
            Exit Sub
        End Try

        Dim oXL As Object
        Dim oBook As Object
        Try
            ' Adds exactly one separator: "C:\" gives "C:\Tendon Details.xlsx", while "C:\Jobs"
            ' gives "C:\Jobs\Tendon Details.xlsx".
            If dir_name.Substring(Len(dir_name) - 1, 1) = "\" Then
                excelfile = dir_name & "Tendon Details.xlsx"
            Else
                excelfile = dir_name & "\Tendon Details.xlsx"
            End If

            Dim oSheet As Object

            'start excel
            oXL = CreateObject("Excel.Application")

            If oXL Is Nothing Then
                MsgBox("ERROR: EXCEL couldn't be started!", MsgBoxStyle.Critical, CADAssist_name)
                excel_published = False
                Exit Sub
            End If

            ' Missing.Value is passed so Workbooks.Add uses its default template argument.
            Dim excel_missing_value As Object = Reflection.Missing.Value

            'add a new workbook
            oBook = oXL.Workbooks.Add(excel_missing_value)

            'add data to cells of the first worksheet in the new workbook
            oSheet = oBook.Sheets(1)

            ' Dir returns an empty string when no file matches. Yes replaces the file, No tries a
            ' single fallback name, and Cancel closes the workbook unsaved and quits Excel.
            If Dir(excelfile) <> "" Then
                Dim msgboxresult As MsgBoxResult = MsgBox("An excel file already exists at the location: " & vbNewLine _
                       & excelfile & vbNewLine & "Do you wish to replace it?", MsgBoxStyle.YesNoCancel)
                If msgboxresult = MsgBoxResult.Yes Then
                    ' The old file is deleted first so that SaveAs writes to a free path.
                    IO.File.Delete(excelfile)
                    oBook.SaveAs(excelfile)
                End If

                If msgboxresult = MsgBoxResult.No Then
                    ' Only one fallback name is tried; if it also exists, the export aborts rather
                    ' than numbering further.
                    excelfile = IO.Path.Combine(dir_name, "Tendon Details_2.xlsx")
                    If Dir(excelfile) <> "" Then
                        MsgBox("An excel file still exists at the location: " & vbNewLine _
                                            & excelfile & vbNewLine & "Aborting...", MsgBoxStyle.Critical, CADAssist_name)
                        oBook.Close(False)
                        oXL.Quit()
                        oSheet = Nothing
                        oBook = Nothing
                        oXL = Nothing
                        excel_published = False
                        Exit Sub
                    End If
                    oBook.SaveAs(excelfile)
                End If

                If msgboxresult = MsgBoxResult.Cancel Then
                    oBook.Close(False)
                    oXL.Quit()
                    oSheet = Nothing
                    oBook = Nothing
                    oXL = Nothing
                    excel_published = False
                    Exit Sub
                End If
            Else
                oBook.SaveAs(excelfile)
            End If

            ' Table-1 gives each tendon a block of three columns (X, Y, Z), with the tendon name
            ' in row 1, headers in row 2 and points from row 3 down.
            oSheet.Name = "Table-1"
            ' Counts tendons across all layers so that each one gets its own column block.
            Dim tendon_number_counter As Integer = 0

            For i = 1 To tendon_count Step 1
                Dim layer_tendon_count As Integer = tendon_coord_to_excel(0, i, 0, 0)
                If layer_tendon_count > 0 Then
                    For j = 1 To tendon_coord_to_excel(0, i, 0, 0) Step 1
                        tendon_number_counter = tendon_number_counter + 1
                        ' A layer's first tendon uses the bare layer name and later ones get the
                        ' suffix j-1, so layer "T1" with three tendons gives T1, T1_1, T1_2.
                        If j <> 1 Then
                            ' Block start is 1 + 3*(n-1): the third tendon overall occupies
                            ' columns 7, 8 and 9.
                            oSheet.Cells(1, 1 + 3 * (tendon_number_counter - 1)) = tendon_layers(i) & "_" & j - 1
                        Else
                            oSheet.Cells(1, 1 + 3 * (tendon_number_counter - 1)) = tendon_layers(i)
                        End If

                        oSheet.Cells(2, 1 + 3 * (tendon_number_counter - 1)) = "X"
                        oSheet.Cells(2, 1 + 3 * (tendon_number_counter - 1) + 1) = "Y"
                        oSheet.Cells(2, 1 + 3 * (tendon_number_counter - 1) + 2) = "Z"

                        ' Starts at 1 so that row_count + 2 places the first point in row 3.
                        Dim row_count As Integer = 1

                        For k = 1 To section_count_vert Step 1

                            ' A section is written only when Y or Z is non-zero, so a real point
                            ' at 0,0 is dropped as well. Rows are packed with row_count, so
                            ' the same row number may belong to different sections for two
                            ' tendons.
                            If tendon_coord_to_excel(k, i, j, 1) <> 0.0 Or tendon_coord_to_excel(k, i, j, 2) <> 0.0 Then
                                oSheet.Cells(row_count + 2, 1 + 3 * (tendon_number_counter - 1)) = tendon_coord_to_excel(k, 0, 0, 0)
                                oSheet.Cells(row_count + 2, 1 + 3 * (tendon_number_counter - 1) + 1) = tendon_coord_to_excel(k, i, j, 1)
                                oSheet.Cells(row_count + 2, 1 + 3 * (tendon_number_counter - 1) + 2) = tendon_coord_to_excel(k, i, j, 2)
                                row_count = row_count + 1
                            End If

                        Next

                    Next

                End If


            Next

            ' Saves Table-1 to excelfile before Table-2 is built, so a failure later still leaves
            ' the first table on disk.
            oBook.Save()

            ' Table-2 is transposed: one row per tendon, with names in column 1 and two columns
            ' (Y, Z) per section.
            oSheet = oBook.Sheets(2)
            oSheet.Name = "Table-2"
            ' Reset so tendon rows restart: tendon n goes in row n + 2.
            tendon_number_counter = 0

            For k = 1 To section_count_vert Step 1

                ' Section k takes columns 2k and 2k+1, so k = 3 uses columns 6 and 7. The header
                ' shows that section's X rounded to a whole number.
                oSheet.Cells(1, 1 + 2 * (k - 1) + 1) = "X = " & Math.Round(tendon_coord_to_excel(k, 0, 0, 0))
                oSheet.Cells(2, 1 + 2 * (k - 1) + 1) = "Y"
                oSheet.Cells(2, 1 + 2 * (k - 1) + 2) = "Z"

            Next


            For i = 1 To tendon_count Step 1
                Dim layer_tendon_count As Integer = tendon_coord_to_excel(0, i, 0, 0)
                If layer_tendon_count > 0 Then
                    For j = 1 To tendon_coord_to_excel(0, i, 0, 0) Step 1
                        tendon_number_counter = tendon_number_counter + 1
                        If j <> 1 Then
                            oSheet.Cells(tendon_number_counter + 2, 1) = tendon_layers(i) & "_" & j - 1
                        Else
                            oSheet.Cells(tendon_number_counter + 2, 1) = tendon_layers(i)
                        End If

                        For k = 1 To section_count_vert Step 1

                            ' Uses the same non-zero filter as Table-1, but without packing. A
                            ' skipped section leaves blank cells, so each value stays under its
                            ' section's header.
                            If tendon_coord_to_excel(k, i, j, 1) <> 0.0 Or tendon_coord_to_excel(k, i, j, 2) <> 0.0 Then
                                oSheet.Cells(tendon_number_counter + 2, 1 + 2 * (k - 1) + 1) = tendon_coord_to_excel(k, i, j, 1)
                                oSheet.Cells(tendon_number_counter + 2, 1 + 2 * (k - 1) + 2) = tendon_coord_to_excel(k, i, j, 2)

                            End If
                        Next

                    Next

                End If


            Next

            ' Second save, which adds Table-2 to the same file.
            oBook.Save()

            'show the result
            oXL.Visible = True
        Catch ex As System.Exception
            ' The workbook is closed unsaved and Excel quit only if a workbook was created; a
            ' failure before that leaves oXL untouched.
            MsgBox("Error Occured " & ex.Message, MsgBoxStyle.Exclamation, CADAssist_name)
            If oBook IsNot Nothing Then
                oBook.Close(False)
                oXL.Quit()
            End If
            excel_published = False
            Exit Sub
        End Try

        ' Reached only when none of the exit paths above was taken.
        excel_published = True
    End Sub

    ''' <summary>
    ''' Settings are saved before the data is checked, so the inputs are kept even when the run
    ''' fails. error_occured is the shared flag set by the called stages. It stops the run after
    ''' data_finalisation without a message, and after start_section_generation with a generic one.
    ''' </summary>
    Public Sub main_apply_button()
        Dim adoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim adb As Database = adoc.Database
        Dim ed As Editor = adoc.Editor

        Me.Cursor = Cursors.WaitCursor

        ed.WriteMessage(vbLf)
        ed.WriteMessage("Saving Current Settings...")

        save_current_settings()

        ed.WriteMessage(vbLf)
        ed.WriteMessage("Checking Data...")

        data_finalisation()

        If error_occured Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        ed.WriteMessage(vbLf)
        ed.WriteMessage("Starting Publishing Sections...")

        start_section_generation()

        If error_occured Then
            Me.Cursor = Cursors.Default
            MsgBox("An error occured. Please contact your vendor, if the program didn't show the description of the Error.", MsgBoxStyle.Exclamation, CADAssist_name)
            Exit Sub
        End If

        Me.Cursor = Cursors.Default

        ed.WriteMessage(vbLf)
        ed.WriteMessage("Sections successfully published...")
        ed.WriteMessage(vbLf)

        MsgBox("Sections successfully published.", MsgBoxStyle.Information, CADAssist_name)

        If chbExporttoExcel.Checked Then

            ' Reset before the call. write_to_excel also sets the flag on each of its exit paths,
            ' so a stale True from an earlier run is never reported.
            excel_published = False

            Me.Cursor = Cursors.WaitCursor

            ed.WriteMessage(vbLf)
            ed.WriteMessage("Publishing Sections...")

            write_to_excel()

            Me.Cursor = Cursors.Default

            ed.WriteMessage(vbLf)

            If excel_published = False Then
                ed.WriteMessage("Excel file not published...")
                MsgBox("Unable to publish Excel file", MsgBoxStyle.Information, CADAssist_name)
            Else
                ed.WriteMessage("Excel file published...")
                ' excelfile holds whichever path write_to_excel saved to, which may be the "_2"
                ' fallback.
                MsgBox("Excel file has been published at the location: " & vbNewLine _
                       & excelfile, MsgBoxStyle.Information, CADAssist_name)
            End If

        End If

        ed.WriteMessage(vbLf)


    End Sub

    ''' <summary>
    ''' Copies the shared fields and control states into My.Settings and persists them with Save.
    ''' Button3_Click reads the same keys back.
    ''' </summary>
    Public Sub save_current_settings()

        My.Settings.TWTendon_Prefix = TendonLayer_Prefix
        My.Settings.TWTendPrefix_No = tendonlayer_prefix_no
        My.Settings.TWTendon_Layer_Selected = TendonLayer_Selected
        If chbExcelDatabase.Checked Then
            My.Settings.TW_UseTendonDatabase = True
        Else
            My.Settings.TW_UseTendonDatabase = False
        End If
        My.Settings.TW_TendonDataFile = database_file

        My.Settings.TWVerticalInterLayer = vertical_intersecting_line_layer
        My.Settings.TWPlanInterLayer = plan_intersecting_line_layer
        My.Settings.TWInsertionPointX = point_insertion_point.X
        My.Settings.TWInsertionPointY = point_insertion_point.Y
        My.Settings.TWInsertionPointZ = point_insertion_point.Z
        My.Settings.TWOffsetDirection = cmbOutputDirection.Text
        My.Settings.TWOffsetDistance = txbOffsetDistance.Text

        ' When the web control box is unticked, TWPlusPlan keeps its earlier stored value; the
        ' restore code reads it only when TWCables_Plan is True.
        If chbWebControl.Checked Then
            My.Settings.TWCables_Plan = True
            If chbPlusPlan.Checked Then
                My.Settings.TWPlusPlan = True
            Else
                My.Settings.TWPlusPlan = False
            End If
        Else
            My.Settings.TWCables_Plan = False
        End If

        If chbXCoorAlongVertical.Checked Then
            My.Settings.TW_XCoorAlongVertical = True
        Else
            My.Settings.TW_XCoorAlongVertical = False
        End If

        If chbExporttoExcel.Checked Then
            My.Settings.TW_ExportToExcel = True
        Else
            My.Settings.TW_ExportToExcel = False
        End If


        If chbVertInverse.Checked Then
            My.Settings.TW_vertInverse = True
        Else

            My.Settings.TW_vertInverse = False
        End If

        If chbVertInverse.Checked Then
            My.Settings.TW_vertInverse = True
        Else
            My.Settings.TW_vertInverse = False
        End If

        ' Cleared on every save, so it stays True only until the first apply.
        My.Settings.TW_FirstUse = False

        My.Settings.Save()

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' Cleared so that a failure left over from an earlier run cannot stop this one.
        error_occured = False

        main_apply_button()

        If error_occured Then
            Exit Sub
        End If

    End Sub

    Private Sub chbWebControl_CheckedChanged(sender As Object, e As EventArgs) Handles chbWebControl.CheckedChanged
        ' The plus-plan option is shown only while the web control option is ticked.
        If chbWebControl.Checked = False Then
            chbPlusPlan.Visible = False
        Else
            chbPlusPlan.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Restores the last saved settings into both the controls and the shared fields. Guide line
    ''' selections are not stored, so the user is asked to pick them again.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        error_occured = False

        lbl1.Visible = False
        lbl2.Visible = False

        If My.Settings.TW_UseTendonDatabase Then
            lblTendonLayers.Text = "Path of Excel Database of Tendons"
            cmbPrefixNumbers.Visible = False
            ' Changing Checked fires CheckBox1_CheckedChanged, which clears txbTendonLayer. The
            ' text is therefore assigned after the checkbox, so the handler cannot wipe it.
            chbExcelDatabase.Checked = True
            txbTendonLayer.Text = My.Settings.TW_TendonDataFile
        Else
            lblTendonLayers.Text = "Prefix of Layers containing Tendons"
            cmbPrefixNumbers.Visible = True
            chbExcelDatabase.Checked = False
            txbTendonLayer.Text = Nothing
            cmbPrefixNumbers.Text = My.Settings.TWTendPrefix_No
            ' Set after the checkbox change for the same reason, replacing the Nothing assigned
            ' above.
            txbTendonLayer.Text = My.Settings.TWTendon_Prefix
        End If

        database_file = My.Settings.TW_TendonDataFile
        TendonLayer_Prefix = My.Settings.TWTendon_Prefix
        tendonlayer_prefix_no = My.Settings.TWTendPrefix_No
        TendonLayer_Selected = My.Settings.TWTendon_Layer_Selected

        txbVerticalLayer.Text = My.Settings.TWVerticalInterLayer
        txbPlanLayer.Text = My.Settings.TWPlanInterLayer
        vertical_intersecting_line_layer = My.Settings.TWVerticalInterLayer
        plan_intersecting_line_layer = My.Settings.TWPlanInterLayer


        ' The field keeps full precision; only the text box shows rounded values.
        point_insertion_point = New Autodesk.AutoCAD.Geometry.Point3d(My.Settings.TWInsertionPointX, My.Settings.TWInsertionPointY, My.Settings.TWInsertionPointZ)

        ' Math.Round to 0 digits uses banker's rounding by default, so 1234.6 shows as 1235 and
        ' 2.5 as 2.
        Dim x As Double = Math.Round(My.Settings.TWInsertionPointX, 0)
        Dim y As Double = Math.Round(My.Settings.TWInsertionPointY, 0)
        Dim z As Double = Math.Round(My.Settings.TWInsertionPointZ, 0)

        txbInsertionPoint.Text = x & "," & y & "," & z

        cmbOutputDirection.Text = My.Settings.TWOffsetDirection
        txbOffsetDistance.Text = My.Settings.TWOffsetDistance

        offset_distance = My.Settings.TWOffsetDistance
        offset_direction = My.Settings.TWOffsetDirection

        If My.Settings.TWCables_Plan Then
            chbWebControl.Checked = True
            If My.Settings.TWPlusPlan Then
                chbPlusPlan.Checked = True
            Else
                chbPlusPlan.Checked = False
            End If
        Else
            chbWebControl.Checked = False
        End If

        If My.Settings.TW_XCoorAlongVertical Then
            chbXCoorAlongVertical.Checked = True
        Else
            chbXCoorAlongVertical.Checked = False
        End If

        If My.Settings.TW_ExportToExcel Then
            chbExporttoExcel.Checked = True
        Else
            chbExporttoExcel.Checked = False
        End If


        If My.Settings.TW_vertInverse Then
            chbVertInverse.Checked = True
        Else
            chbVertInverse.Checked = False
        End If

        ' The OK button is shown again once the settings are in place.
        btnOK.Visible = True

        MsgBox("Please select the Guide Lines again. All other settings have been restored to Last used settings.", MsgBoxStyle.Information, CADAssist_name)

    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs)


    End Sub

    Private Sub Button1_Click_2(sender As Object, e As EventArgs) Handles Button1.Click

        ' Opened modally, so the palette waits until the settings form is closed.
        Dim tendsettingscustomisationform As New Tendon_Settings_Modify
        tendsettingscustomisationform.ShowDialog()


    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles chbExcelDatabase.CheckedChanged
        ' Both branches clear the text, so switching between database-path mode and layer-prefix
        ' mode never carries over the other mode's value.
        If chbExcelDatabase.Checked Then
            lblTendonLayers.Text = "Path of Excel Database of Tendons"
            cmbPrefixNumbers.Visible = False
            txbTendonLayer.Text = ""
        Else
            lblTendonLayers.Text = "Prefix of Layers containing Tendons"
            cmbPrefixNumbers.Visible = True
            txbTendonLayer.Text = ""
        End If

    End Sub


End Class
