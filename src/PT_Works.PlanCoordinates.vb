' Converts tendon points, each given as a station along the guideline plus a signed lateral
' offset, into plan X/Y coordinates for a set of plan layouts. Two kinds of layout are handled:
' circular arcs built from a comma-separated list of radii, and custom polylines taken from
' custom_plan_guideline_multiple. Both methods read the same form-level input array
' tendon_coord_to_excel, along with section_count_vert, tendon_count, max_plan, max_plan_offset
' and plan_both_side, so these must be filled before either method is called. Each method
' redimensions and fills its own output arrays, which are laid out as (plan, section, tendon,
' point, field). When plan_both_side is set, each method also fills an opposite array holding the
' same points mirrored across the guideline.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices

Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Math

Partial Public Class PT_Works
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one circular-arc plan per radius typed into txbPlanRadius, with the guideline length
    ''' as arc length, and places the section lines and tendon points in coordinates whose origin is
    ''' the arc's start point.
    ''' </summary>
    Public Sub cablecoordinatecurved()

        Dim perpendicular_distance_pt As Double
        Dim section_pt_offset_from_start As Double
        Dim length_between_start_section_pt As Double
        Dim radius As Double
        Dim angle As Double
        Dim distance_pt_from_guideline As Double
        Dim section_pt_extend_x As Double
        Dim section_pt_extend_y As Double
        Dim pt_coord_x As Double
        Dim pt_coord_y As Double
        Dim pt_section_start_coord_x As Double
        Dim pt_section_start_coord_y As Double

        Dim length_guideline As Double

        ' The length is rounded before it is halved, so every angle below is measured on the
        ' rounded length.
        length_guideline = GetLength(plan_guideline)
        length_guideline = Math.Round(length_guideline)


        Dim strplanradius As String
        strplanradius = txbPlanRadius.Text

        Dim strArray() As String
        Dim radius_entry As String
        Dim k As Integer

        ' VB Split on empty text returns one empty entry, so no_of_plans becomes 1 and CDbl then
        ' throws on that entry.
        strArray = Split(strplanradius, ",")

        Dim counter As Integer = 0
        For Each radius_entry In strArray
            counter = counter + 1
        Next

        no_of_plans = counter
        ' radius_plan is used 1-based; index 0 stays unused.
        ReDim radius_plan(no_of_plans)

        'get the radius values
        counter = 1
        For Each radius_entry In strArray

            ' Any entry that is not numeric makes CDbl throw an InvalidCastException before any
            ' output is written.
            radius_plan(counter) = CDbl(radius_entry)
            counter = counter + 1
        Next

        ' The point index runs 0..max_plan, so no tendon may have more than max_plan points.
        ReDim tendon_coord_to_excel_plan_new(no_of_plans, section_count_vert, tendon_count, max_plan, 2)
        If plan_both_side = True Then
            ReDim tendon_coord_to_excel_plan_opposite(no_of_plans, section_count_vert, tendon_count, max_plan, 2)
        End If
        ' Layout is (plan, end 1 or 2, coordinate 1 = X or 2 = Y, section).
        ReDim plan_section_lines(no_of_plans, 2, 2, section_count_vert)

        For j = 1 To no_of_plans
            radius = radius_plan(j)
            ' A zero radius is replaced by a very large one, so that plan is drawn as an almost
            ' straight line instead of dividing by zero.
            If radius = 0 Then
                radius = 10 ^ 10
            End If

            ' The radius is multiplied by 1000 to bring it to the same units as the guideline
            ' stations.
            length_between_start_section_pt = radius * 1000

            If (length_between_start_section_pt <> 0) Then
                ' This is half the arc's subtended angle. For example, radius 100 gives R =
                ' 100000; with L = 20000 the half-angle is 10000 / 100000 = 0.1 rad.
                angle = (length_guideline / 2) / length_between_start_section_pt
            End If

            ' This is the arc start point relative to the centre. It must be computed before the
            ' loops, because they reuse angle. With the numbers above it is (9983.3, 99500.4).
            section_pt_extend_x = length_between_start_section_pt * Sin(angle)
            section_pt_extend_y = length_between_start_section_pt * Cos(angle)

            For i = 1 To section_count_vert
                perpendicular_distance_pt = tendon_coord_to_excel(i, 0, 0, 0)
                section_pt_offset_from_start = max_plan_offset
                ' This is the section's angle from the arc midpoint, so station 0 gives the full
                ' half-angle and station L/2 gives 0.
                angle = ((length_guideline / 2) - perpendicular_distance_pt) / length_between_start_section_pt

                distance_pt_from_guideline = length_between_start_section_pt + section_pt_offset_from_start
                pt_section_start_coord_x = (distance_pt_from_guideline) * Sin(angle)
                pt_section_start_coord_y = (distance_pt_from_guideline) * Cos(angle)

                ' Subtracting from the start point makes station 0 with zero offset map to (0, 0).
                ' With the example numbers, midpoint station 10000 maps to (9983.3, 499.6), and
                ' positive Y points away from the centre.
                pt_coord_x = section_pt_extend_x - pt_section_start_coord_x

                pt_coord_y = pt_section_start_coord_y - section_pt_extend_y

                ' The first end of the section line is placed max_plan_offset outward from the
                ' arc.
                plan_section_lines(j, 1, 1, i) = pt_coord_x
                plan_section_lines(j, 1, 2, i) = pt_coord_y

                perpendicular_distance_pt = tendon_coord_to_excel(i, 0, 0, 0)
                ' The second end is placed the same distance inward, so the section line straddles
                ' the guideline.
                section_pt_offset_from_start = -max_plan_offset
                angle = ((length_guideline / 2) - perpendicular_distance_pt) / length_between_start_section_pt

                distance_pt_from_guideline = length_between_start_section_pt + section_pt_offset_from_start
                pt_section_start_coord_x = (distance_pt_from_guideline) * Sin(angle)
                pt_section_start_coord_y = (distance_pt_from_guideline) * Cos(angle)

                pt_coord_x = section_pt_extend_x - pt_section_start_coord_x

                pt_coord_y = pt_section_start_coord_y - section_pt_extend_y

                plan_section_lines(j, 2, 1, i) = pt_coord_x
                plan_section_lines(j, 2, 2, i) = pt_coord_y


            Next

            For k = 1 To tendon_count

                ' Slot (0, k, 0, 0) holds tendon k's point count, which is copied into the plan's
                ' header slot and also bounds l.
                tendon_coord_to_excel_plan_new(j, 0, k, 0, 0) = tendon_coord_to_excel(0, k, 0, 0)

                For l = 1 To CInt(tendon_coord_to_excel(0, k, 0, 0))

                    For i = 1 To section_count_vert

                        ' A point whose offset and index-2 value are both zero is treated as empty
                        ' and skipped, leaving zeros in the output.
                        If (tendon_coord_to_excel(i, k, l, 1) <> 0 Or tendon_coord_to_excel(i, k, l, 2) <> 0) Then
                            perpendicular_distance_pt = tendon_coord_to_excel(i, 0, 0, 0)

                            ' The offset is negated for this side, so the opposite array below,
                            ' which keeps the sign, is its mirror across the guideline.
                            distance_pt_from_guideline = tendon_coord_to_excel(i, k, l, 1) * -1

                            pt_coord_y = tendon_coord_to_excel(i, k, l, 2)

                            angle = ((length_guideline / 2) - perpendicular_distance_pt) / length_between_start_section_pt

                            pt_section_start_coord_x = (length_between_start_section_pt + distance_pt_from_guideline) * Sin(angle)
                            pt_section_start_coord_y = (length_between_start_section_pt + distance_pt_from_guideline) * Cos(angle)

                            pt_coord_x = section_pt_extend_x - pt_section_start_coord_x

                            pt_coord_y = pt_section_start_coord_y - section_pt_extend_y

                            tendon_coord_to_excel_plan_new(j, i, k, l, 0) = pt_coord_x
                            tendon_coord_to_excel_plan_new(j, i, k, l, 1) = pt_coord_y
                            ' The index-2 value passes through unchanged; only X and Y depend on
                            ' the plan shape.
                            tendon_coord_to_excel_plan_new(j, i, k, l, 2) = tendon_coord_to_excel(i, k, l, 2)

                        End If
                    Next
                Next

                If (plan_both_side = True) Then

                    tendon_coord_to_excel_plan_opposite(j, 0, k, 0, 0) = tendon_coord_to_excel(0, k, 0, 0)

                    For l = 1 To CInt(tendon_coord_to_excel(0, k, 0, 0))

                        For i = 1 To section_count_vert

                            If (tendon_coord_to_excel(i, k, l, 1) <> 0 Or tendon_coord_to_excel(i, k, l, 2) <> 0) Then
                                perpendicular_distance_pt = tendon_coord_to_excel(i, 0, 0, 0)
                                ' The offset is used with its own sign here, the reverse of the
                                ' negation above.
                                distance_pt_from_guideline = tendon_coord_to_excel(i, k, l, 1)
                                pt_coord_y = tendon_coord_to_excel(i, k, l, 2)

                                angle = ((length_guideline / 2) - perpendicular_distance_pt) / length_between_start_section_pt

                                pt_section_start_coord_x = (length_between_start_section_pt + distance_pt_from_guideline) * Sin(angle)
                                pt_section_start_coord_y = (length_between_start_section_pt + distance_pt_from_guideline) * Cos(angle)

                                pt_coord_x = section_pt_extend_x - pt_section_start_coord_x

                                pt_coord_y = pt_section_start_coord_y - section_pt_extend_y

                                tendon_coord_to_excel_plan_opposite(j, i, k, l, 0) = pt_coord_x
                                tendon_coord_to_excel_plan_opposite(j, i, k, l, 1) = pt_coord_y
                                tendon_coord_to_excel_plan_opposite(j, i, k, l, 2) = tendon_coord_to_excel(i, k, l, 2)

                            End If

                        Next

                    Next

                End If


            Next

        Next


    End Sub

    ''' <summary>
    ''' Does the same job as the arc method, but walks each custom polyline to find a station's
    ''' position and perpendicular direction, and gives results relative to the polyline's start
    ''' point.
    ''' </summary>
    Public Sub cablecoordinate_custom_plan()

        Dim perpendicular_distance_pt As Double
        Dim distance_pt_from_guideline As Double

        Dim input_Point1 As Point3d
        Dim input_Point2 As Point3d
        Dim input_Point3 As Point3d

        Dim derp1 As Vector3d
        Dim derp3 As Vector3d

        Dim normal_vector As Vector3d
        Dim line_1 As Line
        Dim pt_section_start_coord_x As Double
        Dim pt_section_start_coord_y As Double
        Dim pt_section_end_coord_x As Double
        Dim pt_section_end_coord_y As Double

        ReDim tendon_coord_to_excel_custom_plan_new(no_of_custom_plans, section_count_vert, tendon_count, max_plan, 2)
        If plan_both_side = True Then
            ReDim tendon_coord_to_excel_custom_plan_opposite(no_of_custom_plans, section_count_vert, tendon_count, max_plan, 2)
        End If
        ReDim custom_plan_section_lines(no_of_custom_plans, 2, 2, section_count_vert)
        ' The start point at distance 0 serves as the origin for every coordinate stored for this
        ' plan.
        ReDim custom_start_point(no_of_custom_plans)

        For i = 1 To no_of_custom_plans

            Dim polyline_pt As Polyline = custom_plan_guideline_multiple(i)
            Dim line_ent As Line

            custom_start_point(i) = DirectCast(polyline_pt, Curve).GetPointAtDist(0)

            For j = 1 To section_count_vert

                distance_pt_from_guideline = max_plan_offset

                perpendicular_distance_pt = tendon_coord_to_excel(j, 0, 0, 0)


                ' The sampling at station ±0.1 requires each station to lie at least 0.1 inside
                ' both ends of the polyline.
                input_Point1 = DirectCast(polyline_pt, Curve).GetPointAtDist(perpendicular_distance_pt - 0.1)
                input_Point2 = DirectCast(polyline_pt, Curve).GetPointAtDist(perpendicular_distance_pt)
                input_Point3 = DirectCast(polyline_pt, Curve).GetPointAtDist(perpendicular_distance_pt + 0.1)

                derp1 = DirectCast(polyline_pt, Curve).GetFirstDerivative(input_Point1)
                derp3 = DirectCast(polyline_pt, Curve).GetFirstDerivative(input_Point3)

                ' Rotating each tangent a quarter turn about the polyline's normal gives a
                ' perpendicular direction that lies in the polyline's plane.
                derp1 = derp1.TransformBy(Matrix3d.Rotation(PI / 2, polyline_pt.Normal, Point3d.Origin))
                derp1 = derp1.GetNormal

                derp3 = derp3.TransformBy(Matrix3d.Rotation(PI / 2, polyline_pt.Normal, Point3d.Origin))
                derp3 = derp3.GetNormal

                ' Averaging the perpendiculars taken just before and just after the station gives
                ' a single direction where the polyline has a vertex with a tangent jump.
                normal_vector = derp1 + derp3
                normal_vector = normal_vector.GetNormal

                ' The Line is never added to a drawing. It only holds the two points at ±offset
                ' along the perpendicular, and only their X and Y are kept.
                line_ent = New Line(input_Point2 + ((normal_vector / normal_vector.Length) * distance_pt_from_guideline), input_Point2 - ((normal_vector / normal_vector.Length) * distance_pt_from_guideline))


                pt_section_start_coord_x = line_ent.StartPoint.X
                pt_section_start_coord_y = line_ent.StartPoint.Y
                pt_section_end_coord_x = line_ent.EndPoint.X
                pt_section_end_coord_y = line_ent.EndPoint.Y
                line_ent.Dispose()

                ' Section-line endpoints are stored relative to custom_start_point(i), using the
                ' same layout as plan_section_lines.
                custom_plan_section_lines(i, 1, 1, j) = pt_section_start_coord_x - custom_start_point(i).X
                custom_plan_section_lines(i, 1, 2, j) = pt_section_start_coord_y - custom_start_point(i).Y
                custom_plan_section_lines(i, 2, 1, j) = pt_section_end_coord_x - custom_start_point(i).X
                custom_plan_section_lines(i, 2, 2, j) = pt_section_end_coord_y - custom_start_point(i).Y

            Next

            ' The tendon loop reuses polyline_pt from this plan, so it must stay inside the
            ' per-plan loop.
            For k = 1 To tendon_count

                tendon_coord_to_excel_custom_plan_new(i, 0, k, 0, 0) = tendon_coord_to_excel(0, k, 0, 0)

                For l = 1 To CInt(tendon_coord_to_excel(0, k, 0, 0))

                    For j = 1 To section_count_vert

                        If (tendon_coord_to_excel(j, k, l, 1) <> 0 Or tendon_coord_to_excel(j, k, l, 2) <> 0) Then
                            perpendicular_distance_pt = tendon_coord_to_excel(j, 0, 0, 0)

                            ' Negating the offset makes the line's start point the normal side and
                            ' its end point the mirrored side, matching the arc method's sign
                            ' convention.
                            distance_pt_from_guideline = tendon_coord_to_excel(j, k, l, 1) * -1

                            input_Point1 = DirectCast(polyline_pt, Curve).GetPointAtDist(perpendicular_distance_pt - 0.1)
                            input_Point2 = DirectCast(polyline_pt, Curve).GetPointAtDist(perpendicular_distance_pt)
                            input_Point3 = DirectCast(polyline_pt, Curve).GetPointAtDist(perpendicular_distance_pt + 0.1)

                            derp1 = DirectCast(polyline_pt, Curve).GetFirstDerivative(input_Point1)
                            derp3 = DirectCast(polyline_pt, Curve).GetFirstDerivative(input_Point3)

                            derp1 = derp1.TransformBy(Matrix3d.Rotation(PI / 2, polyline_pt.Normal, Point3d.Origin))
                            derp1 = derp1.GetNormal

                            derp3 = derp3.TransformBy(Matrix3d.Rotation(PI / 2, polyline_pt.Normal, Point3d.Origin))
                            derp3 = derp3.GetNormal

                            normal_vector = derp1 + derp3
                            normal_vector = normal_vector.GetNormal

                            line_1 = New Line(input_Point2 + ((normal_vector / normal_vector.Length) * distance_pt_from_guideline), input_Point2 - ((normal_vector / normal_vector.Length) * distance_pt_from_guideline))

                            ' Both ends are kept: the start point feeds the normal array and the
                            ' end point feeds the opposite array.
                            pt_section_start_coord_x = line_1.StartPoint.X - custom_start_point(i).X
                            pt_section_start_coord_y = line_1.StartPoint.Y - custom_start_point(i).Y
                            pt_section_end_coord_x = line_1.EndPoint.X - custom_start_point(i).X
                            pt_section_end_coord_y = line_1.EndPoint.Y - custom_start_point(i).Y
                            line_1.Dispose()

                            tendon_coord_to_excel_custom_plan_new(i, j, k, l, 0) = pt_section_start_coord_x
                            tendon_coord_to_excel_custom_plan_new(i, j, k, l, 1) = pt_section_start_coord_y
                            tendon_coord_to_excel_custom_plan_new(i, j, k, l, 2) = tendon_coord_to_excel(j, k, l, 2)

                            If plan_both_side = True Then

                                ' Unlike the arc method, the opposite point count is written only
                                ' when the tendon has at least one non-empty point.
                                tendon_coord_to_excel_custom_plan_opposite(i, 0, k, 0, 0) = tendon_coord_to_excel(0, k, 0, 0)

                                tendon_coord_to_excel_custom_plan_opposite(i, j, k, l, 0) = pt_section_end_coord_x
                                tendon_coord_to_excel_custom_plan_opposite(i, j, k, l, 1) = pt_section_end_coord_y
                                tendon_coord_to_excel_custom_plan_opposite(i, j, k, l, 2) = tendon_coord_to_excel(j, k, l, 2)

                            End If

                        End If

                    Next
                Next
            Next

        Next


    End Sub

End Class
