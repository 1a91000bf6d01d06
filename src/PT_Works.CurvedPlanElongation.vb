' Computes tendon stress losses and elongations for tendons laid out in plan, running each
' tendon's section points from one end, then from the other, then combining the two runs.
' Coordinates come from tendon_coord_to_excel_plan_new, and from
' tendon_coord_to_excel_plan_opposite when plan_both_side is True. The friction inputs
' jacking_stress, kw, mu and Eps are read from shared class state. Stresses live only in local
' arrays. The lasting results are the elongation_plan_new and cable_length_out_plan_new arrays and
' their _opposite twins, which are re-created on every call so that nothing carries over from a
' previous run.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime


Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks every plan k, tendon i and profile m. A forward pass starts at jacking_stress at
    ''' section 1 and a backward pass starts at jacking_stress at the last section. At each step the
    ''' stress is multiplied by exp(-kw*L) for the segment length and by exp(-mu*teta) for the angle
    ''' turned at the near point. Elongation for each segment is its average stress times its length
    ''' divided by Eps, summed into slot 1 (forward), slot 2 (backward) or slot 3 (both ends).
    ''' </summary>
    Public Sub calc_frictonloss_elongationplancurved()

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim x1 As Double
        Dim y1 As Double
        Dim z1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim z2 As Double
        Dim x0 As Double
        Dim y0 As Double
        Dim z0 As Double
        Dim abs_x As Double
        Dim abs_y As Double
        Dim abs_z As Double
        Dim cos_teta As Double
        Dim teta As Double
        Dim curvature_factor As Double
        Dim cable_length_out_plan As Double
        Dim exponent As Double
        Dim wobble_factor As Double

        Dim x_1 As Double
        Dim y_1 As Double
        Dim z_1 As Double
        Dim x_2 As Double
        Dim y_2 As Double
        Dim z_2 As Double
        Dim abs_1_2 As Double
        Dim abs_0_1 As Double
        Dim abs_1_3 As Double
        Dim xmultp_1_2_1_3 As Double

        Dim max_value As Double

        ' Index order is plan, stressing end (1 or 2), tendon, profile, case. Case 1 is stressing
        ' from section 1 only, case 2 is from the last section only, and case 3 is from both ends.
        ' ReDim clears every slot to zero, and the += sums below rely on that.
        ReDim elongation_plan_new(no_of_plans, 2, tendon_count, max_plan, 3)
        ' Stress at each section for each case, with the same last index as elongation_plan_new.
        ' It is local, so only the elongations derived from it outlive this call.
        Dim jacking_stress_plan_2(no_of_plans, section_count_vert, tendon_count, max_plan, 3) As Double
        ' Holds the segment length ending at section j+1 under index j+1. Index 1 and any skipped
        ' segment stay zero. Case 3 reads these forward-pass lengths back later, so this must be
        ' filled before that loop runs.
        ReDim cable_length_out_plan_new(no_of_plans, section_count_vert, tendon_count, max_plan)
        Dim jacking_stress_plan_2_opposite(no_of_plans, section_count_vert, tendon_count, max_plan, 3) As Double

        ' Twin arrays for the opposite-side coordinates, filled only when plan_both_side is True
        ' and otherwise left all zero.
        ReDim elongation_plan_new_opposite(no_of_plans, 2, tendon_count, max_plan, 3)
        ReDim cable_length_out_plan_new_opposite(no_of_plans, section_count_vert, tendon_count, max_plan)

        exponent = 0 : wobble_factor = 0 : cable_length_out_plan = 0 : cos_teta = 0 : teta = 0 : curvature_factor = 0 : max_value = 0

        For k = 1 To no_of_plans

            For i = 1 To tendon_count

                ' Slot (k,0,i,0,0) holds the number of profiles for this tendon, and real data
                ' starts at index 1. m is reused as the loop counter just below.
                m = tendon_coord_to_excel_plan_new(k, 0, i, 0, 0)

                If m > 0 Then

                    For m = 1 To tendon_coord_to_excel_plan_new(k, 0, i, 0, 0)
                        ' Forward pass, case 1: the tendon is jacked at section 1.
                        jacking_stress_plan_2(k, 1, i, m, 1) = jacking_stress

                        For j = 1 To section_count_vert - 1

                            ' A point whose y and z are both zero counts as absent, whatever its
                            ' x. An absent point gets no segment and no loss.
                            If tendon_coord_to_excel_plan_new(k, j, i, m, 1) <> 0 Or tendon_coord_to_excel_plan_new(k, j, i, m, 2) <> 0 Then

                                ' Coordinates are divided by 1000 before the length and wobble
                                ' terms are computed. The elongation formula multiplies the length
                                ' by 1000 again.
                                x1 = tendon_coord_to_excel_plan_new(k, j, i, m, 0) / 1000
                                y1 = tendon_coord_to_excel_plan_new(k, j, i, m, 1) / 1000
                                z1 = tendon_coord_to_excel_plan_new(k, j, i, m, 2) / 1000
                                x2 = tendon_coord_to_excel_plan_new(k, j + 1, i, m, 0) / 1000
                                y2 = tendon_coord_to_excel_plan_new(k, j + 1, i, m, 1) / 1000
                                z2 = tendon_coord_to_excel_plan_new(k, j + 1, i, m, 2) / 1000

                                ' If the next point is absent, its deltas are forced to zero so
                                ' the segment has zero length. That sends it to the branch where
                                ' both factors are 1 and no elongation is added.
                                If y2 <> 0 Or z2 <> 0 Then

                                    abs_x = x2 - x1 : abs_y = y2 - y1 : abs_z = z2 - z1

                                Else

                                    abs_x = 0 : abs_y = 0 : abs_z = 0

                                End If

                                abs_1_3 = (abs_x ^ 2 + abs_y ^ 2 + abs_z ^ 2) ^ 0.5
                                ' The length is stored for both the forward pass and the case-3
                                ' sum. The backward pass recomputes its own length and does not
                                ' write here.
                                cable_length_out_plan_new(k, j + 1, i, m) = abs_1_3

                                If abs_1_3 <> 0 Then

                                    ' Wobble loss grows with length. For example, with kw = 0.01 a
                                    ' segment of 2 gives exp(-0.02) = 0.980.
                                    exponent = kw * abs_1_3
                                    wobble_factor = Math.Exp(-exponent)

                                    ' The first segment has no incoming segment, so it has no
                                    ' angle, and its curvature factor stays 1.
                                    If j > 1 Then

                                        x0 = tendon_coord_to_excel_plan_new(k, j - 1, i, m, 0) / 1000
                                        y0 = tendon_coord_to_excel_plan_new(k, j - 1, i, m, 1) / 1000
                                        z0 = tendon_coord_to_excel_plan_new(k, j - 1, i, m, 2) / 1000

                                        ' The angle at point j lies between the incoming vector
                                        ' (j-1 to j) and the outgoing vector (j to j+1). It is
                                        ' only formed when point j-1 is present.
                                        If y0 <> 0 Or z0 <> 0 Then

                                            x_1 = x2 - x1 : y_1 = y2 - y1 : z_1 = z2 - z1
                                            x_2 = x1 - x0 : y_2 = y1 - y0 : z_2 = z1 - z0

                                            ' Dot product divided by both lengths gives cos(teta).
                                            ' Example: incoming (1,0,0) and outgoing (1,1,0) give
                                            ' cos = 0.7071 and teta = 0.7854 rad, so with mu = 0.2
                                            ' the factor is exp(-0.157) = 0.855.
                                            xmultp_1_2_1_3 = x_1 * x_2 + y_1 * y_2 + z_1 * z_2
                                            abs_1_2 = (x_1 ^ 2 + y_1 ^ 2 + z_1 ^ 2) ^ 0.5
                                            abs_0_1 = (x_2 ^ 2 + y_2 ^ 2 + z_2 ^ 2) ^ 0.5
                                            cos_teta = xmultp_1_2_1_3 / abs_1_2 / abs_0_1
                                            ' Rounding to 15 places snaps a straight run that came
                                            ' out as 1.0000000000000002 back to 1. Without this,
                                            ' Math.Acos would return NaN, and the NaN would then
                                            ' spread down the rest of the tendon.
                                            cos_teta = Math.Round(cos_teta, 15)

                                            If cos_teta = 1 Then

                                                teta = 0

                                            Else

                                                teta = Math.Acos(cos_teta)

                                            End If

                                            exponent = mu * teta
                                            curvature_factor = Math.Exp(-exponent)

                                        Else

                                            curvature_factor = 1

                                        End If

                                    Else

                                        curvature_factor = 1

                                    End If

                                Else

                                    ' A zero-length segment, either with an absent next point or
                                    ' two coincident points, passes the stress on unchanged.
                                    wobble_factor = 1
                                    curvature_factor = 1

                                End If

                                ' Each section's stress is the previous section's stress times
                                ' both factors. Losses therefore compound from the jacking end
                                ' along the tendon.
                                jacking_stress_plan_2(k, j + 1, i, m, 1) = wobble_factor * curvature_factor * (jacking_stress_plan_2(k, j, i, m, 1))

                                ' Trapezoid rule. Stresses of 1000 and 900 over a length of 2 give
                                ' (1900 * 2 * 1000 * 0.5) / Eps = 1,900,000 / Eps, which is 9.74
                                ' if Eps were 195000.
                                elongation_plan_new(k, 1, i, m, 1) = elongation_plan_new(k, 1, i, m, 1) + (((jacking_stress_plan_2(k, j + 1, i, m, 1) + (jacking_stress_plan_2(k, j, i, m, 1))) * abs_1_3 * 1000) * 0.5) / Eps
                                ' In case 1 all elongation belongs to end 1, so end 2 is held at
                                ' zero.
                                elongation_plan_new(k, 2, i, m, 1) = 0

                            Else

                                ' If point j is absent, the stress is carried forward unchanged so
                                ' that later present points still start from the last known value.
                                jacking_stress_plan_2(k, j + 1, i, m, 1) = (jacking_stress_plan_2(k, j, i, m, 1))

                            End If

                        Next

                        ' Backward pass, case 2: the tendon is jacked at the last section. The
                        ' loop steps down to 2 so it can read point j-1.
                        jacking_stress_plan_2(k, section_count_vert, i, m, 2) = jacking_stress

                        For j = section_count_vert To 2 Step -1

                            If tendon_coord_to_excel_plan_new(k, j, i, m, 1) <> 0 Or tendon_coord_to_excel_plan_new(k, j, i, m, 2) <> 0 Then

                                x1 = tendon_coord_to_excel_plan_new(k, j, i, m, 0) / 1000
                                y1 = tendon_coord_to_excel_plan_new(k, j, i, m, 1) / 1000
                                z1 = tendon_coord_to_excel_plan_new(k, j, i, m, 2) / 1000
                                ' Here "point 2" is the next section toward section 1, so the
                                ' segment runs from j to j-1.
                                x2 = tendon_coord_to_excel_plan_new(k, j - 1, i, m, 0) / 1000
                                y2 = tendon_coord_to_excel_plan_new(k, j - 1, i, m, 1) / 1000
                                z2 = tendon_coord_to_excel_plan_new(k, j - 1, i, m, 2) / 1000

                                If y2 <> 0 Or z2 <> 0 Then

                                    abs_x = x2 - x1 : abs_y = y2 - y1 : abs_z = z2 - z1

                                Else

                                    abs_x = 0 : abs_y = 0 : abs_z = 0

                                End If

                                ' This recomputes the same length the forward pass stored for the
                                ' segment, but from this end. It is not written back to
                                ' cable_length_out_plan_new.
                                abs_1_3 = (abs_x ^ 2 + abs_y ^ 2 + abs_z ^ 2) ^ 0.5

                                If abs_1_3 <> 0 Then

                                    exponent = kw * abs_1_3
                                    wobble_factor = Math.Exp(-exponent)

                                    ' At the last section there is no incoming segment from this
                                    ' side, so the curvature factor stays 1.
                                    If j < section_count_vert Then

                                        x0 = tendon_coord_to_excel_plan_new(k, j + 1, i, m, 0) / 1000
                                        y0 = tendon_coord_to_excel_plan_new(k, j + 1, i, m, 1) / 1000
                                        z0 = tendon_coord_to_excel_plan_new(k, j + 1, i, m, 2) / 1000

                                        If y0 <> 0 Or z0 <> 0 Then

                                            ' Both vectors are negated: x_1 runs from j-1 to j and
                                            ' x_2 runs from j to j+1. The signs cancel in the dot
                                            ' product, so the angle at point j is the same one the
                                            ' forward pass uses.
                                            x_1 = -(x2 - x1) : y_1 = -(y2 - y1) : z_1 = -(z2 - z1)
                                            x_2 = -(x1 - x0) : y_2 = -(y1 - y0) : z_2 = -(z1 - z0)
                                            xmultp_1_2_1_3 = x_1 * x_2 + y_1 * y_2 + z_1 * z_2
                                            abs_1_2 = (x_1 ^ 2 + y_1 ^ 2 + z_1 ^ 2) ^ 0.5
                                            abs_0_1 = (x_2 ^ 2 + y_2 ^ 2 + z_2 ^ 2) ^ 0.5
                                            cos_teta = xmultp_1_2_1_3 / abs_1_2 / abs_0_1
                                            cos_teta = Math.Round(cos_teta, 15)

                                            If cos_teta = 1 Then

                                                teta = 0

                                            Else

                                                teta = Math.Acos(cos_teta)

                                            End If

                                            exponent = mu * teta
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

                                ' The stress at j-1 comes from the stress at j, so losses compound
                                ' from the last section back toward section 1.
                                jacking_stress_plan_2(k, j - 1, i, m, 2) = wobble_factor * curvature_factor * (jacking_stress_plan_2(k, j, i, m, 2))
                                ' In case 2 all elongation belongs to end 2, so end 1 is held at
                                ' zero.
                                elongation_plan_new(k, 1, i, m, 2) = 0
                                elongation_plan_new(k, 2, i, m, 2) = elongation_plan_new(k, 2, i, m, 2) + (((jacking_stress_plan_2(k, j - 1, i, m, 2) + (jacking_stress_plan_2(k, j, i, m, 2))) * abs_1_3 * 1000) * 0.5 / Eps)

                            Else

                                ' If point j is absent, the stress is carried back unchanged to
                                ' the next section toward section 1.
                                jacking_stress_plan_2(k, j - 1, i, m, 2) = (jacking_stress_plan_2(k, j, i, m, 2))

                            End If

                        Next

                        ' Case 3 sums are reset before the loop below adds to them. The reset
                        ' matters if an earlier pass left values in these slots.
                        elongation_plan_new(k, 1, i, m, 3) = 0
                        elongation_plan_new(k, 2, i, m, 3) = 0

                        For j = 1 To section_count_vert

                            ' Stressing from both ends leaves each section at the higher of the
                            ' two single-end stresses. Example: forward 1000, 950, 900 and
                            ' backward 880, 930, 1000 give 1000, 950, 1000.
                            jacking_stress_plan_2(k, j, i, m, 3) = Math.Max(jacking_stress_plan_2(k, j, i, m, 1), jacking_stress_plan_2(k, j, i, m, 2))

                        Next

                        ' Case 3 uses the lengths stored by the forward pass. An absent forward
                        ' segment therefore adds nothing here.
                        For j = 1 To section_count_vert - 1

                            ' A segment whose stress falls, or stays level, from j to j+1 is
                            ' governed by the section-1 jack, so its elongation is credited to end
                            ' 1. In the example above, segment 1–2 (1000 to 950) goes to end 1 and
                            ' segment 2–3 (950 to 1000) goes to end 2.
                            If jacking_stress_plan_2(k, j + 1, i, m, 3) <= jacking_stress_plan_2(k, j, i, m, 3) Then

                                elongation_plan_new(k, 1, i, m, 3) = elongation_plan_new(k, 1, i, m, 3) + (((jacking_stress_plan_2(k, j + 1, i, m, 3) + (jacking_stress_plan_2(k, j, i, m, 3))) * (cable_length_out_plan_new(k, j + 1, i, m))) * 1000 * 0.5) / Eps

                            Else

                                ' A segment whose stress rises toward j+1 is governed by the
                                ' far-end jack, so its elongation is credited to end 2.
                                elongation_plan_new(k, 2, i, m, 3) = elongation_plan_new(k, 2, i, m, 3) + (((jacking_stress_plan_2(k, j + 1, i, m, 3) + (jacking_stress_plan_2(k, j, i, m, 3))) * (cable_length_out_plan_new(k, j + 1, i, m))) * 1000 * 0.5) / Eps

                            End If

                        Next

                    Next

                End If

                ' The opposite-side coordinates are handled with exactly the same three-case
                ' logic. They write only to the _opposite arrays and never touch the main results
                ' computed above.
                If plan_both_side = True Then

                    ' Again, slot (k,0,i,0,0) of the opposite array holds that side's profile
                    ' count. This check is independent of whether the main side had any profiles.
                    m = tendon_coord_to_excel_plan_opposite(k, 0, i, 0, 0)

                    If m > 0 Then

                        For m = 1 To tendon_coord_to_excel_plan_opposite(k, 0, i, 0, 0)
                            jacking_stress_plan_2_opposite(k, 1, i, m, 1) = jacking_stress

                            For j = 1 To section_count_vert - 1

                                ' Absence test as in the main forward pass: zero y and zero z
                                ' means there is no point at this section.
                                If tendon_coord_to_excel_plan_opposite(k, j, i, m, 1) <> 0 Or tendon_coord_to_excel_plan_opposite(k, j, i, m, 2) <> 0 Then

                                    x1 = tendon_coord_to_excel_plan_opposite(k, j, i, m, 0) / 1000
                                    y1 = tendon_coord_to_excel_plan_opposite(k, j, i, m, 1) / 1000
                                    z1 = tendon_coord_to_excel_plan_opposite(k, j, i, m, 2) / 1000
                                    x2 = tendon_coord_to_excel_plan_opposite(k, j + 1, i, m, 0) / 1000
                                    y2 = tendon_coord_to_excel_plan_opposite(k, j + 1, i, m, 1) / 1000
                                    z2 = tendon_coord_to_excel_plan_opposite(k, j + 1, i, m, 2) / 1000

                                    If y2 <> 0 Or z2 <> 0 Then

                                        abs_x = x2 - x1 : abs_y = y2 - y1 : abs_z = z2 - z1

                                    Else

                                        abs_x = 0 : abs_y = 0 : abs_z = 0

                                    End If

                                    abs_1_3 = (abs_x ^ 2 + abs_y ^ 2 + abs_z ^ 2) ^ 0.5
                                    ' Stored for the opposite side's case-3 sum, at the same j+1
                                    ' position as in the main array.
                                    cable_length_out_plan_new_opposite(k, j + 1, i, m) = abs_1_3

                                    If abs_1_3 <> 0 Then

                                        exponent = kw * abs_1_3
                                        wobble_factor = Math.Exp(-exponent)

                                        ' The first segment again has no incoming angle, so only
                                        ' wobble loss applies.
                                        If j > 1 Then

                                            x0 = tendon_coord_to_excel_plan_opposite(k, j - 1, i, m, 0) / 1000
                                            y0 = tendon_coord_to_excel_plan_opposite(k, j - 1, i, m, 1) / 1000
                                            z0 = tendon_coord_to_excel_plan_opposite(k, j - 1, i, m, 2) / 1000

                                            If y0 <> 0 Or z0 <> 0 Then

                                                x_1 = x2 - x1 : y_1 = y2 - y1 : z_1 = z2 - z1
                                                x_2 = x1 - x0 : y_2 = y1 - y0 : z_2 = z1 - z0

                                                xmultp_1_2_1_3 = x_1 * x_2 + y_1 * y_2 + z_1 * z_2
                                                abs_1_2 = (x_1 ^ 2 + y_1 ^ 2 + z_1 ^ 2) ^ 0.5
                                                abs_0_1 = (x_2 ^ 2 + y_2 ^ 2 + z_2 ^ 2) ^ 0.5
                                                cos_teta = xmultp_1_2_1_3 / abs_1_2 / abs_0_1
                                                cos_teta = Math.Round(cos_teta, 15)

                                                If cos_teta = 1 Then

                                                    teta = 0

                                                Else

                                                    teta = Math.Acos(cos_teta)

                                                End If

                                                exponent = mu * teta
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

                                    ' Compounding of forward losses along the opposite-side tendon
                                    ' from section 1.
                                    jacking_stress_plan_2_opposite(k, j + 1, i, m, 1) = wobble_factor * curvature_factor * (jacking_stress_plan_2_opposite(k, j, i, m, 1))

                                    elongation_plan_new_opposite(k, 1, i, m, 1) = elongation_plan_new_opposite(k, 1, i, m, 1) + (((jacking_stress_plan_2_opposite(k, j + 1, i, m, 1) + (jacking_stress_plan_2_opposite(k, j, i, m, 1))) * abs_1_3 * 1000) * 0.5) / Eps
                                    elongation_plan_new_opposite(k, 2, i, m, 1) = 0

                                Else

                                    jacking_stress_plan_2_opposite(k, j + 1, i, m, 1) = (jacking_stress_plan_2_opposite(k, j, i, m, 1))

                                End If

                            Next

                            ' The opposite side's backward pass starts at full jacking stress at
                            ' the last section.
                            jacking_stress_plan_2_opposite(k, section_count_vert, i, m, 2) = jacking_stress

                            For j = section_count_vert To 2 Step -1

                                If tendon_coord_to_excel_plan_opposite(k, j, i, m, 1) <> 0 Or tendon_coord_to_excel_plan_opposite(k, j, i, m, 2) <> 0 Then

                                    x1 = tendon_coord_to_excel_plan_opposite(k, j, i, m, 0) / 1000
                                    y1 = tendon_coord_to_excel_plan_opposite(k, j, i, m, 1) / 1000
                                    z1 = tendon_coord_to_excel_plan_opposite(k, j, i, m, 2) / 1000
                                    x2 = tendon_coord_to_excel_plan_opposite(k, j - 1, i, m, 0) / 1000
                                    y2 = tendon_coord_to_excel_plan_opposite(k, j - 1, i, m, 1) / 1000
                                    z2 = tendon_coord_to_excel_plan_opposite(k, j - 1, i, m, 2) / 1000

                                    If y2 <> 0 Or z2 <> 0 Then

                                        abs_x = x2 - x1 : abs_y = y2 - y1 : abs_z = z2 - z1

                                    Else

                                        abs_x = 0 : abs_y = 0 : abs_z = 0

                                    End If

                                    abs_1_3 = (abs_x ^ 2 + abs_y ^ 2 + abs_z ^ 2) ^ 0.5

                                    If abs_1_3 <> 0 Then

                                        exponent = kw * abs_1_3
                                        wobble_factor = Math.Exp(-exponent)

                                        If j < section_count_vert Then

                                            x0 = tendon_coord_to_excel_plan_opposite(k, j + 1, i, m, 0) / 1000
                                            y0 = tendon_coord_to_excel_plan_opposite(k, j + 1, i, m, 1) / 1000
                                            z0 = tendon_coord_to_excel_plan_opposite(k, j + 1, i, m, 2) / 1000

                                            If y0 <> 0 Or z0 <> 0 Then

                                                ' The negated vectors give the same angle at point j
                                                ' as the opposite-side forward pass.
                                                x_1 = -(x2 - x1) : y_1 = -(y2 - y1) : z_1 = -(z2 - z1)
                                                x_2 = -(x1 - x0) : y_2 = -(y1 - y0) : z_2 = -(z1 - z0)
                                                xmultp_1_2_1_3 = x_1 * x_2 + y_1 * y_2 + z_1 * z_2
                                                abs_1_2 = (x_1 ^ 2 + y_1 ^ 2 + z_1 ^ 2) ^ 0.5
                                                abs_0_1 = (x_2 ^ 2 + y_2 ^ 2 + z_2 ^ 2) ^ 0.5
                                                cos_teta = xmultp_1_2_1_3 / abs_1_2 / abs_0_1
                                                cos_teta = Math.Round(cos_teta, 15)

                                                If cos_teta = 1 Then

                                                    teta = 0

                                                Else

                                                    teta = Math.Acos(cos_teta)

                                                End If

                                                exponent = mu * teta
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

                                    ' Stress at j-1 from j for the opposite side. Its elongation
                                    ' goes only to end 2 of case 2.
                                    jacking_stress_plan_2_opposite(k, j - 1, i, m, 2) = wobble_factor * curvature_factor * (jacking_stress_plan_2_opposite(k, j, i, m, 2))
                                    elongation_plan_new_opposite(k, 1, i, m, 2) = 0
                                    elongation_plan_new_opposite(k, 2, i, m, 2) = elongation_plan_new_opposite(k, 2, i, m, 2) + (((jacking_stress_plan_2_opposite(k, j - 1, i, m, 2) + (jacking_stress_plan_2_opposite(k, j, i, m, 2))) * abs_1_3 * 1000) * 0.5 / Eps)

                                Else

                                    jacking_stress_plan_2_opposite(k, j - 1, i, m, 2) = (jacking_stress_plan_2_opposite(k, j, i, m, 2))

                                End If

                            Next

                            elongation_plan_new_opposite(k, 1, i, m, 3) = 0
                            elongation_plan_new_opposite(k, 2, i, m, 3) = 0

                            For j = 1 To section_count_vert

                                ' Higher of the two single-end stresses at each section, for the
                                ' opposite side.
                                jacking_stress_plan_2_opposite(k, j, i, m, 3) = Math.Max(jacking_stress_plan_2_opposite(k, j, i, m, 1), jacking_stress_plan_2_opposite(k, j, i, m, 2))

                            Next

                            For j = 1 To section_count_vert - 1

                                ' Segments with falling or level stress are credited to end 1 and
                                ' rising ones to end 2, using the opposite-side forward lengths.
                                If jacking_stress_plan_2_opposite(k, j + 1, i, m, 3) <= jacking_stress_plan_2_opposite(k, j, i, m, 3) Then

                                    elongation_plan_new_opposite(k, 1, i, m, 3) = elongation_plan_new_opposite(k, 1, i, m, 3) + (((jacking_stress_plan_2_opposite(k, j + 1, i, m, 3) + (jacking_stress_plan_2_opposite(k, j, i, m, 3))) * (cable_length_out_plan_new_opposite(k, j + 1, i, m))) * 1000 * 0.5) / Eps

                                Else

                                    elongation_plan_new_opposite(k, 2, i, m, 3) = elongation_plan_new_opposite(k, 2, i, m, 3) + (((jacking_stress_plan_2_opposite(k, j + 1, i, m, 3) + (jacking_stress_plan_2_opposite(k, j, i, m, 3))) * (cable_length_out_plan_new_opposite(k, j + 1, i, m))) * 1000 * 0.5) / Eps

                                End If

                            Next

                        Next

                    End If

                End If

            Next

        Next

    End Sub

End Class
