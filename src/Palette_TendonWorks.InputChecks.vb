' Gathers and checks the tendon input in the active drawing before later tendon processing.
' getting_tendon_layer_names fills the shared tendon_layers, radius_tendons and tendon_count
' arrays, either from drawing layers whose names start with TendonLayer_Prefix or from the first
' sheet of an Excel workbook. The two intersecting_lines routines find where section-cutting lines
' cross the vertical and plan guide lines and store those distances in section_x_vert and
' section_x_plan, each with its count. check_vert_plan_sections then compares those two lists, so
' both routines must run first; check_if_all_lines_are_2d reads tendon_layers and tendon_count, so
' the layer list must be filled before it runs. Problems are shown in a message box or the editor
' and are mostly flagged through the shared error_occured field rather than thrown to the caller.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports System.Runtime.InteropServices.Marshal
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

Imports CAD_Assist_Common_Library.CA_Common_Functions
Imports CAD_Assist_Common_Library.CA_Common_Functions.Trigonometry
Imports CAD_Assist_Common_Library.CA_Common_Functions.AutoCAD.Layers
Imports CAD_Assist_Common_Library.CA_Common_Functions.AutoCAD.CoordinateSystem
Imports CAD_Assist_Common_Library.CA_Common_Functions.AutoCAD.Selections
Imports CAD_Assist_Common_Library.CA_Common_Functions.Annotations
Imports CAD_Assist_Common_Library.CA_Common_Functions.Validations
Imports CAD_Assist_Common_Library.CA_Common_Functions.Miscellaneous

Partial Public Class Palette_TendonWorks
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Fills tendon_layers and radius_tendons as 1-based arrays, leaving index 0 unused, and sets
    ''' tendon_count; chbExcelDatabase decides whether the names come from the drawing's layers or
    ''' from the Excel file.
    ''' </summary>
    Sub getting_tendon_layer_names()
        If chbExcelDatabase.Checked = False Then

            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim db As Database = doc.Database
            Dim ed As Editor = doc.Editor

            ' Counting starts at 1 to match the 1-based output arrays; the temporary array has
            ' room for indices 1 to 10000.
            Dim tendon_index As Integer = 1
            Dim tendonlayer_temp(10000) As String
            Using tr As Transaction = db.TransactionManager.StartTransaction
                Try
                    Dim layerTable As LayerTable = CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
                    Dim layerTableRecord As LayerTableRecord
                    For Each objectId In layerTable

                        layerTableRecord = CType(tr.GetObject(objectId, OpenMode.ForRead), LayerTableRecord)
                        ' The length test comes before Substring so that a layer name shorter than
                        ' the prefix is skipped instead of throwing; with a prefix length of 3, a
                        ' layer named "T1" is simply ignored.
                        If Len(layerTableRecord.Name) >= tendonlayer_prefix_no Then
                            If layerTableRecord.Name.Substring(0, tendonlayer_prefix_no) = TendonLayer_Prefix Then
                                tendonlayer_temp(tendon_index) = layerTableRecord.Name
                                tendon_index = tendon_index + 1
                            End If
                        End If

                    Next
                    ' tendon_index stops one past the last filled slot, hence the minus one; with
                    ' no matching layers tendon_count becomes 0 and both arrays hold only the
                    ' unused slot 0.
                    tendon_count = tendon_index - 1
                    ReDim tendon_layers(tendon_count)
                    ReDim radius_tendons(tendon_count)
                    For tendon_index = 1 To tendon_count
                        tendon_layers(tendon_index) = tendonlayer_temp(tendon_index)
                        ' The drawing carries no diameter per layer, so every tendon found this
                        ' way gets the same default radius.
                        radius_tendons(tendon_index) = radius
                    Next
                    tr.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ed.WriteMessage(ex.ToString())
                    tr.Abort()
                    error_occured = True
                End Try
            End Using

        Else
            ' Excel branch: the layer names and diameters are read from the workbook named by
            ' database_file.
            Dim xlApp As Object = New Microsoft.Office.Interop.Excel.Application()

            If xlApp Is Nothing Then
                MsgBox("ERROR: EXCEL couldn't be started!", MsgBoxStyle.Critical, CADAssist_name)

            Else
                Dim xlWorkBooks = xlApp.Workbooks
                ' The workbook is opened read-only and only its first sheet is used; row 1 is
                ' skipped as a header, column A holds the layer name and column B the diameter.
                Dim xlWorkBook = xlWorkBooks.Open(database_file, ReadOnly:=True)
                Dim xlWorkSheet = xlWorkBook.Sheets(1)

                Dim tendon_layers_temp(10000) As String
                Dim radius_temp(10000) As String

                Dim tendon_index As Integer = 1
                ' For tendon_index = 1 this reads row 2, the first data row, so that index i
                ' always maps to sheet row i + 1.
                tendon_layers_temp(tendon_index) = xlWorkSheet.Cells(1 + tendon_index, 1).value

                ' Reading stops at the first empty cell in column A, so a blank row ends the list
                ' even if more rows follow it.
                While tendon_layers_temp(tendon_index) <> Nothing
                    ' Column B holds a diameter and is halved into a radius, so 100 becomes 50;
                    ' the value is kept as text until it is copied into radius_tendons.
                    radius_temp(tendon_index) = xlWorkSheet.Cells(1 + tendon_index, 2).value / 2
                    ' A zero or negative diameter falls back to the default radius and warns the
                    ' user; a diameter of 0 gives radius 0, which is replaced by radius, and the
                    ' message quotes radius * 2 as the diameter used.
                    If CDbl(radius_temp(tendon_index)) <= 0 Then
                        radius_temp(tendon_index) = radius
                        MsgBox("Provided Diameter of Tendon/Duct " & tendon_layers_temp(tendon_index) & " is INCORRECT. However, proceeding with diameter of " & radius * 2 & "mm." & vbNewLine & "Please Check.", MsgBoxStyle.Information, CADAssist_name)
                    End If
                    tendon_index = tendon_index + 1
                    tendon_layers_temp(tendon_index) = xlWorkSheet.Cells(1 + tendon_index, 1).value
                End While

                tendon_count = tendon_index - 1
                ReDim tendon_layers(tendon_count)
                ReDim radius_tendons(tendon_count)

                For tendon_index = 1 To tendon_count
                    tendon_layers(tendon_index) = tendon_layers_temp(tendon_index)
                    radius_tendons(tendon_index) = radius_temp(tendon_index)
                Next

                ' The workbook is closed without saving, and the COM references are then dropped
                ' by setting them to Nothing.
                xlWorkBook.Close(SaveChanges:=False)

                xlWorkSheet = Nothing
                xlWorkBook = Nothing
                xlApp = Nothing

            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans every entity in the drawing, keeps the Line entities on
    ''' vertical_intersecting_line_layer, and records at section_x_vert(1..n) where each one crosses
    ''' vertical_guideline; section_count_vert gets n. It relies on Line_Intersect_general returning
    ''' 1 on a hit and on the shared intersection and intersecting_point fields it sets.
    ''' </summary>
    Sub intersecting_lines_with_vertical_profile()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim intersect_result As Integer
        Dim getallselectionset As PromptSelectionResult = ed.SelectAll()
        Dim enty As Entity
        Dim invalid_intersection As Integer = 0
        Dim section_index As Integer = 1
        Dim obj_old_layer As String = ""
        Dim vert_profile_errors As Integer = 0
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Try

                For Each objID In getallselectionset.Value.GetObjectIds
                    enty = CType(tr.GetObject(objID, OpenMode.ForRead), Entity)
                    If enty.Layer = vertical_intersecting_line_layer Then
                        ' The exact type name is compared, so only plain Line entities count; any
                        ' other entity on the cutting layer is ignored without a message.
                        If enty.GetType().ToString() = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                            intersect_result = Line_Intersect_general(vertical_guideline, enty)

                            Dim intersecting_line_selected As Line = CType(enty, Line)

                            ' A non-zero Z is only counted here; the line is still processed, and
                            ' all such lines are reported together after the loop.
                            If intersecting_line_selected.StartPoint.Z <> 0 Or intersecting_line_selected.EndPoint.Z <> 0 Then
                                vert_profile_errors = vert_profile_errors + 1
                            End If

                            If intersect_result = 1 Then
                                ' An intersection count above 1 means one cutting line crosses the
                                ' guide line more than once, so no single station can be assigned;
                                ' this case aborts at once, before the rest of the lines are
                                ' checked.
                                If intersection > 1 Then
                                    MsgBox("Lines used to cut sections must intersect at one point only with Vertical Guide Line. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CADAssist_name)
                                    tr.Abort()
                                    error_occured = True
                                    Exit Sub
                                Else
                                    ' The user setting chooses the station measure: distance along
                                    ' the X axis from the guide line's start, or length measured
                                    ' along the guide line itself.
                                    If My.Settings.TW_XCoorAlongVertical = True Then
                                        section_x_vert(section_index) = GetLength_from_start_along_Xaxis(vertical_guideline, intersecting_point)
                                    Else
                                        section_x_vert(section_index) = GetLength_from_start(vertical_guideline, intersecting_point)
                                    End If
                                    section_index = section_index + 1
                                End If
                            Else
                                ' Lines that miss the guide line are counted and reported together
                                ' once the scan is done.
                                invalid_intersection = invalid_intersection + 1
                            End If
                        End If

                    End If
                Next
                section_count_vert = section_index - 1

                ' Missing intersections are reported before 3D errors, so when both occur the user
                ' sees only this first message.
                If invalid_intersection > 0 Then
                    MsgBox(invalid_intersection & " Intersecting Lines in Layer " & vertical_intersecting_line_layer & " do not intersect with the Vertical Guide Line. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CADAssist_name)
                    tr.Abort()
                    error_occured = True
                    Exit Sub
                End If


                If vert_profile_errors > 0 Then
                    MsgBox(vert_profile_errors & " Intersecting Lines in Layer " & vertical_intersecting_line_layer & " are in 3D coordinates. These lines must be in 2D with Zero Z. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CADAssist_name)
                    tr.Abort()
                    error_occured = True
                    Exit Sub
                End If

                tr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString())
                tr.Abort()
                error_occured = True
            End Try
        End Using
        ' Sorts the stations in ascending order. The early Exit Sub paths skip this sort, but the
        ' exception path still reaches it.
        Call BubbleSrt(section_x_vert)
    End Sub


    ''' <summary>
    ''' Sorts in place by comparing each slot i with every later slot j and swapping when they are
    ''' out of order. The range is always 1 to section_count_vert whatever array is passed, and slot
    ''' 0 is never touched. For example, ascending on 5, 2, 8: i=1 swaps 5 and 2 to give 2, 5, 8,
    ''' and no later comparison swaps. It returns the same array, or 0 after an AutoCAD runtime
    ''' exception.
    ''' </summary>
    Function BubbleSrt(ByRef temp_arr As Array,
    Optional ByVal Ascending As Boolean = True)

        Try
            Dim temp_var
            Dim index_i As Long, index_j As Long


            If Ascending Then
                For index_i = 1 To section_count_vert
                    For index_j = index_i + 1 To section_count_vert
                        If temp_arr(index_i) > temp_arr(index_j) Then
                            temp_var = temp_arr(index_j)
                            temp_arr(index_j) = temp_arr(index_i)
                            temp_arr(index_i) = temp_var
                        End If
                    Next index_j
                Next index_i
            Else

                For index_i = 1 To section_count_vert
                    For index_j = index_i + 1 To section_count_vert
                        If temp_arr(index_i) < temp_arr(index_j) Then
                            temp_var = temp_arr(index_j)
                            temp_arr(index_j) = temp_arr(index_i)
                            temp_arr(index_i) = temp_var
                        End If
                    Next index_j
                Next index_i
            End If

            BubbleSrt = temp_arr
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.ToString())
            error_occured = True
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the vertical routine for plan_intersecting_line_layer and plan_guideline, filling
    ''' section_x_plan and section_count_plan. Stations are always measured along the guide line's
    ''' length, with no X-axis option, and this result is not sorted.
    ''' </summary>
    Sub intersecting_lines_with_plan_profile()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim intersect_result As Integer
        Dim getallselectionset As PromptSelectionResult = ed.SelectAll()
        Dim enty As Entity
        Dim invalid_intersection As Integer = 0
        Dim section_index As Integer = 1
        Dim obj_old_layer As String = ""
        Dim plan_profile_errors As Integer = 0

        Using tr As Transaction = db.TransactionManager.StartTransaction
            Try
                For Each objID In getallselectionset.Value.GetObjectIds
                    enty = CType(tr.GetObject(objID, OpenMode.ForRead), Entity)
                    If enty.Layer = plan_intersecting_line_layer Then
                        If enty.GetType().ToString() = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                            intersect_result = Line_Intersect_general(plan_guideline, enty)

                            Dim intersecting_line_selected As Line = CType(enty, Line)

                            If intersecting_line_selected.StartPoint.Z <> 0 Or intersecting_line_selected.EndPoint.Z <> 0 Then
                                plan_profile_errors = plan_profile_errors + 1
                            End If

                            If intersect_result = 1 Then
                                ' More than one crossing with the plan guide line aborts at once,
                                ' exactly as in the vertical routine.
                                If intersection > 1 Then
                                    MsgBox("Lines used to cut sections must intersect at one point only with Plan Guide Line. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CADAssist_name)
                                    tr.Abort()
                                    error_occured = True
                                    Exit Sub
                                Else
                                    section_x_plan(section_index) = GetLength_from_start(plan_guideline, intersecting_point)
                                    section_index = section_index + 1
                                End If
                            Else
                                invalid_intersection = invalid_intersection + 1
                            End If
                        End If
                    End If
                Next
                section_count_plan = section_index - 1

                ' As in the vertical routine, missing intersections are checked before 3D lines,
                ' so only the first failing check is reported.
                If invalid_intersection > 0 Then
                    MsgBox(invalid_intersection & " Intersecting Lines in Layer " & plan_intersecting_line_layer & " do not intersect with the Plan Guide Line. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CADAssist_name)
                    tr.Abort()
                    error_occured = True
                    Exit Sub
                End If

                If plan_profile_errors > 0 Then
                    MsgBox(plan_profile_errors & " Intersecting Lines in Layer " & plan_intersecting_line_layer & " are in 3D coordinates. These lines must be in 2D with Zero Z. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CADAssist_name)
                    tr.Abort()
                    error_occured = True
                    Exit Sub
                End If

                tr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString())
                tr.Abort()
                error_occured = True
            End Try
        End Using
    End Sub


    ''' <summary>
    ''' Checks that every vertical-profile station has a plan-profile station within
    ''' section_x_tolerance. The check runs one way only: extra plan stations are caught only by the
    ''' count prompt. It depends on both intersecting_lines routines having filled their arrays and
    ''' counts.
    ''' </summary>
    Sub check_vert_plan_sections()
        Dim index_vert As Integer
        Dim index_plan As Integer

        Dim vertical_section_in_plan As Boolean

        Dim invalid_sections As String = ""
        Dim invalid_section_flag As Boolean = False

        ' A count mismatch is not fatal: the user may continue, and answering No sets
        ' error_occured.
        If section_count_vert <> section_count_plan Then
            Dim ans As MsgBoxResult = MsgBox("Number of intersection lines, in Vertical and Plan profiles, do not match. There may be some unwanted intersection lines." & vbNewLine & "Do you still want to continue?", MsgBoxStyle.YesNo, CADAssist_name)
            If ans = MsgBoxResult.No Then
                error_occured = True
                Exit Sub
            End If
        End If

        For index_vert = 1 To section_count_vert
            vertical_section_in_plan = False
            For index_plan = 1 To section_count_plan
                ' The match test is strict, using less than. With a tolerance of 0.01, a vertical
                ' station of 12.345 matches a plan station of 12.350 (difference 0.005), while a
                ' difference of exactly 0.01 does not match.
                If Math.Abs(section_x_vert(index_vert) - section_x_plan(index_plan)) < section_x_tolerance Then
                    vertical_section_in_plan = True
                    Exit For
                Else
                    vertical_section_in_plan = False
                End If
            Next
            If vertical_section_in_plan = False Then
                invalid_section_flag = True
                ' Unmatched stations are collected, one per line, into a single message instead of
                ' stopping at the first one.
                invalid_sections = invalid_sections & vbLf & section_x_vert(index_vert)
            End If
        Next

        If invalid_section_flag = True Then
            MsgBox("Sections at locations mentioned below (as per Vertical Profile), are not found in Plan Profile." & invalid_sections & vbNewLine & "Please recheck." & vbNewLine & "Aborting...", MsgBoxStyle.Critical, CADAssist_name)
            error_occured = True
            Exit Sub
        Else
        End If


    End Sub


    ''' <summary>
    ''' Checks that the tendons and both guide lines lie at Z = 0. Polylines are tested vertex by
    ''' vertex and lines by their two endpoints; other entity types are not examined. It needs
    ''' tendon_layers and tendon_count already filled, and it stops at the first group that fails.
    ''' </summary>
    Sub check_if_all_lines_are_2d()
        Dim index_check As Integer = 0
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim getallselectionset As PromptSelectionResult = ed.SelectAll()

        Dim index As Integer

        Dim breer_nai_mili As Boolean
        Dim invalid_layer As String = ""
        Dim invalid_line As Boolean = False

        Using tr As Transaction = db.TransactionManager.StartTransaction
            ' The object IDs are fetched once and scanned again for each tendon layer, so the work
            ' grows as tendon_count times the number of entities.
            Dim ids = getallselectionset.Value.GetObjectIds
            Try
                For index = 1 To tendon_count
                    ' The flag is reset for each layer and ensures a layer is listed at most once,
                    ' however many of its entities are 3D.
                    breer_nai_mili = False
                    For Each objID In ids
                        Dim enty As Entity = CType(tr.GetObject(objID, OpenMode.ForRead), Entity)
                        ' Once a layer has been flagged, its remaining entities are skipped by
                        ' this condition.
                        If enty.Layer = tendon_layers(index) And breer_nai_mili = False Then
                            If enty.GetType().ToString() = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                                Dim objPolyLine As Polyline = CType(enty, Polyline)
                                Dim ArrayPoints As Point3dCollection = New Point3dCollection
                                Dim tracer As Integer
                                ' Integer parameters 0 to EndParam land on the polyline's
                                ' vertices; an open polyline with three vertices has EndParam 2,
                                ' giving parameters 0, 1 and 2.
                                For tracer = 0 To objPolyLine.EndParam

                                    ArrayPoints.Add(objPolyLine.GetPointAtParameter(tracer))
                                Next tracer

                                Dim tracer_1 As Integer
                                For tracer_1 = 0 To ArrayPoints.Count - 1

                                    If ArrayPoints(tracer_1).Z <> 0 And breer_nai_mili = False Then
                                        breer_nai_mili = True
                                        ' Each flagged layer is added in front of the list, so the
                                        ' message shows the layers in reverse order of detection.
                                        invalid_layer = tendon_layers(index) & vbLf & invalid_layer
                                        invalid_line = True
                                    End If

                                Next tracer_1
                            End If

                            If enty.GetType().ToString() = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                                Dim LineSelected As Line = CType(enty, Line)
                                If (LineSelected.StartPoint.Z <> 0 Or LineSelected.EndPoint.Z <> 0) And breer_nai_mili = False Then
                                    breer_nai_mili = True
                                    invalid_layer = tendon_layers(index) & vbLf & invalid_layer
                                    invalid_line = True
                                End If
                            End If
                        End If
                    Next
                Next


                If invalid_line = True Then
                    MsgBox("Tendons in following layers are in 3D coordinates. These must be in 2D with Zero Z. Please recheck." & vbNewLine & invalid_layer & "Aborting..", MsgBoxStyle.Critical, CADAssist_name)
                    error_occured = True
                    Exit Sub
                End If

                ' The same flag is reused for the guide line checks, so it is cleared before each
                ' guide line is tested.
                breer_nai_mili = False
                'lines polyline check
                If vertical_guideline.GetType().ToString() = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                    Dim objPolyLine As Polyline = CType(vertical_guideline, Polyline)
                    Dim ArrayPoints As Point3dCollection = New Point3dCollection
                    Dim tracer As Integer
                    For tracer = 0 To objPolyLine.EndParam

                        ArrayPoints.Add(objPolyLine.GetPointAtParameter(tracer))
                    Next tracer

                    Dim tracer_1 As Integer
                    For tracer_1 = 0 To ArrayPoints.Count - 1

                        If ArrayPoints(tracer_1).Z <> 0 And breer_nai_mili = False Then
                            breer_nai_mili = True
                        End If

                    Next tracer_1
                End If

                If vertical_guideline.GetType().ToString() = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                    Dim LineSelected As Line = CType(vertical_guideline, Line)
                    If (LineSelected.StartPoint.Z <> 0 Or LineSelected.EndPoint.Z <> 0) And breer_nai_mili = False Then
                        breer_nai_mili = True
                    End If
                End If

                If breer_nai_mili Then
                    MsgBox("Vertical Guide Line is in 3D coordinates. It must be in 2D with Zero Z. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CADAssist_name)
                    error_occured = True
                    Exit Sub
                End If
                ' Cleared again so that the vertical guide line's result cannot leak into the plan
                ' guide line check.
                breer_nai_mili = False


                'lines polyline check
                If plan_guideline.GetType().ToString() = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                    Dim objPolyLine As Polyline = CType(plan_guideline, Polyline)
                    Dim ArrayPoints As Point3dCollection = New Point3dCollection
                    Dim tracer As Integer
                    For tracer = 0 To objPolyLine.EndParam

                        ArrayPoints.Add(objPolyLine.GetPointAtParameter(tracer))
                    Next tracer

                    Dim tracer_1 As Integer
                    For tracer_1 = 0 To ArrayPoints.Count - 1

                        If ArrayPoints(tracer_1).Z <> 0 And breer_nai_mili = False Then
                            breer_nai_mili = True
                        End If

                    Next tracer_1
                End If

                If plan_guideline.GetType().ToString() = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                    Dim LineSelected As Line = CType(plan_guideline, Line)
                    If (LineSelected.StartPoint.Z <> 0 Or LineSelected.EndPoint.Z <> 0) And breer_nai_mili = False Then
                        breer_nai_mili = True
                    End If
                End If

                If breer_nai_mili Then
                    MsgBox("Plan Guide Line is in 3D coordinates. It must be in 2D with Zero Z. Please recheck." & vbNewLine & "Aborting..", MsgBoxStyle.Critical, CADAssist_name)
                    error_occured = True
                    Exit Sub
                End If


                ' Only reads are done, so committing changes nothing. The Exit Sub paths above
                ' leave without committing, and disposing the uncommitted transaction at End Using
                ' aborts it.
                tr.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString())
                tr.Abort()
                error_occured = True
                MsgBox(ex.ToString())
                Exit Sub
            End Try
        End Using
    End Sub

End Class
