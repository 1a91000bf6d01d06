' Checks the form inputs and the drawing geometry before tendon output is produced.
' data_finalisation drives the flow: it validates the form fields, then calls the layer listing,
' the 2D and direction check, the two intersection routines, the section matching and, when
' chosen, the spacing check, and finally compares custom guideline lengths. Every routine reports
' failure through the shared error_occured flag instead of returning a value. The caller exits as
' soon as that flag is set, so later checks never see input rejected by an earlier one. The
' section, layer and custom guideline arrays are read from index 1 up to their counts.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Matching runs one way: each vertical-profile X is searched for among the plan-profile X
    ''' values, and a plan section with no vertical partner raises nothing here.
    ''' </summary>
    Sub check_vert_plan_sections()
        ' A count mismatch only warns; answering Yes goes on to the per-section match, answering
        ' No sets error_occured so data_finalisation stops.
        If section_count_vert <> section_count_plan Then
            Dim ans = MsgBox("Number of intersection lines, in Vertical and Plan profiles, do not match. There may be some unwanted intersection lines." & vbCrLf & _
                             "Do you still want to continue?", vbYesNo, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            If ans = vbNo Then
                error_occured = True
                Exit Sub
            End If
        End If

        Dim index_vert As Integer
        Dim index_plan As Integer
        Dim section_check As Boolean
        Dim missing_sections As String = ""
        Dim missing As Boolean = False
        ' Worked example: if section_x_tolerance were 1, a vertical X of 1000 and a plan X of
        ' 1000.4 differ by 0.4 and match; a plan X of 1001 differs by exactly 1 and fails the
        ' strict less-than test.
        For index_vert = 1 To section_count_vert
            section_check = False
            For index_plan = 1 To section_count_plan
                If Math.Abs(section_x_vert(index_vert) - section_x_plan(index_plan)) < section_x_tolerance Then
                    section_check = True
                    Exit For
                Else
                    section_check = False
                End If
            Next
            If Not section_check Then
                missing = True
                ' Every unmatched X is appended on its own line, so one message lists all of them
                ' instead of stopping at the first.
                missing_sections = missing_sections & vbLf & section_x_vert(index_vert)
            End If
        Next
        ' Unlike the count mismatch, a missing section gives no option to continue.
        If missing Then
            MsgBox("Sections at locations mentioned below (as per Vertical Profile), are not found in Plan Profile." & missing_sections & vbCrLf & _
                   "Please recheck." & vbCrLf & "Aborting...", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            error_occured = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Runs several independent checks and does not stop at the first failure. A failing check
    ''' shows its own message and sets error_occured, so the user may see several messages in one
    ''' run. It checks that tendon Lines and Polylines have zero Z, that the vertical and plan
    ''' guidelines have zero Z and run towards increasing X, and, with the custom profile option,
    ''' that the custom guidelines do the same.
    ''' </summary>
    Sub check_if_all_lines_are_2d()
        Dim index_tendon As Integer = 0
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        ' The whole drawing is selected once; the same id list is rescanned for every tendon
        ' layer.
        Dim selAll As PromptSelectionResult = ed.SelectAll
        Dim exceed As Boolean
        Dim non_zero_layer As String = ""
        Dim non_zero As Boolean = False
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ids() As ObjectId = selAll.Value.GetObjectIds()
            Try
                ' Cost grows as tendon_count times the number of entities, and every entity is
                ' opened read-only inside the one transaction.
                For index_tendon = 1 To tendon_count
                    ' exceed is reset per layer so each layer is named at most once; once it is
                    ' set, the And Not exceed test skips the rest of that layer's entities.
                    exceed = False
                    For Each id As ObjectId In ids
                        Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                        If ent.Layer = tendon_layers(index_tendon) And Not exceed Then
                            ' The type is compared by its exact full name, so only the lightweight
                            ' Polyline and Line classes are examined; other curve classes on a
                            ' tendon layer are not tested for Z.
                            If ent.GetType().ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                                Dim objPolyLine As Autodesk.AutoCAD.DatabaseServices.Polyline = ent
                                Dim points As Point3dCollection = New Point3dCollection
                                ' Integer parameters of a lightweight polyline fall on its
                                ' vertices: an open polyline with 3 vertices has EndParam 2,
                                ' giving parameters 0, 1 and 2.
                                For index_point As Integer = 0 To objPolyLine.EndParam
                                    points.Add(objPolyLine.GetPointAtParameter(index_point))
                                Next
                                For index_point As Integer = 0 To points.Count() - 1
                                    If points.Item(index_point).Z <> 0 And Not exceed Then
                                        exceed = True
                                        ' Names are prepended, so the message lists the most
                                        ' recently found layer first.
                                        non_zero_layer = tendon_layers(index_tendon) & vbLf & non_zero_layer
                                        non_zero = True
                                    End If
                                Next
                            End If
                            ' A Line fails if either end point has a non-zero Z.
                            If ent.GetType().ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                                Dim objLine As Autodesk.AutoCAD.DatabaseServices.Line = ent
                                If (objLine.StartPoint.Z <> 0 Or objLine.EndPoint.Z <> 0) And Not exceed Then
                                    exceed = True
                                    non_zero_layer = tendon_layers(index_tendon) & vbLf & non_zero_layer
                                    non_zero = True
                                End If
                            End If
                        End If
                    Next
                Next
                If non_zero Then
                    MsgBox("Tendons in following layers are in 3D coordinates. These must be in 2D with Zero Z. Please recheck." & vbCrLf & non_zero_layer & "Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                    error_occured = True
                End If

                ' exceed is reused for the vertical guideline and must be cleared so a tendon
                ' result does not carry over.
                exceed = False
                Dim increasing_x_1 As Boolean = True
                ' Direction for a polyline is judged only over its first 500 drawing units: a
                ' start X of 1000 with X 600 at distance 500 fails, while a start X of 0 with X
                ' 480 at 500 passes, even if the polyline turns back later.
                If vertical_guideline.GetType().ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                    Dim objPolyLine As Autodesk.AutoCAD.DatabaseServices.Polyline = vertical_guideline
                    Dim ext_start As Point3d = objPolyLine.GetPointAtDist(0)
                    Dim ext_500 As Point3d = objPolyLine.GetPointAtDist(500)
                    If ext_start.X > ext_500.X Then
                        increasing_x_1 = False
                    End If
                    Dim points As Point3dCollection = New Point3dCollection
                    For index_point As Integer = 0 To objPolyLine.EndParam
                        points.Add(objPolyLine.GetPointAtParameter(index_point))
                    Next
                    For index_point As Integer = 0 To points.Count() - 1
                        If points.Item(index_point).Z <> 0 And Not exceed Then
                            exceed = True
                        End If
                    Next
                End If
                ' For a Line the direction comes from start and end X; a line with equal X at both
                ' ends passes, since only a strictly greater start X fails.
                If vertical_guideline.GetType().ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                    Dim objLine As Autodesk.AutoCAD.DatabaseServices.Line = vertical_guideline
                    If (objLine.StartPoint.Z <> 0 Or objLine.EndPoint.Z <> 0) And Not exceed Then
                        exceed = True
                    End If
                    Dim start_pt As Point3d = objLine.StartPoint
                    Dim end_pt As Point3d = objLine.EndPoint
                    If start_pt.X > end_pt.X Then
                        increasing_x_1 = False
                    End If
                End If
                If exceed Then
                    MsgBox("Vertical Guide Line is in 3D coordinates. It must be in 2D with Zero Z. Please recheck." & vbCrLf & "Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                    error_occured = True
                End If
                ' The 3D and direction results are reported separately, so one guideline can
                ' produce two messages.
                If Not increasing_x_1 Then
                    MsgBox("Vertical Guide Line is not along the X-Axis. Please recheck." & vbCrLf & "Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                    error_occured = True
                End If

                ' Same steps as for the vertical guideline, with their own flags so the two
                ' guidelines are reported independently.
                exceed = False
                Dim increasing_x_2 As Boolean = True
                If plan_guideline.GetType().ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                    Dim objPolyLine As Autodesk.AutoCAD.DatabaseServices.Polyline = plan_guideline
                    Dim plan_start As Point3d = objPolyLine.GetPointAtDist(0)
                    Dim plan_500 As Point3d = objPolyLine.GetPointAtDist(500)
                    If plan_start.X > plan_500.X Then
                        increasing_x_2 = False
                    End If
                    Dim points As Point3dCollection = New Point3dCollection
                    For index_point As Integer = 0 To objPolyLine.EndParam
                        points.Add(objPolyLine.GetPointAtParameter(index_point))
                    Next
                    For index_point As Integer = 0 To points.Count() - 1
                        If points.Item(index_point).Z <> 0 And Not exceed Then
                            exceed = True
                        End If
                    Next
                End If
                If plan_guideline.GetType().ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                    Dim objLine As Autodesk.AutoCAD.DatabaseServices.Line = plan_guideline
                    If (objLine.StartPoint.Z <> 0 Or objLine.EndPoint.Z <> 0) And Not exceed Then
                        exceed = True
                    End If
                    Dim start_pt As Point3d = objLine.StartPoint
                    Dim end_pt As Point3d = objLine.EndPoint
                    If start_pt.X > end_pt.X Then
                        increasing_x_2 = False
                    End If
                End If
                If exceed Then
                    MsgBox("Plan Guide Line is in 3D coordinates. It must be in 2D with Zero Z. Please recheck." & vbCrLf & "Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                    error_occured = True
                End If
                If Not increasing_x_2 Then
                    MsgBox("Plan Guide Line is not along the X-Axis. Please recheck." & vbCrLf & "Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                    error_occured = True
                End If

                ' Only Polyline entries of custom_plan_guideline_multiple are examined here. One
                ' shared exceed and increasing_x pair covers all of them, so a single message is
                ' shown whichever custom line fails.
                If chbCustomProfile.Checked Then
                    exceed = False

                    Dim increasing_x As Boolean = True
                    For index_plan_custom = 1 To no_of_custom_plans
                        If custom_plan_guideline_multiple(index_plan_custom).GetType().ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then
                            Dim objPolyLine As Autodesk.AutoCAD.DatabaseServices.Polyline = custom_plan_guideline_multiple(index_plan_custom)
                            Dim plan_start As Point3d = objPolyLine.GetPointAtDist(0)
                            Dim plan_500 As Point3d = objPolyLine.GetPointAtDist(500)
                            If plan_start.X > plan_500.X Then
                                increasing_x = False
                            End If
                            Dim points As Point3dCollection = New Point3dCollection
                            For index_point As Integer = 0 To objPolyLine.EndParam
                                points.Add(objPolyLine.GetPointAtParameter(index_point))
                            Next
                            For index_point As Integer = 0 To points.Count() - 1
                                If points.Item(index_point).Z <> 0 And Not exceed Then
                                    exceed = True
                                End If
                            Next
                        End If
                    Next
                    If exceed Then
                        MsgBox("Custom Plan Guide Line(s) is/are in 3D coordinates. It must be in 2D with Zero Z. Please recheck." & vbCrLf & "Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                        error_occured = True
                    End If
                    If Not increasing_x Then
                        MsgBox("Custom Plan Guide Line(s) is/are not along the X-Axis. Please recheck." & vbCrLf & "Aborting..", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                        error_occured = True
                    End If
                End If

                ' Checks signal failure through error_occured rather than exceptions, so the
                ' transaction is committed even when a check failed; nothing was opened for write.
                tr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(ex.ToString)
                tr.Abort()
                error_occured = True
                MsgBox(ex.ToString)
                Exit Sub
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Entry point for validation: form fields first, then the drawing checks in a fixed order,
    ''' stopping at the first step that sets error_occured.
    ''' </summary>
    Sub data_finalisation()
        ' In Visual Basic a string compared with Nothing with = is also true for an empty string,
        ' so a blank text box counts as missing; lbl1 and lbl2 must both be visible as well.
        If txbTendonLayer.Text = Nothing Or txbVerticalLayer.Text = Nothing Or txbPlanLayer.Text = Nothing Or txbInsertionPoint.Text = Nothing Or txbOffsetDistance.Text = Nothing Or cmbOutputDirection.Text = Nothing Or (Not lbl1.Visible Or Not lbl2.Visible) Then
            MsgBox("Please provide all the inputs.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            error_occured = True
            Exit Sub
        End If
        ' offset_direction and offset_distance are stored only after the numeric test passes;
        ' offset_distance is converted implicitly from the text box.
        If Not IsNumeric(txbOffsetDistance.Text) Then
            MsgBox("Please provide integer value as offset distance.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            error_occured = True
            Exit Sub
        Else
            offset_direction = cmbOutputDirection.Text
            offset_distance = txbOffsetDistance.Text
        End If
        ' The curved plan-profile fields are required only when that option is checked; the radius
        ' is tested here only for presence.
        If chbPlanProfile.Checked Then
            If txbPlanInsertionPoint.Text = Nothing Or txbPlanOffsetDistance.Text = Nothing Or txbPlanRadius.Text = Nothing Or cmbPlanOutputDirection.Text = Nothing Then
                MsgBox("Please provide all the inputs for Curved Plan-Profile Add-on.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                error_occured = True
                Exit Sub
            End If
            If Not IsNumeric(txbPlanOffsetDistance.Text) Then
                MsgBox("Please provide integer value as Offset distance for Plan Profiles.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                error_occured = True
                Exit Sub
            End If
        End If
        ' All four elongation parameters must be present and numeric, and they are checked only
        ' when elongation is requested.
        If chb_Elongation.Checked Then
            If txbElong_Curv_Fric.Text = Nothing Or txbElong_Eps.Text = Nothing Or txbElong_Wobble_Fric.Text = Nothing Or txbElong_JStress.Text = Nothing Then
                MsgBox("Please provide all the inputs for Tendon Parameters for Elongation Calculations.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                error_occured = True
                Exit Sub
            End If
            If Not IsNumeric(txbElong_Curv_Fric.Text) Or Not IsNumeric(txbElong_Eps.Text) Or Not IsNumeric(txbElong_Wobble_Fric.Text) Or Not IsNumeric(txbElong_JStress.Text) Then
                MsgBox("Please provide numerical values for Tendon Parameters for Elongation Calculations.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                error_occured = True
                Exit Sub
            End If
        End If
        ' The custom profile option requires lbl3 to be visible before any drawing checks run.
        If chbCustomProfile.Checked Then
            If Not lbl3.Visible Then
                MsgBox("Please select the Alignment/Guide Line for Custom Plan-Profile.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                error_occured = True
                Exit Sub
            End If
        End If

        ' The tendon layers are listed first: the 3D check of the tendons reads them.
        getting_tendon_layer_names()
        ' Each step checks the flag before the next, so the intersection routines run only on a
        ' drawing that passed the 2D check.
        If error_occured Then Exit Sub

        check_if_all_lines_are_2d()
        If error_occured Then Exit Sub

        intersecting_lines_with_vertical_profile()
        If error_occured Then Exit Sub

        intersecting_lines_with_plan_profile()
        If error_occured Then Exit Sub

        ' Section matching comes after both intersection routines, and the spacing check runs only
        ' when elongation is requested.
        check_vert_plan_sections()
        If error_occured Then Exit Sub

        If chb_Elongation.Checked Then
            check_section_intervals()
            If error_occured Then Exit Sub
        End If

        ' Each custom guideline must be at least as long as the plan guideline, and equal lengths
        ' pass. For example, a plan length of 12000 with a custom length of 11950 sets the error,
        ' and all short lines share one message.
        If chbCustomProfile.Checked Then
            Dim plan_length As Double = GetLength(plan_guideline)
            Dim plan_length_custom As Double
            Dim index_plan_custom As Integer
            Dim custom_plan_length_error As Boolean = False
            For index_plan_custom = 1 To no_of_custom_plans
                plan_length_custom = GetLength(custom_plan_guideline_multiple(index_plan_custom))
                If plan_length_custom < plan_length Then
                    custom_plan_length_error = True
                End If
            Next
            If custom_plan_length_error Then
                MsgBox("Alignment/Guide Line(s) provided for Custom Plan-Profile is/are shorter than Plan Guide Line. Please check.", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
                error_occured = True
            Else

            End If
        Else

        End If

    End Sub

    ''' <summary>
    ''' Walks consecutive vertical-profile sections in array order and flags any gap larger than
    ''' section_allowed_spacing plus section_x_tolerance. Example with an allowed spacing of 1000
    ''' and a tolerance of 1: X 0 then 1000.5 passes (1000.5 ≤ 1001), while X 0 then 1200 is
    ''' flagged.
    ''' </summary>
    Sub check_section_intervals()
        Dim index As Integer
        Dim exceed As Boolean
        Dim section_exceeding_locations As String = ""
        exceed = False
        ' With zero or one section the loop body never runs and nothing is flagged; pairs are
        ' taken by index, and Math.Abs makes the order within each pair irrelevant.
        For index = 1 To section_count_vert - 1
            If Math.Abs(section_x_vert(index + 1) - section_x_vert(index)) > section_allowed_spacing + section_x_tolerance Then
                exceed = True
                ' Locations are rounded to whole numbers for the message only; the comparison
                ' above uses the unrounded values.
                section_exceeding_locations = section_exceeding_locations & vbLf & "Between : " & Math.Round(section_x_vert(index), 0) & " - " & Math.Round(section_x_vert(index + 1), 0)
            End If
        Next
        If exceed Then
            ' Every exceeding pair is listed in one message, and error_occured stops
            ' data_finalisation.
            MsgBox("Spacing of Sections between mentioned below Locations are exceeding the permissible spacing of " & section_allowed_spacing & "mm." & section_exceeding_locations & vbCrLf & "Please recheck." & vbCrLf & "Aborting...", MsgBoxStyle.Critical, CAD_Assist_Common_Library.CA_Common_Functions.CADAssist_name)
            error_occured = True
            Exit Sub
        End If
    End Sub

End Class
