' Builds tendon cross-sections in the active AutoCAD drawing. For each section station it finds
' the vertical and plan cutting lines that cross the guidelines at that station. It then
' intersects every tendon entity with those cutters and draws circles, tags and a coordinate table
' around an offset reference point. The measured offsets are kept in tendon_coord_to_excel, which
' the optional plan-profile and custom-profile stages read after the last section. Work runs in a
' fixed order: layer checks, cutter search, then per section a marker, a table header, per-tendon
' points and rows, and the closing grid lines. Any AutoCAD runtime failure writes its message,
' sets error_occured and leaves the method.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports CAD_Assist_Common_Library

Partial Public Class PT_Works
    Inherits Form


    ''' <summary>
    ''' Expects the class fields read here to be set before the call: section_count_vert,
    ''' section_x_vert, tendon_count, tendon_layers, radius_tendons, the guideline entities, the
    ''' layer names and the offset values. Each stage opens its own transaction. A stage that fails
    ''' or returns early sets error_occured to True, but entities committed by earlier stages stay
    ''' in the drawing.
    ''' </summary>
    Public Sub start_section_generation()

        ' Starts below any possible absolute offset, so the first drawn tendon point replaces it
        ' through Math.Max; after the last section 3000 is added to the final maximum.
        max_plan_offset = -100

        ' Flag for the error log: 0 means the log file has not been created in this run, 1 means
        ' it is open in debut and is closed at the end.
        start_count = 0
        ' Late-bound COM objects: fs becomes a Scripting.FileSystemObject and debut the text
        ' stream it creates, so calls on them are resolved at run time.
        Dim fs, debut As Object


        ' Table and tag layout values are read from My.Settings on every call, so a changed
        ' setting applies on the next run.
        Dim table_X_coor_offset = My.Settings.TWSet_CoordOffsetX
        Dim tabe_Y_coor_offset = My.Settings.TWSet_CoordOffsetY
        Dim text_height = My.Settings.TWSet_TextHeight
        Dim cell_distance_X = My.Settings.TWSet_CellDimX
        ' Negated so that adding multiples of it moves rows downward: with a setting of 500, the
        ' top edge of row n sits at table_y + n × (−500).
        Dim cell_distance_Y = -1 * My.Settings.TWSet_CellDimY

        Dim default_table_text_layer = My.Settings.TWSet_TableTextLayer
        Dim default_table_line_layer = My.Settings.TWSet_TableLineLayer

        Dim tag_X_offset = My.Settings.TWSet_TagOffsetX
        Dim tag_Y_offset = My.Settings.TWSet_TagOffsetY
        Dim tag_text_height = My.Settings.TWSet_TagHeight

        Dim tendon_tag_offset_from_tendon_X = My.Settings.TWSet_TagTendonX
        Dim tendon_tag_offset_from_tendon_y = My.Settings.TWSet_TagTendonY
        Dim tendon_tag_text_height = My.Settings.TWSet_TagTendonHt
        ' Treated as an angle that is later multiplied by π and divided by 360 before being used
        ' as a rotation in radians.
        Dim tendon_tag_inclination = My.Settings.TWSet_TendonTagRotation

        Dim tendon_tag_layer = My.Settings.TWSet_TagLayer
        Dim block_layer As String = My.Settings.TWSet_BlockLayer
        ' Path of a drawing file whose contents are inserted as the section reference block; when
        ' the file is missing, a simple line-and-circle marker is drawn instead.
        Dim block_path As String = My.Settings.TWSet_BlockPath


        ' Set while scanning the layer table; all four must end up True or the method stops before
        ' drawing anything.
        Dim section_block_layer_present = False
        Dim tag_layer_present = False
        Dim default_table_text_layer_present = False
        Dim default_table_line_layer_present = False

        ' Dir returns an empty string when no file matches the path, so this only warns; the same
        ' test is repeated for each section to choose between the block and the drawn marker.
        If Dir(block_path) = "" Then
            MsgBox("Unable to locate Section Reference Block. However, Reference point will be marked.",
                   vbInformation, CADAssist_name)
        End If

        ' The active document supplies the database that all transactions below work on and the
        ' editor used for command-line messages.
        Dim acdoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim acdb As Database = acdoc.Database
        Dim acedt As Editor = acdoc.Editor
        ' Every entity in the drawing is selected once. Both the cutter search and each tendon
        ' scan reuse this same set of ObjectIds, so entities created during the run are never
        ' scanned.
        Dim promptSelResult As PromptSelectionResult = acedt.SelectAll()
        ' k is shared with later loops, which use it both as a count read from
        ' tendon_coord_to_excel and as a loop variable.
        Dim section_count, tendon, k, result_value As Integer
        Dim length As Double
        ' Per-tendon buffers of signed distances: result_length holds vertical-profile distances
        ' and result_length_opp holds plan distances, both filled from index 1.
        Dim result_length(), result_length_opp() As Double
        ' Whole-unit shifts between successive plan drawings, taken from the plan offset setting.
        Dim x_offset, y_offset As Integer
        Dim central_angle As Double

        ' Index 0 of these four arrays is unused. Slot n holds the cutting entity found for
        ' section n in the vertical or plan view, and the point where it meets the guideline,
        ' which later serves as that section's reference point. A slot stays Nothing, or at the
        ' origin, when no cutter matched.
        Dim section_entity_vert(0 To section_count_vert) As Entity
        Dim section_entity_plan(0 To section_count_vert) As Entity
        Dim section_insp_vert(0 To section_count_vert) As Point3d
        Dim section_insp_plan(0 To section_count_vert) As Point3d


            ' Read-only pass: checks the required layers and locates the cutters for every section
            ' before anything is drawn.
            Using trans As Transaction = acdb.TransactionManager.StartTransaction()
                Dim lt As LayerTable = CType(trans.GetObject(acdb.LayerTableId, OpenMode.ForRead), LayerTable)

                ' Layer names are compared with the settings by plain string equality, so each
                ' setting must match a layer name in the drawing exactly.
                For Each l As ObjectId In lt
                    Dim ltr As LayerTableRecord = CType(trans.GetObject(l, OpenMode.ForRead), LayerTableRecord)

                    If ltr.Name = block_layer Then section_block_layer_present = True
                    If ltr.Name = tendon_tag_layer Then tag_layer_present = True
                    If ltr.Name = default_table_text_layer Then default_table_text_layer_present = True
                    If ltr.Name = default_table_line_layer Then default_table_line_layer_present = True

                Next

                ' Each missing layer aborts the transaction, marks the run as failed and returns.
                ' The checks run in this order, so only the first missing layer is reported.
                If section_block_layer_present = False Then
                    trans.Abort()
                    error_occured = True
                    MsgBox(block_layer & " - Layer not found. Please Check." & vbLf & "Aborting...", vbCritical,
                           CADAssist_name)
                    Exit Sub
                End If

                If tag_layer_present = False Then
                    trans.Abort()
                    error_occured = True
                    MsgBox(tendon_tag_layer & " - Layer not found. Please Check." & vbLf & "Aborting...", vbCritical,
                           CADAssist_name)
                    Exit Sub
                End If

                If default_table_text_layer_present = False Then
                    trans.Abort()
                    error_occured = True
                    MsgBox(default_table_text_layer & " - Layer not found. Please Check." & vbLf & "Aborting...",
                           vbCritical, CADAssist_name)
                    Exit Sub
                End If

                If default_table_line_layer_present = False Then
                    trans.Abort()
                    error_occured = True
                    MsgBox(default_table_line_layer & " - Layer not found. Please Check." & vbLf & "Aborting...",
                           vbCritical, CADAssist_name)
                    Exit Sub
                End If

                ' Ids of the whole selection as an array, walked once per section station.
                Dim objIds() As ObjectId = promptSelResult.Value.GetObjectIds()
                Try


                    ' For each section station every entity is visited. Matched entities are not
                    ' removed, so one line could serve several stations; where several lines match
                    ' one station, the last one visited wins.
                    For section_count = 1 To section_count_vert


                        For Each oId As ObjectId In objIds
                            Dim acEnt As Entity = CType(trans.GetObject(oId, OpenMode.ForRead), Entity)
                            ' Only lightweight Polyline and Line objects on the vertical
                            ' cutting-line layer are considered. They are matched by full type
                            ' name, so Polyline2d, Polyline3d, arcs and any other type are
                            ' skipped.
                            If acEnt.Layer = vertical_intersecting_line_layer Then
                                If acEnt.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or
                                   acEnt.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                                    ' A result of 1 is taken to mean the cutter crosses
                                    ' vertical_guideline; the code then reads the shared
                                    ' intersecting_point field as that crossing.
                                    result_value = Line_Intersect_general(vertical_guideline, acEnt)
                                    If result_value = 1 Then

                                        ' The station is measured either as an X distance from the
                                        ' guideline start or as a length along the guideline,
                                        ' depending on this setting.
                                        If My.Settings.TW_XCoorAlongVertical = True Then
                                            length = GetLength_from_start_along_Xaxis(vertical_guideline,
                                                                                      intersecting_point)
                                        Else
                                            length = GetLength_from_start(vertical_guideline, intersecting_point)
                                        End If

                                        ' The vertical cutter must give exactly the station value,
                                        ' with no tolerance, unlike the plan test below; a
                                        ' distance that differs by any amount does not select the
                                        ' cutter.
                                        If length = section_x_vert(section_count) Then
                                            section_entity_vert(section_count) = acEnt
                                            section_insp_vert(section_count) = intersecting_point
                                        End If

                                    End If
                                End If
                            End If

                            If acEnt.Layer = plan_intersecting_line_layer Then
                                If acEnt.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or
                                   acEnt.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then
                                    result_value = Line_Intersect_general(plan_guideline, acEnt)
                                    If result_value = 1 Then

                                        ' Plan stations are always measured along plan_guideline,
                                        ' whatever the X-axis setting is.
                                        length = GetLength_from_start(plan_guideline, intersecting_point)

                                        ' Accepts a plan cutter within section_x_tolerance of the
                                        ' station, with strict inequality: for a station of 12000
                                        ' and a tolerance of 5, lengths above 11995 and below
                                        ' 12005 match.
                                        If Math.Abs(length - section_x_vert(section_count)) < section_x_tolerance Then
                                            section_entity_plan(section_count) = acEnt
                                            section_insp_plan(section_count) = intersecting_point
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                    trans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' Only AutoCAD runtime exceptions are caught here; the error text goes to the
                    ' command line and the run stops with error_occured set.
                    acedt.WriteMessage(ex.ToString())
                    trans.Abort()
                    error_occured = True
                    Exit Sub

                End Try
            End Using

            ' ReDim without Preserve clears earlier results. (section, tendon, k, 1) holds the
            ' plan offset and (section, tendon, k, 2) the vertical offset of the k-th plan
            ' crossing. (0, tendon, 0, 0) holds the highest k seen for the tendon, and (section,
            ' 0, 0, 0) holds the station. The k dimension ends at max_plan, so no tendon may have
            ' more plan crossings than that at one section.
            ReDim tendon_coord_to_excel(0 To section_count_vert, 0 To tendon_count, 0 To max_plan, 0 To 2)

            ' Resets each tendon's crossing count; it only rises later, to the largest
            ' plan-crossing count found at any section.
            For tendon = 1 To tendon_count
                tendon_coord_to_excel(0, tendon, 0, 0) = 0
            Next

            For section_count = 1 To section_count_vert

                ' Stores this section's station in the otherwise unused tendon slot 0.
                tendon_coord_to_excel(section_count, 0, 0, 0) = section_x_vert(section_count)

                acedt.WriteMessage(vbLf)
                acedt.WriteMessage("Generating Section No " & section_count & " AT " &
                                   Math.Round(section_x_vert(section_count), 0))

                Dim section_count_X_coor, section_count_Y_coor, section_count_Z_coor As Double

                ' Sections are laid out in a row from point_insertion_point, spaced by
                ' offset_distance along the chosen axis: with insertion (0,0,0), direction "X" and
                ' an offset of 5000, section 3 gets X = 10000.
                Select Case offset_direction

                    Case "X"
                        section_count_X_coor = point_insertion_point.X + (section_count - 1) * offset_distance
                        section_count_Y_coor = point_insertion_point.Y
                        section_count_Z_coor = point_insertion_point.Z

                    Case "Y"
                        section_count_X_coor = point_insertion_point.X
                        section_count_Y_coor = point_insertion_point.Y + (section_count - 1) * offset_distance
                        section_count_Z_coor = point_insertion_point.Z


                    Case "Z"
                        section_count_X_coor = point_insertion_point.X
                        section_count_Y_coor = point_insertion_point.Y
                        section_count_Z_coor = point_insertion_point.Z + (section_count - 1) * offset_distance
                End Select

                Dim tag_X_coor, tag_Y_coor, tag_Z_coor As Double

                ' The section tag sits at a fixed X and Y offset from the reference point, on the
                ' same Z.
                tag_X_coor = section_count_X_coor + tag_X_offset
                tag_Y_coor = section_count_Y_coor + tag_Y_offset
                tag_Z_coor = section_count_Z_coor

                ' The document is locked before writing because the code runs from a form rather
                ' than inside a command. Each drawing stage commits separately, so a later failure
                ' leaves earlier sections in place.
                Using acLckDoc1 As DocumentLock = acdoc.LockDocument()
                    Using trans As Transaction = acdb.TransactionManager.StartTransaction()

                        Try

                            Dim acBlkTbl As BlockTable = CType(trans.GetObject(acdb.BlockTableId, OpenMode.ForRead),
                                                               BlockTable)
                            Dim acBlkTblRec As BlockTableRecord = CType(
                                trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite),
                                BlockTableRecord)

                            ' Without the block file a simple marker is drawn. It has a horizontal
                            ' and a vertical tick, each 5% of |offset_distance| long, plus a
                            ' circle with a radius of 1%; with an offset of 5000 the ticks are 250
                            ' long and the radius is 50.
                            If Dir(block_path) = "" Then

                                Dim x_axis As New Line(New Point3d(section_count_X_coor, section_count_Y_coor,
                                                                   section_count_Z_coor),
                                                       New Point3d(
                                                           section_count_X_coor + (Math.Abs(offset_distance) * 0.05),
                                                           section_count_Y_coor, section_count_Z_coor))
                                x_axis.SetDatabaseDefaults()
                                x_axis.Layer = block_layer
                                acBlkTblRec.AppendEntity(x_axis)
                                trans.AddNewlyCreatedDBObject(x_axis, True)

                                Dim vert_inverse As Integer

                                ' When the vertical axis is inverted, the vertical tick points
                                ' down instead of up; the same checkbox later flips the sign of
                                ' the tabulated vertical values.
                                If chbVertInverse.Checked = True Then
                                    vert_inverse = -1
                                Else
                                    vert_inverse = 1
                                End If

                                x_axis = New Line(
                                    New Point3d(section_count_X_coor, section_count_Y_coor, section_count_Z_coor),
                                    New Point3d(section_count_X_coor,
                                                section_count_Y_coor + (vert_inverse * Math.Abs(offset_distance) * 0.05),
                                                section_count_Z_coor))
                                x_axis.SetDatabaseDefaults()
                                x_axis.Layer = block_layer
                                acBlkTblRec.AppendEntity(x_axis)
                                trans.AddNewlyCreatedDBObject(x_axis, True)

                                Dim cir As New Circle
                                cir.SetDatabaseDefaults()
                                cir.Center = New Point3d(section_count_X_coor, section_count_Y_coor,
                                                         section_count_Z_coor)
                                cir.Radius = Math.Abs(offset_distance) * 0.01
                                cir.Layer = block_layer
                                acBlkTblRec.AppendEntity(cir)
                                trans.AddNewlyCreatedDBObject(cir, True)

                            Else

                                ' The block file is read into a separate in-memory database and
                                ' copied into the drawing as a block definition named after the
                                ' file. The Using block disposes that side database after each
                                ' section, so the file is read again for every section.
                                Using db As New Database(False, True)
                                    db.ReadDwgFile(block_path, IO.FileShare.Read, True, vbNullString)

                                    Dim blkName As String = SymbolUtilityServices.GetBlockNameFromInsertPathName(block_path)
                                    Dim objId As ObjectId = acdb.Insert(blkName, db, True)

                                    ' A null id means the insert failed. Exit Try then skips the
                                    ' tag text and Commit, so this section gets no reference block
                                    ' or tag, and the run carries on with the table.
                                    If objId.IsNull Then
                                        acedt.WriteMessage(vbLf & "Failed to insert block at Section Reference point.")
                                        Exit Try
                                    End If

                                    ' The reference is added to the current space, unlike the
                                    ' other entities, which go to model space; its normal follows
                                    ' the database UCS Z axis.
                                    Dim btr As BlockTableRecord =
                                        CType(trans.GetObject(acdb.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                                    Dim fromCS As New CoordinateSystem3d(New Point3d(section_count_X_coor,
                                                                                     section_count_Y_coor,
                                                                                     section_count_Z_coor),
                                                                         acdb.Ucsxdir, acdb.Ucsydir)
                                    Dim br As New BlockReference(New Point3d(section_count_X_coor, section_count_Y_coor,
                                                                             section_count_Z_coor), objId)
                                    br.Normal = fromCS.Zaxis
                                    br.SetDatabaseDefaults()
                                    br.Layer = block_layer
                                    btr.AppendEntity(br)
                                    trans.AddNewlyCreatedDBObject(br, True)
                                End Using

                            End If

                            ' The tag shows the station rounded to a whole number, for example
                            ' 12499.6 becomes "SECTION AT X=12500". Centred text needs
                            ' AlignmentPoint set to the same point as Position.
                            Dim section_tag As New DBText
                            section_tag.SetDatabaseDefaults()
                            section_tag.Position = New Point3d(tag_X_coor, tag_Y_coor, tag_Z_coor)
                            section_tag.Height = tag_text_height
                            section_tag.HorizontalMode = TextHorizontalMode.TextCenter
                            section_tag.VerticalMode = TextVerticalMode.TextVerticalMid
                            section_tag.AlignmentPoint = New Point3d(tag_X_coor, tag_Y_coor, tag_Z_coor)
                            section_tag.TextString = "SECTION AT X=" & Math.Round(section_x_vert(section_count), 0)
                            section_tag.Layer = tendon_tag_layer

                            acBlkTblRec.AppendEntity(section_tag)
                            trans.AddNewlyCreatedDBObject(section_tag, True)
                            ' Marker and tag for this section are committed together.
                            trans.Commit()
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            acedt.WriteMessage(ex.ToString())
                            trans.Abort()
                            error_occured = True
                            MsgBox(ex.ToString)
                            Exit Sub
                        End Try

                    End Using
                End Using

                ' Counts the table rows drawn for this section. It restarts at zero for each
                ' section and sets both the row positions and the final height of the vertical
                ' grid lines.
                Dim tendon_number_count As Integer = 0

                ' The table's top-left corner is offset from the section reference point by the
                ' table settings.
                Dim table_x_coordinate = section_count_X_coor + table_X_coor_offset
                Dim table_y_coordinate = section_count_Y_coor + tabe_Y_coor_offset
                Dim table_Z_coordinate = section_count_Z_coor


                Using acLckDoc1 As DocumentLock = acdoc.LockDocument()
                    Using trans As Transaction = acdb.TransactionManager.StartTransaction()
                        Dim acBlkTbl As BlockTable = CType(trans.GetObject(acdb.BlockTableId, OpenMode.ForRead),
                                                           BlockTable)
                        Dim acBlkTblRec As BlockTableRecord = CType(
                            trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

                        ' Header row: three labels centred in cells of width cell_distance_X, half
                        ' a row down from the corner. With a cell width of 1000 they sit 500, 1500
                        ' and 2500 to the right of the corner. The "Y" column later receives plan
                        ' offsets and the "Z" column vertical offsets.
                        Dim cable_table As New DBText
                        cable_table.SetDatabaseDefaults()
                        cable_table.Position = New Point3d(table_x_coordinate + (cell_distance_X * 0.5),
                                                           table_y_coordinate + (0.5 * cell_distance_Y),
                                                           table_Z_coordinate)
                        cable_table.Height = text_height
                        cable_table.HorizontalMode = TextHorizontalMode.TextCenter
                        cable_table.VerticalMode = TextVerticalMode.TextVerticalMid
                        cable_table.AlignmentPoint = New Point3d(table_x_coordinate + (cell_distance_X * 0.5),
                                                                 table_y_coordinate + (0.5 * cell_distance_Y),
                                                                 table_Z_coordinate)
                        cable_table.TextString = "TENDON"
                        cable_table.Layer = default_table_text_layer

                        acBlkTblRec.AppendEntity(cable_table)
                        trans.AddNewlyCreatedDBObject(cable_table, True)

                        cable_table = New DBText
                        cable_table.SetDatabaseDefaults()
                        cable_table.Position = New Point3d(table_x_coordinate + (cell_distance_X * 1.5),
                                                           table_y_coordinate + (0.5 * cell_distance_Y),
                                                           table_Z_coordinate)
                        cable_table.Height = text_height
                        cable_table.HorizontalMode = TextHorizontalMode.TextCenter
                        cable_table.VerticalMode = TextVerticalMode.TextVerticalMid
                        cable_table.AlignmentPoint = New Point3d(table_x_coordinate + (cell_distance_X * 1.5),
                                                                 table_y_coordinate + (0.5 * cell_distance_Y),
                                                                 table_Z_coordinate)
                        cable_table.TextString = "Y"
                        cable_table.Layer = default_table_text_layer

                        acBlkTblRec.AppendEntity(cable_table)
                        trans.AddNewlyCreatedDBObject(cable_table, True)

                        cable_table = New DBText
                        cable_table.SetDatabaseDefaults()
                        cable_table.Position = New Point3d(table_x_coordinate + (cell_distance_X * 2.5),
                                                           table_y_coordinate + (0.5 * cell_distance_Y),
                                                           table_Z_coordinate)
                        cable_table.Height = text_height
                        cable_table.HorizontalMode = TextHorizontalMode.TextCenter
                        cable_table.VerticalMode = TextVerticalMode.TextVerticalMid
                        cable_table.AlignmentPoint = New Point3d(table_x_coordinate + (cell_distance_X * 2.5),
                                                                 table_y_coordinate + (0.5 * cell_distance_Y),
                                                                 table_Z_coordinate)
                        cable_table.TextString = "Z"
                        cable_table.Layer = default_table_text_layer

                        acBlkTblRec.AppendEntity(cable_table)
                        trans.AddNewlyCreatedDBObject(cable_table, True)

                        ' Top and bottom borders of the header row, each three cells wide; the
                        ' vertical grid lines are drawn only after all rows are known.
                        Dim table_line As New Line(New Point3d(table_x_coordinate, table_y_coordinate, table_Z_coordinate),
                                                   New Point3d(table_x_coordinate + (cell_distance_X * 3),
                                                               table_y_coordinate, table_Z_coordinate))
                        table_line.SetDatabaseDefaults()
                        table_line.Layer = default_table_line_layer
                        acBlkTblRec.AppendEntity(table_line)
                        trans.AddNewlyCreatedDBObject(table_line, True)

                        table_line = New Line(
                            New Point3d(table_x_coordinate, table_y_coordinate + cell_distance_Y, table_Z_coordinate),
                            New Point3d(table_x_coordinate + (cell_distance_X * 3),
                                        table_y_coordinate + cell_distance_Y, table_Z_coordinate))
                        table_line.SetDatabaseDefaults()
                        table_line.Layer = default_table_line_layer
                        acBlkTblRec.AppendEntity(table_line)
                        trans.AddNewlyCreatedDBObject(table_line, True)

                        trans.Commit()
                    End Using
                End Using

                ' Each tendon gets two passes: a read pass that measures where its entities cross
                ' this section's cutters, then a drawing pass for points, tags and table rows.
                For tendon = 1 To tendon_count
                    ' Room for up to 1000 crossings per profile, with index 0 unused; the buffers
                    ' are recreated for each tendon, so no values carry over.
                    ReDim result_length(1000)
                    ReDim result_length_opp(1000)

                    ' These count the tendon entities that cross the vertical cutter and the plan
                    ' cutter at this section; each entity adds at most one to each count, since it
                    ' is intersected once per cutter.
                    Dim no_vertical_plan_count As Integer = 0
                    Dim no_horizontal_plan_count As Integer = 0

                    Using trans As Transaction = acdb.TransactionManager.StartTransaction()
                        Dim objIds() As ObjectId = promptSelResult.Value.GetObjectIds()
                        Try
                            For Each oId As ObjectId In objIds
                                Dim acEnt As Entity = CType(trans.GetObject(oId, OpenMode.ForRead), Entity)

                                ' Only entities on the tendon's own layer count, so each tendon
                                ' must lie on a separate layer listed in tendon_layers.
                                If acEnt.Layer = tendon_layers(tendon) Then

                                    If acEnt.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Polyline" Or
                                       acEnt.GetType.ToString = "Autodesk.AutoCAD.DatabaseServices.Line" Then

                                        ' Relies on this section's vertical cutter having been
                                        ' found in the read-only pass.
                                        result_value = Line_Intersect_general(section_entity_vert(section_count),
                                                                                  acEnt)

                                        If result_value = 1 Then

                                            no_vertical_plan_count = no_vertical_plan_count + 1

                                            ' Distance along the vertical cutter from the section
                                            ' reference point to the crossing.
                                            result_length(no_vertical_plan_count) = GetLength_after_intersection(
                                                section_entity_vert(section_count), intersecting_point,
                                                section_insp_vert(section_count))

                                            ' The sign is set from position: a crossing below the
                                            ' reference point becomes negative and one above
                                            ' becomes positive, so 150 measured for a point below
                                            ' gives −150. A crossing at exactly the reference
                                            ' height keeps its returned sign.
                                            If intersecting_point.Y < (section_insp_vert(section_count).Y) And
                                               result_length(no_vertical_plan_count) > 0 Then
                                                result_length(no_vertical_plan_count) = result_length(
                                                    no_vertical_plan_count) * -1
                                            ElseIf intersecting_point.Y > (section_insp_vert(section_count).Y) And
                                                   result_length(no_vertical_plan_count) < 0 Then
                                                result_length(no_vertical_plan_count) = result_length(
                                                    no_vertical_plan_count) * -1
                                            End If
                                        End If


                                        ' The same tendon entity is then tested against this
                                        ' section's plan cutter.
                                        result_value = Line_Intersect_general(section_entity_plan(section_count), acEnt)

                                        If result_value = 1 Then

                                            no_horizontal_plan_count = no_horizontal_plan_count + 1

                                            ' Distance along the plan cutter from its reference
                                            ' point to the crossing.
                                            result_length_opp(no_horizontal_plan_count) = GetLength_after_intersection(
                                                section_entity_plan(section_count), intersecting_point,
                                                section_insp_plan(section_count))

                                            ' With web control on, the plan sign ignores geometry
                                            ' and follows the plus-plan checkbox: always positive
                                            ' when it is checked, otherwise always negative.
                                            If chbWebControl.Checked = True Then

                                                If chbPlusPlan.Checked = True Then
                                                    result_length_opp(no_horizontal_plan_count) =
                                                        Math.Abs(result_length_opp(no_horizontal_plan_count))
                                                Else
                                                    result_length_opp(no_horizontal_plan_count) =
                                                        -1 * Math.Abs(result_length_opp(no_horizontal_plan_count))
                                                End If

                                            Else

                                                ' Without web control the plan sign is the reverse
                                                ' of the vertical rule: a crossing below the
                                                ' reference gets a positive value and one above gets
                                                ' a negative value, so −200 measured below becomes
                                                ' 200.
                                                If intersecting_point.Y < (section_insp_plan(section_count).Y) And
                                                   result_length_opp(no_horizontal_plan_count) < 0 Then
                                                    result_length_opp(no_horizontal_plan_count) =
                                                        result_length_opp(no_horizontal_plan_count) * -1
                                                ElseIf intersecting_point.Y > (section_insp_plan(section_count).Y) And
                                                       result_length_opp(no_horizontal_plan_count) > 0 Then
                                                    result_length_opp(no_horizontal_plan_count) =
                                                        result_length_opp(no_horizontal_plan_count) * -1
                                                End If

                                            End If

                                        End If

                                    End If

                                End If

                            Next

                            trans.Commit()
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            acedt.WriteMessage(ex.ToString())
                            trans.Abort()
                            error_occured = True
                            MsgBox(ex.ToString)
                            Exit Sub
                        End Try
                    End Using

                    ' Drawing pass for this tendon; the current UCS Z axis supplies the rotation
                    ' axis for the tendon tags.
                    Using acLckDoc1 As DocumentLock = acdoc.LockDocument()
                        Using trans As Transaction = acdb.TransactionManager.StartTransaction()
                            Dim myUCS = acdoc.Editor.CurrentUserCoordinateSystem
                            Dim myCs3d = myUCS.CoordinateSystem3d
                            Dim acBlkTbl As BlockTable = CType(trans.GetObject(acdb.BlockTableId, OpenMode.ForRead),
                                                               BlockTable)
                            Dim acBlkTblRec As BlockTableRecord =
                                    CType(trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite),
                                          BlockTableRecord)
                            Try

                                ' A tendon found in only one of the two profiles cannot be placed
                                ' in the section, so it is logged instead of drawn; a tendon found
                                ' in neither is skipped without a log line.
                                If (no_vertical_plan_count = 0 And no_horizontal_plan_count <> 0) Or
                                   (no_vertical_plan_count <> 0 And no_horizontal_plan_count = 0) Then

                                    ' The log file at CHEMIN is created, with its heading line,
                                    ' only for the first such tendon in a run.
                                    If start_count = 0 Then
                                        fs = CreateObject("Scripting.FileSystemObject") 'object to search file system
                                        debut = fs.CreateTextFile(CHEMIN)
                                        debut.WriteLine(
                                            "Unable to find an intersection point for Tendons listed below in either Vertical or Plan profile at Sections Listed Below. Please Check.")
                                        start_count = 1
                                    End If

                                    ' Each logged entry names the tendon layer and the rounded
                                    ' station.
                                    debut.WriteLine("Tendon - " & tendon_layers(tendon) & " at Section X = " &
                                                    Math.Round(section_x_vert(section_count), 0))

                                End If

                                ' When both profiles are found, every vertical distance is paired
                                ' with every plan distance, giving no_vertical_plan_count ×
                                ' no_horizontal_plan_count points and as many table rows.
                                If no_vertical_plan_count <> 0 And no_horizontal_plan_count <> 0 Then

                                    ' Keeps the largest plan-crossing count seen for this tendon
                                    ' across sections; the profile stages use it as the number of
                                    ' polylines to draw per tendon.
                                    If tendon_coord_to_excel(0, tendon, 0, 0) <= no_horizontal_plan_count Then
                                        tendon_coord_to_excel(0, tendon, 0, 0) = no_horizontal_plan_count
                                    End If

                                    For j = 1 To no_vertical_plan_count
                                        For k = 1 To no_horizontal_plan_count

                                            Dim tendon_circle As New Circle
                                            tendon_circle.SetDatabaseDefaults()

                                            ' Point position relative to the section reference
                                            ' point: plan distance along X, vertical distance
                                            ' along Y. With the reference at (10000, 0) and
                                            ' distances of 350 and 120, the circle centre is
                                            ' (10350, 120).
                                            Dim table_X_circle = section_count_X_coor + result_length_opp(k)
                                            Dim table_Y_circle = section_count_Y_coor + result_length(j)
                                            Dim table_Z_circle = section_count_Z_coor

                                            ' Stored under k only, so when there are several
                                            ' vertical crossings the entry for k ends up holding
                                            ' the pairing with the last j.
                                            tendon_coord_to_excel(section_count, tendon, k, 1) = result_length_opp(k)
                                            tendon_coord_to_excel(section_count, tendon, k, 2) = result_length(j)

                                            ' Tracks the largest absolute plan offset drawn in any
                                            ' section so far.
                                            max_plan_offset = Math.Max(max_plan_offset,
                                                                       Math.Abs(result_length_opp(k)))

                                            tendon_circle.Center = New Point3d(table_X_circle, table_Y_circle,
                                                                                 table_Z_circle)
                                            ' Circle radius and layer come from the tendon's own
                                            ' entries.
                                            tendon_circle.Radius = radius_tendons(tendon)
                                            tendon_circle.Layer = tendon_layers(tendon)
                                            acBlkTblRec.AppendEntity(tendon_circle)
                                            trans.AddNewlyCreatedDBObject(tendon_circle, True)

                                            Dim plan_vert_tag As New DBText
                                            plan_vert_tag.SetDatabaseDefaults()

                                            plan_vert_tag.Position = New Point3d(table_X_circle + tendon_tag_offset_from_tendon_X,
                                                                                 table_Y_circle + tendon_tag_offset_from_tendon_y,
                                                                                 table_Z_circle)
                                            plan_vert_tag.Height = tendon_tag_text_height

                                            ' The suffix _k separates several plan crossings of
                                            ' one tendon, while a single crossing keeps the plain
                                            ' layer name; the table cell uses the same rule, so
                                            ' tag and row match.
                                            If no_horizontal_plan_count = 1 Then
                                                plan_vert_tag.TextString = tendon_layers(tendon)
                                            Else
                                                plan_vert_tag.TextString = tendon_layers(tendon) & "_" & k
                                            End If

                                            plan_vert_tag.Layer = tendon_tag_layer

                                            ' The setting is multiplied by π and divided by 360,
                                            ' so a setting of 90 gives about 0.785. The text is
                                            ' given this Rotation and is then rotated again by the
                                            ' same angle about its own position, around the UCS Z
                                            ' axis.
                                            Dim incline As Double = ((Math.PI * tendon_tag_inclination) / 360)

                                            plan_vert_tag.Rotation = incline
                                            plan_vert_tag.TransformBy(Matrix3d.Rotation(incline, myCs3d.Zaxis,
                                                                                        plan_vert_tag.Position))
                                            acBlkTblRec.AppendEntity(plan_vert_tag)
                                            trans.AddNewlyCreatedDBObject(plan_vert_tag, True)

                                            ' The row counter advances before any cell of the row
                                            ' is placed, so the first data row is row 1, just
                                            ' under the header.
                                            tendon_number_count = tendon_number_count + 1

                                            Dim cable_table As New DBText
                                            cable_table.SetDatabaseDefaults()
                                            ' Cells in row n are centred half a row below its top
                                            ' edge: with a row height of 500, row 1 is centred at
                                            ' table_y − 750 and its bottom line lies at table_y −
                                            ' 1000.
                                            cable_table.Position = New Point3d(table_x_coordinate + (cell_distance_X * 0.5),
                                                                               table_y_coordinate +
                                                                               ((tendon_number_count + 0.5) * cell_distance_Y),
                                                                               table_Z_coordinate)
                                            cable_table.Height = text_height

                                            If no_horizontal_plan_count = 1 Then
                                                cable_table.TextString = tendon_layers(tendon)
                                            Else
                                                cable_table.TextString = tendon_layers(tendon) & "_" & k
                                            End If

                                            cable_table.HorizontalMode = TextHorizontalMode.TextCenter
                                            cable_table.VerticalMode = TextVerticalMode.TextVerticalMid
                                            cable_table.AlignmentPoint = New Point3d(table_x_coordinate +
                                                                                     (cell_distance_X * 0.5),
                                                                                     table_y_coordinate +
                                                                                     ((tendon_number_count + 0.5) *
                                                                                      cell_distance_Y),
                                                                                     table_Z_coordinate)
                                            cable_table.Layer = default_table_text_layer

                                            acBlkTblRec.AppendEntity(cable_table)
                                            trans.AddNewlyCreatedDBObject(cable_table, True)

                                            cable_table = New DBText
                                            cable_table.SetDatabaseDefaults()
                                            cable_table.Position = New Point3d(table_x_coordinate + (cell_distance_X * 1.5),
                                                                               table_y_coordinate +
                                                                               ((tendon_number_count + 0.5) *
                                                                                cell_distance_Y),
                                                                               table_Z_coordinate)
                                            cable_table.Height = text_height
                                            cable_table.HorizontalMode = TextHorizontalMode.TextCenter
                                            cable_table.VerticalMode = TextVerticalMode.TextVerticalMid
                                            cable_table.AlignmentPoint = New Point3d(table_x_coordinate +
                                                                                     (cell_distance_X * 1.5),
                                                                                     table_y_coordinate +
                                                                                     ((tendon_number_count + 0.5) *
                                                                                      cell_distance_Y),
                                                                                     table_Z_coordinate)

                                            ' Plan offset rounded to whole units; the number is
                                            ' converted to text on assignment.
                                            cable_table.TextString = Math.Round(result_length_opp(k), 0)

                                            cable_table.Layer = default_table_text_layer

                                            acBlkTblRec.AppendEntity(cable_table)
                                            trans.AddNewlyCreatedDBObject(cable_table, True)

                                            cable_table = New DBText
                                            cable_table.SetDatabaseDefaults()
                                            cable_table.Position = New Point3d(table_x_coordinate + (cell_distance_X * 2.5),
                                                                               table_y_coordinate +
                                                                               ((tendon_number_count + 0.5) *
                                                                                cell_distance_Y),
                                                                               table_Z_coordinate)
                                            cable_table.Height = text_height
                                            cable_table.HorizontalMode = TextHorizontalMode.TextCenter
                                            cable_table.VerticalMode = TextVerticalMode.TextVerticalMid
                                            cable_table.AlignmentPoint = New Point3d(table_x_coordinate +
                                                                                     (cell_distance_X * 2.5),
                                                                                     table_y_coordinate +
                                                                                     ((tendon_number_count + 0.5) *
                                                                                      cell_distance_Y),
                                                                                     table_Z_coordinate)

                                            ' When the vertical axis is inverted, the tabulated
                                            ' vertical value is negated; the stored value and the
                                            ' circle position are unchanged.
                                            If chbVertInverse.Checked = True Then
                                                cable_table.TextString = -1 * Math.Round(result_length(j))
                                            Else
                                                cable_table.TextString = Math.Round(result_length(j))
                                            End If

                                            cable_table.Layer = default_table_text_layer

                                            acBlkTblRec.AppendEntity(cable_table)
                                            trans.AddNewlyCreatedDBObject(cable_table, True)

                                            ' Bottom border of this row, three cells wide.
                                            Dim table_line_outline As New Line(
                                                New Point3d(table_x_coordinate,
                                                            table_y_coordinate + ((tendon_number_count + 1) * cell_distance_Y),
                                                            table_Z_coordinate),
                                                New Point3d(table_x_coordinate + (cell_distance_X * 3),
                                                            table_y_coordinate + ((tendon_number_count + 1) * cell_distance_Y),
                                                            table_Z_coordinate))
                                            table_line_outline.SetDatabaseDefaults()
                                            table_line_outline.Layer = default_table_line_layer
                                            acBlkTblRec.AppendEntity(table_line_outline)
                                            trans.AddNewlyCreatedDBObject(table_line_outline, True)

                                        Next
                                    Next
                                End If

                                trans.Commit()

                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                acedt.WriteMessage(ex.ToString())
                                trans.Abort()
                                error_occured = True
                                MsgBox(ex.ToString)
                                Exit Sub
                            End Try

                        End Using
                    End Using

                Next

                ' Closing grid for the section: four vertical lines at 0, 1, 2 and 3 cell widths
                ' from the table corner, spanning the header and all rows. With two data rows and
                ' a row height of 500, they run from table_y down to table_y − 1500.
                Using acLckDoc1 As DocumentLock = acdoc.LockDocument()
                    Using trans As Transaction = acdb.TransactionManager.StartTransaction()
                        Dim acBlkTbl As BlockTable = CType(trans.GetObject(acdb.BlockTableId, OpenMode.ForRead),
                                                           BlockTable)
                        Dim acBlkTblRec As BlockTableRecord = CType(
                            trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

                        Dim table_line_outline As New Line(New Point3d(table_x_coordinate, table_y_coordinate,
                                                                       table_Z_coordinate),
                                                           New Point3d(table_x_coordinate,
                                                                       table_y_coordinate +
                                                                       ((tendon_number_count + 1) * cell_distance_Y),
                                                                       table_Z_coordinate))
                        table_line_outline.SetDatabaseDefaults()
                        table_line_outline.Layer = default_table_line_layer
                        acBlkTblRec.AppendEntity(table_line_outline)
                        trans.AddNewlyCreatedDBObject(table_line_outline, True)

                        table_line_outline = New Line(New Point3d(table_x_coordinate + cell_distance_X, table_y_coordinate,
                                                                  table_Z_coordinate),
                                                      New Point3d(table_x_coordinate + cell_distance_X,
                                                                  table_y_coordinate +
                                                                  ((tendon_number_count + 1) * cell_distance_Y),
                                                                  table_Z_coordinate))
                        table_line_outline.SetDatabaseDefaults()
                        table_line_outline.Layer = default_table_line_layer
                        acBlkTblRec.AppendEntity(table_line_outline)
                        trans.AddNewlyCreatedDBObject(table_line_outline, True)

                        table_line_outline = New Line(
                            New Point3d(table_x_coordinate + (cell_distance_X * 2), table_y_coordinate,
                                        table_Z_coordinate),
                            New Point3d(table_x_coordinate + (cell_distance_X * 2),
                                        table_y_coordinate + ((tendon_number_count + 1) * cell_distance_Y),
                                        table_Z_coordinate))
                        table_line_outline.SetDatabaseDefaults()
                        table_line_outline.Layer = default_table_line_layer
                        acBlkTblRec.AppendEntity(table_line_outline)
                        trans.AddNewlyCreatedDBObject(table_line_outline, True)

                        table_line_outline = New Line(
                            New Point3d(table_x_coordinate + (cell_distance_X * 3), table_y_coordinate, table_Z_coordinate),
                            New Point3d(table_x_coordinate + (cell_distance_X * 3),
                                        table_y_coordinate + ((tendon_number_count + 1) * cell_distance_Y),
                                        table_Z_coordinate))
                        table_line_outline.SetDatabaseDefaults()
                        table_line_outline.Layer = default_table_line_layer
                        acBlkTblRec.AppendEntity(table_line_outline)
                        trans.AddNewlyCreatedDBObject(table_line_outline, True)

                        trans.Commit()
                    End Using
                End Using

                ' Refreshes the display so each section appears as soon as it is finished.
                acedt.UpdateScreen()

                ' The profile stages run once, inside the final pass of the section loop, after
                ' every section has filled tendon_coord_to_excel.
                If section_count = section_count_vert Then

                    ' Adds a fixed 3000 to the largest plan offset once all sections are done.
                    max_plan_offset = max_plan_offset + 3000

                    If chbPlanProfile.Checked = True Then

                        Dim cable_layer As String

                        ' Plan offset and side settings are copied into class fields before the
                        ' profile computation is called.
                        plan_offset_distance = My.Settings.TW_PlanOffsetDistance
                        plan_offset_direction = My.Settings.Tw_PlanOffsetDirection

                        If My.Settings.TW_PlanBothSide = True Then
                            plan_both_side = True
                        Else
                            plan_both_side = False
                        End If

                        ' Clears the completion flag and shows a wait cursor while the coordinates
                        ' are computed.
                        plan_profile_generated = False
                        Me.Cursor = Cursors.WaitCursor
                        acedt.WriteMessage(vbLf)
                        acedt.WriteMessage("Generating Modified Plan Profile...")
                        ' Runs before the drawing transaction below, which then reads
                        ' plan_section_lines, radius_plan and tendon_coord_to_excel_plan_new for
                        ' every plan.
                        cablecoordinatecurved()
                        Me.Cursor = Cursors.Default
                        acedt.WriteMessage(vbLf)

                        Using acLckDoc1 As DocumentLock = acdoc.LockDocument()
                            Using trans As Transaction = acdb.TransactionManager.StartTransaction()
                                Try
                                    Dim acBlkTbl As BlockTable = CType(trans.GetObject(acdb.BlockTableId, OpenMode.ForRead),
                                                                       BlockTable)
                                    Dim acBlkTblRec As BlockTableRecord =
                                            CType(trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                                  OpenMode.ForWrite), BlockTableRecord)

                                    ' Each successive plan drawing is shifted by the offset
                                    ' distance along X or Y; CInt rounds the setting to a whole
                                    ' number.
                                    If plan_offset_direction = "X" Then
                                        x_offset = CInt(plan_offset_distance)
                                        y_offset = 0
                                    ElseIf plan_offset_direction = "Y" Then
                                        x_offset = 0
                                        y_offset = CInt(plan_offset_distance)
                                    End If

                                    For plan_count = 1 To no_of_plans

                                        Dim plan_guideline_length As Double

                                        ' The rounded guideline length becomes the arc length of
                                        ' each plan. The half-angle is half that length divided by
                                        ' the radius, with the radius given in metres and scaled
                                        ' by 1000.
                                        plan_guideline_length = GetLength(plan_guideline)

                                        plan_guideline_length = Math.Round(plan_guideline_length)

                                        If Not radius_plan(plan_count) = 0 Then
                                            ' For a length of 20000 and a radius of 50, the
                                            ' half-angle is 10000 / 50 / 1000 = 0.2 rad; when a
                                            ' radius is 0 the angle keeps its previous value.
                                            central_angle = (plan_guideline_length / 2) / radius_plan(plan_count) / 1000
                                        End If

                                        ' The centre lies below the insertion point, so the arc
                                        ' swept from π/2 − θ to π/2 + θ has both ends at the
                                        ' insertion point's height. With R = 50000 and θ = 0.2,
                                        ' x_plan ≈ 9933 and y_plan ≈ 49003, which puts one end at
                                        ' the insertion point and the other about 19866 to its
                                        ' right.
                                        Dim x_plan As Double = radius_plan(plan_count) * 1000 * Math.Sin(central_angle)
                                        Dim y_plan As Double = radius_plan(plan_count) * 1000 * Math.Cos(central_angle)

                                        Dim plan_arc As New Arc(New Point3d(plan_insertion_point.X + x_plan + (x_offset * (plan_count - 1)), plan_insertion_point.Y - y_plan + (y_offset * (plan_count - 1)), 0),
                                        radius_plan(plan_count) * 1000, Math.PI / 2 - central_angle, Math.PI / 2 + central_angle)

                                        plan_arc.SetDatabaseDefaults()
                                        plan_arc.Layer = plan_guide_line_layer
                                        acBlkTblRec.AppendEntity(plan_arc)
                                        trans.AddNewlyCreatedDBObject(plan_arc, True)

                                        Dim plan_tag As New DBText
                                        plan_tag.SetDatabaseDefaults()
                                        ' The label is placed 6000 to the left of each plan's
                                        ' insertion point, with no layer set on it.
                                        plan_tag.Position = New Point3d(plan_insertion_point.X - 6000 + (x_offset * (plan_count - 1)), plan_insertion_point.Y + (y_offset * (plan_count - 1)), 0)
                                        plan_tag.Height = tag_text_height
                                        plan_tag.TextString = "Plan Radius = " & radius_plan(plan_count) & "m"
                                        acBlkTblRec.AppendEntity(plan_tag)
                                        trans.AddNewlyCreatedDBObject(plan_tag, True)


                                        For j = 1 To section_count_vert

                                            ' Section lines come from plan_section_lines(plan,
                                            ' end, axis, section), relative to the plan origin:
                                            ' end 1 or 2, axis 1 for X and 2 for Y.
                                            Dim original_section_pt1X = plan_section_lines(plan_count, 1, 1, j) + plan_insertion_point.X + (x_offset * (plan_count - 1))
                                            Dim original_section_pt1Y = plan_section_lines(plan_count, 1, 2, j) + plan_insertion_point.Y + (y_offset * (plan_count - 1))
                                            Dim original_section_pt2X = plan_section_lines(plan_count, 2, 1, j) + plan_insertion_point.X + (x_offset * (plan_count - 1))
                                            Dim original_section_pt2Y = plan_section_lines(plan_count, 2, 2, j) + plan_insertion_point.Y + (y_offset * (plan_count - 1))


                                            Dim plan_axial_section_line As New Line(
                                                        New Point3d(original_section_pt1X,
                                                                    original_section_pt1Y, 0),
                                                        New Point3d(original_section_pt2X,
                                                                    original_section_pt2Y, 0))
                                            plan_axial_section_line.SetDatabaseDefaults()
                                            plan_axial_section_line.Layer = plan_intersecting_line_layer
                                            acBlkTblRec.AppendEntity(plan_axial_section_line)
                                            trans.AddNewlyCreatedDBObject(plan_axial_section_line, True)

                                        Next

                                        ' One polyline is drawn per plan crossing k of each
                                        ' tendon, up to the count stored in slot (0, tendon, 0,
                                        ' 0); a tendon never found in both profiles has 0 and
                                        ' draws nothing.
                                        For tendon = 1 To tendon_count
                                            cable_layer = tendon_layers(tendon)
                                            k = CInt(tendon_coord_to_excel(0, tendon, 0, 0))
                                            If k > 0 Then
                                                For k = 1 To CInt(tendon_coord_to_excel(0, tendon, 0, 0))

                                                    Dim plan_cable_line As New Polyline
                                                    plan_cable_line.SetDatabaseDefaults()

                                                    Dim c As Integer = 1

                                                    plan_cable_line.Layer = cable_layer

                                                    For j = 1 To section_count_vert

                                                        ' A section adds a vertex only when the stored plan
                                                        ' or vertical offset is non-zero. Sections where
                                                        ' this k was never filled, and a point with both
                                                        ' offsets exactly 0, are skipped, so the polyline
                                                        ' may have fewer vertices than there are sections.
                                                        If Not tendon_coord_to_excel(j, tendon, k, 1) = 0 Or Not tendon_coord_to_excel(j, tendon, k, 2) = 0 Then

                                                            ' Vertex coordinates come from
                                                            ' tendon_coord_to_excel_plan_new(plan, section,
                                                            ' tendon, k, axis), with index 0 for X and 1 for Y,
                                                            ' shifted to this plan's origin.
                                                            Dim original_pt1X = tendon_coord_to_excel_plan_new(plan_count, j, tendon, k, 0) + plan_insertion_point.X + (x_offset * (plan_count - 1))
                                                            Dim original_pt1Y = tendon_coord_to_excel_plan_new(plan_count, j, tendon, k, 1) + plan_insertion_point.Y + (y_offset * (plan_count - 1))

                                                            ' c − 1 equals the current vertex count, so each
                                                            ' vertex is appended at the end, in section order.
                                                            plan_cable_line.AddVertexAt(c - 1,
                                                                         New Point2d(original_pt1X, original_pt1Y), 0, 0, 0)
                                                            c = c + 1
                                                        End If
                                                    Next

                                                    acBlkTblRec.AppendEntity(plan_cable_line)
                                                    trans.AddNewlyCreatedDBObject(plan_cable_line, True)

                                                Next
                                            End If

                                            ' With both sides enabled, a second set of polylines
                                            ' is drawn from tendon_coord_to_excel_plan_opposite,
                                            ' using the same section filter.
                                            If plan_both_side = True Then

                                                k = CInt(tendon_coord_to_excel(0, tendon, 0, 0))
                                                If k > 0 Then
                                                    For k = 1 To CInt(tendon_coord_to_excel(0, tendon, 0, 0))

                                                        Dim plan_cable_line As New Polyline
                                                        plan_cable_line.SetDatabaseDefaults()

                                                        Dim c As Integer = 1

                                                        plan_cable_line.Layer = cable_layer

                                                        For j = 1 To section_count_vert

                                                            If Not tendon_coord_to_excel(j, tendon, k, 1) = 0 Or Not tendon_coord_to_excel(j, tendon, k, 2) = 0 Then

                                                                Dim original_pt1X = tendon_coord_to_excel_plan_opposite(plan_count, j, tendon, k, 0) + plan_insertion_point.X + (x_offset * (plan_count - 1))
                                                                Dim original_pt1Y = tendon_coord_to_excel_plan_opposite(plan_count, j, tendon, k, 1) + plan_insertion_point.Y + (y_offset * (plan_count - 1))

                                                                plan_cable_line.AddVertexAt(c - 1,
                                                                                     New Point2d(original_pt1X, original_pt1Y), 0, 0, 0)
                                                                c = c + 1
                                                            End If

                                                        Next

                                                        acBlkTblRec.AppendEntity(plan_cable_line)
                                                        trans.AddNewlyCreatedDBObject(plan_cable_line, True)


                                                    Next
                                                End If

                                            End If

                                        Next

                                    Next

                                    ' All plans are committed together, so a failure in any plan
                                    ' discards the whole plan-profile stage.
                                    trans.Commit()

                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                    acedt.WriteMessage(ex.ToString())
                                    trans.Abort()
                                    error_occured = True
                                    MsgBox(ex.ToString)
                                    Exit Sub
                                End Try
                            End Using
                        End Using

                        ' Shows the plan drawings before the custom stage starts.
                        acedt.UpdateScreen()

                    End If

                    ' The custom stage can run in addition to the plan stage. It rereads the
                    ' both-sides setting but uses no offset distance, placing each custom plan at
                    ' its custom_start_point.
                    If chbCustomProfile.Checked = True Then

                        Dim cable_layer As String

                        If My.Settings.TW_PlanBothSide = True Then
                            plan_both_side = True
                        Else
                            plan_both_side = False
                        End If

                        plan_profile_generated = False
                        Me.Cursor = Cursors.WaitCursor
                        acedt.WriteMessage(vbLf)
                        acedt.WriteMessage("Generating Custom Plan Profile...")
                        ' Runs before drawing, which then reads custom_plan_section_lines,
                        ' custom_start_point and tendon_coord_to_excel_custom_plan_new.
                        cablecoordinate_custom_plan()
                        Me.Cursor = Cursors.Default
                        acedt.WriteMessage(vbLf)

                        Using acLckDoc1 As DocumentLock = acdoc.LockDocument()
                            Using trans As Transaction = acdb.TransactionManager.StartTransaction()
                                Try
                                    Dim acBlkTbl As BlockTable = CType(trans.GetObject(acdb.BlockTableId, OpenMode.ForRead),
                                                                       BlockTable)
                                    Dim acBlkTblRec As BlockTableRecord =
                                            CType(trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                                  OpenMode.ForWrite), BlockTableRecord)

                                    ' Custom plans draw no arc, only a label 6000 to the left of
                                    ' the start point, the section lines and the tendon polylines.
                                    For plan_count = 1 To no_of_custom_plans

                                        Dim plan_tag As New DBText
                                        plan_tag.SetDatabaseDefaults()
                                        plan_tag.Position = New Point3d(custom_start_point(plan_count).X - 6000,
                                                                        custom_start_point(plan_count).Y, 0)
                                        plan_tag.Height = tag_text_height
                                        plan_tag.TextString = "Custom Plan - " & plan_count
                                        acBlkTblRec.AppendEntity(plan_tag)
                                        trans.AddNewlyCreatedDBObject(plan_tag, True)

                                        ' Section lines use the same (plan, end, axis, section)
                                        ' layout as the plan stage, relative to
                                        ' custom_start_point.
                                        For j = 1 To section_count_vert

                                            Dim original_section_pt1X = custom_plan_section_lines(plan_count, 1, 1, j) +
                                                                        custom_start_point(plan_count).X
                                            Dim original_section_pt1Y = custom_plan_section_lines(plan_count, 1, 2, j) +
                                                                        custom_start_point(plan_count).Y
                                            Dim original_section_pt2X = custom_plan_section_lines(plan_count, 2, 1, j) +
                                                                        custom_start_point(plan_count).X
                                            Dim original_section_pt2Y = custom_plan_section_lines(plan_count, 2, 2, j) +
                                                                        custom_start_point(plan_count).Y

                                            Dim plan_axial_section_line As New Line(New Point3d(original_section_pt1X,
                                                    original_section_pt1Y, 0),
                                                     New Point3d(original_section_pt2X, original_section_pt2Y, 0))
                                            plan_axial_section_line.SetDatabaseDefaults()
                                            plan_axial_section_line.Layer = plan_intersecting_line_layer
                                            acBlkTblRec.AppendEntity(plan_axial_section_line)
                                            trans.AddNewlyCreatedDBObject(plan_axial_section_line, True)

                                        Next

                                        For tendon = 1 To tendon_count
                                            cable_layer = tendon_layers(tendon)
                                            ' k only tests whether the tendon has any crossings;
                                            ' the polylines loop on den and the sections on sec.
                                            k = CInt(tendon_coord_to_excel(0, tendon, 0, 0))
                                            If k > 0 Then
                                                For den = 1 To CInt(tendon_coord_to_excel(0, tendon, 0, 0))

                                                    Dim plan_cable_line As New Polyline
                                                    plan_cable_line.SetDatabaseDefaults()

                                                    Dim c As Integer = 1

                                                    plan_cable_line.Layer = cable_layer

                                                    For sec = 1 To section_count_vert

                                                        ' Same vertex filter as the plan stage: only
                                                        ' sections with a non-zero stored offset for this
                                                        ' crossing contribute.
                                                        If Not tendon_coord_to_excel(sec, tendon, den, 1) = 0 Or Not tendon_coord_to_excel(sec, tendon, den, 2) = 0 Then

                                                            Dim original_pt1X = tendon_coord_to_excel_custom_plan_new(plan_count,
                                                            sec, tendon, den, 0) + custom_start_point(plan_count).X
                                                            Dim original_pt1Y = tendon_coord_to_excel_custom_plan_new(plan_count,
                                                            sec, tendon, den, 1) + custom_start_point(plan_count).Y

                                                            plan_cable_line.AddVertexAt(c - 1,
                                                                         New Point2d(original_pt1X, original_pt1Y), 0, 0, 0)
                                                            c = c + 1
                                                        End If
                                                    Next


                                                    acBlkTblRec.AppendEntity(plan_cable_line)
                                                    trans.AddNewlyCreatedDBObject(plan_cable_line, True)

                                                Next
                                            End If

                                            ' With both sides enabled, the mirror polylines come
                                            ' from tendon_coord_to_excel_custom_plan_opposite.
                                            If plan_both_side = True Then

                                                k = CInt(tendon_coord_to_excel(0, tendon, 0, 0))
                                                If k > 0 Then
                                                    For den = 1 To CInt(tendon_coord_to_excel(0, tendon, 0, 0))

                                                        Dim plan_cable_line As New Polyline
                                                        plan_cable_line.SetDatabaseDefaults()

                                                        Dim c As Integer = 1

                                                        plan_cable_line.Layer = cable_layer

                                                        For sec = 1 To section_count_vert

                                                            If Not tendon_coord_to_excel(sec, tendon, den, 1) = 0 Or Not tendon_coord_to_excel(sec, tendon, den, 2) = 0 Then

                                                                Dim original_pt1X = tendon_coord_to_excel_custom_plan_opposite(
                                                                     plan_count, sec, tendon, den, 0) + custom_start_point(plan_count).X
                                                                Dim original_pt1Y = tendon_coord_to_excel_custom_plan_opposite(
                                                                     plan_count, sec, tendon, den, 1) + custom_start_point(plan_count).Y

                                                                plan_cable_line.AddVertexAt(c - 1,
                                                                                New Point2d(original_pt1X, original_pt1Y), 0, 0, 0)
                                                                c = c + 1
                                                            End If

                                                        Next

                                                        acBlkTblRec.AppendEntity(plan_cable_line)
                                                        trans.AddNewlyCreatedDBObject(plan_cable_line, True)


                                                    Next
                                                End If

                                            End If

                                        Next

                                    Next

                                    ' All custom plans are committed in one transaction.
                                    trans.Commit()

                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                    acedt.WriteMessage(ex.ToString())
                                    trans.Abort()
                                    error_occured = True
                                    MsgBox(ex.ToString)
                                    Exit Sub
                                End Try
                            End Using
                        End Using

                        ' Refreshes the display after the custom plans are drawn.
                        acedt.UpdateScreen()

                    End If

                End If

            Next

        ' The error log, when this run made one, is closed so that all its lines reach the file.
        If start_count = 1 Then debut.Close()

    End Sub


End Class
