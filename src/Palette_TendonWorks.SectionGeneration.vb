' Generates a cross-section drawing in model space for each requested section station. For each
' station it finds the vertical-profile and plan-profile curves cut there, places a reference
' block or a simple marker, and draws a circle and label at each tendon crossing. It also draws a
' three-column table of the plan and vertical offsets. A single SelectAll of the drawing feeds a
' first pass that pairs each section index with its two section curves and their reference points;
' later per-section and per-tendon transactions measure the crossings and write entities. The
' offsets are also stored in tendon_coord_to_excel, indexed by section, tendon, point and axis.
' Layout values come from My.Settings, while station counts, guidelines, tendon layers, radii and
' the insertion point come from class state that must be filled before the call.
Imports System.ComponentModel
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.ApplicationServices
Imports System.IO
Imports System.Management
Imports System.Text.RegularExpressions
Imports CAD_Assist_Common_Library

Partial Public Class Palette_TendonWorks
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Needs section_count_vert, section_x_vert, both guidelines and their layers, tendon_count,
    ''' tendon_layers, radius_tendons, point_insertion_point, offset_direction and offset_distance
    ''' set beforehand. Each abort sets error_occured and leaves early, and any sections already
    ''' committed stay in the drawing.
    ''' </summary>
    Public Sub start_section_generation()
        Dim x_offset_coordinates As Double = My.Settings.TWSet_CoordOffsetX
        Dim y_offset_coordinates As Double = My.Settings.TWSet_CoordOffsetY
        Dim text_tendon_cell_height As Double = My.Settings.TWSet_TextHeight
        Dim cell_dim_x As Double = My.Settings.TWSet_CellDimX
        ' Negated so the table grows downward: with a CellDimY setting of 5, row r's text centre
        ' sits at y_start_table + (r + 0.5) * -5, which is 2.5 below the top for the header and
        ' 7.5 below for the first tendon row.
        Dim cell_dim_y As Double = -1 * My.Settings.TWSet_CellDimY
        Dim table_text_layer As String = My.Settings.TWSet_TableTextLayer
        Dim table_line_layer As String = My.Settings.TWSet_TableLineLayer
        Dim x_offset_tendon_tag As Double = My.Settings.TWSet_TagOffsetX
        Dim y_offset_tendon_tag As Double = My.Settings.TWSet_TagOffsetY
        Dim tendon_tag_height As Double = My.Settings.TWSet_TagHeight

        Dim x_offset_tendon_pt_tag As Double = My.Settings.TWSet_TagTendonX
        Dim y_offset_tendon_pt_tag As Double = My.Settings.TWSet_TagTendonY
        Dim tendon_pt_tag_height As Double = My.Settings.TWSet_TagTendonHt
        Dim tendon_tag_rotation As Double = My.Settings.TWSet_TendonTagRotation
        Dim layer_tendon_tag As String = My.Settings.TWSet_TagLayer
        Dim section_layer As String = My.Settings.TWSet_BlockLayer
        Dim block_file_path As String = My.Settings.TWSet_BlockPath
        Dim section_layer_present As Boolean = False
        Dim layer_tendon_tag_present As Boolean = False
        Dim table_text_layer_present As Boolean = False
        Dim table_line_layer_present As Boolean = False
        ' A missing block file does not stop the run; the same Dir test later makes each section
        ' draw a small line-and-circle marker instead of the block.
        If Dir(block_file_path) = "" Then
            MsgBox("Unable to locate Section Reference Block. However, Reference point will be marked.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
        End If
        Dim i As Integer
        Dim j As Integer
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim dbCurr As Database = doc.Database
        Dim edCurr As Editor = doc.Editor
        'First identify 
        Dim sset As PromptSelectionResult
        ' The whole drawing is selected once and reused by every scan below, so entities this
        ' method creates later (markers, circles, text) never show up as candidate curves.
        sset = edCurr.SelectAll()
        Dim x_length As Double
        ' Index 0 stays empty; slots 1 to section_count_vert hold, per section, the curve cut on
        ' each profile and the point where the guideline crosses it.
        Dim vertical_section_curves_array(0 To section_count_vert) As Entity
        Dim plan_section_curves_array(0 To section_count_vert) As Entity
        Dim intersecting_point_vertical_section_curve(0 To section_count_vert) As Point3d
        Dim intersecting_point_plan_section_curve(0 To section_count_vert) As Point3d
        'Else we will find each section 
        Dim num_of_intersection As Integer
        ' This first transaction only reads: it checks the layers and finds the section curves,
        ' then commits without writing anything.
        Using tr As Transaction = dbCurr.TransactionManager.StartTransaction()
            Dim layer_table As LayerTable = CType(tr.GetObject(dbCurr.LayerTableId, OpenMode.ForRead), LayerTable)
            Dim LayerID As ObjectId
            Dim LayerTableRec As LayerTableRecord
            ' All four target layers must exist, because new entities are given these layer names
            ' directly.
            For Each LayerID In layer_table
                LayerTableRec = tr.GetObject(LayerID, OpenMode.ForRead)
                If LayerTableRec.Name = section_layer Then
                    section_layer_present = True
                End If
                If LayerTableRec.Name = layer_tendon_tag Then
                    layer_tendon_tag_present = True
                End If
                If LayerTableRec.Name = table_text_layer Then
                    table_text_layer_present = True
                End If
                If LayerTableRec.Name = table_line_layer Then
                    table_line_layer_present = True
                End If
            Next
            ' Each missing layer aborts the run before any entity is written, with a message
            ' naming that layer.
            If section_layer_present = False Then
                tr.Abort()
                error_occured = True
                MsgBox(section_layer + " - Layer not found. Please Check." + vbLf + "Aborting...", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If
            If layer_tendon_tag_present = False Then
                tr.Abort()
                error_occured = True
                MsgBox(layer_tendon_tag + " - Layer not found. Please Check." + vbLf + "Aborting...", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If
            If table_text_layer_present = False Then
                tr.Abort()
                error_occured = True
                MsgBox(table_text_layer + " - Layer not found. Please Check." + vbLf + "Aborting...", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If
            If table_line_layer_present = False Then
                tr.Abort()
                error_occured = True
                MsgBox(table_line_layer + " - Layer not found. Please Check." + vbLf + "Aborting...", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                Exit Sub
            End If

            Dim object_id() As ObjectId = sset.Value.GetObjectIds

            Try

                ' Every selected entity is tested for every section index; a later match for the
                ' same index replaces an earlier one, so the last match in selection order wins.
                For i = 1 To section_count_vert
                    'each section found, find the 2 curves, one on vertical, other on plan layer, intersecting it
                    Dim object_id_cur As ObjectId
                    For Each object_id_cur In object_id
                        Dim ent As Entity = tr.GetObject(object_id_cur, OpenMode.ForRead)
                        'Intersection Point 1
                        If ent.Layer = vertical_intersecting_line_layer Then
                            ' if it is a line or polyline on tendon layer
                            If ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then

                                ' The full runtime type name must equal Line or Polyline exactly,
                                ' so arcs, splines and 2D/3D polylines are ignored. Only a curve
                                ' crossed exactly once by the guideline is considered, and the
                                ' class-level intersecting_point read next must describe that
                                ' crossing.
                                num_of_intersection = Line_Intersect_general(vertical_guideline, ent)
                                If num_of_intersection = 1 Then
                                    'find length from start
                                    If My.Settings.TW_XCoorAlongVertical Then
                                        ' TW_XCoorAlongVertical chooses between measuring the
                                        ' station as an X-axis distance from the guideline start
                                        ' and as the distance along the guideline itself.
                                        x_length = GetLength_from_start_along_Xaxis(vertical_guideline, intersecting_point)
                                    Else
                                        x_length = GetLength_from_start(vertical_guideline, intersecting_point)
                                    End If
                                    ' The vertical-side curve is accepted when its measured
                                    ' station equals section_x_vert(i); its crossing point becomes
                                    ' the reference point for vertical offsets in this section.
                                    If x_length = section_x_vert(i) Then
                                        vertical_section_curves_array(i) = ent
                                        intersecting_point_vertical_section_curve(i) = intersecting_point
                                    End If
                                End If
                            End If
                        End If
                        'Intersection Point 2
                        If ent.Layer = plan_intersecting_line_layer Then
                            ' if it is a line or polyline on tendon layer
                            If ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                                ' The plan-side station is always measured along the plan
                                ' guideline, whatever TW_XCoorAlongVertical says.
                                num_of_intersection = Line_Intersect_general(plan_guideline, ent)
                                If num_of_intersection = 1 Then
                                    'find length from start
                                    x_length = GetLength_from_start(plan_guideline, intersecting_point)

                                    ' For example, with section_x_vert(i) = 2500 and a tolerance
                                    ' of 1, a crossing measured at 2500.4 matches and one at
                                    ' 2501.2 does not.
                                    If Math.Abs(x_length - section_x_vert(i)) < section_x_tolerance Then
                                        plan_section_curves_array(i) = ent
                                        intersecting_point_plan_section_curve(i) = intersecting_point
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
                ' Committing only ends the read; the found entities and points stay in the arrays
                ' for the per-tendon intersection passes.
                tr.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' Only AutoCAD runtime exceptions are caught here; other exception types leave the
                ' method, and the Using block disposes the transaction.
                edCurr.WriteMessage(ex.ToString())
                tr.Abort()
                error_occured = True
                Return
            End Try
        End Using

        ' tendon_coord_to_excel layout: (i,0,0,0) holds the station of section i, (0,j,0,0) the
        ' largest plan-point count seen for tendon j, and (i,j,n,1) and (i,j,n,2) the plan and
        ' vertical offsets of point n. The point index n must stay within max_plan. ReDim without
        ' Preserve clears data from an earlier run.
        ReDim tendon_coord_to_excel(0 To section_count_vert, 0 To tendon_count, 0 To max_plan, 0 To 2)
        ' Starts each tendon's maximum point count at zero, so the comparison further down can
        ' only raise it.
        For j = 1 To tendon_count
            tendon_coord_to_excel(0, j, 0, 0) = 0
        Next

        ' Each section runs separate transactions in order: marker and title, table header, one
        ' scan-and-draw pair per tendon, then the vertical table borders. Each commits on its own,
        ' so earlier output remains if a later step fails.
        For i = 1 To section_count_vert
            'copy the reference block at section location
            'Auto populate the vertical, plan co-ordinates on each tendon layer
            tendon_coord_to_excel(i, 0, 0, 0) = section_x_vert(i)
            edCurr.WriteMessage(vbLf)
            edCurr.WriteMessage("Generating Section No " & CStr(i) & " AT " & CStr(Math.Round(section_x_vert(i), 0)))

            Dim xpt_1, ypt_1, zpt_1 As Double
            'offset the insert point by each required block width
            Select Case offset_direction
                Case "X"
                    xpt_1 = point_insertion_point.X + (i - 1) * offset_distance
                    ypt_1 = point_insertion_point.Y
                    zpt_1 = point_insertion_point.Z
                Case "Y"
                    xpt_1 = point_insertion_point.X
                    ypt_1 = point_insertion_point.Y + (i - 1) * offset_distance
                    zpt_1 = point_insertion_point.Z
                Case "Z"
                    xpt_1 = point_insertion_point.X
                    ypt_1 = point_insertion_point.Y
                    zpt_1 = point_insertion_point.Z + (i - 1) * offset_distance
            End Select
            'on every first tag the section....and not on the other ones
            Dim xpt_section_tag, ypt_section_tag, zpt_section_tag As Double
            ' The title tag keeps the section's Z and is shifted only in X and Y by the tag
            ' offsets.
            xpt_section_tag = xpt_1 + x_offset_tendon_tag
            ypt_section_tag = ypt_1 + y_offset_tendon_tag
            zpt_section_tag = zpt_1

            ' Writing to the database from the palette needs the document locked, so each writing
            ' block takes its own lock.
            Using doclock As DocumentLock = doc.LockDocument
                Using tr As Transaction = dbCurr.TransactionManager.StartTransaction()

                    Try
                        Dim bt As BlockTable

                        bt = tr.GetObject(dbCurr.BlockTableId, OpenMode.ForRead)
                        Dim ms As BlockTableRecord
                        ms = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                        If Dir(block_file_path) = "" Then
                            ' The fallback marker is sized from offset_distance: with 1000, the
                            ' two arms are 50 long and the circle radius is 10.
                            Dim l As New Line(New Point3d(xpt_1, ypt_1, zpt_1), New Point3d(xpt_1 + Math.Abs(offset_distance) * 0.05, ypt_1, zpt_1))
                            l.SetDatabaseDefaults()
                            l.Layer = section_layer
                            ms.AppendEntity(l)
                            tr.AddNewlyCreatedDBObject(l, True)
                            Dim direction As Integer
                            ' The vertical arm points down when chbVertInverse is checked,
                            ' matching the negated vertical values shown in the table.
                            If chbVertInverse.Checked Then
                                direction = -1
                            Else
                                direction = 1
                            End If
                            l = New Line(New Point3d(xpt_1, ypt_1, zpt_1), New Point3d(xpt_1, ypt_1 + direction * Math.Abs(offset_distance) * 0.05, zpt_1))
                            l.SetDatabaseDefaults()
                            l.Layer = section_layer
                            ms.AppendEntity(l)
                            tr.AddNewlyCreatedDBObject(l, True)
                            Dim c As New Circle
                            c.SetDatabaseDefaults()
                            c.Center = New Point3d(xpt_1, ypt_1, zpt_1)
                            c.Radius = Math.Abs(offset_distance) * 0.01
                            c.Layer = section_layer
                            ms.AppendEntity(c)
                            tr.AddNewlyCreatedDBObject(c, True)
                        Else
                            ' The block drawing is read into a side database and inserted as a
                            ' block definition again for every section; the returned id then backs
                            ' a new BlockReference.
                            Using block_file_db As Database = New Database(False, True)
                                block_file_db.ReadDwgFile(block_file_path, System.IO.FileShare.Read, True, Nothing)
                                Dim block_name As String = SymbolUtilityServices.GetBlockNameFromInsertPathName(block_file_path)
                                Dim block_objid As ObjectId
                                ' The true argument leaves the side database unchanged by the
                                ' insert.
                                block_objid = dbCurr.Insert(block_name, block_file_db, True)
                                ' A failed insert leaves the section loop entirely. The
                                ' transaction is disposed without Commit, so nothing from this
                                ' section is kept and no later sections are generated.
                                If block_objid.IsNull Then
                                    edCurr.WriteMessage(vbLf & "Failed to insert block at Section Reference point.")
                                    Exit For
                                End If
                                ' The block reference goes into the current space, while the
                                ' marker, tags and table go into model space.
                                Dim btr As BlockTableRecord = _
                                CType(tr.GetObject(dbCurr.CurrentSpaceId, _
                                OpenMode.ForWrite), BlockTableRecord)
                                Dim pt3d1 As Point3d = New Point3d(xpt_1, ypt_1, zpt_1)
                                ' The reference's normal is taken from the current UCS axes, so
                                ' the block lies in the UCS plane at the section point.
                                Dim ucs As CoordinateSystem3d = New CoordinateSystem3d(pt3d1, dbCurr.Ucsxdir, dbCurr.Ucsydir)
                                Dim objBlockRef As BlockReference = New BlockReference(pt3d1, block_objid)
                                objBlockRef.Normal = ucs.Zaxis
                                objBlockRef.SetDatabaseDefaults()
                                objBlockRef.Layer = section_layer
                                btr.AppendEntity(objBlockRef)
                                tr.AddNewlyCreatedDBObject(objBlockRef, True)
                            End Using
                        End If
                        ' With middle-centre justification, AlignmentPoint rather than Position
                        ' decides where the text lands, so both are set to the same point.
                        Dim acDBText As DBText = New DBText()
                        acDBText.SetDatabaseDefaults()
                        acDBText.Position = New Point3d(xpt_section_tag, ypt_section_tag, zpt_section_tag)
                        acDBText.Height = tendon_tag_height
                        acDBText.HorizontalMode = TextHorizontalMode.TextCenter
                        acDBText.VerticalMode = TextVerticalMode.TextVerticalMid
                        acDBText.AlignmentPoint = New Point3d(xpt_section_tag, ypt_section_tag, zpt_section_tag)
                        ' The title shows the station rounded to a whole number; for example,
                        ' 2499.6 becomes "SECTION AT X=2500".
                        acDBText.TextString = "SECTION AT X=" & CStr(Math.Round(section_x_vert(i), 0))
                        acDBText.Layer = layer_tendon_tag
                        ms.AppendEntity(acDBText)
                        tr.AddNewlyCreatedDBObject(acDBText, True)
                        tr.Commit()
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        edCurr.WriteMessage(ex.ToString())
                        tr.Abort()
                        error_occured = True
                        MsgBox(ex.ToString)
                        ' An error here ends the section loop instead of the Sub, so the method
                        ' just finishes after the loop.
                        Exit For
                    End Try
                End Using
            End Using
            'Below the table from the last section generate
            Dim count_of_tendon As Integer = 0
            Dim x_start_table, y_start_table, z_start_table As Double
            ' The table's top-left corner is the section point shifted by the coordinate offsets.
            x_start_table = xpt_1 + x_offset_coordinates
            y_start_table = ypt_1 + y_offset_coordinates
            z_start_table = zpt_1
            Using doclock As DocumentLock = doc.LockDocument

                Using tr As Transaction = dbCurr.TransactionManager.StartTransaction()
                    Dim bt As BlockTable
                    bt = tr.GetObject(dbCurr.BlockTableId, OpenMode.ForRead)
                    Dim ms As BlockTableRecord
                    ms = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    Dim acDBText As DBText

                    ' In the header row, column k (0, 1, 2) has its text centred at x_start_table
                    ' + (k + 0.5) * cell_dim_x, half a row below the top.
                    acDBText = New DBText()
                    acDBText.SetDatabaseDefaults()
                    acDBText.Position = New Point3d(x_start_table + cell_dim_x * 0.5, y_start_table + 0.5 * cell_dim_y, z_start_table)
                    acDBText.Height = text_tendon_cell_height
                    acDBText.HorizontalMode = TextHorizontalMode.TextCenter
                    acDBText.VerticalMode = TextVerticalMode.TextVerticalMid
                    acDBText.AlignmentPoint = New Point3d(x_start_table + cell_dim_x * 0.5, y_start_table + 0.5 * cell_dim_y, z_start_table)
                    acDBText.TextString = "TENDON"
                    acDBText.Layer = table_text_layer
                    ms.AppendEntity(acDBText)
                    tr.AddNewlyCreatedDBObject(acDBText, True)


                    acDBText = New DBText()
                    acDBText.SetDatabaseDefaults()
                    acDBText.Position = New Point3d(x_start_table + cell_dim_x * 1.5, y_start_table + 0.5 * cell_dim_y, z_start_table)
                    acDBText.Height = text_tendon_cell_height
                    acDBText.HorizontalMode = TextHorizontalMode.TextCenter
                    acDBText.VerticalMode = TextVerticalMode.TextVerticalMid
                    acDBText.AlignmentPoint = New Point3d(x_start_table + cell_dim_x * 1.5, y_start_table + 0.5 * cell_dim_y, z_start_table)
                    acDBText.TextString = "Y"
                    acDBText.Layer = table_text_layer
                    ms.AppendEntity(acDBText)
                    tr.AddNewlyCreatedDBObject(acDBText, True)

                    acDBText = New DBText()
                    acDBText.SetDatabaseDefaults()
                    acDBText.Position = New Point3d(x_start_table + cell_dim_x * 2.5, y_start_table + 0.5 * cell_dim_y, z_start_table)
                    acDBText.Height = text_tendon_cell_height
                    acDBText.HorizontalMode = TextHorizontalMode.TextCenter
                    acDBText.VerticalMode = TextVerticalMode.TextVerticalMid
                    acDBText.AlignmentPoint = New Point3d(x_start_table + cell_dim_x * 2.5, y_start_table + 0.5 * cell_dim_y, z_start_table)
                    acDBText.TextString = "Z"
                    acDBText.Layer = table_text_layer
                    ms.AppendEntity(acDBText)
                    tr.AddNewlyCreatedDBObject(acDBText, True)

                    Dim acLine As Line
                    ' The top border and the line under the header span all three columns; the
                    ' line under each data row is added as that row is written.
                    acLine = New Line(New Point3d(x_start_table, y_start_table, z_start_table), New Point3d(x_start_table + cell_dim_x * 3, y_start_table, z_start_table))
                    acLine.SetDatabaseDefaults()
                    acLine.Layer = table_line_layer
                    ms.AppendEntity(acLine)
                    tr.AddNewlyCreatedDBObject(acLine, True)

                    acLine = New Line(New Point3d(x_start_table, y_start_table + cell_dim_y, z_start_table), New Point3d(x_start_table + cell_dim_x * 3, y_start_table + cell_dim_y, z_start_table))
                    acLine.SetDatabaseDefaults()
                    acLine.Layer = table_line_layer
                    ms.AppendEntity(acLine)
                    tr.AddNewlyCreatedDBObject(acLine, True)
                    tr.Commit()
                End Using
            End Using
            'lets find out the how many tendon as and 
            For j = 1 To tendon_count
                ' Fixed buffers for this tendon's signed distances. Filling starts at index 1, so
                ' at most 1000 crossings per profile fit.
                Dim final_sort_vert(0 To 1000) As Double
                Dim final_sort_plan(0 To 1000) As Double
                Dim count_vert As Integer = 0
                Dim count_plan As Integer = 0
                'find the circles for each tendin on the section
                Using tr As Transaction = dbCurr.TransactionManager.StartTransaction()
                    ' Same selection as the first pass; only Line or Polyline entities on this
                    ' tendon's layer are tested against the section's two curves.
                    Dim object_id() As ObjectId = sset.Value.GetObjectIds

                    Try
                        For Each object_id_cur In object_id
                            Dim ent As Entity = tr.GetObject(object_id_cur, OpenMode.ForRead)
                            If ent.Layer = tendon_layers(j) Then
                                ' if it is a line or polyline on tendon layer
                                If ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or ent.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                                    ' Each single crossing with the vertical section curve gives a
                                    ' distance measured from the section's reference point on that
                                    ' curve.
                                    num_of_intersection = Line_Intersect_general(vertical_section_curves_array(i), ent)
                                    If num_of_intersection = 1 Then
                                        'Count and store the length
                                        count_vert = count_vert + 1
                                        ' The sign is then forced from Y: a crossing below the
                                        ' reference point ends negative and one above ends
                                        ' positive, so a length of 120 at a lower Y becomes -120.
                                        final_sort_vert(count_vert) = GetLength_after_intersection(vertical_section_curves_array(i), intersecting_point, intersecting_point_vertical_section_curve(i))
                                        'capture the numbers with -ve or +V
                                        If (intersecting_point.Y < intersecting_point_vertical_section_curve(i).Y And final_sort_vert(count_vert) > 0) Then
                                            final_sort_vert(count_vert) = final_sort_vert(count_vert) * -1
                                        ElseIf (intersecting_point.Y > intersecting_point_vertical_section_curve(i).Y And final_sort_vert(count_vert) < 0) Then
                                            final_sort_vert(count_vert) = final_sort_vert(count_vert) * -1
                                        End If
                                    End If

                                    ' The same tendon entity is also cut with the plan section
                                    ' curve; vertical and plan counts are kept separately and need
                                    ' not match.
                                    num_of_intersection = Line_Intersect_general(plan_section_curves_array(i), ent)
                                    If num_of_intersection = 1 Then
                                        count_plan = count_plan + 1
                                        ' When chbWebControl is checked, the Y test is skipped and
                                        ' every plan value in this section keeps only its
                                        ' magnitude, with the sign chosen by chbPlusPlan.
                                        final_sort_plan(count_plan) = GetLength_after_intersection(plan_section_curves_array(i), intersecting_point, intersecting_point_plan_section_curve(i))
                                        ' Exceptional case to control the sign of the plan coordinates
                                        'On the web plane change
                                        If chbWebControl.Checked Then
                                            'Here online section changes
                                            'Top chord is +Y for plan and -Z for vertical
                                            'Bottom chord is -Y for plan and +Z for veritcal
                                            'Top chord is in green layers and bottom chord is in Red/Purple layers

                                            If chbPlusPlan.Checked Then
                                                final_sort_plan(count_plan) = Math.Abs(final_sort_plan(count_plan))
                                            Else
                                                final_sort_plan(count_plan) = -1 * Math.Abs(final_sort_plan(count_plan))
                                            End If
                                        Else
                                            ' The default plan rule is the opposite of the
                                            ' vertical one: a crossing below the plan reference
                                            ' point ends positive and one above ends negative, so
                                            ' 80 at a higher Y becomes -80.
                                            If (intersecting_point.Y < intersecting_point_plan_section_curve(i).Y And final_sort_plan(count_plan) < 0) Then
                                                final_sort_plan(count_plan) = final_sort_plan(count_plan) * -1
                                            ElseIf (intersecting_point.Y > intersecting_point_plan_section_curve(i).Y And final_sort_plan(count_plan) > 0) Then
                                                final_sort_plan(count_plan) = final_sort_plan(count_plan) * -1
                                            End If
                                        End If

                                    End If
                                End If

                            End If

                        Next
                        ' Commit closes the scan; nothing here was opened for write.
                        tr.Commit()
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        edCurr.WriteMessage(ex.ToString())
                        tr.Abort()
                        error_occured = True
                        MsgBox(ex.ToString)
                        Exit Sub
                    End Try
                End Using

                Using doclock As DocumentLock = doc.LockDocument
                    Using tr As Transaction = dbCurr.TransactionManager.StartTransaction()
                        'Insert the circles and text 1st layer
                        Dim bt As BlockTable
                        bt = tr.GetObject(dbCurr.BlockTableId, OpenMode.ForRead)
                        Dim ms As BlockTableRecord
                        ms = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        Try
                            ' A tendon cut on only one profile gets a warning and draws nothing. A
                            ' tendon cut on neither profile is skipped without a message.
                            If (count_vert = 0 And count_plan <> 0) Or (count_vert <> 0 And count_plan = 0) Then
                                MsgBox("Unable to find an intersection point for Tendon " & tendon_layers(j) & " in either Vertical or Plan profile at Section X = " & CStr(Math.Round(section_x_vert(i), 0)) & vbLf & "Please Check." & vbLf & "However, Continuing...", MsgBoxStyle.Exclamation, CA_Common_Functions.CADAssist_name)

                            End If

                            If count_vert <> 0 And count_plan <> 0 Then
                                ' Keeps the highest plan-point count across sections; for example,
                                ' 2 at section 1 and 3 at section 2 leaves 3.
                                If tendon_coord_to_excel(0, j, 0, 0) <= count_plan Then
                                    tendon_coord_to_excel(0, j, 0, 0) = count_plan
                                End If
                                ' Every vertical crossing is paired with every plan crossing, so 1
                                ' vertical and 2 plan crossings give two circles and two table
                                ' rows.
                                For k = 1 To count_vert
                                    For n = 1 To count_plan
                                        Dim acCirc As Circle = New Circle()
                                        acCirc.SetDatabaseDefaults()
                                        Dim xpt_2, ypt_2, zpt_2 As Double
                                        Dim tendon_point_no As Integer
                                        ' The plan offset maps to drawing X and the vertical
                                        ' offset to drawing Y, relative to the section point;
                                        ' chbVertInverse does not move the circle.
                                        xpt_2 = xpt_1 + final_sort_plan(n)
                                        ypt_2 = ypt_1 + final_sort_vert(k)
                                        zpt_2 = zpt_1
                                        tendon_point_no = n
                                        tendon_coord_to_excel(i, j, tendon_point_no, 1) = final_sort_plan(n)
                                        tendon_coord_to_excel(i, j, tendon_point_no, 2) = final_sort_vert(k)
                                        acCirc.Center = New Point3d(xpt_2, ypt_2, zpt_2)
                                        acCirc.Radius = radius_tendons(j)
                                        acCirc.Layer = tendon_layers(j)
                                        ms.AppendEntity(acCirc)
                                        tr.AddNewlyCreatedDBObject(acCirc, True)
                                        Dim acDBText As DBText = New DBText()
                                        acDBText.SetDatabaseDefaults()
                                        acDBText.Position = New Point3d(xpt_2 + x_offset_tendon_pt_tag, ypt_2 + y_offset_tendon_pt_tag, zpt_2)
                                        acDBText.Height = tendon_pt_tag_height
                                        ' The first plan point is labelled with the bare layer
                                        ' name and later ones add an index, so the third point on
                                        ' layer T5 reads "T5_2".
                                        If n = 1 Then
                                            acDBText.TextString = tendon_layers(j)
                                        Else
                                            acDBText.TextString = tendon_layers(j) & "_" & CStr(n - 1)
                                        End If
                                        acDBText.Layer = layer_tendon_tag
                                        ms.AppendEntity(acDBText)
                                        tr.AddNewlyCreatedDBObject(acDBText, True)
                                        ' The row counter goes up before the table cells are
                                        ' placed, so this row's centre is (count_of_tendon + 0.5)
                                        ' cell heights below the top, one row under the header.
                                        count_of_tendon = count_of_tendon + 1
                                        acDBText = New DBText()
                                        acDBText.SetDatabaseDefaults()
                                        acDBText.Position = New Point3d(x_start_table + cell_dim_x * 0.5, y_start_table + (count_of_tendon + 0.5) * cell_dim_y, z_start_table)
                                        acDBText.Height = text_tendon_cell_height
                                        If n = 1 Then
                                            acDBText.TextString = tendon_layers(j)
                                        Else
                                            acDBText.TextString = tendon_layers(j) & "_" & CStr(n - 1)
                                        End If
                                        acDBText.HorizontalMode = TextHorizontalMode.TextCenter
                                        acDBText.VerticalMode = TextVerticalMode.TextVerticalMid
                                        acDBText.AlignmentPoint = New Point3d(x_start_table + cell_dim_x * 0.5, y_start_table + (count_of_tendon + 0.5) * cell_dim_y, z_start_table)

                                        acDBText.Layer = table_text_layer
                                        ms.AppendEntity(acDBText)
                                        tr.AddNewlyCreatedDBObject(acDBText, True)

                                        acDBText = New DBText()
                                        acDBText.SetDatabaseDefaults()
                                        ' The two value cells set only vertical centring and keep
                                        ' the default left alignment, so their text starts at the
                                        ' column's left edge, unlike the centred header.
                                        acDBText.Position = New Point3d(x_start_table + cell_dim_x * 1.0, y_start_table + (count_of_tendon + 0.5) * cell_dim_y, z_start_table)
                                        acDBText.Height = text_tendon_cell_height
                                        acDBText.VerticalMode = TextVerticalMode.TextVerticalMid
                                        acDBText.AlignmentPoint = New Point3d(x_start_table + cell_dim_x * 1.0, y_start_table + (count_of_tendon + 0.5) * cell_dim_y, z_start_table)
                                        acDBText.TextString = CStr(Math.Round(final_sort_plan(n), 0))
                                        acDBText.Layer = table_text_layer
                                        ms.AppendEntity(acDBText)
                                        tr.AddNewlyCreatedDBObject(acDBText, True)

                                        acDBText = New DBText()
                                        acDBText.SetDatabaseDefaults()
                                        acDBText.Position = New Point3d(x_start_table + cell_dim_x * 2.0, y_start_table + (count_of_tendon + 0.5) * cell_dim_y, z_start_table)
                                        acDBText.Height = text_tendon_cell_height
                                        acDBText.VerticalMode = TextVerticalMode.TextVerticalMid
                                        acDBText.AlignmentPoint = New Point3d(x_start_table + cell_dim_x * 2.0, y_start_table + (count_of_tendon + 0.5) * cell_dim_y, z_start_table)
                                        ' With chbVertInverse checked, only the displayed vertical
                                        ' value is negated; the stored tendon_coord_to_excel value
                                        ' keeps the computed sign.
                                        If chbVertInverse.Checked Then
                                            acDBText.TextString = CStr(-1 * Math.Round(final_sort_vert(k)))
                                        Else
                                            acDBText.TextString = CStr(Math.Round(final_sort_vert(k)))
                                        End If
                                        acDBText.Layer = table_text_layer
                                        ms.AppendEntity(acDBText)
                                        tr.AddNewlyCreatedDBObject(acDBText, True)


                                        Dim acLine As Line
                                        ' Draws the line under this row, (count_of_tendon + 1)
                                        ' cell heights below the top.
                                        acLine = New Line(New Point3d(x_start_table, y_start_table + (count_of_tendon + 1) * cell_dim_y, z_start_table), New Point3d(x_start_table + cell_dim_x * 3, y_start_table + (count_of_tendon + 1) * cell_dim_y, z_start_table))
                                        acLine.SetDatabaseDefaults()
                                        acLine.Layer = table_line_layer
                                        ms.AppendEntity(acLine)
                                        tr.AddNewlyCreatedDBObject(acLine, True)
                                    Next
                                Next

                            End If
                            ' Commit runs even when no circles were drawn, in which case the
                            ' transaction adds nothing.
                            tr.Commit()

                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            edCurr.WriteMessage(ex.ToString())
                            tr.Abort()
                            error_occured = True
                            MsgBox(ex.ToString)
                            Exit Sub
                        End Try
                    End Using
                End Using
            Next
            Using doclock As DocumentLock = doc.LockDocument
                Using tr As Transaction = dbCurr.TransactionManager.StartTransaction()
                    Dim bt As BlockTable
                    bt = tr.GetObject(dbCurr.BlockTableId, OpenMode.ForRead)

                    Dim ms As BlockTableRecord
                    ms = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    Dim acLine As Line
                    acLine = New Line(New Point3d(x_start_table, y_start_table, z_start_table), New Point3d(x_start_table, y_start_table + (count_of_tendon + 1) * cell_dim_y, z_start_table))
                    acLine.SetDatabaseDefaults()
                    acLine.Layer = table_line_layer
                    ms.AppendEntity(acLine)
                    tr.AddNewlyCreatedDBObject(acLine, True)

                    acLine = New Line(New Point3d(x_start_table + cell_dim_x, y_start_table, z_start_table), New Point3d(x_start_table + cell_dim_x, y_start_table + (count_of_tendon + 1) * cell_dim_y, z_start_table))
                    acLine.SetDatabaseDefaults()
                    acLine.Layer = table_line_layer
                    ms.AppendEntity(acLine)
                    tr.AddNewlyCreatedDBObject(acLine, True)


                    acLine = New Line(New Point3d(x_start_table + 2 * cell_dim_x, y_start_table, z_start_table), New Point3d(x_start_table + 2 * cell_dim_x, y_start_table + (count_of_tendon + 1) * cell_dim_y, z_start_table))
                    acLine.SetDatabaseDefaults()
                    acLine.Layer = table_line_layer
                    ms.AppendEntity(acLine)
                    tr.AddNewlyCreatedDBObject(acLine, True)

                    acLine = New Line(New Point3d(x_start_table + 3 * cell_dim_x, y_start_table, z_start_table), New Point3d(x_start_table + 3 * cell_dim_x, y_start_table + (count_of_tendon + 1) * cell_dim_y, z_start_table))
                    acLine.SetDatabaseDefaults()
                    acLine.Layer = table_line_layer
                    ms.AppendEntity(acLine)
                    tr.AddNewlyCreatedDBObject(acLine, True)

                    tr.Commit()
                End Using
            End Using
            ' Refreshes the screen after each section so progress shows while the loop continues.
            edCurr.UpdateScreen()
        Next
    End Sub

End Class
