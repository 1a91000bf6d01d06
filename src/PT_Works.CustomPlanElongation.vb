' Computes, for every custom plan, tendon and out-of-plan cable path, the stress left along the
' cable after friction and the elongation that results, using the coordinates in
' tendon_coord_to_excel_custom_plan_new and, when plan_both_side is True, those in
' tendon_coord_to_excel_custom_plan_opposite. Each path gets three passes. A forward pass starts
' from jacking_stress at the first section, a backward pass starts from jacking_stress at the last
' section, and a combined pass takes the larger stress at each section and splits the elongation
' between the two ends. Results go to the class arrays elongation_custom_plan_new,
' cable_length_out_custom_plan_new and their _opposite counterparts, which are re-dimensioned and
' zeroed on every call. The coordinate arrays and no_of_custom_plans, section_count_vert,
' tendon_count, max_plan, jacking_stress, kw, mu and Eps must therefore be set before it runs.
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography

Imports Autodesk.AutoCAD.ApplicationServices

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors


Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application

Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

#Region "Custom Plan Elongation Calculation"



    ''' <summary>
    ''' Runs the same three passes twice per tendon, once on the primary coordinate array and, if
    ''' plan_both_side is True, once on the opposite array. Both runs use identical geometry and
    ''' stress arithmetic but write to separate local and class arrays, so the two sides never mix.
    ''' </summary>
    Public Sub calc_frictonloss_elongationplan_custom()

        ' Holds the number of out-of-plan paths for the current plan and tendon, read from the
        ' slot at section 0, path 0, component 0; a value of zero or less skips that side
        ' entirely.
        Dim cable_out_plan_count As Integer

        Dim plan_no As Integer
        Dim sectionno As Integer
        Dim cable_out_plan As Integer
        Dim cable_end1_x As Double, cable_end1_y As Double, cable_end1_z As Double
        Dim cable_end2_x As Double, cable_end2_y As Double, cable_end2_z As Double
        Dim cable_end3 As Double, cable_end4 As Double, cable_end5 As Double
        ' The last index holds four things per section: 0 is the segment factor exp(-kw·length)
        ' for the segment that ends at this section; 1 is the forward-pass stress; 2 is the
        ' backward-pass stress; 3 is the larger of 1 and 2. Being local, it is discarded when the
        ' method returns.
        Dim friction_loss_vert_one_section(,,,,) As Double
        ' Same layout as friction_loss_vert_one_section, used only for the opposite coordinates so
        ' that the primary results are not overwritten.
        Dim friction_loss_vert_one_section1(,,,,) As Double


        ' ReDim without Preserve zero-fills, so every stress, factor and length starts at 0 on
        ' each call and unwritten slots read as 0 later.
        ReDim friction_loss_vert_one_section(no_of_custom_plans, section_count_vert, tendon_count, max_plan, 3)
        ReDim friction_loss_vert_one_section1(no_of_custom_plans, section_count_vert, tendon_count, max_plan, 3)

        ' The second index is the end that collects elongation (1 is the end at section 1, 2 is
        ' the end at the last section). The last index is the pass (1 forward, 2 backward, 3 split
        ' by combined stress); index 0 of both is left unused.
        ReDim elongation_custom_plan_new(no_of_custom_plans, 2, tendon_count, max_plan, 3)
        ' Segment lengths are indexed by the section at which the segment ends, are filled only by
        ' the forward pass, and are read again by the combined pass. Segments the forward pass
        ' skips keep the zero from ReDim and add no elongation.
        ReDim cable_length_out_custom_plan_new(no_of_custom_plans, section_count_vert, tendon_count, max_plan)
        'To get the elongation in a opposite plan--------------

        ReDim elongation_custom_plan_new_opposite(no_of_custom_plans, 2, tendon_count, max_plan, 3)
        ' The opposite lengths are filled and read the same way, but only when plan_both_side is
        ' True; otherwise they stay all zero.
        ReDim cable_length_out_custom_plan_new_opposite(no_of_custom_plans, section_count_vert, tendon_count, max_plan)

        Dim exponent As Double
        Dim alpha_rad1 As Double
        Dim curvature_factor As Double

        ' These are reused across all iterations; every branch that reaches the stress product
        ' sets curvature_factor first, so no stale angle leaks from one segment into the next.
        exponent = 0
        alpha_rad1 = 0
        curvature_factor = 0


        ' For the angle at a section, a1/b1/c1 is the outgoing segment vector and ta/tb/x2 the
        ' incoming one. x12 is their dot product, x3 and y2 are their lengths, and y3 is the
        ' cosine of the angle between them.
        Dim a1 As Double
        Dim b1 As Double
        Dim c1 As Double
        Dim ta As Double
        Dim tb As Double

        Dim x1 As Double
        Dim x2 As Double
        Dim x12 As Double
        Dim x3 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim y3 As Double
        Dim z1 As Double


        ' Plans and tendons are 1-based; index 0 of these dimensions is not computed here.
        For plan_no = 1 To no_of_custom_plans
            For vert_cable_no = 1 To tendon_count
                ' The path count sits in an otherwise unused corner of the coordinate array, so
                ' the coordinates themselves occupy sections and paths from 1 upward.
                cable_out_plan_count = tendon_coord_to_excel_custom_plan_new(plan_no, 0, vert_cable_no, 0, 0)
                If cable_out_plan_count > 0 Then
                    ' The loop bound re-reads the same count that cable_out_plan_count holds, so
                    ' both always agree.
                    For cable_out_plan = 1 To tendon_coord_to_excel_custom_plan_new(plan_no, 0, vert_cable_no, 0, 0)
                        ' Seeds the forward pass: section 1 is the jacking end and carries the
                        ' full jacking_stress.
                        friction_loss_vert_one_section(plan_no, 1, vert_cable_no, cable_out_plan, 1) = jacking_stress
                        ' Each step handles the segment from sectionno to sectionno + 1, so the
                        ' last section is only ever an end point.
                        For sectionno = 1 To section_count_vert - 1
                            ' A point counts as present when its y or z component is nonzero. The
                            ' x component is not checked, so a point with y = 0 and z = 0 is
                            ' treated as absent whatever its x.
                            If tendon_coord_to_excel_custom_plan_new(plan_no, sectionno, vert_cable_no, cable_out_plan, 1) <> 0 Or tendon_coord_to_excel_custom_plan_new(plan_no, sectionno, vert_cable_no, cable_out_plan, 2) <> 0 Then
                                ' Coordinates are divided by 1000 before the length and angle
                                ' maths. The elongation formula multiplies the length by 1000
                                ' again, so the elongation stays in the coordinate units.
                                cable_end1_x = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno, vert_cable_no, cable_out_plan, 0) / 1000
                                cable_end1_y = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno, vert_cable_no, cable_out_plan, 1) / 1000
                                cable_end1_z = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno, vert_cable_no, cable_out_plan, 2) / 1000
                                cable_end2_x = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 0) / 1000
                                cable_end2_y = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 1) / 1000
                                cable_end2_z = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 2) / 1000
                                ' If the next point is absent, all deltas are zeroed so the
                                ' segment has zero length and adds neither loss nor elongation.
                                If cable_end2_y <> 0 Or cable_end2_z <> 0 Then
                                    cable_end5 = cable_end2_x - cable_end1_x
                                    cable_end3 = cable_end2_y - cable_end1_y
                                    cable_end4 = cable_end2_z - cable_end1_z
                                Else
                                    cable_end5 = 0
                                    cable_end3 = 0
                                    cable_end4 = 0
                                End If
                                ' cable_end5 is reused to hold the segment length; for example,
                                ' deltas of 3000, 4000 and 0 scale to 3, 4 and 0, giving a length
                                ' of 5.
                                cable_end5 = ((cable_end5 ^ 2 + cable_end3 ^ 2 + cable_end4 ^ 2) ^ 0.5)
                                ' Stored so the combined pass can redo the elongation sum without
                                ' recomputing geometry.
                                cable_length_out_custom_plan_new(plan_no, sectionno + 1, vert_cable_no, cable_out_plan) = cable_end5
                                If cable_end5 <> 0 Then
                                    ' The length-based loss grows with segment length; for
                                    ' example, kw = 0.005 and a length of 10 give exp(-0.05) ≈
                                    ' 0.9512.
                                    exponent = kw * cable_end5
                                    friction_loss_vert_one_section(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 0) = Math.Exp(-exponent)
                                    ' An angle needs a point before the current one, so the first
                                    ' segment, which starts at section 1, gets no angle loss.
                                    If sectionno > 1 Then
                                        x1 = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 0) / 1000
                                        y1 = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 1) / 1000
                                        z1 = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 2) / 1000
                                        ' If the previous point is absent there is no incoming
                                        ' direction, and the curvature factor falls back to 1.
                                        If y1 <> 0 Or z1 <> 0 Then
                                            a1 = cable_end2_x - cable_end1_x
                                            b1 = cable_end2_y - cable_end1_y
                                            c1 = cable_end2_z - cable_end1_z
                                            ta = cable_end1_x - x1
                                            tb = cable_end1_y - y1
                                            x2 = cable_end1_z - z1
                                            ' The dot product of the outgoing and incoming segment
                                            ' vectors, which is divided by both lengths to give
                                            ' the cosine of the deflection angle.
                                            x12 = a1 * ta + b1 * tb + c1 * x2
                                            x3 = ((a1 ^ 2 + b1 ^ 2 + c1 ^ 2) ^ 0.5)
                                            y2 = ((ta ^ 2 + tb ^ 2 + x2 ^ 2) ^ 0.5)
                                            y3 = x12 / x3 / y2
                                            ' Rounding to 15 places pulls values such as
                                            ' 1.0000000000000002 back to 1; Math.Acos returns NaN
                                            ' outside [-1, 1], so the exact-1 test then gives a
                                            ' zero angle for straight runs.
                                            y3 = Math.Round(y3, 15)
                                            If y3 = 1 Then
                                                alpha_rad1 = 0
                                            Else
                                                ' For example, an incoming direction (1,0,0) and an
                                                ' outgoing direction (1,1,0) give a cosine of 0.7071
                                                ' and an angle of 0.7854 rad. With mu = 0.2 the
                                                ' curvature factor is exp(-0.157) ≈ 0.855.
                                                alpha_rad1 = Math.Acos(y3)
                                            End If
                                            exponent = mu * alpha_rad1
                                            curvature_factor = Math.Exp(-exponent)
                                        Else
                                            curvature_factor = 1
                                        End If
                                    Else
                                        curvature_factor = 1
                                    End If
                                Else
                                    ' A zero-length segment loses nothing, so both factors are 1
                                    ' and the stress passes through unchanged.
                                    friction_loss_vert_one_section(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 0) = 1
                                    curvature_factor = 1
                                End If
                                ' The stress at the next section is the segment factor times the
                                ' curvature factor times the stress at the current section.
                                ' Chained this way, the stress at any section is jacking_stress
                                ' times every factor before it; for example, 1400 × 0.9512 × 1 =
                                ' 1331.7.
                                friction_loss_vert_one_section(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 1) = friction_loss_vert_one_section(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 0) * curvature_factor * friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 1)
                                ' Trapezoid rule: the mean stress over the segment times its
                                ' length (rescaled by 1000), divided by Eps. For example, (1400 +
                                ' 1331.7) × 10 × 1000 × 0.5 / 195000 ≈ 70.04.
                                elongation_custom_plan_new(plan_no, 1, vert_cable_no, cable_out_plan, 1) = elongation_custom_plan_new(plan_no, 1, vert_cable_no, cable_out_plan, 1) + (friction_loss_vert_one_section(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 1) + friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 1)) * cable_end5 * 1000 * 0.5 / Eps
                                ' The forward pass credits its total only to the section-1 end, so
                                ' the far-end slot for this pass is kept at 0.
                                elongation_custom_plan_new(plan_no, 2, vert_cable_no, cable_out_plan, 1) = 0 'Elongation in the opposite plan is zero 
                            Else
                                ' At an absent point the stress is copied forward unchanged, so
                                ' the chain resumes from the last real value at the next present
                                ' point.
                                friction_loss_vert_one_section(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 1) = friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 1)
                            End If
                        Next
                        ' Seeds the backward pass: the last section is treated as a jacking end
                        ' with the full jacking_stress.
                        friction_loss_vert_one_section(plan_no, section_count_vert, vert_cable_no, cable_out_plan, 2) = jacking_stress
                        ' Walks from the last section down to section 2; each step handles the
                        ' segment from sectionno to sectionno - 1, which mirrors the forward pass.
                        For sectionno = section_count_vert To 2 Step -1
                            If tendon_coord_to_excel_custom_plan_new(plan_no, sectionno, vert_cable_no, cable_out_plan, 1) <> 0 Or tendon_coord_to_excel_custom_plan_new(plan_no, sectionno, vert_cable_no, cable_out_plan, 2) <> 0 Then
                                cable_end1_x = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno, vert_cable_no, cable_out_plan, 0) / 1000
                                cable_end1_y = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno, vert_cable_no, cable_out_plan, 1) / 1000
                                cable_end1_z = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno, vert_cable_no, cable_out_plan, 2) / 1000
                                ' Here end2 is the point toward section 1, so the segment runs
                                ' against the forward direction.
                                cable_end2_x = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 0) / 1000
                                cable_end2_y = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 1) / 1000
                                cable_end2_z = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 2) / 1000
                                If cable_end2_y <> 0 Or cable_end2_z <> 0 Then
                                    cable_end5 = cable_end2_x - cable_end1_x
                                    cable_end3 = cable_end2_y - cable_end1_y
                                    cable_end4 = cable_end2_z - cable_end1_z
                                Else
                                    cable_end5 = 0
                                    cable_end3 = 0
                                    cable_end4 = 0
                                End If
                                ' The backward pass does not store this length; the combined pass
                                ' relies only on the forward-pass lengths, which cover the same
                                ' segments.
                                cable_end5 = ((cable_end5 ^ 2 + cable_end3 ^ 2 + cable_end4 ^ 2) ^ 0.5)
                                If cable_end5 <> 0 Then
                                    exponent = kw * cable_end5
                                    ' The factor lands at sectionno - 1, the section this segment
                                    ' reaches, which overwrites the forward-pass factor there; the
                                    ' forward pass has already used it.
                                    friction_loss_vert_one_section(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 0) = Math.Exp(-exponent)
                                    ' The incoming direction here comes from the point after the
                                    ' current one, so the segment leaving the last section gets no
                                    ' angle loss.
                                    If sectionno < section_count_vert Then
                                        x1 = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 0) / 1000
                                        y1 = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 1) / 1000
                                        z1 = tendon_coord_to_excel_custom_plan_new(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 2) / 1000
                                        If y1 <> 0 Or z1 <> 0 Then
                                            ' Negating both vectors leaves their dot product and
                                            ' lengths unchanged, so the cosine is that of the
                                            ' angle between the segment from sectionno + 1 to
                                            ' sectionno and the segment from sectionno to
                                            ' sectionno - 1.
                                            a1 = -(cable_end2_x - cable_end1_x)
                                            b1 = -(cable_end2_y - cable_end1_y)
                                            c1 = -(cable_end2_z - cable_end1_z)
                                            ta = -(cable_end1_x - x1)
                                            tb = -(cable_end1_y - y1)
                                            x2 = -(cable_end1_z - z1)
                                            x12 = a1 * ta + b1 * tb + c1 * x2
                                            x3 = ((a1 ^ 2 + b1 ^ 2 + c1 ^ 2) ^ 0.5)
                                            y2 = ((ta ^ 2 + tb ^ 2 + x2 ^ 2) ^ 0.5)
                                            y3 = x12 / x3 / y2
                                            y3 = Math.Round(y3, 15)
                                            If y3 = 1 Then
                                                alpha_rad1 = 0
                                            Else
                                                alpha_rad1 = Math.Acos(y3)
                                            End If
                                            exponent = mu * alpha_rad1
                                            curvature_factor = Math.Exp(-exponent)
                                        Else
                                            curvature_factor = 1
                                        End If
                                    Else
                                        curvature_factor = 1
                                    End If
                                Else
                                    friction_loss_vert_one_section(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 0) = 1
                                    curvature_factor = 1
                                End If
                                ' The backward stress chains the same way as the forward stress,
                                ' from the last section toward section 1.
                                friction_loss_vert_one_section(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 2) = friction_loss_vert_one_section(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 0) * curvature_factor * friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 2)
                                'Elongation in the opposite plan is zero and this plan is greater than zero
                                elongation_custom_plan_new(plan_no, 1, vert_cable_no, cable_out_plan, 2) = 0
                                ' The backward pass credits its trapezoid sum only to the far end,
                                ' with the same formula as the forward pass.
                                elongation_custom_plan_new(plan_no, 2, vert_cable_no, cable_out_plan, 2) = elongation_custom_plan_new(plan_no, 2, vert_cable_no, cable_out_plan, 2) + (friction_loss_vert_one_section(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 2) + friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 2)) * cable_end5 * 1000 * 0.5 / Eps
                            Else
                                ' At an absent point the backward stress is copied toward section
                                ' 1 unchanged.
                                friction_loss_vert_one_section(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 2) = friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 2)
                            End If
                        Next

                        ' Resets the combined-pass totals for this path before the split below
                        ' adds to them.
                        elongation_custom_plan_new(plan_no, 1, vert_cable_no, cable_out_plan, 3) = 0 'Jacking Side initially zero
                        elongation_custom_plan_new(plan_no, 2, vert_cable_no, cable_out_plan, 3) = 0 'Opposite Side 
                        For sectionno = 1 To section_count_vert
                            ' Each section keeps the stress from whichever end leaves more, so the
                            ' profile is high at both ends and dips where the two passes cross.
                            friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 3) = Math.Max(friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 1), friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 2))
                        Next
                        ' Each segment is credited to the end whose pass governs it. For example,
                        ' forward stresses 1400, 1330, 1260 and backward stresses 1260, 1330, 1400
                        ' give maxima 1400, 1330, 1400: segment 1–2 falls (1330 ≤ 1400) and goes
                        ' to the section-1 end, and segment 2–3 rises and goes to the far end.
                        For sectionno = 1 To section_count_vert - 1
                            ' A segment with equal stresses at both ends, including a zero-length
                            ' or absent one, counts toward the section-1 end.
                            If friction_loss_vert_one_section(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 3) <= friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 3) Then 'change to new values
                                'Jacking Side 

                                elongation_custom_plan_new(plan_no, 1, vert_cable_no, cable_out_plan, 3) = elongation_custom_plan_new(plan_no, 1, vert_cable_no, cable_out_plan, 3) + ((friction_loss_vert_one_section(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 3) + friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 3)) * cable_length_out_custom_plan_new(plan_no, sectionno + 1, vert_cable_no, cable_out_plan)) * 1000 * 0.5 / Eps
                            Else
                                'Opposite Side 
                                elongation_custom_plan_new(plan_no, 2, vert_cable_no, cable_out_plan, 3) = elongation_custom_plan_new(plan_no, 2, vert_cable_no, cable_out_plan, 3) + ((friction_loss_vert_one_section(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 3) + friction_loss_vert_one_section(plan_no, sectionno, vert_cable_no, cable_out_plan, 3)) * cable_length_out_custom_plan_new(plan_no, sectionno + 1, vert_cable_no, cable_out_plan)) * 1000 * 0.5 / Eps
                            End If
                        Next

                    Next

                End If


                ' The opposite coordinates get the same three passes. This runs for each tendon
                ' after the primary block, whether or not the primary path count was zero.
                If plan_both_side = True Then 'if both side

                    ' The opposite path count is read from the same corner slot, but in the
                    ' opposite coordinate array.
                    cable_out_plan_count = tendon_coord_to_excel_custom_plan_opposite(plan_no, 0, vert_cable_no, 0, 0)
                    If cable_out_plan_count > 0 Then
                        For cable_out_plan = 1 To tendon_coord_to_excel_custom_plan_opposite(plan_no, 0, vert_cable_no, 0, 0)
                            ' Seeds the opposite forward pass at section 1, independent of the
                            ' primary results.
                            friction_loss_vert_one_section1(plan_no, 1, vert_cable_no, cable_out_plan, 1) = jacking_stress
                            For sectionno = 1 To section_count_vert - 1
                                ' The same presence rule applies: only a nonzero y or z marks an
                                ' opposite point as present.
                                If tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno, vert_cable_no, cable_out_plan, 1) <> 0 Or tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno, vert_cable_no, cable_out_plan, 2) <> 0 Then
                                    cable_end1_x = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno, vert_cable_no, cable_out_plan, 0) / 1000
                                    cable_end1_y = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno, vert_cable_no, cable_out_plan, 1) / 1000
                                    cable_end1_z = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno, vert_cable_no, cable_out_plan, 2) / 1000
                                    cable_end2_x = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 0) / 1000
                                    cable_end2_y = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 1) / 1000
                                    cable_end2_z = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 2) / 1000
                                    If cable_end2_y <> 0 Or cable_end2_z <> 0 Then
                                        cable_end5 = cable_end2_x - cable_end1_x
                                        cable_end3 = cable_end2_y - cable_end1_y
                                        cable_end4 = cable_end2_z - cable_end1_z
                                    Else
                                        cable_end5 = 0
                                        cable_end3 = 0
                                        cable_end4 = 0
                                    End If
                                    cable_end5 = ((cable_end5 ^ 2 + cable_end3 ^ 2 + cable_end4 ^ 2) ^ 0.5)
                                    ' These opposite lengths feed only the opposite combined pass
                                    ' below.
                                    cable_length_out_custom_plan_new_opposite(plan_no, sectionno + 1, vert_cable_no, cable_out_plan) = cable_end5
                                    If cable_end5 <> 0 Then
                                        exponent = kw * cable_end5
                                        friction_loss_vert_one_section1(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 0) = Math.Exp(-exponent)
                                        ' As in the primary pass, the first segment has no
                                        ' incoming direction and so no angle loss.
                                        If sectionno > 1 Then
                                            x1 = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 0) / 1000
                                            y1 = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 1) / 1000
                                            z1 = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 2) / 1000
                                            If y1 <> 0 Or z1 <> 0 Then
                                                a1 = cable_end2_x - cable_end1_x
                                                b1 = cable_end2_y - cable_end1_y
                                                c1 = cable_end2_z - cable_end1_z
                                                ta = cable_end1_x - x1
                                                tb = cable_end1_y - y1
                                                x2 = cable_end1_z - z1
                                                x12 = a1 * ta + b1 * tb + c1 * x2
                                                x3 = ((a1 ^ 2 + b1 ^ 2 + c1 ^ 2) ^ 0.5)
                                                y2 = ((ta ^ 2 + tb ^ 2 + x2 ^ 2) ^ 0.5)
                                                y3 = x12 / x3 / y2
                                                ' The same rounding guard keeps Math.Acos from
                                                ' receiving a cosine just above 1.
                                                y3 = Math.Round(y3, 15)
                                                If y3 = 1 Then
                                                    alpha_rad1 = 0
                                                Else
                                                    alpha_rad1 = Math.Acos(y3)
                                                End If
                                                exponent = mu * alpha_rad1
                                                curvature_factor = Math.Exp(-exponent)
                                            Else
                                                curvature_factor = 1
                                            End If
                                        Else
                                            curvature_factor = 1
                                        End If
                                    Else
                                        friction_loss_vert_one_section1(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 0) = 1
                                        curvature_factor = 1
                                    End If
                                    ' The opposite forward stress is chained exactly as in the
                                    ' primary pass.
                                    friction_loss_vert_one_section1(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 1) = friction_loss_vert_one_section1(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 0) * curvature_factor * friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 1)
                                    ' Opposite forward elongation accumulates at the section-1 end
                                    ' only, with the far end held at 0.
                                    elongation_custom_plan_new_opposite(plan_no, 1, vert_cable_no, cable_out_plan, 1) = elongation_custom_plan_new_opposite(plan_no, 1, vert_cable_no, cable_out_plan, 1) + (friction_loss_vert_one_section1(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 1) + friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 1)) * cable_end5 * 1000 * 0.5 / Eps
                                    elongation_custom_plan_new_opposite(plan_no, 2, vert_cable_no, cable_out_plan, 1) = 0 'Elongation in the opposite plan is zero 
                                Else
                                    ' At an absent opposite point the stress is carried forward
                                    ' unchanged.
                                    friction_loss_vert_one_section1(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 1) = friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 1)
                                End If
                            Next
                            ' Seeds the opposite backward pass at the last section.
                            friction_loss_vert_one_section1(plan_no, section_count_vert, vert_cable_no, cable_out_plan, 2) = jacking_stress
                            For sectionno = section_count_vert To 2 Step -1
                                If tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno, vert_cable_no, cable_out_plan, 1) <> 0 Or tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno, vert_cable_no, cable_out_plan, 2) <> 0 Then
                                    cable_end1_x = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno, vert_cable_no, cable_out_plan, 0) / 1000
                                    cable_end1_y = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno, vert_cable_no, cable_out_plan, 1) / 1000
                                    cable_end1_z = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno, vert_cable_no, cable_out_plan, 2) / 1000
                                    cable_end2_x = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 0) / 1000
                                    cable_end2_y = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 1) / 1000
                                    cable_end2_z = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 2) / 1000
                                    If cable_end2_y <> 0 Or cable_end2_z <> 0 Then
                                        cable_end5 = cable_end2_x - cable_end1_x
                                        cable_end3 = cable_end2_y - cable_end1_y
                                        cable_end4 = cable_end2_z - cable_end1_z
                                    Else
                                        cable_end5 = 0
                                        cable_end3 = 0
                                        cable_end4 = 0
                                    End If
                                    cable_end5 = ((cable_end5 ^ 2 + cable_end3 ^ 2 + cable_end4 ^ 2) ^ 0.5)
                                    ' A zero length gives factors of 1 so the stress carries
                                    ' through unchanged, the same as in the primary backward pass.
                                    If cable_end5 <> 0 Then
                                        exponent = kw * cable_end5
                                        friction_loss_vert_one_section1(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 0) = Math.Exp(-exponent)
                                        If sectionno < section_count_vert Then
                                            x1 = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 0) / 1000
                                            y1 = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 1) / 1000
                                            z1 = tendon_coord_to_excel_custom_plan_opposite(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 2) / 1000
                                            If y1 <> 0 Or z1 <> 0 Then
                                                ' As before, negating both vectors leaves the cosine
                                                ' unchanged.
                                                a1 = -(cable_end2_x - cable_end1_x)
                                                b1 = -(cable_end2_y - cable_end1_y)
                                                c1 = -(cable_end2_z - cable_end1_z)
                                                ta = -(cable_end1_x - x1)
                                                tb = -(cable_end1_y - y1)
                                                x2 = -(cable_end1_z - z1)
                                                x12 = a1 * ta + b1 * tb + c1 * x2
                                                x3 = ((a1 ^ 2 + b1 ^ 2 + c1 ^ 2) ^ 0.5)
                                                y2 = ((ta ^ 2 + tb ^ 2 + x2 ^ 2) ^ 0.5)
                                                y3 = x12 / x3 / y2
                                                y3 = Math.Round(y3, 15)
                                                If y3 = 1 Then
                                                    alpha_rad1 = 0
                                                Else
                                                    alpha_rad1 = Math.Acos(y3)
                                                End If
                                                exponent = mu * alpha_rad1
                                                curvature_factor = Math.Exp(-exponent)
                                            Else
                                                curvature_factor = 1
                                            End If
                                        Else
                                            curvature_factor = 1
                                        End If
                                    Else
                                        friction_loss_vert_one_section1(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 0) = 1
                                        curvature_factor = 1
                                    End If
                                    ' The backward chain over the opposite coordinates, toward
                                    ' section 1.
                                    friction_loss_vert_one_section1(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 2) = friction_loss_vert_one_section1(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 0) * curvature_factor * friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 2)
                                    'Elongation in the opposite plan is zero and this plan is greater than zero
                                    elongation_custom_plan_new_opposite(plan_no, 1, vert_cable_no, cable_out_plan, 2) = 0
                                    ' Opposite backward elongation accumulates at the far end
                                    ' only.
                                    elongation_custom_plan_new_opposite(plan_no, 2, vert_cable_no, cable_out_plan, 2) = elongation_custom_plan_new_opposite(plan_no, 2, vert_cable_no, cable_out_plan, 2) + (friction_loss_vert_one_section1(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 2) + friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 2)) * cable_end5 * 1000 * 0.5 / Eps
                                Else
                                    ' At an absent opposite point the backward stress is carried
                                    ' toward section 1 unchanged.
                                    friction_loss_vert_one_section1(plan_no, sectionno - 1, vert_cable_no, cable_out_plan, 2) = friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 2)
                                End If
                            Next

                            ' Resets the opposite combined totals for this path.
                            elongation_custom_plan_new_opposite(plan_no, 1, vert_cable_no, cable_out_plan, 3) = 0 'Jacking Side initially zero
                            elongation_custom_plan_new_opposite(plan_no, 2, vert_cable_no, cable_out_plan, 3) = 0 'Opposite Side 
                            For sectionno = 1 To section_count_vert
                                ' Each opposite section takes the larger of its forward and
                                ' backward stresses.
                                friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 3) = Math.Max(friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 1), friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 2))
                            Next
                            For sectionno = 1 To section_count_vert - 1
                                ' The opposite segments are split between the ends by the same
                                ' falling-or-rising test used in the primary combined pass.
                                If friction_loss_vert_one_section1(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 3) <= friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 3) Then 'change to new values
                                    'Jacking Side 

                                    elongation_custom_plan_new_opposite(plan_no, 1, vert_cable_no, cable_out_plan, 3) = elongation_custom_plan_new_opposite(plan_no, 1, vert_cable_no, cable_out_plan, 3) + ((friction_loss_vert_one_section1(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 3) + friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 3)) * cable_length_out_custom_plan_new_opposite(plan_no, sectionno + 1, vert_cable_no, cable_out_plan)) * 1000 * 0.5 / Eps
                                Else
                                    'Opposite Side 

                                    elongation_custom_plan_new_opposite(plan_no, 2, vert_cable_no, cable_out_plan, 3) = elongation_custom_plan_new_opposite(plan_no, 2, vert_cable_no, cable_out_plan, 3) + ((friction_loss_vert_one_section1(plan_no, sectionno + 1, vert_cable_no, cable_out_plan, 3) + friction_loss_vert_one_section1(plan_no, sectionno, vert_cable_no, cable_out_plan, 3)) * cable_length_out_custom_plan_new_opposite(plan_no, sectionno + 1, vert_cable_no, cable_out_plan)) * 1000 * 0.5 / Eps
                                End If
                            Next


                        Next

                    End If

                End If
            Next

        Next


    End Sub

#End Region

End Class
