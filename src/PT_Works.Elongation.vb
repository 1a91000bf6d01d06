' Computes tendon stresses after wobble and curvature friction losses along a series of vertical
' sections. It integrates those stresses into elongations for jacking from the begin end, from the
' end end and from both ends, then publishes the results to an Excel workbook beside the saved
' drawing. The single method walks each tendon forward from the first section and backward from
' the last section, then combines the two stress profiles by taking the larger value at each
' section. When their checkboxes are set, it also runs the plan-curved and custom-profile
' calculations and writes one sheet per plan and per custom plan after the default sheet. Inputs
' and results live in form-level arrays shared across the partial class, and excel_published
' reports whether the workbook was written.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports CAD_Assist_Common_Library
Imports Microsoft.Office.Interop

Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

#Region "Elongation Calculation"

    ''' <summary>
    ''' Runs in two phases: the friction and elongation calculation fills elongation and
    ''' cable_length_out, then the Excel export reads those arrays together with the plan and custom
    ''' arrays. Every early exit sets excel_published to False, and only a run that reaches the end
    ''' sets it to True, so callers can test it after the call.
    ''' </summary>
    Public Sub CalcFrictionLoss_Elongation()

        ' Point 1 is section l and point 2 is the next section along the current pass. Point 3 is
        ' the section before l. vector1 is the outgoing segment and vector2 the incoming one.
        Dim X1, Y1, Z1, X2, Y2, Z2, X3, Y3, Z3, vector1X, vector1Y, vector1Z,
            vector2X, vector2Y, vector2Z, l1, l2, dotX, m As Double

        'Jacking Stress
        mu = My.Settings.TW_Elong_mu
        ' Friction coefficient mu, wobble coefficient kw, the divisor Eps that turns stress times
        ' length into elongation, and the jacking stress are all read from user settings, so each
        ' call uses the currently saved values.
        kw = My.Settings.TW_Elong_k
        Eps = My.Settings.TW_Elong_Eps
        jacking_stress = My.Settings.TW_Elong_JackStress

        'To store Elongation
        ReDim elongation(2, tendon_count, max_plan, 3)
        Dim i, l, j, k As Integer

        Dim exponent As Double
        Dim angle_diff, ten123, ten12, ten13, ten23,
            cosine_angle_diff As Double

        'Jacking Stress in Vertical Side
        ReDim cable_length_out(section_count_vert, tendon_count, max_plan)

        'Updating Section Coordinate and Length for each Tendon since Tendon no. 1
        exponent = 0
        angle_diff = 0
        cosine_angle_diff = 0
        ten123 = 0
        ten12 = 0
        ten13 = 0
        ten23 = 0

        Dim cable_length, wobble_factor As Double

        Dim curvature_factor As Double
        ' stress_temp is indexed (section, tendon, k, case). Case 1 is jacking from section 1,
        ' case 2 is jacking from the last section, and case 3 is the larger of the two at each
        ' section. Being local, it starts at zero on every call.
        Dim stress_temp(section_count_vert, tendon_count, max_plan, 3) As Double

        ' tendon_coord_to_excel(0, j, 0, 0) holds how many k entries tendon j has, and (l, 0, 0,
        ' 0) holds the X position of section l. (l, j, k, 1) and (l, j, k, 2) hold the tendon's Y
        ' and Z at that section. k first stores the count and is then reused as the loop counter.
        For j = 1 To tendon_count
            k = tendon_coord_to_excel(0, j, 0, 0)
            If k > 0 Then
                For k = 1 To tendon_coord_to_excel(0, j, 0, 0)
                    ' The begin end carries the full jacking stress, and each later section's
                    ' stress is derived from the section before it.
                    stress_temp(1, j, k, 1) = jacking_stress
                    For l = 1 To section_count_vert - 1
                        ' A section where both Y and Z are zero is treated as having no tendon
                        ' point. Its stress is carried over unchanged by the Else branch, and no
                        ' length or elongation is added for that step.
                        If (tendon_coord_to_excel(l, j, k, 1) <> 0 Or tendon_coord_to_excel(l, j, k, 2) <> 0) Then
                            ' Coordinates are divided by 1000 here, and lengths are multiplied
                            ' back by 1000 for elongation and for the reported length (mm).
                            X1 = tendon_coord_to_excel(l, 0, 0, 0) / 1000
                            Y1 = tendon_coord_to_excel(l, j, k, 1) / 1000
                            Z1 = tendon_coord_to_excel(l, j, k, 2) / 1000
                            X2 = tendon_coord_to_excel(l + 1, 0, 0, 0) / 1000
                            'Using Begin side
                            Y2 = tendon_coord_to_excel(l + 1, j, k, 1) / 1000
                            Z2 = tendon_coord_to_excel(l + 1, j, k, 2) / 1000
                            ' If the next section has no tendon point, the segment length becomes
                            ' zero. That forces both loss factors to 1 and adds no elongation.
                            If Y2 <> 0 Or Z2 <> 0 Then
                                vector1X = X2 - X1
                                vector1Y = Y2 - Y1
                                vector1Z = Z2 - Z1
                            Else
                                vector1X = 0
                                vector1Y = 0
                                vector1Z = 0
                            End If
                            cable_length = (vector1X ^ 2 + vector1Y ^ 2 + vector1Z ^ 2) ^ 0.5
                            ' Each segment length is stored under the index of the section where
                            ' it ends, and only this forward pass stores it, so index 1 stays
                            ' zero. Both the combined pass and the total-length column read these
                            ' values.
                            cable_length_out(l + 1, j, k) = cable_length
                            If cable_length <> 0 Then
                                ' Wobble loss factor exp(-kw * L): with kw = 0.002 and L = 10, the
                                ' factor is exp(-0.02) ≈ 0.9802.
                                exponent = kw * cable_length
                                wobble_factor = Math.Exp(-exponent)

                                ' The angle change needs a previous point, so the first segment
                                ' and any segment following an empty section get no curvature
                                ' loss.
                                If l > 1 Then
                                    X3 = tendon_coord_to_excel(l - 1, 0, 0, 0) / 1000
                                    Y3 = tendon_coord_to_excel(l - 1, j, k, 1) / 1000
                                    Z3 = tendon_coord_to_excel(l - 1, j, k, 2) / 1000
                                    If Y3 <> 0 Or Z3 <> 0 Then
                                        ' The outgoing direction (1 to 2) is compared with the
                                        ' incoming direction (3 to 1). The angle between them is
                                        ' the deviation of the tendon at section l.
                                        vector1X = X2 - X1
                                        vector1Y = Y2 - Y1
                                        vector1Z = Z2 - Z1
                                        vector2X = X1 - X3
                                        vector2Y = Y1 - Y3
                                        vector2Z = Z1 - Z3
                                        dotX = vector1X * vector2X + vector1Y * vector2Y + vector1Z * vector2Z
                                        l1 = (vector1X ^ 2 + vector1Y ^ 2 + vector1Z ^ 2) ^ 0.5
                                        l2 = (vector2X ^ 2 + vector2Y ^ 2 + vector2Z ^ 2) ^ 0.5
                                        m = dotX / l1 / l2
                                        ' Rounding to 15 places pulls floating-point results such
                                        ' as 1.0000000000000002 back to 1. This keeps the argument
                                        ' where Math.Acos returns a number instead of NaN.
                                        m = Math.Round(m, 15)
                                        If m = 1 Then
                                            angle_diff = 0
                                        Else
                                            angle_diff = Math.Acos(m)
                                        End If
                                        ' Curvature loss factor exp(-mu * angle): mu = 0.2 and a
                                        ' deviation of 0.1 rad give exp(-0.02) ≈ 0.9802.
                                        exponent = mu * angle_diff
                                        curvature_factor = Math.Exp(-exponent)
                                    Else
                                        curvature_factor = 1
                                    End If
                                Else
                                    curvature_factor = 1
                                End If
                            Else
                                wobble_factor = 1
                                curvature_factor = 1
                            End If


                            ' Stress decays multiplicatively. With both factors from the examples
                            ' above, 1000 becomes 1000 * 0.9802 * 0.9802 ≈ 960.8 at the next
                            ' section.
                            stress_temp(l + 1, j, k, 1) = wobble_factor * curvature_factor * stress_temp(l, j, k, 1)

                            ' Adds the trapezoid of the two section stresses times segment length,
                            ' scaled by 1000 and divided by Eps. For 1000 and 960.8 over L = 10
                            ' with Eps = 195000, this adds 1960.8 * 10 * 1000 * 0.5 / 195000 ≈
                            ' 50.3. The layout is elongation(end, tendon, k, case), where end 1 is
                            ' the begin side and end 2 the end side; jacking from the begin puts
                            ' all elongation at end 1.
                            elongation(1, j, k, 1) = elongation(1, j, k, 1) + (stress_temp(l + 1, j, k, 1) + stress_temp(l, j, k, 1)) * cable_length * 1000 * 0.5 / Eps
                            elongation(2, j, k, 1) = 0

                        Else
                            ' Empty section: the stress passes through unchanged, so the next
                            ' section that has a point continues from it.
                            stress_temp(l + 1, j, k, 1) = stress_temp(l, j, k, 1)
                        End If
                    Next

                    'Jacking Stress in Opposite Side and finalising Stress
                    stress_temp(section_count_vert, j, k, 2) = jacking_stress

                    ' Mirror pass for jacking at the last section. Stress starts there at the full
                    ' jacking value and decays toward section 1, with each segment running from l
                    ' to l - 1.
                    For l = section_count_vert To 2 Step -1
                        If (tendon_coord_to_excel(l, j, k, 1) <> 0 Or tendon_coord_to_excel(l, j, k, 2) <> 0) Then

                            X1 = tendon_coord_to_excel(l, 0, 0, 0) / 1000
                            Y1 = tendon_coord_to_excel(l, j, k, 1) / 1000
                            Z1 = tendon_coord_to_excel(l, j, k, 2) / 1000
                            X2 = tendon_coord_to_excel(l - 1, 0, 0, 0) / 1000
                            'Using L-1 for End side
                            Y2 = tendon_coord_to_excel(l - 1, j, k, 1) / 1000
                            Z2 = tendon_coord_to_excel(l - 1, j, k, 2) / 1000
                            If Y2 <> 0 Or Z2 <> 0 Then
                                vector1X = X2 - X1
                                vector1Y = Y2 - Y1
                                vector1Z = Z2 - Z1
                            Else
                                vector1X = 0
                                vector1Y = 0
                                vector1Z = 0
                            End If
                            cable_length = (vector1X ^ 2 + vector1Y ^ 2 + vector1Z ^ 2) ^ 0.5
                            If cable_length <> 0 Then
                                exponent = kw * cable_length
                                wobble_factor = Math.Exp(-exponent)

                                ' Here the previous point in the direction of travel is section l
                                ' + 1, so the segment starting at the last section gets no
                                ' curvature loss.
                                If l < section_count_vert Then
                                    X3 = tendon_coord_to_excel(l + 1, 0, 0, 0) / 1000
                                    Y3 = tendon_coord_to_excel(l + 1, j, k, 1) / 1000
                                    Z3 = tendon_coord_to_excel(l + 1, j, k, 2) / 1000
                                    If Y3 <> 0 Or Z3 <> 0 Then
                                        ' Negating both vectors leaves the dot product and both
                                        ' lengths unchanged, so the angle equals the one the
                                        ' forward pass finds at this section.
                                        vector1X = -(X2 - X1)
                                        vector1Y = -(Y2 - Y1)
                                        vector1Z = -(Z2 - Z1)
                                        vector2X = -(X1 - X3)
                                        vector2Y = -(Y1 - Y3)
                                        vector2Z = -(Z1 - Z3)
                                        dotX = vector1X * vector2X + vector1Y * vector2Y + vector1Z * vector2Z
                                        l1 = (vector1X ^ 2 + vector1Y ^ 2 + vector1Z ^ 2) ^ 0.5
                                        l2 = (vector2X ^ 2 + vector2Y ^ 2 + vector2Z ^ 2) ^ 0.5
                                        m = dotX / l1 / l2
                                        m = Math.Round(m, 15)
                                        If m = 1 Then
                                            angle_diff = 0
                                        Else
                                            angle_diff = Math.Acos(m)
                                        End If
                                        exponent = mu * angle_diff
                                        curvature_factor = Math.Exp(-exponent)
                                    Else
                                        curvature_factor = 1
                                    End If
                                Else
                                    curvature_factor = 1
                                End If
                            Else
                                wobble_factor = 1
                                curvature_factor = 1
                            End If


                            stress_temp(l - 1, j, k, 2) = wobble_factor * curvature_factor * stress_temp(l, j, k, 2)
                            elongation(1, j, k, 2) = 0
                            ' All elongation for jacking at the end is recorded against end 2.
                            ' Unlike the forward pass, segment lengths are not stored here.
                            elongation(2, j, k, 2) = elongation(2, j, k, 2) + (stress_temp(l - 1, j, k, 2) + stress_temp(l, j, k, 2)) * cable_length * 1000 * 0.5 / Eps

                        Else
                            stress_temp(l - 1, j, k, 2) = stress_temp(l, j, k, 2)
                        End If

                    Next

                    'Combining both sides for get higher stress
                    elongation(1, j, k, 3) = 0
                    elongation(2, j, k, 3) = 0
                    For l = 1 To section_count_vert
                        ' In the both-ends case, each section takes the higher of the two
                        ' one-sided stresses.
                        stress_temp(l, j, k, 3) = System.Math.Max(stress_temp(l, j, k, 1), stress_temp(l, j, k, 2))
                    Next

                    ' Each segment is credited to end 1 where stress falls or holds going forward,
                    ' and to end 2 where it rises. For example, with section stresses 1000, 960,
                    ' 955 and 1000, the first two segments go to end 1 and the last goes to end 2.
                    For l = 1 To section_count_vert - 1
                        If stress_temp(l + 1, j, k, 3) <= stress_temp(l, j, k, 3) Then

                            ' Uses the lengths saved by the forward pass, which match what the
                            ' backward pass computes for the same segment, including zero when
                            ' either end lacks a point.
                            elongation(1, j, k, 3) = elongation(1, j, k, 3) + (stress_temp(l + 1, j, k, 3) + stress_temp(l, j, k, 3)) * cable_length_out(l + 1, j, k) * 1000 * 0.5 / Eps
                        Else
                            elongation(2, j, k, 3) = elongation(2, j, k, 3) + (stress_temp(l + 1, j, k, 3) + stress_temp(l, j, k, 3)) * cable_length_out(l + 1, j, k) * 1000 * 0.5 / Eps
                        End If

                    Next
                Next
            End If

        Next

        ' The plan-curved and custom-profile calculations run only when their checkboxes are set,
        ' and the matching sheets further down are written under the same checks.
        If chbPlanProfile.Checked Then
            calc_frictonloss_elongationplancurved()
        End If

        If chbCustomProfile.Checked Then
            calc_frictonloss_elongationplan_custom()
        End If


        'Publishing Excel
        Dim obj_appli As Object
        Dim ws As Object

        Dim cell As Integer
        Dim count As Integer


        Dim document As Autodesk.AutoCAD.ApplicationServices.Document
        Dim database As Autodesk.AutoCAD.DatabaseServices.Database
        Dim editor As Autodesk.AutoCAD.EditorInput.Editor


        ' The workbook is placed beside the active drawing, so its folder comes from the
        ' document's name.
        document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        database = document.Database
        editor = document.Editor

        Dim path_string As String
        Try
            path_string = Path.GetDirectoryName(document.Name)
            ' An unsaved drawing has no folder in its name. The resulting empty string triggers an
            ' abort before Excel is started.
            If path_string = "" Then
                MsgBox("Please save your drawing, before using this function. Aborting...", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                excel_published = False
                Exit Sub
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Unable to generate Elongation Details in Excel file.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            excel_published = False
            Exit Sub
        End Try


        Dim objbook As Object
        Try


            ' Adds a separator only when the folder string does not already end in one, as with a
            ' drive root.
            If path_string.Substring(Len(path_string) - 1, 1) = "\" Then
                excelfile = path_string & "Elongation Details.xlsx"
            Else
                excelfile = path_string & "\Elongation Details.xlsx"
            End If


            ' Starts a new Excel instance through COM interop. It is made visible only after the
            ' workbook has been saved.
            obj_appli = New Microsoft.Office.Interop.Excel.Application


            If obj_appli Is Nothing Then
                MsgBox("ERROR: EXCEL couldn't be started!", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                excel_published = False
                Exit Sub
            End If

            'code for deleting old file and adding new one 

            objbook = obj_appli.Workbooks.Add(System.Reflection.Missing.Value)

            ws = objbook.Sheets(1)


            ' Dir returns an empty string when nothing exists at the path. Yes deletes the old
            ' file and saves under its name, No picks a free name, and Cancel closes Excel and
            ' aborts.
            If Dir(excelfile) <> "" Then
                Dim msg1 = MsgBox("An excel file already exists at the location: " & vbCrLf & excelfile & vbCrLf & "Do you wish to replace it?", MsgBoxStyle.YesNoCancel)
                If msg1 = vbYes Then
                    File.Delete(excelfile)
                    objbook.SaveAs(excelfile)
                End If

                If msg1 = vbNo Then
                    ' Inserts _New before the extension until the name is free. For example,
                    ' Elongation Details.xlsx becomes Elongation Details_New.xlsx, then Elongation
                    ' Details_New_New.xlsx.
                    Do While My.Computer.FileSystem.FileExists(excelfile)
                        excelfile = Replace(excelfile, ".xlsx", "_New.xlsx")
                    Loop

                    ' Checks once more with Dir. If a file is still found, nothing is saved and
                    ' the method aborts with excel_published False.
                    If Dir(excelfile) <> "" Then
                        MsgBox("An excel file still exists at the location: " & vbCrLf & excelfile & vbCrLf & "Aborting...", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                        ws = Nothing
                        objbook = Nothing
                        obj_appli = Nothing
                        excel_published = False
                        Exit Sub
                    End If

                    objbook.SaveAs(excelfile)
                End If

                ' Cancel, which is also what closing the dialog returns, shuts the Excel instance
                ' down without saving.
                If msg1 = vbCancel Then
                    objbook.Close(False)
                    obj_appli.Quit()
                    ws = Nothing
                    objbook = Nothing
                    obj_appli = Nothing
                    excel_published = False
                    Exit Sub
                End If
            Else
                ' No existing file, so the workbook is saved under the default name and the final
                ' Save writes back to this path.
                objbook.SaveAs(excelfile)

            End If

            ' Adds one sheet per plan, one per custom plan and one more. Below, sheet 1 holds the
            ' default results, sheet 1 + plan_no each plan, and sheet 1 + no_of_plans + plan_no
            ' each custom plan, so custom sheets keep the same numbers even when the plan option
            ' is off.
            objbook.Sheets.Add(System.Reflection.Missing.Value, System.Reflection.Missing.Value, no_of_plans + no_of_custom_plans + 1)

            ' Fetches sheet 1 again, because Excel inserts the added sheets before the active
            ' sheet and this shifts the numbering.
            ws = objbook.Sheets(1)

            ws.Name = "Elongation-Default"
            cell = 0

            ' Row 1 labels each jacking case over a pair of columns (3-4, 5-6, 7-8), and row 2
            ' names the tendon end for each column of the pair. Data starts at row 3, hence cell +
            ' 2.
            ws.Cells(1, 3) = "Jacking End = Begin"
            ws.Cells(1, 5) = "Jacking End = End"
            ws.Cells(1, 7) = "Jacking End = Both"

            ws.Cells(2, 1) = "Tendon Name"
            ws.Cells(2, 2) = "Tendon Length (mm)"
            ws.Cells(2, 3) = "Begin"
            ws.Cells(2, 4) = "End"
            ws.Cells(2, 5) = "Begin"
            ws.Cells(2, 6) = "End"
            ws.Cells(2, 7) = "Begin"
            ws.Cells(2, 8) = "End"

            ' Index 0 of cable_length_out holds the tendon's total: the sum of segment lengths
            ' times 1000. It starts at zero because the array was redimensioned earlier in this
            ' call.
            For j = 1 To tendon_count
                k = tendon_coord_to_excel(0, j, 0, 0)
                If k > 0 Then
                    For k = 1 To tendon_coord_to_excel(0, j, 0, 0)
                        For l = 1 To section_count_vert
                            cable_length_out(0, j, k) = cable_length_out(0, j, k) + cable_length_out(l, j, k) * 1000
                        Next
                    Next
                End If
            Next

            For j = 1 To tendon_count
                k = tendon_coord_to_excel(0, j, 0, 0)
                If k > 0 Then
                    For k = 1 To tendon_coord_to_excel(0, j, 0, 0)
                        cell = cell + 1
                        ' A tendon with a single k entry keeps the bare layer name. Otherwise each
                        ' row gets _k appended, for example name_1 and name_2.
                        If tendon_coord_to_excel(0, j, 0, 0) <> 1 Then
                            ws.Cells(cell + 2, 1) = tendon_layers(j) & "_" & k
                        Else
                            ws.Cells(cell + 2, 1) = tendon_layers(j)
                        End If
                        count = 1

                        i = 0
                        ' Column 2 is the total length. Columns 3 to 8 are begin/end elongation
                        ' for jacking at begin, at end and at both ends, in the order of the
                        ' headers.
                        ws.Cells(cell + 2, i + 2) = cable_length_out(0, j, k)
                        i = 1
                        ws.Cells(cell + 2, i + 2) = elongation(1, j, k, 1)
                        i = i + 1
                        ws.Cells(cell + 2, i + 2) = elongation(2, j, k, 1)
                        i = i + 1
                        ws.Cells(cell + 2, i + 2) = elongation(1, j, k, 2)
                        i = i + 1
                        ws.Cells(cell + 2, i + 2) = elongation(2, j, k, 2)
                        i = i + 1
                        ws.Cells(cell + 2, i + 2) = elongation(1, j, k, 3)
                        i = i + 1
                        ws.Cells(cell + 2, i + 2) = elongation(2, j, k, 3)
                    Next
                End If
            Next


            If chbPlanProfile.Checked Then
                For plan_no As Integer = 1 To no_of_plans
                    ' Each plan gets its own sheet, named after that plan's radius.
                    ws = objbook.Sheets(plan_no + 1)
                    ws.Name = "Plan Radius " & radius_plan(plan_no) & " m"
                    cell = 0

                    ws.Cells(1, 3) = "Jacking End = Begin"
                    ws.Cells(1, 5) = "Jacking End = End"
                    ws.Cells(1, 7) = "Jacking End = Both"

                    ws.Cells(2, 1) = "Tendon Name"
                    ws.Cells(2, 2) = "Tendon Length (mm)"
                    ws.Cells(2, 3) = "Begin"
                    ws.Cells(2, 4) = "End"
                    ws.Cells(2, 5) = "Begin"
                    ws.Cells(2, 6) = "End"
                    ws.Cells(2, 7) = "Begin"
                    ws.Cells(2, 8) = "End"

                    ' With plan_both_side off, only the plan_new arrays are written. Otherwise
                    ' each tendon's plan_new rows are followed by its opposite-side rows.
                    If plan_both_side = False Then
                        For j = 1 To tendon_count
                            k = tendon_coord_to_excel_plan_new(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_plan_new(plan_no, 0, j, 0, 0)
                                    For l = 1 To section_count_vert
                                        ' Totals the segment lengths into index 0, the same way as
                                        ' for the default sheet.
                                        cable_length_out_plan_new(plan_no, 0, j, k) = cable_length_out_plan_new(plan_no, 0, j, k) + cable_length_out_plan_new(plan_no, l, j, k) * 1000
                                    Next
                                Next
                            End If
                        Next

                        For j = 1 To tendon_count
                            k = tendon_coord_to_excel_plan_new(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_plan_new(plan_no, 0, j, 0, 0)
                                    cell = cell + 1
                                    If tendon_coord_to_excel_plan_new(plan_no, 0, j, 0, 0) <> 1 Then
                                        ws.Cells(cell + 2, 1) = tendon_layers(j) & "_" & k
                                    Else
                                        ws.Cells(cell + 2, 1) = tendon_layers(j)
                                    End If

                                    i = 0
                                    ws.Cells(cell + 2, i + 2) = cable_length_out_plan_new(plan_no, 0, j, k)
                                    i = 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 1, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 2, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 1, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 2, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 1, j, k, 3)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 2, j, k, 3)
                                Next
                            End If
                        Next
                    Else
                        For j = 1 To tendon_count
                            k = tendon_coord_to_excel_plan_new(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_plan_new(plan_no, 0, j, 0, 0)
                                    For l = 1 To section_count_vert
                                        cable_length_out_plan_new(plan_no, 0, j, k) = cable_length_out_plan_new(plan_no, 0, j, k) + cable_length_out_plan_new(plan_no, l, j, k) * 1000
                                    Next
                                Next
                            End If
                            ' Opposite-side entries are totalled separately and use their own k
                            ' count.
                            k = tendon_coord_to_excel_plan_opposite(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_plan_opposite(plan_no, 0, j, 0, 0)
                                    For l = 1 To section_count_vert
                                        cable_length_out_plan_new_opposite(plan_no, 0, j, k) = cable_length_out_plan_new_opposite(plan_no, 0, j, k) + cable_length_out_plan_new_opposite(plan_no, l, j, k) * 1000
                                    Next
                                Next
                            End If
                        Next

                        For j = 1 To tendon_count
                            k = tendon_coord_to_excel_plan_new(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_plan_new(plan_no, 0, j, 0, 0)
                                    cell = cell + 1
                                    ' In both-side mode every row gets a numeric suffix, even for
                                    ' a single entry, so the opposite rows can continue the
                                    ' numbering.
                                    ws.Cells(cell + 2, 1) = tendon_layers(j) & "_" & k

                                    i = 0
                                    ws.Cells(cell + 2, i + 2) = cable_length_out_plan_new(plan_no, 0, j, k)
                                    i = 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 1, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 2, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 1, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 2, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 1, j, k, 3)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new(plan_no, 2, j, k, 3)
                                Next
                            End If

                            k = tendon_coord_to_excel_plan_opposite(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_plan_opposite(plan_no, 0, j, 0, 0)
                                    cell = cell + 1
                                    ' Because + binds tighter than &, the suffix is the numeric
                                    ' sum. With 3 plan_new entries, opposite k = 1 is named
                                    ' name_4.
                                    ws.Cells(cell + 2, 1) = tendon_layers(j) & "_" & tendon_coord_to_excel_plan_new(plan_no, 0, j, 0, 0) + k

                                    i = 0
                                    ws.Cells(cell + 2, i + 2) = cable_length_out_plan_new_opposite(plan_no, 0, j, k)
                                    i = 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new_opposite(plan_no, 1, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new_opposite(plan_no, 2, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new_opposite(plan_no, 1, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new_opposite(plan_no, 2, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new_opposite(plan_no, 1, j, k, 3)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_plan_new_opposite(plan_no, 2, j, k, 3)
                                Next
                            End If
                        Next
                    End If
                Next plan_no
            End If

            If chbCustomProfile.Checked Then
                For plan_no As Integer = 1 To no_of_custom_plans
                    ' Custom sheets follow the plan sheets, offset by no_of_plans.
                    ws = objbook.Sheets(plan_no + no_of_plans + 1)
                    ws.Name = "Custom Plan - " & plan_no
                    cell = 0

                    ws.Cells(1, 3) = "Jacking End = Begin"
                    ws.Cells(1, 5) = "Jacking End = End"
                    ws.Cells(1, 7) = "Jacking End = Both"

                    ws.Cells(2, 1) = "Tendon Name"
                    ws.Cells(2, 2) = "Tendon Length (mm)"
                    ws.Cells(2, 3) = "Begin"
                    ws.Cells(2, 4) = "End"
                    ws.Cells(2, 5) = "Begin"
                    ws.Cells(2, 6) = "End"
                    ws.Cells(2, 7) = "Begin"
                    ws.Cells(2, 8) = "End"

                    If plan_both_side = False Then
                        For j = 1 To tendon_count
                            k = tendon_coord_to_excel_custom_plan_new(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_custom_plan_new(plan_no, 0, j, 0, 0)
                                    For l = 1 To section_count_vert
                                        cable_length_out_custom_plan_new(plan_no, 0, j, k) = cable_length_out_custom_plan_new(plan_no, 0, j, k) + cable_length_out_custom_plan_new(plan_no, l, j, k) * 1000
                                    Next
                                Next
                            End If
                        Next

                        For j = 1 To tendon_count
                            k = tendon_coord_to_excel_custom_plan_new(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_custom_plan_new(plan_no, 0, j, 0, 0)
                                    cell = cell + 1
                                    If tendon_coord_to_excel_custom_plan_new(plan_no, 0, j, 0, 0) <> 1 Then
                                        ws.Cells(cell + 2, 1) = tendon_layers(j) & "_" & k
                                    Else
                                        ws.Cells(cell + 2, 1) = tendon_layers(j)
                                    End If

                                    i = 0
                                    ws.Cells(cell + 2, i + 2) = cable_length_out_custom_plan_new(plan_no, 0, j, k)
                                    i = 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 1, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 2, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 1, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 2, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 1, j, k, 3)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 2, j, k, 3)
                                Next
                            End If
                        Next
                    Else
                        For j = 1 To tendon_count
                            k = tendon_coord_to_excel_custom_plan_new(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_custom_plan_new(plan_no, 0, j, 0, 0)
                                    For l = 1 To section_count_vert
                                        cable_length_out_custom_plan_new(plan_no, 0, j, k) = cable_length_out_custom_plan_new(plan_no, 0, j, k) + cable_length_out_custom_plan_new(plan_no, l, j, k) * 1000
                                    Next
                                Next
                            End If
                            k = tendon_coord_to_excel_custom_plan_opposite(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_custom_plan_opposite(plan_no, 0, j, 0, 0)
                                    For l = 1 To section_count_vert
                                        cable_length_out_custom_plan_new_opposite(plan_no, 0, j, k) = cable_length_out_custom_plan_new_opposite(plan_no, 0, j, k) + cable_length_out_custom_plan_new_opposite(plan_no, l, j, k) * 1000
                                    Next
                                Next
                            End If
                        Next

                        For j = 1 To tendon_count
                            k = tendon_coord_to_excel_custom_plan_new(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_custom_plan_new(plan_no, 0, j, 0, 0)
                                    cell = cell + 1
                                    ws.Cells(cell + 2, 1) = tendon_layers(j) & "_" & k

                                    i = 0
                                    ws.Cells(cell + 2, i + 2) = cable_length_out_custom_plan_new(plan_no, 0, j, k)
                                    i = 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 1, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 2, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 1, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 2, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 1, j, k, 3)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new(plan_no, 2, j, k, 3)
                                Next
                            End If

                            k = tendon_coord_to_excel_custom_plan_opposite(plan_no, 0, j, 0, 0)
                            If k > 0 Then
                                For k = 1 To tendon_coord_to_excel_custom_plan_opposite(plan_no, 0, j, 0, 0)
                                    cell = cell + 1
                                    ' Same numbering rule as for plans: the opposite rows continue
                                    ' after the custom_plan_new count.
                                    ws.Cells(cell + 2, 1) = tendon_layers(j) & "_" & tendon_coord_to_excel_custom_plan_new(plan_no, 0, j, 0, 0) + k

                                    i = 0
                                    ws.Cells(cell + 2, i + 2) = cable_length_out_custom_plan_new_opposite(plan_no, 0, j, k)
                                    i = 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new_opposite(plan_no, 1, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new_opposite(plan_no, 2, j, k, 1)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new_opposite(plan_no, 1, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new_opposite(plan_no, 2, j, k, 2)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new_opposite(plan_no, 1, j, k, 3)
                                    i = i + 1
                                    ws.Cells(cell + 2, i + 2) = elongation_custom_plan_new_opposite(plan_no, 2, j, k, 3)
                                Next
                            End If
                        Next
                    End If
                Next plan_no
            End If

            ' Saves to the path chosen above, then leaves Excel open and visible. Excel is not
            ' quit on success.
            objbook.Save()
            obj_appli.Visible = True
        Catch ex As System.Exception
            MsgBox("Error Occured " & ex.Message, MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)
            ' On any error, the workbook is discarded without saving and Excel is quit, but only
            ' if the workbook had already been created.
            If objbook IsNot Nothing Then
                objbook.Close(False)
                obj_appli.Quit()
            End If
            excel_published = False
            Exit Sub
        End Try

        ' Reached only when every step above has succeeded.
        excel_published = True

    End Sub
#End Region



End Class
